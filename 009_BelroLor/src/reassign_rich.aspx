<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="reassign_rich.aspx.vb" Inherits="BelroLor.reassign_rich" EnableEventValidation="false" %>
<%-- Reassign a call, problem or change request (?recordtypeid=1|4|8&recordid=N, or &bulkids=a,b,c for several;
     ?dmode=1 in a pop-up). The selects are filled for the record's queue; lstSkillGroup and lstUser are refilled
     here from HDAssignment.asmx when the queue or group changes. OK posts the form (txtComments from the text area). --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Reassign <asp:Literal ID="LiteralTitle" runat="server" /></title>
    <script type="text/javascript" src="scripts/belrolor_calls.js"></script>
    <script type="text/javascript">
        function cmdQueueChange() {
            var f = document.Form1;
            fillSelect(f.lstSkillGroup, "HDAssignment.asmx/Assignment", { intAssignmentLevel: 2, intParent1ID: f.lstQueue.value, intParent2ID: 0 }, "assignmentdata");
            clearSelect(f.lstUser);
        }
        function cmdSkillGroupChange() {
            var f = document.Form1;
            fillSelect(f.lstUser, "HDAssignment.asmx/Assignment", { intAssignmentLevel: 3, intParent1ID: f.lstQueue.value, intParent2ID: f.lstSkillGroup.value }, "assignmentdata");
        }
        function cmdOK() {
            var f = document.Form1;
            f.txtComments.value = document.getElementById("edtComments").value;
            f.submit();
        }
        function cmdCancel() {
            if (document.Form1.hdnDisplayMode.value == "1") window.close(); else history.back();
        }
        function init() {
            if ("<%= IsPostBack %>" == "True" && document.Form1.hdnDisplayMode.value == "1") {
                if (window.opener) try { window.opener.location.reload(); } catch (e) { }
                window.close();
            }
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="recordid" runat="server" />
        <input type="hidden" id="recordtypeid" runat="server" />
        <input type="hidden" id="hdnDisplayMode" runat="server" />
        <input type="hidden" id="hdnBulkIDs" runat="server" />
        <input type="hidden" id="txtComments" runat="server" />
        <% If IsPostBack Then %><p id="divSaved">Reassigned.</p><% End If %>
        <p>Assigned to: <asp:Label ID="lblAssignedTo" runat="server" /></p>
        <table>
            <tr><td>Queue</td><td><select id="lstQueue" runat="server" onchange="cmdQueueChange();"></select></td></tr>
            <tr><td>Skill group</td><td><select id="lstSkillGroup" runat="server" onchange="cmdSkillGroupChange();"></select></td></tr>
            <tr><td>User</td><td><select id="lstUser" runat="server"></select></td></tr>
            <tr><td>Comments</td><td><textarea id="edtComments" rows="5" cols="60"></textarea></td></tr>
            <tr><td></td><td><asp:CheckBox ID="cbNotifyonClose" runat="server" Text="Send an assignment alert to the new user" /></td></tr>
        </table>
        <input type="button" id="btnOK" runat="server" value="OK" onclick="cmdOK();" />
        <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="cmdCancel();" />
    </form>
</body>
</html>
