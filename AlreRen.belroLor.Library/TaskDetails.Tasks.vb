Imports System.Data.SqlClient

''' <summary>
''' TaskDetails: escalations (tbl_ActionEscalations, one row per task with Trigger1-5, Recipients1-5
''' and TriggerStatus1-5, read by obnoTia), workflow links, the task's attachments entry and the
''' audit entries of a change.
''' </summary>
Partial Public Class TaskDetails

    ' Audit events of tbl_ActionAudit written here: 55 is the status change BelroLorScheduler also
    ' writes; 54 records other changes of the task's values; 56 holds the task's own attachments.
    Private Const AuditTaskChanged As Integer = 54
    Private Const AuditTaskStatusChanged As Integer = 55
    Private Const AuditTaskAttachments As Integer = 56

    ''' <summary>
    ''' Empties every value (the connection string stays).
    ''' </summary>
    Public Sub Clear()
        RecordStore.ClearRecord(Me)
    End Sub

    ''' <summary>
    ''' Loads Trigger1-5 and Recipients1-5 of the task. False when it has no escalations.
    ''' </summary>
    Public Function GetTaskEscalations() As Boolean
        Return RecordStore.LoadRecord(Me, ConnectionString, "tbl_ActionEscalations", "TaskID", TaskID, "")
    End Function

    ''' <summary>
    ''' Writes Trigger1-5 and Recipients1-5 of the task and sets all five back to not triggered.
    ''' </summary>
    Public Sub SetTaskEscalations()
        RecordStore.SaveRecord(Me, ConnectionString, "tbl_ActionEscalations", "TaskID", TaskID, False, "")
        RecordStore.Execute(ConnectionString, "UPDATE tbl_ActionEscalations SET TriggerStatus1 = 0, TriggerStatus2 = 0, TriggerStatus3 = 0, TriggerStatus4 = 0, TriggerStatus5 = 0 WHERE TaskID = @TaskID",
                            New SqlParameter("@TaskID", TaskID))
    End Sub

    ''' <summary>
    ''' The ActionCount of the task's attachments entry in its audit trail, which is created when the
    ''' task has none yet.
    ''' </summary>
    Public Function IsActionAttachmentsLog(ByVal intTaskID As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer) As Integer
        Dim objActionCount As Object = RecordStore.Scalar(ConnectionString, "SELECT MIN(ActionCount) FROM tbl_ActionAudit WHERE TaskID = @TaskID AND ActionID = @ActionID",
                                                           New SqlParameter("@TaskID", intTaskID), New SqlParameter("@ActionID", AuditTaskAttachments))
        If objActionCount IsNot Nothing Then
            Return CInt(objActionCount)
        End If
        Dim oAudit As New TaskActionDetails
        oAudit.ConnectionString = ConnectionString
        Return oAudit.Update_AuditLog(intTaskID, intRecordID, intRecordTypeID, SiteID, AuditTaskAttachments, HDUserID, "Task attachments", "", "", "", "", "", "", "", 0, 0, 0, 0)
    End Function

    ''' <summary>
    ''' True when the task is linked into a workflow (as task, predecessor or successor).
    ''' </summary>
    Public Function IsInWorkflow(ByVal intTaskID As Integer) As Boolean
        Dim objCount As Object = RecordStore.Scalar(ConnectionString, "SELECT COUNT(*) FROM tbl_ActionWorkflows WHERE TaskID = @TaskID OR PredecessorID = @TaskID OR SuccessorID = @TaskID",
                                                     New SqlParameter("@TaskID", intTaskID))
        Return objCount IsNot Nothing AndAlso CInt(objCount) > 0
    End Function

    ''' <summary>
    ''' The mail address(es) a task's notifications go to: its assignee's.
    ''' </summary>
    Public Function GetAssignedToRecipients(ByVal oTask As TaskDetails) As String
        If oTask Is Nothing Then Return String.Empty
        Return oTask.AssignedToEmail
    End Function

    ''' <summary>
    ''' Appends an entry to the task's audit trail (see TaskActionDetails.Update_AuditLog).
    ''' </summary>
    Public Function Update_TaskAuditLog(ByVal intTaskID As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intSiteID As Integer, ByVal intActionID As Integer,
                                        ByVal intUserID As Integer, ByVal strDescription As String, ByVal strMailFrom As String, ByVal strMailTo As String, ByVal strMailCc As String,
                                        ByVal strMailBcc As String, ByVal strSubject As String, ByVal strMessage As String, ByVal strHeaders As String, ByVal intTimeWorked As Integer,
                                        ByVal intResUserID As Integer, ByVal intSendMail As Integer, ByVal intIsUnread As Integer) As Integer
        Dim oAudit As New TaskActionDetails
        oAudit.ConnectionString = ConnectionString
        Return oAudit.Update_AuditLog(intTaskID, intRecordID, intRecordTypeID, intSiteID, intActionID, intUserID, strDescription, strMailFrom, strMailTo, strMailCc, strMailBcc,
                                      strSubject, strMessage, strHeaders, intTimeWorked, intResUserID, intSendMail, intIsUnread)
    End Function

    ''' <summary>
    ''' Writes the audit entries for the changes from oOld to oNew: a status change entry (mailed to
    ''' the task's watchers by obnoTia) and one entry listing the other changed values.
    ''' </summary>
    Public Sub GenerateAuditLogs(ByVal oOld As TaskDetails, ByVal oNew As TaskDetails, ByVal oGlobalSettings As GlobalSettings, Optional ByVal strGeoLocation As String = "", Optional ByVal strComments As String = "")
        Dim oAudit As New TaskActionDetails
        Dim strChanges As String
        oAudit.ConnectionString = ConnectionString

        If oOld.ActionStatusID <> oNew.ActionStatusID Then
            Dim strOldStatus As String = RecordStore.LookupText(ConnectionString, "tbl_ActionStatus", "ActionStatus", "ActionStatusID", oOld.ActionStatusID)
            Dim strNewStatus As String = RecordStore.LookupText(ConnectionString, "tbl_ActionStatus", "ActionStatus", "ActionStatusID", oNew.ActionStatusID)
            oAudit.Update_AuditLog(oNew.TaskID, oNew.RecordID, oNew.RecordTypeID, oNew.SiteID, AuditTaskStatusChanged, oNew.HDUserID,
                                   CStr(oGlobalSettings.SysLabels("SysLabel32")) & " Status changed from " & strOldStatus & " to " & strNewStatus, "", "", "", "", "", strComments, "", 0, 0, 1, 1, strGeoLocation)
        End If

        strChanges = AuditTrail.DescribeChanges(oOld, oNew, "ActionStatusID", "ActionStatus", "HDUserID", "SiteID")
        If strChanges <> "" Then
            oAudit.Update_AuditLog(oNew.TaskID, oNew.RecordID, oNew.RecordTypeID, oNew.SiteID, AuditTaskChanged, oNew.HDUserID, strChanges, "", "", "", "", "", strComments, "", 0, 0, 0, 1, strGeoLocation)
        End If
    End Sub

End Class
