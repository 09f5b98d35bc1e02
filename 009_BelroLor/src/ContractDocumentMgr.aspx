<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ContractDocumentMgr.aspx.vb" Inherits="BelroLor.ContractDocumentMgr" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Upload a contract document</title>
    <script type="text/javascript">
        // Every postback stores the chosen file with the contract (hdnRecordID); the page then reloads the list.
        function CmdUpload() {
            if (document.Form1.txtFilename.value == "") { alert("Please choose a file."); return; }
            document.Form1.submit();
        }
        function CmdReloadList() {
            try { if (window.opener && !window.opener.closed) window.opener.location.reload(); } catch (e) { }
            window.close();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server" enctype="multipart/form-data">
        <input type="hidden" id="hdnRecordID" runat="server" value="0" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" value="0" />
        <input type="file" id="txtFilename" runat="server" />
        <input type="button" value="Upload" onclick="CmdUpload();" />
    </form>
</body>
</html>
