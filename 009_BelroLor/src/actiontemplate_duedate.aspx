<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="actiontemplate_duedate.aspx.vb" Inherits="BelroLor.actiontemplate_duedate" %>
<%-- The dates of a task template on a record template (?templateid&recordtypeid&actiontemplateid&instanceid): when
     the task is logged and when it is due, each a signed time relative to the record's (or the task's) dates, and
     whether a notice goes out when it is logged. OK posts the form, which saves to tbl_RecordTemplatesActions and
     closes the window. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Task dates</title>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnTemplateID" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnActionTemplateID" runat="server" />
        <input type="hidden" id="hdnInstanceID" runat="server" />
        <h4>Task logged</h4>
        <table class="form">
            <tr><td>Relative to</td><td><select id="lstLoggedRelativeTo" runat="server"></select> <select id="lstLoggedSign" runat="server"></select></td></tr>
            <tr><td>Weeks</td><td><select id="lstLoggedWeeks" runat="server"></select> days <select id="lstLoggedDays" runat="server"></select></td></tr>
            <tr><td>Hours</td><td><select id="lstLoggedHours" runat="server"></select> minutes <select id="lstLoggedMins" runat="server"></select> seconds <select id="lstLoggedSecs" runat="server"></select></td></tr>
            <tr><td></td><td><asp:CheckBox ID="cboxTaskNotification" runat="server" Text="Send a notice when logged" /></td></tr>
        </table>
        <h4>Task due</h4>
        <table class="form">
            <tr><td>Relative to</td><td><select id="lstDueRelativeTo" runat="server"></select> <select id="lstDueSign" runat="server"></select></td></tr>
            <tr><td>Weeks</td><td><select id="lstDueWeeks" runat="server"></select> days <select id="lstDueDays" runat="server"></select></td></tr>
            <tr><td>Hours</td><td><select id="lstDueHours" runat="server"></select> minutes <select id="lstDueMins" runat="server"></select> seconds <select id="lstDueSecs" runat="server"></select></td></tr>
        </table>
        <input type="button" id="btnOK" runat="server" class="btn btn-primary" value="OK" onclick="document.Form1.submit();" />
        <input type="button" id="btnClose" runat="server" class="btn" value="Close" onclick="window.close();" />
    </form>
</body>
</html>
