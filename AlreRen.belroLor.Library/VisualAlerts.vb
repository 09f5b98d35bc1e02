''' <summary>
''' The ten visual alert levels (minutes before due) and their colours of one queue, in tbl_VisualAlerts.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class VisualAlerts

    Private Const TableName As String = "tbl_VisualAlerts"
    Private Const KeyColumn As String = "QueueID"
    Private Const ColumnAliases As String = ""

    Public Property ConnectionString As String = String.Empty
    Public Property Alert1 As String = String.Empty
    Public Property Alert10 As String = String.Empty
    Public Property Alert10Colour As String = String.Empty
    Public Property Alert1Colour As String = String.Empty
    Public Property Alert2 As String = String.Empty
    Public Property Alert2Colour As String = String.Empty
    Public Property Alert3 As String = String.Empty
    Public Property Alert3Colour As String = String.Empty
    Public Property Alert4 As String = String.Empty
    Public Property Alert4Colour As String = String.Empty
    Public Property Alert5 As String = String.Empty
    Public Property Alert5Colour As String = String.Empty
    Public Property Alert6 As String = String.Empty
    Public Property Alert6Colour As String = String.Empty
    Public Property Alert7 As String = String.Empty
    Public Property Alert7Colour As String = String.Empty
    Public Property Alert8 As String = String.Empty
    Public Property Alert8Colour As String = String.Empty
    Public Property Alert9 As String = String.Empty
    Public Property Alert9Colour As String = String.Empty
    Public Property QueueID As Integer

    ''' <summary>Loads the row named by QueueID. False when there is no such row.</summary>
    Public Function GetVisualAlerts() As Boolean
        Return RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, QueueID, ColumnAliases)
    End Function

    ''' <summary>Writes the alerts of QueueID, inserting its row when it is new.</summary>
    Public Sub SetVisualAlerts()
        RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, QueueID, False, ColumnAliases)
    End Sub

End Class
