<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="velverex_action_log.aspx.vb" Inherits="BelroLor.velverex_action_log" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Call history</title>
    <script type="text/javascript">
        // The history (audit rows) of the calls of a CRM contact or organisation. A click picks a row
        // (hdnCallID, hdnActionCount, hdnLinkID); "mark as" posts hdnMarkAs: 1-7 flag, 8 clear flag,
        // 9 unread, 16 read, 10 send the e-mail again (SendMail), 14 for review. Filters, paging (txtDir) and
        // sort (txtOrderByID) post the form back.
        var objRow = null;
        function cmdSubmit() {
            var f = document.Form1;
            f.txtQueueID.value = f.lstQueue.value;
            f.txtCallStatusID.value = f.lstStatus.value;
            f.txtActionID.value = f.lstCallActions.value;
            f.submit();
        }
        function cmdPage(intDir) { document.Form1.txtDir.value = intDir; cmdSubmit(); }
        function cmdSort(intOrderBy) { document.Form1.txtOrderByID.value = intOrderBy; cmdSubmit(); }
        function cmdRecordClick(o, intCallID, intActionCount, intLinkID) {
            if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff";
            var f = document.Form1;
            f.hdnCallID.value = intCallID; f.hdnActionCount.value = intActionCount; f.hdnLinkID.value = intLinkID;
        }
        function cmdRecordDblClick(o, intCallID, intActionCount, intLinkID) { window.open("manage_call_rich.aspx?callid=" + intCallID, "_blank"); }
        // Right-click: velverex_action_log_context.aspx as a menu at the pointer; its items call cmdContextMenu(n).
        function goContext(o, intCallID, intActionCount, intLinkID) {
            cmdRecordClick(o, intCallID, intActionCount, intLinkID);
            var e = window.event, m = document.getElementById("ifContext");
            m.style.left = (e ? e.pageX : 0) + "px"; m.style.top = (e ? e.pageY : 0) + "px";
            m.src = "velverex_action_log_context.aspx"; m.style.display = "block";
        }
        function cmdContextMenu(n) {
            var f = document.Form1;
            document.getElementById("ifContext").style.display = "none";
            if (n == 0) cmdRecordDblClick(null, f.hdnCallID.value); else cmdMarkAs(n);
        }
        document.onclick = function () { var m = document.getElementById("ifContext"); if (m) m.style.display = "none"; };
        function cmdMarkAs(intMarkAs) {
            var f = document.Form1;
            if (f.hdnActionCount.value == "") { alert("Please select a row."); return; }
            f.hdnMarkAs.value = intMarkAs;
            cmdSubmit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnCallID" runat="server" />
        <input type="hidden" id="hdnActionCount" runat="server" />
        <input type="hidden" id="hdnLinkID" runat="server" />
        <input type="hidden" id="hdnMarkAs" runat="server" />
        <input type="hidden" id="txtCompanyIDGUID" runat="server" />
        <input type="hidden" id="txtContactIDGUID" runat="server" />
        <input type="hidden" id="txtQueueID" runat="server" />
        <input type="hidden" id="txtKey1ID" runat="server" />
        <input type="hidden" id="txtKey2ID" runat="server" />
        <input type="hidden" id="txtKey3ID" runat="server" />
        <input type="hidden" id="txtCallStatusID" runat="server" />
        <input type="hidden" id="txtActionID" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtUnlockCallID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" />
        <p>
            <select id="lstQueue" runat="server" onchange="cmdSubmit();"></select>
            <select id="lstStatus" runat="server" onchange="cmdSubmit();"></select>
            <select id="lstCallActions" runat="server" onchange="cmdSubmit();"></select>
            <input type="button" value="Flag" onclick="cmdMarkAs(1);" />
            <input type="button" value="Clear flag" onclick="cmdMarkAs(8);" />
            <input type="button" value="Unread" onclick="cmdMarkAs(9);" />
            <input type="button" value="Read" onclick="cmdMarkAs(16);" />
            <input type="button" value="Send again" onclick="cmdMarkAs(10);" />
            <input type="button" value="For review" onclick="cmdMarkAs(14);" />
        </p>
        <table><tr id="trPager" runat="server"><td>
            <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="cmdPage(-1);" />
            Page <input type="text" id="txtPageNum" runat="server" size="3" /> of <asp:Label ID="lblNumPages" runat="server" />
            <input type="button" id="btnNext" runat="server" value="&gt;" onclick="cmdPage(1);" />
            (<asp:Label ID="lblNumRecords" runat="server" /> entries; page <asp:Label ID="lblPageNum" runat="server" />)
        </td></tr></table>
        <asp:DataGrid ID="dgCalls" runat="server" AutoGenerateColumns="false" GridLines="None" OnItemDataBound="CheckActionLog">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgEmailUpdate" runat="server" ImageUrl="images/spacer.gif" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgAttachment" runat="server" ImageUrl="images/spacer.gif" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgFlag" runat="server" ImageUrl="images/spacer.gif" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgForReview" runat="server" ImageUrl="images/spacer.gif" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="CallID" />
                <asp:TemplateColumn HeaderText="Date"><ItemTemplate><asp:Label ID="lblActionDate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="Subject" HeaderText="Subject" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblDetails" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Literal ID="ltSysMsg" runat="server" />
        <iframe id="ifContext" style="display:none; position:absolute; width:130px; height:130px; border:1px solid #999; background:#fff;"></iframe>
    </form>
</body>
</html>
