Imports AlreRen.belroLor.Library

Partial Public Class versasurveymain
    Inherits System.Web.UI.Page
    Public oGlobalSettings As New AlreRen.belrolor.library.GlobalSettings() ' *** Get Global Settings

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Only requests licensed for VERSAtrak PRO get past the redirect below. Response.Redirect ends
    ''' the request, so an unlicensed user never reaches the settings.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim blnAllow As Boolean = False

        Dim oLicense As New AlreRen.belroLor.Library.ApplicationLicense ' *** Create instance
        oLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString ' *** Populate connection string

        '*** Check for a valid license
        If oLicense.CheckLicenseKey("") = True Then
            '*** Get the authorizations for VERSAtrak PRO
            blnAllow = oLicense.CheckModule(AlreRen.belroLor.Library.ApplicationLicense.Product.VERSAtrak_PRO)
        End If
        oLicense = Nothing

        If blnAllow = False Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=10")
        End If

        ' The hidden fields are filled only on the first request. On postback they keep the values
        ' posted back from the form.
        If Page.IsPostBack = False Then
            '*** Grab settings
            dmode.Value = Request.QueryString.Item("dmode")
            hdnVersaSurveyURL.Value = oGlobalSettings.VersaSurveyURL
        End If

        Page.DataBind()
    End Sub
End Class
