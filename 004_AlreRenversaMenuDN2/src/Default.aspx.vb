' Code-behind page whose load handler is empty, so no server-side work happens at load.
Public Partial Class _Default
    Inherits System.Web.UI.Page

    Protected Sub Page_Load( ByVal sender As Object,  ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
