' Tests of 002's database script set: the database made from it by scripts/db-create holds every
' table, view and stored procedure the suite's code names, its first-start rows, and procedures
' that do what their callers expect.
Imports System.Text.RegularExpressions

<Collection("Database")>
Public Class ScriptSetTests
    Private ReadOnly _db As DatabaseFixture

    Public Sub New(db As DatabaseFixture)
        _db = db
    End Sub

    ''' <summary>
    ''' Names of tables and views (tbl_*, vew_*) and of stored procedures (a string literal that is
    ''' only "sp_..." or "dbo.sp_...") in the string literals of the suite's VB code, library included.
    ''' Aliases ("tbl_Users AS tbl_Users_1", "tbl_Users tbl_Users_1") are not names of objects.
    ''' </summary>
    Private Function NamesInCode(ByRef colProcedures As SortedSet(Of String)) As SortedSet(Of String)
        Dim colTables As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
        colProcedures = New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim rxLiteral As New Regex("""((?:[^""\r\n]|"""")*)""")
        Dim rxTable As New Regex("(?<![\w.])(?:dbo\.|\[dbo\]\.)?\[?((?:tbl|vew)_\w+)")
        Dim rxAlias As New Regex("(?:tbl|vew)_\w+\]?\s+(?:AS\s+)?((?:tbl|vew)_\w+)", RegexOptions.IgnoreCase)
        Dim colAliases As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim rxProc As New Regex("^(?:dbo\.)?(sp_\w+)$")
        Dim colFolders As New List(Of String)(Directory.GetDirectories(_db.Root, "0*"))
        colFolders.Add(Path.Combine(_db.Root, "AlreRen.belroLor.Library"))
        For Each strFolder In colFolders
            For Each strFile In Directory.GetFiles(strFolder, "*.vb", SearchOption.AllDirectories)
                If strFile.Contains(Path.DirectorySeparatorChar & "obj" & Path.DirectorySeparatorChar) Then Continue For
                For Each strLine In File.ReadLines(strFile)
                    If strLine.TrimStart().StartsWith("'") Then Continue For
                    For Each mLiteral As Match In rxLiteral.Matches(strLine)
                        Dim strText = mLiteral.Groups(1).Value
                        For Each mName As Match In rxTable.Matches(strText)
                            colTables.Add(mName.Groups(1).Value)
                        Next
                        For Each mAlias As Match In rxAlias.Matches(strText)
                            colAliases.Add(mAlias.Groups(1).Value)
                        Next
                        Dim mProc = rxProc.Match(strText.Trim())
                        If mProc.Success Then colProcedures.Add(mProc.Groups(1).Value)
                    Next
                Next
            Next
        Next
        colTables.ExceptWith(colAliases)
        Return colTables
    End Function

    Private Function ObjectsInDatabase(strSql As String) As HashSet(Of String)
        Dim colNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using c = _db.Open(), cmd As New SqlCommand(strSql, c)
            Using dr = cmd.ExecuteReader()
                While dr.Read()
                    colNames.Add(CStr(dr(0)))
                End While
            End Using
        End Using
        Return colNames
    End Function

    <Fact>
    Public Sub EveryTableViewAndProcedureTheCodeNamesExists()
        Dim colProcedures As SortedSet(Of String) = Nothing
        Dim colTables = NamesInCode(colProcedures)
        Assert.True(colTables.Count > 250, "only " & colTables.Count & " table names found in the code")
        Assert.True(colProcedures.Count >= 100, "only " & colProcedures.Count & " procedure names found in the code")

        Dim colHave = ObjectsInDatabase("SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES")
        Dim colMissing = colTables.Where(Function(n) Not colHave.Contains(n)).ToList()
        Assert.True(colMissing.Count = 0, "missing tables/views: " & String.Join(", ", colMissing))

        Dim colRoutines = ObjectsInDatabase("SELECT ROUTINE_NAME FROM INFORMATION_SCHEMA.ROUTINES")
        colMissing = colProcedures.Where(Function(n) Not colRoutines.Contains(n)).ToList()
        Assert.True(colMissing.Count = 0, "missing procedures: " & String.Join(", ", colMissing))
    End Sub

    ''' <summary>The login query of 009's logon2.aspx.vb (CheckLogon, member type 0) finds the administrator.</summary>
    <Fact>
    Public Sub AdministratorIsReadBackByTheLogonQuery()
        Dim strSQL = "SELECT tbl_Users.UserID, tbl_Users.Username, tbl_Users.UserCode, tbl_Users.Password, tbl_Users.LogonStatus, tbl_Users.Archived, tbl_UserLockout.RetryAttempts, tbl_UserLockout.LastAttemptDate" &
            " FROM tbl_Users LEFT OUTER JOIN tbl_UserLockout ON tbl_UserLockout.UserID = tbl_Users.UserID" &
            " WHERE Username = @Username OR AliasUsername LIKE @Username"
        Using c = _db.Open(), cmd As New SqlCommand(strSQL, c)
            cmd.Parameters.Add("@Username", SqlDbType.NVarChar).Value = "admin"
            Using dr = cmd.ExecuteReader()
                Assert.True(dr.Read())
                Assert.True(CInt(dr.Item("UserID")) > 0)
                Assert.Equal("admin", CStr(dr.Item("Password")))
                Assert.True(CBool(dr.Item("LogonStatus")))
                Assert.False(CBool(dr.Item("Archived")))
                Assert.True(IsDBNull(dr.Item("RetryAttempts")))
                Assert.False(dr.Read())
            End Using
        End Using
        ' logon2 compares the stored password as it is only when UNPWDEncryption is neither 1 nor 2.
        Assert.Equal("0", CStr(_db.Scalar("SELECT (SELECT TOP 1 Value1 FROM tbl_ApplicationSettings WHERE Name = N'UNPWDEncryption') As UNPWDEncryp")))
        ' SecurityCheck.IsAdministrator: UserType 1 or 4.
        Assert.Equal(1, CInt(_db.Scalar("SELECT UserType FROM tbl_Users WITH (NOLOCK) WHERE Username = N'admin'")))
    End Sub

    <Fact>
    Public Sub FirstStartRowsAreThere()
        Assert.Equal(1, CInt(_db.Scalar("SELECT COUNT(*) FROM tbl_ServiceState WHERE RecID = 1")))
        Assert.Equal(1, CInt(_db.Scalar("SELECT COUNT(*) FROM tbl_Counters WHERE RecID = 1")))
        Assert.Equal(1, CInt(_db.Scalar("SELECT COUNT(*) FROM tbl_VCRMCounters WHERE RecID = 1")))
        Assert.Equal("1.0.0.0", CStr(_db.Scalar("SELECT CurrentVersion FROM tbl_CurrentVersion")))
        Assert.Equal("belroLor Portal", CStr(_db.Scalar("SELECT Value1 FROM tbl_PortalSettings WHERE ID = 3 AND InstanceID = 1")))
        Assert.Equal("Closed", CStr(_db.Scalar("SELECT CallStatusTitle FROM tbl_CallStatus WHERE CallStatusID = 3")))
        Assert.Equal("Change Request", CStr(_db.Scalar("SELECT RecordType FROM tbl_RecordTypes WHERE RecordTypeID = 8")))
        ' No licence key: no setting row names one.
        Assert.Equal(0, CInt(_db.Scalar("SELECT COUNT(*) FROM tbl_ApplicationSettings WHERE Name LIKE N'%Licen%' OR Name LIKE N'%Activation%'")))
    End Sub

    ''' <summary>db-create aligns the module connection settings with its own connection, as the console offers to.</summary>
    <Fact>
    Public Sub ModuleConnectionsPointAtTheNewDatabase()
        Using c = _db.Open(), cmd As New SqlCommand("SELECT Value1, Value2, Value3 FROM tbl_ApplicationSettings WHERE Name = N'CRMDSN' AND Status = 1", c)
            Using dr = cmd.ExecuteReader()
                Assert.True(dr.Read())
                Assert.Equal(DatabaseFixture.Server, CStr(dr(0)))
                Assert.Equal(DatabaseFixture.Database, CStr(dr(1)))
                Assert.Equal(DatabaseFixture.Login, CStr(dr(2)))
            End Using
        End Using
    End Sub

    Private Function NewCall(c As SqlConnection, intQueueID As Integer, intStatusID As Integer, strSubject As String) As Integer
        ' Call numbers are handed out by the library (SystemTools: one above the highest), not by the table.
        Using cmd As New SqlCommand("INSERT INTO tbl_Calls (CallID, QueueID, GroupID, UserID, CallStatusID, PriorityID, Subject, DateEntered, DueDate) SELECT ISNULL(MAX(CallID), 0) + 1, @QueueID, 1, 0, @StatusID, 2, @Subject, GETDATE(), GETDATE() FROM tbl_Calls; SELECT MAX(CallID) FROM tbl_Calls", c)
            cmd.Parameters.AddWithValue("@QueueID", intQueueID)
            cmd.Parameters.AddWithValue("@StatusID", intStatusID)
            cmd.Parameters.AddWithValue("@Subject", strSubject)
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>sp_Get_Calls_By_Page as calls.aspx.vb calls it: "100" lists the open calls of the queue, a page at a time.</summary>
    <Fact>
    Public Sub CallsByPageListsOpenCallsOfTheQueuePageByPage()
        Using c = _db.Open()
            For i = 1 To 3
                NewCall(c, 901, 1, "Open " & i)
            Next
            NewCall(c, 901, 3, "Closed one")
            NewCall(c, 902, 1, "Other queue")

            Using cmd As New SqlCommand("sp_Get_Calls_By_Page", c)
                cmd.CommandType = CommandType.StoredProcedure
                cmd.Parameters.Add("@ReqContactEmail", SqlDbType.NVarChar).Value = DBNull.Value
                cmd.Parameters.Add("@ReqQueueID", SqlDbType.Int).Value = 901
                cmd.Parameters.Add("@ReqGroupID", SqlDbType.Int).Value = 0
                cmd.Parameters.Add("@ReqUserID", SqlDbType.Int).Value = 0
                cmd.Parameters.Add("@ReqKey1ID", SqlDbType.Int).Value = 0
                cmd.Parameters.Add("@ReqKey2ID", SqlDbType.Int).Value = 0
                cmd.Parameters.Add("@ReqKey3ID", SqlDbType.Int).Value = 0
                cmd.Parameters.Add("@ReqStatusIDs", SqlDbType.VarChar).Value = "100"
                cmd.Parameters.Add("@CustomMode", SqlDbType.Int).Value = 0
                cmd.Parameters.Add("@SortBy", SqlDbType.Int).Value = 0
                cmd.Parameters.Add("@SortOrder", SqlDbType.Int).Value = 0
                cmd.Parameters.Add("@CurrentPage", SqlDbType.Int).Value = 2
                cmd.Parameters.Add("@PageSize", SqlDbType.Int).Value = 2
                cmd.Parameters.Add("@TotalRecords", SqlDbType.Int).Direction = ParameterDirection.Output
                Dim dt As New DataTable
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
                Assert.Equal(3, CInt(cmd.Parameters("@TotalRecords").Value))
                Assert.Equal(1, dt.Rows.Count)
                Assert.Equal("Open 3", CStr(dt.Rows(0)("Subject")))
                Assert.Equal("Open", CStr(dt.Rows(0)("CallStatusTitle")))
                Assert.Equal("Normal", CStr(dt.Rows(0)("PriorityLabel")))
            End Using
        End Using
    End Sub

    ''' <summary>sp_Call_Search_By_Page applies the search page's condition on vew_CallAndAuditDetails and its status
    ''' codes: 100 (Current, the page's default) the open calls, 101 (Doesn't Matter) any.</summary>
    <Fact>
    Public Sub CallSearchAppliesTheFilterAndStatusOfTheSearchPage()
        Using c = _db.Open()
            Dim intCallID = NewCall(c, 903, 1, "Printer on fire")
            NewCall(c, 903, 3, "Printer fixed")
            NewCall(c, 903, 1, "Mouse broken")
            Using cmd As New SqlCommand("sp_Call_Search_By_Page", c)
                cmd.CommandType = CommandType.StoredProcedure
                cmd.Parameters.Add("@Filter", SqlDbType.NVarChar).Value = "(vew_CallAndAuditDetails.Subject Like '%printer%') AND (vew_CallAndAuditDetails.QueueID = 903) "
                cmd.Parameters.Add("@ReqStatusID", SqlDbType.Int).Value = 100
                cmd.Parameters.Add("@SortBy", SqlDbType.Int).Value = 1
                cmd.Parameters.Add("@SortOrder", SqlDbType.Int).Value = 0
                cmd.Parameters.Add("@CurrentPage", SqlDbType.Int).Value = 1
                cmd.Parameters.Add("@PageSize", SqlDbType.Int).Value = 20
                cmd.Parameters.Add("@DateMode", SqlDbType.Int).Value = 0
                cmd.Parameters.Add("@StartDate", SqlDbType.VarChar).Value = ""
                cmd.Parameters.Add("@EndDate", SqlDbType.VarChar).Value = ""
                cmd.Parameters.Add("@TotalRecords", SqlDbType.Int).Direction = ParameterDirection.Output
                Dim dt As New DataTable
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
                Assert.Equal(1, CInt(cmd.Parameters("@TotalRecords").Value))
                Assert.Equal(intCallID, CInt(dt.Rows(0)("RecordID")))
                cmd.Parameters("@ReqStatusID").Value = 101
                cmd.ExecuteNonQuery()
                Assert.Equal(2, CInt(cmd.Parameters("@TotalRecords").Value))
            End Using
        End Using
    End Sub

    ''' <summary>sp_Set_UserAccessAudit as SecurityCheck.vb calls it returns the new entry's number.</summary>
    <Fact>
    Public Sub UserAccessAuditReturnsTheNewEntry()
        Using c = _db.Open(), cmd As New SqlCommand("sp_Set_UserAccessAudit", c)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@DateEntered", SqlDbType.DateTime).Value = Now
            cmd.Parameters.Add("@UserID", SqlDbType.Int).Value = 1
            cmd.Parameters.Add("@RecordID", SqlDbType.Int).Value = 5
            cmd.Parameters.Add("@RecordTypeID", SqlDbType.Int).Value = 1
            cmd.Parameters.Add("@SeqNum", SqlDbType.Int).Value = 0
            cmd.Parameters.Add("@ActionID", SqlDbType.Int).Value = 2
            cmd.Parameters.Add("@Notes", SqlDbType.NVarChar).Value = "viewed"
            cmd.Parameters.Add("@UserIPAddress", SqlDbType.NVarChar).Value = "127.0.0.1"
            cmd.Parameters.Add("@Id", SqlDbType.Int).Direction = ParameterDirection.Output
            cmd.ExecuteNonQuery()
            Dim intID = CInt(cmd.Parameters("@Id").Value)
            Assert.True(intID > 0)
            Assert.Equal("viewed " & intID.ToString, CStr(_db.Scalar("SELECT Notes FROM tbl_UserAccessAudit WHERE Id = " & intID.ToString)) & " " & intID.ToString)
            Assert.Equal("viewed", CStr(_db.Scalar("SELECT Notes FROM tbl_UserAccessAudit WHERE Id = " & intID.ToString)))
        End Using
    End Sub

    ''' <summary>The asset agent (006) gets the same number for a serial number each time; a new computer is added once.</summary>
    <Fact>
    Public Sub AgentGetsOneAssetNumberPerSerialNumber()
        Dim intFirst, intSecond As Integer
        Using c = _db.Open()
            For i = 1 To 2
                Using cmd As New SqlCommand("dbo.sp_versaAssets_GetAssetIDBySerialNumber", c)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.AddWithValue("@SerialNumber", "SN-DB-TEST-1")
                    Dim intID = Integer.Parse(cmd.ExecuteScalar.ToString)
                    If i = 1 Then intFirst = intID Else intSecond = intID
                End Using
            Next
        End Using
        Assert.True(intFirst > 0)
        Assert.Equal(intFirst, intSecond)
        Assert.Equal(1, CInt(_db.Scalar("SELECT COUNT(*) FROM tbl_IxvadorAssets WHERE SerialNumber = N'SN-DB-TEST-1'")))
    End Sub

    ''' <summary>The script files keep the form the console needs: CR LF line ends and no "~", which it also splits on.</summary>
    <Fact>
    Public Sub ScriptsSplitAsTheConsoleSplitsThem()
        For Each strFile In Directory.GetFiles(_db.ScriptFolder, "*.sql")
            Dim strText = File.ReadAllText(strFile)
            Assert.DoesNotContain("~", strText)
            Assert.DoesNotContain(vbLf, strText.Replace(vbCrLf, ""))
            Assert.Contains("GO" & vbCr, strText)
        Next
    End Sub
End Class

<Collection("Database")>
Public Class UpgradeTests
    Private ReadOnly _db As DatabaseFixture

    Public Sub New(db As DatabaseFixture)
        _db = db
    End Sub

    ''' <summary>
    ''' The console's Upgrade runs dbupgrade.xml's scripts and then the dictionary again on the
    ''' connected database; labels a site has changed keep their text.
    ''' </summary>
    <Fact>
    Public Sub UpgradeSetRunsOnAnInstalledDatabaseAndKeepsCustomLabels()
        Dim strConnect = "Data Source=" & DatabaseFixture.Server & ";Initial Catalog=" & DatabaseFixture.Database & ";User ID=" & DatabaseFixture.Login & ";Password=" & _db.Password
        Dim intLabels = CInt(_db.Scalar("SELECT COUNT(*) FROM tbl_SystemLabels"))
        Using c = _db.Open(), cmd As New SqlCommand("UPDATE tbl_SystemLabels SET CustomLabel = N'Ticket' WHERE SystemLabel = N'SysLabel1'", c)
            cmd.ExecuteNonQuery()
        End Using

        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.Load(Path.Combine(_db.ScriptFolder, "dbupgrade.xml"))
        For Each xmlNode As Xml.XmlNode In xmlDoc.GetElementsByTagName("SetupScripts")(0).ChildNodes
            DbCreate.Program.RunScript(strConnect, xmlNode.InnerText, File.ReadAllText(Path.Combine(_db.ScriptFolder, xmlNode.InnerText)))
        Next
        DbCreate.Program.RunScript(strConnect, "belroLor_Dictionary.sql", File.ReadAllText(Path.Combine(_db.ScriptFolder, "belroLor_Dictionary.sql")))

        Assert.Equal(intLabels, CInt(_db.Scalar("SELECT COUNT(*) FROM tbl_SystemLabels")))
        Assert.Equal("Ticket", CStr(_db.Scalar("SELECT CustomLabel FROM tbl_SystemLabels WHERE SystemLabel = N'SysLabel1'")))
        Assert.Equal(1, CInt(_db.Scalar("SELECT COUNT(*) FROM tbl_CurrentVersion")))
    End Sub
End Class
