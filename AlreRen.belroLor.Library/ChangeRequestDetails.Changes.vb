Imports System.Data.SqlClient

''' <summary>
''' ChangeRequestDetails: the approvers of a change request (tbl_ChangeRequestApprovalLog, one row
''' per approver in SeqNum order, with the approver's decision in ApprovalStatusID), the reset of its
''' escalation triggers and the audit entry of a change.
''' </summary>
Partial Public Class ChangeRequestDetails

    ' The audit event written for changed values of a change request.
    Private Const AuditChangeRequestChanged As Integer = 208

    ''' <summary>
    ''' One approver of a change request and the approver's decision (ApprovalStatusID, see
    ''' tbl_ChangeRequestApproverStatus; 2 is waiting for the decision).
    ''' </summary>
    Public Class ChangeRequestApprover
        Public Property ApprovalLogID As Integer
        Public Property ApprovalStatusID As Integer
        Public Property ChangeRequestID As Integer
        Public Property ContactID As String = String.Empty
        Public Property Email As String = String.Empty
        Public Property FirstName As String = String.Empty
        Public Property IsMandatory As Boolean
        Public Property LastName As String = String.Empty
        Public Property SeqNum As Integer
    End Class

    ''' <summary>The approvers of the change request, loaded by GetChangeRequestDetails.</summary>
    Public Property ChangeRequestApprovers As New List(Of ChangeRequestApprover)

    Private Sub LoadChangeRequestApprovers()
        ChangeRequestApprovers = New List(Of ChangeRequestApprover)
        For Each oRow As DataRow In RecordStore.GetTable(ConnectionString, "SELECT * FROM tbl_ChangeRequestApprovalLog WHERE ChangeRequestID = @ChangeRequestID ORDER BY SeqNum",
                                                         New SqlParameter("@ChangeRequestID", ChangeRequestID)).Rows
            Dim oApprover As New ChangeRequestApprover
            RecordStore.FillFromRow(oApprover, oRow, "")
            ChangeRequestApprovers.Add(oApprover)
        Next
    End Sub

    ''' <summary>
    ''' The approver of one approval log row; an empty approver (ChangeRequestID 0) when there is none.
    ''' </summary>
    Public Function GetChangeRequestApproverByApprovalLogID(ByVal intApprovalLogID As Integer) As ChangeRequestApprover
        Dim oApprover As New ChangeRequestApprover
        RecordStore.LoadRecord(oApprover, ConnectionString, "tbl_ChangeRequestApprovalLog", "ApprovalLogID", intApprovalLogID, "")
        Return oApprover
    End Function

    ''' <summary>
    ''' Writes the approvers of the change request: a new approver (ApprovalLogID 0) is added, a known
    ''' one has its values and decision updated.
    ''' </summary>
    Public Sub SetChangeRequestApprovers(ByVal colApprovers As List(Of ChangeRequestApprover))
        For Each oApprover As ChangeRequestApprover In colApprovers
            oApprover.ChangeRequestID = ChangeRequestID
            Dim arrParameters() As SqlParameter = {New SqlParameter("@ChangeRequestID", ChangeRequestID), New SqlParameter("@SeqNum", oApprover.SeqNum),
                                                   New SqlParameter("@ContactID", RecordStore.ToDB(oApprover.ContactID, GetType(Integer))), New SqlParameter("@FirstName", oApprover.FirstName),
                                                   New SqlParameter("@LastName", oApprover.LastName), New SqlParameter("@Email", oApprover.Email),
                                                   New SqlParameter("@IsMandatory", oApprover.IsMandatory), New SqlParameter("@ApprovalStatusID", oApprover.ApprovalStatusID),
                                                   New SqlParameter("@Now", Now), New SqlParameter("@ApprovalLogID", oApprover.ApprovalLogID)}
            If oApprover.ApprovalLogID <> 0 Then
                RecordStore.Execute(ConnectionString, "UPDATE tbl_ChangeRequestApprovalLog SET ChangeRequestID = @ChangeRequestID, SeqNum = @SeqNum, ContactID = @ContactID, FirstName = @FirstName, LastName = @LastName, " &
                                    "Email = @Email, IsMandatory = @IsMandatory, ApprovalStatusID = @ApprovalStatusID, LastUpdated = @Now WHERE ApprovalLogID = @ApprovalLogID", arrParameters)
            Else
                Dim objNew As Object = RecordStore.Scalar(ConnectionString, "INSERT INTO tbl_ChangeRequestApprovalLog (ChangeRequestID, SeqNum, ContactID, FirstName, LastName, Email, IsMandatory, ApprovalStatusID, DateEntered, LastUpdated) " &
                                                          "VALUES (@ChangeRequestID, @SeqNum, @ContactID, @FirstName, @LastName, @Email, @IsMandatory, @ApprovalStatusID, @Now, @Now); SELECT CAST(SCOPE_IDENTITY() AS int)", arrParameters)
                If objNew IsNot Nothing Then oApprover.ApprovalLogID = CInt(objNew)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets every escalation trigger of the change request back to not fired (obnoTia fires them).
    ''' </summary>
    Public Sub ResetChangeRequestEscalationTriggerStatus()
        RecordStore.Execute(ConnectionString, "UPDATE tbl_ChangeRequestEscalations SET Trigger1 = 0, Trigger2 = 0, Trigger3 = 0, Trigger4 = 0, Trigger5 = 0, Trigger6 = 0, Trigger7 = 0, Trigger8 = 0, Trigger9 = 0, Trigger10 = 0 WHERE ChangeRequestID = @ChangeRequestID",
                            New SqlParameter("@ChangeRequestID", ChangeRequestID))
    End Sub

    ''' <summary>
    ''' Writes one audit entry listing the values changed from oOld to oNew, with strComments as its
    ''' message; nothing when nothing changed.
    ''' </summary>
    Public Sub GenerateAuditLogs(ByVal intHDUserID As Integer, ByVal oOld As ChangeRequestDetails, ByVal oNew As ChangeRequestDetails, ByVal oActionDetails As ChangeRequestActionDetails,
                                 ByVal oGlobalSettings As GlobalSettings, ByVal strComments As String, ByVal strGeoLocation As String)
        Dim strChanges As String = AuditTrail.DescribeChanges(oOld, oNew, "LastUpdated", "PerformedOn", "ChangeRequestLocked")
        If strChanges = "" Then Return
        If oActionDetails.ConnectionString = "" Then oActionDetails.ConnectionString = ConnectionString
        oActionDetails.Update_AuditLog(oNew.ChangeRequestID, 0, oGlobalSettings.SiteID, AuditChangeRequestChanged, intHDUserID, strChanges, "", "", "", "", "", strComments, "", 0, 0, 0, 0, strGeoLocation)
    End Sub

End Class
