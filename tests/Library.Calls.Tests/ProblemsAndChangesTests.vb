' Problems and change requests: saved and reloaded, actions in their audit trails, an approver's decision.
<Collection("CallsDatabase")>
Public Class ProblemsAndChangesTests
    Private ReadOnly db As CallsDatabase

    Public Sub New(db As CallsDatabase)
        Me.db = db
    End Sub

    ''' <summary>
    ''' GenerateAuditLogs takes loaded global settings, so each call reads them fresh from the test
    ''' database.
    ''' </summary>
    Private Function Settings() As GlobalSettings
        Dim oGlobalSettings As New GlobalSettings
        oGlobalSettings.ConnectionString = db.ConnectionString
        oGlobalSettings.LoadGlobalSettings()
        Return oGlobalSettings
    End Function

    <Fact>
    Public Sub Problem_SavedReloadedAndItsChangesAudited()
        Dim oSystemTools As New SystemTools With {.ConnectionString = db.ConnectionString}
        ' A new problem ID comes from SystemTools before the problem itself is saved under it.
        Dim intProblemID = oSystemTools.Get_NewProblem(False)
        Dim oProblem As New ProblemDetails With {.ConnectionString = db.ConnectionString, .ProblemID = intProblemID}
        oProblem.Problem = "Disk full on file server"
        oProblem.ProblemStatusID = 1
        oProblem.QueueID = 1
        oProblem.DateEntered = New Date(2026, 4, 1, 8, 0, 0)
        oProblem.WorkaroundDetails = "Delete the temp share."
        oProblem.SetProblemDetails()

        ' This is a snapshot of the stored problem before the change; GenerateAuditLogs compares
        ' it with the edited copy.
        Dim oBefore As New ProblemDetails With {.ConnectionString = db.ConnectionString, .ProblemID = intProblemID}
        Assert.True(oBefore.GetProblemDetails())
        Assert.Equal("Disk full on file server", oBefore.Problem)
        Assert.Equal("Delete the temp share.", oBefore.WorkaroundDetails)
        Assert.Equal("Open", oBefore.ProblemStatus)
        Assert.Equal("Service Desk", oBefore.QueueName)

        ' Loaded separately so that oBefore keeps the old status while this copy gets status 2 and
        ' is saved.
        Dim oAfter As New ProblemDetails With {.ConnectionString = db.ConnectionString, .ProblemID = intProblemID}
        oAfter.GetProblemDetails()
        oAfter.ProblemStatusID = 2
        oAfter.SetProblemDetails()
        Dim oActions As New ProblemActionDetails With {.ConnectionString = db.ConnectionString}
        ' Only ProblemStatusID differs between the two copies, so exactly one audit row is
        ' expected. That row describes the change by its IDs (1 to 2) and carries the note
        ' "Working on it".
        oAfter.GenerateAuditLogs(1, oBefore, oAfter, oActions, Settings(), "Working on it", "")

        Dim oRows = db.Table("SELECT ActionID, Description, Notes FROM tbl_ProblemAudit WHERE ProblemID = @id", New SqlParameter("@id", intProblemID))
        Assert.Equal(1, oRows.Rows.Count)
        Assert.Contains("ProblemStatusID changed from 1 to 2", CStr(oRows.Rows(0)("Description")))
        Assert.Equal("Working on it", oRows.Rows(0)("Notes"))
    End Sub

    <Fact>
    Public Sub Problem_ActionAddedWithMailIsPendingForTheMailer()
        Dim oActions As New ProblemActionDetails With {.ConnectionString = db.ConnectionString}
        ' No problem is saved under ProblemID 4242 in this test; the audit row is written and read
        ' back all the same.
        Dim intActionCount = oActions.Update_AuditLog(4242, 0, 0, MailActionIDs.ProblemIncoming_Email, 1, "Email update", "user@example.com", "desk@example.com", "", "", "Re: disk", "It is full again.", "", 0, 0, 1, 1)
        Assert.True(oActions.Get_ActionDetails(intActionCount))
        Assert.Equal(4242, oActions.ProblemID)
        ' The action ID passed as MailActionIDs.ProblemIncoming_Email reads back as 132.
        Assert.Equal(132, oActions.ActionID)
        ' The flag set in the call lands in the SendMail column of the tbl_ProblemAudit row.
        Assert.Equal(1, CInt(db.Scalar("SELECT COUNT(*) FROM tbl_ProblemAudit WHERE SendMail = 1 AND ActionCount = @a", New SqlParameter("@a", intActionCount))))
    End Sub

    <Fact>
    Public Sub ChangeRequest_SavedReloadedWithActionAndApproverDecision()
        Dim oSystemTools As New SystemTools With {.ConnectionString = db.ConnectionString}
        Dim intChangeRequestID = oSystemTools.Get_NewChangeRequest(False)
        Dim oChange As New ChangeRequestDetails With {.ConnectionString = db.ConnectionString, .ChangeRequestID = intChangeRequestID}
        oChange.ChangeRequest = "Upgrade the mail server"
        oChange.ChangeRequestStatusID = 1
        oChange.QueueID = 1
        oChange.ApprovalStatusID = 2
        oChange.PlanStart = New Date(2026, 5, 1, 20, 0, 0)
        oChange.Justification = "Out of support."
        ' The change request is saved before the approvers are added, because
        ' SetChangeRequestApprovers is a separate write.
        oChange.SetChangeRequestDetails()

        ' Two approvers with sequence numbers 1 and 2, both at approval status 2; only the first
        ' sets IsMandatory.
        oChange.ChangeRequestApprovers.Add(New ChangeRequestDetails.ChangeRequestApprover With {.SeqNum = 1, .FirstName = "Bob", .LastName = "Jones", .Email = "bob@example.com", .IsMandatory = True, .ApprovalStatusID = 2})
        oChange.ChangeRequestApprovers.Add(New ChangeRequestDetails.ChangeRequestApprover With {.SeqNum = 2, .FirstName = "Eve", .LastName = "Lee", .Email = "eve@example.com", .ApprovalStatusID = 2})
        ' The object's own list is passed back in, the same way the decision is saved later.
        oChange.SetChangeRequestApprovers(oChange.ChangeRequestApprovers)

        Dim oActions As New ChangeRequestActionDetails With {.ConnectionString = db.ConnectionString}
        Dim intActionCount = oActions.Update_AuditLog(intChangeRequestID, 0, 0, 259, 1, "Change Request Approver Notification", "desk@example.com", "bob@example.com", "", "", "Please approve", "Details...", "", 0, 0, 1, 0)
        Assert.True(intActionCount > 0)

        Dim oReloaded As New ChangeRequestDetails With {.ConnectionString = db.ConnectionString, .ChangeRequestID = intChangeRequestID}
        Assert.True(oReloaded.GetChangeRequestDetails())
        Assert.Equal("Upgrade the mail server", oReloaded.ChangeRequest)
        Assert.Equal("Out of support.", oReloaded.Justification)
        Assert.Equal(New Date(2026, 5, 1, 20, 0, 0), oReloaded.PlanStart)
        Assert.Equal("Open", oReloaded.ChangeRequestStatus)
        ' The first reloaded approver is expected to be the one with SeqNum 1.
        Assert.Equal(2, oReloaded.ChangeRequestApprovers.Count)
        Assert.Equal("bob@example.com", oReloaded.ChangeRequestApprovers(0).Email)

        ' Bob approves: the decision is written to his approval log row.
        Dim oBob = oReloaded.ChangeRequestApprovers(0)
        oBob.ApprovalStatusID = 3
        ' Saving the reloaded list with one status changed must update the existing log rows: the
        ' count stays at 2, and the second approver keeps status 2.
        oReloaded.SetChangeRequestApprovers(oReloaded.ChangeRequestApprovers)

        ' The reload filled in ApprovalLogID, which fetches just this approver's row together with
        ' its parent ChangeRequestID.
        Dim oDecided = oReloaded.GetChangeRequestApproverByApprovalLogID(oBob.ApprovalLogID)
        Assert.Equal(intChangeRequestID, oDecided.ChangeRequestID)
        Assert.Equal(3, oDecided.ApprovalStatusID)
        Assert.True(oDecided.IsMandatory)
        Assert.Equal(2, CInt(db.Scalar("SELECT COUNT(*) FROM tbl_ChangeRequestApprovalLog WHERE ChangeRequestID = @id", New SqlParameter("@id", intChangeRequestID))))
        Assert.Equal(2, CInt(db.Scalar("SELECT ApprovalStatusID FROM tbl_ChangeRequestApprovalLog WHERE ChangeRequestID = @id AND SeqNum = 2", New SqlParameter("@id", intChangeRequestID))))
    End Sub

    <Fact>
    Public Sub ChangeRequest_UnknownApprovalLogGivesAnEmptyApprover()
        Dim oChange As New ChangeRequestDetails With {.ConnectionString = db.ConnectionString}
        ' An unknown log ID gives an approver object with zero and empty-string fields, not
        ' Nothing, so callers can read it without a null check.
        Dim oApprover = oChange.GetChangeRequestApproverByApprovalLogID(99999)
        Assert.Equal(0, oApprover.ChangeRequestID)
        Assert.Equal("", oApprover.Email)
    End Sub
End Class
