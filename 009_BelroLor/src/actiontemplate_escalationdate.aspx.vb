''' <summary>
''' Dialog that shows an escalation time, stored as signed seconds, as separate lists relative to
''' the logged date (3) or due date (4).
''' </summary>
Public Class actiontemplate_escalationdate
    Inherits System.Web.UI.Page

    Dim strConnect As String = appConfiguration.ConnectionStringSettings.ConnectionString
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim intCalId As Integer = 0
        Dim intRelativeTo As Integer = 0
        Dim intRelativeTime As Integer = 0

        ' Lists are built only on the first request. Missing or non-numeric query values leave the
        ' zero defaults.
        If Page.IsPostBack = False Then

            If IsNumeric(Request.QueryString("calid")) Then
                intCalId = CInt(Request.QueryString("calid"))
            End If

            If IsNumeric(Request.QueryString("relativeto")) Then
                intRelativeTo = CInt(Request.QueryString("relativeto"))
            End If

            If IsNumeric(Request.QueryString("relativetime")) Then
                intRelativeTime = CInt(Request.QueryString("relativetime"))
            End If

            ' calid is kept in a hidden field so it is posted back with the form.
            hdnCalId.Value = intCalId.ToString

            Page.DataBind()
            DisplayTime(intRelativeTo, intRelativeTime)

        End If

    End Sub

    ''' <summary>
    ''' Splits a signed count of seconds into a sign and week, day, hour, minute and second parts,
    ''' then selects each part in its list. For example, -694861 gives sign 0, 1 week, 1 day, 1
    ''' hour, 1 minute and 1 second.
    ''' </summary>
    Private Function DisplayTime(ByVal intRelativeTo As Integer, ByVal intRelativeTime As Integer) As Boolean

        'CALLED FROM: Page_Load
        'PURPOSE: Display the time variables

        Dim intNegative As Integer = 0

        Dim intTempWeeks As Integer = 0
        Dim intTempDays As Integer = 0
        Dim intTempHours As Integer = 0
        Dim intTempMinutes As Integer = 0
        Dim intTempSeconds As Integer = 0
        Dim intTempRunningTotal As Integer = 0

        Dim intSelRelativeTo As Integer = 0
        Dim intSelTime As Integer = 0

        intSelRelativeTo = intRelativeTo

        intSelTime = intRelativeTime

        'BEGIN CALCULATION

        'If number is negative convert to a positive value for calculation
        'Will set the sign flag 0 = neg, 1 = positive later
        If intSelTime < 0 Then
            ' Zero counts as positive. The flag values 0 and 1 match the lstSign item values.
            intNegative = 0
            intSelTime = intSelTime * -1
        Else
            intNegative = 1
        End If

        ' 604800 = 7 * 86400. Each step removes the larger units before dividing, so every part
        ' stays within its list's range. For example, 90061 gives 0 weeks, 1 day, 1 hour, 1 minute
        ' and 1 second.
        intTempRunningTotal = intSelTime

        'get the # of weeks
        intTempWeeks = Math.Floor(intTempRunningTotal / 604800)

        'get the # of days
        intTempDays = Math.Floor((intTempRunningTotal - (intTempWeeks * 604800)) / 86400)

        'get the number of hours
        intTempHours = Math.Floor((intTempRunningTotal - (intTempWeeks * 604800) - (intTempDays * 86400)) / 3600)

        'get the number of mins
        intTempMinutes = Math.Floor((intTempRunningTotal - (intTempWeeks * 604800) - (intTempDays * 86400) - (intTempHours * 3600)) / 60)

        'get the number of secs
        intTempSeconds = intTempRunningTotal - (intTempWeeks * 604800) - (intTempDays * 86400) - (intTempHours * 3600) - (intTempMinutes * 60)

        'DISPLAY RESULTS

        'Call function to load the relative to list.
        Display_RelativeTo(intSelRelativeTo)
        'Select the sign of the time - Element 0 of the list.
        Set_TimeList(0, intNegative)
        'Select the seconds from the list. - Element 1 of the list.
        Set_TimeList(1, intTempSeconds)
        'Select the minutes from the list. - Element 2 of the list.
        Set_TimeList(2, intTempMinutes)
        'Select the hours from the list. - Element 3 of the list.
        Set_TimeList(3, intTempHours)
        'Select the days from the list. - Element 4 of the list.
        Set_TimeList(4, intTempDays)
        'Select the weeks from the list. - Element 5 of the list.
        Set_TimeList(5, intTempWeeks)

        Return True

    End Function

    Private Function Display_RelativeTo(ByVal intListValue As Integer) As Boolean

        'Called by page load to fill the relative to list.

        Dim lngIndex As Integer = 0

        ' Items are appended without clearing the list first, so this must run only once per
        ' request. It is called only from the first-load path.
        lstRelativeTo.Items.Add(New System.Web.UI.WebControls.ListItem(oGlobalSettings.SysLabels("SysLabel32") & " Logged Date", "3"))
        lstRelativeTo.Items.Add(New System.Web.UI.WebControls.ListItem(oGlobalSettings.SysLabels("SysLabel32") & " Due Date", "4"))

        ' An Integer equals Nothing when it is 0, which is the default when relativeto is missing.
        ' In that case no item is chosen here and the first item (value 3) shows.
        If Not intListValue = Nothing Then
            'find the item with the desired value
            lngIndex = lstRelativeTo.Items.IndexOf(lstRelativeTo.Items.FindByValue(intListValue.ToString()))
            'if the item is found...
            If Not lngIndex = -1 Then
                lstRelativeTo.SelectedIndex = lngIndex
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' intMode picks the list: 0 sign, 1 seconds, 2 minutes, 3 hours, 4 days, 5 weeks. An
    ''' intListValue of -1, or a value with no matching item, leaves the selection unchanged.
    ''' </summary>
    Private Function Set_TimeList(ByVal intMode As Integer, ByVal intListValue As Integer) As Boolean

        'Called by Display_Time to display the dates and times

        Dim lngDate As Integer = 0
        Dim lngIndex As Integer = 0
        Dim strTempDate As String = ""

        Select Case intMode
            Case 0  'Sign 0 = neg 1 = pos
                lstSign.Items.Clear()
                lstSign.Items.Add(New System.Web.UI.WebControls.ListItem("-", "0"))
                lstSign.Items.Add(New System.Web.UI.WebControls.ListItem("+", "1"))
                lstSign.DataBind()
                If Not intListValue = -1 Then
                    lngIndex = lstSign.Items.IndexOf(lstSign.Items.FindByValue(intListValue.ToString()))
                    If Not lngIndex = -1 Then
                        lstSign.SelectedIndex = lngIndex
                    End If
                End If
            Case 1 'Seconds
                lstSecs.Items.Clear()
                Do While lngDate < 60
                    strTempDate = lngDate.ToString("0")
                    lstSecs.Items.Add(New System.Web.UI.WebControls.ListItem(strTempDate, lngDate.ToString()))
                    lngDate = lngDate + 1
                Loop
                lstSecs.DataBind()
                If Not intListValue = -1 Then
                    lngIndex = lstSecs.Items.IndexOf(lstSecs.Items.FindByValue(intListValue.ToString()))
                    If Not lngIndex = -1 Then
                        lstSecs.SelectedIndex = lngIndex
                    End If
                End If
            Case 2 'Minutes
                lstMins.Items.Clear()
                Do While lngDate < 60
                    strTempDate = lngDate.ToString("0")
                    lstMins.Items.Add(New System.Web.UI.WebControls.ListItem(strTempDate, lngDate.ToString()))
                    lngDate = lngDate + 1
                Loop
                lstMins.DataBind()
                If Not intListValue = -1 Then
                    lngIndex = lstMins.Items.IndexOf(lstMins.Items.FindByValue(intListValue.ToString()))
                    If Not lngIndex = -1 Then
                        lstMins.SelectedIndex = lngIndex
                    End If
                End If
            Case 3 'Hours
                lstHours.Items.Clear()
                ' Hours run from 0 to 23 and days from 0 to 6, because larger amounts are carried
                ' into the next unit.
                Do While lngDate < 24
                    strTempDate = lngDate.ToString("0")
                    lstHours.Items.Add(New System.Web.UI.WebControls.ListItem(strTempDate, lngDate.ToString()))
                    lngDate = lngDate + 1
                Loop
                lstHours.DataBind()
                If Not intListValue = -1 Then
                    lngIndex = lstHours.Items.IndexOf(lstHours.Items.FindByValue(intListValue.ToString()))
                    If Not lngIndex = -1 Then
                        lstHours.SelectedIndex = lngIndex
                    End If
                End If
            Case 4 'Days
                lstDays.Items.Clear()
                Do While lngDate < 7
                    strTempDate = lngDate.ToString("0")
                    lstDays.Items.Add(New System.Web.UI.WebControls.ListItem(strTempDate, lngDate.ToString()))
                    lngDate = lngDate + 1
                Loop
                lstDays.DataBind()
                If Not intListValue = -1 Then
                    lngIndex = lstDays.Items.IndexOf(lstDays.Items.FindByValue(intListValue.ToString()))
                    If Not lngIndex = -1 Then
                        lstDays.SelectedIndex = lngIndex
                    End If
                End If
            Case 5 'weeks
                lstWeeks.Items.Clear()
                ' Week values run from 0 to 52, so a week count above 52 finds no item.
                Do While lngDate < 53
                    strTempDate = lngDate.ToString("0")
                    lstWeeks.Items.Add(New System.Web.UI.WebControls.ListItem(strTempDate, lngDate.ToString()))
                    lngDate = lngDate + 1
                Loop
                lstWeeks.DataBind()
                If Not intListValue = -1 Then
                    lngIndex = lstWeeks.Items.IndexOf(lstWeeks.Items.FindByValue(intListValue.ToString()))
                    If Not lngIndex = -1 Then
                        lstWeeks.SelectedIndex = lngIndex
                    End If
                End If
        End Select

        Return True

    End Function

End Class
