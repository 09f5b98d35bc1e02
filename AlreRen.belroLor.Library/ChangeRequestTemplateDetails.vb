''' <summary>
''' A change request template in tbl_ChangeRequestTemplates.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class ChangeRequestTemplateDetails

    ''' <summary>
    ''' Both RecordStore calls receive TableName, KeyColumn and ColumnAliases unchanged, so a load
    ''' and a save always address the same table and key column.
    ''' </summary>
    Private Const TableName As String = "tbl_ChangeRequestTemplates"
    ''' <summary>
    ''' The value matched against this column is the TemplateID property, which both the load and
    ''' the save pass.
    ''' </summary>
    Private Const KeyColumn As String = "TemplateID"
    ''' <summary>
    ''' Being empty, it renames no property. A property whose column has another name would need an
    ''' entry in the Column=Property form that CloseConfirmation uses.
    ''' </summary>
    Private Const ColumnAliases As String = ""

    ''' <summary>
    ''' Both methods pass this straight to RecordStore. It stays empty unless the caller sets it
    ''' before calling either one.
    ''' </summary>
    Public Property ConnectionString As String = String.Empty
    ''' <summary>
    ''' Numeric and Date properties start at their type defaults (0, and Date's default value),
    ''' while String properties start as String.Empty rather than Nothing.
    ''' </summary>
    Public Property ActualCost As Decimal
    Public Property ActualEnd As Date
    Public Property ActualStart As Date
    Public Property ActualTime As Integer
    ''' <summary>
    ''' ApprovalStatus and ApprovalStatusID, like the other text and ID pairs here, are separate
    ''' properties; nothing in this class keeps them in step.
    ''' </summary>
    Public Property ApprovalStatus As String = String.Empty
    Public Property ApprovalStatusID As Integer
    Public Property BusinessImpactAnalysis As String = String.Empty
    Public Property BusinessProductivityLoss As String = String.Empty
    Public Property CauseCode As String = String.Empty
    Public Property CauseCodeID As Integer
    Public Property ChangeRequest As String = String.Empty
    Public Property ChangeRequestTypeID As Integer
    Public Property CompanyID As Integer
    ''' <summary>
    ''' The GUID columns are held as text, not as Guid values.
    ''' </summary>
    Public Property CompanyIDGUID As String = String.Empty
    Public Property CompanyName As String = String.Empty
    Public Property Computer As String = String.Empty
    Public Property ContactID As Integer
    Public Property ContactIDGUID As String = String.Empty
    Public Property Department As String = String.Empty
    Public Property Description As String = String.Empty
    Public Property Division As String = String.Empty
    Public Property Email As String = String.Empty
    Public Property EstimatedCost As Decimal
    Public Property EstimatedTime As Integer
    Public Property FirstName As String = String.Empty
    Public Property Impact As String = String.Empty
    Public Property ImpactID As Integer
    Public Property JobTitle As String = String.Empty
    Public Property Justification As String = String.Empty
    Public Property JustificationCode As String = String.Empty
    Public Property JustificationCodeID As Integer
    Public Property Key1 As Integer
    Public Property Key2 As Integer
    Public Property Key3 As Integer
    Public Property LastName As String = String.Empty
    Public Property Location As String = String.Empty
    Public Property MinNumberApprovers As Integer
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
    Public Property Risk As String = String.Empty
    Public Property RiskID As Integer
    Public Property ServiceArea As String = String.Empty
    Public Property ServiceAreaID As Integer
    Public Property SkillGroupID As Integer
    Public Property SymptomCode As String = String.Empty
    Public Property SymptomCodeID As Integer
    Public Property TechnicalResources As String = String.Empty
    ''' <summary>
    ''' This is the input of both methods, and after a save it holds the key the save returned.
    ''' </summary>
    Public Property TemplateID As Integer
    Public Property TemplateName As String = String.Empty
    Public Property Urgency As String = String.Empty
    Public Property UrgencyID As Integer
    Public Property UserID As Integer
    Public Property Username As String = String.Empty

    ''' <summary>Loads the row named by TemplateID. False when there is no such row.</summary>
    Public Function GetChangeRequestTemplateDetails() As Boolean
        ' Me is handed over so the loaded row's values can reach this object's properties. The
        ' Boolean result is passed back unchanged.
        Return RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, TemplateID, ColumnAliases)
    End Function

    ''' <summary>Writes the values to the row named by TemplateID, inserting it when it is new. Returns the TemplateID.</summary>
    Public Function SetChangeRequestTemplateDetails() As Integer
        ' Writing the returned key back means that after a new row is inserted, a second call on
        ' the same object addresses that row instead of inserting another.
        TemplateID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, TemplateID, True, ColumnAliases)
        ' The caller gets the same value now held in TemplateID.
        Return TemplateID
    End Function

End Class
