' Replicates help-desk data into SQL Server through web methods: audit log rows, attachment
' metadata and call records are written, whole tables are replaced, and attachment rows are read
' back. Every writing method follows the same path. It opens its own connection from the shared
' connection string, begins a transaction, builds SQL text by concatenating the incoming values,
' executes it, commits, and reports success as a Boolean or a row count. Any exception rolls the
' transaction back and returns a failure value instead of raising a SOAP fault. The connection
' string field is the only state the methods share, and they need no particular call order.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web

<System.Web.Services.WebService(Namespace:="http://alreren.com/webservices/")>
Public Class ReplicationService
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Read once when the service object is constructed. Every web method opens a fresh
    ''' SqlConnection with this string, so no connection or transaction outlives a single call.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Designer container created by InitializeComponent and released in Dispose. Nothing else in
    ''' the class adds components to it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are only released on explicit disposal (disposing = True), not when called
        ' from a finalizer, where managed objects may already be gone.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Inserts exactly one row into tbl_CallAudit and never updates, so calling it twice with the
    ''' same values writes two rows. Returns True only when the insert reports at least one affected
    ''' row. Any failure, including a failure to open the connection, returns False.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Function Set_AuditLog(ByVal intActionCount As Integer, ByVal intCallID As Integer, ByVal intSiteID As Integer, ByVal intActionID As Integer,
                                ByVal strActionDate As String, ByVal strPerformedOn As String,
                                ByVal intTimeWorked As Integer, ByVal intUserID As Integer, ByVal strDescription As String,
                                ByVal strNotes As String, ByVal strHeaders As String, ByVal strMailTo As String, ByVal strMailCc As String,
                                ByVal strMailBcc As String, ByVal strSubject As String, intResUserID As Integer) As Boolean
        Dim objConnection As New SqlConnection
        ' Both flags are always written as 0; they are not taken from the caller.
        Dim intSysReplication As Integer = 0
        Dim intSendMail As Integer = 0
        Dim blnResult As Boolean = False
        Dim strColumns, strValues, strSQL As String
        Dim tran As SqlTransaction

        Try
            objConnection.ConnectionString = strConnect
            objConnection.Open()

            tran = objConnection.BeginTransaction()

            ' The caller's original text, not a parsed DateTime, goes into the SQL, so SQL Server
            ' does its own conversion of the quoted literal. Text that IsDate rejects, for example
            ' "abc" or an empty string, becomes the unquoted keyword null, which stores a database
            ' NULL.
            If IsDate(strPerformedOn) Then
                strPerformedOn = "'" & strPerformedOn & "'"
            Else
                strPerformedOn = "null"
            End If

            If IsDate(strActionDate) Then
                strActionDate = "'" & strActionDate & "'"
            Else
                strActionDate = "null"
            End If

            strColumns = "(ActionCount, CallID, SiteID, ActionID, ActionDate, UserID, Description, MailTo, MailCc, MailBcc, Subject, Notes, PerformedOn, TimeWorked, ResUserID, SendMail, SysReplication)"
            ' Integers are inserted as their plain ToString text, and dates are already quoted or
            ' null. Every text value is wrapped in single quotes after doubling any embedded
            ' quote, so O'Brien is written as 'O''Brien' and stays inside one literal. The order
            ' of values must match strColumns position by position.
            strValues = "(" & intActionCount.ToString & ", " & intCallID.ToString & ", " & intSiteID.ToString & ", " &
                        intActionID.ToString & ", " & strActionDate & ", " & intUserID.ToString & ", '" & Replace(strDescription, "'", "''") & "', '" & Replace(strMailTo, "'", "''") & "', '" &
                        Replace(strMailCc, "'", "''") & "', '" & Replace(strMailBcc, "'", "''") & "', '" & Replace(strSubject, "'", "''") & "', '" & Replace(strNotes, "'", "''") & "', " &
                        strPerformedOn & ", " & intTimeWorked.ToString & ", " & intResUserID.ToString & ", " & intSysReplication.ToString & ", " & intSendMail & ")"
            strSQL = "INSERT INTO tbl_CallAudit " & strColumns & " VALUES " & strValues

            Dim objCommand As New SqlCommand("", objConnection)
            objCommand.Transaction = tran
            objCommand.CommandText = strSQL

            ' ExecuteNonQuery returns the number of affected rows, so a successful single-row
            ' insert gives 1 and sets True.
            If objCommand.ExecuteNonQuery > 0 Then
                blnResult = True
            End If

            objCommand.Dispose()

            ' The commit happens whether or not a row was affected; only an exception leads to
            ' rollback.
            tran.Commit()

            objConnection.Close()
            objConnection.Dispose()
            objConnection = Nothing
        Catch e As Exception
            ' If Open or BeginTransaction threw, tran was never assigned, so the Nothing check is
            ' required before calling Rollback.
            If tran IsNot Nothing Then tran.Rollback()
            blnResult = False
            Return blnResult
        End Try

        Return blnResult
    End Function

    ''' <summary>
    ''' Upserts one attachment metadata row, keyed by the pair ActionCount plus SeqNum. It inserts
    ''' when the pair is absent and otherwise overwrites every column of the matching rows. The
    ''' FileObject column that Get_Attachment reads is never written here.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Function Set_AuditLogAttachment(ByVal intCallID As Integer, ByVal intActionCount As Integer, ByVal intSeqNum As Integer, ByVal strFileName As String, ByVal intFileSize As Integer, ByVal intSiteID As Integer) As Boolean
        Dim objConnection As New SqlConnection
        Dim intSysReplication As Integer = 0
        Dim strColumns, strValues, strSQL As String
        Dim blnResult As Boolean = False
        Dim tran As SqlTransaction
        Dim objData As SqlDataReader
        Dim bolInsert As Boolean

        ' The connection string is assigned outside the Try, but opening the connection happens
        ' inside it, so connection failures still return False.
        objConnection.ConnectionString = strConnect

        If IsNumeric(intActionCount) Then

            Try
                objConnection.Open()
                tran = objConnection.BeginTransaction()

                Dim objCommand As New SqlCommand("", objConnection)
                objCommand.Transaction = tran
                ' The existence check runs inside the same transaction as the write that follows,
                ' so both statements see the same uncommitted state and commit or roll back
                ' together.
                strSQL = "SELECT ActionCount FROM tbl_CallAuditAttach WHERE ActionCount = " & intActionCount.ToString & " AND SeqNum = " & intSeqNum.ToString
                objCommand.CommandText = strSQL
                objData = objCommand.ExecuteReader

                ' Finding any row, regardless of its content, selects the UPDATE branch. CallID
                ' and SiteID play no part in the match.
                If objData.Read Then
                    'Dont add new record
                    bolInsert = False
                Else
                    'Add new record
                    bolInsert = True
                End If
                ' The reader must be closed before the same connection can run the next command.
                ' Without multiple active result sets, executing while it is open throws.
                objData.Close()

                If bolInsert Then
                    strColumns = "(CallID, ActionCount, SeqNum, Filename, FileSize, SiteID, SysReplication)"
                    ' Text is quote-doubled in the same way as in Set_AuditLog. SysReplication is
                    ' always written as 0 in both the insert and the update branch.
                    strValues = "(" & intCallID.ToString & ", " & intActionCount.ToString & ", " & intSeqNum.ToString & ", '" & Replace(strFileName, "'", "''") & "', " & intFileSize.ToString & ", " & intSiteID.ToString & ", " & intSysReplication & ")"
                    strSQL = "INSERT INTO tbl_CallAuditAttach " & strColumns & " VALUES " & strValues
                Else
                    'update instead of insert, just in case something got messed up
                    strSQL = "UPDATE tbl_CallAuditAttach Set " & _
                                                        "CallID = " & intCallID.ToString & ", " & _
                                                        "ActionCount = " & intActionCount.ToString & ", " & _
                                                        "SeqNum = " & intSeqNum.ToString & ", " & _
                                                        "Filename = '" & Replace(strFileName, "'", "''") & "', " & _
                                                        "FileSize = " & intFileSize.ToString & ", " & _
                                                        "SiteID = " & intSiteID.ToString & ", " & _
                                                        "SysReplication = " & intSysReplication.ToString & " " & _
                                                        "WHERE ActionCount = " & intActionCount.ToString & " AND SeqNum = " & intSeqNum.ToString

                End If

                ' This is the same transaction assigned before the SELECT; the command keeps using
                ' it for the write.
                objCommand.Transaction = tran
                objCommand.CommandText = strSQL

                ' An UPDATE counts matched rows, so re-sending an existing attachment with
                ' identical values still returns True.
                If objCommand.ExecuteNonQuery > 0 Then
                    blnResult = True
                End If

                objCommand.Dispose()
                objCommand = Nothing

                ' Committing ends both the lookup and the write, so the decision between insert
                ' and update and the write itself persist together.
                tran.Commit()

                objConnection.Close()
                objConnection.Dispose()
                objConnection = Nothing

            Catch e As Exception
                ' Same rollback guard as Set_AuditLog: tran is Nothing when Open or
                ' BeginTransaction failed.
                If tran IsNot Nothing Then tran.Rollback()
                blnResult = False
                Return blnResult
            End Try
        End If

        Return blnResult
    End Function

    ''' <summary>
    ''' Upserts a call record in tbl_Calls, keyed by CallID. A new call gets the full column list.
    ''' An existing call is only partly refreshed: DateEntered, Subject, Description, CallStatusID,
    ''' Closed, PerformedOn, ResUserID and the notification flags used in the insert keep their
    ''' stored values. DueDateNotification and EstSolDateNotification are written only on update.
    ''' intResUserID is a String despite its prefix, which lets a caller send a non-numeric value
    ''' that becomes NULL.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Function Set_Call(ByVal intCallID As Integer, ByVal intCallPID As Integer, ByVal intSiteID As Integer, ByVal intHDUserID As Integer,
                            ByVal strDateEntered As String, ByVal strLastUpdated As String,
                            ByVal strClosed As String, ByVal strPerformedOn As String, ByVal intResUserID As String, ByVal strDateStarted As String,
                            ByVal intElapsedTime As Integer, ByVal intCallType As Integer, ByVal intReceivedBy As Integer, ByVal intCallStatusID As Integer,
                            ByVal strSubject As String, ByVal strDescription As String, ByVal intHotNewsID As Integer, ByVal intSolutionTypeID As Integer, ByVal strSolution As String,
                            ByVal intPriorityID As Integer, ByVal intKey1 As Integer, ByVal intKey2 As Integer, ByVal intKey3 As Integer, ByVal strDueDate As String,
                            ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intUserID As Integer, ByVal strEstSolDate As String,
                            ByVal intNotification As Integer,
                            ByVal intEmailNotification As Integer,
                            ByVal intClosedOnCall As Integer,
                            ByVal intDueDateNotification As Integer,
                            ByVal intEstSolDateNotification As Integer,
                            ByVal intOpenNotificationOnLog As Integer,
                            ByVal intCloseNotificationOnLog As Integer,
                            ByVal strCompanyName As String,
                            ByVal strFirstName As String,
                            ByVal strLastName As String,
                            ByVal strEmail As String,
                            ByVal strUsername As String,
                            ByVal strPhone As String,
                            ByVal strDivision As String,
                            ByVal strDepartment As String,
                            ByVal strLocation As String,
                            ByVal strComputer As String,
                            ByVal strReqCompanyName As String,
                            ByVal strReqFirstName As String,
                            ByVal strReqLastName As String,
                            ByVal strReqEmail As String,
                            ByVal strReqUsername As String,
                            ByVal strReqPhone As String,
                            ByVal strReqDivision As String,
                            ByVal strReqDepartment As String,
                            ByVal strReqLocation As String,
                            ByVal strReqComputer As String) As Boolean


        Dim objConnection As New SqlConnection
        Dim intSysReplication As Integer = 0
        Dim strColumns, strValues, strSQL As String
        Dim blnResult As Boolean = False
        Dim tran As SqlTransaction
        Dim objData As SqlDataReader
        Dim bolInsert As Boolean

        ' As in the other writers, the string is set before the Try, and Open happens inside it so
        ' that connection errors return False.
        objConnection.ConnectionString = strConnect

        Try
            objConnection.Open()
            tran = objConnection.BeginTransaction()

            Dim objCommand As New SqlCommand("", objConnection)
            objCommand.Transaction = tran

            If IsNumeric(intCallID) Then

                ' Only whether a row exists for this CallID matters; the SiteID that is read back
                ' is not used.
                strSQL = "SELECT SiteID From tbl_Calls Where CallID=" & intCallID.ToString
                objCommand.CommandText = strSQL
                objData = objCommand.ExecuteReader
                If objData.Read Then
                    'call already exists - do an update
                    bolInsert = False
                Else
                    bolInsert = True
                End If
                ' The reader is closed before the insert or update runs on the same connection and
                ' transaction.
                objData.Close()

                ' Each date parameter follows the same rule: text accepted by IsDate is quoted,
                ' and anything else becomes NULL. The parameters are overwritten in place, so from
                ' here on they hold SQL fragments, not dates.
                If IsDate(strDateEntered) Then
                    strDateEntered = "'" & strDateEntered & "'"
                Else
                    strDateEntered = "null"
                End If

                If IsDate(strLastUpdated) Then
                    strLastUpdated = "'" & strLastUpdated & "'"
                Else
                    strLastUpdated = "null"
                End If

                If IsDate(strClosed) Then
                    strClosed = "'" & strClosed & "'"
                Else
                    strClosed = "null"
                End If

                If IsDate(strPerformedOn) Then
                    strPerformedOn = "'" & strPerformedOn & "'"
                Else
                    strPerformedOn = "null"
                End If

                If IsDate(strDateStarted) Then
                    strDateStarted = "'" & strDateStarted & "'"
                Else
                    strDateStarted = "null"
                End If

                If IsDate(strDueDate) Then
                    strDueDate = "'" & strDueDate & "'"
                Else
                    strDueDate = "null"
                End If

                If IsDate(strEstSolDate) Then
                    strEstSolDate = "'" & strEstSolDate & "'"
                Else
                    strEstSolDate = "null"
                End If

                ' "12" stays 12 and is inserted unquoted. An empty or non-numeric value such as ""
                ' becomes null, so ResUserID is stored as NULL.
                If Not IsNumeric(intResUserID) Then
                    intResUserID = "null"
                End If

                If bolInsert Then
                    strColumns = "(CallID, CallPID, SiteID, SysReplication, HDUserID, DateEntered, LastUpdated, ElapsedTime, CallType, ReceivedBy, " &
                                  "CallStatusID, Subject, Description, SolutionTypeID, Solution, PriorityID, Key1, " &
                                  "Key2, Key3, QueueID, GroupID, UserID, " &
                                  "CompanyName, FirstName, LastName, Email, Username, Phone, Division, Department, Location, Computer, " &
                                  "ReqCompanyName, ReqFirstName, ReqLastName, ReqEmail, ReqUsername, ReqPhone, ReqDivision, ReqDepartment, ReqLocation, ReqComputer, " &
                                  "Notification, EmailNotification, OpenNotificationOnLog, CloseNotificationOnLog, " &
                                  "ClosedOnCall, Closed, PerformedOn, ResUserID, DueDate, EstSolDate)"
                    ' Values follow strColumns position by position: identifiers and flags are
                    ' plain numbers, dates and ResUserID are already SQL fragments, and every text
                    ' field is quoted with its embedded quotes doubled.
                    strValues = "(" & intCallID.ToString & ", " & intCallPID.ToString & ", " & intSiteID.ToString & ", " & intSysReplication.ToString & ", " & _
                                  intHDUserID.ToString & ", " & strDateEntered & ", " & strLastUpdated & ", " & intElapsedTime.ToString & ", " & intCallType.ToString & ", " & intReceivedBy.ToString & ", " & _
                                  intCallStatusID.ToString & ", '" & Replace(strSubject, "'", "''") & "', '" & Replace(strDescription, "'", "''") & "', " & intSolutionTypeID.ToString & ", '" & Replace(strSolution, "'", "''") & "', " & intPriorityID.ToString & ", " & _
                                  intKey1.ToString & ", " & intKey2.ToString & ", " & intKey3.ToString & ", " & _
                                  intQueueID.ToString & ", " & intGroupID.ToString & ", " & intUserID.ToString & ", '" & _
                                  Replace(strCompanyName, "'", "''") & "', '" & Replace(strFirstName, "'", "''") & "', '" & _
                                  Replace(strLastName, "'", "''") & "', '" & Replace(strEmail, "'", "''") & "', '" & _
                                  Replace(strUsername, "'", "''") & "', '" & Replace(strPhone, "'", "''") & "', '" & _
                                  Replace(strDivision, "'", "''") & "', '" & Replace(strDepartment, "'", "''") & "', '" & _
                                  Replace(strLocation, "'", "''") & "', '" & Replace(strComputer, "'", "''") & "', '" & _
                                  Replace(strReqCompanyName, "'", "''") & "', '" & Replace(strReqFirstName, "'", "''") & "', '" & _
                                  Replace(strReqLastName, "'", "''") & "', '" & Replace(strReqEmail, "'", "''") & "', '" & _
                                  Replace(strReqUsername, "'", "''") & "', '" & Replace(strReqPhone, "'", "''") & "', '" & _
                                  Replace(strReqDivision, "'", "''") & "', '" & Replace(strReqDepartment, "'", "''") & "', '" & _
                                  Replace(strReqLocation, "'", "''") & "', '" & Replace(strReqComputer, "'", "''") & "', " & _
                                  intNotification.ToString & ", " & intEmailNotification.ToString & ", " & _
                                  intOpenNotificationOnLog.ToString & ", " & intCloseNotificationOnLog.ToString & ", " & _
                                  intClosedOnCall.ToString & ", " & _
                                  strClosed & ", " & strPerformedOn & ", " & intResUserID.ToString & ", " & strDueDate & ", " & _
                                  strEstSolDate & ")"
                    strSQL = "INSERT INTO tbl_Calls " & strColumns & " VALUES " & strValues
                Else


                    ' Only the columns listed here change on an existing call. Adding a field to
                    ' the insert does not refresh it for calls that already exist unless it is
                    ' also added here.
                    strSQL = "UPDATE tbl_Calls Set " & _
                                "LastUpdated = " & strLastUpdated & ", " & _
                                "CallType = " & intCallType.ToString & ", " & _
                                "ReceivedBy = " & intReceivedBy.ToString & ", " & _
                                "PriorityID = " & intPriorityID.ToString & ", " & _
                                "Key1 = " & intKey1.ToString & ", " & _
                                "Key2 = " & intKey2.ToString & ", " & _
                                "Key3 = " & intKey3.ToString & ", " & _
                                "DueDate = " & strDueDate & ", " & _
                                "DueDateNotification = " & intDueDateNotification.ToString & ", " & _
                                "EstSolDate = " & strEstSolDate & ", " & _
                                "EstSolDateNotification = " & intEstSolDateNotification.ToString & ", " & _
                                "SolutionTypeID = " & intSolutionTypeID.ToString & ", " & _
                                "Solution = '" & Replace(strSolution, "'", "''") & "', " & _
                                "CompanyName = '" & Replace(strCompanyName, "'", "''") & "', " & _
                                "FirstName = '" & Replace(strFirstName, "'", "''") & "', " & _
                                "LastName = '" & Replace(strLastName, "'", "''") & "', " & _
                                "Email = '" & Replace(strEmail, "'", "''") & "', " & _
                                "Username = '" & Replace(strUsername, "'", "''") & "', " & _
                                "Phone = '" & Replace(strPhone, "'", "''") & "', " & _
                                "Division = '" & Replace(strDivision, "'", "''") & "', " & _
                                "Department = '" & Replace(strDepartment, "'", "''") & "', " & _
                                "Location = '" & Replace(strLocation, "'", "''") & "', " & _
                                "Computer = '" & Replace(strComputer, "'", "''") & "', " & _
                                "ReqCompanyName = '" & Replace(strReqCompanyName, "'", "''") & "', " & _
                                "ReqFirstName = '" & Replace(strReqFirstName, "'", "''") & "', " & _
                                "ReqLastName = '" & Replace(strReqLastName, "'", "''") & "', " & _
                                "ReqEmail = '" & Replace(strReqEmail, "'", "''") & "', " & _
                                "ReqUsername = '" & Replace(strReqUsername, "'", "''") & "', " & _
                                "ReqPhone = '" & Replace(strReqPhone, "'", "''") & "', " & _
                                "ReqDivision = '" & Replace(strReqDivision, "'", "''") & "', " & _
                                "ReqDepartment = '" & Replace(strReqDepartment, "'", "''") & "', " & _
                                "ReqLocation = '" & Replace(strReqLocation, "'", "''") & "', " & _
                                "ReqComputer = '" & Replace(strReqComputer, "'", "''") & "' " & _
                                "WHERE CallID = " & intCallID.ToString

                End If

                ' The command was bound to the transaction before the existence check, so this
                ' write runs inside the same transaction.
                objCommand.CommandText = strSQL

                ' For an update, an existing CallID matches its row, so True is returned even when
                ' no value actually changed.
                If objCommand.ExecuteNonQuery > 0 Then
                    blnResult = True
                End If
            End If

            objCommand.Dispose()
            objCommand = Nothing

            ' Commit runs even if no statement was executed, leaving the transaction empty.
            tran.Commit()

            objConnection.Close()
            objConnection.Dispose()
            objConnection = Nothing
        Catch e As Exception
            ' Rollback undoes nothing partial here, because each path runs at most one write
            ' statement, but it does end the open transaction.
            If tran IsNot Nothing Then tran.Rollback()
            blnResult = False
            Return blnResult
        End Try

        Return blnResult
    End Function

    ''' <summary>
    ''' Replaces the entire contents of the named table with the rows of the first table in the
    ''' supplied DataSet, all inside one transaction. Returns the number of rows inserted, which is
    ''' 0 for an empty source, or -99 on any failure, after which the original rows are restored by
    ''' rollback.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Function Manage_DBRecords(strTableName As String, objSourceDBTableDataSet As DataSet) As Integer

        Dim objConnection As New SqlConnection
        Dim strSQL As String
        Dim intReturn As Integer
        Dim DestDBTableDataSet As New DataSet
        ' Initialised to Nothing so the Catch block can test it when Open or BeginTransaction
        ' fails.
        Dim tran As SqlTransaction = Nothing

        objConnection.ConnectionString = strConnect

        Try
            objConnection.Open()
            tran = objConnection.BeginTransaction()

            ' Only letters, digits, underscores, dots and square brackets are accepted. For
            ' example "dbo.[tbl_Calls]" passes, while "tbl_Calls;x" or a name containing a space
            ' throws, which the Catch turns into -99.
            If Not System.Text.RegularExpressions.Regex.IsMatch(strTableName, "^[\w\.\[\]]+$") Then
                Throw New ArgumentException("Invalid table name")
            End If

            ' Every row is deleted first. Because this runs inside the transaction, a later
            ' failure while copying or inserting rolls the deletion back.
            strSQL = "DELETE FROM " & strTableName

            Dim objCommand As New SqlCommand("", objConnection)
            objCommand.Transaction = tran
            objCommand.CommandText = strSQL

            objCommand.ExecuteNonQuery()
            objCommand.Dispose()

            ' After the delete, this query returns no rows. It is run only so that table2 gets the
            ' destination's column schema and so that the command builder has a SELECT from which
            ' to generate an INSERT.
            strSQL = "SELECT * FROM " & strTableName

            Dim DestDbDataAdapter As New SqlDataAdapter(strSQL, objConnection)
            DestDbDataAdapter.SelectCommand.Transaction = tran
            DestDbDataAdapter.Fill(DestDBTableDataSet)

            ' Only the first table of the incoming DataSet is read; any further tables are
            ' ignored. A DataSet with no tables throws, and the method returns -99.
            Dim table1 As DataTable = objSourceDBTableDataSet.Tables(0)
            Dim table2 As DataTable = DestDBTableDataSet.Tables(0)
            ' Columns are copied by position, not by name. Source column j fills destination
            ' column j for every destination column. Given 3 destination columns and 4 source
            ' columns, the fourth source column is dropped. A source with fewer columns throws an
            ' index error and the method returns -99.
            For i As Integer = 0 To table1.Rows.Count - 1
                Dim row1 As DataRow = table2.NewRow
                For j As Integer = 0 To table2.Columns.Count - 1
                    row1(j) = table1.Rows(i).Item(j)
                Next
                ' Rows added to table2 are in the Added state, so the adapter's Update issues only
                ' INSERT statements for them.
                table2.Rows.Add(row1)
            Next

            ' The builder attaches itself to the adapter and generates the INSERT from the SELECT
            ' text. The variable only has to exist for that link to be made.
            Dim sqlDBCommandBuilder As New SqlCommandBuilder(DestDbDataAdapter)
            ' Update returns the count of rows it saved, which becomes the method's result when
            ' the commit succeeds.
            intReturn = DestDbDataAdapter.Update(DestDBTableDataSet)
            tran.Commit()

            DestDbDataAdapter.Dispose()
            DestDbDataAdapter = Nothing
            objConnection.Close()
            objConnection.Dispose()
            objConnection = Nothing

        Catch e As Exception
            If tran IsNot Nothing Then tran.Rollback()
            ' -99 marks failure. It cannot be confused with a real count, because a successful
            ' call returns 0 or more.
            intReturn = -99
        End Try

        Return intReturn

    End Function

    ''' <summary>
    ''' Returns a DataSet with one table named "Attachments", holding FileName, FileSize and
    ''' FileObject for the ActionCount and SeqNum pair.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Function Get_Attachment(ByVal intActionCount As Integer, intSeqNum As Integer) As DataSet

        'Obtain the Attachment
        Try
            Dim Dbconn As SqlConnection
            Dim strSQL As String
            Dbconn = New SqlConnection
            Dbconn.ConnectionString = strConnect
            strSQL = "Select FileName, FileSize, FileObject From tbl_CallAuditAttach Where ActionCount=" & intActionCount & " AND SeqNum=" & intSeqNum
            Dim DbCommand As New SqlCommand(strSQL, Dbconn)
            Dim Attachments As New DataSet
            ' Fill opens the closed connection itself and closes it again afterwards, so the
            ' connection is never opened explicitly here.
            Dim adapter As New SqlDataAdapter(strSQL, Dbconn)

            ' When no row matches, the result is a DataSet whose Attachments table is empty, not
            ' Nothing.
            adapter.Fill(Attachments, "Attachments")
            adapter.Dispose()
            DbCommand.Dispose()
            Dbconn.Close()
            Dbconn.Dispose()
            Dbconn = Nothing

            Return Attachments

        Catch
            ' Any error, such as a failed connection, returns Nothing. Callers must therefore
            ' handle both Nothing and an empty table.
            Return Nothing
        End Try

    End Function

End Class
