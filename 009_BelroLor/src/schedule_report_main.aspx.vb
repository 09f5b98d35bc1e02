Imports Microsoft.Owin.Security
Imports System.Web

''' <summary>
''' Container page for the report schedules. Page_Load only calls DataBind, so the binding
''' expressions in the markup are evaluated on every request.
''' </summary>
Public Class schedule_report_main
    Inherits System.Web.UI.Page
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Page.DataBind()
    End Sub

End Class
