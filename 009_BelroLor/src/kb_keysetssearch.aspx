<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="kb_keysetssearch.aspx.vb" Inherits="BelroLor.kb_keysetssearch" %>
<%-- Knowledge base articles filed under a call's queue and categories (module 8; ?queueid&key1-3, or the lists posted
     back). Each article opens at the knowledge base (KBBaseURL); ?kbmode=1 also offers Link, which hands the article
     to the opener (RecordKBArticles.aspx). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Knowledge Base Search</title>
    <script type="text/javascript">
        function cmdView(intArticleID) { window.open("<%= KBBaseURL %>kbview.aspx?kbaid=" + intArticleID, "_blank"); }
        function cmdLink(intArticleID) {
            if (window.opener && window.opener.cmdArticleSelected) window.opener.cmdArticleSelected(intArticleID);
        }
        function cmdSearch() { document.Form1.submit(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnKBMode" runat="server" />
        <p>
            <select id="lstQueue" runat="server" onchange="cmdSearch();"></select>
            <select id="lstKey1" runat="server" onchange="cmdSearch();"></select>
            <select id="lstKey2" runat="server" onchange="cmdSearch();"></select>
            <select id="lstKey3" runat="server" onchange="cmdSearch();"></select>
            <input type="button" class="btn" value="Search" onclick="cmdSearch();" />
        </p>
        <span id="spanResultsHeader" runat="server">Articles found: <asp:Literal ID="ltTotalRecords" runat="server" /></span>
        <asp:DataGrid ID="dgSearchResults" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckArticle" ShowHeader="false">
            <Columns>
                <asp:TemplateColumn>
                    <ItemTemplate>
                        <a href="javascript:cmdView(<%# Eval("ArticleID") %>);"><%# Server.HtmlEncode(Eval("ArticleNum").ToString()) %> <%# Server.HtmlEncode(Eval("ArticleTitle").ToString()) %></a>
                        <span id="spLinks" runat="server"> <a href="javascript:cmdLink(<%# Eval("ArticleID") %>);">Link</a></span>
                    </ItemTemplate>
                </asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Literal ID="ltSystemMsg" runat="server" />
    </form>
</body>
</html>
