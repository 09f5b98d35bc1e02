<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="IxvadorAsset_list.aspx.vb" Inherits="BelroLor.IxvadorAsset_list" %>
<%-- The agent-found PCs whose asset ID, surname or first name (?filter=1..3) start with a letter (?alpha=1..26,
     27 = all), of one status (?status=N), sorted (?orderbyid=N, negative = descending), as many as the licence's
     agent-PC count allows; listed in IxvadorAssetmain.aspx; ?del=1&assetid=N removes one (administrators). The
     first two cells mark a PC with children (red) and one with a parent (green). --%>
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
            if (parent && parent.cmdApply && parent.document.getElementById("btnApply")) { parent.cmdApply(); return; }
            window.open("IxvadorAssetAttachments.aspx?pagemode=0&assetid=" + intID, "_blank");
        }
        function cmdSort(n) { if (parent && parent.cmdSort) parent.cmdSort(n); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:DataGrid ID="dgAssets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckAsset">
            <Columns>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("AssetDisplayID"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="AssetType" />
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("Model"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("SerialNumber"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("AssignedTo"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("BOrg1"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("Location"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="AssetStatus" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
