' Categories (three levels of keys) and key sets per queue; lookup lists (tables registered in
' tbl_SystemTables) edited on TableEditRecordList.aspx.
Imports System.Text.RegularExpressions

''' <summary>
''' Runs in the "belrolor" xUnit collection, so it shares the BelroLorFixture instance with the
''' other classes of that collection, and xUnit does not run it in parallel with them.
''' </summary>
<Collection("belrolor")>
Public Class CategoriesTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own prefix: "k" plus the
    ''' first ten hex digits of a GUID. Every key, key set and lookup list a test creates starts
    ''' with it, which is what lets Dispose find them with LIKE prefix%.
    ''' </summary>
    Private ReadOnly _strName As String = "k" & Guid.NewGuid.ToString("N").Substring(0, 10)
    ''' <summary>
    ''' Set only by LookupList_EntryAddedEditedRemoved. Dispose does not read it; it removes that
    ''' registration by its display name instead.
    ''' </summary>
    Private _intSysTableID As Integer

    ''' <summary>
    ''' If the fixture did not start, each test fails here with the fixture's start error as its
    ''' message, before it can run against a site that is not up.
    ''' </summary>
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    ''' <summary>
    ''' Runs after each test, whether it passed or failed. Key sets go first because their rows hold
    ''' the PrimaryKeyID and SecondaryKeyID of the keys deleted after them. No test makes a tertiary
    ''' key, so that table is not cleaned. Example: prefix "k0a1b2c3d4e" matches "k0a1b2c3d4e
    ''' Hardware" through the pattern "k0a1b2c3d4e%".
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        BelroLorFixture.Scalar("DELETE FROM tbl_QueueKeySets WHERE Message LIKE @p0", _strName & "%")
        BelroLorFixture.Scalar("DELETE FROM tbl_PrimaryKeys WHERE PrimaryKey LIKE @p0", _strName & "%")
        BelroLorFixture.Scalar("DELETE FROM tbl_SecondaryKeys WHERE SecondaryKey LIKE @p0", _strName & "%")
        BelroLorFixture.Scalar("DELETE FROM tbl_SystemTables WHERE DisplayName LIKE @p0", _strName & "%")
    End Sub

    Private Function NewKey(intLevel As Integer, strName As String) As Integer
        Dim strTable = {"", "tbl_PrimaryKeys", "tbl_SecondaryKeys", "tbl_TertiaryKeys"}(intLevel)
        Dim strField = {"", "PrimaryKey", "SecondaryKey", "TertiaryKey"}(intLevel)
        BelroLorFixture.Scalar("INSERT INTO " & strTable & " (" & strField & ") VALUES (@p0)", strName)
        ' The ID is read back by name, so the name must be unique; the per-instance prefix makes
        ' it so.
        Return Int("SELECT " & strField & "ID FROM " & strTable & " WHERE " & strField & " = @p0", strName)
    End Function

    <Fact>
    Public Sub KeySet_AddedToQueueThenRemoved()
        ' A primary key and a secondary key, the pair the key set is built from.
        Dim intKey1 = NewKey(1, _strName & " Hardware"), intKey2 = NewKey(2, _strName & " Printer")
        Dim s = SignedIn()
        ' the editor offers the keys
        Dim main = Open(s, "keysets_main.aspx?queueid=1")
        ' The editor lists the new primary key as an option whose value is its ID.
        Assert.Contains("value=""" & intKey1.ToString & """", main.Body)

        Dim list = Open(s, "keysets.aspx?queueid=1")
        ' Posts every field of a key set. The third key and both template IDs are posted as "0".
        Dim saved = Submit(s, list, New Dictionary(Of String, String) From {
            {"queueid", "1"}, {"key1", intKey1.ToString}, {"key2", intKey2.ToString}, {"key3", "0"}, {"priority", "2"},
            {"templateid", "0"}, {"updatetemplateid", "0"}, {"message", _strName & " check the toner first"}})
        ' A successful save answers with a 302 redirect back to the same queue's key-set list.
        Assert.Equal(302, saved.Status)
        Assert.EndsWith("keysets.aspx?queueid=1", saved.Location)
        ' The new set is found by its queue and its two keys, and its ID is kept for the update
        ' and delete steps that follow.
        Dim intKeySetID = Int("SELECT KeySetID FROM tbl_QueueKeySets WHERE QueueID = 1 AND PrimaryKeyID = @p0 AND SecondaryKeyID = @p1", intKey1, intKey2)
        Assert.Equal(2, Int("SELECT Priority FROM tbl_QueueKeySets WHERE KeySetID = @p0", intKeySetID))

        ' listed, with its priority; the same keys again update the set
        list = Open(s, "keysets.aspx?queueid=1")
        Assert.Contains(_strName & " Printer", list.Body)
        ' This post leaves out key3 and the template fields. Because the keys match the existing
        ' set, it must update that set rather than add a second one: the count stays 1 and the
        ' same KeySetID now has priority 3.
        Submit(s, list, New Dictionary(Of String, String) From {
            {"queueid", "1"}, {"key1", intKey1.ToString}, {"key2", intKey2.ToString}, {"priority", "3"}, {"message", _strName & " updated"}})
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_QueueKeySets WHERE QueueID = 1 AND PrimaryKeyID = @p0", intKey1))
        Assert.Equal(3, Int("SELECT Priority FROM tbl_QueueKeySets WHERE KeySetID = @p0", intKeySetID))
        ' the editor shows the set's message for its keys
        Assert.Contains(_strName & " updated", Open(s, "keysets_main.aspx?queueid=1&key1=" & intKey1.ToString & "&key2=" & intKey2.ToString).Body)

        ' A delete is a post of the set's ID with delmode "1" to the list page.
        Submit(s, Open(s, "keysets.aspx?queueid=1"), New Dictionary(Of String, String) From {{"queueid", "1"}, {"keysetid", intKeySetID.ToString}, {"delmode", "1"}})
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_QueueKeySets WHERE KeySetID = @p0", intKeySetID))
    End Sub

    <Fact>
    Public Sub Key_ListedAndRemoved()
        Dim intKey1 = NewKey(1, _strName & " Software")
        Dim s = SignedIn()
        Assert.Contains("Primary Keys", Open(s, "keysmain.aspx?keylevel=1").Body)
        Dim r = Open(s, "keys.aspx?keylevel=1")
        ' The list renders each key as a cmdSelect call with its ID and name. The body is
        ' HTML-decoded first, so encoded quotes in the markup do not stop the match.
        Assert.Contains("cmdSelect(this, '" & intKey1.ToString & "', '" & _strName & " Software');", Net.WebUtility.HtmlDecode(r.Body))
        ' Removal is a GET with del=1 and the key's ID. The reply is not checked, only that the
        ' row is gone.
        Open(s, "keys.aspx?keylevel=1&del=1&keyid=" & intKey1.ToString)
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_PrimaryKeys WHERE PrimaryKeyID = @p0", intKey1))
    End Sub

    <Fact>
    Public Sub LookupList_EntryAddedEditedRemoved()
        ' Registers tbl_SecondaryKeys as a lookup list whose ID column is SecondaryKeyID and text
        ' column SecondaryKey, with adding and deleting allowed. The display name carries the
        ' prefix so that Dispose removes it.
        BelroLorFixture.Scalar("INSERT INTO tbl_SystemTables (TableName, TableID, FieldName, DisplayName, Length, IsIdentity, CanAdd, CanDelete, Status) " &
            "VALUES (N'tbl_SecondaryKeys', N'SecondaryKeyID', N'SecondaryKey', @p0, 255, 1, 1, 1, 1)", _strName & " categories")
        ' The RecID of the registration is the systableid the pages take.
        _intSysTableID = Int("SELECT RecID FROM tbl_SystemTables WHERE DisplayName = @p0", _strName & " categories")
        Dim s = SignedIn()
        Assert.Contains("<option value=""" & _intSysTableID.ToString & """>" & _strName & " categories</option>", Open(s, "TableEditMain.aspx").Body)

        Dim r = Open(s, "TableEditRecordList.aspx?systableid=" & _intSysTableID.ToString)
        ' Add is posted as the btnAdd button's name and value, together with the new text.
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"txtNewListItem", _strName & " Laptop"}, {"btnAdd", "Add"}}))
        Dim intID = Int("SELECT SecondaryKeyID FROM tbl_SecondaryKeys WHERE SecondaryKey = @p0", _strName & " Laptop")
        Assert.Contains(_strName & " Laptop", r.Body)

        ' a row's Edit, then Save with the new text
        r = Open(s, "TableEditRecordList.aspx?systableid=" & _intSysTableID.ToString)
        ' Grid row commands are link post-backs. __EVENTTARGET carries the link's control name,
        ' found by RowCommand, and __EVENTARGUMENT is empty.
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"__EVENTTARGET", RowCommand(r, intID, "Edit")}, {"__EVENTARGUMENT", ""}}))
        ' The grid generates the edit box's name, so it is read from the edit reply; the group
        ' captures the whole name ending in txtListItem.
        Dim strBox = Regex.Match(r.Body, "name=""([^""]*txtListItem)""").Groups(1).Value
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{strBox, _strName & " Notebook"}, {"__EVENTTARGET", RowCommand(r, intID, "Save")}, {"__EVENTARGUMENT", ""}}))
        Assert.Equal(_strName & " Notebook", Str("SELECT SecondaryKey FROM tbl_SecondaryKeys WHERE SecondaryKeyID = @p0", intID))

        ' Remove is posted against the reply to Save, whose grid still lists the row.
        r = Ok(Submit(s, r, New Dictionary(Of String, String) From {{"__EVENTTARGET", RowCommand(r, intID, "Remove")}, {"__EVENTARGUMENT", ""}}))
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_SecondaryKeys WHERE SecondaryKeyID = @p0", intID))
    End Sub

    ' The post-back target of a grid row's link (the row whose first cell is the ID).
    Private Shared Function RowCommand(r As BelroLorSession.Reply, intID As Integer, strText As String) As String
        ' Splits the body into rows (Singleline lets .*? cross line breaks; the lazy match stops
        ' at the first </tr>). It takes the first row with a cell holding only the ID, allowing
        ' whitespace around it; First throws if no row has one. Example: ID 17 matches "<td> 17
        ' </td>" but not "<td>170</td>".
        Dim row = Regex.Matches(r.Body, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match).
            First(Function(m) Regex.IsMatch(m.Groups(1).Value, "<td[^>]*>\s*" & intID.ToString & "\s*</td>"))
        ' In that row, finds the link whose text is strText and that calls __doPostBack. The quote
        ' may be raw or encoded as &#39;, and the group captures the event target up to the
        ' closing quote.
        Dim link = Regex.Match(row.Value, "<a[^>]*__doPostBack\((?:&#39;|')([^&']*)(?:&#39;|')[^>]*>" & strText & "</a>")
        ' Fails with the row's markup as the message rather than returning an empty target.
        Assert.True(link.Success, "no " & strText & " link in " & row.Value)
        Return link.Groups(1).Value
    End Function
    <Fact>
    Public Sub Key_NotRemovedForANonAdministrator()
        ' The key the non-administrator tries to delete; Dispose removes it afterwards.
        Dim intKey1 = NewKey(1, _strName & " Network")
        ' a system user (UserType 2) of the test's own
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, UserType, LogonStatus, Archived, PasswordNeverExpires, MustChangePassword) " &
            "VALUES (@p0, N'pw-agent', N'', N'Agent', N'User', 2, 1, 0, 1, 0)", _strName)
        ' The Finally removes the test's user even when an assertion fails, since Dispose only
        ' removes keys.
        Try
            Dim s As New BelroLorSession
            ' A successful sign-in answers with a 302.
            Assert.Equal(302, s.SignIn(_strName, "pw-agent").Status)
            ' The same delete request that removes a key in Key_ListedAndRemoved; here the key
            ' must still exist after it.
            Open(s, "keys.aspx?keylevel=1&del=1&keyid=" & intKey1.ToString)
            Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_PrimaryKeys WHERE PrimaryKeyID = @p0", intKey1))
        Finally
            ' Lockout rows are found through a subquery on the username and deleted before the
            ' user.
            BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = (SELECT UserID FROM tbl_Users WHERE Username = @p0)", _strName)
            BelroLorFixture.Scalar("DELETE FROM tbl_Users WHERE Username = @p0", _strName)
        End Try
    End Sub
End Class
