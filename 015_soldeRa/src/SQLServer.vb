' Lists the SQL Server instances that SMO can find, either across the network or as reported for a
' named computer. Each row of the returned DataTable becomes one ServerInstance. The parameterless
' overload passes an empty name, which selects the unfiltered SMO call. ServerInstance is a
' standalone holder with read/write properties and keeps no shared state.
Imports Microsoft.SqlServer.Management.Smo

Public Class SQLServer
    Public Shared Function EnumerateServers() As ServerInstance()
        Return EnumerateServers("")
    End Function

    ''' <summary>
    ''' An empty computerName uses the no-argument SMO enumeration. Any other value is passed
    ''' through as the computer to query.
    ''' </summary>
    Public Shared Function EnumerateServers(ByVal computerName As String) As ServerInstance()
        Dim servers As ServerInstance()
        Dim returnedServers As DataTable = Nothing
        If computerName.Length = 0 Then
            returnedServers = SmoApplication.EnumAvailableSqlServers()
        Else
            returnedServers = SmoApplication.EnumAvailableSqlServers(computerName)
        End If
        ' VB array sizes give the upper bound, so Count - 1 yields exactly Count slots. For
        ' example, 3 rows gives New ServerInstance(2) with indices 0 to 2, and 0 rows gives bound
        ' -1, an empty array.
        servers = New ServerInstance(returnedServers.Rows.Count - 1) {}
        For i As Integer = 0 To returnedServers.Rows.Count - 1

            Dim row As DataRow = returnedServers.Rows(i)
            Dim name As String = row("Name").ToString()
            Dim server As String = row("Server").ToString()
            Dim instance As String = row("Instance").ToString()
            ' The flags are read as text and converted with CBool, so a cell whose text is "True"
            ' or "False" converts directly.
            Dim clustered As Boolean = CBool(row("IsClustered").ToString())
            Dim local As Boolean = CBool(row("IsLocal").ToString())

            ' Slot i is filled from row i, so the array keeps the table's row order.
            servers(i) = New ServerInstance(name, server, instance, clustered, local)

        Next
        Return servers
    End Function

    ''' <summary>
    ''' Holds one enumeration row. Every property has a setter, so callers can change the values
    ''' after SQLServer.EnumerateServers has built the object.
    ''' </summary>
    Public Class ServerInstance

        Private m_name As String = ""
        Private m_server As String = ""
        Private m_instance As String = ""
        Private m_clustered As Boolean
        Private m_local As Boolean
        Public Sub New(ByVal name As String, ByVal server As String, ByVal instance As String, ByVal clustered As Boolean, ByVal local As Boolean)
            Me.m_name = name
            Me.m_server = server
            Me.m_instance = instance
            Me.m_clustered = clustered
            Me.m_local = local
        End Sub
        Public Property Name() As String
            Get
                Return m_name
            End Get
            Set(ByVal value As String)
                m_name = value
            End Set
        End Property
        Public Property Server() As String
            Get
                Return m_server
            End Get
            Set(ByVal value As String)
                m_server = value
            End Set
        End Property
        Public Property Instance() As String
            Get
                Return m_instance
            End Get
            Set(ByVal value As String)
                m_instance = value
            End Set
        End Property
        Public Property IsClustered() As Boolean
            Get
                Return m_clustered
            End Get
            Set(ByVal value As Boolean)
                m_clustered = value
            End Set
        End Property
        Public Property IsLocal() As Boolean
            Get
                Return m_local
            End Get
            Set(ByVal value As Boolean)
                m_local = value
            End Set
        End Property
    End Class
End Class
