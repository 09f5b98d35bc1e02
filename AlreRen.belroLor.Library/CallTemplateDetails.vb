''' <summary>
''' A call template in tbl_CallTemplates: the call values copied into each call logged from it (by hand or by the scheduler).
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class CallTemplateDetails

    ''' <summary>
    ''' TableName and KeyColumn go with the TemplateID value to both LoadRecord and SaveRecord, so
    ''' load and save address the same row.
    ''' </summary>
    Private Const TableName As String = "tbl_CallTemplates"
    Private Const KeyColumn As String = "TemplateID"
    ''' <summary>
    ''' Semicolon-separated name=name pairs; the right-hand names Problem, ReceivedByID, CallTypeID
    ''' and SkillGroupID are properties of this class, while Subject and GroupID on the left are
    ''' not.
    ''' </summary>
    Private Const ColumnAliases As String = "Subject=Problem;ReceivedBy=ReceivedByID;CallType=CallTypeID;GroupID=SkillGroupID"

    ''' <summary>
    ''' Must be set before GetCallTemplateDetails or SetCallTemplateDetails; both hand it to every
    ''' RecordStore and CallNames call they make.
    ''' </summary>
    Public Property ConnectionString As String = String.Empty
    ''' <summary>
    ''' Filled after a load by CallNames from CallStatusID; the other name and ID pairs below work
    ''' the same way.
    ''' </summary>
    Public Property CallStatus As String = String.Empty
    Public Property CallStatusID As Integer
    Public Property CallType As String = String.Empty
    Public Property CallTypeID As Integer
    Public Property CauseCode As String = String.Empty
    Public Property CauseCodeID As Integer
    Public Property CompanyID As Integer
    Public Property CompanyIDGUID As Integer
    Public Property CompanyName As String = String.Empty
    Public Property Computer As String = String.Empty
    Public Property ContactID As Integer
    Public Property ContactIDGUID As Integer
    Public Property Department As String = String.Empty
    Public Property Description As String = String.Empty
    Public Property Division As String = String.Empty
    Public Property Email As String = String.Empty
    Public Property FirstName As String = String.Empty
    Public Property HDUserFirstName As String = String.Empty
    ''' <summary>
    ''' The "first last" name of HDUserID, set by the second pass of CallNames, while
    ''' HDUserFirstName and HDUserLastName come from its first pass.
    ''' </summary>
    Public Property HDUserFullName As String = String.Empty
    Public Property HDUserID As Integer
    Public Property HDUserLastName As String = String.Empty
    Public Property Impact As String = String.Empty
    Public Property ImpactID As Integer
    Public Property JobTitle As String = String.Empty
    Public Property Key1 As Integer
    ''' <summary>
    ''' Key1Text and Key3Text get names from their keys after a load; Key2 has no text property
    ''' here, so CallNames skips its lookup.
    ''' </summary>
    Public Property Key1Text As String = String.Empty
    Public Property Key2 As Integer
    Public Property Key3 As Integer
    Public Property Key3Text As String = String.Empty
    Public Property LastName As String = String.Empty
    Public Property Location As String = String.Empty
    Public Property Phone As String = String.Empty
    Public Property PriorityID As Integer
    Public Property Problem As String = String.Empty
    Public Property Product As String = String.Empty
    Public Property ProductID As Integer
    Public Property ProductType As String = String.Empty
    Public Property ProductTypeID As Integer
    Public Property QueueID As Integer
    Public Property QueueName As String = String.Empty
    ''' <summary>
    ''' After a load this holds the full name of ReceivedByID, replacing whatever it held.
    ''' </summary>
    Public Property ReceivedBy As String = String.Empty
    Public Property ReceivedByID As Integer
    Public Property ReqCompanyID As Integer
    Public Property ReqCompanyIDGUID As Integer
    Public Property ReqCompanyName As String = String.Empty
    Public Property ReqComputer As String = String.Empty
    Public Property ReqContactID As Integer
    Public Property ReqContactIDGUID As Integer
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
    Public Property SkillGroupName As String = String.Empty
    Public Property Solution As String = String.Empty
    Public Property SolutionType As String = String.Empty
    Public Property SolutionTypeID As Integer
    Public Property SymptomCode As String = String.Empty
    Public Property SymptomCodeID As Integer
    ''' <summary>
    ''' Selects the row for both load and save; SetCallTemplateDetails overwrites it with the key
    ''' SaveRecord returns.
    ''' </summary>
    Public Property TemplateID As Integer
    Public Property TemplateName As String = String.Empty
    Public Property Urgency As String = String.Empty
    Public Property UrgencyID As Integer
    Public Property UserFirstName As String = String.Empty
    Public Property UserFullName As String = String.Empty
    Public Property UserID As Integer
    Public Property UserLastName As String = String.Empty
    Public Property Username As String = String.Empty

    ''' <summary>Loads the row named by TemplateID. False when there is no such row.</summary>
    Public Function GetCallTemplateDetails() As Boolean
        ' LoadRecord runs first so the IDs are in place for the lookups; when it fails the method
        ' returns before any lookup, leaving the names as they were.
        If Not RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, TemplateID, ColumnAliases) Then Return False
        ' Overwrites each name property of this class that CallNames knows, so names set by hand
        ' before the load are lost.
        CallNames.FillRecord(ConnectionString, Me)
        Return True
    End Function

    ''' <summary>Writes the values to the row named by TemplateID, inserting it when it is new. Returns the TemplateID.</summary>
    Public Function SetCallTemplateDetails() As Integer
        ' Storing the returned key lets a following GetCallTemplateDetails load the row just
        ' written.
        TemplateID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, TemplateID, True, ColumnAliases)
        Return TemplateID
    End Function

End Class
