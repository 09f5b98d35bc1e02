<%@ Page Language="C#" AutoEventWireup="false" Codebehind="WebForm1.aspx.cs" Inherits="belroLorWebServices.WebForm1" %>
<!DOCTYPE html>
<html>
<head>
    <title>belroLor Web Services</title>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <h2>belroLor Web Services</h2>
        <p>Assembly: <%# AsmName %></p>
        <p>Version: <asp:Label ID="lblVersion" runat="server" Text="<%# Version %>" /></p>
        <p>Full name: <%# AsmFQName %></p>
    </form>
</body>
</html>
