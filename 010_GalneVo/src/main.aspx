<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="main.aspx.vb" Inherits="GalneVo.main" %>
<%@ Register TagPrefix="vm" TagName="versaMenu" Src="~/versaMenuControl.ascx" %>
<!DOCTYPE html>
<html>
<head>
    <title><asp:Literal ID="ltPageTitle" runat="server" /></title>
    <link rel="stylesheet" type="text/css" href="versamenu.css" />
    <script type="text/javascript" src="versamenu.js"></script>
    <script type="text/javascript">
        function val(id) { return document.getElementById(id).value; }
        function cmdNewCall() {
            if (val('txtEmailClient') == '1') { location.href = 'mailto:' + val('txtEmailClientTo') + '?subject=' + encodeURIComponent(val('txtEmailClientSubject')); return; }
            window.open('SendEmail.aspx', 'sendemail', 'width=800,height=600,resizable=yes');
        }
        function cmdHotNews() { window.open('HotNews.aspx', 'hotnews', 'width=800,height=600,resizable=yes,scrollbars=yes'); }
        function cmdProfile() {
            if (val('hdnVelveRexEnabled') == '1') window.open('modules/profile/manage_velverex_profile.aspx', 'profile', 'width=800,height=700,resizable=yes,scrollbars=yes');
            else window.open('manageversaCATProfile.aspx', 'profile', 'width=800,height=700,resizable=yes,scrollbars=yes');
        }
        function cmdShowCall(id) { if (val('hdnReadingPane') == '1') document.getElementById('frmReadingPane').src = 'ReadingPane.aspx?callid=' + id; }
    </script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <input type="hidden" id="hdnCustomFilter" runat="server" />
        <input type="hidden" id="hdnReadingPane" runat="server" />
        <input type="hidden" id="txtEmailClient" runat="server" />
        <input type="hidden" id="txtEmailClientTo" runat="server" />
        <input type="hidden" id="txtEmailClientSubject" runat="server" />
        <input type="hidden" id="hdnVelveRexEnabled" runat="server" />
        <vm:versaMenu ID="MB1_" runat="server" xmlsrc="portal_menu.xml" />
        <table>
            <tr>
                <td><img id="imgCallButton" runat="server" src="images/newcall.gif" alt="New Call" onclick="cmdNewCall();" /><a href="javascript:cmdNewCall();">New Call</a></td>
                <td><div id="divProfile" runat="server"><a href="javascript:cmdProfile();">My Profile</a></div></td>
                <td><div id="divKB" runat="server"><a href="../versaKB/" target="_blank">Knowledge Base</a></div></td>
                <td><div id="divLogout" runat="server"><a href="logout.aspx">Log Out</a></div></td>
            </tr>
        </table>
        <asp:Literal ID="Literal1" runat="server" />
        <iframe id="frmCalls" name="frmCalls" src="calls.aspx" width="100%" height="360"></iframe>
        <asp:Literal ID="Literal2" runat="server" />
        <iframe id="frmReadingPane" name="frmReadingPane" src="blank.aspx" width="100%" height="360"></iframe>
        <asp:Literal ID="Literal3" runat="server" />
    </form>
</body>
</html>
