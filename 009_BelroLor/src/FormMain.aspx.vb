Imports AlreRen.belroLor.Library

Public Class FormMain
    Inherits System.Web.UI.Page

    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = oGlobalSettings.ConnectionString

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(sender As Object, e As EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Checks run in order: licence and form-builder module first, then the user's rights, then the
    ''' display mode.
    ''' </summary>
    Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim blnIsAdministrator As Boolean = False
        Dim blnValidModule As Boolean = False
        Dim oApplicationLicense As ApplicationLicense = New ApplicationLicense

        oApplicationLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If oApplicationLicense.CheckLicenseKey("") Then
            blnValidModule = oApplicationLicense.CheckModule(ApplicationLicense.ProductModules.FormBuilder)
        End If
        oApplicationLicense = Nothing

        ' A licence key that fails its check leaves blnValidModule False, so it is sent here along
        ' with the module's numeric id.
        If Not blnValidModule Then
            ' Response.Redirect ends the request here, so later checks do not run.
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=" & CInt(ApplicationLicense.ProductModules.FormBuilder))
        End If

        Dim SecurityCheck As SecurityCheck = New SecurityCheck()
        SecurityCheck.ConnectionString = strConnect

        If SecurityCheck.RunCheck Then
            blnIsAdministrator = SecurityCheck.IsAdministrator
        Else
            Response.Redirect("../../denied.aspx")
        End If

        If Not Page.IsPostBack Then

            btnApply.Visible = False

            ' With dmode 1, the buttons are hidden, the frame takes both columns and Apply is
            ' shown. Any other value requires an administrator.
            If IsNumeric(Request.QueryString("dmode")) Then
                If CInt(Request.QueryString("dmode")) = 1 Then
                    cellButtons.Visible = False
                    cellIFRAME.ColSpan = 2
                    btnApply.Visible = True
                Else
                    If Not blnIsAdministrator Then
                        Response.Redirect("../../denied.aspx")
                    End If
                End If
            ElseIf Not blnIsAdministrator Then
                Response.Redirect("../../denied.aspx")
            End If

        Else
            'We have PostBack
            'Clone Rights From Form Where Checked
            'to Items Selected
            CloneForm()

        End If
        Page.DataBind()
    End Sub

#Region "Clone the Form Rights"

    Sub CloneForm()


    End Sub


#End Region

End Class
