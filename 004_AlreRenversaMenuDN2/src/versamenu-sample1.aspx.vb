' Code-behind whose empty load handler leaves the page to render only what its markup declares.
Public Partial Class versamenu_sample1
    Inherits System.Web.UI.Page

    Protected Sub Page_Load( ByVal sender As Object,  ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
