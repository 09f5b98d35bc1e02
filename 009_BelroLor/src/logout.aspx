<%@ Page Language="vb" AutoEventWireup="false" %>
<%-- Sign out, from any page: does what the logout service does (user_service.asmx/SystemLogout: the user is
     logged out in the database and their locked records are released), ends the forms ticket, the
     remember-me cookie and the session, and goes back to the start page, which asks for a sign-in. --%>
<%
    If Session("HD_USER") IsNot Nothing Then
        Call (New BelroLor.user_service).SystemLogout()
    End If
    FormsAuthentication.SignOut()
    If Request.Cookies("belroLor") IsNot Nothing Then
        Response.Cookies("belroLor").Expires = DateAdd(DateInterval.Day, -1, Now)
    End If
    Session.Abandon()
    Response.Redirect("default.aspx")
%>
