<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Module3.vb" Inherits="BelroLor.Call_Actions" EnableEventValidation="false" %>
<%-- The task tab of a call (?callid=N): its tasks by due date, New opens manage_action_rich.aspx, a double click
     opens a task. The task tab of a record template (?templateid&recordtypeid): its task templates, Select adds
     one (actiontemplate_list.aspx as chooser; posts hdnActionTemplateID), Remove takes one off
     (hdnDelActionTemplateID + hdnInstanceID). Module 6 (Tasks). --%>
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
        }
        function cmdRecordDblClick(row, strTaskID) { window.open("manage_action_rich.aspx?taskid=" + strTaskID, "task" + strTaskID, "width=900,height=700"); }
        function cmdNew() { window.open("manage_action_rich.aspx?recordid=" + document.Form1.txtCallID.value + "&recordtypeid=1", "_blank", "width=900,height=700"); }
        function cmdSelect() { window.open("actiontemplate_list.aspx?alpha=27", "_blank", "width=600,height=500"); }
        function cmdSelectActionTemplate(intActionTemplateID) { document.Form1.hdnActionTemplateID.value = intActionTemplateID; document.Form1.submit(); }
        function cmdRemoveTemplate(intActionTemplateID, intInstanceID) {
            if (!confirm("Take this task off the template?")) return;
            var f = document.Form1;
            f.hdnDelActionTemplateID.value = intActionTemplateID; f.hdnInstanceID.value = intInstanceID; f.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnActionTemplateID" runat="server" />
        <input type="hidden" id="hdnInstanceID" runat="server" />
        <input type="hidden" id="hdnTemplateID" runat="server" />
        <input type="hidden" id="hdnDelActionTemplateID" runat="server" />
        <input type="hidden" id="txtCallID" runat="server" />
        <table id="tblActionHeader" runat="server" class="toolbar">
            <tr><td>
                <input type="button" id="btnNew" runat="server" class="btn" value="New task" onclick="cmdNew();" />
                <input type="button" id="btnSelect" runat="server" class="btn" value="Select task template" onclick="cmdSelect();" />
            </td></tr>
        </table>
        <asp:DataGrid ID="dgActions" runat="server" AutoGenerateColumns="False" OnItemDataBound="CheckAction" CssClass="grid" Width="100%">
            <Columns>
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
                <asp:BoundColumn DataField="TemplateName" HeaderText="Task template" />
                <asp:TemplateColumn HeaderText="Due"><ItemTemplate><asp:Label ID="lblTaskDueDate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><a href="javascript:cmdRemoveTemplate(<%# Eval("ActionTemplateID") %>, <%# Eval("InstanceID") %>);">Remove</a></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
