Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml.XPath
Imports System.Configuration.ConfigurationManager
Partial Class main_panels
    Inherits System.Web.UI.Page

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Nothing runs on load. This page does no logon check or settings lookup of its own, unlike
    ''' main.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class
