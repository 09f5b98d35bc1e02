' 009 over HTTP from its start page: sign in on logon2.aspx (captcha, lockout), the main frame's licence
' check, sign out, change password.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class SignInTests
    Implements IDisposable
    Private ReadOnly _fx As BelroLorFixture
    Private ReadOnly _intAdminID As Integer

    Public Sub New(fx As BelroLorFixture)
        _fx = fx
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        _intAdminID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = @p0", "admin"))
        ' Failed tries of other tests (or runs) would lock the administrator out early.
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", _intAdminID)
    End Sub

    ' Leaves the administrator without failed tries.
    Public Sub Dispose() Implements IDisposable.Dispose
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", _intAdminID)
    End Sub

    <Fact>
    Public Sub SignIn_AsAdmin_MainFrameSendsToLicencePage()
        Dim s As New BelroLorSession
        Dim r = s.SignIn("admin", "admin")
        Assert.Equal(302, r.Status)

        ' default.aspx -> main.aspx, whose licence check finds no key
        Dim last = s.Follow(r)
        Assert.Equal("License.aspx?error=1", last.Page)
        Assert.Equal(200, last.Status)
        Assert.Contains("Invalid license key or keycode not defined.", last.Body)
        Assert.True(CBool(BelroLorFixture.Scalar("SELECT LoggedIn FROM tbl_Users WHERE UserID = @p0", _intAdminID)))
    End Sub

    <Fact>
    Public Sub SignIn_WrongPassword_RefusedThenLockedOut()
        Dim s As New BelroLorSession
        Dim r = s.SignIn("admin", "not-the-password")
        Assert.Equal(200, r.Status)
        Assert.Contains("Invalid username / credentials", r.Body)
        Assert.Contains("You have 2 attempts remaining.", r.Body)
        Assert.DoesNotContain(".BELROLORAUTH", s.Cookies.GetCookieHeader(New Uri(BelroLorSession.Url(""))))

        r = s.PostLogon(r, "admin", "still-not-it")
        Assert.Contains("You have 1 attempts remaining.", r.Body)

        ' The third failure (LoginAttempts 3) locks the account.
        r = s.PostLogon(r, "admin", "and-again")
        Assert.Equal(302, r.Status)
        Assert.Equal("/Account/Lockout/" & _intAdminID.ToString, r.Location)
        Dim lockout = s.Follow(r)
        Assert.Equal(200, lockout.Status)
        Assert.Contains("Your account has been locked out.", lockout.Body)
        Assert.Equal(3, CInt(BelroLorFixture.Scalar("SELECT RetryAttempts FROM tbl_UserLockout WHERE UserID = @p0", _intAdminID)))

        ' The sign-in page keeps sending this session to the lockout page.
        Dim again = s.Get("logon2.aspx")
        Assert.Equal(302, again.Status)
        Assert.Equal("/Account/Lockout/" & _intAdminID.ToString, again.Location)
    End Sub

    <Fact>
    Public Sub SignIn_WrongCaptchaCode_RefusedWithoutCountingATry()
        Dim s As New BelroLorSession
        Dim r = s.SignIn("admin", "admin", "0000")
        Assert.Equal(200, r.Status)
        Assert.Contains("Cannot validate captcha text!", r.Body)
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_UserLockout WHERE UserID = @p0", _intAdminID)))
        Assert.StartsWith("logon2.aspx", s.Follow(s.Get("default.aspx")).Page)
    End Sub

    <Fact>
    Public Sub SignOut_StartPageAsksForSignInAgain()
        Dim s As New BelroLorSession
        Assert.Equal(302, s.SignIn("admin", "admin").Status)
        Assert.Equal("License.aspx?error=1", s.Follow(s.Get("default.aspx")).Page)

        Dim r = s.Follow(s.Get("logout.aspx"))
        Assert.StartsWith("logon2.aspx", r.Page)
        Assert.StartsWith("logon2.aspx", s.Follow(s.Get("main.aspx")).Page)

        ' The session's end (Global.asax) logs the user out in the database.
        Dim blnLoggedIn As Boolean = True
        For i = 1 To 20
            blnLoggedIn = CBool(BelroLorFixture.Scalar("SELECT LoggedIn FROM tbl_Users WHERE UserID = @p0", _intAdminID))
            If Not blnLoggedIn Then Exit For
            Threading.Thread.Sleep(250)
        Next
        Assert.False(blnLoggedIn)
    End Sub

    <Fact>
    Public Sub ChangePassword_RefusedWithWrongCurrent_ThenChanged()
        Dim strUser = "pwtest" & Guid.NewGuid.ToString("N").Substring(0, 8)
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, Email, UserType, LogonStatus, Archived, LoggedIn, " &
            "CanBeAssignedJobs, CanManageAssets, CanManageLibrary, CanRunReports, CanRunAdminReports, MustChangePassword, PasswordNeverExpires, " &
            "CannotChangePassword, DefaultQueueID, UserTimezone, UserRegion, PasswordLastUpdated) " &
            "VALUES (@p0, @p1, N'', N'Test', N'User', @p2, 2, 1, 0, 0, 1, 0, 0, 0, 0, 0, 1, 0, 1, N'UTC', N'en-US', GETDATE())",
            strUser, "old-pw", strUser & "@localhost")
        Try
            Dim s As New BelroLorSession
            Assert.Equal(302, s.SignIn(strUser, "old-pw").Status)

            Dim page = s.Get("ChangePassword.aspx")
            Assert.Equal(200, page.Status)
            Assert.Contains(strUser, page.Body)

            Dim r = s.PostBack(page, New Dictionary(Of String, String) From {{"txtCurrent", "wrong"}, {"txtNew", "new-pw"}, {"txtRetype", "new-pw"}})
            Assert.Contains("Invalid Current Password!", r.Body)
            Assert.Equal("old-pw", CStr(BelroLorFixture.Scalar("SELECT Password FROM tbl_Users WHERE Username = @p0", strUser)))

            r = s.PostBack(r, New Dictionary(Of String, String) From {{"txtCurrent", "old-pw"}, {"txtNew", "new-pw"}, {"txtRetype", "new-pw"}})
            Assert.Matches("id=""hdnUpdated""[^>]*value=""1""", r.Body)
            Assert.Equal("new-pw", CStr(BelroLorFixture.Scalar("SELECT Password FROM tbl_Users WHERE Username = @p0", strUser)))

            ' The new password signs in, the old one no longer does.
            Assert.Contains("Invalid username / credentials", New BelroLorSession().SignIn(strUser, "old-pw").Body)
            Assert.Equal(302, New BelroLorSession().SignIn(strUser, "new-pw").Status)
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID IN (SELECT UserID FROM tbl_Users WHERE Username = @p0)", strUser)
            BelroLorFixture.Scalar("DELETE FROM tbl_Users WHERE Username = @p0", strUser)
        End Try
    End Sub
    <Fact>
    Public Sub Logon_OlderForm_SignsInWithoutCaptcha()
        Dim s As New BelroLorSession
        Dim page = s.Get("Logon.aspx")
        Assert.Equal(200, page.Status)

        Dim r = s.PostBack(page, New Dictionary(Of String, String) From {{"txtUsername", "admin"}, {"txtPassword", "wrong"}, {"btnLogon", "Sign in"}})
        Assert.Contains("Invalid credentials, please re-enter.", r.Body)

        r = s.PostBack(page, New Dictionary(Of String, String) From {{"txtUsername", "admin"}, {"txtPassword", "admin"}, {"btnLogon", "Sign in"}})
        Assert.Equal(302, r.Status)
        Assert.Equal("License.aspx?error=1", s.Follow(r).Page)
    End Sub

    <Fact>
    Public Sub NtAutoLogon_WithoutWindowsOrAzureSignIn_SendsToLogonPage()
        Dim r = New BelroLorSession().Get("ntautologon.aspx")
        Assert.Equal(302, r.Status)
        Assert.Equal("/logon2.aspx", r.Location)
    End Sub
End Class
