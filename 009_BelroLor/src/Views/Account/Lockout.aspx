<%@ Page Language="vb" Inherits="System.Web.Mvc.ViewPage" %>
<%-- AccountController.Lockout: why the account is locked and the countdown to the next try; at zero the
     lockout mark of the session is cleared (RedirectToLogon) and the sign-in page opens again. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <meta charset="utf-8" />
    <link href="<%= Url.Content("~/css/belrolor.css") %>" rel="stylesheet" type="text/css" />
    <title><%= Html.Encode(ViewData("HeadingText")) %></title>
    <script type="text/javascript">
        var intCounter = <%= CInt(ViewData("LockoutTimer")) %>;

        function cmdPasswordReset() {
            window.open("<%= Url.Content("~/Account/ForgotPassword") %>");
        }

        function cmdTick() {
            var el = document.getElementById("spnCounter");
            if (intCounter <= 0) {
                var req = new XMLHttpRequest();
                req.open("POST", "<%= Url.Content("~/Account/RedirectToLogon") %>", true);
                req.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
                req.onreadystatechange = function () {
                    if (req.readyState == 4) window.location = "<%= Url.Content("~/logon2.aspx") %>";
                };
                req.send("SessionName=HD_LOCKOUT");
                return;
            }
            el.innerHTML = Math.floor(intCounter / 60) + ":" + ("0" + (intCounter % 60)).slice(-2);
            intCounter--;
            window.setTimeout(cmdTick, 1000);
        }
    </script>
</head>
<body onload="cmdTick();">
    <div class="logon-panel">
        <p class="headingText"><%= Html.Encode(ViewData("HeadingText")) %></p>
        <div id="divLockout"><%= ViewData("SystemText") %></div>
        <p class="systemtext">You can sign in again in <span id="spnCounter"></span>.</p>
    </div>
</body>
</html>
