' Stand-in for Microsoft.Practices.EnterpriseLibrary.Data.Database (Enterprise Library Data block).
' Not the original library: a small replacement holding only the members the suite calls. Each call opens its own
' connection from the connection string and hands the work on to the ADO.NET provider of the derived class.

Namespace Microsoft.Practices.EnterpriseLibrary.Data

    ''' <summary>How UpdateDataSet reacts to a failing row.</summary>
    Public Enum UpdateBehavior
        ''' <summary>Stop at the first failing row; rows already sent stay sent.</summary>
        Standard = 0
        ''' <summary>Go on with the other rows after a failing row.</summary>
        [Continue] = 1
        ''' <summary>All rows in one transaction, rolled back when one fails.</summary>
        Transactional = 2
    End Enum

    Public MustInherit Class Database

        Private ReadOnly _connectionString As String
        Private ReadOnly _factory As DbProviderFactory

        ''' <summary>
        ''' Only an empty connection string is refused here. A Nothing factory is stored as given
        ''' and fails at the first CreateConnection or GetSqlStringCommand call, whereas the
        ''' library's constructor throws ArgumentNullException for it at once.
        ''' </summary>
        Protected Sub New(ByVal connectionString As String, ByVal dbProviderFactory As DbProviderFactory)
            If String.IsNullOrEmpty(connectionString) Then Throw New ArgumentException("The connection string is empty.", "connectionString")
            _connectionString = connectionString
            _factory = dbProviderFactory
        End Sub

        Public ReadOnly Property ConnectionString() As String
            Get
                Return _connectionString
            End Get
        End Property

        Public Overridable Function CreateConnection() As DbConnection
            Dim conn As DbConnection = _factory.CreateConnection()
            conn.ConnectionString = _connectionString
            Return conn
        End Function

        ''' <summary>Adds the parameter-name prefix of the provider ("@" for SQL Server) when it is missing.</summary>
        Public Overridable Function BuildParameterName(ByVal name As String) As String
            Return name
        End Function

        ' ---- commands ----

        Public Function GetSqlStringCommand(ByVal query As String) As DbCommand
            If String.IsNullOrEmpty(query) Then Throw New ArgumentException("The query is empty.", "query")
            Dim cmd As DbCommand = _factory.CreateCommand()
            cmd.CommandType = CommandType.Text
            cmd.CommandText = query
            Return cmd
        End Function

        Public Function GetStoredProcCommand(ByVal storedProcedureName As String) As DbCommand
            If String.IsNullOrEmpty(storedProcedureName) Then Throw New ArgumentException("The stored procedure name is empty.", "storedProcedureName")
            Dim cmd As DbCommand = _factory.CreateCommand()
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = storedProcedureName
            Return cmd
        End Function

        ' ---- parameters ----

        Public Sub AddInParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal value As Object)
            Dim p As DbParameter = NewParameter(command, name, ParameterDirection.Input, 0)
            p.DbType = dbType
            p.Value = If(value, DBNull.Value)
        End Sub

        Public Sub AddInParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal sourceColumn As String, ByVal sourceVersion As DataRowVersion)
            Dim p As DbParameter = NewParameter(command, name, ParameterDirection.Input, 0)
            p.DbType = dbType
            p.SourceColumn = sourceColumn
            p.SourceVersion = sourceVersion
        End Sub

        Public Sub AddOutParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal size As Integer)
            Dim p As DbParameter = NewParameter(command, name, ParameterDirection.Output, size)
            p.DbType = dbType
            p.Value = DBNull.Value
        End Sub

        Public Function GetParameterValue(ByVal command As DbCommand, ByVal name As String) As Object
            If command Is Nothing Then Throw New ArgumentNullException("command")
            Return command.Parameters(BuildParameterName(name)).Value
        End Function

        Protected Function NewParameter(ByVal command As DbCommand, ByVal name As String, ByVal direction As ParameterDirection, ByVal size As Integer) As DbParameter
            If command Is Nothing Then Throw New ArgumentNullException("command")
            Dim p As DbParameter = command.CreateParameter()
            p.ParameterName = BuildParameterName(name)
            p.Direction = direction
            p.Size = size
            command.Parameters.Add(p)
            Return p
        End Function

        ' ---- execution ----

        ''' <summary>Runs the command on a new open connection; the reader closes that connection when it is closed.</summary>
        Public Overridable Function ExecuteReader(ByVal command As DbCommand) As IDataReader
            If command Is Nothing Then Throw New ArgumentNullException("command")
            Dim conn As DbConnection = CreateConnection()
            Try
                conn.Open()
                command.Connection = conn
                Return command.ExecuteReader(CommandBehavior.CloseConnection)
            Catch
                conn.Close()
                Throw
            End Try
        End Function

        Public Function ExecuteReader(ByVal commandType As CommandType, ByVal commandText As String) As IDataReader
            Return ExecuteReader(CommandFor(commandType, commandText))
        End Function

        Public Function ExecuteNonQuery(ByVal command As DbCommand) As Integer
            If command Is Nothing Then Throw New ArgumentNullException("command")
            Using conn As DbConnection = CreateConnection()
                conn.Open()
                command.Connection = conn
                Try
                    Return command.ExecuteNonQuery()
                Finally
                    command.Connection = Nothing
                End Try
            End Using
        End Function

        Public Function ExecuteNonQuery(ByVal commandType As CommandType, ByVal commandText As String) As Integer
            Using cmd As DbCommand = CommandFor(commandType, commandText)
                Return ExecuteNonQuery(cmd)
            End Using
        End Function

        ''' <summary>Runs a stored procedure that takes no parameters.</summary>
        Public Function ExecuteNonQuery(ByVal storedProcedureName As String) As Integer
            Using cmd As DbCommand = GetStoredProcCommand(storedProcedureName)
                Return ExecuteNonQuery(cmd)
            End Using
        End Function

        Public Function ExecuteDataSet(ByVal command As DbCommand) As DataSet
            Dim ds As New DataSet()
            ds.Locale = Globalization.CultureInfo.InvariantCulture
            LoadDataSet(command, ds, "Table")
            Return ds
        End Function

        Public Function ExecuteDataSet(ByVal commandType As CommandType, ByVal commandText As String) As DataSet
            Using cmd As DbCommand = CommandFor(commandType, commandText)
                Return ExecuteDataSet(cmd)
            End Using
        End Function

        ''' <summary>Fills the result of the command into dataSet; the first result set goes to tableName.</summary>
        Public Sub LoadDataSet(ByVal command As DbCommand, ByVal dataSet As DataSet, ByVal tableName As String)
            If command Is Nothing Then Throw New ArgumentNullException("command")
            If dataSet Is Nothing Then Throw New ArgumentNullException("dataSet")
            If String.IsNullOrEmpty(tableName) Then Throw New ArgumentException("The table name is empty.", "tableName")
            Using conn As DbConnection = CreateConnection()
                conn.Open()
                command.Connection = conn
                Using adapter As DbDataAdapter = _factory.CreateDataAdapter()
                    adapter.SelectCommand = command
                    adapter.TableMappings.Add("Table", tableName)
                    adapter.Fill(dataSet)
                End Using
                command.Connection = Nothing
            End Using
        End Sub

        ''' <summary>Sends the added, changed and deleted rows of dataSet.Tables(tableName) with the given commands
        ''' (Nothing where that kind of change is not expected) and returns the number of rows affected.</summary>
        Public Function UpdateDataSet(ByVal dataSet As DataSet, ByVal tableName As String, ByVal insertCommand As DbCommand, ByVal updateCommand As DbCommand, ByVal deleteCommand As DbCommand, ByVal updateBehavior As UpdateBehavior) As Integer
            If dataSet Is Nothing Then Throw New ArgumentNullException("dataSet")
            If String.IsNullOrEmpty(tableName) Then Throw New ArgumentException("The table name is empty.", "tableName")
            Using conn As DbConnection = CreateConnection()
                conn.Open()
                Dim tran As DbTransaction = Nothing
                If updateBehavior = UpdateBehavior.Transactional Then tran = conn.BeginTransaction()
                Try
                    For Each cmd As DbCommand In New DbCommand() {insertCommand, updateCommand, deleteCommand}
                        If cmd IsNot Nothing Then
                            cmd.Connection = conn
                            cmd.Transaction = tran
                        End If
                    Next
                    Dim rows As Integer
                    Using adapter As DbDataAdapter = _factory.CreateDataAdapter()
                        adapter.InsertCommand = insertCommand
                        adapter.UpdateCommand = updateCommand
                        adapter.DeleteCommand = deleteCommand
                        If updateBehavior = UpdateBehavior.Continue Then adapter.ContinueUpdateOnError = True
                        rows = adapter.Update(dataSet.Tables(tableName))
                    End Using
                    If tran IsNot Nothing Then tran.Commit()
                    Return rows
                Catch
                    If tran IsNot Nothing Then tran.Rollback()
                    Throw
                Finally
                    For Each cmd As DbCommand In New DbCommand() {insertCommand, updateCommand, deleteCommand}
                        If cmd IsNot Nothing Then
                            cmd.Transaction = Nothing
                            cmd.Connection = Nothing
                        End If
                    Next
                End Try
            End Using
        End Function

        Private Function CommandFor(ByVal commandType As CommandType, ByVal commandText As String) As DbCommand
            If commandType = CommandType.StoredProcedure Then Return GetStoredProcCommand(commandText)
            Dim cmd As DbCommand = GetSqlStringCommand(commandText)
            cmd.CommandType = commandType
            Return cmd
        End Function

    End Class

End Namespace
