' 009's dashboard, report, print, hot-news, announcement, calendar and in/out pages over HTTP, signed in as the
' administrator from the data script. The main frame's licence check sends a signed-in user to License.aspx (no
' key); these pages are opened directly, as the frame's content frame opens them.
Imports System.Text.RegularExpressions

<Collection("belrolor")>
Public Class ReportsTests
    Private ReadOnly _fx As BelroLorFixture
    Private ReadOnly _intAdminID As Integer

    Public Sub New(fx As BelroLorFixture)
        _fx = fx
        Assert.True(fx.StartError Is Nothing, fx.StartError)
        _intAdminID = CInt(BelroLorFixture.Scalar("SELECT UserID FROM tbl_Users WHERE Username = @p0", "admin"))
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = @p0", _intAdminID)
    End Sub

    <Fact>
    Public Sub HotNews_ItemSaved_ShowsOnHotNewsPage()
        Dim s = SignedIn()
        Dim strTag = Guid.NewGuid.ToString("N").Substring(0, 8)

        ' A category, as the administrator saves it on hotnews_category.aspx.
        Dim c = s.Get("hotnews_category.aspx")
        Assert.True(c.Status = 200, c.Body)
        Dim strCategory = "Outages " & strTag
        Dim cs = Submit(s, c, New Dictionary(Of String, String) From {{"hdnSave", "1"}, {"txtTitle", strCategory}, {"txtDescription", "Planned outages"}})
        Assert.True(cs.Status = 200, cs.Body)
        Dim intCategoryID = CInt(BelroLorFixture.Scalar("SELECT CategoryID FROM tbl_HotNewsCategories WHERE CategoryTitle = @p0", strCategory))
        Assert.Equal(intCategoryID.ToString, Field(cs, "hdnCategoryID"))
        Assert.Contains("CmdRowSelected(" & intCategoryID.ToString & ");", cs.Body)
        ' A subject option saved stays chosen on the reloaded form, so saving that form again keeps it.
        Dim cs2 = Submit(s, cs, New Dictionary(Of String, String) From {{"hdnSave", "1"}, {"lstTwitterSubject", "2"}})
        Assert.True(cs2.Status = 200, cs2.Body)
        Assert.True(Submit(s, cs2, New Dictionary(Of String, String) From {{"hdnSave", "1"}}).Status = 200)
        Assert.Equal(2, CInt(BelroLorFixture.Scalar("SELECT TwitterSubject FROM tbl_HotNewsCategories WHERE CategoryID = @p0", intCategoryID)))

        ' A news item in it, published to queue 1 from today for a week.
        Dim strTitle = "Mail server move " & strTag
        Dim r = s.Get("manage_news.aspx")
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains("<option value=""" & intCategoryID.ToString & """>" & strCategory & "</option>", r.Body)
        Dim strToday = Date.Today.ToString("yyyy-MM-dd")
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {
            {"txtTitle", strTitle}, {"txtNewsItem", "Mail is moved to the new server on Saturday."}, {"lstQueue", "1"},
            {"lstCategory", intCategoryID.ToString}, {"lstNewsColour", "2"}, {"cboxPublish", "on"}, {"hdnMemlist", "1"},
            {"startDate", strToday}, {"endDate", Date.Today.AddDays(7).ToString("yyyy-MM-dd")}})
        Assert.True(saved.Status = 200, saved.Body)
        Assert.Contains("window.close", saved.Body)
        Dim intNewsID = CInt(BelroLorFixture.Scalar("SELECT NewsID FROM tbl_HotNews WHERE NewsTitle = @p0", strTitle))
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_HotNewsQueuePublishing WHERE NewsID = @p0 AND QueueID = 1", intNewsID)))

        ' The hot-news page of the queue lists it, in its category and colour.
        Dim news = s.Get("hotnews.aspx?queueid=1")
        Assert.True(news.Status = 200, news.Body)
        Assert.Matches(strTitle & "</td><td>" & strCategory & "</td><td>Mail is moved to the new server on Saturday.</td>", news.Body)
        Assert.Contains("#ffeb9c", news.Body)
        ' With no queue named, the page shows the news of the user's own queues (queue 1 among them).
        Dim mine = s.Get("hotnews.aspx")
        Assert.True(mine.Status = 200, mine.Body)
        Assert.Contains(strTitle, mine.Body)
    End Sub

    ' The site's folder: BELROLOR_TEST_SITE, else where scripts/web-start.sh copies it.
    Private Shared Function SiteFolder() As String
        Dim strSite = Environment.GetEnvironmentVariable("BELROLOR_TEST_SITE")
        Return If(String.IsNullOrEmpty(strSite), Path.Combine(BelroLorFixture.Root, ".run", "web", "009", "site"), strSite)
    End Function

    ' A call template for the in/out board on a new category of that name: queue 1, skill group 1, the administrator.
    Private Function NewInOutTemplate(strName As String) As Integer
        Dim intKeyID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_PrimaryKeys (PrimaryKey) VALUES (@p0); SELECT CAST(SCOPE_IDENTITY() AS int)", strName))
        Return CInt(BelroLorFixture.Scalar("INSERT INTO tbl_CallTemplates (TemplateName, Subject, Description, QueueID, GroupID, UserID, PriorityID, CallType, ReceivedBy, Key1, Key2, Key3) " &
            "VALUES (@p0, @p0, @p0, 1, 1, @p1, 2, '1', '1', @p2, 0, 0); SELECT CAST(SCOPE_IDENTITY() AS int)", strName, _intAdminID, intKeyID))
    End Function

    <Fact>
    Public Sub InOut_StatusChanged_ShowsOnBoard()
        Dim strTag = Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim intInID = NewInOutTemplate("In office " & strTag), intOutID = NewInOutTemplate("At lunch " & strTag)
        ' The templates on the board, as inout_settings.aspx adds them.
        Dim strXml = Path.Combine(SiteFolder(), "inout_settings.xml")
        Dim doc As New Xml.XmlDocument
        doc.Load(strXml)
        For Each t In {New Integer() {intInID, 1}, New Integer() {intOutID, 2}}
            Dim el = doc.CreateElement("Template")
            el.SetAttribute("id", t(0).ToString)
            el.SetAttribute("typeid", t(1).ToString)
            doc.GetElementsByTagName("Templates")(0).AppendChild(el)
        Next
        doc.Save(strXml)

        Dim s = SignedIn()
        Dim r = s.Get("inout.aspx")
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains("In office " & strTag, r.Body)
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {{"lstActionFor", "0"}, {"lstReason", intInID.ToString}, {"lstTime", ""}, {"txtNotes", "Back at my desk"}})
        Assert.True(saved.Status = 200, saved.Body)
        Assert.Equal("1", Field(saved, "hdnClose"))
        Assert.Equal("Available", Field(saved, "hdnCurrentStatus"))

        ' The status is a call logged from the template for the user.
        r = s.Get("inout.aspx")
        Assert.Contains(">Available<", r.Body)
        Dim intCallID = CInt(Field(r, "hdnRecordID"))
        Assert.Equal("In office " & strTag, CStr(BelroLorFixture.Scalar("SELECT Subject FROM tbl_Calls WHERE CallID = @p0 AND UserID = @p1", intCallID, _intAdminID)))
        saved = Submit(s, r, New Dictionary(Of String, String) From {{"lstActionFor", "0"}, {"lstReason", intOutID.ToString}, {"lstTime", "60"}, {"txtNotes", "Lunch"}})
        Assert.Equal("Away", Field(saved, "hdnCurrentStatus"))
        Assert.Contains(">Away<", s.Get("inout.aspx").Body)
        Assert.Equal(2, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_UserAvailability WHERE RecordID = @p0 AND RecordTypeID = 1 AND TemplateID IN (@p1, @p2)", intCallID, intInID, intOutID)))

        ' The board: the user has a status, and today's report lists the change.
        Dim board = s.Get("inout_status.aspx")
        Assert.True(board.Status = 200, board.Body)
        Assert.Matches("id=""inoutStatus""[^>]*class=""status(Available|Away|AllAway)""", board.Body)
        Assert.Contains("At lunch " & strTag, board.Body)
        ' the options the light passes Tip (ABOVE, TITLE ...) are names the page defines
        Dim strOver = Net.WebUtility.HtmlDecode(Regex.Match(board.Body, "onmouseover=""([^""]*)""").Groups(1).Value)
        Dim options = Regex.Matches(strOver.Substring(strOver.LastIndexOf("</div>")), "\b[A-Z]{4,}\b")
        Assert.NotEmpty(options)
        For Each m As Match In options
            Assert.Matches("\b" & m.Value & " = """, board.Body)
        Next
    End Sub

    ' Logs a call on manage_call_rich.aspx as its form posts it (save and stay); gives the call's ID.
    Private Function LogCall(s As BelroLorSession, strSubject As String, strDetails As String) As Integer
        Dim r = s.Get("manage_call_rich.aspx")
        Assert.True(r.Status = 200, r.Body)
        Dim intCallID = CInt(Field(r, "hdnCallID"))
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {
            {"hdnSaveMode", "1"}, {"txtProblem", strSubject}, {"txtDetails", strDetails},
            {"lstQueue", "1"}, {"lstSkillGroup", "1"}, {"lstUser", _intAdminID.ToString}, {"lstPriority", "2"},
            {"lstCallType", "1"}, {"lstReceivedBy", "1"}, {"lstKey1", "0"}, {"lstKey2", "0"}, {"lstKey3", "0"},
            {"txtFirstName", "Ann"}, {"txtLastName", "Lee"}, {"txtEmail", "ann.lee@example.com"}, {"txtPhone", "555 0100"}})
        Assert.True(saved.Status = 200, saved.Body)
        Return intCallID
    End Function

    ' Posts a page's content to report_download.aspx as the pages' "PDF" buttons do; gives the reply's bytes.
    Private Shared Function DownloadPdf(s As BelroLorSession, strFileName As String, strHtml As String) As Byte()
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url("report_download.aspx")), Net.HttpWebRequest)
        req.CookieContainer = s.Cookies
        req.Method = "POST"
        req.ContentType = "application/x-www-form-urlencoded"
        Dim data = Text.Encoding.UTF8.GetBytes("Extension=pdf&FileName=" & Uri.EscapeDataString(strFileName) & "&HtmlContent=" & Uri.EscapeDataString(strHtml))
        Using st = req.GetRequestStream()
            st.Write(data, 0, data.Length)
        End Using
        Using resp = CType(req.GetResponse(), Net.HttpWebResponse), ms As New MemoryStream
            Assert.Equal("application/pdf", resp.ContentType)
            resp.GetResponseStream().CopyTo(ms)
            Return ms.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub PrintTask_PrintableView_HoldsTaskText()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, "Desk move " & Guid.NewGuid.ToString("N").Substring(0, 6), "Move desk 4 to room 9.")
        Dim strTitle = "Unplug monitors " & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim intTaskID = CInt(BelroLorFixture.Scalar("SELECT ISNULL(MAX(TaskID), 0) + 1 FROM tbl_Actions"))
        BelroLorFixture.Scalar("INSERT INTO tbl_Actions (TaskID, RecordID, RecordTypeID, ActionTitle, ActionDescription, ActionStatusID, DateEntered, DueDate, AssignedToFirstName, AssignedToLastName) " &
            "VALUES (@p0, @p1, 1, @p2, @p3, 1, GETDATE(), DATEADD(day, 1, GETDATE()), 'Ann', 'Lee')", intTaskID, intCallID, strTitle, "Both screens, then the dock.")
        Dim r = s.Get("printaction.aspx?printall=1&taskid=" & intTaskID.ToString)
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains(strTitle, r.Body)
        Assert.Contains("Both screens, then the dock.", r.Body)
        Assert.Matches("<td>" & intCallID.ToString & "</td>", r.Body)
        Assert.DoesNotContain("id=""btnSubmit""", r.Body)
    End Sub
    <Fact>
    Public Sub PrintCall_ExportedAsPdf_HoldsCallText()
        Dim s = SignedIn()
        Dim strSubject = "Scanner jams " & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim intCallID = LogCall(s, strSubject, "The scanner in room 12 jams on every page.")
        Dim r = s.Get("printcall.aspx?printall=1&callid=" & intCallID.ToString)
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains(strSubject, r.Body)
        Dim strPrint = Regex.Match(r.Body, "<div id=""divPrint"">(.*)</div>\s*</form>", RegexOptions.Singleline).Groups(1).Value
        Assert.Contains("room 12", strPrint)
        Dim pdf = DownloadPdf(s, "Call " & intCallID.ToString, strPrint)
        Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(pdf, 0, 4))
        Dim strText = New Global.EvoPdf.PdfToText.PdfToTextConverter().ConvertToText(pdf)
        Assert.Contains(strSubject, strText)
        Assert.Contains("The scanner in room 12 jams on every page.", strText)
        ' No licence key: the stand-in marks the PDF as made in evaluation mode, as the real converter does.
        Assert.Contains("EVALUATION", strText)
    End Sub

    <Fact>
    Public Sub PrintCall_ExportedAsZip_DownloadsTheCallsPdf()
        Dim s = SignedIn()
        Dim strSubject = "Fax offline " & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim intCallID = LogCall(s, strSubject, "The fax on floor 2 is offline.")
        ' The Zip button: the call's PDF (and attachments) zipped in the temp folder, then sent by downloadfile.aspx.
        Dim r = s.Get("printcall.aspx?exportzip=1&callid=" & intCallID.ToString)
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains("downloadfile.aspx?recordtypeid=1&recordid=", r.Body)
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url("downloadfile.aspx?recordtypeid=1&recordid=" & intCallID.ToString)), Net.HttpWebRequest)
        req.CookieContainer = s.Cookies
        Using resp = CType(req.GetResponse(), Net.HttpWebResponse), ms As New MemoryStream
            Assert.Equal("application/zip", resp.ContentType)
            resp.GetResponseStream().CopyTo(ms)
            ms.Position = 0
            Using zip As New Compression.ZipArchive(ms), pdf = zip.Entries.Single(Function(x) x.Name = "Call - " & intCallID.ToString & ".pdf").Open(), bytes As New MemoryStream
                pdf.CopyTo(bytes)
                ' The call's printed view, read with the user's sign-in.
                Assert.Contains(strSubject, New Global.EvoPdf.PdfToText.PdfToTextConverter().ConvertToText(bytes.ToArray))
            End Using
        End Using
        ' Zipped again (its earlier zip still in the temp folder): a new zip, not the old one reopened.
        Dim again = s.Get("printcall.aspx?exportzip=1&callid=" & intCallID.ToString)
        Assert.True(again.Status = 200, again.Body)
        Assert.Contains("downloadfile.aspx?recordtypeid=1&recordid=", again.Body)
    End Sub

    ' A mail in the call's history: its subject and addresses print as the text they are.
    <Fact>
    Public Sub PrintCall_MailInHistory_SubjectAndAddressesPrintAsText()
        Dim s = SignedIn()
        Dim intCallID = LogCall(s, "Toner order " & Guid.NewGuid.ToString("N").Substring(0, 6), "Order toner for P4.")
        BelroLorFixture.Scalar("INSERT INTO tbl_CallAudit (ActionCount, CallID, ActionID, ActionDate, UserID, MailFrom, MailTo, Subject, Notes, SendMail, IsUnRead, Flag) " &
            "SELECT ISNULL(MAX(ActionCount), 0) + 1, @p0, 15, GETDATE(), @p1, N'Ann Lee <ann@example.com>', N'desk@example.com', N'Bits & <Bytes>', N'Toner is ordered.', 0, 0, 0 FROM tbl_CallAudit", intCallID, _intAdminID)
        Dim r = s.Get("printcall.aspx?printall=1&callid=" & intCallID.ToString)
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains("<span class=bold1>From:</span> Ann Lee &lt;ann@example.com&gt;<br />", r.Body)
        Assert.Contains("<span class=bold1>Subject:</span> Bits &amp; &lt;Bytes&gt;<br />", r.Body)
    End Sub

    ' A stored report (user security, active): the calls of the given subjects counted, a table and a column chart.
    Private Shared Function NewCountReport(strName As String, strSubjectLike As String) As Integer
        Dim strReport = "<Report><Title>" & strName & "</Title>" &
            "<Query>SELECT Subject, COUNT(*) AS NumCalls FROM tbl_Calls WHERE Subject LIKE '" & strSubjectLike & "' GROUP BY Subject ORDER BY Subject</Query>" &
            "<Table position=""BELOW"">TRUE</Table>" &
            "<ChartData type=""COLUMN"" xcol=""1"" ycol=""2"" width=""420"" height=""300"" xaxislabel=""Subject"" yaxislabel=""Calls"">TRUE</ChartData></Report>"
        Return CInt(BelroLorFixture.Scalar("INSERT INTO tbl_Reports (ReportName, Description, Report, ReportTypeID, Security, Status, CreatedBy, LastUpdated) " &
            "VALUES (@p0, @p0, @p1, 1, 2, 1, 0, GETDATE()); SELECT CAST(SCOPE_IDENTITY() AS int)", strName, strReport))
    End Function

    <Fact>
    Public Sub RunReport_ListedAndRun_ShowsInsertedRowsAndChart()
        Dim s = SignedIn()
        Dim strTag = "RPT" & Guid.NewGuid.ToString("N").Substring(0, 6)
        For Each strSubject In {strTag & " disk full", strTag & " disk full", strTag & " login fails"}
            LogCall(s, strSubject, "Logged for the report.")
        Next
        Dim strName = "Calls by subject " & strTag
        Dim intReportID = NewCountReport(strName, strTag & "%")

        ' The report list (all letters) offers it.
        Dim list = s.Get("report_list.aspx?alpha=27")
        Assert.True(list.Status = 200, list.Body)
        Assert.Contains("cmdSelect(this, '" & intReportID.ToString & "', '" & strName & "');", Net.WebUtility.HtmlDecode(list.Body))

        ' Run: the counted rows in a table and the chart as an image drawn by the chart control.
        Dim r = s.Get("reporting_dashboard.aspx?reportid=" & intReportID.ToString)
        Assert.True(r.Status = 200, r.Body)
        Dim strBody = Regex.Replace(r.Body, "\s+", " ")
        Assert.True(Regex.IsMatch(strBody, strTag & " disk full\s*</td>\s*<td[^>]*>\s*2\s*</td>"), strBody)
        Assert.Matches(strTag & " login fails\s*</td>\s*<td[^>]*>\s*1\s*</td>", strBody)
        Dim strSrc = Regex.Match(r.Body, "<img[^>]*class=""imgReportChart""[^>]*>").Value
        Assert.True(strSrc <> "", strBody)
        Dim strUrl = Regex.Match(strSrc, "src=""/?([^""]+)""").Groups(1).Value
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url(strUrl)), Net.HttpWebRequest)
        req.CookieContainer = s.Cookies
        Using resp = CType(req.GetResponse(), Net.HttpWebResponse), img = New Drawing.Bitmap(resp.GetResponseStream())
            Assert.Equal(420, img.Width)
            Assert.Equal(300, img.Height)
            ' The chart shows the counts: two columns in the series' colour, the first (2 calls) twice as tall as the second.
            Dim lstHeights As New List(Of Integer), intHeight = 0
            For x = 0 To img.Width - 1
                Dim intColumn = 0
                For y = 0 To img.Height - 1
                    If img.GetPixel(x, y).ToArgb = Drawing.ColorTranslator.FromHtml("#418CF0").ToArgb Then intColumn += 1
                Next
                If intColumn = 0 AndAlso intHeight > 0 Then lstHeights.Add(intHeight)
                intHeight = If(intColumn = 0, 0, Math.Max(intHeight, intColumn))
            Next
            Assert.Equal(2, lstHeights.Count)
            Assert.InRange(lstHeights(0) / lstHeights(1), 1.8, 2.2)
        End Using
    End Sub

    <Fact>
    Public Sub RunReport_OneRow_BarCellSubReportAndClientChart()
        Dim s = SignedIn()
        Dim strTag = "ONE" & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim strReport = "<Report><Title>One row " & strTag & "</Title><Query>SELECT 'Say ""hi"" " & strTag & "' AS Kind, 3 AS Num</Query>" &
            "<Columns><Column /><Column charttype=""BAR"" threshold1=""0,green"" /></Columns>" &
            "<SubReport><Query>SELECT 'Sub " & strTag & "' AS Detail WHERE [DATA2] IS NOT NULL</Query><Table>TRUE</Table></SubReport>" &
            "<ChartData type=""COLUMN"" engine=""3"" xcol=""1"" ycol=""2"">TRUE</ChartData></Report>"
        Dim intReportID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_Reports (ReportName, Description, Report, ReportTypeID, Security, Status, CreatedBy, LastUpdated) " &
            "VALUES (@p0, @p0, @p1, 1, 2, 1, 0, GETDATE()); SELECT CAST(SCOPE_IDENTITY() AS int)", "One row " & strTag, strReport))
        Dim r = s.Get("reporting_dashboard.aspx?reportid=" & intReportID.ToString)
        Assert.True(r.Status = 200, r.Body)
        ' The bar cell closes its div, the sub-report binds the row's last column, and the client chart's
        ' one-row series is closed with its label escaped.
        Assert.Matches(">3</div>\s*</td>", r.Body)
        Assert.Contains("Sub " & strTag, r.Body)
        Dim strInput = Regex.Match(r.Body, "<input[^>]*id=""hdnClientChartData""[^>]*>").Value
        Dim strChart = Net.WebUtility.HtmlDecode(Regex.Match(strInput, "value=""([^""]*)""").Groups(1).Value)
        Assert.Contains("""x"":[""Say \""hi\"" " & strTag & """], ""y"":[3]}}", strChart)
    End Sub

    ' A parameters query value with an apostrophe stays inside the query's quoted text, and a call subject naming
    ' script tags is shown as text in the report's cell.
    <Fact>
    Public Sub RunReport_ParameterWithApostropheAndSubjectWithScriptTags()
        Dim s = SignedIn()
        Dim strTag = "QPR" & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim intID = New Random().Next(800000000, 900000000)
        BelroLorFixture.Scalar("INSERT INTO tbl_Calls (CallID, SiteID, QueueID, CallStatusID, PriorityID, Subject, DueDate, DateEntered) VALUES (@p0, 1, 1, 1, 2, @p1, GETDATE(), GETDATE())",
            intID, "Use <script> tags " & strTag)
        Dim strReport = "<Report><ParametersQuery>SELECT 'O''Neil " & strTag & "' AS Who</ParametersQuery><Title>Param " & strTag & "</Title>" &
            "<Query>SELECT 'Name [QPARAM1]' AS Kind, Subject FROM tbl_Calls WHERE CallID = " & intID.ToString & "</Query></Report>"
        Dim intReportID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_Reports (ReportName, Description, Report, ReportTypeID, Security, Status, CreatedBy, LastUpdated) " &
            "VALUES (@p0, @p0, @p1, 1, 2, 1, 0, GETDATE()); SELECT CAST(SCOPE_IDENTITY() AS int)", "Param " & strTag, strReport))
        Try
            Dim r = s.Get("reporting_dashboard.aspx?reportid=" & intReportID.ToString)
            Assert.True(r.Status = 200, r.Body)
            Assert.Matches("Name O'Neil " & strTag & "\s*</td>", r.Body)
            Assert.Contains("Use &lt;script> tags " & strTag, r.Body)
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_Reports WHERE ReportID = @p0", intReportID)
            BelroLorFixture.Scalar("DELETE FROM tbl_Calls WHERE CallID = @p0", intID)
        End Try
    End Sub

    ' The report list deletes a report with the token the reports page hands on, and not from a link without it.
    <Fact>
    Public Sub ReportList_Delete_OnlyWithTheReportsPageToken()
        Dim s = SignedIn()
        Dim intReportID = NewCountReport("Delete me " & Guid.NewGuid.ToString("N").Substring(0, 6), "x")
        Try
            Assert.Equal(200, s.Get("report_list.aspx?del=1&reportid=" & intReportID.ToString & "&alpha=27&dmode=0").Status)
            Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Reports WHERE ReportID = @p0", intReportID)))

            Dim m = s.Get("reportsmain.aspx")
            Assert.True(m.Status = 200, m.Body)
            Dim strToken = Regex.Match(m.Body, "&token="" \+ encodeURIComponent\(""([^""]+)""\)").Groups(1).Value
            Assert.True(strToken <> "", m.Body)
            Assert.Equal(200, s.Get("report_list.aspx?del=1&reportid=" & intReportID.ToString & "&token=" & Uri.EscapeDataString(strToken) & "&alpha=27&dmode=0").Status)
            Assert.Equal(0, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Reports WHERE ReportID = @p0", intReportID)))
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_Reports WHERE ReportID = @p0", intReportID)
        End Try
    End Sub

    <Fact>
    Public Sub ReportingDashboard_UserInNoQueue_OffersTheForm()
        Dim s = SignedIn()
        ' The administrator, out of every queue for a moment, still gets the report form, with no queue chosen.
        BelroLorFixture.Scalar("UPDATE tbl_QueueUsers SET QueueID = -QueueID WHERE UserID = @p0 AND QueueID > 0", _intAdminID)
        Try
            Dim r = s.Get("reporting_dashboard.aspx")
            Assert.True(r.Status = 200, r.Body)
            Assert.Equal("0", Field(r, "hdnQueueID"))
        Finally
            BelroLorFixture.Scalar("UPDATE tbl_QueueUsers SET QueueID = -QueueID WHERE UserID = @p0 AND QueueID < 0", _intAdminID)
        End Try
    End Sub

    <Fact>
    Public Sub ReportingDashboard_KeywordBeforeALineBreak_OrInTheParametersQuery_NotRun()
        Dim s = SignedIn()
        Dim intID = New Random().Next(800000000, 900000000)
        BelroLorFixture.Scalar("INSERT INTO tbl_Calls (CallID, SiteID, QueueID, CallStatusID, PriorityID, Subject, DueDate, DateEntered) VALUES (@p0, 1, 1, 1, 2, 'Kept', GETDATE(), GETDATE())", intID)
        Dim strUpdate = "tbl_Calls SET Subject = 'Changed' WHERE CallID = " & intID.ToString
        Dim intReportID = CInt(BelroLorFixture.Scalar("INSERT INTO tbl_Reports (ReportName, Description, Report, ReportTypeID, Security, Status, CreatedBy, LastUpdated) " &
            "VALUES (@p0, @p0, @p1, 1, 2, 1, 0, GETDATE()); SELECT CAST(SCOPE_IDENTITY() AS int)", "Line break " & intID.ToString,
            "<Report><Title>Line break</Title><Query>UPDATE" & vbLf & strUpdate & "</Query></Report>"))
        Try
            ' UPDATE followed by a line break is refused as one followed by a space is: the call keeps its subject.
            s.Get("reporting_dashboard.aspx?reportid=" & intReportID.ToString)
            Assert.Equal("Kept", CStr(BelroLorFixture.Scalar("SELECT Subject FROM tbl_Calls WHERE CallID = @p0", intID)))
            ' So is a parameters query that would change data, as the report's own query is.
            BelroLorFixture.Scalar("UPDATE tbl_Reports SET Report = @p0 WHERE ReportID = @p1",
                "<Report><ParametersQuery>UPDATE " & strUpdate & "</ParametersQuery><Title>Parameters</Title><Query>SELECT 1 AS Num</Query></Report>", intReportID)
            s.Get("reporting_dashboard.aspx?reportid=" & intReportID.ToString)
            Assert.Equal("Kept", CStr(BelroLorFixture.Scalar("SELECT Subject FROM tbl_Calls WHERE CallID = @p0", intID)))
        Finally
            BelroLorFixture.Scalar("DELETE FROM tbl_Reports WHERE ReportID = @p0", intReportID)
            BelroLorFixture.Scalar("DELETE FROM tbl_Calls WHERE CallID = @p0", intID)
        End Try
    End Sub

    <Fact>
    Public Sub ReportDownload_ExcelExport_KeepsAccentedText()
        Dim s = SignedIn()
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url("report_download.aspx")), Net.HttpWebRequest)
        req.CookieContainer = s.Cookies
        req.Method = "POST"
        req.ContentType = "application/x-www-form-urlencoded"
        Dim data = Text.Encoding.UTF8.GetBytes("Extension=xls&FileName=Sales&HtmlContent=" & Uri.EscapeDataString("<table><tr><td>Café Zürich</td></tr></table>"))
        Using st = req.GetRequestStream()
            st.Write(data, 0, data.Length)
        End Using
        Using resp = CType(req.GetResponse(), Net.HttpWebResponse), ms As New MemoryStream
            Assert.Equal("application/vnd.ms-excel", resp.ContentType)
            resp.GetResponseStream().CopyTo(ms)
            Assert.Contains("<td>Café Zürich</td>", Text.Encoding.UTF8.GetString(ms.ToArray()))
        End Using
    End Sub

    ' report_download.aspx turns posted HTML into a file only for a user the site still lets in: one whose logon was
    ' withdrawn, coming back with the logon cookie alone (no session), is sent to denied.aspx.
    <Fact>
    Public Sub ReportDownload_LogonWithdrawn_Denied()
        Using u As New PagesUser(2)
            BelroLorFixture.Scalar("UPDATE tbl_Users SET LogonStatus = 0 WHERE UserID = @p0", u.UserID)
            Dim b As New BelroLorSession
            b.Cookies.Add(u.Session.Cookies.GetCookies(New Uri(BelroLorSession.Url("")))(".BELROLORAUTH"))
            Dim r = b.Send("report_download.aspx", New Dictionary(Of String, String) From {{"Extension", "xls"}, {"FileName", "Sales"}, {"HtmlContent", "<table><tr><td>Sales</td></tr></table>"}})
            Assert.EndsWith("denied.aspx", If(r.Location, ""))
        End Using
    End Sub

    <Fact>
    Public Sub Announcement_ShownToQueueMember_DisplayLogged()
        Dim s = SignedIn()
        Dim strTitle = "Maintenance window " & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim intMessageID = CInt(BelroLorFixture.Scalar("SELECT ISNULL(MAX(MessageID), 0) + 1 FROM tbl_Announcements"))
        BelroLorFixture.Scalar("INSERT INTO tbl_Announcements (MessageID, Title, Message, Active, DefaultReminder, ScheduleStart, ScheduleEnd, NotifyStart, NotifyEnd) " &
            "VALUES (@p0, @p1, @p2, 1, 1, DATEADD(hour, -1, GETDATE()), DATEADD(day, 1, GETDATE()), 1, 0)", intMessageID, strTitle, "<p>The mail server restarts at 22:00.</p>")
        ' Published to every user of queue 1.
        BelroLorFixture.Scalar("INSERT INTO tbl_AnnouncementQueueUsers (MessageID, QueueID, UserID) VALUES (@p0, 1, 0)", intMessageID)

        Dim r = s.Get("show_announcement.aspx?mode=1&sysmsgid=" & intMessageID.ToString)
        Assert.True(r.Status = 200, r.Body)
        Assert.Equal(strTitle, Field(r, "hdnMessageTitle"))
        Assert.Contains("The mail server restarts at 22:00.<br />", r.Body)
        Assert.Equal("1", Field(r, "hdnNextDisplay"))

        ' Closed with "remind me tomorrow": the display is logged with the minutes until then.
        Dim closed = Submit(s, r, New Dictionary(Of String, String) From {{"hdnNextDisplay", "1"}})
        Assert.True(closed.Status = 200, closed.Body)
        Assert.NotEqual("0", Field(closed, "hdnAnnouncementCount"))
        Dim intMinutes = CInt(BelroLorFixture.Scalar("SELECT NextMinutesDisplay FROM tbl_AnnouncementLog WHERE MessageID = @p0 AND UserID = @p1", intMessageID, _intAdminID))
        Assert.InRange(intMinutes, 1, 24 * 60)
    End Sub

    <Fact>
    Public Sub Calendar_PickerAndOutlookExport_ShowTheRecordsDates()
        Dim s = SignedIn()
        ' The date picker opens on the field's date (the administrator's region is en-US: month first).
        Dim r = s.Get("calendar.aspx?field=txtDueDate&calmode=1&currdate=" & Uri.EscapeDataString("03/14/2026 09:30 AM"))
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains("var gField = ""txtDueDate"";", r.Body)
        Assert.Contains("var gDay = 14, gMonth = 3, gYear = 2026;", r.Body)
        Assert.Contains("var gRegion = 1;", r.Body)
        Assert.DoesNotContain("id=""hours""", r.Body)

        ' A call as a calendar item for Outlook: logged now, due in two days.
        Dim strSubject = "Replace toner " & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim intCallID = LogCall(s, strSubject, "Toner of printer P4 is empty.")
        Dim datDue = CDate(BelroLorFixture.Scalar("UPDATE tbl_Calls SET DueDate = DATEADD(day, 2, DateEntered) WHERE CallID = @p0; SELECT DueDate FROM tbl_Calls WHERE CallID = @p0", intCallID))
        Dim vcal = s.Get("getvcal.aspx?recordtypeid=1&recordid=" & intCallID.ToString)
        Assert.Equal(200, vcal.Status)
        Assert.StartsWith("BEGIN:VCALENDAR", vcal.Body)
        Assert.Contains("SUMMARY;ENCODING=QUOTED-PRINTABLE:" & strSubject, vcal.Body)
        Assert.Contains("DESCRIPTION;ENCODING=QUOTED-PRINTABLE:Toner of printer P4 is empty.", vcal.Body)
        Assert.Contains("DTEND:" & datDue.ToString("yyyyMMdd\THHmmss"), vcal.Body)
        Assert.EndsWith("END:VCALENDAR", vcal.Body)
        ' A description of two lines stays one property: its line break and equals sign are quoted-printable.
        BelroLorFixture.Scalar("UPDATE tbl_Calls SET Description = @p1 WHERE CallID = @p0", intCallID, "Toner is empty.<br>Order = 2 packs")
        Assert.Contains("DESCRIPTION;ENCODING=QUOTED-PRINTABLE:Toner is empty.=0D=0AOrder =3D 2 packs" & vbCrLf, s.Get("getvcal.aspx?recordtypeid=1&recordid=" & intCallID.ToString).Body)
    End Sub

    <Fact>
    Public Sub Dashboard_MyHome_ShowsMyCallsAndLoadCounts()
        Dim s = SignedIn()
        Dim strSubject = "Dashboard check " & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim intCallID = LogCall(s, strSubject, "VPN drops every hour.")

        ' My summary: the user's open calls, this one among them.
        Dim r = s.Get("Dashboard.aspx?pagemode=1&recordtypeid=1&sortbyid=-10")
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains(">My Summary<", r.Body)
        Assert.True(Net.WebUtility.HtmlDecode(r.Body).Contains("cmdGotoRecord('" & intCallID.ToString & "', '1');"), r.Body)
        Assert.Contains(strSubject, r.Body)

        ' The page hands its counters script the user's API token (a new one at each sign-in).
        Assert.Matches("var UserSecurityToken = ""[^""]{8,}"";", r.Body)
        ' Its counters (api/SummaryCounters): one row of named counts, the user's open calls first.
        Dim strToken = Regex.Match(r.Body, "var UserSecurityToken = ""([^""]+)"";").Groups(1).Value
        Dim cn = s.Get("api/SummaryCounters/GetSummaryCounters/" & Uri.EscapeDataString(strToken) & "/1/1")
        Dim intMine = CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Calls WHERE UserID = @p0 AND CallStatusID IN (1, 2, 4, 5, 7)", _intAdminID))
        Assert.Matches("\{""CounterMode"":""10,101"",""CounterLabel"":""All Assigned To"",""CounterValue"":""" & intMine.ToString("N0", Globalization.CultureInfo.InvariantCulture) & """\}", cn.Body)
        Assert.Matches("""CounterLabel"":""My Team"",", cn.Body)
        ' Without the page mode segment the route's default (2, the global summary) is used.
        Dim cnGlobal = s.Get("api/SummaryCounters/GetSummaryCounters/" & Uri.EscapeDataString(strToken) & "/1")
        Assert.True(cnGlobal.Status = 200, cnGlobal.Status.ToString & ": " & cnGlobal.Body)
        Assert.Contains("""CounterLabel"":", cnGlobal.Body)

        ' Global summary: the open calls per assignee of every queue.
        Dim g = s.Get("Dashboard.aspx?pagemode=2&recordtypeid=1")
        Assert.True(g.Status = 200, g.Body)
        Dim intLoad = CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Calls WHERE UserID = @p0 AND CallStatusID IN (1, 2, 4, 5, 7)", _intAdminID))
        Assert.Matches("<td>System Administrator</td>\s*<td>" & intLoad.ToString & "</td>", g.Body)
        ' Back to my summary from the global one (the mode posted back): my calls show again.
        Dim back = s.PostBack(g, New Dictionary(Of String, String) From {{"hdnPageMode", "1"}})
        Assert.True(back.Status = 200, back.Body)
        Assert.Contains(strSubject, back.Body)
        ' A record type the summary does not list: no records, and the page shows.
        Dim other = s.Get("Dashboard.aspx?pagemode=1&recordtypeid=3")
        Assert.True(other.Status = 200, other.Body)
        Assert.Contains("No Records To Display", other.Body)

        ' The global summary chart's data (dashboardchart.asmx, JSON): the current calls of the active queues.
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url("dashboardchart.asmx/GlobalSummaryCount")), Net.HttpWebRequest)
        req.CookieContainer = s.Cookies
        req.Method = "POST"
        req.ContentType = "application/json; charset=utf-8"
        Dim body = Text.Encoding.UTF8.GetBytes("{}")
        Using st = req.GetRequestStream()
            st.Write(body, 0, body.Length)
        End Using
        Dim strJson As String
        Using resp = req.GetResponse(), sr As New StreamReader(resp.GetResponseStream())
            strJson = sr.ReadToEnd()
        End Using
        Dim intCurrent = CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Calls C INNER JOIN tbl_Queues Q ON Q.QueueID = C.QueueID AND Q.QueueStatus = 1 WHERE C.CallStatusID IN (1, 2, 7, 4)"))
        Assert.Matches("""RecordTypeID"":1,[^}]*""Current"":" & intCurrent.ToString & "\b", strJson)

        ' The call load page: the open calls (new, open, pending, reopened) of each user.
        Dim cl = s.Get("call_load.aspx")
        Assert.True(cl.Status = 200, cl.Body)
        Dim intUserLoad = CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_Calls WHERE UserID = @p0 AND CallStatusID IN (1, 2, 4, 7)", _intAdminID))
        Assert.Matches("<td>System Administrator</td>\s*<td>" & intUserLoad.ToString & "</td>", cl.Body)
    End Sub

    <Fact>
    Public Sub Dashboard_MyHome_ListsMyOpenTasks()
        Dim s = SignedIn()
        Dim strTag = Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim intCallID = LogCall(s, "Laptop swap " & strTag, "Swap the laptop of desk 7.")
        ' Two tasks of the call assigned to the administrator (by e-mail): one open, one completed.
        Dim strInsert = "INSERT INTO tbl_Actions (TaskID, RecordID, RecordTypeID, ActionTitle, ActionStatusID, DateEntered, AssignedToEmail) " &
            "SELECT ISNULL(MAX(TaskID), 0) + 1, @p0, 1, @p1, @p2, GETDATE(), (SELECT Email FROM tbl_Users WHERE UserID = @p3) FROM tbl_Actions"
        BelroLorFixture.Scalar(strInsert, intCallID, "Copy profile " & strTag, 3, _intAdminID)
        BelroLorFixture.Scalar(strInsert, intCallID, "Order laptop " & strTag, 1, _intAdminID)
        ' My summary's task list: the open task only.
        Dim r = s.Get("Dashboard.aspx?pagemode=1&recordtypeid=1")
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains("Copy profile " & strTag, r.Body)
        Assert.DoesNotContain("Order laptop " & strTag, r.Body)
    End Sub

    <Fact>
    Public Sub Dashboard_MyQueues_ShowsAnUnassignedCallOfMyQueue()
        Dim s = SignedIn()
        Dim strSubject = "Unassigned call " & Guid.NewGuid.ToString("N").Substring(0, 6)
        Dim intCallID = LogCall(s, strSubject, "Logged to the Service Desk queue, assigned to no one.")
        BelroLorFixture.Scalar("UPDATE tbl_Calls SET UserID = 0 WHERE CallID = @p0", intCallID)
        Dim r = s.Get("Dashboard.aspx?pagemode=3&recordtypeid=1&sortbyid=-10")
        Assert.True(r.Status = 200, r.Body)
        Assert.Contains(strSubject, r.Body)
    End Sub
End Class
