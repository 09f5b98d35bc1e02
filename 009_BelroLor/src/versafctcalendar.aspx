<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="versafctcalendar.aspx.vb" Inherits="BelroLor.versafctcalendar" %>
<%@ Register TagPrefix="bl" Namespace="BelroLor" Assembly="BelroLor" %>
<%-- Date (and time) picker (?dfield = the opener's field, dmode 1 = the date alone, cdtime = the date shown): a day
     clicked writes the date, with the time boxes' time, into the opener's field and closes. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Select Date</title>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnUpdateField" runat="server" />
        <input type="hidden" id="hdnDateMode" runat="server" />
        <table>
            <tr><td><asp:Calendar ID="Calendar1" runat="server" /></td></tr>
            <tr id="trTime" runat="server"><td>Time <bl:TimeBoxes ID="TimeBox1" runat="server" /></td></tr>
            <tr><td>Today: <asp:Label ID="lblToday" runat="server" /></td></tr>
        </table>
    </form>
    <script type="text/javascript">
        // Called by the page once a day is chosen: the opener's field gets the date (and time).
        function update() {
            var strValue = "<%# strSelectedDate %>";
            var strTime = "<%# strSelectedTime %>";
            if (strTime != "") strValue += " " + strTime;
            try { window.opener.document.getElementById(document.Form1.hdnUpdateField.value).value = strValue; } catch (err) { }
            window.close();
        }
    </script>
</body>
</html>
