<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="schedule_report_main.aspx.vb" Inherits="BelroLor.schedule_report_main" %>
<%-- Report schedules: the list (schedule_report_list.aspx, by initial letter) and Add / Edit (reporting_schedule.aspx,
     module 3, in a window of its own, which closes when saved), Remove, Refresh. Each schedule mails a report's export. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Report Schedules</title>
    <script type="text/javascript">
        var gScheduleID = 0, gAlpha = 27;
        function cmdScheduleSelected(intScheduleID, strName) { gScheduleID = intScheduleID; }
        function cmdAlpha(intAlpha) { gAlpha = intAlpha; gScheduleID = 0; frames["frmList"].location = "schedule_report_list.aspx?alpha=" + intAlpha; }
        function cmdOpen(intScheduleID) {
            var w = window.open("reporting_schedule.aspx?scheduleid=" + intScheduleID, "schedule", "width=720,height=640,resizable=yes,scrollbars=yes");
            var t = setInterval(function () { if (!w || w.closed) { clearInterval(t); cmdRefresh(); } }, 500);
        }
        function cmdAdd() { cmdOpen(0); }
        function cmdEdit() { if (gScheduleID != 0) cmdOpen(gScheduleID); }
        function cmdRemove() {
            if (gScheduleID != 0 && confirm("Remove this schedule?"))
                frames["frmList"].location = "schedule_report_list.aspx?alpha=" + gAlpha + "&del=1&scheduleid=" + gScheduleID;
            gScheduleID = 0;
        }
        function cmdRefresh() { gScheduleID = 0; frames["frmList"].location = "schedule_report_list.aspx?alpha=" + gAlpha; }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText">Report Schedules</p>
            <p>
                <% For i As Integer = 1 To 26 %><a href="javascript:cmdAlpha(<%= i %>);"><%= Chr(i + 64) %></a> <% Next %>
                <a href="javascript:cmdAlpha(27);">All</a>
            </p>
            <table class="table">
                <tr>
                    <td><iframe name="frmList" class="mainframe" src="schedule_report_list.aspx?alpha=27"></iframe></td>
                    <td style="vertical-align:top">
                        <input type="button" class="btn" value="Add" onclick="cmdAdd();" /><br />
                        <input type="button" class="btn" value="Edit" onclick="cmdEdit();" /><br />
                        <input type="button" class="btn" value="Remove" onclick="cmdRemove();" /><br />
                        <input type="button" class="btn" value="Refresh" onclick="cmdRefresh();" />
                    </td>
                </tr>
            </table>
        </div>
    </form>
</body>
</html>
