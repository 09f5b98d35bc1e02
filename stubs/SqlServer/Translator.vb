' Stand-in for SQL Server: reads T-SQL into tokens and writes the PostgreSQL statement that does the same
' (names, TOP, CONVERT/CAST, date functions, table hints, case-insensitive LIKE, variables as literals).
Imports System.Globalization

Public Enum TokKind
    Ident
    QIdent
    Var
    SysVar
    Str
    Num
    Hex
    Op
End Enum

Public Class Token
    Public Kind As TokKind
    Public Text As String
    Public Upper As String
    Public Pos As Integer

    Public Sub New(kind As TokKind, text As String, pos As Integer)
        Me.Kind = kind
        Me.Text = text
        Me.Upper = text.ToUpperInvariant()
        Me.Pos = pos
    End Sub

    Public Function IsWord(ParamArray words As String()) As Boolean
        Return Kind = TokKind.Ident AndAlso Array.IndexOf(words, Upper) >= 0
    End Function

    Public Function IsOp(s As String) As Boolean
        Return Kind = TokKind.Op AndAlso Text = s
    End Function

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class

''' <summary>An error to hand back to the client as a SQL Server error.</summary>
Public Class TSqlException
    Inherits Exception
    Public Number As Integer
    Public Severity As Integer
    Public State As Integer = 1

    Public Sub New(number As Integer, message As String, Optional severity As Integer = 16)
        MyBase.New(message)
        Me.Number = number
        Me.Severity = severity
    End Sub
End Class

''' <summary>What a translation needs from the statement's surroundings.</summary>
Public Interface ITranslateContext
    Function RenderVariable(name As String) As String
    Function RowCount() As Long
    Function TranCount() As Integer
    Sub SeeName(name As String)
End Interface

Public Module Translator
    Private ReadOnly PgReserved As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "limit", "analyse", "analyze", "array", "asymmetric", "both", "do", "leading", "trailing", "only", "placing", "returning",
        "symmetric", "variadic", "window", "lateral", "freeze", "verbose", "ilike", "notnull", "concurrently", "collation",
        "tablesample", "order", "group", "deferrable", "initially", "localtime", "localtimestamp", "overlaps", "similar",
        "current_catalog", "current_role", "current_schema"}

    Private ReadOnly TableHints As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "NOLOCK", "READUNCOMMITTED", "UPDLOCK", "ROWLOCK", "HOLDLOCK", "NOWAIT", "READPAST", "TABLOCK", "TABLOCKX", "PAGLOCK",
        "XLOCK", "INDEX", "FORCESEEK", "SERIALIZABLE", "REPEATABLEREAD", "READCOMMITTED", "READCOMMITTEDLOCK", "NOEXPAND"}

    ' ---------------- tokens ----------------

    ''' <summary>The session's QUOTED_IDENTIFIER OFF, on the thread that serves it: "..." is a string.</summary>
    <ThreadStatic> Public QuotedStrings As Boolean

    Public Function Tokenize(sql As String) As List(Of Token)
        Dim res As New List(Of Token)
        Dim i = 0, n = sql.Length
        While i < n
            Dim c = sql(i)
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> vbLf(0)
                    i += 1
                End While
            ElseIf c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim depth = 0
                Do
                    If i + 1 < n AndAlso sql(i) = "/"c AndAlso sql(i + 1) = "*"c Then
                        depth += 1 : i += 2
                    ElseIf i + 1 < n AndAlso sql(i) = "*"c AndAlso sql(i + 1) = "/"c Then
                        depth -= 1 : i += 2
                    Else
                        i += 1
                    End If
                Loop While depth > 0 AndAlso i < n
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c) OrElse (c = """"c AndAlso QuotedStrings) Then
                Dim start = i
                Dim q = If(c = """"c, """"c, "'"c)
                If c <> q Then i += 1
                i += 1
                Dim sb As New StringBuilder()
                While i < n
                    If sql(i) = q Then
                        If i + 1 < n AndAlso sql(i + 1) = q Then
                            sb.Append(q) : i += 2
                        Else
                            i += 1 : Exit While
                        End If
                    Else
                        sb.Append(sql(i)) : i += 1
                    End If
                End While
                res.Add(New Token(TokKind.Str, sb.ToString(), start))
            ElseIf c = "["c OrElse c = """"c Then
                Dim close = If(c = "["c, "]"c, """"c)
                Dim start = i
                i += 1
                Dim sb As New StringBuilder()
                While i < n
                    If sql(i) = close Then
                        If i + 1 < n AndAlso sql(i + 1) = close Then
                            sb.Append(close) : i += 2
                        Else
                            i += 1 : Exit While
                        End If
                    Else
                        sb.Append(sql(i)) : i += 1
                    End If
                End While
                res.Add(New Token(TokKind.QIdent, sb.ToString(), start))
            ElseIf c = "@"c Then
                Dim start = i
                i += 1
                Dim sys = i < n AndAlso sql(i) = "@"c
                If sys Then i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_#$@".IndexOf(sql(i)) >= 0)
                    i += 1
                End While
                res.Add(New Token(If(sys, TokKind.SysVar, TokKind.Var), sql.Substring(start, i - start), start))
            ElseIf c = "0"c AndAlso i + 1 < n AndAlso (sql(i + 1) = "x"c OrElse sql(i + 1) = "X"c) Then
                Dim start = i
                i += 2
                While i < n AndAlso Uri.IsHexDigit(sql(i))
                    i += 1
                End While
                res.Add(New Token(TokKind.Hex, sql.Substring(start + 2, i - start - 2), start))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                Dim start = i
                While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c)
                    i += 1
                End While
                If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse ((sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c) AndAlso i + 2 < n AndAlso Char.IsDigit(sql(i + 2)))) Then
                    i += 2
                    While i < n AndAlso Char.IsDigit(sql(i))
                        i += 1
                    End While
                End If
                res.Add(New Token(TokKind.Num, sql.Substring(start, i - start), start))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                Dim start = i
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_#$".IndexOf(sql(i)) >= 0)
                    i += 1
                End While
                res.Add(New Token(TokKind.Ident, sql.Substring(start, i - start), start))
            Else
                Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                If two = ">=" OrElse two = "<=" OrElse two = "<>" OrElse two = "!=" OrElse two = "!<" OrElse two = "!>" OrElse
                   two = "+=" OrElse two = "-=" OrElse two = "*=" OrElse two = "/=" OrElse two = "||" OrElse two = "::" Then
                    res.Add(New Token(TokKind.Op, two, i)) : i += 2
                Else
                    res.Add(New Token(TokKind.Op, c.ToString(), i)) : i += 1
                End If
            End If
        End While
        Return res
    End Function

    ' ---------------- literals and names ----------------

    Public Function Literal(s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    ''' <summary>A name as PostgreSQL sees it: lower case (names are case-insensitive), always quoted so that
    ''' no word reserved only in PostgreSQL (user, offset, analyse, ...) gets in the way.</summary>
    Public Function QuoteIdent(name As String) As String
        Return """" & name.ToLowerInvariant().Replace("""", """""") & """"
    End Function

    ''' <summary>A value as a PostgreSQL literal; strings stay untyped so PostgreSQL fits them to their use, as SQL Server converts.</summary>
    Public Function ValueLiteral(v As Object) As String
        Dim inv = CultureInfo.InvariantCulture
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return "NULL"
        If TypeOf v Is String Then Return Literal(DirectCast(v, String))
        If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), "true", "false")
        If TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then Return Convert.ToString(v, inv)
        If TypeOf v Is Decimal Then
            Dim s = DirectCast(v, Decimal).ToString(inv)
            Return If(s.StartsWith("-"), "(" & s & ")", s)
        End If
        If TypeOf v Is Double OrElse TypeOf v Is Single Then
            Return "(" & Convert.ToDouble(v).ToString("R", inv) & ")::float8"
        End If
        ' Only three fraction digits are written, so anything below a millisecond is lost, whereas
        ' SQL Server's datetime2 keeps steps of 100 nanoseconds.
        If TypeOf v Is Date Then Return "timestamp '" & DirectCast(v, Date).ToString("yyyy-MM-dd HH:mm:ss.fff", inv) & "'"
        ' The offset is dropped and the wall time is sent as a timestamp without time zone, while
        ' SQL Server's datetimeoffset keeps the offset.
        If TypeOf v Is DateTimeOffset Then Return "timestamp '" & DirectCast(v, DateTimeOffset).DateTime.ToString("yyyy-MM-dd HH:mm:ss.fff", inv) & "'"
        If TypeOf v Is Guid Then Return "'" & DirectCast(v, Guid).ToString() & "'::uuid"
        If TypeOf v Is TimeSpan Then Return "time '" & DirectCast(v, TimeSpan).ToString() & "'"
        If TypeOf v Is Byte() Then Return "'\x" & BitConverter.ToString(DirectCast(v, Byte())).Replace("-", "") & "'::bytea"
        Return Literal(Convert.ToString(v, inv))
    End Function

    Public Class SqlTypeInfo
        Public PgType As String
        Public IsString As Boolean
        Public IsDate As Boolean
        Public Length As Integer = -1
        Public TokenCount As Integer
        Public IsIdentityCapable As Boolean
    End Class

    ''' <summary>Maps a T-SQL type (tokens from start) to its PostgreSQL type.</summary>
    Public Function MapType(toks As IList(Of Token), start As Integer) As SqlTypeInfo
        Dim info As New SqlTypeInfo()
        Dim name = toks(start).Text.ToUpperInvariant()
        Dim args As New List(Of String)
        Dim i = start + 1
        If i < toks.Count AndAlso toks(i).IsOp("(") Then
            i += 1
            While i < toks.Count AndAlso Not toks(i).IsOp(")")
                If Not toks(i).IsOp(",") Then args.Add(toks(i).Text)
                i += 1
            End While
            i += 1
        End If
        info.TokenCount = i - start
        Dim firstArg = If(args.Count > 0, args(0), Nothing)
        Select Case name
            Case "NVARCHAR", "VARCHAR", "CHAR", "NCHAR", "NTEXT", "TEXT", "SYSNAME", "XML", "CHARACTER", "NATIONAL"
                info.PgType = "citext"
                info.IsString = True
                Dim len As Integer
                If firstArg IsNot Nothing AndAlso Integer.TryParse(firstArg, len) Then info.Length = len
            Case "INT", "INTEGER" : info.PgType = "integer" : info.IsIdentityCapable = True
            Case "BIGINT" : info.PgType = "bigint" : info.IsIdentityCapable = True
            ' TINYINT becomes smallint, which also accepts negative numbers and values above 255
            ' that SQL Server's unsigned one-byte tinyint rejects.
            Case "SMALLINT", "TINYINT" : info.PgType = "smallint" : info.IsIdentityCapable = True
            Case "BIT" : info.PgType = "boolean"
            Case "DECIMAL", "NUMERIC", "DEC"
                info.PgType = "numeric(" & If(firstArg, "18") & "," & If(args.Count > 1, args(1), "0") & ")"
                info.IsIdentityCapable = args.Count < 2 OrElse args(1) = "0"
            Case "MONEY" : info.PgType = "numeric(19,4)"
            Case "SMALLMONEY" : info.PgType = "numeric(10,4)"
            ' FLOAT(n) always becomes double precision, while in SQL Server float(1) to float(24)
            ' is the four-byte real.
            Case "FLOAT" : info.PgType = "double precision"
            Case "REAL" : info.PgType = "real"
            ' timestamp(3) keeps whole milliseconds, while SQL Server's datetime rounds to steps
            ' of .000, .003 and .007 seconds, so stored values can differ in the last digit.
            Case "DATETIME" : info.PgType = "timestamp(3)" : info.IsDate = True
            ' timestamp(0) keeps seconds, while SQL Server's smalldatetime rounds to the minute.
            Case "SMALLDATETIME" : info.PgType = "timestamp(0)" : info.IsDate = True
            ' A precision argument such as DATETIME2(3) or TIME(0) is ignored, and PostgreSQL
            ' keeps microseconds where SQL Server's default scale of 7 keeps 100 nanoseconds.
            Case "DATETIME2" : info.PgType = "timestamp" : info.IsDate = True
            Case "DATE" : info.PgType = "date" : info.IsDate = True
            Case "TIME" : info.PgType = "time"
            Case "DATETIMEOFFSET" : info.PgType = "timestamptz" : info.IsDate = True
            Case "UNIQUEIDENTIFIER" : info.PgType = "uuid"
            ' TIMESTAMP and ROWVERSION become a plain bytea column, so no value is generated or
            ' changed on insert and update as SQL Server does.
            Case "VARBINARY", "BINARY", "IMAGE", "TIMESTAMP", "ROWVERSION" : info.PgType = "bytea"
            Case "SQL_VARIANT" : info.PgType = "text"
            Case Else : info.PgType = QuoteIdent(toks(start).Text)
        End Select
        Return info
    End Function

    ''' <summary>Index of the token closing the parenthesis opened at open.</summary>
    Public Function MatchParen(toks As IList(Of Token), open As Integer, Optional limit As Integer = -1) As Integer
        If limit < 0 Then limit = toks.Count
        Dim depth = 0
        For i = open To limit - 1
            If toks(i).IsOp("(") Then depth += 1
            If toks(i).IsOp(")") Then
                depth -= 1
                If depth = 0 Then Return i
            End If
        Next
        Throw New TSqlException(102, "Incorrect syntax near '('.", 15)
    End Function

    ''' <summary>Ranges [s, e) of the top-level comma-separated pieces in [s, e).</summary>
    Public Function SplitTop(toks As IList(Of Token), s As Integer, e As Integer, Optional sep As String = ",") As List(Of Tuple(Of Integer, Integer))
        Dim res As New List(Of Tuple(Of Integer, Integer))
        Dim depth = 0, caseDepth = 0, st = s
        For i = s To e - 1
            Dim t = toks(i)
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            If t.IsWord("CASE") Then caseDepth += 1
            If t.IsWord("END") AndAlso caseDepth > 0 Then caseDepth -= 1
            If depth = 0 AndAlso caseDepth = 0 AndAlso t.IsOp(sep) Then
                res.Add(Tuple.Create(st, i))
                st = i + 1
            End If
        Next
        If e > st OrElse res.Count > 0 Then res.Add(Tuple.Create(st, e))
        Return res
    End Function

    ' ---------------- expressions and statements ----------------

    Public Function Translate(toks As IList(Of Token), ctx As ITranslateContext) As String
        Return Translate(toks, 0, toks.Count, ctx)
    End Function

    ''' <summary>(SELECT expr FROM ... [ORDER BY ...] FOR XML PATH('')) - the concatenation idiom - as string_agg.</summary>
    Private Function RewriteForXmlPath(toks As IList(Of Token), ByRef s As Integer, ByRef e As Integer) As IList(Of Token)
        Dim at = -1
        For k = s To e - 4
            If toks(k).IsWord("FOR") AndAlso toks(k + 1).IsWord("XML") AndAlso toks(k + 2).IsWord("PATH") Then
                at = k
                Exit For
            End If
        Next
        If at < 0 Then Return toks
        ' the SELECT of this query: walk back to the unmatched "(" (or the start)
        Dim depth = 0, selAt = -1
        For k = at - 1 To s Step -1
            If toks(k).IsOp(")") Then depth += 1
            If toks(k).IsOp("(") Then
                If depth = 0 Then Exit For
                depth -= 1
            End If
            If depth = 0 AndAlso toks(k).IsWord("SELECT") Then selAt = k
        Next
        If selAt < 0 Then Return toks
        Dim pathEnd = at + 3
        If pathEnd < e AndAlso toks(pathEnd).IsOp("(") Then pathEnd = MatchParen(toks, pathEnd, e) + 1
        ' select list and ORDER BY of that query
        Dim fromAt = -1, orderAt = -1
        depth = 0
        For k = selAt + 1 To at - 1
            If toks(k).IsOp("(") Then depth += 1
            If toks(k).IsOp(")") Then depth -= 1
            If depth = 0 AndAlso fromAt < 0 AndAlso toks(k).IsWord("FROM") Then fromAt = k
            If depth = 0 AndAlso toks(k).IsWord("ORDER") AndAlso k + 1 < at AndAlso toks(k + 1).IsWord("BY") Then orderAt = k
        Next
        If fromAt < 0 Then Return toks
        Dim listEnd = fromAt
        If listEnd - 2 > selAt AndAlso toks(listEnd - 2).IsWord("AS") Then listEnd -= 2
        Dim res As New List(Of Token)
        For k = 0 To selAt
            res.Add(toks(k))
        Next
        res.Add(New Token(TokKind.Ident, "string_agg", 0))
        res.Add(New Token(TokKind.Op, "(", 0))
        res.Add(New Token(TokKind.Op, "(", 0))
        For k = selAt + 1 To listEnd - 1
            res.Add(toks(k))
        Next
        res.Add(New Token(TokKind.Op, ")", 0))
        res.Add(New Token(TokKind.Op, "::", 0))
        res.Add(New Token(TokKind.Ident, "text", 0))
        res.Add(New Token(TokKind.Op, ",", 0))
        res.Add(New Token(TokKind.Str, "", 0))
        If orderAt > 0 Then
            For k = orderAt To at - 1
                res.Add(toks(k))
            Next
        End If
        res.Add(New Token(TokKind.Op, ")", 0))
        For k = fromAt To If(orderAt > 0, orderAt, at) - 1
            res.Add(toks(k))
        Next
        For k = pathEnd To toks.Count - 1
            res.Add(toks(k))
        Next
        e -= (toks.Count - res.Count)
        Return RewriteForXmlPath(res, s, e)
    End Function

    ''' <summary>... UNION ... ORDER BY col: SQL Server also takes a column that the first query's select list
    ''' names under an alias (SELECT ReportName AS Text ... ORDER BY ReportName); PostgreSQL only takes the alias,
    ''' so such an item becomes the column's position.</summary>
    Private Function RewriteUnionOrderBy(toks As IList(Of Token), s As Integer, e As Integer) As IList(Of Token)
        Dim depth = 0, selAt = -1, fromAt = -1, unionAt = -1, orderAt = -1
        For k = s To e - 1
            If toks(k).IsOp("(") Then depth += 1
            If toks(k).IsOp(")") Then depth -= 1
            If depth <> 0 Then Continue For
            If selAt < 0 AndAlso toks(k).IsWord("SELECT") Then selAt = k
            If unionAt < 0 AndAlso fromAt < 0 AndAlso selAt >= 0 AndAlso toks(k).IsWord("FROM") Then fromAt = k
            If unionAt < 0 AndAlso toks(k).IsWord("UNION") Then unionAt = k
            If unionAt >= 0 AndAlso toks(k).IsWord("ORDER") AndAlso k + 1 < e AndAlso toks(k + 1).IsWord("BY") Then orderAt = k
        Next
        If selAt < 0 OrElse unionAt < 0 OrElse orderAt < 0 Then Return toks
        ' the first query's select list: item position -> (column, alias)
        Dim items As New List(Of List(Of Token)) From {New List(Of Token)}
        depth = 0
        For k = selAt + 1 To If(fromAt > 0, fromAt, unionAt) - 1
            If toks(k).IsOp("(") Then depth += 1
            If toks(k).IsOp(")") Then depth -= 1
            If depth = 0 AndAlso toks(k).IsOp(",") Then items.Add(New List(Of Token)) Else items(items.Count - 1).Add(toks(k))
        Next
        Dim res As New List(Of Token)(toks)
        For k = orderAt + 2 To e - 1
            Dim t = toks(k)
            If (t.Kind <> TokKind.Ident AndAlso t.Kind <> TokKind.QIdent) OrElse t.IsWord("ASC", "DESC") Then Continue For
            If Not (toks(k - 1).IsOp(",") OrElse toks(k - 1).IsWord("BY")) Then Continue For
            If k + 1 < e AndAlso Not (toks(k + 1).IsOp(",") OrElse toks(k + 1).IsWord("ASC", "DESC")) Then Continue For
            For n = 0 To items.Count - 1
                Dim it = items(n)
                If it.Count = 3 AndAlso it(1).IsWord("AS") AndAlso String.Equals(it(0).Text, t.Text, StringComparison.OrdinalIgnoreCase) _
                   AndAlso Not String.Equals(it(2).Text, t.Text, StringComparison.OrdinalIgnoreCase) Then
                    res(k) = New Token(TokKind.Num, CStr(n + 1), t.Pos)
                End If
            Next
        Next
        Return res
    End Function

    Public Function Translate(toks As IList(Of Token), s As Integer, e As Integer, ctx As ITranslateContext) As String
        toks = RewriteUnionOrderBy(RewriteForXmlPath(toks, s, e), s, e)
        Dim out As New List(Of String)
        Dim limits As New Dictionary(Of Integer, String)
        ' ORDER BY items open per depth (True when the item is DESC): SQL Server sorts NULL first, PostgreSQL last
        Dim orderBy As New Dictionary(Of Integer, Boolean)
        Dim closeOrder = Sub(d As Integer)
                             If orderBy.ContainsKey(d) Then
                                 out.Add(If(orderBy(d), "NULLS LAST", "NULLS FIRST"))
                                 orderBy.Remove(d)
                             End If
                         End Sub
        Dim depth = 0
        Dim i = s
        While i < e
            Dim t = toks(i)
            Dim nextTok = If(i + 1 < e, toks(i + 1), Nothing)
            Select Case t.Kind
                Case TokKind.Str
                    If i > s AndAlso toks(i - 1).IsWord("AS") Then
                        ' SELECT x AS 'Name': a string as column alias
                        ctx.SeeName(t.Text)
                        out.Add(QuoteIdent(t.Text))
                    Else
                        out.Add(Literal(t.Text))
                    End If
                Case TokKind.Num
                    out.Add(t.Text)
                Case TokKind.Hex
                    out.Add("'\x" & t.Text & "'::bytea")
                Case TokKind.Var
                    out.Add(ctx.RenderVariable(t.Text))
                Case TokKind.SysVar
                    out.Add(SystemVariable(t.Upper, ctx))
                Case TokKind.Op
                    Select Case t.Text
                        Case "("
                            ' a table hint without WITH: tbl (NOLOCK)
                            If nextTok IsNot Nothing AndAlso nextTok.Kind = TokKind.Ident AndAlso TableHints.Contains(nextTok.Text) AndAlso i + 2 < e AndAlso toks(i + 2).IsOp(")") Then
                                ' The hint and its parentheses are dropped, so NOLOCK, UPDLOCK and
                                ' the other hints change no locking and PostgreSQL's default
                                ' behaviour applies.
                                i += 3
                                Continue While
                            End If
                            depth += 1
                            out.Add("(")
                        Case ")"
                            closeOrder(depth)
                            If limits.ContainsKey(depth) Then
                                out.Add("LIMIT " & limits(depth))
                                limits.Remove(depth)
                            End If
                            depth -= 1
                            out.Add(")")
                        Case ","
                            If orderBy.ContainsKey(depth) Then
                                closeOrder(depth)
                                orderBy(depth) = False
                            End If
                            out.Add(",")
                        Case "!<" : out.Add(">=")
                        Case "!>" : out.Add("<=")
                        Case Else : out.Add(t.Text)
                    End Select
                Case TokKind.Ident, TokKind.QIdent
                    If t.Kind = TokKind.Ident Then
                        If t.IsWord("ORDER") AndAlso nextTok IsNot Nothing AndAlso nextTok.IsWord("BY") Then
                            closeOrder(depth)
                            out.Add("ORDER BY")
                            orderBy(depth) = False
                            i += 2
                            Continue While
                        End If
                        If orderBy.ContainsKey(depth) Then
                            If t.IsWord("DESC") Then orderBy(depth) = True
                            If t.IsWord("ASC") Then orderBy(depth) = False
                            If t.IsWord("OFFSET", "FETCH", "FOR", "UNION", "EXCEPT", "INTERSECT", "OPTION", "LIMIT") Then closeOrder(depth)
                        End If
                    End If
                    ' a (multi-part) name?
                    Dim parts As New List(Of Token) From {t}
                    Dim j = i + 1
                    While j + 1 < e AndAlso toks(j).IsOp(".")
                        Dim p = toks(j + 1)
                        If p.Kind = TokKind.Ident OrElse p.Kind = TokKind.QIdent OrElse p.IsOp("*") Then
                            parts.Add(p) : j += 2
                        ElseIf p.IsOp(".") Then
                            parts.Add(Nothing) : j += 1
                        Else
                            Exit While
                        End If
                    End While
                    If parts.Count > 1 OrElse t.Kind = TokKind.QIdent Then
                        For Each p In parts
                            If p IsNot Nothing AndAlso p.Kind <> TokKind.Op Then ctx.SeeName(p.Text)
                        Next
                        out.Add(TranslateName(parts))
                        i = j
                        Continue While
                    End If
                    Dim handled = TranslateWord(toks, i, e, depth, out, limits, ctx)
                    If handled >= 0 Then
                        i = handled
                        Continue While
                    End If
                    ctx.SeeName(t.Text)
                    If t.Text.StartsWith("#") Then
                        ' temporary table: SELECT ... INTO #t makes a temporary table in PostgreSQL too
                        If i > s AndAlso toks(i - 1).IsWord("INTO") AndAlso Not (i - 2 >= s AndAlso toks(i - 2).IsWord("INSERT")) Then out.Add("TEMP")
                        out.Add(QuoteIdent(t.Text))
                    ElseIf t.Text.IndexOf("#"c) > 0 OrElse t.Text.IndexOf("$"c) > 0 OrElse (PgReserved.Contains(t.Text) AndAlso Not IsKeywordUse(toks, i, e)) Then
                        out.Add(QuoteIdent(t.Text))
                    ElseIf t.Upper = "SYSDATABASES" OrElse t.Upper = "SYSLOGINS" OrElse t.Upper = "SYSOBJECTS" OrElse t.Upper = "SYSUSERS" OrElse t.Upper = "SYSCOLUMNS" Then
                        out.Add("tds_sys." & t.Text.ToLowerInvariant())
                    Else
                        out.Add(t.Text)
                    End If
            End Select
            i += 1
        End While
        For Each d In orderBy.Keys.OrderByDescending(Function(x) x).ToList()
            closeOrder(d)
        Next
        For Each kv In limits.OrderByDescending(Function(x) x.Key)
            out.Add("LIMIT " & kv.Value)
        Next
        Return String.Join(" ", out)
    End Function

    Private Function IsKeywordUse(toks As IList(Of Token), i As Integer, e As Integer) As Boolean
        Dim t = toks(i)
        Select Case t.Upper
            Case "ORDER", "GROUP" : Return i + 1 < e AndAlso toks(i + 1).IsWord("BY")
            Case "ONLY" : Return i > 0 AndAlso toks(i - 1).IsWord("ROWS", "ROW")
        End Select
        Return False
    End Function

    Private Function SystemVariable(name As String, ctx As ITranslateContext) As String
        Select Case name
            Case "@@IDENTITY" : Return "tds_identity()"
            Case "@@ROWCOUNT" : Return ctx.RowCount().ToString(CultureInfo.InvariantCulture)
            ' @@ERROR is always 0 here, where SQL Server gives the number of the error raised by
            ' the previous statement.
            Case "@@ERROR" : Return "0"
            Case "@@TRANCOUNT" : Return ctx.TranCount().ToString(CultureInfo.InvariantCulture)
            Case "@@VERSION" : Return Literal("Microsoft SQL Server " & TdsSession.ServerVersion.ToString() & " (stand-in on PostgreSQL)")
            Case "@@SPID" : Return "pg_backend_pid()"
            Case "@@SERVERNAME" : Return Literal(Environment.MachineName)
            ' @@FETCH_STATUS is always 0, where SQL Server gives -1 once a FETCH runs past the
            ' last row, so it never signals the end of a cursor.
            Case "@@FETCH_STATUS" : Return "0"
            Case "@@LANGUAGE" : Return "'us_english'"
            Case "@@DATEFIRST" : Return "7"
        End Select
        ' Any other @@ name, such as @@OPTIONS or @@PROCID, raises error 137 here, while SQL
        ' Server returns a value for those.
        Throw New TSqlException(137, "Must declare the scalar variable """ & name & """.", 15)
    End Function

    Private Function TranslateName(parts As List(Of Token)) As String
        Dim names = parts.Select(Function(p) If(p Is Nothing, "", If(p.Kind = TokKind.Op, "*", p.Text))).ToList()
        Dim n = names.Count
        Dim last = names(n - 1)
        Dim lastLower = last.ToLowerInvariant()
        Dim schema = If(n >= 2, names(n - 2).ToLowerInvariant(), "")
        Dim q = Function(x As String) If(x = "*", "*", QuoteIdent(x))
        If n >= 2 AndAlso schema = "information_schema" Then Return "tds_sys.is_" & lastLower
        If (lastLower = "sysdatabases" OrElse lastLower = "syslogins" OrElse lastLower = "sysobjects" OrElse lastLower = "sysusers" OrElse lastLower = "syscolumns") AndAlso schema = "sys" Then Return "tds_sys." & lastLower
        If n >= 2 AndAlso schema = "sys" Then
            If lastLower = "server_principals" OrElse lastLower = "sql_logins" Then Return "tds_sys.sys_server_principals"
            Return "tds_sys.sys_" & lastLower
        End If
        If (lastLower = "sysdatabases" OrElse lastLower = "syslogins" OrElse lastLower = "sysobjects" OrElse lastLower = "sysusers" OrElse lastLower = "syscolumns") AndAlso (n = 1 OrElse schema = "dbo" OrElse schema = "") Then Return "tds_sys." & lastLower
        ' drop the dbo schema (db.dbo.t, db..t, dbo.t, dbo.t.col); a database name before it is the PostgreSQL schema
        Dim dboAt = names.FindIndex(Function(x) x = "" OrElse x.Equals("dbo", StringComparison.OrdinalIgnoreCase))
        If dboAt >= 0 AndAlso dboAt < n - 1 Then
            Dim restSql = String.Join(".", names.Skip(dboAt + 1).Select(Function(x) q(x)))
            If dboAt > 0 Then Return QuoteIdent(names(dboAt - 1)) & "." & restSql
            Return restSql
        End If
        Return String.Join(".", names.Select(Function(x) q(x)))
    End Function

    ''' <summary>T-SQL words that need rewriting; returns the next index or -1 when the word stays.</summary>
    Private Function TranslateWord(toks As IList(Of Token), i As Integer, e As Integer, depth As Integer, out As List(Of String),
                                   limits As Dictionary(Of Integer, String), ctx As ITranslateContext) As Integer
        Dim t = toks(i)
        Dim callOpen = i + 1 < e AndAlso toks(i + 1).IsOp("(")
        Select Case t.Upper
            Case "SELECT"
                out.Add("SELECT")
                Dim j = i + 1
                If j < e AndAlso toks(j).IsWord("DISTINCT", "ALL") Then
                    ' UNION SELECT DISTINCT: the UNION drops duplicates anyway, and DISTINCT would make PostgreSQL type
                    ' a bare NULL of that branch as text before the union matches it with the other branch's column
                    If Not (toks(j).IsWord("DISTINCT") AndAlso i > 0 AndAlso toks(i - 1).IsWord("UNION")) Then out.Add(toks(j).Text)
                    j += 1
                End If
                If j < e AndAlso toks(j).IsWord("TOP") Then
                    Dim limitSql As String
                    If toks(j + 1).IsOp("(") Then
                        Dim close = MatchParen(toks, j + 1, e)
                        limitSql = "(" & Translate(toks, j + 2, close, ctx) & ")"
                        j = close + 1
                    Else
                        limitSql = Translate(toks, j + 1, j + 2, ctx)
                        j += 2
                    End If
                    If j < e AndAlso toks(j).IsWord("PERCENT") Then
                        j += 1
                        ' TOP n PERCENT sets no limit at all, so every row is returned instead of
                        ' that share of them.
                        limitSql = Nothing
                    End If
                    ' WITH TIES is dropped, so rows that tie with the last one on the ORDER BY are
                    ' cut off by the plain LIMIT, unlike in SQL Server.
                    If j + 1 < e AndAlso toks(j).IsWord("WITH") AndAlso toks(j + 1).IsWord("TIES") Then j += 2
                    If limitSql IsNot Nothing Then limits(depth) = limitSql
                End If
                Return j
            Case "TOP"
                ' UPDATE TOP (n) / DELETE TOP (n): no limit in PostgreSQL's UPDATE/DELETE; drop it
                If callOpen Then Return MatchParen(toks, i + 1, e) + 1
                ' With TOP gone, the UPDATE or DELETE affects every matching row rather than at
                ' most n of them.
                Return i + 2
            Case "WITH"
                If callOpen AndAlso i + 2 < e AndAlso toks(i + 2).Kind = TokKind.Ident AndAlso TableHints.Contains(toks(i + 2).Text) Then
                    Return MatchParen(toks, i + 1, e) + 1
                End If
            Case "LIKE"
                ' ILIKE ignores case whatever the collation, and PostgreSQL treats [ and ] in a
                ' pattern literally, so T-SQL character classes such as [a-c] or [^0-9] no longer
                ' match a set of characters.
                out.Add("ILIKE")
                Return i + 1
            Case "COLLATE"
                ' The COLLATE clause and its collation name are dropped, so a case- or
                ' accent-sensitive collation asked for in T-SQL has no effect.
                Return i + 2
            Case "ISNULL"
                ' ISNULL(bitcol, 0) must work too: with 0 or 1 as fallback a function that also takes a bit
                If callOpen Then
                    Dim close = MatchParen(toks, i + 1, e)
                    Dim args = SplitTop(toks, i + 2, close)
                    Dim zeroOne = args.Count = 2 AndAlso args(1).Item2 - args(1).Item1 = 1 AndAlso (toks(args(1).Item1).Text = "0" OrElse toks(args(1).Item1).Text = "1")
                    out.Add(If(zeroOne, "tds_isnull", "coalesce"))
                    Return i + 1
                End If
            Case "DATEDIFF", "DATEADD", "DATEPART", "DATENAME"
                If callOpen AndAlso i + 2 < e AndAlso (toks(i + 2).Kind = TokKind.Ident OrElse toks(i + 2).Kind = TokKind.QIdent OrElse toks(i + 2).Kind = TokKind.Str) Then
                    Dim close = MatchParen(toks, i + 1, e)
                    Dim args = SplitTop(toks, i + 3, close)
                    Dim sb As New StringBuilder(t.Text.ToLowerInvariant() & "(" & Literal(toks(i + 2).Text))
                    For Each a In args.Skip(1)
                        If a.Item2 - a.Item1 = 1 AndAlso toks(a.Item1).Kind = TokKind.Str Then
                            ' a date written as a string: SQL Server also takes a time alone ('00:00.00') as on 1900-01-01
                            sb.Append(", tds_ts(" & Literal(toks(a.Item1).Text) & ")")
                        Else
                            sb.Append(", (" & Translate(toks, a.Item1, a.Item2, ctx) & ")")
                        End If
                    Next
                    sb.Append(")")
                    out.Add(sb.ToString())
                    Return close + 1
                End If
            Case "CONVERT", "TRY_CONVERT"
                If callOpen Then
                    Dim close = MatchParen(toks, i + 1, e)
                    Dim args = SplitTop(toks, i + 2, close)
                    Dim ty = MapType(toks, args(0).Item1)
                    Dim expr = Translate(toks, args(1).Item1, args(1).Item2, ctx)
                    Dim style = If(args.Count > 2, Translate(toks, args(2).Item1, args(2).Item2, ctx), Nothing)
                    ' TRY_CONVERT and TRY_CAST build the same CAST as CONVERT and CAST, so a value
                    ' that cannot be converted raises a PostgreSQL error instead of giving NULL as
                    ' in SQL Server.
                    out.Add(ConvertSql(ty, expr, style))
                    Return close + 1
                End If
            Case "CAST", "TRY_CAST"
                If callOpen Then
                    Dim close = MatchParen(toks, i + 1, e)
                    Dim asAt = -1, d = 0
                    For k = i + 2 To close - 1
                        If toks(k).IsOp("(") Then d += 1
                        If toks(k).IsOp(")") Then d -= 1
                        If d = 0 AndAlso toks(k).IsWord("AS") Then asAt = k
                    Next
                    If asAt > 0 Then
                        Dim ty = MapType(toks, asAt + 1)
                        out.Add(ConvertSql(ty, Translate(toks, i + 2, asAt, ctx), Nothing))
                        Return close + 1
                    End If
                End If
            Case "COUNT", "COUNT_BIG"
                If callOpen Then
                    Dim close = MatchParen(toks, i + 1, e)
                    Dim sqlCount = "count(" & Translate(toks, i + 2, close, ctx) & ")"
                    If t.Upper = "COUNT" AndAlso Not (close + 1 < e AndAlso toks(close + 1).IsWord("OVER")) Then sqlCount &= "::int"
                    out.Add(sqlCount)
                    Return close + 1
                End If
            Case "IIF"
                If callOpen Then
                    Dim close = MatchParen(toks, i + 1, e)
                    Dim args = SplitTop(toks, i + 2, close)
                    out.Add("(CASE WHEN " & Translate(toks, args(0).Item1, args(0).Item2, ctx) & " THEN " & Translate(toks, args(1).Item1, args(1).Item2, ctx) &
                            " ELSE " & Translate(toks, args(2).Item1, args(2).Item2, ctx) & " END)")
                    Return close + 1
                End If
            Case "SUM"
                ' SUM keeps the type of what it adds, as in SQL Server (PostgreSQL widens int to bigint)
                If callOpen Then
                    out.Add("tds_sum")
                    Return i + 1
                End If
            Case "CHAR", "NCHAR"
                If callOpen Then
                    ' chr takes a Unicode code point and raises an error for 0, whereas SQL
                    ' Server's CHAR maps 0 to 255 through the code page and returns NULL outside
                    ' that range.
                    out.Add("chr")
                    Return i + 1
                End If
            Case "SUBSTRING"
                If callOpen Then
                    out.Add("substr")
                    Return i + 1
                End If
        End Select
        Return -1
    End Function

    Public Function ConvertSql(ty As SqlTypeInfo, expr As String, style As String) As String
        If ty.IsString Then
            Dim core = "tds_fmt(" & expr & ", " & If(style, "0") & ")"
            ' With no length given, as in CONVERT(varchar, x), Length stays -1 and nothing is cut,
            ' whereas SQL Server's CAST and CONVERT default such a length to 30 characters.
            If ty.Length > 0 Then Return "CAST(left(" & core & ", " & ty.Length & ") AS citext)"
            Return core
        End If
        If ty.IsDate AndAlso style IsNot Nothing Then Return "CAST(tds_todate((" & expr & ")::text, " & style & ") AS " & ty.PgType & ")"
        Return "CAST(" & expr & " AS " & ty.PgType & ")"
    End Function
End Module
