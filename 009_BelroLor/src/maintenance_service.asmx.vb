Imports System.Xml
Imports System.Web.Services
Imports System.ComponentModel
Imports System.Web.Mail
Imports System.Web.UI
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

<System.Web.Services.WebService(Namespace:="http://tempuri.org/VelveRex/maintenance_service")> Public Class maintenance_service
    Inherits System.Web.Services.WebService

    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings() 'Settings from Web.config
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    <WebMethod()> Public Function GetAvailableMaintenanceNotes() As Xml.XmlDocument
        Dim oXML As New XmlDocument
        Dim strXml As String
        Dim rsXML As DataSet
        Dim oDB As New SqlDatabase(strConnect)

        strSQL = "Select 2 As ParentTypeID, ContactID As ParentID From tbl_VCRMContact Where ToBeDeleted = 0 AND DateDiff(n, ScheduledMaintenance, GetDate()) = 0 " & _
                "UNION Select 1 As ParentTypeID, OrganizationID As ParentID From tbl_VCRMOrganization Where ToBeDeleted = 0 AND DateDiff(n, ScheduledMaintenance, GetDate()) = 0 "

        rsXML = oDB.ExecuteDataSet(CommandType.Text, strSQL)
        strXml = rsXML.GetXml
        oXML.LoadXml(strXml)
        Return oXML
    End Function

    <WebMethod()> Public Function NotifyLicenseExpiry() As Xml.XmlDocument
        Dim oXML As New XmlDocument
        Dim strXml As String
        Dim rsXML As DataSet
        Dim oDB As New SqlDatabase(strConnect)

        strSQL = "Select tbl_PIAContactTraining.*, CourseName, FirstName, LastName From tbl_PIAContactTraining " & _
                "INNER JOIN tbl_PIACourses ON tbl_PIACourses.CourseID = tbl_PIAContactTraining.CourseID " & _
                "INNER JOIN tbl_VCRMContact ON tbl_VCRMContact.ContactID = tbl_PIAContactTraining.ContactID " & _
                " Where DateDiff(m, LicenseExpiry, GetDate()) >= 2"

        rsXML = oDB.ExecuteDataSet(CommandType.Text, strSQL)
        strXml = rsXML.GetXml
        oXML.LoadXml(strXml)
        Return oXML
    End Function
End Class
