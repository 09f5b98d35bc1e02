<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="IxvadorAsset_SMS_PC_Software_Licenses.aspx.vb" Inherits="BelroLor.IxvadorAsset_SMS_PC_Software_Licenses" %>
<%-- The SMS-managed PCs a software product (?assetid=N&productid=M) is distributed to, a page at a time (sp_Get_SMS_PCs_For_Software_License_By_Page); a row opens the PC (manage_VersaAsset.aspx). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Software licences</title>
    <script type="text/javascript">
        var gRow = null;
        function cmdRecordClick(row, intID) { if (gRow) gRow.className = ""; gRow = row; row.className = "selected"; }
        function cmdRecordDblClick(row, intID) { window.open("manage_VersaAsset.aspx?assetid=" + intID, "_blank"); }
        function cmdPage(intDir) { document.getElementById("txtDir").value = intDir; document.Form1.submit(); }
        function cmdSort(n) { document.getElementById("txtOrderByID").value = n; document.getElementById("txtDir").value = "0"; document.Form1.submit(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtAssetID" runat="server" />
        <input type="hidden" id="txtProductID" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" value="0" />
        <table id="tblPager" runat="server" class="table">
            <tr><td>Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
                (<asp:Label ID="lblNumRecords" runat="server" /> PCs)
                <input type="button" id="btnPrev" runat="server" class="btn" value="&lt;" onclick="cmdPage(-1);" />
                <select id="lstPageNum" runat="server" onchange="cmdPage(0);"></select>
                <input type="button" id="btnNext" runat="server" class="btn" value="&gt;" onclick="cmdPage(1);" /></td></tr>
        </table>
        <asp:Literal ID="ltSysMsg" runat="server" />
        <asp:DataGrid ID="dgPCs" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckItem">
            <Columns>
                <asp:BoundColumn DataField="AssetDisplayID" HeaderText="<a href='javascript:cmdSort(1);'>Asset ID</a>" />
                <asp:BoundColumn DataField="ComputerName" HeaderText="<a href='javascript:cmdSort(2);'>Computer Name</a>" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
