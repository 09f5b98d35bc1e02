<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="HotNews.aspx.vb" Inherits="GalneVo.HotNews" %>
<!DOCTYPE html>
<html>
<head>
    <title>Hot News</title>
    <script type="text/javascript">
        function cmdSort(n) { location.href = 'HotNews.aspx?queueid=' + document.getElementById('hdnQueueID').value + '&orderbyid=' + n; }
        function cmdRecordClick(row) { }
        function cmdRecordDblClick(row) { }
    </script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <input type="hidden" id="hdnQueueID" runat="server" />
        <asp:DataGrid ID="dgHotNews" runat="server" AutoGenerateColumns="False" OnItemDataBound="CheckNews" CellPadding="3">
            <Columns>
                <asp:BoundColumn DataField="NewsTitle" />
                <asp:BoundColumn DataField="CategoryTitle" />
                <asp:BoundColumn DataField="NewsItem" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="daterange" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
