''' <summary>
''' A change request in tbl_ChangeRequests. ChangeRequestID comes from SystemTools.Get_NewChangeRequest; SetChangeRequestDetails updates the row or inserts it.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class ChangeRequestDetails

    ''' <summary>
    ''' TableName and KeyColumn, with the ChangeRequestID value, address the same row in LoadRecord
    ''' and SaveRecord.
    ''' </summary>
    Private Const TableName As String = "tbl_ChangeRequests"
    Private Const KeyColumn As String = "ChangeRequestID"
    ''' <summary>
    ''' Each pair puts a name this class has no property for (Subject, GroupID, MinNumApprovers)
    ''' beside a property it has (ChangeRequest, SkillGroupID, MinNumberApprovers).
    ''' </summary>
    Private Const ColumnAliases As String = "Subject=ChangeRequest;GroupID=SkillGroupID;MinNumApprovers=MinNumberApprovers"

    ''' <summary>
    ''' Set before any load or save; the approver, escalation and audit methods of this partial
    ''' class use it too.
    ''' </summary>
    Public Property ConnectionString As String = String.Empty
    Public Property ActualCost As String = String.Empty
    Public Property ActualEnd As Date
    Public Property ActualStart As Date
    Public Property ActualTime As Integer
    Public Property ApprovalStatus As String = String.Empty
    Public Property ApprovalStatusID As Integer
    Public Property BusinessImpactAnalysis As String = String.Empty
    Public Property BusinessProductivityLoss As String = String.Empty
    Public Property CauseCode As String = String.Empty
    Public Property CauseCodeID As Integer
    Public Property ChangeRequest As String = String.Empty
    ''' <summary>
    ''' Key for load and save; SetChangeRequestDetails overwrites it with the key SaveRecord
    ''' returns, and the approver and escalation methods filter on it.
    ''' </summary>
    Public Property ChangeRequestID As Integer
    Public Property ChangeRequestPID As Integer
    ''' <summary>
    ''' Filled from tbl_ChangeRequestStatus by GetChangeRequestDetails itself, since arrLookups in
    ''' CallNames has no row for it.
    ''' </summary>
    Public Property ChangeRequestStatus As String = String.Empty
    Public Property ChangeRequestStatusID As Integer
    ''' <summary>
    ''' No arrLookups row names ChangeRequestType, so GetChangeRequestDetails does no lookup for it.
    ''' </summary>
    Public Property ChangeRequestType As String = String.Empty
    Public Property ChangeRequestTypeID As Integer
    Public Property Closed As Date
    Public Property ClosureTypeID As Integer
    Public Property CompanyID As Integer
    Public Property CompanyIDGUID As String = String.Empty
    Public Property CompanyName As String = String.Empty
    Public Property Computer As String = String.Empty
    Public Property ContactID As Integer
    Public Property ContactIDGUID As String = String.Empty
    Public Property DateEntered As Date
    Public Property Department As String = String.Empty
    Public Property Description As String = String.Empty
    Public Property Division As String = String.Empty
    Public Property DueDate As Date
    Public Property DueDateNotification As Boolean
    Public Property ElapsedTime As Integer
    Public Property Email As String = String.Empty
    Public Property EmailNotification As Boolean
    Public Property EstimatedCost As String = String.Empty
    Public Property EstimatedTime As Integer
    Public Property EstSolDate As Date
    Public Property EstSolDateNotification As Boolean
    Public Property FirstName As String = String.Empty
    ''' <summary>
    ''' The only HD user name here; with no HDUserFirstName or HDUserLastName properties, CallNames
    ''' skips those rows and sets this one in its second pass.
    ''' </summary>
    Public Property HDUserFullName As String = String.Empty
    Public Property HDUserID As Integer
    Public Property Impact As String = String.Empty
    Public Property ImpactID As Integer
    Public Property JobTitle As String = String.Empty
    Public Property Justification As String = String.Empty
    Public Property JustificationCode As String = String.Empty
    Public Property JustificationCodeID As Integer
    Public Property Key1 As Integer
    ''' <summary>
    ''' Key1Text, Key2Text and Key3Text all have properties here, so each is filled from its key
    ''' after a load.
    ''' </summary>
    Public Property Key1Text As String = String.Empty
    Public Property Key2 As Integer
    Public Property Key2Text As String = String.Empty
    Public Property Key3 As Integer
    Public Property Key3Text As String = String.Empty
    Public Property LastName As String = String.Empty
    Public Property LastUpdated As Date
    Public Property Location As String = String.Empty
    ''' <summary>
    ''' Paired with MinNumApprovers in ColumnAliases.
    ''' </summary>
    Public Property MinNumberApprovers As Integer
    Public Property Notification As Integer
    Public Property OpenNotificationOnLog As Boolean
    Public Property Phone As String = String.Empty
    Public Property PlanEnd As Date
    Public Property PlanStart As Date
    Public Property PolicyDecisionCompletedDate As Date
    Public Property PolicyDecisionDueDate As Date
    Public Property PolicyID As Integer
    Public Property PolicyName As String = String.Empty
    Public Property PolicyType As Integer
    Public Property PostImplementationReview As String = String.Empty
    Public Property PriorityID As Integer
    Public Property Product As String = String.Empty
    Public Property ProductID As Integer
    Public Property ProductType As String = String.Empty
    Public Property ProductTypeID As Integer
    Public Property QueueID As Integer
    Public Property QueueName As String = String.Empty
    ''' <summary>
    ''' Replaced after a load by the full name of ReceivedByID.
    ''' </summary>
    Public Property ReceivedBy As String = String.Empty
    Public Property ReceivedByID As Integer
    Public Property ReqCompanyID As Integer
    Public Property ReqCompanyIDGUID As String = String.Empty
    Public Property ReqCompanyName As String = String.Empty
    Public Property ReqComputer As String = String.Empty
    Public Property ReqContactID As Integer
    Public Property ReqContactIDGUID As String = String.Empty
    Public Property ReqDepartment As String = String.Empty
    Public Property ReqDivision As String = String.Empty
    Public Property ReqEmail As String = String.Empty
    Public Property ReqFirstName As String = String.Empty
    Public Property ReqJobTitle As String = String.Empty
    Public Property ReqLastName As String = String.Empty
    Public Property ReqLocation As String = String.Empty
    Public Property ReqPhone As String = String.Empty
    Public Property ReqUsername As String = String.Empty
    Public Property ResUserID As Integer
    Public Property Risk As String = String.Empty
    Public Property RiskID As Integer
    Public Property ServiceArea As String = String.Empty
    Public Property ServiceAreaID As Integer
    Public Property SiteID As Integer
    Public Property SkillGroupID As Integer
    Public Property SkillGroupName As String = String.Empty
    Public Property SymptomCode As String = String.Empty
    Public Property SymptomCodeID As Integer
    Public Property SysReplication As Integer
    Public Property TechnicalResources As String = String.Empty
    Public Property Urgency As String = String.Empty
    Public Property UrgencyID As Integer
    ''' <summary>
    ''' Filled from the Email column of tbl_Users for UserID, alongside UserFirstName and
    ''' UserLastName.
    ''' </summary>
    Public Property UserEmail As String = String.Empty
    Public Property UserFirstName As String = String.Empty
    Public Property UserFullName As String = String.Empty
    Public Property UserID As Integer
    Public Property UserLastName As String = String.Empty
    Public Property Username As String = String.Empty

    ''' <summary>Loads the row named by ChangeRequestID. False when there is no such row.</summary>
    Public Function GetChangeRequestDetails() As Boolean
        ' With no row the method returns before the lookups and approvers, so
        ' ChangeRequestApprovers keeps the list it held.
        If Not RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, ChangeRequestID, ColumnAliases) Then Return False
        ' Runs after the load so the IDs it reads come from the row; it replaces the name
        ' properties listed in arrLookups.
        CallNames.FillRecord(ConnectionString, Me)
        ' ChangeRequestStatusID belongs to change requests alone, so its title is looked up here
        ' rather than in CallNames.
        ChangeRequestStatus = RecordStore.LookupText(ConnectionString, "tbl_ChangeRequestStatus", "ChangeRequestStatusTitle", "ChangeRequestStatusID", ChangeRequestStatusID)
        ' Replaces ChangeRequestApprovers with the approval log rows of this ChangeRequestID,
        ' ordered by SeqNum.
        LoadChangeRequestApprovers()
        Return True
    End Function

    ''' <summary>Writes the values to the row named by ChangeRequestID, inserting it when it is new.</summary>
    Public Sub SetChangeRequestDetails()
        ' The sixth argument is False where CallTemplateDetails passes True; this method makes no
        ' call for ChangeRequestApprovers, which SetChangeRequestApprovers writes.
        ChangeRequestID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, ChangeRequestID, False, ColumnAliases)
    End Sub

End Class
