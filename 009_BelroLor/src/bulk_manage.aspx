<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="bulk_manage.aspx.vb" Inherits="BelroLor.bulk_manage" EnableEventValidation="false" ValidateRequest="false" %>
<%-- Bulk-edit the classification of several calls, problems or change requests of one queue. Opened by a POST of
     bulkids (a,b,c) and recordtypeid (1|4|8) from a list (?dmode=1 in a pop-up); the form shows the first record's
     values and Save posts it back: each record gets them (lstQueue and lstKey1-3 as posted; requester and
     secondary requester only when their "change" box is ticked). The key lists are refilled from HDKeys.asmx. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="LiteralTitle" runat="server" /></title>
    <script type="text/javascript" src="scripts/belrolor_calls.js"></script>
    <script type="text/javascript">
        function cmdQueueChange() {
            var f = document.Form1;
            fillSelect(f.lstKey1, "HDKeys.asmx/Keys", { intKeyLevel: 1, intParent1ID: 0, intParent2ID: 0, intQueueID: f.lstQueue.value }, "keydata");
            clearSelect(f.lstKey2); clearSelect(f.lstKey3);
        }
        function cmdKeyChange(intLevel) {
            var f = document.Form1;
            if (intLevel == 1) {
                fillSelect(f.lstKey2, "HDKeys.asmx/Keys", { intKeyLevel: 2, intParent1ID: f.lstKey1.value, intParent2ID: 0, intQueueID: f.lstQueue.value }, "keydata");
                clearSelect(f.lstKey3);
            } else {
                fillSelect(f.lstKey3, "HDKeys.asmx/Keys", { intKeyLevel: 3, intParent1ID: f.lstKey1.value, intParent2ID: f.lstKey2.value, intQueueID: f.lstQueue.value }, "keydata");
            }
        }
        function cmdSave() {
            var f = document.Form1;
            if (f.hdnSaving.value == "1") return;
            f.hdnSaving.value = "1";
            f.submit();
        }
        function init() {
            var f = document.Form1;
            if (f.hdnSysMsg.value != "") { alert(f.hdnSysMsg.value); if (f.hdnDisplayMode.value == "1") window.close(); return; }
            if ("<%= IsPostBack %>" == "True" && f.hdnDisplayMode.value == "1") {
                if (window.opener) try { window.opener.location.reload(); } catch (e) { }
                window.close();
            }
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnSaving" runat="server" />
        <input type="hidden" id="hdnDisplayMode" runat="server" />
        <input type="hidden" id="hdnBulkIDs" runat="server" />
        <input type="hidden" id="hdnSysMsg" runat="server" />
        <input type="hidden" id="hdnDueDateChangeNotification" runat="server" />
        <input type="hidden" id="txtDueDateNotificationComments" runat="server" />
        <input type="hidden" id="txtCompanyID" runat="server" />
        <input type="hidden" id="txtContactID" runat="server" />
        <input type="hidden" id="txtCompanyIDGUID" runat="server" />
        <input type="hidden" id="txtContactIDGUID" runat="server" />
        <input type="hidden" id="txtReqCompanyID" runat="server" />
        <input type="hidden" id="txtReqContactID" runat="server" />
        <input type="hidden" id="txtReqCompanyIDGUID" runat="server" />
        <input type="hidden" id="txtReqContactIDGUID" runat="server" />
        <% If IsPostBack Then %><p id="divSaved">Saved.</p><% End If %>
        <table>
            <tr><td>Type</td><td><asp:ListBox ID="lstCallType" runat="server" Rows="1" SelectionMode="Single" /></td></tr>
            <tr><td>Received by</td><td><asp:ListBox ID="lstReceivedBy" runat="server" Rows="1" SelectionMode="Single" /></td></tr>
            <tr><td>Urgency</td><td><asp:ListBox ID="lstUrgency" runat="server" Rows="1" SelectionMode="Single" /></td></tr>
            <tr><td>Risk</td><td><asp:ListBox ID="lstRisk" runat="server" Rows="1" SelectionMode="Single" /></td></tr>
            <tr><td>Product type</td><td><asp:ListBox ID="lstProductType" runat="server" Rows="1" SelectionMode="Single" /></td></tr>
            <tr><td>Product</td><td><asp:ListBox ID="lstProduct" runat="server" Rows="1" SelectionMode="Single" /></td></tr>
            <tr><td>Impact</td><td><asp:ListBox ID="lstImpact" runat="server" Rows="1" SelectionMode="Single" /></td></tr>
            <tr><td>Service area</td><td><asp:ListBox ID="lstServiceArea" runat="server" Rows="1" SelectionMode="Single" /></td></tr>
            <tr><td>Symptom code</td><td><asp:ListBox ID="lstSymptomCode" runat="server" Rows="1" SelectionMode="Single" /></td></tr>
            <tr><td>Cause code</td><td><asp:ListBox ID="lstCauseCode" runat="server" Rows="1" SelectionMode="Single" /></td></tr>
            <tr><td>Priority</td><td><select id="lstPriority" runat="server"></select></td></tr>
            <tr><td>Queue</td><td><select id="lstQueue" runat="server" onchange="cmdQueueChange();"></select></td></tr>
            <tr><td>Category</td><td><select id="lstKey1" runat="server" onchange="cmdKeyChange(1);"></select>
                <select id="lstKey2" runat="server" onchange="cmdKeyChange(2);"></select>
                <select id="lstKey3" runat="server"></select></td></tr>
            <tr><td>Due date</td><td><asp:TextBox ID="txtDueDate" runat="server" /></td></tr>
            <tr><td>Estimated solution date</td><td><asp:TextBox ID="txtEstSolDate" runat="server" /></td></tr>
        </table>
        <fieldset><legend><input type="checkbox" id="chkPROverride" runat="server" /> Change the requester of every record</legend>
            <table>
                <tr><td>Organisation</td><td><asp:TextBox ID="txtCompanyName" runat="server" /> <asp:Image ID="imgLinkOrganization" runat="server" AlternateText="Organisation" Visible="false" /></td></tr>
                <tr><td>Job title</td><td><asp:TextBox ID="txtJobTitle" runat="server" /></td></tr>
                <tr><td>First name</td><td><asp:TextBox ID="txtFirstName" runat="server" /></td></tr>
                <tr><td>Last name</td><td><asp:TextBox ID="txtLastName" runat="server" /> <asp:Image ID="imgLinkContact" runat="server" AlternateText="Contact" Visible="false" /></td></tr>
                <tr><td>E-mail</td><td><asp:TextBox ID="txtEmail" runat="server" /></td></tr>
                <tr><td>Phone</td><td><asp:TextBox ID="txtPhone" runat="server" /></td></tr>
                <tr><td>Division</td><td><asp:TextBox ID="txtDivision" runat="server" /></td></tr>
                <tr><td>Department</td><td><asp:TextBox ID="txtDepartment" runat="server" /></td></tr>
                <tr><td>Location</td><td><asp:TextBox ID="txtLocation" runat="server" /></td></tr>
                <tr><td>Computer</td><td><asp:TextBox ID="txtComputer" runat="server" /></td></tr>
                <tr><td>Username</td><td><asp:TextBox ID="txtUsername" runat="server" /></td></tr>
            </table>
        </fieldset>
        <fieldset><legend><input type="checkbox" id="chkSROverride" runat="server" /> Change the secondary requester of every record</legend>
            <table>
                <tr><td>Organisation</td><td><asp:TextBox ID="txtReqCompanyName" runat="server" /> <asp:Image ID="imgLinkReqOrganization" runat="server" AlternateText="Organisation" Visible="false" /></td></tr>
                <tr><td>Job title</td><td><asp:TextBox ID="txtReqJobTitle" runat="server" /></td></tr>
                <tr><td>First name</td><td><asp:TextBox ID="txtReqFirstName" runat="server" /></td></tr>
                <tr><td>Last name</td><td><asp:TextBox ID="txtReqLastName" runat="server" /> <asp:Image ID="imgLinkReqContact" runat="server" AlternateText="Contact" Visible="false" /></td></tr>
                <tr><td>E-mail</td><td><asp:TextBox ID="txtReqEmail" runat="server" /></td></tr>
                <tr><td>Phone</td><td><asp:TextBox ID="txtReqPhone" runat="server" /></td></tr>
                <tr><td>Division</td><td><asp:TextBox ID="txtReqDivision" runat="server" /></td></tr>
                <tr><td>Department</td><td><asp:TextBox ID="txtReqDepartment" runat="server" /></td></tr>
                <tr><td>Location</td><td><asp:TextBox ID="txtReqLocation" runat="server" /></td></tr>
                <tr><td>Computer</td><td><asp:TextBox ID="txtReqComputer" runat="server" /></td></tr>
                <tr><td>Username</td><td><asp:TextBox ID="txtReqUsername" runat="server" /></td></tr>
            </table>
        </fieldset>
        <input type="button" id="btnSave" runat="server" value="Save" onclick="cmdSave();" />
    </form>
</body>
</html>
