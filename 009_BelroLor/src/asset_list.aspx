<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="asset_list.aspx.vb" Inherits="BelroLor.asset_list" %>
<%-- The assets whose asset ID, surname or first name (?filter=1..3) start with a letter (?alpha=1..26, 27 = all),
     of one status (?status=N), sorted (?orderbyid=N, negative = descending), listed in assetmain.aspx;
     ?del=1&assetid=N removes one (administrators and asset managers only). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor</title>
    <script type="text/javascript">
        var gRow = null;
        function cmdRecordClick(row, intID, strName) {
            if (gRow) gRow.className = "";
            gRow = row; row.className = "selected";
            if (parent && parent.cmdItemSelected) parent.cmdItemSelected(intID, strName);
        }
        function cmdRecordDblClick(row, intID) {
            if (parent && parent.cmdItemSelected && parent.cmdApply && parent.document.getElementById("btnApply")) { parent.cmdApply(); return; }
            window.open("manage_asset.aspx?assetid=" + intID, "_blank");
        }
        function cmdSort(n) { if (parent && parent.cmdSort) parent.cmdSort(n); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:DataGrid ID="dgAssets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckAsset">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("AssetDisplayID"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="AssetType" />
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("Model"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("SerialNumber"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("Configuration"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("AssignedTo"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("BDepartment"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("Location"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="AssetStatus" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
