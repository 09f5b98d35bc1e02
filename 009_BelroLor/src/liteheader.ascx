<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="liteheader.ascx.vb" Inherits="BelroLor.liteheader" %>
<%-- The lite pages' header: home, the calls, a new call, sign out. --%>
<div class="liteheader">
    <a href="mainlite8.aspx?pagemode=1">Home</a> |
    <a href="mainlite8.aspx?pagemode=2">My calls</a> |
    <a href="manage_call_lite.aspx">New call</a> |
    <a href="javascript:cmdSystemLogout('logout.aspx');">Sign out</a>
</div>
