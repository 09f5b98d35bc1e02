<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ReadingPane.aspx.vb" Inherits="GalneVo.ReadingPane" %>
<!DOCTYPE html>
<html>
<head><title>Call</title></head>
<body>
    <form id="Form1" method="post" runat="server">
        <input type="hidden" id="txtCallID" runat="server" />
        <asp:Image ID="imgCorporateLogo1" runat="server" />
        <table>
            <tr><td><asp:Label ID="lblCustLabel1" runat="server" Text="Call" /></td><td><%# oCallDetails.CallID %></td></tr>
            <tr><td>Subject</td><td><%# Server.HtmlEncode("" & oCallDetails.Problem) %></td></tr>
            <tr><td>Status</td><td><%# oCallDetails.CallStatus %></td></tr>
            <tr><td>Logged</td><td><%# DateEntered %></td></tr>
            <tr><td>Due</td><td><%# DueDate %></td></tr>
            <tr><td>Estimated solution</td><td><%# EstSolDate %></td></tr>
            <tr><td><asp:Label ID="lblLabel1" runat="server" Text="Description" /></td><td><%# oCallDetails.Description %></td></tr>
            <tr><td><asp:Label ID="lblLabel2" runat="server" Text="Solution" /></td><td><%# oCallDetails.Solution %></td></tr>
            <tr><td>Attachments</td><td><asp:Literal ID="ltCallAttachments" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel2" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel3" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel4" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel5" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel6" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel7" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel8" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel9" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel10" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel11" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel12" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel13" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel14" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel15" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel16" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel17" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel18" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel19" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel20" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel21" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel22" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel23" runat="server" /></td><td></td></tr>
            <tr><td><asp:Label ID="lblCustLabel24" runat="server" /></td><td></td></tr>
        </table>
    </form>
</body>
</html>
