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
        // Right-click on a document: dtPickerContract_DocumentMgr.aspx as a menu at the pointer; its items call
        // cmdContextMenu(n): 1 open, 2 upload, 3 delete.
        var gRow = null;
        function goContext(e, row) {
            gRow = row;
            var m = document.getElementById("ifContext");
            m.style.left = e.pageX + "px"; m.style.top = e.pageY + "px";
            m.src = "dtPickerContract_DocumentMgr.aspx"; m.style.display = "block";
            return false;
        }
        function cmdContextMenu(n) {
            document.getElementById("ifContext").style.display = "none";
            var a = gRow.getElementsByTagName("a");
            if (n == 1) window.open(a[0].href, "_blank");
            else if (n == 2) CmdUpload();
            else if (n == 3) CmdDelete(parseInt(a[a.length - 1].href.match(/CmdDelete\((\d+)\)/)[1], 10));
        }
        window.onload = function () {
            var g = document.getElementById("gvDocuments");
            for (var i = 1; g && i < g.rows.length; i++) g.rows[i].oncontextmenu = function (e) { return goContext(e || window.event, this); };
        };
        document.onclick = function () { document.getElementById("ifContext").style.display = "none"; };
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
        <iframe id="ifContext" style="display:none; position:absolute; width:110px; height:70px; border:1px solid #999; background:#fff;"></iframe>
    </form>
</body>
</html>
