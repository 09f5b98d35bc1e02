' Code-behind for a page that evaluates all its data-binding expressions each time it loads.
Imports AlreRen.belroLor.Library

Public Class versaCalendar_Nav
    Inherits System.Web.UI.Page

    Public oGlobalSettings As New GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on postbacks too, since there is no IsPostBack check.
        Page.DataBind()
    End Sub

End Class
