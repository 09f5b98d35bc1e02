<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="updatelite.aspx.vb" Inherits="BelroLor.updatelite" EnableEventValidation="false" ValidateRequest="false" %>
<%-- The lite user interface's update form (updaterich's twin): add an update to a call (?callid=N[&nounlock=1]):
     comments, confidential comments, a meeting, a reply to the requesters, an e-mail, or resolve and close. Any
     postback is the submit; the text is the plain txtBody; sent, the page goes to closelite.htm. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Update</title>
    <script type="text/javascript">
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
            if (isClosing()) {
                if (f.hdnEnforceClosureType.value == "1" && f.lstClosureType.value == "0") { alert("Select a closure type."); return; }
                if (f.hdnForceCommentsOnClose.value == "1" && f.txtBody.value.replace(/[\s-]/g, "") == "") { alert("Enter the resolution comments."); return; }
                if (gDependenciesMsg != "") {
                    if (f.hdnForceCallDependencies.value == "1") { alert(gDependenciesMsg); return; }
                    if (!confirm(gDependenciesMsg)) return;
                }
                if (gBillingPrompt == "1" && !confirm(gBillingPromptMsg)) return;
            }
            f.hdnSaving.value = "1";
            f.submit();
        }

        // Update types that send mail show the addresses; resolve and close sets the status Closed.
        function cmdUpdateType() {
            var t = document.editor.lstUpdateType.value;
            document.getElementById("divMail").style.display = (t == "2" || t == "3" || t == "4" || t == "5" || t == "10") ? "" : "none";
            if (t == "3" || t == "10") document.editor.lstStatus.value = "3";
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

        function init() { cmdUpdateType(); }
    </script>
</head>
<body onload="init();">
    <form id="editor" runat="server">
        <input type="hidden" id="hdnSaving" />
        <input type="hidden" id="txtResCloseEmail" runat="server" />
        <input type="hidden" id="callid" runat="server" />
        <input type="hidden" id="hdnCallPID" runat="server" />
        <input type="hidden" id="hdnNotifyParentCall" runat="server" />
        <input type="hidden" id="updateguid" runat="server" />
        <input type="hidden" id="hdnForceCallDependencies" runat="server" />
        <input type="hidden" id="hdnForceCommentsOnClose" runat="server" />
        <input type="hidden" id="hdnEnforceClosureType" runat="server" />
        <input type="hidden" id="hdnContactModule" runat="server" />

        <h3 id="headerText" runat="server">Update</h3>
        <div class="toolbar">
            <input type="button" id="btnSubmit" runat="server" value="Send" onclick="cmdSend();" />
            <asp:Button ID="btnUpdate" runat="server" Text="Update" UseSubmitBehavior="false" OnClientClick="cmdSend(); return false;" />
            <a href="javascript:history.back();">Cancel</a>
        </div>
        <table class="form">
            <tr><td>Update type</td><td><select id="lstUpdateType" runat="server" onchange="cmdUpdateType();"></select></td></tr>
            <tr><td>Performed on</td><td><asp:TextBox ID="txtPerformedOn" runat="server" /> <img id="imgCal1" runat="server" src="images/calendar.png" alt="" /></td></tr>
            <tr><td>Status</td><td><select id="lstStatus" runat="server"></select></td></tr>
            <tr><td>Time worked</td>
                <td>h <asp:DropDownList ID="lstHours" runat="server" /> m <asp:DropDownList ID="lstMins" runat="server" /> s <asp:DropDownList ID="lstSec" runat="server" />
                    <img id="imgStartStopClock" runat="server" src="images/clock.png" alt="" /></td></tr>
            <tr><td>Closure type</td><td><select id="lstClosureType" runat="server"></select></td></tr>
            <tr><td>Resolved by</td><td><asp:DropDownList ID="lstResolvedBy" runat="server" /></td></tr>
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
        <textarea id="txtBody" runat="server" rows="10" cols="90"></textarea>
        <div>
            Signature: <asp:RadioButton ID="rbSig1" runat="server" GroupName="Sig" Text="queue" />
            <asp:RadioButton ID="rbSig2" runat="server" GroupName="Sig" Text="mine" />
            <asp:RadioButton ID="rbSig3" runat="server" GroupName="Sig" Text="none" />
        </div>
        <div>
            <asp:CheckBox ID="cboxAddToSolution" runat="server" Text="Add to solution" />
            <asp:CheckBox ID="cboxCloseConfirmation" runat="server" Text="Send close confirmation" />
            <asp:CheckBox ID="cboxForReview" runat="server" Text="For review" />
        </div>
    </form>
</body>
</html>
