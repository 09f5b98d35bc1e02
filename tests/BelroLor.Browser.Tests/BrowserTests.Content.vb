' The rest of BrowserTests: the form designer's and a knowledge base article's attachment and key set scripts in
' Chromium; confirm boxes answered by the test's own function.
Imports OpenQA.Selenium

Partial Public Class BrowserTests

    <Fact>
    Public Sub FormDesigner_QuestionsAddedLoadedReorderedDeleted_ArticleAttachmentUploadedAndDeleted()
        SignInTyped()
        ' A form saved, two questions added with the editor's button.
        Go("formedit.aspx")
        Type("txtName", "Form " & _strName)
        Post(Sub() Find("#btnSave").Click())
        Dim intFormID = CInt(Value("hdnFormID"))
        Assert.True(intFormID > 0)
        For Each strQuestion In {"Asset tag?", "Room?"}
            Type("txtQuestion", strQuestion)
            Find("#selResponseType option[value='2']").Click()
            Post(Sub() Find("#btnQuestion").Click())
        Next
        NoScriptErrors()
        Dim rows = _driver.FindElements(By.CssSelector("#dgQuestions tr[ondblclick]"))
        Assert.Equal(2, rows.Count)
        ' A double-click loads the question through FormServices.asmx.
        Call New Interactions.Actions(_driver).DoubleClick(rows(0)).Perform()
        Assert.Equal("Asset tag?", Value("txtQuestion"))
        ' The second question moved first.
        Post(Sub() _driver.FindElements(By.CssSelector("#dgQuestions tr[ondblclick] select"))(1).FindElement(By.CssSelector("option[value='1']")).Click())
        Assert.Equal(1, Int("SELECT SeqOrder FROM tbl_VFCTQuestions WHERE FormID = @p0 AND Question = @p1", intFormID, "Room?"))
        ' The first row's Delete (confirmed) removes it.
        _driver.ExecuteScript("window.confirm = function () { return true; };")
        Post(Sub() _driver.FindElements(By.CssSelector("#dgQuestions input[type='submit']"))(0).Click())
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_VFCTQuestions WHERE FormID = @p0 AND Question = @p1", intFormID, "Room?"))
        NoScriptErrors()

        ' An article's file uploaded in its attachment manager, listed in its frame, deleted there.
        ' (numbered from the article counter, as the library numbers a new article)
        BelroLorFixture.Scalar("UPDATE tbl_kbcounters SET ArticleCount = ArticleCount + 1 WHERE RecID = 1")
        Dim intArticleID = Int("SELECT ArticleCount FROM tbl_kbcounters WHERE RecID = 1")
        BelroLorFixture.Scalar("INSERT INTO tbl_kbarticles (ArticleID, ArticleTitle, QueueID, ArticleDate, ArticleUpdate) VALUES (@p0, @p1, 1, GETDATE(), GETDATE())", intArticleID, "Article " & _strName)
        Dim strFile = Path.Combine(Path.GetTempPath(), _strName & ".txt")
        File.WriteAllText(strFile, "Steps.")
        Go("kb_AttachmentMgr.aspx?articleid=" & intArticleID)
        Find("#txtFilename").SendKeys(strFile)
        Post(Sub() Find("#btnUpload").Click())
        File.Delete(strFile)
        Assert.Equal(6, Int("SELECT FileSize FROM tbl_kbarticlesattach WHERE ArticleID = @p0 AND SeqNum = 1", intArticleID))
        _driver.SwitchTo().Frame("ifmList")
        WaitFor(Function() _driver.FindElements(By.LinkText(_strName & ".txt")).Count = 1, "the attachment's row")
        _driver.ExecuteScript("window.confirm = function () { return true; };")
        Post(Sub() Find("#dgAttachments input[type='button']").Click())
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_kbarticlesattach WHERE ArticleID = @p0", intArticleID))
        _driver.SwitchTo().DefaultContent()
        ' A key set removed with a double-click (confirmed).
        BelroLorFixture.Scalar("INSERT INTO tbl_kbkeysets (ArticleID, QueueID, PrimaryKeyID, SecondaryKeyID, TertiaryKeyID) VALUES (@p0, 1, 0, 0, 0)", intArticleID)
        Go("kb_keysets.aspx?articleid=" & intArticleID)
        _driver.ExecuteScript("window.confirm = function () { return true; };")
        Post(Sub() Call New Interactions.Actions(_driver).DoubleClick(Find("#dgKBKeySets tr[ondblclick]")).Perform())
        Assert.Equal(0, Int("SELECT COUNT(*) FROM tbl_kbkeysets WHERE ArticleID = @p0", intArticleID))
        NoScriptErrors()
    End Sub

End Class
