' Starts the web parts once for all web tests (scripts/web-start.sh, after scripts/db-up.sh and, when the
' belroLor database is missing, scripts/db-create.sh) and stops them afterwards (scripts/web-stop.sh).
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

Public Class WebHostFixture
    Implements IDisposable

    Public Const ConnectionString As String = "Data Source=127.0.0.1;Initial Catalog=belroLor;User ID=sa;Password=StandIn#1433"
    ''' <summary>
    ''' Each part is started on its own port in this order and stopped in the same order on dispose.
    ''' </summary>
    Public Shared ReadOnly Parts As String() = {"003", "004", "006", "014"}
    Public ReadOnly Root As String
    ''' <summary>
    ''' Holds the combined script output for each part whose start script exited non-zero; test
    ''' constructors assert that their part is absent.
    ''' </summary>
    Public ReadOnly StartErrors As New Dictionary(Of String, String)
    ''' <summary>Free local ports picked for this run, so the tests do not meet a copy already running.</summary>
    Private Shared ReadOnly Ports As New Dictionary(Of String, Integer)

    Public Sub New()
        Root = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test binaries until a directory holding scripts/web-start.sh is found.
        ' TrimEnd is needed because GetDirectoryName of a path ending in a separator returns that
        ' same directory.
        While Root IsNot Nothing AndAlso Not File.Exists(Path.Combine(Root, "scripts", "web-start.sh"))
            Root = Path.GetDirectoryName(Root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        ' The database scripts run only when nothing accepts connections on the SQL Server port.
        If Not PortOpen(1433) Then Bash("db-up.sh")
        ' Existence is checked through master, since connecting to a missing database would fail.
        Using c As New SqlConnection(ConnectionString.Replace("belroLor", "master"))
            c.Open()
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM master.dbo.sysdatabases WHERE name = @Name", c)
                cmd.Parameters.AddWithValue("@Name", "belroLor")
                If CInt(cmd.ExecuteScalar()) = 0 Then Bash("db-create.sh")
            End Using
        End Using
        For Each part In Parts
            ' Port 0 lets the system choose a free port. The listener is stopped at once so that
            ' the start script can bind that port.
            Dim listener As New TcpListener(IPAddress.Loopback, 0)
            listener.Start()
            ' Ports is shared because Url is Shared and tests call it without the fixture
            ' instance.
            Ports(part) = CType(listener.LocalEndpoint, IPEndPoint).Port
            listener.Stop()
            Dim output As String = ""
            ' The script gets the part and its port, e.g. "003 54321". A failed start is recorded
            ' instead of thrown, so the remaining parts still start.
            If Bash("web-start.sh", part & " " & Ports(part).ToString, output) <> 0 Then StartErrors(part) = output
        Next
    End Sub

    Public Shared Function Url(part As String, page As String) As String
        Return "http://127.0.0.1:" & Ports(part).ToString & "/" & page
    End Function

    Private Shared Function PortOpen(port As Integer) As Boolean
        Try
            Using t As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Private Function Bash(script As String, Optional arg As String = "") As Integer
        Dim output As String = ""
        Return Bash(script, arg, output)
    End Function

    Private Function Bash(script As String, arg As String, ByRef output As String) As Integer
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(Root, "scripts", script) & """ " & arg) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(psi)
            ' Standard error is drained asynchronously while standard output is read, so a child
            ' that fills either pipe cannot stall.
            Dim err = p.StandardError.ReadToEndAsync()
            output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            output &= err.Result
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>One HTTP exchange: status, headers and body (also for error statuses).</summary>
    Public Class Reply
        Public Status As Integer
        Public Headers As WebHeaderCollection
        Public Bytes As Byte()
        Public ReadOnly Property Body As String
            Get
                Return Encoding.UTF8.GetString(Bytes)
            End Get
        End Property
    End Class

    Public Shared Function Send(url As String, Optional body As String = Nothing, Optional contentType As String = "application/x-www-form-urlencoded",
                                Optional soapAction As String = Nothing) As Reply
        Dim req = CType(WebRequest.Create(url), HttpWebRequest)
        ' Redirects come back as they are, so tests can check the 302 status and the Location
        ' header.
        req.AllowAutoRedirect = False
        req.Timeout = 180000
        If soapAction IsNot Nothing Then req.Headers.Add("SOAPAction", """" & soapAction & """")
        If body IsNot Nothing Then
            req.Method = "POST"
            req.ContentType = contentType
            Dim data = Encoding.UTF8.GetBytes(body)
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
                Return New Reply With {.Status = CInt(resp.StatusCode), .Headers = resp.Headers, .Bytes = ms.ToArray()}
            End Using
        End Using
    End Function

    ''' <summary>Posts a page's form back: its hidden fields (view state) plus the given fields.</summary>
    Public Shared Function PostBack(url As String, page As String, fields As Dictionary(Of String, String)) As Reply
        Dim form As New List(Of String)
        ' Collects hidden inputs whose names start with two underscores, such as __VIEWSTATE; to
        ' match, the attributes must appear in the order type, name, id, value. Values are
        ' HTML-decoded and then URL-encoded for the form body.
        For Each m As Match In Regex.Matches(page, "<input type=""hidden"" name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            form.Add(m.Groups(1).Value & "=" & Uri.EscapeDataString(WebUtility.HtmlDecode(m.Groups(2).Value)))
        Next
        For Each kv In fields
            form.Add(Uri.EscapeDataString(kv.Key) & "=" & Uri.EscapeDataString(kv.Value))
        Next
        Return Send(url, String.Join("&", form))
    End Function

    Public Shared Function Scalar(sql As String, ParamArray values As Object()) As Object
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                ' Values bind by position: the first becomes @p0, the second @p1, so the SQL text
                ' must use those names.
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i.ToString, values(i))
                Next
                ' Returns the first column of the first row, or Nothing when no row comes back, as
                ' for an INSERT.
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each part In Parts
            ' Stops every part, including any whose start failed.
            Bash("web-stop.sh", part)
        Next
    End Sub
End Class

''' <summary>
''' xUnit creates one fixture for all classes in the web collection, passes it to their
''' constructors, disposes it after the last test and runs the tests one at a time.
''' </summary>
<CollectionDefinition("web")>
Public Class WebCollection
    Implements ICollectionFixture(Of WebHostFixture)
End Class
