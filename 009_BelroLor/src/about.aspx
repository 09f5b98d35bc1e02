<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="about.aspx.vb" Inherits="BelroLor.about" %>
<%-- About: the product and assembly version, and the database's version (tbl_CurrentVersion). --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <title>About</title>
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <p class="headingText"><%# Server.HtmlEncode(ProductTitle) %></p>
        <p class="systemtext"><%# Server.HtmlEncode(Description) %></p>
        <p class="systemtext">Version <%# Server.HtmlEncode(Version) %> - database version <asp:Label ID="lblBuild" runat="server" /></p>
        <p class="systemtext"><%# Server.HtmlEncode(Copyright) %> <%# Server.HtmlEncode(Company) %></p>
        <p><input type="button" value="Close" onclick="window.close();" /></p>
    </form>
</body>
</html>
