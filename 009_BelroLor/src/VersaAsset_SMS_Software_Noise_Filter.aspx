<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="VersaAsset_SMS_Software_Noise_Filter.aspx.vb" Inherits="BelroLor.VersaAsset_SMS_Software_Noise_Filter" EnableEventValidation="false" %>
<%-- The software noise filter (VersaAsset_search's link; the database VersaAssetsDSN names): software assets found by
     keywords in their number or asset ID and by their filter (any, unassigned or one), a page at a time
     (sp_SMS_Software_Noise_Filter_Search_By_Page); a row's Set gives the asset the chosen noise filter. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Software noise filter</title>
    <script type="text/javascript">
        var gRow = null;
        function post() { document.getElementById("txtUpdate").value = "0"; document.Form1.submit(); }
        function cmdSearch() { var p = document.getElementById("lstPageNum"); if (p) p.value = "1"; document.getElementById("txtDir").value = "0"; post(); }
        function cmdSort(n) { document.getElementById("txtOrderByID").value = n; document.getElementById("txtDir").value = "0"; post(); }
        function cmdPage(intDir) { document.getElementById("txtDir").value = intDir; post(); }
        function cmdRecordClick(row, intID) { if (gRow) gRow.className = ""; gRow = row; row.className = "selected"; }
        function cmdRecordDblClick(row, intID) { window.open("manage_VersaAsset.aspx?assetid=" + intID, "_blank"); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtUpdate" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" value="0" />
        <div class="panel">
            <p class="headingText">Software noise filter</p>
            <table class="table">
                <tr><td>Keywords</td><td><asp:TextBox ID="txtKeywords" runat="server" Width="300" /></td>
                    <td>Using</td><td><asp:DropDownList ID="lstSearchUsing" runat="server" /></td></tr>
                <tr><td>Within</td><td><asp:DropDownList ID="lstSearchWithin" runat="server" /></td>
                    <td>Noise filter</td><td><asp:DropDownList ID="lstNoiseFilter" runat="server" /></td></tr>
            </table>
            <div style="display:none">
                <asp:Label ID="lblTemp" runat="server" />
                <select id="field2" runat="server"></select><select id="field3" runat="server"></select>
                <select id="field4" runat="server"></select><select id="field5" runat="server"></select>
                <select id="field6" runat="server"></select><select id="field7" runat="server"></select>
            </div>
            <input type="button" class="btn btn-primary" value="Search" onclick="cmdSearch();" />
            <table id="tblPager" runat="server" class="table">
                <tr><td>Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
                    (<asp:Label ID="lblNumRecords" runat="server" /> records)
                    <input type="button" id="btnPrev" runat="server" class="btn" value="&lt;" onclick="cmdPage(-1);" />
                    <select id="lstPageNum" runat="server" onchange="cmdPage(0);"></select>
                    <input type="button" id="btnNext" runat="server" class="btn" value="&gt;" onclick="cmdPage(1);" /></td></tr>
            </table>
            <asp:Literal ID="ltSysMsg" runat="server" />
            <asp:DataGrid ID="dgFilter" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckSoftware">
                <Columns>
                    <asp:BoundColumn DataField="AssetID" />
                    <asp:BoundColumn DataField="AssetDisplayID" />
                    <asp:TemplateColumn HeaderText="Noise filter"><ItemTemplate><input type="hidden" id="txtAssetID" runat="server" /><asp:DropDownList ID="lstCurrentNoiseFilter" runat="server" /><asp:Button ID="btnSetFilter" runat="server" CssClass="btn" Text="Set" CommandName="SetFilter" OnClick="UpdateFilter" /></ItemTemplate></asp:TemplateColumn>
                </Columns>
            </asp:DataGrid>
        </div>
    </form>
</body>
</html>
