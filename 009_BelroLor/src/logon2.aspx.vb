' Runs the sign-in page. On first load it sends sessions flagged as locked out to the lockout
' page, and signs a user in directly from a "remember me" cookie whose protected user ID decodes
' to a positive number. On postback, the hidden login-type field picks the path: the AZUREAD,
' FACEBOOK and GOOGLE values write an auth-type cookie and transfer to default.aspx, while a
' numeric type of 0 must pass the captcha before CheckLogon runs. CheckLogon either issues the
' forms-auth redirect or updates the retry counter in tbl_UserLockout and may redirect to the
' lockout page. Both login paths call SetUserSession, which puts the user details in Session
' "HD_USER" and stamps the user row.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.Security
Imports System.Web
Imports AlreRen.belroLor.Library
Imports Microsoft.VisualBasic

Public Class logon2
    Inherits System.Web.UI.Page
	
    ''' <summary>
    ''' Read from configuration when the page is constructed, and used for the license check,
    ''' CheckLogon, SetUserSession and IsAccountLockedOut; the helper objects are given
    ''' oGlobalSettings.ConnectionString instead in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Stays 0 until Page_Load copies the global setting. CheckLogon encrypts the typed username
    ''' only when this is 1, and decrypts the stored password when it is 1 or 2.
    ''' </summary>
    Dim intUNPWDEncryption As Integer = 0
    Dim oUtils As New AlreRen.belroLor.Library.utils1
    ''' <summary>
    ''' Filled by SetUserSession and stored in the session; the cookie logon path passes its
    ''' Username to the forms-auth redirect.
    ''' </summary>
    Public oUserDetails As New AlreRen.belroLor.Library.UserDetails
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Together with strLogTable, this must be non-empty for CheckLogon to write its message to the
    ''' table log.
    ''' </summary>
    Dim storageConnectionString As String = String.Empty
    Dim strLogTable As String = String.Empty

    ''' <summary>
    ''' This instance is replaced in Page_Init by the control loaded from the .ascx file.
    ''' </summary>
    Private vCaptchaControl As New versaCaptcha.Captcha

    'Assembly Information
#Region " Assembly Info "
    ''' <summary>
    ''' The assembly info properties read from the assembly that holds this page's code.
    ''' </summary>
    Public ReadOnly Property AsmName() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName().Name.ToString
        End Get
    End Property

    Public ReadOnly Property AsmFQName() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName().FullName.ToString
        End Get
    End Property

    Public ReadOnly Property CodeBase() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.CodeBase
        End Get
    End Property

    ''' <summary>
    ''' Requires the assembly to carry the attribute: GetCustomAttributes returns an empty array
    ''' otherwise, and reading element 0 then throws. Company, Description, Product and Title follow
    ''' the same pattern.
    ''' </summary>
    Public ReadOnly Property Copyright() As String
        Get
            Dim asmAttributes() As Object
            Dim vAttrib As System.Reflection.AssemblyCopyrightAttribute
            Dim attribType As Type

            attribType = GetType(System.Reflection.AssemblyCopyrightAttribute)
            asmAttributes = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attribType, False)
            vAttrib = CType(asmAttributes(0), System.Reflection.AssemblyCopyrightAttribute)
            Return vAttrib.Copyright
        End Get
    End Property

    Public ReadOnly Property Company() As String
        Get
            Dim asmAttributes() As Object
            Dim vAttrib As System.Reflection.AssemblyCompanyAttribute
            Dim attribType As Type

            attribType = GetType(System.Reflection.AssemblyCompanyAttribute)
            asmAttributes = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attribType, False)
            vAttrib = CType(asmAttributes(0), System.Reflection.AssemblyCompanyAttribute)
            Return vAttrib.Company
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Dim asmAttributes() As Object
            Dim vAttrib As System.Reflection.AssemblyDescriptionAttribute
            Dim attribType As Type

            attribType = GetType(System.Reflection.AssemblyDescriptionAttribute)
            asmAttributes = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attribType, False)
            vAttrib = CType(asmAttributes(0), System.Reflection.AssemblyDescriptionAttribute)
            Return vAttrib.Description
        End Get
    End Property

    Public ReadOnly Property Product() As String
        Get
            Dim asmAttributes() As Object
            Dim vAttrib As System.Reflection.AssemblyProductAttribute
            Dim attribType As Type

            attribType = GetType(System.Reflection.AssemblyProductAttribute)
            asmAttributes = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attribType, False)
            vAttrib = CType(asmAttributes(0), System.Reflection.AssemblyProductAttribute)
            Return vAttrib.Product
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Dim asmAttributes() As Object
            Dim vAttrib As System.Reflection.AssemblyTitleAttribute
            Dim attribType As Type

            attribType = GetType(System.Reflection.AssemblyTitleAttribute)
            asmAttributes = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(attribType, False)
            vAttrib = CType(asmAttributes(0), System.Reflection.AssemblyTitleAttribute)
            Return vAttrib.Title
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString
        End Get
    End Property
#End Region

    'Page Init
    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        ' The captcha is created in Init so that it is in the control tree before postback data is
        ' loaded. Page_Load later reads Session item "vCaptcha", which is the same name as the ID
        ' given here.
        vCaptchaControl = Page.LoadControl("~/Controls/versaCaptcha/Captcha.ascx")

        vCaptchaControl.ID = "vCaptcha"
        vCaptchaControl.BackgroundColour = "#ffffff"
        vCaptchaControl.ForegroundColour = "#0a246a"
        vCaptchaControl.RandomFont = "Webdings"
        ' The captcha text is six characters long.
        vCaptchaControl.CaptchaLength = CInt("6")
        vCaptchaControl.DrawBgLines = "Less"

        ' Adding the control to the placeholder is what makes it render and take part in
        ' postbacks.
        plchCaptcha.Controls.Add(vCaptchaControl)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intUserID As Integer

        EnableViewState = True

        ' These settings are copied on every request, before any branch below uses them.
        intUNPWDEncryption = oGlobalSettings.UNPWDEncryption
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        oUtils.ConnectionString = oGlobalSettings.ConnectionString

        storageConnectionString = oGlobalSettings.AzureStorageConnectionString
        strLogTable = AppConfiguration.LogTable

        'Handle Application Licensing.
        Dim oAppLicense As New ApplicationLicense

        ' Any failure in the license lookup is swallowed so that the login page still loads. A
        ' valid key object is stored in Application state, and the lock/unlock pair keeps
        ' concurrent requests from writing it at the same time.
        Try
            oAppLicense.ConnectionString = strConnect
            If oAppLicense.GetLicenseKey = True Then
                'Check Key is still valid.
                oAppLicense.CheckLicenseKey("")
                Application.Lock()
                Application.Item("HD_APPLICENSE") = oAppLicense
                Application.UnLock()
            End If
        Catch
            'Catch any error accessing the db. No real need to do anything as they'll probably fail when accessing reports later.
        End Try
        'End handle Application Licensing.

        intUserID = -1

        ' First request: check the lockout flag, then try the remember-me cookie.
        If Not Page.IsPostBack Then

            ' HD_LOCKOUT holds a numeric user ID when CheckLogon locked a known account, or a GUID
            ' otherwise. A numeric value redirects only while the database still reports the
            ' account as locked. Any other value always goes to the generic lockout page.
            If Not IsNothing(Session.Item("HD_LOCKOUT")) Then
                If IsNumeric(Session.Item("HD_LOCKOUT")) Then
                    intUserID = Session.Item("HD_LOCKOUT")

                    If IsAccountLockedOut(intUserID) Then
                        Response.Redirect("~/Account/Lockout/" & intUserID.ToString)
                    End If
                Else
                    Response.Redirect("~/Account/Lockout")
                End If
            End If

            If Request.QueryString("cookiemode") = "1" AndAlso Not Request.Cookies("belroLor") Is Nothing Then
                Request.Cookies("belroLor").Expires = DateAdd(DateInterval.Second, -1, Now)
            End If

            lblSysMsg.Text = ""

            Dim strUsername As String = ""
            Dim objTicket As HttpCookie
            Dim blnCookieLogon As Boolean = False

            ' The UserID value was written by CheckLogon as a MachineKey-protected token.
            ' ReadCookieUserID returns -1 for anything it cannot read, so only a positive ID signs
            ' the user in.
            objTicket = Request.Cookies("belroLor")
            If Not objTicket Is Nothing Then
                intUserID = ReadCookieUserID(objTicket("UserID"))
                If intUserID > 0 Then
                    'Auto Create security cookie.
                    SetUserSession(intUserID)
                    blnCookieLogon = True
                    ' The session lifetime is matched to the forms ticket timeout before the
                    ' ticket is issued and the browser is redirected. Without forms auth, the
                    ' request is transferred to default.aspx on the server.
                    If FormsAuthentication.IsEnabled Then
                        Session.Timeout = FormsAuthentication.Timeout.TotalMinutes
                        FormsAuthentication.RedirectFromLoginPage(oUserDetails.Username, False)
                    Else
                        Server.Transfer("default.aspx")
                    End If
                Else
                    blnCookieLogon = False
                End If
            End If

            ' No cookie logon took place, so the form is prepared and the password box gets its
            ' client-side keypress handler.
            If blnCookieLogon = False Then
                txtUsername.Value = strUsername
                txtPassword.Attributes.Add("onkeypress", "return onPasswordKeypress(event);")
            End If
        Else

            ' The hidden field is empty on postbacks that are not login attempts; those just fall
            ' through to DataBind.
            If hdnLoginType.Value <> "" Then

                Dim objTicket As New HttpCookie("belroLor")

                Select Case hdnLoginType.Value
                    ' The external provider cases only record the auth type in a 7-day cookie,
                    ' with no credential check here. That cookie has no UserID, so
                    ' ReadCookieUserID returns -1 for it on a later first load.
                    Case "AZUREAD"
                        objTicket.Values.Add("AuthType", "AZUREAD")
                        objTicket.Expires = DateTime.Now.AddDays(7)
                        Response.Cookies.Add(objTicket)
                        Server.Transfer("default.aspx")

                    Case "FACEBOOK"
                        objTicket.Values.Add("AuthType", "FACEBOOK")
                        objTicket.Expires = DateTime.Now.AddDays(7)
                        Response.Cookies.Add(objTicket)
                        Server.Transfer("default.aspx")

                    Case "GOOGLE"
                        objTicket.Values.Add("AuthType", "GOOGLE")
                        objTicket.Expires = DateTime.Now.AddDays(7)
                        Response.Cookies.Add(objTicket)
                        Server.Transfer("default.aspx")

                    Case Else
                        'Profile User.

                        Dim blnCaptcha As Boolean = False
                        ' CInt throws if the value is neither numeric nor one of the three names
                        ' above. Only type 0 checks the captcha; for any other number blnCaptcha
                        ' stays False, so CheckLogon is not reached from this branch.
                        If CInt(hdnLoginType.Value) = 0 Then
                            'Captcha Check here
                            If Request.TotalBytes <> 0 Then
                                Dim strGetCaptcha As String = ""
                                If Not IsNothing(Session.Item("vCaptcha")) Then
                                    strGetCaptcha = Session.Item("vCaptcha")
                                End If
                                ' The expected text is looked up in the Cache under the key held
                                ' in the session. The comparison passes False for ignoreCase, so
                                ' the typed code must match exactly, including case.
                                If String.Compare(CType(Context.Cache.Get(strGetCaptcha), String), Request.Form("txtVerifyCode"), False) = 0 Then
                                    blnCaptcha = True
                                    lblSysMsg.Text = strGetCaptcha
                                Else
                                    blnCaptcha = False
                                    lblSysMsg.Text = strGetCaptcha & " - Cannot validate captcha text!"
                                End If
                            End If
                        End If


                        If blnCaptcha = True Then
                            CheckLogon()
                        End If
                End Select
            End If

        End If


        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Looks up the account, checks the password, and then either signs the user in or records the
    ''' failure against tbl_UserLockout. It also writes the outcome message to the access audit and
    ''' the table log.
    ''' </summary>
    Sub CheckLogon()
        Dim strSQL As String = ""
        Dim strMsg As String = ""
        Dim strError As String = ""
        Dim strPassword As String = ""
        Dim strUsername As String = txtUsername.Value
        Dim strUserCode As String = ""
        ' The hidden field value converted to a number: 0 means username/password, while 1 and 2
        ' search by Email and tag the success message as Facebook or Google.
        Dim intMemberType As Integer = hdnLoginType.Value
        Dim strPassword_Validate As String = txtPassword.Value
        Dim blnLoginOK As Boolean = False
        Dim intValue As Integer = -1
        Dim blnDisabled As Boolean = False
        Dim blnLockout As Boolean = False
        Dim intRetryAttempts As Integer = 0
        ' The default Date value, used when the user has no lockout row.
        Dim dtLastAttempt As Date = #12:00:00 AM#

        If intUNPWDEncryption = 1 Then
            ' From here on the encrypted form is used in the query, the cookie and every message.
            strUsername = oUtils.EncryptString(strUsername, "")
        End If
        Dim db As New SqlDatabase(strConnect)

        ' Types 1 and 2 match on Email, and every other type matches on Username; all of them also
        ' match AliasUsername with LIKE.
        If intMemberType = 1 Or intMemberType = 2 Then
            strSQL = "SELECT tbl_Users.UserID, tbl_Users.Username, tbl_Users.UserCode, tbl_Users.Password, tbl_Users.LogonStatus, tbl_Users.Archived, tbl_UserLockout.RetryAttempts, tbl_UserLockout.LastAttemptDate" & _
                " FROM tbl_Users LEFT OUTER JOIN tbl_UserLockout ON tbl_UserLockout.UserID = tbl_Users.UserID" & _
                " WHERE Email = @Username OR AliasUsername LIKE @Username"
        Else
            strSQL = "SELECT tbl_Users.UserID, tbl_Users.Username, tbl_Users.UserCode, tbl_Users.Password, tbl_Users.LogonStatus, tbl_Users.Archived, tbl_UserLockout.RetryAttempts, tbl_UserLockout.LastAttemptDate" & _
                " FROM tbl_Users LEFT OUTER JOIN tbl_UserLockout ON tbl_UserLockout.UserID = tbl_Users.UserID" & _
                " WHERE Username = @Username OR AliasUsername LIKE @Username"
        End If

        ' Default failure text, replaced below by the disabled or archived message when those
        ' apply.
        strError = "Invalid username / credentials, please re-enter or try alternative method."

        Try

            Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmd, "@Username", DbType.String, strUsername)
            Dim dr As SqlClient.SqlDataReader
            dr = db.ExecuteReader(cmd)
            ' Only the first returned row is used.
            If dr.Read Then
                intValue = CInt(dr.Item("UserID"))

                'Retry Attempts
                If Not IsDBNull(dr.Item("RetryAttempts")) Then
                    ' Stores the attempt count including this one, so a stored 2 becomes 3. A
                    ' value of -1 means there is no lockout row, which makes the failure branch
                    ' insert one.
                    intRetryAttempts = CInt(dr.Item("RetryAttempts")) + 1
                Else
                    intRetryAttempts = -1
                End If
                'Last Attempt Date
                If Not IsDBNull(dr.Item("LastAttemptDate")) Then
                    dtLastAttempt = CDate(dr.Item("LastAttemptDate"))
                Else
                    dtLastAttempt = #12:00:00 AM#
                End If

                ' Only type 0 compares a password. For other types blnLoginOK stays False, so they
                ' always end in the failure branch.
                If intMemberType = 0 Then
                    ' Code
                    If Not IsDBNull(dr.Item("UserCode")) Then
                        strUserCode = dr.Item("UserCode")
                    Else
                        strUserCode = ""
                    End If
                    ' Password
                    If Not IsDBNull(dr.Item("Password")) Then
                        strPassword = dr.Item("Password")
                    Else
                        strPassword = ""
                    End If
                    If intUNPWDEncryption = 1 Or intUNPWDEncryption = 2 Then
                        ' The stored password is decrypted using the user's code as the key, then
                        ' compared exactly with the typed value.
                        strPassword = oUtils.DecryptString(strPassword, strUserCode)
                    End If

                    If strPassword = strPassword_Validate Then
                        blnLoginOK = True
                    End If
                End If

                ' Despite its name, blnDisabled = True marks a successful login on an account
                ' whose LogonStatus is true.
                If blnLoginOK = True Then
                    ' Logon Status
                    If CBool(dr.Item("LogonStatus")) = True Then
                        blnDisabled = True
                    Else
                        strError = "Account disabled (" & strUsername & ")"
                    End If
                End If ' End Disabled

                ' Archive Status
                If Not IsDBNull(dr.Item("Archived")) Then
                    If CBool(dr.Item("Archived")) = True Then
                        blnDisabled = False
                        strError = "Account archived (" & strUsername & ")"
                    End If
                End If
            End If
            dr.Close()
            dr = Nothing
            ' Runs for every lookup that did not throw, including failures and intValue = -1. The
            ' failure branch later removes HD_USER again.
            SetUserSession(intValue)

        Catch ex As Exception
            ' A database error clears the session user, shows the message, and leaves before any
            ' lockout, audit or logging step.
            If Not IsNothing(Session.Item("HD_USER")) Then
                Session.Remove("HD_USER")
            End If
            lblSysMsg.Text = "Error Accessing Database.<br />" & ex.Message & "<br />" & ex.Source
            Exit Sub
        End Try

        ' Successful login path.
        If blnDisabled = True Then

            If chkRememberMe.Checked Then
                Dim objTicket As New HttpCookie("belroLor")
                objTicket.Values.Add("Username", strUsername)
                ' The user ID is MachineKey-protected and URL-token encoded, the exact reverse of
                ' ReadCookieUserID. The Username value is the encrypted form when encryption
                ' setting 1 is on.
                objTicket.Values.Add("UserID", HttpServerUtility.UrlTokenEncode(MachineKey.Protect(System.Text.Encoding.UTF8.GetBytes(CStr(intValue)))))
                objTicket.Values.Add("AuthType", hdnLoginType.Value)
                objTicket.Expires = DateTime.Now.AddDays(7)
                Response.Cookies.Add(objTicket)
            End If

            strMsg = strUsername & " successfully logged in"

            If intMemberType = 1 Then
                strMsg = strMsg & " via Facebook authentication."
            ElseIf intMemberType = 2 Then
                strMsg = strMsg & " via Google authentication."
            Else
                strMsg = strMsg & "."
            End If
            ' The forms ticket is issued for the username exactly as typed, not the encrypted
            ' form.
            Session.Timeout = FormsAuthentication.Timeout.TotalMinutes
            FormsAuthentication.RedirectFromLoginPage(txtUsername.Value, False)
        Else
            ' Failure counting only applies to a known user ID.
            If intValue > 0 Then
                If intRetryAttempts = -1 Then
                    ' This is the first failure with no lockout row yet, so the count starts at 1.
                    strSQL = "INSERT INTO tbl_UserLockout (UserID, RetryAttempts, LastAttemptDate) VALUES (" & intValue.ToString & ", 1, GETDATE())"
                    db.ExecuteNonQuery(CommandType.Text, strSQL)
                    intRetryAttempts = 1
                Else
                    'Check last attempt and set accordingly.
                    If DateDiff(DateInterval.Second, dtLastAttempt, Now) < (AppConfiguration.AccountLockoutTimer * 60) Then
                        If intRetryAttempts < AppConfiguration.LoginAttempts Then
                            strSQL = "UPDATE tbl_UserLockout SET RetryAttempts = RetryAttempts + 1, LastAttemptDate = GETDATE() WHERE UserID = " & intValue.ToString
                            db.ExecuteNonQuery(CommandType.Text, strSQL)
                        ElseIf intRetryAttempts = AppConfiguration.LoginAttempts Then
                            strSQL = "UPDATE tbl_UserLockout SET RetryAttempts = " & AppConfiguration.LoginAttempts & ", LastAttemptDate = GETDATE() WHERE UserID = " & intValue.ToString
                            db.ExecuteNonQuery(CommandType.Text, strSQL)
                            blnLockout = True
                        Else
                            blnLockout = True
                        End If
                    Else
                        strSQL = "UPDATE tbl_UserLockout SET RetryAttempts = 1, LastAttemptDate = GETDATE() WHERE UserID = " & intValue.ToString
                        db.ExecuteNonQuery(CommandType.Text, strSQL)
                        intRetryAttempts = 1
                    End If
                End If
            End If

            ' Not locked: show the error and clear the session flags.
            If blnLockout = False Then
                ' Unknown username: if HD_LOCKOUT already holds a non-numeric value, blnLockout
                ' becomes True and the end of the method redirects to the generic lockout page.
                If intValue = -1 Then
                    lblSysMsg.Text = strError
                    If Not IsNothing(Session.Item("HD_LOCKOUT")) Then
                        If Not IsNumeric(Session.Item("HD_LOCKOUT")) Then
                            blnLockout = True
                        End If
                    Else
                        Session.Item("HD_LOCKOUT") = Guid.NewGuid.ToString
                    End If
                Else
                    ' Example: LoginAttempts 5 with intRetryAttempts 1 (after an insert or reset)
                    ' shows 4 attempts remaining.
                    lblSysMsg.Text = strError & "<br />You have " & CStr(AppConfiguration.LoginAttempts - intRetryAttempts) & " attempts remaining.<br />"
                End If

                ' Only "Invalid..." messages get the username appended; the disabled and archived
                ' texts already include it.
                If InStr(strError, "Invalid", CompareMethod.Text) > 0 Then
                    strError = strError & "(" & strUsername & ")"
                End If

                strMsg = strError

                ' Both session flags are removed here, including a GUID that was set just above in
                ' this same call.
                If Not IsNothing(Session.Item("HD_LOCKOUT")) Then
                    Session.Remove("HD_LOCKOUT")
                End If
                If Not IsNothing(Session.Item("HD_USER")) Then
                    Session.Remove("HD_USER")
                End If
            Else
                ' Locked: a numeric flag lets the next first load re-check the database for this
                ' user, while a GUID always leads to the generic lockout page.
                If intValue > 0 Then
                    Session.Item("HD_LOCKOUT") = intValue.ToString
                Else
                    Session.Item("HD_LOCKOUT") = Guid.NewGuid.ToString
                End If
            End If
        End If


        ' HTML line breaks become CRLF for the audit and log text, and the browser's user agent is
        ' added.
        strMsg = Replace(strMsg, "<br />", Chr(13) & Chr(10), 1, -1, CompareMethod.Text)
        strMsg = strMsg & Chr(13) & Chr(10) & "Via Browser: " & Request.ServerVariables("HTTP_USER_AGENT")

        ' Audit
        If oGlobalSettings.UserAccessAudit Then
            Dim oSC As New SecurityCheck
            oSC.ConnectionString = strConnect
            oSC.SetUserAccessAudit(intValue, -1, AuditType.UserMaintenance, 0, 0, strMsg)
        End If

        ' Both the storage connection and the table name must be configured.
        If storageConnectionString <> "" And strLogTable <> "" Then
            Call TableLogging.WriteToTable(storageConnectionString, strLogTable, strMsg)
        End If

        ' Redirects with the user ID when it is known, so the lockout page gets the specific
        ' account.
        If blnLockout = True Then
            If intValue = -1 Then
                Response.Redirect("~/Account/Lockout/")
            Else
                Response.Redirect("~/Account/Lockout/" & intValue.ToString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the details for intUserID into the session object, then records a fresh authentication
    ''' token, the logon time and LoggedIn = 1 on that user's row.
    ''' </summary>
    Sub SetUserSession(ByVal intUserID As Integer)
        Dim strToken As String = ""
        Dim strSQL As String = ""

        ' Now Set Session.
        oUserDetails.UserID = intUserID
        oUserDetails.GetUserDetails()
        Session.Item("HD_USER") = oUserDetails

        ' A GUID without hyphens is passed through SimpleEncryptDecrypt, and then its single
        ' quotes are doubled because the result goes inside an N'...' literal in the SQL text.
        strToken = Replace(oUtils.SimpleEncryptDecrypt(Guid.NewGuid.ToString.Replace("-", ""), 18, 1), "'", "''")

        strSQL = ""
        Dim db As New SqlDatabase(strConnect)

        ' LastLogon is written as a yyyy/MM/dd HH:mm:ss string taken from the web server's clock.
        strSQL = "UPDATE tbl_Users SET AuthenticationToken = N'" & strToken & "', LastLogon = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', LoggedIn = 1 WHERE UserID = " & intUserID.ToString
        db.ExecuteNonQuery(CommandType.Text, strSQL)
        db = Nothing

    End Sub

    ''' <summary>
    ''' Reverses the cookie encoding done in CheckLogon. It returns -1 for an empty value, a token
    ''' that fails to decode or unprotect (the exception is swallowed), a null result, or text that
    ''' is not an integer.
    ''' </summary>
    Private Function ReadCookieUserID(ByVal strValue As String) As Integer
        If String.IsNullOrEmpty(strValue) Then Return -1
        Try
            Dim bytData As Byte() = MachineKey.Unprotect(HttpServerUtility.UrlTokenDecode(strValue))
            Dim intID As Integer
            If bytData IsNot Nothing AndAlso Integer.TryParse(System.Text.Encoding.UTF8.GetString(bytData), intID) Then
                Return intID
            End If
        Catch ex As Exception
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Locked means the stored RetryAttempts is at least LoginAttempts and the seconds since the
    ''' last attempt, computed by SQL Server, are under AccountLockoutTimer × 60. With a 15-minute
    ''' timer, a last attempt 600 seconds ago is locked and one 1000 seconds ago is not. No row
    ''' means not locked.
    ''' </summary>
    Function IsAccountLockedOut(ByVal UserID As Integer) As Boolean
        Dim strSQL As String = String.Empty
        Dim blnLockedOut As Boolean = False

        strSQL = "SELECT RetryAttempts, DATEDIFF(SECOND, LastAttemptDate, GETDATE()) As LastAttemptSeconds FROM tbl_UserLockout WHERE UserID = " & UserID.ToString
        Dim db As New SqlDatabase(strConnect)
        Dim dr As SqlClient.SqlDataReader
        dr = db.ExecuteReader(CommandType.Text, strSQL)
        If dr.Read Then
            If Not IsDBNull(dr.Item("RetryAttempts")) Then
                If CInt(dr.Item("RetryAttempts")) >= AppConfiguration.LoginAttempts Then
                    If CInt(dr.Item("LastAttemptSeconds")) < (AppConfiguration.AccountLockoutTimer * 60) Then
                        blnLockedOut = True
                    End If
                End If
            End If
        End If

        dr.Close()
        dr = Nothing

        Return blnLockedOut

    End Function
End Class
