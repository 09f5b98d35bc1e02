<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_call_lite10.aspx.vb" Inherits="BelroLor.manage_call_lite10" EnableEventValidation="false" %>
<%-- Lite UI: quick reassign of a call (?callid=N) - queue, skill group, user, priority, category and due date.
     The lists are refilled from HDAssignment.asmx / HDKeys.asmx as their parents change; Save copies the chosen
     values into the hidden fields the page reads (txtQueueID, hdnGroupID, hdnUserID, hdnPriorityID, hdnKey1-3ID). --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Reassign</title>
    <script type="text/javascript" src="scripts/belrolor_calls.js"></script>
    <script type="text/javascript">
        var gDefaultKeyLabel = "<asp:Literal ID="ltDefaultKeyLabel" runat="server" />";
        function cmdQueueChange() {
            var f = document.Form1, q = f.lstQueue.value;
            fillSelect(f.lstSkillGroup, "HDAssignment.asmx/Assignment", { intAssignmentLevel: 2, intParent1ID: q, intParent2ID: 0 }, "assignmentdata");
            clearSelect(f.lstUser);
            fillSelect(f.lstKey1, "HDKeys.asmx/Keys", { intKeyLevel: 1, intParent1ID: 0, intParent2ID: 0, intQueueID: q }, "keydata");
            clearSelect(f.lstKey2); clearSelect(f.lstKey3);
        }
        function cmdSkillGroupChange() {
            var f = document.Form1;
            fillSelect(f.lstUser, "HDAssignment.asmx/Assignment", { intAssignmentLevel: 3, intParent1ID: f.lstQueue.value, intParent2ID: f.lstSkillGroup.value }, "assignmentdata");
        }
        function cmdKeyChange(intLevel) {
            var f = document.Form1;
            if (intLevel == 1) {
                fillSelect(f.lstKey2, "HDKeys.asmx/Keys", { intKeyLevel: 2, intParent1ID: f.lstKey1.value, intParent2ID: 0, intQueueID: f.lstQueue.value }, "keydata");
                clearSelect(f.lstKey3);
            } else {
                fillSelect(f.lstKey3, "HDKeys.asmx/Keys", { intKeyLevel: 3, intParent1ID: f.lstKey1.value, intParent2ID: f.lstKey2.value, intQueueID: f.lstQueue.value }, "keydata");
            }
        }
        function val(lst) { return lst.value == "" ? "0" : lst.value; }
        function cmdSave() {
            var f = document.Form1;
            f.txtQueueID.value = val(f.lstQueue); f.hdnGroupID.value = val(f.lstSkillGroup); f.hdnUserID.value = val(f.lstUser);
            f.hdnPriorityID.value = val(f.lstPriority);
            f.hdnKey1ID.value = val(f.lstKey1); f.hdnKey2ID.value = val(f.lstKey2); f.hdnKey3ID.value = val(f.lstKey3);
            f.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtAssignmentAlertStatus" runat="server" />
        <input type="hidden" id="txtTemplateID" runat="server" />
        <input type="hidden" id="txtRecordLogDate" runat="server" />
        <input type="hidden" id="txtQueueID" runat="server" />
        <input type="hidden" id="hdnGroupID" runat="server" />
        <input type="hidden" id="hdnUserID" runat="server" />
        <input type="hidden" id="hdnPriorityID" runat="server" />
        <input type="hidden" id="hdnKey1ID" runat="server" />
        <input type="hidden" id="hdnKey2ID" runat="server" />
        <input type="hidden" id="hdnKey3ID" runat="server" />
        <input type="hidden" id="hdnCallID" runat="server" />
        <h3 id="headerText" runat="server"></h3>
        <div id="divDetails" runat="server"></div>
        <table>
            <tr><td>Queue</td><td><select id="lstQueue" runat="server" onchange="cmdQueueChange();"></select></td></tr>
            <tr><td>Skill group</td><td><select id="lstSkillGroup" runat="server" onchange="cmdSkillGroupChange();"></select></td></tr>
            <tr><td>User</td><td><select id="lstUser" runat="server"></select></td></tr>
            <tr><td>Priority</td><td><select id="lstPriority" runat="server"></select></td></tr>
            <tr><td>Category</td><td><select id="lstKey1" runat="server" onchange="cmdKeyChange(1);"></select>
                <select id="lstKey2" runat="server" onchange="cmdKeyChange(2);"></select>
                <select id="lstKey3" runat="server"></select></td></tr>
            <tr><td>Due date</td><td><input type="text" id="txtDueDate" runat="server" /></td></tr>
        </table>
        <input type="button" value="Save" onclick="cmdSave();" />
        <input type="button" value="Back" onclick="history.back();" />
    </form>
</body>
</html>
