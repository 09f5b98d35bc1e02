<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="session_settings.aspx.vb" Inherits="BelroLor.session_settings" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Session settings</title>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText">Session settings</p>
            <p><input type="checkbox" id="cboxTS" runat="server" /> <label for="cboxTS">Terminal services mode (this session)</label></p>
            <input type="button" class="btn btn-primary" value="OK" onclick="document.Form1.submit();" />
        </div>
    </form>
</body>
</html>
