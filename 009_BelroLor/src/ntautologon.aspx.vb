' Signs a visitor in from their Windows or Azure AD identity and then forwards them to the page
' they asked for. Each load first loads the application license and caches it in Application
' state, or redirects to SystemError.aspx when loading fails with an error. On the first request,
' Page_Load reads the target from the text after the last "requrl=" and falls back to default.aspx
' unless it is a plain relative path. It then calls Logon_Check, which reuses a user already in
' Session or authenticates the identity, stores UserDetails in Session, records the logon in
' tbl_Users and writes audit and table logs.
Imports Microsoft.VisualBasic.CompareMethod
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web

Partial Class ntautologon
    Inherits System.Web.UI.Page
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Public oUserDetails As New AlreRen.belroLor.Library.UserDetails
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private storageConnectionString As String = String.Empty
    Private strLogTable As String = String.Empty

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
        Dim strStartURL As String = String.Empty
        strStartURL = Request.Url.ToString
        ' Removes every "#" character, matched case-insensitively, so none ends up in the
        ' extracted redirect target.
        strStartURL = Replace(strStartURL, "#", "", , , Text)

        Dim oAppLicense As New AlreRen.belroLor.Library.ApplicationLicense
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        storageConnectionString = oGlobalSettings.AzureStorageConnectionString
        strLogTable = AppConfiguration.LogTable

        Try
            oAppLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
            ' The license is cached only when the key loads. A failed load redirects only if it
            ' reports an error text; otherwise the logon continues.
            If oAppLicense.GetLicenseKey() Then
                oAppLicense.CheckLicenseKey("")
                'cache result to the Application object
                ' -------------------------------------------------------------------------
                Application.Lock()
                Application("HD_APPLICENSE") = oAppLicense
                Application.UnLock()
            Else
                If oAppLicense.LicenseKeyError <> "" Then
                    Session("HD_ERROR") = oAppLicense.LicenseKeyError
                    Response.Redirect("SystemError.aspx")
                    Exit Sub
                End If
            End If
        Catch objException As Exception
            ' Any exception ends the request with only the source and message written, so no logon
            ' is attempted.
            Response.Write(objException.Source & " - " & objException.Message)
            Exit Sub
        End Try


        If IsPostBack = False Then
            Dim startIndx As Integer
            Dim lenVal As Integer
            Dim remoteURL As String = ""

            ' InStrRev gives the 1-based start p of the last "requrl=". Example: in a 20-character
            ' URL with p=10, startIndx is 17 (just past "=") and lenVal is 20-16=4, so Mid returns
            ' characters 17 to 20.
            If InStrRev(strStartURL, "requrl=", , Text) > 0 Then
                startIndx = InStrRev(strStartURL, "requrl=", , Text) + 7
                lenVal = strStartURL.Length - (InStrRev(strStartURL, "requrl=", , Text) + 6)
                remoteURL = Mid(strStartURL, startIndx, lenVal)
            End If

            ' Empty values, values that are not well-formed relative URIs, and values starting
            ' with "//", "/\" or "\" become default.aspx. This keeps the redirect a path on this
            ' site rather than a protocol-relative address.
            If remoteURL = "" OrElse Not Uri.IsWellFormedUriString(remoteURL, UriKind.Relative) OrElse remoteURL.StartsWith("//") OrElse remoteURL.StartsWith("/\") OrElse remoteURL.StartsWith("\") Then
                remoteURL = "default.aspx"
            End If

            If Logon_Check() Then
                Response.Redirect(remoteURL)
                Exit Sub
            Else
                ' A 401 status means Logon_Check issued the OpenID Connect challenge, so that
                ' challenge keeps the response and no other redirect is added.
                If Response.StatusCode = 401 Then Exit Sub
                If oGlobalSettings.AzureClientID = "" And oGlobalSettings.AzureTenantID = "" And oGlobalSettings.AzureADInstance = "" Then
                    Response.Redirect("logon2.aspx")
                    Exit Sub
                Else
                    Response.Redirect("default.aspx")
                    Exit Sub
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns True when Session already holds a user or the resolved identity authenticates. On
    ''' failure it redirects to logon2.aspx, and adds ecode=-101 when the identity came from Azure
    ''' AD.
    ''' </summary>
    Function Logon_Check() As Boolean
        Logon_Check = False
        Dim oSecCheck As New SecurityCheck
        Dim lngUserID As Integer = -1
        Dim strLogData As String = ""

        oSecCheck.ConnectionString = oGlobalSettings.ConnectionString
        Dim sWindowsUser As String = ""
        Dim bADLogin As Boolean = False

        ' A user already in Session counts as logged in without being checked again, so no audit
        ' or log entry is written for that case.
        If IsNothing(Session("HD_USER")) Then
            Try

                ' All three Azure settings must be non-empty to use Azure AD. An unauthenticated
                ' request is then challenged with a return address of default.aspx. The function
                ' exits early, so it returns False and writes no log.
                If oGlobalSettings.AzureClientID <> "" And oGlobalSettings.AzureTenantID <> "" And oGlobalSettings.AzureADInstance <> "" Then
                    If Request.IsAuthenticated = False Then
                        Dim prop As Microsoft.Owin.Security.AuthenticationProperties = New Microsoft.Owin.Security.AuthenticationProperties()
                        prop.RedirectUri = oGlobalSettings.belroLorURL & "/default.aspx"
                        Context.Request.GetOwinContext().Authentication.Challenge(prop, "OpenIdConnect")
                        Exit Function
                    Else
                        sWindowsUser = System.Threading.Thread.CurrentPrincipal.Identity.Name
                        bADLogin = True
                    End If
                End If

                ' Falls back to the Windows identity when Azure AD is not configured.
                If sWindowsUser = "" Then
                    sWindowsUser = User.Identity.Name
                End If

                ' Example: "DOMAIN\jsmith" has "\" at position 7, so Mid starts at 8 for 13-7=6
                ' characters, giving "jsmith". A name with no "\" gives InStr 0 and comes back
                ' whole.
                If oGlobalSettings.RemoveDomainFromUsername = True Then
                    'remove domain from name
                    sWindowsUser = Mid(sWindowsUser, InStr(sWindowsUser, "\") + 1, Len(sWindowsUser) - InStr(sWindowsUser, "\"))
                End If

                If oSecCheck.AuthenticateWindowsUser(sWindowsUser, bADLogin) Then
                    'Logon_Check = true, if function is called with no errors
                    Logon_Check = True
                    oUserDetails.UserID = oSecCheck.UserID
                    oUserDetails.GetUserDetails()
                    Session("HD_USER") = oUserDetails
                    lngUserID = oSecCheck.UserID

                    Dim strSQL As String = ""
                    ' The token starts as a new GUID with its hyphens removed. Single quotes are
                    ' doubled because the token is placed inside an N'...' SQL literal.
                    Dim strSecureToken As String = Replace(New AlreRen.belroLor.Library.utils1().SimpleEncryptDecrypt(Guid.NewGuid().ToString.Replace("-", ""), 18, 1), "'", "''", , , Text)

                    Dim db As New SqlDatabase(strConnect)
                    ' LastLogon is written as server local time in "yyyy/MM/dd HH:mm:ss" form.
                    strSQL = "UPDATE tbl_Users SET AuthenticationToken = N'" & strSecureToken & "', " & _
                             "LastLogon = '" & Strings.Format(Now, "yyyy/MM/dd HH:mm:ss") & "', LoggedIn = 1 WHERE UserID = " & oUserDetails.UserID.ToString()

                    db.ExecuteNonQuery(CommandType.Text, strSQL)
                    db = Nothing

                    strLogData = sWindowsUser & " successfully logged in "
                    If bADLogin = True Then
                        strLogData = strLogData & " with AzureAD Authentication."
                    Else
                        strLogData = strLogData & " with Windows Authentication."
                    End If

                Else
                    strLogData = "Invalid Credentials for username '" & sWindowsUser & "'"
                End If
            Catch ex As Exception
                ' Any exception, including one thrown after a successful authentication, makes the
                ' result False and puts the error message in the log text.
                Logon_Check = False
                strLogData = sWindowsUser & " failed to log in." & Chr(13) & "Error: " & ex.Message
            End Try
            ' Line breaks are normalised and the browser's user agent is appended, so the audit
            ' record and the table log get the same text.
            strLogData = Replace(strLogData, "<br />", vbNewLine, , , Text)
            strLogData = strLogData & vbNewLine & "Via Browser: " & Request.ServerVariables("HTTP_USER_AGENT")
            ' lngUserID stays -1 unless authentication succeeded.
            If oGlobalSettings.UserAccessAudit = True Then
                'security
                oSecCheck.SetUserAccessAudit(lngUserID, -1, 101, 0, 0, strLogData)
            End If
            ' Cloud logging runs only when both the storage connection string and the table name
            ' are set.
            If storageConnectionString <> "" And strLogTable <> "" Then
                'cloud based logging
                TableLogging.WriteToTable(storageConnectionString, strLogTable, strLogData)
            End If
        Else
            Logon_Check = True
        End If
        oSecCheck = Nothing
        If bADLogin = True And Logon_Check = False Then
            Response.Redirect("logon2.aspx?ecode=-101")
        ElseIf Logon_Check = False Then
            Response.Redirect("logon2.aspx")
        End If
    End Function

End Class
