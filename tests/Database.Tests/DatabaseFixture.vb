' Brings up PostgreSQL and the SQL Server stand-in (scripts/db-up.sh) when port 1433 is closed, then
' creates a test database from 002's script set with the same code as scripts/db-create.sh.
Imports System.Diagnostics
Imports System.Net.Sockets

Public Class DatabaseFixture
    Public Const Server As String = "127.0.0.1,1433"
    Public Const Login As String = "sa"
    Public ReadOnly Password As String = If(Environment.GetEnvironmentVariable("SQLSTANDIN_SA_PASSWORD"), "StandIn#1433")
    Public Const Database As String = "belroLorDatabaseTests"
    Public ReadOnly Root As String

    Public Sub New()
        Root = AppDomain.CurrentDomain.BaseDirectory
        While Root IsNot Nothing AndAlso Not File.Exists(Path.Combine(Root, "scripts", "db-create.sh"))
            Root = Path.GetDirectoryName(Root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        If Not PortOpen() Then
            Dim p = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(Root, "scripts", "db-up.sh") & """") With {.UseShellExecute = False})
            p.WaitForExit()
        End If
        DbCreate.Program.CreateDatabase(ScriptFolder, Server, Database, Login, Password)
    End Sub

    Public ReadOnly Property ScriptFolder As String
        Get
            Return Path.Combine(Root, "002_belroLorSMC", "src", "SQLScripts")
        End Get
    End Property

    Private Shared Function PortOpen() As Boolean
        Try
            Using t As New TcpClient("127.0.0.1", 1433)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Function Open() As SqlConnection
        Dim c As New SqlConnection("Data Source=" & Server & ";Initial Catalog=" & Database & ";User ID=" & Login & ";Password=" & Password)
        c.Open()
        Return c
    End Function

    Public Function Scalar(sql As String) As Object
        Using c = Open(), cmd As New SqlCommand(sql, c)
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Class

<CollectionDefinition("Database")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of DatabaseFixture)
End Class
