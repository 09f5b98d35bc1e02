' Stand-in for SQL Server: CREATE / ALTER / DROP of databases (PostgreSQL schemas), tables, views, indexes,
' stored procedures (kept as T-SQL in tds_sys.procedures) and logins (PostgreSQL roles).
Imports Npgsql

Public Module Ddl
    Public Sub Execute(ex As Executor, st As Stmt, ctx As ITranslateContext)
        Dim toks = st.Toks
        Dim verb = toks(0).Upper
        Dim k = 1
        Dim orAlter = False
        If toks.Count > 3 AndAlso toks(1).IsWord("OR") Then
            orAlter = True
            k = 3
        End If
        Dim what = toks(k).Upper
        If verb = "CREATE" AndAlso (what = "UNIQUE" OrElse what = "CLUSTERED" OrElse what = "NONCLUSTERED") Then what = "INDEX"
        Select Case verb & " " & what
            Case "CREATE DATABASE" : CreateDatabase(ex, toks(k + 1).Text)
            Case "DROP DATABASE" : DropDatabase(ex, toks, k + 1)
            ' ALTER DATABASE is accepted and ignored here, so no database option changes; SQL
            ' Server applies the requested change.
            Case "ALTER DATABASE" : ex.RunDdl("SELECT 1")
            Case "CREATE TABLE" : CreateTable(ex, toks, k + 1, ctx)
            Case "ALTER TABLE" : AlterTable(ex, toks, k + 1, ctx)
            Case "DROP TABLE", "DROP VIEW"
                Dim j = k + 1
                Dim ifExists = False
                If toks(j).IsWord("IF") Then
                    ifExists = True
                    j += 2
                End If
                ex.RunDdl("DROP " & what & If(ifExists, " IF EXISTS ", " ") & Translator.Translate(toks, j, toks.Count, ctx))
            Case "CREATE VIEW", "ALTER VIEW"
                CreateView(ex, st, k + 1, ctx, verb = "ALTER" OrElse orAlter)
            Case "CREATE PROC", "CREATE PROCEDURE", "ALTER PROC", "ALTER PROCEDURE"
                CreateProcedure(ex, st, k + 1, verb = "ALTER" OrElse orAlter)
            Case "DROP PROC", "DROP PROCEDURE"
                Dim j = k + 1
                Dim ifExists = False
                If toks(j).IsWord("IF") Then
                    ifExists = True
                    j += 2
                End If
                For Each r In Translator.SplitTop(toks, j, toks.Count)
                    Dim name = toks(r.Item2 - 1).Text
                    Dim n = ex.DdlScalar("delete from tds_sys.procedures where db = current_schema() and name = " & Translator.Literal(name.ToLowerInvariant()) & " returning 1")
                    If TypeOf n Is DBNull AndAlso Not ifExists Then Throw New TSqlException(3701, "Cannot drop the procedure '" & name & "', because it does not exist or you do not have permission.", 11)
                Next
                ex.RunDdl("SELECT 1")
            Case "CREATE INDEX" : CreateIndex(ex, toks, k, ctx)
            Case "DROP INDEX"
                Dim j = k + 1
                If toks(j).IsWord("IF") Then j += 2
                Dim idx = toks(j).Text, tbl As String = Nothing
                If j + 2 < toks.Count AndAlso toks(j + 1).IsOp(".") Then
                    tbl = idx
                    idx = toks(j + 2).Text
                ElseIf j + 2 < toks.Count AndAlso toks(j + 1).IsWord("ON") Then
                    tbl = toks(toks.Count - 1).Text
                End If
                ' IF EXISTS is always added, so dropping a missing index gives no error, unlike
                ' SQL Server. The index name is prefixed with the table name and cut to 63
                ' characters, while SQL Server scopes index names to their table.
                ex.RunDdl("DROP INDEX IF EXISTS " & IndexName(tbl, idx))
            Case "CREATE LOGIN"
                Dim pw = toks.SkipWhile(Function(t) Not t.IsWord("PASSWORD")).Skip(2).FirstOrDefault()
                ex.RunDdl("CREATE ROLE " & Translator.QuoteIdent(toks(k + 1).Text) & " LOGIN PASSWORD " & Translator.Literal(If(pw Is Nothing, "", pw.Text)))
            Case "ALTER LOGIN"
                Dim pw = toks.SkipWhile(Function(t) Not t.IsWord("PASSWORD")).Skip(2).FirstOrDefault()
                If pw IsNot Nothing Then
                    ex.RunDdl("ALTER ROLE " & Translator.QuoteIdent(toks(k + 1).Text) & " PASSWORD " & Translator.Literal(pw.Text))
                Else
                    ' ALTER LOGIN without a PASSWORD clause changes nothing here, whereas SQL
                    ' Server applies the other options, such as ENABLE, DISABLE or a rename.
                    ex.RunDdl("SELECT 1")
                End If
            Case "DROP LOGIN"
                ' IF EXISTS is always added, so dropping a login that does not exist succeeds
                ' silently; SQL Server raises an error for a missing login.
                ex.RunDdl("DROP ROLE IF EXISTS " & Translator.QuoteIdent(toks(k + 1).Text))
            Case "CREATE USER", "ALTER USER", "DROP USER", "CREATE ROLE", "ALTER ROLE", "DROP ROLE", "CREATE SCHEMA"
                ' database users, roles and schemas: the stand-in keeps no permissions
                ex.RunDdl("SELECT 1")
            Case Else
                Throw New TSqlException(50000, verb & " " & what & " is not supported by the SQL Server stand-in.")
        End Select
    End Sub

    Private Sub CreateDatabase(ex As Executor, name As String)
        Dim n = ex.DdlScalar("insert into tds_sys.databases(name) select " & Translator.Literal(name) &
                             " where not exists (select 1 from tds_sys.databases where lower(name) = lower(" & Translator.Literal(name) & ")) returning 1")
        If TypeOf n Is DBNull Then Throw New TSqlException(1801, "Database '" & name & "' already exists. Choose a different database name.")
        ex.RunDdl("CREATE SCHEMA IF NOT EXISTS " & Catalog.SchemaOf(name))
    End Sub

    Private Sub DropDatabase(ex As Executor, toks As List(Of Token), j As Integer)
        Dim ifExists = False
        If toks(j).IsWord("IF") Then
            ifExists = True
            j += 2
        End If
        Dim name = toks(j).Text
        Dim n = ex.DdlScalar("delete from tds_sys.databases where lower(name) = lower(" & Translator.Literal(name) & ") and lower(name) <> 'master' returning 1")
        If TypeOf n Is DBNull Then
            If ifExists Then ex.RunDdl("SELECT 1") : Return
            Throw New TSqlException(3701, "Cannot drop the database '" & name & "', because it does not exist or you do not have permission.", 11)
        End If
        ex.DdlScalar("delete from tds_sys.procedures where db = " & Translator.Literal(name.ToLowerInvariant()) & " returning 1")
        ex.RunDdl("DROP SCHEMA IF EXISTS " & Catalog.SchemaOf(name) & " CASCADE")
    End Sub

    Private Function IndexName(table As String, index As String) As String
        Dim n = If(table Is Nothing, index, table & "_" & index).ToLowerInvariant()
        If n.Length > 63 Then n = n.Substring(0, 63)
        Return Translator.QuoteIdent(n)
    End Function

    ''' <summary>Drops SQL Server storage words (CLUSTERED, ASC in keys, WITH (...) options, ON [PRIMARY]).</summary>
    Private Function Clean(toks As List(Of Token), s As Integer, e As Integer, Optional keepOrder As Boolean = False) As List(Of Token)
        Dim res As New List(Of Token)
        Dim i = s
        While i < e
            Dim t = toks(i)
            If t.IsWord("CLUSTERED", "NONCLUSTERED", "ROWGUIDCOL", "SPARSE", "FILESTREAM") Then
                i += 1
            ElseIf Not keepOrder AndAlso t.IsWord("ASC", "DESC") Then
                i += 1
            ElseIf t.IsWord("NOT") AndAlso i + 2 < e AndAlso toks(i + 1).IsWord("FOR") AndAlso toks(i + 2).IsWord("REPLICATION") Then
                i += 3
            ElseIf t.IsWord("WITH") AndAlso i + 1 < e AndAlso toks(i + 1).IsOp("(") Then
                i = Translator.MatchParen(toks, i + 1, e) + 1
            ElseIf t.IsWord("WITH") AndAlso i + 1 < e AndAlso toks(i + 1).IsWord("FILLFACTOR") Then
                i += 4
            ElseIf t.IsWord("WITH") AndAlso i + 1 < e AndAlso toks(i + 1).IsWord("CHECK", "NOCHECK") Then
                i += 2
            ElseIf t.IsWord("ON") AndAlso i + 1 < e AndAlso Not toks(i + 1).IsWord("DELETE", "UPDATE") AndAlso (toks(i + 1).Kind = TokKind.QIdent OrElse toks(i + 1).Kind = TokKind.Ident) AndAlso
                   (i + 2 >= e OrElse toks(i + 2).IsWord("TEXTIMAGE_ON", "FILESTREAM_ON", "WITH") OrElse toks(i + 2).IsOp(";")) Then
                i += 2
            ElseIf t.IsWord("TEXTIMAGE_ON", "FILESTREAM_ON") Then
                i += 2
            ElseIf t.IsWord("COLLATE") Then
                i += 2
            Else
                res.Add(t)
                i += 1
            End If
        End While
        Return res
    End Function

    Private Function IsConstraintStart(t As Token) As Boolean
        Return t.IsWord("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX")
    End Function

    Private Function ColumnDef(toks As List(Of Token), s As Integer, e As Integer, ctx As ITranslateContext) As String
        Dim name = toks(s).Text
        Catalog.RememberName(name)
        If s + 1 < e AndAlso toks(s + 1).IsWord("AS") Then
            ' A computed column always becomes a stored citext column, whereas SQL Server computes
            ' it on read unless it is PERSISTED and takes its type from the expression.
            Return Translator.QuoteIdent(name) & " citext GENERATED ALWAYS AS ((" & Translator.Translate(toks, s + 2, e, ctx) & ")::citext) STORED"
        End If
        Dim ty = Translator.MapType(toks, s + 1)
        Dim i = s + 1 + ty.TokenCount
        Dim sb As New StringBuilder(Translator.QuoteIdent(name))
        Dim identity As String = Nothing
        Dim rest As New List(Of Token)
        While i < e
            Dim t = toks(i)
            If t.IsWord("IDENTITY") Then
                Dim seed = "1", inc = "1"
                If i + 1 < e AndAlso toks(i + 1).IsOp("(") Then
                    Dim close = Translator.MatchParen(toks, i + 1, e)
                    Dim args = Translator.SplitTop(toks, i + 2, close)
                    seed = String.Join("", toks.GetRange(args(0).Item1, args(0).Item2 - args(0).Item1).Select(Function(x) x.Text))
                    If args.Count > 1 Then inc = String.Join("", toks.GetRange(args(1).Item1, args(1).Item2 - args(1).Item1).Select(Function(x) x.Text))
                    i = close + 1
                Else
                    i += 1
                End If
                ' BY DEFAULT lets inserts give explicit identity values at any time, whereas SQL
                ' Server rejects them unless IDENTITY_INSERT is ON for the table.
                identity = " GENERATED BY DEFAULT AS IDENTITY (START WITH " & seed & " INCREMENT BY " & inc & ")"
            Else
                rest.Add(t)
                i += 1
            End If
        End While
        Dim pgType = ty.PgType
        If identity IsNot Nothing AndAlso Not ty.IsIdentityCapable Then pgType = "bigint"
        If identity IsNot Nothing AndAlso pgType.StartsWith("numeric") Then pgType = "bigint"
        sb.Append(" " & pgType)
        If identity IsNot Nothing Then sb.Append(identity)
        Dim cleaned = Clean(rest, 0, rest.Count)
        If cleaned.Count > 0 Then sb.Append(" " & Translator.Translate(cleaned, ctx))
        Return sb.ToString()
    End Function

    Private Sub CreateTable(ex As Executor, toks As List(Of Token), j As Integer, ctx As ITranslateContext)
        ex.RunDdl(CreateTableSql(toks, j, ctx))
    End Sub

    ''' <summary>CREATE TABLE name (...) from the tokens of the name at j on.</summary>
    Public Function CreateTableSql(toks As List(Of Token), j As Integer, ctx As ITranslateContext) As String
        Dim open = j
        While Not toks(open).IsOp("(")
            open += 1
        End While
        Dim nameSql = Translator.Translate(toks, j, open, ctx)
        Catalog.RememberName(toks(open - 1).Text)
        Dim temp = toks(open - 1).Text.StartsWith("#")
        Dim close = Translator.MatchParen(toks, open)
        Dim items As New List(Of String)
        For Each r In Translator.SplitTop(toks, open + 1, close)
            If r.Item2 <= r.Item1 Then Continue For
            If toks(r.Item1).IsWord("INDEX") Then Continue For
            If IsConstraintStart(toks(r.Item1)) Then
                items.Add(Translator.Translate(Clean(toks, r.Item1, r.Item2), ctx))
            Else
                items.Add(ColumnDef(toks, r.Item1, r.Item2, ctx))
            End If
        Next
        Return "CREATE " & If(temp, "TEMP ", "") & "TABLE " & nameSql & " (" & String.Join(", ", items) & ")"
    End Function

    Private Sub AlterTable(ex As Executor, toks As List(Of Token), j As Integer, ctx As ITranslateContext)
        Dim nameEnd = j + 1
        While nameEnd < toks.Count AndAlso toks(nameEnd).IsOp(".")
            nameEnd += 2
        End While
        Dim tableSql = Translator.Translate(toks, j, nameEnd, ctx)
        Dim i = nameEnd
        If toks(i).IsWord("WITH") AndAlso i + 1 < toks.Count AndAlso toks(i + 1).IsWord("CHECK", "NOCHECK") Then i += 2
        Dim action = toks(i).Upper
        Dim actions As New List(Of String)
        Select Case action
            Case "ADD"
                For Each r In Translator.SplitTop(toks, i + 1, toks.Count)
                    Dim s = r.Item1
                    ' ADD CONSTRAINT DF_x DEFAULT (v) FOR col
                    Dim forAt = -1
                    For q = s To r.Item2 - 1
                        If toks(q).IsWord("FOR") AndAlso q > s AndAlso Not toks(q - 1).IsWord("NOT") Then forAt = q
                    Next
                    Dim defAt = toks.FindIndex(s, r.Item2 - s, Function(x) x.IsWord("DEFAULT"))
                    If forAt > 0 AndAlso defAt >= 0 AndAlso defAt < forAt Then
                        ' The default becomes a plain column default and the constraint name is
                        ' discarded, so a later DROP CONSTRAINT with that name will not find it,
                        ' unlike in SQL Server.
                        actions.Add("ALTER COLUMN " & Translator.Translate(toks, forAt + 1, r.Item2, ctx) & " SET DEFAULT " & Translator.Translate(toks, defAt + 1, forAt, ctx))
                    ElseIf IsConstraintStart(toks(s)) Then
                        actions.Add("ADD " & Translator.Translate(Clean(toks, s, r.Item2), ctx))
                    Else
                        If toks(s).IsWord("COLUMN") Then s += 1
                        actions.Add("ADD COLUMN " & ColumnDef(toks, s, r.Item2, ctx))
                    End If
                Next
            Case "ALTER"
                Dim s = i + 1
                If toks(s).IsWord("COLUMN") Then s += 1
                Dim col = Translator.QuoteIdent(toks(s).Text)
                Dim ty = Translator.MapType(toks, s + 1)
                actions.Add("ALTER COLUMN " & col & " TYPE " & ty.PgType & " USING " & col & "::" & ty.PgType)
                Dim after = s + 1 + ty.TokenCount
                If after < toks.Count AndAlso toks(after).IsWord("NOT") Then actions.Add("ALTER COLUMN " & col & " SET NOT NULL")
                If after < toks.Count AndAlso toks(after).IsWord("NULL") Then actions.Add("ALTER COLUMN " & col & " DROP NOT NULL")
            Case "DROP"
                Dim s = i + 1
                Dim kind = "COLUMN"
                If toks(s).IsWord("COLUMN", "CONSTRAINT") Then
                    kind = toks(s).Upper
                    s += 1
                End If
                For Each r In Translator.SplitTop(toks, s, toks.Count)
                    actions.Add("DROP " & kind & " " & Translator.Translate(toks, r.Item1, r.Item2, ctx))
                Next
            ' Enabling or disabling constraints and triggers, and SET options, are accepted and
            ' ignored, so constraints stay enforced; SQL Server would change them.
            Case "CHECK", "NOCHECK", "ENABLE", "DISABLE", "SET"
                ex.RunDdl("SELECT 1")
                Return
            Case Else
                Throw New TSqlException(50000, "ALTER TABLE ... " & action & " is not supported by the SQL Server stand-in.")
        End Select
        ex.RunDdl("ALTER TABLE " & tableSql & " " & String.Join(", ", actions))
    End Sub

    Private Sub CreateIndex(ex As Executor, toks As List(Of Token), k As Integer, ctx As ITranslateContext)
        Dim unique = toks.Take(toks.FindIndex(Function(t) t.IsWord("INDEX"))).Any(Function(t) t.IsWord("UNIQUE"))
        Dim at = toks.FindIndex(Function(t) t.IsWord("INDEX"))
        Dim idx = toks(at + 1).Text
        Dim onAt = at + 2
        Dim open = toks.FindIndex(onAt, Function(t) t.IsOp("("))
        Dim tableSql = Translator.Translate(toks, onAt + 1, open, ctx)
        Dim rest = Clean(toks, open, toks.Count, True)
        ' IF NOT EXISTS means an index whose name is already taken is silently kept, whereas SQL
        ' Server reports a duplicate index name.
        ex.RunDdl("CREATE " & If(unique, "UNIQUE ", "") & "INDEX IF NOT EXISTS " & IndexName(toks(open - 1).Text, idx) & " ON " & tableSql & " " & Translator.Translate(rest, ctx))
    End Sub

    Private Sub CreateView(ex As Executor, st As Stmt, j As Integer, ctx As ITranslateContext, replace As Boolean)
        Dim toks = st.Toks
        Dim asAt = toks.FindIndex(j, Function(t) t.IsWord("AS"))
        ' the spelling of the view's columns: qualified names, aliases and plain names in the select list
        For q = j To toks.Count - 1
            Dim t = toks(q)
            If t.Kind <> TokKind.Ident AndAlso t.Kind <> TokKind.QIdent Then Continue For
            If q = j OrElse toks(q - 1).IsOp(".") OrElse toks(q - 1).IsWord("AS") OrElse
               (q + 1 < toks.Count AndAlso (toks(q + 1).IsOp(",") OrElse toks(q + 1).IsWord("FROM"))) Then Catalog.RememberName(t.Text)
        Next
        Dim body = toks.GetRange(asAt + 1, toks.Count - asAt - 1)
        Dim head = Translator.Translate(toks, j, asAt, ctx)
        ' ALTER VIEW drops and recreates the view, so grants and dependent objects tied to the old
        ' view are not carried over as they are by an in-place ALTER VIEW in SQL Server.
        If replace Then ex.RunDdl("DROP VIEW IF EXISTS " & Translator.Translate(toks, j, j + 1 + If(j + 2 < asAt AndAlso toks(j + 1).IsOp("."), 2, 0), ctx))
        ex.RunDdl("CREATE VIEW " & head & " AS " & Translator.Translate(body, ctx))
    End Sub

    Private Sub CreateProcedure(ex As Executor, st As Stmt, j As Integer, replace As Boolean)
        Dim toks = st.Toks
        ' name: one to three parts
        Dim nameEnd = j + 1
        While nameEnd + 1 < toks.Count AndAlso toks(nameEnd).IsOp(".")
            nameEnd += 2
        End While
        Dim name = toks(nameEnd - 1).Text
        If nameEnd < toks.Count AndAlso toks(nameEnd).IsOp(";") Then nameEnd += 2
        Dim depth = 0, asAt = -1, withAt = -1
        For q = nameEnd To toks.Count - 1
            If toks(q).IsOp("(") Then depth += 1
            If toks(q).IsOp(")") Then depth -= 1
            If depth = 0 AndAlso toks(q).IsWord("WITH") AndAlso withAt < 0 Then withAt = q
            If depth = 0 AndAlso toks(q).IsWord("AS") Then
                asAt = q
                Exit For
            End If
        Next
        If asAt < 0 Then Throw New TSqlException(156, "Incorrect syntax near the keyword 'PROCEDURE'.", 15)
        Dim src = st.Source
        Dim baseOff = toks(0).Pos
        Dim paramsEnd = If(withAt >= 0, withAt, asAt)
        Dim params = If(paramsEnd > nameEnd, src.Substring(toks(nameEnd).Pos - baseOff, toks(paramsEnd).Pos - toks(nameEnd).Pos), "")
        Dim body = If(asAt + 1 < toks.Count, src.Substring(toks(asAt + 1).Pos - baseOff), "")
        Catalog.RememberName(name)
        Dim sql = "insert into tds_sys.procedures(db, name, params, body, source) values (current_schema(), " & Translator.Literal(name.ToLowerInvariant()) & ", " &
                  Translator.Literal(params) & ", " & Translator.Literal(body) & ", " & Translator.Literal(src) & ")"
        If replace Then
            sql &= " on conflict (db, name) do update set params = excluded.params, body = excluded.body, source = excluded.source"
        Else
            Dim exists = ex.DdlScalar("select 1 from tds_sys.procedures where db = current_schema() and name = " & Translator.Literal(name.ToLowerInvariant()))
            If Not TypeOf exists Is DBNull Then Throw New TSqlException(2714, "There is already an object named '" & name & "' in the database.")
        End If
        ' check the body parses before keeping it
        Statements.Parse(body)
        ex.RunDdl(sql)
    End Sub
End Module
