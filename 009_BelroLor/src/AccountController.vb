' Serves the account lockout, password-reset and session-clearing endpoints of an MVC site.
' Lockout reads a user's last failed attempt from tbl_UserLockout and turns the configured lockout
' minutes into a countdown in seconds for its view. PasswordReset looks up a user by reset code
' and passes the ID, username and code to its view. RedirectToLogon removes a session entry,
' HD_LOCKOUT by default. Lockout checks that same entry when called with -1, so the two must use
' the same key.
Imports System.Web.Mvc
Imports System.Web.Security.AntiXss.AntiXssEncoder
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class AccountController
    Inherits System.Web.Mvc.Controller

    ' GET: Account
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim oUtils As New AlreRen.belroLor.Library.utils1
    ''' <summary>
    ''' Field initializers run in declaration order, so oGlobalSettings must stay declared above
    ''' this line or the connection string would be read from Nothing.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.ConnectionString

    Function Index() As ActionResult
        Return View()
    End Function

    Function ForgotPassword(Optional ByVal Param As String = "") As ActionResult

        Return View()

    End Function

    Function Lockout(Optional ByVal Param As String = "-1") As ActionResult

        'calculation time left
        Dim intAppLockoutTTL_InSeconds As Integer = AppConfiguration.AccountLockoutTimer
        Dim strSQL As String = String.Empty
        Dim intAppLockoutTTL As Integer = AppConfiguration.AccountLockoutTimer
        ' The configured timer is in minutes, so 15 becomes 900 seconds. That figure is both the
        ' full countdown and the elapsed time assumed when no attempt is on record.
        intAppLockoutTTL_InSeconds = intAppLockoutTTL_InSeconds * 60

        Dim intCounter As Integer = intAppLockoutTTL_InSeconds
        Dim dtLastLockoutDate As Date = #12:00:00 AM#


        'get last login failure for username if any
        Dim intUserID As Integer = Param
        ' Param is converted implicitly to Integer, so a non-numeric value throws before this
        ' point. Only positive IDs query the table; -1, 0 and other values keep the counter at the
        ' full timer.
        If intUserID > 0 Then
            strSQL = "SELECT LastAttemptDate FROM tbl_UserLockout WHERE UserID = " & intUserID.ToString
            Dim oDB As SqlClient.SqlDataReader
            oDB = CType(New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
            If oDB.Read Then
                If Not IsDBNull(oDB.Item("LastAttemptDate")) Then
                    dtLastLockoutDate = oDB.Item("LastAttemptDate")
                    ' Gives the seconds elapsed since the last failed attempt. A row with a null
                    ' date leaves the counter at the full timer.
                    intCounter = DateDiff(DateInterval.Second, dtLastLockoutDate, Now())
                End If
            End If
            oDB.Close()
            oDB = Nothing
        End If


        ViewData.Add("HeadingText", "belroLor - Account Lockout")

        'determine what to show for lockout text
        If intUserID = -1 Then
            'account has been locked for some time and to not show lockout but count down to start of next session
            If Not IsNothing(Session("HD_LOCKOUT")) Then
                ' With the HD_LOCKOUT session entry present, the full timer is kept and the view
                ' counts down the whole configured period.
                ViewData.Add("SystemText", "<span class=""headingText"">Forgot Your Username / Password<br /></span><span class=""systemtext"">Click <a href=""javascript:cmdPasswordReset();"" target=""_blank"">here</a> to reset your account.<br /><br >This page will auto redirect back to logon page after the count down.<br /><br />")
            Else
                ' There is no lockout session entry, so there is nothing to count down.
                intAppLockoutTTL_InSeconds = 0
            End If
        Else
            'just locked out - still on first timer
            intAppLockoutTTL = intAppLockoutTTL - DateDiff(DateInterval.Minute, dtLastLockoutDate, Now())
            ' Example: with a 900-second timer and a last attempt 300 seconds ago, 300 < 900, so
            ' 600 seconds remain. With no lockout row the counter equals the timer, the test fails
            ' and the countdown is zero.
            If intCounter < intAppLockoutTTL_InSeconds Then
                intAppLockoutTTL_InSeconds = intAppLockoutTTL_InSeconds - intCounter
                ViewData.Add("SystemText", "<span class=""headingText"">Forgot Your Username / Password<br /></span><span class=""errortext"">Too many attempts with incorrect username / password<br />Your account has been locked out.<br /><br /></span><span class=""systemtext"">Click <a href=""javascript:cmdPasswordReset();"" target=""_blank"">here</a> to reset your account.<br /><br ></span>")
            Else
                intAppLockoutTTL_InSeconds = 0
            End If
        End If

        ' The countdown is passed in seconds. SystemText is added only on the message branches
        ' above, so it may be absent from ViewData.
        ViewData.Add("LockoutTimer", intAppLockoutTTL_InSeconds)

        Return View()

    End Function

    ''' <summary>
    ''' Build password reset page for support partner reset
    ''' </summary>
    Function PasswordReset(ByVal Param As String) As ActionResult

        Dim strResetCode As String = Param
        Dim intUserID As Integer = -1
        Dim strUsername As String = String.Empty
        Dim strSQL As String = String.Empty 'get username if reset code is valid
        strSQL = "SELECT UserID , Username FROM tbl_Users WHERE AccountResetCode = @ResetCode"
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim oCommand As DbCommand = oDatabase.GetSqlStringCommand(strSQL)
        ' A missing code is sent as an empty string rather than Nothing, so the parameter always
        ' has a value.
        oDatabase.AddInParameter(oCommand, "@ResetCode", DbType.String, If(strResetCode, String.Empty))
        Dim oDB As SqlClient.SqlDataReader
        oDB = CType(oDatabase.ExecuteReader(oCommand), SqlClient.SqlDataReader)
        ' Only the first matching row is used.
        If oDB.Read Then
            intUserID = oDB.Item("UserID")
            strUsername = oDB.Item("Username")

            ' Usernames are stored encrypted when UNPWDEncryption is 1 and are decrypted here
            ' before reaching the view.
            If oGlobalSettings.UNPWDEncryption = 1 Then
                strUsername = oUtils.DecryptString(strUsername, "")
            End If

        Else
            ' An unknown code clears all three values, so the view gets UserID -1 and never echoes
            ' back the code it was given.
            intUserID = -1
            strUsername = ""
            strResetCode = ""
        End If

        oDB.Close()
        oDB = Nothing

        ViewData.Add("UserID", intUserID)
        ViewData.Add("Username", strUsername)
        ViewData.Add("ResetCode", strResetCode)
        Return View()

    End Function

    <HttpPost()> _
    Public Function RedirectToLogon() As ActionResult


        Dim messages As New List(Of String)

        Dim strSessionName As String = Request.Form("SessionName")

        ' A missing form field comes back as Nothing, which VB treats as equal to an empty string,
        ' so both cases fall back to the lockout session key.
        If strSessionName = "" Then
            strSessionName = "HD_LOCKOUT"
        End If


        Try
            If Not IsNothing(Session(strSessionName)) Then
                Session.Remove(strSessionName)
            End If
            ' The returned JSON array holds a single entry, either OK or the exception message.
            messages.Add("OK")
        Catch ex As Exception
            messages.Add(ex.Message)
        End Try


        Return Json(messages)

    End Function

End Class
