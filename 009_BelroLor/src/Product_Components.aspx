<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Product_Components.aspx.vb" Inherits="BelroLor.VersaAsset_SMS_PC_Software_Product_Components" %>
<%-- The files of a software product (?productid=M) on an SMS-managed PC (?clientid=N), a page at a time
     (sp_Get_SMS_PC_Software_Product_Components_By_Page). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Product files</title>
    <script type="text/javascript">
        var gRow = null;
        function cmdRecordClick(row, intID) { if (gRow) gRow.className = ""; gRow = row; row.className = "selected"; }
        function cmdPage(intDir) { document.getElementById("txtDir").value = intDir; document.Form1.submit(); }
        function cmdSort(n) { document.getElementById("txtOrderByID").value = n; document.getElementById("txtDir").value = "0"; document.Form1.submit(); }
        function cmdRecordDblClick(row, intID) { cmdRecordClick(row, intID); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtClientID" runat="server" />
        <input type="hidden" id="txtProductID" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" value="0" />
        <table id="tblPager" runat="server" class="table">
            <tr><td>Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
                (<asp:Label ID="lblNumRecords" runat="server" /> files)
                <input type="button" id="btnPrev" runat="server" class="btn" value="&lt;" onclick="cmdPage(-1);" />
                <select id="lstPageNum" runat="server" onchange="cmdPage(0);"></select>
                <input type="button" id="btnNext" runat="server" class="btn" value="&gt;" onclick="cmdPage(1);" /></td></tr>
        </table>
        <asp:Literal ID="ltSysMsg" runat="server" />
        <asp:DataGrid ID="dgSoftwareProductComponents" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckItem">
            <Columns>
                <asp:BoundColumn DataField="FileName" />
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
