' Tests of the SQL Server stand-in through System.Data.SqlClient: tables, parameters, types, stored
' procedures, errors and a sample of the suite's own statements.
Public Class StandInTests
    Implements IClassFixture(Of StandInFixture)

    ''' <summary>
    ''' All tests of the class share the fixture's one database, so each test creates tables under
    ''' names of its own.
    ''' </summary>
    Private ReadOnly _f As StandInFixture

    Public Sub New(f As StandInFixture)
        _f = f
    End Sub

    ''' <summary>
    ''' Runs on the caller's connection, which stays open, and returns the first column of the first
    ''' row.
    ''' </summary>
    Private Shared Function Scalar(c As SqlConnection, sql As String, ParamArray ps As SqlParameter()) As Object
        Using cmd As New SqlCommand(sql, c)
            cmd.Parameters.AddRange(ps)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub CreatesTableInsertsWithParametersAndReadsTypesBack()
        Using c = _f.Open()
            ' The bracketed type names and the ON [PRIMARY] and TEXTIMAGE_ON clauses are written
            ' the way generated scripts write them; ID is an identity starting at 1.
            StandInFixture.Run(c, "CREATE TABLE [dbo].[tbl_Types] ([ID] [int] IDENTITY(1,1) NOT NULL, [Name] [nvarchar](50) NULL, [Flag] [bit] NOT NULL DEFAULT ((0)), " &
                               "[Entered] [datetime] NULL, [Price] [money] NULL, [Rate] [decimal](18, 2) NULL, [Ratio] [float] NULL, [Big] [bigint] NULL, " &
                               "[Small] [tinyint] NULL, [Key] [uniqueidentifier] NULL, [Data] [varbinary](max) NULL, [Notes] [ntext] NULL, " &
                               "CONSTRAINT [PK_tbl_Types] PRIMARY KEY CLUSTERED ([ID] ASC) ON [PRIMARY]) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]")
            Dim key = Guid.NewGuid()
            Dim newId As Object
            ' The SELECT in the same batch finds the new row through @@IDENTITY, so ExecuteScalar
            ' returns its ID.
            Using cmd As New SqlCommand("INSERT INTO tbl_Types (Name, Flag, Entered, Price, Rate, Ratio, Big, Small, [Key], Data, Notes) " &
                                        "VALUES (@Name, @Flag, @Entered, @Price, @Rate, @Ratio, @Big, @Small, @Key, @Data, @Notes); SELECT ID FROM tbl_Types WHERE ID = @@IDENTITY", c)
                ' Sent as a parameter, the apostrophe needs no escaping.
                cmd.Parameters.Add("@Name", SqlDbType.NVarChar, 50).Value = "O'Brien"
                cmd.Parameters.Add("@Flag", SqlDbType.Bit).Value = True
                cmd.Parameters.Add("@Entered", SqlDbType.DateTime).Value = New Date(2024, 3, 4, 9, 10, 11)
                cmd.Parameters.Add("@Price", SqlDbType.Money).Value = 12.5D
                cmd.Parameters.Add("@Rate", SqlDbType.Decimal).Value = 3.25D
                cmd.Parameters.Add("@Ratio", SqlDbType.Float).Value = 0.125
                ' Larger than Int32's maximum of 2147483647, so only bigint can hold it.
                cmd.Parameters.Add("@Big", SqlDbType.BigInt).Value = 5000000000L
                cmd.Parameters.Add("@Small", SqlDbType.TinyInt).Value = CByte(7)
                cmd.Parameters.Add("@Key", SqlDbType.UniqueIdentifier).Value = key
                ' A size of -1 declares varbinary(max).
                cmd.Parameters.Add("@Data", SqlDbType.VarBinary, -1).Value = New Byte() {1, 2, 255}
                ' AddWithValue infers nvarchar, and 5000 characters exceed 4000, the largest sized
                ' nvarchar, so the value goes as nvarchar(max).
                cmd.Parameters.AddWithValue("@Notes", New String("x"c, 5000))
                newId = cmd.ExecuteScalar()
            End Using
            ' The first row of a new identity table.
            Assert.Equal(1, CInt(newId))
            Using cmd As New SqlCommand("SELECT * FROM tbl_Types WHERE Name = @Name", c)
                ' The lower-case value still finds the row, so the comparison has to ignore case.
                cmd.Parameters.AddWithValue("@Name", "o'brien")
                Using r = cmd.ExecuteReader()
                    Assert.True(r.Read())
                    Assert.Equal("O'Brien", r.GetString(r.GetOrdinal("Name")))
                    ' Ordinal 1 is the second column as declared.
                    Assert.Equal("Name", r.GetName(1))
                    Assert.True(r.GetBoolean(r.GetOrdinal("Flag")))
                    Assert.Equal(New Date(2024, 3, 4, 9, 10, 11), r.GetDateTime(r.GetOrdinal("Entered")))
                    Assert.Equal(12.5D, r.GetDecimal(r.GetOrdinal("Price")))
                    Assert.Equal(3.25D, r.GetDecimal(r.GetOrdinal("Rate")))
                    Assert.Equal(0.125, r.GetDouble(r.GetOrdinal("Ratio")))
                    Assert.Equal(5000000000L, r.GetInt64(r.GetOrdinal("Big")))
                    ' tinyint comes back as Byte, hence the CInt.
                    Assert.Equal(7, CInt(r("Small")))
                    Assert.Equal(key, r.GetGuid(r.GetOrdinal("Key")))
                    Assert.Equal(New Byte() {1, 2, 255}, DirectCast(r("Data"), Byte()))
                    Assert.Equal(5000, r.GetString(r.GetOrdinal("Notes")).Length)
                    ' Only one row was inserted.
                    Assert.False(r.Read())
                End Using
            End Using
            Using cmd As New SqlCommand("UPDATE tbl_Types SET Name = @Name WHERE ID = @ID", c)
                ' DBNull.Value sends SQL NULL.
                cmd.Parameters.AddWithValue("@Name", DBNull.Value)
                cmd.Parameters.AddWithValue("@ID", 1)
                Assert.Equal(1, cmd.ExecuteNonQuery())
            End Using
            ' The cleared Name reads back as DBNull, not Nothing.
            Assert.IsType(Of DBNull)(Scalar(c, "SELECT Name FROM tbl_Types WHERE ID = 1"))
        End Using
    End Sub

    <Fact>
    Public Sub CallsStoredProcedureWithOutputParameterAndReturnValue()
        Using c = _f.Open()
            StandInFixture.Run(c, "CREATE TABLE tbl_Queue (QueueID int IDENTITY(1,1) PRIMARY KEY, QueueName nvarchar(50), QueueStatus bit DEFAULT 1)")
            StandInFixture.Run(c, "INSERT INTO tbl_Queue (QueueName) VALUES (N'First'); INSERT INTO tbl_Queue (QueueName, QueueStatus) VALUES (N'Second', 0); INSERT INTO tbl_Queue (QueueName) VALUES (N'Third')")
            ' @Filter is appended right after the WHERE condition of the dynamic SQL, so a
            ' non-empty filter has to continue that clause. With three queues of which the second
            ' is inactive, @TotalRecords is 2, and page 2 of size 1 gives @First = (2 - 1) * 1 =
            ' 1, so OFFSET 1 skips First and returns Third.
            StandInFixture.Run(c, "CREATE PROCEDURE [dbo].[sp_Get_Queues_By_Page]" & vbCrLf &
                "    @Filter nvarchar(100) = N'', @CurrentPage int, @PageSize int," & vbCrLf &
                "    @TotalRecords int OUTPUT" & vbCrLf &
                "AS" & vbCrLf &
                "BEGIN" & vbCrLf &
                "    SET NOCOUNT ON" & vbCrLf &
                "    DECLARE @First int, @SQL nvarchar(max)" & vbCrLf &
                "    SELECT @TotalRecords = COUNT(*) FROM tbl_Queue WHERE QueueStatus = 1" & vbCrLf &
                "    IF @TotalRecords = 0" & vbCrLf &
                "        RETURN 1" & vbCrLf &
                "    ELSE" & vbCrLf &
                "    BEGIN" & vbCrLf &
                "        SET @First = (@CurrentPage - 1) * @PageSize" & vbCrLf &
                "        SET @SQL = N'SELECT QueueID, QueueName FROM tbl_Queue WHERE QueueStatus = 1' + @Filter + N' ORDER BY QueueID OFFSET ' + CAST(@First AS nvarchar(10)) + N' ROWS FETCH NEXT ' + CAST(@PageSize AS nvarchar(10)) + N' ROWS ONLY'" & vbCrLf &
                "        EXEC (@SQL)" & vbCrLf &
                "    END" & vbCrLf &
                "    RETURN 0" & vbCrLf &
                "END")
            Using cmd As New SqlCommand("sp_Get_Queues_By_Page", c)
                cmd.CommandType = CommandType.StoredProcedure
                cmd.Parameters.Add("@CurrentPage", SqlDbType.Int).Value = 2
                cmd.Parameters.Add("@PageSize", SqlDbType.Int).Value = 1
                cmd.Parameters.Add("@TotalRecords", SqlDbType.Int).Direction = ParameterDirection.Output
                ' Only the direction of a return-value parameter matters; its name is not sent.
                cmd.Parameters.Add("@Return", SqlDbType.Int).Direction = ParameterDirection.ReturnValue
                Dim t As New DataTable()
                Using da As New SqlDataAdapter(cmd)
                    ' Fill reads the result and closes it, after which the output and return
                    ' values are filled in.
                    da.Fill(t)
                End Using
                Assert.Equal(2, CInt(cmd.Parameters("@TotalRecords").Value))
                Assert.Equal(0, CInt(cmd.Parameters("@Return").Value))
                Assert.Equal(1, t.Rows.Count)
                Assert.Equal("Third", t.Rows(0)("QueueName"))
            End Using
            ' With no active queue the procedure returns 1 and no result set, so ExecuteNonQuery
            ' is enough.
            StandInFixture.Run(c, "UPDATE tbl_Queue SET QueueStatus = 0")
            Using cmd As New SqlCommand("sp_Get_Queues_By_Page", c)
                cmd.CommandType = CommandType.StoredProcedure
                ' AddWithValue infers int from the Integer values.
                cmd.Parameters.AddWithValue("@CurrentPage", 1)
                cmd.Parameters.AddWithValue("@PageSize", 10)
                cmd.Parameters.Add("@TotalRecords", SqlDbType.Int).Direction = ParameterDirection.Output
                cmd.Parameters.Add("@Return", SqlDbType.Int).Direction = ParameterDirection.ReturnValue
                cmd.ExecuteNonQuery()
                Assert.Equal(0, CInt(cmd.Parameters("@TotalRecords").Value))
                Assert.Equal(1, CInt(cmd.Parameters("@Return").Value))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub BadStatementsComeBackAsSqlException()
        Using c = _f.Open()
            ' For the syntax error only a non-empty message is checked, not a number.
            Dim ex = Assert.Throws(Of SqlException)(Sub() Scalar(c, "SELEC 1"))
            Assert.NotEmpty(ex.Message)
            ' A missing table, a missing procedure and an undeclared variable must each bring
            ' their own error number.
            Assert.Equal(208, Assert.Throws(Of SqlException)(Sub() Scalar(c, "SELECT * FROM tbl_NoSuchTable")).Number)
            Assert.Equal(2812, Assert.Throws(Of SqlException)(Sub() Scalar(c, "EXEC sp_NoSuchProcedure 1")).Number)
            Assert.Equal(137, Assert.Throws(Of SqlException)(Sub() Scalar(c, "SELECT @Undeclared")).Number)
            ' the connection is still usable after an error
            Assert.Equal(2, CInt(Scalar(c, "SELECT 1 + 1")))
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        Using c As New SqlConnection(StandInFixture.ConnectionString(_f.Database, "wrong"))
            ' Open itself throws, and the number is checked on that exception.
            Dim ex = Assert.Throws(Of SqlException)(Sub() c.Open())
            Assert.Equal(18456, ex.Number)
        End Using
    End Sub

    <Fact>
    Public Sub TransactionRollbackUndoesInsert()
        Using c = _f.Open()
            StandInFixture.Run(c, "CREATE TABLE tbl_Tx (ID int)")
            Using tx = c.BeginTransaction()
                Using cmd As New SqlCommand("INSERT INTO tbl_Tx (ID) VALUES (1)", c, tx)
                    cmd.ExecuteNonQuery()
                End Using
                tx.Rollback()
            End Using
            Using tx = c.BeginTransaction()
                Using cmd As New SqlCommand("INSERT INTO tbl_Tx (ID) VALUES (2)", c, tx)
                    cmd.ExecuteNonQuery()
                End Using
                tx.Commit()
            End Using
            ' The rolled-back 1 is gone and the committed 2 stays, so the sum is 2.
            Assert.Equal(2, CInt(Scalar(c, "SELECT SUM(ID) FROM tbl_Tx")))
            ' a failing statement inside a transaction is undone alone; the transaction goes on
            StandInFixture.Run(c, "CREATE TABLE tbl_TxKey (ID int PRIMARY KEY)")
            Using tx = c.BeginTransaction()
                Using cmd As New SqlCommand("INSERT INTO tbl_TxKey (ID) VALUES (1)", c, tx)
                    cmd.ExecuteNonQuery()
                    ' Running the same command a second time inserts key 1 again, which the
                    ' primary key refuses.
                    Assert.Equal(2627, Assert.Throws(Of SqlException)(Sub() cmd.ExecuteNonQuery()).Number)
                    cmd.CommandText = "INSERT INTO tbl_TxKey (ID) VALUES (2)"
                    cmd.ExecuteNonQuery()
                End Using
                tx.Commit()
            End Using
            ' The commit keeps keys 1 and 2, so the sum is 3.
            Assert.Equal(3, CInt(Scalar(c, "SELECT SUM(ID) FROM tbl_TxKey")))
        End Using
    End Sub

    <Fact>
    Public Sub CatalogQueriesOfTheConsoleAndUpdater()
        Using c = StandInFixture.Open("master")
            ' Only the version's leading number.number. part is checked.
            Assert.Matches("^\d+\.\d+\.", CStr(Scalar(c, "SELECT  SERVERPROPERTY('productversion') As SQLVersion")))
            Using cmd As New SqlCommand("Select * from dbo.sysdatabases where name = @DatabaseName", c)
                ' The upper-cased name checks that sysdatabases matches names regardless of case;
                ' the row still carries the name as it was created.
                cmd.Parameters.AddWithValue("@DatabaseName", _f.Database.ToUpperInvariant())
                Using r = cmd.ExecuteReader()
                    Assert.True(r.Read())
                    Assert.Equal(_f.Database, r("name"))
                End Using
            End Using
            Using cmd As New SqlCommand("SELECT * FROM [master].[dbo].[syslogins] WHERE loginname = @LoginName", c)
                cmd.Parameters.AddWithValue("@LoginName", "sa")
                ' Any row for sa is enough.
                Assert.NotNull(cmd.ExecuteScalar())
            End Using
            ' USE on the open connection changes c.Database.
            StandInFixture.Run(c, "USE [" & _f.Database & "]")
            Assert.Equal(_f.Database, c.Database)
            StandInFixture.Run(c, "CREATE TABLE tbl_CurrentVersion (CurrentVersion nvarchar(50))")
            ' The table created just above guarantees at least one column row for this catalog.
            Using cmd As New SqlCommand("SELECT TOP 1 * from INFORMATION_SCHEMA.COLUMNS WHERE TABLE_CATALOG = @catalog", c)
                cmd.Parameters.AddWithValue("@catalog", _f.Database)
                Using r = cmd.ExecuteReader()
                    Assert.True(r.Read())
                    Assert.Equal(_f.Database, r("TABLE_CATALOG"))
                End Using
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SuiteStatementsRunAgainstASmallSchema()
        Using c = _f.Open()
            StandInFixture.Run(c, "CREATE TABLE [dbo].[tbl_Users] ([UserID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [Username] nvarchar(255) NULL, [FirstName] nvarchar(255) NULL, " &
                               "[LastName] nvarchar(255) NULL, [LogonStatus] bit NULL DEFAULT 0, [Archived] bit NULL, [LoggedIn] bit NULL DEFAULT 0, " &
                               "[AuthenticationToken] nvarchar(255) NULL, [LastLogon] datetime NULL, [UserType] int NULL)")
            StandInFixture.Run(c, "CREATE TABLE [dbo].[tbl_CallStatus] ([CallStatusID] int NOT NULL PRIMARY KEY, [CallStatusTitle] nvarchar(255) NULL)")
            StandInFixture.Run(c, "CREATE TABLE [dbo].[tbl_Calls] ([CallID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [UserID] int NULL, [CallStatusID] int NULL, " &
                               "[Subject] nvarchar(255) NULL, [DateEntered] datetime NULL DEFAULT (getdate()))")
            StandInFixture.Run(c, "INSERT INTO tbl_CallStatus (CallStatusID, CallStatusTitle) VALUES (1, N'Open')")
            StandInFixture.Run(c, "INSERT INTO tbl_Users (Username, FirstName, LastName, LogonStatus, Archived, UserType) VALUES (N'jsmith', N'John', N'Smith', 1, 0, 1)")

            ' identity of a new row through @@IDENTITY, dates written as 'yyyy/MM/dd HH:mm:ss'
            Dim callId = CInt(Scalar(c, "INSERT INTO tbl_Calls (UserID, CallStatusID, Subject, DateEntered) VALUES (1, 1, N'Printer jam', '" &
                                     New Date(2024, 3, 4, 9, 10, 11).ToString("yyyy/MM/dd HH:mm:ss") & "'); SELECT CallID FROM tbl_Calls WHERE CallID = @@IDENTITY"))
            ' The first row of the new table.
            Assert.Equal(1, callId)
            ' No DateEntered is given, so the default GETDATE() fills it; this is the row the
            ' five-minute check further down finds.
            StandInFixture.Run(c, "INSERT INTO tbl_Calls (UserID, CallStatusID, Subject) VALUES (1, 1, N'Mail down')")

            ' login lookup (case-insensitive, bit columns compared with 1/0)
            Using cmd As New SqlCommand("SELECT UserID, Username, LogonStatus, Archived FROM tbl_Users WITH (NOLOCK) WHERE Username = @Username AND LogonStatus = 1 AND (Archived IS NULL OR Archived = 0)", c)
                ' An upper-case value against the stored lower-case name, so the match has to
                ' ignore case.
                cmd.Parameters.Add("@Username", SqlDbType.NVarChar).Value = "JSMITH"
                Using r = cmd.ExecuteReader()
                    Assert.True(r.Read())
                    Assert.True(CBool(r("LogonStatus")))
                End Using
            End Using
            ' One row updated; the date goes in the same yyyy/MM/dd text form as above.
            Assert.Equal(1, StandInFixture.Run(c, "UPDATE tbl_Users SET AuthenticationToken = N'abc', LastLogon = '" & Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & "', LoggedIn = 1 WHERE UserID = 1"))
            ' The bit set to 1 must equal the string 'True'.
            Assert.Equal(1, CInt(Scalar(c, "SELECT Count(UserID) As NumUsers FROM tbl_Users WHERE LoggedIn = 'True'")))

            ' joins, +, TOP, CONVERT with style 111, DATEDIFF, GETDATE
            Using cmd As New SqlCommand("SELECT TOP 1 tbl_Calls.CallID, tbl_Users.FirstName + ' ' + tbl_Users.LastName AS FullName, tbl_CallStatus.CallStatusTitle " &
                                        "FROM tbl_Calls INNER JOIN tbl_Users ON tbl_Users.UserID = tbl_Calls.UserID " &
                                        "LEFT OUTER JOIN tbl_CallStatus ON tbl_CallStatus.CallStatusID = tbl_Calls.CallStatusID " &
                                        "WHERE CONVERT(nvarchar(10), tbl_Calls.DateEntered, 111) = @DateEntered AND DATEDIFF(DAY, tbl_Calls.DateEntered, GETDATE()) > 14 ORDER BY tbl_Calls.CallID DESC", c)
                ' Style 111 renders the date as year/month/day with slashes, the same shape as
                ' this value; only the first call has that date, and being more than 14 days old
                ' it also passes DATEDIFF.
                cmd.Parameters.AddWithValue("@DateEntered", "2024/03/04")
                Using r = cmd.ExecuteReader()
                    Assert.True(r.Read())
                    ' The first call, joined to its user and its status.
                    Assert.Equal(1, r.GetInt32(0))
                    Assert.Equal("John Smith", r("FullName"))
                    Assert.Equal("Open", r("CallStatusTitle"))
                    ' The second call, entered just now, fails the 14-day condition.
                    Assert.False(r.Read())
                End Using
            End Using
            ' Only the second call, entered moments ago, falls within five minutes.
            Assert.Equal(1, CInt(Scalar(c, "SELECT COUNT(*) AS NumRec FROM tbl_Calls WHERE DATEDIFF(minute, DateEntered, GETDATE()) < 5")))
            ' LIKE ignores case here too.
            Assert.Equal("Printer jam", Scalar(c, "SELECT Subject FROM tbl_Calls WHERE Subject LIKE 'PRINTER%'"))
            ' The last three characters of the subject.
            Assert.Equal("jam", Scalar(c, "SELECT RIGHT(Subject, 3) FROM tbl_Calls WHERE CallID = 1"))

            ' a reader loaded into a DataTable (schema from the column metadata)
            Dim users As New DataTable()
            Using r = New SqlCommand("SELECT * FROM tbl_Users", c).ExecuteReader()
                ' Load takes the column types from the reader's schema.
                users.Load(r)
            End Using
            ' int, bit and datetime map to Integer, Boolean and Date.
            Assert.Equal(GetType(Integer), users.Columns("UserID").DataType)
            Assert.Equal(GetType(Boolean), users.Columns("LogonStatus").DataType)
            Assert.Equal(GetType(Date), users.Columns("LastLogon").DataType)
            Assert.Equal("jsmith", users.Rows(0)("Username"))

            ' a prepared command run twice with other values
            Using cmd As New SqlCommand("SELECT Subject FROM tbl_Calls WHERE CallID = @CallID", c)
                cmd.Parameters.Add("@CallID", SqlDbType.Int).Value = 1
                ' After Prepare, a new value on the same parameter must return the second call's
                ' subject.
                cmd.Prepare()
                Assert.Equal("Printer jam", cmd.ExecuteScalar())
                cmd.Parameters("@CallID").Value = 2
                Assert.Equal("Mail down", cmd.ExecuteScalar())
            End Using

            ' several result sets in one batch, read into a DataSet
            Dim ds As New DataSet()
            Using da As New SqlDataAdapter("SELECT CallID FROM tbl_Calls ORDER BY CallID; SELECT (SELECT TOP 1 FirstName FROM tbl_Users WHERE UserID = 1) As First", c)
                ' Two SELECTs in one batch fill two tables of the DataSet.
                da.Fill(ds)
            End Using
            Assert.Equal(2, ds.Tables.Count)
            ' Both calls are returned.
            Assert.Equal(2, ds.Tables(0).Rows.Count)
            Assert.Equal("John", ds.Tables(1).Rows(0)("First"))
        End Using
    End Sub
    <Fact>
    Public Sub ParametersOfEachTypeComeBackUnchanged()
        Dim key = Guid.NewGuid()
        ' Each case pairs a SqlDbType with a value that type stores exactly: 997 ms is one of
        ' datetime's steps ending in 0, 3 or 7 ms, the smalldatetime has whole minutes, and 2.5 is
        ' exact as a Single.
        Dim cases As New List(Of Tuple(Of SqlDbType, Object)) From {
            Tuple.Create(SqlDbType.Int, CObj(-42)), Tuple.Create(SqlDbType.BigInt, CObj(9000000000L)), Tuple.Create(SqlDbType.SmallInt, CObj(CShort(-7))),
            Tuple.Create(SqlDbType.TinyInt, CObj(CByte(200))), Tuple.Create(SqlDbType.Bit, CObj(True)), Tuple.Create(SqlDbType.Decimal, CObj(-1234.5678D)),
            Tuple.Create(SqlDbType.Money, CObj(99.99D)), Tuple.Create(SqlDbType.SmallMoney, CObj(1.5D)), Tuple.Create(SqlDbType.Float, CObj(1.0E+20)),
            Tuple.Create(SqlDbType.Real, CObj(CSng(2.5))), Tuple.Create(SqlDbType.DateTime, CObj(New Date(1999, 12, 31, 23, 59, 58, 997))),
            Tuple.Create(SqlDbType.SmallDateTime, CObj(New Date(2020, 2, 29, 12, 30, 0))), Tuple.Create(SqlDbType.Date, CObj(New Date(2021, 7, 4))),
            Tuple.Create(SqlDbType.DateTime2, CObj(New Date(2022, 1, 2, 3, 4, 5, 678))), Tuple.Create(SqlDbType.Time, CObj(New TimeSpan(0, 13, 14, 15))),
            Tuple.Create(SqlDbType.NVarChar, CObj("Grüße ''quoted'' ✓")), Tuple.Create(SqlDbType.VarChar, CObj("plain text")),
            Tuple.Create(SqlDbType.NChar, CObj("fixed")), Tuple.Create(SqlDbType.NText, CObj(New String("n"c, 9000))),
            Tuple.Create(SqlDbType.Text, CObj("old text")), Tuple.Create(SqlDbType.UniqueIdentifier, CObj(key)),
            Tuple.Create(SqlDbType.VarBinary, CObj(New Byte() {0, 1, 2, 254})), Tuple.Create(SqlDbType.Image, CObj(New Byte() {9, 8, 7})),
            Tuple.Create(SqlDbType.Xml, CObj("<a b=""1"">x</a>")), Tuple.Create(SqlDbType.Variant, CObj("variant value"))}
        Using c = _f.Open()
            For Each cs In cases
                Using cmd As New SqlCommand("SELECT @p AS Value", c)
                    cmd.Parameters.Add("@p", cs.Item1).Value = cs.Item2
                    Dim back = cmd.ExecuteScalar()
                    ' The CLR type that comes back can differ from the one sent, so the comparison
                    ' depends on the kind of value: arrays by content, dates and floating-point
                    ' values after conversion.
                    If TypeOf cs.Item2 Is Byte() Then
                        Assert.Equal(DirectCast(cs.Item2, Byte()), DirectCast(back, Byte()))
                    ElseIf TypeOf cs.Item2 Is Date Then
                        Assert.Equal(DirectCast(cs.Item2, Date), CDate(back))
                    ElseIf TypeOf cs.Item2 Is Double OrElse TypeOf cs.Item2 Is Single Then
                        Assert.Equal(CDbl(cs.Item2), CDbl(back))
                    ElseIf TypeOf cs.Item2 Is Guid OrElse TypeOf cs.Item2 Is TimeSpan OrElse TypeOf cs.Item2 Is Boolean OrElse TypeOf cs.Item2 Is String OrElse TypeOf cs.Item2 Is Decimal Then
                        Assert.Equal(cs.Item2, back)
                    Else
                        ' Integer kinds are widened to Int64, so 200 sent as a Byte equals 200
                        ' whatever integer type comes back.
                        Assert.Equal(Convert.ToInt64(cs.Item2), Convert.ToInt64(back))
                    End If
                End Using
            Next
            ' output parameters of several types through sp_executesql
            Using cmd As New SqlCommand("SELECT @Name = N'Ann' + @Suffix, @When = DATEADD(day, 1, '2024/01/31'), @Amount = 10.25 * 2, @Flag = CAST(1 AS bit), @Id = @Key", c)
                cmd.Parameters.Add("@Suffix", SqlDbType.NVarChar, 10).Value = "ette"
                cmd.Parameters.Add("@Key", SqlDbType.UniqueIdentifier).Value = key
                cmd.Parameters.Add("@Name", SqlDbType.NVarChar, 50).Direction = ParameterDirection.Output
                cmd.Parameters.Add("@When", SqlDbType.DateTime).Direction = ParameterDirection.Output
                ' Precision and scale are set so that the output keeps its two decimals: 10.25 * 2
                ' = 20.5.
                Dim amount = cmd.Parameters.Add("@Amount", SqlDbType.Decimal)
                amount.Direction = ParameterDirection.Output
                amount.Precision = 18
                amount.Scale = 2
                cmd.Parameters.Add("@Flag", SqlDbType.Bit).Direction = ParameterDirection.Output
                cmd.Parameters.Add("@Id", SqlDbType.UniqueIdentifier).Direction = ParameterDirection.Output
                cmd.ExecuteNonQuery()
                Assert.Equal("Annette", cmd.Parameters("@Name").Value)
                ' One day after the last day of a month is the first of the next month, at
                ' midnight.
                Assert.Equal(New Date(2024, 2, 1), cmd.Parameters("@When").Value)
                Assert.Equal(20.5D, CDec(cmd.Parameters("@Amount").Value))
                Assert.Equal(True, cmd.Parameters("@Flag").Value)
                Assert.Equal(key, cmd.Parameters("@Id").Value)
            End Using
        End Using
    End Sub
    <Fact>
    Public Sub ImplicitConversionsAndIdiomsOfTheSuite()
        Using c = _f.Open()
            StandInFixture.Run(c, "CREATE TABLE tbl_Risk (RiskID int NOT NULL, Risk nvarchar(50), Code nvarchar(10), Active bit, Logged datetime)")
            ' Three rows with IDs 1, 2 and 12; only row 2 has a fixed past Logged time and Active
            ' 0.
            StandInFixture.Run(c, "INSERT INTO tbl_Risk VALUES (1, N'Low', N'5', 1, GETDATE()); INSERT INTO tbl_Risk VALUES (2, N'High', N'7', 0, '2001/02/03 04:05:06'); INSERT INTO tbl_Risk VALUES (12, N'Medium', N'9', 1, GETDATE())")
            ' a time alone as a date, formatted by style 108
            Assert.Equal("01:02:05", Scalar(c, "SELECT CONVERT(varchar(20), DATEADD(second, 3725, '00:00.00'), 108)"))
            ' DATEDIFF counts minute boundaries crossed, so the 59 seconds add nothing: 10:00 to
            ' 11:30 gives 90.
            Assert.Equal(90, CInt(Scalar(c, "SELECT DATEDIFF([Minute], '2024-01-01 10:00:00', '2024-01-01 11:30:59')")))
            ' a string compared with a date, a number with a string, a number with LIKE, a bit with 'True'
            Assert.Equal(2, CInt(Scalar(c, "SELECT COUNT(*) FROM tbl_Risk WHERE Logged BETWEEN CONVERT(nvarchar(10), GETDATE(), 111) AND GETDATE()")))
            ' The nvarchar Code is compared with the number 5 and matches '5'.
            Assert.Equal("Low", Scalar(c, "SELECT Risk FROM tbl_Risk WHERE Code = 5"))
            ' RiskID is matched as text: both 2 and 12 contain a 2.
            Assert.Equal(2, CInt(Scalar(c, "SELECT COUNT(*) FROM tbl_Risk WHERE RiskID LIKE '%2%'")))
            ' Rows 1 and 12 have Active 1, which equals 'True'.
            Assert.Equal(2, CInt(Scalar(c, "SELECT COUNT(*) FROM tbl_Risk WHERE Active = 'True'")))
            ' Only row 2 qualifies.
            Assert.Equal(1, CInt(Scalar(c, "SELECT COUNT(*) FROM tbl_Risk WHERE ISNULL(Active, 0) = 0")))
            ' string column alias, LEN without trailing spaces, ISNULL, CASE, CHARINDEX
            Using r = New SqlCommand("SELECT LEN('ab  ') As 'Length', ISNULL(NULL, N'none') AS Fallback, CASE WHEN CHARINDEX('IG', Risk) > 0 THEN 'yes' ELSE 'no' END AS Found FROM tbl_Risk WHERE RiskID = 2", c).ExecuteReader()
                Assert.True(r.Read())
                Assert.Equal("Length", r.GetName(0))
                Assert.Equal(2, r.GetInt32(0))
                Assert.Equal("none", r("Fallback"))
                Assert.Equal("yes", r("Found"))
            End Using
            ' a list concatenated with FOR XML PATH('')
            Assert.Equal("High,Low,Medium", Scalar(c, "SELECT SUBSTRING((SELECT ',' + Risk AS [text()] FROM tbl_Risk ORDER BY Risk FOR XML PATH('')), 2, 1000)"))
            ' key/value lists with UNION (punctuation sorts before letters, as in SQL Server), a temporary table
            Dim t As New DataTable()
            ' UNION adds a row with Key 0 and removes duplicates, and ORDER BY Value sorts the
            ' four values.
            Using da As New SqlDataAdapter("SELECT RiskID AS [Key], Risk AS [Value] FROM tbl_Risk UNION SELECT 0 As [Key], '{ Any }' As [Value] ORDER BY [Value]", c)
                da.Fill(t)
            End Using
            ' The bracketed alias names the column.
            Assert.Equal("Key", t.Columns(0).ColumnName)
            Assert.Equal(New String() {"{ Any }", "High", "Low", "Medium"}, t.Rows.Cast(Of DataRow)().Select(Function(row) CStr(row("Value"))).ToArray())
            ' SELECT INTO creates #Active from rows 1 and 12, so the count is 2.
            Assert.Equal(2, CInt(Scalar(c, "SELECT RiskID INTO #Active FROM tbl_Risk WHERE Active = 1; SELECT COUNT(*) FROM #Active")))
            ' RiskID -1 sorts first, so ExecuteScalar returns that row's Active, which must come
            ' back as Boolean True.
            Assert.Equal(True, Scalar(c, "SELECT 1 AS Active, -1 AS RiskID UNION SELECT Active, RiskID FROM tbl_Risk ORDER BY RiskID"))
            ' INSERT without a column list leaves out the identity column; INTO and FROM are optional
            StandInFixture.Run(c, "CREATE TABLE tbl_Notes (NoteID int IDENTITY(1,1) NOT NULL, Note nvarchar(50))")
            ' INSERT without INTO and DELETE without FROM; the identity gives 1 and 2, and
            ' deleting 1 leaves only 'second'.
            StandInFixture.Run(c, "INSERT tbl_Notes VALUES (N'first'); INSERT INTO tbl_Notes VALUES (N'second'); DELETE tbl_Notes WHERE NoteID = 1")
            Assert.Equal("second", Scalar(c, "SELECT Note FROM tbl_Notes WHERE NoteID = 2"))
            Assert.Equal(1, CInt(Scalar(c, "SELECT COUNT(*) FROM tbl_Notes")))
            ' '' given for a number, a bit or a date is stored as 0, false, 1900-01-01
            StandInFixture.Run(c, "INSERT INTO tbl_Risk (RiskID, Risk, Code, Active, Logged) VALUES (20, '', '', '', '')")
            Using cmd As New SqlCommand("UPDATE tbl_Risk SET RiskID = @ID WHERE RiskID = 20", c)
                ' An empty string as a parameter value, this time into the int RiskID.
                cmd.Parameters.AddWithValue("@ID", "")
                cmd.ExecuteNonQuery()
            End Using
            ' Risk is still '' and identifies the row.
            Using r = New SqlCommand("SELECT RiskID, Risk, Active, Logged FROM tbl_Risk WHERE Risk = ''", c).ExecuteReader()
                Assert.True(r.Read())
                Assert.Equal(0, r.GetInt32(0))
                Assert.False(r.GetBoolean(2))
                Assert.Equal(New Date(1900, 1, 1), r.GetDateTime(3))
            End Using
            ' NULL sorts first ascending and last descending, as in SQL Server
            Assert.Equal(2, CInt(Scalar(c, "SELECT TOP 1 RiskID FROM tbl_Risk WHERE RiskID IN (0, 2) ORDER BY NULLIF(RiskID, 2)")))
            ' Descending order puts the NULL last, so 0 comes first.
            Assert.Equal(0, CInt(Scalar(c, "SELECT TOP 1 RiskID FROM tbl_Risk WHERE RiskID IN (0, 2) ORDER BY NULLIF(RiskID, 2) DESC")))
            ' the console's login check on later server versions
            Assert.NotNull(Scalar(c, "SELECT * FROM [master].[sys].[syslogins] WHERE loginname = 'sa'"))
        End Using
    End Sub
    <Fact>
    Public Sub PooledConnectionStartsAfresh()
        ' On pooled connections the second Open can get the first round's connection back, yet it
        ' must start in the fixture's database again rather than master, and #Work must be gone,
        ' or its CREATE TABLE would fail.
        For round = 1 To 2
            Using c = _f.Open()
                Assert.Equal(_f.Database, c.Database)
                StandInFixture.Run(c, "CREATE TABLE #Work (ID int); INSERT INTO #Work (ID) VALUES (1)")
                StandInFixture.Run(c, "USE master")
                Assert.Equal("master", c.Database)
            End Using
        Next
    End Sub
    <Fact>
    Public Sub ProceduralBatchRunsStatementByStatement()
        Using c = _f.Open()
            ' The loop appends 1, 2 and 3; 1 / 0 fails inside TRY and CATCH appends '!', so the
            ' only result set is '123!'.
            Dim batch = "DECLARE @i int = 0, @s nvarchar(100) = N''" & vbCrLf &
                        "WHILE @i < 3" & vbCrLf &
                        "BEGIN" & vbCrLf &
                        "    SET @i = @i + 1" & vbCrLf &
                        "    SET @s = @s + CAST(@i AS nvarchar(10))" & vbCrLf &
                        "END" & vbCrLf &
                        "BEGIN TRY" & vbCrLf &
                        "    SELECT 1 / 0" & vbCrLf &
                        "END TRY" & vbCrLf &
                        "BEGIN CATCH" & vbCrLf &
                        "    SET @s = @s + N'!'" & vbCrLf &
                        "END CATCH" & vbCrLf &
                        "SELECT @s AS Result"
            Assert.Equal("123!", Scalar(c, batch))
            ' a table variable
            Assert.Equal(2, CInt(Scalar(c, "DECLARE @Picked TABLE (ID int, Name nvarchar(20)); INSERT INTO @Picked (ID, Name) VALUES (1, N'a'); " &
                                       "INSERT INTO @Picked (ID, Name) VALUES (2, N'b'); SELECT MAX(p.ID) FROM @Picked p WHERE p.Name LIKE 'B'")))
            ' %s is replaced by the argument 'Support', and severity 16 makes the client throw
            ' SqlException.
            Dim ex = Assert.Throws(Of SqlException)(Sub() Scalar(c, "RAISERROR('Queue %s is closed', 16, 1, 'Support')"))
            Assert.Equal("Queue Support is closed", ex.Errors(0).Message)
            ' ex.Class carries the severity given to RAISERROR.
            Assert.Equal(16, CInt(ex.Class))
        End Using
    End Sub
End Class
