<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="IxvadorAsset_SMS_PC_Software_Licenses.aspx.vb" Inherits="BelroLor.IxvadorAsset_SMS_PC_Software_Licenses_Panels" %>
<%-- The licences panel of a software product (?assetid=N&productid=M): the PCs it is distributed to
     (IxvadorAsset_SMS_PC_Software_Licenses.aspx) in its frame. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Software licences</title>
    <script type="text/javascript">
        function init() {
            frames["frmLicenses"].location = "IxvadorAsset_SMS_PC_Software_Licenses.aspx?assetid=" + document.getElementById("txtAssetID").value + "&productid=" + document.getElementById("txtProductID").value;
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="txtAssetID" runat="server" />
        <input type="hidden" id="txtProductID" runat="server" />
        <div class="panel">
            <p class="headingText">Licences</p>
            <iframe name="frmLicenses" class="mainframe" src="about:blank"></iframe>
        </div>
    </form>
</body>
</html>
