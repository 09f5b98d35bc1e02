' Stand-in for SQL Server: splits a T-SQL batch into statements and blocks (IF/ELSE, WHILE, BEGIN/END,
' BEGIN TRY/CATCH); T-SQL needs no semicolons, so a statement ends where the next one begins.
Imports System.Text.RegularExpressions

Public Class Stmt
    Public Kind As String          ' SIMPLE, BLOCK, IF, WHILE, TRY
    Public Toks As List(Of Token)  ' SIMPLE: the statement; IF/WHILE: the condition
    Public Body As New List(Of Stmt)
    Public ThenS As Stmt
    Public ElseS As Stmt
    Public CatchBody As New List(Of Stmt)
    Public Source As String        ' SIMPLE: the T-SQL text of the statement
End Class

Public Module Statements
    Private ReadOnly StartWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "DECLARE", "SET", "IF", "ELSE", "BEGIN", "RETURN", "EXEC", "EXECUTE", "PRINT",
        "WHILE", "RAISERROR", "THROW", "CREATE", "DROP", "ALTER", "TRUNCATE", "USE", "COMMIT", "ROLLBACK", "SAVE", "BREAK",
        "CONTINUE", "WITH", "MERGE", "GRANT", "DENY", "REVOKE", "GOTO"}

    Public Function SplitGo(sql As String) As List(Of String)
        ' SSMS and sqlcmd run the batch before GO N that many times; here the count is matched and
        ' dropped, so each such batch runs once.
        Return Regex.Split(sql, "^[ \t]*GO[ \t]*(?:\d+)?[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase).Where(Function(p) p.Trim() <> "").ToList()
    End Function

    Public Function Parse(sql As String) As List(Of Stmt)
        Dim toks = Translator.Tokenize(sql)
        Dim i = 0
        Dim res As New List(Of Stmt)
        While i < toks.Count
            If toks(i).IsOp(";") Then
                i += 1
                Continue While
            End If
            ' CREATE/ALTER PROCEDURE, VIEW, FUNCTION, TRIGGER take the rest of the batch
            Dim k = i
            ' SQL Server rejects CREATE or ALTER of a procedure, view, function or trigger unless
            ' it opens the batch; this stub has no such check and hands the statement everything
            ' from it to the end of the batch, even after earlier statements.
            If toks(k).IsWord("CREATE", "ALTER") Then
                k += 1
                If k + 1 < toks.Count AndAlso toks(k).IsWord("OR") Then k += 2
                If k < toks.Count AndAlso toks(k).IsWord("PROC", "PROCEDURE", "VIEW", "FUNCTION", "TRIGGER") Then
                    Dim st As New Stmt With {.Kind = "SIMPLE", .Toks = toks.GetRange(i, toks.Count - i), .Source = sql.Substring(toks(i).Pos)}
                    res.Add(st)
                    Exit While
                End If
            End If
            res.Add(ParseStmt(toks, i, sql))
        End While
        Return res
    End Function

    Private Function ParseList(toks As List(Of Token), ByRef i As Integer, sql As String) As List(Of Stmt)
        Dim res As New List(Of Stmt)
        While i < toks.Count
            If toks(i).IsOp(";") Then
                i += 1
                Continue While
            End If
            If toks(i).IsWord("END") Then Return res
            res.Add(ParseStmt(toks, i, sql))
        End While
        Return res
    End Function

    Private Function ParseStmt(toks As List(Of Token), ByRef i As Integer, sql As String) As Stmt
        Dim t = toks(i)
        If t.IsWord("IF", "WHILE") Then
            Dim condEnd = FindEnd(toks, i + 1, True)
            Dim st As New Stmt With {.Kind = t.Upper, .Toks = toks.GetRange(i + 1, condEnd - i - 1)}
            i = condEnd
            st.ThenS = ParseStmt(toks, i, sql)
            Dim j = i
            While j < toks.Count AndAlso toks(j).IsOp(";")
                j += 1
            End While
            If t.Upper = "IF" AndAlso j < toks.Count AndAlso toks(j).IsWord("ELSE") Then
                i = j + 1
                st.ElseS = ParseStmt(toks, i, sql)
            End If
            Return st
        End If
        If t.IsWord("BEGIN") AndAlso Not (i + 1 < toks.Count AndAlso toks(i + 1).IsWord("TRAN", "TRANSACTION", "DISTRIBUTED")) Then
            If i + 1 < toks.Count AndAlso toks(i + 1).IsWord("TRY") Then
                i += 2
                Dim st As New Stmt With {.Kind = "TRY"}
                st.Body = ParseList(toks, i, sql)
                i += 2 ' END TRY
                ' SQL Server reports a syntax error when a TRY block is not followed at once by
                ' BEGIN CATCH; here the catch part is optional, and the two END TRY tokens are
                ' skipped without checking what they are.
                If i + 1 < toks.Count AndAlso toks(i).IsWord("BEGIN") AndAlso toks(i + 1).IsWord("CATCH") Then
                    i += 2
                    st.CatchBody = ParseList(toks, i, sql)
                    i += 2 ' END CATCH
                End If
                Return st
            End If
            i += 1
            Dim blk As New Stmt With {.Kind = "BLOCK"}
            blk.Body = ParseList(toks, i, sql)
            ' A BEGIN with no matching END is accepted and simply ends with the batch, where SQL
            ' Server reports a syntax error.
            If i < toks.Count Then i += 1 ' END
            Return blk
        End If
        Dim e = FindEnd(toks, i, False)
        If e = i Then e = i + 1
        Dim srcEnd = If(e < toks.Count, toks(e).Pos, sql.Length)
        Dim simple As New Stmt With {.Kind = "SIMPLE", .Toks = toks.GetRange(i, e - i), .Source = sql.Substring(toks(i).Pos, srcEnd - toks(i).Pos)}
        i = e
        Return simple
    End Function

    ''' <summary>Where the statement (or IF/WHILE condition) starting at start ends.</summary>
    Private Function FindEnd(toks As List(Of Token), start As Integer, condition As Boolean) As Integer
        Dim first = If(condition, "", toks(start).Upper)
        Dim depth = 0, caseDepth = 0
        Dim valuesSeen = False, insertSelectUsed = False, updateSetUsed = False, cteBodySeen = False
        Dim k = If(condition, start, start + 1)
        If first = "BEGIN" OrElse first = "COMMIT" OrElse first = "ROLLBACK" OrElse first = "SAVE" Then
            ' BEGIN TRAN [name] / COMMIT [TRAN] [name]
            While k < toks.Count AndAlso (toks(k).IsWord("TRAN", "TRANSACTION", "DISTRIBUTED", "WORK") OrElse (toks(k).Kind = TokKind.Ident AndAlso Not StartWords.Contains(toks(k).Text) AndAlso Not toks(k).IsWord("END")))
                k += 1
            End While
            Return k
        End If
        While k < toks.Count
            Dim t = toks(k)
            If t.IsOp("(") Then
                depth += 1
            ElseIf t.IsOp(")") Then
                depth -= 1
                If depth < 0 Then Return k
            ElseIf depth = 0 Then
                If t.IsOp(";") Then Return k
                If t.IsWord("CASE") Then
                    caseDepth += 1
                ElseIf t.IsWord("END") Then
                    If caseDepth > 0 Then caseDepth -= 1 Else Return k
                ElseIf caseDepth = 0 AndAlso t.Kind = TokKind.Ident AndAlso StartWords.Contains(t.Text) Then
                    Dim prev = toks(k - 1)
                    Dim belongs = False
                    Select Case t.Upper
                        Case "SELECT"
                            If prev.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT", "FOR", "AS") Then belongs = True
                            If first = "INSERT" AndAlso Not valuesSeen AndAlso Not insertSelectUsed Then belongs = True : insertSelectUsed = True
                            If first = "WITH" AndAlso Not cteBodySeen Then belongs = True : cteBodySeen = True
                            If first = "GRANT" OrElse first = "DENY" OrElse first = "REVOKE" Then belongs = True
                        Case "INSERT", "UPDATE", "DELETE"
                            ' ON DELETE CASCADE / ON UPDATE SET NULL of a foreign key, FOR UPDATE OF of a cursor
                            If prev.IsWord("ON") AndAlso k + 1 < toks.Count AndAlso toks(k + 1).IsWord("CASCADE", "SET", "NO", "RESTRICT") Then belongs = True
                            If prev.IsWord("FOR", "OF") Then belongs = True
                            If first = "WITH" AndAlso Not cteBodySeen Then belongs = True : cteBodySeen = True
                            If first = "GRANT" OrElse first = "DENY" OrElse first = "REVOKE" Then belongs = True
                        Case "SET"
                            If first = "UPDATE" AndAlso Not updateSetUsed Then belongs = True : updateSetUsed = True
                            If prev.IsWord("DELETE", "UPDATE") OrElse first = "ALTER" Then belongs = True
                        Case "WITH"
                            belongs = Not IsCteStart(toks, k)
                        Case "DROP", "ALTER"
                            If first = "ALTER" Then belongs = True
                        Case "EXEC", "EXECUTE", "CREATE"
                            If first = "GRANT" OrElse first = "DENY" OrElse first = "REVOKE" Then belongs = True
                    End Select
                    If Not belongs Then Return k
                ElseIf t.IsWord("VALUES") Then
                    valuesSeen = True
                End If
            End If
            k += 1
        End While
        Return k
    End Function

    Private Function IsCteStart(toks As List(Of Token), k As Integer) As Boolean
        If k + 2 >= toks.Count Then Return False
        Dim n = toks(k + 1)
        If n.Kind <> TokKind.Ident AndAlso n.Kind <> TokKind.QIdent Then Return False
        If toks(k + 2).IsWord("AS") Then Return True
        If toks(k + 2).IsOp("(") Then
            Dim close = Translator.MatchParen(toks, k + 2)
            Return close + 1 < toks.Count AndAlso toks(close + 1).IsWord("AS")
        End If
        Return False
    End Function
End Module
