''' <summary>
''' A task template in tbl_ActionTemplates: the task values copied into each task created from it.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class ActionTemplateDetails

    Private Const TableName As String = "tbl_ActionTemplates"
    Private Const KeyColumn As String = "TemplateID"
    Private Const ColumnAliases As String = ""

    Public Property ConnectionString As String = String.Empty
    Public Property ActionCheck1 As Boolean
    Public Property ActionCustom1ID As Integer
    Public Property ActionCustom2ID As Integer
    Public Property ActionCustom3ID As Integer
    Public Property ActionDescription As String = String.Empty
    Public Property ActionStatusID As Integer
    Public Property ActionTitle As String = String.Empty
    Public Property ActionTypeID As Integer
    Public Property AssignedToCompanyID As Integer
    Public Property AssignedToCompanyIDGUID As Integer
    Public Property AssignedToCompanyName As String = String.Empty
    Public Property AssignedToComputer As String = String.Empty
    Public Property AssignedToContactID As Integer
    Public Property AssignedToContactIDGUID As Integer
    Public Property AssignedToDepartment As String = String.Empty
    Public Property AssignedToDivision As String = String.Empty
    Public Property AssignedToEmail As String = String.Empty
    Public Property AssignedToFirstName As String = String.Empty
    Public Property AssignedToJobTitle As String = String.Empty
    Public Property AssignedToLastName As String = String.Empty
    Public Property AssignedToLocation As String = String.Empty
    Public Property AssignedToPhone As String = String.Empty
    Public Property AssignedToUsername As String = String.Empty
    Public Property DistributionGroupID As Integer
    Public Property DueDate As Date
    Public Property HDUserID As Integer
    Public Property IncludeAttachments As Boolean
    Public Property Notes As String = String.Empty
    Public Property PercentComplete As Integer
    Public Property Resolution As String = String.Empty
    Public Property RiskID As Integer
    Public Property SendNotification As Boolean
    Public Property TemplateID As Integer
    Public Property TemplateName As String = String.Empty

    ''' <summary>Loads the row named by TemplateID. False when there is no such row.</summary>
    Public Function GetActionTemplateDetails() As Boolean
        Return RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, TemplateID, ColumnAliases)
    End Function

    ''' <summary>Writes the values to the row named by TemplateID, inserting it when it is new. Returns the TemplateID.</summary>
    Public Function SetActionTemplateDetails() As Integer
        TemplateID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, TemplateID, True, ColumnAliases)
        Return TemplateID
    End Function

End Class
