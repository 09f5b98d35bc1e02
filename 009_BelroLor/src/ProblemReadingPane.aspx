<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ProblemReadingPane.aspx.vb" Inherits="BelroLor.ProblemReadingPane" %>
<%-- A problem's reading pane (?problemid): its details and requestors, read-only. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Problem</title>

</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnProblemID" runat="server" value="0" />
        <div id="divPrint">
            <table class="printTable" width="100%">
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel2" runat="server" /></td><td><%# oProblemDetails.ProblemID.ToString %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel3" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.Problem) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel4" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.ProblemType) %></td></tr>
                <tr><td class="fieldLabel">Received By</td><td><%# Server.HtmlEncode(oProblemDetails.ReceivedBy) %></td></tr>
                <tr><td class="fieldLabel">Status</td><td><%# Server.HtmlEncode(oProblemDetails.ProblemStatus) %></td></tr>
                <tr><td class="fieldLabel">Logged</td><td><%# oDateFormat.DisplayFormat(oProblemDetails.DateEntered, True) %></td></tr>
                <tr><td class="fieldLabel">Due Date</td><td><%# oDateFormat.DisplayFormat(oProblemDetails.DueDate, True) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel8" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.QueueName) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel9" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.SkillGroupName) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel10" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.UserFirstName & " " & oProblemDetails.UserLastName) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel11" runat="server" /></td><td><%# oProblemDetails.PriorityID.ToString %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel12" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.Key1Text) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel13" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.Key2Text) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel14" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.Key3Text) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel5" runat="server" /></td><td><%# oProblemDetails.Description %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel6" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.SolutionType) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel7" runat="server" /></td><td><%# oProblemDetails.Solution %></td></tr>
                <tr><td class="fieldLabel">Root Cause</td><td><%# oProblemDetails.RootCauseDetails %></td></tr>
                <tr><td class="fieldLabel">Workaround</td><td><%# Server.HtmlEncode(oProblemDetails.WorkaroundTitle) %><br /><%# oProblemDetails.WorkaroundDetails %></td></tr>
                <tr><td class="fieldLabel">Business Impact Analysis</td><td><%# oProblemDetails.BusinessImpactAnalysis %></td></tr>
                <tr><td class="fieldLabel">Technical Resources</td><td><%# oProblemDetails.TechnicalResources %></td></tr>
                <tr><td class="fieldLabel">Attachments</td><td><asp:Literal ID="ltProblemAttachments" runat="server" /></td></tr>
            </table>
            <p class="headingText">Primary Requestor</p>
            <table class="printTable" width="100%">
                <tr><td class="fieldLabel">Company</td><td><%# Server.HtmlEncode(oProblemDetails.CompanyName) %></td></tr>
                <tr><td class="fieldLabel">First Name</td><td><%# Server.HtmlEncode(oProblemDetails.FirstName) %></td></tr>
                <tr><td class="fieldLabel">Last Name</td><td><%# Server.HtmlEncode(oProblemDetails.LastName) %></td></tr>
                <tr><td class="fieldLabel">Email</td><td><%# Server.HtmlEncode(oProblemDetails.Email) %></td></tr>
                <tr><td class="fieldLabel">Phone</td><td><%# Server.HtmlEncode(oProblemDetails.Phone) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel15" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.Division) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel16" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.Department) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel17" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.Location) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel18" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.Computer) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel19" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.Username) %></td></tr>
            </table>
            <p class="headingText">Secondary Requestor</p>
            <table class="printTable" width="100%">
                <tr><td class="fieldLabel">Company</td><td><%# Server.HtmlEncode(oProblemDetails.ReqCompanyName) %></td></tr>
                <tr><td class="fieldLabel">First Name</td><td><%# Server.HtmlEncode(oProblemDetails.ReqFirstName) %></td></tr>
                <tr><td class="fieldLabel">Last Name</td><td><%# Server.HtmlEncode(oProblemDetails.ReqLastName) %></td></tr>
                <tr><td class="fieldLabel">Email</td><td><%# Server.HtmlEncode(oProblemDetails.ReqEmail) %></td></tr>
                <tr><td class="fieldLabel">Phone</td><td><%# Server.HtmlEncode(oProblemDetails.ReqPhone) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel20" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.ReqDivision) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel21" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.ReqDepartment) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel22" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.ReqLocation) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel23" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.ReqComputer) %></td></tr>
                <tr><td class="fieldLabel"><asp:Label ID="lblCustLabel24" runat="server" /></td><td><%# Server.HtmlEncode(oProblemDetails.ReqUsername) %></td></tr>
            </table>
        </div>
    </form>
</body>
</html>
