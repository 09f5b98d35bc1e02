<%@ Page Language="vb" AutoEventWireup="false" %>
<%-- The portal's start page: sends the browser on to the portal frame, which sends a client not logged on to logon1.aspx. --%>
<% Response.Redirect("main.aspx") %>
