<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="changerequest_action_details.aspx.vb" Inherits="BelroLor.changerequest_action_details" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>
<%-- One entry of a change request's history (?changerequestid&actioncount[&refresh]), the twin of action_details.aspx: its flags, what it did, its mail addresses and
     message (written into ifmMessage from hdnMessage) and its files (getattachment.aspx); opening it marks it read. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="LiteralTitle" runat="server" /></title>
    <script type="text/javascript">
        // The next unread e-mail of the change request.
        function cmdNext() { window.location = "changerequest_action_details.aspx?changerequestid=" + document.Form1.hdnChangeRequestID.value + "&actioncount=0&refresh=" + document.Form1.hdnRefreshParent.value; }
        function init() {
            var f = document.Form1, doc = document.getElementById("ifmMessage").contentWindow.document;
            doc.open(); doc.write(f.hdnMessage.value); doc.close();
            try { if (f.hdnRefreshParent.value == "1" && window.opener) window.opener.location.reload(); } catch (e) { }
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnChangeRequestID" runat="server" />
        <input type="hidden" id="hdnActionCount" runat="server" />
        <input type="hidden" id="hdnRefreshParent" runat="server" />
        <input type="hidden" id="hdnMessage" runat="server" />
        <div id="navButton" runat="server" class="toolbar"><a href="javascript:cmdNext();">Next unread e-mail</a></div>
        <div id="divContent" runat="server">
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
        </div>
        <asp:Label ID="lblSysMsg" runat="server" />
    </form>
</body>
</html>
