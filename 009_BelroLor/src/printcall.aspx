<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="printcall.aspx.vb" Inherits="BelroLor.printcall" %>
<%-- The printable view of a call (?callid; ?printall=1 everything without the options). "PDF" posts the view to
     report_download.aspx, which gives it back as a PDF. "Zip" (?exportzip=1) writes the call's PDF and attachments
     to a zip in the temp folder, which downloadfile.aspx then sends. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="LiteralTitle" runat="server" /></title>

    <script type="text/javascript">

        function cmdSubmit() {
            document.Form1.submit();
        }

        function cmdShowAll() {
            location.href = "printcall.aspx?printall=1&callid=" + document.Form1.txtCallID.value;
        }

        function cmdExportZip() {
            location.href = "printcall.aspx?exportzip=1&callid=" + document.Form1.txtCallID.value;
        }
        if (/[?&]exportzip=1(&|$)/i.test(location.search)) {
            window.onload = function () { location.href = "downloadfile.aspx?recordtypeid=1&recordid=" + document.Form1.txtCallID.value; };
        }

        function cmdExportPDF() {
            var f = document.getElementById("frmExport");
            f.FileName.value = document.title;
            f.HtmlContent.value = document.getElementById("divPrint").innerHTML;
            f.submit();
        }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtCallID" runat="server" value="0" />
        <div class="noprint">
            <asp:CheckBox ID="cboxComments" runat="server" Text="Comments" />
            <asp:CheckBox ID="cboxConfComments" runat="server" Text="Confidential comments" />
            <asp:CheckBox ID="cboxCorresepondence" runat="server" Text="Correspondence" />
            <asp:CheckBox ID="cboxTelMeetings" runat="server" Text="Phone calls and meetings" />
            <input type="button" id="btnSubmit" runat="server" value="Refresh" onclick="cmdSubmit();" />
            <input type="button" id="btnPrint" runat="server" value="Print" onclick="window.print();" />
            <input type="button" id="btnShowAll" runat="server" value="Show all" onclick="cmdShowAll();" />
            <input type="button" value="PDF" onclick="cmdExportPDF();" />
            <input type="button" value="Zip" onclick="cmdExportZip();" />
        </div>
        <div id="divPrint">
            <asp:Image ID="imgCorporateLogo1" runat="server" />
            <p class="headingText"><asp:Label ID="lblCustLabel1" runat="server" /> Details</p>
            <table class="printTable" width="100%">
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel2" runat="server" /></td><td><%# oCallDetails.CallID.ToString %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel3" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Problem) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel4" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.CallType) %></td></tr>
                <tr><td class="fieldLabel">Received By</td><td><%# Server.HtmlEncode(oCallDetails.ReceivedBy) %></td></tr>
                <tr><td class="fieldLabel">Status</td><td><%# Server.HtmlEncode(oCallDetails.CallStatus) %></td></tr>
                <tr><td class="fieldLabel">Logged</td><td><%# oDateFormatTools.DisplayFormat(oCallDetails.DateEntered, True) %></td></tr>
                <tr><td class="fieldLabel">Due Date</td><td><%# oDateFormatTools.DisplayFormat(oCallDetails.DueDate, True) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel8" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.QueueName) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel9" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.SkillGroupName) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel10" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.UserFirstName & " " & oCallDetails.UserLastName) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel11" runat="server" /></td><td><%# oCallDetails.PriorityID.ToString %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel12" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Key1Text) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel13" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Key2Text) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel14" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Key3Text) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel5" runat="server" /></td><td><%# oCallDetails.Description %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel6" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.SolutionType) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel7" runat="server" /></td><td><%# oCallDetails.Solution %></td></tr>
                <tr><td class="fieldLabel">Attachments</td><td><asp:Literal ID="ltCallAttachments" runat="server" /></td></tr>
            </table>
            <p class="headingText">Primary Requestor</p>
            <table class="printTable" width="100%">
                <tr><td class="fieldLabel">Company</td><td><%# Server.HtmlEncode(oCallDetails.CompanyName) %></td></tr>
                <tr><td class="fieldLabel">First Name</td><td><%# Server.HtmlEncode(oCallDetails.FirstName) %></td></tr>
                <tr><td class="fieldLabel">Last Name</td><td><%# Server.HtmlEncode(oCallDetails.LastName) %></td></tr>
                <tr><td class="fieldLabel">Email</td><td><%# Server.HtmlEncode(oCallDetails.Email) %></td></tr>
                <tr><td class="fieldLabel">Phone</td><td><%# Server.HtmlEncode(oCallDetails.Phone) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel15" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Division) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel16" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Department) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel17" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Location) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel18" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Computer) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel19" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Username) %></td></tr>
            </table>
            <p class="headingText">Secondary Requestor</p>
            <table class="printTable" width="100%">
                <tr><td class="fieldLabel">Company</td><td><%# Server.HtmlEncode(oCallDetails.ReqCompanyName) %></td></tr>
                <tr><td class="fieldLabel">First Name</td><td><%# Server.HtmlEncode(oCallDetails.ReqFirstName) %></td></tr>
                <tr><td class="fieldLabel">Last Name</td><td><%# Server.HtmlEncode(oCallDetails.ReqLastName) %></td></tr>
                <tr><td class="fieldLabel">Email</td><td><%# Server.HtmlEncode(oCallDetails.ReqEmail) %></td></tr>
                <tr><td class="fieldLabel">Phone</td><td><%# Server.HtmlEncode(oCallDetails.ReqPhone) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel20" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.ReqDivision) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel21" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.ReqDepartment) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel22" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.ReqLocation) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel23" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.ReqComputer) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel24" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.ReqUsername) %></td></tr>
            </table>
            <table id="tblTable1" runat="server" class="printTable" width="100%">
                <tr><td class="headingText">Comments</td></tr>
                <tr><td><asp:Label ID="lblLabel1" runat="server" /></td></tr>
            </table>
            <table id="tblTable3" runat="server" class="printTable" width="100%">
                <tr><td class="headingText">Confidential Comments</td></tr>
                <tr><td><asp:Label ID="lblLabel3" runat="server" /></td></tr>
            </table>
            <table id="tblTable2" runat="server" class="printTable" width="100%">
                <tr><td class="headingText">Correspondence</td></tr>
                <tr><td><asp:Label ID="lblLabel2" runat="server" /></td></tr>
            </table>
            <table id="tblTable4" runat="server" class="printTable" width="100%">
                <tr><td class="headingText">Phone Calls</td></tr>
                <tr><td><asp:Label ID="lblLabel4" runat="server" /></td></tr>
            </table>
            <table id="tblTable5" runat="server" class="printTable" width="100%">
                <tr><td class="headingText">Meetings</td></tr>
                <tr><td><asp:Label ID="lblLabel5" runat="server" /></td></tr>
            </table>
        </div>
    </form>
    <form id="frmExport" method="post" action="report_download.aspx" target="_blank">
        <input type="hidden" name="Extension" value="pdf" />
        <input type="hidden" name="FileName" value="" />
        <input type="hidden" name="HtmlContent" value="" />
    </form>
</body>
</html>
