' Lists report schedules from tbl_ReportSchedules in a DataGrid, narrowed to names starting with
' one letter picked by the alpha query value. It removes a schedule when an administrator passes
' del=1 with its id. Page_Load captures the region and the security connection string, handles any
' delete on the first request, then calls Set_Schedules, so the list is read after the delete. No
' licence module check runs on this page. CheckSchedule turns each bound row into a clickable
' entry with status text and a region-formatted next date.
Imports System.Web.UI.WebControls

Public Class schedule_report_list
    Inherits System.Web.UI.Page
    Protected WithEvents dgSchedules As System.Web.UI.WebControls.DataGrid
    Private strSQL As String
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Must be set before Set_Schedules binds, as CheckSchedule chooses the date format from it.
    ''' </summary>
    Private intRegion As Integer = 0
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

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
        intRegion = oGlobalSettings.Region
        ' SecurityCheck gets its connection string from GlobalSettings, while the schedule queries
        ' use strConnect from AppConfiguration.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        If Not Page.IsPostBack Then
            ' SET HTML - DELETE //
            If IsNumeric(Request.QueryString("del")) Then
                If CInt(Request.QueryString("del")) = 1 Then
                    If IsNumeric(Request.QueryString("scheduleid")) Then
                        If oSecurityCheck.RunCheck() AndAlso oSecurityCheck.IsAdministrator() Then
                            Delete_Schedule(CInt(Request.QueryString("scheduleid")))
                        End If
                    End If
                End If
            End If

            Set_Schedules()
        End If

    End Sub

    Public Function Delete_Schedule(ByVal intScheduleID As Integer) As Boolean
        ' GET THE DETAILS FROM THE DATABASE //
        Dim dbDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim strSQL As String = "DELETE FROM tbl_ReportSchedules WHERE ScheduleID = " & intScheduleID.ToString()
        dbDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

        ' Returns True even when no row matches the id.
        Return True

    End Function

    Public Function Set_Schedules() As Boolean
        ' SET SCHEDULE LIST //
        Dim intAlpha As Integer
        Dim strAlpha As String
        ' For example, alpha=26 gives Chr(90), "Z". alpha=0 or 40 is reset to 1 and lists names
        ' starting with "A", and alpha=27 leaves out the WHERE clause so every schedule is listed.
        If IsNumeric(Request.QueryString("alpha")) Then
            intAlpha = CInt(Request.QueryString("alpha"))
            If intAlpha = 27 Then
                ' ALL LETTERS HERE //
                strAlpha = ""
            Else
                If intAlpha < 1 Or intAlpha > 26 Then intAlpha = 1
                strAlpha = CStr(Chr(intAlpha + 64))
            End If
        Else
            intAlpha = 1
            strAlpha = CStr(Chr(intAlpha + 64))
        End If

        Dim dbDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim dsSchedules As New DataSet()
        strSQL = "SELECT tbl_ReportSchedules.ScheduleID, tbl_ReportSchedules.ScheduleName, " & _
            "tbl_ReportSchedules.NextDate, tbl_ReportSchedules.ScheduleStatus " & _
            "FROM tbl_ReportSchedules"

        If strAlpha <> "" Then
            strSQL = strSQL & " WHERE tbl_ReportSchedules.ScheduleName Like '" & strAlpha & "%'"
        End If
        ' Rows come back ordered by ScheduleID whether or not a letter filter applies.
        strSQL = strSQL & " ORDER BY ScheduleID"
        dsSchedules = dbDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        Me.dgSchedules.DataSource = dsSchedules.Tables(0).DefaultView
        Me.dgSchedules.DataBind()
        dsSchedules.Dispose()
        dsSchedules = Nothing

        Return True

    End Function

    Public Sub CheckSchedule(ByVal objSender As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        ' Only Item and AlternatingItem rows carry a DataRowView, so the cast and column reads
        ' below are limited to them.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            'GET THE RECORDSET DETAILS //
            Dim drwTemp As System.Data.DataRowView = objArgs.Item.DataItem

            ' FORMAT THE CALL INFO //
            Dim intScheduleID As Integer = 0
            Dim strText As String = ""
            If Not IsDBNull(drwTemp("ScheduleID")) Then intScheduleID = CInt(drwTemp("ScheduleID"))
            If Not IsDBNull(drwTemp("ScheduleName")) Then
                strText = CStr(drwTemp("ScheduleName"))
                ' JavaScriptStringEncode escapes characters such as ' and \, so the name stays a
                ' single argument to cmdSelect.
                strText = System.Web.HttpUtility.JavaScriptStringEncode(strText)
            End If
            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intScheduleID.ToString() & "', '" & strText & "');"

            ' GET the schedule status //
            Dim lblStatus As Label = objArgs.Item.FindControl("ScheduleStatus")
            ' The status reads "Active" only for a non-null value that converts to True.
            If Not IsDBNull(drwTemp("ScheduleStatus")) Then

                If CBool(drwTemp("ScheduleStatus")) Then
                    lblStatus.Text = "Active"
                Else
                    lblStatus.Text = "Inactive"
                End If

            Else
                lblStatus.Text = "Inactive"
            End If

            ' GET the next duedate //
            lblStatus = objArgs.Item.FindControl("duedate")
            ' A null NextDate leaves the duedate label's text untouched.
            If Not IsDBNull(drwTemp("NextDate")) Then
                Dim dtDateTime As DateTime
                Dim strDateTime As String
                dtDateTime = CDate(drwTemp("NextDate"))
                ' The region code picks both the field order and the clock. For a time of 21:05,
                ' -2 gives "21:05:00" after a day-first date, while 2 gives "9:05:00" plus the PM
                ' designator.
                Select Case intRegion
                    Case -1
                        strDateTime = Format(dtDateTime, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strDateTime = Format(dtDateTime, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strDateTime = Format(dtDateTime, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strDateTime = Format(dtDateTime, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strDateTime = Format(dtDateTime, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblStatus.Text = strDateTime
            End If
        End If


    End Sub

End Class
