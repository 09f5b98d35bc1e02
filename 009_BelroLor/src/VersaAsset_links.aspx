<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="VersaAsset_links.aspx.vb" Inherits="BelroLor.VersaAsset_links" %>
<%-- The links of a VersaAssets asset (?assetid=N): its parent first, then its children. Link asks for the number
     of an asset to make its child (?assetlinkid=M), a child's Remove unlinks it (&remove=1). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Asset links</title>
    <script type="text/javascript">
        var gRow = null;
        function assetID() { return document.getElementById("txtAssetID").value; }
        function cmdRecordClick(row, intID, strName) { if (gRow) gRow.className = ""; gRow = row; row.className = "selected"; }
        function cmdRecordDblClick(row, intID) { window.open("manage_VersaAsset.aspx?assetid=" + intID, "_blank"); }
        function cmdCreateLink() {
            var n = window.prompt("Number of the asset to link to this one:", "");
            if (n && /^\d+$/.test(n)) window.location = "VersaAsset_links.aspx?assetid=" + assetID() + "&assetlinkid=" + n;
        }
        function cmdRemoveLink(intLinkID) {
            if (confirm("Remove this link?")) window.location = "VersaAsset_links.aspx?assetid=" + assetID() + "&assetlinkid=" + intLinkID + "&remove=1";
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtAssetID" runat="server" />
        <input type="button" id="btnCreateLink" runat="server" class="btn" value="Link an asset" onclick="cmdCreateLink();" />
        <asp:DataGrid ID="dgAssets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckAsset">
            <Columns>
                <asp:BoundColumn DataField="AssetID" HeaderText="No." />
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Asset ID"><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("AssetDisplayID"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="AssetType" HeaderText="Type" />
                <asp:TemplateColumn HeaderText="Serial No."><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("SerialNumber"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="AssetStatus" HeaderText="Status" />
                <asp:BoundColumn DataField="LastUpdated" HeaderText="Last Updated" />
                <asp:TemplateColumn><ItemTemplate><a href="javascript:cmdRemoveLink(<%# Eval("AssetID") %>);">Remove</a></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
