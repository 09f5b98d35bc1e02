<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="belroLorLiteFooter.ascx.vb" Inherits="BelroLor.belroLorLiteFooter" %>
<%-- The lite frame's footer. --%>
<div class="litefooter"><a href="mainlite8.aspx?pagemode=1">Home</a> | <a href="javascript:cmdSystemLogout('logout.aspx');">Sign out</a></div>
