<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Task-Action-Details.aspx.vb" Inherits="BelroLor.Task_Action_Details" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>
<%-- One entry of a task's history (?actioncount=N, or ?taskid=N&actioncount=0 its last unread e-mail [&refresh]):
     its flags, what it did, its mail addresses and message (written into ifmMessage from hdnMessage) and its files
     (getattachment.aspx); opening it marks it read. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="LiteralTitle" runat="server" /></title>
    <script type="text/javascript">
        // The next unread e-mail of the task.
        function cmdNext() { window.location = "Task-Action-Details.aspx?taskid=" + document.Form1.hdnTaskID.value + "&actioncount=0&refresh=" + document.Form1.hdnRefreshParent.value; }
        function cmdGotoRecord() {
            var f = document.Form1, t = f.hdnRecordTypeID.value;
            var strPage = t == "4" ? "manage_problem_rich.aspx?problemid=" : (t == "8" ? "manage_changerequest_rich.aspx?changerequestid=" : "manage_call_rich.aspx?callid=");
            if (f.hdnRecordID.value != "" && f.hdnRecordID.value != "0") window.open(strPage + f.hdnRecordID.value, "_blank");
        }
        function init() {
            var f = document.Form1, doc = document.getElementById("ifmMessage").contentWindow.document;
            doc.open(); doc.write(f.hdnMessage.value); doc.close();
            try { if (f.hdnRefreshParent.value == "1" && window.opener) window.opener.location.reload(); } catch (e) { }
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnTaskID" runat="server" />
        <input type="hidden" id="hdnActionCount" runat="server" />
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnRefreshParent" runat="server" />
        <input type="hidden" id="hdnMessage" runat="server" />
        <div class="toolbar"><div id="navButton" runat="server" style="display:inline-block"><a href="javascript:cmdNext();">Next unread e-mail</a></div>
            <a href="javascript:cmdGotoRecord();">Record</a></div>
        <div id="divAuditFlags" runat="server"></div>
        <div id="divDescription" runat="server"></div>
        <table class="form">
            <tr><td>From</td><td><asp:TextBox ID="txtFrom" runat="server" ReadOnly="true" Width="90%" /></td></tr>
            <tr><td>To</td><td><asp:TextBox ID="txtTo" runat="server" ReadOnly="true" Width="90%" /></td></tr>
            <tr><td>Cc</td><td><asp:TextBox ID="txtCc" runat="server" ReadOnly="true" Width="90%" /></td></tr>
            <tr><td>Bcc</td><td><asp:TextBox ID="txtBcc" runat="server" ReadOnly="true" Width="90%" /></td></tr>
        </table>
        <div id="divAttachments" runat="server"></div>
        <bl:HtmlIframe runat="server" id="ifmMessage" src="about:blank" style="width:100%;height:300px;border:1px solid #ccc" />
    </form>
</body>
</html>
