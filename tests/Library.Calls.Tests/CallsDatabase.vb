' Brings up the SQL Server stand-in (scripts/db-up.sh) and creates a belroLor database of its own for these tests
' with the suite's script set (scripts/db-create.sh), once per test run.
Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' One instance is shared by every test class in the "CallsDatabase" collection; the constructor
''' prepares the database, and the query helpers let tests read the tables behind the library
''' classes directly.
''' </summary>
Public Class CallsDatabase
    Public Const Name As String = "CallsTests"
    Public ReadOnly ConnectionString As String = "Data Source=127.0.0.1,1433;Initial Catalog=" & Name & ";User ID=sa;Password=StandIn#1433;"

    Public Sub New()
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        ' Climbs from the test binaries' folder toward the file system root until it finds a
        ' folder that holds scripts/db-create.sh.
        While root IsNot Nothing AndAlso Not File.Exists(Path.Combine(root, "scripts", "db-create.sh"))
            ' BaseDirectory ends with a separator, and GetDirectoryName of such a path returns the
            ' same folder, so the separator is trimmed first to really move up a level.
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        If Not PortOpen() Then RunScript(root, "db-up.sh")
        RunScript(root, "db-create.sh", Name)
    End Sub

    Private Shared Sub RunScript(root As String, script As String, Optional database As String = Nothing)
        ' The script path is quoted so that a checkout path with spaces stays one argument;
        ' UseShellExecute must be False for EnvironmentVariables to take effect.
        Dim info As New ProcessStartInfo("bash", """" & Path.Combine(root, "scripts", script) & """") With {.UseShellExecute = False}
        If database IsNot Nothing Then info.EnvironmentVariables("BELROLOR_DB_NAME") = database
        Using p = Process.Start(info)
            p.WaitForExit()
            ' A failing script throws out of the constructor, so every test in the collection
            ' fails instead of running without a database.
            If p.ExitCode <> 0 Then Throw New InvalidOperationException(script & " failed with exit code " & p.ExitCode)
        End Using
    End Sub

    Private Shared Function PortOpen() As Boolean
        Try
            Using t As New TcpClient("127.0.0.1", 1433)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Function Scalar(sql As String, ParamArray parameters() As SqlParameter) As Object
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                cmd.Parameters.AddRange(parameters)
                Dim v = cmd.ExecuteScalar()
                ' Detaches the caller's SqlParameter objects, because ADO.NET refuses to add a
                ' parameter that still belongs to another command's collection.
                cmd.Parameters.Clear()
                Return v
            End Using
        End Using
    End Function

    Public Function Table(sql As String, ParamArray parameters() As SqlParameter) As DataTable
        Dim t As New DataTable
        Using c As New SqlConnection(ConnectionString)
            Using cmd As New SqlCommand(sql, c)
                cmd.Parameters.AddRange(parameters)
                ' No Open call is needed here: Fill opens the closed connection itself and closes
                ' it again afterwards.
                Using a As New SqlDataAdapter(cmd)
                    a.Fill(t)
                End Using
                cmd.Parameters.Clear()
            End Using
        End Using
        Return t
    End Function

    Public Function Run(sql As String, ParamArray parameters() As SqlParameter) As Integer
        Using c As New SqlConnection(ConnectionString)
            c.Open()
            Using cmd As New SqlCommand(sql, c)
                cmd.Parameters.AddRange(parameters)
                Dim n = cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
                Return n
            End Using
        End Using
    End Function
End Class

''' <summary>
''' xUnit builds one CallsDatabase for all classes tagged with this collection name and runs those
''' classes' tests one at a time, not in parallel.
''' </summary>
<CollectionDefinition("CallsDatabase")>
Public Class CallsDatabaseCollection
    Implements ICollectionFixture(Of CallsDatabase)
End Class
