''' <summary>
''' A problem template in tbl_ProblemTemplates.
''' Values set before a save are written to the columns of the same name (or the column named in
''' ColumnAliases); values read after a load come from the row.
''' </summary>
Partial Public Class ProblemTemplateDetails

    Private Const TableName As String = "tbl_ProblemTemplates"
    ''' <summary>
    ''' GetProblemTemplateDetails and SetProblemTemplateDetails both address the row by the current
    ''' value of the TemplateID property.
    ''' </summary>
    Private Const KeyColumn As String = "TemplateID"
    ''' <summary>
    ''' No alias pairs are listed, so Problem and SkillGroupID pair with columns of those names
    ''' here, unlike ProblemDetails, where they map to Subject and GroupID.
    ''' </summary>
    Private Const ColumnAliases As String = ""

    Public Property ConnectionString As String = String.Empty
    Public Property BusinessImpactAnalysis As String = String.Empty
    Public Property BusinessProductivityLoss As String = String.Empty
    Public Property CauseCodeID As Integer
    Public Property CompanyID As Integer
    Public Property CompanyIDGUID As String = String.Empty
    Public Property CompanyName As String = String.Empty
    Public Property Computer As String = String.Empty
    Public Property ContactID As Integer
    Public Property ContactIDGUID As String = String.Empty
    Public Property Department As String = String.Empty
    Public Property Description As String = String.Empty
    Public Property Division As String = String.Empty
    Public Property Email As String = String.Empty
    Public Property FirstName As String = String.Empty
    Public Property ImpactID As Integer
    Public Property JobTitle As String = String.Empty
    Public Property Key1 As Integer
    Public Property Key2 As Integer
    Public Property Key3 As Integer
    Public Property LastName As String = String.Empty
    Public Property Location As String = String.Empty
    Public Property Phone As String = String.Empty
    Public Property PriorityID As Integer
    Public Property Problem As String = String.Empty
    Public Property ProblemTypeID As Integer
    Public Property ProductID As Integer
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
    Public Property RiskID As Integer
    Public Property ServiceAreaID As Integer
    Public Property SkillGroupID As Integer
    Public Property Solution As String = String.Empty
    Public Property SolutionTypeID As Integer
    Public Property SymptomCodeID As Integer
    Public Property TechnicalResources As String = String.Empty
    ''' <summary>
    ''' Zero until a caller sets it or a save runs; SetProblemTemplateDetails overwrites it with the
    ''' key of the row written.
    ''' </summary>
    Public Property TemplateID As Integer
    ''' <summary>
    ''' Together with TemplateID, the only property here that has no namesake on ProblemDetails.
    ''' </summary>
    Public Property TemplateName As String = String.Empty
    Public Property UrgencyID As Integer
    Public Property UserID As Integer
    Public Property Username As String = String.Empty

    ''' <summary>Loads the row named by TemplateID. False when there is no such row.</summary>
    Public Function GetProblemTemplateDetails() As Boolean
        ' Returns LoadRecord's result directly. Unlike GetProblemDetails, no name or status
        ' lookups run afterwards.
        Return RecordStore.LoadRecord(Me, ConnectionString, TableName, KeyColumn, TemplateID, ColumnAliases)
    End Function

    ''' <summary>Writes the values to the row named by TemplateID, inserting it when it is new. Returns the TemplateID.</summary>
    Public Function SetProblemTemplateDetails() As Integer
        ' Passes True where SetProblemDetails passes False. The returned key replaces TemplateID
        ' before it is handed back.
        TemplateID = RecordStore.SaveRecord(Me, ConnectionString, TableName, KeyColumn, TemplateID, True, ColumnAliases)
        ' Returning the key lets a caller that saved a new template address it without reading the
        ' property again.
        Return TemplateID
    End Function

End Class
