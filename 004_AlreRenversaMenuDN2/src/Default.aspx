<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Default.aspx.vb" Inherits="AlreRen.versaMenuDN2._Default" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>versaMenu DN2 examples</title>
</head>
<body>
    <form id="form1" runat="server">
        <h1>versaMenu DN2</h1>
        <p>The menu user control builds its menus from XML files; each example loads one.</p>
        <ul>
            <li><a href="versamenu-sample1.aspx">Sample 1: a menubar and a sidebar declared in the page</a></li>
            <li><a href="versamenu-sample2.aspx">Sample 2: the control added at run time (role Admin)</a></li>
            <li><a href="versamenu-sample3.aspx">Sample 3: the same menu for role User</a></li>
        </ul>
    </form>
</body>
</html>
