<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ContractDocumentList.aspx.vb" Inherits="BelroLor.ContractDocumentList" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Contract documents</title>
    <script type="text/javascript">
        // A contract's documents (ManageContract's documents tab): "Upload" opens ContractDocumentMgr, a
        // document's link opens it (ContractDocumentView), "Delete" posts its SeqNum (hdnSeqNum).
        function CmdUpload() { window.open("ContractDocumentMgr.aspx?RecordID=" + document.form1.hdnRecordID.value, "_blank", "width=500,height=200"); }
        function CmdDelete(intSeqNum) {
            if (!confirm("Delete this document?")) return;
            document.form1.hdnSeqNum.value = intSeqNum;
            document.form1.submit();
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnSeqNum" runat="server" />
        <p><input type="button" value="Upload" onclick="CmdUpload();" /></p>
        <asp:GridView ID="gvDocuments" runat="server" AutoGenerateColumns="false" GridLines="None">
            <Columns>
                <asp:TemplateField HeaderText="Document"><ItemTemplate><a id="hypAttach" runat="server" target="_blank"><%# Eval("FileName") %></a></ItemTemplate></asp:TemplateField>
                <asp:BoundField DataField="FileSize" HeaderText="Size" />
                <asp:BoundField DataField="UploadedBy" HeaderText="Uploaded by" />
                <asp:TemplateField HeaderText="Date"><ItemTemplate><asp:Label ID="lblDateEntered" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><a href="javascript:CmdDelete(<%# Eval("SeqNum") %>)">Delete</a></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
    </form>
</body>
</html>
