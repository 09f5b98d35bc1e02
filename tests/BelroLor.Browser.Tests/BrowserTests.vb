' 009 as a user works it in Chromium (headless, through chromedriver): the pages' own scripts and buttons, signed
' in as the administrator from the data script. The main frame's licence check sends every user to License.aspx
' (no key); the pages behind it are opened directly, as the frame's content frame opens them.
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome

<Collection("belrolor")>
Partial Public Class BrowserTests
    Implements IDisposable

    Private ReadOnly _strProfile As String = Path.Combine(Path.GetTempPath(), "belrolor-chromium-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _strName As String = "br" & Guid.NewGuid.ToString("N").Substring(0, 10)
    Private ReadOnly _driver As ChromeDriver
    Private ReadOnly _intAdminID As Integer

    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        _intAdminID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = @p0", "admin"))
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", _intAdminID)
        Dim service = ChromeDriverService.CreateDefaultService("/usr/bin", "chromedriver")
        service.HideCommandPromptWindow = True
        Dim options As New ChromeOptions With {.BinaryLocation = "/usr/bin/chromium"}
        options.AddArguments("--headless", "--no-sandbox", "--disable-gpu", "--disable-quic", "--no-first-run", "--disable-background-networking",
                             "--disable-component-update", "--disable-sync", "--user-data-dir=" & _strProfile)
        options.SetLoggingPreference(LogType.Browser, LogLevel.All)
        _driver = New ChromeDriver(service, options, TimeSpan.FromMinutes(3))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _driver.Quit()
        BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = N'20' WHERE Name = N'PageSize'")
        BelroLorFixture.Scalar("DELETE FROM tbl_Users WHERE Username = @p0", _strName)
        BelroLorFixture.Scalar("DELETE FROM tbl_QueueUsers WHERE QueueID IN (SELECT QueueID FROM tbl_Queues WHERE QueueName = @p0)", _strName)
        BelroLorFixture.Scalar("DELETE FROM tbl_Queues WHERE QueueName = @p0", _strName)
        BelroLorFixture.Scalar("DELETE FROM tbl_ClientAccess WHERE Username = @p0", _strName)
        Try
            Directory.Delete(_strProfile, True)
        Catch ex As IOException
        End Try
    End Sub

    ' Works in the window that a click opened, its page come first: chromedriver, sent a command while the window
    ' still goes from its first empty page to that page, at times waits for the empty page's document for good.
    Private Sub SwitchToOpened(strWindow As String)
        Threading.Thread.Sleep(1000)
        _driver.SwitchTo().Window(strWindow)
    End Sub

    Private Sub Go(strPage As String)
        _driver.Navigate().GoToUrl(BelroLorSession.Url(strPage))
    End Sub

    Private Function Find(strCss As String) As IWebElement
        Return _driver.FindElement(By.CssSelector(strCss))
    End Function

    Private Sub Type(strID As String, strText As String)
        Dim e = _driver.FindElement(By.Id(strID))
        e.Clear()
        e.SendKeys(strText)
    End Sub

    Private Shared Sub WaitFor(blnDone As Func(Of Boolean), strWhat As String)
        Dim datEnd = Now.AddSeconds(60)
        While Not blnDone()
            Assert.True(Now < datEnd, "timed out waiting for " & strWhat)
            Threading.Thread.Sleep(200)
        End While
    End Sub

    ' Does what posts the page (a click) and waits for the page that answers.
    Private Sub Post(action As Action)
        Dim html = Find("html")
        action()
        WaitFor(Function()
                    Try
                        Dim strTag = html.TagName
                        Return False
                    Catch ex As WebDriverException When TypeOf ex Is StaleElementReferenceException OrElse ex.Message.Contains("does not belong to the document") ' Chromium at times says so of a node of the page gone
                        Return CStr(_driver.ExecuteScript("return document.readyState")) = "complete"
                    End Try
                End Function, "the page to post")
    End Sub

    ' The scripts of the pages opened since the last look threw nothing.
    Private Sub NoScriptErrors()
        Dim errors = _driver.Manage().Logs.GetLog(LogType.Browser).Where(Function(l) l.Message.Contains("Uncaught")).Select(Function(l) l.Message).ToList
        Assert.True(errors.Count = 0, String.Join(Environment.NewLine, errors))
    End Sub

    Private Function Value(strID As String) As String
        Return _driver.FindElement(By.Id(strID)).GetAttribute("value")
    End Function

    Private Shared Function Int(sql As String, ParamArray values As Object()) As Integer
        Return CInt(BelroLorFixture.Scalar(sql, values))
    End Function

    <Fact>
    Public Sub User_SignsIn_LogsAndUpdatesACall_WorksTheQueue_AndAdministers_ThenSignsOut()
        ' Sign-in: the code shown in the captcha, typed; remember me.
        Go("default.aspx")
        Assert.Contains("/logon2.aspx", _driver.Url)
        Dim strSrc = Find("img.captcha").GetAttribute("src")
        Type("txtUsername", "admin")
        Type("txtPassword", "admin")
        Type("txtVerifyCode", CaptchaReader.Read(Convert.FromBase64String(strSrc.Substring(strSrc.IndexOf(","c) + 1))))
        Find("#chkRememberMe").Click()
        Post(Sub() Find("#btnSubmit").Click())
        Assert.Contains("/License.aspx?error=1", _driver.Url)
        NoScriptErrors()

        ' Remember me: without the session and the forms ticket (a new browser) the cookie signs the user in again.
        _driver.Manage().Cookies.DeleteCookieNamed(".BELROLORAUTH")
        _driver.Manage().Cookies.DeleteCookieNamed("ASP.NET_SessionId")
        Go("default.aspx")
        Assert.Contains("/License.aspx?error=1", _driver.Url)

        ' A call logged with the form's own Save: the skill group offers its users, the call stays locked to its user.
        Go("manage_call_rich.aspx")
        Dim intCallID = CInt(Value("hdnCallID"))
        WaitFor(Function() _driver.FindElements(By.CssSelector("#lstSkillGroup option[value='1']")).Count > 0, "the queue's skill groups")
        Find("#lstSkillGroup option[value='1']").Click()
        WaitFor(Function() _driver.FindElements(By.CssSelector("#lstUser option[value='" & _intAdminID.ToString & "']")).Count > 0, "the skill group's users")
        Find("#lstUser option[value='" & _intAdminID.ToString & "']").Click()
        Dim strCall = _driver.CurrentWindowHandle
        ' The requester's look-up (a double click on the e-mail box; the other requester fields are filled from it)
        ' opens the CRM contact look-up, searching for the box's text.
        Type("txtEmail", "ann.lee@example.com")
        Call New Interactions.Actions(_driver).DoubleClick(Find("#txtEmail")).Perform()
        WaitFor(Function() _driver.WindowHandles.Count = 2, "the look-up's window")
        SwitchToOpened(_driver.WindowHandles.First(Function(h) h <> strCall))
        WaitFor(Function() _driver.Url.Contains("CRM_Search.aspx"), "the look-up")
        Assert.Equal("ann.lee@example.com", Value("txtKeyWords"))
        NoScriptErrors()
        _driver.Close()
        _driver.SwitchTo().Window(strCall)
        Type("txtProblem", "Printer jams " & _strName)
        Type("edtDetails", "Tray 2 jams on every page.")
        Post(Sub() Find("#btnSave").Click())
        Assert.Contains("[ " & intCallID.ToString & " - ", _driver.Title)
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_Calls WHERE CallID = @p0 AND Subject = @p1 AND Description LIKE @p2 AND CallLocked = @p3",
                            intCallID, "Printer jams " & _strName, "%Tray 2 jams on every page.%", _intAdminID))
        NoScriptErrors()

        ' An update, sent from the call's Update link.
        Post(Sub() Find("#divUpdateCall a").Click())
        Assert.Contains("updaterich.aspx", _driver.Url)
        Type("edtUpdate", "New roller fitted.")
        Find("#btnSubmit").Click()
        WaitFor(Function() Int("SELECT COUNT(*) FROM tbl_CallAudit WHERE CallID = @p0 AND ActionID = 14 AND Notes = @p1", intCallID, "New roller fitted.") = 1, "the update")
        NoScriptErrors()

        ' The queue's list, five calls a page (the settings reloaded on the service page): sorted, paged to the
        ' call, which is unlocked from its lock; Next on the last page stays there. Five copies of the call fill
        ' the queue past one page on a new database.
        For i = 1 To 5
            BelroLorFixture.Scalar("INSERT INTO tbl_Calls (CallID, Subject, CallStatusID, QueueID, GroupID, UserID, PriorityID, DateEntered, DueDate) " &
                "SELECT (SELECT MAX(CallID) + 1 FROM tbl_Calls), Subject, CallStatusID, QueueID, GroupID, UserID, PriorityID, DateEntered, DueDate FROM tbl_Calls WHERE CallID = @p0", intCallID)
        Next
        BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = N'5' WHERE Name = N'PageSize'")
        Go("sysinfo.aspx")
        Post(Sub() Find("a[href='javascript:cmdReload(1);']").Click())
        Go("calls.aspx?queueid=1")
        Dim strOrder = Value("txtOrderByID")
        Post(Sub() Find("#dgCalls a[title='Click to sort']").Click())
        Assert.NotEqual(strOrder, Value("txtOrderByID"))
        Dim intPages = CInt(Value("txtMaxPages"))
        Assert.True(intPages > 1, "one page of calls")
        Dim strLock = "img[onclick=""cmdUnlockCall('" & intCallID.ToString & "');""]"
        While _driver.FindElements(By.CssSelector(strLock)).Count = 0
            Dim intPage = CInt(Value("lstPageNum"))
            Assert.True(intPage < intPages, "the call is on no page")
            Post(Sub() Find("#btnNext").Click())
            Assert.Equal(intPage + 1, CInt(Value("lstPageNum")))
        End While
        Post(Sub() Find(strLock).Click())
        Assert.Equal(0, Int("SELECT CallLocked FROM tbl_Calls WHERE CallID = @p0", intCallID))
        Assert.Empty(_driver.FindElements(By.CssSelector(strLock)))
        While CInt(Value("lstPageNum")) < intPages
            Post(Sub() Find("#btnNext").Click())
        End While
        Dim html = Find("html")
        Find("#btnNext").Click()
        Threading.Thread.Sleep(1000)
        Assert.Equal("html", html.TagName)
        Assert.True(_driver.FindElements(By.CssSelector("#dgCalls tr")).Count > 1, "the last page is empty")
        BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = N'20' WHERE Name = N'PageSize'")
        Go("sysinfo.aspx")
        Post(Sub() Find("a[href='javascript:cmdReload(1);']").Click())
        NoScriptErrors()

        ' A user and a queue saved with their OK buttons.
        BelroLorFixture.Scalar("INSERT INTO tbl_Users (Username, Password, UserCode, FirstName, LastName, Email, UserType, LogonStatus, Archived, " &
            "CanBeAssignedJobs, CanRunReports, DefaultQueueID, UserTimezone, UserRegion) VALUES (@p0, N'pw', N'', N'Old', N'Name', N'old@localhost', 2, 1, 0, 1, 0, -1, N'', N'')", _strName)
        Dim intUserID = Int("SELECT UserID FROM tbl_Users WHERE Username = @p0", _strName)
        Go("manage_user_details.aspx?userid=" & intUserID.ToString)
        Type("txtFirstName", "Nina")
        Post(Sub() Find("#btnOK").Click())
        Assert.Equal("The user has been saved.", Find("#divMessage").Text)
        Assert.Equal("Nina", CStr(BelroLorFixture.Scalar("SELECT FirstName FROM tbl_Users WHERE UserID = @p0", intUserID)))
        BelroLorFixture.Scalar("INSERT INTO tbl_Queues (QueueName, QueueDesc, QueueStatus, PriorityStart, StartHour, StartMin, EndHour, EndMin, OnlyWeekdays, DefaultGroupID, DefaultUserID) " &
            "VALUES (@p0, N'Test queue', 1, 2, 8, 0, 17, 0, 1, 0, 0)", _strName)
        Dim intQueueID = Int("SELECT QueueID FROM tbl_Queues WHERE QueueName = @p0", _strName)
        ' the queue chosen in the queues' list, Edit opens it in a window of its own, which OK saves and closes
        Go("queuemain.aspx")
        Dim strMain = _driver.CurrentWindowHandle
        _driver.SwitchTo().Frame("frmList")
        Find("tr[onclick*=""'" & intQueueID.ToString & "'""]").Click()
        _driver.SwitchTo().DefaultContent()
        Find("input[value='Edit']").Click()
        WaitFor(Function() _driver.WindowHandles.Count = 2, "the queue's window")
        SwitchToOpened(_driver.WindowHandles.First(Function(h) h <> strMain))
        WaitFor(Function() _driver.FindElements(By.Id("txtQueueDesc")).Count > 0, "the queue's form")
        Type("txtQueueDesc", "Second line support")
        NoScriptErrors()
        Find("#btnOK").Click()
        WaitFor(Function() _driver.WindowHandles.Count = 1, "the queue's window to close")
        _driver.SwitchTo().Window(strMain)
        Assert.Equal("Second line support", CStr(BelroLorFixture.Scalar("SELECT QueueDesc FROM tbl_Queues WHERE QueueID = @p0", intQueueID)))
        NoScriptErrors()

        ' The custom tabs and the date picker: their scripts stand whole.
        Go("manage-custom-tab.aspx")
        Assert.Equal("function", CStr(_driver.ExecuteScript("return typeof showFields;")))
        Go("calendar.aspx?field=txtDueDate&currdate=" & Uri.EscapeDataString("03/14/2026"))
        Assert.Equal("March 2026", Find("#spnMonth").Text)
        NoScriptErrors()

        ' Sign-out from the licence page: the call opened again is unlocked and the user logged out.
        Go("manage_call_rich.aspx?callid=" & intCallID.ToString)
        Assert.Equal(_intAdminID, Int("SELECT CallLocked FROM tbl_Calls WHERE CallID = @p0", intCallID))
        Go("License.aspx")
        Post(Sub() Find("a[href='logout.aspx']").Click())
        Assert.Contains("/logon2.aspx", _driver.Url)
        Assert.Equal(0, Int("SELECT CallLocked FROM tbl_Calls WHERE CallID = @p0", intCallID))
        Assert.Equal(0, Int("SELECT CAST(LoggedIn AS int) FROM tbl_Users WHERE UserID = @p0", _intAdminID))
        ' the remember-me cookie went with it
        Go("default.aspx")
        Assert.Contains("/logon2.aspx", _driver.Url)
    End Sub
End Class
