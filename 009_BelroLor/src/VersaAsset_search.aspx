<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="VersaAsset_search.aspx.vb" Inherits="BelroLor.VersaAsset_search" %>
<%-- VersaAssets search (module 5; the database VersaAssetsDSN names) [?dmode=1: chooser, a row hands the asset to
     the opener]: keywords within one field or all, status and type, a page at a time (sp_VersaAsset_Search_By_Page);
     a row opens the asset (manage_VersaAsset.aspx), New opens a new asset of the chosen type, Clone copies one;
     the diagram and the software noise filter (VersaAsset_SMS_Software_Noise_Filter.aspx) for asset managers. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Asset search</title>
    <script type="text/javascript">
        var gRow = null;
        function query(strName) { var m = new RegExp("[?&]" + strName + "=([^&]*)", "i").exec(window.location.search); return m ? decodeURIComponent(m[1]) : ""; }
        function cmdSearch() { var p = document.getElementById("lstPageNum"); if (p) p.value = "1"; document.getElementById("txtDir").value = "0"; document.Form1.submit(); }
        function cmdSort(n) { document.getElementById("txtOrderByID").value = n; document.getElementById("txtDir").value = "0"; document.Form1.submit(); }
        function cmdPage(intDir) { document.getElementById("txtDir").value = intDir; document.Form1.submit(); }
        function cmdRecordClick(row, intID) { if (gRow) gRow.className = ""; gRow = row; row.className = "selected"; }
        function cmdRecordDblClick(row, intID) {
            if (query("dmode") == "1" && window.opener && window.opener.cmdApplyAsset) { window.opener.cmdApplyAsset(intID, ""); window.close(); return; }
            window.open("manage_VersaAsset.aspx?assetid=" + intID, "_blank");
        }
        function cmdNewAsset() { window.open("manage_VersaAsset.aspx?assettypeid=" + document.getElementById("lstNewAssetType").value, "_blank"); }
        function cmdCloneAsset(intID) { window.open("manage_VersaAsset.aspx?cloneid=" + intID, "_blank"); }
        function cmdAssetDiagram() { window.open("ixvadorAssets_service.asmx", "_blank"); }
        function cmdNoiseFilter() { window.open("VersaAsset_SMS_Software_Noise_Filter.aspx", "_blank"); }
    </script>
</head>
<body>
    <form id="Form1" runat="server" defaultbutton="btnSearch">
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" value="0" />
        <input type="hidden" id="startDate" runat="server" />
        <input type="hidden" id="endDate" runat="server" />
        <div class="panel">
            <p class="headingText">Asset search</p>
            <div id="divManageAssets" runat="server">
                New <asp:DropDownList ID="lstNewAssetType" runat="server" /> <input type="button" class="btn" value="Add" onclick="cmdNewAsset();" />
            </div>
            <div id="divAssetDiagramSpacer" runat="server">&nbsp;</div>
            <div id="divAssetDiagram" runat="server"><a href="javascript:cmdAssetDiagram();">Asset diagram</a></div>
            <div id="divNoiseFilterSpacer" runat="server">&nbsp;</div>
            <div id="divNoiseFilter" runat="server"><a href="javascript:cmdNoiseFilter();">Software noise filter</a></div>
            <table class="table">
                <tr><td>Keywords</td><td><asp:TextBox ID="txtKeywords" runat="server" Width="300" /></td>
                    <td>Using</td><td><asp:DropDownList ID="lstSearchUsing" runat="server" /></td></tr>
                <tr><td>Within</td><td><asp:DropDownList ID="lstSearchWithin" runat="server" /></td>
                    <td>Status</td><td><asp:DropDownList ID="lstStatus" runat="server" /></td></tr>
                <tr><td>Type</td><td><asp:DropDownList ID="lstAssetType" runat="server" /></td><td></td><td></td></tr>
            </table>
            <div style="display:none">
                <asp:Label ID="lblTemp" runat="server" />
                <asp:DropDownList ID="lstQueue" runat="server" />
                <asp:DropDownList ID="lstDateField" runat="server" />
                <select id="field2" runat="server"></select><select id="field3" runat="server"></select>
                <select id="field4" runat="server"></select><select id="field5" runat="server"></select>
                <select id="field6" runat="server"></select><select id="field7" runat="server"></select>
            </div>
            <input type="submit" id="btnSearch" class="btn btn-primary" value="Search" onclick="cmdSearch(); return false;" />
            <table id="tblPager" runat="server" class="table">
                <tr><td>Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
                    (<asp:Label ID="lblNumRecords" runat="server" /> records)
                    <input type="button" id="btnPrev" runat="server" class="btn" value="&lt;" onclick="cmdPage(-1);" />
                    <select id="lstPageNum" runat="server" onchange="cmdPage(0);"></select>
                    <input type="button" id="btnNext" runat="server" class="btn" value="&gt;" onclick="cmdPage(1);" /></td></tr>
            </table>
            <asp:Literal ID="ltSysMsg" runat="server" />
            <div id="divAssets" runat="server">
                <asp:DataGrid ID="dgAssets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckAsset">
                    <Columns>
                        <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                        <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                        <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                        <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                        <asp:BoundColumn DataField="AssetID" />
                        <asp:BoundColumn DataField="AssetDisplayID" />
                        <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                        <asp:BoundColumn DataField="AssetTypeID" />
                        <asp:BoundColumn DataField="Model" />
                        <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                        <asp:BoundColumn DataField="SerialNumber" />
                        <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                        <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                        <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                        <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                        <asp:BoundColumn DataField="AssetStatusID" />
                        <asp:TemplateColumn><ItemTemplate><img id="imgClone" runat="server" src="images/newdoc.png" alt="Clone" title="Clone" /></ItemTemplate></asp:TemplateColumn>
                    </Columns>
                </asp:DataGrid>
            </div>
        </div>
    </form>
</body>
</html>
