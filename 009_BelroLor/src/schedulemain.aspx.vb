Imports Microsoft.VisualBasic
Imports Microsoft.Owin.Security
Imports System.Web

Public Class schedulemain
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
        Dim blnOK As Boolean = False
        Dim oLicense As New AlreRen.belroLor.Library.ApplicationLicense
        oLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' The module check runs only when the key check passes. If either check fails, blnOK stays
        ' False and the user is sent to the restriction page for module 3.
        If oLicense.CheckLicenseKey("") Then blnOK = oLicense.CheckModule(3)
        oLicense = Nothing
        If Not blnOK Then Response.Redirect("LicenseRestriction.aspx?moduleid=3")
        Page.DataBind()
    End Sub

End Class
