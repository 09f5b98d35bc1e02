<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="RecordsKnown.aspx.vb" Inherits="BelroLor.RecordsKnown" EnableEventValidation="false" %>
<%-- Known records like this one (?sourcerecordid&sourcerecordtypeid&queueid&key1..3&producttypeid&productid&impactid
     &serviceareaid&symptomcodeid&causecodeid): calls / problems / change requests of the queue with the same category
     and classification (a queue and a first-level category are needed). Link ties a found record to the source record
     (tbl_RecordLinks, both ways). Search posts the form; the category lists are refilled from HDKeys.asmx. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Known records</title>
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
        function cmdRecordClick(row, strID, strTypeID) { }
        function cmdRecordDblClick(row, strID, strTypeID) {
            var strUrl = { 1: "manage_call_rich.aspx?callid=", 4: "manage_problem_rich.aspx?problemid=", 8: "manage_changerequest_rich.aspx?changerequestid=" }[strTypeID];
            if (strUrl) window.open(strUrl + strID, "_blank");
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnSourceRecordID" runat="server" />
        <input type="hidden" id="hdnSourceRecordTypeID" runat="server" />
        <table>
            <tr><td>Queue</td><td><select id="lstQueue" runat="server" onchange="cmdQueueChange();"></select></td></tr>
            <tr><td>Category</td><td><select id="lstKey1" runat="server" onchange="cmdKeyChange(1);"></select>
                <select id="lstKey2" runat="server" onchange="cmdKeyChange(2);"></select>
                <select id="lstKey3" runat="server"></select></td></tr>
            <tr><td>Product type</td><td><asp:ListBox ID="lstProductType" runat="server" Rows="1" /></td></tr>
            <tr><td>Product</td><td><asp:ListBox ID="lstProduct" runat="server" Rows="1" /></td></tr>
            <tr><td>Impact</td><td><asp:ListBox ID="lstImpact" runat="server" Rows="1" /></td></tr>
            <tr><td>Service area</td><td><asp:ListBox ID="lstServiceArea" runat="server" Rows="1" /></td></tr>
            <tr><td>Symptom code</td><td><asp:ListBox ID="lstSymptomCode" runat="server" Rows="1" /></td></tr>
            <tr><td>Cause code</td><td><asp:ListBox ID="lstCauseCode" runat="server" Rows="1" /></td></tr>
            <tr><td>Search</td><td><input type="checkbox" id="cboxCalls" runat="server" /> Calls
                <input type="checkbox" id="cboxProblems" runat="server" /> Problems
                <input type="checkbox" id="cboxChangeRequests" runat="server" /> Change requests
                - first <select id="lstTop" runat="server"><option value="10">10</option><option value="25">25</option><option value="50">50</option><option value="100">100</option></select></td></tr>
        </table>
        <input type="button" value="Search" onclick="document.Form1.submit();" />
        <span id="spanResultsHeader" runat="server"><asp:Literal ID="ltTotalRecords" runat="server" /> found</span>
        <asp:DataGrid ID="dgSearchResults" runat="server" EnableViewState="false" AutoGenerateColumns="false" OnItemDataBound="CheckRecord" CssClass="grid" GridLines="None" CellPadding="2">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><img id="imgRecordIcon" runat="server" alt="" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="RecordID" HeaderText="Number" />
                <asp:TemplateColumn HeaderText="Subject"><ItemTemplate><%# Server.HtmlEncode(ShortText("" & DataBinder.Eval(Container.DataItem, "Subject"), 80)) %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="Status" HeaderText="Status" />
                <asp:TemplateColumn><ItemTemplate><asp:Button ID="btnCreateLink" runat="server" Text="Link" OnClick="btnCreateLink_Click" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Literal ID="ltSystemMsg" runat="server" />
    </form>
</body>
</html>
