<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ShowMessage.aspx.vb" Inherits="BelroLor.ShowMessage" ValidateRequest="false" %>
<%-- A stored e-mail (.eml) of a record's update (?siteid&recordtypeid&actioncount&seqnum, where getattachment.aspx
     sends it): its header, from, to, subject and date, its attachments (ShowMessageAttachment.aspx) and its body; an
     HTML body's embedded pictures come from ShowMessageStream.aspx?index=N. The parser needs its licence: without
     it the page says the message could not be parsed. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <meta charset="utf-8" />
    <link href="../../css/belrolor.css" rel="stylesheet" type="text/css" />
    <title>Message</title>
    <script type="text/javascript">
        function cmdHeader() { var d = document.getElementById("divHeader"); d.style.display = d.style.display == "none" ? "" : "none"; }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <table class="form">
            <tr><td>From</td><td><asp:Label ID="lblFrom" runat="server" /></td></tr>
            <tr><td>To</td><td><asp:Label ID="lblTo" runat="server" /></td></tr>
            <tr><td>Cc</td><td><asp:Label ID="lblCc" runat="server" /></td></tr>
            <tr><td>Subject</td><td><asp:Label ID="lblSubject" runat="server" /></td></tr>
            <tr><td>Date</td><td><asp:Label ID="lblDate" runat="server" /></td></tr>
            <tr><td>Attachments</td><td><asp:Literal ID="ltAttachments" runat="server" /></td></tr>
        </table>
        <a href="javascript:cmdHeader();">Header</a>
        <div id="divHeader" style="display:none"><pre><asp:Label ID="lblHeader" runat="server" /></pre></div>
        <hr />
        <asp:Panel ID="MessageBody" runat="server" />
    </form>
</body>
</html>
