<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="VersaCAT.Contacts.aspx.vb" Inherits="BelroLor.VersaCAT_Contact" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Client access contact</title>

    <script type="text/javascript">

        // A click in the password box means a new password is typed: the save stores it (pwdupdate = 1),
        // otherwise the stored one is kept.
        function cmdPWDChange() {
            var f = document.Form1;
            if (f.pwdupdate.value != "1") { f.pwdupdate.value = "1"; f.txtPassword.value = ""; }
        }

        function cmdOK() {
            document.Form1.submit();
        }

        function cmdCancel() {
            window.close();
        }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnRecNum" runat="server" />
        <input type="hidden" id="hdnPassword" runat="server" />
        <input type="hidden" id="pwdupdate" runat="server" value="0" />
        <input type="hidden" id="hdnCID" runat="server" />
        <input type="hidden" id="hdnEmployeeNumber" runat="server" />
        <input type="hidden" id="hdnOrgLevel1" runat="server" />
        <input type="hidden" id="hdnOrgLevel2" runat="server" />
        <input type="hidden" id="hdnOrgLevel3" runat="server" />
        <input type="hidden" id="hdnOrgLevel4" runat="server" />
        <input type="hidden" id="hdnSite" runat="server" />
        <input type="hidden" id="hdnCostCentre" runat="server" />
        <input type="hidden" id="hdnComputerNumber" runat="server" />

        <table class="form-table">
            <tr><td>Username</td><td><asp:TextBox ID="txtUsername" runat="server" /></td>
                <td>Can sign in</td><td><asp:CheckBox ID="cbLog" runat="server" /></td></tr>
            <tr><td>Password</td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></td><td></td><td></td></tr>
            <tr><td>Title</td><td><asp:TextBox ID="txtTitle" runat="server" /></td>
                <td>First name</td><td><asp:TextBox ID="txtFirstName" runat="server" /></td></tr>
            <tr><td>Known as</td><td><asp:TextBox ID="txtKnownAs" runat="server" /></td>
                <td>Middle name</td><td><asp:TextBox ID="txtMiddleName" runat="server" /></td></tr>
            <tr><td>Surname</td><td><asp:TextBox ID="txtLastName" runat="server" /></td>
                <td>Company</td><td><asp:TextBox ID="txtCompany" runat="server" /></td></tr>
            <tr><td>Job title</td><td><asp:TextBox ID="txtJobTitle" runat="server" /></td><td></td><td></td></tr>
            <tr><th colspan="2">Business</th><th colspan="2">Home</th></tr>
            <tr><td>Street</td><td><asp:TextBox ID="txtStreet" runat="server" /></td><td>Street</td><td><asp:TextBox ID="txtHomeStreet" runat="server" /></td></tr>
            <tr><td>City</td><td><asp:TextBox ID="txtCity" runat="server" /></td><td>City</td><td><asp:TextBox ID="txtHomeCity" runat="server" /></td></tr>
            <tr><td>State</td><td><asp:TextBox ID="txtState" runat="server" /></td><td>State</td><td><asp:TextBox ID="txtHomeState" runat="server" /></td></tr>
            <tr><td>Zip</td><td><asp:TextBox ID="txtZip" runat="server" /></td><td>Zip</td><td><asp:TextBox ID="txtHomeZip" runat="server" /></td></tr>
            <tr><td>Country</td><td><asp:TextBox ID="txtCountry" runat="server" /></td><td>Country</td><td><asp:TextBox ID="txtHomeCountry" runat="server" /></td></tr>
            <tr><td>Phone</td><td><asp:TextBox ID="txtPhone" runat="server" /></td><td>Phone</td><td><asp:TextBox ID="txtHomePhone" runat="server" /></td></tr>
            <tr><td>Fax</td><td><asp:TextBox ID="txtFax" runat="server" /></td><td>Fax</td><td><asp:TextBox ID="txtHomeFax" runat="server" /></td></tr>
            <tr><td>Mobile</td><td><asp:TextBox ID="txtMobile" runat="server" /></td><td>Mobile</td><td><asp:TextBox ID="txtHomeMobile" runat="server" /></td></tr>
            <tr><td>E-mail</td><td><asp:TextBox ID="txtEmail" runat="server" /></td><td>E-mail</td><td><asp:TextBox ID="txtHomeEmail" runat="server" /></td></tr>
            <tr><td>Web</td><td><asp:TextBox ID="txtWeb" runat="server" /></td><td>Web</td><td><asp:TextBox ID="txtHomeWeb" runat="server" /></td></tr>
            <tr><td>Notes</td><td colspan="3"><asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" Rows="4" Width="100%" /></td></tr>
        </table>
        <div class="toolbar">
            <input type="button" id="btnOK" runat="server" value="OK" onclick="cmdOK();" />
            <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="cmdCancel();" />
        </div>
    </form>
</body>
</html>
