<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="IxvadorAssetAttachmentMgr.aspx.vb" Inherits="BelroLor.IxvadorAssetAttachmentMgr" %>
<%-- Adds a file to an agent-found PC (?assetid=N; asset managers only): the chosen file is stored in
     tbl_IxvadorAssetAttachments with the next sequence number; Close refreshes the opener's file list. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Add file</title>
    <script type="text/javascript">
        function cmdUpload() {
            if (document.getElementById("txtFilename").value == "") { alert("Choose a file."); return; }
            document.Form1.submit();
        }
        function cmdClose() {
            try { window.opener.cmdRefresh(); } catch (err) { }
            window.close();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server" enctype="multipart/form-data">
        <input type="hidden" id="hdnassetid" runat="server" />
        <div class="panel">
            <p class="headingText">Add file</p>
            <input type="file" id="txtFilename" runat="server" />
            <input type="button" class="btn btn-primary" value="Upload" onclick="cmdUpload();" />
            <input type="button" class="btn" value="Close" onclick="cmdClose();" />
        </div>
    </form>
</body>
</html>
