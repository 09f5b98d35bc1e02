<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="reporting_schedule.aspx.vb" Inherits="BelroLor.reporting_schedule" %>
<%-- One report schedule (module 3; ?scheduleid=N, 0 or none a new one), opened by schedule_report_main.aspx: its
     name, the report and its parameters (queue, date range relative to the day it runs), the export format and
     the mail addresses, the recurrence and range. OK (administrators) saves it and closes. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Report Schedule</title>
    <script type="text/javascript">
        // Shows the recurrence section of the pattern chosen (1 daily, 2 weekly, 3 monthly).
        function cmdRecType(intRecType) {
            for (var i = 1; i <= 3; i++) document.getElementById("divRecType" + i).style.display = (i == intRecType ? "" : "none");
            document.getElementById("rbRecType" + intRecType).checked = true;
        }
        function cmdOK() {
            var f = document.Form1;
            if (f.txtName.value.replace(/\s/g, "") == "") { alert("Please enter a name for the schedule."); f.txtName.focus(); return; }
            if (f.lstReport.value == "0") { alert("Please select the report to send."); f.lstReport.focus(); return; }
            if (f.txtMailTo.value.replace(/\s/g, "") == "") { alert("Please enter the address the report is mailed to."); f.txtMailTo.focus(); return; }
            cmdReport();
            f.hdnParameters.value = "QueueID=" + f.lstParam1.value + "&StartDate=" + f.lstStartDate.value + f.lstStartDateValues.value +
                "&EndDate=" + f.lstEndDate.value + f.lstEndDateValues.value;
            if (f.txtStartDate.value.replace(/\s/g, "") == "") { alert("Please enter the date the schedule starts."); f.txtStartDate.focus(); return; }
            f.submit();
        }
        // The report chosen: its id and type (the list's value is "id,type").
        function cmdReport() {
            var f = document.Form1, a = f.lstReport.value.split(",");
            f.hdnReportID.value = a[0]; f.hdnReportTypeID.value = a.length > 1 ? a[1] : "1";
        }
        function cmdPreview() {
            cmdReport();
            if (document.Form1.hdnReportID.value != "0") window.open("reporting_dashboard.aspx?reportid=" + document.Form1.hdnReportID.value, "preview");
        }
        // A saved schedule's report, its parameters and export format shown again.
        function cmdShowParameters() {
            var f = document.Form1, p = f.hdnParameters.value.split("&");
            for (var i = 0; i < f.lstReport.options.length; i++) if (f.lstReport.options[i].value.split(",")[0] == f.hdnReportID.value) f.lstReport.selectedIndex = i;
            for (var i = 0; i < p.length; i++) {
                var kv = p[i].split("="), m = /^([a-z]*)([+-]\d+)$/.exec(kv[1] || "");
                if (kv[0] == "QueueID") f.lstParam1.value = kv[1];
                if (m && kv[0] == "StartDate") { f.lstStartDate.value = m[1]; f.lstStartDateValues.value = m[2]; }
                if (m && kv[0] == "EndDate") { f.lstEndDate.value = m[1]; f.lstEndDateValues.value = m[2]; }
            }
            var e = f.radExportAs, bln = false;
            for (var i = 0; i < e.length; i++) bln = bln || e[i].checked;
            if (!bln) e[0].checked = true;
        }
        function init() {
            cmdShowParameters();
            cmdRecType(<%# intRecType %>);
            document.getElementById("rbRangeType" + <%# intRangeType %>).checked = true;
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="txtScheduleID" runat="server" />
        <input type="hidden" id="hdnParameters" runat="server" />
        <input type="hidden" id="hdnReportID" runat="server" value="0" />
        <input type="hidden" id="hdnReportTypeID" runat="server" value="1" />
        <div class="panel">
            <p class="headingText">Report Schedule</p>
            <table class="form">
                <tr><td>Name</td><td><input type="text" id="txtName" runat="server" maxlength="255" size="40" /></td></tr>
                <tr><td>Report</td><td><select id="lstReport" runat="server" onchange="cmdReport();"></select>
                    <input type="button" id="btnPreview" runat="server" class="btn" value="Preview" onclick="cmdPreview();" /></td></tr>
                <tr><td>Queue</td><td><select id="lstParam1" runat="server"></select></td></tr>
                <tr><td>From</td><td><select id="lstStartDate"><option value="today">the day it runs</option><option value="week">the start of that week</option><option value="month">the start of that month</option></select>
                    <select id="lstStartDateValues" runat="server"></select> days</td></tr>
                <tr><td>To</td><td><select id="lstEndDate"><option value="today">the day it runs</option><option value="week">the start of that week</option><option value="month">the start of that month</option></select>
                    <select id="lstEndDateValues" runat="server"></select> days</td></tr>
                <tr><td>Send as</td><td>
                    <input type="radio" id="radExport1" name="radExportAs" value="1" runat="server" /> Web page
                    <input type="radio" id="radExport2" name="radExportAs" value="2" runat="server" /> Word
                    <input type="radio" id="radExport3" name="radExportAs" value="3" runat="server" /> Excel
                    <input type="radio" id="radExport4" name="radExportAs" value="4" runat="server" /> PDF</td></tr>
                <tr><td>Mail to</td><td><input type="text" id="txtMailTo" runat="server" size="50" /></td></tr>
                <tr><td>Cc</td><td><input type="text" id="txtMailCc" runat="server" size="50" /></td></tr>
                <tr><td>Bcc</td><td><input type="text" id="txtMailBcc" runat="server" size="50" /></td></tr>
            </table>
            <fieldset>
                <legend>Recurrence pattern</legend>
                <input type="radio" id="rbRecType1" name="RecType" runat="server" onclick="cmdRecType(1);" /> Daily
                <input type="radio" id="rbRecType2" name="RecType" runat="server" onclick="cmdRecType(2);" /> Weekly
                <input type="radio" id="rbRecType3" name="RecType" runat="server" onclick="cmdRecType(3);" /> Monthly
                <div id="divRecType1">
                    <input type="radio" id="rbDaily1" name="DailyType" runat="server" checked="true" /> Every <input type="text" id="txtNumDays" runat="server" size="3" value="1" /> day(s)<br />
                    <input type="radio" id="rbDaily2" name="DailyType" runat="server" /> Every weekday
                </div>
                <div id="divRecType2">
                    Recur every <input type="text" id="txtNumWeeks" runat="server" size="3" value="1" /> week(s) on:<br />
                    <input type="checkbox" id="cboxMon" runat="server" /> Monday <input type="checkbox" id="cboxTue" runat="server" /> Tuesday
                    <input type="checkbox" id="cboxWed" runat="server" /> Wednesday <input type="checkbox" id="cboxThu" runat="server" /> Thursday
                    <input type="checkbox" id="cboxFri" runat="server" /> Friday <input type="checkbox" id="cboxSat" runat="server" /> Saturday
                    <input type="checkbox" id="cboxSun" runat="server" /> Sunday
                </div>
                <div id="divRecType3">
                    <input type="radio" id="rbMonth1" name="MonthlyType" runat="server" checked="true" /> Day <input type="text" id="txtNumMonthDay" runat="server" size="3" value="1" />
                    of every <input type="text" id="txtNumMonths1" runat="server" size="3" value="1" /> month(s)<br />
                    <input type="radio" id="rbMonth2" name="MonthlyType" runat="server" /> The <select id="lstMonth1" runat="server"></select> <select id="lstMonth2" runat="server"></select>
                    of every <input type="text" id="txtNumMonths2" runat="server" size="3" value="1" /> month(s)
                </div>
            </fieldset>
            <fieldset>
                <legend>Range of recurrence</legend>
                Start <input type="text" id="txtStartDate" runat="server" size="20" /><br />
                <input type="radio" id="rbRangeType1" name="RangeType" runat="server" /> No end date<br />
                <input type="radio" id="rbRangeType2" name="RangeType" runat="server" /> End after <input type="text" id="txtNumOccurrences" runat="server" size="3" value="10" /> occurrences<br />
                <input type="radio" id="rbRangeType3" name="RangeType" runat="server" /> End by <input type="text" id="txtEndByDate" runat="server" size="20" />
            </fieldset>
            <input type="button" id="btnOK" runat="server" class="btn btn-primary" value="OK" onclick="cmdOK();" />
            <input type="button" class="btn" value="Cancel" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
