' Stand-in for SQL Server: runs T-SQL batches, sp_executesql and stored procedures for one session.
' Plain statements are translated and run in PostgreSQL; variables, IF/ELSE, WHILE, RETURN, EXEC and
' procedure calls are carried out here, statement by statement.
Imports System.Collections.Concurrent
Imports System.Globalization
Imports Npgsql

''' <summary>
''' Imitates a SQL Server session over a PostgreSQL connection. Batches, RPC calls and transaction
''' requests are parsed into statements. Control flow, variables, EXEC and procedure calls run here,
''' while each plain statement is translated and sent to PostgreSQL, and its rows or count go back
''' as TDS tokens. Variables live in a Scope made per batch, procedure call or dynamic SQL, and that
''' Scope also renders them into translated SQL. RETURN, BREAK and CONTINUE travel as ReturnSignal
''' and LoopSignal exceptions up to the call or loop that handles them. Transaction depth, NOCOUNT,
''' IDENTITY_INSERT tables, savepoints and prepared handles belong to one Executor, while parsed
''' procedure bodies are shared by all of them.
''' </summary>
Public Class VarInfo
    Public Type As Translator.SqlTypeInfo
    Public Value As Object = DBNull.Value
    ''' <summary>A table variable: the temporary table that holds it.</summary>
    Public TableName As String
End Class

Public Class ReturnSignal
    Inherits Exception
    Public Value As Integer
    Public Sub New(v As Integer)
        Value = v
    End Sub
End Class

Public Class LoopSignal
    Inherits Exception
    Public IsBreak As Boolean
    Public Sub New(isBreak As Boolean)
        Me.IsBreak = isBreak
    End Sub
End Class

Public Class Executor
    Private ReadOnly _s As TdsSession
    Private _procDepth As Integer
    Private _noCount As Boolean
    ''' <summary>SET QUOTED_IDENTIFIER: OFF reads "..." in the session's batches as a string, as SQL Server does. A session
    ''' starts with it OFF, the DB-Library default the suite's SQL was written for (009's hot news joins with ",").</summary>
    Public QuotedIdentifier As Boolean
    Private _tranCount As Integer
    Private _rowCount As Long
    Private ReadOnly _identityInsert As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _savepoints As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _prepared As New Dictionary(Of Integer, Tuple(Of String, String))
    Private Shared ReadOnly ParsedBodies As New ConcurrentDictionary(Of String, List(Of Stmt))()

    Public Sub New(session As TdsSession)
        _s = session
        Translator.QuotedStrings = Not QuotedIdentifier
    End Sub

    Private ReadOnly Property Pg As NpgsqlConnection
        Get
            Return _s.Pg
        End Get
    End Property

    ' ---------------- scope and translation context ----------------

    Private Class Scope
        Implements ITranslateContext
        Public Vars As New Dictionary(Of String, VarInfo)(StringComparer.OrdinalIgnoreCase)
        Public TableVars As New List(Of String)
        Public Seen As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Public Owner As Executor

        Public Function RenderVariable(name As String) As String Implements ITranslateContext.RenderVariable
            Dim v As VarInfo = Nothing
            If Not Vars.TryGetValue(name, v) Then Throw New TSqlException(137, "Must declare the scalar variable """ & name & """.", 15)
            If v.TableName IsNot Nothing Then Return Translator.QuoteIdent(v.TableName)
            Dim lit = Translator.ValueLiteral(v.Value)
            ' a NULL string stays untyped, as a string value does, so it fits any column; other NULLs keep their type
            If (v.Value Is Nothing OrElse TypeOf v.Value Is DBNull) AndAlso v.Type IsNot Nothing AndAlso Not v.Type.IsString Then Return "CAST(NULL AS " & v.Type.PgType & ")"
            Return lit
        End Function

        Public Function RowCount() As Long Implements ITranslateContext.RowCount
            Return Owner._rowCount
        End Function

        Public Function TranCount() As Integer Implements ITranslateContext.TranCount
            Return Owner._tranCount
        End Function

        Public Sub SeeName(name As String) Implements ITranslateContext.SeeName
            Dim l = name.ToLowerInvariant()
            If Not Seen.ContainsKey(l) Then Seen(l) = name
        End Sub
    End Class

    Private Function NewScope() As Scope
        Return New Scope With {.Owner = Me}
    End Function

    ' ---------------- session ----------------

    Public Sub UseDatabase(name As String)
        Dim real = Catalog.DatabaseName(Pg, name)
        If real Is Nothing Then Throw New TSqlException(911, "Database '" & name & "' does not exist. Make sure that the name is entered correctly.")
        Run("SET search_path TO " & Catalog.SchemaOf(real) & ", public")
        Run("SET tds.version = '" & TdsSession.ServerVersion.ToString() & "'")
        _s.Database = real
    End Sub

    Public Sub ResetSession()
        _noCount = False
        If _tranCount > 0 Then
            Try
                Run("ROLLBACK")
            Catch
            End Try
            _tranCount = 0
        End If
        _identityInsert.Clear()
        _savepoints.Clear()
        ' a pooled connection starts afresh: temporary tables go, as SQL Server's reset drops them
        Run("SET datestyle TO ISO, MDY; DISCARD TEMP")
    End Sub

    Public Sub Run(sql As String)
        LastSql = sql
        Using cmd As New NpgsqlCommand(sql, Pg)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function Scalar(sql As String) As Object
        LastSql = sql
        Using cmd As New NpgsqlCommand(sql, Pg)
            Using rdr = cmd.ExecuteReader()
                If rdr.Read() Then Return ReadValue(rdr, 0)
            End Using
        End Using
        Return DBNull.Value
    End Function

    Private Shared Function ReadValue(rdr As NpgsqlDataReader, i As Integer) As Object
        If rdr.IsDBNull(i) Then Return DBNull.Value
        Try
            Dim v = rdr.GetValue(i)
            If TypeOf v Is DateTimeOffset Then Return DirectCast(v, DateTimeOffset).DateTime
            Return v
        Catch ex As InvalidCastException
            Return rdr.GetString(i)
        Catch ex As NotSupportedException
            Return rdr.GetString(i)
        End Try
    End Function

    ' ---------------- requests ----------------

    Private Sub Done(status As Integer, curCmd As Integer, count As Long)
        Dim tok = If(_procDepth > 0, TdsSession.TokDoneInProc, TdsSession.TokDone)
        _s.WriteDone(tok, status Or TdsSession.DoneMore, curCmd, count)
    End Sub

    Public LastSql As String

    Private Sub WriteFailure(ex As Exception, Optional proc As String = "")
        Dim te = ToTSql(ex)
        If TypeOf ex Is PostgresException Then Console.Error.WriteLine("PostgreSQL: " & ex.Message & vbLf & "  in: " & LastSql)
        _s.WriteError(te.Number, te.State, te.Severity, te.Message, proc)
    End Sub

    Public Shared Function ToTSql(ex As Exception) As TSqlException
        If TypeOf ex Is TSqlException Then Return DirectCast(ex, TSqlException)
        Dim pe = TryCast(ex, PostgresException)
        If pe IsNot Nothing Then
            ' PostgreSQL errors whose state is not listed below come back as number 50000, the
            ' number SQL Server gives to RAISERROR text, not an engine error number of its own.
            Dim num = 50000
            Select Case pe.SqlState
                Case "23505" : num = 2627
                Case "23503" : num = 547
                Case "23502" : num = 515
                Case "42P01" : num = 208
                Case "42703" : num = 207
                Case "42601" : num = 102
                Case "42883" : num = 195
                Case "22P02", "22007", "22008" : num = 245
                Case "42P07" : num = 2714
                Case "22012" : num = 8134
                Case "22001" : num = 8152
            End Select
            ' SQL Server's wording for the errors the code meets most
            Dim quoted = System.Text.RegularExpressions.Regex.Match(pe.MessageText, """([^""]+)""")
            Dim nm = If(quoted.Success, quoted.Groups(1).Value, "")
            Dim text = pe.MessageText
            Select Case pe.SqlState
                Case "42P01" : If pe.MessageText.StartsWith("relation") Then text = "Invalid object name '" & nm & "'."
                Case "42703" : If pe.MessageText.StartsWith("column") AndAlso Not pe.MessageText.Contains(" of relation ") Then text = "Invalid column name '" & nm & "'."
                Case "23505" : text = "Violation of PRIMARY KEY or UNIQUE KEY constraint '" & If(pe.ConstraintName, nm) & "'. Cannot insert duplicate key in object '" & If(pe.TableName, "") & "'."
                Case "23502" : text = "Cannot insert the value NULL into column '" & If(pe.ColumnName, nm) & "', table '" & If(pe.TableName, "") & "'; column does not allow nulls."
            End Select
            Return New TSqlException(num, text & If(pe.Detail IsNot Nothing, " " & pe.Detail, ""))
        End If
        Return New TSqlException(50000, ex.Message)
    End Function

    Public Sub ExecuteBatchRequest(sql As String)
        Dim status = 0
        _procDepth = 0
        Try
            For Each part In Statements.SplitGo(sql)
                Dim stmts = Statements.Parse(part)
                Dim sc = NewScope()
                Try
                    ExecList(stmts, sc, True)
                Catch r As ReturnSignal
                Finally
                    DropTableVars(sc)
                End Try
            Next
        Catch ex As Exception
            ' Any error here ends the rest of the request, including the parts after later GO
            ' separators. SQL Server ends only the failing statement for many errors, such as a
            ' constraint violation, and then runs the next one.
            If Not (TypeOf ex Is TSqlException OrElse TypeOf ex Is PostgresException OrElse TypeOf ex Is NpgsqlException OrElse TypeOf ex Is NotSupportedException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException) Then Console.Error.WriteLine(ex.ToString())
            WriteFailure(ex)
            status = TdsSession.DoneError
        End Try
        _s.WriteDone(TdsSession.TokDone, status Or If(_tranCount > 0, TdsSession.DoneInXact, 0), 0, 0)
    End Sub

    ''' <summary>One RPC: sp_executesql or a stored procedure. Returns True to go on with the next RPC of the request.</summary>
    Public Function ExecuteRpcRequest(c As TdsSession.RpcCall, hasMore As Boolean) As Boolean
        Dim name = If(c.ProcName, "")
        If c.ProcName Is Nothing Then
            Select Case c.ProcId
                Case 10 : name = "sp_executesql"
                Case 11 : name = "sp_prepare"
                Case 12 : name = "sp_execute"
                Case 13 : name = "sp_prepexec"
                Case 15 : name = "sp_unprepare"
                Case Else : name = "sp_procid" & c.ProcId
            End Select
        End If
        Dim shortName = name.Split("."c).Last().Trim("["c, "]"c)
        Dim status = 0
        Dim rv = 0
        Dim outputs As New List(Of Tuple(Of Integer, TdsSession.RpcParam, Object))
        _procDepth = 1
        Try
            If shortName.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Dim sql = CStr(c.Params(0).Value)
                Dim decl = If(c.Params.Count > 1 AndAlso (c.Params(1).Name = "" OrElse c.Params(1).Name.Equals("@params", StringComparison.OrdinalIgnoreCase)), ToStr(c.Params(1).Value), "")
                Dim first = If(decl <> "" OrElse (c.Params.Count > 1 AndAlso c.Params(1).Name.Equals("@params", StringComparison.OrdinalIgnoreCase)), 2, 1)
                Dim args As New List(Of ProcArg)
                For k = first To c.Params.Count - 1
                    args.Add(New ProcArg With {.Name = c.Params(k).Name, .Value = c.Params(k).Value, .IsOutput = c.Params(k).IsOutput})
                Next
                ExecuteSql(sql, decl, args)
                For k = first To c.Params.Count - 1
                    If c.Params(k).IsOutput Then outputs.Add(Tuple.Create(k, c.Params(k), args(k - first).Value))
                Next
            ElseIf shortName = "sp_prepare" OrElse shortName = "sp_prepexec" OrElse shortName = "sp_execute" OrElse shortName = "sp_unprepare" Then
                ' SqlCommand.Prepare(): the statement is kept under a handle and run by sp_execute
                Dim handle As Integer
                Dim first As Integer
                If shortName = "sp_unprepare" Then
                    _prepared.Remove(Convert.ToInt32(c.Params(0).Value))
                    first = c.Params.Count
                ElseIf shortName = "sp_execute" Then
                    handle = Convert.ToInt32(c.Params(0).Value)
                    If Not _prepared.ContainsKey(handle) Then Throw New TSqlException(8179, "Could not find prepared statement with handle " & handle & ".")
                    first = 1
                Else
                    handle = _prepared.Count + 1
                    While _prepared.ContainsKey(handle)
                        handle += 1
                    End While
                    _prepared(handle) = Tuple.Create(ToStr(c.Params(2).Value), ToStr(c.Params(1).Value))
                    outputs.Add(Tuple.Create(0, c.Params(0), CObj(handle)))
                    first = If(shortName = "sp_prepare", c.Params.Count, 3)
                End If
                If first < c.Params.Count OrElse shortName = "sp_execute" OrElse shortName = "sp_prepexec" Then
                    Dim stmt = _prepared(handle)
                    Dim args As New List(Of ProcArg)
                    For k = first To c.Params.Count - 1
                        args.Add(New ProcArg With {.Name = c.Params(k).Name, .Value = c.Params(k).Value, .IsOutput = c.Params(k).IsOutput})
                    Next
                    ExecuteSql(stmt.Item1, stmt.Item2, args)
                    For k = first To c.Params.Count - 1
                        If c.Params(k).IsOutput Then outputs.Add(Tuple.Create(k, c.Params(k), args(k - first).Value))
                    Next
                End If
            Else
                Dim args As New List(Of ProcArg)
                For Each p In c.Params
                    args.Add(New ProcArg With {.Name = If(p.Name = "", Nothing, p.Name), .Value = p.Value, .IsOutput = p.IsOutput})
                Next
                rv = CallProcedure(name, args)
                For k = 0 To c.Params.Count - 1
                    If c.Params(k).IsOutput Then outputs.Add(Tuple.Create(k, c.Params(k), args(k).Value))
                Next
            End If
        Catch ex As Exception
            If Not (TypeOf ex Is TSqlException OrElse TypeOf ex Is PostgresException) Then Console.Error.WriteLine(ex.ToString())
            WriteFailure(ex, shortName)
            status = TdsSession.DoneError
        Finally
            _procDepth = 0
        End Try
        _s.WriteReturnStatus(rv)
        For Each o In outputs
            _s.WriteReturnValue(o.Item1, o.Item2.Name, o.Item2.Type, o.Item3)
        Next
        _s.WriteDone(TdsSession.TokDoneProc, status Or If(hasMore, TdsSession.DoneMore, 0) Or If(_tranCount > 0, TdsSession.DoneInXact, 0), 0, 0)
        Return True
    End Function

    Public Sub TransactionRequest(req As Integer, name As String)
        Dim desc = BitConverter.GetBytes(CLng(1))
        Try
            Select Case req
                Case 5
                    BeginTran()
                    _s.WriteEnvChangeBytes(8, desc, New Byte() {})
                Case 7
                    CommitTran()
                    _s.WriteEnvChangeBytes(9, New Byte() {}, desc)
                Case 8
                    If name <> "" AndAlso _tranCount > 0 Then
                        Run("ROLLBACK TO SAVEPOINT " & Translator.QuoteIdent("tds_" & name))
                    Else
                        RollbackTran()
                        _s.WriteEnvChangeBytes(10, New Byte() {}, desc)
                    End If
                Case 9
                    If _tranCount > 0 Then Run("SAVEPOINT " & Translator.QuoteIdent("tds_" & name))
            End Select
            _s.WriteDone(TdsSession.TokDone, 0, 0, 0)
        Catch ex As Exception
            WriteFailure(ex)
            _s.WriteDone(TdsSession.TokDone, TdsSession.DoneError, 0, 0)
        End Try
    End Sub

    Private Sub BeginTran()
        If _tranCount = 0 Then Run("BEGIN")
        _tranCount += 1
    End Sub

    Private Sub CommitTran()
        If _tranCount = 0 Then Throw New TSqlException(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        _tranCount -= 1
        If _tranCount = 0 Then Run("COMMIT")
    End Sub

    Private Sub RollbackTran()
        If _tranCount = 0 Then Throw New TSqlException(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        _tranCount = 0
        _savepoints.Clear()
        Run("ROLLBACK")
    End Sub

    ' ---------------- statements ----------------

    Private Sub ExecList(stmts As List(Of Stmt), sc As Scope, Optional batchStart As Boolean = False)
        For idx = 0 To stmts.Count - 1
            ExecStmt(stmts(idx), sc, batchStart AndAlso idx = 0)
        Next
    End Sub

    Private Sub ExecStmt(st As Stmt, sc As Scope, Optional firstInBatch As Boolean = False)
        Select Case st.Kind
            Case "BLOCK"
                ExecList(st.Body, sc)
            Case "IF"
                If EvalCondition(st.Toks, sc) Then
                    ExecStmt(st.ThenS, sc)
                ElseIf st.ElseS IsNot Nothing Then
                    ExecStmt(st.ElseS, sc)
                End If
            Case "WHILE"
                Dim guard = 0
                While EvalCondition(st.Toks, sc)
                    guard += 1
                    ' SQL Server puts no cap on WHILE iterations. Here a loop whose condition
                    ' still holds after 10,000,000 passes ends with error 50000.
                    If guard > 10000000 Then Throw New TSqlException(50000, "WHILE loop did not end.")
                    Try
                        ExecStmt(st.ThenS, sc)
                    Catch l As LoopSignal
                        If l.IsBreak Then Exit While
                    End Try
                End While
            Case "TRY"
                Try
                    ExecList(st.Body, sc)
                Catch ex As Exception When TypeOf ex Is TSqlException OrElse TypeOf ex Is PostgresException
                    Dim te = ToTSql(ex)
                    sc.Vars("@@tds_error_message") = New VarInfo With {.Value = te.Message}
                    sc.Vars("@@tds_error_number") = New VarInfo With {.Value = te.Number}
                    ExecList(st.CatchBody, sc)
                End Try
            Case Else
                If _tranCount > 0 AndAlso Not st.Toks(0).IsWord("BEGIN", "COMMIT", "ROLLBACK", "SAVE") Then
                    ' inside a transaction a failing statement is undone alone, as in SQL Server, and the transaction goes on
                    Run("SAVEPOINT tds_statement")
                    Try
                        ExecSimple(st, sc, firstInBatch)
                    Catch ex As PostgresException
                        Dim failed = LastSql
                        If _tranCount > 0 Then Run("ROLLBACK TO SAVEPOINT tds_statement")
                        LastSql = failed
                        Throw
                    End Try
                    If _tranCount > 0 Then Run("RELEASE SAVEPOINT tds_statement")
                Else
                    ExecSimple(st, sc, firstInBatch)
                End If
        End Select
    End Sub

    Private Function EvalCondition(toks As List(Of Token), sc As Scope) As Boolean
        Return Convert.ToInt32(Scalar("SELECT CASE WHEN " & Translator.Translate(toks, sc) & " THEN 1 ELSE 0 END")) = 1
    End Function

    Private Function Eval(toks As IList(Of Token), s As Integer, e As Integer, sc As Scope, Optional type As Translator.SqlTypeInfo = Nothing) As Object
        Dim expr = Translator.Translate(toks, s, e, sc)
        If type IsNot Nothing Then expr = "CAST((" & expr & ") AS " & type.PgType & ")"
        Return Scalar("SELECT " & expr)
    End Function

    Private Sub ExecSimple(st As Stmt, sc As Scope, firstInBatch As Boolean)
        Dim toks = st.Toks
        If toks.Count = 0 Then Return
        Dim w = toks(0).Upper
        Select Case w
            Case "SELECT"
                If IsAssignSelect(toks) Then
                    AssignSelect(toks, sc)
                Else
                    RunQuery(toks, sc, &HC1)
                End If
            Case "INSERT"
                RunQuery(EmptyStringsAsZero(WithColumnList(toks), sc), sc, &HC3)
                Dim target = toks.Skip(1).FirstOrDefault(Function(x) Not x.IsWord("INTO"))
                If target IsNot Nothing AndAlso _identityInsert.Count > 0 Then
                    For Each tname In _identityInsert.ToList()
                        Reseed(tname)
                    Next
                End If
            Case "UPDATE" : RunQuery(EmptyStringsAsZero(toks, sc), sc, &HC5)
            Case "DELETE"
                ' DELETE t WHERE ... and DELETE t FROM t WHERE ...: FROM is optional in T-SQL
                If toks.Count > 2 AndAlso Not toks(1).IsWord("FROM", "TOP") Then
                    toks = New List(Of Token)(toks)
                    If toks(2).IsWord("FROM") Then toks.RemoveAt(1) Else toks.Insert(1, New Token(TokKind.Ident, "FROM", 0))
                End If
                RunQuery(toks, sc, &HC4)
            Case "WITH", "MERGE" : RunQuery(toks, sc, &HC1)
            Case "TRUNCATE" : RunQuery(toks, sc, 0)
            Case "DECLARE" : DeclareVars(toks, sc)
            Case "SET" : SetStmt(toks, sc)
            Case "RETURN"
                Dim v = 0
                If toks.Count > 1 Then v = Convert.ToInt32(Eval(toks, 1, toks.Count, sc))
                Throw New ReturnSignal(v)
            Case "BREAK" : Throw New LoopSignal(True)
            Case "CONTINUE" : Throw New LoopSignal(False)
            Case "EXEC", "EXECUTE" : ExecCall(toks, 1, sc)
            Case "PRINT"
                Dim v = Eval(toks, 1, toks.Count, sc)
                _s.WriteInfo(0, 1, 0, TdsType.ToText(v))
            Case "RAISERROR" : RaiseError(toks, sc)
            Case "THROW"
                If toks.Count = 1 Then
                    Dim m As VarInfo = Nothing
                    If sc.Vars.TryGetValue("@@tds_error_message", m) Then Throw New TSqlException(CInt(sc.Vars("@@tds_error_number").Value), CStr(m.Value))
                    Throw New TSqlException(10704, "To rethrow an error, a THROW statement must be used inside a CATCH block.")
                End If
                Dim args = Translator.SplitTop(toks, 1, toks.Count)
                ' The state argument is never read and the number is not range-checked. SQL Server
                ' raises error 35100 when THROW is given a number below 50000.
                Throw New TSqlException(Convert.ToInt32(Eval(toks, args(0).Item1, args(0).Item2, sc)), TdsType.ToText(Eval(toks, args(1).Item1, args(1).Item2, sc)))
            Case "USE"
                Dim old = _s.Database
                UseDatabase(toks(1).Text)
                _s.WriteEnvChange(1, _s.Database, old)
                _s.WriteInfo(5701, 2, 0, "Changed database context to '" & _s.Database & "'.")
            Case "BEGIN"
                BeginTran()
            Case "COMMIT"
                CommitTran()
            Case "ROLLBACK"
                Dim spName = If(toks.Count > 2, toks(2).Text, "")
                ' Here a name that is not a recorded savepoint rolls back the whole transaction.
                ' SQL Server accepts only the outermost transaction's name that way and raises
                ' error 6401 for any other name.
                If spName <> "" AndAlso _savepoints.Contains(spName) AndAlso _tranCount > 0 Then
                    Run("ROLLBACK TO SAVEPOINT " & Translator.QuoteIdent("tds_" & spName))
                Else
                    RollbackTran()
                End If
            Case "SAVE"
                ' SQL Server raises an error for SAVE TRANSACTION when no transaction is open.
                ' Here the statement is skipped without one.
                If _tranCount > 0 AndAlso toks.Count > 2 Then
                    _savepoints.Add(toks(2).Text)
                    Run("SAVEPOINT " & Translator.QuoteIdent("tds_" & toks(2).Text))
                End If
            ' SQL Server carries these out: GOTO jumps to its label, and GRANT, DENY and REVOKE
            ' change permissions. Here they do nothing, so the statements after a GOTO still run
            ' in order.
            Case "GRANT", "DENY", "REVOKE", "GOTO", "DBCC", "CHECKPOINT"
                ' no permissions, save points or maintenance in the stand-in
            Case "CREATE", "ALTER", "DROP"
                Ddl.Execute(Me, st, sc)
            Case Else
                If firstInBatch AndAlso (toks(0).Kind = TokKind.Ident OrElse toks(0).Kind = TokKind.QIdent) AndAlso
                   (toks.Count = 1 OrElse toks(1).IsOp(".") OrElse toks(1).Kind <> TokKind.Op) Then
                    ExecCall(toks, 0, sc)
                Else
                    RunQuery(toks, sc, 0)
                End If
        End Select
    End Sub

    Friend Sub RunDdl(sql As String)
        Run(sql)
        Done(0, 0, 0)
    End Sub

    Friend Function DdlScalar(sql As String) As Object
        Return Scalar(sql)
    End Function

    ''' <summary>Runs one translated statement in PostgreSQL and sends its rows or rowcount.</summary>
    Private Sub RunQuery(toks As List(Of Token), sc As Scope, curCmd As Integer)
        sc.Seen.Clear()
        If toks.Any(Function(t) t.IsWord("UNION")) Then toks = SortedUnion(BitLiteralsInUnion(toks))
        Dim sql = Translator.Translate(toks, sc)
        LastSql = sql
        Using cmd As New NpgsqlCommand(sql, Pg)
            cmd.CommandTimeout = 0
            Using rdr = cmd.ExecuteReader()
                Do
                    If rdr.FieldCount > 0 Then
                        SendRows(rdr, sc)
                    Else
                        _rowCount = Math.Max(0, rdr.RecordsAffected)
                        If curCmd = &HC1 Then curCmd = 0
                        If Not _noCount AndAlso curCmd <> 0 Then
                            Done(TdsSession.DoneCount, curCmd, _rowCount)
                        ElseIf Not _noCount Then
                            Done(0, curCmd, 0)
                        End If
                    End If
                Loop While rdr.NextResult()
            End Using
        End Using
    End Sub

    Private Sub SendRows(rdr As NpgsqlDataReader, sc As Scope)
        Dim n = rdr.FieldCount
        Dim rows As New List(Of Object())
        While rdr.Read()
            Dim vals(n - 1) As Object
            For i = 0 To n - 1
                vals(i) = ReadValue(rdr, i)
            Next
            rows.Add(vals)
        End While
        Dim names As New List(Of String), types As New List(Of TdsType)
        For i = 0 To n - 1
            Dim clr As Type
            Try
                clr = rdr.GetFieldType(i)
            Catch ex As Exception
                clr = GetType(String)
            End Try
            If clr Is GetType(DateTimeOffset) Then clr = GetType(Date)
            If clr IsNot GetType(Integer) AndAlso clr IsNot GetType(Long) AndAlso clr IsNot GetType(Short) AndAlso clr IsNot GetType(Boolean) AndAlso
               clr IsNot GetType(Double) AndAlso clr IsNot GetType(Single) AndAlso clr IsNot GetType(Decimal) AndAlso clr IsNot GetType(Date) AndAlso
               clr IsNot GetType(Guid) AndAlso clr IsNot GetType(Byte()) AndAlso clr IsNot GetType(TimeSpan) Then
                clr = GetType(String)
                For Each r In rows
                    If Not TypeOf r(i) Is DBNull Then r(i) = TdsType.ToText(r(i))
                Next
            End If
            Dim scale = 0
            If clr Is GetType(Decimal) Then
                For Each r In rows
                    If TypeOf r(i) Is Decimal Then scale = Math.Max(scale, (Decimal.GetBits(DirectCast(r(i), Decimal))(3) >> 16) And &HFF)
                Next
            End If
            types.Add(TdsType.ForResult(clr, scale))
            names.Add(ResultName(rdr.GetName(i), sc))
        Next
        _s.WriteColMetadata(names, types)
        For Each r In rows
            _s.WriteRow(types, r)
        Next
        _rowCount = rows.Count
        Done(TdsSession.DoneCount, &HC1, rows.Count)
    End Sub

    Private Shared Function ResultName(pgName As String, sc As Scope) As String
        If pgName = "?column?" Then Return ""
        Dim v As String = Nothing
        If sc.Seen.TryGetValue(pgName, v) Then Return v
        If Catalog.Names.TryGetValue(pgName, v) Then Return v
        Return pgName
    End Function

    ' ---------------- variables ----------------

    Private Sub DeclareVars(toks As List(Of Token), sc As Scope)
        For Each r In Translator.SplitTop(toks, 1, toks.Count)
            Dim i = r.Item1
            Dim name = toks(i).Text
            i += 1
            If i < r.Item2 AndAlso toks(i).IsWord("AS") Then i += 1
            If i < r.Item2 AndAlso toks(i).IsWord("TABLE") Then
                ' a table variable lives in a temporary table until its batch or procedure ends
                _tableVarCount += 1
                Dim tname = "#tv" & _tableVarCount & "_" & name.TrimStart("@"c)
                Dim ct As New List(Of Token) From {New Token(TokKind.Ident, "CREATE", 0), New Token(TokKind.Ident, "TABLE", 0), New Token(TokKind.Ident, tname, 0)}
                ct.AddRange(toks.GetRange(i + 1, r.Item2 - i - 1))
                Run(CreateTempTableSql(ct, sc))
                sc.Vars(name) = New VarInfo With {.TableName = tname}
                sc.TableVars.Add(tname)
                Continue For
            End If
            ' SQL Server supports DECLARE CURSOR, but here it always fails with error 50000.
            If i < r.Item2 AndAlso toks(i).IsWord("CURSOR") Then Throw New TSqlException(50000, "DECLARE CURSOR is not supported by the SQL Server stand-in.")
            Dim ty = Translator.MapType(toks, i)
            i += ty.TokenCount
            Dim vi As New VarInfo With {.Type = ty}
            sc.Vars(name) = vi
            If i < r.Item2 AndAlso toks(i).IsOp("=") Then vi.Value = Eval(toks, i + 1, r.Item2, sc, ty)
        Next
    End Sub

    Private _tableVarCount As Integer

    Private Function CreateTempTableSql(toks As List(Of Token), sc As Scope) As String
        Return Ddl.CreateTableSql(toks, 2, sc)
    End Function

    Private Sub DropTableVars(sc As Scope)
        For Each t In sc.TableVars
            Try
                Run("DROP TABLE IF EXISTS " & Translator.QuoteIdent(t))
            Catch ex As PostgresException
            End Try
        Next
        sc.TableVars.Clear()
    End Sub

    Private Function GetVar(sc As Scope, name As String) As VarInfo
        Dim v As VarInfo = Nothing
        If Not sc.Vars.TryGetValue(name, v) Then Throw New TSqlException(137, "Must declare the scalar variable """ & name & """.", 15)
        Return v
    End Function

    Private Sub SetStmt(toks As List(Of Token), sc As Scope)
        If toks.Count > 2 AndAlso toks(1).Kind = TokKind.Var Then
            Dim v = GetVar(sc, toks(1).Text)
            Dim op = toks(2).Text
            If op = "=" Then
                v.Value = Eval(toks, 3, toks.Count, sc, v.Type)
            Else
                ' @v += expr and friends
                Dim expr = New List(Of Token) From {toks(1), New Token(TokKind.Op, op.Substring(0, 1), 0), New Token(TokKind.Op, "(", 0)}
                expr.AddRange(toks.Skip(3))
                expr.Add(New Token(TokKind.Op, ")", 0))
                v.Value = Eval(expr, 0, expr.Count, sc, v.Type)
            End If
            Return
        End If
        Select Case toks(1).Upper
            Case "NOCOUNT"
                _noCount = toks(2).IsWord("ON")
            Case "IDENTITY_INSERT"
                Dim tname = toks(toks.Count - 2).Text
                If toks(toks.Count - 1).IsWord("ON") Then
                    ' SQL Server lets only one table per session have IDENTITY_INSERT ON and
                    ' raises error 8107 for a second one. Here any number of tables can be in the
                    ' set at once.
                    _identityInsert.Add(tname)
                Else
                    _identityInsert.Remove(tname)
                    Reseed(tname)
                End If
            Case "DATEFORMAT"
                Dim f = toks(2).Text.ToUpperInvariant()
                ' Only the first letter is read, so dmy and dym both give DMY, ydm gives YMD, and
                ' myd gives MDY. SQL Server keeps each of its six orders.
                Run("SET datestyle TO ISO, " & If(f.StartsWith("D"), "DMY", If(f.StartsWith("Y"), "YMD", "MDY")))
            Case "QUOTED_IDENTIFIER"
                QuotedIdentifier = toks(2).IsWord("ON")
                Translator.QuotedStrings = Not QuotedIdentifier
            ' SQL Server acts on several of these options. ROWCOUNT caps the rows a statement
            ' touches, XACT_ABORT ON rolls back the whole transaction on an error, and NOEXEC and
            ' FMTONLY keep statements from running. Here all are accepted and ignored, so
            ' statements still run in full.
            Case "ROWCOUNT", "TEXTSIZE", "ANSI_NULLS", "XACT_ABORT", "TRANSACTION", "LANGUAGE", "DATEFIRST", "LOCK_TIMEOUT",
                 "ARITHABORT", "CONCAT_NULL_YIELDS_NULL", "ANSI_WARNINGS", "ANSI_PADDING", "DEADLOCK_PRIORITY", "NUMERIC_ROUNDABORT",
                 "IMPLICIT_TRANSACTIONS", "FMTONLY", "STATISTICS", "ANSI_NULL_DFLT_ON", "ANSI_DEFAULTS", "CURSOR_CLOSE_ON_COMMIT", "NOEXEC",
                 "NO_BROWSETABLE", "ANSI_NULL_DFLT_OFF", "FORCEPLAN", "SHOWPLAN_TEXT", "SHOWPLAN_ALL", "SHOWPLAN_XML", "CONTEXT_INFO", "QUERY_GOVERNOR_COST_LIMIT"
                ' session options PostgreSQL has no counterpart for (or already behaves so)
            Case Else
                Throw New TSqlException(195, "'" & toks(1).Text & "' is not a recognized SET option.", 15)
        End Select
    End Sub

    Private Sub Reseed(tableName As String)
        Dim t = tableName.Split("."c).Last().Trim("["c, "]"c).ToLowerInvariant()
        Dim col = Scalar("select a.attname::text from pg_attribute a join pg_class c on c.oid = a.attrelid join pg_namespace n on n.oid = c.relnamespace " &
                         "where n.nspname = current_schema() and c.relname = " & Translator.Literal(t) & " and a.attidentity <> ''")
        If TypeOf col Is DBNull Then Return
        Dim qt = Translator.QuoteIdent(t), qc = Translator.QuoteIdent(CStr(col))
        Run("select setval(pg_get_serial_sequence(" & Translator.Literal(qt) & ", " & Translator.Literal(CStr(col)) & "), coalesce((select max(" & qc & ") from " & qt & "), 0) + 1, false)")
    End Sub

    ''' <summary>INSERT INTO t VALUES (...) without a column list leaves out the identity column in SQL Server:
    ''' name the other columns, as PostgreSQL would otherwise fill the identity column first.</summary>
    Private Function WithColumnList(toks As List(Of Token)) As List(Of Token)
        If toks.Count > 1 AndAlso Not toks(1).IsWord("INTO") Then
            ' INSERT t ... : INTO is optional in T-SQL
            toks = New List(Of Token)(toks)
            toks.Insert(1, New Token(TokKind.Ident, "INTO", 0))
        End If
        Dim k = 1
        If k < toks.Count AndAlso toks(k).IsWord("INTO") Then k += 1
        Dim nameStart = k
        While k < toks.Count AndAlso (toks(k).Kind = TokKind.Ident OrElse toks(k).Kind = TokKind.QIdent) AndAlso Not toks(k).IsWord("VALUES", "SELECT", "EXEC", "EXECUTE", "DEFAULT")
            k += 1
            If k < toks.Count AndAlso toks(k).IsOp(".") Then k += 1 Else Exit While
        End While
        If k >= toks.Count OrElse k = nameStart OrElse Not toks(k).IsWord("VALUES", "SELECT") Then Return toks
        Dim table = toks(k - 1).Text.ToLowerInvariant()
        If table.StartsWith("#") Then Return toks
        Dim cols As New List(Of String)
        Dim hasIdentity = False
        Using cmd As New NpgsqlCommand("select a.attname::text, a.attidentity <> '' or a.attgenerated <> '' from pg_attribute a join pg_class c on c.oid = a.attrelid " &
                                       "join pg_namespace n on n.oid = c.relnamespace where n.nspname = current_schema() and c.relname = @t " &
                                       "and a.attnum > 0 and not a.attisdropped order by a.attnum", Pg)
            cmd.Parameters.AddWithValue("t", table)
            Using rdr = cmd.ExecuteReader()
                While rdr.Read()
                    If rdr.GetBoolean(1) Then hasIdentity = True Else cols.Add(rdr.GetString(0))
                End While
            End Using
        End Using
        If Not hasIdentity OrElse _identityInsert.Contains(toks(k - 1).Text) Then Return toks
        Dim res = toks.GetRange(0, k)
        res.Add(New Token(TokKind.Op, "(", 0))
        For q = 0 To cols.Count - 1
            If q > 0 Then res.Add(New Token(TokKind.Op, ",", 0))
            res.Add(New Token(TokKind.QIdent, cols(q), 0))
        Next
        res.Add(New Token(TokKind.Op, ")", 0))
        res.AddRange(toks.Skip(k))
        Return res
    End Function

    ''' <summary>SQL Server stores '' given for a number or bit column as 0 (and for a date as 1900-01-01):
    ''' in INSERT ... VALUES and UPDATE ... SET the empty strings meant for such columns are written so.</summary>
    Private Function EmptyStringsAsZero(toks As List(Of Token), sc As Scope) As List(Of Token)
        Dim isEmpty = Function(t As Token) As Boolean
                          If t.Kind = TokKind.Str Then Return t.Text = ""
                          Dim v As VarInfo = Nothing
                          Return t.Kind = TokKind.Var AndAlso sc.Vars.TryGetValue(t.Text, v) AndAlso TypeOf v.Value Is String AndAlso CStr(v.Value) = ""
                      End Function
        If Not toks.Any(isEmpty) Then Return toks
        Dim isInsert = toks(0).IsWord("INSERT")
        Dim k = 1
        If k < toks.Count AndAlso toks(k).IsWord("INTO") Then k += 1
        While k + 1 < toks.Count AndAlso toks(k + 1).IsOp(".")
            k += 2
        End While
        If k >= toks.Count OrElse (toks(k).Kind <> TokKind.Ident AndAlso toks(k).Kind <> TokKind.QIdent) Then Return toks
        Dim table = toks(k).Text.ToLowerInvariant()
        Dim types As New Dictionary(Of String, String)
        Using cmd As New NpgsqlCommand("select a.attname::text, format_type(a.atttypid, null) from pg_attribute a join pg_class c on c.oid = a.attrelid " &
                                       "join pg_namespace n on n.oid = c.relnamespace where c.relname = @t and a.attnum > 0 and not a.attisdropped " &
                                       "and (n.nspname = current_schema() or n.oid = pg_my_temp_schema())", Pg)
            cmd.Parameters.AddWithValue("t", table)
            Using rdr = cmd.ExecuteReader()
                While rdr.Read()
                    types(rdr.GetString(0)) = rdr.GetString(1)
                End While
            End Using
        End Using
        Dim res = New List(Of Token)(toks)
        Dim fill = Sub(idx As Integer, col As String)
                       Dim ty As String = Nothing
                       If Not types.TryGetValue(col.ToLowerInvariant(), ty) Then Return
                       If ty.StartsWith("timestamp") OrElse ty = "date" Then
                           res(idx) = New Token(TokKind.Str, "1900-01-01", 0)
                       ElseIf ty = "integer" OrElse ty = "bigint" OrElse ty = "smallint" OrElse ty = "boolean" OrElse ty = "real" OrElse ty = "double precision" Then
                           res(idx) = New Token(TokKind.Num, "0", 0)
                       End If
                   End Sub
        If isInsert Then
            If k + 1 >= toks.Count OrElse Not toks(k + 1).IsOp("(") Then Return toks
            Dim close = Translator.MatchParen(toks, k + 1)
            Dim cols = Translator.SplitTop(toks, k + 2, close).Select(Function(r) toks(r.Item1).Text).ToList()
            Dim q = close + 1
            If q >= toks.Count OrElse Not toks(q).IsWord("VALUES") Then Return toks
            q += 1
            While q < toks.Count AndAlso toks(q).IsOp("(")
                Dim rowEnd = Translator.MatchParen(toks, q)
                Dim vals = Translator.SplitTop(toks, q + 1, rowEnd)
                For v = 0 To Math.Min(vals.Count, cols.Count) - 1
                    If vals(v).Item2 - vals(v).Item1 = 1 AndAlso isEmpty(toks(vals(v).Item1)) Then fill(vals(v).Item1, cols(v))
                Next
                q = rowEnd + 1
                If q < toks.Count AndAlso toks(q).IsOp(",") Then q += 1 Else Exit While
            End While
        Else
            Dim depth = 0
            For q = k + 1 To toks.Count - 3
                If toks(q).IsOp("(") Then depth += 1
                If toks(q).IsOp(")") Then depth -= 1
                If depth = 0 AndAlso toks(q + 1).IsOp("=") AndAlso isEmpty(toks(q + 2)) AndAlso
                   (toks(q).Kind = TokKind.Ident OrElse toks(q).Kind = TokKind.QIdent) AndAlso (q + 3 >= toks.Count OrElse Not toks(q + 3).IsOp(".")) Then
                    fill(q + 2, toks(q).Text)
                End If
            Next
        End If
        Return res
    End Function

    ''' <summary>SELECT ... UNION SELECT ... without ORDER BY: SQL Server removes the duplicates by sorting the
    ''' rows, so they come out in the order of their columns; PostgreSQL hashes them and gives them in any order.
    ''' Such a query is sorted by each column of its select list in turn.</summary>
    Private Shared Function SortedUnion(toks As List(Of Token)) As List(Of Token)
        If toks.Count = 0 OrElse Not toks(0).IsWord("SELECT") Then Return toks
        Dim depth = 0, items = 1, listEnd = -1, dedup = False
        For k = 1 To toks.Count - 1
            If toks(k).IsOp("(") Then depth += 1
            If toks(k).IsOp(")") Then depth -= 1
            If depth <> 0 Then Continue For
            If toks(k).IsWord("ORDER", "INTO", "TOP") OrElse toks(k).IsOp("*") AndAlso listEnd < 0 Then Return toks
            If toks(k).IsWord("UNION") AndAlso Not (k + 1 < toks.Count AndAlso toks(k + 1).IsWord("ALL")) Then dedup = True
            If listEnd < 0 AndAlso toks(k).IsWord("FROM", "UNION") Then listEnd = k
            If listEnd < 0 AndAlso toks(k).IsOp(",") Then items += 1
        Next
        If Not dedup Then Return toks
        Dim res As New List(Of Token)(toks)
        res.Add(New Token(TokKind.Ident, "ORDER", 0))
        res.Add(New Token(TokKind.Ident, "BY", 0))
        For n = 1 To items
            If n > 1 Then res.Add(New Token(TokKind.Op, ",", 0))
            res.Add(New Token(TokKind.Num, CStr(n), 0))
        Next
        Return res
    End Function

    ''' <summary>SELECT 1 AS Flag UNION SELECT BitColumn ...: SQL Server unites int and bit, PostgreSQL not int and boolean.
    ''' A 0 or 1 named like a bit column of this database becomes false or true.</summary>
    Private Function BitLiteralsInUnion(toks As List(Of Token)) As List(Of Token)
        Dim res As List(Of Token) = toks
        For q = 0 To toks.Count - 3
            If toks(q).Kind = TokKind.Num AndAlso (toks(q).Text = "0" OrElse toks(q).Text = "1") AndAlso toks(q + 1).IsWord("AS") AndAlso
               (toks(q + 2).Kind = TokKind.Ident OrElse toks(q + 2).Kind = TokKind.QIdent OrElse toks(q + 2).Kind = TokKind.Str) AndAlso
               q > 0 AndAlso (toks(q - 1).IsOp(",") OrElse toks(q - 1).IsWord("SELECT")) Then
                Using cmd As New NpgsqlCommand("select 1 from pg_attribute a join pg_class c on c.oid = a.attrelid join pg_namespace n on n.oid = c.relnamespace " &
                                               "where n.nspname = current_schema() and a.attname = @a and a.atttypid = 'boolean'::regtype limit 1", Pg)
                    cmd.Parameters.AddWithValue("a", toks(q + 2).Text.ToLowerInvariant())
                    If cmd.ExecuteScalar() IsNot Nothing Then
                        If res Is toks Then res = New List(Of Token)(toks)
                        res(q) = New Token(TokKind.Ident, If(toks(q).Text = "1", "true", "false"), toks(q).Pos)
                    End If
                End Using
            End If
        Next
        Return res
    End Function

    Private Shared Function IsAssignSelect(toks As List(Of Token)) As Boolean
        Dim k = 1
        If k < toks.Count AndAlso toks(k).IsWord("DISTINCT", "ALL") Then k += 1
        If k < toks.Count AndAlso toks(k).IsWord("TOP") Then
            If k + 1 < toks.Count AndAlso toks(k + 1).IsOp("(") Then k = Translator.MatchParen(toks, k + 1) + 1 Else k += 2
        End If
        Return k + 1 < toks.Count AndAlso toks(k).Kind = TokKind.Var AndAlso (toks(k + 1).IsOp("=") OrElse toks(k + 1).IsOp("+="))
    End Function

    Private Sub AssignSelect(toks As List(Of Token), sc As Scope)
        ' SELECT @a = expr, @b = expr FROM ...
        Dim listEnd = toks.Count, depth = 0
        For k = 1 To toks.Count - 1
            If toks(k).IsOp("(") Then depth += 1
            If toks(k).IsOp(")") Then depth -= 1
            If depth = 0 AndAlso toks(k).IsWord("FROM", "WHERE", "GROUP", "ORDER", "HAVING", "UNION", "OPTION") Then
                listEnd = k
                Exit For
            End If
        Next
        Dim targets As New List(Of Tuple(Of VarInfo, String))
        Dim exprs As New List(Of String)
        sc.Seen.Clear()
        ' SELECT [DISTINCT] [TOP n] @a = ...
        Dim first = 1
        Dim head = "SELECT "
        Dim limitSql As String = Nothing
        If toks(first).IsWord("DISTINCT", "ALL") Then
            head &= toks(first).Text & " "
            first += 1
        End If
        If toks(first).IsWord("TOP") Then
            If toks(first + 1).IsOp("(") Then
                Dim close = Translator.MatchParen(toks, first + 1)
                limitSql = Translator.Translate(toks, first + 2, close, sc)
                first = close + 1
            Else
                limitSql = Translator.Translate(toks, first + 1, first + 2, sc)
                first += 2
            End If
        End If
        For Each r In Translator.SplitTop(toks, first, listEnd)
            Dim v = GetVar(sc, toks(r.Item1).Text)
            Dim op = toks(r.Item1 + 1).Text
            Dim e = Translator.Translate(toks, r.Item1 + 2, r.Item2, sc)
            If op <> "=" Then e = sc.RenderVariable(toks(r.Item1).Text) & " " & op.Substring(0, 1) & " (" & e & ")"
            If v.Type IsNot Nothing Then e = "CAST((" & e & ") AS " & v.Type.PgType & ")"
            exprs.Add(e)
            targets.Add(Tuple.Create(v, op))
        Next
        Dim sql = head & String.Join(", ", exprs) & " " & Translator.Translate(toks, listEnd, toks.Count, sc) & If(limitSql Is Nothing, "", " LIMIT " & limitSql)
        Dim count = 0
        LastSql = sql
        Using cmd As New NpgsqlCommand(sql, Pg)
            Using rdr = cmd.ExecuteReader()
                While rdr.Read()
                    count += 1
                    For k = 0 To targets.Count - 1
                        targets(k).Item1.Value = ReadValue(rdr, k)
                    Next
                End While
            End Using
        End Using
        _rowCount = count
    End Sub

    Private Sub RaiseError(toks As List(Of Token), sc As Scope)
        Dim start = 1, e = toks.Count
        If toks(1).IsOp("(") Then
            start = 2
            e = Translator.MatchParen(toks, 1)
        End If
        Dim args = Translator.SplitTop(toks, start, e)
        ' The first argument is always treated as message text, so RAISERROR(50001, 16, 1) sends
        ' the text 50001, where SQL Server would look that number up in sys.messages. The state
        ' argument is never read.
        Dim msg = TdsType.ToText(Eval(toks, args(0).Item1, args(0).Item2, sc))
        Dim sev = If(args.Count > 1, Convert.ToInt32(Eval(toks, args(1).Item1, args(1).Item2, sc)), 16)
        If args.Count > 3 Then
            ' printf-style %s / %d substitution
            For k = 3 To args.Count - 1
                Dim a = TdsType.ToText(Eval(toks, args(k).Item1, args(k).Item2, sc))
                ' Flags and width in a placeholder are matched but then dropped, so %5d or %s
                ' takes the next argument's text unchanged, where SQL Server pads and formats it.
                Dim m = System.Text.RegularExpressions.Regex.Match(msg, "%[-+ 0#]*\d*[sdiuxXo]")
                If m.Success Then msg = msg.Substring(0, m.Index) & a & msg.Substring(m.Index + m.Length)
            Next
        End If
        If sev <= 10 Then
            _s.WriteInfo(50000, 1, sev, msg)
        Else
            ' Severity above 10 throws, which ends the batch unless a TRY block catches it. In SQL
            ' Server, RAISERROR with severity 11 to 18 outside TRY reports the error and the batch
            ' goes on.
            Throw New TSqlException(50000, msg, sev)
        End If
    End Sub

    ' ---------------- procedures ----------------

    Public Class ProcArg
        Public Name As String
        Public Value As Object
        Public IsOutput As Boolean
        Public Target As String
    End Class

    Private Class ParamDecl
        Public Name As String
        Public Type As Translator.SqlTypeInfo
        Public DefaultToks As List(Of Token)
        Public IsOutput As Boolean
    End Class

    Private Function ParseParamDecls(text As String) As List(Of ParamDecl)
        Dim toks = Translator.Tokenize(text)
        Dim res As New List(Of ParamDecl)
        If toks.Count = 0 Then Return res
        Dim s = 0, e = toks.Count
        If toks(0).IsOp("(") AndAlso Translator.MatchParen(toks, 0) = toks.Count - 1 Then
            s = 1 : e = toks.Count - 1
        End If
        For Each r In Translator.SplitTop(toks, s, e)
            Dim i = r.Item1
            If i >= r.Item2 OrElse toks(i).Kind <> TokKind.Var Then Continue For
            Dim p As New ParamDecl With {.Name = toks(i).Text}
            i += 1
            If toks(i).IsWord("AS") Then i += 1
            p.Type = Translator.MapType(toks, i)
            i += p.Type.TokenCount
            While i < r.Item2
                If toks(i).IsOp("=") Then
                    Dim j = i + 1
                    While j < r.Item2 AndAlso Not toks(j).IsWord("OUTPUT", "OUT", "READONLY")
                        j += 1
                    End While
                    p.DefaultToks = toks.GetRange(i + 1, j - i - 1)
                    i = j
                    Continue While
                End If
                If toks(i).IsWord("OUTPUT", "OUT") Then p.IsOutput = True
                i += 1
            End While
            res.Add(p)
        Next
        Return res
    End Function

    Private Function ConvertTo(value As Object, ty As Translator.SqlTypeInfo) As Object
        If value Is Nothing OrElse TypeOf value Is DBNull OrElse ty Is Nothing Then Return If(value, DBNull.Value)
        If ty.IsString AndAlso TypeOf value Is String Then Return value
        If ty.PgType = "integer" AndAlso (TypeOf value Is Integer) Then Return value
        If ty.PgType = "boolean" AndAlso TypeOf value Is Boolean Then Return value
        If ty.PgType = "bigint" AndAlso (TypeOf value Is Long OrElse TypeOf value Is Integer) Then Return Convert.ToInt64(value)
        If ty.PgType = "smallint" AndAlso (TypeOf value Is Short OrElse TypeOf value Is Integer) AndAlso Math.Abs(Convert.ToInt32(value)) < 32768 Then Return value
        If ty.PgType.StartsWith("timestamp") AndAlso TypeOf value Is Date Then Return value
        If ty.PgType = "uuid" AndAlso TypeOf value Is Guid Then Return value
        If ty.PgType = "double precision" AndAlso TypeOf value Is Double Then Return value
        If ty.PgType = "bytea" AndAlso TypeOf value Is Byte() Then Return value
        ' let PostgreSQL convert, as SQL Server would
        Return Scalar("SELECT CAST(" & Translator.ValueLiteral(value) & " AS " & ty.PgType & ")")
    End Function

    ''' <summary>sp_executesql: the statement runs with its declared parameters as variables.</summary>
    Private Sub ExecuteSql(sql As String, decl As String, args As List(Of ProcArg))
        Dim sc = NewScope()
        Dim decls = ParseParamDecls(decl)
        For Each d In decls
            sc.Vars(d.Name) = New VarInfo With {.Type = d.Type}
        Next
        For k = 0 To args.Count - 1
            Dim a = args(k)
            Dim d As ParamDecl = Nothing
            If Not String.IsNullOrEmpty(a.Name) Then
                d = decls.FirstOrDefault(Function(x) x.Name.Equals(a.Name, StringComparison.OrdinalIgnoreCase))
            ElseIf k < decls.Count Then
                d = decls(k)
            End If
            If d Is Nothing Then Throw New TSqlException(8145, a.Name & " is not a parameter for procedure sp_executesql.")
            sc.Vars(d.Name).Value = ConvertTo(a.Value, d.Type)
        Next
        _procDepth += 1
        Try
            For Each part In Statements.SplitGo(sql)
                ExecList(Statements.Parse(part), sc)
            Next
        Catch r As ReturnSignal
        Finally
            _procDepth -= 1
            DropTableVars(sc)
        End Try
        For k = 0 To args.Count - 1
            If args(k).IsOutput Then
                Dim nm = If(String.IsNullOrEmpty(args(k).Name), decls(k).Name, args(k).Name)
                args(k).Value = sc.Vars(nm).Value
            End If
        Next
    End Sub

    Public Function CallProcedure(name As String, args As List(Of ProcArg)) As Integer
        Dim parts = Translator.Tokenize(name).Where(Function(t) t.Kind = TokKind.Ident OrElse t.Kind = TokKind.QIdent).Select(Function(t) t.Text).ToList()
        Dim procName = parts.Last()
        Dim schema = If(parts.Count >= 3, parts(parts.Count - 3).ToLowerInvariant(), CStr(Scalar("select current_schema()::text")))
        If procName.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Dim sql = ToStr(args(0).Value)
            Dim decl = If(args.Count > 1, ToStr(args(1).Value), "")
            Dim rest = args.Skip(2).ToList()
            ExecuteSql(sql, decl, rest)
            For k = 0 To rest.Count - 1
                args(k + 2).Value = rest(k).Value
            Next
            Return 0
        End If
        Dim sys = SystemProcedure(procName, args)
        If sys.HasValue Then Return sys.Value
        Dim row As Object() = Nothing
        Using cmd As New NpgsqlCommand("select params, body from tds_sys.procedures where db = @d and name = @n union all " &
                                       "select params, body from tds_sys.procedures where db = 'master' and name = @n and @n like 'sp\_%' limit 1", Pg)
            cmd.Parameters.AddWithValue("d", schema)
            cmd.Parameters.AddWithValue("n", procName.ToLowerInvariant())
            Using rdr = cmd.ExecuteReader()
                If rdr.Read() Then row = {rdr.GetString(0), rdr.GetString(1)}
            End Using
        End Using
        If row Is Nothing Then Throw New TSqlException(2812, "Could not find stored procedure '" & procName & "'.")
        Dim decls = ParseParamDecls(CStr(row(0)))
        Dim body = CStr(row(1))
        Dim sc = NewScope()
        For Each d In decls
            sc.Vars(d.Name) = New VarInfo With {.Type = d.Type}
        Next
        Dim given As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For k = 0 To args.Count - 1
            Dim a = args(k)
            Dim d As ParamDecl
            If Not String.IsNullOrEmpty(a.Name) Then
                d = decls.FirstOrDefault(Function(x) x.Name.Equals(a.Name, StringComparison.OrdinalIgnoreCase))
                If d Is Nothing Then Throw New TSqlException(8145, a.Name & " is not a parameter for procedure " & procName & ".")
            Else
                If k >= decls.Count Then Throw New TSqlException(8144, "Procedure or function " & procName & " has too many arguments specified.")
                d = decls(k)
            End If
            If a.Value Is Nothing Then Continue For ' DEFAULT
            given.Add(d.Name)
            sc.Vars(d.Name).Value = ConvertTo(a.Value, d.Type)
        Next
        For Each d In decls
            If given.Contains(d.Name) Then Continue For
            If d.DefaultToks IsNot Nothing Then
                sc.Vars(d.Name).Value = Eval(d.DefaultToks, 0, d.DefaultToks.Count, sc, d.Type)
            ElseIf Not d.IsOutput OrElse Not args.Any(Function(a) a.IsOutput AndAlso String.Equals(a.Name, d.Name, StringComparison.OrdinalIgnoreCase)) Then
                Throw New TSqlException(201, "Procedure or function '" & procName & "' expects parameter '" & d.Name & "', which was not supplied.")
            End If
        Next
        Dim stmts = ParsedBodies.GetOrAdd(body, Function(b) Statements.Parse(b))
        Dim rv = 0
        Dim savedNoCount = _noCount
        _procDepth += 1
        Try
            ExecList(stmts, sc)
        Catch r As ReturnSignal
            rv = r.Value
        Finally
            _procDepth -= 1
            _noCount = savedNoCount
            DropTableVars(sc)
        End Try
        For k = 0 To args.Count - 1
            If args(k).IsOutput Then
                Dim argName = args(k).Name
                Dim d = If(String.IsNullOrEmpty(argName), decls(k), decls.First(Function(x) x.Name.Equals(argName, StringComparison.OrdinalIgnoreCase)))
                args(k).Value = sc.Vars(d.Name).Value
            End If
        Next
        Return rv
    End Function

    ''' <summary>The system procedures the install scripts call: logins are PostgreSQL roles, database users a table.</summary>
    Private Function SystemProcedure(name As String, args As List(Of ProcArg)) As Integer?
        Dim arg = Function(k As Integer) If(k < args.Count, ToStr(args(k).Value), "")
        Dim role = Function(n As String) Translator.QuoteIdent(n)
        Dim roleExists = Function(n As String) Not TypeOf Scalar("select 1 from pg_roles where rolname = " & Translator.Literal(n.ToLowerInvariant())) Is DBNull
        Select Case name.ToLowerInvariant()
            Case "sp_addlogin"
                If roleExists(arg(0)) Then Throw New TSqlException(15025, "The server principal '" & arg(0) & "' already exists.")
                Run("CREATE ROLE " & role(arg(0)) & " LOGIN PASSWORD " & Translator.Literal(arg(1)))
            Case "sp_grantlogin"
                If Not roleExists(arg(0)) Then Run("CREATE ROLE " & role(arg(0)) & " LOGIN")
            Case "sp_droplogin", "sp_revokelogin"
                Run("DROP ROLE IF EXISTS " & role(arg(0)))
            Case "sp_password"
                Run("ALTER ROLE " & role(If(arg(2) = "", _s.Login, arg(2))) & " PASSWORD " & Translator.Literal(arg(1)))
            Case "sp_grantdbaccess", "sp_adduser"
                Dim user = If(arg(1) = "", arg(0), arg(1))
                If TypeOf Scalar("insert into tds_sys.users(db, name, login) values (current_schema(), " & Translator.Literal(user) & ", " & Translator.Literal(arg(0)) &
                                 ") on conflict do nothing returning 1") Is DBNull Then Throw New TSqlException(15023, "User, group, or role '" & user & "' already exists in the current database.")
            Case "sp_revokedbaccess", "sp_dropuser"
                Scalar("delete from tds_sys.users where db = current_schema() and lower(name) = lower(" & Translator.Literal(arg(0)) & ") returning 1")
            ' SQL Server changes role membership, the default database or the owner with these
            ' procedures. Here they return 0 and change nothing.
            Case "sp_addrolemember", "sp_droprolemember", "sp_defaultdb", "sp_changedbowner", "sp_addsrvrolemember", "sp_dropsrvrolemember"
                ' roles and owners: the stand-in keeps no permissions
            Case Else
                Return Nothing
        End Select
        Return 0
    End Function

    Private Shared Function ToStr(v As Object) As String
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
        Return TdsType.ToText(v)
    End Function

    ''' <summary>EXEC proc args / EXEC @rc = proc args / EXEC (@sql) inside a batch or procedure.</summary>
    Private Sub ExecCall(toks As List(Of Token), start As Integer, sc As Scope)
        Dim i = start
        If i < toks.Count AndAlso toks(i).IsOp("(") Then
            Dim close = Translator.MatchParen(toks, i)
            Dim sql = ToStr(Eval(toks, i + 1, close, sc))
            _procDepth += 1
            Try
                For Each part In Statements.SplitGo(sql)
                    ExecList(Statements.Parse(part), NewScope())
                Next
            Catch r As ReturnSignal
            Finally
                _procDepth -= 1
            End Try
            Return
        End If
        Dim rcVar As String = Nothing
        If toks(i).Kind = TokKind.Var AndAlso i + 1 < toks.Count AndAlso toks(i + 1).IsOp("=") Then
            rcVar = toks(i).Text
            i += 2
        End If
        ' procedure name (possibly multi-part, or held in a variable)
        Dim nameSb As New StringBuilder()
        If toks(i).Kind = TokKind.Var Then
            nameSb.Append(ToStr(GetVar(sc, toks(i).Text).Value))
            i += 1
        Else
            Do
                nameSb.Append(If(toks(i).Kind = TokKind.QIdent, "[" & toks(i).Text & "]", toks(i).Text))
                i += 1
                If i < toks.Count AndAlso toks(i).IsOp(".") Then
                    nameSb.Append(".")
                    i += 1
                    If toks(i).IsOp(".") Then Continue Do
                Else
                    Exit Do
                End If
            Loop While i < toks.Count
        End If
        Dim args As New List(Of ProcArg)
        For Each r In Translator.SplitTop(toks, i, toks.Count)
            Dim a As New ProcArg()
            Dim s = r.Item1, e = r.Item2
            If e > s AndAlso toks(e - 1).IsWord("OUTPUT", "OUT") Then
                a.IsOutput = True
                e -= 1
            End If
            If e - s >= 2 AndAlso toks(s).Kind = TokKind.Var AndAlso toks(s + 1).IsOp("=") Then
                a.Name = toks(s).Text
                s += 2
            End If
            If e - s = 1 AndAlso toks(s).IsWord("DEFAULT") Then
                a.Value = Nothing
            ElseIf a.IsOutput AndAlso e - s = 1 AndAlso toks(s).Kind = TokKind.Var Then
                a.Target = toks(s).Text
                a.Value = GetVar(sc, a.Target).Value
            ElseIf e - s = 1 AndAlso toks(s).Kind = TokKind.Ident Then
                a.Value = toks(s).Text ' bare word as a string, as SQL Server allows
            Else
                a.Value = Eval(toks, s, e, sc)
            End If
            args.Add(a)
        Next
        Dim rv = CallProcedure(nameSb.ToString(), args)
        For Each a In args
            If a.Target IsNot Nothing Then
                Dim v = GetVar(sc, a.Target)
                v.Value = ConvertTo(a.Value, v.Type)
            End If
        Next
        If rcVar IsNot Nothing Then GetVar(sc, rcVar).Value = rv
    End Sub
End Class
