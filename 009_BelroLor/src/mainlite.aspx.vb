Imports AlreRen.belroLor.Library

Partial Class mainlite
    Inherits System.Web.UI.Page

    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim strAppTitle As String = String.Empty
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings
    Public oUserDetails As New UserDetails

    ''' <summary>
    ''' Checks run in order, and Response.Redirect ends the request. The first failed check
    ''' therefore decides the page shown, and the logon below runs only when every licence check
    ''' passes.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim bLoad As Boolean = False

        'License key check
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' The security and user objects use the GlobalSettings connection string; the licence uses
        ' the one from AppConfiguration.
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString

        'Set the LicenseKey details
        Dim oLicenseKey As New ApplicationLicense
        oLicenseKey.ConnectionString = strConnect

        'Check the license key
        If Not oLicenseKey.CheckLicenseKey("") Then
            'Check for a specific error
            If oLicenseKey.LicenseKeyError <> "" Then
                ' The error text reaches SystemError.aspx through the session.
                Session("HD_ERROR") = oLicenseKey.LicenseKeyError
                Response.Redirect("../../SystemError.aspx")
                Exit Sub
            End If
            ' A failed key with no specific error goes to the generic licence page.
            Response.Redirect("../../License.aspx?error=1")
        Else
            'Perform the users check
            If (oLicenseKey.Get_UserCount() - 1) > oLicenseKey.MaxUsers And oLicenseKey.MaxUsers < 4095 Then
                'Buy more user licenses
                Response.Redirect("../../License.aspx?error=2")
            End If

            'Perform the queue check
            If oLicenseKey.Get_QueueCount() > oLicenseKey.MaxQueues And oLicenseKey.MaxQueues < 255 Then
                'Buy more queue licenses
                Response.Redirect("../../License.aspx?error=3")
            End If

            'Check the version of the license
            If oLicenseKey.LicenseVersion <> Reflection.Assembly.GetExecutingAssembly.GetName().Version.Major Then
                'Renew the license from the developers
                Response.Redirect("../../License.aspx?error=4")
            End If

            'Perform the call count check
            If oLicenseKey.LicenseTypeID = 9 Then
                ' For licence type 9, MaxUsers also caps the call count.
                If oLicenseKey.Get_CallCount > oLicenseKey.MaxUsers Then
                    'Renew the license from the developers
                    Response.Redirect("../../License.aspx?error=5")
                End If
            End If
        End If

        'NTAuto app logon procedures and role check
        If oSecurityCheck.RunCheck Then
            oUserDetails = oSecurityCheck.UserDetails
            bLoad = True
            If oUserDetails.MustChangePassword Then
                ' Only ever set to 1 here, never cleared.
                hdnChgPwd.Value = "1"
            End If
        Else
            bLoad = False
        End If

        ' A failed security check sends the user to the automatic logon page.
        If Not bLoad Then
            Response.Redirect("../../ntautologon.aspx")
        End If
    End Sub

End Class
