<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="custom_calls.aspx.vb" Inherits="BelroLor.custom_calls" EnableEventValidation="false" %>
<%-- The user's custom view of a queue's calls (calls.aspx's parameters ?queueid&groupid&userid&key1-3&callstatusid&
     orderbyid&custommode&reqcontactemail) with the columns of custom_calls.xml: the grid's first seven columns (tools
     and icons) are here, the page adds the configured ones after them and a tool column at the end; administrators
     get the link to customise_columns.aspx. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Calls</title>
    <script type="text/javascript" src="scripts/belrolor_calls.js"></script>
    <script type="text/javascript">
        function post() { document.Form1.submit(); }
        function cmdSort(intOrderBy) { document.Form1.txtOrderByID.value = intOrderBy; post(); }
        function cmdPage(intDir) {
            var f = document.Form1, n = parseInt(f.lstPageNum.value, 10) + intDir;
            if (n < 1 || n > parseInt(f.txtMaxPages.value, 10)) return;
            f.txtDir.value = intDir; post();
        }
        function cmdStatus() { document.Form1.txtCallStatusID.value = document.Form1.lstStatus.value; document.Form1.lstPageNum.value = "1"; post(); }
        function cmdKey(intLevel) {
            var f = document.Form1;
            f.txtKey1ID.value = f.lstKey1.value;
            f.txtKey2ID.value = intLevel >= 2 ? f.lstKey2.value : "0";
            f.txtKey3ID.value = intLevel >= 3 ? f.lstKey3.value : "0";
            f.lstPageNum.value = "1";
            post();
        }
        function cmdUnlockCall(strCallID) { document.Form1.txtUnlockCallID.value = strCallID; post(); }
        function cmdMarkAsRead(strCallID) { document.Form1.txtMarkAsRead.value = strCallID; post(); }
        // The row's button: the calls like it (same day, subject and requester) become dead (status 6).
        function cmdGotoCall(strCallID, strMode) { if (strMode == "12") document.Form1.hdnBulkDead.value = strCallID; }
        function cmdBulkClose(strCallID) { document.Form1.hdnBulkClose.value = strCallID; post(); }

        var gSelectedRow = null;
        function cmdRecordClick(row, strCallID) {
            if (gSelectedRow) gSelectedRow.className = gSelectedRow.className.replace(" selected", "");
            row.className += " selected"; gSelectedRow = row;
        }
        function cmdRecordDblClick(row, strCallID) { window.open("manage_call_rich.aspx?callid=" + strCallID, "_blank"); }
        function goContext(row, strCallID) { cmdRecordClick(row, strCallID); }

        function init() {
            var f = document.Form1, q = f.txtQueueID.value;
            // The category filters, from the queue's key sets.
            if (f.lstKey1 && q != "0") {
                fillSelectValue(f.lstKey1, "HDKeys.asmx/Keys", { intKeyLevel: 1, intParent1ID: 0, intParent2ID: 0, intQueueID: q }, "keydata", f.txtKey1ID.value);
                if (f.txtKey1ID.value != "0") fillSelectValue(f.lstKey2, "HDKeys.asmx/Keys", { intKeyLevel: 2, intParent1ID: f.txtKey1ID.value, intParent2ID: 0, intQueueID: q }, "keydata", f.txtKey2ID.value);
                if (f.txtKey2ID.value != "0") fillSelectValue(f.lstKey3, "HDKeys.asmx/Keys", { intKeyLevel: 3, intParent1ID: f.txtKey1ID.value, intParent2ID: f.txtKey2ID.value, intQueueID: q }, "keydata", f.txtKey3ID.value);
            }
            // What a bulk dead/close did.
            var msg = "";
            if (f.hdnBulkDead.value != "" && isNaN(f.hdnBulkDead.value)) msg = f.hdnBulkDead.value;
            if (f.hdnBulkClose.value != "" && isNaN(f.hdnBulkClose.value)) msg = f.hdnBulkClose.value;
            f.hdnBulkDead.value = ""; f.hdnBulkClose.value = "";
            if (msg != "") { var d = document.getElementById("divMessage"); d.innerHTML = msg; d.style.display = ""; }
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="txtQueueID" runat="server" />
        <input type="hidden" id="txtGroupID" runat="server" />
        <input type="hidden" id="txtUserID" runat="server" />
        <input type="hidden" id="txtKey1ID" runat="server" />
        <input type="hidden" id="txtKey2ID" runat="server" />
        <input type="hidden" id="txtKey3ID" runat="server" />
        <input type="hidden" id="txtCallStatusID" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="hdnCustomMode" runat="server" />
        <input type="hidden" id="txtUnlockCallID" runat="server" />
        <input type="hidden" id="txtMarkAsRead" runat="server" />
        <input type="hidden" id="hdnBulkDead" runat="server" />
        <input type="hidden" id="hdnBulkClose" runat="server" />
        <input type="hidden" id="hdnReqContactEmail" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" />
        <input type="hidden" id="hdnEnableDead" runat="server" />

        <div id="divMessage" class="statusbar" style="display:none"></div>
        <div class="toolbar">
            <a href="javascript:window.open('manage_call_rich.aspx', '_blank');">New call</a>
            <select id="lstKey1" runat="server" onchange="cmdKey(1);"><option value="0">{ Category }</option></select>
            <select id="lstKey2" runat="server" onchange="cmdKey(2);"><option value="0">{ Sub-Category }</option></select>
            <select id="lstKey3" runat="server" onchange="cmdKey(3);"><option value="0">{ Item }</option></select>
            <div id="divStatus" runat="server" style="display:inline-block">Status <select id="lstStatus" runat="server" onchange="cmdStatus();"></select></div>
            <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="cmdPage(-1);" />
            <select id="lstPageNum" runat="server" onchange="post();"></select>
            <input type="button" id="btnNext" runat="server" value="&gt;" onclick="cmdPage(1);" />
            Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
            (<asp:Label ID="lblNumRecords" runat="server" /> records)
        </div>

        <div id="divCustomColumn" runat="server"><a href="javascript:window.open('customise_columns.aspx?recordtypeid=1', '_blank');">Columns</a></div>
        <asp:GridView ID="gvCalls" runat="server" EnableViewState="false" AutoGenerateColumns="false" OnRowDataBound="CheckCall" CssClass="grid" GridLines="None" CellPadding="3">
            <HeaderStyle CssClass="gridheader" />
            <Columns>
                <asp:TemplateField><ItemTemplate><a href="javascript:cmdMarkAsRead('<%# Eval("CallID") %>');" title="Mark as read">&#10003;</a> <a href="javascript:cmdBulkClose('<%# Eval("CallID") %>');" title="Close it and its duplicates">&#10007;</a></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgLocked" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgEmailUpdate" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgChildCalls" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgLinkCalls" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgActions" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgAttachment" runat="server" /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
        <asp:Literal ID="ltSysMsg" runat="server" />
    </form>
</body>
</html>
