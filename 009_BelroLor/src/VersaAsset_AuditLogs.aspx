<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="VersaAsset_AuditLogs.aspx.vb" Inherits="BelroLor.VersaAsset_AuditLogs" %>
<%-- The audit log of a VersaAssets asset (?assetid=N; the database VersaAssetsDSN names), newest first: when, what
     and by whom. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Asset audit log</title>
    <script type="text/javascript">
        var gRow = null;
        function cmdRecordClick(row, intActionCount) { if (gRow) gRow.className = ""; gRow = row; row.className = "selected"; }
        function cmdRecordDblClick(row, intActionCount) { cmdRecordClick(row, intActionCount); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:DataGrid ID="dgAuditLog" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckAuditLog">
            <Columns>
                <asp:BoundColumn DataField="AssetActionCount" HeaderText="No." />
                <asp:TemplateColumn HeaderText="Date"><ItemTemplate><asp:Label ID="lblActionDate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="ActionName" HeaderText="Action" />
                <asp:TemplateColumn HeaderText="By"><ItemTemplate><%# Server.HtmlEncode(Eval("ABFN") & " " & Eval("ABLN")) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblDetails" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
