<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="schedule.aspx.vb" Inherits="BelroLor.schedule" %>
<%-- One call schedule (?scheduleid=N, 0 or none a new one), opened by schedulemain.aspx: its name, the call
     template it logs, the recurrence (daily, weekly, monthly) and range. OK (administrators) saves it and closes. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Call Schedule</title>
    <script type="text/javascript">
        // Shows the recurrence section of the pattern chosen (1 daily, 2 weekly, 3 monthly).
        function cmdRecType(intRecType) {
            for (var i = 1; i <= 3; i++) document.getElementById("divRecType" + i).style.display = (i == intRecType ? "" : "none");
            document.getElementById("rbRecType" + intRecType).checked = true;
        }
        function cmdOK() {
            var f = document.Form1;
            if (f.txtName.value.replace(/\s/g, "") == "") { alert("Please enter a name for the schedule."); f.txtName.focus(); return; }
            if (f.lstTemplate.value == "0") { alert("Please select the call template the schedule logs."); f.lstTemplate.focus(); return; }
            if (f.txtStartDate.value.replace(/\s/g, "") == "") { alert("Please enter the date the schedule starts."); f.txtStartDate.focus(); return; }
            f.submit();
        }
        function init() {
            cmdRecType(<%# intRecType %>);
            document.getElementById("rbRangeType" + <%# intRangeType %>).checked = true;
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="txtScheduleID" runat="server" />
        <div class="panel">
            <p class="headingText">Call Schedule</p>
            <table class="form">
                <tr><td>Name</td><td><input type="text" id="txtName" runat="server" maxlength="255" size="40" /></td></tr>
                <tr><td>Call template</td><td><asp:DropDownList ID="lstTemplate" runat="server" /></td></tr>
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
