' Knowledge base: an article saved through the library's KnowledgeBase (003's class, built there once) is found
' by the search 003 runs (search.aspx, its KnowledgeBaseControl), and only public articles are listed there.
<Collection("Site003")>
Public Class KnowledgeBaseTests

    Private ReadOnly _objSite As Site003
    ''' <summary>
    ''' A marker of "kw" and eight hex characters of a new GUID; xUnit makes a new instance for each
    ''' test, so each test searches for a word that only its own articles carry and ignores articles
    ''' left by other tests or runs.
    ''' </summary>
    Private ReadOnly _word As String = "kw" & Guid.NewGuid.ToString("N").Substring(0, 8)

    Public Sub New(objSite As Site003)
        _objSite = objSite
        ' The Site003 fixture stores the start script's output in StartError instead of throwing,
        ' so this makes every test fail with that output as its message when the site did not
        ' start.
        Assert.True(objSite.StartError = "", objSite.StartError)
    End Sub

    ''' <summary>
    ''' Saves an article whose first section holds this test's marker, with both sections published,
    ''' and returns the ArticleID the object holds after the save.
    ''' </summary>
    Private Function SaveArticle(strTitle As String, blnPublic As Boolean) As Integer
        Dim oKB As New KnowledgeBase
        oKB.ConnectionString = ContentDatabase.ConnectionString
        ' the article number's prefix of the delivered settings, as 009's manage_article gives it
        Dim oSettings As New GlobalSettings With {.ConnectionString = ContentDatabase.ConnectionString}
        ' The article number is built from the prefix loaded here;
        ' SavedArticle_IsFoundBy003sSearch expects it to read as KB followed by the ID.
        oSettings.LoadGlobalSettings()
        oKB.ArticlePrefix = oSettings.KBArticlePrefix
        oKB.ArticleTitle = strTitle
        oKB.Section1 = "The " & _word & " printer shows as offline."
        oKB.Section2 = "Restart the print spooler."
        oKB.EnablePublicAccess = blnPublic
        oKB.PublishSection1 = True
        oKB.PublishSection2 = True
        Assert.True(oKB.SetKnowledgeBaseArticle())
        Return oKB.ArticleID
    End Function

    ''' <summary>What 003's search page answers for strWords typed in its search box.</summary>
    Private Function Search(strWords As String) As String
        ' The GET comes first so that PostBack can send the page's hidden view-state fields back;
        ' the keys are the posted names of the search control's box and button, so the server
        ' handles the post as a click of Search.
        Return _objSite.PostBack("search.aspx", _objSite.Send("search.aspx"),
            New Dictionary(Of String, String) From {{"kb1$txtSearch", strWords}, {"kb1$btnSearch", "Search"}})
    End Function

    <Fact>
    Public Sub SavedArticle_IsFoundBy003sSearch()
        Dim intArticleID = SaveArticle("Printer offline", True)
        Assert.NotEqual(0, intArticleID)

        Dim strPage = Search(_word)
        Assert.Contains("1 article(s) found", strPage)
        Assert.Contains("kbview.aspx?kbaid=" & intArticleID.ToString & "'", strPage)

        Dim oKB As New KnowledgeBase With {.ConnectionString = ContentDatabase.ConnectionString, .ArticleID = intArticleID}
        oKB.GetKnowledgeBaseArticle()
        Assert.Equal("Printer offline", oKB.ArticleTitle)
        Assert.Equal("KB" & intArticleID.ToString, oKB.ArticleNum)
        Assert.Equal("Restart the print spooler.", oKB.Section2)
    End Sub

    <Fact>
    Public Sub ArticleNotPublic_IsLeftOutOfThePublicSearch()
        Dim intShown = SaveArticle("Printer offline (public)", True)
        Dim intHidden = SaveArticle("Printer offline (internal)", False)

        Dim strPage = Search(_word)
        ' Both articles carry the marker, so a count of one shows that the non-public article is
        ' dropped from the public search.
        Assert.Contains("1 article(s) found", strPage)
        Assert.Contains("kbaid=" & intShown.ToString & "'", strPage)
        ' The closing quote stops, for example, kbaid=12 from also matching a link to kbaid=123.
        Assert.DoesNotContain("kbaid=" & intHidden.ToString & "'", strPage)
    End Sub

    <Fact>
    Public Sub EditedArticle_IsFoundByItsNewText()
        Dim intArticleID = SaveArticle("Printer offline", True)
        Dim strNewWord As String = "nw" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim oKB As New KnowledgeBase With {.ConnectionString = ContentDatabase.ConnectionString, .ArticleID = intArticleID}
        ' Loading first fills the other fields from the stored article, so the save below sends
        ' them back unchanged and only Section2 differs.
        oKB.GetKnowledgeBaseArticle()
        oKB.Section2 = "Reinstall the " & strNewWord & " driver."
        Assert.True(oKB.SetKnowledgeBaseArticle())

        Assert.Contains("kbaid=" & intArticleID.ToString & "'", Search(strNewWord))
        ' A fresh random word matches no article, which checks the page's answer when nothing is
        ' found.
        Assert.Contains("No articles were found", Search("zz" & Guid.NewGuid.ToString("N")))
    End Sub

    <Fact>
    Public Sub NewArticles_TakeTheNextNumberOfTheCounter()
        Dim intFirst = SaveArticle("First " & _word, True)
        Dim intSecond = SaveArticle("Second " & _word, True)
        Assert.Equal(intFirst + 1, intSecond)
        ' Counter row RecID 1 equals the second article's ID after the two saves, so each new
        ' article takes the counter's next value.
        Assert.Equal(intSecond, CInt(ContentDatabase.Scalar("SELECT ArticleCount FROM tbl_kbcounters WHERE RecID = 1")))
    End Sub

End Class
