<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_queue_groups.aspx.vb" Inherits="BelroLor.manage_queue_groups" %>

<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->

    <title><asp:Literal runat="server" ID="ltPageTitle" /></title>
    
    <script type="text/javascript">
    
        function MoveItem(SelectFrom, SelectTo) {

            var FromList = document.Form1.elements[SelectFrom]
            var ToList = document.Form1.elements[SelectTo]

            if (FromList.selectedIndex == -1) {
                alert("You have not made a selection from the list")
            }
            else {
                CurrentLength = ToList.options.length
                ToList[CurrentLength] = new Option(FromList.options[FromList.selectedIndex].text)
                ToList[CurrentLength].value = FromList.options[FromList.selectedIndex].value
                FromList[FromList.selectedIndex] = null
            }
            SelectAllTeam();

        }

        function getCookie(c_name) {
		    var c_value = document.cookie;
		    var c_start = c_value.indexOf(" " + c_name + "=");
		    if (c_start == -1)
		      {
			    c_start = c_value.indexOf(c_name + "=");
			  }
		    if (c_start == -1)
		      {
			    c_value = null;
			  }
			else
			{
				c_start = c_value.indexOf("=", c_start) + 1;
				var c_end = c_value.indexOf(";", c_start);
				if (c_end == -1)
				{
					c_end = c_value.length;
				}
				c_value = decodeURI(c_value.substring(c_start, c_end));
			}
            return c_value;
        }

        function SelectAllTeam() {
            var listLen = document.Form1.lstCurrent.length
            var listValues = "";

            for (var looper = 0; looper < listLen; looper++) {
                if (looper == 0)
                    listValues = document.Form1.lstCurrent[looper].value;
                else
                    listValues = listValues + "," + document.Form1.lstCurrent[looper].value;
            }
            document.Form1.memlist.value = listValues

        }


        function submitQueue() {

            SelectAllTeam();

            document.Form1.submit();

        }    
    </script>
</head>

<body id="sidebar-scroll">

    <div id="container" class="effect aside-float aside-bright mainnav-lg">

        <!-- NAVBAR ========================-->
        <!-- #INCLUDE FILE="includes/inc_header_ng.aspx" -->
        <!-- FORM THAT ENCLOSES THE FOOTER NAV AND MAIN SECTIONS-->
        <form runat="server" id="Form1" class="form-horizontal">

            <!--CONTENT CONTAINER-->
            <!--===================================================-->
            <div id="content-container">

                <!--Page content-->
                <div id="page-content">

                    <div class="panel">
                        <div class="panel-heading">
                            <h3 class="panel-title"><i class="fa fa-crosshairs" />


                                <%= Left(Replace(ltPageTitle.Text, "Manage ", ""), 1).ToUpper() %>	<%= Replace(ltPageTitle.Text, "Manage ", "").Substring(1) %>			    
                            </h3>

                        </div>


                        <div class="panel-body">
                            <div class="row">

                                <div class="col-lg-12">
                                    <div class="row">

                                        <div class="col-lg-12">
                                            <table role="presentation" class="table table-hover">
                                                <tr>
                                                    <th><dfn class="table-label" >Queue List</dfn><hr /></th>
                                                    <th class="hidden-xs hidden-sm" />
                                                    <th class="hidden-xs hidden-sm"><dfn class="table-label" >Applicable User Groups for this Queue</dfn><hr /></th>
                                                </tr>
                                                
                                                <tr>
                                                    <td style="text-align:center;vertical-align:middle"><input type="hidden" name="memlist"  id="memlist" value="" /><asp:Label runat="server" ID="lblQueueName" /></td>
                                                    <td class="hidden-xs hidden-sm" />
                                                    <td  class="hidden-xs hidden-sm">
                                                        <div class="row">
                                                            <div class="col-lg-4">
                                                                <select name="lstAvailable"  id="lstAvailable" size="10" class="form-control"  title="Available Groups must be moved to the 'Current' list"
                                                                    onclick="MoveItem('lstAvailable', 'lstCurrent')" runat="server">
                                                                </select>
                                                            </div>
                                                            <div class="col-lg-1" style="vertical-align:middle;text-align:center">
                                                                <i class="fa fa-arrow-left fa-lg text-primary" title="Available Groups must be moved to the "Current" list " />                                                        
                                                            </div>
                                                            <div class="col-lg-7">
                                                                <select  name="lstCurrent" id="lstCurrent" size="10"  class="form-control" runat="server" />
                                                            </div>
                                                        </div>

                                                    </td>
                                                </tr>

                                                <tr>
                                                    <td colspan="3" style="padding-top:10px">
													    <input class="btn btn-primary" type="button" runat="server" id="btnOK" value="OK" onclick="javascript:submitQueue();"/>
								        			    <div class="close">
											                <input type="hidden" name="strAction">
											                <input type="hidden" name="GetJournal">
											                <input type="hidden" runat="server" name="txtQueueID" id="txtQueueID" >
								        			    </div>												                        
												    </td>
                                                </tr>
                                            
                                            </table>
                                        </div>

                                        				    
            
                              </div>

                           </div>

                       </div>
                   </div>

                </div><!-- END RELOCATABLE MODALS -->
            </div>
            <!--===================================================-->
            <!-- END CONTENT CONTAINER -->

            <!-- #INCLUDE FILE="includes/inc_footnav_ng.aspx" -->
            <!-- END FOOTER NAV -->
        </form>
        <!-- #INCLUDE FILE="includes/inc_footmain_ng.aspx" -->
        <!-- END MAIN SECTIONS-->
    </div>
    <!-- MODALS-->
    <!--===================================================-->
    <!-- #INCLUDE FILE="modals/inc_modals_ng.aspx" -->
    <!-- END MODALS-->
    <!-- #INCLUDE FILE="includes/inc_footer_ng.aspx" -->
    <!-- END OF BODY -->
</body></html>
