#Region "Comments and Change History"

' File Name: obnoTia.vb
' Project: obnoTia Service
' Type: Windows Service

#End Region

#Region "Imports Statements"

Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

#End Region

Partial Public Class obnoTia
    Inherits System.ServiceProcess.ServiceBase

#Region "Module Level Constants"

#End Region

#Region "Module Level Variables"

#End Region

#Region "Sub Check Calls"

    ''' <summary>
    ''' Runs two passes over the same queue list, first for due dates and then for estimated
    ''' solution dates. Each pass selects a queue's open calls that fall inside that queue's alert
    ''' window and have no notification mark yet. For each such call it calls UpdateCallFlag and
    ''' writes an audit entry. The mail subject and body are filled from the queue's templates.
    ''' </summary>
    Public Sub CheckCalls()

        Dim oQueues As New DataSet
        Dim oCalls As New DataSet
        Dim oActionDetails As ActionDetails

        Dim intQueueIndex As Integer = 0
        Dim intCallIndex As Integer = 0
        Dim intQueueCount As Integer = 0
        Dim intCallCount As Integer = 0
        Dim intCallID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intActionID As Integer = 0
        Dim intAlert As Integer = 0

        Dim strPrimaryAddress As String = String.Empty
        Dim strSecondaryAddress As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strMessageHTML As String = String.Empty
        Dim strMessageText As String = String.Empty
        Dim strAuditSubject As String = String.Empty

        ' These three helpers are created once and reused for every call in both passes, so each
        ' must be given the shared connection string before the first query.
        Dim oCallDetails As New CallDetails
        Dim oMailUtil As New MailUtil
        oActionDetails = New ActionDetails
        Dim intUserID As Integer = 0
        Dim strActionDesc As String = String.Empty

        oCallDetails.ConnectionString = strConnect
        oMailUtil.ConnectionString = strConnect
        oActionDetails.ConnectionString = strConnect

        'Due Date Notification
        oQueues = GetSystemQueues()
        ' The queue list is read once here and reused by the second pass. If GetSystemQueues
        ' throws, the error is outside both Try blocks and leaves CheckCalls.
        intQueueCount = oQueues.Tables(0).Rows.Count

        For intQueueIndex = 0 To intQueueCount - 1

            ' The alert is reset for each queue, so a queue whose DDAlert is null uses a window of
            ' 0 rather than the previous queue's value.
            intAlert = 0
            intQueueID = oQueues.Tables(0).Rows(intQueueIndex).Item("QueueID")

            If IsDBNull(oQueues.Tables(0).Rows(intQueueIndex).Item("DDAlert")) = False Then
                intAlert = oQueues.Tables(0).Rows(intQueueIndex).Item("DDAlert")
            End If

            If IsDBNull(oQueues.Tables(0).Rows(intQueueIndex).Item("PrimaryAddress")) = False Then
                strPrimaryAddress = oQueues.Tables(0).Rows(intQueueIndex).Item("PrimaryAddress")
            Else
                strPrimaryAddress = ""
            End If

            If IsDBNull(oQueues.Tables(0).Rows(intQueueIndex).Item("SecondaryAddress")) = False Then
                strSecondaryAddress = oQueues.Tables(0).Rows(intQueueIndex).Item("SecondaryAddress")
            Else
                strSecondaryAddress = ""
            End If

            ' The Try wraps a single queue, so an error is logged and the loop moves on to the
            ' next queue. An error partway through the call loop also skips that queue's remaining
            ' calls.
            Try

                Dim oQueueDetails As New QueueDetails
                oQueueDetails.ConnectionString = strConnect
                oQueueDetails.QueueID = intQueueID
                ' The due date subject and message templates come from the queue record, not from
                ' the queue list row.
                oQueueDetails.GetQueueDetails()
                strSubject = oQueueDetails.DDSubject
                strMessageText = oQueueDetails.DDMessage
                oQueueDetails = Nothing

                oCalls.Clear()
                ' The current time is formatted from the service machine's clock and embedded as a
                ' literal, so the window is measured against that clock. With DDAlert 60, a call
                ' due 45 minutes from now gives DATEDIFF 45 < 60 and is selected. One due in 90
                ' minutes is not. Overdue calls give negative values and are always selected while
                ' unmarked. With a window of 0, only calls due in an earlier minute than now
                ' qualify.
                strSQL = "SELECT CallID, DueDate, DueDateNotification FROM tbl_Calls WHERE " _
               & "(QueueID = " & intQueueID.ToString() & ") AND (SiteID = " & intSiteID.ToString & ") AND " _
               & "(CallStatusID = 1 OR CallStatusID = 2 Or CallStatusID = 4 Or CallStatusID = 7) AND " _
               & "(DATEDIFF([Minute], '" & Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & "', DueDate) < " & intAlert.ToString & ") AND " _
               & "(DueDateNotification = 0 OR DueDateNotification IS NULL)"

                Dim db As New SqlDatabase(strConnect)
                oCalls = db.ExecuteDataSet(CommandType.Text, strSQL)

                ' The result table is renamed so the lookups below can use the name "Calls".
                oCalls.Tables(0).TableName = "Calls"
                intCallCount = oCalls.Tables("Calls").Rows.Count

                For intCallIndex = 0 To intCallCount - 1
                    intCallID = oCalls.Tables("Calls").Rows(intCallIndex).Item("CallID")
                    oCallDetails.CallID = intCallID
                    oCallDetails.GetCallDetails()
                    ' Both texts are cleared per call so a call whose mail details cannot be
                    ' loaded is audited with empty text instead of the previous call's.
                    strAuditSubject = ""
                    strMessageHTML = ""
                    ' Placeholders in the templates are only filled in when the mail helper loads
                    ' this call. Otherwise the audit entry carries no subject or body.
                    If oMailUtil.GetCallDetails(intCallID) = True Then
                        strAuditSubject = oMailUtil.ParseMailText(strSubject, intRegionID)
                        strMessageHTML = oMailUtil.ParseMailText(strMessageText, intRegionID)
                    End If
                    'Email Notification
                    UpdateCallFlag(intCallID, 1)
                    ' The due date pass records action 23 and the estimated solution pass records
                    ' 24, which tells the two kinds of entry apart in the audit log.
                    intActionID = 23
                    strActionDesc = oGlobalSettings.SysLabels("SysLabel1") & " due date notification"

                    ' The audit entry is written as user 1.
                    intUserID = 1
                    ' Subject and HTML body go into the audit entry alongside the system label
                    ' description. The remaining slots are filled with fixed empty strings and
                    ' numbers.
                    oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intUserID, strActionDesc, String.Empty, String.Empty, String.Empty, String.Empty, strAuditSubject, strMessageHTML, String.Empty, 0, 0, 1, 1)

                Next

                db = Nothing

            Catch oException As Exception

                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error Determining Calls Requiring Due Date Alert: " & oException.Source & " - " & oException.Message)

            End Try

        Next

        'Estimated Solution Date Notification
        For intQueueIndex = 0 To intQueueCount - 1

            ' This pass repeats the due date logic, but uses ESDAlert, the ESD templates,
            ' EstSolDate and its own notification column.
            intAlert = 0
            intQueueID = oQueues.Tables(0).Rows(intQueueIndex).Item("QueueID")

            If IsDBNull(oQueues.Tables(0).Rows(intQueueIndex).Item("ESDAlert")) = False Then
                intAlert = oQueues.Tables(0).Rows(intQueueIndex).Item("ESDAlert")
            End If

            If IsDBNull(oQueues.Tables(0).Rows(intQueueIndex).Item("PrimaryAddress")) = False Then
                strPrimaryAddress = oQueues.Tables(0).Rows(intQueueIndex).Item("PrimaryAddress")
            Else
                strPrimaryAddress = ""
            End If

            If IsDBNull(oQueues.Tables(0).Rows(intQueueIndex).Item("SecondaryAddress")) = False Then
                strSecondaryAddress = oQueues.Tables(0).Rows(intQueueIndex).Item("SecondaryAddress")
            Else
                strSecondaryAddress = ""
            End If

            Try

                ' Queue details are fetched again here, because the first pass released its
                ' instance after reading the due date templates.
                Dim oQueueDetails As New QueueDetails
                oQueueDetails.ConnectionString = strConnect
                oQueueDetails.QueueID = intQueueID
                oQueueDetails.GetQueueDetails()
                strSubject = oQueueDetails.ESDSubject
                strMessageText = oQueueDetails.ESDMessage
                oQueueDetails = Nothing

                oCalls.Clear()
                ' The window test matches the first pass, but is measured against EstSolDate. For
                ' example, ESDAlert 30 selects a call whose estimated solution date is 20 minutes
                ' away.
                strSQL = "SELECT CallID, EstSolDate, EstSolDateNotification FROM tbl_Calls WHERE " _
               & "(QueueID = " & intQueueID.ToString() & ") AND (SiteID = " & intSiteID.ToString & ") AND " _
               & "(CallStatusID = 1 OR CallStatusID = 2 Or CallStatusID = 4 Or CallStatusID = 7) AND " _
               & "(DATEDIFF([Minute], '" & Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & "', EstSolDate) < " & intAlert.ToString & ") AND " _
               & "(EstSolDateNotification = 0 OR EstSolDateNotification IS NULL)"

                Dim db As New SqlDatabase(strConnect)
                oCalls = db.ExecuteDataSet(CommandType.Text, strSQL)

                oCalls.Tables(0).TableName = "Calls"
                intCallCount = oCalls.Tables("Calls").Rows.Count

                For intCallIndex = 0 To intCallCount - 1
                    intCallID = oCalls.Tables("Calls").Rows(intCallIndex).Item("CallID")
                    oCallDetails.CallID = intCallID
                    oCallDetails.GetCallDetails()

                    strAuditSubject = ""
                    strMessageHTML = ""

                    If oMailUtil.GetCallDetails(intCallID) = True Then
                        strAuditSubject = oMailUtil.ParseMailText(strSubject, intRegionID)
                        strMessageHTML = oMailUtil.ParseMailText(strMessageText, intRegionID)
                    End If

                    'Email Notification
                    UpdateCallFlag(intCallID, 2)
                    intActionID = 24
                    strActionDesc = oGlobalSettings.SysLabels("SysLabel1") & " estimated solution date notification"

                    intUserID = 1
                    oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intUserID, strActionDesc, String.Empty, String.Empty, String.Empty, String.Empty, strAuditSubject, strMessageHTML, String.Empty, 0, 0, 1, 1)

                Next

                db = Nothing

            Catch oException As Exception

                ' Errors in this pass are logged with their own message, so the log shows which
                ' pass failed for the queue.
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error Determining Calls Requiring Estimated Solution Date Alert: " & oException.Source & " - " & oException.Message)

            End Try

        Next

        ' Both datasets are released only after the second pass, because the queue list is shared
        ' by both loops.
        oCalls = Nothing
        oQueues = Nothing

    End Sub

#End Region

End Class
