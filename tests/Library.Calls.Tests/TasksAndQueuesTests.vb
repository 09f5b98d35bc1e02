' Tasks (created, escalated, completed), queues with their priorities, escalations and alerts, and call schedules.
<Collection("CallsDatabase")>
Public Class TasksAndQueuesTests
    Private ReadOnly db As CallsDatabase

    Public Sub New(db As CallsDatabase)
        Me.db = db
    End Sub

    ''' <summary>
    ''' Builds and saves a task under a new ID from SystemTools, attached to record 5150 of type 1;
    ''' status ID 3 is expected to read back as Open.
    ''' </summary>
    Private Function NewTask(strTitle As String) As TaskDetails
        Dim oSystemTools As New SystemTools With {.ConnectionString = db.ConnectionString}
        Dim oTask As New TaskDetails With {.ConnectionString = db.ConnectionString}
        oTask.TaskID = oSystemTools.Get_NewTask(False)
        oTask.RecordID = 5150
        oTask.RecordTypeID = 1
        oTask.ActionTitle = strTitle
        oTask.ActionDescription = "Replace the toner."
        oTask.ActionStatusID = 3
        oTask.AssignedToEmail = "tech@example.com"
        oTask.DateEntered = New Date(2026, 6, 1, 9, 0, 0)
        oTask.DueDate = New Date(2026, 6, 1, 17, 0, 0)
        oTask.HDUserID = 1
        Assert.True(oTask.SetTaskDetails())
        Return oTask
    End Function

    <Fact>
    Public Sub Task_CreatedThenCompletedWithAStatusAuditRow()
        Dim oCreated = NewTask("Toner")

        Dim oBefore As New TaskDetails With {.ConnectionString = db.ConnectionString, .TaskID = oCreated.TaskID}
        Assert.True(oBefore.GetTaskDetails())
        Assert.Equal("Toner", oBefore.ActionTitle)
        Assert.Equal("Open", oBefore.ActionStatus)
        ' AssignedToEmail is the only recipient set here, so the recipient list is that single
        ' address.
        Assert.Equal("tech@example.com", oBefore.GetAssignedToRecipients(oBefore))

        Dim oAfter As New TaskDetails With {.ConnectionString = db.ConnectionString, .TaskID = oCreated.TaskID}
        ' oBefore keeps the stored state while this copy is completed and given a resolution; then
        ' both copies go to GenerateAuditLogs.
        oAfter.GetTaskDetails()
        oAfter.ActionStatusID = ActionStatususes.Completed
        oAfter.Resolution = "Toner replaced."
        Assert.True(oAfter.SetTaskDetails())
        Dim oGlobalSettings As New GlobalSettings With {.ConnectionString = db.ConnectionString}
        oGlobalSettings.LoadGlobalSettings()
        oAfter.GenerateAuditLogs(oBefore, oAfter, oGlobalSettings)

        Dim oDone As New TaskDetails With {.ConnectionString = db.ConnectionString, .TaskID = oCreated.TaskID}
        Assert.True(oDone.GetTaskDetails())
        Assert.Equal("Completed", oDone.ActionStatus)
        Assert.Equal("Toner replaced.", oDone.Resolution)
        ' In ActionCount order, the status change is written before the resolution change.
        Dim oRows = db.Table("SELECT ActionID, Description, SendMail FROM tbl_ActionAudit WHERE TaskID = @id ORDER BY ActionCount", New SqlParameter("@id", oCreated.TaskID))
        Assert.Equal(2, oRows.Rows.Count)
        Assert.Equal(55, CInt(oRows.Rows(0)("ActionID")))
        ' Task audits name the statuses (Open to Completed), whereas the problem audit gives their
        ' IDs.
        Assert.EndsWith("Status changed from Open to Completed", CStr(oRows.Rows(0)("Description")))
        ' The SendMail flag is checked only on the status row.
        Assert.True(CBool(oRows.Rows(0)("SendMail")))
        ' There are two spaces after "from" because the old resolution was empty, so nothing
        ' stands between "from" and "to".
        Assert.Contains("Resolution changed from  to Toner replaced.", CStr(oRows.Rows(1)("Description")))
    End Sub

    <Fact>
    Public Sub Task_EscalationsAreStoredForTheMailerAndReadBack()
        Dim oTask = NewTask("Escalated")
        ' Two escalation levels are set; the third is left empty and reads back as Date.MinValue.
        oTask.Trigger1 = New Date(2026, 6, 1, 13, 0, 0)
        oTask.Recipients1 = "lead@example.com"
        oTask.Trigger2 = New Date(2026, 6, 1, 16, 0, 0)
        oTask.Recipients2 = "manager@example.com"
        oTask.SetTaskEscalations()

        Dim oLoaded As New TaskDetails With {.ConnectionString = db.ConnectionString, .TaskID = oTask.TaskID}
        Assert.True(oLoaded.GetTaskEscalations())
        Assert.Equal(New Date(2026, 6, 1, 16, 0, 0), oLoaded.Trigger2)
        Assert.Equal("lead@example.com", oLoaded.Recipients1)
        Assert.Equal(Date.MinValue, oLoaded.Trigger3)
        ' A newly stored escalation has TriggerStatus1 at 0.
        Assert.Equal(0, CInt(db.Scalar("SELECT TriggerStatus1 FROM tbl_ActionEscalations WHERE TaskID = @id", New SqlParameter("@id", oTask.TaskID))))
    End Sub

    <Fact>
    Public Sub Task_AttachmentsEntryIsMadeOnceAndFoundAgain()
        Dim oTask = NewTask("Attachments")
        ' The first call creates the attachments entry and returns its ID; the second call, with
        ' the same arguments, finds and returns that same ID instead of adding another.
        Dim intFirst = oTask.IsActionAttachmentsLog(oTask.TaskID, oTask.RecordID, 1)
        Dim intAgain = oTask.IsActionAttachmentsLog(oTask.TaskID, oTask.RecordID, 1)
        Assert.True(intFirst > 0)
        Assert.Equal(intFirst, intAgain)
        ' A task made directly through TaskDetails is not reported as part of a workflow.
        Assert.False(oTask.IsInWorkflow(oTask.TaskID))
    End Sub

    <Fact>
    Public Sub Queue_SavedWithPrioritiesEscalationsAndAlertsIsReadBack()
        Dim oQueue As New QueueDetails With {.ConnectionString = db.ConnectionString}
        oQueue.QueueName = "Facilities"
        oQueue.QueueStatus = True
        oQueue.PrimaryAddress = "facilities@example.com"
        oQueue.OpenSubject = "We have your request"
        oQueue.OpenMessage = "Thank you."
        oQueue.OpenConfirmationOnAutoLog = True
        ' Priority and alert settings are indexed properties by level; only the level 2 priority
        ' and the level 1 escalation and alert are set.
        oQueue.PriorityNumMins(2) = 480
        oQueue.PriorityAbsolute(2) = True
        oQueue.EscalationAlertTime(1) = "60"
        oQueue.EscalationRecipients(1) = "lead@example.com"
        oQueue.VisualAlert(1) = 30
        oQueue.VisualAlertColour(1) = "#FF0000"
        oQueue.SetQueueDetails()
        ' Queue 1 already exists as Service Desk, so a newly saved queue must get a higher ID,
        ' which is written back into QueueID.
        Assert.True(oQueue.QueueID > 1)

        Dim oLoaded As New QueueDetails With {.ConnectionString = db.ConnectionString, .QueueID = oQueue.QueueID}
        Assert.True(oLoaded.GetQueueDetails())
        Assert.Equal("facilities@example.com", oLoaded.PrimaryAddress)
        Assert.Equal("We have your request", oLoaded.OpenSubject)
        Assert.True(oLoaded.OpenConfirmationOnAutoLog)
        ' The minutes go in as the number 480 and come back as the string "480"; the unset level 1
        ' comes back as an empty string, not Nothing.
        Assert.Equal("480", oLoaded.PriorityNumMins(2))
        Assert.True(oLoaded.PriorityAbsolute(2))
        Assert.Equal("", oLoaded.PriorityNumMins(1))
        Assert.Equal("lead@example.com", oLoaded.EscalationRecipients(1))
        Assert.Equal("30", oLoaded.VisualAlert(1))
        Assert.Equal("#FF0000", oLoaded.VisualAlertColour(1))

        Dim oConfirmation As New CloseConfirmation With {.ConnectionString = db.ConnectionString, .QueueID = oQueue.QueueID, .Subject = "Closed", .Message = "Your request is done."}
        ' The close confirmation is saved through its own class but read back as part of the queue
        ' details.
        oConfirmation.SetCloseConfirmation()
        Assert.True(oLoaded.GetQueueDetails())
        Assert.Equal("Your request is done.", oLoaded.ClosedMessage)
    End Sub

    <Fact>
    Public Sub Schedule_IsReadAsTheSchedulerRunsIt()
        ' The row goes in by plain SQL. SCOPE_IDENTITY returns a decimal, hence the cast to int
        ' before CInt. TemplateID 7 is only stored and read back; no template is created for it.
        Dim intScheduleID = CInt(db.Scalar("INSERT INTO tbl_CallSchedules (ScheduleName, TemplateID, ScheduleStatus, Frequency, Every, EndDateStatus, NextDate, Mon, Fri) VALUES ('Weekly check', 7, 1, 2, 1, 1, @next, 1, 1); SELECT CAST(SCOPE_IDENTITY() AS int)",
                                           New SqlParameter("@next", New Date(2026, 7, 6, 8, 0, 0))))
        Dim oSchedule As New ScheduleDetails With {.ConnectionString = db.ConnectionString, .ScheduleID = intScheduleID}
        Assert.True(oSchedule.GetScheduleDetails())
        Assert.Equal("Weekly check", oSchedule.ScheduleName)
        Assert.Equal(7, oSchedule.TemplateID)
        ' Mon was inserted as 1 and Tue was left out, so the unset day reads as False; Frequency
        ' comes back as the string "2".
        Assert.True(oSchedule.Mon)
        Assert.False(oSchedule.Tue)
        Assert.Equal("2", oSchedule.Frequency)
    End Sub
End Class
