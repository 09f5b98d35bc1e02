<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="velverex_assets.aspx.vb" Inherits="BelroLor.velverex_assets" %>
<%-- The assets of a CRM organisation or contact (?companyidguid=G or ?contactidguid=G), a page at a time: the
     agent-found PCs (sp_Get_VelveRex_IxvadorAssets_By_Page) when the IxvadorAssets setting is on, else
     sp_Get_VelveRex_Assets_By_Page; a row opens the asset. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Assets</title>
    <script type="text/javascript">
        var gRow = null;
        function cmdRecordClick(row, intID) { if (gRow) gRow.className = ""; gRow = row; row.className = "selected"; }
        function cmdRecordDblClick(row, intID) {
            if (document.getElementById("hdnAssetModule").value == "1") window.open("IxvadorAssetAttachments.aspx?pagemode=1&assetid=" + intID, "_blank");
            else window.open("manage_VersaAsset.aspx?assetid=" + intID, "_blank");
        }
        function cmdPage(intDir) { document.getElementById("txtDir").value = intDir; document.Form1.submit(); }
        function cmdSort(n) { document.getElementById("txtOrderByID").value = n; document.getElementById("txtDir").value = "0"; document.Form1.submit(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnAssetModule" runat="server" />
        <input type="hidden" id="txtCompanyIDGUID" runat="server" />
        <input type="hidden" id="txtContactIDGUID" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" value="0" />
        <div>Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
            (<asp:Label ID="lblNumRecords" runat="server" /> assets)
            <input type="button" id="btnPrev" runat="server" class="btn" value="&lt;" onclick="cmdPage(-1);" />
            <input type="text" id="txtPageNum" runat="server" size="3" />
            <input type="button" id="btnNext" runat="server" class="btn" value="&gt;" onclick="cmdPage(1);" /></div>
        <asp:Literal ID="ltSysMsg" runat="server" />
        <asp:DataGrid ID="dgAssets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckAsset">
            <Columns>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="AssetDisplayID" />
                <asp:BoundColumn DataField="AssetTypeID" />
                <asp:BoundColumn DataField="Model" />
                <asp:BoundColumn DataField="ComputerName" />
                <asp:BoundColumn DataField="SerialNumber" />
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="AssetStatusID" />
            </Columns>
        </asp:DataGrid>
        <asp:DataGrid ID="dgIxvadorAssets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckIxvadorAsset">
            <Columns>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="AssetDisplayID" />
                <asp:BoundColumn DataField="AssetTypeID" />
                <asp:BoundColumn DataField="Model" />
                <asp:BoundColumn DataField="ComputerName" />
                <asp:BoundColumn DataField="SerialNumber" />
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="AssetStatusID" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
