<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_velverex_profile.aspx.vb" Inherits="GalneVo.managevelveRexProfile" %>
<%@ Register TagPrefix="portal" Namespace="GalneVo" Assembly="GalneVo" %>
<!DOCTYPE html>
<html>
<head>
    <title>My Contact Details</title>
    <script type="text/javascript">
        function cmdPWDChange() { document.getElementById('pwdupdate').value = '1'; }
        function cmdOK() {
            if (document.getElementById('pwdupdate').value == '1' && document.getElementById('txtNewPassword').value != document.getElementById('txtConfirmPassword').value) { alert('The new passwords differ.'); return; }
            document.forms[0].submit();
        }
        function cmdCancel() { location.href = '../../close.htm'; }
    </script>
</head>
<body>
    <form id="form1" method="post" runat="server">
        <input type="hidden" id="hdnPassword" runat="server" />
        <input type="hidden" id="pwdupdate" runat="server" value="0" />
        <table>
            <tr><td>Username</td><td><asp:TextBox ID="txtUsername" runat="server" /></td></tr>
            <tr><td>Password</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></td></tr>
            <tr><td>New password</td><td><asp:TextBox ID="txtNewPassword" runat="server" TextMode="Password" onchange="cmdPWDChange();" /></td></tr>
            <tr><td>Confirm password</td><td><asp:TextBox ID="txtConfirmPassword" runat="server" TextMode="Password" /></td></tr>
            <tr><td>Salutation</td><td><input type="text" id="txtSalutation" runat="server" /></td></tr>
            <tr><td>First name</td><td><input type="text" id="txtFirstName" runat="server" /></td></tr>
            <tr><td>Middle name</td><td><input type="text" id="txtMiddleName" runat="server" /></td></tr>
            <tr><td>Last name</td><td><input type="text" id="txtLastName" runat="server" /></td></tr>
            <tr><td>Known as</td><td><input type="text" id="txtKnownAs" runat="server" /></td></tr>
            <tr><td>Postnominals</td><td><input type="text" id="txtPostnominals" runat="server" /></td></tr>
            <tr><td>Job title</td><td><input type="text" id="txtJobTitle" runat="server" /></td></tr>
            <tr><td>Company</td><td><input type="text" id="txtCompany" runat="server" /></td></tr>
            <tr><td>Business street 1</td><td><input type="text" id="txtBStreet1" runat="server" /></td></tr>
            <tr><td>Business street 2</td><td><input type="text" id="txtBStreet2" runat="server" /></td></tr>
            <tr><td>Business street 3</td><td><input type="text" id="txtBStreet3" runat="server" /></td></tr>
            <tr><td>Business city</td><td><input type="text" id="txtBCity" runat="server" /></td></tr>
            <tr><td>Business state</td><td><portal:PortalSelect id="selBStates" runat="server"></portal:PortalSelect></td></tr>
            <tr><td>Business post code</td><td><input type="text" id="txtBPCode" runat="server" /></td></tr>
            <tr><td>Business country</td><td><portal:PortalSelect id="selBCountries" runat="server"></portal:PortalSelect></td></tr>
            <tr><td>Business phone 1</td><td><input type="text" id="txtBPhone1" runat="server" /></td></tr>
            <tr><td>Business phone 2</td><td><input type="text" id="txtBPhone2" runat="server" /></td></tr>
            <tr><td>Business phone 3</td><td><input type="text" id="txtBPhone3" runat="server" /></td></tr>
            <tr><td>Business fax 1</td><td><input type="text" id="txtBFax1" runat="server" /></td></tr>
            <tr><td>Business fax 2</td><td><input type="text" id="txtBFax2" runat="server" /></td></tr>
            <tr><td>Business e-mail 1</td><td><input type="text" id="txtBEmail1" runat="server" /></td></tr>
            <tr><td>Business e-mail 2</td><td><input type="text" id="txtBEmail2" runat="server" /></td></tr>
            <tr><td>Business web</td><td><input type="text" id="txtBWebURL" runat="server" /></td></tr>
            <tr><td>Business FTP</td><td><input type="text" id="txtBFTP" runat="server" /></td></tr>
            <tr><td>Home street 1</td><td><input type="text" id="txtHStreet1" runat="server" /></td></tr>
            <tr><td>Home street 2</td><td><input type="text" id="txtHStreet2" runat="server" /></td></tr>
            <tr><td>Home street 3</td><td><input type="text" id="txtHStreet3" runat="server" /></td></tr>
            <tr><td>Home city</td><td><input type="text" id="txtHCity" runat="server" /></td></tr>
            <tr><td>Home state</td><td><portal:PortalSelect id="selHStates" runat="server"></portal:PortalSelect></td></tr>
            <tr><td>Home post code</td><td><input type="text" id="txtHPCode" runat="server" /></td></tr>
            <tr><td>Home country</td><td><portal:PortalSelect id="selHCountries" runat="server"></portal:PortalSelect></td></tr>
            <tr><td>Home phone 1</td><td><input type="text" id="txtHPhone1" runat="server" /></td></tr>
            <tr><td>Home phone 2</td><td><input type="text" id="txtHPhone2" runat="server" /></td></tr>
            <tr><td>Home phone 3</td><td><input type="text" id="txtHPhone3" runat="server" /></td></tr>
            <tr><td>Home fax 1</td><td><input type="text" id="txtHFax1" runat="server" /></td></tr>
            <tr><td>Home fax 2</td><td><input type="text" id="txtHFax2" runat="server" /></td></tr>
            <tr><td>Home e-mail 1</td><td><input type="text" id="txtHEmail1" runat="server" /></td></tr>
            <tr><td>Home e-mail 2</td><td><input type="text" id="txtHEmail2" runat="server" /></td></tr>
            <tr><td>Home web</td><td><input type="text" id="txtHWebURL" runat="server" /></td></tr>
            <tr><td>Home FTP</td><td><input type="text" id="txtHFTP" runat="server" /></td></tr>
        </table>
        <input type="button" id="btnOK" runat="server" value="OK" onclick="cmdOK();" />
        <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="cmdCancel();" />
    </form>
</body>
</html>
