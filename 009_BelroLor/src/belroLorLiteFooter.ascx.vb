' Holds the code-behind for the lite footer user control, whose load handler does no work.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library

Public Partial Class belroLorLiteFooter
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
