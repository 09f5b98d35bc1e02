<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="articlesmain.aspx.vb" Inherits="BelroLor.articlesmain" %>
<%-- Knowledge base articles of a queue (module 8; ?queueid, all for an administrator): the list (article_list.aspx);
     Add / Edit open manage_article.aspx, Remove deletes the chosen article. ?dmode=1: pop-up picker, Apply hands the
     chosen article to the opener. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Knowledge Base Articles</title>
    <script type="text/javascript">
        var gID = 0, gTitle = "";
        function cmdItemSelected(intID, strTitle) { gID = intID; gTitle = strTitle; }
        function qid() { return document.Form1.hdnQueueID.value; }
        function cmdAdd() { window.open("manage_article.aspx?queueid=" + qid(), "_blank"); }
        function cmdEdit() { if (gID != 0) window.open("manage_article.aspx?queueid=" + qid() + "&articleid=" + gID, "_blank"); }
        function cmdRemove() {
            if (gID != 0 && confirm("Remove this article?")) frames["frmList"].location = "article_list.aspx?queueid=" + qid() + "&alpha=27&del=1&articleid=" + gID;
            gID = 0;
        }
        function cmdRefresh() { frames["frmList"].location.reload(); }
        function cmdApply() {
            if (gID != 0 && window.opener && window.opener.cmdArticleSelected) window.opener.cmdArticleSelected(gID, gTitle);
            window.close();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnQueueID" runat="server" />
        <table style="width: 100%">
            <tr>
                <td id="cellIFRAME" runat="server"><iframe name="frmList" class="mainframe" src="article_list.aspx?alpha=27&amp;queueid=<%# hdnQueueID.Value %>"></iframe></td>
                <td id="cellButtons" runat="server">
                    <input type="button" id="btnAdd" runat="server" class="btn" value="Add" onclick="cmdAdd();" /><br />
                    <input type="button" id="btnEdit" runat="server" class="btn" value="Edit" onclick="cmdEdit();" /><br />
                    <input type="button" id="btnRemove" runat="server" class="btn" value="Remove" onclick="cmdRemove();" /><br />
                    <input type="button" id="btnRefresh" runat="server" class="btn" value="Refresh" onclick="cmdRefresh();" />
                </td>
            </tr>
        </table>
        <input type="button" id="btnApply" runat="server" class="btn" value="Apply" onclick="cmdApply();" />
    </form>
</body>
</html>
