' Script-callable web methods for a report builder, each standing alone and sharing only the
' connection string. GetReportData wraps a stored report's name and XML in a versaReportBuilder
' root. GetReportTemplate and Test load XML files beside the service. GetLookup runs a caller's
' read-only query for a user allowed to run reports. It returns the rows as XML, or an Error
' element.
Option Compare Text
Option Strict Off

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml
Imports System.Xml.Serialization

Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

<System.Web.Script.Services.ScriptService()> _
<WebService(Namespace:="http://tempuri.org/")> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class versaReportBuilderService
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Read from configuration when the service object is created. GetReportData and GetLookup use
    ''' it.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    <WebMethod()> _
    Public Function Test() As String
        ' Returns the file path when SampleReport.xml loads, or the exception source and message
        ' when it fails. The loaded document itself is not returned.
        Dim xmlSampleReport As New XmlDocument
        Dim strSampleReportPath As String

        strSampleReportPath = Server.MapPath(".") & "\SampleReport.xml"

        Try
            xmlSampleReport.Load(strSampleReportPath)
        Catch ex As Exception
            strSampleReportPath = ex.Source & " - " & ex.Message
        End Try

        Return strSampleReportPath
    End Function

    <WebMethod()> _
    Public Function GetReportData(ByVal ReportID As Integer) As XmlDocument
        Dim strSQL As String = String.Empty
        Dim RetData As New XmlDocument
        Dim gReturn As String = String.Empty

        ' ReportID is an Integer, so only its digits and sign reach the query text.
        strSQL = "SELECT ReportName, ReportData FROM tbl_versaReports WHERE ReportID = " & ReportID.ToString

        Try
            ' This empty root is returned when no row matches.
            gReturn = "<versaReportBuilder />"

            Dim db As Database = New SqlDatabase(strConnect)
            Dim dbReader As SqlDataReader

            dbReader = db.ExecuteReader(CommandType.Text, strSQL)
            Try
                If dbReader.Read = True Then
                    ' The name is inserted as text and ReportData as raw markup. LoadXml below
                    ' needs the whole string to be well-formed, or it throws.
                    gReturn = "<versaReportBuilder><ReportName>" & CStr(dbReader("ReportName")) & "</ReportName>"
                    If IsDBNull(dbReader("ReportData")) = False Then
                        gReturn &= CStr(dbReader("ReportData"))
                    End If
                    gReturn &= "</versaReportBuilder>"
                End If
            Finally
                ' The reader is closed even when Read or a column read throws.
                dbReader.Close()
            End Try
            dbReader = Nothing

            RetData.LoadXml(gReturn)
        Catch exp As Exception
            ' The exception is rethrown unchanged to the caller.
            Throw
        End Try

        Return RetData
    End Function

    <WebMethod()> _
    Public Function GetReportTemplate(ByVal TemplateId As Integer) As XmlDocument
        Dim xmlSampleReport As New XmlDocument
        Dim strSampleReportPath As String

        ' TemplateId 3 loads "versaReportBuilderTemplate_3.xml" from the service's folder.
        strSampleReportPath = Server.MapPath(".") & "\versaReportBuilderTemplate_" & TemplateId.ToString & ".xml"

        Try
            ' Any load error is swallowed, so a missing file gives back an empty XmlDocument.
            xmlSampleReport.Load(strSampleReportPath)
        Catch ex As Exception
        End Try

        Return xmlSampleReport
    End Function

    <WebMethod(EnableSession:=True)> _
    Public Function GetLookup(ByVal LookupQuery As String) As XmlDocument
        Dim strSQL As String = String.Empty
        Dim strResults As XmlDocument = New XmlDocument
        Dim ds As DataSet = New DataSet

        ' Only a logged in user who may run reports (as on the report list) runs a report's query
        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect
        ' The user must pass RunCheck and hold at least one of the two report rights. Otherwise an
        ' Error document comes back and no query runs.
        If oSecurityCheck.RunCheck() = False OrElse (oSecurityCheck.UserDetails.CanRunReports = False And oSecurityCheck.UserDetails.CanRunAdminReports = False) Then
            strResults.LoadXml("<Error><message>Access denied</message></Error>")
            Return strResults
        End If

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Try
            ' "|PLUS|" in the sent text is turned back into "+": "a |PLUS| b" becomes "a + b".
            strSQL = Replace(LookupQuery, "|PLUS|", "+")
            ' a query that changes data is refused, as on the reporting dashboards
            If reporting_dashboard_generic.QueryCheck(strSQL) = True Then Throw New ArgumentException("Only a query that reads data can be run")
            ds.DataSetName = "LookupData"
            ds = db.ExecuteDataSet(CommandType.Text, strSQL)
            ' Tables(0).DataSet is the whole DataSet, so GetXml writes every table the query
            ' returned. A query with no result set makes Tables(0) throw, which is reported as an
            ' error.
            strResults.LoadXml(ds.Tables(0).DataSet.GetXml)
        Catch exp As Exception
            Dim GridStr As String = "<Error>"
            ' SecurityElement.Escape escapes XML special characters so the source and message can
            ' sit inside the Error element.
            GridStr &= "<source>" & System.Security.SecurityElement.Escape(exp.Source) & "</source><message>" & System.Security.SecurityElement.Escape(exp.Message) & "</message></Error>"
            strResults.LoadXml(GridStr)
        Finally
            ds.Dispose()
            ds = Nothing
        End Try
        db = Nothing

        Return strResults
    End Function
End Class
