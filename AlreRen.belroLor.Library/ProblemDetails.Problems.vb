Imports System.Data.SqlClient

''' <summary>
''' ProblemDetails: the reset of a problem's escalation triggers and the audit entry of a change.
''' </summary>
Partial Public Class ProblemDetails

    ' The audit event written for changed values of a problem.
    Private Const AuditProblemChanged As Integer = 102

    ''' <summary>
    ''' Sets every escalation trigger of the problem back to not fired (obnoTia fires them).
    ''' </summary>
    Public Sub ResetProblemEscalationTriggerStatus()
        RecordStore.Execute(ConnectionString, "UPDATE tbl_ProblemEscalations SET Trigger1 = 0, Trigger2 = 0, Trigger3 = 0, Trigger4 = 0, Trigger5 = 0, Trigger6 = 0, Trigger7 = 0, Trigger8 = 0, Trigger9 = 0, Trigger10 = 0 WHERE ProblemID = @ProblemID",
                            New SqlParameter("@ProblemID", ProblemID))
    End Sub

    ''' <summary>
    ''' Writes one audit entry listing the values changed from oOld to oNew, with strComments as its
    ''' message; nothing when nothing changed.
    ''' </summary>
    Public Sub GenerateAuditLogs(ByVal intHDUserID As Integer, ByVal oOld As ProblemDetails, ByVal oNew As ProblemDetails, ByVal oActionDetails As ProblemActionDetails,
                                 ByVal oGlobalSettings As GlobalSettings, ByVal strComments As String, ByVal strGeoLocation As String)
        Dim strChanges As String = AuditTrail.DescribeChanges(oOld, oNew, "LastUpdated", "PerformedOn", "ProblemLocked")
        If strChanges = "" Then Return
        If oActionDetails.ConnectionString = "" Then oActionDetails.ConnectionString = ConnectionString
        oActionDetails.Update_AuditLog(oNew.ProblemID, 0, oGlobalSettings.SiteID, AuditProblemChanged, intHDUserID, strChanges, "", "", "", "", "", strComments, "", 0, 0, 0, 0, strGeoLocation)
    End Sub

End Class
