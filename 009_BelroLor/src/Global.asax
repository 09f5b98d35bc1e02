<%@ Application Codebehind="Global.asax.vb" Inherits="BelroLor.MvcApplication" Language="VB" %>
<script runat="server">
    ' Mono: FormsAuthentication.Timeout reads 0 until FormsAuthentication.Initialize has run (the forms
    ' module does not call it), and the logon pages set Session.Timeout from it before signing in.
    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        FormsAuthentication.Initialize()
    End Sub
</script>
