<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="logon1.aspx.vb" Inherits="GalneVo.Logon1" %>
<!DOCTYPE html>
<html>
<head>
    <title><asp:Literal ID="ltPageTitle" runat="server" /></title>
    <script type="text/javascript">
        function initialise() { var u = document.getElementById('txtUsername'); if (u) u.focus(); }
        function cmdSubmit() { document.getElementById('hdnReminder').value = '0'; document.forms[0].submit(); }
        function cmdReminder() { document.getElementById('hdnReminder').value = '1'; document.forms[0].submit(); }
        function Check_Keys() { if (window.event && window.event.keyCode == 13) { cmdSubmit(); return false; } return true; }
    </script>
</head>
<body id="pgBody" runat="server">
    <form id="Form1" method="post" runat="server">
        <input type="hidden" id="hdnPassword" runat="server" />
        <input type="hidden" id="hdnReminder" runat="server" value="0" />
        <table>
            <tr><td colspan="2"><h3>Log on</h3></td></tr>
            <tr><td>Username</td><td><asp:TextBox ID="txtUsername" runat="server" /></td></tr>
            <tr><td>Password</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></td></tr>
            <tr><td></td><td><asp:Button ID="btnLogon" runat="server" Text="Log on" /></td></tr>
            <tr><td colspan="2"><asp:Label ID="lblLabel1" runat="server" ForeColor="Red" /></td></tr>
            <tr id="trReminderLink" runat="server">
                <td>Forgotten your password? E-mail</td>
                <td><asp:TextBox ID="txtEmail" runat="server" /> <input type="button" value="Send reminder" onclick="cmdReminder();" /></td>
            </tr>
            <tr><td colspan="2"><asp:Label ID="lblLabel2" runat="server" /></td></tr>
        </table>
    </form>
</body>
</html>
