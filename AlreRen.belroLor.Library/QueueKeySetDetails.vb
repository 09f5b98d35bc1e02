''' <summary>
''' One key set of a queue in tbl_QueueKeySets: the three keys, the priority and the templates they select.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class QueueKeySetDetails

    Private Const TableName As String = "tbl_QueueKeySets"
    Private Const KeyColumn As String = "KeySetID"
    Private Const ColumnAliases As String = "Priority=PriorityID"

    Public Property ConnectionString As String = String.Empty
    Public Property Message As String = String.Empty
    Public Property PrimaryKeyID As Integer
    Public Property PriorityID As Integer
    Public Property QueueID As Integer
    Public Property SecondaryKeyID As Integer
    Public Property TemplateID As Integer
    Public Property TertiaryKeyID As Integer
    Public Property KeySetID As Integer

    ''' <summary>Loads the row named by KeySetID. False when there is no such row.</summary>
    Public Function GetQueueKeysetDetails() As Boolean
        Return RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, KeySetID, ColumnAliases)
    End Function

End Class
