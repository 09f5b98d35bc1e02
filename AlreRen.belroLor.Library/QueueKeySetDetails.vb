Imports System.Data.SqlClient

''' <summary>
''' One key set of a queue in tbl_QueueKeySets: the three keys (primary, secondary, tertiary) and the
''' priority, template and message they select.
''' </summary>
Public Class QueueKeySetDetails

    Private Const TableName As String = "tbl_QueueKeySets"
    Private Const ColumnAliases As String = "Priority=PriorityID"

    Public Property ConnectionString As String = String.Empty
    Public Property KeySetID As Integer
    Public Property Message As String = String.Empty
    Public Property PrimaryKeyID As Integer
    Public Property PriorityID As Integer
    Public Property QueueID As Integer
    Public Property SecondaryKeyID As Integer
    Public Property TemplateID As Integer
    Public Property TertiaryKeyID As Integer

    ''' <summary>
    ''' Loads the key set of QueueID with these three keys. False when the queue has no such key set.
    ''' </summary>
    Public Function GetQueueKeysetDetails() As Boolean
        Dim oTable As DataTable = RecordStore.GetTable(ConnectionString, "SELECT * FROM " & TableName & " WHERE QueueID = @QueueID AND PrimaryKeyID = @PrimaryKeyID AND SecondaryKeyID = @SecondaryKeyID AND TertiaryKeyID = @TertiaryKeyID",
                                                       New SqlParameter("@QueueID", QueueID), New SqlParameter("@PrimaryKeyID", PrimaryKeyID),
                                                       New SqlParameter("@SecondaryKeyID", SecondaryKeyID), New SqlParameter("@TertiaryKeyID", TertiaryKeyID))
        If oTable.Rows.Count = 0 Then Return False
        RecordStore.FillFromRow(Me, oTable.Rows(0), ColumnAliases)
        Return True
    End Function

    ''' <summary>
    ''' Writes the key set (a new one when KeySetID is 0); with blnDebug the write goes to the log file.
    ''' </summary>
    Public Sub SetQueyeKeysetDetails(ByVal strLogFileName As String, ByVal blnDebug As Boolean)
        KeySetID = RecordStore.SaveRecord(Me, ConnectionString, TableName, "KeySetID", KeySetID, True, ColumnAliases)
        If blnDebug Then
            Logging.WriteToLogFile(strLogFileName, Now & ">> Key set " & KeySetID.ToString & " saved: queue " & QueueID.ToString & ", keys " & PrimaryKeyID.ToString & "/" & SecondaryKeyID.ToString & "/" & TertiaryKeyID.ToString & ", priority " & PriorityID.ToString)
        End If
    End Sub

End Class
