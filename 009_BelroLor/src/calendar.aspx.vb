' Serves a date-and-time picker page. After a security check it reads the user's region culture to
' decide day/month order and 12- or 24-hour time. On first load it parses the incoming date from
' the query string, fills the hour and minute lists, and writes the chosen values into literals
' and a hidden AM/PM field for the page's script. intRegionID is the shared state that ties these
' steps together, so Page_Load must set it before assigning oDateFormat.Region and before calling
' SetHours.
Imports System.Globalization

Public Class calendar
    Inherits System.Web.UI.Page
    ' -----------------------------------------------------------------------------------
    ' calendar.aspx
    ' Version 04.14
    ' -----------------------------------------------------------------------------------

    ' Set global variables
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Public oDateFormat As DateFormatTools
    ''' <summary>
    ''' The magnitude is 1 for month-first and 2 for day-first date order, and a negative sign marks
    ''' a 24-hour clock; it stays 0 only until Page_Load sets it.
    ''' </summary>
    Dim intRegionID As Integer = 0

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim oSecurity As New SecurityCheck

        'standard functions
        oSecurity.ConnectionString = oGlobalSettings.ConnectionString
        ' When the check fails, Response.Redirect sends the user to denied.aspx and by default
        ' ends the response.
        If oSecurity.RunCheck = True Then
            oDateFormat = New DateFormatTools(oGlobalSettings.ConnectionString)
            Dim oUser As New AlreRen.belroLor.Library.UserDetails

            Dim oCurrCulture As CultureInfo = CultureInfo.GetCultureInfo(oSecurity.UserDetails.UserRegion)
            ' Only the first letter of the short date pattern matters: "M/d/yyyy" gives "M" and
            ' region 1, "dd/MM/yyyy" gives "D" and region 2, and "yyyy/MM/dd" falls to the default
            ' of 2.
            Dim strTestDate As String = Mid(oCurrCulture.DateTimeFormat.ShortDatePattern, 1, 1).ToUpper()
            Select Case strTestDate
                Case "D"
                    intRegionID = 2
                Case "M"
                    intRegionID = 1
                Case Else
                    intRegionID = 2
            End Select

            ' This comparison is case-sensitive and the text is not upper-cased, so only a capital
            ' "H" (24-hour hours) matches; "h:mm:ss tt" leaves the value positive, while
            ' "HH:mm:ss" turns 2 into -2.
            Select Case String.Compare(Mid(oCurrCulture.DateTimeFormat.LongTimePattern, 1, 1), "H")
            Case 0
                intRegionID = intRegionID * -1
            End Select

        Else
            Response.Redirect("denied.aspx")
        End If

        ' ********************************************************************************
        ' Page Load
        ' only execute on the first time into the page
        ' ********************************************************************************
        If Page.IsPostBack = False Then
            ' 1. SetUpVariables
            Dim intSelectedDay As Integer = 0
            Dim intSelectedMonth As Integer = 0
            Dim intSelectedYear As Integer = 0

            Dim intSelectedHours As Integer = 0
            Dim intSelectedMins As Integer = 0
            Dim intSelectedAMPM As Integer = 0

            Dim strCallBackForm As String = ""
            Dim strCurrDate As String = ""
            Dim strCallMode As String = ""

            ' 2. GetCallBackForm parameter
            strCallBackForm = Request.QueryString("field")

            ' 3. GetCurrDate parameter
            strCurrDate = Request.QueryString("currdate")

            ' 3. GetCallMode parameter
            strCallMode = Request.QueryString("calmode")
            Dim intCallMode As Integer = 0
            ' An empty or non-numeric calmode falls back to "0", and only mode "1" hides the
            ' settime section.
            If strCallMode = "" OrElse Not Integer.TryParse(strCallMode, intCallMode) Then
                strCallMode = "0"
            End If
            If strCallMode = "1" Then
                settime.Visible = False
            End If

            ' 4. SetupTempCurrentDate
            oDateFormat.Region = intRegionID
            ' CorrectFormat needs the region set first. When its result is a date, that text
            ' replaces strCurrDate and every date and time part comes from it; otherwise the page
            ' uses today at 12:00 with the AM flag, and strCurrDate keeps the raw query text.
            If IsDate(oDateFormat.CorrectFormat(strCurrDate, True)) Then
                ' the date coming into the calendar is correct
                strCurrDate = oDateFormat.CorrectFormat(strCurrDate, True)
                intSelectedDay = Day(CDate(strCurrDate))
                intSelectedMonth = Month(CDate(strCurrDate))
                intSelectedYear = Year(CDate(strCurrDate))

                intSelectedHours = Hour(CDate(strCurrDate))
                ' For 12-hour regions the hour is mapped from 0–23 to 1–12, so 0 becomes 12 and 13
                ' becomes 1. The flag is 0 only when the text contains "AM". For 24-hour regions
                ' the hour stays 0–23 and time1 is hidden.
                If intRegionID > 0 Then
                    If intSelectedHours = 0 Then
                        intSelectedHours = 12
                    End If
                    If intSelectedHours > 12 Then
                        intSelectedHours = intSelectedHours - 12
                    End If
                    If InStr(UCase(strCurrDate), "AM") Then
                        intSelectedAMPM = 0
                    Else
                        intSelectedAMPM = 1
                    End If
                Else
                    time1.Visible = False
                End If
                intSelectedMins = Minute(CDate(strCurrDate))
            Else
                intSelectedDay = Day(Today)
                intSelectedMonth = Month(Today)
                intSelectedYear = Year(Today)

                intSelectedHours = 12
                intSelectedMins = 0
                intSelectedAMPM = 0
                If intRegionID > 0 Then
                    time1.Visible = True
                Else
                    time1.Visible = False
                End If
            End If

            ' 5. calloutSetHours
            SetHours(intSelectedHours)

            ' 6. calloutSetMins
            SetMins(intSelectedMins)

            ' 7. calloutSetAM/PM
            hdnAMPM.Value = ""
            ' hdnAMPM mirrors the text itself: if both markers appear, PM wins because it is
            ' checked last, and if neither appears the value stays empty.
            If InStr(UCase(strCurrDate), "AM") Then
                hdnAMPM.Value = "AM"
            End If
            If InStr(UCase(strCurrDate), "PM") Then
                hdnAMPM.Value = "PM"
            End If

            ' Text taken from the query string is JavaScript-encoded before output, while the
            ' numeric literals are plain integers. Literals 11–13 always carry today, whatever
            ' date was selected.
            Literal1.Text = System.Web.HttpUtility.JavaScriptStringEncode(strCallBackForm)
            Literal2.Text = ""
            Literal3.Text = intSelectedDay.ToString
            Literal4.Text = intSelectedMonth.ToString
            Literal5.Text = intSelectedYear.ToString
            Literal6.Text = intSelectedHours.ToString
            Literal7.Text = intSelectedMins.ToString
            Literal8.Text = intSelectedAMPM.ToString
            Literal9.Text = strCallMode
            Literal10.Text = System.Web.HttpUtility.JavaScriptStringEncode(strCurrDate)
            ' set literals 11, 12 and 13 to the actual date
            Literal11.Text = CStr(Day(Today))
            Literal12.Text = CStr(Month(Today))
            Literal13.Text = CStr(Year(Today))

            Page.DataBind()
        End If

        oGlobalSettings = Nothing
        oSecurity = Nothing

    End Sub
    ''' <summary>
    ''' Builds two-digit items 01–12 or 00–23 depending on the sign of intRegionID, then selects the
    ''' item matching the given hour formatted the same way. With no match the selection is left
    ''' unchanged. Items are appended without clearing, so this runs once per first load; it always
    ''' returns True.
    ''' </summary>
    Function SetHours(intSelectedValue As Integer) As Boolean
        Dim rLoop As Integer = 0
        Dim rStart As Integer = 0
        Dim rEnd As Integer = 0
        Dim szValue As String = ""

        If intRegionID > 0 Then
            rStart = 1 : rEnd = 12
        Else
            rStart = 0 : rEnd = 23
        End If
        For rLoop = rStart To rEnd
            szValue = rLoop.ToString("00")
            hours.Items.Add(New System.Web.UI.WebControls.ListItem(szValue, szValue))
        Next
        rLoop = hours.Items.IndexOf(hours.Items.FindByValue(intSelectedValue.ToString("00")))
        If rLoop <> -1 Then hours.SelectedIndex = rLoop

        Return True
    End Function
    ''' <summary>
    ''' Works like SetHours for minutes 00–59, so any value from 0 to 59 finds its item; it always
    ''' returns True.
    ''' </summary>
    Function SetMins(intSelectedValue As Integer) As Boolean
        Dim rLoop As Integer = 0
        Dim szValue As String = ""

        For rLoop = 0 To 59
            szValue = rLoop.ToString("00")
            mins.Items.Add(New System.Web.UI.WebControls.ListItem(szValue, szValue))
        Next
        rLoop = mins.Items.IndexOf(mins.Items.FindByValue(intSelectedValue.ToString("00")))
        If rLoop <> -1 Then mins.SelectedIndex = rLoop

        Return True
    End Function
End Class
