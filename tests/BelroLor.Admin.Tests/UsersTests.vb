' Users, skill groups, security profiles: the administration pop-ups opened directly by a
' signed-in administrator (the main frame's licence check sends users to License.aspx, no key).

<Collection("belrolor")>
Public Class UsersTests
    Implements IDisposable
    ''' <summary>
    ''' Prefix for every row these tests create: "adm" plus the first 10 hex digits of a new GUID.
    ''' Each user, group and profile name starts with it, so Dispose can delete them all with one
    ''' LIKE pattern per table, for example _strName &amp; "new", _strName &amp; "b", _strName &amp;
    ''' " desk".
    ''' </summary>
    Private ReadOnly _strName As String = "adm" & Guid.NewGuid.ToString("N").Substring(0, 10)

    Public Sub New(fx As BelroLorFixture)
        ' Every test fails at construction, with the fixture's start error as its message, when
        ' the site or database did not come up.
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clears rows by prefix rather than by ID, so rows from a test that failed midway are
        ' still removed; link and lockout rows keyed by UserID are not covered here and are
        ' deleted in each test's Finally.
        BelroLorFixture.Scalar("DELETE FROM tbl_Users WHERE Username LIKE @p0", _strName & "%")
        BelroLorFixture.Scalar("DELETE FROM tbl_Groups WHERE GroupName LIKE @p0", _strName & "%")
        BelroLorFixture.Scalar("DELETE FROM tbl_SecurityProfiles WHERE ProfileName LIKE @p0", _strName & "%")
    End Sub

    <Fact>
    Public Sub EditUser_DetailsAndRightsSaved()
        ' Seeds the user with CanBeAssignedJobs 1 and CanRunReports 0, so the save below can be
        ' seen to flip both flags.
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, Email, UserType, LogonStatus, Archived, " &
            "CanBeAssignedJobs, CanRunReports, DefaultQueueID, UserTimezone, UserRegion) VALUES (@p0, N'pw', N'', N'Old', N'Name', N'old@localhost', 2, 1, 0, 1, 0, -1, N'', N'')", _strName)
        Dim intUserID = Int("SELECT UserID FROM tbl_Users WHERE Username = @p0", _strName)
        Dim s = SignedIn()
        ' The page is addressed by userid and echoes it in its userid field, which the next check
        ' reads back.
        Dim r = Open(s, "manage_user_details.aspx?userid=" & intUserID.ToString)
        Assert.Equal(intUserID.ToString, Field(r, "userid"))
        Assert.Equal("Old", Field(r, "txtFirstName"))

        ' Posts the same reply's form with new values; cbAssign given Nothing is expected, by the
        ' check on CanBeAssignedJobs below, to leave that box unticked and clear the flag from 1
        ' to 0.
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {
            {"txtFirstName", "Nina"}, {"txtLastName", "Berg"}, {"txtEmail", "nina.berg@example.com"}, {"lstUserType", "4"},
            {"cbReports", "on"}, {"cbAssign", Nothing}, {"txtSignature", "<p>Nina</p>"}}))
        ' errorcode 0 is the page's success marker; the database is then read directly to confirm
        ' each field was stored.
        Assert.Equal("0", Field(r, "errorcode"))
        Assert.Equal("Nina", Str("SELECT FirstName FROM tbl_Users WHERE UserID = @p0", intUserID))
        Assert.Equal("nina.berg@example.com", Str("SELECT Email FROM tbl_Users WHERE UserID = @p0", intUserID))
        Assert.Equal(4, Int("SELECT UserType FROM tbl_Users WHERE UserID = @p0", intUserID))
        Assert.Equal(1, Int("SELECT CAST(CanRunReports AS int) FROM tbl_Users WHERE UserID = @p0", intUserID))
        Assert.Equal(0, Int("SELECT CAST(CanBeAssignedJobs AS int) FROM tbl_Users WHERE UserID = @p0", intUserID))
        Assert.Equal("<p>Nina</p>", Str("SELECT Signature FROM tbl_Users WHERE UserID = @p0", intUserID))
        ' the password is kept unless its box was entered
        Assert.Equal("pw", Str("SELECT Password FROM tbl_Users WHERE UserID = @p0", intUserID))

        ' another user's username is refused
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"txtUsername", "admin"}}))
        ' errorcode 1 means the posted username belongs to another user; the check below confirms
        ' the row keeps _strName.
        Assert.Equal("1", Field(r, "errorcode"))
        Assert.Equal(_strName, Str("SELECT Username FROM tbl_Users WHERE UserID = @p0", intUserID))
    End Sub

    <Fact>
    Public Sub NewUser_RefusedWithoutLicence()
        Dim s = SignedIn()
        Dim r = Open(s, "manage_user_details.aspx")
        ' Without a userid in the query the page opens for a new user, with userid 0.
        Assert.Equal("0", Field(r, "userid"))
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {
            {"txtUsername", _strName & "new"}, {"txtPassword", "secret"}, {"pwdupdate", "1"}, {"txtFirstName", "New"}, {"lstUserType", "2"}}))
        ' errorcode 2: the licence (no key) allows no more users
        Assert.Equal("2", Field(r, "errorcode"))
        ' Besides the error code, no row may exist under the requested name.
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_Users WHERE Username = @p0", _strName & "new"))
    End Sub

    <Fact>
    Public Sub SkillGroup_AddedThenEdited()
        Dim s = SignedIn()
        Dim r = Open(s, "groups.aspx")
        ' A new group is saved with the OK button; the page answers with a 302 redirect to
        ' close.htm rather than a page with an error code.
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {
            {"txtGroupName", _strName & " desk"}, {"txtGroupDesc", "Second line"}, {"cboxGroupStatus", "on"}, {"btnUpdate", "OK"}})
        Assert.Equal(302, saved.Status)
        Assert.EndsWith("close.htm", saved.Location)
        ' The reply is only a redirect, so the new GroupID is looked up by its unique name.
        Dim intGroupID = Int("SELECT GroupID FROM tbl_Groups WHERE GroupName = @p0", _strName & " desk")
        Assert.Equal(1, Int("SELECT CAST(GroupStatus AS int) FROM tbl_Groups WHERE GroupID = @p0", intGroupID))

        r = Open(s, "groups.aspx?groupid=" & intGroupID.ToString)
        Assert.Equal("Second line", Field(r, "txtGroupDesc"))
        ' The Apply button also answers 302; cboxGroupStatus given Nothing should clear
        ' GroupStatus from 1 to 0, as checked below.
        Assert.Equal(302, Submit(s, r, New Dictionary(Of String, String) From {
            {"txtGroupDesc", "Third line"}, {"cboxGroupStatus", Nothing}, {"btnUpdate", "Apply"}}).Status)
        Assert.Equal("Third line", Str("SELECT GroupDesc FROM tbl_Groups WHERE GroupID = @p0", intGroupID))
        Assert.Equal(0, Int("SELECT CAST(GroupStatus AS int) FROM tbl_Groups WHERE GroupID = @p0", intGroupID))
    End Sub

    <Fact>
    Public Sub SecurityProfile_AddedAndRightsSet()
        Dim s = SignedIn()
        Dim r = Open(s, "secprofile.aspx")
        ' lstSecProfiles "0" selects a new profile rather than an existing one.
        Assert.Equal(302, Submit(s, r, New Dictionary(Of String, String) From {
            {"lstSecProfiles", "0"}, {"txtProfileName", _strName & " agents"}, {"txtProfileDesc", "Agents"}, {"btnUpdate", "OK"}}).Status)
        Dim intID = Int("SELECT SecProfileID FROM tbl_SecurityProfiles WHERE ProfileName = @p0", _strName & " agents")

        r = Open(s, "secprofile_settings.aspx?spid=" & intID.ToString)
        ' A radio6 group on the page means the settings form has seven radio groups, radio0 to
        ' radio6, which the loop fills.
        Assert.Contains("name=radio6", r.Body)
        ' calls and unlock: yes; the rest: no
        Dim fields As New Dictionary(Of String, String)
        ' Only radio0 and radio6 get "1", and all others get "0"; the checks below map radio0 to
        ' ManageCalls, radio6 to UnlockCalls, and show that ManageProblems stays 0.
        For i = 0 To 6
            fields("radio" & i.ToString) = If(i = 0 OrElse i = 6, "1", "0")
        Next
        Dim saved = Submit(s, r, fields)
        Assert.Equal(302, saved.Status)
        Assert.Equal(1, Int("SELECT ManageCalls FROM tbl_SecurityProfiles WHERE SecProfileID = @p0", intID))
        Assert.Equal(1, Int("SELECT UnlockCalls FROM tbl_SecurityProfiles WHERE SecProfileID = @p0", intID))
        Assert.Equal(0, Int("SELECT ManageProblems FROM tbl_SecurityProfiles WHERE SecProfileID = @p0", intID))
        ' the page shows what was stored
        r = Open(s, saved.Location.TrimStart("/"c))
        ' The settings page reloaded after the save marks radio0 checked with value 1.
        Assert.Matches("name=radio0 checked value=""1""", r.Body)
    End Sub
    <Fact>
    Public Sub UserCrmSecurityProfile_Applied()
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, UserType, LogonStatus, Archived) VALUES (@p0, N'pw', N'', N'Crm', N'User', 2, 1, 0)", _strName)
        Dim intUserID = Int("SELECT UserID FROM tbl_Users WHERE Username = @p0", _strName)
        ' Uses the lowest existing CRM security profile, so the test relies on at least one
        ' profile being present.
        Dim intProfileID = Int("SELECT MIN(SecProfileID) FROM tbl_VCRMSecurityProfiles")
        Try
            Dim s = SignedIn()
            Dim r = Open(s, "apply_security_profile.aspx?UserID=" & intUserID.ToString)
            Assert.Contains("<option value=""" & intProfileID.ToString & """>", r.Body)
            ' memlist carries the chosen profile IDs; here it carries only one.
            Dim saved = Submit(s, r, New Dictionary(Of String, String) From {{"memlist", intProfileID.ToString}})
            Assert.Equal(302, saved.Status)
            Assert.EndsWith("close.htm", saved.Location)
            ' Exactly one link row must exist for this user and profile.
            Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_VCRMUserSecurityProfiles WHERE UserID = @p0 AND SecProfileID = @p1", intUserID, intProfileID))
            ' reopened, the profile is the user's
            Assert.Matches("id=""lstCurrent""[^>]*>\s*<option value=""" & intProfileID.ToString & """>", Open(s, "apply_security_profile.aspx?UserID=" & intUserID.ToString).Body)
        Finally
            ' Link rows are keyed by UserID, which Dispose's name-based deletes do not reach, so
            ' they are removed here even when an assertion fails.
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMUserSecurityProfiles WHERE UserID = @p0", intUserID)
        End Try
    End Sub

    <Fact>
    Public Sub EditUser_PasswordUnchanged_KeepsUserCode()
        ' Same seed as the first test, but with a non-empty UserCode, so that its survival can be
        ' checked.
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, Email, UserType, LogonStatus, Archived, " &
            "CanBeAssignedJobs, CanRunReports, DefaultQueueID, UserTimezone, UserRegion) VALUES (@p0, N'pw', N'C0DE1234', N'Old', N'Name', N'old@localhost', 2, 1, 0, 1, 0, -1, N'', N'')", _strName)
        Dim intUserID = Int("SELECT UserID FROM tbl_Users WHERE Username = @p0", _strName)
        Dim s = SignedIn()
        ' the user code is the key of an encrypted password: a save that leaves the password keeps it
        Dim r = Ok(Submit(s, Open(s, "manage_user_details.aspx?userid=" & intUserID.ToString), New Dictionary(Of String, String) From {{"txtFirstName", "Nina"}}))
        Assert.Equal("0", Field(r, "errorcode"))
        Assert.Equal("Nina", Str("SELECT FirstName FROM tbl_Users WHERE UserID = @p0", intUserID))
        Assert.Equal("C0DE1234", Str("SELECT UserCode FROM tbl_Users WHERE UserID = @p0", intUserID))
    End Sub

    <Fact>
    Public Sub OtherUsersDetails_NeitherShownNorChangedForANonAdministrator()
        ' Creates two ordinary users of type 2: _strName, first name "Agent", whose password is
        ' used to sign in, and _strName & "b", first name "Other", the target. Both names start
        ' with the prefix that Dispose clears.
        For Each strSuffix In {"", "b"}
            BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, UserType, LogonStatus, Archived, PasswordNeverExpires, MustChangePassword) " &
                "VALUES (@p0, N'pw-agent', N'', @p1, N'User', 2, 1, 0, 1, 0)", _strName & strSuffix, If(strSuffix = "", "Agent", "Other"))
        Next
        Dim intAgentID = Int("SELECT UserID FROM tbl_Users WHERE Username = @p0", _strName)
        Dim intOtherID = Int("SELECT UserID FROM tbl_Users WHERE Username = @p0", _strName & "b")
        Try
            ' A fresh session signs in as the agent instead of using SignedIn, so the pages see a
            ' non-administrator.
            Dim s As New BelroLorSession
            Assert.Equal(302, s.SignIn(_strName, "pw-agent").Status)
            ' asked for another user, the page shows the user's own details
            Dim r = Open(s, "manage_user_details.aspx?userid=" & intOtherID.ToString)
            ' Asked for the other user's ID, the page returns the signed-in user's own ID and
            ' name.
            Assert.Equal(intAgentID.ToString, Field(r, "userid"))
            Assert.Equal("Agent", Field(r, "txtFirstName"))
            ' posted with the other user's id, that user stays as it was
            Submit(s, r, New Dictionary(Of String, String) From {{"userid", intOtherID.ToString}, {"txtFirstName", "Changed"}})
            Assert.Equal("Other", Str("SELECT FirstName FROM tbl_Users WHERE UserID = @p0", intOtherID))
        Finally
            ' Any tbl_UserLockout rows for the agent are deleted here, since Dispose does not
            ' touch that table.
            BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", intAgentID)
        End Try
    End Sub

    <Fact>
    Public Sub UserCrmSecurityProfile_NotAppliedByANonAdministrator()
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, UserType, LogonStatus, Archived) VALUES (@p0, N'pw', N'', N'Crm', N'User', 2, 1, 0)", _strName)
        Dim intUserID = Int("SELECT UserID FROM tbl_Users WHERE Username = @p0", _strName)
        ' Uses the same lowest CRM profile as the administrator test, so the two tests differ only
        ' in who posts the form.
        Dim intProfileID = Int("SELECT MIN(SecProfileID) FROM tbl_VCRMSecurityProfiles")
        ' an analyst (user type 2) who signs in and posts the form itself
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, Email, UserType, LogonStatus, Archived, LoggedIn, " &
            "CanBeAssignedJobs, CanManageAssets, CanManageLibrary, CanRunReports, CanRunAdminReports, MustChangePassword, PasswordNeverExpires, " &
            "CannotChangePassword, DefaultQueueID, UserTimezone, UserRegion, PasswordLastUpdated) " &
            "VALUES (@p0, N'pw-analyst', N'', N'Ann', N'Analyst', N'analyst@localhost', 2, 1, 0, 0, 1, 0, 0, 0, 0, 0, 1, 0, 1, N'UTC', N'en-US', GETDATE())", _strName & "an")
        Try
            Dim s As New BelroLorSession
            ' A 302 reply from SignIn is taken as a successful sign-in for the analyst.
            Assert.Equal(302, s.SignIn(_strName & "an", "pw-analyst").Status)
            Dim r = Open(s, "apply_security_profile.aspx?UserID=" & intUserID.ToString)
            Dim saved = Submit(s, r, New Dictionary(Of String, String) From {{"memlist", intProfileID.ToString}})
            ' The post still answers 302, so a refusal is not visible in the status; the row count
            ' below is what proves it.
            Assert.Equal(302, saved.Status)
            Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_VCRMUserSecurityProfiles WHERE UserID = @p0", intUserID))
        Finally
            ' Removes any link row that slipped through, so a failing run leaves none behind.
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMUserSecurityProfiles WHERE UserID = @p0", intUserID)
        End Try
    End Sub
End Class
