<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_call_lite.aspx.vb" Inherits="BelroLor.manage_call_lite" EnableEventValidation="false" ValidateRequest="false" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>
<%@ Register TagPrefix="uc" TagName="BillingModule" Src="BillingModule.ascx" %>
<%-- The lite user interface's call form (manage_call_rich's twin): log a new call, open and edit one
     (?callid=N[&mode=2|3 a new call from / a child of N], ?templateid=N a call template; the phone-route
     query ?keypress&userentrymode&userentry&callerid&location&language). The selects lstQueue, lstSkillGroup,
     lstUser, lstKey1-3 are refilled from HDAssignment.asmx and HDKeys.asmx as their parents change; the save
     posts hdnSaveMode 1 (save and stay) or 2 (save and close). Plain text areas fill txtDetails and txtSolution. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title></title>
    <script type="text/javascript" src="scripts/belrolor_calls.js"></script>
    <script type="text/javascript">
        var gNotifyOnClose = <asp:Literal ID="ltNotifyOnClose" runat="server" />;

        // Saves the call: 1 = save and stay, 2 = save and close.
        function cmdSave(intMode) {
            var f = document.Form1;
            if (f.hdnReadOnly.value == "1") return;
            f.txtDetails.value = document.getElementById("edtDetails").value;
            f.txtSolution.value = document.getElementById("edtSolution").value;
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

        function cmdUpdateCall() { window.location = "updatelite.aspx?callid=" + document.Form1.txtCallID.value; }
        function cmdChildCall() { window.location = "manage_call_lite.aspx?mode=3&callid=" + document.Form1.txtCallID.value; }
        // The call's task tab (a call template's: its task templates).
        function cmdTasks() {
            var f = document.Form1, t = f.txtTemplateID.value;
            window.open(t != "" && t != "0" ? "call_actions.aspx?recordtypeid=1&templateid=" + t : "call_actions.aspx?callid=" + f.txtCallID.value, "_blank", "width=900,height=500");
        }
        // Templates (templatemain.aspx as chooser, or ?reqtemplateid=N): calltemplate.asmx fills the new call's fields.
        function cmdTemplates() { window.open("templatemain.aspx?dmode=1&recordtypeid=1", "_blank", "width=700,height=500"); }
        function cmdApplyTemplate(intTemplateID) {
            var f = document.Form1;
            getTemplate("calltemplate.asmx/CallTemplate", { intTemplateID: intTemplateID }, function (v) {
                var map = { txtProblem: "Problem", lstCallType: "CallTypeID", lstReceivedBy: "ReceivedByID", lstPriority: "PriorityID", lstUrgency: "UrgencyID",
                    lstRisk: "RiskID", lstServiceArea: "ServiceAreaID", lstProductType: "ProductTypeID", lstProduct: "ProductID", lstImpact: "ImpactID",
                    lstSymptomCode: "SymptomCodeID", lstCauseCode: "CauseCodeID" };
                var aryContact = ["CompanyID", "ContactID", "CompanyIDGUID", "ContactIDGUID", "CompanyName", "JobTitle", "FirstName", "LastName", "Email", "Phone",
                    "Division", "Department", "Location", "Computer", "Username"];
                for (var i = 0; i < aryContact.length; i++) { map["txt" + aryContact[i]] = aryContact[i]; map["txtReq" + aryContact[i]] = "Req" + aryContact[i]; }
                for (var k in map) if (v(map[k]) != "") setField(f[k], v(map[k]));
                if (v("Description") != "") document.getElementById("edtDetails").value = v("Description");
                if (v("Solution") != "") document.getElementById("edtSolution").value = v("Solution");
                if (v("QueueID") != "0" && v("QueueID") != "") {
                    var q = v("QueueID");
                    f.lstQueue.value = q;
                    fillSelectValue(f.lstSkillGroup, "HDAssignment.asmx/Assignment", { intAssignmentLevel: 2, intParent1ID: q, intParent2ID: 0 }, "assignmentdata", v("SkillGroupID"));
                    fillSelectValue(f.lstUser, "HDAssignment.asmx/Assignment", { intAssignmentLevel: 3, intParent1ID: q, intParent2ID: v("SkillGroupID") }, "assignmentdata", v("UserID"));
                    fillSelectValue(f.lstKey1, "HDKeys.asmx/Keys", { intKeyLevel: 1, intParent1ID: 0, intParent2ID: 0, intQueueID: q }, "keydata", v("Key1"));
                    fillSelectValue(f.lstKey2, "HDKeys.asmx/Keys", { intKeyLevel: 2, intParent1ID: v("Key1"), intParent2ID: 0, intQueueID: q }, "keydata", v("Key2"));
                    fillSelectValue(f.lstKey3, "HDKeys.asmx/Keys", { intKeyLevel: 3, intParent1ID: v("Key1"), intParent2ID: v("Key2"), intQueueID: q }, "keydata", v("Key3"));
                }
            });
        }
        // A saved call's due date moved: DueDate_Comments.aspx asks why and hands the reason back for the notice.
        function cmdDueDateChanged() {
            var f = document.Form1;
            if (f.hdnUpdate.value == "1") window.open("DueDate_Comments.aspx?callid=" + f.txtCallID.value, "_blank", "width=500,height=300");
        }
        function cmdSetDueDateComments(strComments) {
            document.Form1.txtDueDateNotificationComments.value = strComments;
            document.Form1.hdnDueDateChangeNotification.value = "1";
        }
        function cmdHistory() { window.open("action_log.aspx?recordtypeid=1&recordid=" + document.Form1.txtCallID.value, "_blank"); }
        function cmdAttachments() { window.open("attachmentmgr.aspx?recordtypeid=1&recordid=" + document.Form1.txtCallID.value + "&updateguid=" + document.Form1.txtUpdateGuid.value, "_blank"); }

        // Double-click lookups and the CRM links of the form (their pop-up pages). A requester field's lookup is
        // the CRM contact lookup (mode 1 the first requester, 2 the second), searching for the field's text; the
        // contact chosen there comes back into the form (CRM_Search_Panel2.aspx).
        function cmdLookupList(intList, strField) { cmdCRMLookUp(strField.indexOf("txtReq") == 0 ? "2" : "1", document.Form1[strField].value); }
        function cmdCRMLookUp(strMode, strKeywords) {
            var f = document.Form1, strText = strKeywords != null ? strKeywords : f[strMode == "2" ? "txtReqEmail" : "txtEmail"].value;
            window.open("CRM_Search.aspx?mode=" + strMode + "&reqemail=" + encodeURIComponent(strText), "_blank", "width=700,height=500");
        }
        function cmdGetSLA(intMode) { window.open("slasearch.aspx?mode=" + intMode + "&callid=" + document.Form1.txtCallID.value, "_blank", "width=700,height=500"); }
        function CmdOpenCRMRecord(intType, strGuid) { window.open((intType == 1 ? "ManageOrganization.aspx?OrganizationID=" : "ManageContact.aspx?ContactID=") + strGuid, "_blank"); }
        // The company's contracts, which hold its billable time.
        function cmdGetBillableTime(strGuid) { window.open("ContractList.aspx?OrganizationID=" + strGuid, "_blank", "width=700,height=400"); }

        function init() {
            document.getElementById("edtDetails").value = document.Form1.txtDetails.value;
            document.getElementById("edtSolution").value = document.Form1.txtSolution.value;
            if (document.Form1.hdnReadOnly.value == "1") document.getElementById("divButtons").style.display = "none";
            // A new call's queue is the user's default: offer its skill groups, users and categories.
            var f = document.Form1;
            if (f.lstQueue.value != "0" && f.lstSkillGroup.options.length <= 1) cmdQueueChange();
            if (f.txtReqTemplateID.value != "") cmdApplyTemplate(f.txtReqTemplateID.value);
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
        <input type="hidden" id="hdnPhoneRouteTemplate" runat="server" />
        <input type="hidden" id="hdnShowContacts" runat="server" />
        <input type="hidden" id="hdnShowKBKeySets" runat="server" />
        <input type="hidden" id="hdnCRMModuleID" runat="server" />
        <input type="hidden" id="hdnCallID" runat="server" />
        <input type="hidden" id="txtCallID" runat="server" />
        <input type="hidden" id="txtQueueID" runat="server" />
        <input type="hidden" id="hdnGroupID" runat="server" />
        <input type="hidden" id="hdnUserID" runat="server" />
        <input type="hidden" id="hdnPriorityID" runat="server" />
        <input type="hidden" id="hdnKey1ID" runat="server" />
        <input type="hidden" id="hdnKey2ID" runat="server" />
        <input type="hidden" id="hdnKey3ID" runat="server" />
        <input type="hidden" id="hdnIxvadorAssets" runat="server" />
        <input type="hidden" id="txtCallPID" runat="server" />
        <input type="hidden" id="hdnUpdate" runat="server" />
        <input type="hidden" id="seccount" runat="server" />
        <input type="hidden" id="hdnOverrideLoggedDate" runat="server" />
        <input type="hidden" id="txtDetails" runat="server" />
        <input type="hidden" id="txtSolution" runat="server" />
        <input type="hidden" id="txtStartTime" runat="server" />
        <input type="hidden" id="txtCompanyID" runat="server" />
        <input type="hidden" id="txtContactID" runat="server" />
        <input type="hidden" id="txtCompanyIDGUID" runat="server" />
        <input type="hidden" id="txtContactIDGUID" runat="server" />
        <input type="hidden" id="txtReqCompanyID" runat="server" />
        <input type="hidden" id="txtReqContactID" runat="server" />
        <input type="hidden" id="txtReqCompanyIDGUID" runat="server" />
        <input type="hidden" id="txtReqContactIDGUID" runat="server" />
        <asp:Literal ID="Literal1" runat="server" /><asp:Literal ID="Literal3" runat="server" /><asp:Literal ID="Literal4" runat="server" />
        <span style="display:none"><asp:Literal ID="ltDefaultKeyLabel" runat="server" /><asp:Literal ID="ltNumTabs1" runat="server" /></span>

        <h3 id="headerText" runat="server"><%= Title %></h3>
        <div id="divButtons" class="toolbar">
            <input type="button" id="btnSave" value="Save" onclick="cmdSave(1);" />
            <input type="button" id="btnSaveClose" value="Save and close" onclick="cmdSave(2);" />
            <span id="ActionsFrame" runat="server">
                <a href="javascript:cmdUpdateCall();">Update</a>
                <a href="javascript:cmdChildCall();">New child</a>
                <a href="javascript:cmdAttachments();">Attachments</a>
                <a href="javascript:cmdTasks();">Tasks</a>
                <a href="javascript:cmdHistory();">History</a>
            </span>
            <a href="javascript:cmdTemplates();">Template</a>
        </div>

        <div id="divRowTemplateName" runat="server">Template name <asp:TextBox ID="txtTemplateName" runat="server" /></div>
        <table class="form">
            <tr><td><asp:Label ID="lblCustLabel1" runat="server" Text="Logged by" /></td><td><asp:Label ID="lblLoggedBy" runat="server" /> <asp:Label ID="Label2" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel4" runat="server" /></td><td><asp:ListBox ID="lstCallType" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel5" runat="server" Text="Received by" /></td><td><asp:ListBox ID="lstReceivedBy" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel8" runat="server" /> <asp:Literal ID="ltQueueText" runat="server" /></td><td><select id="lstQueue" runat="server" onchange="cmdQueueChange();"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel9" runat="server" /> <asp:Literal ID="ltSkillGroupText" runat="server" /></td><td><select id="lstSkillGroup" runat="server" onchange="cmdSkillGroupChange();"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel10" runat="server" /> <asp:Literal ID="ltUserText" runat="server" /></td><td><select id="lstUser" runat="server"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel7" runat="server" Text="Urgency" /></td><td><asp:ListBox ID="lstUrgency" runat="server" Rows="1" /> Risk <asp:ListBox ID="lstRisk" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel11" runat="server" /></td><td><select id="lstPriority" runat="server"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel12" runat="server" /></td><td><select id="lstKey1" runat="server" onchange="cmdKeyChange(1);"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel13" runat="server" /></td><td><select id="lstKey2" runat="server" onchange="cmdKeyChange(2);"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel14" runat="server" /></td><td><select id="lstKey3" runat="server"></select></td></tr>
            <tr><td>Due date</td><td><asp:TextBox ID="txtDueDate" runat="server" onchange="cmdDueDateChanged();" /> <asp:Image ID="imgSLALookup1" runat="server" ImageUrl="images/sla.png" AlternateText="SLA" /></td></tr>
            <tr><td>Estimated solution date</td><td><asp:TextBox ID="txtEstSolDate" runat="server" /> <asp:Image ID="imgSLALookup2" runat="server" ImageUrl="images/sla.png" AlternateText="SLA" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel25" runat="server" /></td><td><asp:ListBox ID="lstProductType" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel26" runat="server" /></td><td><asp:ListBox ID="lstProduct" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel27" runat="server" /></td><td><asp:ListBox ID="lstImpact" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel28" runat="server" /></td><td><asp:ListBox ID="lstServiceArea" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel29" runat="server" /></td><td><asp:ListBox ID="lstSymptomCode" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel30" runat="server" /></td><td><asp:ListBox ID="lstCauseCode" runat="server" Rows="1" /></td></tr>
        </table>

        <h4>Requester <input type="checkbox" id="cboxOverride1" runat="server" /> override</h4>
        <table class="form">
            <tr><td>Company</td><td><asp:TextBox ID="txtCompanyName" runat="server" /></td><td>Company</td><td><asp:TextBox ID="txtReqCompanyName" runat="server" /></td></tr>
            <tr><td>Job title</td><td><asp:TextBox ID="txtJobTitle" runat="server" /></td><td>Job title</td><td><asp:TextBox ID="txtReqJobTitle" runat="server" /></td></tr>
            <tr><td>First name</td><td><asp:TextBox ID="txtFirstName" runat="server" /></td><td>First name</td><td><asp:TextBox ID="txtReqFirstName" runat="server" /></td></tr>
            <tr><td>Last name</td><td><asp:TextBox ID="txtLastName" runat="server" /></td><td>Last name</td><td><asp:TextBox ID="txtReqLastName" runat="server" /></td></tr>
            <tr><td>E-mail</td><td><asp:TextBox ID="txtEmail" runat="server" /></td><td>E-mail</td><td><asp:TextBox ID="txtReqEmail" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel19" runat="server" /></td><td><asp:TextBox ID="txtUsername" runat="server" /></td><td><asp:Label ID="lblCustLabel24" runat="server" /></td><td><asp:TextBox ID="txtReqUsername" runat="server" /></td></tr>
            <tr><td>Phone</td><td><asp:TextBox ID="txtPhone" runat="server" /></td><td>Phone</td><td><asp:TextBox ID="txtReqPhone" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel15" runat="server" /></td><td><asp:TextBox ID="txtDivision" runat="server" /></td><td><asp:Label ID="lblCustLabel20" runat="server" /></td><td><asp:TextBox ID="txtReqDivision" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel16" runat="server" /></td><td><asp:TextBox ID="txtDepartment" runat="server" /></td><td><asp:Label ID="lblCustLabel21" runat="server" /></td><td><asp:TextBox ID="txtReqDepartment" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel17" runat="server" /></td><td><asp:TextBox ID="txtLocation" runat="server" /></td><td><asp:Label ID="lblCustLabel22" runat="server" /></td><td><asp:TextBox ID="txtReqLocation" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel18" runat="server" /></td><td><asp:TextBox ID="txtComputer" runat="server" /></td><td><asp:Label ID="lblCustLabel23" runat="server" /></td><td><asp:TextBox ID="txtReqComputer" runat="server" /></td></tr>
        </table>

        <h4><asp:Label ID="lblCustLabel3" runat="server" /> <asp:Literal ID="ltProblemText" runat="server" Visible="false" /></h4>
        <asp:TextBox ID="txtProblem" runat="server" Width="90%" />
        <h4>Details</h4>
        <div id="divDetails" runat="server"><textarea id="edtDetails" rows="8" cols="80"></textarea></div>
        <bl:HtmlIframe runat="server" id="VersaEditFrame" src="about:blank" style="display:none" />
        <h4>Solution &nbsp; <asp:Label ID="lblCustLabel6" runat="server" /> <select id="lstSolutionType" runat="server"></select></h4>
        <textarea id="edtSolution" rows="5" cols="80"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFrameSolution" src="about:blank" style="display:none" />

        <asp:Panel ID="pnlConf" runat="server">
            <input type="checkbox" id="cboxNotify1" runat="server" /> <asp:Label ID="lblcboxNotify1" runat="server" Text="Notify the requester" />
            <input type="checkbox" id="cboxNotify2" runat="server" /> <asp:Label ID="lblcboxNotify2" runat="server" Text="Notify the second requester" />
        </asp:Panel>
        <div>Time: <asp:TextBox ID="txtElapsedTime" runat="server" Columns="8" /></div>

        <uc:BillingModule ID="vBillingModule" runat="server" />
    </form>
</body>
</html>
