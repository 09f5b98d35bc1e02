' Queues: a queue's details, its skill groups; a new queue refused by the licence (no key).

<Collection("belrolor")>
Public Class QueuesTests
    Implements IDisposable
    ''' <summary>
    ''' Each test gets its own instance of this class, so every test has its own name: "q" followed
    ''' by the first 10 hex digits of a new GUID, 11 characters in all. The test's queue, group and
    ''' extra user rows carry this name, and Dispose finds rows by it.
    ''' </summary>
    Private ReadOnly _strName As String = "q" & Guid.NewGuid.ToString("N").Substring(0, 10)
    ''' <summary>
    ''' Stays 0 until NewQueue runs. Dispose reads 0 as "no queue was made" and then skips the
    ''' QueueID-keyed deletes.
    ''' </summary>
    Private _intQueueID As Integer

    ''' <summary>
    ''' Every test stops here with the fixture's own start error if the shared BelroLor fixture
    ''' failed to start, instead of failing later on a page or query.
    ''' </summary>
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    ' A queue of this test's own, as the data script adds one.
    Private Function NewQueue() As Integer
        ' The new queue is active (status 1), runs 8:00 to 17:00 on weekdays only, and has default
        ' group and user 0. The scalar result is not used.
        BelroLorFixture.Scalar("INSERT INTO tbl_Queues (QueueName, QueueDesc, QueueStatus, PriorityStart, StartHour, StartMin, EndHour, EndMin, OnlyWeekdays, DefaultGroupID, DefaultUserID) " &
            "VALUES (@p0, N'Test queue', 1, 2, 8, 0, 17, 0, 1, 0, 0)", _strName)
        ' The ID is read back by the unique name. _intQueueID is set here, so Dispose cleans up
        ' even if the test fails after this line.
        _intQueueID = Int("SELECT QueueID FROM tbl_Queues WHERE QueueName = @p0", _strName)
        Return _intQueueID
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs before the zero check, so a group named after the test goes even when no queue was
        ' made. When no row has the name, nothing is deleted.
        BelroLorFixture.Scalar("DELETE FROM tbl_Groups WHERE GroupName = @p0", _strName)
        If _intQueueID = 0 Then Exit Sub
        ' Rows that refer to the queue by QueueID are removed first, from templates, skill groups,
        ' group members and members, and the tbl_Queues row is removed last.
        BelroLorFixture.Scalar("DELETE FROM tbl_SystemActionTemplates WHERE QueueID = @p0", _intQueueID)
        BelroLorFixture.Scalar("DELETE FROM tbl_QueueGroups WHERE QueueID = @p0", _intQueueID)
        BelroLorFixture.Scalar("DELETE FROM tbl_QueueGroupUsers WHERE QueueID = @p0", _intQueueID)
        BelroLorFixture.Scalar("DELETE FROM tbl_QueueUsers WHERE QueueID = @p0", _intQueueID)
        BelroLorFixture.Scalar("DELETE FROM tbl_Queues WHERE QueueID = @p0", _intQueueID)
    End Sub

    <Fact>
    Public Sub EditQueue_DetailsSaved()
        Dim intQueueID = NewQueue()
        Dim s = SignedIn()
        Dim r = Open(s, "manage_queue.aspx?queueid=" & intQueueID.ToString)
        ' The form is loaded for the inserted queue: its ID and name match what NewQueue wrote.
        Assert.Equal(intQueueID.ToString, Field(r, "txtQueueID"))
        Assert.Equal(_strName, Field(r, "txtQueueName"))
        ' Only the listed fields are given new values. EndHour goes from the inserted 17 to 18,
        ' and the queue name is not among the overrides.
        Dim saved = Ok(Submit(s, r, New Dictionary(Of String, String) From {
            {"txtQueueDesc", "Second line support"}, {"txtPrimaryDisplayName", "Support"}, {"txtPrimaryAdd", "support@example.com"},
            {"lstEndHour", "18"}, {"txtDisplayLabel1", "Critical"}, {"txtNumMins1", "60"}}))
        ' saved: the page answers with a script that closes it
        Assert.Matches("^<script>[^<]*window\.close\(\);", saved.Body)
        ' Each posted value is checked in the table itself, not only on the page.
        Assert.Equal("Second line support", Str("SELECT QueueDesc FROM tbl_Queues WHERE QueueID = @p0", intQueueID))
        Assert.Equal("support@example.com", Str("SELECT PrimaryAddress FROM tbl_Queues WHERE QueueID = @p0", intQueueID))
        Assert.Equal(18, Int("SELECT EndHour FROM tbl_Queues WHERE QueueID = @p0", intQueueID))
        ' The name was not overridden, so it must still be the one NewQueue inserted.
        Assert.Equal(_strName, Str("SELECT QueueName FROM tbl_Queues WHERE QueueID = @p0", intQueueID))
        ' the form shows what was stored
        r = Open(s, "manage_queue.aspx?queueid=" & intQueueID.ToString)
        ' Display label 1 and its minutes are checked on the reopened form, which reads them back
        ' from storage.
        Assert.Equal("Critical", Field(r, "txtDisplayLabel1"))
        Assert.Equal("60", Field(r, "txtNumMins1"))
    End Sub

    <Fact>
    Public Sub FirstQueue_SavedUnchanged_KeepsTimeShiftAndDescription()
        Dim s = SignedIn()
        ' Queue 1 comes from the data script, and its description is "Service Desk".
        Dim r = Open(s, "manage_queue.aspx?queueid=1")
        Assert.Equal("Service Desk", Field(r, "txtQueueDesc"))
        ' An empty override set saves the form exactly as loaded.
        Assert.Matches("^<script>[^<]*window\.close\(\);", Ok(Submit(s, r, New Dictionary(Of String, String))).Body)
        ' TimeShift is read as text and must still be "0" after a save with no edits.
        Assert.Equal("0", Str("SELECT TimeShift FROM tbl_Queues WHERE QueueID = 1"))
        Assert.Equal("Service Desk", Str("SELECT QueueDesc FROM tbl_Queues WHERE QueueID = 1"))
    End Sub

    <Fact>
    Public Sub NewQueue_RefusedWithoutLicence()
        ' The row count before the attempt; the refused save must leave it unchanged.
        Dim intBefore = Int("SELECT COUNT(*) FROM tbl_Queues")
        Dim s = SignedIn()
        Dim r = Open(s, "manage_queue.aspx")
        ' Opened without a queueid, the page treats the form as a new queue and shows ID "0".
        Assert.Equal("0", Field(r, "txtQueueID"))
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"txtQueueName", _strName}}))
        ' The page answers with errorcode 1 rather than saving.
        Assert.Equal("1", Field(r, "errorcode"))
        ' No row was added. No queue of the test's own exists, so _intQueueID stays 0 and Dispose
        ' only tries the group delete.
        Assert.Equal(intBefore, Int("SELECT COUNT(*) FROM tbl_Queues"))
    End Sub

    <Fact>
    Public Sub QueueSkillGroups_Saved()
        Dim intQueueID = NewQueue()
        Dim s = SignedIn()
        Dim r = Open(s, "manage_queue_groups.aspx?queueid=" & intQueueID.ToString)
        ' Group 1 must be offered on the page before it can be chosen.
        Assert.Contains("<option value=""1"">", r.Body)
        ' memlist carries the chosen group IDs; here it holds only group 1.
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {{"memlist", "1"}})
        ' A saved list answers with a 302 redirect to close.htm, not with a page.
        Assert.Equal(302, saved.Status)
        Assert.EndsWith("close.htm", saved.Location)
        ' Exactly one link row between the new queue and group 1.
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_QueueGroups WHERE QueueID = @p0 AND GroupID = 1", intQueueID))
    End Sub

    <Fact>
    Public Sub QueueMember_SkillGroupAndSecurityProfileSet()
        Dim intQueueID = NewQueue()
        ' The ID of the seeded "admin" user, used both as an option value and in the table checks.
        Dim intAdminID = Int("SELECT UserID FROM tbl_Users WHERE Username = @p0", "admin")
        ' The group is named after the test, so Dispose's delete by GroupName removes it.
        BelroLorFixture.Scalar("INSERT INTO tbl_Groups (GroupName, GroupDesc, GroupStatus) VALUES (@p0, N'', 1)", _strName)
        ' Kept as text because it is posted in forms; CInt turns it back into a number for the
        ' last query.
        Dim strGroupID = Int("SELECT GroupID FROM tbl_Groups WHERE GroupName = @p0", _strName).ToString
        Dim s = SignedIn()
        ' members: the administrator joins the queue
        Dim r = Open(s, "manage_queue_users.aspx?queueid=" & intQueueID.ToString)
        ' The administrator must be offered as an option before being chosen as a member.
        Assert.Contains("<option value=""" & intAdminID.ToString & """>", r.Body)
        ' memlist holds only the administrator's ID, so the administrator becomes the queue's only
        ' member.
        Ok(Submit(s, r, New Dictionary(Of String, String) From {{"memlist", intAdminID.ToString}}))
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_QueueUsers WHERE QueueID = @p0 AND UserID = @p1", intQueueID, intAdminID))
        ' the queue's skill group
        Submit(s, Open(s, "manage_queue_groups.aspx?queueid=" & intQueueID.ToString), New Dictionary(Of String, String) From {{"memlist", strGroupID}})

        ' the member's skill group and security profile: choose the user, then OK
        r = Open(s, "manage_queue_user_groups.aspx?queueid=" & intQueueID.ToString)
        ' Posting __EVENTTARGET "lstUsers" stands for the list's change postback, the ASP.NET Web
        ' Forms convention, so the page loads the chosen user's groups.
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"lstUsers", intAdminID.ToString}, {"__EVENTTARGET", "lstUsers"}, {"__EVENTARGUMENT", ""}}))
        ' The group just linked to the queue is now offered for this member.
        Assert.Contains("<option value=""" & strGroupID & """>" & _strName & "</option>", r.Body)
        ' The lowest security profile ID, so the test does not depend on which profiles exist.
        Dim intProfileID = Int("SELECT MIN(SecProfileID) FROM tbl_SecurityProfiles")
        ' The OK button is the event target. The user chosen in the earlier postback is still
        ' selected on the returned page, so the profile and group apply to the administrator.
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {
            {"lstSecProfiles", intProfileID.ToString}, {"memlist", strGroupID}, {"hdnMode", "0"}, {"__EVENTTARGET", "btnOK"}, {"__EVENTARGUMENT", ""}})
        Assert.Equal(302, saved.Status)
        Assert.EndsWith("close.htm", saved.Location)
        ' The chosen profile is stored on the membership row itself.
        Assert.Equal(intProfileID, Int("SELECT SecProfileID FROM tbl_QueueUsers WHERE QueueID = @p0 AND UserID = @p1", intQueueID, intAdminID))
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_QueueGroupUsers WHERE QueueID = @p0 AND UserID = @p1 AND GroupID = @p2", intQueueID, intAdminID, CInt(strGroupID)))

        ' leaving the queue: with other members kept, hdnRemove=2 also takes the leaver out of the queue's
        ' skill groups (an emptied list only removes the members)
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, UserType, LogonStatus, Archived) VALUES (@p0, N'x', N'', N'Quinn', @p0, 2, 1, 0)", _strName)
        ' A second user whose ID is the only one kept in the next memlist.
        Dim intOtherID = Int("SELECT UserID FROM tbl_Users WHERE Username = @p0", _strName)
        ' The administrator's ID is left out of memlist, so the administrator leaves. hdnRemove 2
        ' also asks for their group memberships in this queue to go.
        Ok(Submit(s, Open(s, "manage_queue_users.aspx?queueid=" & intQueueID.ToString), New Dictionary(Of String, String) From {{"memlist", intOtherID.ToString}, {"hdnRemove", "2"}}))
        ' The membership row is gone.
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_QueueUsers WHERE QueueID = @p0 AND UserID = @p1", intQueueID, intAdminID))
        ' The group membership made above is gone too.
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_QueueGroupUsers WHERE QueueID = @p0 AND UserID = @p1", intQueueID, intAdminID))
        ' An empty memlist removes the remaining member.
        Ok(Submit(s, Open(s, "manage_queue_users.aspx?queueid=" & intQueueID.ToString), New Dictionary(Of String, String) From {{"memlist", ""}}))
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_QueueUsers WHERE QueueID = @p0", intQueueID))
    End Sub
    ' The value of a select's option at a position.
    Private Shared Function OptionAt(r As BelroLorSession.Reply, strName As String, intIndex As Integer) As String
        ' Finds the select whose name attribute is strName. Escape is needed because Web Forms
        ' names contain "$". Singleline lets .*? cross line breaks, and being lazy it stops at the
        ' first </select>.
        Dim lst = Text.RegularExpressions.Regex.Match(r.Body, "<select[^>]*name=""" & Text.RegularExpressions.Regex.Escape(strName) & """[^>]*>(.*?)</select>", Text.RegularExpressions.RegexOptions.Singleline)
        ' Takes the value of option intIndex, counting from 0, so 1 is the second option. If the
        ' select is missing or has fewer options, the indexer throws ArgumentOutOfRangeException.
        Return Text.RegularExpressions.Regex.Matches(lst.Groups(1).Value, "value=""([^""]*)""")(intIndex).Groups(1).Value
    End Function

    <Fact>
    Public Sub Mailbox_AddedSetForAQueueRemoved()
        ' A queue of the test's own, so the queue list offers more than queue 1.
        NewQueue()
        ' another mailbox stands: Add New opens the new row, not it
        BelroLorFixture.Scalar("INSERT INTO tbl_Mailboxes (MailServer, MailboxProfile, MailboxPassword, MailboxPort, MailboxSSL, MailboxQueueID, Status, MailServerTimeout, MailboxAuthMode, MailProtocol) " &
            "VALUES (N'localhost', @p0, N'', 110, 0, 1, 0, 60, 0, 1)", _strName)
        ' The standing mailbox uses queue 1 and the test's name as its profile, so the Finally
        ' block can find it again.
        Dim s = SignedIn()
        Dim r = Open(s, "manage_multi_mailbox.aspx")
        ' hdnAdd 1 asks the page to add a row with the placeholder profile.
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"hdnAdd", "1"}}))
        ' Of all rows with the placeholder profile, the highest ID is taken as the row just added.
        Dim intID = Int("SELECT MAX(MailboxID) FROM tbl_MailBoxes WHERE MailboxProfile = @p0", "*** New Mailbox Account ***")
        ' The Finally block removes the new row even if an assertion fails partway.
        Try
            ' Returns the full posted name of the control whose name ends in "$" plus strID, for
            ' example a grid row's "…$txtMailServer".
            Dim name = Function(strID As String) Text.RegularExpressions.Regex.Match(r.Body, "name=""([^""]*\$" & strID & ")""").Groups(1).Value
            ' Reads the Update button's postback target out of the __doPostBack call, where the
            ' page writes the quotes as &#39;.
            Dim strSave = Text.RegularExpressions.Regex.Match(r.Body, "__doPostBack\(&#39;([^&]*btnUpdate)&#39;").Groups(1).Value
            ' the list's second queue (the save takes none at the list's first place), and IMAP
            Dim strQueue = OptionAt(r, name("lstQueue"), 1), strProtocol = "2"
            ' hdnPasswordChange 1 goes with the password, and the password is checked as stored
            ' below.
            r = Ok(Submit(s, r, New Dictionary(Of String, String) From {
                {name("txtMailServer"), "127.0.0.1"}, {name("txtMailboxProfile"), "support@example.com"}, {name("txtMailboxPort"), "1110"},
                {name("lstQueue"), strQueue}, {name("lstMailProtocol"), strProtocol}, {name("chkMailboxStatus"), "on"},
                {name("txtMailboxPassword"), "secret"}, {"hdnPasswordChange", "1"}, {"__EVENTTARGET", strSave}, {"__EVENTARGUMENT", ""}}))
            ' An empty alert message means the page raised no validation complaint.
            Assert.Equal("", Text.RegularExpressions.Regex.Match(r.Body, "name=""hdnAlertMsg""[^>]*?value=""([^""]*)""").Groups(1).Value)
            Assert.Equal("support@example.com", Str("SELECT MailboxProfile FROM tbl_MailBoxes WHERE MailboxID = @p0", intID))
            Assert.Equal(CInt(strQueue), Int("SELECT MailboxQueueID FROM tbl_MailBoxes WHERE MailboxID = @p0", intID))
            Assert.Equal(CInt(strProtocol), Int("SELECT MailProtocol FROM tbl_MailBoxes WHERE MailboxID = @p0", intID))
            Assert.Equal(1110, Int("SELECT MailboxPort FROM tbl_MailBoxes WHERE MailboxID = @p0", intID))
            Assert.Equal("secret", Str("SELECT MailboxPassword FROM tbl_MailBoxes WHERE MailboxID = @p0", intID))

            ' Remove (the row whose ID cell is the mailbox's)
            Dim row = Text.RegularExpressions.Regex.Matches(r.Body, "<tr[^>]*>(.*?)</tr>", Text.RegularExpressions.RegexOptions.Singleline).Cast(Of Text.RegularExpressions.Match).
                First(Function(m) m.Value.Contains("<td>" & intID.ToString & "</td>"))
            ' Reads the Delete button's postback target from that row only.
            Dim strRemove = Text.RegularExpressions.Regex.Match(row.Value, "__doPostBack\(&#39;([^&]*btnDelete)&#39;").Groups(1).Value
            Ok(Submit(s, r, New Dictionary(Of String, String) From {{"__EVENTTARGET", strRemove}, {"__EVENTARGUMENT", ""}}))
            Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_MailBoxes WHERE MailboxID = @p0", intID))
        Finally
            ' Deletes both the added row and the standing mailbox, whose profile is the test's
            ' name.
            BelroLorFixture.Scalar("DELETE FROM tbl_MailBoxes WHERE MailboxID = @p0 OR MailboxProfile = @p1", intID, _strName)
        End Try
    End Sub
    <Fact>
    Public Sub Mailbox_NotSavedWithoutAQueue()
        Dim s = SignedIn()
        ' Adds a fresh row with the placeholder profile.
        Dim r = Ok(Submit(s, Open(s, "manage_multi_mailbox.aspx"), New Dictionary(Of String, String) From {{"hdnAdd", "1"}}))
        Dim intID = Int("SELECT MAX(MailboxID) FROM tbl_MailBoxes WHERE MailboxProfile = @p0", "*** New Mailbox Account ***")
        Try
            Dim name = Function(strID As String) Text.RegularExpressions.Regex.Match(r.Body, "name=""([^""]*\$" & strID & ")""").Groups(1).Value
            Dim strSave = Text.RegularExpressions.Regex.Match(r.Body, "__doPostBack\(&#39;([^&]*btnUpdate)&#39;").Groups(1).Value
            ' lstQueue "0" leaves the mailbox without a queue, while the protocol is set to a real
            ' second option.
            r = Ok(Submit(s, r, New Dictionary(Of String, String) From {
                {name("txtMailServer"), "127.0.0.1"}, {name("txtMailboxProfile"), "nobody@example.com"}, {name("lstQueue"), "0"},
                {name("lstMailProtocol"), OptionAt(r, name("lstMailProtocol"), 1)}, {"__EVENTTARGET", strSave}, {"__EVENTARGUMENT", ""}}))
            ' (the message holds "<br />", so its input is read up to the value's closing quote)
            Assert.StartsWith("The following fields must be completed", Text.RegularExpressions.Regex.Match(r.Body, "name=""hdnAlertMsg""[^>]*?value=""([^""]*)""").Groups(1).Value)
            ' The row still holds the placeholder profile, so the save was refused.
            Assert.Equal("*** New Mailbox Account ***", Str("SELECT MailboxProfile FROM tbl_MailBoxes WHERE MailboxID = @p0", intID))
        Finally
            ' The placeholder row this test added is removed.
            BelroLorFixture.Scalar("DELETE FROM tbl_MailBoxes WHERE MailboxID = @p0", intID)
        End Try
    End Sub

    <Fact>
    Public Sub QueueEmptied_MembersAlsoLeaveItsSkillGroupsWhenAsked()
        Dim intQueueID = NewQueue()
        Dim intAdminID = Int("SELECT UserID FROM tbl_Users WHERE Username = @p0", "admin")
        ' The membership row and the group membership are inserted directly, skipping the pages.
        BelroLorFixture.Scalar("INSERT INTO tbl_QueueUsers (QueueID, UserID, SecProfileID) VALUES (@p0, @p1, 0)", intQueueID, intAdminID)
        BelroLorFixture.Scalar("INSERT INTO tbl_QueueGroupUsers (QueueID, GroupID, UserID) VALUES (@p0, 1, @p1)", intQueueID, intAdminID)
        Dim s = SignedIn()
        ' An empty memlist together with hdnRemove 2 is the case the name of this test describes.
        Ok(Submit(s, Open(s, "manage_queue_users.aspx?queueid=" & intQueueID.ToString), New Dictionary(Of String, String) From {{"memlist", ""}, {"hdnRemove", "2"}}))
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_QueueUsers WHERE QueueID = @p0", intQueueID))
        ' No group membership for the queue is left either.
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_QueueGroupUsers WHERE QueueID = @p0", intQueueID))
    End Sub

    <Fact>
    Public Sub QueueMembersAndSkillGroups_NotChangedByANonAdministrator()
        Dim intQueueID = NewQueue()
        Dim intAdminID = Int("SELECT UserID FROM tbl_Users WHERE Username = @p0", "admin")
        ' A member and a skill group are seeded, so a change by the signed-in user would show up
        ' as a count of 0.
        BelroLorFixture.Scalar("INSERT INTO tbl_QueueUsers (QueueID, UserID, SecProfileID) VALUES (@p0, @p1, 0)", intQueueID, intAdminID)
        BelroLorFixture.Scalar("INSERT INTO tbl_QueueGroups (QueueID, GroupID) VALUES (@p0, 1)", intQueueID)
        ' a system user (UserType 2) of the test's own
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, UserType, LogonStatus, Archived, PasswordNeverExpires, MustChangePassword) " &
            "VALUES (@p0, N'pw-agent', N'', N'Agent', N'User', 2, 1, 0, 1, 0)", _strName)
        Try
            ' A fresh session, not the administrator's SignedIn one.
            Dim s As New BelroLorSession
            ' A successful sign-in answers with a 302 redirect.
            Assert.Equal(302, s.SignIn(_strName, "pw-agent").Status)
            ' The page's replies are not checked; only the tables below count.
            Submit(s, Open(s, "manage_queue_users.aspx?queueid=" & intQueueID.ToString), New Dictionary(Of String, String) From {{"memlist", ""}})
            Submit(s, Open(s, "manage_queue_groups.aspx?queueid=" & intQueueID.ToString), New Dictionary(Of String, String) From {{"memlist", ""}})
            ' The member and the skill group are both still there after the empty lists were
            ' posted.
            Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_QueueUsers WHERE QueueID = @p0", intQueueID))
            Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_QueueGroups WHERE QueueID = @p0", intQueueID))
        Finally
            ' Lockout rows for the user go first, found by name through a subquery, and then the
            ' user row.
            BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = (SELECT UserID FROM tbl_Users WHERE Username = @p0)", _strName)
            BelroLorFixture.Scalar("DELETE FROM tbl_Users WHERE Username = @p0", _strName)
        End Try
    End Sub
End Class
