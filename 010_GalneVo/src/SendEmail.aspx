<%@ Page Language="vb" AutoEventWireup="false" ValidateRequest="false" CodeBehind="SendEmail.aspx.vb" Inherits="GalneVo.sendemail" %>
<%@ Register TagPrefix="vm" TagName="versaMenu" Src="~/versaMenuControl.ascx" %>
<!DOCTYPE html>
<html>
<head>
    <title><asp:Literal ID="Literaltitle" runat="server" /></title>
    <link rel="stylesheet" type="text/css" href="versamenu.css" />
    <script type="text/javascript" src="versamenu.js"></script>
    <script type="text/javascript">
        function el(id) { return document.getElementById(id); }
        function initialise() {
            el('IxvadorEditFrame').innerHTML = el('txtHTMLDocument').value;
            el('frmAttachments').src = 'attachments.aspx?callid=' + el('callid').value + '&updateguid=' + encodeURIComponent(el('updateguid').value);
        }
        function cmdSend() { el('txtHTMLDocument').value = el('IxvadorEditFrame').innerHTML; document.forms['editor'].submit(); }
        function cmdCheckEmail(box) { return true; }
        // The menu's items (portal_menu.xml), as main.aspx has them: a new call opens in this window.
        function cmdNewCall() { location.href = 'SendEmail.aspx'; }
        function cmdHotNews() { window.open('HotNews.aspx', 'hotnews', 'width=800,height=600,resizable=yes,scrollbars=yes'); }
        function cmdAttach() { var f = frames['frmAttachments'].document.getElementById('filAttachment'); if (f) f.click(); }
    </script>
</head>
<body onload="initialise();">
    <form id="editor" method="post" runat="server">
        <input type="hidden" id="callid" runat="server" />
        <input type="hidden" id="updateguid" runat="server" />
        <input type="hidden" id="txtHTMLDocument" runat="server" />
        <vm:versaMenu ID="MB1_" runat="server" xmlsrc="portal_menu.xml" />
        <h3><%= Literaltitle.Text %></h3>
        <table>
            <tr>
                <td id="tdButtonSend" runat="server"><div id="divButtonSend" runat="server"><input type="button" id="btnSubmit" runat="server" value="Send" onclick="cmdSend();" /></div></td>
                <td id="tdSpacer1" runat="server"><div id="divSpacer1" runat="server"></div></td>
                <td><div id="divAttachment" runat="server"><img id="imgAttachment" runat="server" src="images/attachments.gif" alt="Attachments" onclick="cmdAttach();" style="cursor:pointer" /></div>
                    <div id="divAttachmentSpacer" runat="server"><img id="imgAttachmentSpacer" runat="server" src="images/spacer.gif" alt="" /></div></td>
            </tr>
            <tr><td><button id="btnFrom" runat="server" type="button">From</button></td><td colspan="2"><asp:TextBox ID="txtFrom" runat="server" Columns="60" /></td></tr>
            <tr><td><button id="btnTo" runat="server" type="button">To</button></td><td colspan="2"><asp:TextBox ID="txtTo" runat="server" Columns="60" /></td></tr>
            <tr><td><button id="btnCc" runat="server" type="button">Cc</button></td><td colspan="2"><asp:TextBox ID="txtCc" runat="server" Columns="60" /></td></tr>
            <tr><td><button id="btnBcc" runat="server" type="button">Bcc</button></td><td colspan="2"><asp:TextBox ID="txtBcc" runat="server" Columns="60" /></td></tr>
            <tr id="trRequestors" runat="server" visible="false"><td colspan="3"><asp:Literal ID="ltContactModule" runat="server" /><asp:Literal ID="HDUserID" runat="server" /></td></tr>
            <tr id="trTemplateName" runat="server" visible="false"><td colspan="3"><img id="imgCal1" runat="server" src="images/spacer.gif" alt="" /></td></tr>
            <tr><td>Subject</td><td colspan="2"><asp:TextBox ID="txtSubject" runat="server" Columns="60" /></td></tr>
        </table>
        <div id="IxvadorEditFrame" runat="server" contenteditable="true" style="border:1px solid #999;min-height:200px;padding:4px"></div>
        <iframe id="frmAttachments" name="frmAttachments" src="blank.aspx" width="100%" height="120"></iframe>
        <asp:Button ID="btnUpdate" runat="server" Text="Send" style="display:none" />
    </form>
</body>
</html>
