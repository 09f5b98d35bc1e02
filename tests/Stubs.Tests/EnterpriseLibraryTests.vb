' Enterprise Library Data block stand-in (stubs/EnterpriseLibrary) against the SQL Server stand-in, in the call shapes
' the suite uses.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' xUnit builds a new instance for each test, so the constructor rebuilds tbl_StubCalls before
''' every test and each test starts from the same three rows: CallID 1 (priority 2, open), CallID 2
''' (priority 1, open) and CallID 3 (priority 3, closed).
''' </summary>
Public Class EnterpriseLibraryTests
    Implements IClassFixture(Of SqlStandInFixture)

    ''' <summary>
    ''' This initialiser runs before the constructor body, so the database must already exist; xUnit
    ''' creates the class fixture before it constructs this class.
    ''' </summary>
    Private ReadOnly db As New SqlDatabase(SqlStandInFixture.ConnectionString())

    ''' <summary>
    ''' Dropping the table first keeps rows or schema changes left by one test from reaching the
    ''' next one.
    ''' </summary>
    Public Sub New(ByVal fixture As SqlStandInFixture)
        db.ExecuteNonQuery(CommandType.Text, "IF OBJECT_ID('tbl_StubCalls') IS NOT NULL DROP TABLE tbl_StubCalls")
        db.ExecuteNonQuery(CommandType.Text, "CREATE TABLE tbl_StubCalls (CallID INT NOT NULL PRIMARY KEY, Summary NVARCHAR(100) NULL, Priority INT NOT NULL, Closed BIT NOT NULL)")
        db.ExecuteNonQuery(CommandType.Text, "INSERT INTO tbl_StubCalls (CallID, Summary, Priority, Closed) VALUES (1, 'Printer jam', 2, 0)")
        db.ExecuteNonQuery(CommandType.Text, "INSERT INTO tbl_StubCalls (CallID, Summary, Priority, Closed) VALUES (2, 'No network', 1, 0)")
        db.ExecuteNonQuery(CommandType.Text, "INSERT INTO tbl_StubCalls (CallID, Summary, Priority, Closed) VALUES (3, 'Password reset', 3, 1)")
    End Sub

    <Fact>
    Public Sub ParameterisedQuery_InsertsAndReadsBack_ReaderClosesItsConnection()
        ' The parameters come in mixed shapes: with and without the at sign, as SqlDbType and as
        ' DbType, and with Priority given as the string "2". The insert must accept all of them
        ' and affect exactly one row.
        Dim cmdInsert As DbCommand = db.GetSqlStringCommand("INSERT INTO tbl_StubCalls (CallID, Summary, Priority, Closed) VALUES (@CallID, @Summary, @Priority, @Closed)")
        db.AddInParameter(cmdInsert, "CallID", SqlDbType.Int, 4)
        db.AddInParameter(cmdInsert, "@Summary", DbType.String, "O'Brien's monitor")
        db.AddInParameter(cmdInsert, "Priority", DbType.Int32, "2")
        db.AddInParameter(cmdInsert, "Closed", SqlDbType.Bit, False)
        Assert.Equal(1, db.ExecuteNonQuery(cmdInsert))

        Dim cmdSelect As DbCommand = db.GetSqlStringCommand("SELECT CallID, Summary FROM tbl_StubCalls WHERE Priority = @Priority AND Closed = @Closed ORDER BY CallID")
        ' Priority 2 and open matches the seeded CallID 1 and the new row 4, so the ids read in
        ' CallID order must be {1, 4}.
        db.AddInParameter(cmdSelect, "Priority", SqlDbType.Int, 2)
        db.AddInParameter(cmdSelect, "Closed", SqlDbType.Bit, False)
        Dim ids As New List(Of Integer)
        Dim dr As SqlDataReader = CType(db.ExecuteReader(cmdSelect), SqlDataReader)
        ' The connection is taken from the command before reading because the reader is expected
        ' to close that same connection when it is closed.
        Dim conn As DbConnection = cmdSelect.Connection
        While dr.Read()
            ids.Add(dr.GetInt32(0))
            If dr.GetInt32(0) = 4 Then Assert.Equal("O'Brien's monitor", dr.GetString(1))
        End While
        Assert.Equal(ConnectionState.Open, conn.State)
        dr.Close()
        Assert.Equal(ConnectionState.Closed, conn.State)
        Assert.Equal(New List(Of Integer) From {1, 4}, ids)
    End Sub

    <Fact>
    Public Sub StoredProcedure_FillsOutputParameter()
        ' Against the seeded rows, the open calls with priority at most 2 are CallID 1 and CallID
        ' 2, so Total must come back as 2.
        db.ExecuteNonQuery(CommandType.Text, "IF OBJECT_ID('sp_StubCountOpen') IS NOT NULL DROP PROCEDURE sp_StubCountOpen")
        db.ExecuteNonQuery(CommandType.Text, "CREATE PROCEDURE sp_StubCountOpen @MaxPriority INT, @Total INT OUTPUT AS " &
                                             "SELECT @Total = COUNT(*) FROM tbl_StubCalls WHERE Closed = 0 AND Priority <= @MaxPriority")
        Dim cmd As DbCommand = db.GetStoredProcCommand("sp_StubCountOpen")
        db.AddInParameter(cmd, "MaxPriority", SqlDbType.Int, 2)
        db.AddOutParameter(cmd, "Total", SqlDbType.Int, 4)
        db.ExecuteNonQuery(cmd)
        ' Reading Total under both spellings checks that GetParameterValue resolves the name with
        ' or without the leading at sign.
        Assert.Equal(2, CInt(db.GetParameterValue(cmd, "Total")))
        Assert.Equal(2, CInt(db.GetParameterValue(cmd, "@Total")))
    End Sub

    <Fact>
    Public Sub StoredProcedureByName_RunsWithoutParameters()
        db.ExecuteNonQuery(CommandType.Text, "IF OBJECT_ID('sp_StubDeleteClosed') IS NOT NULL DROP PROCEDURE sp_StubDeleteClosed")
        db.ExecuteNonQuery(CommandType.Text, "CREATE PROCEDURE sp_StubDeleteClosed AS DELETE FROM tbl_StubCalls WHERE Closed = 1")
        ' Calling through the Database base type uses the overload that takes only a procedure
        ' name. Deleting the closed row 3 leaves CallIDs 1 and 2, and ExecuteDataSet names its
        ' result table "Table".
        Dim oDB As Database = db
        oDB.ExecuteNonQuery("sp_StubDeleteClosed")
        Dim ds As DataSet = db.ExecuteDataSet(CommandType.Text, "SELECT CallID FROM tbl_StubCalls ORDER BY CallID")
        Assert.Equal(New Integer() {1, 2}, ds.Tables("Table").Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("CallID"))).ToArray())
    End Sub

    <Fact>
    Public Sub LoadDataSet_ThenUpdateDataSet_SendsChangedRowsOnly()
        ' The pattern of 013's scheduler: load rows, change some, send them back through an UPDATE whose
        ' parameters are bound to source columns.
        Dim ds As New DataSet()
        ' Loading leaves every row Unchanged, so only the two rows edited below are Modified and
        ' sent to the update command.
        db.LoadDataSet(db.GetSqlStringCommand("SELECT CallID, Priority, Closed FROM tbl_StubCalls ORDER BY CallID"), ds, "Calls")
        Assert.Equal(3, ds.Tables("Calls").Rows.Count)
        ds.Tables("Calls").Rows(0)("Closed") = True
        ds.Tables("Calls").Rows(1)("Priority") = 5

        Dim cmdUpdate As DbCommand = db.GetSqlStringCommand("UPDATE tbl_StubCalls SET Priority = @Priority, Closed = @Closed WHERE CallID = @CallID")
        ' Each parameter is bound to a source column with the Current version, so for each
        ' modified row the adapter fills it from that row's edited value.
        db.AddInParameter(cmdUpdate, "@Priority", DbType.Int32, "Priority", DataRowVersion.Current)
        db.AddInParameter(cmdUpdate, "@Closed", DbType.Boolean, "Closed", DataRowVersion.Current)
        db.AddInParameter(cmdUpdate, "@CallID", DbType.Int32, "CallID", DataRowVersion.Current)
        ' The insert and delete commands are Nothing, which is enough because no row is added or
        ' deleted. The result counts the rows the update command changed, here 2, and CallID 3
        ' keeps priority 3.
        Dim rows As Integer = db.UpdateDataSet(ds, "Calls", Nothing, cmdUpdate, Nothing, UpdateBehavior.Standard)

        Assert.Equal(2, rows)
        Dim check As DataSet = db.ExecuteDataSet(db.GetSqlStringCommand("SELECT CallID, Priority, Closed FROM tbl_StubCalls ORDER BY CallID"))
        Dim t As DataTable = check.Tables(0)
        Assert.True(CBool(t.Rows(0)("Closed")))
        Assert.Equal(5, CInt(t.Rows(1)("Priority")))
        Assert.Equal(3, CInt(t.Rows(2)("Priority")))
    End Sub

    <Fact>
    Public Sub UpdateDataSet_Transactional_RollsBackAllRowsWhenOneFails()
        Dim ds As New DataSet()
        db.LoadDataSet(db.GetSqlStringCommand("SELECT CallID, Summary FROM tbl_StubCalls ORDER BY CallID"), ds, "Calls")
        ' The update runs in row order: CallID 1 first, which succeeds, then CallID 2, which the
        ' CASE renames to 1.
        ds.Tables("Calls").Rows(0)("Summary") = "changed"
        ds.Tables("Calls").Rows(1)("Summary") = "changed too"
        ' the second row's update fails: CallID 1 already exists
        Dim cmdUpdate As DbCommand = db.GetSqlStringCommand("UPDATE tbl_StubCalls SET Summary = @Summary, CallID = CASE WHEN @CallID = 2 THEN 1 ELSE @CallID END WHERE CallID = @CallID")
        db.AddInParameter(cmdUpdate, "Summary", SqlDbType.NVarChar, "Summary", DataRowVersion.Current)
        db.AddInParameter(cmdUpdate, "CallID", SqlDbType.Int, "CallID", DataRowVersion.Current)
        ' With UpdateBehavior.Transactional the SqlException from the second row must reach the
        ' caller, and the first row's write must be undone.
        Dim ex As SqlException = Assert.Throws(Of SqlException)(Function() db.UpdateDataSet(ds, "Calls", Nothing, cmdUpdate, Nothing, UpdateBehavior.Transactional))
        Assert.Equal(2627, ex.Number) ' PRIMARY KEY violation

        ' CallID 1 still holding its seeded summary, not "changed", shows that the rollback also
        ' covered the row that had already been written.
        Dim dr As IDataReader = db.ExecuteReader(CommandType.Text, "SELECT Summary FROM tbl_StubCalls WHERE CallID = 1")
        Assert.True(dr.Read())
        Assert.Equal("Printer jam", dr.GetString(0))
        dr.Close()
    End Sub

End Class
