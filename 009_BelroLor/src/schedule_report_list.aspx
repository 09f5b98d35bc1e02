<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="schedule_report_list.aspx.vb" Inherits="BelroLor.schedule_report_list" %>
<%-- The report schedules (?alpha=1..26 by initial letter, 27 all), listed in schedule_report_main.aspx;
     ?del=1&scheduleid=N removes one (administrators only). A row chosen calls the frame page's cmdScheduleSelected;
     a double click opens it there. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Report Schedules</title>
    <script type="text/javascript">
        var gRow = null;
        function cmdSelect(row, intScheduleID, strName) {
            if (gRow) gRow.className = "";
            gRow = row; row.className = "selected";
            row.ondblclick = function () { if (parent && parent.cmdEdit) parent.cmdEdit(); };
            if (parent && parent.cmdScheduleSelected) parent.cmdScheduleSelected(intScheduleID, strName);
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:DataGrid ID="dgSchedules" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckSchedule">
            <Columns>
                <asp:BoundColumn DataField="ScheduleName" HeaderText="Schedule" />
                <asp:TemplateColumn HeaderText="Status"><ItemTemplate><asp:Label ID="ScheduleStatus" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Next due"><ItemTemplate><asp:Label ID="duedate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
