' Shows how long an account stays locked after too many failed logons and how much of that time
' remains. Page_Load converts the configured lockout period from minutes to seconds, reads the
' user's last failed attempt from tbl_UserLockout, and compares the seconds since then with the
' period. While time remains, LockoutTimer holds the remaining seconds and the message shows them
' rounded up to minutes; otherwise LockoutTimer is set to 0.
Imports AlreRen.belroLor.Library

Public Class account_lockout
    Inherits System.Web.UI.Page
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private strConnect As String = oGlobalSettings.ConnectionString
    ''' <summary>
    ''' Starts in minutes from configuration; after Page_Load it holds seconds: the remaining wait,
    ''' 0, or the full period.
    ''' </summary>
    Public LockoutTimer As Integer = AppConfiguration.AccountLockoutTimer

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim strSQL As String = String.Empty
        Dim intLockoutTimer As Integer = AppConfiguration.AccountLockoutTimer

        ' Each request gets a new page instance, so this conversion to seconds happens once per
        ' load.
        LockoutTimer = (LockoutTimer * 60)

        If Not Page.IsPostBack Then
            Dim intUserID As Integer = -1
            ' Defaults to the full period so a missing row or NULL date counts as fully elapsed
            ' and clears the lockout below.
            Dim intLockoutTimeWithoutAttempt As Integer = LockoutTimer
            Dim dteLastAccessDate As Date = Nothing

            If IsNumeric(Request.QueryString("userid")) Then
                intUserID = CInt(Request.QueryString("userid"))

                strSQL = "SELECT LastAttemptDate FROM tbl_UserLockout WHERE UserID = " & intUserID.ToString
                Dim objlReader As SqlClient.SqlDataReader = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)
                If objlReader.Read Then
                    If Not IsDBNull(objlReader("LastAttemptDate")) Then
                        dteLastAccessDate = CDate(objlReader("LastAttemptDate"))
                        ' Seconds from the last failed attempt to the server clock now.
                        intLockoutTimeWithoutAttempt = CInt(DateDiff(DateInterval.Second, dteLastAccessDate, Now))
                    End If
                End If
                objlReader.Close()
                objlReader = Nothing
            End If

            If intUserID = -1 Then
                ' Without a user id, the reset link appears only when the session holds
                ' HD_LOCKOUT; otherwise the timer is cleared.
                If Not IsNothing(Session.Item("HD_LOCKOUT")) Then
                    lblHeading.Text = "belroLor - Forgot Username / Password"
                    lblSysMsg.Text = "<span class=""systemtext"">Click <a href=""password_reset.aspx"" target=""_blank"">here</a> to reset your account.<br />"
                Else
                    LockoutTimer = 0
                End If
            Else
                ' Example: a 15 minute setting gives 900 seconds; 125 seconds since the last
                ' attempt leaves 775, and Ceiling(775 / 60) = Ceiling(12.92) = 13 minutes. With
                ' exactly 60 seconds left this is 1, so the text says minute.
                intLockoutTimer = CInt(Math.Ceiling((LockoutTimer - intLockoutTimeWithoutAttempt) / 60))

                If intLockoutTimeWithoutAttempt < LockoutTimer Then
                    LockoutTimer = (LockoutTimer - intLockoutTimeWithoutAttempt)
                    lblSysMsg.Text = "Too many attempts with incorrect username / password.<br />" & _
                                     "Your account has been locked out.<br /><br />" & _
                                     "Please <a href=""logon2.aspx"" style=""text-decoration: underline;"">try again</a> after <span id=""lockouttimer"">" & intLockoutTimer & If(intLockoutTimer > 1, " minutes", " minute") & "</span>.<br />"
                Else
                    LockoutTimer = 0
                End If
            End If
        End If

        Page.DataBind()
    End Sub

End Class
