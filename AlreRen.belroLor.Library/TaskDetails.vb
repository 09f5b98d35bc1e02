''' <summary>
''' A task in tbl_Actions, attached to a call, problem or change request (RecordID and RecordTypeID). TaskID comes from SystemTools.Get_NewTask.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class TaskDetails

    ''' <summary>
    ''' GetTaskDetails and SetTaskDetails pass these three constants to RecordStore to name the
    ''' table, the key column and the column aliases for the row named by TaskID.
    ''' </summary>
    Private Const TableName As String = "tbl_Actions"
    Private Const KeyColumn As String = "TaskID"
    Private Const ColumnAliases As String = ""

    ''' <summary>
    ''' Every load and save in both parts of TaskDetails uses this connection string.
    ''' </summary>
    Public Property ConnectionString As String = String.Empty
    Public Property ActionCheck1 As Boolean
    Public Property ActionCustom1 As String = String.Empty
    Public Property ActionCustom1ID As Integer
    Public Property ActionCustom2 As String = String.Empty
    Public Property ActionCustom2ID As Integer
    Public Property ActionCustom3 As String = String.Empty
    Public Property ActionCustom3ID As Integer
    Public Property ActionDescription As String = String.Empty
    ''' <summary>
    ''' After a successful GetTaskDetails, this holds the tbl_ActionStatus text for ActionStatusID.
    ''' GenerateAuditLogs leaves it and ActionStatusID out of the list of changed values and writes
    ''' status changes as a separate entry.
    ''' </summary>
    Public Property ActionStatus As String = String.Empty
    Public Property ActionStatusID As Integer
    Public Property ActionTitle As String = String.Empty
    Public Property ActionType As String = String.Empty
    Public Property ActionTypeID As Integer
    Public Property AssignedToCompanyID As Integer
    Public Property AssignedToCompanyIDGUID As String = String.Empty
    Public Property AssignedToCompanyName As String = String.Empty
    Public Property AssignedToComputer As String = String.Empty
    Public Property AssignedToContactID As Integer
    Public Property AssignedToContactIDGUID As String = String.Empty
    Public Property AssignedToDepartment As String = String.Empty
    Public Property AssignedToDivision As String = String.Empty
    ''' <summary>
    ''' GetAssignedToRecipients returns this value as the mail address for the task's notifications.
    ''' </summary>
    Public Property AssignedToEmail As String = String.Empty
    Public Property AssignedToFirstName As String = String.Empty
    Public Property AssignedToJobTitle As String = String.Empty
    Public Property AssignedToLastName As String = String.Empty
    Public Property AssignedToLocation As String = String.Empty
    Public Property AssignedToPhone As String = String.Empty
    Public Property AssignedToUsername As String = String.Empty
    Public Property DateCompleted As Date
    Public Property DateEntered As Date
    Public Property DateStarted As Date
    Public Property DistributionGroupID As Integer
    Public Property DueDate As Date
    Public Property HDUserFullName As String = String.Empty
    ''' <summary>
    ''' GenerateAuditLogs and IsActionAttachmentsLog record this user on the audit entries they
    ''' write. GenerateAuditLogs also leaves it out of the changed values it lists.
    ''' </summary>
    Public Property HDUserID As Integer
    Public Property LastUpdated As Date
    Public Property Notes As String = String.Empty
    Public Property PercentComplete As Integer
    Public Property ReasonForRejection As String = String.Empty
    ''' <summary>
    ''' SetTaskEscalations writes Recipients1-5 and Trigger1-5 to tbl_ActionEscalations, not to
    ''' tbl_Actions.
    ''' </summary>
    Public Property Recipients1 As String = String.Empty
    Public Property Recipients2 As String = String.Empty
    Public Property Recipients3 As String = String.Empty
    Public Property Recipients4 As String = String.Empty
    Public Property Recipients5 As String = String.Empty
    Public Property RecordID As Integer
    Public Property RecordTypeID As Integer
    Public Property Resolution As String = String.Empty
    Public Property Risk As String = String.Empty
    Public Property RiskID As Integer
    Public Property SiteID As Integer
    Public Property TaskID As Integer
    Public Property Trigger1 As Date
    Public Property Trigger2 As Date
    Public Property Trigger3 As Date
    Public Property Trigger4 As Date
    Public Property Trigger5 As Date
    ''' <summary>
    ''' SetTaskEscalations saves the row and then runs an UPDATE that sets all five of these columns
    ''' to 0. Any values set here are therefore overwritten in the table by that save.
    ''' </summary>
    Public Property TriggerStatus1 As Integer
    Public Property TriggerStatus2 As Integer
    Public Property TriggerStatus3 As Integer
    Public Property TriggerStatus4 As Integer
    Public Property TriggerStatus5 As Integer
    Public Property WorkflowPredecessorID As Integer
    Public Property WorkflowSuccessorID As Integer

    ''' <summary>Loads the row named by TaskID. False when there is no such row.</summary>
    Public Function GetTaskDetails() As Boolean
        If Not RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, TaskID, ColumnAliases) Then Return False
        ' This lookup replaces whatever the load put in ActionStatus with the text for the loaded
        ' ActionStatusID. It runs only when a row was found.
        ActionStatus = RecordStore.LookupText(ConnectionString, "tbl_ActionStatus", "ActionStatus", "ActionStatusID", ActionStatusID)
        Return True
    End Function

    ''' <summary>Writes the values to the row named by TaskID, inserting it when it is new. True when saved.</summary>
    Public Function SetTaskDetails() As Boolean
        ' TaskID is replaced with the key that SaveRecord returns. When that key is 0, the method
        ' returns False and TaskID is left at 0.
        TaskID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, TaskID, False, ColumnAliases)
        Return TaskID <> 0
    End Function

End Class
