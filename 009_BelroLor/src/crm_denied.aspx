<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crm_denied.aspx.vb" Inherits="BelroLor.crm_denied" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# strTitle %></title>
</head>
<body>
    <form id="Form1" runat="server">
        <h3><%# strTitle %></h3>
        <p><%# strMessage %></p>
        <p>Administrator: <asp:HyperLink ID="hlkAdminEmail" runat="server" /></p>
    </form>
</body>
</html>
