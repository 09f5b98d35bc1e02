<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="assetmain.aspx.vb" Inherits="BelroLor.assetmain" %>
<%-- The asset register (module 5) [?dmode=1: chooser, Apply hands the asset to the opener; ?dmode=2: read only]:
     the list by first letter of the asset ID, surname or first name and by status (asset_list.aspx);
     Add / Edit open manage_asset.aspx, Remove deletes the chosen asset, Search opens asset_search.aspx. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Assets</title>
    <script type="text/javascript">
        var gID = 0, gName = "", gAlpha = 27, gOrder = 1;
        function cmdItemSelected(intID, strName) { gID = intID; gName = strName; }
        function cmdList() {
            gID = 0;
            var f = document.getElementById("lstFilter"), s = document.getElementById("lstAssetStatus");
            frames["frmList"].location = "asset_list.aspx?alpha=" + gAlpha + "&filter=" + f.value + "&status=" + s.value + "&orderbyid=" + gOrder;
        }
        function cmdSort(n) { gOrder = n; cmdList(); }
        function cmdAlpha(n) { gAlpha = n; cmdList(); }
        function cmdAdd() { window.open("manage_asset.aspx", "_blank"); }
        function cmdEdit() { if (gID != 0) window.open("manage_asset.aspx?assetid=" + gID, "_blank"); }
        function cmdRemove() {
            if (gID != 0 && confirm("Remove asset " + gName + "?")) {
                var f = document.getElementById("lstFilter"), s = document.getElementById("lstAssetStatus");
                frames["frmList"].location = "asset_list.aspx?alpha=" + gAlpha + "&filter=" + f.value + "&status=" + s.value + "&orderbyid=" + gOrder + "&del=1&assetid=" + gID;
            }
            gID = 0;
        }
        function cmdRefresh() { cmdList(); }
        function cmdSearch() { window.open("asset_search.aspx", "_blank"); }
        function cmdApply() {
            if (gID != 0 && window.opener && window.opener.cmdApplyAsset) window.opener.cmdApplyAsset(gID, gName);
            window.close();
        }
        function init() {
            var s = "";
            for (var i = 1; i <= 26; i++) s += "<a href=\"javascript:cmdAlpha(" + i + ");\">" + String.fromCharCode(64 + i) + "</a> ";
            document.getElementById("divAlpha").innerHTML = s + "<a href=\"javascript:cmdAlpha(27);\">All</a>";
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText">Assets</p>
            <div id="divAlpha"></div>
            By <select id="lstFilter" runat="server" onchange="cmdList();">
                <option value="1" selected="selected">Asset ID</option>
                <option value="2">Surname</option>
                <option value="3">First Name</option>
            </select>
            Status <select id="lstAssetStatus" runat="server" onchange="cmdList();"></select>
            <a href="javascript:cmdSearch();">Search</a>
            <table class="table">
                <tr>
                    <td id="cellIFRAME" runat="server"><iframe name="frmList" class="mainframe" src="asset_list.aspx?alpha=27"></iframe></td>
                    <td id="cellButtons" runat="server" style="vertical-align:top">
                        <input type="button" id="btnAdd" runat="server" class="btn" value="Add" onclick="cmdAdd();" /><br />
                        <input type="button" id="btnEdit" runat="server" class="btn" value="Edit" onclick="cmdEdit();" /><br />
                        <input type="button" id="btnRemove" runat="server" class="btn" value="Remove" onclick="cmdRemove();" /><br />
                        <input type="button" id="btnRefresh" runat="server" class="btn" value="Refresh" onclick="cmdRefresh();" />
                    </td>
                </tr>
            </table>
            <input type="button" id="btnApply" runat="server" class="btn btn-primary" value="Apply" onclick="cmdApply();" />
        </div>
    </form>
</body>
</html>
