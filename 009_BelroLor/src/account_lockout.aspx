<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="account_lockout.aspx.vb" Inherits="BelroLor.account_lockout" %>
<%-- The older lockout page (?userid=N): why the account is locked and the minutes left (AccountLockoutTimer from the
     user's last failed attempt in tbl_UserLockout), counting down to the sign-in page; without a user, for a
     session marked locked (HD_LOCKOUT), the link to reset the account (password_reset.aspx). --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Account locked</title>
    <script type="text/javascript">
        var intCounter = <%# LockoutTimer %>;
        function cmdTick() {
            var el = document.getElementById("lockouttimer");
            if (!el) return;
            if (intCounter <= 0) { window.location = "logon2.aspx"; return; }
            var m = Math.ceil(intCounter / 60);
            el.innerHTML = m + (m > 1 ? " minutes" : " minute");
            intCounter--;
            window.setTimeout(cmdTick, 1000);
        }
    </script>
</head>
<body onload="cmdTick();">
    <form id="form1" runat="server">
        <div class="logon-panel">
            <p class="headingText"><asp:Label ID="lblHeading" runat="server" Text="belroLor - Account Locked" /></p>
            <div class="systemtext"><asp:Label ID="lblSysMsg" runat="server" Text="Your account is not locked. &lt;a href=&quot;logon2.aspx&quot;&gt;Sign in&lt;/a&gt;." /></div>
        </div>
    </form>
</body>
</html>
