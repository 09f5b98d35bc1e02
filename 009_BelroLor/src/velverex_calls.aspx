<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="velverex_calls.aspx.vb" Inherits="BelroLor.velverex_calls" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Calls</title>
    <script type="text/javascript">
        // The calls of a CRM contact or organisation: filters, paging (txtDir -1/+1), sort (txtOrderByID,
        // negative descending), unlock (txtUnlockCallID) and mark-as-read (txtMarkAsRead) post the form back.
        var objRow = null;
        function cmdSubmit() {
            var f = document.Form1;
            f.txtQueueID.value = f.lstQueue.value;
            f.txtCallStatusID.value = f.lstStatus.value;
            f.submit();
        }
        function cmdPage(intDir) { document.Form1.txtDir.value = intDir; cmdSubmit(); }
        function cmdSort(intOrderBy) { document.Form1.txtOrderByID.value = intOrderBy; cmdSubmit(); }
        function cmdUnlockCall(intCallID) { document.Form1.txtUnlockCallID.value = intCallID; cmdSubmit(); }
        function cmdMarkAsRead(intCallID) { document.Form1.txtMarkAsRead.value = intCallID; cmdSubmit(); }
        function cmdRecordClick(o, intCallID) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; }
        function cmdRecordDblClick(o, intCallID) { window.open("manage_call_rich.aspx?callid=" + intCallID, "_blank"); }
        // Right-click: VelveRex_calls_context.aspx as a menu at the pointer; its items call cmdContextMenu(n).
        var gCallID = 0;
        function goContext(o, intCallID) {
            cmdRecordClick(o, intCallID); gCallID = intCallID;
            var e = window.event, m = document.getElementById("ifContext");
            m.style.left = (e ? e.pageX : 0) + "px"; m.style.top = (e ? e.pageY : 0) + "px";
            m.src = "VelveRex_calls_context.aspx"; m.style.display = "block";
        }
        function cmdContextMenu(n) {
            document.getElementById("ifContext").style.display = "none";
            if (n == 1) cmdRecordDblClick(null, gCallID); else if (n == 2) cmdUnlockCall(gCallID); else if (n == 3) cmdMarkAsRead(gCallID);
        }
        document.onclick = function () { var m = document.getElementById("ifContext"); if (m) m.style.display = "none"; };
        function cmdMarkAsDead(intCallID) { cmdRecordDblClick(null, intCallID); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtCompanyIDGUID" runat="server" />
        <input type="hidden" id="txtContactIDGUID" runat="server" />
        <input type="hidden" id="txtQueueID" runat="server" />
        <input type="hidden" id="txtKey1ID" runat="server" />
        <input type="hidden" id="txtKey2ID" runat="server" />
        <input type="hidden" id="txtKey3ID" runat="server" />
        <input type="hidden" id="txtCallStatusID" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtUnlockCallID" runat="server" />
        <input type="hidden" id="txtMarkAsRead" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" />
        <p>
            <select id="lstQueue" runat="server" onchange="cmdSubmit();"></select>
            <select id="lstStatus" runat="server" onchange="cmdSubmit();"></select>
            <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="cmdPage(-1);" />
            Page <input type="text" id="txtPageNum" runat="server" size="3" /> of <asp:Label ID="lblNumPages" runat="server" />
            <input type="button" id="btnNext" runat="server" value="&gt;" onclick="cmdPage(1);" />
            (<asp:Label ID="lblNumRecords" runat="server" /> calls; page <asp:Label ID="lblPageNum" runat="server" />)
            <asp:Label ID="test" runat="server" />
        </p>
        <asp:DataGrid ID="dgCalls" runat="server" AutoGenerateColumns="false" GridLines="None" OnItemDataBound="CheckCall">
            <Columns>
                <asp:TemplateColumn><ItemTemplate>
                    <asp:Image ID="imgLocked" runat="server" ImageUrl="images/spacer.gif" />
                    <asp:Image ID="imgEmailUpdate" runat="server" ImageUrl="images/spacer.gif" />
                    <asp:Image ID="imgChildCalls" runat="server" ImageUrl="images/spacer.gif" />
                    <asp:Image ID="imgActions" runat="server" ImageUrl="images/spacer.gif" />
                    <asp:Image ID="imgAttachment" runat="server" ImageUrl="images/spacer.gif" />
                </ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="priority" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="CallID" HeaderText="ID" />
                <asp:TemplateColumn HeaderText="Subject"><ItemTemplate><asp:Label ID="callDesc" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Entered"><ItemTemplate><asp:Label ID="dateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Alert"><ItemTemplate><asp:Label ID="alert" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="RUsername" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="callStatus" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn />
                <asp:BoundColumn DataField="DueDate" />
                <asp:TemplateColumn><ItemTemplate><%# Eval("RFN") %> <%# Eval("RLN") %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Eval("CFN") %> <%# Eval("CLN") %></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="QueueID" />
                <asp:TemplateColumn />
                <asp:TemplateColumn />
                <asp:BoundColumn DataField="DateEntered" />
                <asp:TemplateColumn><ItemTemplate><asp:Button ID="btnDead" runat="server" UseSubmitBehavior="false" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Literal ID="ltSysMsg" runat="server" />
        <iframe id="ifContext" style="display:none; position:absolute; width:120px; height:70px; border:1px solid #999; background:#fff;"></iframe>
    </form>
</body>
</html>
