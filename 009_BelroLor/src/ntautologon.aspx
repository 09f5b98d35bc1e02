<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ntautologon.aspx.vb" Inherits="BelroLor.ntautologon" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Signing in</title>
</head>
<body>
    <%-- Integrated (Windows / Azure AD) sign-in: the code-behind answers with a redirect; this shows only while it does. --%>
    <form id="Form1" runat="server">
        <p class="systemtext">Signing in...</p>
    </form>
</body>
</html>
