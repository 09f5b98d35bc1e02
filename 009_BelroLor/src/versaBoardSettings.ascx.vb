''' <summary>
''' User control code-behind whose load handler is empty, so it adds no server-side behaviour.
''' </summary>
Public Class versaBoardSettings
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
