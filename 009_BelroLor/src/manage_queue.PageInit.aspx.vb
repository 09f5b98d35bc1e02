Partial Public Class manage_queue
    Inherits System.Web.UI.Page

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    'handles the Init event for the page.
    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        InitializeComponent()
    End Sub

End Class
