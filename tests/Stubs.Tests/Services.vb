' Starts the services the tests need, once per test class: the SQL Server stand-in (scripts/db-up.sh) with a fresh
' database, and the local mail host (scripts/mail-up.sh).
Imports System.Diagnostics
Imports System.Net.Sockets

Friend Module Services

    ''' <summary>
    ''' The port is probed by opening a TCP connection to the loopback address. Only a
    ''' SocketException counts as closed; any other error propagates.
    ''' </summary>
    Friend Function PortOpen(ByVal port As Integer) As Boolean
        Try
            Using t As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An unset or empty variable gives the default, and a value that is not a number makes CInt
    ''' throw instead of falling back.
    ''' </summary>
    Friend Function EnvPort(ByVal name As String, ByVal defaultPort As Integer) As Integer
        Dim v As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(v), defaultPort, CInt(v))
    End Function

    ''' <summary>Runs scripts/&lt;name&gt; of the repository this test assembly was built in.</summary>
    Friend Sub RunScript(ByVal name As String)
        ' The search walks up from the output folder until it finds a folder holding scripts/name.
        ' For a base of /repo/tests/bin/ it checks /repo/tests/bin/, then /repo/tests, then /repo,
        ' and it stops with Nothing above the file-system root.
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While root IsNot Nothing AndAlso Not File.Exists(Path.Combine(root, "scripts", name))
            ' Without the trim, the first step would only drop the trailing separator and would
            ' not move up to the parent.
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        If root Is Nothing Then Throw New FileNotFoundException("scripts/" & name & " not found above " & AppDomain.CurrentDomain.BaseDirectory)
        ' The script path is quoted so that a path with spaces reaches bash as one argument, and
        ' WaitForExit blocks the fixture until the script finishes.
        Dim p As Process = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(root, "scripts", name) & """") With {.UseShellExecute = False})
        p.WaitForExit()
        If p.ExitCode <> 0 Then Throw New InvalidOperationException("scripts/" & name & " failed with exit code " & p.ExitCode)
    End Sub

End Module

Public Class SqlStandInFixture
    Public Shared ReadOnly Port As Integer = EnvPort("SQLSTANDIN_PORT", 1433)
    Public Const Database As String = "StubsTests"

    Public Sub New()
        ' The script runs only when nothing answers on the port. The database is then dropped and
        ' recreated through master, so each fixture instance starts from an empty database.
        If Not PortOpen(Port) Then RunScript("db-up.sh")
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
        ' The password comes from SQLSTANDIN_SA_PASSWORD when that variable is set and falls back
        ' to a built-in default otherwise.
        Return "Data Source=127.0.0.1," & Port & ";Initial Catalog=" & db & ";User ID=sa;Password=" & If(Environment.GetEnvironmentVariable("SQLSTANDIN_SA_PASSWORD"), "StandIn#1433")
    End Function
End Class

Public Class MailHostFixture
    Public Shared ReadOnly SmtpPort As Integer = EnvPort("MAIL_SMTP_PORT", 2525)
    Public Shared ReadOnly Pop3Port As Integer = EnvPort("MAIL_POP3_PORT", 1110)
    Public Shared ReadOnly ImapPort As Integer = EnvPort("MAIL_IMAP_PORT", 1143)
    ''' <summary>
    ''' Shared fields initialise in declaration order, so SmtpPort is already set here: 2525 gives
    ''' 2526, and a MAIL_SMTP_PORT of 3000 gives 3001.
    ''' </summary>
    Public Shared ReadOnly SmtpsPort As Integer = EnvPort("MAIL_SMTPS_PORT", SmtpPort + 1)
    Public Shared ReadOnly Pop3sPort As Integer = EnvPort("MAIL_POP3S_PORT", Pop3Port + 1)
    Public Shared ReadOnly ImapsPort As Integer = EnvPort("MAIL_IMAPS_PORT", ImapPort + 1)

    Public Sub New()
        ' The script runs if any one of the six ports is closed, and AndAlso stops probing at the
        ' first closed one.
        If Not (PortOpen(SmtpPort) AndAlso PortOpen(Pop3Port) AndAlso PortOpen(ImapPort) AndAlso PortOpen(SmtpsPort) AndAlso
                PortOpen(Pop3sPort) AndAlso PortOpen(ImapsPort)) Then RunScript("mail-up.sh")
    End Sub
End Class
