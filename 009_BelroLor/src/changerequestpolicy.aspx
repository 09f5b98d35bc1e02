<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="changerequestpolicy.aspx.vb" Inherits="BelroLor.manage_changerequestpolicy" EnableEventValidation="false" ValidateRequest="false" %>
<%-- Add (no ?policyid) or edit (?policyid=N) a change request approval policy (administrators): the criteria a
     change request must match ({ Any } = -2), the decision time, the instructions and the approvers (CRM contacts
     found with CRM_Search.aspx, posted as JSON in hdnJSONApprovers). Save posts the form (then close.htm);
     ChangeRequestPolicyService.asmx first tells of another policy with the same criteria. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Approval policy</title>
    <script type="text/javascript" src="scripts/belrolor_calls.js"></script>
    <%-- The approvers as the page renders them (a script block of its own: Mono's parser garbles the rest of a script
         that holds a server control). --%>
    <script type="text/javascript">var gApprovers = [<asp:Literal ID="ltJSON" runat="server" />];</script>
    <script type="text/javascript">

        // The approver list and the minimum-approvers choices drawn from gApprovers (in processing order).
        function cmdShowApprovers() {
            var f = document.Form1, lst = f.lstCurrentApprovers, lstMin = f.lstMinApprovers, strMin = lstMin.value;
            lst.options.length = 0;
            for (var i = 0; i < gApprovers.length; i++) {
                var a = gApprovers[i];
                a.ProcessingOrder = i + 1;
                lst.options[i] = new Option(a.FirstName + " " + a.LastName + " (" + a.Email + ")" + (a.IsMandatory ? " - (Mandatory)" : ""), a.ContactID);
            }
            lstMin.options.length = 0;
            lstMin.options[0] = new Option("{ All }", "0");
            for (var i = 1; i <= gApprovers.length; i++) lstMin.options[i] = new Option(i, i);
            lstMin.value = strMin;
            if (lstMin.selectedIndex < 0) lstMin.selectedIndex = 0;
        }
        function cmdAddApprover() { window.open("CRM_Search.aspx?mode=2", "_blank", "width=700,height=500"); }
        // The contact lookup hands the chosen contact here.
        function cmdSetContact(intWhich, strCompanyID, strContactID, strNum, strEmail) {
            if (strContactID == "") return;
            for (var i = 0; i < gApprovers.length; i++) if (gApprovers[i].ContactID == strContactID) return;
            gApprovers.push({ ContactID: strContactID, FirstName: "", LastName: "", Email: strEmail,
                IsMandatory: document.getElementById("cboxMandatory").checked, ProcessingOrder: gApprovers.length + 1 });
            cmdShowApprovers();
        }
        function cmdRemoveApprover() {
            var i = document.Form1.lstCurrentApprovers.selectedIndex;
            if (i >= 0) { gApprovers.splice(i, 1); cmdShowApprovers(); }
        }
        function cmdMoveApprover(intBy) {
            var lst = document.Form1.lstCurrentApprovers, i = lst.selectedIndex, j = i + intBy;
            if (i < 0 || j < 0 || j >= gApprovers.length) return;
            var a = gApprovers[i]; gApprovers[i] = gApprovers[j]; gApprovers[j] = a;
            cmdShowApprovers(); lst.selectedIndex = j;
        }

        function addAny(lst) { lst.options[lst.options.length] = new Option("{ Any }", "-2"); }
        function cmdQueueChange() {
            var f = document.Form1, q = f.lstQueue.value;
            fillSelect(f.lstSkillGroup, "HDAssignment.asmx/Assignment", { intAssignmentLevel: 2, intParent1ID: q, intParent2ID: 0 }, "assignmentdata");
            fillSelect(f.lstKey1, "HDKeys.asmx/Keys", { intKeyLevel: 1, intParent1ID: 0, intParent2ID: 0, intQueueID: q }, "keydata");
            clearSelect(f.lstKey2); clearSelect(f.lstKey3);
            addAny(f.lstKey2); addAny(f.lstKey3);
        }
        function cmdKeyChange(intLevel) {
            var f = document.Form1;
            if (intLevel == 1) {
                fillSelect(f.lstKey2, "HDKeys.asmx/Keys", { intKeyLevel: 2, intParent1ID: f.lstKey1.value, intParent2ID: 0, intQueueID: f.lstQueue.value }, "keydata");
                clearSelect(f.lstKey3); addAny(f.lstKey3);
            } else if (intLevel == 2) {
                fillSelect(f.lstKey3, "HDKeys.asmx/Keys", { intKeyLevel: 3, intParent1ID: f.lstKey1.value, intParent2ID: f.lstKey2.value, intQueueID: f.lstQueue.value }, "keydata");
            }
        }

        // Saves the policy, after asking when another policy has the same criteria.
        function cmdSave() {
            var f = document.Form1;
            if (f.txtPolicyName.value.replace(/\s/g, "") == "") { alert("Enter the policy's name."); return; }
            var p = { ChangeRequestTypeID: f.lstChangeRequestType.value, QueueID: f.lstQueue.value, GroupID: f.lstSkillGroup.value, PriorityID: f.lstPriority.value,
                Key1: f.lstKey1.value, key2: f.lstKey2.value, key3: f.lstKey3.value, ProductTypeID: f.lstProductType.value, ProductID: f.lstProduct.value,
                ServiceAreaID: f.lstServiceArea.value, SymptomCodeID: f.lstSymptomCode.value }, body = [];
            for (var k in p) body.push(k + "=" + encodeURIComponent(p[k] || "0"));
            var req = new XMLHttpRequest();
            req.open("POST", "ChangeRequestPolicyService.asmx/CheckForPolicyConflict", false);
            req.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
            req.send(body.join("&"));
            var x = req.responseXML, id = x ? x.getElementsByTagName("ConflictPolicyID")[0] : null;
            if (id && id.textContent != "0" && id.textContent != f.hdnPolicyID.value &&
                !confirm("The policy '" + x.getElementsByTagName("ConflictPolicyName")[0].textContent + "' has the same criteria. Save anyway?")) return;
            f.hdnJSONApprovers.value = JSON.stringify(gApprovers);
            f.submit();
        }
    </script>
</head>
<body onload="cmdShowApprovers();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnPolicyID" runat="server" />
        <input type="hidden" id="hdnJSONApprovers" runat="server" />
        <div class="toolbar">
            <input type="button" class="btn" value="Save" onclick="cmdSave();" />
            <input type="button" class="btn" value="Close" onclick="window.close();" />
        </div>
        <table class="form">
            <tr><td>Policy name</td><td><asp:TextBox ID="txtPolicyName" runat="server" MaxLength="255" /></td></tr>
            <tr><td>Policy type</td><td><asp:ListBox ID="lstPolicyType" runat="server" Rows="1" /> <asp:CheckBox ID="cboxEnablePolicy" runat="server" Text="Enabled" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel4" runat="server" /></td><td><asp:ListBox ID="lstChangeRequestType" runat="server" Rows="1" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel8" runat="server" /></td><td><select id="lstQueue" runat="server" onchange="cmdQueueChange();"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel9" runat="server" /></td><td><select id="lstSkillGroup" runat="server"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel12" runat="server" /></td><td><select id="lstKey1" runat="server" onchange="cmdKeyChange(1);"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel13" runat="server" /></td><td><select id="lstKey2" runat="server" onchange="cmdKeyChange(2);"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel14" runat="server" /></td><td><select id="lstKey3" runat="server"></select></td></tr>
            <tr><td><asp:Label ID="lblCustLabel11" runat="server" /></td><td><select id="lstPriority" runat="server"></select></td></tr>
            <tr><td>Product type</td><td><select id="lstProductType" runat="server"></select></td></tr>
            <tr><td>Product</td><td><select id="lstProduct" runat="server"></select></td></tr>
            <tr><td>Service area</td><td><select id="lstServiceArea" runat="server"></select></td></tr>
            <tr><td>Symptom code</td><td><select id="lstSymptomCode" runat="server"></select></td></tr>
            <tr><td>Decision due in</td><td>weeks <asp:DropDownList ID="lstWeeks" runat="server" /> days <asp:DropDownList ID="lstDays" runat="server" /> hours <asp:DropDownList ID="lstHours" runat="server" />
                <asp:CheckBox ID="cboxOnlyWorkingHours" runat="server" Text="Working hours only" /></td></tr>
            <tr><td>Instructions</td><td><asp:TextBox ID="txtInstructions" runat="server" TextMode="MultiLine" Rows="4" Columns="60" /></td></tr>
        </table>
        <h4>Approvers</h4>
        <div>
            <input type="button" id="btnAddApprover" runat="server" class="btn" value="Add approver" onclick="cmdAddApprover();" />
            <input type="checkbox" id="cboxMandatory" /> <label for="cboxMandatory">Mandatory</label>
            <input type="button" class="btn" value="Remove" onclick="cmdRemoveApprover();" />
            <input type="button" class="btn" value="Up" onclick="cmdMoveApprover(-1);" />
            <input type="button" class="btn" value="Down" onclick="cmdMoveApprover(1);" />
        </div>
        <select id="lstCurrentApprovers" runat="server" size="6" style="min-width: 300px"></select>
        <div>Minimum approvers <select id="lstMinApprovers" runat="server"></select></div>
    </form>
</body>
</html>
