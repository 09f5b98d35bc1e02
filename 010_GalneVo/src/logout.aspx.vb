''' <summary>
''' Ends the current session, dropping the stored ClientDetails, then redirects the browser to
''' logon1.aspx.
''' </summary>
Public Class logout
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Session.Abandon()
        Response.Redirect("logon1.aspx")
    End Sub

End Class
