''' <summary>
''' The billing values of one task, one row per task in tbl_ActionBilling.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class TaskBillingDetails

    Private Const TableName As String = "tbl_ActionBilling"
    Private Const KeyColumn As String = "TaskID"
    Private Const ColumnAliases As String = ""

    Public Property ConnectionString As String = String.Empty
    Public Property BilledTo As Integer
    Public Property Charge As Decimal
    Public Property ChargeCompany As String = String.Empty
    Public Property ChargeType As Integer
    Public Property CumulativeAuditTime As Integer
    Public Property CumulativeTime As Integer
    Public Property EstimatedTime As Integer
    Public Property Notes As String = String.Empty
    Public Property NumTransactions As Integer
    Public Property Quote As Decimal
    Public Property RefNum As String = String.Empty
    Public Property SiteID As Integer
    Public Property SLA As String = String.Empty
    Public Property SysReplication As Integer
    Public Property TaskID As Integer

    ''' <summary>Loads the row named by TaskID; the values stay as they are when there is none.</summary>
    Public Sub GetBillingDetails()
        RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, TaskID, ColumnAliases)
    End Sub

    ''' <summary>Writes the values to the row named by TaskID, inserting it when it is new.</summary>
    Public Sub SetBillingDetails()
        TaskID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, TaskID, False, ColumnAliases)
    End Sub

End Class
