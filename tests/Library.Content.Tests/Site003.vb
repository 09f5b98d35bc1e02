' 003's knowledge base site, started once for the knowledge-base tests on a free local port against the
' tests' own database (scripts/web-start.sh with BELROLOR_DB_NAME, which points the site's KBDSN there),
' and stopped afterwards (scripts/web-stop.sh). Shares 003's run folder with other tests that start it,
' so those are not to run at the same time.
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

Public Class Site003
    Implements IDisposable

    Private ReadOnly _strRoot As String
    Public ReadOnly BaseUrl As String
    Public ReadOnly StartError As String = ""

    Public Sub New()
        Dim objDatabase As New ContentDatabase
        _strRoot = ContentDatabase.RepositoryRoot
        Dim objListener As New TcpListener(IPAddress.Loopback, 0)
        objListener.Start()
        Dim intPort As Integer = CType(objListener.LocalEndpoint, IPEndPoint).Port
        objListener.Stop()
        BaseUrl = "http://127.0.0.1:" & intPort.ToString & "/"
        Dim strOutput As String = ""
        If Bash("web-start.sh", "003 " & intPort.ToString, strOutput) <> 0 Then StartError = strOutput
    End Sub

    Private Function Bash(strScript As String, strArgs As String, ByRef strOutput As String) As Integer
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(_strRoot, "scripts", strScript) & """ " & strArgs) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("BELROLOR_DB_NAME") = ContentDatabase.Name
        Using p = Process.Start(psi)
            Dim objError = p.StandardError.ReadToEndAsync()
            strOutput = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            strOutput &= objError.Result
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>GET (strBody Nothing) or form POST of a page; the answer's text, also for error statuses.</summary>
    Public Function Send(strPage As String, Optional strBody As String = Nothing) As String
        Dim req = CType(WebRequest.Create(BaseUrl & strPage), HttpWebRequest)
        req.AllowAutoRedirect = False
        req.Timeout = 180000
        If strBody IsNot Nothing Then
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            Dim arrData = Encoding.UTF8.GetBytes(strBody)
            Using s = req.GetRequestStream()
                s.Write(arrData, 0, arrData.Length)
            End Using
        End If
        Dim resp As HttpWebResponse
        Try
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, HttpWebResponse)
        End Try
        Using resp
            Using r As New StreamReader(resp.GetResponseStream(), Encoding.UTF8)
                Return r.ReadToEnd()
            End Using
        End Using
    End Function

    ''' <summary>Posts a page's form back: its hidden fields (view state) plus the given fields.</summary>
    Public Function PostBack(strPage As String, strPageText As String, objFields As Dictionary(Of String, String)) As String
        Dim lstForm As New List(Of String)
        For Each m As Match In Regex.Matches(strPageText, "<input type=""hidden"" name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            lstForm.Add(m.Groups(1).Value & "=" & Uri.EscapeDataString(WebUtility.HtmlDecode(m.Groups(2).Value)))
        Next
        For Each kv In objFields
            lstForm.Add(Uri.EscapeDataString(kv.Key) & "=" & Uri.EscapeDataString(kv.Value))
        Next
        Return Send(strPage, String.Join("&", lstForm))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Bash("web-stop.sh", "003", "")
    End Sub
End Class

<CollectionDefinition("Site003")>
Public Class Site003Collection
    Implements ICollectionFixture(Of Site003)
End Class
