' Runs each reading stored procedure of the script set the way its callers do (paging arguments,
' other parameters left to their defaults), so a column or table a procedure names but the
' structure lacks shows up here.
<Collection("Database")>
Public Class ProcedureTests
    Private ReadOnly _db As DatabaseFixture

    Public Sub New(db As DatabaseFixture)
        _db = db
    End Sub

    Private Function ReadingProcedures() As List(Of String)
        Dim colNames As New List(Of String)
        Using c = _db.Open(), cmd As New SqlCommand("SELECT ROUTINE_NAME FROM INFORMATION_SCHEMA.ROUTINES ORDER BY ROUTINE_NAME", c)
            Using dr = cmd.ExecuteReader()
                While dr.Read()
                    Dim strName = CStr(dr(0))
                    If strName.EndsWith("_By_Page", StringComparison.OrdinalIgnoreCase) OrElse strName.Contains("_Count_Summary") OrElse
                       strName.StartsWith("sp_Get_Number_Of_", StringComparison.OrdinalIgnoreCase) OrElse strName.StartsWith("sp_Chart_", StringComparison.OrdinalIgnoreCase) Then
                        colNames.Add(strName)
                    End If
                End While
            End Using
        End Using
        Return colNames
    End Function

    <Fact>
    Public Sub EveryReadingProcedureRunsWithItsCallersArguments()
        Dim colProcedures = ReadingProcedures()
        Assert.True(colProcedures.Count >= 70, "only " & colProcedures.Count & " reading procedures")
        Dim colFailed As New List(Of String)
        For Each strName In colProcedures
            Using c = _db.Open(), cmd As New SqlCommand(strName, c)
                cmd.CommandType = CommandType.StoredProcedure
                If strName.EndsWith("_By_Page", StringComparison.OrdinalIgnoreCase) Then
                    cmd.Parameters.Add("@SortBy", SqlDbType.Int).Value = 1
                    cmd.Parameters.Add("@SortOrder", SqlDbType.Int).Value = 1
                    cmd.Parameters.Add("@CurrentPage", SqlDbType.Int).Value = 1
                    cmd.Parameters.Add("@PageSize", SqlDbType.Int).Value = 10
                    cmd.Parameters.Add("@TotalRecords", SqlDbType.Int).Direction = ParameterDirection.Output
                ElseIf strName.StartsWith("sp_Chart_", StringComparison.OrdinalIgnoreCase) Then
                    cmd.Parameters.Add("@QueueID", SqlDbType.Int).Value = 1
                    cmd.Parameters.Add("@RecordTypeID", SqlDbType.Int).Value = 1
                End If
                Try
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(New DataSet)
                    End Using
                    If strName.EndsWith("_By_Page", StringComparison.OrdinalIgnoreCase) AndAlso IsDBNull(cmd.Parameters("@TotalRecords").Value) Then
                        colFailed.Add(strName & ": no @TotalRecords")
                    End If
                Catch ex As SqlException
                    colFailed.Add(strName & ": " & ex.Message)
                End Try
            End Using
        Next
        Assert.True(colFailed.Count = 0, String.Join(Environment.NewLine, colFailed))
    End Sub
End Class
