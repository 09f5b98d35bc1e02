<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ActionReadingPane.aspx.vb" Inherits="BelroLor.ActionReadingPane" %>
<%-- The reading pane of a task (?taskid): its title, state, dates, assignee, escalations and texts, read only. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Task <%# oTaskDetails.TaskID %></title>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:Image ID="imgCorporateLogo1" runat="server" ImageUrl='<%# oGlobalSettings.CorporateLogo1 %>' Visible='<%# oGlobalSettings.CorporateLogo1 <> "" %>' AlternateText="" />
        <h3>Task <%# oTaskDetails.TaskID %>: <%# Server.HtmlEncode(oTaskDetails.ActionTitle) %></h3>
        <table class="form">
            <tr><td>Record</td><td><%# oTaskDetails.RecordID %></td><td>Logged by</td><td><%# Server.HtmlEncode(oTaskDetails.HDUserFullName) %></td></tr>
            <tr><td>Type</td><td><%# Server.HtmlEncode(oTaskDetails.ActionType) %></td><td>Status</td><td><%# Server.HtmlEncode(oTaskDetails.ActionStatus) %></td></tr>
            <tr><td>Complete</td><td><%# oTaskDetails.PercentComplete %>%</td><td>Risk</td><td><%# Server.HtmlEncode(oTaskDetails.Risk) %></td></tr>
            <tr><td>Logged</td><td><%# DateEntered %></td><td>Last updated</td><td><%# LastUpdated %></td></tr>
            <tr><td>Started</td><td><%# DateStarted %></td><td>Due</td><td><%# DueDate %></td></tr>
            <tr><td>Completed</td><td><%# DateCompleted %></td><td></td><td></td></tr>
            <tr><td>Assigned to</td><td colspan="3"><%# Server.HtmlEncode(Trim(oTaskDetails.AssignedToFirstName & " " & oTaskDetails.AssignedToLastName)) %>
                <%# Server.HtmlEncode(oTaskDetails.AssignedToCompanyName) %> <%# Server.HtmlEncode(oTaskDetails.AssignedToEmail) %> <%# Server.HtmlEncode(oTaskDetails.AssignedToPhone) %></td></tr>
            <tr><td>Escalations</td><td colspan="3"><%# Trigger1 %> <%# Server.HtmlEncode(oTaskDetails.Recipients1) %><br /><%# Trigger2 %> <%# Server.HtmlEncode(oTaskDetails.Recipients2) %><br />
                <%# Trigger3 %> <%# Server.HtmlEncode(oTaskDetails.Recipients3) %><br /><%# Trigger4 %> <%# Server.HtmlEncode(oTaskDetails.Recipients4) %><br /><%# Trigger5 %> <%# Server.HtmlEncode(oTaskDetails.Recipients5) %></td></tr>
        </table>
        <h4>Details</h4>
        <div class="readingtext"><%# oTaskDetails.ActionDescription %></div>
        <h4>Notes</h4>
        <div class="readingtext"><%# oTaskDetails.Notes %></div>
        <h4>Resolution</h4>
        <div class="readingtext"><%# oTaskDetails.Resolution %></div>
    </form>
</body>
</html>
