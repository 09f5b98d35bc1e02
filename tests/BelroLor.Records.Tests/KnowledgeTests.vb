' 009's knowledge base (module 8), hot news and announcement pages over HTTP. The database has no licence
' key: the pages that check module 8 send the user to LicenseRestriction.aspx, which shows they compile; the module's
' own pages and services past that gate (attachments, key sets, an article's links, the article service) are
' tested through those.
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class RecordsTests

    ''' <summary>
    ''' Checks that a page stops at the licence check. The first reply must be a 302 whose Location
    ''' points at LicenseRestriction.aspx, and the page that Follow returns for it must name the
    ''' module in its "not included" message. The status and body go into the failure message, so a
    ''' page that answers 200 or 500 shows what it sent.
    ''' </summary>
    Private Shared Sub AssertGate(s As BelroLorSession, strPage As String, strModule As String)
        Dim r = s.Get(strPage)
        Assert.True(r.Status = 302 AndAlso r.Location.Contains("LicenseRestriction.aspx"), strPage & ": " & r.Status & " " & r.Body)
        Assert.Contains("The " & strModule & " module is not included", s.Follow(r).Body)
    End Sub

    ' An article as manage_article.aspx saves it past its gate.
    Private Shared Function SaveArticle(strTitle As String) As Integer
        ' The article is saved with the KnowledgeBase class directly against the database, because
        ' manage_article.aspx stops at the licence page. The global settings are loaded first so
        ' that the article gets the configured prefix.
        Dim oSettings As New GlobalSettings With {.ConnectionString = BelroLorFixture.ConnectionString}
        oSettings.LoadGlobalSettings()
        ' Sets only the fields the tests read back: the title, two sections with the first
        ' published, and queue 1, which is the queue the module's pages are opened on here.
        Dim oKB As New KnowledgeBase With {.ConnectionString = BelroLorFixture.ConnectionString, .ArticlePrefix = oSettings.KBArticlePrefix,
            .ArticleTitle = strTitle, .Section1 = "The " & strTitle & " symptom.", .Section2 = "The fix.", .PublishSection1 = True, .QueueID = 1}
        ' SetKnowledgeBaseArticle must return True. ArticleID is read only after the save, which
        ' is the step that gives the article its ID.
        Assert.True(oKB.SetKnowledgeBaseArticle())
        Return oKB.ArticleID
    End Function

    ' Posts a page's form (its hidden fields) as multipart/form-data with one file, as the browser's upload does.
    Private Shared Function Upload(s As BelroLorSession, r As BelroLorSession.Reply, strField As String, strFileName As String, bytData As Byte()) As Integer
        ' A fresh GUID in the boundary keeps the boundary out of the field values and the file
        ' bytes, where it would split the body at the wrong place.
        Dim strBoundary = "----h" & Guid.NewGuid.ToString("N")
        Dim req = CType(WebRequest.Create(BelroLorSession.Url(r.Page)), HttpWebRequest)
        ' Redirects are not followed, so a redirect after the post comes back as its own 3xx
        ' status rather than as the page it leads to.
        req.Method = "POST" : req.AllowAutoRedirect = False : req.CookieContainer = s.Cookies
        req.ContentType = "multipart/form-data; boundary=" & strBoundary
        ' The whole body is built in memory first and then copied to the request stream in one
        ' write.
        Using ms As New MemoryStream
            Dim write = Sub(t As String)
                            Dim b = Encoding.UTF8.GetBytes(t)
                            ms.Write(b, 0, b.Length)
                        End Sub
            ' Sends back each hidden input on the page, wherever type="hidden" stands among its
            ' attributes, so the page's state fields reach it as a browser would post them.
            For Each m As Match In Regex.Matches(r.Body, "<input[^>]*type=""hidden""[^>]*>")
                Dim strName = Regex.Match(m.Value, "name=""([^""]*)""").Groups(1).Value
                ' An input without a name is skipped. One without a value attribute is posted
                ' empty, because the failed match gives an empty group. Values are HTML-decoded
                ' because the markup holds them encoded.
                If strName <> "" Then write("--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & strName & """" & vbCrLf & vbCrLf &
                    WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value) & vbCrLf)
            Next
            ' The file part comes after the hidden fields. strField must be the name of the page's
            ' file input, or the page receives no file.
            write("--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & strField & """; filename=""" & strFileName & """" & vbCrLf &
                  "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
            ms.Write(bytData, 0, bytData.Length)
            ' The boundary followed by two dashes ends the multipart body.
            write(vbCrLf & "--" & strBoundary & "--" & vbCrLf)
            Using rs = req.GetRequestStream()
                ms.WriteTo(rs)
            End Using
        End Using
        ' An error status (4xx or 5xx) throws a WebException that carries the response, so its
        ' status is returned the same way as a success. A failure with no response, such as a
        ' refused connection, is not caught and fails the test.
        Try
            Using resp = CType(req.GetResponse(), HttpWebResponse)
                Return CInt(resp.StatusCode)
            End Using
        Catch ex As WebException When ex.Response IsNot Nothing
            Return CInt(CType(ex.Response, HttpWebResponse).StatusCode)
        End Try
    End Function

    ''' <summary>
    ''' Reads a page's reply as raw bytes with the session's cookies, so a stored file can be
    ''' compared byte for byte. An error status throws here and fails the test.
    ''' </summary>
    Private Shared Function GetBytes(s As BelroLorSession, strPage As String) As Byte()
        Dim req = CType(WebRequest.Create(BelroLorSession.Url(strPage)), HttpWebRequest)
        req.CookieContainer = s.Cookies
        Using resp = req.GetResponse(), ms As New MemoryStream
            resp.GetResponseStream().CopyTo(ms)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Checks the module's gated pages first. Then, for two articles in turn, it runs the same
    ''' attachment, key-set and link round trips, and checks each against the tables as well as the
    ''' pages.
    ''' </summary>
    <Fact>
    Public Sub KnowledgeBase_ArticlesAttachmentsKeySetsAndLinksToACall()
        Dim s = SignedIn()
        For Each strPage In {"articlesmain.aspx?queueid=1", "article_list.aspx?alpha=27", "manage_article.aspx?queueid=1", "kb_keysetssearch.aspx?queueid=1&key1=1"}
            AssertGate(s, strPage, "Knowledge Base")
        Next
        ' The call is logged once and shared by both passes of the loop, so its link count at the
        ' end covers both articles.
        Dim intCallID = LogCall(s, Unique("KB"), _intAdminID)
        For Each strTitle In {Unique("Printer offline"), Unique("VPN drops")}
            Dim intArticleID = SaveArticle(strTitle)
            ' A file attached through the article's attachment manager, listed, opened and deleted.
            Dim mgr = s.Get("kb_AttachmentMgr.aspx?articleid=" & intArticleID)
            ' The attachment manager must open, because its hidden fields are what Upload posts
            ' back.
            Assert.True(mgr.Status = 200, mgr.Body)
            Dim bytFile = Encoding.UTF8.GetBytes("Steps for " & strTitle)
            ' Each article starts with no attachments, so each pass finds its file at SeqNum 1.
            Assert.Equal(200, Upload(s, mgr, "txtFilename", "steps.txt", bytFile))
            ' DATALENGTH of the stored file equals the number of bytes sent, which shows the file
            ' was stored whole.
            Assert.Equal(bytFile.Length, CInt(BelroLorFixture.Scalar("SELECT DATALENGTH(FileObject) FROM tbl_kbarticlesattach WHERE ArticleID = @p0 AND SeqNum = 1", intArticleID)))
            Dim list = s.Get("kb_attachments.aspx?pagemode=0&articleid=" & intArticleID)
            Assert.True(list.Status = 200, list.Body)
            ' The query separators appear as &amp; and the quotes as &#39; because the page's
            ' markup HTML-encodes them.
            Assert.Contains("kb_getattachment.aspx?articleid=" & intArticleID & "&amp;seqnum=1&amp;siteid=1", list.Body)
            Assert.Contains("cmdDelAttachment(&#39;" & intArticleID & "&#39;, &#39;1&#39;)", list.Body)
            ' The attachment opens as the file alone.
            Assert.Equal(bytFile, GetBytes(s, "kb_getattachment.aspx?articleid=" & intArticleID & "&seqnum=1&siteid=1"))
            ' With pagemode=1 the same list is rendered without the delete command.
            Assert.DoesNotContain("cmdDelAttachment(&#39;", s.Get("kb_attachments.aspx?pagemode=1&articleid=" & intArticleID).Body)
            ' Posting hdnSeqNum 1 back to the list deletes that attachment, so the count must fall
            ' to 0.
            Assert.Equal(200, s.PostBack(list, New Dictionary(Of String, String) From {{"hdnSeqNum", "1"}}).Status)
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_kbarticlesattach WHERE ArticleID = @p0", intArticleID)))

            ' A key set added (twice: kept once), listed and removed.
            Dim keyset As New Dictionary(Of String, String) From {{"articleid", intArticleID.ToString}, {"queueid", "1"}, {"key1", "0"}, {"key2", "0"}, {"key3", "0"}}
            ' The same key set, with all three keys 0, is posted twice. Each post must redirect
            ' back to the article's key-set list.
            For i = 1 To 2
                Dim added = s.Send("kb_keysets.aspx", keyset)
                Assert.True(added.Status = 302 AndAlso added.Location.EndsWith("kb_keysets.aspx?articleid=" & intArticleID), added.Body)
            Next
            ' MAX gives the ID of the single row, since the next line asserts that the second post
            ' added nothing.
            Dim intKeySetID = CInt(BelroLorFixture.Scalar("SELECT MAX(KBKeySetID) FROM tbl_kbkeysets WHERE ArticleID = @p0", intArticleID))
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_kbkeysets WHERE ArticleID = @p0", intArticleID)))
            Assert.Contains("cmdRecordDblClick(this, &#39;" & intKeySetID & "&#39;)", s.Get("kb_keysets.aspx?articleid=" & intArticleID).Body)
            ' The same form, with delmode 1 and the row's ID added, removes the row.
            keyset("delmode") = "1" : keyset("kbkeysetid") = intKeySetID.ToString
            Assert.Equal(302, s.Send("kb_keysets.aspx", keyset).Status)
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_kbkeysets WHERE ArticleID = @p0", intArticleID)))

            ' The article linked to the call, read through the service, and unlinked.
            Dim links = s.Get("RecordKBArticles.aspx?parenttypeid=1&parentid=" & intCallID)
            Assert.True(links.Status = 200, links.Body)
            ' hdnAdd with the article ID in txtAdd links the article to the call. The reply lists
            ' the title HTML-encoded.
            links = s.PostBack(links, New Dictionary(Of String, String) From {{"hdnAdd", "1"}, {"txtAdd", intArticleID.ToString}})
            Assert.Contains(Net.WebUtility.HtmlEncode(strTitle), links.Body)
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_RecordKBArticles WHERE RecordID = @p0 AND RecordTypeID = 1 AND ArticleID = @p1", intCallID, intArticleID)))
            ' The service's parameter is sent as a posted form field. The number it returns is KB
            ' followed by the ID.
            Dim xml = s.Send("knowledgebase1.asmx/GetKnowledgeBaseArticleByID", New Dictionary(Of String, String) From {{"intArticleID", intArticleID.ToString}})
            Assert.True(xml.Status = 200, xml.Body)
            Assert.Contains("<ArticleNum>KB" & intArticleID & "</ArticleNum>", xml.Body)
            Assert.Contains("<ArticleTitle>" & strTitle & "</ArticleTitle>", xml.Body)
            ' The reply to the unlink is not checked; the table is.
            s.PostBack(links, New Dictionary(Of String, String) From {{"hdnDelete", intArticleID.ToString}})
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_RecordKBArticles WHERE RecordID = @p0 AND ArticleID = @p1", intCallID, intArticleID)))
        Next
        ' An article number that is not there is not linked.
        Dim none = s.Get("RecordKBArticles.aspx?parenttypeid=1&parentid=" & intCallID)
        s.PostBack(none, New Dictionary(Of String, String) From {{"hdnAdd", "1"}, {"txtAdd", "999999"}})
        ' Counted over all articles for the call, this also shows that both links made in the loop
        ' were removed.
        Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_RecordKBArticles WHERE RecordID = @p0", intCallID)))
    End Sub

    ''' <summary>
    ''' The attachment row is inserted directly, without a file, so the test does not depend on this
    ''' session being able to upload. The session must neither delete that row nor add another.
    ''' </summary>
    <Fact>
    Public Sub KnowledgeBaseAttachment_NotDeletedNorAddedByAUserWhoMayNotManageTheArticle()
        Dim intArticleID = SaveArticle(Unique("Scanner jams"))
        ' The Using block disposes the PagesUser after the Finally has removed the attachment
        ' rows.
        Using u As New PagesUser(2)
            Try
                BelroLorFixture.Scalar("INSERT INTO tbl_kbarticlesattach (ArticleID, SeqNum, DateEntered, FileName, FileSize, SiteID) VALUES (@p0, 1, GETDATE(), N'steps.txt', 0, 1)", intArticleID)
                Dim s = u.Session
                Dim list = s.Get("kb_attachments.aspx?pagemode=0&articleid=" & intArticleID)
                Assert.True(list.Status = 200, list.Body)
                ' This is the same delete post the administrator makes above; here the row count
                ' must stay at 1.
                s.PostBack(list, New Dictionary(Of String, String) From {{"hdnSeqNum", "1"}})
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_kbarticlesattach WHERE ArticleID = @p0", intArticleID)))
                ' Nor is a file attached by him.
                Upload(s, s.Get("kb_AttachmentMgr.aspx?articleid=" & intArticleID), "txtFilename", "more.txt", Encoding.UTF8.GetBytes("More steps"))
                ' Upload's status is ignored; only the row count decides the test.
                Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_kbarticlesattach WHERE ArticleID = @p0", intArticleID)))
            Finally
                ' Removes all of the article's attachment rows, whatever the asserts did.
                BelroLorFixture.Scalar("DELETE FROM tbl_kbarticlesattach WHERE ArticleID = @p0", intArticleID)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub HotNewsFrameAndAnnouncementSearch_OpenForAnAdministrator()
        Dim s = SignedIn()
        ' The module's frame lists the queue's hot news and adds / edits them in manage_news.aspx.
        For Each intQueueID In {1, 2}
            ' For each of queues 1 and 2, the frame must load that queue's list in hotnews.aspx
            ' and link to manage_news.aspx.
            Dim main = s.Get("hotnewsmain.aspx?queueid=" & intQueueID)
            Assert.True(main.Status = 200, main.Body)
            Assert.Contains("src=""hotnews.aspx?queueid=" & intQueueID & """", main.Body)
            Assert.Contains("manage_news.aspx?queueid=", main.Body)
        Next
        ' As a picker (?dmode=1): the list alone with Apply.
        Dim picker = s.Get("hotnewsmain.aspx?queueid=1&dmode=1")
        ' With dmode=1 the Add button must be absent and Apply present.
        Assert.DoesNotContain("id=""btnAdd""", picker.Body)
        Assert.Contains("id=""btnApply""", picker.Body)
        ' Announcements are switched off in the delivered settings, so their search is denied.
        Dim r = s.Get("announcement_search.aspx")
        ' The expected 302 goes to denied.aspx, not to the licence page.
        Assert.True(r.Status = 302 AndAlso r.Location.Contains("denied.aspx"), r.Status & " " & r.Body)
    End Sub

End Class
