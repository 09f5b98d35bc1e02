Public NotInheritable Class SplashScreen

    Private Sub SplashScreen1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Set up the dialog text at runtime according to the application's assembly information
        lblApplicationTitle.Text = My.Application.Info.Title
        ' Text after the last dot is stripped, so a product name "App.Net" is shown as "App".
        lblApplicationName.Text = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.ProductName)
        lblVersion.Text = "Version: " & My.Application.Info.Version.ToString
        lblCopyright.Text = My.Application.Info.Copyright

    End Sub

End Class
