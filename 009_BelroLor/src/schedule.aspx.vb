' Backs a page that edits one recurring schedule row in tbl_CallSchedules. On first load,
' Page_Load checks the license. If the scheduleid query value is numeric and that schedule loads,
' it copies the stored frequency, pattern and range into radio buttons, text boxes and the public
' int*Type fields. It then fills the template, week-of-month and day-of-week lists and data-binds
' the page. On postback it reads the id back from the hidden txtScheduleID, calls Set_Schedule
' only for an administrator, and redirects to close.htm; Set_Schedule issues one INSERT when the
' id is 0, otherwise one UPDATE.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Class schedule
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared by Set_Schedule and Set_Templates; each one overwrites it before use, so no SQL
    ''' carries over between the two.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' Read when the page object is built and used for DateFormatTools and every SqlDatabase here,
    ''' while oScheduleDetails and oSecurityCheck get oGlobalSettings.ConnectionString instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegionID As Integer = 0
    ''' <summary>
    ''' Zero means a new schedule. Page fields reset on each request, so the id survives a postback
    ''' only through the hidden txtScheduleID.
    ''' </summary>
    Dim intScheduleID As Integer
    Dim oSecurityCheck As SecurityCheck = New SecurityCheck
    ''' <summary>
    ''' These four type fields are set only on first load, before Page.DataBind. On a postback they
    ''' keep their default of 0.
    ''' </summary>
    Public intRecType As Integer
    Public intRangeType As Integer
    Public intDailyType As Integer
    Public intMonthlyType As Integer
    ''' <summary>
    ''' Created on every Page_Load, so Set_Schedule works only after Page_Load has reached the line
    ''' that builds it.
    ''' </summary>
    Public oDateFormat As DateFormatTools
    ''' <summary>
    ''' When no schedule loads, this object's default values still feed txtName and the three list
    ''' preselections.
    ''' </summary>
    Public oScheduleDetails As ScheduleDetails = New ScheduleDetails
    Public oGlobalSettings As GlobalSettings = New GlobalSettings

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Both branches end in a redirect, so a postback never renders this page again.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        intRegionID = oGlobalSettings.Region
        oScheduleDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        ' Stays False unless the license key check passes and module 3 is enabled.
        Dim blnScheduling As Boolean = False
        Dim license As AlreRen.belroLor.Library.ApplicationLicense = New AlreRen.belroLor.Library.ApplicationLicense
        license.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If license.CheckLicenseKey("") Then
            blnScheduling = license.CheckModule(3)
        End If
        license = Nothing
        ' Response.Redirect(url) ends the response, so nothing below runs for an unlicensed
        ' request.
        If Not (blnScheduling) Then
            Response.Redirect("LicenseRestriction.aspx?moduleid=3")
        End If

        oDateFormat = New DateFormatTools(strConnect)

        If Page.IsPostBack = False Then

            intRecType = 1
            intRangeType = 1
            intDailyType = 0
            intMonthlyType = 0


            ' A non-numeric value such as "abc" gives a new schedule. A numeric id whose details
            ' fail to load is reset to 0, so a later save inserts a new row instead of updating.
            If IsNumeric(Request.QueryString("scheduleid")) Then
                intScheduleID = Request.QueryString("scheduleid")
                oScheduleDetails.ScheduleID = intScheduleID
                If Not (oScheduleDetails.GetScheduleDetails) Then
                    intScheduleID = 0
                End If
            Else
                intScheduleID = 0
            End If
            txtScheduleID.Value = intScheduleID.ToString
            txtName.Value = oScheduleDetails.ScheduleName

            If intScheduleID <> 0 Then
                ' Frequency 1 uses the rbDaily options, 2 the weekly day checkboxes, and 3 the
                ' rbMonth options. Any other value leaves the defaults set above.
                Select Case (oScheduleDetails.Frequency)
                    Case 1
                        rbRecType1.Checked = True
                        intRecType = 1
                        ' Weekdays False means an interval of Every days. True selects the second
                        ' option, which has no count.
                        If oScheduleDetails.Weekdays = False Then
                            intDailyType = 1
                            rbDaily1.Checked = True
                            txtNumDays.Value = oScheduleDetails.Every.ToString
                        Else
                            intDailyType = 2
                            rbDaily2.Checked = True
                        End If
                    Case 2
                        rbRecType2.Checked = True
                        intRecType = 2
                        txtNumWeeks.Value = oScheduleDetails.Every.ToString
                        cboxMon.Checked = oScheduleDetails.Mon
                        cboxTue.Checked = oScheduleDetails.Tue
                        cboxWed.Checked = oScheduleDetails.Wed
                        cboxThu.Checked = oScheduleDetails.Thu
                        cboxFri.Checked = oScheduleDetails.Fri
                        cboxSat.Checked = oScheduleDetails.Sat
                        cboxSun.Checked = oScheduleDetails.Sun
                    Case 3
                        rbRecType3.Checked = True
                        intRecType = 3
                        ' A nonzero DayNum selects the day-of-month option. Zero selects the
                        ' second option, whose week and weekday choices are restored by
                        ' Set_WeekOfMonth and Set_DayOfWeek below.
                        If oScheduleDetails.DayNum <> 0 Then
                            intMonthlyType = 1
                            rbMonth1.Checked = True
                            txtNumMonthDay.Value = oScheduleDetails.DayNum.ToString
                            txtNumMonths1.Value = oScheduleDetails.Every.ToString
                        Else
                            intMonthlyType = 2
                            rbMonth2.Checked = True
                            txtNumMonths2.Value = oScheduleDetails.Every.ToString
                        End If
                End Select

                If Not (IsNothing(oScheduleDetails.StartDate)) Then
                    txtStartDate.Value = oDateFormat.DisplayFormat(oScheduleDetails.StartDate, True)
                End If
                ' EndDateStatus 1 shows no end field, 2 shows an occurrence count, and 3 shows an
                ' end date.
                Select Case (oScheduleDetails.EndDateStatus)
                    Case 1
                        intRangeType = 1
                        rbRangeType1.Checked = True
                    Case 2
                        intRangeType = 2
                        rbRangeType2.Checked = True
                        txtNumOccurrences.Value = oScheduleDetails.Repeat.ToString
                    Case 3
                        intRangeType = 3
                        rbRangeType3.Checked = True
                        If Not (IsNothing(oScheduleDetails.EndDate)) Then
                            txtEndByDate.Value = oDateFormat.DisplayShortFormat(oScheduleDetails.EndDate, True)
                        End If
                End Select
            End If
            ' Lists are filled only on first load. Set_Schedule later reads
            ' lstTemplate.SelectedItem on the postback, so it relies on these items surviving the
            ' round trip.
            Set_Templates(oScheduleDetails.TemplateID)
            Set_WeekOfMonth(oScheduleDetails.WeekOfMonth)
            Set_DayOfWeek(oScheduleDetails.DayOfWeek)
            ' The OK button is enabled only when RunCheck and IsAdministrator are both true. The
            ' postback branch repeats the same test before writing.
            btnOK.Disabled = True
            If (oSecurityCheck.RunCheck) Then
                If (oSecurityCheck.IsAdministrator) Then
                    btnOK.Disabled = False
                End If
            End If
            Me.Page.DataBind()
        Else
            ' A missing or non-numeric hidden value becomes 0, which makes Set_Schedule insert.
            If IsNumeric(txtScheduleID.Value) Then
                intScheduleID = txtScheduleID.Value
            Else
                intScheduleID = 0
            End If
            'write schedule to db.and get id
            If (oSecurityCheck.RunCheck) AndAlso (oSecurityCheck.IsAdministrator) Then
                Set_Schedule(intScheduleID)
            End If
            ' Redirects whether or not a save ran.
            Response.Redirect("close.htm")
        End If
    End Sub

    ''' <summary>
    ''' Returns the ExecuteNonQuery row count, which Page_Load ignores. Each section reads its
    ''' controls only when its radio button is checked, so unread values keep their defaults;
    ''' intFrequency and intEvery have no initializer and so stay 0.
    ''' </summary>
    Public Function Set_Schedule(ByVal intScheduleID As Integer) As Integer
        Dim intFrequency As Integer
        Dim intEvery As Integer
        Dim intDayNum As Integer = 0
        Dim intWeekOfMonth As Integer = 0
        Dim intDayOfWeek As Integer = 0
        Dim intEndDateStatus As Integer = 0
        Dim intRepeat As Integer = 0
        Dim intRepeatStatus As Integer = 0
        Dim intRepeatCount As Integer = 0
        Dim intWeekDays As Integer = 0
        ' Declared with bound 7, giving indexes 0 to 7. Index 0 is never written; indexes 1 to 7
        ' map to the Mon through Sun columns.
        Dim arrFields(7) As Integer
        Dim strStartDate As String
        Dim strEndDate As String
        Dim strFields As String
        Dim strValues As String
        Dim i As Integer

        'Initialize Data Fields
        For i = 1 To 7
            arrFields(i) = 0
        Next i

        'Weekly Section
        If rbRecType1.Checked = True Then
            intFrequency = 1
            If rbDaily1.Checked = True Then
                intWeekDays = 0
                ' IsNumeric accepts "2.5", and the implicit Integer conversion rounds it to 2. A
                ' value too large for Integer throws an OverflowException.
                If IsNumeric(txtNumDays.Value) Then
                    intEvery = txtNumDays.Value
                End If
            End If
            ' The second daily option stores Weekdays = 1 with Every = 0, which is the pair
            ' Page_Load reads back as option 2.
            If rbDaily2.Checked = True Then
                intWeekDays = 1
                intEvery = 0
            End If
        End If
        If rbRecType2.Checked = True Then
            intFrequency = 2
            If IsNumeric(txtNumWeeks.Value) Then
                intEvery = txtNumWeeks.Value
            End If

            If cboxMon.Checked Then
                arrFields(1) = 1
            End If
            If cboxTue.Checked Then
                arrFields(2) = 1
            End If
            If cboxWed.Checked Then
                arrFields(3) = 1
            End If
            If cboxThu.Checked Then
                arrFields(4) = 1
            End If
            If cboxFri.Checked Then
                arrFields(5) = 1
            End If
            If cboxSat.Checked Then
                arrFields(6) = 1
            End If
            If cboxSun.Checked Then
                arrFields(7) = 1
            End If
        End If

        'Monthly Section
        If rbRecType3.Checked = True Then
            intFrequency = 3
            If rbMonth1.Checked = True Then
                If IsNumeric(txtNumMonthDay.Value) Then
                    intDayNum = txtNumMonthDay.Value
                End If
                If IsNumeric(txtNumMonths1.Value) Then
                    intEvery = txtNumMonths1.Value
                End If
            End If
            If rbMonth2.Checked = True Then
                ' These values come from the lists built by Set_WeekOfMonth and Set_DayOfWeek.
                ' Negative values such as -2 pass IsNumeric and are stored as they are.
                If IsNumeric(lstMonth1.Value) Then
                    intWeekOfMonth = lstMonth1.Value
                End If
                If IsNumeric(lstMonth2.Value) Then
                    intDayOfWeek = lstMonth2.Value
                End If
                If IsNumeric(txtNumMonths2.Value) Then
                    intEvery = txtNumMonths2.Value
                End If
            End If
        End If

        '"Starting Section
        strStartDate = Trim(txtStartDate.Value)

        strEndDate = Trim(txtEndByDate.Value)

        Dim strDate As String
        ' An empty result from CorrectFormat becomes Nothing, and the parameters below turn that
        ' into an empty string.
        strDate = oDateFormat.CorrectFormat(Trim(txtStartDate.Value), True)
        If strDate <> "" Then
            strStartDate = strDate
        Else
            strStartDate = Nothing
        End If

        strDate = oDateFormat.CorrectFormat(Trim(txtEndByDate.Value), True)
        If strDate <> "" Then
            strEndDate = strDate
        Else
            strEndDate = Nothing
        End If

        'EndDateorOccurence
        If rbRangeType1.Checked Then
            intEndDateStatus = 1
            strEndDate = Nothing
        End If
        If rbRangeType2.Checked Then
            intEndDateStatus = 2
            If IsNumeric(txtNumOccurrences.Value) Then
                intRepeat = txtNumOccurrences.Value
            End If
            strEndDate = Nothing
        End If
        If rbRangeType3.Checked Then
            intEndDateStatus = 3
        End If

        'Save data to database
        If intScheduleID = 0 Then
            ' The insert stamps DateEntered from the server clock and sets ScheduleStatus to 1.
            ' NextDate reuses the @StartDate parameter; RepeatStatus and RepeatCount are always 0
            ' from this page.
            strFields = "(DateEntered, ScheduleStatus, ScheduleName, TemplateID, StartDate, EndDate, EndDateStatus, NextDate, Repeat, RepeatStatus, RepeatCount, Frequency, Every, Weekdays, Mon, Tue, Wed, Thu, Fri, Sat, Sun, DayNum, WeekOfMonth, DayOfWeek)"
            strValues = "('" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', " & 1 & ", @ScheduleName, @TemplateID, @StartDate, @EndDate, " & intEndDateStatus.ToString & ", @StartDate, " & intRepeat.ToString & ", " & intRepeatStatus.ToString & ", " & intRepeatCount.ToString & ", " & intFrequency.ToString & ", " & intEvery.ToString & ", " & intWeekDays.ToString & ", " & arrFields(1).ToString & ", " & arrFields(2).ToString & ", " & arrFields(3).ToString & ", " & arrFields(4).ToString & ", " & arrFields(5).ToString & ", " & arrFields(6).ToString & ", " & arrFields(7).ToString & ", " & intDayNum.ToString & ", " & intWeekOfMonth.ToString & ", " & intDayOfWeek.ToString & ")"
            strSQL = "INSERT INTO tbl_CallSchedules " & strFields & " VALUES " & strValues
        Else
            ' Writes the same columns as the insert except DateEntered. NextDate is reset to the
            ' start date on every edit.
            strSQL = "UPDATE tbl_CallSchedules SET ScheduleStatus = 1, ScheduleName = @ScheduleName, TemplateID = @TemplateID, StartDate = @StartDate, EndDate = @EndDate, EndDateStatus = " & intEndDateStatus.ToString & ", NextDate = @StartDate, Repeat = " & intRepeat.ToString & ", RepeatStatus = " & intRepeatStatus.ToString & ", RepeatCount = " & intRepeatCount.ToString & ", Frequency = " & intFrequency.ToString & ", Every = " & intEvery.ToString & ", Weekdays = " & intWeekDays.ToString & ", Mon = " & arrFields(1).ToString & ", Tue = " & arrFields(2).ToString & ", Wed = " & arrFields(3).ToString & ", Thu = " & arrFields(4).ToString & ", Fri = " & arrFields(5).ToString & ", Sat = " & arrFields(6).ToString & ", Sun = " & arrFields(7).ToString & ", DayNum = " & intDayNum.ToString & ", WeekOfMonth = " & intWeekOfMonth.ToString & ", DayOfWeek = " & intDayOfWeek.ToString & " WHERE ScheduleID = " & intScheduleID.ToString
        End If
        Dim oDb As Database = New SqlDatabase(strConnect)
        Dim oCommand As DbCommand = oDb.GetSqlStringCommand(strSQL)
        ' All four parameters, TemplateID included, are passed as DbType.String, and a null value
        ' becomes an empty string.
        oDb.AddInParameter(oCommand, "@ScheduleName", DbType.String, If(txtName.Value Is Nothing, "", txtName.Value))
        ' If the user made no choice, the selected item is the "{ Select Below }" entry, so the
        ' stored TemplateID is "0".
        oDb.AddInParameter(oCommand, "@TemplateID", DbType.String, lstTemplate.SelectedItem.Value)
        oDb.AddInParameter(oCommand, "@StartDate", DbType.String, If(strStartDate Is Nothing, "", strStartDate))
        oDb.AddInParameter(oCommand, "@EndDate", DbType.String, If(strEndDate Is Nothing, "", strEndDate))
        Set_Schedule = oDb.ExecuteNonQuery(oCommand)
    End Function

    ''' <summary>
    ''' Appends five items with values 1 to 5 without clearing first, which is why Page_Load calls
    ''' it only on first load.
    ''' </summary>
    Public Function Set_WeekOfMonth(ByVal intListValue As Integer) As Boolean
        lstMonth1.Items.Add(New ListItem("first", "1")) ' Item added here
        lstMonth1.Items.Add(New ListItem("second", "2")) ' Item added here
        lstMonth1.Items.Add(New ListItem("third", "3")) ' Item added here
        lstMonth1.Items.Add(New ListItem("fourth", "4")) ' Item added here
        lstMonth1.Items.Add(New ListItem("last", "5")) ' Item added here

        lstMonth1.DataBind()

        ' Zero means no preselection. FindByValue converts the integer to text, and IndexOf of a
        ' missing item gives -1, which leaves the default selection. For example, 5 finds "last"
        ' at index 4.
        If intListValue <> 0 Then
            Dim intSelectedIndex = lstMonth1.Items.IndexOf(lstMonth1.Items.FindByValue(intListValue))
            If intSelectedIndex <> -1 Then
                lstMonth1.SelectedIndex = intSelectedIndex
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' The three grouped choices use negative values. Weekday values run Sunday = 1 through
    ''' Saturday = 7, but the list order starts at Monday, so a stored 1 selects Sunday at index 9.
    ''' </summary>
    Public Function Set_DayOfWeek(ByVal intListValue As Integer) As Boolean
        lstMonth2.Items.Add(New ListItem("day", "-1"))
        lstMonth2.Items.Add(New ListItem("weekday", "-2"))
        lstMonth2.Items.Add(New ListItem("weekend day", "-3"))
        lstMonth2.Items.Add(New ListItem("Monday", "2"))
        lstMonth2.Items.Add(New ListItem("Tuesday", "3"))
        lstMonth2.Items.Add(New ListItem("Wednesday", "4"))
        lstMonth2.Items.Add(New ListItem("Thursday", "5"))
        lstMonth2.Items.Add(New ListItem("Friday", "6"))
        lstMonth2.Items.Add(New ListItem("Saturday", "7"))
        lstMonth2.Items.Add(New ListItem("Sunday", "1"))


        lstMonth2.DataBind()

        If intListValue <> 0 Then
            Dim intSelectedIndex = lstMonth2.Items.IndexOf(lstMonth2.Items.FindByValue(intListValue))
            If intSelectedIndex <> -1 Then
                lstMonth2.SelectedIndex = intSelectedIndex
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Fills lstTemplate from tbl_CallTemplates sorted by name, with each TemplateID as the item
    ''' value. The placeholder is inserted at index 0 afterwards, so it is the default selection. A
    ''' stored id with no matching row leaves the placeholder selected, and saving then writes "0".
    ''' </summary>
    Public Function Set_Templates(ByVal intListValue As Integer) As Boolean
        Dim oDb As Database = New SqlDatabase(strConnect)
        strSQL = "SELECT TemplateID, TemplateName FROM tbl_CallTemplates ORDER BY TemplateName"
        Dim dr As SqlDataReader = oDb.ExecuteReader(CommandType.Text, strSQL)
        Do While dr.Read()
            lstTemplate.Items.Add(New ListItem(dr("TemplateName"), dr("TemplateID")))
        Loop
        ' The reader is closed once all rows have been copied into list items, before the list is
        ' bound.
        dr.Close()
        dr = Nothing

        lstTemplate.DataBind()

        lstTemplate.Items.Insert(0, (New ListItem("{ Select Below }", "0")))
        If intListValue <> 0 Then
            Dim intSelectedIndex = lstTemplate.Items.IndexOf(lstTemplate.Items.FindByValue(intListValue))
            If intSelectedIndex <> -1 Then
                lstTemplate.SelectedIndex = intSelectedIndex
            End If
        End If

        Return True
    End Function

End Class
