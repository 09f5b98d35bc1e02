' Shows the stored properties of one report in labels: its name, the names of its creator and last
' updater, and its creation and last-update times. Page_Load first runs the security check. On the
' first request it copies ReportID from the query string into a field and calls
' GetReportProperties. That method runs one parameterized query and writes each column to its
' label, or writes blank when the column is null.
Imports DateFormat = Microsoft.VisualBasic.DateFormat
Imports System.Configuration.ConfigurationManager
Imports BelroLor.SecurityCheck
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Partial Public Class ReportProperties
    Inherits System.Web.UI.Page

    Dim oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' The connection string is read once per page instance and is used by both the security check
    ''' and the report query.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.ConnectionString
    Dim strSQL As String
    ''' <summary>
    ''' Page_Load sets this before it calls GetReportProperties, so the query parameter has a value.
    ''' </summary>
    Dim strReportID As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'ensure user passes the security check
        Dim oSC As New SecurityCheck
        oSC.ConnectionString = strConnect
        ' A failed check redirects to the denied page, and this Redirect overload ends the
        ' response, so the report lookup never runs.
        If oSC.RunCheck() = False Then
            Response.Redirect("../../denied.aspx")
        End If
        'All else checks out, perform the task
        If Not Page.IsPostBack Then
            ' A missing or empty ReportID skips the lookup, so the labels keep their markup
            ' defaults.
            If Request.QueryString("ReportID") <> "" Then
                strReportID = Request.QueryString("ReportID")
                GetReportProperties()
            End If
        End If
    End Sub
    Sub GetReportProperties()

        ' The subqueries turn the CreatedBy and LastUpdatedBy user IDs into "First Last" names. A
        ' user with no matching row gives NULL, which the code below shows as blank.
        strSQL = "SELECT ReportID, ReportName, DateEntered, LastUpdated, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_versaReports.CreatedBy) As CreatedByName, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_versaReports.LastUpdatedBy) As LastUpdatedByName FROM tbl_versaReports WHERE ReportID = @ReportID"
        Dim db As Database = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        ' The query-string value is sent as a parameter rather than joined into the SQL text.
        db.AddInParameter(cmd, "@ReportID", DbType.String, strReportID)
        Dim reader As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)
        ' Only the first row is used. If no row matches, every label is left unchanged.
        If reader.Read Then
            'FILE NAME
            If Not IsDBNull(reader.Item("ReportName")) Then
                lblFilename.Text = reader.Item("ReportName")
            Else
                lblFilename.Text = ""
            End If
            'CREATED BY
            If Not IsDBNull(reader.Item("CreatedByName")) Then
                lblCreatedBy.Text = reader.Item("CreatedByName")
            Else
                lblCreatedBy.Text = ""
            End If
            'MODIFIED BY
            If Not IsDBNull(reader.Item("LastUpdatedByName")) Then
                lblModifiedBy.Text = reader.Item("LastUpdatedByName")
            Else
                lblModifiedBy.Text = ""
            End If
            'DATE CREATED
            If Not IsDBNull(reader.Item("DateEntered")) Then
                Dim dtEntered As DateTime = reader.Item("DateEntered")
                ' The long date and long time are joined with a space, and both follow the server
                ' culture's long patterns.
                lblDateEntered.Text = FormatDateTime(dtEntered, DateFormat.LongDate) & " " & FormatDateTime(dtEntered, DateFormat.LongTime)
            Else
                lblDateEntered.Text = ""
            End If
            If Not IsDBNull(reader.Item("LastUpdated")) Then
                Dim dtModified As DateTime = reader.Item("LastUpdated")
                lblLastUpdated.Text = FormatDateTime(dtModified, DateFormat.LongDate) & " " & FormatDateTime(dtModified, DateFormat.LongTime)
            Else
                lblLastUpdated.Text = ""
            End If

        End If
        reader.Close()
        reader = Nothing
    End Sub
End Class
