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

    ' A session signed in as the administrator.
    Private Function SignedIn() As BelroLorSession
        Dim s As New BelroLorSession
        Assert.Equal(302, s.SignIn("admin", "admin").Status)
        Return s
    End Function

    Private Shared Function Field(r As BelroLorSession.Reply, strName As String) As String
        Dim m = Regex.Match(r.Body, "<input[^>]*name=""" & strName & """[^>]*>")
        Return Net.WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ' Posts a page's form as a browser does: every enabled input (hidden, text, checked boxes), each select's
    ' selected option (else its first), each text area; then the given fields.
    Private Shared Function Submit(s As BelroLorSession, r As BelroLorSession.Reply, fields As Dictionary(Of String, String)) As BelroLorSession.Reply
        Dim form As New Dictionary(Of String, String)
        Dim dec = Function(v As String) Net.WebUtility.HtmlDecode(v)
        Dim attr = Function(tag As String, a As String) Regex.Match(tag, "\s" & a & "=""([^""]*)""").Groups(1).Value
        For Each m As Match In Regex.Matches(r.Body, "<input[^>]*>")
            Dim strName = attr(m.Value, "name"), strType = attr(m.Value, "type").ToLower
            If strName = "" OrElse m.Value.Contains("disabled=") Then Continue For
            If strType = "checkbox" OrElse strType = "radio" Then
                If m.Value.Contains("checked=") Then form(strName) = If(attr(m.Value, "value") = "", "on", dec(attr(m.Value, "value")))
            ElseIf strType <> "button" AndAlso strType <> "submit" AndAlso strType <> "file" AndAlso strType <> "image" Then
                form(strName) = dec(attr(m.Value, "value"))
            End If
        Next
        For Each m As Match In Regex.Matches(r.Body, "<select([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim strName = attr(m.Groups(1).Value, "name")
            If strName = "" OrElse m.Groups(1).Value.Contains("disabled=") Then Continue For
            Dim opts = Regex.Matches(m.Groups(2).Value, "<option([^>]*)>")
            If opts.Count = 0 Then Continue For
            Dim sel = opts.Cast(Of Match).FirstOrDefault(Function(o) o.Value.Contains("selected="))
            form(strName) = dec(attr(If(sel, opts(0)).Groups(1).Value, "value"))
        Next
        For Each m As Match In Regex.Matches(r.Body, "<textarea([^>]*)>(.*?)</textarea>", RegexOptions.Singleline)
            Dim strName = attr(m.Groups(1).Value, "name")
            If strName <> "" Then form(strName) = dec(m.Groups(2).Value)
        Next
        For Each kv In fields
            form(kv.Key) = kv.Value
        Next
        Return s.Send(r.Page, form)
    End Function

    <Fact>
    Public Sub HotNews_ItemSaved_ShowsOnHotNewsPage()
        Dim s = SignedIn()
        Dim strTitle = "Mail server move " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim r = s.Get("manage_news.aspx")
        Assert.True(r.Status = 200, r.Body)
        Dim strToday = Date.Today.ToString("yyyy-MM-dd")
        Dim saved = Submit(s, r, New Dictionary(Of String, String) From {
            {"txtTitle", strTitle}, {"txtNewsItem", "Mail is moved to the new server on Saturday."}, {"lstQueue", "1"},
            {"lstNewsColour", "2"}, {"cboxPublish", "on"}, {"hdnMemlist", "1"},
            {"startDate", strToday}, {"endDate", Date.Today.AddDays(7).ToString("yyyy-MM-dd")}})
        Assert.True(saved.Status = 200, saved.Body)
        Assert.Contains("window.close", saved.Body)
        Dim intNewsID = CInt(BelroLorFixture.Scalar("SELECT NewsID FROM tbl_HotNews WHERE NewsTitle = @p0", strTitle))
        Assert.Equal(1, CInt(BelroLorFixture.Scalar("SELECT COUNT(*) FROM tbl_HotNewsQueuePublishing WHERE NewsID = @p0 AND QueueID = 1", intNewsID)))
        Dim news = s.Get("hotnews.aspx?queueid=1")
        Assert.True(news.Status = 200, news.Body)
        Assert.Contains(strTitle, news.Body)
        Assert.Contains("Mail is moved to the new server on Saturday.", news.Body)
        Assert.Contains("#ffeb9c", news.Body)
    End Sub
End Class
