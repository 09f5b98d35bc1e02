<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="VersaAsset_Agent_PC_Software_Inventory.aspx.vb" Inherits="BelroLor.VersaAsset_Agent_PC_Software_Inventory" %>
<%-- The software products the assets agent found on a PC (?assetid=N), a page at a time
     (sp_versaAssets_Get_PC_Software_Inventory_By_Page); a row lists the PCs that have the product. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Software inventory</title>
    <script type="text/javascript">
        var gRow = null;
        function cmdRecordClick(row, intID) { if (gRow) gRow.className = ""; gRow = row; row.className = "selected"; }
        function cmdPage(intDir) { document.getElementById("txtDir").value = intDir; document.Form1.submit(); }
        function cmdSort(n) { document.getElementById("txtOrderByID").value = n; document.getElementById("txtDir").value = "0"; document.Form1.submit(); }
        function cmdRecordDblClick(row, intID) { window.open("Ixvador_Asset_Agent_PCs_Software_Licenses.aspx?assetid=" + intID, "_blank"); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtAssetID" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" value="0" />
        <table id="tblPager" runat="server" class="table">
            <tr><td>Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
                (<asp:Label ID="lblNumRecords" runat="server" /> products)
                <input type="button" id="btnPrev" runat="server" class="btn" value="&lt;" onclick="cmdPage(-1);" />
                <select id="lstPageNum" runat="server" onchange="cmdPage(0);"></select>
                <input type="button" id="btnNext" runat="server" class="btn" value="&gt;" onclick="cmdPage(1);" /></td></tr>
        </table>
        <asp:Literal ID="ltSysMsg" runat="server" />
        <asp:DataGrid ID="dgSoftwareInventory" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckItem">
            <Columns>
                <asp:BoundColumn DataField="ProductName" />
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="ProductVersion" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
