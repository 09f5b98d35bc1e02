Partial Public Class GetOrganizationLogo

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

End Class
