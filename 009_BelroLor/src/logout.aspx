<%@ Page Language="vb" AutoEventWireup="false" %>
<%-- Sign out: ends the forms ticket, the remember-me cookie and the session (Global.asax Session_End then
     logs the user out in the database), and goes back to the start page, which asks for a sign-in. --%>
<%
    FormsAuthentication.SignOut()
    If Request.Cookies("belroLor") IsNot Nothing Then
        Response.Cookies("belroLor").Expires = DateAdd(DateInterval.Day, -1, Now)
    End If
    Session.Abandon()
    Response.Redirect("default.aspx")
%>
