' Returns one stored call template, looked up by ID through CallTemplateDetails, as an XML
' document rooted at CallTemplate with a single TemplateData child. Each call copies the
' connection string from a GlobalSettings instance, loads the template, escapes the plain text
' properties in place with XMLSafe, then concatenates every field into one XML string. Long free
' text (Description and Solution) goes into CDATA sections instead of being escaped, and numeric
' IDs are written with ToString. The string is parsed with LoadXml, so text that does not form
' well-formed XML raises an XmlException instead of being returned.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml
Imports AlreRen.belroLor.Library

<System.Web.Services.WebService(Namespace:="http://alreren.com/webservices/")> _
Public Class calltemplate
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Overwritten from GlobalSettings.Region on each call to CallTemplate.
    ''' </summary>
    Private intRegion As Integer = 0
    ''' <summary>
    ''' Created along with each service instance. CallTemplate reads both the connection string and
    ''' the region from it.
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
    ''' Returns the template with the given ID, built from the properties of the CallTemplateDetails
    ''' object after it has loaded.
    ''' </summary>
    <WebMethod()> _
    Public Function CallTemplate(ByVal intTemplateID As Int32) As XmlDocument
        Dim oCTD As New AlreRen.belroLor.Library.CallTemplateDetails
        Dim xDoc As New XmlDocument
        Dim strXML As String = String.Empty
        Dim strDate As String = String.Empty

        ' ConnectionString and TemplateID are assigned before GetCallTemplateDetails runs, and
        ' every template property below is read only after that load.
        oCTD.ConnectionString = oGlobalSettings.ConnectionString
        oCTD.TemplateID = intTemplateID
        oCTD.GetCallTemplateDetails()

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

        ' Each text property is overwritten with its escaped form, so from here on oCTD holds
        ' escaped values. Passing any of them through XMLSafe a second time would turn &amp; into
        ' &amp;amp;.
        oCTD.TemplateName = XMLSafe(oCTD.TemplateName)
        oCTD.Problem = XMLSafe(oCTD.Problem)
        oCTD.CompanyName = XMLSafe(oCTD.CompanyName)
        oCTD.JobTitle = XMLSafe(oCTD.JobTitle)
        oCTD.FirstName = XMLSafe(oCTD.FirstName)
        oCTD.LastName = XMLSafe(oCTD.LastName)
        oCTD.Email = XMLSafe(oCTD.Email)
        oCTD.Phone = XMLSafe(oCTD.Phone)
        oCTD.Division = XMLSafe(oCTD.Division)
        oCTD.Department = XMLSafe(oCTD.Department)
        oCTD.Location = XMLSafe(oCTD.Location)
        oCTD.Computer = XMLSafe(oCTD.Computer)
        oCTD.Username = XMLSafe(oCTD.Username)

        ' The Req-prefixed text properties get the same escaping as the ones above.
        oCTD.ReqCompanyName = XMLSafe(oCTD.ReqCompanyName)
        oCTD.ReqJobTitle = XMLSafe(oCTD.ReqJobTitle)
        oCTD.ReqFirstName = XMLSafe(oCTD.ReqFirstName)
        oCTD.ReqLastName = XMLSafe(oCTD.ReqLastName)
        oCTD.ReqEmail = XMLSafe(oCTD.ReqEmail)
        oCTD.ReqPhone = XMLSafe(oCTD.ReqPhone)
        oCTD.ReqDivision = XMLSafe(oCTD.ReqDivision)
        oCTD.ReqDepartment = XMLSafe(oCTD.ReqDepartment)
        oCTD.ReqLocation = XMLSafe(oCTD.ReqLocation)
        oCTD.ReqComputer = XMLSafe(oCTD.ReqComputer)
        oCTD.ReqUsername = XMLSafe(oCTD.ReqUsername)

        ' Description and Solution are wrapped in CDATA rather than escaped. A CDATA section
        ' cannot contain ]]>, so each occurrence is split across two sections. For example, a]]>b
        ' becomes a]]]]><![CDATA[>b, which a parser reads back as a]]>b.
        strXML = "<TemplateData>" & _
                 "<TemplateName>" & oCTD.TemplateName & "</TemplateName>" & _
                 "<Problem>" & oCTD.Problem & "</Problem>" & _
                 "<Description><![CDATA[" & Replace(oCTD.Description, "]]>", "]]]]><![CDATA[>") & "]]></Description>" & _
                 "<CallTypeID>" & oCTD.CallTypeID.ToString & "</CallTypeID>" & _
                 "<ReceivedByID>" & oCTD.ReceivedByID.ToString & "</ReceivedByID>" & _
                 "<Solution><![CDATA[" & Replace(oCTD.Solution, "]]>", "]]]]><![CDATA[>") & "]]></Solution>" & _
                 "<QueueID>" & oCTD.QueueID.ToString & "</QueueID>" & _
                 "<SkillGroupID>" & oCTD.SkillGroupID.ToString & "</SkillGroupID>" & _
                 "<UserID>" & oCTD.UserID.ToString & "</UserID>" & _
                 "<PriorityID>" & oCTD.PriorityID.ToString & "</PriorityID>" & _
                 "<Key1>" & oCTD.Key1.ToString & "</Key1>" & _
                 "<Key2>" & oCTD.Key2.ToString & "</Key2>" & _
                 "<Key3>" & oCTD.Key3.ToString & "</Key3>" & _
                 "<UrgencyID>" & oCTD.UrgencyID.ToString & "</UrgencyID>" & _
                 "<RiskID>" & oCTD.RiskID.ToString & "</RiskID>" & _
                 "<ServiceAreaID>" & oCTD.ServiceAreaID.ToString & "</ServiceAreaID>" & _
                 "<ProductTypeID>" & oCTD.ProductTypeID.ToString & "</ProductTypeID>" & _
                 "<ProductID>" & oCTD.ProductID.ToString & "</ProductID>" & _
                 "<ImpactID>" & oCTD.ImpactID.ToString & "</ImpactID>" & _
                 "<SymptomCodeID>" & oCTD.SymptomCodeID.ToString & "</SymptomCodeID>" & _
                 "<CauseCodeID>" & oCTD.CauseCodeID.ToString & "</CauseCodeID>" & _
                 "<CompanyID>" & oCTD.CompanyID.ToString & "</CompanyID>" & _
                 "<ContactID>" & oCTD.ContactID.ToString & "</ContactID>" & _
                 "<CompanyIDGUID>" & oCTD.CompanyIDGUID & "</CompanyIDGUID>" & _
                 "<ContactIDGUID>" & oCTD.ContactIDGUID & "</ContactIDGUID>" & _
                 "<CompanyName>" & oCTD.CompanyName & "</CompanyName>" & _
                 "<JobTitle>" & oCTD.JobTitle & "</JobTitle>" & _
                 "<FirstName>" & oCTD.FirstName & "</FirstName>" & _
                 "<LastName>" & oCTD.LastName & "</LastName>" & _
                 "<Email>" & oCTD.Email & "</Email>" & _
                 "<Phone>" & oCTD.Phone & "</Phone>" & _
                 "<Division>" & oCTD.Division & "</Division>" & _
                 "<Department>" & oCTD.Department & "</Department>" & _
                 "<Location>" & oCTD.Location & "</Location>" & _
                 "<Computer>" & oCTD.Computer & "</Computer>" & _
                 "<Username>" & oCTD.Username & "</Username>" & _
                 "<ReqCompanyID>" & oCTD.ReqCompanyID.ToString & "</ReqCompanyID>" & _
                 "<ReqContactID>" & oCTD.ReqContactID.ToString & "</ReqContactID>" & _
                 "<ReqCompanyIDGUID>" & oCTD.ReqCompanyIDGUID & "</ReqCompanyIDGUID>" & _
                 "<ReqContactIDGUID>" & oCTD.ReqContactIDGUID & "</ReqContactIDGUID>" & _
                 "<ReqCompanyName>" & oCTD.ReqCompanyName & "</ReqCompanyName>" & _
                 "<ReqJobTitle>" & oCTD.ReqJobTitle & "</ReqJobTitle>" & _
                 "<ReqFirstName>" & oCTD.ReqFirstName & "</ReqFirstName>" & _
                 "<ReqLastName>" & oCTD.ReqLastName & "</ReqLastName>" & _
                 "<ReqEmail>" & oCTD.ReqEmail & "</ReqEmail>" & _
                 "<ReqPhone>" & oCTD.ReqPhone & "</ReqPhone>" & _
                 "<ReqDivision>" & oCTD.ReqDivision & "</ReqDivision>" & _
                 "<ReqDepartment>" & oCTD.ReqDepartment & "</ReqDepartment>" & _
                 "<ReqLocation>" & oCTD.ReqLocation & "</ReqLocation>" & _
                 "<ReqComputer>" & oCTD.ReqComputer & "</ReqComputer>" & _
                 "<ReqUsername>" & oCTD.ReqUsername & "</ReqUsername>" & _
                 "</TemplateData>"

        ' Wrapping TemplateData in CallTemplate gives the document its single root element.
        strXML = "<CallTemplate>" & strXML & "</CallTemplate>"

        ' LoadXml parses the whole concatenated string at once, so a single malformed field makes
        ' the entire call fail.
        xDoc.LoadXml(strXML)
        CallTemplate = xDoc
    End Function

    ''' <summary>
    ''' Escapes element text with &amp; handled first, so entities added by the later replacements
    ''' are not escaped again. For example, T&amp;C&lt;1&gt; becomes T&amp;amp;C&amp;lt;1&amp;gt;.
    ''' Quotes are not touched.
    ''' </summary>
    Public Function XMLSafe(ByVal strTextData As String) As String
        strTextData = Replace(strTextData, "&", "&amp;")
        strTextData = Replace(strTextData, ">", "&gt;")
        strTextData = Replace(strTextData, "<", "&lt;")
        XMLSafe = strTextData
    End Function

End Class
