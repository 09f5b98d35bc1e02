Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
Public Class correspondence_service
    Inherits System.Web.Services.WebService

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

    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private strSQL As String
    Private strConnect As String = oGlobalSettings.CRMDSN

    <WebMethod()> _
    Public Function GetCorrespondenceTemplate(ByVal TemplateID As Integer) As XmlDocument

        Dim oDoc As New XmlDocument
        Dim strBuild As String = "<NewDataSet><NotFound /></NewDataSet>"

        strSQL = "Select " & _
            "(SELECT COUNT(SeqNum) FROM tbl_VCRMTemplateAttachments WHERE tbl_VCRMTemplateAttachments.TemplateID = tbl_VCRMCorrespondenceTemplates.TemplateID AND tbl_VCRMTemplateAttachments.TemplateTypeID = 4) As NumAtts, " & _
            "TemplateID, TemplateName, CorrespondenceCategoryID, CorrespondenceTypeID, MailTo, MailCc, MailBcc, Subject, Message " & _
            "From tbl_VCRMCorrespondenceTemplates " & _
            "Where tbl_VCRMCorrespondenceTemplates.TemplateID = " & TemplateID.ToString



        Dim db As Database = New SqlDatabase(strConnect)
        Dim ds As DataSet = db.ExecuteDataSet(CommandType.Text, strSQL)

        If ds.Tables(0).Rows.Count > 0 Then
            strBuild = ds.GetXml
        End If

        oDoc.LoadXml(strBuild)
        Return oDoc

    End Function

End Class
