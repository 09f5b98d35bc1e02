<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="attachmentmgr.aspx.vb" Inherits="BelroLor.AttachmentMgr" %>
<%-- Attach files to a record or to the update being written (?recordid&recordtypeid&attactioncount&updateguid):
     the chosen files are posted to api/versaUploadAttachment/FileUploadService/{token} with the record's
     RecordTypeID, RecordID, ActionCount and UpdateGUID; they wait under the update's GUID until the update is
     saved (attachments.aspx lists them). --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Attachments</title>
    <script type="text/javascript">
        var AuthToken = "<%= AuthToken %>";

        function cmdUpload() {
            var f = document.Form1, files = document.getElementById("fileUpload").files;
            if (files.length == 0) return;
            var data = new FormData();
            for (var i = 0; i < files.length; i++) {
                if (files[i].size > parseInt(f.hdnMaxFileSize.value, 10)) { alert(files[i].name + " is too large."); return; }
                data.append("file" + i, files[i], files[i].name);
            }
            data.append("RecordTypeID", f.hdnrecordtypeid.value);
            data.append("RecordID", f.hdnrecordid.value);
            data.append("ActionCount", f.hdnattactioncount.value);
            data.append("UpdateGUID", f.hdnupdateguid.value);
            data.append("TemplateID", "0");
            var req = new XMLHttpRequest();
            req.open("POST", "api/versaUploadAttachment/FileUploadService/" + encodeURIComponent(AuthToken), true);
            req.onreadystatechange = function () {
                if (req.readyState != 4) return;
                var msg = req.responseText;
                try { msg = JSON.parse(req.responseText).join("<br />"); } catch (e) { }
                document.getElementById("divResult").innerHTML = msg;
                document.getElementById("ifmList").src = document.getElementById("ifmList").src;
                try { if (window.opener && window.opener.document.getElementById("AttachmentsFrame")) window.opener.document.getElementById("AttachmentsFrame").src = document.getElementById("ifmList").src; } catch (e) { }
            };
            req.send(data);
        }

        function init() {
            var f = document.Form1;
            document.getElementById("ifmList").src = "attachments.aspx?pagemode=1&recordid=" + f.hdnrecordid.value + "&recordtypeid=" + f.hdnrecordtypeid.value + "&actioncount=" + f.hdnattactioncount.value + "&updateguid=" + f.hdnupdateguid.value;
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnrecordid" runat="server" />
        <input type="hidden" id="hdnrecordtypeid" runat="server" />
        <input type="hidden" id="hdnattactioncount" runat="server" />
        <input type="hidden" id="hdnupdateguid" runat="server" />
        <input type="hidden" id="hdnMaxFileSize" runat="server" />
        <table class="tabs"><tr><td id="tab1_2" runat="server"><asp:Label ID="lblTab2Title" runat="server" /> attachments</td></tr></table>
        <div>
            <input type="file" id="fileUpload" multiple="multiple" />
            <input type="button" value="Upload" onclick="cmdUpload();" />
        </div>
        <div id="divResult"></div>
        <iframe id="ifmList" style="width:100%;height:200px;border:0" src="about:blank"></iframe>
    </form>
</body>
</html>
