<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ChangeRequestReadingPane.aspx.vb" Inherits="BelroLor.ChangeRequestReadingPane" %>
<%-- The printable view of a change request (?changerequestid; opened by CalendarSummary.aspx), the twin of
     printproblem.aspx: the reading pane's details with its e-mail alerts and its other history entries; "PDF" posts
     the view to report_download.aspx, which gives it back as a PDF. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Change request</title>
    <script type="text/javascript">
        function cmdExportPDF() {
            var f = document.getElementById("frmExport");
            f.FileName.value = document.title;
            f.HtmlContent.value = document.getElementById("divPrint").innerHTML;
            f.submit();
        }
    </script>

</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnChangeRequestID" runat="server" value="0" />
        <div class="noprint">
            <input type="button" value="Print" onclick="window.print();" />
            <input type="button" value="PDF" onclick="cmdExportPDF();" />
        </div>
        <div id="divPrint">
            <table class="printTable" width="100%">
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel2" runat="server" /></td><td><%# oChangeRequestDetails.ChangeRequestID.ToString %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel3" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.ChangeRequest) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel4" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.ChangeRequestType) %></td></tr>
                <tr><td class="fieldLabel">Received By</td><td><%# Server.HtmlEncode(oChangeRequestDetails.ReceivedBy) %></td></tr>
                <tr><td class="fieldLabel">Status</td><td><%# Server.HtmlEncode(oChangeRequestDetails.ChangeRequestStatus) %></td></tr>
                <tr><td class="fieldLabel">Logged</td><td><%# oDateFormat.DisplayFormat(oChangeRequestDetails.DateEntered, True) %></td></tr>
                <tr><td class="fieldLabel">Due Date</td><td><%# oDateFormat.DisplayFormat(oChangeRequestDetails.DueDate, True) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel8" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.QueueName) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel9" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.SkillGroupName) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel10" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.UserFirstName & " " & oChangeRequestDetails.UserLastName) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel11" runat="server" /></td><td><%# oChangeRequestDetails.PriorityID.ToString %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel12" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.Key1Text) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel13" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.Key2Text) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel14" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.Key3Text) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel5" runat="server" /></td><td><%# oChangeRequestDetails.Description %></td></tr>
                <tr><td class="fieldLabel">Planned</td><td><%# oDateFormat.DisplayFormat(oChangeRequestDetails.PlanStart, True) %> - <%# oDateFormat.DisplayFormat(oChangeRequestDetails.PlanEnd, True) %></td></tr>
                <tr><td class="fieldLabel">Justification</td><td><%# oChangeRequestDetails.Justification %></td></tr>
                <tr><td class="fieldLabel">Approval</td><td><%# Server.HtmlEncode(oChangeRequestDetails.PolicyName & " " & oChangeRequestDetails.ApprovalStatus) %></td></tr>
                <tr><td class="fieldLabel">Attachments</td><td><asp:Literal ID="ltChangeRequestAttachments" runat="server" /></td></tr>
            </table>
            <p class="headingText">Primary Requestor</p>
            <table class="printTable" width="100%">
                <tr><td class="fieldLabel">Company</td><td><%# Server.HtmlEncode(oChangeRequestDetails.CompanyName) %></td></tr>
                <tr><td class="fieldLabel">First Name</td><td><%# Server.HtmlEncode(oChangeRequestDetails.FirstName) %></td></tr>
                <tr><td class="fieldLabel">Last Name</td><td><%# Server.HtmlEncode(oChangeRequestDetails.LastName) %></td></tr>
                <tr><td class="fieldLabel">Email</td><td><%# Server.HtmlEncode(oChangeRequestDetails.Email) %></td></tr>
                <tr><td class="fieldLabel">Phone</td><td><%# Server.HtmlEncode(oChangeRequestDetails.Phone) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel15" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.Division) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel16" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.Department) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel17" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.Location) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel18" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.Computer) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel19" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.Username) %></td></tr>
            </table>
            <p class="headingText">Secondary Requestor</p>
            <table class="printTable" width="100%">
                <tr><td class="fieldLabel">Company</td><td><%# Server.HtmlEncode(oChangeRequestDetails.ReqCompanyName) %></td></tr>
                <tr><td class="fieldLabel">First Name</td><td><%# Server.HtmlEncode(oChangeRequestDetails.ReqFirstName) %></td></tr>
                <tr><td class="fieldLabel">Last Name</td><td><%# Server.HtmlEncode(oChangeRequestDetails.ReqLastName) %></td></tr>
                <tr><td class="fieldLabel">Email</td><td><%# Server.HtmlEncode(oChangeRequestDetails.ReqEmail) %></td></tr>
                <tr><td class="fieldLabel">Phone</td><td><%# Server.HtmlEncode(oChangeRequestDetails.ReqPhone) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel20" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.ReqDivision) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel21" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.ReqDepartment) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel22" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.ReqLocation) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel23" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.ReqComputer) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel24" runat="server" /></td><td><%# Server.HtmlEncode(oChangeRequestDetails.ReqUsername) %></td></tr>
            </table>
            <table class="printTable" width="100%">
                <tr><td class="headingText">E-mail Alerts</td></tr>
                <tr><td><%# Get_ChangeRequestAuditEntries(oChangeRequestDetails.ChangeRequestID, 1) %></td></tr>
                <tr><td class="headingText">History</td></tr>
                <tr><td><%# Get_ChangeRequestAuditEntries(oChangeRequestDetails.ChangeRequestID, 2) %></td></tr>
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
