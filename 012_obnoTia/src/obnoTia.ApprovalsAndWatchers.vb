' Settles the approval state of open change requests and notifies the next approver, and supplies
' small lookups for queues, watchers, escalations and queue owner addresses.
' CheckChangeRequestApprovals reads each qualifying change request and its approval log, then
' takes one of three paths in turn: mark it approved, mark it rejected, or notify approvers still
' waiting. The lookup functions share one shape: build a query into the shared strSQL field, run
' it against strConnect, rename the first table and return the DataSet. Every method overwrites
' strSQL before using it, and all failures are written to strDebugLogFileName rather than thrown.
Imports System
Imports System.Net.Mail
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports System.Timers
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports VB = Microsoft.VisualBasic

Partial Public Class obnoTia
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Each change request is handled on its own. A failure to load its approvers only skips that
    ''' request, and each status update is written as soon as it is decided.
    ''' </summary>
    Public Sub CheckChangeRequestApprovals()

#Region "Check Change Request Approval Status"

        Dim dsChangeRequests As New DataSet
        Dim dsApprovers As New DataSet
        Dim boolError As Boolean = False
        Dim intSysAuditLogID As Integer = 0
        Dim strApproverFirstName As String = ""
        Dim strMailSubject As String
        Dim strMailText As String

        Dim intNumRowsAffected As Integer = 0
        Dim intChangeRequestID As Integer = 0
        Dim intChangeRequestStatusID As Integer = 0
        Dim intApprovalStatusID As Integer = 0
        Dim intApprovalLogSeqNum As Integer = 0
        Dim intApprovalLogID As Integer = 0
        Dim intApprovalLogApprovalStatusID As Integer = 0
        Dim intPolicyID As Integer = 0
        Dim intPolicyType As Integer = 0
        Dim intMinNumApprovers As Integer = 0
        Dim intNumApprovals As Integer = 0

        Dim strApproverLastName As String = ""
        Dim strApproverEmail As String = ""
        Dim blnApproverIsMandatory As Boolean = False

        Dim blnAllMandatoryAreApproved As Boolean = False
        Dim blnNextApproverExists As Boolean = False
        Dim blnAllMandatoryRejected As Boolean = False
        Dim intPreviousApprovalStatusID As Integer = 0

        Dim intDSLoopCounter As Integer = 0
        Dim intDSInnerLoopCounter As Integer = 0

        Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Determine Active Change Requests For Approval")

        Try
            ' Only requests in the listed request statuses and approval statuses are picked up,
            ' newest first. Once a request leaves approval status 2 or 5 through the updates
            ' below, later runs skip it.
            strSQL = "SELECT ChangeRequestID, ChangeRequestStatusID, ApprovalStatusID, PolicyID, PolicyType, MinNumApprovers FROM tbl_ChangeRequests WHERE (ChangeRequestStatusID IN (1, 2, 4, 5, 7)) AND (ApprovalStatusID IN (2, 5)) ORDER BY ChangeRequestID DESC"
            Dim db As New SqlDatabase(strConnect)
            dsChangeRequests.Clear()
            ' If this query throws, boolError stays True and the whole loop below is skipped for
            ' this run.
            dsChangeRequests = db.ExecuteDataSet(CommandType.Text, strSQL)
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load Active Change Requests: " & ex.Source & " - " & ex.Message)
            boolError = True
        End Try

        If boolError = False Then
            ' Each column read below turns a database null into 0. A null MinNumApprovers
            ' therefore falls into the "all must approve" branch.
            For intDSLoopCounter = 0 To dsChangeRequests.Tables(0).Rows.Count - 1

                blnAllMandatoryAreApproved = False
                blnAllMandatoryRejected = False
                ' Reset for each request so that an approver-load failure on one request does not
                ' block the ones after it.
                boolError = False

                If IsDBNull(dsChangeRequests.Tables(0).Rows(intDSLoopCounter).Item("ChangeRequestID")) = False Then
                    intChangeRequestID = dsChangeRequests.Tables(0).Rows(intDSLoopCounter).Item("ChangeRequestID")
                Else
                    intChangeRequestID = 0
                End If

                If IsDBNull(dsChangeRequests.Tables(0).Rows(intDSLoopCounter).Item("ChangeRequestStatusID")) = False Then
                    intChangeRequestStatusID = dsChangeRequests.Tables(0).Rows(intDSLoopCounter).Item("ChangeRequestStatusID")
                Else
                    intChangeRequestStatusID = 0
                End If

                If IsDBNull(dsChangeRequests.Tables(0).Rows(intDSLoopCounter).Item("ApprovalStatusID")) = False Then
                    intApprovalStatusID = dsChangeRequests.Tables(0).Rows(intDSLoopCounter).Item("ApprovalStatusID")
                Else
                    intApprovalStatusID = 0
                End If

                If IsDBNull(dsChangeRequests.Tables(0).Rows(intDSLoopCounter).Item("PolicyID")) = False Then
                    intPolicyID = dsChangeRequests.Tables(0).Rows(intDSLoopCounter).Item("PolicyID")
                Else
                    intPolicyID = 0
                End If

                If IsDBNull(dsChangeRequests.Tables(0).Rows(intDSLoopCounter).Item("PolicyType")) = False Then
                    intPolicyType = dsChangeRequests.Tables(0).Rows(intDSLoopCounter).Item("PolicyType")
                Else
                    intPolicyType = 0
                End If

                If IsDBNull(dsChangeRequests.Tables(0).Rows(intDSLoopCounter).Item("MinNumApprovers")) = False Then
                    intMinNumApprovers = dsChangeRequests.Tables(0).Rows(intDSLoopCounter).Item("MinNumApprovers")
                Else
                    intMinNumApprovers = 0
                End If

                Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Processing Change Request: " & intChangeRequestID.ToString)

                Try
                    ' Rows come back in SeqNum order. The notification loop further down depends
                    ' on this order to compare each row with the one before it.
                    strSQL = "SELECT ApprovalLogID, SeqNum, ContactID, FirstName, LastName, Email, IsMandatory, ApprovalStatusID FROM dbo.tbl_ChangeRequestApprovalLog WHERE ChangeRequestID = " & intChangeRequestID.ToString & " ORDER BY SeqNum ASC"
                    Dim db As New SqlDatabase(strConnect)
                    dsApprovers.Clear()
                    dsApprovers = db.ExecuteDataSet(CommandType.Text, strSQL)
                    db = Nothing
                Catch ex As Exception
                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load Approvers for Active Change Request: " & intChangeRequestID.ToString & " " & ex.Source & " - " & ex.Message)
                    boolError = True
                End Try

                If boolError = False Then
                    ' Counts log rows with approval status 1. Rows whose status is null count as 0
                    ' and never as approvals.
                    intNumApprovals = 0
                    For intDSInnerLoopCounter = 0 To dsApprovers.Tables(0).Rows.Count - 1
                        If IsDBNull(dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("ApprovalStatusID")) = False Then
                            intApprovalLogApprovalStatusID = dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("ApprovalStatusID")
                            If intApprovalLogApprovalStatusID = 1 Then
                                intNumApprovals += 1
                            End If
                        Else
                            intApprovalLogApprovalStatusID = 0
                        End If

                        If IsDBNull(dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("IsMandatory")) = False Then
                            If CBool(dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("IsMandatory")) = True Then
                                If intApprovalLogApprovalStatusID <> 1 Then
                                    ' Any mandatory approver who has not approved clears the count
                                    ' and stops the scan. With at least one log row, neither
                                    ' approval test can then pass: a count of 0 never equals the
                                    ' row count, and never reaches a minimum above 0.
                                    intNumApprovals = 0
                                    Exit For
                                End If
                            End If
                        End If

                    Next

                    ' With a minimum of 0, every log row must be approved. For example, three rows
                    ' with statuses 1, 1, 2 give a count of 2, not 3, so the request stays open. A
                    ' request with no log rows gives 0 = 0 and is approved.
                    If intMinNumApprovers = 0 Then
                        'All must approve
                        If intNumApprovals = dsApprovers.Tables(0).Rows.Count Then
                            blnAllMandatoryAreApproved = True
                        End If
                    Else
                        ' Otherwise the count must reach at least MinNumApprovers. For example,
                        ' with a minimum of 2, two status-1 rows and no unapproved mandatory row,
                        ' the request is approved.
                        If intNumApprovals >= intMinNumApprovers Then
                            blnAllMandatoryAreApproved = True
                        End If
                    End If

                    ' Approval sets ApprovalStatusID to 1 and stamps LastUpdated and
                    ' PolicyDecisionCompletedDate with the same formatted time. Either the
                    ' rejection step or the notification step below then skips the request.
                    If blnAllMandatoryAreApproved = True Then
                        'Update Change Request status
                        With New SqlDatabase(strConnect)
                            strSQL = "UPDATE tbl_ChangeRequests SET LastUpdated = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', PolicyDecisionCompletedDate = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', ApprovalStatusID = 1 WHERE ChangeRequestID = " & intChangeRequestID.ToString
                            intNumRowsAffected = .ExecuteNonQuery(CommandType.Text, strSQL)
                        End With
                    End If

                End If

                ' The rejection check runs only when the approver load worked and approval was not
                ' reached.
                If boolError = False And blnAllMandatoryAreApproved = False Then

                    For intDSInnerLoopCounter = 0 To dsApprovers.Tables(0).Rows.Count - 1
                        If IsDBNull(dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("ApprovalStatusID")) = False Then
                            ' One log row with status 3 is enough to reject the request, whether
                            ' or not that approver is mandatory.
                            If CInt(dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("ApprovalStatusID")) = 3 Then
                                blnAllMandatoryRejected = True
                            End If
                        End If
                    Next

                    If blnAllMandatoryRejected = True Then
                        'Update Change Request status
                        With New SqlDatabase(strConnect)
                            strSQL = "UPDATE tbl_ChangeRequests SET LastUpdated = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', PolicyDecisionCompletedDate = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', ApprovalStatusID = 3 WHERE ChangeRequestID = " & intChangeRequestID.ToString
                            intNumRowsAffected = .ExecuteNonQuery(CommandType.Text, strSQL)
                        End With
                    End If

                End If

                ' Notification runs only for requests that are neither approved nor rejected in
                ' this pass. blnNextApproverExists acts as a latch: once set, it stops any further
                ' notifications for this request.
                If boolError = False And blnAllMandatoryAreApproved = False And blnAllMandatoryRejected = False Then
                    blnNextApproverExists = False
                    Dim blnOneApproverNotified As Boolean = False

                    'Need to Determine Next Approver to be notified
                    intPreviousApprovalStatusID = 0
                    For intDSInnerLoopCounter = 0 To dsApprovers.Tables(0).Rows.Count - 1
                        If IsDBNull(dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("ApprovalLogID")) = False Then
                            intApprovalLogID = dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("ApprovalLogID")
                        Else
                            intApprovalLogID = 0
                        End If

                        If IsDBNull(dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("SeqNum")) = False Then
                            intApprovalLogSeqNum = dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("SeqNum")
                        Else
                            intApprovalLogSeqNum = 0
                        End If

                        If IsDBNull(dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("FirstName")) = False Then
                            strApproverFirstName = dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("FirstName")
                        Else
                            strApproverFirstName = ""
                        End If

                        If IsDBNull(dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("LastName")) = False Then
                            strApproverLastName = dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("LastName")
                        Else
                            strApproverLastName = ""
                        End If


                        If IsDBNull(dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("Email")) = False Then
                            strApproverEmail = dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("Email")
                        Else
                            strApproverEmail = ""
                        End If

                        If IsDBNull(dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("IsMandatory")) = False Then
                            blnApproverIsMandatory = CBool(dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("IsMandatory"))
                        Else
                            blnApproverIsMandatory = False
                        End If

                        If IsDBNull(dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("ApprovalStatusID")) = False Then
                            intApprovalLogApprovalStatusID = dsApprovers.Tables(0).Rows(intDSInnerLoopCounter).Item("ApprovalStatusID")
                        Else
                            intApprovalLogApprovalStatusID = 0
                        End If

                        ' Only rows with status 4 can be notified. Under policy type 1, every
                        ' status-4 row is notified in one pass. Under other types, a status-4 row
                        ' whose previous row has a status other than 0 or 1 sets the latch without
                        ' sending anything, so the request waits.
                        If intApprovalLogApprovalStatusID = 4 Then
                            If intPolicyType = 1 Then
                                'ONE approvers notifications were sent
                                blnOneApproverNotified = True
                            Else
                                If intPreviousApprovalStatusID <> 0 And intPreviousApprovalStatusID <> 1 Then
                                    'Estimates completed w/o approval but more approvers were defined on the log
                                    blnNextApproverExists = True
                                End If
                            End If


                            ' For policy types other than 1, at most one row is notified per pass.
                            ' For example, statuses 1, 4, 4 notify the second row only. Statuses
                            ' 2, 4 notify nobody, because the previous status is 2. Statuses 4, 4
                            ' notify the first row only.
                            If blnNextApproverExists = False Then
                                blnNextApproverExists = True
                                Dim objChangeRequest As New ChangeRequestDetails
                                objChangeRequest.ConnectionString = strConnect
                                objChangeRequest.ChangeRequestID = intChangeRequestID
                                ' A failed details lookup is only logged. The steps below still
                                ' run with whatever the objects hold.
                                If objChangeRequest.GetChangeRequestDetails() = True Then
                                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Successfully determined Change Request details")
                                Else
                                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to request Change Request details")
                                End If

                                Dim objQueue As New QueueDetails
                                objQueue.ConnectionString = strConnect
                                objQueue.QueueID = objChangeRequest.QueueID
                                If objQueue.GetQueueDetails() = True Then
                                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Successfully determined Queue details for Change Request")
                                Else
                                    Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to request Queue details for Change Request")
                                End If

                                strMailSubject = String.Empty
                                strMailText = String.Empty

                                Dim objMailUtil As New MailUtil
                                objMailUtil.ConnectionString = strConnect
                                ' The queue's subject and message templates are expanded for
                                ' intRegionID first. The approver placeholders are then replaced
                                ' everywhere they occur, ignoring case, so the names come from
                                ' this log row.
                                strMailSubject = objMailUtil.ParseChangeRequestMailText(objQueue.ChangeRequestApproverNotificationSubject, intRegionID)
                                strMailText = objMailUtil.ParseChangeRequestMailText(objQueue.ChangeRequestApproverNotificationMessage, intRegionID)

                                strMailSubject = Replace(strMailSubject, "[APPROVERFIRSTNAME]", strApproverFirstName, 1, -1, CompareMethod.Text)
                                strMailSubject = Replace(strMailSubject, "[APPROVERLASTNAME]", strApproverLastName, 1, -1, CompareMethod.Text)
                                strMailText = Replace(strMailText, "[APPROVERFIRSTNAME]", strApproverFirstName, 1, -1, CompareMethod.Text)
                                strMailText = Replace(strMailText, "[APPROVERLASTNAME]", strApproverLastName, 1, -1, CompareMethod.Text)

                                'Log for audit
                                Dim objChangeRequestAction As New ChangeRequestActionDetails
                                objChangeRequestAction.ConnectionString = strConnect
                                ' No mail is sent directly here. The finished subject and body,
                                ' the queue's primary address and the approver's email are written
                                ' as an audit log entry, and the returned ID is kept in
                                ' intSysAuditLogID.
                                intSysAuditLogID = objChangeRequestAction.Update_AuditLog(intChangeRequestID, 0, intSiteID, 259, 1, "Change Request Approver Notification", objQueue.PrimaryAddress, strApproverEmail, "", "", strMailSubject, strMailText, "", 0, 0, 1, 0)

                                'Mark approver as notified
                                With New SqlDatabase(strConnect)
                                    ' Moving the row to status 2 takes it out of the status-4 set,
                                    ' so a later run does not notify the same approver again. The
                                    ' loop itself still compares the next row with the status as
                                    ' loaded, not with 2.
                                    strSQL = "UPDATE tbl_ChangeRequestApprovalLog SET LastUpdated = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', ApprovalStatusID = 2 WHERE ApprovalLogID = " & intApprovalLogID.ToString & " AND ChangeRequestID = " & intChangeRequestID.ToString
                                    intNumRowsAffected = .ExecuteNonQuery(CommandType.Text, strSQL)
                                End With

                                ' Clearing the latch under policy type 1 lets every remaining
                                ' status-4 row in this pass be notified too.
                                If intPolicyType = 1 Then
                                    blnNextApproverExists = False
                                End If

                                objChangeRequestAction = Nothing
                                objMailUtil = Nothing
                                strMailSubject = Nothing
                                strMailText = Nothing
                                objQueue = Nothing
                                objChangeRequest = Nothing

                            End If
                        End If

                        ' Records this row's loaded status for the previous-row test on the next
                        ' iteration.
                        intPreviousApprovalStatusID = intApprovalLogApprovalStatusID
                    Next

                End If

            Next
        End If

        ' Both DataSets are released once all requests are done, including when the first query
        ' failed.
        dsApprovers.Dispose()
        dsChangeRequests.Dispose()

        dsApprovers = Nothing
        dsChangeRequests = Nothing

#End Region

    End Sub

    ''' <summary>
    ''' Returns queues with QueueStatus 1, ordered by QueueID, in a table named "SysQueues". If the
    ''' query fails, the caller gets the empty DataSet created here, which has no tables.
    ''' </summary>
    Public Function GetSystemQueues() As DataSet

        Dim dsQueues As New DataSet

        strSQL = "SELECT QueueID, QueueName, QueueDesc, PrimaryAddress, SecondaryAddress, PriorityStart, QueueStatus, QueueSignature, DDAlert, ESDAlert FROM tbl_Queues Where QueueStatus = 1 ORDER BY QueueID"

        Try
            Dim db As New SqlDatabase(strConnect)
            dsQueues = db.ExecuteDataSet(CommandType.Text, strSQL)
            dsQueues.Tables(0).TableName = "SysQueues"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load System Queues DataSet: " & ex.Source & " - " & ex.Message)
        End Try

        Return dsQueues

    End Function

    ''' <summary>
    ''' Returns the watcher emails for one queue in a table named "Watchers". On failure the DataSet
    ''' comes back with no tables.
    ''' </summary>
    Public Function GetQueueWatchers(ByVal intQueueID As Integer) As DataSet

        Dim dsWatchers As New DataSet

        strSQL = "SELECT Email FROM tbl_QueueWatchers WHERE QueueID = " & intQueueID.ToString

        Try
            Dim db As New SqlDatabase(strConnect)
            dsWatchers = db.ExecuteDataSet(CommandType.Text, strSQL)
            dsWatchers.Tables(0).TableName = "Watchers"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load Queue Watcher DataSet: " & ex.Source & " - " & ex.Message)
        End Try

        Return dsWatchers

    End Function

    ''' <summary>
    ''' Works the same way as GetQueueWatchers but reads the new-call watcher table. It uses the
    ''' same "Watchers" table name, so callers can read either result the same way.
    ''' </summary>
    Public Function GetNewCallQueueWatchers(ByVal intQueueID As Integer) As DataSet

        Dim dsWatchers As New DataSet

        strSQL = "SELECT Email FROM tbl_NewCallQueueWatchers WHERE QueueID = " & intQueueID.ToString

        Try
            Dim db As New SqlDatabase(strConnect)
            dsWatchers = db.ExecuteDataSet(CommandType.Text, strSQL)
            dsWatchers.Tables(0).TableName = "Watchers"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load New Call Queue Watcher DataSet: " & ex.Source & " - " & ex.Message)
        End Try

        Return dsWatchers

    End Function

    ''' <summary>
    ''' Returns a queue's escalation rows ordered by EscalationLevel, so callers can walk the levels
    ''' in ascending order.
    ''' </summary>
    Public Function GetQueueEscalations(ByVal intQueueID As Integer) As DataSet

        Dim dsEscalations As New DataSet

        strSQL = "SELECT EscalationLevel, AlertTime, Recipients FROM tbl_QueueEscalations WHERE QueueID = " & intQueueID.ToString & " ORDER BY EscalationLevel"

        Try
            Dim db As New SqlDatabase(strConnect)
            dsEscalations = db.ExecuteDataSet(CommandType.Text, strSQL)
            dsEscalations.Tables(0).TableName = "QueueEscalations"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load Queue Escalations DataSet: " & ex.Source & " - " & ex.Message)
        End Try

        Return dsEscalations

    End Function


    ''' <summary>
    ''' Narrows queue watchers to one group by matching both QueueID and GroupID.
    ''' </summary>
    Public Function GetQueueGroupWatchers(ByVal intQueueID As Integer, ByVal intSkillGroupID As Integer) As DataSet

        Dim dsWatchers As New DataSet

        strSQL = "SELECT Email FROM tbl_QueueGroupWatchers WHERE QueueID = " & intQueueID.ToString & " AND GroupID = " & intSkillGroupID.ToString

        Try
            Dim db As New SqlDatabase(strConnect)
            dsWatchers = db.ExecuteDataSet(CommandType.Text, strSQL)
            dsWatchers.Tables(0).TableName = "Watchers"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load Queue Group Watcher DataSet: " & ex.Source & " - " & ex.Message)
        End Try

        Return dsWatchers

    End Function

    ''' <summary>
    ''' Returns the owner's full name, an address taken from the display name, or the display name
    ''' unchanged. The result variable is set to the original display name before the parameter is
    ''' changed, so any caught exception returns that original text.
    ''' </summary>
    Public Function GetEmailFromName(ByVal strOwnerFullName As String, ByVal strQueueDisplayName As String) As String

        Dim strQueueOwnerEmail As String = String.Empty
        Dim intPos1 As Integer = 0
        Dim intPos2 As Integer = 0

        strQueueOwnerEmail = strQueueDisplayName

        Try

            ' Thirteen characters is the length of the "[SRSUSERNAME]" token, so this is an exact
            ' prefix test. Any other display name is returned as given.
            If Left(strQueueDisplayName, 13) = "[SRSUSERNAME]" Then
                'Get Username (Aka email address)
                strQueueDisplayName = Replace(strQueueDisplayName, "[SRSUSERNAME]", " ", 1, -1, CompareMethod.Binary)

                ' A non-blank owner name wins and is returned untrimmed. Only a blank one causes
                ' the bracketed text to be pulled from the display name.
                If Trim(strOwnerFullName) = "" Then
                    strQueueDisplayName = Trim(strQueueDisplayName)
                    intPos1 = InStr(strQueueDisplayName, "[", CompareMethod.Binary)
                    intPos2 = InStr(strQueueDisplayName, "]", CompareMethod.Binary)

                    If intPos1 <> 0 And intPos2 <> 0 Then
                        ' Turns the closing-bracket position into the length of the text between
                        ' the brackets. For example, "[SRSUSERNAME]Queue [name]" becomes "Queue
                        ' [name]" after the replace and trim. That gives positions 7 and 12, so
                        ' the length is 12 - 8 = 4 and Mid returns "name". If "]" comes before
                        ' "[", the length is negative and Mid throws, which leads to the catch
                        ' below.
                        intPos2 = intPos2 - (intPos1 + 1)
                        strQueueOwnerEmail = Trim(Mid(strQueueDisplayName, intPos1 + 1, intPos2))
                    Else
                        ' A display name with the token but without both brackets gives an empty
                        ' string.
                        strQueueOwnerEmail = ""
                    End If
                Else
                    strQueueOwnerEmail = strOwnerFullName
                End If
            Else
                strQueueOwnerEmail = strQueueDisplayName
            End If

        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> GetEmailFromName generated an error: " & ex.Source & " - " & ex.Message)
        End Try

        Return strQueueOwnerEmail

    End Function

    ''' <summary>
    ''' Picks the watcher table from the record type for calls, problems and change requests. Task
    ''' gets an empty query. The result table is named "Watchers" whichever source is used.
    ''' </summary>
    Public Function GetRecordWatchers(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer) As DataSet

        Dim dsWatchers As New DataSet

        Select Case intRecordTypeID
            Case RecordType.Call
                strSQL = "SELECT Email FROM tbl_CallWatchers WHERE CallID = " & intRecordID.ToString
            Case RecordType.Task
                strSQL = ""
            Case RecordType.Problem
                strSQL = "SELECT Email FROM tbl_ProblemWatchers WHERE ProblemID = " & intRecordID.ToString
            Case RecordType.ChangeRequest
                strSQL = "SELECT Email FROM tbl_ChangeRequestWatchers WHERE ChangeRequestID = " & intRecordID.ToString
        End Select

        Try
            Dim db As New SqlDatabase(strConnect)
            dsWatchers = db.ExecuteDataSet(CommandType.Text, strSQL)
            dsWatchers.Tables(0).TableName = "Watchers"
            db = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now() & ">> Failed to load Call Watcher DataSet: " & ex.Source & " - " & ex.Message)
        End Try

        Return dsWatchers

    End Function

End Class
