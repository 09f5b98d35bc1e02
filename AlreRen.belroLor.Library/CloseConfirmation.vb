''' <summary>
''' The close confirmation mail of a queue (ClosedSubject and ClosedMessage in tbl_Queues).
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class CloseConfirmation

    Private Const TableName As String = "tbl_Queues"
    Private Const KeyColumn As String = "QueueID"
    Private Const ColumnAliases As String = "ClosedSubject=Subject;ClosedMessage=Message"

    Public Property ConnectionString As String = String.Empty
    Public Property Message As String = String.Empty
    Public Property QueueID As Integer
    Public Property Subject As String = String.Empty

    ''' <summary>Writes the values to the row named by QueueID, inserting it when it is new.</summary>
    Public Sub SetCloseConfirmation()
        QueueID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, QueueID, True, ColumnAliases)
    End Sub

End Class
