' 009's versaBoards (modules/versaBoard) over HTTP, signed in as the administrator from the data script: report
' tiles added through api/Report/UpdateVersaBoard as the board's designer adds them, and the board drawing them.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class VersaBoardTests
    Private ReadOnly _fx As BelroLorFixture

    Public Sub New(fx As BelroLorFixture)
        _fx = fx
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = (SELECT UserID FROM tbl_Users WHERE Username = @p0)", "admin")
    End Sub

    ' A tile's report as the designer's drop sends it from the signed-in browser (form field versaBoardData, JSON); the service's answer.
    Private Shared Function AddTile(s As BelroLorSession, strToken As String, intBoardID As Integer, intReportID As Integer, strPosition As String,
                                    Optional strActionType As String = "ADD_REPORT", Optional strPageHeader As String = "") As String
        Dim strJson = "{""ActionType"":""" & strActionType & """,""BoardID"":" & intBoardID & ",""PageID"":1,""ReportID"":" & intReportID & ",""OldPosition"":"""",""NewPosition"":""" & strPosition & """," &
            """BorderStyle"":"""",""ChartWidth"":""400"",""ChartHeight"":""300"",""ChartEngine"":2,""ChartType"":"""",""ChartSeriesColours"":"""",""ChartSettings"":"""",""Enable3D"":""false""," &
            """StartDate"":""THISMONTH-3"",""EndDate"":""TODAY"",""ShowTable"":""below"",""ShowHeader"":""false"",""ShowFooter"":""false"",""ShowTitle"":""true"",""ShowHeading"":""true""," &
            """ShowDescription"":""false"",""Parameters"":""1"",""PageHeader"":""" & strPageHeader & """,""PageFooter"":""""}"
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url("api/Report/UpdateVersaBoard/" & Uri.EscapeDataString(strToken))), Net.HttpWebRequest)
        req.CookieContainer = s.Cookies
        req.Method = "POST"
        req.ContentType = "application/x-www-form-urlencoded"
        Dim body = Text.Encoding.UTF8.GetBytes("versaBoardData=" & Uri.EscapeDataString(strJson))
        Using st = req.GetRequestStream()
            st.Write(body, 0, body.Length)
        End Using
        Using resp = req.GetResponse(), sr As New StreamReader(resp.GetResponseStream())
            Return sr.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub Board_TilesAdded_ShowTheirReportsFigures()
        Dim s = SignedIn()
        Dim strTag = "VB" & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim intReports(1) As Integer
        For i = 0 To 1
            Dim strReport = "<Report><Title>Tile " & i & " " & strTag & "</Title><Query>SELECT 'Open " & i & " " & strTag & "' AS Kind, COUNT(*) AS NumCalls FROM tbl_Calls WHERE CallStatusID IN (1, 2, 4, 5, 7)</Query><Table position=""BELOW"">TRUE</Table></Report>"
            intReports(i) = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_Reports (ReportName, Description, Report, ReportTypeID, Security, Status, CreatedBy, LastUpdated) " &
                "VALUES (@p0, @p0, @p1, 1, 2, 1, 0, GETDATE()); SELECT CAST(SCOPE_IDENTITY() AS int)", "Tile " & i & " " & strTag, strReport))
        Next

        ' The designer: the toolbox offers the reports to drag; the page carries the user's API token.
        Dim d = s.PostBack(s.Get("modules/versaBoard/versaBoard.aspx?versaboardid=0&pageid=1"), New Dictionary(Of String, String) From {{"hdnDesigner", "1"}})
        Dim b = s.Follow(d)
        Assert.True(b.Status = 200, b.Body)
        Assert.Contains("versaBoard.StartItemMove(event, 'divReport_" & intReports(0) & "', " & intReports(0) & ");", Net.WebUtility.HtmlDecode(b.Body))
        Dim strToken = Regex.Match(b.Body, "var gSecurityToken = ""([^""]+)"";").Groups(1).Value
        Assert.NotEqual("", strToken)

        ' A first tile dropped on a new board makes the board; a second joins it.
        Dim strFirst = AddTile(s, strToken, 0, intReports(0), "10,20")
        Assert.True(Regex.IsMatch(strFirst, """OK,\d+"""), strFirst)
        Dim intBoardID = CInt(Regex.Match(strFirst, """OK,(\d+)""").Groups(1).Value)
        Assert.Contains("""OK""", AddTile(s, strToken, intBoardID, intReports(1), "430,20"))
        Assert.Contains("Permission Denied", AddTile(s, "not-a-token", intBoardID, intReports(1), "0,0"))
        ' The page's header as the designer's EditHTML sends it (< and > as &lt; and &gt;), with an ampersand in its text.
        Assert.Contains("""OK""", AddTile(s, strToken, intBoardID, 0, "", "UPDATE_PAGE", "&lt;b&gt;Tom & Jerry&lt;/b&gt;"))

        ' The board draws both tiles, each a frame of its report whose table holds the count of the open calls.
        Dim intOpen = CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Calls WHERE CallStatusID IN (1, 2, 4, 5, 7)"))
        Dim v = s.Get("modules/versaBoard/versaBoard.aspx?versaboardid=" & intBoardID & "&pageid=1")
        Assert.True(v.Status = 200, v.Body)
        Assert.Contains("<b>Tom &amp; Jerry</b></div>", v.Body)
        For i = 0 To 1
            Assert.Contains(">Tile " & i & " " & strTag & "<", v.Body)
            Dim strSrc = Net.WebUtility.HtmlDecode(Regex.Match(v.Body, "<iframe src=""/?(reporting_dashboard\.aspx\?reportid=" & intReports(i) & "&[^""]*)""").Groups(1).Value)
            Assert.Contains("startdate=THISMONTH-3", strSrc)
            Dim r = s.Get(strSrc)
            Assert.True(r.Status = 200, r.Body)
            Assert.Matches("Open " & i & " " & strTag & "\s*</td>\s*<td[^>]*>\s*" & intOpen & "\s*</td>", r.Body)
        Next

        ' The board's settings saved as its settings box sends them: its name is listed as text, its queue linked.
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url("api/Report/SaveVersaBoardDetails/" & Uri.EscapeDataString(strToken))), Net.HttpWebRequest)
        req.CookieContainer = s.Cookies
        req.Method = "POST"
        req.ContentType = "application/json"
        Dim body = Text.Encoding.UTF8.GetBytes("{""versaBoardID"":" & intBoardID & ",""BoardName"":""Q1 <draft> " & strTag & """,""Active"":true,""AllowPublic"":false,""QueueList"":""1""}")
        Using st = req.GetRequestStream()
            st.Write(body, 0, body.Length)
        End Using
        Using resp = req.GetResponse(), sr As New StreamReader(resp.GetResponseStream())
            Assert.Contains("""OK""", sr.ReadToEnd())
        End Using
        Assert.Contains(">Q1 &lt;draft&gt; " & strTag & "<", s.Get("modules/versaBoard/versaBoard.aspx?versaboardid=" & intBoardID & "&pageid=1").Body)
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_versaBoardQueues WHERE versaBoardID = @p0", intBoardID)))
    End Sub
End Class
