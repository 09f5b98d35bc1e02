<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Product_Components_Panels.aspx.vb" Inherits="BelroLor.VersaAsset_SMS_PC_Software_Product_Components_Panels" %>
<%-- The files panel of a software product (?productid=M, from a PC's inventory with &clientid=N): its files
     (Product_Components.aspx) and the PCs it is distributed to (IxvadorAsset_SMS_PC_Software_Licenses_Panels.aspx). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Product files</title>
    <script type="text/javascript">
        function query(strName) { var m = new RegExp("[?&]" + strName + "=([^&]*)", "i").exec(window.location.search); return m ? decodeURIComponent(m[1]) : "0"; }
        function init() {
            var p = document.getElementById("txtProductID").value;
            document.getElementById("txtAssetID").value = query("clientid");
            frames["frmFiles"].location = "Product_Components.aspx?productid=" + p + "&clientid=" + query("clientid");
            frames["frmLicenses"].location = "IxvadorAsset_SMS_PC_Software_Licenses_Panels.aspx?productid=" + p + "&assetid=" + query("clientid");
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="txtProductID" runat="server" />
        <input type="hidden" id="txtAssetID" runat="server" />
        <div class="panel">
            <p class="headingText">Files</p>
            <iframe name="frmFiles" class="mainframe" src="about:blank"></iframe>
            <p class="headingText">PCs</p>
            <iframe name="frmLicenses" class="mainframe" src="about:blank"></iframe>
        </div>
    </form>
</body>
</html>
