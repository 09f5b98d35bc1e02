' What the tests run against: the SQL Server stand-in (scripts/db-up.sh) with a fresh database, and a local mail host
' of their own (scripts/mail-up.sh in .run/mail-stubs009, on ports of their own, so other test runs keep theirs).
Imports System.Diagnostics
Imports System.Net.Sockets

Friend Module Services

    Friend Function PortOpen(ByVal port As Integer) As Boolean
        Try
            Using t As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Friend Function RepoRoot() As String
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While root IsNot Nothing AndAlso Not File.Exists(Path.Combine(root, "scripts", "db-up.sh"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        If root Is Nothing Then Throw New FileNotFoundException("scripts/ not found above " & AppDomain.CurrentDomain.BaseDirectory)
        Return root
    End Function

    ''' <summary>Runs scripts/&lt;name&gt; with the given environment.</summary>
    Friend Sub RunScript(ByVal name As String, Optional ByVal env As Dictionary(Of String, String) = Nothing)
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(RepoRoot(), "scripts", name) & """") With {.UseShellExecute = False}
        If env IsNot Nothing Then
            For Each kv In env
                psi.EnvironmentVariables(kv.Key) = kv.Value
            Next
        End If
        Dim p As Process = Process.Start(psi)
        p.WaitForExit()
        If p.ExitCode <> 0 Then Throw New InvalidOperationException("scripts/" & name & " failed with exit code " & p.ExitCode)
    End Sub

End Module

Public Class DatabaseFixture
    Public Const Database As String = "Stubs009Tests"

    Public Sub New()
        If Not PortOpen(1433) Then RunScript("db-up.sh")
        Using c As New SqlConnection(ConnectionString("master"))
            c.Open()
            Using cmd As New SqlCommand("IF EXISTS (SELECT name FROM master.dbo.sysdatabases WHERE name = N'" & Database & "') DROP DATABASE [" & Database & "]", c)
                cmd.ExecuteNonQuery()
            End Using
            Using cmd As New SqlCommand("CREATE DATABASE [" & Database & "]", c)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Shared Function ConnectionString(Optional ByVal db As String = Database) As String
        Return "Data Source=127.0.0.1;Initial Catalog=" & db & ";User ID=sa;Password=" & If(Environment.GetEnvironmentVariable("SQLSTANDIN_SA_PASSWORD"), "StandIn#1433")
    End Function
End Class

Public Class MailHostFixture
    Implements IDisposable

    Public Const SmtpPort As Integer = 2925
    Public Const Pop3Port As Integer = 1510
    Public Const ImapPort As Integer = 1543
    Public Const User As String = "mb009"
    Public Const Password As String = "mb009-pw"

    Private ReadOnly _env As New Dictionary(Of String, String) From {
        {"MAIL_RUN", Path.Combine(RepoRoot(), ".run", "mail-stubs009")},
        {"MAIL_SMTP_PORT", SmtpPort.ToString()},
        {"MAIL_POP3_PORT", Pop3Port.ToString()},
        {"MAIL_IMAP_PORT", ImapPort.ToString()},
        {"MAIL_USERS", User & ":" & Password}}

    Public Sub New()
        RunScript("mail-up.sh", _env)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(RepoRoot(), "scripts", "mail-up.sh") & """ stop") With {.UseShellExecute = False}
        For Each kv In _env
            psi.EnvironmentVariables(kv.Key) = kv.Value
        Next
        Process.Start(psi).WaitForExit()
    End Sub
End Class
