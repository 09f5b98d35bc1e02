<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="asset_search.aspx.vb" Inherits="BelroLor.asset_search" %>
<%-- Asset search (module 5): keywords (any word or the exact phrase) matched at the start of the asset ID, model,
     computer name, serial number or the assigned person's names, within one field or all, and the status;
     the results a page at a time (sp_Asset_Search_By_Page), sorted by a column's heading; a row opens the
     asset (manage_asset.aspx). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Asset search</title>
    <script type="text/javascript">
        var gRow = null;
        function cmdSearch() { var p = document.getElementById("lstPageNum"); if (p) p.value = "1"; document.getElementById("txtDir").value = "0"; document.Form1.submit(); }
        function cmdSort(n) { document.getElementById("txtOrderByID").value = n; document.getElementById("txtDir").value = "0"; document.Form1.submit(); }
        function cmdPage(intDir) { document.getElementById("txtDir").value = intDir; document.Form1.submit(); }
        function cmdRecordClick(row, intID) {
            if (gRow) gRow.className = "";
            gRow = row; row.className = "selected";
        }
        function cmdRecordDblClick(row, intID) { window.open("manage_asset.aspx?assetid=" + intID, "_blank"); }
    </script>
</head>
<body>
    <form id="Form1" runat="server" defaultbutton="btnSearch">
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" value="0" />
        <div class="panel">
            <p class="headingText">Asset search</p>
            <table class="table">
                <tr><td>Keywords</td><td><asp:TextBox ID="txtKeywords" runat="server" Width="300" /></td>
                    <td>Using</td><td><asp:DropDownList ID="lstSearchUsing" runat="server" /></td></tr>
                <tr><td>Within</td><td><asp:DropDownList ID="lstSearchWithin" runat="server" /></td>
                    <td>Status</td><td><asp:DropDownList ID="lststatus" runat="server" /></td></tr>
            </table>
            <div style="display:none">
                <asp:Label ID="lblTemp" runat="server" />
                <asp:DropDownList ID="lstQueue" runat="server" />
                <asp:DropDownList ID="lstDateField" runat="server" />
                <select id="field2" runat="server"></select><select id="field3" runat="server"></select>
                <select id="field4" runat="server"></select><select id="field5" runat="server"></select>
                <select id="field6" runat="server"></select><select id="field7" runat="server"></select>
                <input type="hidden" id="startDate" runat="server" /><input type="hidden" id="endDate" runat="server" />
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
            <asp:DataGrid ID="dgAssets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckAsset">
                <Columns>
                    <asp:BoundColumn DataField="AssetID" Visible="false" />
                    <asp:BoundColumn DataField="AssetDisplayID" />
                    <asp:BoundColumn DataField="AssetType" />
                    <asp:BoundColumn DataField="Model" />
                    <asp:BoundColumn DataField="ComputerName" />
                    <asp:BoundColumn DataField="SerialNumber" />
                    <asp:BoundColumn DataField="AssignedTo" />
                    <asp:BoundColumn DataField="BDivision" />
                    <asp:BoundColumn DataField="BDepartment" />
                    <asp:BoundColumn DataField="BLocation" />
                    <asp:BoundColumn DataField="AssetStatus" />
                </Columns>
            </asp:DataGrid>
        </div>
    </form>
</body>
</html>
