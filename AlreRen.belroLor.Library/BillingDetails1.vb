''' <summary>
''' The billing values of one call, one row per call in tbl_CallBilling.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class BillingDetails1

    Private Const TableName As String = "tbl_CallBilling"
    Private Const KeyColumn As String = "CallID"
    Private Const ColumnAliases As String = ""

    Public Property ConnectionString As String = String.Empty
    Public Property BilledTo As Integer
    Public Property CallID As Integer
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
    Public Property SysReplication As Double

    ''' <summary>Loads the row named by CallID. False when there is no such row.</summary>
    Public Function GetBillingDetails() As Boolean
        Return RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, CallID, ColumnAliases)
    End Function

    ''' <summary>Writes the values to the row named by CallID, inserting it when it is new.</summary>
    Public Sub SetBillingDetails()
        CallID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, CallID, False, ColumnAliases)
    End Sub

    ''' <summary>
    ''' Records the time billed with an update on that update's audit entry (its TimeWorked).
    ''' </summary>
    Public Sub GenerateAuditLogs(ByVal intActionCount As Integer, ByVal intAuditTime As Integer)
        RecordStore.Execute(ConnectionString, "UPDATE tbl_CallAudit SET TimeWorked = @TimeWorked WHERE ActionCount = @ActionCount AND CallID = @RecordID",
                            New SqlParameter("@TimeWorked", intAuditTime), New SqlParameter("@ActionCount", intActionCount),
                            New SqlParameter("@RecordID", CallID))
    End Sub

End Class
