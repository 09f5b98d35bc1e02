<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="timeout.aspx.vb" Inherits="BelroLor.system_timeout" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Session timed out</title>
</head>
<body>
    <!-- #INCLUDE FILE="includes/inc_header_ng.aspx" -->
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText">Session timed out</p>
            <p class="systemtext"><asp:Label ID="lblTimeoutMsg" runat="server" /></p>
        </div>
    </form>
    <!-- #INCLUDE FILE="includes/inc_footmain_ng.aspx" -->
</body>
</html>
