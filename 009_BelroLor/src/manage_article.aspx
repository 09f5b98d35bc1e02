<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_article.aspx.vb" Inherits="BelroLor.manage_article" ValidateRequest="false" %>
<%@ Register TagPrefix="vm" Namespace="AlreRen.versaMenuDN2" Assembly="AlreRenversaMenuDN2" %>
<%-- Add or edit a knowledge base article (module 8; ?articleid, ?queueid, ?reqcallid pre-fills from a call): title,
     owning queue, category, "applies to", seven rich sections (each copied into hdnSectionN), the queues it is
     published to (hdnMemlist), its key sets (kb_keysets.aspx) and attachments (kb_attachments.aspx,
     kb_AttachmentMgr.aspx). Save posts hdnSaveMode=1 (stays open), Save and Close posts 0. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Knowledge Base Article</title>
    <script type="text/javascript" src="scripts/belrolor_calls.js"></script>
    <script type="text/javascript">
        function init() {
            var f = document.Form1;
            for (var i = 1; i <= 7; i++) document.getElementById("divSection" + i).innerHTML = f["hdnSection" + i].value;
            cmdRefreshKeySets(); cmdRefreshAttachments();
        }
        function cmdRefreshKeySets() { frames["frmKeySets"].location = "kb_keysets.aspx?articleid=" + document.Form1.hdnArticleID.value; }
        function cmdRefreshAttachments() { frames["frmAttachments"].location = "kb_attachments.aspx?pagemode=0&articleid=" + document.Form1.hdnArticleID.value; }
        function cmdAttach() {
            if (document.Form1.hdnArticleID.value == "0") { alert("Save the article first."); return; }
            window.open("kb_AttachmentMgr.aspx?articleid=" + document.Form1.hdnArticleID.value, "_blank", "width=600,height=400");
        }
        function cmdMove(lstFrom, lstTo) {
            for (var i = lstFrom.options.length - 1; i >= 0; i--)
                if (lstFrom.options[i].selected) { lstTo.options[lstTo.options.length] = new Option(lstFrom.options[i].text, lstFrom.options[i].value); lstFrom.remove(i); }
        }
        function cmdQueueChange() {
            var f = document.Form1;
            fillSelect(f.lstKey1, "HDKeys.asmx/Keys", { intKeyLevel: 1, intParent1ID: 0, intParent2ID: 0, intQueueID: f.lstQueue.value }, "keydata");
            clearSelect(f.lstKey2); clearSelect(f.lstKey3);
        }
        function cmdKeyChange(intLevel) {
            var f = document.Form1;
            if (intLevel == 1) {
                fillSelect(f.lstKey2, "HDKeys.asmx/Keys", { intKeyLevel: 2, intParent1ID: f.lstKey1.value, intParent2ID: 0, intQueueID: f.lstQueue.value }, "keydata");
                clearSelect(f.lstKey3);
            } else if (intLevel == 2) {
                fillSelect(f.lstKey3, "HDKeys.asmx/Keys", { intKeyLevel: 3, intParent1ID: f.lstKey1.value, intParent2ID: f.lstKey2.value, intQueueID: f.lstQueue.value }, "keydata");
            }
        }
        // Adds the chosen queue and categories as a key set: posted to kb_keysets.aspx in its frame.
        function cmdAddKeySet() {
            var f = document.Form1, k = frames["frmKeySets"].document.getElementById("frmKeySet");
            if (f.hdnArticleID.value == "0") { alert("Save the article first."); return; }
            if (f.lstQueue.value == "-1") { alert("Select a queue."); return; }
            k.queueid.value = f.lstQueue.value;
            k.key1.value = f.lstKey1.value || "0"; k.key2.value = f.lstKey2.value || "0"; k.key3.value = f.lstKey3.value || "0";
            k.delmode.value = "0"; k.submit();
        }
        function cmdSave(intMode) {
            var f = document.Form1, a = [];
            if (f.txtTitle.value.replace(/\s/g, "") == "") { alert("Enter the article's title."); return; }
            for (var i = 1; i <= 7; i++) f["hdnSection" + i].value = document.getElementById("divSection" + i).innerHTML;
            for (var i = 0; i < f.lstCurrent.options.length; i++) a.push(f.lstCurrent.options[i].value);
            f.hdnMemlist.value = a.join(",");
            f.hdnSaveMode.value = intMode;
            f.submit();
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <vm:versaMenuControl ID="MB1_" runat="server" Visible="false" />
        <input type="hidden" id="hdnArticleID" runat="server" value="0" />
        <input type="hidden" id="hdnMemlist" runat="server" />
        <input type="hidden" id="hdnSaveMode" runat="server" value="0" />
        <input type="hidden" id="txtArticleID" runat="server" />
        <input type="hidden" id="txtHTMLDocument" runat="server" />
        <input type="hidden" id="txtDisplayMode" runat="server" />
        <table class="form" style="width: 100%">
            <tr><td>Title</td><td><asp:TextBox ID="txtTitle" runat="server" MaxLength="255" Width="90%" /></td></tr>
            <tr><td>Entered</td><td><asp:TextBox ID="txtDateEntered" runat="server" ReadOnly="true" /> Last updated <asp:TextBox ID="txtLastUpdated" runat="server" ReadOnly="true" /></td></tr>
            <tr><td><asp:Label ID="lblCustLabel3" runat="server" /></td><td><select id="lstQueueOwner" runat="server"></select></td></tr>
            <tr><td>Category</td><td><select id="lstCategory" runat="server"></select></td></tr>
            <tr><td>Applies to 1</td><td><asp:TextBox ID="txtAppliesTo1" runat="server" MaxLength="100" /></td></tr>
            <tr><td>Applies to 2</td><td><asp:TextBox ID="txtAppliesTo2" runat="server" MaxLength="100" /></td></tr>
            <tr><td>Applies to 3</td><td><asp:TextBox ID="txtAppliesTo3" runat="server" MaxLength="100" /></td></tr>
            <tr><td>Applies to 4</td><td><asp:TextBox ID="txtAppliesTo4" runat="server" MaxLength="100" /></td></tr>
            <tr><td>Applies to 5</td><td><asp:TextBox ID="txtAppliesTo5" runat="server" MaxLength="100" /></td></tr>
            <tr><td colspan="2"><asp:Label ID="lblSectionHeading1" runat="server" />
                <label><input type="checkbox" id="cboxPublishSection1" runat="server" /> Publish</label>
                <input type="hidden" id="hdnSection1" runat="server" />
                <div id="divSection1" class="editor" contenteditable="true" style="min-height: 60px; border: 1px solid #ccc"></div></td></tr>
            <tr><td colspan="2"><asp:Label ID="lblSectionHeading2" runat="server" />
                <label><input type="checkbox" id="cboxPublishSection2" runat="server" /> Publish</label>
                <input type="hidden" id="hdnSection2" runat="server" />
                <div id="divSection2" class="editor" contenteditable="true" style="min-height: 60px; border: 1px solid #ccc"></div></td></tr>
            <tr><td colspan="2"><asp:Label ID="lblSectionHeading3" runat="server" />
                <label><input type="checkbox" id="cboxPublishSection3" runat="server" /> Publish</label>
                <input type="hidden" id="hdnSection3" runat="server" />
                <div id="divSection3" class="editor" contenteditable="true" style="min-height: 60px; border: 1px solid #ccc"></div></td></tr>
            <tr><td colspan="2"><asp:Label ID="lblSectionHeading4" runat="server" />
                <label><input type="checkbox" id="cboxPublishSection4" runat="server" /> Publish</label>
                <input type="hidden" id="hdnSection4" runat="server" />
                <div id="divSection4" class="editor" contenteditable="true" style="min-height: 60px; border: 1px solid #ccc"></div></td></tr>
            <tr><td colspan="2"><asp:Label ID="lblSectionHeading5" runat="server" />
                <label><input type="checkbox" id="cboxPublishSection5" runat="server" /> Publish</label>
                <input type="hidden" id="hdnSection5" runat="server" />
                <div id="divSection5" class="editor" contenteditable="true" style="min-height: 60px; border: 1px solid #ccc"></div></td></tr>
            <tr><td colspan="2"><asp:Label ID="lblSectionHeading6" runat="server" />
                <label><input type="checkbox" id="cboxPublishSection6" runat="server" /> Publish</label>
                <input type="hidden" id="hdnSection6" runat="server" />
                <div id="divSection6" class="editor" contenteditable="true" style="min-height: 60px; border: 1px solid #ccc"></div></td></tr>
            <tr><td colspan="2"><asp:Label ID="lblSectionHeading7" runat="server" />
                <label><input type="checkbox" id="cboxPublishSection7" runat="server" /> Publish</label>
                <input type="hidden" id="hdnSection7" runat="server" />
                <div id="divSection7" class="editor" contenteditable="true" style="min-height: 60px; border: 1px solid #ccc"></div></td></tr>
            <tr><td colspan="2"><label><input type="checkbox" id="cboxEnablePublicAccess" runat="server" /> Public access</label></td></tr>
            <tr><td colspan="2">Published to:
                <table><tr>
                    <td><asp:Label ID="lblCustLabel1" runat="server" /> available<br /><select id="lstAvailable" runat="server" multiple="true" size="6"></select></td>
                    <td id="tdSpacer1" runat="server"><input type="button" class="btn" value="&gt;" onclick="cmdMove(document.Form1.lstAvailable, document.Form1.lstCurrent);" /><br />
                        <input type="button" class="btn" value="&lt;" onclick="cmdMove(document.Form1.lstCurrent, document.Form1.lstAvailable);" /></td>
                    <td><asp:Label ID="lblCustLabel2" runat="server" /> published<br /><select id="lstCurrent" runat="server" multiple="true" size="6"></select></td>
                </tr></table></td></tr>
            <tr><td colspan="2">Key sets: <asp:Literal ID="ltQueueText" runat="server" />
                <select id="lstQueue" runat="server" onchange="cmdQueueChange();"></select>
                <select id="lstKey1" runat="server" onchange="cmdKeyChange(1);"></select>
                <select id="lstKey2" runat="server" onchange="cmdKeyChange(2);"></select>
                <select id="lstKey3" runat="server"></select>
                <input type="button" class="btn" value="Add" onclick="cmdAddKeySet();" /><br />
                <iframe name="frmKeySets" class="mainframe" src="about:blank" style="width: 100%; height: 120px"></iframe></td></tr>
            <tr><td colspan="2">Attachments <input type="button" class="btn" value="Attach" onclick="cmdAttach();" /><br />
                <iframe name="frmAttachments" class="mainframe" src="about:blank" style="width: 100%; height: 120px"></iframe></td></tr>
        </table>
        <input type="button" id="btnSubmit" runat="server" class="btn" value="Save" onclick="cmdSave(1);" />
        <asp:Button ID="btnUpdate" runat="server" CssClass="btn" Text="Save and Close" OnClientClick="cmdSave(0); return false;" />
    </form>
</body>
</html>
