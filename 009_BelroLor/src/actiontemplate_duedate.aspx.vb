' This code-behind lets a user edit two signed time offsets and a notification flag on one row of
' tbl_RecordTemplatesActions. The row is picked by template, record type, action template and
' instance IDs. On the first request, Page_Load reads those IDs from the query string and Set_Form
' loads the row through Get_Settings. Set_Form splits each stored offset in seconds into a sign
' and week/day/hour/minute/second dropdowns, and the IDs are parked in hidden fields. On postback,
' Page_Load reads the IDs back from the hidden fields and rebuilds both offsets from the dropdowns
' using the same unit sizes (604800, 86400, 3600, 60). Set_Settings writes them with an UPDATE and
' the window is closed.
Option Explicit On 

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Configuration
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Public Class actiontemplate_duedate
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Read once per page instance and shared by Get_Settings and Set_Settings, each of which
    ''' builds its own SqlDatabase from it.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Supplies the SysLabels text used to label the third due-date reference option.
    ''' </summary>
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    ''' <summary>
    ''' The first request fills the form from the database, and a postback saves the form and closes
    ''' the window, so the page never redisplays after a save.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intTemplateID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intActionTemplateID As Integer = 0
        Dim intInstanceID As Integer = 0

        ' The query string is only consulted here; later postbacks rely on the hidden fields set
        ' below to know which row they are editing.
        If Not Page.IsPostBack Then

            'get the page parameters
            If IsNumeric(Request.QueryString("templateid")) Then
                ' A missing or non-numeric parameter leaves the key at 0, which Get_Settings will
                ' then use in its WHERE clause as-is.
                intTemplateID = Request.QueryString("templateid")
            End If
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = Request.QueryString("recordtypeid")
            End If
            If IsNumeric(Request.QueryString("actiontemplateid")) Then
                intActionTemplateID = Request.QueryString("actiontemplateid")
            End If
            If IsNumeric(Request.QueryString("instanceid")) Then
                intInstanceID = Request.QueryString("instanceid")
            End If

            ' The dropdowns are only populated on this first request; the postback branch reads
            ' just their posted Value.
            Set_Form(intTemplateID, intRecordTypeID, intActionTemplateID, intInstanceID)

            ' These hidden fields carry the four row keys across the postback, where they are the
            ' only source of the keys.
            hdnTemplateID.Value = intTemplateID.ToString
            hdnRecordTypeID.Value = intRecordTypeID.ToString
            hdnActionTemplateID.Value = intActionTemplateID.ToString
            hdnInstanceID.Value = intInstanceID.ToString

        Else
            ' Any hidden field that fails IsNumeric leaves its key at 0, matching the
            ' first-request defaults.
            If IsNumeric(hdnTemplateID.Value) Then
                intTemplateID = CInt(hdnTemplateID.Value)
            End If
            If IsNumeric(hdnRecordTypeID.Value) Then
                intRecordTypeID = CInt(hdnRecordTypeID.Value)
            End If
            If IsNumeric(hdnActionTemplateID.Value) Then
                intActionTemplateID = CInt(hdnActionTemplateID.Value)
            End If
            If IsNumeric(hdnInstanceID.Value) Then
                intInstanceID = CInt(hdnInstanceID.Value)
            End If

            ' Each offset is kept as a reference ID plus a signed total in seconds, the same shape
            ' the table columns use.
            Dim intRelativeToSign As Integer = 0
            Dim intLoggedRelativeToID As Integer = 0
            Dim intLoggedRelativeToTotalSecs As Integer = 0
            Dim intRelativeToID As Integer = 0
            Dim intDueRelativeToTotalSecs As Integer = 0
            Dim blnTaskNotification As Boolean = False

            Dim intValue As Integer = 0

            intRelativeToSign = 0
            ' List value 0 is the "-" item and any other number means "+"; a non-numeric sign
            ' leaves 0, so the total is treated as negative.
            If IsNumeric(lstLoggedSign.Value) Then
                If CInt(lstLoggedSign.Value) = 0 Then
                    intRelativeToSign = 0
                Else
                    intRelativeToSign = 1
                End If
            End If
            If IsNumeric(lstLoggedRelativeTo.Value) Then
                intLoggedRelativeToID = CInt(lstLoggedRelativeTo.Value)
            End If

            ' Worked example: 1 week, 2 days, 3 hours, 4 minutes, 5 seconds gives 604800 + 172800
            ' + 10800 + 240 + 5 = 788645. The largest the lists allow (52 weeks, 6 days, 23:59:59)
            ' is 32054399, well inside Integer range.
            intValue = 0
            If IsNumeric(lstLoggedWeeks.Value) Then
                intValue = intValue + (CInt(lstLoggedWeeks.Value) * 604800)
            End If
            If IsNumeric(lstLoggedDays.Value) Then
                intValue = intValue + (CInt(lstLoggedDays.Value) * 86400)
            End If
            If IsNumeric(lstLoggedHours.Value) Then
                intValue = intValue + (CInt(lstLoggedHours.Value) * 3600)
            End If
            If IsNumeric(lstLoggedMins.Value) Then
                intValue = intValue + (CInt(lstLoggedMins.Value) * 60)
            End If
            If IsNumeric(lstLoggedSecs.Value) Then
                intValue = intValue + CInt(lstLoggedSecs.Value)
            End If

            ' Only the magnitude is built above, so the sign is applied last; a zero total stays
            ' zero whichever sign is chosen.
            If intRelativeToSign = 0 Then
                intValue = intValue * -1
            End If
            intLoggedRelativeToTotalSecs = intValue

            blnTaskNotification = cboxTaskNotification.Checked

            ' Reset so the logged-date sign cannot carry over into the due-date total when
            ' lstDueSign has no numeric value.
            intRelativeToSign = 0
            If IsNumeric(lstDueSign.Value) Then
                If CInt(lstDueSign.Value) = 0 Then
                    intRelativeToSign = 0
                Else
                    intRelativeToSign = 1
                End If
            End If
            If IsNumeric(lstDueRelativeTo.Value) Then
                intRelativeToID = CInt(lstDueRelativeTo.Value)
            End If

            ' Must be cleared again, otherwise the logged-date seconds would be added into the
            ' due-date total.
            intValue = 0
            If IsNumeric(lstDueWeeks.Value) Then
                intValue = intValue + (CInt(lstDueWeeks.Value) * 604800)
            End If
            If IsNumeric(lstDueDays.Value) Then
                intValue = intValue + (CInt(lstDueDays.Value) * 86400)
            End If
            If IsNumeric(lstDueHours.Value) Then
                intValue = intValue + (CInt(lstDueHours.Value) * 3600)
            End If
            If IsNumeric(lstDueMins.Value) Then
                intValue = intValue + (CInt(lstDueMins.Value) * 60)
            End If
            If IsNumeric(lstDueSecs.Value) Then
                intValue = intValue + CInt(lstDueSecs.Value)
            End If

            If intRelativeToSign = 0 Then
                intValue = intValue * -1
            End If
            intDueRelativeToTotalSecs = intValue

            ' The affected-row count returned by Set_Settings is not checked, so a key set that
            ' matches no row saves nothing without any message.
            Set_Settings(intTemplateID, intRecordTypeID, intActionTemplateID, intInstanceID, intLoggedRelativeToID, intLoggedRelativeToTotalSecs, blnTaskNotification, intRelativeToID, intDueRelativeToTotalSecs)
            ' Closing happens on every postback, after the update has run.
            Dim util As New ClientUtils()
            util.CloseThisWindow(Me)
        End If

    End Sub

    ''' <summary>
    ''' Loads the stored settings and pushes them into the reference lists, the six time lists and
    ''' the checkbox for both offsets; it always returns True.
    ''' </summary>
    Private Function Set_Form(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer, ByVal intActionTemplateID As Integer, ByVal intInstanceID As Integer) As Boolean
        Dim intSign As Integer = 0
        Dim intWeeks As Integer = 0
        Dim intDays As Integer = 0
        Dim intHours As Integer = 0
        Dim intMins As Integer = 0
        Dim intSecs As Integer = 0
        ' These initial values act as defaults, because Get_Settings only overwrites them when a
        ' row is found. With no row, the logged reference preselects item 1, while the due
        ' reference stays 0 and gets no preselection.
        Dim intLoggedRelativeToID As Integer = 1
        Dim intLoggedRelativeToValue As Integer = 0
        Dim blnNotificationWhenLogged As Boolean = False
        Dim intRelativeToID As Integer = 0
        Dim intRelativeToValue As Integer = 0

        ' All five outputs come back ByRef; the four key arguments are only used to find the row.
        Get_Settings(intTemplateID, intRecordTypeID, intActionTemplateID, intInstanceID, intLoggedRelativeToID, intLoggedRelativeToValue, blnNotificationWhenLogged, intRelativeToID, intRelativeToValue)

        ' Extract the various fields needed for the UI
        ' Logged Date
        If intLoggedRelativeToValue < 0 Then
            ' A negative offset maps to the "-" item (value 0) and is made positive, so the floor
            ' divisions below work on the magnitude; zero and positive values map to "+" (value
            ' 1).
            intSign = 0
            intLoggedRelativeToValue = intLoggedRelativeToValue * -1
        Else
            intSign = 1
        End If
        Dim intWorkValue As Integer = intLoggedRelativeToValue
        ' Worked example for 788645 seconds: weeks = floor(788645/604800) = 1, leaving 183845;
        ' days = 2, leaving 11045; hours = 3, leaving 245; minutes = 4; seconds = 5. This reverses
        ' the sum built in Page_Load.
        intWeeks = Math.Floor(intWorkValue / 604800)
        intDays = Math.Floor((intWorkValue - (intWeeks * 604800)) / 86400)
        intHours = Math.Floor((intWorkValue - (intWeeks * 604800) - (intDays * 86400)) / 3600)
        intMins = Math.Floor((intWorkValue - (intWeeks * 604800) - (intDays * 86400) - (intHours * 3600)) / 60)
        intSecs = intWorkValue - (intWeeks * 604800) - (intDays * 86400) - (intHours * 3600) - (intMins * 60)

        ' Set the screen lists for Logged Date
        Display_LoggedDateRelativeTo(intLoggedRelativeToID)

        ' Mode selects the list (0 sign, 1 seconds, 2 minutes, 3 hours, 4 days, 5 weeks). A count
        ' over 52 weeks finds no matching item, so that list keeps its default selection.
        Set_LoggedDateTimeList(0, intSign)
        Set_LoggedDateTimeList(1, intSecs)
        Set_LoggedDateTimeList(2, intMins)
        Set_LoggedDateTimeList(3, intHours)
        Set_LoggedDateTimeList(4, intDays)
        Set_LoggedDateTimeList(5, intWeeks)

        ' Restores the checkbox from the NotificationWhenLogged column, or False when it is null.
        cboxTaskNotification.Checked = blnNotificationWhenLogged

        ' Due Date
        If intRelativeToValue < 0 Then
            ' The same sign handling as the logged offset, applied to the due-date offset.
            intSign = 0
            intRelativeToValue = intRelativeToValue * -1
        Else
            intSign = 1
        End If
        Dim intDueWorkValue As Integer = intRelativeToValue
        ' The same decomposition as the logged offset; the remainders always fall inside the 0-59,
        ' 0-23 and 0-6 list ranges.
        intWeeks = Math.Floor(intDueWorkValue / 604800)
        intDays = Math.Floor((intDueWorkValue - (intWeeks * 604800)) / 86400)
        intHours = Math.Floor((intDueWorkValue - (intWeeks * 604800) - (intDays * 86400)) / 3600)
        intMins = Math.Floor((intDueWorkValue - (intWeeks * 604800) - (intDays * 86400) - (intHours * 3600)) / 60)
        intSecs = intDueWorkValue - (intWeeks * 604800) - (intDays * 86400) - (intHours * 3600) - (intMins * 60)

        ' Set the screen lists for Due Date
        Display_DueDateRelativeTo(intRelativeToID)

        ' The sign list must be filled along with the others, because Page_Load reads
        ' lstDueSign.Value on postback.
        Set_DueDateTimeList(0, intSign)
        Set_DueDateTimeList(1, intSecs)
        Set_DueDateTimeList(2, intMins)
        Set_DueDateTimeList(3, intHours)
        Set_DueDateTimeList(4, intDays)
        Set_DueDateTimeList(5, intWeeks)

        Return True

    End Function

    ''' <summary>
    ''' Fills the five ByRef outputs from the first matching row. If no row matches, the caller's
    ''' values are left untouched. When a row exists, null columns get defaults: reference IDs
    ''' become 1, offsets 0 and the flag False.
    ''' </summary>
    Private Sub Get_Settings(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer, ByVal intActionTemplateID As Integer, ByVal intInstanceID As Integer, ByRef intLoggedRelativeToID As Integer, ByRef intLoggedRelativeToValue As Integer, ByRef blnNotificationWhenLogged As Boolean, ByRef intRelativeToID As Integer, ByRef intRelativeToValue As Integer)

        Dim strSQL As String = String.Empty
        Dim drReader As SqlDataReader

        ' The four keys are Integers turned into text, so the WHERE clause only ever holds
        ' numbers. Only the first returned row is read even if several match.
        strSQL = "SELECT LoggedRelativeToID, LoggedRelativeToValue, NotificationWhenLogged, RelativeToID, RelativeToValue " _
                & "FROM tbl_RecordTemplatesActions " _
                & "WHERE TemplateID = " & intTemplateID.ToString _
                & " AND RecordTypeID = " & intRecordTypeID.ToString _
                & " AND ActionTemplateID = " & intActionTemplateID.ToString _
                & " AND InstanceID = " & intInstanceID.ToString

        Dim db As Database
        db = New SqlDatabase(strConnect)
        ' The reader is closed at the end of this method whether or not a row was read.
        drReader = db.ExecuteReader(CommandType.Text, strSQL)

        ' find any values, there should only be one
        If drReader.Read Then
            ' Unlike a missing row, a null reference ID here becomes 1, not the caller's starting
            ' value.
            If Not IsDBNull(drReader("LoggedRelativeToID")) Then
                intLoggedRelativeToID = CInt(drReader("LoggedRelativeToID"))
            Else
                intLoggedRelativeToID = 1
            End If
            If Not IsDBNull(drReader("LoggedRelativeToValue")) Then
                intLoggedRelativeToValue = CInt(drReader("LoggedRelativeToValue"))
            Else
                intLoggedRelativeToValue = 0
            End If
            If Not IsDBNull(drReader("NotificationWhenLogged")) Then
                blnNotificationWhenLogged = CBool(drReader("NotificationWhenLogged"))
            Else
                blnNotificationWhenLogged = False
            End If
            If Not IsDBNull(drReader("RelativeToID")) Then
                intRelativeToID = CInt(drReader("RelativeToID"))
            Else
                intRelativeToID = 1
            End If
            If Not IsDBNull(drReader("RelativeToValue")) Then
                intRelativeToValue = CInt(drReader("RelativeToValue"))
            Else
                intRelativeToValue = 0
            End If

        End If

        ' Closing the reader releases the underlying database resources held by this query.
        drReader.Close()
        drReader = Nothing

    End Sub

    ''' <summary>
    ''' Writes both offsets, both reference IDs and the flag onto the row identified by the four
    ''' keys and returns ExecuteNonQuery's affected-row count. It issues no INSERT, so it only
    ''' changes an existing row.
    ''' </summary>
    Private Function Set_Settings(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer, ByVal intActionTemplateID As Integer, ByVal intInstanceID As Integer, ByVal intLoggedRelativeToID As Integer, ByVal intLoggedRelativeToValue As Integer, ByVal blnNotificationWhenLogged As Boolean, ByVal intRelativeToID As Integer, ByVal intRelativeToValue As Integer) As Integer

        Dim strSQL As String = String.Empty

        ' The Boolean goes through DBBoolean so the SQL text holds a 1 or 0 literal for the flag
        ' column.
        strSQL = "UPDATE tbl_RecordTemplatesActions " _
                & "SET LoggedRelativeToID = " & intLoggedRelativeToID.ToString _
                & ", LoggedRelativeToValue = " & intLoggedRelativeToValue.ToString _
                & ", NotificationWhenLogged = " & DBBoolean(blnNotificationWhenLogged) _
                & ", RelativeToID = " & intRelativeToID.ToString _
                & ", RelativeToValue = " & intRelativeToValue.ToString _
                & " WHERE TemplateID = " & intTemplateID.ToString _
                & " AND RecordTypeID = " & intRecordTypeID.ToString _
                & " AND ActionTemplateID = " & intActionTemplateID.ToString _
                & " AND InstanceID = " & intInstanceID.ToString

        Dim db As Database
        db = New SqlDatabase(strConnect)
        Return db.ExecuteNonQuery(CommandType.Text, strSQL)

    End Function

    ''' <summary>
    ''' Appends three reference options with values 1-3 and selects the stored one. The third label
    ''' combines the configurable SysLabel32 text with "Logged Date".
    ''' </summary>
    Private Function Display_DueDateRelativeTo(ByVal intListValue As Integer) As Boolean

        Dim intIndex As Integer = 0

        lstDueRelativeTo.Items.Add(New ListItem("Parent Record Logged Date", "1"))
        lstDueRelativeTo.Items.Add(New ListItem("Parent Record Due Date", "2"))
        lstDueRelativeTo.Items.Add(New ListItem(oGlobalSettings.SysLabels("SysLabel32") & " Logged Date", "3"))

        ' A value of 0 means nothing was stored, so no selection is made. A value with no matching
        ' item also leaves the list's default selection.
        If intListValue <> 0 Then
            intIndex = lstDueRelativeTo.Items.IndexOf(lstDueRelativeTo.Items.FindByValue(intListValue.ToString))
            If intIndex <> -1 Then
                lstDueRelativeTo.SelectedIndex = intIndex
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Offers only two reference options (values 1 and 2), so a stored logged reference of 3 finds
    ''' no item and nothing is preselected.
    ''' </summary>
    Private Function Display_LoggedDateRelativeTo(ByVal intListValue As Integer) As Boolean

        Dim intIndex As Integer = 0

        lstLoggedRelativeTo.Items.Add(New ListItem("Parent Record Logged Date", "1"))
        lstLoggedRelativeTo.Items.Add(New ListItem("Parent Record Due Date", "2"))

        If intListValue <> 0 Then
            intIndex = lstLoggedRelativeTo.Items.IndexOf(lstLoggedRelativeTo.Items.FindByValue(intListValue.ToString))
            If intIndex <> -1 Then
                lstLoggedRelativeTo.SelectedIndex = intIndex
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Fills one due-date list chosen by intMode and selects intListValue in it. Mode 0 is sign
    ''' (0/1), 1 seconds 0-59, 2 minutes 0-59, 3 hours 0-23, 4 days 0-6 and 5 weeks 0-52. Passing -1
    ''' skips selection, and any other mode does nothing.
    ''' </summary>
    Private Function Set_DueDateTimeList(ByVal intMode As Integer, ByVal intListValue As Integer) As Boolean

        Dim x As Integer = 0
        Dim intIndex As Integer = 0
        Dim strText As String = String.Empty

        ' Each case clears its list first, so the list holds only the freshly added items.
        Select Case intMode
            Case 0
                ' DateTime Sign
                lstDueSign.Items.Clear()
                lstDueSign.Items.Add(New ListItem("-", "0"))
                lstDueSign.Items.Add(New ListItem("+", "1"))

                lstDueSign.DataBind()
                If intListValue <> -1 Then
                    intIndex = lstDueSign.Items.IndexOf(lstDueSign.Items.FindByValue(intListValue.ToString))
                    If intIndex <> -1 Then
                        lstDueSign.SelectedIndex = intIndex
                    End If
                End If

            Case 1
                lstDueSecs.Items.Clear()
                For x = 0 To 59
                    ' The "0" format gives plain digits with no padding, so the displayed text
                    ' equals the item value.
                    strText = x.ToString("0")
                    lstDueSecs.Items.Add(New ListItem(strText, x.ToString))
                Next
                lstDueSecs.DataBind()
                If intListValue <> -1 Then
                    intIndex = lstDueSecs.Items.IndexOf(lstDueSecs.Items.FindByValue(intListValue.ToString))
                    If intIndex <> -1 Then
                        lstDueSecs.SelectedIndex = intIndex
                    End If
                End If

            Case 2
                lstDueMins.Items.Clear()
                For x = 0 To 59
                    strText = x.ToString("0")
                    lstDueMins.Items.Add(New ListItem(strText, x.ToString))
                Next
                lstDueMins.DataBind()
                If intListValue <> -1 Then
                    intIndex = lstDueMins.Items.IndexOf(lstDueMins.Items.FindByValue(intListValue.ToString))
                    If intIndex <> -1 Then
                        lstDueMins.SelectedIndex = intIndex
                    End If
                End If

            Case 3
                lstDueHours.Items.Clear()
                For x = 0 To 23
                    strText = x.ToString("0")
                    lstDueHours.Items.Add(New ListItem(strText, x.ToString))
                Next
                lstDueHours.DataBind()
                If intListValue <> -1 Then
                    intIndex = lstDueHours.Items.IndexOf(lstDueHours.Items.FindByValue(intListValue.ToString))
                    If intIndex <> -1 Then
                        lstDueHours.SelectedIndex = intIndex
                    End If
                End If

            Case 4
                lstDueDays.Items.Clear()
                ' Days stop at 6 because a seventh day is carried into the weeks list by the
                ' decomposition in Set_Form.
                For x = 0 To 6
                    strText = x.ToString("0")
                    lstDueDays.Items.Add(New ListItem(strText, x.ToString))
                Next
                lstDueDays.DataBind()
                If intListValue <> -1 Then
                    intIndex = lstDueDays.Items.IndexOf(lstDueDays.Items.FindByValue(intListValue.ToString))
                    If intIndex <> -1 Then
                        lstDueDays.SelectedIndex = intIndex
                    End If
                End If

            Case 5
                lstDueWeeks.Items.Clear()
                For x = 0 To 52
                    strText = x.ToString("0")
                    lstDueWeeks.Items.Add(New ListItem(strText, x.ToString))
                Next
                lstDueWeeks.DataBind()
                If intListValue <> -1 Then
                    intIndex = lstDueWeeks.Items.IndexOf(lstDueWeeks.Items.FindByValue(intListValue.ToString))
                    If intIndex <> -1 Then
                        lstDueWeeks.SelectedIndex = intIndex
                    End If
                End If

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Mirrors Set_DueDateTimeList for the logged-date lists, with the same mode numbers, ranges
    ''' and -1 meaning no selection.
    ''' </summary>
    Private Function Set_LoggedDateTimeList(ByVal intMode As Integer, ByVal intListValue As Integer) As Boolean

        Dim x As Integer = 0
        Dim intIndex As Integer = 0
        Dim strText As String = String.Empty

        Select Case intMode
            Case 0
                ' DateTime Sign
                lstLoggedSign.Items.Clear()
                lstLoggedSign.Items.Add(New ListItem("-", "0"))
                lstLoggedSign.Items.Add(New ListItem("+", "1"))

                lstLoggedSign.DataBind()
                If intListValue <> -1 Then
                    intIndex = lstLoggedSign.Items.IndexOf(lstLoggedSign.Items.FindByValue(intListValue.ToString))
                    If intIndex <> -1 Then
                        lstLoggedSign.SelectedIndex = intIndex
                    End If
                End If

            Case 1
                lstLoggedSecs.Items.Clear()
                For x = 0 To 59
                    strText = x.ToString("0")
                    lstLoggedSecs.Items.Add(New ListItem(strText, x.ToString))
                Next
                lstLoggedSecs.DataBind()
                If intListValue <> -1 Then
                    intIndex = lstLoggedSecs.Items.IndexOf(lstLoggedSecs.Items.FindByValue(intListValue.ToString))
                    If intIndex <> -1 Then
                        lstLoggedSecs.SelectedIndex = intIndex
                    End If
                End If

            Case 2
                lstLoggedMins.Items.Clear()
                For x = 0 To 59
                    strText = x.ToString("0")
                    lstLoggedMins.Items.Add(New ListItem(strText, x.ToString))
                Next
                lstLoggedMins.DataBind()
                If intListValue <> -1 Then
                    intIndex = lstLoggedMins.Items.IndexOf(lstLoggedMins.Items.FindByValue(intListValue.ToString))
                    If intIndex <> -1 Then
                        lstLoggedMins.SelectedIndex = intIndex
                    End If
                End If

            Case 3
                lstLoggedHours.Items.Clear()
                For x = 0 To 23
                    strText = x.ToString("0")
                    lstLoggedHours.Items.Add(New ListItem(strText, x.ToString))
                Next
                lstLoggedHours.DataBind()
                If intListValue <> -1 Then
                    intIndex = lstLoggedHours.Items.IndexOf(lstLoggedHours.Items.FindByValue(intListValue.ToString))
                    If intIndex <> -1 Then
                        lstLoggedHours.SelectedIndex = intIndex
                    End If
                End If

            Case 4
                lstLoggedDays.Items.Clear()
                For x = 0 To 6
                    strText = x.ToString("0")
                    lstLoggedDays.Items.Add(New ListItem(strText, x.ToString))
                Next
                lstLoggedDays.DataBind()
                If intListValue <> -1 Then
                    intIndex = lstLoggedDays.Items.IndexOf(lstLoggedDays.Items.FindByValue(intListValue.ToString))
                    If intIndex <> -1 Then
                        lstLoggedDays.SelectedIndex = intIndex
                    End If
                End If

            Case 5
                lstLoggedWeeks.Items.Clear()
                For x = 0 To 52
                    strText = x.ToString("0")
                    lstLoggedWeeks.Items.Add(New ListItem(strText, x.ToString))
                Next
                lstLoggedWeeks.DataBind()
                If intListValue <> -1 Then
                    intIndex = lstLoggedWeeks.Items.IndexOf(lstLoggedWeeks.Items.FindByValue(intListValue.ToString))
                    If intIndex <> -1 Then
                        lstLoggedWeeks.SelectedIndex = intIndex
                    End If
                End If

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Converts a Boolean into the literal text "1" or "0" for the UPDATE statement built in
    ''' Set_Settings.
    ''' </summary>
    Private Function DBBoolean(ByVal blnIn As Boolean) As String
        If blnIn Then
            Return "1"
        Else
            Return "0"
        End If
    End Function

End Class
