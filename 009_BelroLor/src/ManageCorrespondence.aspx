<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ManageCorrespondence.aspx.vb" Inherits="BelroLor.ManageCorrespondence" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# strPageTitle %></title>
    <script type="text/javascript">
        // Every postback saves: the body is copied from the editor into txtHTMLDocument first.
        // To/Cc/Bcc are semicolon lists of e-mail addresses ("Name [groupid]" for a distribution group).
        function CmdSave(intMode) {
            var f = document.editor;
            if (f.hdnReadonly.value == "1") return;
            f.hdnTo.value = document.getElementById("edtTo").value;
            f.hdnCc.value = document.getElementById("edtCc").value;
            f.hdnBcc.value = document.getElementById("edtBcc").value;
            if (f.hdnTemplateID.value == "") {
                if (f.selType.selectedIndex < 1) { alert("Please select a type."); return; }
                if (f.hdnTo.value == "") { alert("Please enter a recipient."); return; }
            } else if (f.txtTemplateName.value == "") { alert("Please enter a template name."); return; }
            f.txtHTMLDocument.value = document.getElementById("edtBody").value;
            f.hdnSave.value = intMode;
            f.submit();
        }
        function CmdClose() { window.close(); }
        function CmdAddress(strField) { document.getElementById("edt" + strField).focus(); }
        // Attachments are kept under the mail's (or template's) hdnUpdateGuid until it is saved.
        function CmdAttachments() {
            var f = document.editor;
            if (f.hdnReadonly.value == "1") return;
            window.open("CorrespondenceAttachmentMgr.aspx?CorrespondenceID=" + f.hdnCorrespondenceID.value + "&TemplateID=" + f.hdnTemplateID.value + "&UpdateGuid=" + f.hdnUpdateGuid.value, "_blank", "width=600,height=400");
        }
        function CmdTemplates() { window.open("CorrespondenceTemplateMain.aspx?dmode=1", "_blank", "width=700,height=500"); }
        // From CorrespondenceTemplateMain's Apply: the template's fields (o), and its files copied to this mail.
        function cmdApplyTemplate(intTemplateID, o) {
            var f = document.editor, pick = function (sel, v) { for (var i = 0; i < sel.options.length; i++) if (sel.options[i].value == v) sel.selectedIndex = i; };
            if (o.MailTo) document.getElementById("edtTo").value = o.MailTo;
            if (o.MailCc) document.getElementById("edtCc").value = o.MailCc;
            if (o.MailBcc) document.getElementById("edtBcc").value = o.MailBcc;
            if (o.Subject) f.txtSubject.value = o.Subject;
            if (o.Message) document.getElementById("edtBody").value = o.Message;
            if (o.CorrespondenceTypeID) pick(f.selType, o.CorrespondenceTypeID);
            if (o.CorrespondenceCategoryID) pick(f.selCategory, o.CorrespondenceCategoryID);
            if (o.NumAtts > 0) {
                var fr = document.createElement("iframe");
                fr.style.display = "none";
                fr.onload = function () { try { f.lblAttachments.value = fr.contentWindow.getFileNames(); } catch (err) { } };
                fr.src = "CorrespondenceAttachments.aspx?pagemode=3&TemplateID=" + intTemplateID + "&UpdateGuid=" + f.hdnUpdateGuid.value;
                document.body.appendChild(fr);
            }
        }
        window.onload = function () {
            var f = document.editor;
            document.getElementById("edtTo").value = f.hdnTo.value;
            document.getElementById("edtCc").value = f.hdnCc.value;
            document.getElementById("edtBcc").value = f.hdnBcc.value;
            document.getElementById("edtBody").value = f.txtHTMLDocument.value;
            if (f.hdnSysMsg.value != "") document.getElementById("divSysMsg").innerHTML = f.hdnSysMsg.value;
        };
    </script>
</head>
<body>
    <form id="editor" runat="server">
        <input type="hidden" id="hdnParentTypeID" runat="server" />
        <input type="hidden" id="hdnCorrespondenceID" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnUpdateGuid" runat="server" />
        <input type="hidden" id="hdnSave" runat="server" />
        <input type="hidden" id="hdnReadonly" runat="server" value="0" />
        <input type="hidden" id="hdnGroupOwnerIDList" runat="server" />
        <input type="hidden" id="hdnTemplateID" runat="server" />
        <input type="hidden" id="hdnSysMsg" runat="server" />
        <input type="hidden" id="hdnTo" runat="server" />
        <input type="hidden" id="hdnCc" runat="server" />
        <input type="hidden" id="hdnBcc" runat="server" />
        <input type="hidden" id="txtHTMLDocument" runat="server" />
        <asp:PlaceHolder ID="plc1" runat="server" />
        <h3><%# strPageTitle %></h3>
        <div id="divSysMsg"></div>
        <div id="divButtonSurvey" runat="server"></div>
        <table>
            <tr><td>Type</td><td><select id="selType" runat="server"></select></td>
                <td>Performed on</td><td><input type="text" id="txtPerformedOn" runat="server" /></td></tr>
            <tr><td>Category</td><td><select id="selCategory" runat="server"></select></td>
                <td>Time</td><td><select id="lstHours" runat="server"></select>:<select id="lstMins" runat="server"></select>:<select id="lstSec" runat="server"></select>
                    <img id="imgStartStopClock" runat="server" src="images/clock.gif" alt="" /></td></tr>
            <tr><td><button id="btnTo" runat="server" type="button" onclick="CmdAddress('To');">To</button></td><td colspan="3"><input type="text" id="edtTo" size="70" /></td></tr>
            <tr><td><button id="btnCc" runat="server" type="button" onclick="CmdAddress('Cc');">Cc</button></td><td colspan="3"><input type="text" id="edtCc" size="70" /></td></tr>
            <tr><td><button id="btnBcc" runat="server" type="button" onclick="CmdAddress('Bcc');">Bcc</button></td><td colspan="3"><input type="text" id="edtBcc" size="70" /></td></tr>
            <tr id="trTemplateName" runat="server"><td>Template name</td><td colspan="3"><input type="text" id="txtTemplateName" runat="server" size="70" /></td></tr>
            <tr><td>Subject</td><td colspan="3"><input type="text" id="txtSubject" runat="server" size="70" /></td></tr>
            <tr><td id="tdSpacer1" runat="server"><img id="imgAttachment" runat="server" src="images/attach.gif" alt="Attachments" onclick="CmdAttachments();" style="cursor:pointer" /><img id="imgAttachmentSpacer" runat="server" src="images/spacer.gif" alt="" /></td>
                <td colspan="3"><input type="text" id="lblAttachments" runat="server" readonly="readonly" size="70" /> <input type="button" value="Templates" onclick="CmdTemplates();" /></td></tr>
        </table>
        <textarea id="edtBody" rows="14" cols="80"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFrame" src="about:blank" style="display:none" />
    </form>
</body>
</html>
