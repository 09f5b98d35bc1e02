' The administration lists and their frame pages: users, skill groups, security profiles,
' queues - listed, and removed from the list page as the frame's Remove does.
Imports System.Text.RegularExpressions

''' <summary>
''' Shares the "belrolor" fixture and collection with the other admin test classes.
''' </summary>
<Collection("belrolor")>
Public Class ListsTests
    Implements IDisposable
    ''' <summary>
    ''' "Zl" plus nine GUID hex digits: every user made here has a username and last name starting
    ''' with Z, so the user is listed under alpha=26 and not under alpha=1.
    ''' </summary>
    Private ReadOnly _strName As String = "Zl" & Guid.NewGuid.ToString("N").Substring(0, 9)

    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    ''' <summary>
    ''' Deletes by exact name, so the group with the longer name in
    ''' GroupList_NameWithAngleBracketsAndABackslash_ShownAsText is not caught here and that test
    ''' removes it itself.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        BelroLorFixture.Scalar("DELETE FROM tbl_Users WHERE Username = @p0", _strName)
        BelroLorFixture.Scalar("DELETE FROM tbl_Groups WHERE GroupName = @p0", _strName)
        BelroLorFixture.Scalar("DELETE FROM tbl_Queues WHERE QueueName = @p0", _strName)
    End Sub

    <Fact>
    Public Sub UserList_ByLetterThenRemoved()
        ' First name Lisa and last name the prefix, so the list shows "Lisa " followed by the
        ' prefix.
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, UserType, LogonStatus, Archived) VALUES (@p0, N'x', N'', N'Lisa', @p0, 2, 1, 0)", _strName)
        Dim intUserID = Int("SELECT UserID FROM tbl_Users WHERE Username = @p0", _strName)
        Dim s = SignedIn()
        Assert.Contains("user_list.aspx", Open(s, "usermain.aspx").Body)
        ' Z lists the user, A does not
        Assert.Contains("cmdSelect(this, '" & intUserID.ToString & "', 'Lisa " & _strName & "');", Net.WebUtility.HtmlDecode(Open(s, "user_list.aspx?alpha=26").Body))
        Assert.DoesNotContain(_strName, Open(s, "user_list.aspx?alpha=1").Body)
        ' Removal is a GET on the same letter's list with del=1 and the user's ID.
        Open(s, "user_list.aspx?alpha=26&del=1&userid=" & intUserID.ToString)
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_Users WHERE UserID = @p0", intUserID))
    End Sub

    <Fact>
    Public Sub GroupAndQueueLists_ListedThenRemoved()
        BelroLorFixture.Scalar("INSERT INTO tbl_Groups (GroupName, GroupDesc, GroupStatus) VALUES (@p0, N'', 1)", _strName)
        BelroLorFixture.Scalar("INSERT INTO tbl_Queues (QueueName, QueueStatus) VALUES (@p0, 1)", _strName)
        Dim intGroupID = Int("SELECT GroupID FROM tbl_Groups WHERE GroupName = @p0", _strName)
        Dim intQueueID = Int("SELECT QueueID FROM tbl_Queues WHERE QueueName = @p0", _strName)
        Dim s = SignedIn()
        Assert.Contains("group_list.aspx", Open(s, "groupmain.aspx").Body)
        Assert.Contains("queue_list.aspx", Open(s, "queuemain.aspx").Body)
        Assert.Contains("cmdSelect(this, '" & intGroupID.ToString & "', '" & _strName & "');", Net.WebUtility.HtmlDecode(Open(s, "group_list.aspx").Body))
        Assert.Contains("cmdSelect(this, '" & intQueueID.ToString & "', '" & _strName & "');", Net.WebUtility.HtmlDecode(Open(s, "queue_list.aspx").Body))
        ' Each list page deletes through a GET with del=1 and its own ID parameter.
        Open(s, "group_list.aspx?del=1&groupid=" & intGroupID.ToString)
        Open(s, "queue_list.aspx?del=1&queueid=" & intQueueID.ToString)
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_Groups WHERE GroupID = @p0", intGroupID))
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_Queues WHERE QueueID = @p0", intQueueID))
    End Sub

    ' A skill group named with an ampersand, angle brackets and a backslash: shown as text, and whole in the row's script.
    <Fact>
    Public Sub GroupList_NameWithAngleBracketsAndABackslash_ShownAsText()
        ' The name holds an ampersand, angle brackets and a backslash, each of which needs
        ' escaping in HTML or in a script string.
        Dim strName = _strName & " Bits & <Bytes> \ x"
        BelroLorFixture.Scalar("INSERT INTO tbl_Groups (GroupName, GroupDesc, GroupStatus) VALUES (@p0, N'', 1)", strName)
        Dim intGroupID = Int("SELECT GroupID FROM tbl_Groups WHERE GroupName = @p0", strName)
        Dim strBody = Open(SignedIn(), "group_list.aspx").Body
        ' The group is deleted right after the page is read and before any assert, so a failed
        ' assert cannot leave it behind.
        BelroLorFixture.Scalar("DELETE FROM tbl_Groups WHERE GroupID = @p0", intGroupID)
        ' In the raw body the text is HTML-encoded (&amp;, &lt;, &gt;) while the backslash stays
        ' single.
        Assert.Contains(">" & _strName & " Bits &amp; &lt;Bytes&gt; \ x<", strBody)
        ' After decoding, the script argument holds the backslash doubled, as a JavaScript string
        ' literal needs, and the other characters whole.
        Assert.Contains("cmdSelect(this, '" & intGroupID.ToString & "', '" & _strName & " Bits & <Bytes> \\ x');", Net.WebUtility.HtmlDecode(strBody))
    End Sub

    <Fact>
    Public Sub FirstStartLists_OfTheDataScript_Listed()
        Dim s = SignedIn()
        ' Each page must show an entry the first-start data provides, with no rows added by the
        ' test.
        Assert.Contains("Queue Changed", Open(s, "watcher.triggers.aspx").Body)
        Assert.Contains(">Call Type</option>", Open(s, "TableEditMain.aspx").Body)
        Assert.Contains("Australia/Sydney", Open(s, "user_timezone.aspx").Body)
        Assert.Contains("Head Office", Open(s, "JourneyManagementRecord.aspx").Body)
    End Sub

    <Fact>
    Public Sub SecurityProfileList_Listed()
        Dim s = SignedIn()
        Assert.Contains("secprofile_list.aspx", Open(s, "secprofilemain.aspx").Body)
        ' The lowest profile ID is one the list must show with its highlight call.
        Dim intID = Int("SELECT MIN(SecProfileID) FROM tbl_SecurityProfiles")
        Assert.Contains("cmdHighlight(this, '" & intID.ToString & "');", Open(s, "secprofile_list.aspx").Body)
    End Sub
    <Fact>
    Public Sub AdminPages_WithoutSignIn_SentToSignIn()
        ' pages whose code checks no user (the site's forms authentication covers them)
        Dim s As New BelroLorSession
        ' A fresh session with no sign-in requests each page in turn.
        For Each strPage In {"keysets.aspx?queueid=1", "watchers.aspx?watchertype=1&queueid=1", "TableEditRecordList.aspx?systableid=1", "secprofile_settings.aspx?spid=1", "sla.aspx"}
            Dim r = s.Get(strPage)
            Assert.Equal(302, r.Status)
            ' Location may be relative or absolute; resolving it against the site's base URL makes
            ' PathAndQuery comparable either way.
            Assert.StartsWith("/logon2.aspx?ReturnUrl=", New Uri(New Uri(BelroLorSession.Url("")), r.Location).PathAndQuery)
        Next
    End Sub
End Class
