Partial Public Class timesheet_nav

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

End Class
