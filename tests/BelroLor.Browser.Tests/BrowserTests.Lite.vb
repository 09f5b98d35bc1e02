' The rest of BrowserTests: the lite user interface (its list and queue filter), deep links and My Home in Chromium.
Imports OpenQA.Selenium

Partial Public Class BrowserTests

    <Fact>
    Public Sub Lite_CallLoggedUpdatedFromTheTiles_DeepLinkOpensIt_MyHomeShown()
        SignInTyped()
        ' The lite home's New call tile; the form's queue offers its skill groups, the group its users; Save keeps it open.
        Go("mainlite8.aspx?pagemode=1")
        Post(Sub() Find("#Home1_TileButton1_btnTitle").Click())
        Assert.Contains("manage_call_lite.aspx", _driver.Url)
        Dim intCallID = CInt(Value("txtCallID"))
        WaitFor(Function() _driver.FindElements(By.CssSelector("#lstSkillGroup option[value='1']")).Count > 0, "the queue's skill groups")
        Find("#lstSkillGroup option[value='1']").Click()
        WaitFor(Function() _driver.FindElements(By.CssSelector("#lstUser option[value='" & _intAdminID.ToString & "']")).Count > 0, "the skill group's users")
        Find("#lstUser option[value='" & _intAdminID.ToString & "']").Click()
        Type("txtProblem", "Lite " & _strName)
        Type("edtDetails", "Screen flickers.")
        Post(Sub() Find("#btnSave").Click())
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_Calls WHERE CallID = @p0 AND Subject = @p1 AND Description LIKE N'%Screen flickers.%'", intCallID, "Lite " & _strName))
        NoScriptErrors()

        ' Its Update link: the lite update form, sent (the call unlocked); closelite.htm goes back to the lite list, which shows the call.
        Post(Sub() Find("#ActionsFrame a").Click())
        Assert.Contains("updatelite.aspx", _driver.Url)
        Type("txtBody", "Cable replaced.")
        Find("#btnSubmit").Click()
        WaitFor(Function() _driver.Url.Contains("mainlite8.aspx?pagemode=2"), "the lite list")
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0 AND Notes LIKE N'%Cable replaced.%'", intCallID))
        Assert.Equal(0, Int("SELECT CallLocked FROM tbl_Calls WHERE CallID = @p0", intCallID))
        Go("mainlite8.aspx?pagemode=2&queueid=1&callstatusid=-1")
        ' its number opens it once, for editing; Save and close leaves it unlocked
        Post(Sub() Find("a[href='manage_call_lite.aspx?callid=" & intCallID.ToString & "']").Click())
        Assert.EndsWith("/manage_call_lite.aspx?callid=" & intCallID.ToString, _driver.Url)
        Post(Sub() Find("#btnSaveClose").Click())
        Assert.Equal(0, Int("SELECT CallLocked FROM tbl_Calls WHERE CallID = @p0", intCallID))
        ' the queue filter, opened as My calls opens it: a queue link opens its own queue
        Go("mainlite8.aspx?pagemode=2")
        Post(Sub() Find(".queuefilter a").Click())
        Assert.Contains("queueid=-1", _driver.Url)
        NoScriptErrors()

        ' The deep link: gotocall.asmx checks the call, then the call form opens.
        Go("goto_record.aspx?recordid=" & intCallID.ToString)
        WaitFor(Function() _driver.Url.Contains("manage_call_rich.aspx?callid=" & intCallID.ToString), "the call to open")
        ' locked by another: it opens read-only
        BelroLorFixture.Scalar("UPDATE tbl_Calls SET CallLocked = 999 WHERE CallID = @p0", intCallID)
        Go("goto_record.aspx?recordid=" & intCallID.ToString)
        WaitFor(Function() _driver.Url.Contains("manage_call_rich.aspx?mode=-1&callid=" & intCallID.ToString), "the call to open read-only")
        BelroLorFixture.Scalar("UPDATE tbl_Calls SET CallLocked = 0 WHERE CallID = @p0", intCallID)
        Go("goto_record.aspx?recordid=" & (intCallID + 100000).ToString)
        Assert.Contains("was found", Find("#divMessage").Text)
        NoScriptErrors()

        ' My Home's panels load without script errors.
        Go("main_panels.aspx")
        WaitFor(Function() CStr(_driver.ExecuteScript("return document.getElementById('leftFrame').contentDocument.readyState")) = "complete", "My Home's links")
        NoScriptErrors()
    End Sub
End Class
