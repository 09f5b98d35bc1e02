' Edits a single row of tbl_ReportSchedules. On the first request it optionally loads an existing
' schedule into the form controls and fills the report, queue, week-of-month, day-of-week and
' relative-date lists. On postback it writes the form back as an INSERT or UPDATE and then
' redirects to close.htm. Page_Load drives both paths after gating the page on a module license
' check, and the schedule id is carried between requests in the hidden txtScheduleID field, with 0
' meaning a new schedule. GetScheduleDetails must run before Set_WeekOfMonth and Set_DayOfWeek,
' because it fills the intWeekOfMonth and intDayOfWeek fields those calls receive.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI

Public Class reporting_schedule
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' strSQL is shared scratch text that every data method overwrites before running its own
    ''' query. strConnect is set once per request in the constructor.
    ''' </summary>
    Dim strSQL, strConnect As String
    ''' <summary>
    ''' These ids default to 0 when nothing is loaded. intScheduleID is not set in the constructor
    ''' and relies on the Integer default.
    ''' </summary>
    Dim intRegionID, intScheduleID, intReportID As Integer
    Dim intWeekOfMonth, intDayOfWeek As Integer
    Dim oSecurityCheck As SecurityCheck

    ''' <summary>
    ''' These are Public and are set before Page.DataBind, so data-binding expressions on the page
    ''' can read them. GetScheduleDetails sets intRecType from Frequency (1 to 3), intRangeType from
    ''' EndDateStatus (1 to 3), and intDailyType and intMonthlyType to 1 or 2; 0 means no sub-option
    ''' was chosen.
    ''' </summary>
    Public intRecType, intRangeType, intDailyType, intMonthlyType As Integer

    Public oDateFormat As DateFormatTools

    Public oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings

    ''' <summary>
    ''' Runs once per request, because ASP.NET builds a new page instance each time, so none of
    ''' these field values survive between the first load and the postback.
    ''' </summary>
    Sub New()
        strConnect = AppConfiguration.ConnectionStringSettings.ConnectionString
        intRegionID = 0
        intReportID = 0
        intWeekOfMonth = 0
        intDayOfWeek = 0
        oSecurityCheck = New SecurityCheck()
        oGlobalSettings = New AlreRen.belroLor.Library.GlobalSettings
    End Sub

    ''' <summary>
    ''' Runs on every request. It checks the license first, then either populates the form (first
    ''' load) or saves it (postback).
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        intRegionID = oGlobalSettings.Region

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        Dim blnModule As Boolean = False

        Dim l As New AlreRen.belroLor.Library.ApplicationLicense
        l.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString

        ' Module 3 is only checked when the key check passes; otherwise blnModule stays False and
        ' the redirect below is taken.
        If l.CheckLicenseKey("") Then
            blnModule = l.CheckModule(3)
        End If
        l = Nothing

        If Not blnModule Then
            ' Response.Redirect with a single argument ends the current response, so nothing after
            ' this line runs for an unlicensed request.
            Response.Redirect("LicenseRestriction.aspx?moduleid=3")
        End If

        ' This must be created before GetScheduleDetails, which formats the stored start and end
        ' dates through it.
        oDateFormat = New DateFormatTools(strConnect)

        If Not Page.IsPostBack Then
            ' These are the defaults for a new schedule: the first recurrence and range options
            ' are selected and no daily or monthly sub-option is chosen. GetScheduleDetails may
            ' overwrite them.
            intRecType = 1
            intRangeType = 1
            intDailyType = 0
            intMonthlyType = 0

            ' A missing or non-numeric id, or an id whose row is not found, resolves to 0, which
            ' makes the later postback perform an INSERT.
            If IsNumeric(Request.QueryString("scheduleid")) Then
                intScheduleID = CInt(Request.QueryString("scheduleid"))
                If Not GetScheduleDetails(intScheduleID) Then
                    intScheduleID = 0
                End If
            Else
                intScheduleID = 0
            End If

            ' The id is stored in a hidden field so the postback can recover it without relying on
            ' the query string.
            txtScheduleID.Value = intScheduleID.ToString()

            ' The values passed here come from GetScheduleDetails, or stay 0 for a new schedule,
            ' in which case the lists keep their first item selected.
            Set_Reports(intReportID)
            Call Set_WeekOfMonth(intWeekOfMonth)
            Call Set_DayOfWeek(intDayOfWeek)
            Call Set_DateValues()
            Call Set_Queues(0)

            ' The save button starts disabled and is enabled only when the security check runs and
            ' reports an administrator.
            btnOK.Disabled = True

            If oSecurityCheck.RunCheck() AndAlso oSecurityCheck.IsAdministrator Then
                btnOK.Disabled = False
            End If

            ' Evaluates the page's binding expressions after every control and public field above
            ' has been set.
            Page.DataBind()
        Else
            ' The postback takes the id from the hidden field written on first load; anything
            ' non-numeric is treated as a new schedule.
            If IsNumeric(txtScheduleID.Value) Then
                intScheduleID = CInt(txtScheduleID.Value)
            Else
                intScheduleID = 0
            End If
            ' Non-administrators fall through to the redirect without saving, so a forged postback
            ' changes nothing.
            If oSecurityCheck.RunCheck() AndAlso oSecurityCheck.IsAdministrator Then
                Call Set_Schedule(intScheduleID)
            End If
            Response.Redirect("close.htm")
        End If

    End Sub

    ''' <summary>
    ''' Binds lstParam1 to active queues plus a "{ Any }" row with QueueID 0, all sorted together by
    ''' name. A nonzero intListValue selects the matching queue; Page_Load passes 0, which leaves
    ''' the default selection.
    ''' </summary>
    Sub Set_Queues(ByVal intListValue As Integer)
        Dim intListItem As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)
        strSQL = "SELECT QueueID, QueueName FROM tbl_Queues WHERE QueueStatus = 1 UNION SELECT 0 As QueueID, '{ Any }' As QueueName  ORDER BY QueueName"
        Dim oDataSet As New DataSet
        oDataSet = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)
        lstParam1.DataSource = oDataSet.Tables(0).DefaultView
        lstParam1.DataValueField = "QueueID"
        lstParam1.DataTextField = "QueueName"
        lstParam1.DataBind()
        If lstParam1.Items.Count > 0 AndAlso intListValue <> 0 Then
            ' FindByValue returns Nothing when no item matches, and IndexOf then yields -1, which
            ' the check below filters out.
            intListItem = lstParam1.Items.IndexOf(lstParam1.Items.FindByValue(intListValue.ToString))
            If intListItem <> -1 Then
                lstParam1.SelectedIndex = intListItem
            End If
        End If

        oDataSet.Dispose()
        oDataSet = Nothing
    End Sub

    ''' <summary>
    ''' Fills both relative-date lists with offsets from -30 to +30 (61 items), using the same
    ''' string as text and value. Non-negative offsets get a "+" prefix, for example 5 becomes "+5"
    ''' and 0 becomes "+0", while -3 stays "-3".
    ''' </summary>
    Sub Set_DateValues()
        Dim iStart As Integer = -30
        Dim iEnd As Integer = 30

        Dim i As Integer = 0
        Dim strItem As String = String.Empty

        For i = iStart To iEnd
            If i < 0 Then
                strItem = i.ToString()
            Else
                strItem = "+" & i.ToString()
            End If
            lstStartDateValues.Items.Add(New WebControls.ListItem(strItem, strItem))
            lstEndDateValues.Items.Add(New WebControls.ListItem(strItem, strItem))
        Next

        ' Index iEnd (30) is the 31st item, which is "+0", so both lists default to a zero offset.
        lstStartDateValues.Items(iEnd).Selected = True
        lstEndDateValues.Items(iEnd).Selected = True
    End Sub

    ''' <summary>
    ''' Returns True only when a row with ScheduleID exists, and copies its columns into the form
    ''' controls and the Public option fields. NULL columns leave the local defaults (0, False,
    ''' Date.MinValue) in place.
    ''' </summary>
    Function GetScheduleDetails(ByVal ScheduleID As Integer) As Boolean
        GetScheduleDetails = False

        strSQL = "SELECT * FROM tbl_ReportSchedules WHERE ScheduleID = " & ScheduleID.ToString

        Dim oDatabase As New SqlDatabase(strConnect)
        Dim odr As SqlClient.SqlDataReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)

        Dim intFrequency As Integer = 0
        Dim blnWeekdays As Boolean = False
        Dim intEvery As Integer = 0
        ' Seven flags at indexes 0 to 6, in order Mon to Sun. Set_Schedule instead uses indexes 1
        ' to 7 for the same days.
        Dim blnDaysOfWeek(6) As Boolean
        Dim intDayNum As Integer = 0
        Dim datStartDate As Date = Date.MinValue
        Dim datEndDate As Date = Date.MinValue
        Dim intEndDateStatus As Integer = 0
        Dim intRepeat As Integer = 0
        Dim intExportReportAs As Integer = 0

        ' Only the first row is read; ScheduleID is matched by equality.
        If odr.Read Then
            GetScheduleDetails = True

            If Not IsDBNull(odr.Item("ScheduleName")) Then
                txtName.Value = odr.Item("ScheduleName")
            Else
                txtName.Value = ""
            End If

            If Not IsDBNull(odr.Item("ExportReportAs")) Then
                intExportReportAs = CInt(odr.Item("ExportReportAs"))
            Else
                intExportReportAs = 0
            End If

            If Not IsDBNull(odr.Item("ReportParameters")) Then
                hdnParameters.Value = odr.Item("ReportParameters")
            Else
                hdnParameters.Value = ""
            End If

            If Not IsDBNull(odr.Item("MailTo")) Then
                txtMailTo.Value = odr.Item("MailTo")
            Else
                txtMailTo.Value = ""
            End If

            If Not IsDBNull(odr.Item("MailCc")) Then
                txtMailCc.Value = odr.Item("MailCc")
            Else
                txtMailCc.Value = ""
            End If

            If Not IsDBNull(odr.Item("MailBcc")) Then
                txtMailBcc.Value = odr.Item("MailBcc")
            Else
                txtMailBcc.Value = ""
            End If

            If Not IsDBNull(odr.Item("Frequency")) Then
                intFrequency = CInt(odr.Item("Frequency"))
            End If

            If Not IsDBNull(odr.Item("Weekdays")) Then
                blnWeekdays = CBool(odr.Item("Weekdays"))
            End If

            If Not IsDBNull(odr.Item("Every")) Then
                intEvery = CInt(odr.Item("Every"))
            End If

            If Not IsDBNull(odr.Item("StartDate")) Then
                datStartDate = CDate(odr.Item("StartDate"))
            End If

            If Not IsDBNull(odr.Item("EndDate")) Then
                datEndDate = CDate(odr.Item("EndDate"))
            End If

            If Not IsDBNull(odr.Item("EndDateStatus")) Then
                intEndDateStatus = CInt(odr.Item("EndDateStatus"))
            End If

            If Not IsDBNull(odr.Item("WeekOfMonth")) Then
                intWeekOfMonth = CInt(odr.Item("WeekOfMonth"))
            End If

            If Not IsDBNull(odr.Item("DayOfWeek")) Then
                intDayOfWeek = CInt(odr.Item("DayOfWeek"))
            End If

            ' hdnReportID holds "0" when the column is NULL. Set_Schedule sends this hidden value
            ' back as @ReportID.
            If Not IsDBNull(odr.Item("ReportID")) Then
                intReportID = CInt(odr.Item("ReportID"))
                hdnReportID.Value = intReportID.ToString()
            Else
                hdnReportID.Value = "0"
            End If

            If Not IsDBNull(odr.Item("DayNum")) Then
                intDayNum = CInt(odr.Item("DayNum"))
            End If

            If Not IsDBNull(odr.Item("Repeat")) Then
                intRepeat = CInt(odr.Item("Repeat"))
            End If

            If Not IsDBNull(odr.Item("Mon")) Then
                blnDaysOfWeek(0) = CBool(odr.Item("Mon"))
            End If

            If Not IsDBNull(odr.Item("Tue")) Then
                blnDaysOfWeek(1) = CBool(odr.Item("Tue"))
            End If

            If Not IsDBNull(odr.Item("Wed")) Then
                blnDaysOfWeek(2) = CBool(odr.Item("Wed"))
            End If

            If Not IsDBNull(odr.Item("Thu")) Then
                blnDaysOfWeek(3) = CBool(odr.Item("Thu"))
            End If

            If Not IsDBNull(odr.Item("Fri")) Then
                blnDaysOfWeek(4) = CBool(odr.Item("Fri"))
            End If

            If Not IsDBNull(odr.Item("Sat")) Then
                blnDaysOfWeek(5) = CBool(odr.Item("Sat"))
            End If

            If Not IsDBNull(odr.Item("Sun")) Then
                blnDaysOfWeek(6) = CBool(odr.Item("Sun"))
            End If

            ' Frequency 1 is daily: Weekdays False means every N days (txtNumDays), and True
            ' selects the weekdays option. Frequency 2 is weekly, with day checkboxes. Frequency 3
            ' is monthly: a nonzero DayNum means "day N every M months", and otherwise the week
            ' and day lists apply. Any other value checks no recurrence option, and intRecType
            ' keeps the 1 set in Page_Load.
            Select Case intFrequency
                Case 1
                    rbRecType1.Checked = True
                    intRecType = 1

                    If Not blnWeekdays Then
                        intDailyType = 1
                        rbDaily1.Checked = True
                        txtNumDays.Value = intEvery.ToString()
                    Else
                        intDailyType = 2
                        rbDaily2.Checked = True
                    End If

                Case 2
                    rbRecType2.Checked = True
                    intRecType = 2
                    txtNumWeeks.Value = intEvery.ToString()

                    cboxMon.Checked = blnDaysOfWeek(0)
                    cboxTue.Checked = blnDaysOfWeek(1)
                    cboxWed.Checked = blnDaysOfWeek(2)
                    cboxThu.Checked = blnDaysOfWeek(3)
                    cboxFri.Checked = blnDaysOfWeek(4)
                    cboxSat.Checked = blnDaysOfWeek(5)
                    cboxSun.Checked = blnDaysOfWeek(6)

                Case 3
                    rbRecType3.Checked = True
                    intRecType = 3

                    If intDayNum <> 0 Then
                        intMonthlyType = 1
                        rbMonth1.Checked = True
                        txtNumMonthDay.Value = intDayNum.ToString()
                        txtNumMonths1.Value = intEvery.ToString()
                    Else
                        intMonthlyType = 2
                        rbMonth2.Checked = True
                        txtNumMonths2.Value = intEvery.ToString()
                    End If

            End Select

            ' Date.MinValue is the marker for "no stored date", so txtStartDate is left blank in
            ' that case.
            If datStartDate <> Date.MinValue Then
                txtStartDate.Value = oDateFormat.DisplayFormat(datStartDate, True)
            End If

            ' Status 2 restores the occurrence count from Repeat, and status 3 shows EndDate in
            ' short format. These are the same three statuses Set_Schedule writes from
            ' rbRangeType1 to 3.
            Select Case intEndDateStatus
                Case 1
                    intRangeType = 1
                    rbRangeType1.Checked = True

                Case 2
                    intRangeType = 2
                    rbRangeType2.Checked = True
                    txtNumOccurrences.Value = intRepeat.ToString

                Case 3
                    intRangeType = 3
                    rbRangeType3.Checked = True
                    If datEndDate <> Date.MinValue Then
                        txtEndByDate.Value = oDateFormat.DisplayShortFormat(datEndDate, True)
                    End If
            End Select

            ' Values 1 to 4 map to radExport1 to 4; 0 or any other value leaves no export option
            ' checked.
            Select Case intExportReportAs
                Case 1
                    radExport1.Checked = True
                Case 2
                    radExport2.Checked = True
                Case 3
                    radExport3.Checked = True
                Case 4
                    radExport4.Checked = True
            End Select

        End If

        ' Closes the reader on both the found and not-found paths once the row has been read.
        odr.Close()

    End Function

    ''' <summary>
    ''' Builds a schedule row from the form and returns the affected-row count from ExecuteNonQuery.
    ''' The radio groups are tested with separate If blocks, so if none is checked, intFrequency and
    ''' intEndDateStatus stay 0.
    ''' </summary>
    Function Set_Schedule(ByVal intScheduleID As Integer) As Integer
        Dim intFrequency, intEvery, intEndDateStatus, intRepeat, intRepeatStatus As Integer
        Dim intDayNum, intWeekOfMonth, intDayOfWeek, intRepeatCount, intRepeatType As Integer

        ' Eight elements, of which index 0 is not used; indexes 1 to 7 map to Mon to Sun and
        ' become the 0/1 day columns.
        Dim intDayOfWeek_(7) As Integer
        Dim intExportReportAs As Integer = 0

        Dim i As Integer
        For i = 1 To 7
            intDayOfWeek_(i) = 0
        Next i

        If rbRecType1.Checked Then
            intFrequency = 1

            If rbDaily1.Checked Then
                ' intRepeatType is written to the Weekdays column: 0 for every N days and 1 for
                ' weekdays. GetScheduleDetails reads a true Weekdays value back as rbDaily2.
                intRepeatType = 0
                If IsNumeric(txtNumDays.Value) Then
                    intEvery = CInt(txtNumDays.Value)
                End If
            End If

            If rbDaily2.Checked Then
                intRepeatType = 1
                intEvery = 0
            End If

        End If

        If rbRecType2.Checked Then
            intFrequency = 2
            If IsNumeric(txtNumWeeks.Value) Then
                intEvery = CInt(txtNumWeeks.Value)
            End If

            If cboxMon.Checked Then
                intDayOfWeek_(1) = 1
            End If

            If cboxTue.Checked Then
                intDayOfWeek_(2) = 1
            End If

            If cboxWed.Checked Then
                intDayOfWeek_(3) = 1
            End If

            If cboxThu.Checked Then
                intDayOfWeek_(4) = 1
            End If

            If cboxFri.Checked Then
                intDayOfWeek_(5) = 1
            End If

            If cboxSat.Checked Then
                intDayOfWeek_(6) = 1
            End If

            If cboxSun.Checked Then
                intDayOfWeek_(7) = 1
            End If
        End If

        If rbRecType3.Checked Then
            intFrequency = 3

            If rbMonth1.Checked Then
                If IsNumeric(txtNumMonthDay.Value) Then
                    intDayNum = CInt(txtNumMonthDay.Value)
                End If

                If IsNumeric(txtNumMonths1.Value) Then
                    intEvery = CInt(txtNumMonths1.Value)
                End If
            End If

            If rbMonth2.Checked Then
                ' lstMonth1 carries 1 to 5 and lstMonth2 carries -1 to -3 or 1 to 7, as added by
                ' Set_WeekOfMonth and Set_DayOfWeek.
                If IsNumeric(lstMonth1.Value) Then
                    intWeekOfMonth = CInt(lstMonth1.Value)
                End If

                If IsNumeric(lstMonth2.Value) Then
                    intDayOfWeek = CInt(lstMonth2.Value)
                End If

                If IsNumeric(txtNumMonths2.Value) Then
                    intEvery = CInt(txtNumMonths2.Value)
                End If
            End If
        End If

        'Start Date
        Dim strStartDate As String
        Dim strNextDate As String = Trim(txtStartDate.Value)
        Dim strEndDateByDate As String = Trim(txtEndByDate.Value)

        ' strStartDate is reused as a temporary for both conversions. An empty result becomes
        ' Nothing, which the parameter code later turns into an empty string.
        strStartDate = oDateFormat.CorrectFormat(Trim(txtStartDate.Value), True)
        If strStartDate <> "" Then
            strNextDate = strStartDate
        Else
            strNextDate = Nothing
        End If

        strStartDate = oDateFormat.CorrectFormat(Trim(txtEndByDate.Value), True)
        If strStartDate <> "" Then
            strEndDateByDate = strStartDate
        Else
            strEndDateByDate = Nothing
        End If


        ' Range options 1 and 2 discard any typed end date; only option 3 keeps it.
        If rbRangeType1.Checked Then
            intEndDateStatus = 1
            strEndDateByDate = Nothing
        End If

        If rbRangeType2.Checked Then
            intEndDateStatus = 2

            If IsNumeric(txtNumOccurrences.Value) Then
                intRepeat = CInt(txtNumOccurrences.Value)
            End If

            strEndDateByDate = Nothing
        End If

        If rbRangeType3.Checked Then
            intEndDateStatus = 3
        End If

        ' This is read from the posted form field radExportAs rather than from the radExport
        ' controls. A missing field converts to 0.
        intExportReportAs = CInt(Request.Form("radExportAs"))

        ' Id 0 inserts a new row stamped with the current time, while any other id updates that
        ' row. Both paths set ScheduleStatus to 1, and intRepeatStatus and intRepeatCount are not
        ' assigned here, so they are written as 0.
        If intScheduleID = 0 Then
            Dim strFields As String = "(DateEntered, ScheduleStatus, ScheduleName, ReportParameters, ExportReportAs, MailTo, MailCc, MailBcc, ReportID, StartDate, EndDate, EndDateStatus, NextDate, Repeat, RepeatStatus, RepeatCount, Frequency, Every, Weekdays, Mon, Tue, Wed, Thu, Fri, Sat, Sun, DayNum, WeekOfMonth, DayOfWeek)"
            ' Text fields are embedded as N'' Unicode literals with single quotes doubled. Numeric
            ' values are concatenated directly, and the report id and dates go in as parameters.
            Dim strValues As String = "('" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', 1, N'" & Replace(txtName.Value, "'", "''") & "', N'" & Replace(hdnParameters.Value, "'", "''") & "', " & intExportReportAs.ToString & ", N'" & Replace(txtMailTo.Value, "'", "''") & "', N'" & Replace(txtMailCc.Value, "'", "''") & "', N'" & Replace(txtMailBcc.Value, "'", "''") & "', @ReportID, @StartDate, @EndDate, " & intEndDateStatus.ToString & ", @NextDate, " & intRepeat.ToString & ", " & intRepeatStatus.ToString & ", " & intRepeatCount.ToString & ", " & intFrequency.ToString & ", " & intEvery.ToString & ", " & intRepeatType.ToString & ", " & intDayOfWeek_(1).ToString & ", " & intDayOfWeek_(2).ToString & ", " & intDayOfWeek_(3).ToString & ", " & intDayOfWeek_(4).ToString & ", " & intDayOfWeek_(5).ToString & ", " & intDayOfWeek_(6).ToString & ", " & intDayOfWeek_(7).ToString & ", " & intDayNum.ToString & ", " & intWeekOfMonth.ToString & ", " & intDayOfWeek.ToString & ")"
            strSQL = "INSERT INTO tbl_ReportSchedules " & strFields & " VALUES " & strValues

        Else
            strSQL = "UPDATE tbl_ReportSchedules SET ScheduleStatus = 1, ScheduleName = N'" & Replace(txtName.Value, "'", "''") & "', ReportParameters = N'" & Replace(hdnParameters.Value, "'", "''") & "', ExportReportAs = " & intExportReportAs.ToString & ", MailTo = N'" & Replace(txtMailTo.Value, "'", "''") & "', MailCc = N'" & Replace(txtMailCc.Value, "'", "''") & "', MailBcc = N'" & Replace(txtMailBcc.Value, "'", "''") & "', ReportID = @ReportID, StartDate = @StartDate, EndDate = @EndDate, EndDateStatus = " & intEndDateStatus.ToString & ", NextDate = @NextDate, Repeat = " & intRepeat.ToString & ", RepeatStatus = " & intRepeatStatus.ToString & ", RepeatCount = " & intRepeatCount.ToString & ", Frequency = " & intFrequency.ToString & ", Every = " & intEvery.ToString & ", Weekdays = " & intRepeatType.ToString & ", Mon = " & intDayOfWeek_(1).ToString & ", Tue = " & intDayOfWeek_(2).ToString & ", Wed = " & intDayOfWeek_(3).ToString & ", Thu = " & intDayOfWeek_(4).ToString & ", Fri = " & intDayOfWeek_(5).ToString & ", Sat = " & intDayOfWeek_(6).ToString & ", Sun = " & intDayOfWeek_(7).ToString & ", DayNum = " & intDayNum.ToString & ", WeekOfMonth = " & intWeekOfMonth.ToString & ", DayOfWeek = " & intDayOfWeek.ToString & " WHERE ScheduleID = " & intScheduleID.ToString
        End If

        Dim oDatabase As New SqlDatabase(strConnect)
        Dim oCommand As System.Data.Common.DbCommand = oDatabase.GetSqlStringCommand(strSQL)
        ' All four parameters are sent as strings. @NextDate receives the same value as
        ' @StartDate, and a missing date is sent as an empty string.
        oDatabase.AddInParameter(oCommand, "@ReportID", DbType.String, hdnReportID.Value)
        oDatabase.AddInParameter(oCommand, "@StartDate", DbType.String, If(strNextDate, ""))
        oDatabase.AddInParameter(oCommand, "@EndDate", DbType.String, If(strEndDateByDate, ""))
        oDatabase.AddInParameter(oCommand, "@NextDate", DbType.String, If(strNextDate, ""))
        Set_Schedule = oDatabase.ExecuteNonQuery(oCommand)

    End Function

    ''' <summary>
    ''' Adds the week choices, with values 1 to 4 for first through fourth and 5 for "last", then
    ''' selects intListValue if it is nonzero and present. The Integer is converted to a string for
    ''' FindByValue. Returns True in every case.
    ''' </summary>
    Function Set_WeekOfMonth(ByVal intListValue As Integer) As Boolean
        lstMonth1.Items.Add(New WebControls.ListItem("first", "1"))
        lstMonth1.Items.Add(New WebControls.ListItem("second", "2"))
        lstMonth1.Items.Add(New WebControls.ListItem("third", "3"))
        lstMonth1.Items.Add(New WebControls.ListItem("fourth", "4"))
        lstMonth1.Items.Add(New WebControls.ListItem("last", "5"))
        lstMonth1.DataBind()
        If intListValue <> 0 Then
            Dim intListItem As Integer = lstMonth1.Items.IndexOf(lstMonth1.Items.FindByValue(intListValue))
            If intListItem <> -1 Then
                lstMonth1.SelectedIndex = intListItem
            End If
        End If
        Set_WeekOfMonth = True
    End Function

    ''' <summary>
    ''' Values -1 to -3 stand for the day, weekday and weekend-day groups. Named days run from
    ''' Sunday = 1 and Monday = 2 through Saturday = 7, although Sunday is listed last. Selection
    ''' works as in Set_WeekOfMonth.
    ''' </summary>
    Function Set_DayOfWeek(ByVal intListValue As Integer) As Boolean
        lstMonth2.Items.Add(New WebControls.ListItem("day", "-1"))
        lstMonth2.Items.Add(New WebControls.ListItem("weekday", "-2"))
        lstMonth2.Items.Add(New WebControls.ListItem("weekend day", "-3"))

        lstMonth2.Items.Add(New WebControls.ListItem("Monday", "2"))
        lstMonth2.Items.Add(New WebControls.ListItem("Tuesday", "3"))
        lstMonth2.Items.Add(New WebControls.ListItem("Wednesday", "4"))
        lstMonth2.Items.Add(New WebControls.ListItem("Thursday", "5"))
        lstMonth2.Items.Add(New WebControls.ListItem("Friday", "6"))
        lstMonth2.Items.Add(New WebControls.ListItem("Saturday", "7"))
        lstMonth2.Items.Add(New WebControls.ListItem("Sunday", "1"))
        lstMonth2.DataBind()
        If intListValue <> 0 Then
            Dim intListItem As Integer = lstMonth2.Items.IndexOf(lstMonth2.Items.FindByValue(intListValue))
            If intListItem <> -1 Then
                lstMonth2.SelectedIndex = intListItem
            End If
        End If
        Set_DayOfWeek = True
    End Function


    ''' <summary>
    ''' Fills lstReport from tbl_Reports sorted by name, then inserts a "{ Select Below }" item with
    ''' value "0" at index 0, after the rows have been added.
    ''' </summary>
    Function Set_Reports(ByVal intListValue As Integer) As Boolean
        Dim oDatabase As New SqlDatabase(strConnect)
        strSQL = "SELECT ReportID, ReportTypeID, ReportName FROM tbl_Reports ORDER BY ReportName"
        Dim oDataReader As SqlDataReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)
        Dim strValue As String = String.Empty
        While oDataReader.Read
            ' Each item value packs two ids as "ReportID,ReportTypeID", with a NULL type
            ' defaulting to 1. For example, ReportID 12 with type 3 gives "12,3", and ReportID 12
            ' with a NULL type gives "12,1".
            strValue = CStr(CInt(oDataReader("ReportID"))) & "," & (If(IsDBNull(oDataReader("ReportTypeID")), "1", CInt(oDataReader("ReportTypeID"))))
            lstReport.Items.Add(New WebControls.ListItem(CStr(oDataReader("ReportName")), strValue))
        End While
        oDataReader.Close()
        oDataReader = Nothing
        lstReport.DataBind()
        lstReport.Items.Insert(0, New WebControls.ListItem("{ Select Below }", "0"))
        Set_Reports = True
    End Function

End Class
