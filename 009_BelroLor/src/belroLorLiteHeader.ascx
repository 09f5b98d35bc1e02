<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="belroLorLiteHeader.ascx.vb" Inherits="BelroLor.belroLorLiteHeader" %>
<%-- The lite frame's header: the title; its tools, sign-in and sign-out panels the code hides. --%>
<div class="liteheader">
    <span class="heading2">belroLor</span>
    <asp:Panel ID="pnlTools" runat="server" />
    <asp:Panel ID="pnlLogin" runat="server"><asp:LinkButton ID="lnkLogin" runat="server" OnClientClick="window.location = 'logon2.aspx'; return false;" Text="Sign in" /></asp:Panel>
    <asp:Panel ID="pnlLogout" runat="server"><asp:LinkButton ID="lnkLogout" runat="server" OnClientClick="cmdSystemLogout('logout.aspx'); return false;" Text="Sign out" /></asp:Panel>
</div>
