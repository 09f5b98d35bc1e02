''' <summary>
''' A skill group in tbl_Groups.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class GroupDetails

    Private Const TableName As String = "tbl_Groups"
    Private Const KeyColumn As String = "GroupID"
    Private Const ColumnAliases As String = ""

    Public Property ConnectionString As String = String.Empty
    Public Property GroupID As Integer
    Public Property GroupName As String = String.Empty

    ''' <summary>Writes the values to the row named by GroupID, inserting it when it is new.</summary>
    Public Sub SetGroupDetails()
        GroupID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, GroupID, True, ColumnAliases)
    End Sub

End Class
