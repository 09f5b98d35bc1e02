<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="IxvadorAssetAttachments.aspx.vb" Inherits="BelroLor.IxvadorAssetAttachments" %>
<%-- The files of an agent-found PC (?assetid=N; ?pagemode=1 hides the manage bar): Add file opens
     IxvadorAssetAttachmentMgr.aspx, Delete (asset managers) posts hdnDelete=1 with the file's seqnum and assetid. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - PC files</title>
    <script type="text/javascript">
        var gRow = null;
        function cmdRecordClick(row) { if (gRow) gRow.className = ""; gRow = row; row.className = "selected"; }
        function cmdRecordDblClick(row) { }
        function cmdDelAttachment(strSeqNum) {
            if (!confirm("Delete this file?")) return;
            document.getElementById("hdnDelete").value = "1";
            document.Form1.seqnum.value = strSeqNum;
            document.Form1.submit();
        }
        function cmdAddAttachment() { window.open("IxvadorAssetAttachmentMgr.aspx?assetid=" + document.getElementById("assetid").value, "_blank", "width=500,height=200"); }
        function cmdRefresh() { document.Form1.seqnum.value = "0"; document.Form1.submit(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnPageMode" runat="server" />
        <input type="hidden" id="hdnDelete" runat="server" value="0" />
        <input type="hidden" id="assetid" runat="server" />
        <input type="hidden" name="seqnum" value="0" />
        <div id="divManageAttachments" runat="server">
            <div id="divAddAttachment" runat="server"><input type="button" class="btn" value="Add file" onclick="cmdAddAttachment();" /></div>
            <div id="divAddAttachmentSpacer" runat="server">&nbsp;</div>
            <input type="button" class="btn" value="Refresh" onclick="cmdRefresh();" />
        </div>
        <div id="divAttachmentSpacer" runat="server">&nbsp;</div>
        <asp:DataGrid ID="dgAttachments" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckAttachment">
            <Columns>
                <asp:TemplateColumn HeaderText="Added"><ItemTemplate><asp:Label ID="dateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="File"><ItemTemplate><%# Server.HtmlEncode("" & Eval("FileName")) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Size"><ItemTemplate><%# Eval("FileSize") %> bytes</ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="SeqNum" HeaderText="No." />
                <asp:TemplateColumn><ItemTemplate><input type="button" id="btnDelete" runat="server" class="btn" value="Delete" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
