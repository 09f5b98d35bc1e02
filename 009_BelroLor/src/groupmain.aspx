<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="groupmain.aspx.vb" Inherits="BelroLor.groupmain" %>
<%-- Skill groups: the list (group_list.aspx); Add / Edit open groups.aspx, Remove deletes the chosen group. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor</title>
    <script type="text/javascript">
        var gID = 0;
        function cmdItemSelected(intID, strName) { gID = intID; }
        function cmdAdd() { window.open("groups.aspx", "_blank"); }
        function cmdEdit() { if (gID != 0) window.open("groups.aspx?groupid=" + gID, "_blank"); }
        function cmdRemove() {
            if (gID != 0 && confirm("Remove it?")) frames["frmList"].location = "group_list.aspx?del=1&groupid=" + gID;
            gID = 0;
        }
        function cmdRefresh() { frames["frmList"].location.reload(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText"><asp:Literal ID="LiteralTitle" runat="server" /></p>
            <iframe name="frmList" class="mainframe" src="group_list.aspx"></iframe>
            <input type="button" class="btn" value="Add" onclick="cmdAdd();" />
            <input type="button" class="btn" value="Edit" onclick="cmdEdit();" />
            <input type="button" class="btn" value="Remove" onclick="cmdRemove();" />
            <input type="button" class="btn" value="Refresh" onclick="cmdRefresh();" />

        </div>
    </form>
</body>
</html>
