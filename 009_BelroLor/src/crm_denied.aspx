<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crm_denied.aspx.vb" Inherits="BelroLor.crm_denied" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# strTitle %></title>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText"><%# strTitle %></p>
            <p class="errortext"><%# strMessage %></p>
            <p class="systemtext">Administrator: <asp:HyperLink ID="hlkAdminEmail" runat="server" /></p>
        </div>
    </form>
</body>
</html>
