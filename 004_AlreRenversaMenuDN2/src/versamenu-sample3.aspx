<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="versamenu-sample3.aspx.vb" Inherits="AlreRen.versaMenuDN2.versamenu_sample3" %>
<%@ Register TagPrefix="vm" TagName="versaMenu" Src="~/VersaMenuControl.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>versaMenu sample 3</title>
    <link rel="stylesheet" type="text/css" href="versamenu.css" />
    <script type="text/javascript" src="versamenu.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <vm:versaMenu ID="MB1_" runat="server" xmlsrc="belroLor_MainMenu.xml" role="User" />
        <p>The main menu for role User: the items meant for Admin only are left out.</p>
    </form>
</body>
</html>
