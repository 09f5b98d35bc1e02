' The rest of BrowserTests: the task and record template pages' scripts in Chromium.
Imports OpenQA.Selenium

Partial Public Class BrowserTests

    Private Sub SignInTyped()
        Go("default.aspx")
        Dim strSrc = Find("img.captcha").GetAttribute("src")
        Type("txtUsername", "admin")
        Type("txtPassword", "admin")
        Type("txtVerifyCode", CaptchaReader.Read(Convert.FromBase64String(strSrc.Substring(strSrc.IndexOf(","c) + 1))))
        Post(Sub() Find("#btnSubmit").Click())
        Assert.Contains("/License.aspx?error=1", _driver.Url)
    End Sub

    <Fact>
    Public Sub Templates_FillTheCallForm_AndATaskUpdateIsSentFromItsWindow()
        SignInTyped()
        ' A new call from a template (?reqtemplateid): its subject, text and requester filled by calltemplate.asmx.
        BelroLorFixture.Scalar("INSERT INTO tbl_CallTemplates (TemplateName, Subject, Description, QueueID, PriorityID, FirstName) VALUES (@p0, N'Scanner fault', N'Scanner shows E3.', 1, 2, N'Ann')", _strName)
        Go("manage_call_rich.aspx?reqtemplateid=" & Int("SELECT TemplateID FROM tbl_CallTemplates WHERE TemplateName = @p0", _strName))
        WaitFor(Function() Value("txtProblem") = "Scanner fault", "the template's subject")
        Assert.Equal("Scanner shows E3.", Value("edtDetails"))
        Assert.Equal("Ann", Value("txtFirstName"))
        NoScriptErrors()

        ' A task on a call, its update sent from its own window: the window closes, the comment is in the task's history.
        Dim intTaskID = 800000 + New Random().Next(99999)
        BelroLorFixture.Scalar("INSERT INTO tbl_Calls (CallID, Subject, QueueID, CallStatusID) VALUES (@p0, N'Scanner', 1, 1)", intTaskID)
        BelroLorFixture.Scalar("INSERT INTO tbl_Actions (TaskID, RecordID, RecordTypeID, ActionTitle, ActionStatusID, DateEntered) VALUES (@p0, @p0, 1, N'Clean scanner', 1, GETDATE())", intTaskID)
        Dim strMain = _driver.CurrentWindowHandle
        _driver.ExecuteScript("window.open('update_action_rich.aspx?taskid=" & intTaskID & "', 'upd');")
        WaitFor(Function() _driver.WindowHandles.Count = 2, "the update window")
        _driver.SwitchTo().Window(_driver.WindowHandles.First(Function(h) h <> strMain))
        Assert.Equal("RE: Clean scanner", Value("txtSubject"))
        Type("edtUpdate", "Glass cleaned.")
        Find("#btnSubmit").Click()
        WaitFor(Function() _driver.WindowHandles.Count = 1, "the update window to close")
        _driver.SwitchTo().Window(strMain)
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_ActionAudit WHERE TaskID = @p0 AND ActionID = 84 AND Notes = @p1", intTaskID, "Glass cleaned."))
        NoScriptErrors()
    End Sub
End Class
