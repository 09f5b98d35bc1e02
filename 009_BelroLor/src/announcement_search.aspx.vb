' Sends visitors to denied.aspx whenever announcements are switched off in the global settings; it
' does nothing else on load.
Imports AlreRen.belroLor.Library

Public Class announcement_search
    Inherits System.Web.UI.Page

    Public oGlobalSettings As New GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Check System Access
        If Not oGlobalSettings.EnableAnnouncements Then
            Response.Redirect("denied.aspx")
        End If


    End Sub

End Class
