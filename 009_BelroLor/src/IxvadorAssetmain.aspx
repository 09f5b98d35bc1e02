<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="IxvadorAssetmain.aspx.vb" Inherits="BelroLor.IxvadorAssetmain" %>
<%-- The PCs the assets agent found (the database IxvadorAssetsDSN names) [?dmode=1: chooser, Apply hands the PC to
     the opener; ?dmode=2: read only]: the list by first letter of the asset ID, surname or first name and by status
     (IxvadorAsset_list.aspx, as many as the licence allows); Add attaches a file to the chosen PC
     (IxvadorAssetAttachmentMgr.aspx), Edit opens its files (IxvadorAssetAttachments.aspx), Remove deletes it. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Agent PCs</title>
    <script type="text/javascript">
        var gID = 0, gName = "", gAlpha = 27, gOrder = 1;
        function cmdItemSelected(intID, strName) { gID = intID; gName = strName; }
        function cmdList() {
            gID = 0;
            var f = document.getElementById("lstFilter"), s = document.getElementById("lstAssetStatus");
            frames["frmList"].location = "IxvadorAsset_list.aspx?alpha=" + gAlpha + "&filter=" + f.value + "&status=" + s.value + "&orderbyid=" + gOrder;
        }
        function cmdSort(n) { gOrder = n; cmdList(); }
        function cmdAlpha(n) { gAlpha = n; cmdList(); }
        function cmdAdd() { if (gID != 0) window.open("IxvadorAssetAttachmentMgr.aspx?assetid=" + gID, "_blank"); }
        function cmdEdit() { if (gID != 0) window.open("IxvadorAssetAttachments.aspx?pagemode=0&assetid=" + gID, "_blank"); }
        function cmdRemove() {
            if (gID != 0 && confirm("Remove PC " + gName + "?")) {
                var f = document.getElementById("lstFilter"), s = document.getElementById("lstAssetStatus");
                frames["frmList"].location = "IxvadorAsset_list.aspx?alpha=" + gAlpha + "&filter=" + f.value + "&status=" + s.value + "&orderbyid=" + gOrder + "&del=1&assetid=" + gID;
            }
            gID = 0;
        }
        function cmdRefresh() { cmdList(); }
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
            <p class="headingText">Agent PCs</p>
            <div id="divAlpha"></div>
            By <select id="lstFilter" runat="server" onchange="cmdList();">
                <option value="1" selected="selected">Asset ID</option>
                <option value="2">Surname</option>
                <option value="3">First Name</option>
            </select>
            Status <select id="lstAssetStatus" runat="server" onchange="cmdList();"></select>
            <table class="table">
                <tr>
                    <td id="cellIFRAME" runat="server"><iframe name="frmList" class="mainframe" src="IxvadorAsset_list.aspx?alpha=27"></iframe></td>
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
