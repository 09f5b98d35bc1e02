' On the first request only, the lite header hides its login, logout and tools panels, so none of
' them show until other code makes them visible again.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI.WebControls

Public Partial Class belroLorLiteHeader
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not (Page.IsPostBack) Then
            SetTools()
        End If
    End Sub

    Private Sub SetTools()
        pnlLogin.Visible = False
        pnlLogout.Visible = False
        pnlTools.Visible = False
    End Sub

End Class
