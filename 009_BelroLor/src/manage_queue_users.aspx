<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_queue_users.aspx.vb" Inherits="BelroLor.manage_queue_users" EnableEventValidation="false" %>
<%-- The members of a queue (?queueid=N): users move between the available and current lists; OK posts the
     current list as memlist (with queueid); hdnRemove=2 also takes users who left the queue out of its
     skill groups. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="LiteralTitle" runat="server" /></title>
    <script type="text/javascript">
        function MoveItem(SelectFrom, SelectTo) {
            var FromList = document.Form1.elements[SelectFrom], ToList = document.Form1.elements[SelectTo];
            if (FromList.selectedIndex == -1) return;
            ToList.options[ToList.options.length] = new Option(FromList.options[FromList.selectedIndex].text, FromList.options[FromList.selectedIndex].value);
            FromList.options[FromList.selectedIndex] = null;
            SelectAllTeam();
        }
        function SelectAllTeam() {
            var values = [], lst = document.Form1.lstCurrent;
            for (var i = 0; i < lst.options.length; i++) values.push(lst.options[i].value);
            document.Form1.memlist.value = values.join(",");
        }
        function submitQueue() {
            SelectAllTeam();
            document.Form1.hdnRemove.value = document.getElementById("chkRemoveFromGroups").checked ? "2" : "0";
            document.Form1.submit();
        }
    </script>
</head>
<body onload="SelectAllTeam();">
    <form id="Form1" runat="server">
        <asp:Literal ID="Literal1" runat="server" />
        <input type="hidden" name="memlist" id="memlist" value="" />
        <input type="hidden" id="hdnUpdate" runat="server" />
        <input type="hidden" id="hdnRemove" runat="server" value="0" />
        <div class="panel">
            <p class="headingText"><asp:Label ID="lblQueueName" runat="server" /></p>
            <table class="table">
                <tr><th>Available users</th><th>Members</th></tr>
                <tr>
                    <td><select id="lstAvailable" runat="server" size="12" class="form-control" onclick="MoveItem('lstAvailable', 'lstCurrent');"></select></td>
                    <td><select id="lstCurrent" runat="server" size="12" class="form-control" onclick="MoveItem('lstCurrent', 'lstAvailable');"></select></td>
                </tr>
            </table>
            <input type="checkbox" id="chkRemoveFromGroups" /><label for="chkRemoveFromGroups">Also remove users who leave the queue from its skill groups</label><br />
            <input type="button" id="btnOK" runat="server" class="btn btn-primary" value="OK" onclick="submitQueue();" />
            <input type="button" class="btn" value="Close" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
