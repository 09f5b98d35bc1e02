''' <summary>
''' The billing values of one change request, one row per change request in tbl_ChangeRequestBilling.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class ChangeRequestBillingDetails

    Private Const TableName As String = "tbl_ChangeRequestBilling"
    Private Const KeyColumn As String = "ChangeRequestID"
    Private Const ColumnAliases As String = ""

    Public Property ConnectionString As String = String.Empty
    Public Property BilledTo As Integer
    Public Property ChangeRequestID As Integer
    Public Property Charge As Integer
    Public Property ChargeCompany As String = String.Empty
    Public Property ChargeType As Integer
    Public Property CumulativeAuditTime As Integer
    Public Property CumulativeTime As Integer
    Public Property EstimatedTime As Integer
    Public Property Notes As String = String.Empty
    Public Property NumTransactions As Integer
    Public Property Quote As Integer
    Public Property RefNum As String = String.Empty
    Public Property SiteID As Integer
    Public Property SLA As String = String.Empty
    Public Property SysReplication As Integer

    ''' <summary>Loads the row named by ChangeRequestID; the values stay as they are when there is none.</summary>
    Public Sub GetBillingDetails()
        RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, ChangeRequestID, ColumnAliases)
    End Sub

    ''' <summary>Writes the values to the row named by ChangeRequestID, inserting it when it is new.</summary>
    Public Sub SetBillingDetails()
        ChangeRequestID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, ChangeRequestID, False, ColumnAliases)
    End Sub

    ''' <summary>
    ''' Records the time billed with an update on that update's audit entry (its TimeWorked).
    ''' </summary>
    Public Sub GenerateAuditLogs(ByVal intActionCount As Integer, ByVal intAuditTime As Integer)
        RecordStore.Execute(ConnectionString, "UPDATE tbl_ChangeRequestAudit SET TimeWorked = @TimeWorked WHERE ActionCount = @ActionCount AND ChangeRequestID = @RecordID",
                            New SqlParameter("@TimeWorked", intAuditTime), New SqlParameter("@ActionCount", intActionCount),
                            New SqlParameter("@RecordID", ChangeRequestID))
    End Sub

End Class
