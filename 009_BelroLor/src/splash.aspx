<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="splash.aspx.vb" Inherits="BelroLor.splash" %>
<%-- Start-up window: the product and database version, and the licence notice the code behind puts in hdnSysMsg
     (expiry within 15 days, community call limit). No update server is asked from this host. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <title><%# Server.HtmlEncode(Title) %></title>
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">
        function init() {
            document.getElementById("divSysMsg").innerHTML = document.form1.hdnSysMsg.value;
        }
    </script>
</head>
<body onload="init();">
    <form id="form1" method="post" runat="server">
        <input type="hidden" id="hdnCheckForUpdates" runat="server" />
        <input type="hidden" id="hdnForceCheck" runat="server" />
        <input type="hidden" id="hdnCurrentVersion" runat="server" />
        <input type="hidden" id="hdnClientBrowser" runat="server" />
        <input type="hidden" id="hdnSysMsg" runat="server" />
        <p class="headingText"><%# Server.HtmlEncode(Product) %></p>
        <p class="systemtext">Version <asp:Label ID="lblBuild" runat="server" /></p>
        <div id="divSysMsg"></div>
        <p class="errortext"><asp:Label ID="lblError" runat="server" /></p>
        <p><input type="button" value="Close" onclick="window.close();" /></p>
    </form>
</body>
</html>
