<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="actiontemplate_list.aspx.vb" Inherits="BelroLor.actiontemplate_list" %>
<%-- The task templates (?alpha=1..26 by first letter, 27 all): Add and Edit open the template in
     manage_action_rich.aspx?templateid=, Remove is ?del=1&templateid=N (administrators only). Opened by a record
     template's task tab (tasks.aspx, call_actions.aspx) it is a chooser: Select hands the template to it. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Task templates</title>
    <script type="text/javascript">
        var gTemplateID = 0, gRow = null;
        function cmdSelect(row, intTemplateID, strName) {
            if (gRow) gRow.className = gRow.className.replace(" selected", "");
            row.className += " selected"; gRow = row; gTemplateID = intTemplateID;
            if (parent != window && parent.cmdTemplateSelected) parent.cmdTemplateSelected(intTemplateID, strName);
        }
        function cmdChooser() { try { return window.opener && window.opener.cmdSelectActionTemplate ? window.opener : null; } catch (e) { return null; } }
        function cmdAdd() { window.open("manage_action_rich.aspx?templateid=0", "_blank", "width=900,height=700"); }
        function cmdEdit() { if (gTemplateID != 0) window.open("manage_action_rich.aspx?templateid=" + gTemplateID, "_blank", "width=900,height=700"); }
        function cmdRemove() { if (gTemplateID != 0 && confirm("Remove this task template?")) location.href = "actiontemplate_list.aspx?del=1&templateid=" + gTemplateID + "&alpha=27"; }
        function cmdApply() { var o = cmdChooser(); if (gTemplateID != 0 && o) { o.cmdSelectActionTemplate(gTemplateID); window.close(); } }
        function init() { document.getElementById("btnApply").style.display = cmdChooser() ? "" : "none"; }
    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server">
        <div class="alpha">
            <% For i As Integer = 1 To 26 %><a href="actiontemplate_list.aspx?alpha=<%= i %>"><%= Chr(64 + i) %></a> <% Next %><a href="actiontemplate_list.aspx?alpha=27">All</a>
        </div>
        <asp:DataGrid ID="dgTemplates" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckTemplate">
            <Columns>
                <asp:BoundColumn DataField="TemplateName" HeaderText="Task template" />
                <asp:TemplateColumn HeaderText="Last updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <div class="toolbar">
            <input type="button" class="btn" value="Add" onclick="cmdAdd();" />
            <input type="button" class="btn" value="Edit" onclick="cmdEdit();" />
            <input type="button" class="btn" value="Remove" onclick="cmdRemove();" />
            <input type="button" class="btn" value="Refresh" onclick="location.reload();" />
            <input type="button" id="btnApply" class="btn btn-primary" value="Select" onclick="cmdApply();" />
        </div>
    </form>
</body>
</html>
