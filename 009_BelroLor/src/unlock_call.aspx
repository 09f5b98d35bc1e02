<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="unlock_call.aspx.vb" Inherits="BelroLor.unlock_call" %>
<%-- Releases a call's lock (?callid=N) for its holder or an administrator; opened by the lists'
     lock icon (in a hidden frame or pop-up), it shows nothing but closes itself. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <title>Unlock</title>
</head>
<body onload="if (window.opener) window.close();">
    <form id="Form1" runat="server">
        <p id="divUnlocked">Unlock requested.</p>
    </form>
</body>
</html>
