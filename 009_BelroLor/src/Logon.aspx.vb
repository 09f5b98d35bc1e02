' Signs users in. On first load it pre-fills the form from the query string, and if a valid
' remember-me cookie is present it skips the form and redirects straight away. On postback,
' CheckLogon looks up the user, compares the password, checks account status and archive flags,
' sets the remember-me cookie, redirects through forms authentication, and then writes audit and
' table logs. Both paths go through SetUserSession, which puts the user details into session state
' and updates the user's row. Page_Load must copy the settings into the fields before CheckLogon
' runs, because CheckLogon reads them.
Imports System.Web.UI
Imports System.Web
Imports System.Web.Security
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.Services.Protocols
Imports System.Data
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Threading
Imports System.Configuration
Imports System.Data.Common
Imports System.Security.Claims
Imports System.Text

Partial Public Class Logon1
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Used for the licence check, the user lookup and SetUserSession, while oUserDetails and
    ''' oUtils are given oGlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' 0 compares plain values, 1 encrypts the typed username and decrypts the stored password, and
    ''' 2 only decrypts the stored password. It stays 0 until Page_Load reads the setting.
    ''' </summary>
    Private intUNPWDEncryption As Integer = 0
    Private oUtils As New utils1
    Public oUserDetails As New UserDetails
    Public oGlobalSettings As New GlobalSettings
    Private storageConnectionString As String = String.Empty 'Azure Storage connect string - Storage Account
    Private strLogTable As String = String.Empty
    ''' <summary>
    ''' The same purpose string must be passed to MachineKey.Protect and Unprotect, so changing it
    ''' makes every existing remember-me token fail to unprotect.
    ''' </summary>
    Private Const strRememberPurpose As String = "belroLor.RememberMe"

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
    Public ReadOnly Property AsmName() As String
        Get
            Return Reflection.Assembly.GetExecutingAssembly().GetName.Name.ToString
        End Get
    End Property

    Public ReadOnly Property AsmFQName() As String
        Get
            Return Reflection.Assembly.GetExecutingAssembly().GetName.FullName.ToString
        End Get
    End Property

    Public ReadOnly Property CodeBase() As String
        Get
            Return Reflection.Assembly.GetExecutingAssembly().CodeBase
        End Get
    End Property

    Public ReadOnly Property Copyright() As String
        Get
            Dim attrType As Type = GetType(Reflection.AssemblyCopyrightAttribute)
            ' Indexing (0) assumes the assembly carries this attribute; if it does not, the index
            ' throws, and the same holds for the properties below.
            Return DirectCast(Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(attrType, False)(0), Reflection.AssemblyCopyrightAttribute).Copyright
        End Get
    End Property

    Public ReadOnly Property Company() As String
        Get
            Dim attrType As Type = GetType(Reflection.AssemblyCompanyAttribute)
            Return DirectCast(Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(attrType, False)(0), Reflection.AssemblyCompanyAttribute).Company
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Dim attrType As Type = GetType(Reflection.AssemblyDescriptionAttribute)
            Return DirectCast(Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(attrType, False)(0), Reflection.AssemblyDescriptionAttribute).Description
        End Get
    End Property

    Public ReadOnly Property Product() As String
        Get
            Dim attrType As Type = GetType(Reflection.AssemblyProductAttribute)
            Return DirectCast(Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(attrType, False)(0), Reflection.AssemblyProductAttribute).Product
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Dim attrType As Type = GetType(Reflection.AssemblyTitleAttribute)
            Return DirectCast(Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(attrType, False)(0), Reflection.AssemblyTitleAttribute).Title
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return Reflection.Assembly.GetExecutingAssembly().GetName.Version.ToString
        End Get
    End Property

    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strReturnURL As String = String.Empty

        ' Runs on every request, before the postback branch, so that CheckLogon sees the
        ' configured mode and connection strings.
        intUNPWDEncryption = oGlobalSettings.UNPWDEncryption
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        oUtils.ConnectionString = oGlobalSettings.ConnectionString
        storageConnectionString = oGlobalSettings.AzureStorageConnectionString
        strLogTable = AppConfiguration.LogTable

        'get license info
        Dim oAPPL As New ApplicationLicense
        ' Any licence failure is swallowed so the logon form still renders.
        Try
            oAPPL.ConnectionString = strConnect
            If oAPPL.GetLicenseKey Then
                oAPPL.CheckLicenseKey("")

                ' Application state is shared by all sessions, so the write is wrapped in Lock and
                ' UnLock.
                Application.Lock()
                Application("HD_APPLICENSE") = oAPPL
                Application.UnLock()
            End If
        Catch
        End Try

        ' This default may be replaced below with an auto-submit handler.
        pgBody.Attributes.Add("onload", "init();")

        strReturnURL = Request.QueryString("requrl")

        If Not IsPostBack Then    ' Not posted back yet

            ' The Azure AD link appears only when all three settings are non-empty.
            If oGlobalSettings.AzureClientID <> "" And oGlobalSettings.AzureTenantID <> "" And oGlobalSettings.AzureADInstance <> "" Then
                lblAADSignon.Text =
                    "If you are signing on using Azure AD, please " &
                    "<a href=""default.aspx"">click here</a> to continue."
            End If

            lblLabel1.Text = ""
            Dim strUserName As String = ""
            Dim strPassword As String = ""

            strUserName = Request.QueryString("username")
            strPassword = Request.QueryString("password")

            ' ecode -101 shows the no-access message and pre-fills the name from the current
            ' principal.
            If Request.QueryString("ecode") = "-101" Then
                lblLabel1.Text = "<span class=""style1"" style=""color: #ff0000;"">User do not have access to belroLor application.</span>"
                strUserName = System.Threading.Thread.CurrentPrincipal.Identity.Name
            End If

            Dim cook1 As HttpCookie
            Dim blnLoggedIn As Boolean = False

            cook1 = Request.Cookies("belroLor")

            If cook1 IsNot Nothing Then
                Dim intUserID As Integer = GetRememberedUserID(cook1)

                ' GetRememberedUserID returns 0 for any missing, tampered or mismatched token,
                ' which falls through to the normal form.
                If intUserID > 0 Then
                    ' Already logged on, get user settings
                    SetUserSession(intUserID)
                    blnLoggedIn = True

                    Session.Timeout = CInt(FormsAuthentication.Timeout.TotalMinutes)
                    ' Passing False issues a non-persistent forms authentication ticket before
                    ' leaving for the requested page.
                    FormsAuthentication.RedirectFromLoginPage(oUserDetails.Username, False)
                Else
                    blnLoggedIn = False
                End If
            End If

            If Not blnLoggedIn Then
                txtUsername.Text = strUserName
                hdnPassword.Value = strPassword

                ' Enter (Carriage Return) key press trigger sbumit.
                txtPassword.Attributes.Add("onkeypress", "return Check_Keys();")

                ' When both values arrive in the query string, the page submits itself on load.
                ' The hidden password field then carries the value, and CheckLogon prefers it over
                ' txtPassword.
                If strUserName <> "" And strPassword <> "" Then     ' Set autosubmit from recover user passowrd page
                    pgBody.Attributes.Add("onload", "window.focus(); cmdSubmit();")
                End If
            End If
        Else
            ' On postback, a successful logon that has a requrl value transfers to that page.
            If CheckLogon() Then
                If strReturnURL <> "" Then
                    Server.Transfer(strReturnURL)
                End If
            End If
        End If
        Page.DataBind()
    End Sub

    Public Function CheckLogon() As Boolean
        Dim intUserID As Integer
        Dim strSQL As String = ""
        Dim strLogDesc As String = ""
        Dim strPassword As String = ""
        Dim strError As String = ""
        Dim strUsername As String = ""
        Dim strSearchPassword As String = ""
        Dim blnLogon As Boolean = False

        strUsername = txtUsername.Text

        ' The hidden field takes precedence, so an auto-submitted password wins over anything
        ' typed.
        If hdnPassword.Value <> "" Then
            strSearchPassword = hdnPassword.Value
        Else
            strSearchPassword = txtPassword.Text
        End If

        Dim blnLogedOn As Boolean = False

        ' In mode 1, names are stored encrypted, so the lookup value is encrypted too. That
        ' encrypted form is also what goes into the cookie and the log text.
        If intUNPWDEncryption = 1 Then
            strUsername = oUtils.EncryptString(strUsername, "")
        End If

        strSQL = "SELECT tbl_Users.UserID, tbl_Users.Username, tbl_Users.Password, tbl_Users.LogonStatus, tbl_Users.Archived " &
            "From tbl_Users " &
            "Where Username = @Username"
        strError = "Invalid credentials, please re-enter."

        Try
            Dim drSQLServer As SqlDataReader
            Dim oDB As New SqlDatabase(strConnect)
            Dim cmdSQL As DbCommand = oDB.GetSqlStringCommand(strSQL)
            oDB.AddInParameter(cmdSQL, "@Username", DbType.String, strUsername)

            drSQLServer = DirectCast(oDB.ExecuteReader(cmdSQL), SqlDataReader)

            ' Only the first matching row is read. If no row matches, intUserID stays 0 and the
            ' error stays "Invalid credentials".
            If drSQLServer.Read = True Then
                If Not IsDBNull(drSQLServer.Item("Password")) Then
                    strPassword = CStr(drSQLServer.Item("Password"))
                Else
                    strPassword = ""
                End If

                If intUNPWDEncryption = 1 Or intUNPWDEncryption = 2 Then
                    strPassword = oUtils.DecryptString(strPassword, "")
                End If

                ' A mismatch leaves intUserID at 0. On a match, the ID is captured even if the
                ' account turns out to be disabled.
                If strPassword = strSearchPassword Then
                    intUserID = CInt(drSQLServer.Item("UserID"))

                    ' Check account status
                    If CBool(drSQLServer.Item("LogonStatus")) Then
                        blnLogedOn = True
                    Else
                        strError = "Account disabled (" & strUsername & ")"
                    End If
                End If

                ' This check runs whether or not the password matched, so an archived account
                ' always reports "archived" rather than "invalid".
                If Not IsDBNull(drSQLServer.Item("Archived")) Then
                    If CBool(drSQLServer.Item("Archived")) Then ' Archived user  
                        blnLogedOn = False
                        strError = "Account archived (" & strUsername & ")"
                    End If
                End If
            End If

            drSQLServer.Close()
            drSQLServer = Nothing

            ' Runs after every successful query, including failed attempts, in which case
            ' intUserID is 0 or belongs to a disabled or archived user.
            SetUserSession(intUserID)

        Catch exError As Exception
            ' A database error returns here, so neither the audit nor the table log is written.
            lblLabel1.Text = "Error Accessing Database." & "<br />" & exError.Message & "<br />" & exError.Source
            Return False
        End Try

        If blnLogedOn = True Then ' Password matches
            Dim NewCookie As HttpCookie

            ' The cookie holds the name, the ID and a MachineKey-protected copy of the ID, and
            ' lasts 7 days. GetRememberedUserID accepts it only when the unprotected token equals
            ' the UserID value.
            If cboxRemember.Checked Then ' Remember me 
                NewCookie = New HttpCookie("belroLor")
                NewCookie.Values.Add("Username", strUsername)
                NewCookie.Values.Add("UserID", CStr(intUserID))
                NewCookie.Values.Add("Token", HttpServerUtility.UrlTokenEncode(MachineKey.Protect(Encoding.UTF8.GetBytes(CStr(intUserID)), strRememberPurpose)))
                NewCookie.Expires = DateTime.Now.AddDays(7)
                Response.Cookies.Add(NewCookie)
            End If

            strLogDesc = strUsername & " successfully logged in."

            ' Set session timeout
            Session.Timeout = CInt(FormsAuthentication.Timeout.TotalMinutes)

            ' Uses the name as typed, not the encrypted strUsername, as the forms authentication
            ' name.
            FormsAuthentication.RedirectFromLoginPage(txtUsername.Text, False)
        Else ' pasword do not match or account archived, disabled
            lblLabel1.Text = strError

            ' The label has already been set, so the username is appended only to the logged copy
            ' of the "Invalid" message.
            If InStr(strError, "Invalid", CompareMethod.Text) > 0 Then
                strError = strError & "(" & strUsername & ")"
            End If

            strLogDesc = strError
        End If

        ' A count of -1 replaces every "<br />" with a line break before the text is stored.
        strLogDesc = Replace(strLogDesc, "<br />", vbCrLf, 1, -1, CompareMethod.Text)
        strLogDesc = strLogDesc & vbCrLf & "Via Browser: " & Request.ServerVariables("HTTP_USER_AGENT")

        ' The audit row uses intUserID, which is 0 when the name or password did not match.
        If oGlobalSettings.UserAccessAudit Then
            Dim oSec As New SecurityCheck
            oSec.ConnectionString = strConnect
            oSec.SetUserAccessAudit(intUserID, -1, AuditType.UserLogon, 0, 0, strLogDesc)
        End If

        ' Table logging happens only when both the storage connection and the table name are
        ' configured.
        If storageConnectionString <> "" And strLogTable <> "" Then
            Call TableLogging.WriteToTable(storageConnectionString, strLogTable, strLogDesc)
        End If

        Return blnLogedOn
    End Function

    ''' <summary>
    ''' Returns 0 when the token is absent, when UrlTokenDecode yields Nothing, when Unprotect
    ''' throws, or when the decoded ID differs from the cookie's UserID. For example, a UserID of
    ''' "42" with a token protecting "42" returns 42.
    ''' </summary>
    Private Function GetRememberedUserID(cook As HttpCookie) As Integer
        Dim strToken As String = cook.Item("Token")
        If String.IsNullOrEmpty(strToken) Then Return 0
        Try
            Dim bytToken As Byte() = HttpServerUtility.UrlTokenDecode(strToken)
            If bytToken Is Nothing Then Return 0
            Dim strUserID As String = Encoding.UTF8.GetString(MachineKey.Unprotect(bytToken, strRememberPurpose))
            If strUserID = cook.Item("UserID") Then Return CInt(strUserID)
        Catch ex As Exception
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Shared by the cookie path and CheckLogon. It fills oUserDetails for the ID, stores it in
    ''' session as HD_USER, and writes a fresh access key, the logon time and the LoggedIn flag to
    ''' the user's row.
    ''' </summary>
    Public Sub SetUserSession(intUserID As Integer)
        oUserDetails.UserID = intUserID
        oUserDetails.GetUserDetails()

        Session("HD_USER") = oUserDetails

        ' A GUID without hyphens is 32 hex characters, which are passed through
        ' SimpleEncryptDecrypt. Any single quote in the result is doubled so the N'...' literal
        ' below stays intact.
        Dim strAccessKey As String = Replace(oUtils.SimpleEncryptDecrypt(System.Guid.NewGuid.ToString().Replace("-", ""), 18, 1), "'", "''", 1, -1, CompareMethod.Text)
        Dim strSQL As String = ""
        Dim oDB As New SqlDatabase(strConnect)

        strSQL = "UPDATE tbl_Users " &
            "SET AuthenticationToken = N'" & strAccessKey & "', " &
            "LastLogon = '" & Format(Date.Now, "yyyy/MM/dd HH:mm:ss") & "', " &
            "LoggedIn = 1 " &
            "WHERE UserID = " & intUserID.ToString

        oDB.ExecuteNonQuery(CommandType.Text, strSQL)
        oDB = Nothing
    End Sub

End Class
