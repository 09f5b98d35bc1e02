<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="versaContaxViewLog.aspx.vb" Inherits="BelroLor.versaContaxViewLog" %>
<%-- The log of the last contact (ixvadorContaxImport) import: versaContaxImport_Log.txt in the TempFolder setting. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Import log</title>
</head>
<body>
    <form id="form1" runat="server">
        <div class="panel">
            <p class="headingText">Import log</p>
            <textarea id="txtLog" runat="server" rows="30" cols="120" readonly="readonly"></textarea>
            <br /><input type="button" class="btn" value="Close" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
