<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="versamenu-sample2.aspx.vb" Inherits="AlreRen.versaMenuDN2.versamenu_sample2" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>versaMenu sample 2</title>
    <link rel="stylesheet" type="text/css" href="versamenu.css" />
    <script type="text/javascript" src="versamenu.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:PlaceHolder ID="plc1" runat="server" />
        <p>The menu control is loaded in code and added to the placeholder, with role Admin.</p>
    </form>
</body>
</html>
