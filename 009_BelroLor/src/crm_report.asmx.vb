Imports System.Web.Services
Imports System
Imports AlreRen.belroLor.Library


<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
Public Class crm_report
    Inherits System.Web.Services.WebService

    ' *** Variables
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private strConnect As String = oGlobalSettings.CRMDSN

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
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' *************************************************************************
    ' Web Services
    ' *************************************************************************    
    <WebMethod(EnableSession:=True)> _
    Public Function GetReportByID(ByVal intReportID As Integer) As System.Xml.XmlDocument
        ' *** Instantiate the report details object
        Dim objReportDetails As New ReportDetails
        objReportDetails.ConnectionString = strConnect
        Dim objSecurityCheck As New SecurityCheck
        objSecurityCheck.ConnectionString = strConnect

        ' *** XML Document
        Dim xmlDoc As New System.Xml.XmlDocument

        ' *** Get the report by ID - only for a logged in user who may run it, as on the report list
        ' *** (report users see user reports (2), admin report users admin and user reports (1, 2))
        objReportDetails.ID = intReportID
        If objSecurityCheck.RunCheck() = True Then
            objReportDetails.GetReportDetails()
            If Not ((objSecurityCheck.UserDetails.CanRunReports = True And objReportDetails.Security = 2) Or _
                    (objSecurityCheck.UserDetails.CanRunAdminReports = True And (objReportDetails.Security = 1 Or objReportDetails.Security = 2))) Then
                objReportDetails = New ReportDetails
                objReportDetails.ID = intReportID
            End If
        End If
        objSecurityCheck = Nothing

        ' *** Need to encode certain characters
        objReportDetails.Name = System.Security.SecurityElement.Escape(objReportDetails.Name)
        objReportDetails.Description = System.Security.SecurityElement.Escape(objReportDetails.Description)

        ' *** Begin generating the xml document
        Dim strXML As String = "<ReportDetails>" & _
                                    "<ReportID>" & objReportDetails.ID.ToString & "</ReportID>" & _
                                    "<ReportName>" & objReportDetails.Name & "</ReportName>" & _
                                    "<Description>" & objReportDetails.Description & "</Description>" & _
                                    "<ReportData>" & objReportDetails.Report & "</ReportData>" & _
                                "</ReportDetails>"


        ' *** String Version - Used for converting into XMLDocument object
        strXML = "<SystemReport>" & strXML & "</SystemReport>"

        ' *** Load XML
        xmlDoc.LoadXml(strXML)

        Return xmlDoc
    End Function
End Class
