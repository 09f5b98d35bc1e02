' Brings up PostgreSQL and the SQL Server stand-in (scripts/db-up.sh) once, and gives each test class a fresh database.
Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' Built once for each test class that asks for it: the constructor starts the server only when its
''' port is closed, then drops and recreates Database through master.
''' </summary>
Public Class StandInFixture
    Public Const Password As String = "StandIn#1433"
    ''' <summary>The stand-in's port: 1433 unless SQLSTANDIN_PORT says otherwise (as for scripts/db-up.sh).</summary>
    Public Shared ReadOnly Port As Integer = If(Environment.GetEnvironmentVariable("SQLSTANDIN_PORT") Is Nothing, 1433, CInt(Environment.GetEnvironmentVariable("SQLSTANDIN_PORT")))
    ''' <summary>
    ''' Dropped and recreated on each construction, so a class starts empty but all of its tests
    ''' share this one database.
    ''' </summary>
    Public ReadOnly Database As String = "StandInTests"

    Public Sub New()
        If Not PortOpen() Then
            Dim root = AppDomain.CurrentDomain.BaseDirectory
            While root IsNot Nothing AndAlso Not File.Exists(Path.Combine(root, "scripts", "db-up.sh"))
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
            End While
            Dim p = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(root, "scripts", "db-up.sh") & """") With {.UseShellExecute = False})
            ' Waits for the script to end; if the server still does not answer, Open("master")
            ' below throws.
            p.WaitForExit()
        End If
        Using c = Open("master")
            Run(c, "IF EXISTS (SELECT name FROM master.dbo.sysdatabases WHERE name = N'" & Database & "') DROP DATABASE [" & Database & "]")
            Run(c, "CREATE DATABASE [" & Database & "]")
        End Using
    End Sub

    Private Shared Function PortOpen() As Boolean
        Try
            ' Port is read once, from SQLSTANDIN_PORT when that is set; a value that is not a
            ' number makes CInt throw the first time the class is used.
            Using t As New TcpClient("127.0.0.1", Port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Shared Function ConnectionString(db As String, Optional password As String = Password) As String
        ' The string sets no Pooling, so connections are pooled, which
        ' PooledConnectionStartsAfresh depends on; password defaults to Password.
        Return "Data Source=127.0.0.1," & Port & ";Initial Catalog=" & db & ";User ID=sa;Password=" & password
    End Function

    Public Shared Function Open(db As String) As SqlConnection
        ' The connection comes back open, and the caller has to dispose it.
        Dim c As New SqlConnection(ConnectionString(db))
        c.Open()
        Return c
    End Function

    Public Function Open() As SqlConnection
        Return Open(Database)
    End Function

    Public Shared Function Run(c As SqlConnection, sql As String) As Integer
        Using cmd As New SqlCommand(sql, c)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function
End Class
