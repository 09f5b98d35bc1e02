' A user of its own for each test (signed in through logon2.aspx), removed afterwards with what the tests
' left under its name.
Public Class PagesUser
    Implements IDisposable
    Public ReadOnly Username As String = "pg" & Guid.NewGuid.ToString("N").Substring(0, 10)
    Public ReadOnly UserID As Integer
    Public ReadOnly Session As New BelroLorSession

    ''' <summary>Adds the user (an administrator unless intUserType says otherwise) and signs it in.</summary>
    Public Sub New(Optional intUserType As Integer = 1)
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, Email, UserType, LogonStatus, Archived, LoggedIn, " &
            "CanBeAssignedJobs, CanManageAssets, CanManageLibrary, CanRunReports, CanRunAdminReports, MustChangePassword, PasswordNeverExpires, " &
            "CannotChangePassword, DefaultQueueID, UserTimezone, UserRegion, PasswordLastUpdated) " &
            "VALUES (@p0, @p1, N'', N'Page', N'Tester', @p2, @p3, 1, 0, 0, 1, 0, 0, 0, 0, 0, 1, 0, 1, N'UTC', N'en-US', GETDATE())",
            Username, "pw-" & Username, Username & "@localhost", intUserType)
        UserID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = @p0", Username))
        Dim r = Session.SignIn(Username, "pw-" & Username)
        Assert.True(r.Status = 302, "sign-in refused: " & r.Body)
    End Sub

    ''' <summary>Asserts a reply is a page (200), showing the error page's text otherwise.</summary>
    Public Shared Function Ok(r As BelroLorSession.Reply) As BelroLorSession.Reply
        Assert.True(r.Status = 200, r.Page & " " & r.Status.ToString & ": " & Text.RegularExpressions.Regex.Replace(Text.RegularExpressions.Regex.Replace(If(r.Body, ""), "(?s)^.*?</style>|<[^>]*>", " "), "\s+", " ").Trim)
        Return r
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", UserID)
        BelroLorFixture.Scalar("DELETE FROM tbl_Users WHERE UserID = @p0", UserID)
    End Sub
End Class
