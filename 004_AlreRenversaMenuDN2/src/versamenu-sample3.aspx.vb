' Code-behind with a load handler that does nothing, so the page adds no controls of its own.
Public Partial Class versamenu_sample3
    Inherits System.Web.UI.Page

    Protected Sub Page_Load( ByVal sender As Object,  ByVal e As System.EventArgs) Handles Me.Load
 
 
    End Sub

End Class
