<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_action_rich.aspx.vb" Inherits="BelroLor.manage_action_rich" EnableEventValidation="false" ValidateRequest="false" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>
<%@ Register TagPrefix="vm" Namespace="AlreRen.versaMenuDN2" Assembly="AlreRenversaMenuDN2" %>
<%@ Register TagPrefix="uc" TagName="ActionBillingModule" Src="ActionBillingModule.ascx" %>
<%-- A task on a call, problem or change request (?recordid&recordtypeid=1|4|8 a new one, ?taskid=N open one,
     &mode=1 a new task from it, &reqactioncount=N a new task from a history entry; ?templateid=N edits a task
     template, whose escalations are times relative to the record (actiontemplate_escalationdate.aspx)). The save
     posts the form with hdnSaveMode 1 (save and stay) or 2 (save and close). The rich-text editor's frames are
     absent: plain text areas fill txtDetails, txtNotes and txtResolution. Module 6 (Tasks). --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="LiteralTitle" runat="server" /></title>
    <script type="text/javascript" src="scripts/belrolor_calls.js"></script>
    <script type="text/javascript">
        var gTexts = ["Details", "Notes", "Resolution"];

        // Saves the task or template: 1 = save and stay, 2 = save and close.
        function cmdSave(intMode) {
            var f = document.Form1;
            if (f.hdnReadOnly.value == "1") return;
            if (f.txtTitle.value.replace(/\s/g, "") == "") { alert("Enter the task's title."); return; }
            for (var i = 0; i < gTexts.length; i++) f["txt" + gTexts[i]].value = document.getElementById("edt" + gTexts[i]).value;
            f.hdnSaveMode.value = intMode;
            f.submit();
        }

        function cmdRecordPage() {
            var t = document.Form1.txtRecordTypeID.value;
            return t == "4" ? "manage_problem_rich.aspx?problemid=" : (t == "8" ? "manage_changerequest_rich.aspx?changerequestid=" : "manage_call_rich.aspx?callid=");
        }
        function cmdGotoRecord() { window.open(cmdRecordPage() + document.Form1.txtRecordID.value, "record" + document.Form1.txtRecordID.value); }
        function cmdUpdateTask() { window.open("update_action_rich.aspx?taskid=" + document.Form1.txtTaskID.value, "_blank", "width=800,height=650"); }
        function cmdAttachments() {
            var f = document.Form1;
            window.open("attachmentmgr.aspx?recordtypeid=2&recordid=" + f.txtTaskID.value + "&attactioncount=" + f.hdnAttActionCount.value, "_blank", "width=600,height=400");
        }
        // A task template chosen in actiontemplate_list.aspx fills the task (actiontemplate.asmx).
        function cmdTemplates() { window.open("actiontemplate_list.aspx?alpha=27", "_blank", "width=600,height=500"); }
        function cmdSelectActionTemplate(intTemplateID) {
            var f = document.Form1;
            getTemplate("actiontemplate.asmx/ActionTemplate", { intTemplateID: intTemplateID }, function (v) {
                var map = { txtTitle: "ActionTitle", lstActionType: "ActionTypeID", lstActionCustom1: "ActionCustom1ID", lstActionCustom2: "ActionCustom2ID",
                    lstActionCustom3: "ActionCustom3ID", lstStatus: "ActionStatusID", lstPercentComplete: "PercentComplete", lstRisk: "RiskID", lstDistributionGroup: "DistributionGroupID" };
                var aryAssigned = ["CompanyID", "ContactID", "CompanyIDGUID", "ContactIDGUID", "CompanyName", "JobTitle", "FirstName", "LastName", "Email", "Phone",
                    "Division", "Department", "Location", "Computer", "Username"];
                for (var i = 0; i < aryAssigned.length; i++) map["txt" + aryAssigned[i]] = "AssignedTo" + aryAssigned[i];
                for (var k in map) if (v(map[k]) != "") setField(f[k], v(map[k]));
                for (var j = 0; j < gTexts.length; j++) if (v(j == 0 ? "ActionDescription" : gTexts[j]) != "") document.getElementById("edt" + gTexts[j]).value = v(j == 0 ? "ActionDescription" : gTexts[j]);
                document.getElementById("cboxCustom1").checked = v("ActionCheck1") == "True";
                f.cboxActionNotification.checked = v("SendNotification") == "True";
                f.cboxIncludeAttachments.checked = v("IncludeAttachments") == "True";
            });
        }
        function cmdArchive() { window.open("viewArchivedTask.aspx?taskid=" + document.Form1.txtTaskID.value, "_blank"); }
        function cmdUnreadEmail() { window.open("Task-Action-Details.aspx?taskid=" + document.Form1.txtTaskID.value + "&actioncount=0", "_blank", "width=800,height=600"); }
        function cmdGetSLA(intMode) { window.open("slasearch.aspx?mode=" + intMode + "&taskid=" + document.Form1.txtTaskID.value, "_blank", "width=700,height=500"); }

        // The escalation recipients: addresses separated by ";" (or ",").
        function cmdCheckEmail(o) {
            var a = o.value.split(/[;,]/), re = /^[^\s@]+@[^\s@]+\.[^\s@]+$/, bad = [];
            for (var i = 0; i < a.length; i++) { var s = a[i].replace(/^\s+|\s+$/g, ""); if (s != "" && !re.test(s)) bad.push(s); }
            o.style.backgroundColor = bad.length ? "#ffdddd" : "";
            if (bad.length) alert("Not an e-mail address: " + bad.join(", "));
            return bad.length == 0;
        }

        // A template's escalation N is a time relative to the record: chosen in its dialog, handed back here.
        function cmdEscalation(intN) {
            var f = document.Form1;
            if (f.txtTemplateID.value == "0" || f.txtTemplateID.value == "") return;
            window.open("actiontemplate_escalationdate.aspx?calid=" + intN + "&relativeto=" + f["hdnTrigger" + intN + "RelTo"].value +
                "&relativetime=" + f["hdnTrigger" + intN + "RelTime"].value, "_blank", "width=520,height=260");
        }
        function cmdSetEscalation(intN, intRelTo, intRelTime, strText) {
            var f = document.Form1;
            f["hdnTrigger" + intN + "RelTo"].value = intRelTo;
            f["hdnTrigger" + intN + "RelTime"].value = intRelTime;
            f["txtTrigger" + intN].value = strText;
        }

        function init() {
            var f = document.Form1;
            for (var i = 0; i < gTexts.length; i++) document.getElementById("edt" + gTexts[i]).value = f["txt" + gTexts[i]].value;
            if (f.hdnReadOnly.value == "1") document.getElementById("divButtons").style.display = "none";
            if (f.hdnNew.value == "Invalid Record") alert("This task could not be found.");
            var blnTemplate = f.txtTemplateID.value != "0" && f.txtTemplateID.value != "", links = document.getElementsByClassName("templateonly");
            for (var k = 0; k < links.length; k++) links[k].style.display = blnTemplate ? "" : "none";
            if (blnTemplate) {
                for (var n = 1; n <= 5; n++) if (f["hdnTrigger" + n + "RelTo"].value != "0") f["txtTrigger" + n].value = cmdRelText(f["hdnTrigger" + n + "RelTo"].value, f["hdnTrigger" + n + "RelTime"].value);
            }
        }
        function cmdRelText(intRelTo, intRelTime) {
            var s = Math.abs(parseInt(intRelTime, 10) || 0), w = Math.floor(s / 604800), d = Math.floor(s % 604800 / 86400), h = Math.floor(s % 86400 / 3600), m = Math.floor(s % 3600 / 60);
            return (intRelTo == "4" ? "Due date " : "Logged date ") + ((parseInt(intRelTime, 10) || 0) < 0 ? "- " : "+ ") + w + "w " + d + "d " + h + "h " + m + "m " + (s % 60) + "s";
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnReadOnly" runat="server" />
        <input type="hidden" id="txtRecordID" runat="server" />
        <input type="hidden" id="txtRecordTypeID" runat="server" />
        <input type="hidden" id="txtTemplateID" runat="server" value="0" />
        <input type="hidden" id="txtTaskID" runat="server" />
        <input type="hidden" id="hdnAttActionCount" runat="server" />
        <input type="hidden" id="hdnSaveMode" runat="server" />
        <input type="hidden" id="hdnNew" runat="server" />
        <input type="hidden" id="hdnDisplayMode" runat="server" />
        <input type="hidden" id="txtDetails" runat="server" />
        <input type="hidden" id="txtNotes" runat="server" />
        <input type="hidden" id="txtResolution" runat="server" />
        <input type="hidden" id="txtCompanyID" runat="server" />
        <input type="hidden" id="txtContactID" runat="server" />
        <input type="hidden" id="txtCompanyIDGUID" runat="server" />
        <input type="hidden" id="txtContactIDGUID" runat="server" />
        <vm:versaMenuControl ID="MB1_" runat="server" Visible="false" />

        <div id="divButtons" class="toolbar">
            <input type="button" id="btnSave" value="Save" onclick="cmdSave(1);" />
            <input type="button" id="btnSaveClose" value="Save and close" onclick="cmdSave(2);" />
            <div id="divGotoCallButton" runat="server" style="display:inline-block"></div>
            <a href="javascript:cmdTemplates();">Template</a>
            <div id="divUpdateTask" runat="server" style="display:inline-block"><a href="javascript:cmdUpdateTask();">Update</a></div>
            <div id="divCalTask" runat="server" style="display:inline-block"></div>
            <div id="divAttachmentSpacer" runat="server" style="display:inline-block"></div>
            <div id="divAttachment" runat="server" style="display:inline-block"><a href="javascript:cmdAttachments();">Attachments</a></div>
            <div id="divUnreadEmail" runat="server" style="display:inline-block"><a href="javascript:cmdUnreadEmail();">Unread e-mail</a></div>
            <div id="divArchiveSpacer" runat="server" style="display:inline-block"></div>
            <div id="divArchive" runat="server" style="display:inline-block"><a href="javascript:cmdArchive();">Archive</a></div>
        </div>
        <span id="spanWorkflowTask" runat="server">This task is part of a workflow: its status changes once the task before it is completed.</span>

        <div id="divRowTemplateName" runat="server">Template name <asp:TextBox ID="txtTemplateName" runat="server" /></div>
        <table class="form">
            <tr><td>Title</td><td colspan="3"><asp:TextBox ID="txtTitle" runat="server" Width="90%" /></td></tr>
            <tr><td>Logged by</td><td><asp:Label ID="lblLoggedBy" runat="server" /></td><td>Type</td><td><asp:ListBox ID="lstActionType" runat="server" Rows="1" /></td></tr>
            <tr><td>Status</td><td><asp:ListBox ID="lstStatus" runat="server" Rows="1" /></td><td>Complete</td><td><asp:ListBox ID="lstPercentComplete" runat="server" Rows="1" /></td></tr>
            <tr><td>Risk</td><td><asp:ListBox ID="lstRisk" runat="server" Rows="1" /></td>
                <td>Due date</td><td><asp:TextBox ID="txtDueDate" runat="server" /> <asp:Image ID="imgSLALookup1" runat="server" ImageUrl="images/sla.png" AlternateText="SLA" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel1" runat="server" /></td><td><asp:ListBox ID="lstActionCustom1" runat="server" Rows="1" /></td>
                <td><asp:Label ID="lblCustLabel2" runat="server" /></td><td><asp:ListBox ID="lstActionCustom2" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel3" runat="server" /></td><td><asp:ListBox ID="lstActionCustom3" runat="server" Rows="1" /></td>
                <td></td><td><asp:CheckBox ID="cboxCustom1" runat="server" /></td></tr>
            <tr><td>Distribution group</td><td><asp:ListBox ID="lstDistributionGroup" runat="server" Rows="1" /></td>
                <td colspan="2"><input type="checkbox" id="cboxActionNotification" runat="server" /> notify the assignee
                    <input type="checkbox" id="cboxIncludeAttachments" runat="server" /> with the attachments</td></tr>
        </table>

        <h4>Assigned to</h4>
        <table class="form">
            <tr><td><asp:Label ID="lblCustLabel15" runat="server" /></td><td><asp:TextBox ID="txtCompanyName" runat="server" /></td><td>Job title</td><td><asp:TextBox ID="txtJobTitle" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel16" runat="server" /></td><td><asp:TextBox ID="txtFirstName" runat="server" /></td><td><asp:Label ID="lblCustLabel17" runat="server" /></td><td><asp:TextBox ID="txtLastName" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel18" runat="server" /></td><td><asp:TextBox ID="txtEmail" runat="server" /></td><td>Phone</td><td><asp:TextBox ID="txtPhone" runat="server" /></td></tr>
            <tr><td>Division</td><td><asp:TextBox ID="txtDivision" runat="server" /></td><td>Department</td><td><asp:TextBox ID="txtDepartment" runat="server" /></td></tr>
            <tr><td>Location</td><td><asp:TextBox ID="txtLocation" runat="server" /></td><td>Computer</td><td><asp:TextBox ID="txtComputer" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel19" runat="server" /></td><td><asp:TextBox ID="txtUsername" runat="server" /></td><td></td><td></td></tr>
        </table>

        <h4>Details</h4>
        <textarea id="edtDetails" rows="8" cols="80"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFrame" src="about:blank" style="display:none" />
        <h4>Notes</h4>
        <textarea id="edtNotes" rows="4" cols="80"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFrameNotes" src="about:blank" style="display:none" />
        <h4>Resolution</h4>
        <textarea id="edtResolution" rows="4" cols="80"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFrameResolution" src="about:blank" style="display:none" />
        <h4>Reason for rejection</h4>
        <textarea id="txtReasonForRejection" runat="server" rows="2" cols="80"></textarea>

        <h4>Escalations</h4>
        <table class="form">
            <tr><td>1</td><td><input type="text" id="txtTrigger1" runat="server" /> <a class="templateonly" href="javascript:cmdEscalation(1);">relative</a><input type="hidden" id="hdnTrigger1RelTo" runat="server" value="0" /><input type="hidden" id="hdnTrigger1RelTime" runat="server" value="0" /></td><td>to</td><td><asp:TextBox ID="txtRecipients1" runat="server" Width="300" /></td></tr>
            <tr><td>2</td><td><input type="text" id="txtTrigger2" runat="server" /> <a class="templateonly" href="javascript:cmdEscalation(2);">relative</a><input type="hidden" id="hdnTrigger2RelTo" runat="server" value="0" /><input type="hidden" id="hdnTrigger2RelTime" runat="server" value="0" /></td><td>to</td><td><asp:TextBox ID="txtRecipients2" runat="server" Width="300" /></td></tr>
            <tr><td>3</td><td><input type="text" id="txtTrigger3" runat="server" /> <a class="templateonly" href="javascript:cmdEscalation(3);">relative</a><input type="hidden" id="hdnTrigger3RelTo" runat="server" value="0" /><input type="hidden" id="hdnTrigger3RelTime" runat="server" value="0" /></td><td>to</td><td><asp:TextBox ID="txtRecipients3" runat="server" Width="300" /></td></tr>
            <tr><td>4</td><td><input type="text" id="txtTrigger4" runat="server" /> <a class="templateonly" href="javascript:cmdEscalation(4);">relative</a><input type="hidden" id="hdnTrigger4RelTo" runat="server" value="0" /><input type="hidden" id="hdnTrigger4RelTime" runat="server" value="0" /></td><td>to</td><td><asp:TextBox ID="txtRecipients4" runat="server" Width="300" /></td></tr>
            <tr><td>5</td><td><input type="text" id="txtTrigger5" runat="server" /> <a class="templateonly" href="javascript:cmdEscalation(5);">relative</a><input type="hidden" id="hdnTrigger5RelTo" runat="server" value="0" /><input type="hidden" id="hdnTrigger5RelTime" runat="server" value="0" /></td><td>to</td><td><asp:TextBox ID="txtRecipients5" runat="server" Width="300" /></td></tr>
        </table>
        <uc:ActionBillingModule ID="vCallActionBillingModule" runat="server" />
    </form>
</body>
</html>
