' Starts 009 (BelroLor) once for the tests: scripts/db-up.sh, scripts/db-create.sh when the belroLor database
' is missing, then scripts/web-start.sh 009 on a free port; scripts/web-stop.sh 009 afterwards.
' BELROLOR_TEST_PORT: use a site already started on that port instead.
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

Public Class BelroLorFixture
    Implements IDisposable

    Public Const ConnectionString As String = "Data Source=127.0.0.1;Initial Catalog=belroLor;User ID=sa;Password=StandIn#1433"
    Public Shared Root As String
    Public Shared Port As Integer
    Public ReadOnly StartError As String = Nothing
    Private ReadOnly _blnStarted As Boolean

    Public Sub New()
        Root = AppDomain.CurrentDomain.BaseDirectory
        While Root IsNot Nothing AndAlso Not File.Exists(Path.Combine(Root, "scripts", "web-start.sh"))
            Root = Path.GetDirectoryName(Root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        If Not PortOpen(1433) Then Bash("db-up.sh", "")
        Using c As New SqlConnection(ConnectionString.Replace("belroLor", "master"))
            c.Open()
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM master.dbo.sysdatabases WHERE name = @Name", c)
                cmd.Parameters.AddWithValue("@Name", "belroLor")
                If CInt(cmd.ExecuteScalar()) = 0 Then Bash("db-create.sh", "")
            End Using
        End Using
        If Environment.GetEnvironmentVariable("BELROLOR_TEST_PORT") <> "" Then
            Port = CInt(Environment.GetEnvironmentVariable("BELROLOR_TEST_PORT"))
            Exit Sub
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim output As String = ""
        If Bash("web-start.sh", "009 " & Port.ToString, output) <> 0 Then StartError = output
        _blnStarted = True
    End Sub

    Private Shared Function PortOpen(intPort As Integer) As Boolean
        Try
            Using t As New TcpClient("127.0.0.1", intPort)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Private Shared Function Bash(script As String, arg As String, Optional ByRef output As String = "") As Integer
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(Root, "scripts", script) & """ " & arg) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(psi)
            Dim err = p.StandardError.ReadToEndAsync()
            output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            output &= err.Result
            Return p.ExitCode
        End Using
    End Function

    Public Shared Function Scalar(sql As String, ParamArray values As Object()) As Object
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i.ToString, values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If _blnStarted Then Bash("web-stop.sh", "009")
    End Sub
End Class

''' <summary>A browser session on the site: keeps its cookies, does not follow redirects.</summary>
Public Class BelroLorSession
    Public ReadOnly Cookies As New CookieContainer

    Public Class Reply
        Public Status As Integer
        Public Location As String
        Public Body As String
        Public Page As String
        Public ContentType As String
    End Class

    Public Shared Function Url(page As String) As String
        Return "http://127.0.0.1:" & BelroLorFixture.Port.ToString & "/" & page
    End Function

    Public Function [Get](page As String) As Reply
        Return Send(page, Nothing)
    End Function

    Public Function Send(page As String, fields As Dictionary(Of String, String)) As Reply
        Dim req = CType(WebRequest.Create(Url(page)), HttpWebRequest)
        req.AllowAutoRedirect = False
        req.CookieContainer = Cookies
        req.Timeout = 180000
        If fields IsNot Nothing Then
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            Dim data = Encoding.UTF8.GetBytes(String.Join("&", fields.Select(Function(kv) Uri.EscapeDataString(kv.Key) & "=" & Uri.EscapeDataString(kv.Value))))
            Using s = req.GetRequestStream()
                s.Write(data, 0, data.Length)
            End Using
        End If
        Dim resp As HttpWebResponse
        Try
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, HttpWebResponse)
        End Try
        Using resp
            Using sr As New StreamReader(resp.GetResponseStream(), Encoding.UTF8)
                Return New Reply With {.Status = CInt(resp.StatusCode), .Location = resp.Headers("Location"), .Body = sr.ReadToEnd(), .Page = page, .ContentType = resp.ContentType}
            End Using
        End Using
    End Function

    ''' <summary>Follows a reply's redirects (up to eight); the last reply's Page is where it came from.</summary>
    Public Function Follow(r As Reply) As Reply
        For i = 1 To 8
            If r.Status <> 302 Then Exit For
            r = [Get](New Uri(New Uri(Url(r.Page)), r.Location).PathAndQuery.TrimStart("/"c))
        Next
        Return r
    End Function

    ''' <summary>Posts a page's form back: its hidden fields (view state and the page's own) plus the given fields.</summary>
    Public Function PostBack(r As Reply, fields As Dictionary(Of String, String)) As Reply
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(r.Body, "<input[^>]*type=""hidden""[^>]*>")
            Dim name = Regex.Match(m.Value, "name=""([^""]*)""").Groups(1).Value
            If name <> "" Then form(name) = WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        For Each kv In fields
            form(kv.Key) = kv.Value
        Next
        Return Send(r.Page, form)
    End Function

    ''' <summary>Opens the start page, is sent to the sign-in page, and signs in there with the captcha's code read
    ''' from its picture (or the given code). Gives the reply to the sign-in post.</summary>
    Public Function SignIn(strUsername As String, strPassword As String, Optional strCode As String = Nothing, Optional blnRemember As Boolean = False) As Reply
        Dim logon = Follow([Get]("default.aspx"))
        Assert.StartsWith("logon2.aspx", logon.Page)
        Return PostLogon(logon, strUsername, strPassword, strCode, blnRemember)
    End Function

    ''' <summary>Posts the sign-in form of a logon2.aspx reply.</summary>
    Public Function PostLogon(logon As Reply, strUsername As String, strPassword As String, Optional strCode As String = Nothing, Optional blnRemember As Boolean = False) As Reply
        If strCode Is Nothing Then
            Dim strPng = Regex.Match(logon.Body, "data:image/png;base64,([^""]+)").Groups(1).Value
            strCode = CaptchaReader.Read(Convert.FromBase64String(strPng))
        End If
        Dim fields As New Dictionary(Of String, String) From {
            {"hdnLoginType", "0"}, {"txtUsername", strUsername}, {"txtPassword", strPassword}, {"txtVerifyCode", strCode}}
        If blnRemember Then fields("chkRememberMe") = "on"
        Return PostBack(logon, fields)
    End Function
End Class

<CollectionDefinition("belrolor")>
Public Class BelroLorCollection
    Implements ICollectionFixture(Of BelroLorFixture)
End Class
