<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="viewArchivedTask.aspx.vb" Inherits="BelroLor.viewArchivedTask" %>
<%@ Register TagPrefix="uc" TagName="ArchivedTaskBilling" Src="taskbilling.ascx" %>
<%-- An archived task (?taskid=N), read from its archive volume (tbl_Actions.ArchiveID, tbl_ArchiveVolumes): its
     details, attachments, the history entries of the kinds ticked (Show posts the form again) and its billing. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="LiteralTitle" runat="server" /></title>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnTaskID" runat="server" />
        <asp:Image ID="imgCorporateLogo1" runat="server" AlternateText="" />
        <div class="toolbar">
            <asp:CheckBox ID="cboxComments" runat="server" Text="Comments" />
            <asp:CheckBox ID="cboxConfComments" runat="server" Text="Confidential comments" />
            <asp:CheckBox ID="cboxCorresepondence" runat="server" Text="Correspondence" />
            <asp:CheckBox ID="cboxTelMeetings" runat="server" Text="Telephone calls and meetings" />
            <input type="button" id="btnSubmit" runat="server" value="Show" onclick="document.Form1.submit();" />
            <input type="button" value="Print" onclick="window.print();" />
        </div>
        <h3>Task <%# oTaskDetails.TaskID %>: <%# Server.HtmlEncode(oTaskDetails.ActionTitle & "") %></h3>
        <table class="form">
            <tr><td><asp:Label ID="lblCustLabel1" runat="server" /></td><td><%# oTaskDetails.RecordID %></td><td>Logged by</td><td><%# Server.HtmlEncode(oTaskDetails.HDUserFullName & "") %></td></tr>
            <tr><td>Type</td><td><%# Server.HtmlEncode(oTaskDetails.ActionType & "") %></td><td>Status</td><td><%# Server.HtmlEncode(oTaskDetails.ActionStatus & "") %> (<%# oTaskDetails.PercentComplete %>%)</td></tr>
            <tr><td><asp:Label ID="lblCustLabel2" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.ActionCustom1 & "") %></td><td><asp:Label ID="lblCustLabel3" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.ActionCustom2 & "") %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel4" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.ActionCustom3 & "") %></td><td><asp:Label ID="lblCustLabel5" runat="server" /></td><td><%# IIf(oTaskDetails.ActionCheck1, "Yes", "No") %></td></tr>
            <tr><td>Risk</td><td><%# Server.HtmlEncode(oTaskDetails.Risk & "") %></td><td>Logged</td><td><%# DateEntered %></td></tr>
            <tr><td>Started</td><td><%# DateStarted %></td><td>Last updated</td><td><%# LastUpdated %></td></tr>
            <tr><td>Due</td><td><%# DueDate %></td><td>Completed</td><td><%# DateCompleted %></td></tr>
            <tr><td>Escalations</td><td colspan="3"><%# Trigger1 %> <%# Trigger2 %> <%# Trigger3 %> <%# Trigger4 %> <%# Trigger5 %></td></tr>
        </table>
        <h4>Assigned to</h4>
        <table class="form">
            <tr><td><asp:Label ID="lblCustLabel15" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToCompanyName & "") %></td><td><asp:Label ID="lblCustLabel16" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToFirstName & "") %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel17" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToLastName & "") %></td><td><asp:Label ID="lblCustLabel18" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToEmail & "") %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel19" runat="server" /></td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToUsername & "") %></td><td>Phone</td><td><%# Server.HtmlEncode(oTaskDetails.AssignedToPhone & "") %></td></tr>
        </table>
        <h4>Details</h4><div class="readingtext"><%# oTaskDetails.ActionDescription %></div>
        <h4>Notes</h4><div class="readingtext"><%# oTaskDetails.Notes %></div>
        <h4>Resolution</h4><div class="readingtext"><%# oTaskDetails.Resolution %></div>
        <h4>Attachments</h4><asp:Literal ID="ltActionAttachments" runat="server" />
        <table id="tblTable1" runat="server" class="table"><tr><td><h4>Comments</h4><asp:Label ID="lblLabel1" runat="server" /></td></tr></table>
        <table id="tblTable3" runat="server" class="table"><tr><td><h4>Confidential comments</h4><asp:Label ID="lblLabel3" runat="server" /></td></tr></table>
        <table id="tblTable2" runat="server" class="table"><tr><td><h4>Correspondence</h4><asp:Label ID="lblLabel2" runat="server" /></td></tr></table>
        <table id="tblTable4" runat="server" class="table"><tr><td><h4>Telephone calls</h4><asp:Label ID="lblLabel4" runat="server" /></td></tr></table>
        <table id="tblTable5" runat="server" class="table"><tr><td><h4>Meetings</h4><asp:Label ID="lblLabel5" runat="server" /></td></tr></table>
        <h4>Billing</h4>
        <uc:ArchivedTaskBilling ID="vBillingModule" runat="server" />
    </form>
</body>
</html>
