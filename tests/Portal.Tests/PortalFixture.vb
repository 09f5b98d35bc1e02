' Starts 010 (the client portal) once for the portal tests: scripts/db-up.sh, scripts/db-create.sh when the
' belroLor database is missing, scripts/mail-up.sh when the local mail host is down, then
' scripts/web-start.sh 010 on a free port; scripts/web-stop.sh 010 afterwards.
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Brings up the portal and the services it needs once for the whole "portal" test collection, and
''' gives the tests shared helpers for the database, the local mailboxes and the portal address. The
''' constructor finds the repository root by walking up from the test binaries. It then runs the
''' database and mail scripts only when their checks fail, asks the system for a free loopback port
''' and starts the portal on it. Root and Port are shared fields that the constructor sets and that
''' Bash, MailsContaining and PortalSession.Url read, so the fixture must exist before any of those
''' is used. A failed start is kept in StartError instead of being thrown, and Dispose stops the
''' portal again.
''' </summary>
Public Class PortalFixture
    Implements IDisposable

    Public Const ConnectionString As String = "Data Source=127.0.0.1;Initial Catalog=belroLor;User ID=sa;Password=StandIn#1433"
    ''' <summary>
    ''' Set once by the constructor to the folder that holds scripts/web-start.sh. Shared so the
    ''' static helpers can build script and mailbox paths from it.
    ''' </summary>
    Public Shared Root As String
    ''' <summary>
    ''' The loopback port the portal was started on. PortalSession.Url reads it, so every request
    ''' goes to this run's portal.
    ''' </summary>
    Public Shared Port As Integer
    ''' <summary>
    ''' Stays Nothing when web-start.sh exits with 0. Otherwise it holds that script's combined
    ''' output, which each test class asserts on in its constructor.
    ''' </summary>
    Public ReadOnly StartError As String = Nothing

    Public Sub New()
        ' Climbs one folder at a time from the output folder. If no ancestor has
        ' scripts/web-start.sh, GetDirectoryName eventually returns Nothing at the file-system
        ' root and the loop ends with Root as Nothing.
        Root = AppDomain.CurrentDomain.BaseDirectory
        While Root IsNot Nothing AndAlso Not File.Exists(Path.Combine(Root, "scripts", "web-start.sh"))
            Root = Path.GetDirectoryName(Root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        If Not PortOpen(1433) Then Bash("db-up.sh", "")
        ' Connects to master rather than belroLor, because belroLor may not exist yet. Replace
        ' swaps only the catalog name in the connection string.
        Using c As New SqlConnection(ConnectionString.Replace("belroLor", "master"))
            c.Open()
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM master.dbo.sysdatabases WHERE name = @Name", c)
                cmd.Parameters.AddWithValue("@Name", "belroLor")
                ' A count of 0 means the database is absent, so db-create.sh builds it before the
                ' portal starts.
                If CInt(cmd.ExecuteScalar()) = 0 Then Bash("db-create.sh", "")
            End Using
        End Using
        If Not PortOpen(2525) Then Bash("mail-up.sh", "")
        ' Binding to port 0 makes the system pick an unused port. The listener is stopped straight
        ' away so the portal can bind that port itself.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim output As String = ""
        ' web-start.sh receives the app name 010 and the chosen port as its two arguments. A
        ' nonzero exit code stores the script's output instead of throwing, so each test can fail
        ' with that text.
        If Bash("web-start.sh", "010 " & Port.ToString, output) <> 0 Then StartError = output
    End Sub

    ''' <summary>
    ''' Treats a completed TCP connect as "something is listening". A refused connection raises
    ''' SocketException and gives False; any other exception propagates.
    ''' </summary>
    Private Shared Function PortOpen(intPort As Integer) As Boolean
        Try
            Using t As New TcpClient("127.0.0.1", intPort)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs scripts/&lt;script&gt; under bash with the quoted script path followed by arg unquoted,
    ''' and returns the exit code. The output parameter receives stdout followed by stderr. Calls
    ''' that omit output simply discard it.
    ''' </summary>
    Private Shared Function Bash(script As String, arg As String, Optional ByRef output As String = "") As Integer
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(Root, "scripts", script) & """ " & arg) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        ' The portal builds Windows paths (UploadPath\<guid>_<call>\); Mono maps them with MONO_IOMAP.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(psi)
            ' Stderr is drained asynchronously while stdout is read to the end. This keeps either
            ' redirected pipe from filling up and stalling the script.
            Dim err = p.StandardError.ReadToEndAsync()
            output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' Appended only after WaitForExit, so stderr always follows the complete stdout text.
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

    ''' <summary>The text of the mails delivered to a local user's mailbox that contain the given text.</summary>
    Public Shared Function MailsContaining(strUser As String, strText As String) As List(Of String)
        ' Delivery is asynchronous, so the Maildir new folder is scanned up to 20 times with a 250
        ' ms pause between scans, about five seconds in all. It returns as soon as one scan finds
        ' a match. A missing folder counts as no mail, and after the last scan the list may be
        ' empty.
        Dim found As New List(Of String)
        Dim dir = Path.Combine(Root, ".run", "mail", "mail", strUser, "Maildir", "new")
        For i = 1 To 20
            If Directory.Exists(dir) Then
                For Each f In Directory.GetFiles(dir)
                    Dim strMail = File.ReadAllText(f)
                    If strMail.Contains(strText) Then found.Add(strMail)
                Next
            End If
            If found.Count > 0 Then Exit For
            Threading.Thread.Sleep(250)
        Next
        Return found
    End Function

    ''' <summary>
    ''' Runs once, when xUnit disposes the collection fixture after the last test in the "portal"
    ''' collection.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Bash("web-stop.sh", "010")
    End Sub
End Class

''' <summary>A browser session on the portal: keeps its cookies, does not follow redirects.</summary>
Public Class PortalSession
    ''' <summary>
    ''' One container for the life of the session, so the logon cookie set by one request is sent
    ''' with every later request.
    ''' </summary>
    Public ReadOnly Cookies As New CookieContainer

    ''' <summary>
    ''' Status is the numeric HTTP code and Location is the redirect header, Nothing when absent.
    ''' Body is the response decoded as UTF-8, and Bytes keeps the raw content for binary downloads.
    ''' </summary>
    Public Class Reply
        Public Status As Integer
        Public Location As String
        Public Body As String
        Public Bytes As Byte()
    End Class

    Public Shared Function Url(page As String) As String
        Return "http://127.0.0.1:" & PortalFixture.Port.ToString & "/" & page
    End Function

    Public Function [Get](page As String) As Reply
        Return Send(page, Nothing)
    End Function

    ''' <summary>Posts the fields, with the file (field name, file name, text) as a form with a file box sends it when one is given.</summary>
    Public Function Send(page As String, fields As Dictionary(Of String, String), Optional file As Tuple(Of String, String, String) = Nothing) As Reply
        ' fields Nothing sends a GET. Any fields dictionary, even an empty one, sends a POST,
        ' URL-encoded by default or multipart when a file is given.
        Dim req = CType(WebRequest.Create(Url(page)), HttpWebRequest)
        ' Redirects are not followed, so tests can check the 302 status and its Location
        ' themselves or step through them with Follow.
        req.AllowAutoRedirect = False
        req.CookieContainer = Cookies
        ' 180000 ms is three minutes, leaving room for the first request to a freshly started
        ' portal.
        req.Timeout = 180000
        If fields IsNot Nothing Then
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            ' Each key and value is percent-encoded, so {"txtSubject", "a b"} becomes
            ' txtSubject=a%20b, and pairs are joined with &.
            Dim data = Encoding.UTF8.GetBytes(String.Join("&", fields.Select(Function(kv) Uri.EscapeDataString(kv.Key) & "=" & Uri.EscapeDataString(kv.Value))))
            If file IsNot Nothing Then
                ' A fresh GUID in the boundary keeps it from appearing inside any field or file
                ' text.
                Dim b = "portaltest" & Guid.NewGuid.ToString("N")
                req.ContentType = "multipart/form-data; boundary=" & b
                Dim body As New StringBuilder
                For Each kv In fields
                    ' Multipart parts carry field values as raw text, without the percent-encoding
                    ' used above.
                    body.Append("--" & b & vbCrLf & "Content-Disposition: form-data; name=""" & kv.Key & """" & vbCrLf & vbCrLf & kv.Value & vbCrLf)
                Next
                ' The file part always goes last, is labelled text/plain, and is followed by the
                ' closing boundary with its trailing "--".
                body.Append("--" & b & vbCrLf & "Content-Disposition: form-data; name=""" & file.Item1 & """; filename=""" & file.Item2 & """" & vbCrLf &
                            "Content-Type: text/plain" & vbCrLf & vbCrLf & file.Item3 & vbCrLf & "--" & b & "--" & vbCrLf)
                ' Replaces the URL-encoded body built above, so only the multipart form is sent.
                data = Encoding.UTF8.GetBytes(body.ToString())
            End If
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
            Using ms As New MemoryStream()
                resp.GetResponseStream().CopyTo(ms)
                ' Bytes and Body come from the same buffered content, so a text page and a file
                ' download can both be checked.
                Return New Reply With {.Status = CInt(resp.StatusCode), .Location = resp.Headers("Location"), .Bytes = ms.ToArray(),
                    .Body = Encoding.UTF8.GetString(ms.ToArray())}
            End Using
        End Using
    End Function

    ''' <summary>Follows a reply's redirects (up to five) and gives the last reply with the page it came from.</summary>
    Public Function Follow(r As Reply, ByRef page As String) As Reply
        ' Issues at most five GETs and stops at the first reply that is not 302. Other redirect
        ' codes are returned as they are.
        For i = 1 To 5
            If r.Status <> 302 Then Exit For
            ' Resolves Location against the current page and keeps only the path without its
            ' leading slash. For example, page "logon1.aspx" with Location "main.aspx" gives
            ' "main.aspx". Any query string in Location is dropped, because AbsolutePath excludes
            ' it.
            page = New Uri(New Uri(Url(page)), r.Location).AbsolutePath.TrimStart("/"c)
            r = [Get](page)
        Next
        Return r
    End Function

    ''' <summary>Posts a page's form back: its hidden fields (view state and the page's own) plus the given fields.</summary>
    Public Function PostBack(page As String, html As String, fields As Dictionary(Of String, String), Optional file As Tuple(Of String, String, String) = Nothing) As Reply
        Dim form As New Dictionary(Of String, String)
        ' Only double-quoted type="hidden" inputs are picked up. The attribute order inside the
        ' tag does not matter.
        For Each m As Match In Regex.Matches(html, "<input[^>]*type=""hidden""[^>]*>")
            Dim name = Regex.Match(m.Value, "name=""([^""]*)""").Groups(1).Value
            ' Inputs without a name are skipped, and a missing value becomes "". Values are
            ' HTML-decoded so that encoded characters such as &amp; are posted as the page meant
            ' them. A later duplicate name overwrites an earlier one.
            If name <> "" Then form(name) = WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        ' Given fields are applied after the hidden ones, so a test can override a hidden field
        ' such as txtPageNum by using the same name.
        For Each kv In fields
            form(kv.Key) = kv.Value
        Next
        ' form is never Nothing here, so a postback is always a POST, even when no hidden fields
        ' were found.
        Return Send(page, form, file)
    End Function
End Class

''' <summary>
''' Test classes marked Collection("portal") share the single PortalFixture instance, and xUnit runs
''' the tests of one collection one after another rather than in parallel.
''' </summary>
<CollectionDefinition("portal")>
Public Class PortalCollection
    Implements ICollectionFixture(Of PortalFixture)
End Class
