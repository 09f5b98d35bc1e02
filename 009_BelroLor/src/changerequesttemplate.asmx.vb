' Returns one stored change request template, looked up by ID through
' ChangeRequestTemplateDetails, as an XML document rooted at ChangeRequestTemplate with a single
' TemplateData child. Each call copies the connection string from GlobalSettings and loads the
' template. It then escapes the plain text properties in place with XMLSafe, concatenates every
' field into one string and parses it. Besides the contact and classification fields, the output
' carries planning, time and cost values, impact and justification text, and policy and approval
' details. Five long text fields go into CDATA sections with any ]]> split; the remaining values
' are written either escaped or as their string form.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml
Imports AlreRen.belroLor.Library

<System.Web.Services.WebService(Namespace:="http://alreren.com/webservices/")> _
Public Class changerequesttemplate
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Overwritten from GlobalSettings.Region on each call to ChangeRequestTemplate.
    ''' </summary>
    Private intRegion As Integer = 0
    ''' <summary>
    ''' Created along with each service instance. ChangeRequestTemplate reads the connection string
    ''' and the region from it.
    ''' </summary>
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Disposes the designer container only on an explicit dispose (disposing is True), then hands
    ''' off to the base class in either case.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Returns the change request template with the given ID, built from the properties of the
    ''' ChangeRequestTemplateDetails object after it has loaded.
    ''' </summary>
    <WebMethod()> _
    Public Function ChangeRequestTemplate(ByVal intTemplateID As Int32) As XmlDocument
        Dim oCRTD As New ChangeRequestTemplateDetails
        Dim xDoc As New XmlDocument
        Dim strXML As String = String.Empty
        Dim strDate As String = String.Empty

        ' ConnectionString and TemplateID are assigned before GetChangeRequestTemplateDetails
        ' runs, and every template property below is read only after that load.
        oCRTD.ConnectionString = oGlobalSettings.ConnectionString
        oCRTD.TemplateID = intTemplateID
        oCRTD.GetChangeRequestTemplateDetails()

        intRegion = oGlobalSettings.Region

        'Get the date/time value based on the time zone
        Select Case intRegion
            Case 1 'United States
                strDate = Format$(Now, "MM/dd/yyyy")
            Case 2 'Australia
                strDate = Format$(Now, "dd/MM/yyyy")
            Case Else
                strDate = Format$(Now, "dd/MM/yyyy")
        End Select

        ' Each text property is overwritten with its escaped form, so from here on oCRTD holds
        ' escaped values. Passing any of them through XMLSafe a second time would turn &amp; into
        ' &amp;amp;.
        oCRTD.TemplateName = XMLSafe(oCRTD.TemplateName)
        oCRTD.ChangeRequest = XMLSafe(oCRTD.ChangeRequest)
        oCRTD.CompanyName = XMLSafe(oCRTD.CompanyName)
        oCRTD.JobTitle = XMLSafe(oCRTD.JobTitle)
        oCRTD.FirstName = XMLSafe(oCRTD.FirstName)
        oCRTD.LastName = XMLSafe(oCRTD.LastName)
        oCRTD.Email = XMLSafe(oCRTD.Email)
        oCRTD.Phone = XMLSafe(oCRTD.Phone)
        oCRTD.Division = XMLSafe(oCRTD.Division)
        oCRTD.Department = XMLSafe(oCRTD.Department)
        oCRTD.Location = XMLSafe(oCRTD.Location)
        oCRTD.Computer = XMLSafe(oCRTD.Computer)
        oCRTD.Username = XMLSafe(oCRTD.Username)

        ' The Req-prefixed text properties get the same escaping as the ones above.
        oCRTD.ReqCompanyName = XMLSafe(oCRTD.ReqCompanyName)
        oCRTD.ReqJobTitle = XMLSafe(oCRTD.ReqJobTitle)
        oCRTD.ReqFirstName = XMLSafe(oCRTD.ReqFirstName)
        oCRTD.ReqLastName = XMLSafe(oCRTD.ReqLastName)
        oCRTD.ReqEmail = XMLSafe(oCRTD.ReqEmail)
        oCRTD.ReqPhone = XMLSafe(oCRTD.ReqPhone)
        oCRTD.ReqDivision = XMLSafe(oCRTD.ReqDivision)
        oCRTD.ReqDepartment = XMLSafe(oCRTD.ReqDepartment)
        oCRTD.ReqLocation = XMLSafe(oCRTD.ReqLocation)
        oCRTD.ReqComputer = XMLSafe(oCRTD.ReqComputer)
        oCRTD.ReqUsername = XMLSafe(oCRTD.ReqUsername)

        ' BusinessProductivityLoss and the policy and approval names are escaped as well. The
        ' plan, actual, estimate, date and count values used further down are not passed through
        ' XMLSafe.
        oCRTD.BusinessProductivityLoss = XMLSafe(oCRTD.BusinessProductivityLoss)
        oCRTD.PolicyName = XMLSafe(oCRTD.PolicyName)
        oCRTD.PolicyType = XMLSafe(oCRTD.PolicyType)
        oCRTD.ApprovalStatus = XMLSafe(oCRTD.ApprovalStatus)

        ' Description, BusinessImpactAnalysis, TechnicalResources, Justification and
        ' PostImplementationReview are wrapped in CDATA rather than escaped. A CDATA section
        ' cannot contain ]]>, so each occurrence is split across two sections. For example, a]]>b
        ' becomes a]]]]><![CDATA[>b, which a parser reads back as a]]>b. Values appended without
        ' ToString, such as PlanStart, EstimatedCost or MinNumberApprovers, are converted to text
        ' by the & operator.
        strXML = "<TemplateData>" & _
                 "<TemplateName>" & oCRTD.TemplateName & "</TemplateName>" & _
                 "<ChangeRequest>" & oCRTD.ChangeRequest & "</ChangeRequest>" & _
                 "<Description><![CDATA[" & Replace(oCRTD.Description, "]]>", "]]]]><![CDATA[>") & "]]></Description>" & _
                 "<ChangeRequestTypeID>" & oCRTD.ChangeRequestTypeID.ToString & "</ChangeRequestTypeID>" & _
                 "<ReceivedByID>" & oCRTD.ReceivedByID.ToString & "</ReceivedByID>" & _
                 "<QueueID>" & oCRTD.QueueID.ToString & "</QueueID>" & _
                 "<SkillGroupID>" & oCRTD.SkillGroupID.ToString & "</SkillGroupID>" & _
                 "<UserID>" & oCRTD.UserID.ToString & "</UserID>" & _
                 "<PriorityID>" & oCRTD.PriorityID.ToString & "</PriorityID>" & _
                 "<Key1>" & oCRTD.Key1.ToString & "</Key1>" & _
                 "<Key2>" & oCRTD.Key2.ToString & "</Key2>" & _
                 "<Key3>" & oCRTD.Key3.ToString & "</Key3>" & _
                 "<UrgencyID>" & oCRTD.UrgencyID.ToString & "</UrgencyID>" & _
                 "<RiskID>" & oCRTD.RiskID.ToString & "</RiskID>" & _
                 "<ServiceAreaID>" & oCRTD.ServiceAreaID.ToString & "</ServiceAreaID>" & _
                 "<ProductTypeID>" & oCRTD.ProductTypeID.ToString & "</ProductTypeID>" & _
                 "<ProductID>" & oCRTD.ProductID.ToString & "</ProductID>" & _
                 "<ImpactID>" & oCRTD.ImpactID.ToString & "</ImpactID>" & _
                 "<SymptomCodeID>" & oCRTD.SymptomCodeID.ToString & "</SymptomCodeID>" & _
                 "<CauseCodeID>" & oCRTD.CauseCodeID.ToString & "</CauseCodeID>" & _
                 "<CompanyID>" & oCRTD.CompanyID.ToString & "</CompanyID>" & _
                 "<ContactID>" & oCRTD.ContactID.ToString & "</ContactID>" & _
                 "<CompanyIDGUID>" & oCRTD.CompanyIDGUID & "</CompanyIDGUID>" & _
                 "<ContactIDGUID>" & oCRTD.ContactIDGUID & "</ContactIDGUID>" & _
                 "<CompanyName>" & oCRTD.CompanyName & "</CompanyName>" & _
                 "<JobTitle>" & oCRTD.JobTitle & "</JobTitle>" & _
                 "<FirstName>" & oCRTD.FirstName & "</FirstName>" & _
                 "<LastName>" & oCRTD.LastName & "</LastName>" & _
                 "<Email>" & oCRTD.Email & "</Email>" & _
                 "<Phone>" & oCRTD.Phone & "</Phone>" & _
                 "<Division>" & oCRTD.Division & "</Division>" & _
                 "<Department>" & oCRTD.Department & "</Department>" & _
                 "<Location>" & oCRTD.Location & "</Location>" & _
                 "<Computer>" & oCRTD.Computer & "</Computer>" & _
                 "<Username>" & oCRTD.Username & "</Username>" & _
                 "<ReqCompanyID>" & oCRTD.ReqCompanyID.ToString & "</ReqCompanyID>" & _
                 "<ReqContactID>" & oCRTD.ReqContactID.ToString & "</ReqContactID>" & _
                 "<ReqCompanyIDGUID>" & oCRTD.ReqCompanyIDGUID & "</ReqCompanyIDGUID>" & _
                 "<ReqContactIDGUID>" & oCRTD.ReqContactIDGUID & "</ReqContactIDGUID>" & _
                 "<ReqCompanyName>" & oCRTD.ReqCompanyName & "</ReqCompanyName>" & _
                 "<ReqJobTitle>" & oCRTD.ReqJobTitle & "</ReqJobTitle>" & _
                 "<ReqFirstName>" & oCRTD.ReqFirstName & "</ReqFirstName>" & _
                 "<ReqLastName>" & oCRTD.ReqLastName & "</ReqLastName>" & _
                 "<ReqEmail>" & oCRTD.ReqEmail & "</ReqEmail>" & _
                 "<ReqPhone>" & oCRTD.ReqPhone & "</ReqPhone>" & _
                 "<ReqDivision>" & oCRTD.ReqDivision & "</ReqDivision>" & _
                 "<ReqDepartment>" & oCRTD.ReqDepartment & "</ReqDepartment>" & _
                 "<ReqLocation>" & oCRTD.ReqLocation & "</ReqLocation>" & _
                 "<ReqComputer>" & oCRTD.ReqComputer & "</ReqComputer>" & _
                 "<ReqUsername>" & oCRTD.ReqUsername & "</ReqUsername>" & _
                 "<PlanStart>" & oCRTD.PlanStart & "</PlanStart>" & _
                 "<PlanEnd>" & oCRTD.PlanEnd & "</PlanEnd>" & _
                 "<ActualStart>" & oCRTD.ActualStart & "</ActualStart>" & _
                 "<ActualEnd>" & oCRTD.ActualEnd & "</ActualEnd>" & _
                 "<EstimatedTime>" & oCRTD.EstimatedTime & "</EstimatedTime>" & _
                 "<EstimatedCost>" & oCRTD.EstimatedCost & "</EstimatedCost>" & _
                 "<ActualTime>" & oCRTD.ActualTime & "</ActualTime>" & _
                 "<ActualCost>" & oCRTD.ActualCost & "</ActualCost>" & _
                 "<BusinessImpactAnalysis><![CDATA[" & Replace(oCRTD.BusinessImpactAnalysis, "]]>", "]]]]><![CDATA[>") & "]]></BusinessImpactAnalysis>" & _
                 "<BusinessProductivityLoss>" & oCRTD.BusinessProductivityLoss & "</BusinessProductivityLoss>" & _
                 "<TechnicalResources><![CDATA[" & Replace(oCRTD.TechnicalResources, "]]>", "]]]]><![CDATA[>") & "]]></TechnicalResources>" & _
                 "<JustificationCodeID>" & oCRTD.JustificationCodeID & "</JustificationCodeID>" & _
                 "<Justification><![CDATA[" & Replace(oCRTD.Justification, "]]>", "]]]]><![CDATA[>") & "]]></Justification>" & _
                 "<PostImplementationReview><![CDATA[" & Replace(oCRTD.PostImplementationReview, "]]>", "]]]]><![CDATA[>") & "]]></PostImplementationReview>" & _
                 "<PolicyName>" & oCRTD.PolicyName & "</PolicyName>" & _
                 "<PolicyType>" & oCRTD.PolicyType & "</PolicyType>" & _
                 "<ApprovalStatusID>" & oCRTD.ApprovalStatusID & "</ApprovalStatusID>" & _
                 "<ApprovalStatus>" & oCRTD.ApprovalStatus & "</ApprovalStatus>" & _
                 "<PolicyDecisionDueDate>" & oCRTD.PolicyDecisionDueDate & "</PolicyDecisionDueDate>" & _
                 "<PolicyDecisionCompletedDate>" & oCRTD.PolicyDecisionCompletedDate & "</PolicyDecisionCompletedDate>" & _
                 "<MinNumberApprovers>" & oCRTD.MinNumberApprovers & "</MinNumberApprovers>" & _
                 "</TemplateData>"

        ' Wrapping TemplateData in ChangeRequestTemplate gives the document its single root
        ' element.
        strXML = "<ChangeRequestTemplate>" & strXML & "</ChangeRequestTemplate>"

        ' LoadXml parses the whole concatenated string at once, so a single malformed field makes
        ' the entire call fail.
        xDoc.LoadXml(strXML)
        ChangeRequestTemplate = xDoc
    End Function

    ''' <summary>
    ''' Escapes element text with &amp; handled first, so entities added by the later replacements
    ''' are not escaped again. For example, R&amp;D&lt;2&gt; becomes R&amp;amp;D&amp;lt;2&amp;gt;.
    ''' Quotes are not touched.
    ''' </summary>
    Public Function XMLSafe(ByVal strTextData As String) As String
        strTextData = Replace(strTextData, "&", "&amp;")
        strTextData = Replace(strTextData, ">", "&gt;")
        strTextData = Replace(strTextData, "<", "&lt;")
        XMLSafe = strTextData
    End Function

End Class
