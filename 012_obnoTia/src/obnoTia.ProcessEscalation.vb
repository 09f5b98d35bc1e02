' Runs one scheduled processing pass of the service and, within it, raises call and task
' escalation notifications. Process refreshes the log file and watcher actions, lets the license
' check switch off the two escalation flags, then calls the escalation, due-date, audit-log and
' change-approval checks in a fixed order. CheckCallForEscalation walks each queue's escalation
' levels and finds open calls whose due date falls inside the level's alert window.
' CheckTasksForEscalation walks five levels of timed task triggers. Both mark each escalation as
' sent, then write a pending audit entry carrying the built subject, message and recipients. They
' rely on the class fields strConnect, intSiteID, intRegionID, strSQL and strDebugLogFileName.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Public Class obnoTia
    Inherits System.ServiceProcess.ServiceBase

    Public Sub Process()
        ' The debug log is checked against intMaxFileSize at the start of every pass, before
        ' anything else writes to it.
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking size of log file")
        Logging.Check_LogFile(strDebugLogFileName, intMaxFileSize)

        ' Rewrite the Watcher actions to the hashtable
        hshWatcherActions.Clear()
        ' The table is emptied first so that watcher actions from the previous pass are not kept
        ' alongside the reloaded ones.
        Load_WatcherActions()

        ' *******************************************************************************
        ' Check the status of the application license
        ' *******************************************************************************
        Try
            ' The license can only turn the escalation flags off; Process never sets them back to
            ' True, so a disabled state stays for later passes.
            Dim oApplicationLicense As New ApplicationLicense
            oApplicationLicense.ConnectionString = strConnect
            ' If the key check returns False, the flags are left as they were. Only a valid key
            ' with the module missing disables escalations.
            If oApplicationLicense.CheckLicenseKey("") = True Then
                If oApplicationLicense.CheckModule(VersaModuleType.SystemEscalations) = False Then
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "License Check - System Escalations Disabled")
                    blnCallEscalation = False
                    blnCallActionEscalation = False
                Else
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "License Check - System Escalations Enabled Subject To Global Settings")
                End If
            End If
            oApplicationLicense = Nothing
        Catch ex As Exception
            ' A license failure is only logged; the pass goes on using whatever the escalation
            ' flags already hold.
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Failed To Check Application License: " & ex.Source & " " & ex.Message)
        End Try
        ' *******************************************************************************
        ' Check For Currently Active Call Escalation Notifications
        ' *******************************************************************************
        If blnCallEscalation = True Then
            ' Each escalation check is gated by its own flag, so calls and tasks can be enabled
            ' independently.
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Calls for Escalation Alerts - Enabled")
            CheckCallForEscalation()
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Calls for Escalation Alerts - Disabled")
        End If

        ' *******************************************************************************
        ' Check For Currently Active Task Escalation Notifications
        ' *******************************************************************************
        If blnCallActionEscalation = True Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Tasks for Escalation Alerts - Enabled")
            CheckTasksForEscalation()
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Tasks for Escalation Alerts - Disabled")
        End If

        ' *******************************************************************************
        ' Look for upcoming or past estimated solution or due dates
        ' *******************************************************************************
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Calls for Due Date / Est Sol Date Alerts")
        ' The due-date, audit and approval checks below run on every pass, whatever the license or
        ' escalation flags say.
        CheckCalls()

        ' *******************************************************************************
        ' Check The Audit Logs
        ' *******************************************************************************
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Call Audit Log")
        CheckCallAudit()
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Problem Audit Log")
        CheckProblemAudit()
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Change Request Audit Log")
        CheckChangeRequestAudit()
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Task Audit Log")
        CheckTaskAudit()

        ' *******************************************************************************
        ' Check for Change Request Approvals
        ' *******************************************************************************
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Change Request Approvals")
        CheckChangeRequestApprovals()

        ' *******************************************************************************
        ' Perform Stats Processing 
        ' *******************************************************************************

        UpdateDTStamp(2)

        ' Process statistics are written only when extended logging is on.
        If blnExtendedLogging = True Then
            ShowProcessStats(Me.ServiceName)
        End If

    End Sub
    ''' <summary>
    ''' For each system queue, reads the queue's escalation templates and escalation levels. For
    ''' each valid level it selects open calls whose due date is closer than the level's alert time
    ''' and that have not yet been flagged for that level. For each such call it fills in the
    ''' templates, flags the level and logs a pending audit entry.
    ''' </summary>
    Public Sub CheckCallForEscalation()
        Dim oQueueData As New DataSet
        Dim oEscalationsData As New DataSet
        Dim oCallData As New DataSet
        Dim intQueueCount As Integer = 0
        Dim intCallCounter As Integer = 0
        Dim intEscalationCounter As Integer = 0
        Dim intEscalationLevel As Integer = 0
        Dim intCallCount As Integer = 0
        Dim intQueueCounter As Integer = 0
        Dim intCallID As Integer = 0
        Dim intAlertTime As Integer = 0
        Dim intAlertStatus As Integer = 0
        Dim intQueueID As Integer = 0
        Dim strRecipients As String = String.Empty

        Dim strPrimaryAddress As String = String.Empty
        Dim strSecondaryAddress As String = String.Empty
        Dim strEscalationSubject As String = String.Empty
        Dim strEscalationMessage As String = String.Empty
        Dim strAuditNotes As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strMessage As String = String.Empty

        Dim intEventType As Integer = 0
        Dim blnValidAlert As Boolean = False

        Dim oCallDetails As New CallDetails
        Dim oMailUtil As New MailUtil
        Dim oActionDetails As New ActionDetails

        oCallDetails.ConnectionString = strConnect
        oMailUtil.ConnectionString = strConnect
        oActionDetails.ConnectionString = strConnect

        ' *******************************************************************************
        ' Grab system Queues 
        ' *******************************************************************************
        oQueueData = GetSystemQueues()
        ' With no queues, the loop below does not run and nothing is escalated.
        intQueueCount = oQueueData.Tables(0).Rows.Count
        '*******************************************************************************
        ' Parse through the Call Queues assigned to this application instance
        '*******************************************************************************
        For intQueueCounter = 0 To intQueueCount - 1
            ' A null address becomes an empty string, so each queue starts from clean values
            ' instead of the previous queue's.
            intQueueID = oQueueData.Tables(0).Rows(intQueueCounter).Item("QueueID")
            If IsDBNull(oQueueData.Tables(0).Rows(intQueueCounter).Item("PrimaryAddress")) = False Then
                strPrimaryAddress = oQueueData.Tables(0).Rows(intQueueCounter).Item("PrimaryAddress")
            Else
                strPrimaryAddress = ""
            End If
            If IsDBNull(oQueueData.Tables(0).Rows(intQueueCounter).Item("SecondaryAddress")) = False Then
                strSecondaryAddress = oQueueData.Tables(0).Rows(intQueueCounter).Item("SecondaryAddress")
            Else
                strSecondaryAddress = ""
            End If
            ' Errors are caught per queue: a failure logs the message, abandons the rest of that
            ' queue's levels and calls, and moves on to the next queue.
            Try
                '*******************************************************************************
                ' Retrieve the escalation notes from the Queue
                '*******************************************************************************
                Dim oQueue As New QueueDetails
                oQueue.ConnectionString = strConnect
                oQueue.QueueID = intQueueID
                ' The escalation subject and message templates come from the queue. All levels of
                ' the queue share them and tell the levels apart only through the
                ' [ESCALATIONLEVEL] token.
                oQueue.GetQueueDetails()
                strEscalationSubject = oQueue.ESubject
                strEscalationMessage = oQueue.EMessage
                oQueue = Nothing

                oEscalationsData.Clear()
                ' The returned DataSet replaces the previous one, so only this queue's escalations
                ' are iterated.
                oEscalationsData = GetQueueEscalations(intQueueID)     ' Grab the list of escalations for the Queue
                '*******************************************************************************
                ' Parse through the list of escalations for the Queue looking for active escalations
                '*******************************************************************************
                For intEscalationCounter = 0 To oEscalationsData.Tables("QueueEscalations").Rows.Count - 1
                    ' A level is used only if it has a level number from 1 to 10, a non-null alert
                    ' time and a non-blank recipient list. Any failing test marks the row invalid,
                    ' and the row is skipped without error.
                    blnValidAlert = True
                    If IsDBNull(oEscalationsData.Tables("QueueEscalations").Rows(intEscalationCounter).Item("EscalationLevel")) = False Then
                        intEscalationLevel = oEscalationsData.Tables("QueueEscalations").Rows(intEscalationCounter).Item("EscalationLevel")
                        ' For example, a level of 0 or 11 is rejected, while level 3 passes this
                        ' test and later selects the column Trigger3.
                        If intEscalationLevel < 1 Or intEscalationLevel > 10 Then
                            blnValidAlert = False
                        End If
                    Else
                        blnValidAlert = False
                    End If
                    ' A null alert time leaves intAlertTime at its previous value, but the row is
                    ' already invalid, so that stale value is never used in a query.
                    If IsDBNull(oEscalationsData.Tables("QueueEscalations").Rows(intEscalationCounter).Item("AlertTime")) = False Then
                        intAlertTime = oEscalationsData.Tables("QueueEscalations").Rows(intEscalationCounter).Item("AlertTime")
                    Else
                        blnValidAlert = False
                    End If
                    If IsDBNull(oEscalationsData.Tables("QueueEscalations").Rows(intEscalationCounter).Item("Recipients")) = False Then
                        strRecipients = oEscalationsData.Tables("QueueEscalations").Rows(intEscalationCounter).Item("Recipients")
                        ' A recipient string of only spaces counts as empty.
                        If strRecipients.Trim = "" Then
                            blnValidAlert = False
                        End If
                    Else
                        blnValidAlert = False
                    End If

                    '*******************************************************************************
                    ' Check for active escalations 
                    '*******************************************************************************
                    If blnValidAlert = True Then
                        oCallData.Clear()
                        ' Selects calls in this queue and site with status 1, 2, 4 or 7 whose due
                        ' date, in minutes from now, is below AlertTime. With AlertTime 60, a call
                        ' due in 45 minutes (45 < 60) or overdue by 30 minutes (-30 < 60) is
                        ' selected, but one due in 90 minutes is not. The level's trigger column
                        ' must be 0 or null. The outer join lets calls with no escalation row
                        ' qualify, because their trigger column reads as null.
                        strSQL = "SELECT tbl_Calls.CallID, tbl_Calls.DueDate FROM tbl_Calls" & " " _
                                & "LEFT OUTER JOIN tbl_CallEscalations ON tbl_Calls.CallID = tbl_CallEscalations.CallID" & " " _
                                & "WHERE (tbl_Calls.QueueID = " & intQueueID.ToString & ")" & " " _
                                & "AND (tbl_Calls.SiteID = " & intSiteID.ToString & ")" & " " _
                                & "AND (tbl_Calls.CallStatusID = 1 OR tbl_Calls.CallStatusID = 2 Or tbl_Calls.CallStatusID = 4 Or tbl_Calls.CallStatusID = 7)" & " " _
                                & "AND (DATEDIFF([Minute], '" & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & "', tbl_Calls.DueDate) < " & intAlertTime.ToString & ")" & " " _
                                & "AND (tbl_CallEscalations.Trigger" & intEscalationLevel.ToString & " = 0 OR tbl_CallEscalations.Trigger" & intEscalationLevel.ToString & " IS NULL)"

                        ' The query result's first table is renamed "Calls" so rows can be read by
                        ' name.
                        Dim db As New SqlDatabase(strConnect)
                        oCallData = db.ExecuteDataSet(CommandType.Text, strSQL)
                        oCallData.Tables(0).TableName = "Calls"
                        intCallCount = oCallData.Tables("Calls").Rows.Count

                        For intCallCounter = 0 To intCallCount - 1
                            ' Each selected call is loaded into oCallDetails before its
                            ' notification text is built.
                            intCallID = oCallData.Tables("Calls").Rows(intCallCounter).Item("CallID")
                            oCallDetails.CallID = intCallID
                            oCallDetails.GetCallDetails()

                            strSubject = ""
                            strMessage = ""
                            ' If the mail utility cannot load the call, subject and message stay
                            ' empty, but the call is still flagged and an audit entry is still
                            ' written.
                            If oMailUtil.GetCallDetails(intCallID) = True Then
                                strSubject = oMailUtil.ParseMailText(strEscalationSubject, intRegionID)
                                strMessage = oMailUtil.ParseMailText(strEscalationMessage, intRegionID)
                            End If
                            ' The level token is replaced case-insensitively, starting at
                            ' character 1, with count -1 meaning every occurrence. Level 2 turns
                            ' "[EscalationLevel]" into "2".
                            strSubject = Replace(strSubject, "[ESCALATIONLEVEL]", intEscalationLevel.ToString, 1, -1, CompareMethod.Text)
                            strMessage = Replace(strMessage, "[ESCALATIONLEVEL]", intEscalationLevel.ToString, 1, -1, CompareMethod.Text)

                            ' The flag is set before the audit entry is written. If the audit
                            ' write then throws, the call stays flagged and this level is not
                            ' raised again for it.
                            UpdateCallEscalationStatus(intCallID, intEscalationLevel)                        ' Mark the Escalation as having been sent

                            intEventType = EventType.CallEscalation
                            ' The audit note begins with the configurable system label and ends
                            ' with the level number, for example "... escalation notification -
                            ' level 3".
                            strAuditNotes = oGlobalSettings.SysLabels("SysLabel1") & " escalation notification - level " & intEscalationLevel.ToString
                            intAlertStatus = AlertStatusType.Pending
                            ' The entry is stored as Pending with the level's recipients, subject
                            ' and message.
                            oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intEventType, intAlertStatus, strAuditNotes, "", strRecipients, "", "", strSubject, strMessage, "", 0, 0, 1, 1)
                        Next
                        db = Nothing
                    End If
                Next
            Catch ex As Exception
                ' The error text includes the exception source and message; the queue loop then
                ' continues with the next queue.
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error Determining Calls Requiring Escalation Notification: " & ex.Source & " - " & ex.Message)
            End Try
        Next
        oCallData = Nothing
        oEscalationsData = Nothing
        oQueueData = Nothing
    End Sub
    ''' <summary>
    ''' Checks escalation levels 1 to 5 in turn. For each level it selects tasks whose trigger time
    ''' for that level has passed and whose status flag for that level is not yet set. It finds each
    ''' task's queue through the parent call, problem or change request, and builds the text from
    ''' that queue's templates. It then flags the level and writes a pending task audit entry.
    ''' </summary>
    Public Sub CheckTasksForEscalation()
        Dim oTaskData As New DataSet
        Dim intQueueID As Integer = 0
        Dim intTaskCount As Integer = 0
        Dim intTaskCounter As Integer = 0
        Dim intEscalationCounter As Integer = 0
        Dim intCounter As Integer = 0
        Dim intTaskID As Integer = 0
        Dim intRecordType As Integer = 0
        Dim intRecordID As Integer = 0

        Dim strPrimaryAddress As String = String.Empty
        Dim strSecondaryAddress As String = String.Empty
        Dim strEscalationSubject As String = String.Empty
        Dim strEscalationMessage As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strMessage As String = String.Empty
        Dim strAuditNotes As String = String.Empty
        Dim intAuditEvent As Integer = 0
        Dim intAlertStatus As Integer = 0
        Dim strRecipients As String = String.Empty

        Dim blnValidAlert As Boolean = False

        Dim oTaskDetails As New TaskDetails
        Dim oMailUtil As New MailUtil

        oTaskDetails.ConnectionString = strConnect
        oMailUtil.ConnectionString = strConnect

        Try
            ' The level number picks the column set for this round: level 4 reads Recipients4,
            ' Trigger4 and TriggerStatus4.
            For intCounter = 1 To 5
                oTaskData.Clear()
                ' Selects tasks in this site with action status 2 to 6 whose trigger time is at or
                ' before now. A trigger 10 minutes ago gives DATEDIFF -10 <= 0 and is selected;
                ' one 5 minutes ahead gives 5 and is not. Because the WHERE clause tests
                ' tbl_Actions.SiteID, escalation rows with no matching action give a null SiteID
                ' and drop out.
                strSQL = "SELECT tbl_ActionEscalations.TaskID, tbl_ActionEscalations.Recipients" & intCounter.ToString & ", tbl_Actions.RecordID, tbl_Actions.RecordTypeID, tbl_Actions.ActionStatusID" & " " _
                        & "FROM tbl_ActionEscalations" & " " _
                        & "LEFT OUTER JOIN tbl_Actions ON tbl_ActionEscalations.TaskID = tbl_Actions.TaskID" & " " _
                        & "WHERE (tbl_Actions.SiteID = " & intSiteID.ToString & ")" & " " _
                        & "AND (tbl_Actions.ActionStatusID IN (2, 3, 4, 5, 6))" & " " _
                        & "AND (DATEDIFF([Minute], '" & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & "', tbl_ActionEscalations.Trigger" & intCounter.ToString & ") <= 0)" & " " _
                        & "AND (tbl_ActionEscalations.TriggerStatus" & intCounter.ToString & " = 0 OR tbl_ActionEscalations.TriggerStatus" & intCounter.ToString & " IS NULL) "

                ' A new database object is created for each level's query; the rows are then read
                ' from the table renamed "Tasks".
                Dim db As New SqlDatabase(strConnect)
                oTaskData = db.ExecuteDataSet(CommandType.Text, strSQL)
                oTaskData.Tables(0).TableName = "Tasks"
                intTaskCount = oTaskData.Tables("Tasks").Rows.Count
                ' A level with no due tasks moves straight on to the next level.
                If intTaskCount > 0 Then
                    For intTaskCounter = 0 To intTaskCount - 1
                        intTaskID = oTaskData.Tables("Tasks").Rows(intTaskCounter).Item("TaskID")
                        intRecordID = oTaskData.Tables("Tasks").Rows(intTaskCounter).Item("RecordID")
                        intRecordType = oTaskData.Tables("Tasks").Rows(intTaskCounter).Item("RecordTypeID")

                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Processing Tasks: " & intTaskID.ToString & " Escalation Level: " & intCounter.ToString)
                        ' A null recipient list becomes an empty string, and the task is still
                        ' processed and audited with no recipients.
                        If IsDBNull(oTaskData.Tables("Tasks").Rows(intTaskCounter).Item("Recipients" & intCounter.ToString)) = False Then
                            strRecipients = oTaskData.Tables("Tasks").Rows(intTaskCounter).Item("Recipients" & intCounter.ToString)
                        Else
                            strRecipients = ""
                        End If
                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Recipients: " & strRecipients)

                        ' The shared task object is cleared before loading, so fields from the
                        ' previous task cannot leak into this one.
                        oTaskDetails.Clear()
                        oTaskDetails.TaskID = intTaskID
                        oTaskDetails.GetTaskDetails()
                        oTaskDetails.GetTaskEscalations()

                        ' The queue ID resets to 0 for each task. It stays 0 when the parent
                        ' record type is not a call, problem or change request, or when the parent
                        ' cannot be loaded.
                        intQueueID = 0
                        ' The task's parent record decides which detail class supplies the queue
                        ' ID.
                        Select Case oTaskDetails.RecordTypeID
                            Case Is = RecordType.Call
                                ' Get Call Details
                                Dim oCall As New CallDetails
                                oCall.ConnectionString = strConnect
                                oCall.CallID = oTaskDetails.RecordID
                                If oCall.GetCallDetails = True Then
                                    intQueueID = oCall.QueueID
                                End If
                                oCall = Nothing
                            Case Is = RecordType.Problem
                                ' Get Problem Details
                                Dim oProblem As New ProblemDetails
                                oProblem.ConnectionString = strConnect
                                oProblem.ProblemID = oTaskDetails.RecordID
                                If oProblem.GetProblemDetails = True Then
                                    intQueueID = oProblem.QueueID
                                End If
                                oProblem = Nothing
                            Case Is = RecordType.ChangeRequest
                                ' Get Change Request Details
                                Dim oChangeRequest As New ChangeRequestDetails
                                oChangeRequest.ConnectionString = strConnect
                                oChangeRequest.ChangeRequestID = oTaskDetails.RecordID
                                If oChangeRequest.GetChangeRequestDetails = True Then
                                    intQueueID = oChangeRequest.QueueID
                                End If
                                oChangeRequest = Nothing
                        End Select

                        ' Addresses and templates are reset per task, so a task without a queue
                        ' gets empty templates rather than the previous task's.
                        strPrimaryAddress = ""
                        strSecondaryAddress = ""
                        strEscalationSubject = ""
                        strEscalationMessage = ""
                        ' *******************************************************************************
                        ' Retrieve the escalation notes from the Queue
                        ' *******************************************************************************
                        If intQueueID > 0 Then
                            Dim oQueue As New QueueDetails
                            oQueue.ConnectionString = strConnect
                            oQueue.QueueID = intQueueID
                            If oQueue.GetQueueDetails = True Then
                                strPrimaryAddress = oQueue.PrimaryAddress
                                strSecondaryAddress = oQueue.SecondaryAddress
                                strEscalationSubject = oQueue.AENSubject
                                strEscalationMessage = oQueue.AENMessage
                            End If
                            oQueue = Nothing
                        End If

                        strSubject = ""
                        strMessage = ""
                        ' Task and level fields are filled in first. The result is then parsed
                        ' again below with the parent record's fields.
                        strSubject = oMailUtil.ParseActionMailText(oTaskDetails, strEscalationSubject, intRegionID, intCounter)
                        strMessage = oMailUtil.ParseActionMailText(oTaskDetails, strEscalationMessage, intRegionID, intCounter)

                        ' The second parse runs only if the mail utility can load the parent
                        ' record; otherwise the task-level text is kept as it is.
                        Select Case oTaskDetails.RecordTypeID
                            Case Is = RecordType.Call
                                If oMailUtil.GetCallDetails(oTaskDetails.RecordID) = True Then
                                    strSubject = oMailUtil.ParseMailText(strSubject, intRegionID)
                                    strMessage = oMailUtil.ParseMailText(strMessage, intRegionID)
                                End If
                                ' For calls with surveys enabled, a checksummed survey link is
                                ' applied to the message using the task's RecordID. Errors here
                                ' are logged and caught locally, so the escalation still
                                ' completes.
                                Try
                                    If oGlobalSettings.VersaSurveys = True Then
                                        strMessage = oMailUtil.ApplySurveyCheckSum(strMessage, oGlobalSettings.VersaSurveyURL, intRecordID)
                                    End If
                                Catch ex As Exception
                                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & "Error Parsing Survey URL: " & ex.Source & " - " & ex.Message)
                                End Try
                            Case Is = RecordType.Problem
                                If oMailUtil.GetProblemDetails(oTaskDetails.RecordID) = True Then
                                    strSubject = oMailUtil.ParseMailText(strSubject, intRegionID)
                                    strMessage = oMailUtil.ParseMailText(strMessage, intRegionID)
                                End If
                            Case Is = RecordType.ChangeRequest
                                If oMailUtil.GetChangeRequestDetails(oTaskDetails.RecordID) = True Then
                                    strSubject = oMailUtil.ParseMailText(strSubject, intRegionID)
                                    strMessage = oMailUtil.ParseMailText(strMessage, intRegionID)
                                End If
                        End Select

                        ' As with calls, the level is flagged before the audit write, so an audit
                        ' failure does not cause the same level to be sent again.
                        UpdateTaskEscalationStatus(intTaskID, intCounter)                        ' Mark the Escalation as having been sent

                        intAuditEvent = AuditEvents.TaskEscalation
                        strAuditNotes = "Action escalation notification - level " & intCounter.ToString
                        intAlertStatus = AlertStatusType.Pending
                        Dim oAudit As New TaskActionDetails
                        oAudit.ConnectionString = strConnect
                        ' The task audit entry records task, parent record ID and type, and site,
                        ' with status Pending and the level's recipients, subject and message.
                        oAudit.Update_AuditLog(intTaskID, intRecordID, intRecordType, intSiteID, intAuditEvent, intAlertStatus, strAuditNotes, "", strRecipients, "", "", strSubject, strMessage, "", 0, 0, 1, 1)
                        oAudit = Nothing
                    Next
                End If
                db = Nothing
            Next
        Catch ex As Exception
            ' A single handler covers every level, so one exception ends the whole task pass; the
            ' remaining tasks and levels wait for the next pass.
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error Determining Task Escalation Notifications: " & ex.Source & " - " & ex.Message)
        End Try

        oTaskDetails = Nothing
        oMailUtil = Nothing
        ' The last query's DataSet is disposed after all levels are done.
        oTaskData.Dispose()
        oTaskData = Nothing

    End Sub
End Class
