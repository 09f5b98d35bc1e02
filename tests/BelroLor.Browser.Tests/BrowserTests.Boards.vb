' The rest of BrowserTests: a versaBoard made from its toolbox and opened from the queue selector, the journey
' search and hot news chosen in its list, edited and unpublished, in Chromium.
Imports System.Text.RegularExpressions
Imports OpenQA.Selenium

Partial Public Class BrowserTests

    ' The designer's toolbox (New versaBoard, then a report dragged onto the page) makes a board; the queue
    ' selector lists it as -10000 - its ID (main.aspx.vb) and, chosen, opens it. The selector is main.aspx's, behind
    ' the licence check: its script runs here on a page of the site.
    <Fact>
    Public Sub VersaBoard_MadeFromTheToolbox_OpensFromTheQueueSelector()
        SignInTyped()
        Dim intReportID = Int("INSERT INTO tbl_Reports (ReportName, Description, Report, ReportTypeID, Security, Status, CreatedBy, LastUpdated) VALUES (@p0, @p0, @p1, 1, 2, 1, 0, GETDATE()); SELECT CAST(SCOPE_IDENTITY() AS int)",
                              "Tile " & _strName, "<Report><Title>Tile " & _strName & "</Title><Query>SELECT COUNT(*) AS NumCalls FROM tbl_Calls</Query></Report>")
        Go("modules/versaBoard/versaBoard.aspx")
        Post(Sub() Find("#imgDesigner").Click())
        Post(Sub() Find("#divBoard_0").Click())
        Assert.Contains("versaboardid=0", _driver.Url)
        Post(Sub() Call New Interactions.Actions(_driver).DragAndDrop(Find("#divReport_" & intReportID), Find("#versaBoard")).Perform())
        Dim intBoardID = CInt(Value("hdnBoardID"))
        Assert.True(intBoardID > 0, _driver.Url)
        Assert.Contains("Tile " & _strName, Find("#versaBoard").Text)
        NoScriptErrors()

        Dim strScript = Regex.Match(File.ReadAllText(Path.Combine(BelroLorFixture.Root, "009_BelroLor", "src", "main.aspx")), "<script type=""text/javascript"">(.*?)</script>", RegexOptions.Singleline).Groups(1).Value
        Go("License.aspx")
        _driver.ExecuteScript("var s = document.createElement('script'); s.text = arguments[0]; document.head.appendChild(s);" &
            "document.body.innerHTML = '<form name=""Form1""><select name=""lstQueue"" onchange=""cmdUpdateQueue(this.value);""><option value=""1"">Queue</option>" &
            "<option value=""' + arguments[1] + '"">Board</option></select></form><iframe id=""ifmMain""></iframe>';", strScript, (-10000 - intBoardID).ToString)
        Find("option[value='" & (-10000 - intBoardID).ToString & "']").Click()
        _driver.SwitchTo().Frame("ifmMain")
        WaitFor(Function() _driver.FindElements(By.Id("hdnBoardID")).Count = 1, "the board")
        Assert.Equal(intBoardID.ToString, Value("hdnBoardID"))
        Assert.Contains("Tile " & _strName, Find("#versaBoard").Text)
        NoScriptErrors()
    End Sub

    ' A journey and its trip saved in the journey's form are found by the first Search.
    <Fact>
    Public Sub Journey_FoundByTheFirstSearch()
        SignInTyped()
        Go("JourneyManagementRecord.aspx")
        Type("txtCompany", _strName)
        Type("txtFirstName", "Jo")
        Type("txtLastName", "Driver")
        Post(Sub() Find("#btnSave").Click())
        Find("#lstDepartureLocation option[value='1']").Click()
        Find("#lstDestinationLocation option[value='2']").Click()
        Type("txtDepartureTime", Now.ToString("MM\/dd\/yyyy 08:00"))
        Type("txtArrivalTime", Now.ToString("MM\/dd\/yyyy 10:30"))
        Post(Sub() Find("#btnTripSave").Click())
        Go("JourneyManagementSearch.aspx")
        Type("txtKeywords", _strName)
        Find("#lstSearchWithin option[value='1']").Click()
        Post(Sub() Find("input[value='Search']").Click())
        Assert.Contains(_strName, Find("#dgRecords").Text)
        NoScriptErrors()
    End Sub

    ' An item chosen in hot news' list (hotnewsmain's frame) opens with Edit, which saves its change; chosen
    ' again, Unpublish opens it to take it off.
    <Fact>
    Public Sub HotNews_ChosenItemEditedAndUnpublished()
        SignInTyped()
        Dim intNewsID = Int("SELECT ISNULL(MAX(NewsID), 0) + 1 FROM tbl_HotNews")
        BelroLorFixture.Scalar("INSERT INTO tbl_HotNews (NewsID, NewsTitle, NewsItem, NewsPublish, NewsColour, CategoryID, EnablePublicAccess, NewsStartDate, NewsEndDate, DateEntered) " &
            "VALUES (@p0, @p1, N'Mail is queued.', 1, 0, 0, 0, GETDATE() - 1, GETDATE() + 7, GETDATE()); INSERT INTO tbl_HotNewsQueuePublishing (NewsID, QueueID) VALUES (@p0, 1)", intNewsID, "News " & _strName)
        For Each strButton In {"#btnEdit", "#btnRemove"}
            Go("hotnewsmain.aspx?queueid=1")
            Dim strMain = _driver.CurrentWindowHandle
            _driver.SwitchTo().Frame("frmList")
            _driver.FindElement(By.XPath("//tr[@onclick][contains(., '" & _strName & "')]")).Click()
            _driver.SwitchTo().DefaultContent()
            Find(strButton).Click()
            WaitFor(Function() _driver.WindowHandles.Count = 2, "the item's window")
            SwitchToOpened(_driver.WindowHandles.First(Function(h) h <> strMain))
            WaitFor(Function() _driver.FindElements(By.Id("txtTitle")).Count = 1, "the item's form")
            If strButton = "#btnEdit" Then Type("txtTitle", "Edited " & _strName) Else Find("#cboxPublish").Click()
            Find("#btnOK").Click()
            WaitFor(Function() _driver.WindowHandles.Count = 1, "the item's window to close")
            _driver.SwitchTo().Window(strMain)
        Next
        Assert.Equal(1, Int("SELECT COUNT(*) FROM tbl_HotNews WHERE NewsID = @p0 AND NewsTitle = @p1 AND NewsPublish = 0", intNewsID, "Edited " & _strName))
        NoScriptErrors()
    End Sub

End Class
