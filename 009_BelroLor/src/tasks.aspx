<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="tasks.aspx.vb" Inherits="BelroLor.Tasks" EnableEventValidation="false" %>
<%-- The task tab of a record (?recordid&recordtypeid=1|4|8): its tasks in workflow and due order, New opens
     manage_action_rich.aspx, a double click opens a task, Time line and Workflow show the plan. The task tab of a
     record template (?templateid&recordtypeid): its task templates, Select adds one (actiontemplate_list.aspx
     as chooser; posts hdnActionTemplateID), Remove takes one off (hdnDelActionTemplateID + hdnInstanceID), Dates
     sets its relative dates (actiontemplate_duedate.aspx). A task clicked shows in the reading pane below. Module 6 (Tasks). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Tasks</title>
    <script type="text/javascript">
        var gSelectedRow = null;
        function cmdRecordClick(row, strTaskID) {
            if (gSelectedRow) gSelectedRow.className = gSelectedRow.className.replace(" selected", "");
            row.className += " selected"; gSelectedRow = row;
            document.getElementById("ifmReadingPane").src = "ActionReadingPane.aspx?taskid=" + strTaskID;
        }
        function cmdRecordDblClick(row, strTaskID) { window.open("manage_action_rich.aspx?taskid=" + strTaskID, "task" + strTaskID, "width=900,height=700"); }
        function cmdNew() {
            var f = document.Form1;
            window.open("manage_action_rich.aspx?recordid=" + f.hdnRecordID.value + "&recordtypeid=" + f.hdnRecordTypeID.value, "_blank", "width=900,height=700");
        }
        function cmdTimeline() { var f = document.Form1; window.open("task_timeline.aspx?recordid=" + f.hdnRecordID.value + "&recordtypeid=" + f.hdnRecordTypeID.value, "_blank", "width=900,height=500"); }
        function cmdWorkflow() {
            var f = document.Form1;
            window.open("task_workflow.aspx?templateid=" + f.hdnTemplateID.value + "&recordid=" + f.hdnRecordID.value + "&recordtypeid=" + f.hdnRecordTypeID.value, "_blank", "width=900,height=600");
        }
        // The template's tasks: chosen in the task template list, taken off, their relative dates.
        function cmdSelect() { window.open("actiontemplate_list.aspx?alpha=27", "_blank", "width=600,height=500"); }
        function cmdSelectActionTemplate(intActionTemplateID) { document.Form1.hdnActionTemplateID.value = intActionTemplateID; document.Form1.submit(); }
        function cmdRemoveTemplate(intActionTemplateID, intInstanceID) {
            if (!confirm("Take this task off the template?")) return;
            var f = document.Form1;
            f.hdnDelActionTemplateID.value = intActionTemplateID; f.hdnInstanceID.value = intInstanceID; f.submit();
        }
        function cmdDueDate(intActionTemplateID, intInstanceID) {
            var f = document.Form1;
            window.open("actiontemplate_duedate.aspx?templateid=" + f.hdnTemplateID.value + "&recordtypeid=" + f.hdnRecordTypeID.value + "&actiontemplateid=" + intActionTemplateID +
                "&instanceid=" + intInstanceID, "_blank", "width=600,height=450");
        }
        function cmdRefresh() { document.Form1.submit(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnActionTemplateID" runat="server" />
        <input type="hidden" id="hdnInstanceID" runat="server" />
        <input type="hidden" id="hdnTemplateID" runat="server" />
        <input type="hidden" id="hdnDelActionTemplateID" runat="server" />
        <table id="tblActionHeader" runat="server" class="toolbar">
            <tr><td>
                <input type="button" id="btnNew" runat="server" class="btn" value="New task" onclick="cmdNew();" />
                <input type="button" id="btnSelect" runat="server" class="btn" value="Select task template" onclick="cmdSelect();" />
                <input type="button" id="btnTimeline" runat="server" class="btn" value="Time line" onclick="cmdTimeline();" />
                <input type="button" id="btnWorkflow" runat="server" class="btn" value="Workflow" onclick="cmdWorkflow();" />
                <input type="button" class="btn" value="Refresh" onclick="cmdRefresh();" />
            </td></tr>
        </table>
        <asp:DataGrid ID="dgActions" runat="server" AutoGenerateColumns="False" OnItemDataBound="CheckAction" CssClass="grid" Width="100%">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgWorkflow" runat="server" ImageUrl="images/task1.png" AlternateText="workflow" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="TaskID" HeaderText="Task" />
                <asp:TemplateColumn HeaderText="Title"><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("ActionTitle"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="ActionStatus" HeaderText="Status" />
                <asp:BoundColumn DataField="PercentComplete" HeaderText="%" />
                <asp:TemplateColumn HeaderText="Assigned to"><ItemTemplate><%# Server.HtmlEncode(Convert.ToString(Eval("AssignedTo"))) %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="Risk" HeaderText="Risk" />
                <asp:TemplateColumn HeaderText="Logged"><ItemTemplate><asp:Label ID="dateentered" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Due"><ItemTemplate><asp:Label ID="datedue" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:DataGrid ID="dgActionTemplates" runat="server" AutoGenerateColumns="False" OnItemDataBound="CheckActionTemplate" CssClass="grid" Width="100%">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgWorkflow" runat="server" ImageUrl="images/task1.png" AlternateText="workflow" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="TemplateName" HeaderText="Task template" />
                <asp:BoundColumn DataField="ActionTitle" HeaderText="Title" />
                <asp:TemplateColumn HeaderText="Dates"><ItemTemplate><asp:Label ID="lblTaskSettings" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate>
                    <a href="javascript:cmdDueDate(<%# Eval("ActionTemplateID") %>, <%# Eval("InstanceID") %>);">Dates</a>
                    <a href="javascript:cmdRemoveTemplate(<%# Eval("ActionTemplateID") %>, <%# Eval("InstanceID") %>);">Remove</a>
                </ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <iframe id="ifmReadingPane" src="about:blank" style="width:100%;height:300px;border:1px solid #ccc"></iframe>
    </form>
</body>
</html>
