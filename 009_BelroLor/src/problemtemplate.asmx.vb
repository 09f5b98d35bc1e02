' Returns a problem template as XML. ProblemTemplate loads a ProblemTemplateDetails object by ID
' using the connection string from GlobalSettings. It escapes the plain-text caller and requester
' fields with XMLSafe. The long text fields go into CDATA sections after CDataSafe splits any
' "]]>" inside them. The <TemplateData> element is wrapped in a <ProblemTemplate> root and loaded
' into an XmlDocument; numeric IDs are written with ToString and GUID strings unchanged.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel

Imports System.Xml
Imports AlreRen.BelroLor.Library

<WebService(Namespace:="http://servicedesk.example/webservices/")> _
Public Class problemtemplate
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Overwritten from GlobalSettings.Region on every ProblemTemplate call, where it only selects
    ''' the date format.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim oGlobalSettings As New AlreRen.BelroLor.Library.GlobalSettings

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        components = New System.ComponentModel.Container()
    End Sub

    Private components As IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    <WebMethod()> _
    Public Function ProblemTemplate(intTemplateID As Integer) As XmlDocument
        Dim objTemplate As New AlreRen.BelroLor.Library.ProblemTemplateDetails
        Dim template As New XmlDocument
        Dim strTemplate As String = String.Empty
        Dim strDate As String = String.Empty

        ' Here the connection string comes from GlobalSettings rather than AppConfiguration.
        ' ConnectionString and TemplateID must be set before GetProblemTemplateDetails fills the
        ' properties read below.
        objTemplate.ConnectionString = oGlobalSettings.ConnectionString
        objTemplate.TemplateID = intTemplateID
        objTemplate.GetProblemTemplateDetails()

        intRegion = oGlobalSettings.Region
        'setup datetime
        Select Case intRegion
            Case 1
                strDate = Format(Now, "MM/dd/yyyy")
            Case 2
                strDate = Format(Now, "dd/MM/yyyy")
            Case Else
                strDate = Format(Now, "dd/MM/yyyy")
        End Select

        ' Each escaped value replaces the property on objTemplate, so the object holds
        ' entity-encoded text afterwards.
        objTemplate.TemplateName = XMLSafe(objTemplate.TemplateName)
        objTemplate.Problem = XMLSafe(objTemplate.Problem)
        objTemplate.CompanyName = XMLSafe(objTemplate.CompanyName)
        objTemplate.JobTitle = XMLSafe(objTemplate.JobTitle)
        objTemplate.FirstName = XMLSafe(objTemplate.FirstName)
        objTemplate.LastName = XMLSafe(objTemplate.LastName)
        objTemplate.Email = XMLSafe(objTemplate.Email)
        objTemplate.Phone = XMLSafe(objTemplate.Phone)
        objTemplate.Division = XMLSafe(objTemplate.Division)
        objTemplate.Department = XMLSafe(objTemplate.Department)
        objTemplate.Location = XMLSafe(objTemplate.Location)
        objTemplate.Computer = XMLSafe(objTemplate.Computer)
        objTemplate.Username = XMLSafe(objTemplate.Username)
        objTemplate.ReqCompanyName = XMLSafe(objTemplate.ReqCompanyName)
        objTemplate.ReqJobTitle = XMLSafe(objTemplate.ReqJobTitle)
        objTemplate.ReqFirstName = XMLSafe(objTemplate.ReqFirstName)
        objTemplate.ReqLastName = XMLSafe(objTemplate.ReqLastName)
        objTemplate.ReqEmail = XMLSafe(objTemplate.ReqEmail)
        objTemplate.ReqPhone = XMLSafe(objTemplate.ReqPhone)
        objTemplate.ReqDivision = XMLSafe(objTemplate.ReqDivision)
        objTemplate.ReqDepartment = XMLSafe(objTemplate.ReqDepartment)
        objTemplate.ReqLocation = XMLSafe(objTemplate.ReqLocation)
        objTemplate.ReqComputer = XMLSafe(objTemplate.ReqComputer)
        objTemplate.ReqUsername = XMLSafe(objTemplate.ReqUsername)
        objTemplate.BusinessProductivityLoss = XMLSafe(objTemplate.BusinessProductivityLoss)

        ' Description, BusinessImpactAnalysis and TechnicalResources pass through CDataSafe into
        ' CDATA, so their markup is kept as text. The ID and GUID values are concatenated without
        ' escaping.
        strTemplate = "<TemplateData><TemplateName>" + objTemplate.TemplateName _
            & "</TemplateName><Problem>" + objTemplate.Problem _
            & "</Problem><Description><![CDATA[" + CDataSafe(objTemplate.Description) _
            & "]]></Description><ProblemTypeID>" + objTemplate.ProblemTypeID.ToString _
            & "</ProblemTypeID><ReceivedByID>" + objTemplate.ReceivedByID.ToString _
            & "</ReceivedByID><QueueID>" + objTemplate.QueueID.ToString _
            & "</QueueID><SkillGroupID>" + objTemplate.SkillGroupID.ToString _
            & "</SkillGroupID><UserID>" + objTemplate.UserID.ToString _
            & "</UserID><PriorityID>" + objTemplate.PriorityID.ToString _
            & "</PriorityID><Key1>" + objTemplate.Key1.ToString _
            & "</Key1><Key2>" + objTemplate.Key2.ToString _
            & "</Key2><Key3>" + objTemplate.Key3.ToString _
            & "</Key3><UrgencyID>" + objTemplate.UrgencyID.ToString _
            & "</UrgencyID><RiskID>" + objTemplate.RiskID.ToString _
            & "</RiskID><ServiceAreaID>" + objTemplate.ServiceAreaID.ToString _
            & "</ServiceAreaID><ProductTypeID>" + objTemplate.ProductTypeID.ToString _
            & "</ProductTypeID><ProductID>" + objTemplate.ProductID.ToString _
            & "</ProductID><ImpactID>" + objTemplate.ImpactID.ToString _
            & "</ImpactID><SymptomCodeID>" + objTemplate.SymptomCodeID.ToString _
            & "</SymptomCodeID><CauseCodeID>" + objTemplate.CauseCodeID.ToString _
            & "</CauseCodeID><CompanyID>" + objTemplate.CompanyID.ToString _
            & "</CompanyID><ContactID>" + objTemplate.ContactID.ToString _
            & "</ContactID><CompanyIDGUID>" + objTemplate.CompanyIDGUID _
            & "</CompanyIDGUID><ContactIDGUID>" + objTemplate.ContactIDGUID _
            & "</ContactIDGUID><CompanyName>" + objTemplate.CompanyName _
            & "</CompanyName><JobTitle>" + objTemplate.JobTitle _
            & "</JobTitle><FirstName>" + objTemplate.FirstName _
            & "</FirstName><LastName>" + objTemplate.LastName _
            & "</LastName><Email>" + objTemplate.Email _
            & "</Email><Phone>" + objTemplate.Phone _
            & "</Phone><Division>" + objTemplate.Division _
            & "</Division><Department>" + objTemplate.Department _
            & "</Department><Location>" + objTemplate.Location _
            & "</Location><Computer>" + objTemplate.Computer _
            & "</Computer><Username>" + objTemplate.Username _
            & "</Username><ReqCompanyID>" + objTemplate.ReqCompanyID.ToString _
            & "</ReqCompanyID><ReqContactID>" + objTemplate.ReqContactID.ToString _
            & "</ReqContactID><ReqCompanyIDGUID>" + objTemplate.ReqCompanyIDGUID _
            & "</ReqCompanyIDGUID><ReqContactIDGUID>" + objTemplate.ReqContactIDGUID _
            & "</ReqContactIDGUID><ReqCompanyName>" + objTemplate.ReqCompanyName _
            & "</ReqCompanyName><ReqJobTitle>" + objTemplate.ReqJobTitle _
            & "</ReqJobTitle><ReqFirstName>" + objTemplate.ReqFirstName _
            & "</ReqFirstName><ReqLastName>" + objTemplate.ReqLastName _
            & "</ReqLastName><ReqEmail>" + objTemplate.ReqEmail _
            & "</ReqEmail><ReqPhone>" + objTemplate.ReqPhone _
            & "</ReqPhone><ReqDivision>" + objTemplate.ReqDivision _
            & "</ReqDivision><ReqDepartment>" + objTemplate.ReqDepartment _
            & "</ReqDepartment><ReqLocation>" + objTemplate.ReqLocation _
            & "</ReqLocation><ReqComputer>" + objTemplate.ReqComputer _
            & "</ReqComputer><ReqUsername>" + objTemplate.ReqUsername _
            & "</ReqUsername><BusinessImpactAnalysis><![CDATA[" + CDataSafe(objTemplate.BusinessImpactAnalysis) _
            & "]]></BusinessImpactAnalysis><BusinessProductivityLoss>" + objTemplate.BusinessProductivityLoss _
            & "</BusinessProductivityLoss><TechnicalResources><![CDATA[" + CDataSafe(objTemplate.TechnicalResources) _
            & "]]></TechnicalResources></TemplateData>"
        ' LoadXml needs a single root, here <ProblemTemplate> around <TemplateData>.
        strTemplate = "<ProblemTemplate>" + strTemplate + "</ProblemTemplate>"
        template.LoadXml(strTemplate)
        Return template
    End Function

    ''' <summary>
    ''' Replaces &amp; first, then &gt; and &lt;, so "R&amp;D &lt;x&gt;" becomes "R&amp;amp;D
    ''' &lt;x&gt;", then "R&amp;amp;D &lt;x&amp;gt;", and finally "R&amp;amp;D &amp;lt;x&amp;gt;".
    ''' </summary>
    Function XMLSafe(ByVal strTextData As String) As String
        strTextData = Replace(strTextData, "&", "&amp;")
        strTextData = Replace(strTextData, ">", "&gt;")
        strTextData = Replace(strTextData, "<", "&lt;")
        Return strTextData
    End Function

    ''' <summary>
    ''' A literal "]]&gt;" would end the CDATA section early, so each one is split across two
    ''' sections. For example, "a]]&gt;b" becomes "a]]]]&gt;&lt;![CDATA[&gt;b", and inside
    ''' &lt;![CDATA[...]]&gt; that parses back to the text "a]]&gt;b".
    ''' </summary>
    Private Function CDataSafe(ByVal strTextData As String) As String
        Return Replace(strTextData, "]]>", "]]]]><![CDATA[>")
    End Function

End Class
