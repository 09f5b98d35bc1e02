' On every load the page only data-binds itself, so binding expressions in its markup are
' evaluated against public fields such as oGlobalSettings.
Imports AlreRen.belroLor.Library
Imports System.Web

Partial Class velverex_action_log_context
    Inherits System.Web.UI.Page

    Public oGlobalSettings As New GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Page.DataBind()
    End Sub


End Class
