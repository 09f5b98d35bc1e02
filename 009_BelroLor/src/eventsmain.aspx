<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="eventsmain.aspx.vb" Inherits="BelroLor.eventsmain" %>
<%-- Events of a queue (?queueid; all for an administrator): the list (list.aspx); Add / Edit open manage-events.aspx,
     Remove deletes the chosen event. ?dmode=1: pop-up picker, Apply hands the chosen event to the opener. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Events</title>
    <script type="text/javascript">
        var gID = 0, gTitle = "";
        function cmdItemSelected(intID, strTitle) { gID = intID; gTitle = strTitle; }
        function qid() { return document.Form1.hdnQueueID.value; }
        function cmdAdd() { window.open("manage-events.aspx?queueid=" + qid(), "_blank"); }
        function cmdEdit() { if (gID != 0) window.open("manage-events.aspx?queueid=" + qid() + "&eventid=" + gID, "_blank"); }
        function cmdRemove() {
            if (gID != 0 && confirm("Remove this event?")) frames["frmList"].location = "list.aspx?queueid=" + qid() + "&del=1&eventid=" + gID;
            gID = 0;
        }
        function cmdRefresh() { frames["frmList"].location.reload(); }
        function cmdApply() {
            if (gID != 0 && window.opener && window.opener.cmdEventSelected) window.opener.cmdEventSelected(gID, gTitle);
            window.close();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnQueueID" runat="server" />
        <table style="width: 100%">
            <tr>
                <td id="cellIFRAME" runat="server"><iframe name="frmList" class="mainframe" src="list.aspx?queueid=<%# hdnQueueID.Value %>"></iframe></td>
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
