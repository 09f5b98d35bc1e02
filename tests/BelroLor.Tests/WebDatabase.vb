' Creates the belroLor database BelroLorWebTests in the SQL Server stand-in once per run (scripts/db-up.sh,
' then scripts/db-create.sh: 002's script set), for the tests of the classes 009's pages use.
Imports System.Diagnostics
Imports System.Net.Sockets

Public Class WebDatabase
    Public Const Name As String = "BelroLorWebTests"
    Public Shared ReadOnly ConnectionString As String = "Data Source=127.0.0.1;Initial Catalog=" & Name & ";User ID=sa;Password=StandIn#1433"

    Public Sub New()
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        While root IsNot Nothing AndAlso Not File.Exists(Path.Combine(root, "scripts", "db-create.sh"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        If Not PortOpen() Then RunScript(root, "db-up.sh")
        RunScript(root, "db-create.sh")
    End Sub

    Private Shared Sub RunScript(root As String, script As String)
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(root, "scripts", script) & """") With {.UseShellExecute = False}
        psi.EnvironmentVariables("BELROLOR_DB_NAME") = Name
        Using p = Process.Start(psi)
            p.WaitForExit()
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

    ''' <summary>Runs one statement with @p0, @p1, ... as its values; returns the first column of the first row.</summary>
    Public Shared Function Scalar(strSQL As String, ParamArray arrValues() As Object) As Object
        Using cn As New SqlConnection(ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand(strSQL, cn)
                For i As Integer = 0 To arrValues.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i.ToString, arrValues(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function
End Class

<CollectionDefinition("WebDatabase")>
Public Class WebDatabaseCollection
    Implements ICollectionFixture(Of WebDatabase)
End Class
