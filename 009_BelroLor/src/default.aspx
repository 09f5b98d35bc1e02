<%@ Page Language="vb" AutoEventWireup="false" %>
<%-- The application's start page: sends the browser on to the main frame (main.aspx), which checks the
     licence and the signed-in user. A visitor not signed in is first sent to logon2.aspx (web.config). --%>
<% Response.Redirect("main.aspx") %>
