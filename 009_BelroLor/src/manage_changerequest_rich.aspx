<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_changerequest_rich.aspx.vb" Inherits="BelroLor.manage_changerequest_rich" EnableEventValidation="false" ValidateRequest="false" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>
<%@ Register TagPrefix="uc" TagName="ChangeRequestBillingModule" Src="ChangeRequestBillingModule.ascx" %>
<%@ Register TagPrefix="vm" Namespace="AlreRen.versaMenuDN2" Assembly="AlreRenversaMenuDN2" %>
<%-- Log a new change request / open, view and edit one (module 13; ?changerequestid=N[&mode=-1|2|3], ?templateid=N
     edits a template, ?reqcallid / ?reqproblemid raise one from a call or problem). The twin of manage_problem_rich.aspx:
     the save sets hdnSaving and posts hdnSaveMode 1 (save and stay) or 2 (save and close); plain text areas fill the
     details, justification and post-implementation review. Its approval (in UpdatePanel1): Apply policy matches an
     approval policy (ChangeRequestPolicies), Start approval mails the approvers; a double click on an approver opens
     the update form to mail that approver (update type 260). --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title></title>
    <script type="text/javascript" src="scripts/belrolor_calls.js"></script>
    <script type="text/javascript">
        var gNotifyOnClose = <asp:Literal ID="ltNotifyOnClose" runat="server" />;

        // The hidden fields the change request's other text areas fill.
        var gEditors = { txtJustification: "edtJustification", txtPostImplementationReview: "edtPIR", txtABusinessImpactAnalysis: "edtBIA", txtATechnicalResources: "edtTR" };

        // Saves the change request: 1 = save and stay, 2 = save and close.
        function cmdSave(intMode) {
            var f = document.Form1;
            if (f.hdnReadOnly.value == "1") return;
            f.txtDetails.value = document.getElementById("edtDetails").value;
            for (var k in gEditors) f[k].value = document.getElementById(gEditors[k]).value;
            f.hdnSaveMode.value = intMode;
            f.hdnSaving.value = "1";
            f.submit();
        }

        function cmdQueueChange() {
            var q = document.Form1.lstQueue.value;
            fillSelect(document.Form1.lstSkillGroup, "HDAssignment.asmx/Assignment", { intAssignmentLevel: 2, intParent1ID: q, intParent2ID: 0 }, "assignmentdata");
            fillSelect(document.Form1.lstUser, "HDAssignment.asmx/Assignment", { intAssignmentLevel: 3, intParent1ID: q, intParent2ID: 0 }, "assignmentdata");
            fillSelect(document.Form1.lstKey1, "HDKeys.asmx/Keys", { intKeyLevel: 1, intParent1ID: 0, intParent2ID: 0, intQueueID: q }, "keydata");
            clearSelect(document.Form1.lstKey2); clearSelect(document.Form1.lstKey3);
        }
        function cmdSkillGroupChange() {
            var f = document.Form1;
            fillSelect(f.lstUser, "HDAssignment.asmx/Assignment", { intAssignmentLevel: 3, intParent1ID: f.lstQueue.value, intParent2ID: f.lstSkillGroup.value }, "assignmentdata");
        }
        function cmdKeyChange(intLevel) {
            var f = document.Form1;
            if (intLevel == 1) {
                fillSelect(f.lstKey2, "HDKeys.asmx/Keys", { intKeyLevel: 2, intParent1ID: f.lstKey1.value, intParent2ID: 0, intQueueID: f.lstQueue.value }, "keydata");
                clearSelect(f.lstKey3);
            } else if (intLevel == 2) {
                fillSelect(f.lstKey3, "HDKeys.asmx/Keys", { intKeyLevel: 3, intParent1ID: f.lstKey1.value, intParent2ID: f.lstKey2.value, intQueueID: f.lstQueue.value }, "keydata");
            }
        }

        function cmdUpdateChangeRequest() { window.location = "update_changerequest_rich.aspx?nounlock=1&changerequestid=" + document.Form1.hdnChangeRequestID.value; }
        function cmdChildChangeRequest() { window.location = "manage_changerequest_rich.aspx?mode=3&changerequestid=" + document.Form1.hdnChangeRequestID.value; }
        function cmdHistory() { window.open("changerequest_action_log.aspx?changerequestid=" + document.Form1.hdnChangeRequestID.value, "_blank"); }
        function cmdAttachments() { window.open("attachmentmgr.aspx?recordtypeid=8&recordid=" + document.Form1.hdnChangeRequestID.value + "&updateguid=" + document.Form1.txtUpdateGuid.value, "_blank"); }

        // Double-click lookups and the CRM links of the form (their pop-up pages), as manage_call_rich.aspx has them: a
        // requester field's lookup is the CRM contact lookup (mode 1 the first requester, 2 the second).
        function cmdLookupList(intList, strField) { cmdCRMLookUp(strField.indexOf("txtReq") == 0 ? "2" : "1", document.Form1[strField].value); }
        function cmdCRMLookUp(strMode, strKeywords) {
            var f = document.Form1, strText = strKeywords != null ? strKeywords : f[strMode == "2" ? "txtReqEmail" : "txtEmail"].value;
            window.open("CRM_Search.aspx?mode=" + strMode + "&reqemail=" + encodeURIComponent(strText), "_blank", "width=700,height=500");
        }
        function cmdGetSLA(intMode) { window.open("slasearch.aspx?mode=" + intMode + "&recordtypeid=8&recordid=" + document.Form1.hdnChangeRequestID.value, "_blank", "width=700,height=500"); }
        function CmdOpenCRMRecord(intType, strGuid) { window.open((intType == 1 ? "ManageOrganization.aspx?OrganizationID=" : "ManageContact.aspx?ContactID=") + strGuid, "_blank"); }
        // The company's contracts, which hold its billable time.
        function cmdGetBillableTime(strGuid) { window.open("ContractList.aspx?OrganizationID=" + strGuid, "_blank", "width=700,height=400"); }

        // The approval: what applying a policy found (hdnAppliedPolicyID: the policy, -999 none), the approvers' rows.
        function cmdDisplayPolicyMessage() {
            var f = document.Form1, v = f.hdnAppliedPolicyID.value;
            if (v == "-999") alert("No approval policy matches this change request.");
            else if (v != "" && v != "0") alert("Approval policy " + f.txtPolicyName.value + " applied.");
            f.hdnAppliedPolicyID.value = "";
        }
        var gSelectedRow = null;
        function selectRow(row) {
            if (gSelectedRow) gSelectedRow.className = gSelectedRow.className.replace(" selected", "");
            row.className += " selected"; gSelectedRow = row;
        }
        function cmdApprovalRecordClick(row, strApprovalLogID) { selectRow(row); }
        function cmdApprovalRecordDblClick(row, strApprovalLogID) {
            window.open("update_changerequest_rich.aspx?nounlock=1&changerequestid=" + document.Form1.hdnChangeRequestID.value + "&approvallogid=" + strApprovalLogID, "_blank");
        }
        function cmdApproverHistoryRecordClick(row, strActionCount) { selectRow(row); }
        function cmdApproverHistoryRecordDblClick(row, strActionCount) {
            window.open("changerequest_action_details.aspx?changerequestid=" + document.Form1.hdnChangeRequestID.value + "&actioncount=" + strActionCount, "_blank", "width=800,height=600");
        }

        function init() {
            document.getElementById("edtDetails").value = document.Form1.txtDetails.value;
            for (var k in gEditors) document.getElementById(gEditors[k]).value = document.Form1[k].value;
            if (document.Form1.hdnReadOnly.value == "1") document.getElementById("divButtons").style.display = "none";
            // A new change request's queue is the user's default: offer its skill groups, users and categories.
            var f = document.Form1;
            if (f.lstQueue.value != "0" && f.lstSkillGroup.options.length <= 1) cmdQueueChange();
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnReadOnly" runat="server" />
        <input type="hidden" id="hdnTS" runat="server" />
        <input type="hidden" id="txtTemplateID" runat="server" />
        <input type="hidden" id="hdnSaveMode" runat="server" />
        <input type="hidden" id="txtRecordLogDate" runat="server" />
        <input type="hidden" id="txtUpdateGuid" runat="server" />
        <input type="hidden" id="txtAssignmentAlertComments" runat="server" />
        <input type="hidden" id="txtDueDateNotificationComments" runat="server" />
        <input type="hidden" id="hdnDueDateChangeNotification" runat="server" />
        <input type="hidden" id="txtAssignmentAlertStatus" runat="server" />
        <input type="hidden" id="txtReqTemplateID" runat="server" />
        <input type="hidden" id="hdnVersaAssets" runat="server" />
        <input type="hidden" id="hdnPriorityDueDateChangedPrompt" runat="server" />
        <input type="hidden" id="hdnFormsModule" runat="server" />
        <input type="hidden" id="hdnCRMModuleID" runat="server" />
        <input type="hidden" id="hdnDisplayMode" runat="server" />
        <input type="hidden" id="hdnChangeRequestID" runat="server" />
        <input type="hidden" id="txtChangeRequestPID" runat="server" />
        <input type="hidden" id="hdnUpdate" runat="server" />
        <input type="hidden" id="seccount" runat="server" />
        <input type="hidden" id="hdnOverrideLoggedDate" runat="server" />
        <input type="hidden" id="txtDetails" runat="server" />
        <input type="hidden" id="hdnSaving" runat="server" />
        <input type="hidden" id="hdnAppliedPolicyID" runat="server" />
        <input type="hidden" id="txtJustification" runat="server" />
        <input type="hidden" id="txtPostImplementationReview" runat="server" />
        <input type="hidden" id="txtABusinessImpactAnalysis" runat="server" />
        <input type="hidden" id="txtATechnicalResources" runat="server" />
        <input type="hidden" id="txtStartTime" runat="server" />
        <input type="hidden" id="txtCompanyID" runat="server" />
        <input type="hidden" id="txtContactID" runat="server" />
        <input type="hidden" id="txtCompanyIDGUID" runat="server" />
        <input type="hidden" id="txtContactIDGUID" runat="server" />
        <input type="hidden" id="txtReqCompanyID" runat="server" />
        <input type="hidden" id="txtReqContactID" runat="server" />
        <input type="hidden" id="txtReqCompanyIDGUID" runat="server" />
        <input type="hidden" id="txtReqContactIDGUID" runat="server" />
        <vm:versaMenuControl ID="MB1_" runat="server" Visible="false" />
        <asp:Literal ID="Literal1" runat="server" /><asp:Literal ID="Literal3" runat="server" /><asp:Literal ID="Literal4" runat="server" />
        <span style="display:none"><asp:Literal ID="ltDefaultKeyLabel" runat="server" /></span>

        <div id="divButtons" class="toolbar">
            <input type="button" id="btnSave" value="Save" onclick="cmdSave(1);" />
            <input type="button" id="btnSaveClose" value="Save and close" onclick="cmdSave(2);" />
            <div id="divUpdateChangeRequest" runat="server" style="display:inline-block"><a href="javascript:cmdUpdateChangeRequest();">Update</a></div>
            <div id="divChildChangeRequest" runat="server" style="display:inline-block"><a href="javascript:cmdChildChangeRequest();">New child</a></div>
            <div id="divLinkToChild" runat="server" style="display:inline-block"><a href="javascript:window.open('link_to_child.aspx?recordtypeid=8&amp;recordid=' + document.Form1.hdnChangeRequestID.value, '_blank');">Link to child</a></div>
            <div id="divCalTask" runat="server" style="display:inline-block"></div>
            <div id="divAttachmentSpacer" runat="server" style="display:inline-block"></div>
            <div id="divAttachment" runat="server" style="display:inline-block"><a href="javascript:cmdAttachments();">Attachments</a></div>
            <div id="divUnreadEmail" runat="server" style="display:inline-block">Unread e-mail</div>
            <div id="divArchiveSpacer" runat="server" style="display:inline-block"></div>
            <div id="divArchive" runat="server" style="display:inline-block"></div>
            <a href="javascript:cmdHistory();">History</a>
        </div>

        <div id="divRowTemplateName" runat="server">Template name <asp:TextBox ID="txtTemplateName" runat="server" /></div>
        <table class="form">
            <tr><td><asp:Label ID="lblCustLabel1" runat="server" Text="Logged by" /></td><td><asp:Label ID="lblLoggedBy" runat="server" /> <asp:Label ID="Label2" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel4" runat="server" /></td><td><asp:ListBox ID="lstChangeRequestType" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel5" runat="server" Text="Received by" /></td><td><asp:ListBox ID="lstReceivedBy" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel8" runat="server" /> <asp:Literal ID="ltQueueText" runat="server" /></td><td><select id="lstQueue" runat="server" onchange="cmdQueueChange();"></select>
                <div id="divButtonWorkload" runat="server" style="display:inline-block"></div></td></tr>
            <tr><td><asp:Label ID="lblCustLabel9" runat="server" /> <asp:Literal ID="ltSkillGroupText" runat="server" /></td><td><select id="lstSkillGroup" runat="server" onchange="cmdSkillGroupChange();"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel10" runat="server" /> <asp:Literal ID="ltUserText" runat="server" /></td><td><select id="lstUser" runat="server"></select>
                <div id="divButtonChangeRequestWatchers" runat="server" style="display:inline-block"></div></td></tr>
            <tr><td><asp:Label ID="lblCustLabel7" runat="server" Text="Urgency" /></td><td><asp:ListBox ID="lstUrgency" runat="server" Rows="1" /> Risk <asp:ListBox ID="lstRisk" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel11" runat="server" /></td><td><select id="lstPriority" runat="server"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel12" runat="server" /></td><td><select id="lstKey1" runat="server" onchange="cmdKeyChange(1);"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel13" runat="server" /></td><td><select id="lstKey2" runat="server" onchange="cmdKeyChange(2);"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel14" runat="server" /></td><td><select id="lstKey3" runat="server"></select></td></tr>
            <tr><td>Due date</td><td><asp:TextBox ID="txtDueDate" runat="server" /></td></tr>
            <tr><td>Estimated solution date</td><td><asp:TextBox ID="txtEstSolDate" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel25" runat="server" /></td><td><asp:ListBox ID="lstProductType" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel26" runat="server" /></td><td><asp:ListBox ID="lstProduct" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel27" runat="server" /></td><td><asp:ListBox ID="lstImpact" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel28" runat="server" /></td><td><asp:ListBox ID="lstServiceArea" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel29" runat="server" /></td><td><asp:ListBox ID="lstSymptomCode" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel30" runat="server" /></td><td><asp:ListBox ID="lstCauseCode" runat="server" Rows="1" /></td></tr>
        </table>

        <h4>Requester <input type="checkbox" id="cboxOverride1" runat="server" /> override</h4>
        <table class="form">
            <tr><td><asp:Label ID="lblCustLabel15" runat="server" /></td><td><asp:TextBox ID="txtCompanyName" runat="server" /> <asp:Image ID="imgLinkOrganization" runat="server" ImageUrl="images/organization.png" Visible="false" /> <asp:Image ID="imgBillableTimes" runat="server" ImageUrl="images/clock.png" Visible="false" /></td><td><asp:Label ID="lblCustLabel20" runat="server" /></td><td><asp:TextBox ID="txtReqCompanyName" runat="server" /> <asp:Image ID="imgLinkReqOrganization" runat="server" ImageUrl="images/organization.png" Visible="false" /></td></tr>
            <tr><td>Job title</td><td><asp:TextBox ID="txtJobTitle" runat="server" /></td><td>Job title</td><td><asp:TextBox ID="txtReqJobTitle" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel16" runat="server" /></td><td><asp:TextBox ID="txtFirstName" runat="server" /></td><td><asp:Label ID="lblCustLabel21" runat="server" /></td><td><asp:TextBox ID="txtReqFirstName" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel17" runat="server" /></td><td><asp:TextBox ID="txtLastName" runat="server" /> <asp:Image ID="imgLinkContact" runat="server" ImageUrl="images/contact.png" Visible="false" /></td><td><asp:Label ID="lblCustLabel22" runat="server" /></td><td><asp:TextBox ID="txtReqLastName" runat="server" /> <asp:Image ID="imgLinkReqContact" runat="server" ImageUrl="images/contact.png" Visible="false" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel18" runat="server" /></td><td><asp:TextBox ID="txtEmail" runat="server" /></td><td><asp:Label ID="lblCustLabel23" runat="server" /></td><td><asp:TextBox ID="txtReqEmail" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel19" runat="server" /></td><td><asp:TextBox ID="txtUsername" runat="server" /></td><td><asp:Label ID="lblCustLabel24" runat="server" /></td><td><asp:TextBox ID="txtReqUsername" runat="server" /></td></tr>
            <tr><td>Phone</td><td><asp:TextBox ID="txtPhone" runat="server" /></td><td>Phone</td><td><asp:TextBox ID="txtReqPhone" runat="server" /></td></tr>
            <tr><td>Division</td><td><asp:TextBox ID="txtDivision" runat="server" /></td><td>Division</td><td><asp:TextBox ID="txtReqDivision" runat="server" /></td></tr>
            <tr><td>Department</td><td><asp:TextBox ID="txtDepartment" runat="server" /></td><td>Department</td><td><asp:TextBox ID="txtReqDepartment" runat="server" /></td></tr>
            <tr><td>Location</td><td><asp:TextBox ID="txtLocation" runat="server" /></td><td>Location</td><td><asp:TextBox ID="txtReqLocation" runat="server" /></td></tr>
            <tr><td>Computer</td><td><asp:TextBox ID="txtComputer" runat="server" /></td><td>Computer</td><td><asp:TextBox ID="txtReqComputer" runat="server" /></td></tr>
        </table>

        <h4><asp:Label ID="lblCustLabel3" runat="server" /> <asp:Literal ID="ltChangeRequestText" runat="server" Visible="false" /></h4>
        <asp:TextBox ID="txtChangeRequest" runat="server" Width="90%" />
        <h4>Details</h4>
        <textarea id="edtDetails" rows="8" cols="80"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFrame" src="about:blank" style="display:none" />

        <h4>Plan</h4>
        <table class="form">
            <tr><td>Planned start</td><td><asp:TextBox ID="txtCRPlanStart" runat="server" /></td><td>Planned end</td><td><asp:TextBox ID="txtCRPlanEnd" runat="server" /></td></tr>
            <tr><td>Actual start</td><td><asp:TextBox ID="txtCRActualStart" runat="server" /></td><td>Actual end</td><td><asp:TextBox ID="txtCRActualEnd" runat="server" /></td></tr>
            <tr><td>Estimated time</td><td><input type="text" id="txtCREstimatedHour" runat="server" size="3" />:<input type="text" id="txtCREstimatedMin" runat="server" size="2" />:<input type="text" id="txtCREstimatedSec" runat="server" size="2" /></td>
                <td>Estimated cost</td><td><input type="text" id="txtCREstimatedCost" runat="server" size="8" /></td></tr>
            <tr><td>Actual time</td><td><input type="text" id="txtCRActualHour" runat="server" size="3" />:<input type="text" id="txtCRActualMin" runat="server" size="2" />:<input type="text" id="txtCRActualSec" runat="server" size="2" /></td>
                <td>Actual cost</td><td><input type="text" id="txtCRActualCost" runat="server" size="8" /></td></tr>
        </table>
        <h4>Justification <asp:ListBox ID="lstJustificationCode" runat="server" Rows="1" /></h4>
        <textarea id="edtJustification" rows="5" cols="80"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFrameJ" src="about:blank" style="display:none" />
        <bl:HtmlIframe runat="server" id="IxvadorEditFrameJ" src="about:blank" style="display:none" />
        <h4>Post-implementation review</h4>
        <textarea id="edtPIR" rows="5" cols="80"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFramePIR" src="about:blank" style="display:none" />
        <bl:HtmlIframe runat="server" id="IxvadorEditFramePIR" src="about:blank" style="display:none" />
        <h4>Business impact analysis</h4>
        <div>Productivity loss <asp:TextBox ID="txtAProductivityLoss" runat="server" /></div>
        <textarea id="edtBIA" rows="4" cols="80"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFrameBIA" src="about:blank" style="display:none" />
        <bl:HtmlIframe runat="server" id="IxvadorEditFrameBIA" src="about:blank" style="display:none" />
        <h4>Technical resources</h4>
        <textarea id="edtTR" rows="4" cols="80"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFrameTR" src="about:blank" style="display:none" />
        <bl:HtmlIframe runat="server" id="IxvadorEditFrameTR" src="about:blank" style="display:none" />

        <asp:Panel ID="pnlConf" runat="server">
            <input type="checkbox" id="cboxNotify1" runat="server" /> <asp:Label ID="lblcboxNotify1" runat="server" Text="Notify the requester" />
        </asp:Panel>
        <div>Time: <asp:TextBox ID="txtElapsedTime" runat="server" Columns="8" /></div>

        <div id="divCustomSettings" runat="server">
            <table class="form">
                <tr><td><asp:Label ID="lblCustLabel501" runat="server" /></td><td><asp:TextBox ID="txtCustomText501" runat="server" /></td><td><asp:Label ID="lblCustLabel502" runat="server" /></td><td><asp:TextBox ID="txtCustomText502" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblCustLabel503" runat="server" /></td><td><asp:TextBox ID="txtCustomText503" runat="server" /></td><td><asp:Label ID="lblCustLabel504" runat="server" /></td><td><asp:TextBox ID="txtCustomText504" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblCustLabel505" runat="server" /></td><td><asp:TextBox ID="txtCustomText505" runat="server" /></td><td><asp:Label ID="lblCustLabel506" runat="server" /></td><td><asp:TextBox ID="txtCustomText506" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblCustLabel507" runat="server" /></td><td><asp:TextBox ID="txtCustomText507" runat="server" /></td><td><asp:Label ID="lblCustLabel508" runat="server" /></td><td><asp:TextBox ID="txtCustomText508" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblCustLabel509" runat="server" /></td><td><asp:TextBox ID="txtCustomText509" runat="server" /></td><td><asp:Label ID="lblCustLabel510" runat="server" /></td><td><asp:TextBox ID="txtCustomText510" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblCustLabel511" runat="server" /></td><td><asp:TextBox ID="txtCustomText511" runat="server" /></td><td><asp:Label ID="lblCustLabel512" runat="server" /></td><td><asp:TextBox ID="txtCustomText512" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblCustLabel513" runat="server" /></td><td><asp:TextBox ID="txtCustomText513" runat="server" /></td><td><asp:Label ID="lblCustLabel514" runat="server" /></td><td><asp:TextBox ID="txtCustomText514" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblCustLabel515" runat="server" /></td><td><asp:TextBox ID="txtCustomText515" runat="server" /></td><td><asp:Label ID="lblCustLabel516" runat="server" /></td><td><asp:TextBox ID="txtCustomText516" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblCustLabel517" runat="server" /></td><td><asp:TextBox ID="txtCustomText517" runat="server" /></td><td><asp:Label ID="lblCustLabel518" runat="server" /></td><td><asp:TextBox ID="txtCustomText518" runat="server" /></td></tr>
                <tr><td><asp:Label ID="lblCustLabel519" runat="server" /></td><td><asp:TextBox ID="txtCustomText519" runat="server" /></td><td><asp:Label ID="lblCustLabel520" runat="server" /></td><td><asp:TextBox ID="txtCustomText520" runat="server" /></td></tr>
            </table>
        </div>
        <uc:ChangeRequestBillingModule ID="vBillingModule" runat="server" />

        <h4>Approval</h4>
        <asp:ScriptManager ID="scriptManager1" runat="server" />
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <table class="form">
                    <tr><td>Policy</td><td><asp:TextBox ID="txtPolicyName" runat="server" ReadOnly="true" /></td><td>Type</td><td><asp:TextBox ID="txtPolicyType" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>Approval status</td><td><asp:TextBox ID="txtApprovalStatus" runat="server" ReadOnly="true" /></td><td>Minimum approvers</td><td><asp:TextBox ID="txtMinNumApprovers" runat="server" ReadOnly="true" /></td></tr>
                    <tr><td>Decision due</td><td><asp:TextBox ID="txtDecisionDueDate" runat="server" ReadOnly="true" /></td><td>Decision completed</td><td><asp:TextBox ID="txtDecisionCompleted" runat="server" ReadOnly="true" /></td></tr>
                </table>
                <asp:Button ID="btnApplyPolicy" runat="server" Text="Apply policy" />
                <asp:Button ID="btnStartApproval" runat="server" Text="Start approval" />
                <asp:Button ID="btnRefresh" runat="server" Text="Refresh" />
                <asp:DataGrid ID="dgApprovers" runat="server" AutoGenerateColumns="false" OnItemDataBound="CheckApprovers" CssClass="grid" GridLines="None" CellPadding="3">
                    <HeaderStyle CssClass="gridheader" />
                    <Columns>
                        <asp:BoundColumn DataField="SeqNum" HeaderText="#" />
                        <asp:TemplateColumn HeaderText="Approver"><ItemTemplate><%# Server.HtmlEncode(Eval("FirstName") & " " & Eval("LastName")) %></ItemTemplate></asp:TemplateColumn>
                        <asp:BoundColumn DataField="Email" HeaderText="E-mail" />
                        <asp:TemplateColumn HeaderText="Mandatory"><ItemTemplate><asp:Label ID="isMandatory" runat="server" /></ItemTemplate></asp:TemplateColumn>
                        <asp:BoundColumn DataField="ApprovalStatus" HeaderText="Status" />
                        <asp:TemplateColumn HeaderText="Updated"><ItemTemplate><asp:Label ID="dateLastUpdated" runat="server" /></ItemTemplate></asp:TemplateColumn>
                    </Columns>
                </asp:DataGrid>
                <asp:DataGrid ID="dgApproverHistory" runat="server" AutoGenerateColumns="false" OnItemDataBound="CheckApproverHistory" CssClass="grid" GridLines="None" CellPadding="3">
                    <HeaderStyle CssClass="gridheader" />
                    <Columns>
                        <asp:TemplateColumn HeaderText="Date"><ItemTemplate><asp:Label ID="lblActionDate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                        <asp:TemplateColumn HeaderText="Action"><ItemTemplate><asp:Label ID="lblDetails" runat="server" /></ItemTemplate></asp:TemplateColumn>
                        <asp:BoundColumn DataField="MailTo" HeaderText="To" />
                        <asp:BoundColumn DataField="Subject" HeaderText="Subject" />
                        <asp:TemplateColumn HeaderText="By"><ItemTemplate><%# Server.HtmlEncode(Eval("ABFN") & " " & Eval("ABLN")) %></ItemTemplate></asp:TemplateColumn>
                    </Columns>
                </asp:DataGrid>
            </ContentTemplate>
        </asp:UpdatePanel>
        <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="UpdatePanel1"><ProgressTemplate>Working...</ProgressTemplate></asp:UpdateProgress>
    </form>
</body>
</html>
