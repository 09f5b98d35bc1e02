<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="update_action_rich.aspx.vb" Inherits="BelroLor.update_action_rich" EnableEventValidation="false" ValidateRequest="false" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>
<%-- Add an update to a task (?taskid=N; ?bulkids=a,b,c the same update to each; &reqactioncount=N&reqmode=8|13|15
     replies to or forwards a history entry): comments, confidential comments, meeting, e-mail, telephone call,
     response to the owner, or an update of the parent record (copied into its history). Any postback is the
     submit; the text of the rich-text editor (absent here: a plain text area) goes in txtHTMLDocument,
     attachments are uploaded under updateguid (attachmentmgr.aspx, listed in AttachmentsFrame). Once saved the
     window refreshes its opener and closes. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="LiteralTitle" runat="server" /></title>
    <script type="text/javascript">
        var gUserID = "<asp:Literal ID="HDUserID" runat="server" />";

        // Sends the update: posts the form once.
        function cmdSend() {
            var f = document.editor;
            if (f.hdnSaving.value == "1") return;
            f.txtHTMLDocument.value = document.getElementById("edtUpdate").value;
            var t = f.lstUpdateType.value;
            if ((t == "4" || t == "5") && f.txtTo.value.replace(/\s/g, "") == "") { alert("Enter whom the e-mail goes to."); return; }
            f.hdnSaving.value = "1";
            f.submit();
        }

        function cmdAttach() {
            var f = document.editor;
            document.getElementById("AttachmentsFrame").src = "attachments.aspx?pagemode=1&recordtypeid=2&recordid=" + f.hdnTaskID.value + "&actioncount=0&updateguid=" + f.updateguid.value;
            window.open("attachmentmgr.aspx?recordtypeid=2&recordid=" + f.hdnTaskID.value + "&attactioncount=0&updateguid=" + f.updateguid.value, "_blank", "width=600,height=400");
        }

        // Update types that send mail show the addresses (4 e-mail, 5 fax; 11 goes to the task's assignee).
        function cmdUpdateType() {
            var t = document.editor.lstUpdateType.value;
            document.getElementById("divMail").style.display = (t == "4" || t == "5") ? "" : "none";
            document.getElementById("<%= trAssignedTo.ClientID %>").style.display = (t == "11") ? "" : "none";
        }

        // The e-mail boxes: Enter does not post the form; the addresses are tidied into one "; " list.
        var versaContactLookup = {
            GetContactByEmail: function (e, strField) {
                var k = e.keyCode || e.which, o = document.getElementById(strField);
                if (k != 13) return true;
                o.value = o.value.split(/[;,]/).map(function (s) { return s.replace(/^\s+|\s+$/g, ""); }).filter(function (s) { return s != ""; }).join("; ");
                return false;
            }
        };

        // The text area fills the window's height (the body's resize calls it, also while the page is still loading).
        function cmdUpdateScreen() {
            var o = document.getElementById("edtUpdate");
            if (!o) return;
            var h = window.innerHeight - o.offsetTop - 120;
            if (h > 120) o.style.height = h + "px";
        }

        function initialise() {
            var f = document.editor;
            if (f.hdnSaving.value == "1") {
                try { if (window.opener) window.opener.location.reload(); } catch (e) { }
                window.close();
                return;
            }
            document.getElementById("edtUpdate").value = f.txtHTMLDocument.value;
            cmdUpdateType();
            cmdUpdateScreen();
        }
    </script>
</head>
<body id="pgBody" runat="server">
    <form id="editor" runat="server">
        <input type="hidden" id="hdnSaving" runat="server" />
        <input type="hidden" id="txtDisplayMode" runat="server" />
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnTaskID" runat="server" />
        <input type="hidden" id="updateguid" runat="server" />
        <input type="hidden" id="txtTemplateID" runat="server" />
        <input type="hidden" id="hdnContactModule" runat="server" />
        <input type="hidden" id="hdnBulkTaskIDs" runat="server" />
        <input type="hidden" id="txtHTMLDocument" runat="server" />

        <asp:PlaceHolder ID="plc1" runat="server" />
        <div class="toolbar">
            <div id="divButtonSend" runat="server" style="display:inline-block"><input type="button" id="btnSubmit" runat="server" value="Send" onclick="cmdSend();" /></div>
            <div id="divSpacer1" runat="server" style="display:inline-block"></div>
            <div id="divAttachmentSpacer" runat="server" style="display:inline-block"></div>
            <div id="divAttachment" runat="server" style="display:inline-block"><button id="btnAttach" runat="server" type="button" onclick="cmdAttach();">Attach</button></div>
            <asp:Button ID="btnUpdate" runat="server" Text="Update" OnClientClick="cmdSend(); return false;" />
        </div>
        <table class="tabs"><tr>
            <td id="tab1_2" runat="server">Update</td><td id="tab1_3" runat="server"></td><td id="tab1_4" runat="server"></td>
            <td id="tab1_5" runat="server"></td><td id="tab1_6" runat="server"></td>
        </tr></table>

        <table class="form">
            <tr><td>Update type</td><td><select id="lstUpdateType" runat="server" onchange="cmdUpdateType();"></select></td></tr>
            <tr><td><asp:Label ID="lblPerformedOn" runat="server" Text="Performed on" /></td><td><asp:TextBox ID="txtPerformedOn" runat="server" /> <img id="imgCal1" runat="server" src="images/calendar.png" alt="" /></td></tr>
            <tr><td><asp:Label ID="lblLogTime" runat="server" Text="Log time" /></td>
                <td><asp:Label ID="lblHour" runat="server" Text="HH" /> <asp:DropDownList ID="lstHours" runat="server" />
                    <asp:Label ID="lblMin" runat="server" Text="MM" /> <asp:DropDownList ID="lstMins" runat="server" />
                    <asp:Label ID="lblSec" runat="server" Text="SS" /> <asp:DropDownList ID="lstSec" runat="server" />
                    <img id="imgStartStopClock" runat="server" src="images/clock.png" alt="" /></td></tr>
            <tr id="trAssignedTo" runat="server"><td>Assigned to</td><td><asp:TextBox ID="txtAssignedTo" runat="server" Width="90%" /></td></tr>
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
            <asp:RadioButton ID="rbSig2" runat="server" GroupName="Sig" Text="Apply my signature" />
            <asp:RadioButton ID="rbSig3" runat="server" GroupName="Sig" Text="No signature" />
        </div>
        <div><asp:CheckBox ID="cboxForReview" runat="server" Text="For review" /></div>
        <bl:HtmlIframe runat="server" id="SupportFrame" src="about:blank" style="display:none" />
    </form>
</body>
</html>
