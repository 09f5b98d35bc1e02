<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="printaction.aspx.vb" Inherits="BelroLor.printaction" %>
<%-- The printable view of a task (?taskid; ?printall=1 everything without the options). "PDF" posts the view to
     report_download.aspx, which gives it back as a PDF. --%>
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
            location.href = "printaction.aspx?printall=1&taskid=" + document.Form1.hdnTaskID.value;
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
        <input type="hidden" id="hdnTaskID" runat="server" value="0" />
        <div class="noprint">
            <asp:CheckBox ID="cboxComments" runat="server" Text="Comments" />
            <asp:CheckBox ID="cboxConfComments" runat="server" Text="Confidential comments" />
            <asp:CheckBox ID="cboxCorresepondence" runat="server" Text="Correspondence" />
            <asp:CheckBox ID="cboxTelMeetings" runat="server" Text="Phone calls, meetings and research" />
            <input type="button" id="btnSubmit" runat="server" value="Refresh" onclick="cmdSubmit();" />
            <input type="button" id="btnPrint" runat="server" value="Print" onclick="window.print();" />
            <input type="button" id="btnShowAll" runat="server" value="Show all" onclick="cmdShowAll();" />
            <input type="button" value="PDF" onclick="cmdExportPDF();" />
        </div>
        <div id="divPrint">
            <asp:Image ID="imgCorporateLogo1" runat="server" />
            <p class="headingText">Task Details</p>
            <table class="printTable" width="100%">
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel1" runat="server" /></td><td><%# oTaskDetails.RecordID.ToString %></td></tr>
                <tr><td class="fieldLabel">Task</td><td><%# oTaskDetails.TaskID.ToString %></td></tr>
                <tr><td class="fieldLabel">Title</td><td><%# Server.HtmlEncode(oTaskDetails.ActionTitle) %></td></tr>
                <tr><td class="fieldLabel">Type</td><td><%# Server.HtmlEncode(oTaskDetails.ActionType) %></td></tr>
                <tr><td class="fieldLabel">Status</td><td><%# Server.HtmlEncode(oTaskDetails.ActionStatus) %></td></tr>
                <tr><td class="fieldLabel">Logged</td><td><%# oDateFormatTools.DisplayFormat(oTaskDetails.DateEntered, True) %></td></tr>
                <tr><td class="fieldLabel">Due Date</td><td><%# oDateFormatTools.DisplayFormat(oTaskDetails.DueDate, True) %></td></tr>
                <tr><td class="fieldLabel">Percent Complete</td><td><%# oTaskDetails.PercentComplete.ToString %></td></tr>
                <tr><td class="fieldLabel">Description</td><td><%# oTaskDetails.ActionDescription %></td></tr>
                <tr><td class="fieldLabel">Resolution</td><td><%# oTaskDetails.Resolution %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel2" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.ActionCustom1) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel3" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.ActionCustom2) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel4" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.ActionCustom3) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel5" runat="server" /></td><td><%# If(oTaskDetails.ActionCheck1, "Yes", "No") %></td></tr>
                <tr><td class="fieldLabel">Attachments</td><td><asp:Literal ID="ltActionAttachments" runat="server" /></td></tr>
            </table>
            <p class="headingText">Assigned To</p>
            <table class="printTable" width="100%">
                <tr><td class="fieldLabel">Company</td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToCompanyName) %></td></tr>
                <tr><td class="fieldLabel">First Name</td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToFirstName) %></td></tr>
                <tr><td class="fieldLabel">Last Name</td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToLastName) %></td></tr>
                <tr><td class="fieldLabel">Email</td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToEmail) %></td></tr>
                <tr><td class="fieldLabel">Phone</td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToPhone) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel15" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToDivision) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel16" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToDepartment) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel17" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToLocation) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel18" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToComputer) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel19" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToUsername) %></td></tr>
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
                <tr><td class="headingText">Phone Calls and Meetings</td></tr>
                <tr><td><asp:Label ID="lblLabel4" runat="server" /></td></tr>
            </table>
            <table id="tblTable5" runat="server" class="printTable" width="100%">
                <tr><td class="headingText">Research</td></tr>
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
