<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="calendar.aspx.vb" Inherits="BelroLor.calendar" %>
<%-- Date (and time) picker: ?field = the opener's input to fill, ?currdate = its date, ?calmode=1 date only. The date
     is written in the user's region format (1 month first, 2 day first; negative = 24-hour clock). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Calendar</title>
    <style type="text/css">
        #tblMonth td { width: 28px; text-align: center; cursor: pointer; }
        #tblMonth td.today { font-weight: bold; }
        #tblMonth td.selected { background-color: #cce8ff; }
    </style>

    <%-- The server's values in a script of their own: in a script that holds a server control as well, the
         host's parser reads the script's text as markup and garbles it. --%>
    <script type="text/javascript">
        var gField = "<asp:Literal ID="Literal1" runat="server" />";
        var gDay = <asp:Literal ID="Literal3" runat="server" />, gMonth = <asp:Literal ID="Literal4" runat="server" />, gYear = <asp:Literal ID="Literal5" runat="server" />;
        var gHours = <asp:Literal ID="Literal6" runat="server" />, gMins = <asp:Literal ID="Literal7" runat="server" />, gPM = <asp:Literal ID="Literal8" runat="server" />;
        var gCalMode = "<asp:Literal ID="Literal9" runat="server" />", gCurrDate = "<asp:Literal ID="Literal10" runat="server" />";
        var gToday = [<asp:Literal ID="Literal11" runat="server" />, <asp:Literal ID="Literal12" runat="server" />, <asp:Literal ID="Literal13" runat="server" />];
        var gRegion = <%# oDateFormat.Region %>;
    </script>
    <script type="text/javascript">
        var gShowMonth = gMonth, gShowYear = gYear;
        var aryMonths = ["January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"];

        function pad(n) { return (n < 10 ? "0" : "") + n; }

        function drawMonth() {
            document.getElementById("spnMonth").innerHTML = aryMonths[gShowMonth - 1] + " " + gShowYear;
            var first = new Date(gShowYear, gShowMonth - 1, 1).getDay(), days = new Date(gShowYear, gShowMonth, 0).getDate();
            var html = "<tr><th>S</th><th>M</th><th>T</th><th>W</th><th>T</th><th>F</th><th>S</th></tr><tr>";
            for (var i = 0; i < first; i++) html += "<td></td>";
            for (var d = 1; d <= days; d++) {
                var cls = (d == gDay && gShowMonth == gMonth && gShowYear == gYear) ? "selected" : ((d == gToday[0] && gShowMonth == gToday[1] && gShowYear == gToday[2]) ? "today" : "");
                html += '<td class="' + cls + '" onclick="cmdSelectDay(' + d + ');">' + d + "</td>";
                if ((first + d) % 7 == 0 && d < days) html += "</tr><tr>";
            }
            document.getElementById("tblMonth").innerHTML = html + "</tr>";
        }

        function cmdMove(intDir) {
            gShowMonth += intDir;
            if (gShowMonth < 1) { gShowMonth = 12; gShowYear--; }
            if (gShowMonth > 12) { gShowMonth = 1; gShowYear++; }
            drawMonth();
        }

        // The chosen day (and time) into the opener's field, in the region's format.
        function cmdSelectDay(intDay) {
            var strDate = (Math.abs(gRegion) == 1) ? pad(gShowMonth) + "/" + pad(intDay) + "/" + gShowYear : pad(intDay) + "/" + pad(gShowMonth) + "/" + gShowYear;
            if (gCalMode != "1") {
                var f = document.forms[0];
                strDate += " " + f.hours.value + ":" + f.mins.value;
                if (gRegion > 0 && f.time1) strDate += " " + f.time1.value;
            }
            var w = window.opener ? window.opener : parent;
            try {
                var fld = w.document.getElementById(gField);
                fld.value = strDate;
                if (fld.onchange) fld.onchange();
            } catch (err) { }
            if (window.opener) window.close(); else try { parent.cmdCloseCalendar(); } catch (err) { }
        }

    </script>
</head>
<body onload="drawMonth();">
    <form id="form1" runat="server">
        <input type="hidden" id="hdnAMPM" runat="server" value="" />
        <div class="panel">
            <p><a href="javascript:cmdMove(-1);">&lt;</a> <span id="spnMonth"></span> <a href="javascript:cmdMove(1);">&gt;</a></p>
            <table id="tblMonth"></table>
            <asp:Panel ID="settime" runat="server">
                Time
                <select id="hours" runat="server"></select> :
                <select id="mins" runat="server"></select>
                <select id="time1" runat="server">
                    <option value="AM">AM</option>
                    <option value="PM">PM</option>
                </select>
            </asp:Panel>
            <asp:Literal ID="Literal2" runat="server" />
        </div>
    </form>
    <script type="text/javascript">
        if (document.forms[0].time1) document.forms[0].time1.selectedIndex = gPM;
    </script>
</body>
</html>
