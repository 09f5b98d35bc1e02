''' <summary>
''' A skill group in tbl_Groups. The callers set GroupID and read GroupName for the record they log.
''' </summary>
Partial Public Class GroupDetails

    Private Const TableName As String = "tbl_Groups"
    Private Const KeyColumn As String = "GroupID"
    Private Const ColumnAliases As String = ""

    Public Property ConnectionString As String = String.Empty
    Public Property GroupID As Integer
    Public Property GroupName As String = String.Empty

    ''' <summary>Fills the values from the row named by GroupID; GroupName is "" when there is no such row.</summary>
    Public Sub SetGroupDetails()
        GroupName = String.Empty
        RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, GroupID, ColumnAliases)
    End Sub

End Class
