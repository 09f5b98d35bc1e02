<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="updaterich.aspx.vb" Inherits="BelroLor.updaterich" EnableEventValidation="false" ValidateRequest="false" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>
<%@ Register TagPrefix="uc" TagName="BillingModule" Src="BillingModule.ascx" %>
<%-- Add an update to a call (?callid=N; ?bulkids=a,b,c the same update to each; ?dmode=1 edits an update
     template): comments, reply, e-mail, phone/meeting note, confidential note, or resolve and close. Any
     postback is the submit; the text of the rich-text editor (absent here: a plain text area) goes in
     txtHTMLDocument, attachments are uploaded under updateguid (attachmentmgr.aspx in AttachmentsFrame). --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="LiteralTitle" runat="server" /></title>
    <script type="text/javascript" src="scripts/belrolor_calls.js"></script>
    <script type="text/javascript">
        var AuthToken = "<%= AuthToken %>";
        var gUserID = "<asp:Literal ID="HDUserID" runat="server" />";
        var gBillingPrompt = "<asp:Literal ID="ltBillingPrompt" runat="server" />";
        var gBillingPromptMsg = '<asp:Literal ID="ltBillingPromptMsg" runat="server" />';
        var gNotifyOnClose = "<asp:Literal ID="ltNotifyOnClose" runat="server" />";
        var gDependenciesMsg = '<asp:Literal ID="ltDependenciesMsg" runat="server" />';

        function isClosing() {
            var f = document.editor;
            return f.lstUpdateType.value == "3" || f.lstUpdateType.value == "10" || f.lstStatus.value == "3";
        }

        // Sends the update: checks what the code asks to be confirmed, then posts the form.
        function cmdSend() {
            var f = document.editor;
            if (f.hdnSaving.value == "1") return;
            f.txtHTMLDocument.value = document.getElementById("edtUpdate").value;
            if (isClosing()) {
                if (f.hdnEnforceClosureType.value == "1" && f.lstClosureType.value == "0") { alert("Select a closure type."); return; }
                if (f.hdnForceCommentsOnClose.value == "1" && f.txtHTMLDocument.value.replace(/\s/g, "") == "") { alert("Enter the resolution comments."); return; }
                if (gDependenciesMsg != "") {
                    if (f.hdnForceCallDependencies.value == "1") { alert(gDependenciesMsg); return; }
                    if (!confirm(gDependenciesMsg)) return;
                }
                if (gBillingPrompt == "1" && !confirm(gBillingPromptMsg)) return;
            }
            f.hdnSaving.value = "1";
            f.submit();
        }

        function cmdAttach() {
            var f = document.editor;
            document.getElementById("AttachmentsFrame").src = "attachments.aspx?pagemode=1&recordtypeid=1&recordid=" + f.hdnCallID.value + "&actioncount=0&updateguid=" + f.updateguid.value;
            window.open("attachmentmgr.aspx?recordtypeid=1&recordid=" + f.hdnCallID.value + "&attactioncount=0&updateguid=" + f.updateguid.value, "_blank", "width=600,height=400");
        }

        // Update types that send mail show the addresses.
        function cmdUpdateType() {
            var t = document.editor.lstUpdateType.value;
            var blnMail = (t == "2" || t == "3" || t == "4" || t == "5" || t == "10");
            document.getElementById("divMail").style.display = blnMail ? "" : "none";
            if (t == "3" || t == "10") document.editor.lstStatus.value = "3";
        }

        // Update templates (updatetemplatemain.aspx as chooser, or the one of the call's queue and categories):
        // updatetemplate.asmx fills the update and stages the template's attachments under updateguid.
        function cmdTemplates() { window.open("updatetemplatemain.aspx?dmode=1", "_blank", "width=700,height=500"); }
        function cmdApplyTemplate(intTemplateID) {
            var f = document.editor;
            getTemplate("updatetemplate.asmx/UpdateTemplate", { intTemplateID: intTemplateID, intRecordID: f.hdnCallID.value || 0, intRecordTypeID: 1, strUpdateGUID: f.updateguid.value }, function (v) {
                setField(f.lstUpdateType, v("UpdateTypeID")); setField(f.lstStatus, v("CallStatusID")); setField(f.lstClosureType, v("ClosureTypeID"));
                setField(f.txtTo, v("MailTo")); setField(f.txtCc, v("MailCc")); setField(f.txtBcc, v("MailBcc")); setField(f.txtSubject, v("Subject"));
                document.getElementById("edtUpdate").value = v("Body");
                var oSig = document.getElementById("rbSig" + ((parseInt(v("SignatureID"), 10) || 0) + 1)); if (oSig) oSig.checked = true;
                if (f.cboxAddToSolution) f.cboxAddToSolution.checked = v("CommentsToSolution") == "1";
                if (f.cboxCloseConfirmation) f.cboxCloseConfirmation.checked = v("ClosedConfirmation") == "1";
                document.getElementById("AttachmentsFrame").src = "attachments.aspx?pagemode=1&recordtypeid=1&recordid=" + f.hdnCallID.value + "&actioncount=0&updateguid=" + f.updateguid.value;
                cmdUpdateType();
            });
        }

        function init() {
            var f = document.editor;
            document.getElementById("edtUpdate").value = f.txtHTMLDocument.value;
            if (f.hdnAlertMsg.value != "") alert(f.hdnAlertMsg.value);
            cmdUpdateType();
            if (f.txtDisplayMode.value != "1" && f.hdnSaving.value != "1" && f.hdnUpdateTemplateID.value != "" && f.hdnUpdateTemplateID.value != "0") cmdApplyTemplate(f.hdnUpdateTemplateID.value);
        }
    </script>
</head>
<body onload="init();">
    <form id="editor" runat="server">
        <input type="hidden" id="hdnSaving" runat="server" />
        <input type="hidden" id="txtDisplayMode" runat="server" />
        <input type="hidden" id="txtResCloseEmail" runat="server" />
        <input type="hidden" id="hdnCallID" runat="server" />
        <input type="hidden" id="hdnCallPID" runat="server" />
        <input type="hidden" id="hdnNotifyParentCall" runat="server" />
        <input type="hidden" id="updateguid" runat="server" />
        <input type="hidden" id="txtTemplateID" runat="server" />
        <input type="hidden" id="hdnForceCallDependencies" runat="server" />
        <input type="hidden" id="hdnForceCommentsOnClose" runat="server" />
        <input type="hidden" id="hdnEnforceClosureType" runat="server" />
        <input type="hidden" id="hdnContactModule" runat="server" />
        <input type="hidden" id="hdnReqMode" runat="server" />
        <input type="hidden" id="hdnBulkCallIDs" runat="server" />
        <input type="hidden" id="hdnAlertMsg" runat="server" />
        <input type="hidden" id="hdnUpdateTemplateID" runat="server" />
        <input type="hidden" id="hdnMaxFileSize" runat="server" />
        <input type="hidden" id="txtHTMLDocument" runat="server" />

        <asp:PlaceHolder ID="plc1" runat="server" />
        <div class="toolbar">
            <div id="divButtonSend" runat="server" style="display:inline-block"><input type="button" id="btnSubmit" runat="server" value="Send" onclick="cmdSend();" /></div>
            <div id="divButtonCallWatchers" runat="server" style="display:inline-block"></div>
            <div id="divButtonSurvey" runat="server" style="display:inline-block"></div>
            <div id="divAttachmentSpacer" runat="server" style="display:inline-block"></div>
            <div id="divAttachment" runat="server" style="display:inline-block"><button id="btnAttach" runat="server" type="button" onclick="cmdAttach();">Attach</button></div>
            <div id="divSpacer1" runat="server" style="display:inline-block"></div>
            <a href="javascript:cmdTemplates();">Template</a>
            <asp:Button ID="btnUpdate" runat="server" Text="Update" UseSubmitBehavior="false" OnClientClick="cmdSend(); return false;" />
        </div>
        <table class="tabs"><tr>
            <td id="tab1_2" runat="server">Update</td><td id="tab1_3" runat="server"></td><td id="tab1_4" runat="server"></td>
            <td id="tab1_5" runat="server"></td><td id="tab1_6" runat="server"></td><td id="tab1_7" runat="server"></td>
        </tr></table>

        <table class="form">
            <tr id="trTemplateName" runat="server"><td>Template name</td><td><asp:TextBox ID="txtTemplateName" runat="server" /></td></tr>
            <tr><td>Update type</td><td><select id="lstUpdateType" runat="server" onchange="cmdUpdateType();"></select></td></tr>
            <tr><td><asp:Label ID="lblPerformedOn" runat="server" Text="Performed on" /></td><td><asp:TextBox ID="txtPerformedOn" runat="server" /> <img id="imgCal1" runat="server" src="images/calendar.png" alt="" /></td></tr>
            <tr><td>Status</td><td><select id="lstStatus" runat="server"></select></td></tr>
            <tr><td><asp:Label ID="lblLogTime" runat="server" Text="Time worked" /></td>
                <td><asp:Label ID="lblHour" runat="server" Text="h" /> <asp:DropDownList ID="lstHours" runat="server" />
                    <asp:Label ID="lblMin" runat="server" Text="m" /> <asp:DropDownList ID="lstMins" runat="server" />
                    <asp:Label ID="lblSec" runat="server" Text="s" /> <asp:DropDownList ID="lstSec" runat="server" />
                    <img id="imgStartStopClock" runat="server" src="images/clock.png" alt="" /></td></tr>
            <tr><td>Closure type</td><td><select id="lstClosureType" runat="server"></select></td></tr>
            <tr><td><asp:Label ID="lblResolvedBy" runat="server" Text="Resolved by" /></td><td><asp:DropDownList ID="lstResolvedBy" runat="server" /></td></tr>
            <tr id="trRequestors" runat="server"><td>Requestors</td><td><asp:TextBox ID="txtRequestors" runat="server" Width="90%" /></td></tr>
        </table>
        <div id="divMail">
            <table class="form">
                <tr><td>To</td><td><asp:TextBox ID="txtTo" runat="server" Width="90%" /></td></tr>
                <tr><td>Cc</td><td><asp:TextBox ID="txtCc" runat="server" Width="90%" /></td></tr>
                <tr><td>Bcc</td><td><asp:TextBox ID="txtBcc" runat="server" Width="90%" /></td></tr>
            </table>
        </div>
        <table class="form">
            <tr><td>Subject</td><td><asp:TextBox ID="txtSubject" runat="server" Width="90%" /></td></tr>
        </table>
        <bl:HtmlIframe runat="server" id="AttachmentsFrame" src="about:blank" style="width:100%;height:60px;border:0" />
        <textarea id="edtUpdate" rows="10" cols="90"></textarea>
        <bl:HtmlIframe runat="server" id="VersaEditFrame" src="about:blank" style="display:none" />
        <div>
            Signature: <asp:RadioButton ID="rbSig1" runat="server" GroupName="Sig" Text="queue" />
            <asp:RadioButton ID="rbSig2" runat="server" GroupName="Sig" Text="mine" />
            <asp:RadioButton ID="rbSig3" runat="server" GroupName="Sig" Text="none" />
        </div>
        <div>
            <asp:CheckBox ID="cboxAddToSolution" runat="server" Text="Add to solution" />
            <asp:CheckBox ID="cboxSetAsSolution" runat="server" Text="Set as solution" />
            <asp:CheckBox ID="cboxCloseConfirmation" runat="server" Text="Send close confirmation" />
            <asp:CheckBox ID="cboxForReview" runat="server" Text="For review" />
        </div>
        <uc:BillingModule ID="vBillingModule" runat="server" />
        <bl:HtmlIframe runat="server" id="SupportFrame" src="about:blank" style="display:none" />
    </form>
</body>
</html>
