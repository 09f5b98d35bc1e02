<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="queuemain.aspx.vb" Inherits="BelroLor.queuemain" %>
<%-- Queues: the list (queue_list.aspx); Add / Edit open manage_queue.aspx, Remove deletes the chosen queue;
     members, skill groups, members' skill groups and security profiles, key sets and watchers of the chosen queue. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor</title>
    <script type="text/javascript">
        var gID = 0;
        function cmdItemSelected(intID, strName) { gID = intID; }
        function cmdAdd() { window.open("manage_queue.aspx", "_blank"); }
        function cmdEdit() { if (gID != 0) window.open("manage_queue.aspx?queueid=" + gID, "_blank"); }
        function cmdRemove() {
            if (gID != 0 && confirm("Remove it?")) frames["frmList"].location = "queue_list.aspx?del=1&queueid=" + gID;
            gID = 0;
        }
        function cmdRefresh() { frames["frmList"].location.reload(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText"><asp:Literal ID="LiteralTitle" runat="server" /></p>
            <iframe name="frmList" class="mainframe" src="queue_list.aspx"></iframe>
            <input type="button" class="btn" value="Add" onclick="cmdAdd();" />
            <input type="button" class="btn" value="Edit" onclick="cmdEdit();" />
            <input type="button" class="btn" value="Remove" onclick="cmdRemove();" />
            <input type="button" class="btn" value="Refresh" onclick="cmdRefresh();" />
            <input type="button" class="btn" value="Members" onclick="if (gID != 0) window.open('manage_queue_users.aspx?queueid=' + gID, '_blank');" />
            <input type="button" class="btn" value="Skill groups" onclick="if (gID != 0) window.open('manage_queue_groups.aspx?queueid=' + gID, '_blank');" />
            <input type="button" class="btn" value="Member profiles" onclick="if (gID != 0) window.open('manage_queue_user_groups.aspx?queueid=' + gID, '_blank');" />
            <input type="button" class="btn" value="Key sets" onclick="if (gID != 0) window.open('keysets_main.aspx?queueid=' + gID, '_blank');" />
            <input type="button" class="btn" value="Watchers" onclick="if (gID != 0) window.open('watchers.aspx?watchertype=1&amp;queueid=' + gID, '_blank');" />
            <input type="button" id="btnNewCallQueueWatchers" runat="server" class="btn" value="New call watchers" onclick="if (gID != 0) window.open('watchers.aspx?watchertype=4&amp;recordtypeid=1&amp;queueid=' + gID, '_blank');" />
        </div>
    </form>
</body>
</html>
