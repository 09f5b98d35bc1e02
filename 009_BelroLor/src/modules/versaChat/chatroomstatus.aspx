<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="../../chatroomstatus.aspx.vb" Inherits="BelroLor.chatroomstatus" %>
<%-- The chat status in main.aspx's status bar (ifmChatStatus): the user's versaChat state written into the bar's
     versaChat link (divChat), looked at again every minute. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <meta charset="utf-8" />
    <title>versaChat status</title>
    <script type="text/javascript">
        function init() {
            try { window.parent.document.getElementById("divChat").innerHTML = "versaChat (" + document.form1.hdnChatStatus.value + ")"; } catch (err) { }
            window.setTimeout(function () { window.location.reload(); }, 60000);
        }
    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server">
        <input type="hidden" id="hdnChatStatus" runat="server" />
    </form>
</body>
</html>
