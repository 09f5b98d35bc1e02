<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="article_list.aspx.vb" Inherits="BelroLor.article_list" %>
<%-- The knowledge base articles (all for an administrator, else those of ?queueid), by first letter (?alpha, 27 = all);
     ?del=1&articleid=N removes one. Listed in articlesmain.aspx; a double-click opens the article. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Articles</title>
    <script type="text/javascript">
        function cmdSelect(row, intID, strTitle) {
            if (parent && parent.cmdItemSelected) parent.cmdItemSelected(intID, strTitle);
        }
        function cmdView(row, intID, strTitle) {
            cmdSelect(row, intID, strTitle);
            if (parent && parent.cmdEdit) parent.cmdEdit();
        }
        function cmdAlpha(intAlpha) {
            var m = /queueid=(\d+)/.exec(location.search);
            window.location = "article_list.aspx?queueid=" + (m ? m[1] : "0") + "&alpha=" + intAlpha;
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <p>
            <script type="text/javascript">
                for (var i = 1; i <= 26; i++) document.write('<a href="javascript:cmdAlpha(' + i + ');">' + String.fromCharCode(64 + i) + '</a> ');
            </script>
            <a href="javascript:cmdAlpha(27);">All</a>
        </p>
        <asp:DataGrid ID="dgArticles" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckArticle">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgAttachment" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgPublicAccess" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="ArticleNum" HeaderText="Article" />
                <asp:BoundColumn DataField="ArticleTitle" HeaderText="Title" />
                <asp:TemplateColumn HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="NumAtt" HeaderText="Attachments" />
                <asp:BoundColumn DataField="QueueName" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
