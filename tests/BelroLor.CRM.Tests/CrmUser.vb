' A user of its own for each test (signed in through logon2.aspx) in the CRM's Administrator security profile,
' with a contact of its own; both removed afterwards with what the tests left under them.
Imports System.Text.RegularExpressions

Public Class CrmUser
    Implements IDisposable
    Public ReadOnly Username As String = "crm" & Guid.NewGuid.ToString("N").Substring(0, 10)
    Public ReadOnly UserID As Integer
    Public ReadOnly ContactID As Guid = Guid.NewGuid
    Public ReadOnly Session As New BelroLorSession
    Public ReadOnly OrganizationID As Guid = Guid.NewGuid
    Public ReadOnly AddressID As Guid = Guid.NewGuid
    Public ReadOnly Email As String

    ''' <summary>
    ''' Builds the test data in dependency order. The user row comes first because its ID is needed
    ''' for the profile membership, the contact's CreatedBy and the sign-in. The contact comes next
    ''' so that its record security, address and organisation link have a ContactID to point at.
    ''' Sign-in comes last, once every row the application might read already exists.
    ''' </summary>
    Public Sub New()
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, Email, UserType, LogonStatus, Archived, LoggedIn, " &
            "CanBeAssignedJobs, CanManageAssets, CanManageLibrary, CanRunReports, CanRunAdminReports, MustChangePassword, PasswordNeverExpires, " &
            "CannotChangePassword, DefaultQueueID, UserTimezone, UserRegion, PasswordLastUpdated) " &
            "VALUES (@p0, @p1, N'', N'Crm', N'Tester', @p2, 1, 1, 0, 0, 1, 0, 0, 0, 0, 0, 1, 0, 1, N'UTC', N'en-US', GETDATE())",
            Username, "pw-" & Username, Username & "@localhost")
        ' The new ID is found again by Username, which the GUID digits make unique. Dispose
        ' deletes every user-keyed row by this value.
        UserID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = @p0", Username))
        ' Puts the user in security profile 1. The contact's record security row below names the
        ' same profile.
        BelroLorFixture.Scalar("INSERT INTO tbl_VCRMUserSecurityProfiles (UserID, SecProfileID) VALUES (@p0, 1)", UserID)
        BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContact (ContactID, CreatedBy, FirstName, LastName, IsDisabled, ToBeDeleted) " &
            "VALUES (@p0, @p1, N'Cora', @p2, 0, 0)", ContactID, UserID, Username)
        ' ParentTypeID 2 is paired with the contact's ID. The address row below uses the same
        ' pairing, as do the tests' calls with ParentTypeID=2&ParentID=ContactID.
        BelroLorFixture.Scalar("INSERT INTO tbl_VCRMRecordSecurity (ParentTypeID, ParentID, SecProfileID) VALUES (2, @p0, 1)", ContactID)
        ' The contact works for an organisation; its first address holds its e-mail address.
        Email = Username & "@example.org"
        ' The organisation names this contact as its primary contact. Its Name1 reuses Username,
        ' which keeps it distinct between tests.
        BelroLorFixture.Scalar("INSERT INTO tbl_VCRMOrganization (OrganizationID, Name1, PrimaryContactID, IsDisabled, ToBeDeleted) VALUES (@p0, @p1, @p2, 0, 0)", OrganizationID, "Org " & Username, ContactID)
        BelroLorFixture.Scalar("INSERT INTO tbl_VCRMAddresses (AddressID, ParentID, ParentTypeID, AddressNumber, AddressTypeID, EmailAddress1) VALUES (@p0, @p1, 2, 1, 1, @p2)", AddressID, ContactID, Email)
        ' Links the contact to the organisation through the address just made, marked as the
        ' primary organisation with number 1.
        BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContactOrganization (ContactID, OrganizationID, AddressID, IsPrimaryOrganization, OrganizationNumber) VALUES (@p0, @p1, @p2, 1, 1)", ContactID, OrganizationID, AddressID)
        ' The password is the same "pw-" & Username string stored in the user row above.
        Dim r = Session.SignIn(Username, "pw-" & Username)
        ' Sign-in answers with a 302 redirect when it succeeds. Any other status fails the
        ' constructor, and the message shows the page body.
        Assert.True(r.Status = 302, "sign-in refused: " & r.Body)
    End Sub

    ''' <summary>Asserts a reply is a page (200), showing the error page's text otherwise.</summary>
    Public Shared Function Ok(r As BelroLorSession.Reply) As BelroLorSession.Reply
        ' The failure message strips the text up to the first </style> and every tag, then
        ' collapses whitespace. It also drops HTML-encoded stack frames of the form " at
        ' System.x(...) [0x..] in &lt;hex&gt;:0", leaving the error text readable. If(r.Body, "")
        ' keeps a missing body from breaking the message.
        Assert.True(r.Status = 200, r.Page & " " & r.Status.ToString & " " & r.Location & ": " & Regex.Replace(Regex.Replace(Regex.Replace(If(r.Body, ""), "(?s)^.*?</style>|<[^>]*>", " "), "\s+", " "), " at (Mono|System)\.[^)]*\) \[[^\]]*\] in &lt;[0-9a-f]+&gt;:0", "").Trim)
        Return r
    End Function

    ''' <summary>The value of a page's input named strName.</summary>
    Public Shared Function Field(r As BelroLorSession.Reply, strName As String) As String
        ' Takes the first input tag whose name attribute equals strName exactly. Its value
        ' attribute is returned HTML-decoded. With no such input, or no value attribute, the match
        ' groups are empty and "" is returned. For example, <input name="txtCategoryID"
        ' value="Auto"> gives "Auto".
        Dim m = Regex.Match(r.Body, "<input[^>]*name=""" & strName & """[^>]*>")
        Return Net.WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>Posts a page's form back as a browser does: its inputs (text, hidden, checked boxes) and each select's
    ''' chosen option, plus the given fields.</summary>
    Public Function Post(r As BelroLorSession.Reply, fields As Dictionary(Of String, String)) As BelroLorSession.Reply
        ' Fills the form in three passes: inputs, then selects, then the given fields. A later
        ' write replaces an earlier one, so the fields passed in always win over what the page
        ' showed.
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(r.Body, "<input[^>]*>")
            Dim strName = Regex.Match(m.Value, "name=""([^""]*)""").Groups(1).Value
            ' An input without a type attribute gives "" here, so it is posted like a text box.
            Dim strType = Regex.Match(m.Value, "type=""([^""]*)""").Groups(1).Value.ToLower
            If strName = "" OrElse strType = "button" OrElse strType = "submit" OrElse strType = "file" Then Continue For
            ' A checkbox or radio is kept only when its tag text contains "checked". An unticked
            ' box is left out entirely, as a browser would do.
            If (strType = "checkbox" OrElse strType = "radio") AndAlso Not m.Value.Contains("checked") Then Continue For
            ' An input with no value attribute is posted as "".
            form(strName) = Net.WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        ' (?s) lets a select's options span lines. The lazy (.*?) stops at the select's own
        ' closing tag.
        For Each m As Match In Regex.Matches(r.Body, "(?s)<select[^>]*name=""([^""]*)""[^>]*>(.*?)</select>")
            ' The two alternatives accept selected written either before or after value. Only one
            ' of capture groups 1 and 2 is filled, so the two are concatenated further down.
            Dim o = Regex.Match(m.Groups(2).Value, "<option[^>]*selected[^>]*value=""([^""]*)""|<option[^>]*value=""([^""]*)""[^>]*selected")
            ' With nothing selected, the first option carrying a value is posted. The empty ()
            ' adds a second group so that the concatenation below still works. A select with no
            ' valued option is left out.
            If Not o.Success Then o = Regex.Match(m.Groups(2).Value, "<option[^>]*value=""([^""]*)""()")
            If o.Success Then form(m.Groups(1).Value) = Net.WebUtility.HtmlDecode(o.Groups(1).Value & o.Groups(2).Value)
        Next
        ' For example, {"hdnSave", "1"} sets or replaces hdnSave whatever the page held.
        For Each kv In fields
            form(kv.Key) = kv.Value
        Next
        ' Posts back to the page the reply came from, through the signed-in session.
        Return Session.Send(r.Page, form)
    End Function

    ''' <summary>Posts a page's form back as multipart/form-data (as a form with a file box does), with one file.</summary>
    Public Function PostFile(r As BelroLorSession.Reply, strFileField As String, strFileName As String, bytFile As Byte()) As BelroLorSession.Reply
        ' Only hidden inputs are carried over; text boxes and selects are not. Tests that need a
        ' typed value add it as a hidden input first.
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(r.Body, "<input[^>]*type=""hidden""[^>]*>")
            Dim strName = Regex.Match(m.Value, "name=""([^""]*)""").Groups(1).Value
            If strName <> "" Then form(strName) = Net.WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        ' The boundary is made from a fresh GUID, so its text is not expected to occur inside the
        ' file bytes.
        Dim strBoundary = "----crm" & Guid.NewGuid.ToString("N")
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url(r.Page)), Net.HttpWebRequest)
        ' Redirects are not followed, so a 302 and its Location reach the caller as they do for
        ' the session's other replies.
        req.AllowAutoRedirect = False
        ' Shares the session's cookies, so the upload is sent as the signed-in user.
        req.CookieContainer = Session.Cookies
        req.Method = "POST"
        req.ContentType = "multipart/form-data; boundary=" & strBoundary
        Using ms As New MemoryStream
            Dim enc = Text.Encoding.UTF8
            For Each kv In form
                ' Each field part is: delimiter line, Content-Disposition with the name, a blank
                ' line, the value, then CRLF.
                Dim b = enc.GetBytes("--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & kv.Key & """" & vbCrLf & vbCrLf & kv.Value & vbCrLf)
                ms.Write(b, 0, b.Length)
            Next
            ' The file part has the same layout plus a filename and a Content-Type. The raw bytes
            ' follow with no extra encoding.
            Dim h = enc.GetBytes("--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & strFileField & """; filename=""" & strFileName & """" & vbCrLf &
                "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
            ms.Write(h, 0, h.Length)
            ms.Write(bytFile, 0, bytFile.Length)
            ' The CRLF before the closing delimiter belongs to the delimiter, so the stored file
            ' is exactly bytFile. A 16-byte file is stored as 16 bytes.
            Dim t = enc.GetBytes(vbCrLf & "--" & strBoundary & "--" & vbCrLf)
            ms.Write(t, 0, t.Length)
            ' The whole body is built in memory first and only then written to the request stream.
            Using st = req.GetRequestStream()
                ms.WriteTo(st)
            End Using
        End Using
        Dim resp As Net.HttpWebResponse
        Try
            ' A non-success status raises WebException while still carrying the response. That
            ' response is used so 4xx and 5xx pages come back as a Reply. Failures with no
            ' response propagate.
            resp = CType(req.GetResponse(), Net.HttpWebResponse)
        Catch ex As Net.WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, Net.HttpWebResponse)
        End Try
        Using resp
            Using sr As New StreamReader(resp.GetResponseStream())
                ' The reply keeps r.Page so it can be passed to Post or Ok like any session reply.
                Return New BelroLorSession.Reply With {.Status = CInt(resp.StatusCode), .Location = resp.Headers("Location"), .Body = sr.ReadToEnd(), .Page = r.Page}
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Removes rows roughly in reverse of creation, link rows before the rows they point at. Any
    ''' tbl_UserLockout rows for the user are cleared too, although the constructor creates none.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContactOrganization WHERE ContactID = @p0", ContactID)
        BelroLorFixture.Scalar("DELETE FROM tbl_VCRMAddresses WHERE ParentID = @p0", ContactID)
        BelroLorFixture.Scalar("DELETE FROM tbl_VCRMOrganization WHERE OrganizationID = @p0", OrganizationID)
        BelroLorFixture.Scalar("DELETE FROM tbl_VCRMRecordSecurity WHERE ParentID = @p0", ContactID)
        BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContact WHERE ContactID = @p0", ContactID)
        BelroLorFixture.Scalar("DELETE FROM tbl_VCRMUserSecurityProfiles WHERE UserID = @p0", UserID)
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", UserID)
        BelroLorFixture.Scalar("DELETE FROM tbl_Users WHERE UserID = @p0", UserID)
    End Sub
End Class
