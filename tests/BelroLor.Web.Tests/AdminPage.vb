' Helpers of the 009 page tests (linked into each project): a session signed in as the administrator from the
' data script, and a form posted back as a browser posts it.
Imports System.Text.RegularExpressions

Public Module AdminPage

    ''' <summary>A session signed in as the administrator (failed tries of other tests cleared first).</summary>
    Public Function SignedIn() As BelroLorSession
        BelroLorFixture.Scalar("DELETE FROM tbl_UserLockout WHERE UserID = (SELECT UserID FROM tbl_Users WHERE Username = @p0)", "admin")
        Dim s As New BelroLorSession
        Assert.Equal(302, s.SignIn("admin", "admin").Status)
        Return s
    End Function

    ''' <summary>A page of a module without a licence key: it compiles and sends the user to LicenseRestriction.aspx
    ''' (for that module ID where one is given), which names the module.</summary>
    Public Sub AssertGate(s As BelroLorSession, strPage As String, strModule As String, Optional intModuleID As Integer = 0)
        Dim r = s.Get(strPage)
        Dim strGate = "LicenseRestriction.aspx" & If(intModuleID = 0, "", "?moduleid=" & intModuleID.ToString)
        Assert.True(r.Status = 302 AndAlso r.Location.Contains(strGate), strPage & ": " & r.Status & " " & r.Body)
        Dim gate = s.Follow(r)
        Assert.Equal(200, gate.Status)
        Assert.Contains("The " & strModule & " module is not included", gate.Body)
    End Sub

    ''' <summary>Opens a page, asserting it answers 200 (the error page's text otherwise).</summary>
    Public Function Open(s As BelroLorSession, strPage As String) As BelroLorSession.Reply
        Return Ok(s.Get(strPage))
    End Function

    Public Function Ok(r As BelroLorSession.Reply) As BelroLorSession.Reply
        Assert.True(r.Status = 200, r.Page & " " & r.Status.ToString & ": " & Regex.Replace(Regex.Replace(If(r.Body, ""), "(?s)^.*?</style>|<[^>]*>", " "), "\s+", " ").Trim)
        Return r
    End Function

    ''' <summary>The value of a page's input of that name.</summary>
    Public Function Field(r As BelroLorSession.Reply, strName As String) As String
        Dim m = Regex.Match(r.Body, "<input[^>]*name=""" & Regex.Escape(strName) & """[^>]*>")
        Return Net.WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>Posts a page's form as a browser does: every enabled input (hidden, text, checked boxes), each
    ''' select's selected option (else its first), each text area; then the given fields (Nothing removes one).</summary>
    Public Function Submit(s As BelroLorSession, r As BelroLorSession.Reply, fields As Dictionary(Of String, String)) As BelroLorSession.Reply
        Dim form As New Dictionary(Of String, String)
        Dim dec = Function(v As String) Net.WebUtility.HtmlDecode(v)
        Dim attr = Function(tag As String, a As String) Regex.Match(tag, "\s" & a & "=""([^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value
        For Each m As Match In Regex.Matches(r.Body, "<input[^>]*>", RegexOptions.IgnoreCase)
            Dim strName = attr(m.Value, "name"), strType = attr(m.Value, "type").ToLower
            If strName = "" OrElse m.Value.Contains("disabled=") Then Continue For
            If strType = "checkbox" OrElse strType = "radio" Then
                If Regex.IsMatch(m.Value, "\schecked", RegexOptions.IgnoreCase) Then form(strName) = If(attr(m.Value, "value") = "", "on", dec(attr(m.Value, "value")))
            ElseIf strType <> "button" AndAlso strType <> "submit" AndAlso strType <> "file" AndAlso strType <> "image" Then
                form(strName) = dec(attr(m.Value, "value"))
            End If
        Next
        For Each m As Match In Regex.Matches(r.Body, "<select([^>]*)>(.*?)</select>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim strName = attr(m.Groups(1).Value, "name")
            If strName = "" OrElse m.Groups(1).Value.Contains("disabled=") Then Continue For
            Dim opts = Regex.Matches(m.Groups(2).Value, "<option([^>]*)>", RegexOptions.IgnoreCase)
            If opts.Count = 0 Then Continue For
            Dim sel = opts.Cast(Of Match).FirstOrDefault(Function(o) o.Value.Contains("selected="))
            form(strName) = dec(attr(If(sel, opts(0)).Groups(1).Value, "value"))
        Next
        For Each m As Match In Regex.Matches(r.Body, "<textarea([^>]*)>(.*?)</textarea>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim strName = attr(m.Groups(1).Value, "name")
            If strName <> "" Then form(strName) = dec(m.Groups(2).Value).TrimStart(ChrW(13), ChrW(10))
        Next
        For Each kv In fields
            If kv.Value Is Nothing Then form.Remove(kv.Key) Else form(kv.Key) = kv.Value
        Next
        Return Post(s, r.Page, form)
    End Function

    ''' <summary>Posts fields to a page in the session as BelroLorSession.Send does, for forms of any size
    ''' (Uri.EscapeDataString refuses long values such as a big view state).</summary>
    Public Function Post(s As BelroLorSession, strPage As String, fields As Dictionary(Of String, String)) As BelroLorSession.Reply
        Dim req = CType(Net.WebRequest.Create(BelroLorSession.Url(strPage)), Net.HttpWebRequest)
        req.AllowAutoRedirect = False
        req.CookieContainer = s.Cookies
        req.Timeout = 180000
        req.Method = "POST"
        req.ContentType = "application/x-www-form-urlencoded"
        Dim data = Text.Encoding.UTF8.GetBytes(String.Join("&", fields.Select(Function(kv) Net.WebUtility.UrlEncode(kv.Key) & "=" & Net.WebUtility.UrlEncode(kv.Value))))
        Using st = req.GetRequestStream()
            st.Write(data, 0, data.Length)
        End Using
        Dim resp As Net.HttpWebResponse
        Try
            resp = CType(req.GetResponse(), Net.HttpWebResponse)
        Catch ex As Net.WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, Net.HttpWebResponse)
        End Try
        Using resp
            Using sr As New StreamReader(resp.GetResponseStream(), Text.Encoding.UTF8)
                Return New BelroLorSession.Reply With {.Status = CInt(resp.StatusCode), .Location = resp.Headers("Location"), .Body = sr.ReadToEnd(), .Page = strPage, .ContentType = resp.ContentType}
            End Using
        End Using
    End Function

    Public Function Int(sql As String, ParamArray values As Object()) As Integer
        Return CInt(BelroLorFixture.Scalar(sql, values))
    End Function

    Public Function Str(sql As String, ParamArray values As Object()) As String
        Dim o = BelroLorFixture.Scalar(sql, values)
        Return If(o Is Nothing OrElse IsDBNull(o), Nothing, CStr(o))
    End Function
End Module
