<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="task_workflow.aspx.vb" Inherits="BelroLor.task_workflow" EnableEventValidation="false" %>
<%-- The workflow of a record's tasks (?recordid&recordtypeid) or of a record template's task templates
     (?templateid&recordtypeid): the tasks are dragged from the left into the order they follow on the right; Save
     posts that order in hdnWorkflowTasks ("task,instance,order;..."), hdnSaveMode 1 stays, 2 closes. A task in the
     workflow changes status only once the one before it is completed. Module 18 (Task workflow). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Task workflow</title>
    <style type="text/css">
        .area { min-height: 200px; border: 1px solid #bbb; padding: 4px; vertical-align: top; width: 45%; }
        .item { border: 1px solid #88a; background: #eef; margin: 2px; padding: 3px; cursor: move; }
    </style>
    <script type="text/javascript">
        var gDragged = null;
        function itemDrag(e) { gDragged = e.target; e.dataTransfer.setData("text", e.target.id); }
        function itemDragEnd(e) { gDragged = null; }
        // Over another item: the dragged one goes before it.
        function itemOver(e) {
            e.preventDefault();
            var t = e.target.closest ? e.target.closest(".item") : e.target;
            if (gDragged && t && t != gDragged && t.parentNode) t.parentNode.insertBefore(gDragged, t);
        }
        function areaOver(e) { e.preventDefault(); }
        function areaDrop(e, o) {
            e.preventDefault();
            if (gDragged && (e.target == o)) o.appendChild(gDragged);
        }
        function cmdSave(intMode) {
            var f = document.form1, items = document.getElementById("divDropArea").getElementsByClassName("item"), a = [];
            for (var i = 0; i < items.length; i++) a.push(items[i].getAttribute("data-recordid") + "," + items[i].getAttribute("data-instanceid") + "," + (i + 1));
            f.hdnWorkflowTasks.value = a.join(";");
            f.hdnSaveMode.value = intMode;
            f.submit();
        }
        var gSelected = null;
        function cmdRecordClick(o, strTaskID) { if (gSelected) gSelected.style.fontWeight = ""; gSelected = o; o.style.fontWeight = "bold"; }
        function cmdRecordDblClick(o, strTaskID) {
            var f = document.form1;
            window.open(f.hdnTemplateID.value != "0" ? "manage_action_rich.aspx?templateid=" + strTaskID : "manage_action_rich.aspx?taskid=" + strTaskID, "_blank", "width=900,height=700");
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnSaveMode" runat="server" />
        <input type="hidden" id="hdnTemplateID" runat="server" />
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnWorkflowTasks" runat="server" />
        <div class="toolbar">
            <input type="button" class="btn" value="Save" onclick="cmdSave(1);" />
            <input type="button" class="btn btn-primary" value="Save and close" onclick="cmdSave(2);" />
            <input type="button" class="btn" value="Close" onclick="window.close();" />
        </div>
        <table style="width:100%"><tr>
            <td><h4>Tasks</h4><div id="divSourceArea" runat="server" class="area" ondragover="areaOver(event);" ondrop="areaDrop(event, this);"></div></td>
            <td><h4>Workflow, in order</h4><div id="divDropArea" runat="server" class="area" ondragover="areaOver(event);" ondrop="areaDrop(event, this);"></div></td>
        </tr></table>
        <asp:DataGrid ID="dgActions" runat="server" AutoGenerateColumns="False" OnItemDataBound="CheckAction" CssClass="grid" Width="100%" Visible="false">
            <Columns>
                <asp:TemplateColumn HeaderText="Task"><ItemTemplate><input type="hidden" id="hdnTaskID" runat="server" /><input type="hidden" id="hdnTaskTemplateID" runat="server" /><input type="hidden" id="hdnInstanceID" runat="server" /><%# Eval("ActionTitle") %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Logged / due"><ItemTemplate><asp:Label ID="dateentered" runat="server" /> <asp:Label ID="datedue" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="After"><ItemTemplate><asp:DropDownList ID="lstPredecessor" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Before"><ItemTemplate><asp:DropDownList ID="lstSuccessor" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
