<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="versamenu-sample1.aspx.vb" Inherits="AlreRen.versaMenuDN2.versamenu_sample1" %>
<%@ Register TagPrefix="vm" TagName="versaMenu" Src="~/VersaMenuControl.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>versaMenu sample 1</title>
    <link rel="stylesheet" type="text/css" href="versamenu.css" />
    <script type="text/javascript" src="versamenu.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <vm:versaMenu ID="MB1_" runat="server" xmlsrc="belroLor_MainMenu.xml" role="Admin" />
        <table><tr><td valign="top">
            <vm:versaMenu ID="MB2_" runat="server" xmlsrc="versamenu-sidebar.xml" role="Admin" />
        </td><td valign="top"><p>A menubar (MB1_) and a sidebar (MB2_), each from its own XML file.</p></td></tr></table>
    </form>
</body>
</html>
