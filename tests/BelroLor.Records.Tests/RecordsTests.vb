' 009's record pages over HTTP, signed in as the administrator from the data script: reassign, bulk edit,
' parent/child links, unlock, document library, image library. The main frame's
' licence check sends a signed-in user to License.aspx (no key); these pages are opened directly, as the frame's
' pop-ups and content frame open them.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Partial Public Class RecordsTests
    ''' <summary>
    ''' The fixture shared through the "belrolor" collection; the constructor checks that it
    ''' started.
    ''' </summary>
    Private ReadOnly _fx As BelroLorFixture
    ''' <summary>
    ''' The administrator's user ID, looked up by username. Tests assign calls to it and compare the
    ''' user and lock columns with it.
    ''' </summary>
    Private ReadOnly _intAdminID As Integer

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so this runs before every test.
    ''' </summary>
    Public Sub New(fx As BelroLorFixture)
        _fx = fx
        ' If the fixture failed to start, every test here fails with the fixture's start error as
        ' the message.
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        _intAdminID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = @p0", "admin"))
        ' Clears any lockout rows for the administrator before each test, so a lockout left by an
        ' earlier test or run does not carry over.
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", _intAdminID)
    End Sub

    ' Logs a call on manage_call_rich.aspx (saved and closed, so unlocked), assigned to the given user of
    ' queue 1 / skill group 1; gives its ID.
    Private Function LogCall(s As BelroLorSession, strSubject As String, intUserID As Integer) As Integer
        Dim r = s.Get("manage_call_rich.aspx")
        Assert.True(r.Status = 200, r.Body)
        ' The call's ID is read from the blank form's hidden field before saving. The function
        ' returns that number, so it relies on the save keeping it.
        Dim intCallID = CInt(Field(r, "hdnCallID"))
        ' hdnSaveMode 2 saves with queue 1, skill group 1 and the given user, all three key lists
        ' at 0, and a requester name and e-mail.
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {
            {"hdnSaveMode", "2"}, {"txtProblem", strSubject}, {"txtDetails", "Monitor flickers."},
            {"lstQueue", "1"}, {"lstSkillGroup", "1"}, {"lstUser", intUserID.ToString}, {"lstPriority", "2"},
            {"lstCallType", "1"}, {"lstReceivedBy", "1"}, {"lstKey1", "0"}, {"lstKey2", "0"}, {"lstKey3", "0"},
            {"txtFirstName", "Bo"}, {"txtLastName", "Ek"}, {"txtEmail", "bo.ek@example.com"}})
        ' A save and close must redirect to close.htm. Anything else, such as the form again with
        ' 200 or a 500, fails and shows the body.
        Assert.True(saved.Status = 302 AndAlso saved.Location.EndsWith("close.htm"), saved.Body)
        Return intCallID
    End Function

    Private Shared Function CallValue(strColumn As String, intCallID As Integer) As Object
        Return BelroLorFixture.Scalar("SELECT " & strColumn & " FROM tbl_Calls WHERE CallID = @p0", intCallID)
    End Function

    ''' <summary>
    ''' Appends a space and the first eight of the GUID's 32 hex digits, so names made by different
    ''' tests or runs differ and a lookup by name finds the row just created.
    ''' </summary>
    Private Shared Function Unique(strText As String) As String
        Return strText & " " & Guid.NewGuid.ToString("N").Substring(0, 8)
    End Function

    ''' <summary>
    ''' Logs a call assigned to the administrator and reassigns it to user 0. It then checks the
    ''' columns, the lock and the audit row.
    ''' </summary>
    <Fact>
    Public Sub Reassign_SingleCall_UserChangedWithAuditAndUnlocked()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, Unique("Reassign"), _intAdminID)

        ' recordtypeid 1 with recordid opens the form on a single call.
        Dim r = s.Get("reassign_rich.aspx?recordtypeid=1&recordid=" & intCallID.ToString)
        Assert.True(r.Status = 200, r.Body)
        ' The form shows the call's assignment and locks the call while it is open.
        Assert.Matches("<option selected=""selected"" value=""" & _intAdminID.ToString & """>", r.Body)
        ' CallLocked holds the ID of the user holding the lock; opening the form set it to the
        ' administrator.
        Assert.Equal(_intAdminID, CInt(CallValue("CallLocked", intCallID)))
        ' The label starts with queue 1's name, HTML-encoded, followed by a space, two backslashes
        ' and a space.
        Assert.Contains("<span id=""lblAssignedTo"">" & Net.WebUtility.HtmlEncode(CStr(BelroLorFixture.Scalar("SELECT QueueName FROM tbl_Queues WHERE QueueID = 1"))) & " \\ ", r.Body)

        ' lstUser 0 takes the user off the call, and the queue is left as it was.
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {{"lstUser", "0"}, {"txtComments", "Back to the group."}})
        Assert.True(saved.Status = 200, saved.Body)
        Assert.Contains("Reassigned.", saved.Body)
        ' The save must clear the user, keep queue 1, and release the lock that opening the form
        ' set.
        Assert.Equal(0, CInt(CallValue("UserID", intCallID)))
        Assert.Equal(1, CInt(CallValue("QueueID", intCallID)))
        Assert.Equal(0, CInt(CallValue("CallLocked", intCallID)))
        ' Audit 10: user assignment changed, with the comments.
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 10 AND Notes LIKE '%Back to the group.%'", intCallID)))
    End Sub

    <Fact>
    Public Sub Reassign_Bulk_EveryCallAssigned()
        Dim s = SignedIn()
        ' Both calls are logged with user 0, so setting the administrator in bulk is a change on
        ' each call and gives one audit row per call.
        Dim intCall1 = LogCall(s, Unique("Bulk reassign"), 0)
        Dim intCall2 = LogCall(s, Unique("Bulk reassign"), 0)

        ' bulkids takes a comma-separated list of calls in place of recordid.
        Dim r = s.Get("reassign_rich.aspx?recordtypeid=1&bulkids=" & intCall1.ToString & "," & intCall2.ToString)
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains("Bulk [ ", r.Body)
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {{"lstQueue", "1"}, {"lstSkillGroup", "1"}, {"lstUser", _intAdminID.ToString}})
        Assert.True(saved.Status = 200, saved.Body)

        For Each intCallID In {intCall1, intCall2}
            Assert.Equal(_intAdminID, CInt(CallValue("UserID", intCallID)))
            ' Exactly one ActionID 10 row per call, so the bulk save audits each call once.
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 10", intCallID)))
        Next
    End Sub

    <Fact>
    Public Sub BulkManage_TwoCalls_ClassificationAndRequesterSet()
        Dim s = SignedIn()
        Dim intCall1 = LogCall(s, Unique("Bulk edit"), _intAdminID)
        Dim intCall2 = LogCall(s, Unique("Bulk edit"), _intAdminID)

        ' A list posts the chosen rows' IDs and record type to the page.
        Dim r = s.Send("bulk_manage.aspx?dmode=1", New Dictionary(Of String, String) From {
            {"bulkids", intCall1.ToString & "," & intCall2.ToString}, {"recordtypeid", "1"}})
        ' The post must open the page (200). The title shows the Bulk Manage heading.
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains("Bulk Manage ", r.Body)
        ' hdnRecordID takes the first ID of the posted list.
        Assert.Equal(intCall1.ToString, Field(r, "hdnRecordID"))

        ' With chkPROverride on, the posted requester replaces the calls' requester. Priority 3
        ' and the due date are posted alongside.
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {
            {"lstPriority", "3"}, {"chkPROverride", "on"}, {"txtFirstName", "Cy"}, {"txtLastName", "Dahl"}, {"txtEmail", "cy.dahl@example.com"},
            {"txtDueDate", "2027-01-31 12:00"}})
        Assert.True(saved.Status = 200, saved.Body)
        For Each intCallID In {intCall1, intCall2}
            Assert.Equal(3, CInt(CallValue("PriorityID", intCallID)))
            ' The due date read back must equal the posted text parsed as a date and time, for
            ' both calls.
            Assert.Equal(#1/31/2027 12:00:00 PM#, CDate(CallValue("DueDate", intCallID)))
            Assert.Equal("cy.dahl@example.com", CStr(CallValue("Email", intCallID)))
        Next
    End Sub

    ' Neither requester changed and the due date emptied: the calls are saved, their due date cleared.
    <Fact>
    Public Sub BulkManage_NoRequesterChange_EmptyDueDateCleared()
        ' Same set-up as the previous test, but no requester fields and no override box are
        ' posted.
        Dim s = SignedIn()
        Dim intCall1 = LogCall(s, Unique("Bulk edit"), _intAdminID)
        Dim intCall2 = LogCall(s, Unique("Bulk edit"), _intAdminID)
        Dim r = s.Send("bulk_manage.aspx?dmode=1", New Dictionary(Of String, String) From {
            {"bulkids", intCall1.ToString & "," & intCall2.ToString}, {"recordtypeid", "1"}})
        Assert.True(r.Status = 200, r.Body)
        ' Neither chkPROverride nor chkSROverride may be checked when the page opens, so a plain
        ' submit leaves both requesters as they are.
        Assert.DoesNotMatch("name=""chk[PS]ROverride""[^>]*checked", r.Body)

        ' An empty txtDueDate must leave DueDate as NULL rather than some default date.
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {{"lstPriority", "4"}, {"txtDueDate", ""}})
        Assert.True(saved.Status = 200, saved.Body)
        For Each intCallID In {intCall1, intCall2}
            Assert.Equal(4, CInt(CallValue("PriorityID", intCallID)))
            ' IsDBNull is used because CallValue returns the raw scalar.
            Assert.True(IsDBNull(CallValue("DueDate", intCallID)))
        Next
    End Sub

    ' A posted ID list with text besides the numbers is shown in the title as text.
    <Fact>
    Public Sub BulkManage_IdListWithMarkup_TitleEncoded()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, Unique("Bulk edit"), _intAdminID)
        ' The list holds the call's ID, a comma and a bold tag.
        Dim r = s.Send("bulk_manage.aspx?dmode=1", New Dictionary(Of String, String) From {
            {"bulkids", intCallID.ToString & ",<b>"}, {"recordtypeid", "1"}})
        Assert.True(r.Status = 200, r.Body)
        ' The title shows the list between "[# " and "]" with the tag as &lt;b&gt;, and the raw
        ' tag must not appear.
        Assert.Contains("[# " & intCallID.ToString & ",&lt;b&gt;]", r.Body)
        Assert.DoesNotContain(",<b>]", r.Body)
    End Sub

    <Fact>
    Public Sub LinkToChild_CallBecomesChild_LinkBrokenOnDependencies()
        Dim s = SignedIn()
        Dim intParent = LogCall(s, Unique("Parent"), _intAdminID)
        Dim intChild = LogCall(s, Unique("Child"), _intAdminID)

        ' The form is opened on the parent; the child's number is typed in below.
        Dim r = s.Get("link_to_child.aspx?recordtypeid=1&recordid=" & intParent.ToString)
        Assert.True(r.Status = 200, r.Body)
        ' txtLinkRecordID names the child; the parent comes from the query string.
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {{"txtLinkRecordID", intChild.ToString}})
        Assert.True(saved.Status = 200, saved.Body)
        ' The child's CallPID holds the parent's ID.
        Assert.Equal(intParent, CInt(CallValue("CallPID", intChild)))
        Assert.Contains("Linked.", saved.Body)
        ' a number no call has is not linked, and the page says so
        Dim missing = Submit(s, r, New Dictionary(Of String, String) From {{"txtLinkRecordID", "987654321"}})
        ' r is the form fetched before the first link, posted again with a different number.
        Assert.True(missing.Status = 200, missing.Body)
        Assert.Contains("was not found.", missing.Body)
        Assert.DoesNotContain("Linked.", missing.Body)

        ' The parent's dependency chart shows the child with its break-link icon, which clears the link.
        Dim chart = s.Get("call_dependencies.aspx?callid=" & intParent.ToString)
        Assert.True(chart.Status = 200, chart.Body)
        ' The chart names each child in cmdBreakLink, with its ID in single quotes.
        Assert.Contains("cmdBreakLink('" & intChild.ToString & "')", chart.Body)
        ' Posting hdnBreakLinkCallID back clears the child's CallPID to 0.
        Dim broken = Submit(s, chart, New Dictionary(Of String, String) From {{"hdnBreakLinkCallID", intChild.ToString}})
        Assert.True(broken.Status = 200, broken.Body)
        Assert.Equal(0, CInt(CallValue("CallPID", intChild)))
        ' Once the child of another call, outside this chart, its link stays when its number is posted here.
        Dim intOther = LogCall(s, Unique("Other parent"), _intAdminID)
        ' The link is set directly in the table, so the child now belongs to intOther rather than
        ' to the charted call.
        BelroLorFixture.Scalar("UPDATE tbl_Calls SET CallPID = @p1 WHERE CallID = @p0", intChild, intOther)
        ' The chart is fetched fresh and the break is posted; the reply is not checked.
        Submit(s, s.Get("call_dependencies.aspx?callid=" & intParent.ToString), New Dictionary(Of String, String) From {{"hdnBreakLinkCallID", intChild.ToString}})
        ' CallPID is still intOther, so a break posted on one call's chart undoes only a link to
        ' that call.
        Assert.Equal(intOther, CInt(CallValue("CallPID", intChild)))
    End Sub

    <Fact>
    Public Sub UnlockCall_OwnLock_Released()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, Unique("Unlock"), _intAdminID)
        ' Opening the update form locks the call to the user.
        Assert.Equal(200, s.Get("updaterich.aspx?callid=" & intCallID.ToString).Status)
        ' CallLocked now holds the administrator's ID.
        Assert.Equal(_intAdminID, CInt(CallValue("CallLocked", intCallID)))

        ' A plain GET of unlock_call.aspx for the call releases the lock.
        Dim r = s.Get("unlock_call.aspx?callid=" & intCallID.ToString)
        Assert.True(r.Status = 200, r.Body)
        Assert.Equal(0, CInt(CallValue("CallLocked", intCallID)))
    End Sub

    ' Posts a form with one file as multipart/form-data (the upload pages), with the session's cookies.
    Private Shared Function SendFile(s As BelroLorSession, r As BelroLorSession.Reply, fields As Dictionary(Of String, String), strFileField As String, strFileName As String, bytes As Byte()) As BelroLorSession.Reply
        ' Builds the same multipart layout as Upload in the knowledge tests, but lays the given
        ' fields over the page's hidden ones and returns the whole reply.
        Dim strBoundary = "----rec" & Guid.NewGuid.ToString("N")
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url(r.Page)), Net.HttpWebRequest)
        req.Method = "POST"
        ' Redirects are not followed, so a 302 comes back as the status with its own body.
        req.AllowAutoRedirect = False
        req.CookieContainer = s.Cookies
        req.ContentType = "multipart/form-data; boundary=" & strBoundary
        ' Hidden fields go in first and the given fields after, so a name found in both takes the
        ' value from fields.
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(r.Body, "<input[^>]*type=""hidden""[^>]*>")
            Dim strName = Regex.Match(m.Value, "name=""([^""]*)""").Groups(1).Value
            ' Inputs without a name are skipped. A missing value is posted empty, and values are
            ' HTML-decoded from the markup.
            If strName <> "" Then form(strName) = Net.WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        For Each kv In fields
            form(kv.Key) = kv.Value
        Next
        Using ms As New MemoryStream
            Dim write = Sub(t As String)
                            Dim b = Text.Encoding.UTF8.GetBytes(t)
                            ms.Write(b, 0, b.Length)
                        End Sub
            ' Each form value goes out as its own part, and the file part follows last.
            For Each kv In form
                write("--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & kv.Key & """" & vbCrLf & vbCrLf & kv.Value & vbCrLf)
            Next
            ' The file name is sent as given, directory included; what the page keeps of it is
            ' checked by the callers.
            write("--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & strFileField & """; filename=""" & strFileName & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
            ms.Write(bytes, 0, bytes.Length)
            ' The boundary followed by two dashes ends the body.
            write(vbCrLf & "--" & strBoundary & "--" & vbCrLf)
            Using st = req.GetRequestStream()
                ms.WriteTo(st)
            End Using
        End Using
        Dim resp As Net.HttpWebResponse
        ' An error status throws with the response attached. That response is read like a success,
        ' so the caller can assert on both its status and its body. A failure with no response is
        ' not caught.
        Try
            resp = CType(req.GetResponse(), Net.HttpWebResponse)
        Catch ex As Net.WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, Net.HttpWebResponse)
        End Try
        ' Using disposes the response whichever branch set it.
        Using resp
            Using sr As New StreamReader(resp.GetResponseStream())
                ' Page is copied from the posted reply, so the result can be handed on to Submit
                ' or SendFile like a reply from the session.
                Return New BelroLorSession.Reply With {.Status = CInt(resp.StatusCode), .Body = sr.ReadToEnd(), .Page = r.Page}
            End Using
        End Using
    End Function

    <Fact>
    Public Sub DocumentLibrary_FolderAndUpload_ListedAndStreamed()
        Dim s = SignedIn()
        Dim strFolder = Unique("Manuals")
        ' parentid 0 is the library's top level.
        Dim nf = s.Get("NewFolder.aspx?parentid=0")
        Assert.True(nf.Status = 200, nf.Body)
        Assert.True(Submit(s, nf, New Dictionary(Of String, String) From {{"txtFolderName", strFolder}}).Status = 200)
        ' The folder is found by its unique name among TypeID 1 rows at ParentID 0.
        Dim intFolderID = CInt(BelroLorFixture.Scalar("SELECT DocumentID FROM tbl_Documents WHERE Filename = @p0 AND TypeID = 1 AND ParentID = 0", strFolder))

        ' The upload form is opened inside the new folder, so the post is made with the folder's
        ' ID as parentid.
        Dim up = s.Get("UploadDocument.aspx?parentid=" & intFolderID.ToString)
        Assert.True(up.Status = 200, up.Body)
        Dim bytes = Text.Encoding.ASCII.GetBytes("Printer set-up guide, page 1.")
        ' No extra fields are posted, and the file name is sent with a Windows directory path in
        ' front.
        Dim saved = SendFile(s, up, New Dictionary(Of String, String), "txtFilename", "C:\Users\ann\guide.txt", bytes)
        Assert.True(saved.Status = 200, saved.Body)
        ' The file is found as TypeID 2 under the folder, by the bare name 'guide.txt', so the
        ' stored Filename has lost the directory part.
        Dim intDocID = CInt(BelroLorFixture.Scalar("SELECT DocumentID FROM tbl_Documents WHERE ParentID = @p0 AND TypeID = 2 AND Filename = 'guide.txt'", intFolderID))
        ' The stored length equals the bytes sent, so the file was stored whole.
        Assert.Equal(bytes.Length, CInt(BelroLorFixture.Scalar("SELECT DATALENGTH(FileObject) FROM tbl_Documents WHERE DocumentID = @p0", intDocID)))

        ' The library lists the folder at the top and the file inside it.
        Dim top = s.Get("documentexplorer.aspx?orderbyid=-3")
        Assert.True(top.Status = 200, top.Body)
        ' The folder's unique name appears in the top-level list sorted by orderbyid -3.
        Assert.Contains(strFolder, top.Body)
        ' Posting txtParentID with page 1 opens the folder.
        Dim inside = Submit(s, top, New Dictionary(Of String, String) From {{"txtParentID", intFolderID.ToString}, {"lstPageNum", "1"}})
        Assert.True(inside.Status = 200, inside.Body)
        ' Single quotes in the body are changed to &#39; first, so the command matches however the
        ' page quotes its arguments. The 2 is the row's TypeID.
        Assert.Contains("cmdRecordDblClick(this, &#39;" & intDocID.ToString & "&#39;, &#39;2&#39;)", inside.Body.Replace("'", "&#39;"))
        ' After the postback the page still holds the folder as its parent.
        Assert.Equal(intFolderID.ToString, Field(inside, "txtParentID"))

        Dim doc = s.Get("GetDocument.aspx?documentid=" & intDocID.ToString)
        Assert.Equal(200, doc.Status)
        ' The document's stored text comes back as the body, compared as a string.
        Assert.Equal("Printer set-up guide, page 1.", doc.Body)

        ' Deleted from the folder's list (the right-click menu's Delete, offered to a library manager).
        Dim menu = s.Get("document_context.aspx")
        ' Menu item 2 calls cmdContextMenu(2). The test then makes the post that this item leads
        ' to.
        Assert.Matches("<div id=""CM_item_2""[^>]*onclick=""parent.cmdContextMenu\(2\);""", menu.Body)
        ' txtDocumentID posted on the folder's list deletes the document row.
        Dim del = Submit(s, inside, New Dictionary(Of String, String) From {{"txtDocumentID", intDocID.ToString}})
        Assert.True(del.Status = 200, del.Body)
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Documents WHERE DocumentID = @p0", intDocID)))
    End Sub

    <Fact>
    Public Sub ImageLibrary_FolderOpened_ImageSizedAndDeleted()
        Dim s = SignedIn()
        ' A folder at the top level and a 40 x 20 PNG inside it, as the library stores them.
        Dim intLevelID = New Random().Next(100000, 999999)
        ' The folder's title and the image's name are unique, so the lookups below find these rows
        ' alone.
        Dim strFolder = Unique("Logos")
        Dim strImage = Unique("banner") & ".png"
        Dim png As Byte()
        ' A new 40 by 20 Bitmap saved as PNG gives the bytes stored. The size matters for the
        ' thumbnail and preview checks below.
        Using bmp As New Drawing.Bitmap(40, 20), ms As New MemoryStream
            bmp.Save(ms, Drawing.Imaging.ImageFormat.Png)
            png = ms.ToArray()
        End Using
        ' The folder row has TypeID 0, its own random LevelID, and LinkedID 0 at the top level.
        BelroLorFixture.Scalar("INSERT INTO tbl_Images (TypeID, LevelID, LinkedID, Title, Publish, DateEntered, LastUpdated) VALUES (0, @p0, 0, @p1, 1, GETDATE(), GETDATE())", intLevelID, strFolder)
        ' The image row has TypeID 1 and LevelID 0, with LinkedID set to the folder's LevelID, and
        ' stores its name, byte length, 40 by 20 size and the PNG bytes.
        BelroLorFixture.Scalar("INSERT INTO tbl_Images (TypeID, LevelID, LinkedID, Title, ImageName, ImageSize, ImageWidth, ImageHeight, ImageFile, Publish, DateEntered, LastUpdated) VALUES (1, 0, @p0, @p1, @p1, @p2, 40, 20, @p3, 1, GETDATE(), GETDATE())", intLevelID, strImage, png.Length, png)
        Dim intImageID = CInt(BelroLorFixture.Scalar("SELECT ImageID FROM tbl_Images WHERE ImageName = @p0", strImage))

        Dim top = s.Get("imagelisting.aspx?vmode=1")
        Assert.True(top.Status = 200, top.Body)
        ' The folder's entry passes its LevelID, 0 and its title, with the title's quotes as
        ' &quot;.
        Assert.Contains("CmdChangeFolder(" & intLevelID.ToString & ", 0, &quot;" & strFolder & "&quot;)", top.Body)
        ' Opening the folder (a double-click) lists its image.
        Dim inside = Submit(s, top, New Dictionary(Of String, String) From {{"hdnLevelID", intLevelID.ToString}, {"hdnPrevList", ",\"}, {"hdnLinkList", ",0"}})
        ' The folder's listing must open (200) after the posted level change.
        Assert.True(inside.Status = 200, inside.Body)
        ' The image's entry passes 1 as its TypeID, its ImageID and its name.
        Assert.Contains("cmdSelectedImage(this, 1, " & intImageID.ToString & ", &quot;" & strImage & "&quot;)", inside.Body)

        ' The list's thumbnail: the picture scaled down to the asked width.
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url("getimagestream.aspx?ImageID=" & intImageID.ToString & "&iWidth=20")), Net.HttpWebRequest)
        ' A raw request is used so the reply's content type and bytes can be read. An error status
        ' throws here.
        req.CookieContainer = s.Cookies
        Using resp = CType(req.GetResponse(), Net.HttpWebResponse), ms As New MemoryStream
            ' The scaled picture is still sent as a PNG.
            Assert.Equal("image/png", resp.ContentType)
            resp.GetResponseStream().CopyTo(ms)
            ' CopyTo leaves the position at the end, and Bitmap reads from the current position,
            ' so it is reset to 0 first.
            ms.Position = 0
            Using thumb As New Drawing.Bitmap(ms)
                ' At iWidth 20 the 40 by 20 picture keeps its 2:1 ratio, so the height is 20 × 20
                ' / 40 = 10.
                Assert.Equal(20, thumb.Width)
                Assert.Equal(10, thumb.Height)
            End Using
        End Using

        ' The preview reads the picture; Resize keeps the size it is inserted at.
        Dim pv = s.Get("ImagePreview.aspx?ImageID=" & intImageID.ToString)
        ' The preview opens and shows the image's name.
        Assert.True(pv.Status = 200, pv.Body)
        Assert.Contains(strImage, pv.Body)
        ' txtOWidth holds the stored width, 40.
        Assert.Equal("40", Field(pv, "txtOWidth"))
        ' With no size stored, the preview still reads the picture.
        BelroLorFixture.Scalar("UPDATE tbl_Images SET ImageSize = NULL WHERE ImageID = @p0", intImageID)
        ' Fetched after ImageSize was set to NULL, the preview must still answer 200.
        Dim pvNoSize = s.Get("ImagePreview.aspx?ImageID=" & intImageID.ToString)
        Assert.True(pvNoSize.Status = 200, pvNoSize.Body)
        ' pv, the page read before ImageSize was cleared, is posted with 30 by 15, the same 2:1
        ' ratio.
        Dim resized = Submit(s, pv, New Dictionary(Of String, String) From {{"txtWidth", "30"}, {"txtHeight", "15"}})
        Assert.True(resized.Status = 200, resized.Body)
        ' LastWidth is read back as text and must be "30".
        Assert.Equal("30", CStr(BelroLorFixture.Scalar("SELECT LastWidth FROM tbl_Images WHERE ImageID = @p0", intImageID)))

        ' Deleted with the Delete key.
        Dim del = Submit(s, inside, New Dictionary(Of String, String) From {{"hdnDelete", "1"}, {"hdnImageID", intImageID.ToString}})
        Assert.True(del.Status = 200, del.Body)
        ' The image row is gone after the delete posted from the folder's listing.
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Images WHERE ImageID = @p0", intImageID)))
        ' A folder holding a picture and a folder with a picture of its own is deleted with them; each is linked
        ' (LinkedID) to its folder's LevelID, as the listing reads them.
        Dim intFolderID = CInt(BelroLorFixture.Scalar("SELECT ImageID FROM tbl_Images WHERE LevelID = @p0 AND TypeID = 0", intLevelID))
        ' LevelIDs here run from 100000 to 999999, so adding 1000000 gives 1100000 to 1999999,
        ' which cannot equal the outer folder's level.
        Dim intSubLevelID = intLevelID + 1000000
        ' The sub-folder's LinkedID is the outer folder's LevelID, which places it inside that
        ' folder.
        BelroLorFixture.Scalar("INSERT INTO tbl_Images (TypeID, LevelID, LinkedID, Title, Publish, DateEntered, LastUpdated) VALUES (0, @p0, @p1, @p2, 1, GETDATE(), GETDATE())", intSubLevelID, intLevelID, strFolder)
        ' One picture goes in the outer folder and one in the sub-folder, each linked to its
        ' folder's LevelID.
        For Each intLinkedID In {intLevelID, intSubLevelID}
            BelroLorFixture.Scalar("INSERT INTO tbl_Images (TypeID, LevelID, LinkedID, Title, ImageName, Publish, DateEntered, LastUpdated) VALUES (1, 0, @p0, @p1, @p1, 1, GETDATE(), GETDATE())", intLinkedID, strImage)
        Next
        ' The delete is posted from the top listing with the outer folder's ImageID.
        Assert.True(Submit(s, top, New Dictionary(Of String, String) From {{"hdnDelete", "1"}, {"hdnImageID", intFolderID.ToString}}).Status = 200)
        ' The folder row and all rows linked to either level must be gone: the sub-folder, which
        ' is linked to intLevelID, and both pictures.
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Images WHERE ImageID = @p0 OR LinkedID IN (@p1, @p2)", intFolderID, intLevelID, intSubLevelID)))
    End Sub

    <Fact>
    Public Sub ImageLibrary_JpegAndPngLinks_ListTheirPictures()
        Dim s = SignedIn()
        ' A JPEG and a PNG in a folder of their own, with the content types the library keeps.
        Dim intLevelID = New Random().Next(100000, 999999)
        ' Both names are unique, so each listing can be checked for the absence of the other.
        Dim strJpeg = Unique("photo") & ".jpg", strPng = Unique("logo") & ".png"
        ' Each pair is an image name and the content type stored with it.
        For Each pic In {({strJpeg, "image/jpeg"}), ({strPng, "image/png"})}
            ' Both rows are linked to the same random level, each with a size of 2048 and 40 by
            ' 20.
            BelroLorFixture.Scalar("INSERT INTO tbl_Images (TypeID, LevelID, LinkedID, Title, ImageName, ContentType, ImageSize, ImageWidth, ImageHeight, Publish, DateEntered, LastUpdated) VALUES (1, 0, @p0, @p1, @p1, @p2, 2048, 40, 20, 1, GETDATE(), GETDATE())", intLevelID, pic(0), pic(1))
        Next
        Dim top = s.Get("imagelisting.aspx")
        Assert.True(top.Status = 200, top.Body)
        ' The JPEG link (CmdType(1)) lists the JPEG, the PNG link (CmdType(3)) the PNG.
        Dim jpeg = Submit(s, top, New Dictionary(Of String, String) From {{"hdnLevelID", intLevelID.ToString}, {"hdnTypeID", "1"}})
        ' hdnTypeID 1 lists the JPEG and leaves out the PNG.
        Assert.True(jpeg.Status = 200, jpeg.Body)
        Assert.Contains(strJpeg, jpeg.Body)
        Assert.DoesNotContain(strPng, jpeg.Body)
        ' hdnTypeID 3 lists the PNG and leaves out the JPEG.
        Dim png = Submit(s, top, New Dictionary(Of String, String) From {{"hdnLevelID", intLevelID.ToString}, {"hdnTypeID", "3"}})
        Assert.True(png.Status = 200, png.Body)
        Assert.Contains(strPng, png.Body)
        Assert.DoesNotContain(strJpeg, png.Body)
        ' Removes both picture rows by their shared level.
        BelroLorFixture.Scalar("DELETE FROM tbl_Images WHERE LinkedID = @p0", intLevelID)
    End Sub

    <Fact>
    Public Sub RecordLinks_AddAndRemove_BothDirections()
        Dim s = SignedIn()
        Dim intCallA = LogCall(s, Unique("Link A"), _intAdminID)
        Dim intCallB = LogCall(s, Unique("Link B"), _intAdminID)
        ' A link is stored as a pair of rows, one in each direction. The query counts both
        ' directions between two calls, record type 1 on both ends.
        Dim strCount = "SELECT COUNT(*) FROM tbl_RecordLinks WHERE (RecordID = @p0 AND RecordLinkID = @p1 OR RecordID = @p1 AND RecordLinkID = @p0) AND RecordTypeID = 1 AND RecordLinkTypeID = 1"

        Dim r = s.Get("RecordLinks.aspx?recordtypeid=1&recordid=" & intCallA.ToString)
        Assert.True(r.Status = 200, r.Body)
        ' Record type 1 and B's number, posted with btnAdd, link A to B.
        Dim added = Submit(s, r, New Dictionary(Of String, String) From {{"lstRecordType", "1"}, {"txtRecordNumber", intCallB.ToString}, {"btnAdd", "Add"}})
        Assert.True(added.Status = 200, added.Body)
        ' Adding from A creates both rows, hence 2.
        Assert.Equal(2, CInt(BelroLorFixture.Scalar(strCount, intCallA, intCallB)))

        ' The other call lists the link back; its Remove button unlinks both ways.
        Dim other = s.Get("RecordLinks.aspx?recordtypeid=1&recordid=" & intCallB.ToString)
        ' B's page lists A with record type 1.
        Assert.Contains("cmdRecordDblClick(this, " & intCallA.ToString & ", 1);", other.Body)
        ' The Remove button's name is read from B's page, since the test does not know it in
        ' advance. Regex.Match takes the first Remove, and B has just the one link.
        Dim strButton = Regex.Match(other.Body, "<input type=""submit"" name=""([^""]+)"" value=""Remove""").Groups(1).Value
        Assert.NotEqual("", strButton)
        ' Posting the button's name with its value removes the link.
        Dim removed = Submit(s, other, New Dictionary(Of String, String) From {{strButton, "Remove"}})
        Assert.True(removed.Status = 200, removed.Body)
        ' Both rows are gone, not just the row B lists.
        Assert.Equal(0, CInt(BelroLorFixture.Scalar(strCount, intCallA, intCallB)))

        ' A number that is no call is not linked.
        Dim intMissing = CInt(BelroLorFixture.Scalar("SELECT MAX(CallID) + 1000 FROM tbl_Calls"))
        ' MAX(CallID) + 1000 is above every call ID existing at that moment, so no call has that
        ' number.
        Assert.Equal(200, Submit(s, s.Get("RecordLinks.aspx?recordtypeid=1&recordid=" & intCallA.ToString), New Dictionary(Of String, String) From {{"lstRecordType", "1"}, {"txtRecordNumber", intMissing.ToString}, {"btnAdd", "Add"}}).Status)
        ' No row may link A to the missing number.
        Assert.Equal(0, CInt(BelroLorFixture.Scalar(strCount, intCallA, intMissing)))
    End Sub

    ''' <summary>
    ''' Runs once for problems and once for change requests. The table and the column stem build
    ''' each column name, for example ProblemID, ProblemPID, ProblemStatusID and ProblemLocked.
    ''' </summary>
    <Theory>
    <InlineData("tbl_Problems", "Problem", "problem_dependencies.aspx?problemid=", "hdnBreakLinkProblemID")>
    <InlineData("tbl_ChangeRequests", "ChangeRequest", "changerequest_dependencies.aspx?changerequestid=", "hdnBreakLinkChangeRequestID")>
    Public Sub Dependencies_ProblemOrChangeRequest_ChildLinkBroken(strTable As String, strName As String, strPage As String, strField As String)
        Dim s = SignedIn()
        ' A parent and a child record of queue 1 (their pages need a licensed module to log them).
        Dim intParent = New Random().Next(700000000, 800000000)
        ' The child's ID is the parent's plus 1, so both rows are known for the cleanup.
        Dim intChild = intParent + 1
        ' Rows are inserted with their IDs given, status 1, queue 1, group 1, a due date one day
        ' after entry, and no lock.
        Dim strInsert = "INSERT INTO " & strTable & " (" & strName & "ID, " & strName & "PID, " & strName & "StatusID, QueueID, GroupID, UserID, Subject, DateEntered, DueDate, " & strName & "Locked) VALUES (@p0, @p1, 1, 1, 1, @p2, @p3, GETDATE(), GETDATE() + 1, 0)"
        ' The parent's PID is 0; the child's PID is the parent's ID.
        BelroLorFixture.Scalar(strInsert, intParent, 0, _intAdminID, Unique("Parent"))
        BelroLorFixture.Scalar(strInsert, intChild, intParent, _intAdminID, Unique("Child"))
        ' The Finally removes both rows whatever the asserts did.
        Try
            Dim chart = s.Get(strPage & intParent.ToString)
            Assert.True(chart.Status = 200, chart.Body)
            Assert.Contains("cmdBreakLink('" & intChild.ToString & "')", chart.Body)
            ' strField is the hidden field that the chart's break-link posts.
            Dim broken = Submit(s, chart, New Dictionary(Of String, String) From {{strField, intChild.ToString}})
            Assert.True(broken.Status = 200, broken.Body)
            ' The child's PID is back to 0.
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT " & strName & "PID FROM " & strTable & " WHERE " & strName & "ID = @p0", intChild)))
        Finally
            BelroLorFixture.Scalar("DELETE FROM " & strTable & " WHERE " & strName & "ID IN (@p0, @p1)", intParent, intChild)
        End Try
    End Sub

    ' Parent links that loop (A under B, B under A) and a second child C of A: the chart of A still shows C.
    <Fact>
    Public Sub Dependencies_Problem_ChildAfterOneAlreadyShownStillShown()
        Dim s = SignedIn()
        ' B and C take A + 1 and A + 2, so the cleanup removes all three by range.
        Dim intA = New Random().Next(700000000, 800000000)
        Dim strInsert = "INSERT INTO tbl_Problems (ProblemID, ProblemPID, ProblemStatusID, QueueID, GroupID, UserID, Subject, DateEntered, DueDate, ProblemLocked) VALUES (@p0, @p1, 1, 1, 1, @p2, @p3, GETDATE(), GETDATE() + 1, 0)"
        ' B goes in first with A as its parent, then A with B as its parent, which closes the
        ' loop.
        BelroLorFixture.Scalar(strInsert, intA + 1, intA, _intAdminID, Unique("B"))
        BelroLorFixture.Scalar(strInsert, intA, intA + 1, _intAdminID, Unique("A"))
        ' C is a second child of A.
        BelroLorFixture.Scalar(strInsert, intA + 2, intA, _intAdminID, Unique("C"))
        Try
            Dim chart = s.Get("problem_dependencies.aspx?problemid=" & intA.ToString)
            Assert.True(chart.Status = 200, chart.Body)
            ' C must appear on A's chart even though the chart also meets B, whose own child is A
            ' again.
            Assert.Contains("cmdBreakLink('" & (intA + 2).ToString & "')", chart.Body)
        Finally
            ' BETWEEN removes A, B and C.
            BelroLorFixture.Scalar("DELETE FROM tbl_Problems WHERE ProblemID BETWEEN @p0 AND @p1", intA, intA + 2)
        End Try
    End Sub

    <Fact>
    Public Sub LockedRecord_UnlockButton_ApiReleasesLock()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, Unique("Locked"), _intAdminID)
        ' Opening the update form locks the call to the administrator.
        Assert.Equal(200, s.Get("updaterich.aspx?callid=" & intCallID.ToString).Status)
        Assert.Equal(_intAdminID, CInt(CallValue("CallLocked", intCallID)))

        ' The lockedby name is taken from the query string.
        Dim r = s.Get("locked_record.aspx?recordtypeid=1&recordid=" & intCallID.ToString & "&lockedby=System%20Administrator")
        Assert.True(r.Status = 200, r.Body)
        ' The page shows that name in bold, exactly as passed.
        Assert.Contains("locked by <b>System Administrator</b>", r.Body)
        Assert.Contains("id=""btnUnlock""", r.Body)
        ' The Unlock button's post, with the token the page gives its script.
        Dim strToken = Regex.Match(r.Body, "var gToken = ""([^""]*)"";").Groups(1).Value
        ' gToken is read from the page's script and must not be empty.
        Assert.NotEqual("", strToken)
        ' The token goes into the URL path, escaped; the record type and ID go as form fields.
        Dim reply = s.Send("api/System/UnlockRecord/" & Uri.EscapeDataString(strToken), New Dictionary(Of String, String) From {{"RecordTypeID", "1"}, {"RecordID", intCallID.ToString}})
        Assert.True(reply.Status = 200, reply.Body)
        Assert.Contains("Unlock Success!", reply.Body)
        ' The API call releases the lock.
        Assert.Equal(0, CInt(CallValue("CallLocked", intCallID)))
    End Sub

    <Fact>
    Public Sub UnlockRecords_SingleCallByNumber_Released()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, Unique("Admin unlock"), _intAdminID)
        Assert.Equal(200, s.Get("updaterich.aspx?callid=" & intCallID.ToString).Status)
        Assert.Equal(_intAdminID, CInt(CallValue("CallLocked", intCallID)))

        Dim r = s.Get("unlock_records.aspx")
        Assert.True(r.Status = 200, r.Body)
        ' An administrator may also unlock every locked record.
        Assert.Contains("<option value=""4"">All Locked Records</option>", r.Body)
        ' lstRecordType 1 and lstUnlockRecordType 1 with the call's number release that single
        ' call.
        Dim done = Submit(s, r, New Dictionary(Of String, String) From {{"lstRecordType", "1"}, {"lstUnlockRecordType", "1"}, {"txtRecordNumber", intCallID.ToString}})
        Assert.True(done.Status = 200, done.Body)
        ' The lock set by the update form is released.
        Assert.Equal(0, CInt(CallValue("CallLocked", intCallID)))
    End Sub

    <Fact>
    Public Sub RecordsKnown_SameCategory_FoundAndLinked()
        Dim s = SignedIn()
        ' A category of queue 1 and two calls filed under it.
        Dim strKey = Unique("Known")
        ' A new primary key with unique text; its ID is read back by that text.
        BelroLorFixture.Scalar("INSERT INTO tbl_PrimaryKeys (PrimaryKey) VALUES (@p0)", strKey)
        Dim intKey = CInt(BelroLorFixture.Scalar("SELECT PrimaryKeyID FROM tbl_PrimaryKeys WHERE PrimaryKey = @p0", strKey))
        ' The queue key set has queue 1 and just the primary key, with secondary and tertiary 0.
        BelroLorFixture.Scalar("INSERT INTO tbl_QueueKeySets (QueueID, PrimaryKeyID, SecondaryKeyID, TertiaryKeyID) VALUES (1, @p0, 0, 0)", intKey)
        Try
            Dim intCallA = LogCall(s, Unique("Known A"), _intAdminID)
            Dim intCallB = LogCall(s, Unique("Known B"), _intAdminID)
            ' Key1 is set directly in the table for both calls.
            BelroLorFixture.Scalar("UPDATE tbl_Calls SET Key1 = @p0 WHERE CallID IN (@p1, @p2)", intKey, intCallA, intCallB)

            ' The page is opened with A as the source, queue 1 and key1, and lists other calls in
            ' that category.
            Dim r = s.Get("RecordsKnown.aspx?sourcerecordtypeid=1&sourcerecordid=" & intCallA.ToString & "&queueid=1&key1=" & intKey.ToString)
            Assert.True(r.Status = 200, r.Body)
            ' B's Link button is found by its data-recordid, since its name is not known in
            ' advance.
            Dim strButton = Regex.Match(r.Body, "<input type=""submit"" name=""([^""]+)""[^>]*data-recordid=""" & intCallB.ToString & """").Groups(1).Value
            Assert.True(strButton <> "", r.Body)
            ' The button's name is posted with the value Link.
            Dim linked = Submit(s, r, New Dictionary(Of String, String) From {{strButton, "Link"}})
            Assert.True(linked.Status = 200, linked.Body)
            ' Two rows, one for each direction, like a link added on RecordLinks.aspx.
            Assert.Equal(2, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_RecordLinks WHERE (RecordID = @p0 AND RecordLinkID = @p1 OR RecordID = @p1 AND RecordLinkID = @p0) AND RecordTypeID = 1 AND RecordLinkTypeID = 1", intCallA, intCallB)))
        Finally
            ' The key set is removed before its key. The calls and their links stay.
            BelroLorFixture.Scalar("DELETE FROM tbl_QueueKeySets WHERE PrimaryKeyID = @p0", intKey)
            BelroLorFixture.Scalar("DELETE FROM tbl_PrimaryKeys WHERE PrimaryKeyID = @p0", intKey)
        End Try
    End Sub

    <Fact>
    Public Sub LiteReassign_UserAndPriority_SavedWithAudit()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, Unique("Lite reassign"), _intAdminID)

        ' The lite form is opened on a call assigned to the administrator.
        Dim r = s.Get("manage_call_lite10.aspx?callid=" & intCallID.ToString)
        Assert.True(r.Status = 200, r.Body)
        ' hdnUserID holds the call's user when the form opens.
        Assert.Equal(_intAdminID.ToString, Field(r, "hdnUserID"))
        ' Save copies the lists' choices into the hidden fields.
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {{"hdnUserID", "0"}, {"hdnPriorityID", "4"}})
        Assert.True(saved.Status = 200, saved.Body)
        ' User 0 and priority 4 are taken from the hidden fields.
        Assert.Equal(0, CInt(CallValue("UserID", intCallID)))
        Assert.Equal(4, CInt(CallValue("PriorityID", intCallID)))
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 10", intCallID)))
        ' One audit row for ActionID 10 and one for ActionID 3.
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 3", intCallID)))
    End Sub

    ' The lite reassign form opens on the call's categories: the first and second are chosen in their lists.
    <Fact>
    Public Sub LiteReassign_CallsCategories_ChosenAsItOpens()
        Dim s = SignedIn()
        Dim strKey = Unique("Lite floor")
        ' The same unique text serves as both the primary and the secondary key, and each is read
        ' back by it.
        BelroLorFixture.Scalar("INSERT INTO tbl_PrimaryKeys (PrimaryKey) VALUES (@p0)", strKey)
        BelroLorFixture.Scalar("INSERT INTO tbl_SecondaryKeys (SecondaryKey) VALUES (@p0)", strKey)
        Dim intKey1 = CInt(BelroLorFixture.Scalar("SELECT PrimaryKeyID FROM tbl_PrimaryKeys WHERE PrimaryKey = @p0", strKey))
        Dim intKey2 = CInt(BelroLorFixture.Scalar("SELECT SecondaryKeyID FROM tbl_SecondaryKeys WHERE SecondaryKey = @p0", strKey))
        ' Queue 1's key set holds both keys, with tertiary 0.
        BelroLorFixture.Scalar("INSERT INTO tbl_QueueKeySets (QueueID, PrimaryKeyID, SecondaryKeyID, TertiaryKeyID) VALUES (1, @p0, @p1, 0)", intKey1, intKey2)
        Try
            Dim intCallID = LogCall(s, Unique("Lite keys"), _intAdminID)
            ' The call's Key1 and Key2 are set in the table after it is logged.
            BelroLorFixture.Scalar("UPDATE tbl_Calls SET Key1 = @p0, Key2 = @p1 WHERE CallID = @p2", intKey1, intKey2, intCallID)
            Dim r = Ok(s.Get("manage_call_lite10.aspx?callid=" & intCallID.ToString))
            ' Pairs each list's name with the key expected to be chosen in it.
            For Each kv In {Tuple.Create("lstKey1", intKey1), Tuple.Create("lstKey2", intKey2)}
                ' (?s) lets .*? run across lines, and the lazy match stops at the first </select>
                ' after the named select, so only that list's options are checked.
                Dim strList = Regex.Match(r.Body, "(?s)<select[^>]*name=""" & kv.Item1 & """.*?</select>").Value
                Assert.Matches("<option selected=""selected"" value=""" & kv.Item2.ToString & """>", strList)
            Next
        Finally
            ' Cleanup removes the key set and both keys; the call stays.
            BelroLorFixture.Scalar("DELETE FROM tbl_QueueKeySets WHERE PrimaryKeyID = @p0", intKey1)
            BelroLorFixture.Scalar("DELETE FROM tbl_PrimaryKeys WHERE PrimaryKeyID = @p0", intKey1)
            BelroLorFixture.Scalar("DELETE FROM tbl_SecondaryKeys WHERE SecondaryKeyID = @p0", intKey2)
        End Try
    End Sub

    <Fact>
    Public Sub UnlockCrmRecord_LockedContact_ListedAndReleased()
        Dim s = SignedIn()
        ' A contact held by another user.
        Dim gContact = Guid.NewGuid
        Dim strLast = Unique("Locked")
        ' The contact is inserted directly with RecordLockedBy set to a non-zero user ID.
        BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContact (ContactID, FirstName, LastName, RecordLockedBy) VALUES (@p0, 'Eva', @p1, 999999)", gContact, strLast)
        Try
            Dim list = s.Get("unlock_crm_record.aspx")
            Assert.True(list.Status = 200, list.Body)
            Assert.Contains("Eva " & strLast, list.Body)
            ' The body is HTML-decoded first so the quotes match, and (?i) lets the GUID match in
            ' either case; Guid.ToString gives lower case.
            Assert.Matches("(?i)CmdUnlockRecord\('2', '" & gContact.ToString & "'\)", Net.WebUtility.HtmlDecode(list.Body))
            ' Its lock icon: the administrator may release it.
            Dim r = s.Get("unlock_crm_record.aspx?ParentTypeID=2&ParentID=" & gContact.ToString)
            Assert.True(r.Status = 200, r.Body)
            ' A GET with ParentTypeID 2 and the contact's ID sets RecordLockedBy to 0.
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT RecordLockedBy FROM tbl_VCRMContact WHERE ContactID = @p0", gContact)))
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContact WHERE ContactID = @p0", gContact)
        End Try
    End Sub

    <Fact>
    Public Sub UnlockRecords_AllCrmUnlocked_LaterLockListed()
        Dim s = SignedIn()
        ' Unlock all CRM records leaves none to list.
        Dim r = Submit(s, s.Get("unlock_records.aspx"), New Dictionary(Of String, String) From {{"hdnUnlockAllCRM", "-1"}})
        ' hdnUnlockAllCRM -1 requests the release of all CRM locks.
        Assert.True(r.Status = 200, r.Body)
        ' A contact locked afterwards is listed on the next postback.
        Dim gContact = Guid.NewGuid
        Dim strLast = Unique("Relocked")
        ' The contact is inserted after that page was rendered.
        BelroLorFixture.Scalar("INSERT INTO tbl_VCRMContact (ContactID, FirstName, LastName, RecordLockedBy) VALUES (@p0, 'Eva', @p1, 999999)", gContact, strLast)
        Try
            ' r is posted again with no fields. The new contact must appear, so the list is
            ' rebuilt on the postback rather than kept from the last render.
            Dim again = Submit(s, r, New Dictionary(Of String, String))
            Assert.True(again.Status = 200, again.Body)
            Assert.Contains("Eva " & strLast, again.Body)
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_VCRMContact WHERE ContactID = @p0", gContact)
        End Try
    End Sub

    ''' <summary>
    ''' Type 4 goes with tbl_Problems and audit action 102, type 8 with tbl_ChangeRequests and
    ''' action 208. The audit table's name is tbl_, then the stem, then Audit.
    ''' </summary>
    <Theory>
    <InlineData(4, "tbl_Problems", "Problem", 102)>
    <InlineData(8, "tbl_ChangeRequests", "ChangeRequest", 208)>
    Public Sub Reassign_ProblemOrChangeRequest_UserChangedWithAudit(intTypeID As Integer, strTable As String, strName As String, intActionID As Integer)
        Dim s = SignedIn()
        Dim intID = New Random().Next(800000000, 900000000)
        ' The row is assigned to the administrator with no lock.
        BelroLorFixture.Scalar("INSERT INTO " & strTable & " (" & strName & "ID, " & strName & "PID, " & strName & "StatusID, QueueID, GroupID, UserID, Subject, DateEntered, DueDate, " & strName & "Locked) VALUES (@p0, 0, 1, 1, 1, @p1, @p2, GETDATE(), GETDATE() + 1, 0)", intID, _intAdminID, Unique("Reassign"))
        Try
            Dim r = s.Get("reassign_rich.aspx?recordtypeid=" & intTypeID.ToString & "&recordid=" & intID.ToString)
            Assert.True(r.Status = 200, r.Body)
            ' Opening the form locks the record to the administrator.
            Assert.Equal(_intAdminID, CInt(BelroLorFixture.Scalar("SELECT " & strName & "Locked FROM " & strTable & " WHERE " & strName & "ID = @p0", intID)))
            Dim saved = Submit(s, r, New Dictionary(Of String, String) From {{"lstUser", "0"}, {"txtComments", "Unassigned."}})
            Assert.True(saved.Status = 200, saved.Body)
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT UserID FROM " & strTable & " WHERE " & strName & "ID = @p0", intID)))
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT " & strName & "Locked FROM " & strTable & " WHERE " & strName & "ID = @p0", intID)))
            ' Exactly one audit row with the given action.
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_" & strName & "Audit WHERE " & strName & "ID = @p0 AND ActionID = @p1", intID, intActionID)))
        Finally
            ' Audit rows are deleted before the record itself.
            BelroLorFixture.Scalar("DELETE FROM tbl_" & strName & "Audit WHERE " & strName & "ID = @p0", intID)
            BelroLorFixture.Scalar("DELETE FROM " & strTable & " WHERE " & strName & "ID = @p0", intID)
        End Try
    End Sub

    <Fact>
    Public Sub DocumentLibrary_RecordMode_FileAddedToPendingAttachments()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, Unique("Library file"), _intAdminID)
        ' Unique puts a space before its suffix. The space is replaced with an underscore so the
        ' file name has none, and .txt is appended.
        Dim strFile = Unique("policy").Replace(" ", "_") & ".txt"
        ' The file is uploaded at the top level, parentid 0.
        Dim up = s.Get("UploadDocument.aspx?parentid=0")
        Assert.True(SendFile(s, up, New Dictionary(Of String, String), "txtFilename", strFile, Text.Encoding.ASCII.GetBytes("Acceptable use policy.")).Status = 200)
        ' The document is found by its unique file name.
        Dim intDocID = CInt(BelroLorFixture.Scalar("SELECT DocumentID FROM tbl_Documents WHERE Filename = @p0", strFile))
        Try
            ' Opened from an update form: the library offers "Add" on files, which copies one to the update's pending files.
            Dim strGuid = Guid.NewGuid.ToString
            ' pagemode=1 with the record type, the call's ID and a new update GUID opens the
            ' library for that one update.
            Dim lib1 = s.Get("documentexplorer.aspx?pagemode=1&recordtypeid=1&recordid=" & intCallID.ToString & "&updateguid=" & strGuid & "&orderbyid=-3")
            Assert.True(lib1.Status = 200, lib1.Body)
            ' The body is decoded so the quoted arguments match as plain text.
            Assert.Contains("cmdAddFromLibrary('" & intDocID.ToString & "', '2');", Net.WebUtility.HtmlDecode(lib1.Body))
            ' txtAddDocumentID names the file to copy.
            Dim added = Submit(s, lib1, New Dictionary(Of String, String) From {{"txtAddDocumentID", intDocID.ToString}})
            Assert.True(added.Status = 200, added.Body)
            ' Exactly one row in tbl_CallAuditAttach for that call, that GUID and that file name.
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_CallAuditAttach WHERE CallID = @p0 AND UpdateGUID = @p1 AND FileName = @p2", intCallID, strGuid, strFile)))
        Finally
            ' Removes the library document; the pending attachment row stays.
            BelroLorFixture.Scalar("DELETE FROM tbl_Documents WHERE DocumentID = @p0", intDocID)
        End Try
    End Sub

    <Fact>
    Public Sub UnlockChangeRequest_AdministratorReleasesAnotherUsersLock()
        Dim s = SignedIn()
        Dim intID = New Random().Next(900000000, 990000000)
        ' The row is inserted already locked, with a non-zero ChangeRequestLocked.
        BelroLorFixture.Scalar("INSERT INTO tbl_ChangeRequests (ChangeRequestID, ChangeRequestPID, ChangeRequestStatusID, QueueID, GroupID, UserID, Subject, DateEntered, ChangeRequestLocked) VALUES (@p0, 0, 1, 1, 1, @p1, @p2, GETDATE(), 999999)", intID, _intAdminID, Unique("Unlock CR"))
        Try
            ' A GET of the unlock page for the ID releases the lock.
            Dim r = s.Get("unlock_changerequest.aspx?changerequestid=" & intID.ToString)
            Assert.True(r.Status = 200, r.Body)
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT ChangeRequestLocked FROM tbl_ChangeRequests WHERE ChangeRequestID = @p0", intID)))
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_ChangeRequests WHERE ChangeRequestID = @p0", intID)
        End Try
    End Sub
End Class
