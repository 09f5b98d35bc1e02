<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="actiontemplate_escalationdate.aspx.vb" Inherits="BelroLor.actiontemplate_escalationdate" %>
<%-- A task template's escalation time (?calid=N the escalation, &relativeto=3|4 the record's logged or due date,
     &relativetime=seconds): OK hands the signed time back to the template form that opened it (cmdSetEscalation). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Escalation time</title>
    <script type="text/javascript">
        function cmdOK() {
            var f = document.Form1, n = function (o) { return parseInt(o.value, 10) || 0; };
            var intTime = n(f.lstWeeks) * 604800 + n(f.lstDays) * 86400 + n(f.lstHours) * 3600 + n(f.lstMins) * 60 + n(f.lstSecs);
            if (f.lstSign.value == "0") intTime = -intTime;
            var strText = f.lstRelativeTo.options[f.lstRelativeTo.selectedIndex].text + " " + f.lstSign.options[f.lstSign.selectedIndex].text + " " +
                n(f.lstWeeks) + "w " + n(f.lstDays) + "d " + n(f.lstHours) + "h " + n(f.lstMins) + "m " + n(f.lstSecs) + "s";
            if (window.opener && window.opener.cmdSetEscalation) window.opener.cmdSetEscalation(f.hdnCalId.value, f.lstRelativeTo.value, intTime, strText);
            window.close();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnCalId" runat="server" />
        <table class="form">
            <tr><td>Relative to</td><td><select id="lstRelativeTo" runat="server"></select> <select id="lstSign" runat="server"></select></td></tr>
            <tr><td>Weeks</td><td><select id="lstWeeks" runat="server"></select> days <select id="lstDays" runat="server"></select></td></tr>
            <tr><td>Hours</td><td><select id="lstHours" runat="server"></select> minutes <select id="lstMins" runat="server"></select> seconds <select id="lstSecs" runat="server"></select></td></tr>
        </table>
        <input type="button" id="btnOK" runat="server" class="btn btn-primary" value="OK" onclick="cmdOK();" />
        <input type="button" id="btnClose" runat="server" class="btn" value="Close" onclick="window.close();" />
    </form>
</body>
</html>
