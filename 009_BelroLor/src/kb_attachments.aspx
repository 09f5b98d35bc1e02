<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="kb_attachments.aspx.vb" Inherits="BelroLor.kb_attachments" %>
<%-- A knowledge base article's attachments (?articleid; ?pagemode=1 read only, 0 with Delete, which posts back
     hdnSeqNum). A double-click opens the file (kb_getattachment.aspx). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Attachments</title>
    <script type="text/javascript">
        var gRow = null;
        function cmdRecordClick(objRow) {
            if (gRow) gRow.className = "";
            gRow = objRow; objRow.className = "selected";
        }
        function cmdRecordDblClick(objRow) {
            var a = objRow.getElementsByTagName("a");
            if (a.length > 0) window.open(a[0].href, "_blank");
        }
        function cmdDelAttachment(intArticleID, intSeqNum) {
            if (!confirm("Delete this attachment?")) return;
            document.Form1.hdnSeqNum.value = intSeqNum;
            document.Form1.submit();
        }
    </script>
</head>
<body id="pgBody" runat="server">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnPageMode" runat="server" />
        <input type="hidden" id="hdnArticleID" runat="server" />
        <input type="hidden" id="hdnSeqNum" runat="server" value="0" />
        <asp:DataGrid ID="dgAttachments" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckAttachment">
            <Columns>
                <asp:TemplateColumn HeaderText="File">
                    <ItemTemplate><a href='kb_getattachment.aspx?articleid=<%# Eval("ArticleID") %>&amp;seqnum=<%# Eval("SeqNum") %>&amp;siteid=<%# Eval("SiteID") %>' target="_blank"><%# Server.HtmlEncode(Eval("FileName").ToString()) %></a></ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="FileSize" HeaderText="Size" />
                <asp:TemplateColumn HeaderText="Added"><ItemTemplate><asp:Label ID="dateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><input type="button" id="btnDelete" runat="server" class="btn" value="Delete" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Literal ID="ltAttachmentList" runat="server" />
    </form>
</body>
</html>
