''' <summary>
''' The billing values of one problem, one row per problem in tbl_ProblemBilling.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class ProblemBillingDetails

    Private Const TableName As String = "tbl_ProblemBilling"
    Private Const KeyColumn As String = "ProblemID"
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
    Public Property ProblemID As Integer
    Public Property Quote As Decimal
    Public Property RefNum As String = String.Empty
    Public Property SiteID As Integer
    Public Property SLA As String = String.Empty
    Public Property SysReplication As Integer

    ''' <summary>Loads the row named by ProblemID; the values stay as they are when there is none.</summary>
    Public Sub GetBillingDetails()
        RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, ProblemID, ColumnAliases)
    End Sub

    ''' <summary>Writes the values to the row named by ProblemID, inserting it when it is new.</summary>
    Public Sub SetBillingDetails()
        ProblemID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, ProblemID, False, ColumnAliases)
    End Sub

    ''' <summary>
    ''' Records the time billed with an update on that update's audit entry (its TimeWorked).
    ''' </summary>
    Public Sub GenerateAuditLogs(ByVal intActionCount As Integer, ByVal intAuditTime As Integer)
        RecordStore.Execute(ConnectionString, "UPDATE tbl_ProblemAudit SET TimeWorked = @TimeWorked WHERE ActionCount = @ActionCount AND ProblemID = @RecordID",
                            New SqlParameter("@TimeWorked", intAuditTime), New SqlParameter("@ActionCount", intActionCount),
                            New SqlParameter("@RecordID", ProblemID))
    End Sub

End Class
