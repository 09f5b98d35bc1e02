<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="task_timeline.aspx.vb" Inherits="BelroLor.task_timeline" %>
<%-- The time line of a record's tasks (?recordid&recordtypeid=1|4|8 [&displayres=1 minutes|2 hours|3 days|4 weeks]):
     one row a task in workflow and due order, its bar from logged to due date; a double click opens the task. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Task time line</title>
    <script type="text/javascript">
        var gSelectedRow = null;
        function cmdSetResolution() {
            var f = document.Form1;
            location.href = "task_timeline.aspx?recordid=" + f.hdnRecordID.value + "&recordtypeid=" + f.hdnRecordTypeID.value + "&displayres=" + document.getElementById("lstDisplayRes").value;
        }
        function cmdRecordClick(row, strTaskID) {
            if (gSelectedRow) gSelectedRow.className = gSelectedRow.className.replace(" selected", "");
            row.className += " selected"; gSelectedRow = row;
        }
        function cmdRecordDblClick(row, strTaskID) { window.open("manage_action_rich.aspx?taskid=" + strTaskID, "task" + strTaskID, "width=900,height=700"); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <div style="overflow:auto"><asp:PlaceHolder ID="plcChart" runat="server" /></div>
    </form>
</body>
</html>
