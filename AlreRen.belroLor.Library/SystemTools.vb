''' <summary>
''' Numbers and housekeeping shared by the pages and services: the next call, task, problem, change request,
''' action, document and asset numbers, due dates from the queue's working hours, review flags of audit
''' entries, attachments carried forward into a new update, queue addresses dropped from recipient lists.
''' </summary>
Public Class SystemTools

    Private _strConnectionString As String = ""

    ' The numbers handed out by this process, per counter, so that two new records opened before either
    ' is saved do not get the same number.
    Private Shared ReadOnly _htLastIssued As New Hashtable
    Private Shared ReadOnly _objCounterLock As New Object

    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal value As String)
            _strConnectionString = value
        End Set
    End Property

#Region "Numbers"

    ''' <summary>
    ''' The next number of a counter: one above the highest number stored in the given tables and above the
    ''' last one this process handed out. With master counters (multi-site) the highest number is taken over
    ''' all sites' rows, which is what the tables hold here either way.
    ''' </summary>
    Private Function NextNumber(ByVal strCounter As String, ByVal ParamArray strMaxQueries() As String) As Integer
        Dim intMax As Integer = 0
        Dim objDB As New SqlDatabase(_strConnectionString)
        For Each strSQL As String In strMaxQueries
            Dim objValue As Object = FirstValue(objDB, objDB.GetSqlStringCommand(strSQL))
            If Not objValue Is Nothing AndAlso Not IsDBNull(objValue) AndAlso CInt(objValue) > intMax Then
                intMax = CInt(objValue)
            End If
        Next
        SyncLock _objCounterLock
            Dim strKey As String = strCounter & "|" & _strConnectionString
            If Not _htLastIssued(strKey) Is Nothing AndAlso CInt(_htLastIssued(strKey)) > intMax Then
                intMax = CInt(_htLastIssued(strKey))
            End If
            intMax += 1
            _htLastIssued(strKey) = intMax
        End SyncLock
        Return intMax
    End Function

    ''' <summary>
    ''' The next number of a counter that every process (the pages, the services) and every site shares: the
    ''' column strCounter of the master counters row (tbl_Counters, RecID 1), moved on past the highest
    ''' number stored in strTable, inside one transaction, so that a number handed out to a form that is not
    ''' saved yet is never handed out again.
    ''' </summary>
    Private Function MasterNumber(ByVal strCounter As String, ByVal strTable As String, ByVal strKeyColumn As String) As Integer
        Using oConnection As New SqlConnection(_strConnectionString)
            oConnection.Open()
            Using oTransaction As SqlTransaction = oConnection.BeginTransaction()
                Using oCommand As New SqlCommand("UPDATE tbl_Counters SET " & strCounter & " = CASE WHEN ISNULL(" & strCounter & ", 0) >= ISNULL((SELECT MAX(" & strKeyColumn & ") FROM " & strTable & "), 0) " &
                                                 "THEN ISNULL(" & strCounter & ", 0) + 1 ELSE (SELECT MAX(" & strKeyColumn & ") FROM " & strTable & ") + 1 END WHERE RecID = 1; " &
                                                 "SELECT " & strCounter & " FROM tbl_Counters WHERE RecID = 1", oConnection, oTransaction)
                    Dim objValue As Object = oCommand.ExecuteScalar()
                    oTransaction.Commit()
                    Return CInt(objValue)
                End Using
            End Using
        End Using
    End Function

    Public Function Get_NewCall(ByVal blnUseMasterCounters As Boolean) As Integer
        Return MasterNumber("CallCount", "tbl_Calls", "CallID")
    End Function

    Public Function Get_NewTask(ByVal blnUseMasterCounters As Boolean) As Integer
        Return MasterNumber("TaskCount", "tbl_Actions", "TaskID")
    End Function

    Public Function Get_NewProblem(ByVal blnUseMasterCounters As Boolean) As Integer
        Return MasterNumber("ProblemCount", "tbl_Problems", "ProblemID")
    End Function

    Public Function Get_NewChangeRequest(ByVal blnUseMasterCounters As Boolean) As Integer
        Return MasterNumber("ChangeRequestCount", "tbl_ChangeRequests", "ChangeRequestID")
    End Function

    ''' <summary>The next ActionCount of a call's audit entry.</summary>
    Public Function Get_NewActionCount(ByVal blnUseMasterCounters As Boolean) As Integer
        Return NextNumber("ActionCount", "SELECT MAX(ActionCount) FROM tbl_CallAudit")
    End Function

    ''' <summary>The next DocumentID of the document library.</summary>
    Public Function Get_NextDocumentID() As Integer
        Return NextNumber("DocumentID", "SELECT MAX(DocumentID) FROM tbl_Documents")
    End Function

    ''' <summary>
    ''' The ActionCount under which uploaded attachments wait (with their UpdateGUID) until the update they
    ''' belong to is saved: above every ActionCount of the attachment tables.
    ''' </summary>
    Public Function Get_TempAttachmentCount() As Integer
        Return NextNumber("TempActionCount", "SELECT MAX(ActionCount) FROM tbl_CallAuditAttach", "SELECT MAX(ActionCount) FROM tbl_ActionAuditAttach", _
                          "SELECT MAX(ActionCount) FROM tbl_ProblemAuditAttach", "SELECT MAX(ActionCount) FROM tbl_ChangeRequestAuditAttach")
    End Function

    Public Function Get_NewVersaAsset() As Integer
        Return NextNumber("AssetID", "SELECT MAX(AssetID) FROM tbl_VersaAssets")
    End Function

    Public ReadOnly Property Get_NewVersaAssetActionCount() As Integer
        Get
            Return NextNumber("AssetActionCount", "SELECT MAX(AssetActionCount) FROM tbl_VersaAssetAuditLog")
        End Get
    End Property

    ''' <summary>The first column of the first row, Nothing when there is no row.</summary>
    Private Shared Function FirstValue(ByVal objDB As Database, ByVal objCommand As DbCommand) As Object
        Dim objValue As Object = Nothing
        Using objReader As IDataReader = objDB.ExecuteReader(objCommand)
            If objReader.Read Then objValue = objReader(0)
        End Using
        objCommand.Dispose()
        Return objValue
    End Function

#End Region

#Region "Assets"

    ''' <summary>The asset type named after the operating system (tbl_VersaAssetTypes.AssetType); 0 when none.</summary>
    Public Function GetAssetTypeIDByOSName(ByVal strOSName As String) As Integer
        Return LookupID("SELECT AssetTypeID FROM tbl_VersaAssetTypes WHERE AssetType = @Name", strOSName)
    End Function

    ''' <summary>The manufacturer of that name (tbl_VersaAssetManufacturer); 0 when none.</summary>
    Public Function GetAssetManufacturerIDByName(ByVal strManufacturer As String) As Integer
        Return LookupID("SELECT AssetManufacturerID FROM tbl_VersaAssetManufacturer WHERE AssetManufacturer = @Name", strManufacturer)
    End Function

    Private Function LookupID(ByVal strSQL As String, ByVal strName As String) As Integer
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand(strSQL)
        objDB.AddInParameter(objCommand, "@Name", DbType.String, If(strName, ""))
        Dim objValue As Object = FirstValue(objDB, objCommand)
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return 0
        Return CInt(objValue)
    End Function

#End Region

#Region "Due dates"

    ''' <summary>
    ''' The due date of a record logged at datStart in queue intQueueID with priority intPriorityID: the
    ''' queue's NumMins for that priority (tbl_QueueDueDates) counted in the queue's working hours on
    ''' weekdays (on every day when the queue does not work only on weekdays), or straight through
    ''' when AbsoluteMins is set (skipping weekends when the queue works only on weekdays), as the
    ''' services compute it. Given as text in the Region's format (-2 gives
    ''' "dd/MM/yyyy HH:mm:ss"). Without working hours or a due-date row the due date is datStart.
    ''' </summary>
    Public Function CalcDueDate(ByVal intQueueID As Integer, ByVal intPriorityID As Integer, ByVal datStart As Date, ByVal intRegion As Integer, Optional ByVal intMode As Integer = 0) As String
        Return FormatForRegion(Get_DueDate(intQueueID, intPriorityID, datStart), intRegion)
    End Function

    Private Function Get_DueDate(ByVal intQueueID As Integer, ByVal intPriorityID As Integer, ByVal datStart As Date) As Date
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim intStart As Integer = -1, intEnd As Integer = -1
        Dim blnOnlyWeekdays As Boolean = False

        Dim objCommand As DbCommand = objDB.GetSqlStringCommand("SELECT StartHour, StartMin, EndHour, EndMin, OnlyWeekdays FROM tbl_Queues WHERE QueueID = @QueueID")
        objDB.AddInParameter(objCommand, "@QueueID", DbType.Int32, intQueueID)
        Using objReader As IDataReader = objDB.ExecuteReader(objCommand)
            If objReader.Read Then
                If Not IsDBNull(objReader("StartHour")) And Not IsDBNull(objReader("StartMin")) And Not IsDBNull(objReader("EndHour")) And Not IsDBNull(objReader("EndMin")) Then
                    intStart = CInt(objReader("StartHour")) * 60 + CInt(objReader("StartMin"))
                    intEnd = CInt(objReader("EndHour")) * 60 + CInt(objReader("EndMin"))
                End If
                If Not IsDBNull(objReader("OnlyWeekdays")) Then blnOnlyWeekdays = CBool(objReader("OnlyWeekdays"))
            End If
        End Using
        If intStart < 0 Or intEnd <= intStart Then Return datStart

        Dim intNumMins As Integer = -1
        Dim blnAbsolute As Boolean = False
        objCommand = objDB.GetSqlStringCommand("SELECT NumMins, AbsoluteMins FROM tbl_QueueDueDates WHERE PriorityID = @PriorityID AND QueueID = @QueueID")
        objDB.AddInParameter(objCommand, "@PriorityID", DbType.Int32, intPriorityID)
        objDB.AddInParameter(objCommand, "@QueueID", DbType.Int32, intQueueID)
        Using objReader As IDataReader = objDB.ExecuteReader(objCommand)
            If objReader.Read Then
                If Not IsDBNull(objReader("NumMins")) Then intNumMins = CInt(objReader("NumMins"))
                If Not IsDBNull(objReader("AbsoluteMins")) Then blnAbsolute = CBool(objReader("AbsoluteMins"))
            End If
        End Using
        If intNumMins < 0 Then Return datStart

        If blnAbsolute Then
            Dim datDue As Date = datStart.AddMinutes(intNumMins)
            If blnOnlyWeekdays Then
                ' Every Saturday and Sunday on the way adds a day
                Dim datDay As Date = datStart.Date
                While datDay < datDue.Date
                    datDay = datDay.AddDays(1)
                    If datDay.DayOfWeek = DayOfWeek.Saturday Or datDay.DayOfWeek = DayOfWeek.Sunday Then datDue = datDue.AddDays(1)
                End While
            End If
            Return datDue
        End If

        If intNumMins = 0 Then Return datStart

        ' Working minutes: from the call time (or the window start) to the window end on each working day
        Dim datCurrent As Date = datStart
        Dim intMinsLeft As Integer = intNumMins
        Do
            If Not blnOnlyWeekdays Or (datCurrent.DayOfWeek <> DayOfWeek.Saturday And datCurrent.DayOfWeek <> DayOfWeek.Sunday) Then
                Dim intNow As Integer = datCurrent.Hour * 60 + datCurrent.Minute
                If intNow < intStart Then intNow = intStart
                If intNow < intEnd Then
                    If intMinsLeft <= intEnd - intNow Then
                        Return datCurrent.Date.AddMinutes(intNow + intMinsLeft)
                    End If
                    intMinsLeft -= intEnd - intNow
                End If
            End If
            datCurrent = datCurrent.Date.AddDays(1).AddMinutes(intStart)
        Loop
    End Function

    Private Shared Function FormatForRegion(ByVal datDate As Date, ByVal intRegion As Integer) As String
        Dim strFormat As String
        Select Case intRegion
            Case enumRegion.US
                strFormat = "MM/dd/yyyy HH:mm:ss"
            Case enumRegion.UK
                strFormat = "dd/MM/yyyy HH:mm:ss"
            Case enumRegion.US_12
                strFormat = "MM/dd/yyyy h:mm:ss tt"
            Case Else
                strFormat = "dd/MM/yyyy h:mm:ss tt"
        End Select
        Return datDate.ToString(strFormat, Globalization.CultureInfo.InvariantCulture)
    End Function

#End Region

#Region "Review flags and attachments"

    ''' <summary>
    ''' Marks (or unmarks) an audit entry for review: the row of tbl_RecordReview for RecordID (the entry's
    ''' ActionCount), RecordTypeID and SeqNum.
    ''' </summary>
    Public Sub MarkForReview(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intSeqNum As Integer, ByVal blnIsForReview As Boolean)
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand("UPDATE tbl_RecordReview SET IsForReview = @IsForReview WHERE RecordID = @RecordID AND RecordTypeID = @RecordTypeID AND SeqNum = @SeqNum")
        AddReviewParameters(objDB, objCommand, intRecordID, intRecordTypeID, intSeqNum)
        objDB.AddInParameter(objCommand, "@IsForReview", DbType.Boolean, blnIsForReview)
        If objDB.ExecuteNonQuery(objCommand) = 0 Then
            objCommand = objDB.GetSqlStringCommand("INSERT INTO tbl_RecordReview (RecordID, RecordTypeID, SeqNum, IsForReview) VALUES (@RecordID, @RecordTypeID, @SeqNum, @IsForReview)")
            AddReviewParameters(objDB, objCommand, intRecordID, intRecordTypeID, intSeqNum)
            objDB.AddInParameter(objCommand, "@IsForReview", DbType.Boolean, blnIsForReview)
            objDB.ExecuteNonQuery(objCommand)
        End If
    End Sub

    ''' <summary>Turns the review mark of that audit entry round (an entry without one becomes marked).</summary>
    Public Sub ToggleForReview(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intSeqNum As Integer)
        Dim blnIsForReview As Boolean = False
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand("SELECT IsForReview FROM tbl_RecordReview WHERE RecordID = @RecordID AND RecordTypeID = @RecordTypeID AND SeqNum = @SeqNum")
        AddReviewParameters(objDB, objCommand, intRecordID, intRecordTypeID, intSeqNum)
        Dim objValue As Object = FirstValue(objDB, objCommand)
        If Not objValue Is Nothing AndAlso Not IsDBNull(objValue) Then blnIsForReview = CBool(objValue)
        MarkForReview(intRecordID, intRecordTypeID, intSeqNum, Not blnIsForReview)
    End Sub

    Private Shared Sub AddReviewParameters(ByVal objDB As Database, ByVal objCommand As DbCommand, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intSeqNum As Integer)
        objDB.AddInParameter(objCommand, "@RecordID", DbType.Int32, intRecordID)
        objDB.AddInParameter(objCommand, "@RecordTypeID", DbType.Int32, intRecordTypeID)
        objDB.AddInParameter(objCommand, "@SeqNum", DbType.Int32, intSeqNum)
    End Sub

    ''' <summary>
    ''' Copies the attachments of audit entry intActionCount of a record (1 call, 2 task, 4 problem, 8 change
    ''' request) under the GUID of the update being written, so that they go out with it (the resend and
    ''' forward buttons); the update's save picks them up by that GUID.
    ''' </summary>
    Public Sub CopyFowardAttachments(ByVal intSiteID As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal strUpdateGUID As String, ByVal intActionCount As Integer)
        Dim strTable As String
        Dim strKey As String
        Select Case intRecordTypeID
            Case ActionTypes.Calls
                strTable = "tbl_CallAuditAttach" : strKey = "CallID"
            Case ActionTypes.Tasks
                strTable = "tbl_ActionAuditAttach" : strKey = "TaskID"
            Case ActionTypes.Problems
                strTable = "tbl_ProblemAuditAttach" : strKey = "ProblemID"
            Case ActionTypes.ChangeRequests
                strTable = "tbl_ChangeRequestAuditAttach" : strKey = "ChangeRequestID"
            Case Else
                Exit Sub
        End Select
        Dim intTempCount As Integer = Get_TempAttachmentCount()
        Dim strSQL As String = "INSERT INTO " & strTable & " (" & strKey & ", ActionCount, SeqNum, FileName, FileSize, FileObject, UpdateGUID, SiteID, SysReplication) " & _
            "SELECT " & strKey & ", @TempCount, SeqNum, FileName, FileSize, FileObject, @UpdateGUID, @SiteID, @SysReplication FROM " & strTable & _
            " WHERE " & strKey & " = @RecordID AND ActionCount = @ActionCount"
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objCommand As DbCommand = objDB.GetSqlStringCommand(strSQL)
        objDB.AddInParameter(objCommand, "@TempCount", DbType.Int32, intTempCount)
        objDB.AddInParameter(objCommand, "@UpdateGUID", DbType.String, If(strUpdateGUID, ""))
        objDB.AddInParameter(objCommand, "@SiteID", DbType.Int32, intSiteID)
        objDB.AddInParameter(objCommand, "@SysReplication", DbType.Int32, CInt(2 ^ intSiteID))
        objDB.AddInParameter(objCommand, "@RecordID", DbType.Int32, intRecordID)
        objDB.AddInParameter(objCommand, "@ActionCount", DbType.Int32, intActionCount)
        objDB.ExecuteNonQuery(objCommand)
        objCommand.Dispose()
    End Sub

#End Region

#Region "Recipients"

    ''' <summary>
    ''' Drops the mail addresses of the queues (primary and secondary address of tbl_Queues and the
    ''' mailboxes) from a ";" or "," separated recipient list, so that a reply does not mail the system itself.
    ''' </summary>
    Public Function RemoveQueueAddressesFromRecipients(ByVal strRecipients As String) As String
        If strRecipients Is Nothing OrElse strRecipients.Trim = "" Then Return If(strRecipients, "")
        Dim colQueueAddresses As New List(Of String)
        Dim objDB As New SqlDatabase(_strConnectionString)
        Using objReader As IDataReader = objDB.ExecuteReader(CommandType.Text, "SELECT PrimaryAddress, SecondaryAddress FROM tbl_Queues")
            While objReader.Read
                For i As Integer = 0 To 1
                    If Not IsDBNull(objReader(i)) AndAlso CStr(objReader(i)).Trim <> "" Then colQueueAddresses.Add(CStr(objReader(i)).Trim.ToLower)
                Next
            End While
        End Using

        Dim colKept As New List(Of String)
        For Each strRecipient As String In strRecipients.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim strAddress As String = strRecipient.Trim
            ' "Name <address>" is compared by its address
            Dim strBare As String = strAddress
            If strBare.Contains("<") And strBare.Contains(">") Then
                strBare = strBare.Substring(strBare.IndexOf("<") + 1, strBare.IndexOf(">") - strBare.IndexOf("<") - 1)
            End If
            If strAddress <> "" AndAlso Not colQueueAddresses.Contains(strBare.Trim.ToLower) Then colKept.Add(strAddress)
        Next
        Return String.Join("; ", colKept.ToArray)
    End Function

#End Region

End Class
