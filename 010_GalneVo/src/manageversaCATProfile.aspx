<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manageversaCATProfile.aspx.vb" Inherits="GalneVo.manageversaCATProfile" %>
<!DOCTYPE html>
<html>
<head>
    <title>My Profile</title>
    <script type="text/javascript">
        function cmdPWDChange() { document.getElementById('pwdupdate').value = '1'; }
        function cmdOK() { document.forms[0].submit(); }
        function cmdCancel() { location.href = 'close.htm'; }
    </script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <input type="hidden" id="hdnPassword" runat="server" />
        <input type="hidden" id="pwdupdate" runat="server" />
        <input type="hidden" id="hdnCID" runat="server" />
        <table>
            <tr><td>Username</td><td><asp:TextBox ID="txtUsername" runat="server" /></td></tr>
            <tr><td>Can log on</td><td><asp:CheckBox ID="cbLog" runat="server" /></td></tr>
            <tr><td>Password</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></td></tr>
            <tr><td>New password</td><td><asp:TextBox ID="txtNewPassword" runat="server" TextMode="Password" /></td></tr>
            <tr><td>Confirm password</td><td><asp:TextBox ID="txtConfirmPassword" runat="server" TextMode="Password" /></td></tr>
            <tr><td>Title</td><td><asp:TextBox ID="txtTitle" runat="server" /></td></tr>
            <tr><td>First name</td><td><asp:TextBox ID="txtFirstName" runat="server" /></td></tr>
            <tr><td>Known as</td><td><asp:TextBox ID="txtKnownAs" runat="server" /></td></tr>
            <tr><td>Middle name</td><td><asp:TextBox ID="txtMiddleName" runat="server" /></td></tr>
            <tr><td>Last name</td><td><asp:TextBox ID="txtLastName" runat="server" /></td></tr>
            <tr><td>Company</td><td><asp:TextBox ID="txtCompany" runat="server" /></td></tr>
            <tr><td>Job title</td><td><asp:TextBox ID="txtJobTitle" runat="server" /></td></tr>
            <tr><td>Employee number</td><td><input type="text" id="txtEmployeeNumber" runat="server" /></td></tr>
            <tr><td>Organisation 1</td><td><input type="text" id="txtOrgLevel1" runat="server" /></td></tr>
            <tr><td>Organisation 2</td><td><input type="text" id="txtOrgLevel2" runat="server" /></td></tr>
            <tr><td>Organisation 3</td><td><input type="text" id="txtOrgLevel3" runat="server" /></td></tr>
            <tr><td>Organisation 4</td><td><input type="text" id="txtOrgLevel4" runat="server" /></td></tr>
            <tr><td>Site</td><td><input type="text" id="txtSite" runat="server" /></td></tr>
            <tr><td>Cost centre</td><td><input type="text" id="txtCostCentre" runat="server" /></td></tr>
            <tr><td>Computer number</td><td><input type="text" id="txtComputerNumber" runat="server" /></td></tr>
            <tr><td>Street</td><td><asp:TextBox ID="txtStreet" runat="server" /></td></tr>
            <tr><td>City</td><td><asp:TextBox ID="txtCity" runat="server" /></td></tr>
            <tr><td>State</td><td><asp:TextBox ID="txtState" runat="server" /></td></tr>
            <tr><td>Zip</td><td><asp:TextBox ID="txtZip" runat="server" /></td></tr>
            <tr><td>Country</td><td><asp:TextBox ID="txtCountry" runat="server" /></td></tr>
            <tr><td>Phone</td><td><asp:TextBox ID="txtPhone" runat="server" /></td></tr>
            <tr><td>Fax</td><td><asp:TextBox ID="txtFax" runat="server" /></td></tr>
            <tr><td>Mobile</td><td><asp:TextBox ID="txtMobile" runat="server" /></td></tr>
            <tr><td>E-mail</td><td><asp:TextBox ID="txtEmail" runat="server" /></td></tr>
            <tr><td>Web</td><td><asp:TextBox ID="txtWeb" runat="server" /></td></tr>
            <tr><td>Home street</td><td><asp:TextBox ID="txtHomeStreet" runat="server" /></td></tr>
            <tr><td>Home city</td><td><asp:TextBox ID="txtHomeCity" runat="server" /></td></tr>
            <tr><td>Home state</td><td><asp:TextBox ID="txtHomeState" runat="server" /></td></tr>
            <tr><td>Home zip</td><td><asp:TextBox ID="txtHomeZip" runat="server" /></td></tr>
            <tr><td>Home country</td><td><asp:TextBox ID="txtHomeCountry" runat="server" /></td></tr>
            <tr><td>Home phone</td><td><asp:TextBox ID="txtHomePhone" runat="server" /></td></tr>
            <tr><td>Home fax</td><td><asp:TextBox ID="txtHomeFax" runat="server" /></td></tr>
            <tr><td>Home mobile</td><td><asp:TextBox ID="txtHomeMobile" runat="server" /></td></tr>
            <tr><td>Home e-mail</td><td><asp:TextBox ID="txtHomeEmail" runat="server" /></td></tr>
            <tr><td>Home web</td><td><asp:TextBox ID="txtHomeWeb" runat="server" /></td></tr>
        </table>
        <input type="button" id="btnOK" runat="server" value="OK" onclick="cmdOK();" />
        <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="cmdCancel();" />
        <input type="button" id="btnCancel_2" runat="server" value="Close" onclick="cmdCancel();" />
    </form>
</body>
</html>
