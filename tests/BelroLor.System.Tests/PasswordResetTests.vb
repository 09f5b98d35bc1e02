' Reset a forgotten password: Account/ForgotPassword asks api/System/EmailPasswordReset (no sign-in) to queue
' the reset mail for the mail-out service; the mail's link Account/PasswordReset/<code> lets the user set a new
' password through api/System/UpdateNewPassword, with which the user signs in.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class PasswordResetTests
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub ForgottenPassword_ResetMailQueued_NewPasswordSignsIn()
        Dim intOldTemplate = CStr(BelroLorFixture.Scalar("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = N'PasswordResetTemplateID'"))
        Dim intTemplateID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_CallUpdateTemplates (TemplateName, Subject, Body) VALUES (@p0, @p1, @p2); SELECT SCOPE_IDENTITY()",
            "Password reset (test)", "Your belroLor account", "Hello [ACCOUNT_USERFIRSTNAME], open [ACCOUNT_RESETURL] to reset the password of [ACCOUNT_USERNAME]."))
        Try
            Using u As New PagesUser
                ' The administrator names the template of the reset mail; the service page reloads the settings.
                BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = N'PasswordResetTemplateID'", intTemplateID.ToString)
                Dim info = PagesUser.Ok(u.Session.Get("sysinfo.aspx"))
                PagesUser.Ok(u.Session.PostBack(info, New Dictionary(Of String, String) From {{"hdnReload", "1"}}))

                Dim visitor As New BelroLorSession
                Dim forgot = PagesUser.Ok(visitor.Get("Account/ForgotPassword"))
                Assert.Contains("id=""EmailAddress""", forgot.Body)
                Assert.Contains("api/System/EmailPasswordReset", forgot.Body)
                Dim strEmail = u.Username & "@localhost"
                Dim r = visitor.Send("api/System/EmailPasswordReset", New Dictionary(Of String, String) From {{"EmailAddress", strEmail}})
                Assert.Equal("[""OK""]", r.Body)

                Dim strCode = CStr(BelroLorFixture.Scalar("SELECT AccountResetCode FROM tbl_Users WHERE UserID = @p0", u.UserID))
                Assert.Matches("^[0-9a-f]{32}$", strCode)
                Dim strNotes = CStr(BelroLorFixture.Scalar("SELECT Notes FROM tbl_CallAudit WHERE CallID = -1 AND ActionID = -55 AND SendMail = 1 AND MailTo = @p0", strEmail))
                Assert.Contains("/Account/PasswordReset/" & strCode, strNotes)
                Assert.Contains(u.Username, strNotes)

                Dim reset = PagesUser.Ok(visitor.Get("Account/PasswordReset/" & strCode))
                Assert.Contains("name=""UserID"" value=""" & u.UserID.ToString & """", reset.Body)
                Assert.Contains(u.Username, reset.Body)
                r = visitor.Send("api/System/UpdateNewPassword", New Dictionary(Of String, String) From {
                    {"Username", u.Username}, {"UserEmail", strEmail}, {"Password", "new-" & u.Username}, {"ResetCode", strCode}, {"UserID", u.UserID.ToString}})
                Assert.Equal("[""OK""]", r.Body)
                Assert.True(IsDBNull(BelroLorFixture.Scalar("SELECT AccountResetCode FROM tbl_Users WHERE UserID = @p0", u.UserID)))

                ' The link is used up; the new password signs in.
                Assert.Contains("not valid", visitor.Get("Account/PasswordReset/" & strCode).Body)
                Assert.Equal(302, New BelroLorSession().SignIn(u.Username, "new-" & u.Username).Status)
                BelroLorFixture.Scalar("DELETE FROM tbl_CallAudit WHERE CallID = -1 AND ActionID = -55 AND MailTo = @p0", strEmail)
            End Using
        Finally
            BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = N'PasswordResetTemplateID'", intOldTemplate)
            BelroLorFixture.Scalar("DELETE FROM tbl_CallUpdateTemplates WHERE TemplateID = @p0", intTemplateID)
        End Try
    End Sub

    <Fact>
    Public Sub UnknownAddress_NoMailQueued()
        Dim r = New BelroLorSession().Send("api/System/EmailPasswordReset", New Dictionary(Of String, String) From {{"EmailAddress", "nobody-" & Guid.NewGuid.ToString("N") & "@localhost"}})
        Assert.Equal(200, r.Status)
        Assert.Contains("Unable to determine your account information", r.Body)
    End Sub

    ' The older lockout page (account_lockout.aspx?userid=N), open without a sign-in: a user locked a minute ago is
    ' told so with the minutes left counting down; one whose last failed attempt is older than AccountLockoutTimer
    ' (5 minutes) is not locked; its reset link leads to the account's reset form.
    <Fact>
    Public Sub AccountLockout_MinutesLeftOnlyWithinTheTimer()
        Using u As New PagesUser, v As New PagesUser
            BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID IN (@p0, @p1); INSERT INTO tbl_UserLockout (UserID, RetryAttempts, LastAttemptDate) VALUES (@p0, 3, DATEADD(minute, -1, GETDATE())), (@p1, 3, DATEADD(minute, -10, GETDATE()))", u.UserID, v.UserID)
            Dim visitor As New BelroLorSession
            Dim locked = PagesUser.Ok(visitor.Get("account_lockout.aspx?userid=" & u.UserID.ToString))
            Assert.Contains("Your account has been locked out.", locked.Body)
            Assert.Matches("<span id=""lockouttimer"">4 minutes</span>", locked.Body)
            Dim intSeconds = CInt(Regex.Match(locked.Body, "var intCounter = (\d+);").Groups(1).Value)
            Assert.InRange(intSeconds, 200, 240)

            Dim free = PagesUser.Ok(visitor.Get("account_lockout.aspx?userid=" & v.UserID.ToString))
            Assert.DoesNotContain("locked out", free.Body)
            Assert.Contains("var intCounter = 0;", free.Body)

            Assert.EndsWith("Account/ForgotPassword", visitor.Get("password_reset.aspx").Location)
        End Using
    End Sub
End Class
