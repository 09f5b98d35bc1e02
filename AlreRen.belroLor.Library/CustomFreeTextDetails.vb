''' <summary>
''' The custom free-text data of one record (RecordID and RecordTypeID) in tbl_CustomFreeText.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class CustomFreeTextDetails

    Private Const TableName As String = "tbl_CustomFreeText"
    Private Const KeyColumn As String = "RecordID"
    Private Const ColumnAliases As String = ""

    Public Property ConnectionString As String = String.Empty
    Public Property CustomData As String = String.Empty
    Public Property CustomDataXml As String = String.Empty
    Public Property RecordID As Integer
    Public Property RecordTypeID As Integer
    Public Property SiteID As Integer

    ''' <summary>Loads the row named by RecordID. False when there is no such row.</summary>
    Public Function GetCustomFreeTextDetails() As Boolean
        Return RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, RecordID, ColumnAliases)
    End Function

    ''' <summary>Writes the values to the row named by RecordID, inserting it when it is new.</summary>
    Public Sub SetCustomFreeTextDetails()
        RecordID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, RecordID, False, ColumnAliases)
    End Sub

End Class
