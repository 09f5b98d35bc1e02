<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="tagroute_rule.aspx.vb" Inherits="BelroLor.manage_tagroute_rule" %>
<%-- A tag routing rule (?ruleid=N; none: a new rule), opened from tagroutingrulemain.aspx (administrators only).
     The mail-in service 011 logs a call from the call template when a mail carries the call tag, and a task
     from each task tag's template for the text between its start and end tags. Save posts hdnSave=1 (the rule
     and its call tag; a new rule gets its id); Add task / the row's edit and delete work on the tasks kept in
     the rule's XML (in UpdatePanel1), once the rule is saved. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Tag Routing Rule</title>
    <script type="text/javascript">
        function init() {
            var f = document.Form1;
            if (f.hdnCallTemplateID.value != "") f.lstCallTemplate.value = f.hdnCallTemplateID.value;
        }
        function cmdSave() {
            var f = document.Form1;
            if (f.txtName.value.replace(/\s/g, "") == "") { alert("Enter a name for the rule."); f.txtName.focus(); return; }
            f.hdnSave.value = "1";
            f.submit();
        }
        function cmdClose() {
            try { if (window.opener && !window.opener.closed) window.opener.location.reload(); } catch (e) { }
            window.close();
        }
        function CmdRecordClick(row) {
            var rows = row.parentNode.rows;
            for (var i = 0; i < rows.length; i++) rows[i].className = (rows[i] == row) ? "active" : "";
        }
        // The row's task into the task boxes; Add task then saves it over the task.
        function cmdEditTask(img, intRelativeTo, intRelativeTime) {
            var f = document.Form1, c = img.parentNode.parentNode.cells;
            f.hdnEditTaskID.value = c[0].innerText;
            f.txtTaskTagStart.value = c[1].innerText;
            f.txtTaskTagEnd.value = c[2].innerText;
            f.txtTaskRepeaterStart.value = c[3].innerText.replace(/^\s+|\s+$/g, "");
            f.txtTaskRepeaterEnd.value = c[4].innerText.replace(/^\s+|\s+$/g, "");
            f.lstTaskTemplate.value = c[5].innerText;
            f.lstTaskRelativeTo.value = intRelativeTo;
            f.txtTaskRelativeTime.value = intRelativeTime;
        }
        function cmdSetTaskToDelete(intID) {
            if (!confirm("Remove this task?")) return;
            document.Form1.hdnDeleteTaskID.value = intID;
            document.getElementById("btnDeleteTask").click();
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnSave" runat="server" />
        <input type="hidden" id="hdnRuleID" runat="server" />
        <input type="hidden" id="hdnCallTemplateID" runat="server" />
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <div class="panel">
            <table><tr><td id="tab2" runat="server" class="tabSelected">Tag Routing Rule</td></tr></table>
            <table class="table">
                <tr><td>Name</td><td><input type="text" id="txtName" runat="server" maxlength="100" class="form-control" /></td></tr>
                <tr><td></td><td><asp:CheckBox ID="cbApplyRule" runat="server" Text="Apply this rule" /></td></tr>
                <tr><td></td><td><asp:CheckBox ID="cbOpenConfirmation" runat="server" Text="Send the opening confirmation" /></td></tr>
                <tr><td>Call tag</td><td><input type="text" id="txtCallTag" runat="server" class="form-control" /></td></tr>
                <tr><td>Call template</td><td><select id="lstCallTemplate" runat="server" class="form-control"></select></td></tr>
            </table>
            <asp:UpdatePanel ID="UpdatePanel1" runat="server">
                <ContentTemplate>
                    <input type="hidden" id="hdnEditTaskID" runat="server" />
                    <input type="hidden" id="hdnDeleteTaskID" runat="server" />
                    <table class="table">
                        <tr><th colspan="4">Task tags</th></tr>
                        <tr><td>Task template</td><td colspan="3"><select id="lstTaskTemplate" runat="server" class="form-control"></select></td></tr>
                        <tr><td>Start tag</td><td><input type="text" id="txtTaskTagStart" runat="server" class="form-control" /></td>
                            <td>End tag</td><td><input type="text" id="txtTaskTagEnd" runat="server" class="form-control" /></td></tr>
                        <tr><td>Repeater start</td><td><input type="text" id="txtTaskRepeaterStart" runat="server" class="form-control" /></td>
                            <td>Repeater end</td><td><input type="text" id="txtTaskRepeaterEnd" runat="server" class="form-control" /></td></tr>
                        <tr><td>Due relative to</td><td><select id="lstTaskRelativeTo" runat="server" class="form-control">
                                <option value="0">{ Select Below }</option>
                                <option value="1">Parent Logged Date</option>
                                <option value="2">Parent Due Date</option>
                                <option value="3">Task Logged Date</option></select></td>
                            <td>Due after (seconds)</td><td><input type="text" id="txtTaskRelativeTime" runat="server" class="form-control" /></td></tr>
                    </table>
                    <asp:Button ID="btnAddTask" runat="server" CssClass="btn" Text="Add task" />
                    <asp:Button ID="btnDeleteTask" runat="server" OnClick="btnDeleteTask_Click" style="display:none" />
                    <asp:GridView ID="gvTaskList" runat="server" AutoGenerateColumns="false" CssClass="table" OnRowDataBound="CheckTask">
                        <Columns>
                            <asp:BoundField DataField="id" HeaderText="#" />
                            <asp:BoundField DataField="TagStart" HeaderText="Start tag" />
                            <asp:BoundField DataField="TagEnd" HeaderText="End tag" />
                            <asp:BoundField DataField="RepeaterStart" HeaderText="Repeater start" />
                            <asp:BoundField DataField="RepeaterEnd" HeaderText="Repeater end" />
                            <asp:BoundField DataField="TaskTemplate" HeaderText="Task template" />
                            <asp:TemplateField HeaderText="Due relative to"><ItemTemplate><asp:Label ID="lblRelativeTo" runat="server" /></ItemTemplate></asp:TemplateField>
                            <asp:TemplateField HeaderText="Due after"><ItemTemplate><asp:Label ID="lblRelativeTime" runat="server" /></ItemTemplate></asp:TemplateField>
                            <asp:TemplateField><ItemTemplate><img id="imgEdit" runat="server" src="images/edit1.png" alt="Edit" style="cursor:pointer" />
                                <input type="button" id="btnDelete" runat="server" class="btn" value="Delete" /></ItemTemplate></asp:TemplateField>
                        </Columns>
                    </asp:GridView>
                </ContentTemplate>
            </asp:UpdatePanel>
            <input type="button" id="btnOK" runat="server" class="btn btn-primary" value="Save" onclick="cmdSave();" />
            <input type="button" class="btn" value="Close" onclick="cmdClose();" />
        </div>
    </form>
</body>
</html>
