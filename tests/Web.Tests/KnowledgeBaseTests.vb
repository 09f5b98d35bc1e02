' 003: the public knowledge base shows an article from the database, finds it by the search box, records a
' rating, streams an attachment, and keeps articles not marked public away (KBPublicAccessOnly=1).
<Collection("web")>
Public Class KnowledgeBaseTests
    Private ReadOnly _f As WebHostFixture
    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own random word, and
    ''' searching for it finds only that test's articles.
    ''' </summary>
    Private ReadOnly _word As String = "zq" & Guid.NewGuid.ToString("N").Substring(0, 8)

    Public Sub New(f As WebHostFixture)
        _f = f
        ' Fails the class's tests with the script output when this part did not start.
        Assert.False(f.StartErrors.ContainsKey("003"), If(f.StartErrors.ContainsKey("003"), f.StartErrors("003"), ""))
    End Sub

    ''' <summary>Adds an article (ID after the highest) and returns its ID.</summary>
    Private Function AddArticle(title As String, isPublic As Boolean) As Integer
        ' MAX is NULL on an empty table, so the first article gets ID 1; otherwise, e.g. a maximum
        ' of 41 gives 42.
        Dim max = WebHostFixture.Scalar("SELECT MAX(ArticleID) FROM tbl_kbarticles")
        Dim id = If(IsDBNull(max), 0, CInt(max)) + 1
        ' @p0 fills both ArticleID and ArticleNum, and @p2 fills both dates. isPublic sets
        ' EnablePublicAccess, and Section1 carries the test word so a search can match the body.
        WebHostFixture.Scalar("INSERT INTO tbl_kbarticles (ArticleID, ArticleNum, ArticleTitle, ArticleDate, ArticleUpdate, KBID, QueueID, CategoryID, " &
            "EnablePublicAccess, PublishSection1, PublishSection2, Section1, Section2) VALUES (@p0, @p0, @p1, @p2, @p2, 1, 1, 1, @p3, 1, 1, @p4, @p5)",
            id, title, Date.Now, isPublic, "The " & _word & " printer shows as offline.", "Restart the print spooler.")
        Return id
    End Function

    <Fact>
    Public Sub ShowsAnArticle()
        Dim id = AddArticle("Printer offline " & _word, True)
        Dim r = WebHostFixture.Send(WebHostFixture.Url("003", "kbview.aspx?kbaid=" & id))
        Assert.Equal(200, r.Status)
        Assert.Contains("<h1>Printer offline " & _word & "</h1>", r.Body)
        Assert.Contains("Restart the print spooler.", r.Body)
    End Sub

    <Fact>
    Public Sub SearchFindsPublicArticlesOnly()
        Dim shown = AddArticle("Printer offline " & _word, True)
        Dim hidden = AddArticle("Internal note " & _word, False)
        ' The page is fetched first so that PostBack can copy its hidden state fields.
        Dim page = WebHostFixture.Send(WebHostFixture.Url("003", "search.aspx")).Body
        Dim r = WebHostFixture.PostBack(WebHostFixture.Url("003", "search.aspx"), page,
            New Dictionary(Of String, String) From {{"kb1$txtSearch", _word}, {"kb1$btnSearch", "Search"}})
        Assert.Equal(200, r.Status)
        Assert.Contains("1 article(s) found", r.Body)
        ' The trailing quote keeps an ID such as 12 from matching inside 123.
        Assert.Contains("kbview.aspx?kbaid=" & shown & "'", r.Body)
        Assert.DoesNotContain("kbaid=" & hidden & "'", r.Body)
    End Sub

    <Fact>
    Public Sub ArticleNotPublicGoesToTheBlankPage()
        Dim id = AddArticle("Internal note " & _word, False)
        Dim r = WebHostFixture.Send(WebHostFixture.Url("003", "kbview.aspx?kbaid=" & id))
        ' Send does not follow redirects, so the 302 and its Location header stay visible.
        Assert.Equal(302, r.Status)
        Assert.EndsWith("kbblank.aspx", r.Headers("Location"))
    End Sub

    <Fact>
    Public Sub RatingIsStored()
        Dim id = AddArticle("Printer offline " & _word, True)
        Dim url = WebHostFixture.Url("003", "kbview.aspx?kbaid=" & id)
        ' Posts vote 1 on a new article, so the log row then holds one yes and one hit.
        Dim r = WebHostFixture.PostBack(url, WebHostFixture.Send(url).Body,
            New Dictionary(Of String, String) From {{"rbVote", "1"}, {"kbaid", id.ToString}})
        Assert.Contains("Thank you for your feedback.", r.Body)
        Assert.Equal(1, CInt(WebHostFixture.Scalar("SELECT ArticleYes FROM tbl_kblog WHERE ArticleID = @p0", id)))
        Assert.Equal(1, CInt(WebHostFixture.Scalar("SELECT ArticleHits FROM tbl_kblog WHERE ArticleID = @p0", id)))
    End Sub

    <Fact>
    Public Sub AttachmentIsDownloaded()
        Dim id = AddArticle("Printer offline " & _word, True)
        Dim data = Text.Encoding.ASCII.GetBytes("spooler log " & _word)
        ' Adds the log file type only when it is missing, so repeated runs do not duplicate it;
        ' SendAsAttachment is set on it.
        If CInt(WebHostFixture.Scalar("SELECT COUNT(*) FROM tbl_FileTypes WHERE FileExtension = @p0", "log")) = 0 Then
            WebHostFixture.Scalar("INSERT INTO tbl_FileTypes (FileExtension, MimeType, SendAsAttachment) VALUES (@p0, @p1, 1)", "log", "text/plain")
        End If
        WebHostFixture.Scalar("INSERT INTO tbl_kbarticlesattach (ArticleID, SeqNum, SiteID, FileName, FileSize, FileObject, DateEntered) " &
            "VALUES (@p0, 1, 1, @p1, @p2, @p3, @p4)", id, "spooler.log", data.Length, data, Date.Now)
        ' The page HTML-encodes the link, hence &amp; here and a plain & in the request below.
        Assert.Contains("kb_getattachment.aspx?articleid=" & id & "&amp;seqnum=1",
            WebHostFixture.Send(WebHostFixture.Url("003", "kbview.aspx?kbaid=" & id)).Body)
        Dim r = WebHostFixture.Send(WebHostFixture.Url("003", "kb_getattachment.aspx?articleid=" & id & "&seqnum=1"))
        Assert.Equal(200, r.Status)
        ' Compares the raw bytes, not decoded text.
        Assert.Equal(data, r.Bytes)
        Assert.StartsWith("text/plain", r.Headers("Content-Type"))
        Assert.Equal("attachment;filename=spooler.log", r.Headers("Content-Disposition"))
    End Sub
End Class
