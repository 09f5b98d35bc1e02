' Guards an administrative page behind a licence check for module 10 and an administrator check,
' redirecting to a restriction or denial page when either fails. On the first request only, the
' query string value dmode=1 switches the layout: it hides the toolbar cell, widens the iframe
' cell and shows the apply button. Data binding then runs on every request.
Imports AlreRen.belroLor.Library

Partial Class survey_main
    Inherits System.Web.UI.Page

    Private oGlobalSettings As New GlobalSettings()
    ''' <summary>
    ''' Both connection strings are read once for each page instance, when the fields are
    ''' initialised.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.ConnectionString
    Private strSurveyConnect As String = oGlobalSettings.IxvadorSurveyDSN

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' check to see if the application is properly licensed
        Dim blnLicensed As Boolean = False
        Dim oAppLicense As New ApplicationLicense
        oAppLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString

        ' CheckModule is consulted only after CheckLicenseKey succeeds, so a failed key check
        ' leaves blnLicensed False.
        If oAppLicense.CheckLicenseKey("") Then
            blnLicensed = oAppLicense.CheckModule(10)
        End If
        oAppLicense = Nothing

        If Not blnLicensed Then
            ' The single-argument Response.Redirect ends the response, so an unlicensed request
            ' never reaches the security check.
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=10")
        End If

        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect

        ' A failed check and a non-administrator both end at denied.aspx.
        If oSecurityCheck.RunCheck Then
            If Not oSecurityCheck.IsAdministrator Then
                Response.Redirect("../../denied.aspx")
            End If
        Else

            Response.Redirect("../../denied.aspx")

        End If


        If Not Page.IsPostBack Then
            ' The apply button is hidden by default, and only dmode=1 shows it; a missing,
            ' non-numeric or other dmode keeps the default layout.
            btnApply.Visible = False

            If IsNumeric(Request.QueryString("dmode")) Then
                Select Case CType(Request.QueryString("dmode"), Integer)
                    Case 1
                        'hides certain toolbar buttons and shows the apply button
                        cellButtons.Visible = False
                        ' Spanning two columns lets the iframe cell fill the space left by the
                        ' hidden button cell.
                        cellIFRAME.ColSpan = 2
                        btnApply.Visible = True
                End Select
            End If

        End If

        ' Runs on postbacks as well, so binding expressions in the markup are re-evaluated each
        ' time.
        Page.DataBind()
    End Sub
End Class
