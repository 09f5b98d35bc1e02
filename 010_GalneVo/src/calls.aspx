<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="calls.aspx.vb" Inherits="GalneVo.calls" %>
<!DOCTYPE html>
<html>
<head>
    <title>Calls</title>
    <script type="text/javascript">
        function cmdSort(n) { document.getElementById('txtOrderByID').value = n; post(); }
        function post() { document.forms[0].submit(); }
        function cmdStatus(sel) { document.getElementById('txtCallStatusID').value = sel.value; document.getElementById('txtPageNum').value = '1'; post(); }
        function cmdPage(dir) { document.getElementById('txtDir').value = dir; post(); }
        function cmdRecordClick(row, id) { if (parent && parent.cmdShowCall) parent.cmdShowCall(id); }
        function cmdRecordDblClick(row, id) { window.open('ReadingPane.aspx?callid=' + id, 'call' + id, 'width=800,height=600,resizable=yes,scrollbars=yes'); }
        function cmdUpdateCall(id, subject) {
            if (document.getElementById('txtEmailClient').value == '1') { location.href = 'mailto:' + document.getElementById('txtEmailClientTo').value + '?subject=' + encodeURIComponent('RE: ' + subject); return; }
            window.open('SendEmail.aspx?callid=' + id, 'sendemail', 'width=800,height=600,resizable=yes');
        }
    </script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <input type="hidden" id="txtEmailClient" runat="server" />
        <input type="hidden" id="txtEmailClientTo" runat="server" />
        <input type="hidden" id="txtEmailClientSubject" runat="server" />
        <input type="hidden" id="txtCallStatusID" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtUnlockCallID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" />
        <input type="hidden" id="hdnFilter1" runat="server" />
        <input type="hidden" id="hdnFilter2" runat="server" />
        <input type="hidden" id="hdnFilter3" runat="server" />
        <input type="hidden" id="hdnFilter4" runat="server" />
        <input type="hidden" id="hdnFilter5" runat="server" />
        <table id="tblHeader" runat="server">
            <tr>
                <td><div id="divStatus" runat="server">Status <select id="lstStatus" runat="server" onchange="cmdStatus(this);"></select></div></td>
                <td>
                    <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="cmdPage(-1);" />
                    Page <input type="text" id="txtPageNum" runat="server" size="3" />
                    <input type="button" id="btnNext" runat="server" value="&gt;" onclick="cmdPage(1);" />
                    (<asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />, <asp:Label ID="lblNumRecords" runat="server" /> records)
                </td>
            </tr>
        </table>
        <asp:DataGrid ID="dgCalls" runat="server" AutoGenerateColumns="False" OnItemDataBound="CheckCall" CellPadding="3">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgAttachment" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Subject"><ItemTemplate><asp:Label ID="callDesc" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="CallID" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="callStatus" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn Visible="False" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="alert" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn Visible="False" />
                <asp:TemplateColumn Visible="False" />
                <asp:TemplateColumn Visible="False" />
                <asp:TemplateColumn Visible="False" />
                <asp:TemplateColumn Visible="False" />
                <asp:TemplateColumn Visible="False" />
                <asp:TemplateColumn Visible="False" />
                <asp:TemplateColumn Visible="False" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="dateEntered" runat="server" /> <a id="aLogCall" runat="server">Reply</a></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Literal ID="ltSysMsg" runat="server" />
    </form>
</body>
</html>
