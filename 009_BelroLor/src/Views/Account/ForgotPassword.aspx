<%@ Page Language="vb" Inherits="System.Web.Mvc.ViewPage" %>
<%-- AccountController.ForgotPassword: the user gives the e-mail address of the account; api/System/EmailPasswordReset
     queues the reset mail (with the link to Account/PasswordReset/<code>) for the mail-out service. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <meta charset="utf-8" />
    <link href="<%= Url.Content("~/css/belrolor.css") %>" rel="stylesheet" type="text/css" />
    <title>belroLor - Forgot Your Username / Password</title>
    <script type="text/javascript">
        function cmdSendReset() {
            var req = new XMLHttpRequest();
            req.open("POST", "<%= Url.Content("~/api/System/EmailPasswordReset") %>", true);
            req.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
            req.onreadystatechange = function () {
                if (req.readyState != 4) return;
                var strResult = req.responseText;
                try { strResult = JSON.parse(req.responseText)[0]; } catch (e) { }
                document.getElementById("divResult").innerHTML = (strResult == "OK") ?
                    "An e-mail with the link to reset your password has been sent to you." : strResult;
            };
            req.send("EmailAddress=" + encodeURIComponent(document.getElementById("EmailAddress").value));
            return false;
        }
    </script>
</head>
<body>
    <div class="logon-panel">
        <p class="headingText">Forgot Your Username / Password</p>
        <form id="frmForgotPassword" onsubmit="return cmdSendReset();">
            <p class="systemtext">Enter the e-mail address of your account:</p>
            <input type="text" id="EmailAddress" name="EmailAddress" class="Textbox" />
            <input type="submit" value="Send" />
        </form>
        <div id="divResult" class="systemtext"></div>
        <p><a href="<%= Url.Content("~/logon2.aspx") %>">Back to sign in</a></p>
    </div>
</body>
</html>
