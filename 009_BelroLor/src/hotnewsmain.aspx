<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="hotnewsmain.aspx.vb" Inherits="BelroLor.hotnewsmain" %>
<%-- Hot news of a queue (?queueid; all for an administrator or a queue's news manager): the items (hotnews.aspx);
     Add / Edit open manage_news.aspx. ?dmode=1: pop-up picker, Apply hands the chosen item to the opener. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Hot News</title>
    <script type="text/javascript">
        var gID = 0, gTitle = "";
        function cmdItemSelected(intID, strTitle) { gID = intID; gTitle = strTitle; }
        function qid() { return document.Form1.hdnQueueID.value; }
        function cmdAdd() { window.open("manage_news.aspx?queueid=" + qid(), "_blank"); }
        function cmdEdit() { if (gID != 0) window.open("manage_news.aspx?queueid=" + qid() + "&newsid=" + gID, "_blank"); }
        function cmdRemove() { cmdEdit(); }
        function cmdRefresh() { frames["frmList"].location.reload(); }
        function cmdApply() {
            if (gID != 0 && window.opener && window.opener.cmdNewsSelected) window.opener.cmdNewsSelected(gID, gTitle);
            window.close();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnQueueID" runat="server" />
        <table style="width: 100%">
            <tr>
                <td id="cellIFRAME" runat="server"><iframe name="frmList" class="mainframe" src="hotnews.aspx?queueid=<%# hdnQueueID.Value %>"></iframe></td>
                <td id="cellButtons" runat="server">
                    <input type="button" id="btnAdd" runat="server" class="btn" value="Add" onclick="cmdAdd();" /><br />
                    <input type="button" id="btnEdit" runat="server" class="btn" value="Edit" onclick="cmdEdit();" /><br />
                    <input type="button" id="btnRemove" runat="server" class="btn" value="Unpublish" title="Opens the item, to untick Publish" onclick="cmdRemove();" /><br />
                    <input type="button" id="btnRefresh" runat="server" class="btn" value="Refresh" onclick="cmdRefresh();" />
                </td>
            </tr>
        </table>
        <input type="button" id="btnApply" runat="server" class="btn" value="Apply" onclick="cmdApply();" />
    </form>
</body>
</html>
