<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CorrespondenceAttachmentMgr.aspx.vb" Inherits="BelroLor.CorrespondenceAttachmentMgr" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>
<%-- The attachments of a CRM correspondence being written (?CorrespondenceID&TemplateID&UpdateGuid, opened from
     ManageCorrespondence): Upload posts the chosen file, kept under the mail's UpdateGuid (a template's under its
     ID); the files so far are listed in CorrespondenceAttachments (AttachmentsFrame). Close hands their names
     to the opener. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Attachments</title>
    <script type="text/javascript">
        function cmdUpload() {
            if (document.getElementById("txtFilename").value == "") { alert("Choose a file."); return; }
            document.Form1.submit();
        }
        function cmdClose() {
            try { window.opener.document.getElementById("lblAttachments").value = frames["AttachmentsFrame"].getFileNames(); } catch (err) { }
            window.close();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server" enctype="multipart/form-data">
        <input type="hidden" id="hdnCorrespondenceID" runat="server" />
        <input type="hidden" id="hdnUpdateGuid" runat="server" />
        <input type="hidden" id="hdnTemplateID" runat="server" />
        <div class="panel">
            <p class="headingText">Attachments</p>
            <input type="file" id="txtFilename" runat="server" />
            <input type="button" class="btn btn-primary" value="Upload" onclick="cmdUpload();" />
            <input type="button" class="btn" value="Close" onclick="cmdClose();" />
            <bl:HtmlIframe runat="server" id="AttachmentsFrame" name="AttachmentsFrame" width="100%" height="200" />
            <bl:HtmlIframe runat="server" id="DocumentLibraryFrame" src="about:blank" style="display:none" />
        </div>
    </form>
</body>
</html>
