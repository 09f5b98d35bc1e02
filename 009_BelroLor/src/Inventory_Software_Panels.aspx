<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Inventory_Software_Panels.aspx.vb" Inherits="BelroLor.VersaAsset_SMS_PC_Software_Inventory_Panels" %>
<%-- The software panel of an SMS-managed PC (?clientid=N): its inventory (Inventory_Software.aspx) in its frame. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Software inventory</title>
    <script type="text/javascript">
        function init() { frames["frmInventory"].location = "Inventory_Software.aspx?clientid=" + document.getElementById("txtClientID").value; }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="txtClientID" runat="server" />
        <div class="panel">
            <p class="headingText">Software</p>
            <iframe name="frmInventory" class="mainframe" src="about:blank"></iframe>
        </div>
    </form>
</body>
</html>
