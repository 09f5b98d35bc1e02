' Creates the belroLor database LibraryContentTests in the SQL Server stand-in once per run (scripts/db-up.sh,
' then scripts/db-create.sh: 002's script set), for the tests of the library's content classes.
Imports System.Diagnostics
Imports System.Net.Sockets

Public Class ContentDatabase
    Public Const Name As String = "LibraryContentTests"
    Public Shared ReadOnly ConnectionString As String = "Data Source=127.0.0.1;Initial Catalog=" & Name & ";User ID=sa;Password=StandIn#1433"

    Private Shared ReadOnly _objLock As New Object
    Private Shared _blnCreated As Boolean

    ''' <summary>Creates the database once per run, whichever fixture asks first.</summary>
    Public Sub New()
        SyncLock _objLock
            If _blnCreated Then Exit Sub
            If Not PortOpen() Then RunScript(RepositoryRoot, "db-up.sh")
            RunScript(RepositoryRoot, "db-create.sh")
            _blnCreated = True
        End SyncLock
    End Sub

    Public Shared ReadOnly Property RepositoryRoot As String
        Get
            Dim root = AppDomain.CurrentDomain.BaseDirectory
            While root IsNot Nothing AndAlso Not File.Exists(Path.Combine(root, "scripts", "db-create.sh"))
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
            End While
            Return root
        End Get
    End Property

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
                    cmd.Parameters.AddWithValue("@p" & i.ToString, If(arrValues(i), DBNull.Value))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>The next free number of an ID column that is no identity.</summary>
    Public Shared Function NextID(strTable As String, strColumn As String) As Integer
        Dim objMax = Scalar("SELECT MAX(" & strColumn & ") FROM " & strTable)
        Return If(IsDBNull(objMax), 0, CInt(objMax)) + 1
    End Function
End Class

<CollectionDefinition("ContentDatabase")>
Public Class ContentDatabaseCollection
    Implements ICollectionFixture(Of ContentDatabase)
End Class
