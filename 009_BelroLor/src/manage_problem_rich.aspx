<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_problem_rich.aspx.vb" Inherits="BelroLor.manage_problem_rich" EnableEventValidation="false" ValidateRequest="false" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>
<%@ Register TagPrefix="vm" Namespace="AlreRen.versaMenuDN2" Assembly="AlreRenversaMenuDN2" %>
<%@ Register TagPrefix="uc" TagName="ProblemBillingModule" Src="problem_billing_module.ascx" %>
<%-- Log a new problem / open, view and edit one (module 12; ?problemid=N[&mode=-1|2|3], ?templateid=N edits a
     problem template, ?reqcallid=N raises one from a call). The twin of manage_call_rich.aspx: the selects are
     refilled from HDAssignment.asmx and HDKeys.asmx, the save posts hdnSaveMode 1 (save and stay) or 2 (save and
     close); plain text areas fill the hidden fields of the details, solution, root cause, workaround, business
     impact analysis and technical resources. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title></title>
    <script type="text/javascript" src="scripts/belrolor_calls.js"></script>
    <script type="text/javascript">
        var gNotifyOnClose = <asp:Literal ID="ltNotifyOnClose" runat="server" />;

        // The hidden fields the problem's other text areas fill.
        var gEditors = { txtRootCauseDetails: "edtRootCause", txtWorkaroundDetails: "edtWorkaround", txtABusinessImpactAnalysis: "edtBIA", txtATechnicalResources: "edtTR" };

        // Saves the problem: 1 = save and stay, 2 = save and close.
        function cmdSave(intMode) {
            var f = document.Form1;
            if (f.hdnReadOnly.value == "1") return;
            f.txtDetails.value = document.getElementById("edtDetails").value;
            f.txtSolution.value = document.getElementById("edtSolution").value;
            for (var k in gEditors) f[k].value = document.getElementById(gEditors[k]).value;
            f.hdnSaveMode.value = intMode;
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

        function cmdUpdateProblem() { window.location = "update_problem_rich.aspx?nounlock=1&problemid=" + document.Form1.hdnProblemID.value; }
        function cmdChildProblem() { window.location = "manage_problem_rich.aspx?mode=3&problemid=" + document.Form1.hdnProblemID.value; }
        function cmdHistory() { window.open("Problem_Action_Log.aspx?problemid=" + document.Form1.hdnProblemID.value, "_blank"); }
        function cmdAttachments() { window.open("attachmentmgr.aspx?recordtypeid=4&recordid=" + document.Form1.hdnProblemID.value + "&updateguid=" + document.Form1.txtUpdateGuid.value, "_blank"); }

        // Double-click lookups and the CRM links of the form (their pop-up pages), as manage_call_rich.aspx has them: a
        // requester field's lookup is the CRM contact lookup (mode 1 the first requester, 2 the second).
        function cmdLookupList(intList, strField) { cmdCRMLookUp(strField.indexOf("txtReq") == 0 ? "2" : "1", document.Form1[strField].value); }
        function cmdCRMLookUp(strMode, strKeywords) {
            var f = document.Form1, strText = strKeywords != null ? strKeywords : f[strMode == "2" ? "txtReqEmail" : "txtEmail"].value;
            window.open("CRM_Search.aspx?mode=" + strMode + "&reqemail=" + encodeURIComponent(strText), "_blank", "width=700,height=500");
        }
        function cmdGetSLA(intMode) { window.open("slasearch.aspx?mode=" + intMode + "&recordtypeid=4&recordid=" + document.Form1.hdnProblemID.value, "_blank", "width=700,height=500"); }
        function CmdOpenCRMRecord(intType, strGuid) { window.open((intType == 1 ? "ManageOrganization.aspx?OrganizationID=" : "ManageContact.aspx?ContactID=") + strGuid, "_blank"); }
        // The company's contracts, which hold its billable time.
        function cmdGetBillableTime(strGuid) { window.open("ContractList.aspx?OrganizationID=" + strGuid, "_blank", "width=700,height=400"); }

        function init() {
            document.getElementById("edtDetails").value = document.Form1.txtDetails.value;
            document.getElementById("edtSolution").value = document.Form1.txtSolution.value;
            for (var k in gEditors) document.getElementById(gEditors[k]).value = document.Form1[k].value;
            if (document.Form1.hdnReadOnly.value == "1") document.getElementById("divButtons").style.display = "none";
            // A new problem's queue is the user's default: offer its skill groups, users and categories.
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
        <input type="hidden" id="hdnProblemID" runat="server" />
        <input type="hidden" id="txtProblemPID" runat="server" />
        <input type="hidden" id="hdnUpdate" runat="server" />
        <input type="hidden" id="seccount" runat="server" />
        <input type="hidden" id="hdnOverrideLoggedDate" runat="server" />
        <input type="hidden" id="txtDetails" runat="server" />
        <input type="hidden" id="txtSolution" runat="server" />
        <input type="hidden" id="txtRootCauseDetails" runat="server" />
        <input type="hidden" id="txtWorkaroundDetails" runat="server" />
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
            <div id="divUpdateProblem" runat="server" style="display:inline-block"><a href="javascript:cmdUpdateProblem();">Update</a></div>
            <div id="divChildProblem" runat="server" style="display:inline-block"><a href="javascript:cmdChildProblem();">New child</a></div>
            <div id="divLinkToChild" runat="server" style="display:inline-block"><a href="javascript:window.open('link_to_child.aspx?recordtypeid=4&amp;recordid=' + document.Form1.hdnProblemID.value, '_blank');">Link to child</a></div>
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
            <tr><td><asp:Label ID="lblCustLabel4" runat="server" /></td><td><asp:ListBox ID="lstProblemType" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel5" runat="server" Text="Received by" /></td><td><asp:ListBox ID="lstReceivedBy" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel8" runat="server" /> <asp:Literal ID="ltQueueText" runat="server" /></td><td><select id="lstQueue" runat="server" onchange="cmdQueueChange();"></select>
                <div id="divButtonWorkload" runat="server" style="display:inline-block"></div></td></tr>
            <tr><td><asp:Label ID="lblCustLabel9" runat="server" /> <asp:Literal ID="ltSkillGroupText" runat="server" /></td><td><select id="lstSkillGroup" runat="server" onchange="cmdSkillGroupChange();"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel10" runat="server" /> <asp:Literal ID="ltUserText" runat="server" /></td><td><select id="lstUser" runat="server"></select>
                <div id="divButtonProblemWatchers" runat="server" style="display:inline-block"></div></td></tr>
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

        <h4><asp:Label ID="lblCustLabel3" runat="server" /> <asp:Literal ID="ltProblemText" runat="server" Visible="false" /></h4>
        <asp:TextBox ID="txtProblem" runat="server" Width="90%" />
        <h4><asp:Label ID="lblCustLabel6" runat="server" Text="Details" /></h4>
        <textarea id="edtDetails" rows="8" cols="80"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFrame" src="about:blank" style="display:none" />
        <h4>Solution <select id="lstSolutionType" runat="server"></select></h4>
        <textarea id="edtSolution" rows="5" cols="80"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFrameSolution" src="about:blank" style="display:none" />
        <bl:HtmlIframe runat="server" id="IxvadorEditFrameSolution" src="about:blank" style="display:none" />

        <h4>Root cause <asp:CheckBox ID="cboxRCKnownError" runat="server" Text="Known error" /></h4>
        <table class="form">
            <tr><td>Root cause code</td><td><select id="lstRCCode" runat="server"></select></td><td>Determined by</td><td><select id="lstRCDeterminedBy" runat="server"></select></td></tr>
            <tr><td>Date determined</td><td><asp:TextBox ID="txtRCDateDetermined" runat="server" /></td><td>Time spent</td>
                <td><input type="text" id="txtRCTimeSpentHour" runat="server" size="3" />:<input type="text" id="txtRCTimeSpentMin" runat="server" size="2" />:<input type="text" id="txtRCTimeSpentSec" runat="server" size="2" /></td></tr>
        </table>
        <textarea id="edtRootCause" rows="5" cols="80"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFrameRC" src="about:blank" style="display:none" />
        <bl:HtmlIframe runat="server" id="IxvadorEditFrameRC" src="about:blank" style="display:none" />
        <h4>Workaround</h4>
        <table class="form">
            <tr><td>Title</td><td><asp:TextBox ID="txtWTitle" runat="server" /></td><td>Category</td><td><select id="lstWCategory" runat="server"></select></td></tr>
            <tr><td>Created by</td><td><select id="lstWCreatedBy" runat="server"></select></td><td>Date</td><td><asp:TextBox ID="txtWorkAroundDate" runat="server" /></td></tr>
            <tr><td>Time spent</td><td colspan="3"><input type="text" id="txtWTimeSpentHour" runat="server" size="3" />:<input type="text" id="txtWTimeSpentMin" runat="server" size="2" />:<input type="text" id="txtWTimeSpentSec" runat="server" size="2" /></td></tr>
        </table>
        <textarea id="edtWorkaround" rows="5" cols="80"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFrameW" src="about:blank" style="display:none" />
        <bl:HtmlIframe runat="server" id="IxvadorEditFrameW" src="about:blank" style="display:none" />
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
            <input type="checkbox" id="cboxNotify2" runat="server" /> <asp:Label ID="lblcboxNotify2" runat="server" Text="Notify the second requester" />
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
        <uc:ProblemBillingModule ID="vBillingModule" runat="server" />
    </form>
</body>
</html>
