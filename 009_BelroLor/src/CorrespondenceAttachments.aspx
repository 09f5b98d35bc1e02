<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CorrespondenceAttachments.aspx.vb" Inherits="BelroLor.CorrespondenceAttachments" %>
<%-- The files of a CRM correspondence being written (?UpdateGuid) or of a template (?TemplateID; with ?pagemode=3
     the template's files are first copied to the mail's UpdateGuid); each opens through getcrmattachment, Delete
     posts its sequence number (hdnSeqNum). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Attachments</title>
    <script type="text/javascript">
        function cmdDelAttachment(strUpdateGuid, intSeqNum, strFileName, intTemplateID) {
            if (!confirm("Remove " + strFileName + "?")) return;
            document.Form1.hdnSeqNum.value = intSeqNum;
            document.Form1.submit();
        }
        // The names listed, for the mail's attachment line.
        function getFileNames() {
            var a = document.getElementsByName("attName"), s = [];
            for (var i = 0; i < a.length; i++) s.push(a[i].textContent);
            return s.join("; ");
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnCorrespondenceID" runat="server" />
        <input type="hidden" id="hdnUpdateGuid" runat="server" />
        <input type="hidden" id="hdnSeqNum" runat="server" />
        <input type="hidden" id="hdnPageMode" runat="server" />
        <input type="hidden" id="hdnTemplateID" runat="server" />
        <asp:DataGrid ID="dgAttachments" runat="server" AutoGenerateColumns="false" CssClass="table" ShowHeader="false" OnItemDataBound="CheckAttachment">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><a id="hypAttach" runat="server" target="_blank"><span name="attName"><%# Server.HtmlEncode("" & Eval("FileName")) %></span></a></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Eval("FileSize") %> bytes</ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><input type="button" id="btnDelete" runat="server" class="btn" value="Delete" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Literal ID="ltAttachmentList" runat="server" />
    </form>
</body>
</html>
