<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="license.aspx.vb" Inherits="BelroLor.License" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Licence</title>
</head>
<body>
    <!-- #INCLUDE FILE="includes/inc_header_ng.aspx" -->
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText">Licence</p>
            <p class="errortext"><asp:Label ID="lblSysMessage" runat="server" /></p>
            <p class="systemtext">The application cannot be used until a valid licence key is entered by the system administrator.
               <asp:HyperLink ID="hlkAdminEmail" runat="server" NavigateUrl='<%# "mailto:" & oGlobalSettings.SysAdminEmail %>' Text='<%# oGlobalSettings.SysAdminEmail %>' /></p>
            <p><a href="logout.aspx" target="_top">Sign out</a></p>
        </div>
    </form>
    <!-- #INCLUDE FILE="includes/inc_footmain_ng.aspx" -->
</body>
</html>
