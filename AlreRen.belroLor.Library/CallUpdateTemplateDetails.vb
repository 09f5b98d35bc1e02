''' <summary>
''' A call update template in tbl_CallUpdateTemplates: the mail and status change an update applies to a call.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class CallUpdateTemplateDetails

    Private Const TableName As String = "tbl_CallUpdateTemplates"
    Private Const KeyColumn As String = "TemplateID"
    Private Const ColumnAliases As String = ""

    Public Property ConnectionString As String = String.Empty
    Public Property Body As String = String.Empty
    Public Property CallStatusID As Integer
    Public Property ClosedConfirmation As Boolean
    Public Property ClosureTypeID As Integer
    Public Property CommentsToSolution As Integer
    Public Property MailBcc As String = String.Empty
    Public Property MailCc As String = String.Empty
    Public Property MailTo As String = String.Empty
    Public Property SignatureID As Integer
    Public Property Subject As String = String.Empty
    Public Property TemplateID As Integer
    Public Property TemplateName As String = String.Empty
    Public Property UpdateTypeID As Integer

    ''' <summary>Loads the row named by TemplateID. False when there is no such row.</summary>
    Public Function GetCallUpdateTemplateDetails() As Boolean
        Return RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, TemplateID, ColumnAliases)
    End Function

    ''' <summary>Writes the values to the row named by TemplateID, inserting it when it is new. Returns the TemplateID.</summary>
    Public Function SetCallTemplateDetails() As Integer
        TemplateID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, TemplateID, True, ColumnAliases)
        Return TemplateID
    End Function

End Class
