<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="logon2.aspx.vb" Inherits="BelroLor.logon2" %>

<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Logon</title>

    <script type="text/javascript">

        // Enter in the password box signs in.
        function onPasswordKeypress(e) {
            var key = e.keyCode || e.which;
            if (key == 13) {
                cmdLogon(0);
                return false;
            }
            return true;
        }

        // 0: the user's own profile (username, password and the picture's code);
        // AZUREAD / FACEBOOK / GOOGLE: the external sign-in the server starts.
        function cmdLogon(strType) {
            document.form1.hdnLoginType.value = strType;
            document.form1.submit();
        }

        // A new picture: the page is asked for again.
        function cmdRefreshCaptcha() {
            document.form1.hdnCaptchaRefresh.value = "1";
            window.location = "logon2.aspx";
        }

    </script>
</head>

<body>
    <!-- #INCLUDE FILE="includes/inc_header_ng.aspx" -->
    <form id="form1" runat="server" autocomplete="off">
        <input type="hidden" id="hdnLoginType" runat="server" value="" />
        <input type="hidden" id="hdnCaptchaRefresh" runat="server" value="" />

        <div class="logon-panel">
            <p class="headingText">Sign in</p>

            <label for="txtUsername">Username</label>
            <input type="text" id="txtUsername" runat="server" class="form-control" maxlength="255" />

            <label for="txtPassword">Password</label>
            <input type="password" id="txtPassword" runat="server" class="form-control" maxlength="255" />

            <label for="txtVerifyCode">Enter the code shown</label>
            <asp:PlaceHolder ID="plchCaptcha" runat="server" />
            <a href="javascript:cmdRefreshCaptcha();">New code</a>
            <input type="text" id="txtVerifyCode" name="txtVerifyCode" class="form-control" maxlength="10" autocomplete="off" />

            <label><input type="checkbox" id="chkRememberMe" runat="server" /> Remember me on this computer</label>

            <p class="errortext"><asp:Label ID="lblSysMsg" runat="server" /></p>

            <input type="button" id="btnSubmit" runat="server" class="btn btn-primary" value="Sign in" onclick="cmdLogon(0);" />
            <input type="button" class="btn" value="Azure AD" onclick="cmdLogon('AZUREAD');" />
        </div>
    </form>
    <!-- #INCLUDE FILE="includes/inc_footmain_ng.aspx" -->
    <!-- #INCLUDE FILE="includes/inc_footer_ng.aspx" -->
</body>
</html>
