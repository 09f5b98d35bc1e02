''' <summary>
''' Checks how MailUtil fills mail text from a call row loaded by GetCallDetails, builds survey
''' links whose query utils1 can verify and decrypt, and places text inside HTML bodies. The tag
''' test inserts its own call with a fixed ID and deletes it in Finally, so the shared database
''' keeps no such row afterwards.
''' </summary>
<Collection("LibraryDatabase")>
Public Class MailUtilTests

    Private Function NewMailUtil() As MailUtil
        Dim oMailUtil As New MailUtil
        oMailUtil.ConnectionString = LibraryDatabase.ConnectionString
        Dim oGlobalSettings As New GlobalSettings
        oGlobalSettings.ConnectionString = LibraryDatabase.ConnectionString
        ' The loaded GlobalSettings object is never handed to the MailUtil; only the act of
        ' loading it happens before the MailUtil is returned.
        oGlobalSettings.LoadGlobalSettings()
        Return oMailUtil
    End Function

    <Fact>
    Public Sub ParseMailText_FillsTheTagsFromTheCall()
        LibraryDatabase.Run("INSERT INTO tbl_Calls (CallID, Subject, FirstName, LastName, DueDate) VALUES (880001, N'Printer <jammed>', N'Ann', N'Lee', '2026-03-09 17:00:00')")
        Try
            Dim oMailUtil = NewMailUtil()
            Assert.True(oMailUtil.GetCallDetails(880001))
            ' Tags match regardless of case, as [prlastname] shows. Region -2 prints the due date
            ' day-first with a 24-hour time, and without the encoding flag the subject keeps its
            ' raw angle brackets.
            Assert.Equal("Call 880001: Printer <jammed> for Ann Lee, due 09/03/2026 17:00:00",
                         oMailUtil.ParseMailText("[sysLabel1] [CALLID]: [SUBJECT] for [PRFIRSTNAME] [prlastname], due [DUEDATE]", -2))
            ' With the third argument True, the substituted values are HTML-encoded.
            Assert.Equal("Printer &lt;jammed&gt;", oMailUtil.ParseMailText("[SUBJECT]", -2, True))
        Finally
            LibraryDatabase.Run("DELETE FROM tbl_Calls WHERE CallID = 880001")
        End Try
    End Sub

    <Fact>
    Public Sub ParseMailText_WithoutLoadedCall_LeavesTheText()
        Dim oMailUtil = NewMailUtil()
        ' An unknown call ID makes GetCallDetails return False. A MailUtil with no call loaded
        ' leaves the tag text unchanged.
        Assert.False(oMailUtil.GetCallDetails(-5))
        Assert.Equal("[CALLID]", New MailUtil().ParseMailText("[CALLID]", 2))
    End Sub

    <Fact>
    Public Sub SurveyLink_CarriesAChecksumThatUtils1Accepts()
        Dim strBody = NewMailUtil().ApplySurveyCheckSum("Rate us: [SURVEY]", "http://127.0.0.1/survey.aspx", 42)
        ' Takes everything after "qs=" and URL-decodes it, as a page reading its query string
        ' would.
        Dim strQuery = Web.HttpUtility.UrlDecode(strBody.Substring(strBody.IndexOf("qs=") + 3))
        Dim oUtils As New utils1
        Assert.StartsWith("Rate us: http://127.0.0.1/survey.aspx?qs=", strBody)
        Assert.True(oUtils.ValidateQSCheckSum(strQuery))
        ' The decrypted query carries the call ID that was passed in, 42, under the name CALLID.
        Assert.Equal("42", oUtils.RequestDString("CALLID", oUtils.DecryptString(strQuery)))
    End Sub

    <Fact>
    Public Sub HtmlBodies_GetFooterAndPrefixInsideTheBody()
        Dim oMailUtil As New MailUtil
        ' The footer is placed just before the closing body tag. The prefix goes right after the
        ' opening body tag, even when that tag has attributes.
        Assert.Equal("<html><body>text<p>footer</p></body></html>", oMailUtil.AppendToHTML("<html><body>text</body></html>", "<p>footer</p>"))
        Assert.Equal("<html><body class=""x""><b>Error</b>text</body></html>", oMailUtil.PrefixToHTML("<html><body class=""x"">text</body></html>", "<b>Error</b>"))
        ' Without a body tag, the text is simply appended.
        Assert.Equal("plain+", oMailUtil.AppendToHTML("plain", "+"))
    End Sub

End Class
