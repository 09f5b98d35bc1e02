<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="kb_AttachmentMgr.aspx.vb" Inherits="BelroLor.kb_AttachmentMgr" %>
<%-- Attach files to a knowledge base article (?articleid): the chosen file is posted back and stored in
     tbl_kbarticlesattach under the article's next SeqNum; the article's attachments (kb_attachments.aspx) are listed below. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Article Attachments</title>
    <script type="text/javascript">
        function cmdUpload() {
            if (document.Form1.txtFilename.value == "") return false;
            return true;
        }
        function init() {
            document.getElementById("ifmList").src = "kb_attachments.aspx?pagemode=0&articleid=" + document.Form1.hdnArticleID.value;
            try { if (window.opener && window.opener.cmdRefreshAttachments) window.opener.cmdRefreshAttachments(); } catch (e) { }
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server" enctype="multipart/form-data">
        <input type="hidden" id="hdnArticleID" runat="server" />
        <p>
            <input type="file" id="txtFilename" name="txtFilename" runat="server" />
            <input type="submit" id="btnUpload" class="btn" value="Upload" onclick="return cmdUpload();" />
            <input type="button" class="btn" value="Close" onclick="window.close();" />
        </p>
        <iframe id="ifmList" name="ifmList" class="mainframe" src="about:blank" style="width: 100%; height: 250px"></iframe>
    </form>
</body>
</html>
