<%@ Page Language="vb" Inherits="System.Web.Mvc.ViewPage" %>
<%-- AccountController.PasswordReset: the link of the reset mail. A known reset code gives the account's user;
     the new password goes to api/System/UpdateNewPassword with the username, e-mail, reset code and user. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <meta charset="utf-8" />
    <link href="<%= Url.Content("~/css/belrolor.css") %>" rel="stylesheet" type="text/css" />
    <title>belroLor - Password Reset</title>
    <script type="text/javascript">
        function cmdUpdatePassword() {
            var f = document.getElementById("frmPasswordReset");
            if (f.Password.value == "" || f.Password.value != f.ConfirmPassword.value) {
                document.getElementById("divResult").innerHTML = "The passwords do not match.";
                return false;
            }
            var req = new XMLHttpRequest();
            req.open("POST", "<%= Url.Content("~/api/System/UpdateNewPassword") %>", true);
            req.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
            req.onreadystatechange = function () {
                if (req.readyState != 4) return;
                var strResult = req.responseText;
                try { strResult = JSON.parse(req.responseText)[0]; } catch (e) { }
                document.getElementById("divResult").innerHTML = (strResult == "OK") ?
                    "Your password has been changed. <a href=\"<%= Url.Content("~/logon2.aspx") %>\">Sign in</a>" : strResult;
            };
            var a = ["Username", "UserEmail", "Password", "ResetCode", "UserID"], s = [];
            for (var i = 0; i < a.length; i++) s.push(a[i] + "=" + encodeURIComponent(f[a[i]].value));
            req.send(s.join("&"));
            return false;
        }
    </script>
</head>
<body>
    <div class="logon-panel">
        <p class="headingText">Password Reset</p>
<% If CInt(ViewData("UserID")) > 0 Then %>
        <form id="frmPasswordReset" onsubmit="return cmdUpdatePassword();">
            <input type="hidden" name="UserID" value="<%= CInt(ViewData("UserID")) %>" />
            <input type="hidden" name="ResetCode" value="<%= Html.Encode(ViewData("ResetCode")) %>" />
            <input type="hidden" name="Username" value="<%= Html.Encode(ViewData("Username")) %>" />
            <p class="systemtext">Username: <%= Html.Encode(ViewData("Username")) %></p>
            <p class="systemtext">E-mail address: <input type="text" name="UserEmail" class="Textbox" /></p>
            <p class="systemtext">New password: <input type="password" name="Password" class="Textbox" /></p>
            <p class="systemtext">Confirm password: <input type="password" name="ConfirmPassword" class="Textbox" /></p>
            <input type="submit" value="Change password" />
        </form>
<% Else %>
        <p class="errortext">This password reset link is not valid (or has been used already).</p>
        <p><a href="<%= Url.Content("~/Account/ForgotPassword") %>">Ask for a new link</a></p>
<% End If %>
        <div id="divResult" class="systemtext"></div>
    </div>
</body>
</html>
