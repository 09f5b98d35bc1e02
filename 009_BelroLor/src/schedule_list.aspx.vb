' Lists call schedules in a DataGrid, filtered by the first letter of the name, and lets an
' administrator delete one through query-string values. Page_Load first requires a valid licence
' with module 3 and redirects otherwise. On the first request it then deletes any requested
' schedule before Set_Schedules queries and binds the list, so a deleted row never appears.
' CheckSchedule formats each data row with a click handler carrying the schedule's id and name, an
' Active/Inactive status, and the next date in the style chosen by the region read in Page_Load.
Imports System.Web.UI.WebControls

Public Class schedule_list
    Inherits System.Web.UI.Page
    Protected WithEvents dgSchedules As System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Only Set_Schedules assigns this field; Delete_Schedule uses a local of the same name.
    ''' </summary>
    Private strSQL As String
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Read from GlobalSettings in Page_Load before any binding, because CheckSchedule picks the
    ''' date format from it.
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
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        Dim blnOK As Boolean = False
        Dim oLicense As New AlreRen.belroLor.Library.ApplicationLicense
        oLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' CheckModule runs only when the licence key check passes, so blnOK stays False, and the
        ' page redirects, whenever either check fails.
        If oLicense.CheckLicenseKey("") Then blnOK = oLicense.CheckModule(3)
        oLicense = Nothing
        If Not blnOK Then Response.Redirect("LicenseRestriction.aspx?moduleid=3")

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
        Dim strSQL As String = "DELETE FROM tbl_CallSchedules WHERE ScheduleID = " & intScheduleID.ToString()
        dbDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

        ' Returns True whatever the number of rows removed; a database error surfaces as an
        ' exception instead.
        Return True

    End Function

    Public Function Set_Schedules() As Boolean
        ' SET SCHEDULE LIST //
        Dim intAlpha As Integer
        Dim strAlpha As String
        ' alpha picks a letter by position: 3 gives Chr(67), "C", and the filter Like 'C%'. 27
        ' drops the filter, while other numbers outside 1..26, a missing value or text fall back
        ' to 1, "A". CInt rounds fractions, so "2.6" selects "C".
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
        strSQL = "SELECT tbl_CallSchedules.ScheduleID, tbl_CallSchedules.ScheduleName, " & _
            "tbl_CallSchedules.NextDate, tbl_CallSchedules.ScheduleStatus " & _
            "FROM tbl_CallSchedules"

        If strAlpha <> "" Then
            strSQL = strSQL & " WHERE tbl_CallSchedules.ScheduleName Like '" & strAlpha & "%'"
        End If
        strSQL = strSQL & " ORDER BY ScheduleID"
        dsSchedules = dbDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        ' The grid is bound before the DataSet is disposed, since DataBind reads the rows during
        ' the call.
        Me.dgSchedules.DataSource = dsSchedules.Tables(0).DefaultView
        Me.dgSchedules.DataBind()
        dsSchedules.Dispose()
        dsSchedules = Nothing

        Return True

    End Function

    Public Sub CheckSchedule(ByVal objSender As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        ' Header, footer and other non-data items are skipped, as they carry no DataRowView to
        ' read.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            'GET THE RECORDSET DETAILS //
            Dim drwTemp As System.Data.DataRowView = objArgs.Item.DataItem

            ' FORMAT THE CALL INFO //
            Dim intScheduleID As Integer = 0
            Dim strText As String = ""
            If Not IsDBNull(drwTemp("ScheduleID")) Then intScheduleID = CInt(drwTemp("ScheduleID"))
            If Not IsDBNull(drwTemp("ScheduleName")) Then
                strText = CStr(drwTemp("ScheduleName"))
                ' Encoding keeps quotes or backslashes in a name from ending the single-quoted
                ' JavaScript argument. A null ID or name leaves 0 or an empty string in the
                ' handler.
                strText = System.Web.HttpUtility.JavaScriptStringEncode(strText)
            End If
            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intScheduleID.ToString() & "', '" & strText & "');"

            ' GET the schedule status //
            Dim lblStatus As Label = objArgs.Item.FindControl("ScheduleStatus")
            ' A null status counts as Inactive, the same as False.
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
            If Not IsDBNull(drwTemp("NextDate")) Then
                Dim dtDateTime As DateTime
                Dim strDateTime As String
                dtDateTime = CDate(drwTemp("NextDate"))
                ' Negative regions use 24-hour time and positive ones 12-hour time with a
                ' designator. -1 and 1 put the month first; -2, 2 and any other value put the day
                ' first. For example, 15:30 shows as 15:30:00 under -1 and as 3:30:00 followed by
                ' the culture's PM designator under 1.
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
