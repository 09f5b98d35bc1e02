<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ApprovalReadingPane.aspx.vb" Inherits="GalneVo.ApprovalReadingPane" %>
<!DOCTYPE html>
<html>
<head><title>Change request</title></head>
<body>
    <form id="form1" method="post" runat="server">
        <input type="hidden" id="hdnChangeRequestID" runat="server" />
        <table>
            <tr><td><asp:Label ID="lblCustLabel2" runat="server" /></td><td><%# oChangeRequestDetails.ChangeRequestID %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel3" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.ChangeRequest) %></td></tr>
            <tr><td>Approval status</td><td><%# oChangeRequestDetails.ApprovalStatus %></td></tr>
            <tr><td>Logged</td><td><%# DateEntered %></td></tr>
            <tr><td>Due</td><td><%# DueDate %></td></tr>
            <tr><td>Estimated solution</td><td><%# EstSolDate %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel4" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.ChangeRequestType) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel8" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.QueueName) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel9" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.SkillGroupName) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel10" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.UserFullName) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel11" runat="server" /></td><td><%# oChangeRequestDetails.PriorityID %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel12" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.Key1Text) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel13" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.Key2Text) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel14" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.Key3Text) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel5" runat="server" /></td><td><%# oChangeRequestDetails.Description %></td></tr>
            <tr><td>Policy</td><td><%# Instructions %></td></tr>
            <tr><td>Attachments</td><td><asp:Literal ID="ltChangeRequestAttachments" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel15" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.Division) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel16" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.Department) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel17" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.Location) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel18" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.Computer) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel19" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.Username) %></td></tr>
            <tr><td colspan="2"><b>Secondary requestor</b></td></tr>
            <tr><td><asp:Label ID="lblCustLabel20" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.ReqDivision) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel21" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.ReqDepartment) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel22" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.ReqLocation) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel23" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.ReqComputer) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel24" runat="server" /></td><td><%# Server.HtmlEncode("" & oChangeRequestDetails.ReqUsername) %></td></tr>
        </table>
        <h4>Updates</h4>
        <%# Get_ChangeRequestAuditEntries(oChangeRequestDetails.ChangeRequestID, 1) %>
        <h4>Approvals</h4>
        <%# Get_ChangeRequestAuditEntries(oChangeRequestDetails.ChangeRequestID, 2) %>
    </form>
</body>
</html>
