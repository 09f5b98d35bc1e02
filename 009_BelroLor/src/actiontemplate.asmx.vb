' Loads one action template by ID and returns it to web service callers as an XML document.
' ActionTemplate fills an ActionTemplateDetails object from the database, using the class's
' connection string. It then passes the template's text fields through XMLSafe and concatenates
' every field into one TemplateData element inside an ActionTemplate root. The finished string is
' parsed with LoadXml, so all escaping has to be done before the concatenation.
Imports AlreRen.belroLor.Library

<System.Web.Services.WebService(Namespace:="http://alreren.com/webservices/")> _
Public Class actiontemplate
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Read from the application configuration for each new instance, and handed to the details
    ''' object before it loads the template.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    Private oGlobalSettings As New GlobalSettings

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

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
    ''' The caller passes a template ID and gets back an XmlDocument whose root, ActionTemplate,
    ''' holds a single TemplateData child with one element per template field.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Function ActionTemplate(ByVal intTemplateID As Integer) As System.Xml.XmlDocument

        Dim oActionTemplateDetails As New ActionTemplateDetails
        Dim xmlResult As New System.Xml.XmlDocument
        Dim strXMLDoc As String = String.Empty

        ' The connection string and the ID are assigned before GetActionTemplateDetails runs, and
        ' every value used below is read back from the object after that call.
        oActionTemplateDetails.ConnectionString = strConnect
        oActionTemplateDetails.TemplateID = intTemplateID
        oActionTemplateDetails.GetActionTemplateDetails()

        intRegion = oGlobalSettings.Region

        ' Replace XMLReserved Characters
        oActionTemplateDetails.TemplateName = XMLSafe(oActionTemplateDetails.TemplateName)
        ' Each escaped value is written back onto the object, so the concatenation below inserts
        ' these properties as they are; passing them through XMLSafe a second time would turn
        ' &amp; into &amp;amp;.
        oActionTemplateDetails.AssignedToCompanyIDGUID = XMLSafe(oActionTemplateDetails.AssignedToCompanyIDGUID)
        oActionTemplateDetails.AssignedToContactIDGUID = XMLSafe(oActionTemplateDetails.AssignedToContactIDGUID)
        oActionTemplateDetails.AssignedToCompanyName = XMLSafe(oActionTemplateDetails.AssignedToCompanyName)
        oActionTemplateDetails.AssignedToJobTitle = XMLSafe(oActionTemplateDetails.AssignedToJobTitle)
        oActionTemplateDetails.AssignedToFirstName = XMLSafe(oActionTemplateDetails.AssignedToFirstName)
        oActionTemplateDetails.AssignedToLastName = XMLSafe(oActionTemplateDetails.AssignedToLastName)
        oActionTemplateDetails.AssignedToEmail = XMLSafe(oActionTemplateDetails.AssignedToEmail)
        oActionTemplateDetails.AssignedToUsername = XMLSafe(oActionTemplateDetails.AssignedToUsername)
        oActionTemplateDetails.AssignedToPhone = XMLSafe(oActionTemplateDetails.AssignedToPhone)
        oActionTemplateDetails.AssignedToDivision = XMLSafe(oActionTemplateDetails.AssignedToDivision)
        oActionTemplateDetails.AssignedToDepartment = XMLSafe(oActionTemplateDetails.AssignedToDepartment)
        oActionTemplateDetails.AssignedToLocation = XMLSafe(oActionTemplateDetails.AssignedToLocation)
        oActionTemplateDetails.AssignedToComputer = XMLSafe(oActionTemplateDetails.AssignedToComputer)

        ' ActionTitle is escaped inline here. ActionDescription, Notes and Resolution are placed
        ' in CDATA sections without escaping, so their text keeps < and & as written. The ID and
        ' flag values are inserted through ToString without XMLSafe.
        strXMLDoc = "<TemplateData>" & _
            "<TemplateName>" & oActionTemplateDetails.TemplateName & "</TemplateName>" & _
            "<HDUserID>" & oActionTemplateDetails.HDUserID.ToString & "</HDUserID>" & _
            "<ActionTitle>" & XMLSafe(oActionTemplateDetails.ActionTitle) & "</ActionTitle>" & _
            "<ActionDescription><![CDATA[" & oActionTemplateDetails.ActionDescription & "]]></ActionDescription>" & _
            "<Notes><![CDATA[" & oActionTemplateDetails.Notes & "]]></Notes>" & _
            "<Resolution><![CDATA[" & oActionTemplateDetails.Resolution & "]]></Resolution>" & _
            "<ActionTypeID>" & oActionTemplateDetails.ActionTypeID.ToString & "</ActionTypeID>" & _
            "<ActionCustom1ID>" & oActionTemplateDetails.ActionCustom1ID.ToString & "</ActionCustom1ID>" & _
            "<ActionCustom2ID>" & oActionTemplateDetails.ActionCustom2ID.ToString & "</ActionCustom2ID>" & _
            "<ActionCustom3ID>" & oActionTemplateDetails.ActionCustom3ID.ToString & "</ActionCustom3ID>" & _
            "<ActionCheck1>" & oActionTemplateDetails.ActionCheck1.ToString & "</ActionCheck1>" & _
            "<SendNotification>" & oActionTemplateDetails.SendNotification.ToString & "</SendNotification>" & _
            "<IncludeAttachments>" & oActionTemplateDetails.IncludeAttachments.ToString & "</IncludeAttachments>" & _
            "<ActionStatusID>" & oActionTemplateDetails.ActionStatusID.ToString & "</ActionStatusID>" & _
            "<PercentComplete>" & oActionTemplateDetails.PercentComplete.ToString & "</PercentComplete>" & _
            "<RiskID>" & oActionTemplateDetails.RiskID.ToString & "</RiskID>" & _
            "<DistributionGroupID>" & oActionTemplateDetails.DistributionGroupID.ToString & "</DistributionGroupID>" & _
            "<AssignedToCompanyID>" & oActionTemplateDetails.AssignedToCompanyID.ToString & "</AssignedToCompanyID>" & _
            "<AssignedToContactID>" & oActionTemplateDetails.AssignedToContactID.ToString & "</AssignedToContactID>" & _
            "<AssignedToCompanyIDGUID>" & oActionTemplateDetails.AssignedToCompanyIDGUID & "</AssignedToCompanyIDGUID>" & _
            "<AssignedToContactIDGUID>" & oActionTemplateDetails.AssignedToContactIDGUID & "</AssignedToContactIDGUID>" & _
            "<AssignedToCompanyName>" & oActionTemplateDetails.AssignedToCompanyName & "</AssignedToCompanyName>" & _
            "<AssignedToJobTitle>" & oActionTemplateDetails.AssignedToJobTitle & "</AssignedToJobTitle>" & _
            "<AssignedToFirstName>" & oActionTemplateDetails.AssignedToFirstName & "</AssignedToFirstName>" & _
            "<AssignedToLastName>" & oActionTemplateDetails.AssignedToLastName & "</AssignedToLastName>" & _
            "<AssignedToEmail>" & oActionTemplateDetails.AssignedToEmail & "</AssignedToEmail>" & _
            "<AssignedToPhone>" & oActionTemplateDetails.AssignedToPhone & "</AssignedToPhone>" & _
            "<AssignedToDivision>" & oActionTemplateDetails.AssignedToDivision & "</AssignedToDivision>" & _
            "<AssignedToDepartment>" & oActionTemplateDetails.AssignedToDepartment & "</AssignedToDepartment>" & _
            "<AssignedToLocation>" & oActionTemplateDetails.AssignedToLocation & "</AssignedToLocation>" & _
            "<AssignedToComputer>" & oActionTemplateDetails.AssignedToComputer & "</AssignedToComputer>" & _
            "<AssignedToUsername>" & oActionTemplateDetails.AssignedToUsername & "</AssignedToUsername>" & _
            "</TemplateData>"

        ' This wrapping supplies the document's single root. LoadXml then parses the whole string
        ' and throws an XmlException if any value left it malformed, so the method never returns a
        ' partly built document.
        strXMLDoc = "<ActionTemplate>" & strXMLDoc & "</ActionTemplate>"
        xmlResult.LoadXml(strXMLDoc)

        Return xmlResult

    End Function

    ''' <summary>
    ''' Escapes the characters that break XML element text. The ampersand is replaced first so the
    ''' entities made by the next two replacements are not escaped again: "a&lt;b &amp; c" becomes
    ''' "a&amp;lt;b &amp;amp; c", while replacing &amp; last would give "a&amp;amp;lt;b &amp;amp;
    ''' c". Quotes are left unchanged, since these values only go into element content.
    ''' </summary>
    Function XMLSafe(ByVal strTextData As String) As String

        strTextData = Replace(strTextData, "&", "&amp;")
        strTextData = Replace(strTextData, ">", "&gt;")
        strTextData = Replace(strTextData, "<", "&lt;")
        Return strTextData

    End Function


End Class
