<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ReadingPane.aspx.vb" Inherits="GalneVo.ReadingPane" %>
<!DOCTYPE html>
<html>
<head><title>Call</title></head>
<body>
    <form id="Form1" method="post" runat="server">
        <input type="hidden" id="txtCallID" runat="server" />
        <asp:Image ID="imgCorporateLogo1" runat="server" />
        <h3><asp:Label ID="lblCustLabel1" runat="server" Text="Call" /></h3>
        <table>
            <tr><td><asp:Label ID="lblCustLabel2" runat="server" /></td><td><%# oCallDetails.CallID %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel3" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.Problem) %></td></tr>
            <tr><td>Status</td><td><%# oCallDetails.CallStatus %></td></tr>
            <tr><td>Logged</td><td><%# DateEntered %></td></tr>
            <tr><td>Due</td><td><%# DueDate %></td></tr>
            <tr><td>Estimated solution</td><td><%# EstSolDate %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel4" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.CallType) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel8" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.QueueName) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel9" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.SkillGroupName) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel10" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.UserFullName) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel11" runat="server" /></td><td><%# oCallDetails.PriorityID %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel12" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.Key1Text) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel13" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.Key2Text) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel14" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.Key3Text) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel5" runat="server" /></td><td><%# oCallDetails.Description %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel6" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.SolutionType) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel7" runat="server" /></td><td><%# oCallDetails.Solution %></td></tr>
            <tr><td>Attachments</td><td><asp:Literal ID="ltCallAttachments" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel15" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.Division) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel16" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.Department) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel17" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.Location) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel18" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.Computer) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel19" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.Username) %></td></tr>
            <tr><td colspan="2"><b>Secondary requestor</b></td></tr>
            <tr><td><asp:Label ID="lblCustLabel20" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.ReqDivision) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel21" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.ReqDepartment) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel22" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.ReqLocation) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel23" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.ReqComputer) %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel24" runat="server" /></td><td><%# Server.HtmlEncode("" & oCallDetails.ReqUsername) %></td></tr>
        </table>
    </form>
</body>
</html>
