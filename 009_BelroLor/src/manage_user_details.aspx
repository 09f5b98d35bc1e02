<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_user_details.aspx.vb" Inherits="BelroLor.manage_user_details" ValidateRequest="false" %>
<%-- A user's details (?userid=N; none or 0 = new user; &profile=1 = the user's own profile). OK posts the
     form (txtSignature from the signature box; pwdupdate=1 once the password box was entered); the page
     comes back with errorcode 0 saved, 1 username taken, 2 no more users allowed by the licence. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - User details</title>
    <script type="text/javascript">

        function cmdPWDChange() {
            var f = document.Form1;
            if (f.pwdupdate.value != "1") { f.pwdupdate.value = "1"; f.txtPassword.value = ""; }
        }

        function cmdOK() {
            var f = document.Form1;
            f.txtSignature.value = document.getElementById("divSignature").innerHTML;
            f.submit();
        }

        function init() {
            var strCode = document.Form1.errorcode.value;
            var msg = { "0": "The user has been saved.", "1": "This username is already in use: choose another.",
                        "2": "The licence allows no more users: the user was not added." }[strCode];
            if (msg) document.getElementById("divMessage").innerHTML = msg;
        }

    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="userid" runat="server" />
        <input type="hidden" id="pwdupdate" runat="server" value="0" />
        <input type="hidden" id="errorcode" runat="server" />
        <input type="hidden" id="hdnAliasUsername" runat="server" />
        <input type="hidden" id="hdnProfileUpdate" runat="server" value="0" />
        <input type="hidden" id="txtSignature" runat="server" />
        <div class="panel">
            <p class="headingText">User details <asp:Label ID="lblUserID" runat="server" /></p>
            <p id="divMessage" class="errortext"></p>
            <table class="table">
                <tr><td><label for="txtUsername">Username</label></td><td><asp:TextBox ID="txtUsername" runat="server" CssClass="form-control" /></td>
                    <td><label for="txtPassword">Password</label></td><td><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" CssClass="form-control" /></td></tr>
                <tr><td><label for="lstUserType">User type</label></td><td><asp:DropDownList ID="lstUserType" runat="server" CssClass="form-control" /></td>
                    <td><label for="lstDefaultQueue">Default view</label></td><td><asp:DropDownList ID="lstDefaultQueue" runat="server" CssClass="form-control" /></td></tr>
                <tr><td><label for="lstScreenSaver">Screen saver (minutes)</label></td><td><asp:DropDownList ID="lstScreenSaver" runat="server" CssClass="form-control" /></td>
                    <td><label id="lblUserTheme" runat="server" for="lstUserTheme">Theme</label></td><td><asp:DropDownList ID="lstUserTheme" runat="server" CssClass="form-control" /></td></tr>
                <tr><td><label for="lstTimezone">Time zone</label></td><td><asp:DropDownList ID="lstTimezone" runat="server" CssClass="form-control" /></td>
                    <td><label for="lstRegion">Region</label></td><td><asp:DropDownList ID="lstRegion" runat="server" CssClass="form-control" /></td></tr>
                <tr><td colspan="4">
                    <asp:CheckBox ID="cbLog" runat="server" Text="Can log on" />
                    <asp:CheckBox ID="cbAssign" runat="server" />
                    <asp:CheckBox ID="cbReports" runat="server" Text="Can run reports" />
                    <asp:CheckBox ID="cbAdminReports" runat="server" Text="Can run admin reports" />
                    <asp:CheckBox ID="cbManageAssets" runat="server" Text="Can manage assets" />
                    <asp:CheckBox ID="cbManageLibrary" runat="server" Text="Can manage documents" />
                    <asp:CheckBox ID="cbArchiveUser" runat="server" Text="Archived" />
                    <asp:CheckBox ID="chkRemoveCookies" runat="server" Text="Remove remembered sign-in" /><br />
                    <input type="checkbox" id="cbCannotChangePassword" runat="server" /><label for="cbCannotChangePassword">Cannot change password</label>
                    <input type="checkbox" id="cbMustChangePassword" runat="server" /><label for="cbMustChangePassword">Must change password at next logon</label>
                    <input type="checkbox" id="cbPasswordNeverExpires" runat="server" /><label for="cbPasswordNeverExpires">Password never expires</label>
                </td></tr>
                <tr><td><label for="lstTitle">Title</label></td><td><asp:DropDownList ID="lstTitle" runat="server" CssClass="form-control" /></td>
                    <td><label for="txtJobTitle">Job title</label></td><td><asp:TextBox ID="txtJobTitle" runat="server" CssClass="form-control" /></td></tr>
                <tr><td><label for="txtFirstName">First name</label></td><td><asp:TextBox ID="txtFirstName" runat="server" CssClass="form-control" /></td>
                    <td><label for="txtLastName">Last name</label></td><td><asp:TextBox ID="txtLastName" runat="server" CssClass="form-control" /></td></tr>
                <tr><td><label for="txtOrganisation">Organisation</label></td><td><asp:TextBox ID="txtOrganisation" runat="server" CssClass="form-control" /></td>
                    <td><label for="txtAddress">Address</label></td><td><asp:TextBox ID="txtAddress" runat="server" CssClass="form-control" /></td></tr>
                <tr><td><label for="txtCity">City</label></td><td><asp:TextBox ID="txtCity" runat="server" CssClass="form-control" /></td>
                    <td><label for="txtState">State</label></td><td><asp:TextBox ID="txtState" runat="server" CssClass="form-control" /></td></tr>
                <tr><td><label for="txtZip">Zip</label></td><td><asp:TextBox ID="txtZip" runat="server" CssClass="form-control" /></td>
                    <td><label for="txtCountry">Country</label></td><td><asp:TextBox ID="txtCountry" runat="server" CssClass="form-control" /></td></tr>
                <tr><td><label for="txtHome">Home</label></td><td><asp:TextBox ID="txtHome" runat="server" CssClass="form-control" /></td>
                    <td><label for="txtWork">Work</label></td><td><asp:TextBox ID="txtWork" runat="server" CssClass="form-control" /></td></tr>
                <tr><td><label for="txtMobile">Mobile</label></td><td><asp:TextBox ID="txtMobile" runat="server" CssClass="form-control" /></td>
                    <td><label for="txtPage">Pager</label></td><td><asp:TextBox ID="txtPage" runat="server" CssClass="form-control" /></td></tr>
                <tr><td><label for="txtEmail">Email</label></td><td colspan="3"><asp:TextBox ID="txtEmail" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Signature</td><td colspan="3"><div id="divSignature" runat="server" contenteditable="true" class="form-control" style="min-height:60px"></div></td></tr>
                <tr><td><label for="txtNotes">Notes</label></td><td colspan="3"><asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" Rows="3" CssClass="form-control" /></td></tr>
            </table>
            <input type="button" id="btnOK" runat="server" class="btn btn-primary" value="OK" onclick="cmdOK();" />
            <input type="button" id="btnCancel" runat="server" class="btn" value="Cancel" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
