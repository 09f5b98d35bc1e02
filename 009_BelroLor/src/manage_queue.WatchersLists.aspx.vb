' Fills the queue form's dropdowns and saves the queue's watcher settings from two grids into
' tbl_SystemActionTemplates. Set_WatcherTemplates deletes every row for the queue and then inserts
' one row per grid row that has a positive ActionID. Set_TaskWatcherTemplates only inserts, so it
' has to run after Set_WatcherTemplates or that delete would remove its rows. The list builders
' add items straight into the controls without clearing them, so each call appends another full
' range. The SQL helpers read the page-level strConnect, and two of them store their query in the
' shared strSQL field.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library.System4
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Net.Mail

Partial Public Class manage_queue
    Inherits System.Web.UI.Page


#Region "VARIABLES"

#End Region

#Region "CONTROLS"

#End Region


    ''' <summary>
    ''' Set_WatcherTemplates (when adding or editing a queue)
    ''' </summary>
    ''' <param name="intQueueID">Identifier for queue dataset to be saved to database</param>
    ''' <remarks></remarks>
    Public Sub Set_WatcherTemplates(ByVal intQueueID As Integer)

        Dim strSQLInitialize As String = String.Empty

        Dim objDatabase As SqlDatabase = New SqlDatabase(strConnect)

        Dim intTemplateID As Integer = -1

        'first delete all watcher templates for the queue
        strSQLInitialize = "DELETE FROM tbl_SystemActionTemplates WHERE QueueID = " & intQueueID.ToString

        ' This delete is keyed only on QueueID, so it also removes the task rows written by
        ' Set_TaskWatcherTemplates.
        objDatabase.ExecuteNonQuery(CommandType.Text, strSQLInitialize)

        Dim hdnActionID As HtmlControls.HtmlInputHidden
        Dim chkWatcher As CheckBox
        Dim chkPrimaryWatcher As CheckBox
        Dim chkSecondaryWatcher As CheckBox
        Dim lstUrl As DropDownList

        For Each gvrWatcher As GridViewRow In gvWatcherType.Rows

            ' Resetting to -1 on each row keeps a row with a non-numeric hidden value from reusing
            ' the previous row's number.
            intTemplateID = -1

            hdnActionID = CType(gvrWatcher.FindControl("hdnActionID"), HtmlControls.HtmlInputHidden)
            chkWatcher = CType(gvrWatcher.FindControl("chkWatcher"), CheckBox)
            chkPrimaryWatcher = CType(gvrWatcher.FindControl("chkPrimaryWatcher"), CheckBox)
            chkSecondaryWatcher = CType(gvrWatcher.FindControl("chkSecondaryWatcher"), CheckBox)
            lstUrl = CType(gvrWatcher.FindControl("lstUpdateTemplate"), DropDownList)

            ' IsNumeric guards CInt: a hidden value of "12" gives 12, while an empty or text value
            ' leaves -1. The check below then skips that row, and it also skips zero or negative
            ' values.
            If IsNumeric(hdnActionID.Value) Then intTemplateID = CInt(hdnActionID.Value)

            If intTemplateID > 0 Then

                ' The hidden field's value goes into ActionID, and the checkboxes become 0/1 flags
                ' in the SQL text. For example, queue 7, action 12, watcher on, primary off and
                ' secondary on build VALUES (7, 12, @TemplateID, 1, 0, 1).
                strSQLInitialize = "INSERT INTO tbl_SystemActionTemplates (QueueID, ActionID, " & _
                                    "TemplateID, Watchers, PrimaryIsWatcher, SecondaryIsWatcher) " & _
                                    "VALUES (" & intQueueID.ToString & ", " & intTemplateID & ", @TemplateID, " & If(chkWatcher.Checked, 1, 0) & ", " & If(chkPrimaryWatcher.Checked, 1, 0) & ", " & If(chkSecondaryWatcher.Checked, 1, 0) & ")"

                Dim cmdInsert As DbCommand = objDatabase.GetSqlStringCommand(strSQLInitialize)
                ' The dropdown's selected value is the only part sent as a parameter, as a string.
                ' It is empty when the list has no selection.
                objDatabase.AddInParameter(cmdInsert, "@TemplateID", DbType.String, lstUrl.SelectedValue)
                objDatabase.ExecuteNonQuery(cmdInsert)

            End If

        Next

        objDatabase = Nothing

    End Sub


    ''' <summary>
    ''' Set_TaskWatcherTemplates (when adding or editing a queue)
    ''' </summary>
    ''' <param name="intQueueID">Identifier for queue dataset to be saved to database</param>
    ''' <remarks></remarks>
    Public Sub Set_TaskWatcherTemplates(ByVal intQueueID As Integer)

        Dim strSQLInitialize As String = String.Empty

        Dim objDatabase As SqlDatabase = New SqlDatabase(strConnect)

        Dim intTemplateID As Integer = -1

        Dim hdnActionID As HtmlControls.HtmlInputHidden
        Dim chkWatcher As CheckBox

        For Each gvrWatcher As GridViewRow In gvTaskWatcherType.Rows

            intTemplateID = -1

            hdnActionID = CType(gvrWatcher.FindControl("hdnTaskActionID"), HtmlControls.HtmlInputHidden)
            chkWatcher = CType(gvrWatcher.FindControl("chkTaskWatcher"), CheckBox)

            If IsNumeric(hdnActionID.Value) Then intTemplateID = CInt(hdnActionID.Value)

            ' Task rows fill only QueueID, ActionID and Watchers. TemplateID and the primary and
            ' secondary flags are left to whatever the table supplies.
            If intTemplateID > 0 Then

                strSQLInitialize = "INSERT INTO tbl_SystemActionTemplates (QueueID, ActionID, Watchers) " & _
                                   "VALUES (" & intQueueID.ToString & ", " & intTemplateID & ", " & If(chkWatcher.Checked, 1, 0) & ")"

                objDatabase.ExecuteNonQuery(CommandType.Text, strSQLInitialize)

            End If

        Next

        objDatabase = Nothing

    End Sub

    ''' <summary>
    ''' Binds the priority list with PriorityID as the value and PriorityDesc as the text, in
    ''' PriorityID order. The function returns True in every case, so callers cannot detect a
    ''' failure from the result.
    ''' </summary>
    Public Function Set_PriorityStart() As Boolean
        Dim objDatabase As SqlDatabase = New SqlDatabase(strConnect)

        Dim objDataset As New DataSet
        strSQL = "SELECT PriorityID, PriorityDesc " &
                 "FROM tbl_Priority " &
                 "ORDER BY PriorityID"

        objDataset = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstQueuePriority.DataSource = objDataset.Tables(0).DefaultView
        lstQueuePriority.DataValueField = "PriorityID"
        lstQueuePriority.DataTextField = "PriorityDesc"
        lstQueuePriority.DataBind()

        objDataset.Dispose() : objDataset = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Unit 0 spans -10080 to 10080 in steps of 5, which is 20160 / 5 + 1 = 4033 items per list.
    ''' Unit 1 spans 0 to 600, which is 121 items. Any other unit leaves both bounds at 0, so each
    ''' list gets a single "0" entry.
    ''' </summary>
    Public Function Set_AlertTimes(ByVal intAlertUnits As Integer) As Boolean

        Dim intAlertTime As Integer = 0
        Dim strAlertTime As String = String.Empty
        Dim intAlertTimeFrom As Integer = 0
        Dim intAlertTimeTo As Integer = 0

        Select Case intAlertUnits

            Case 0
                intAlertTimeFrom = -10080
                intAlertTimeTo = 10080

            Case 1
                intAlertTimeFrom = 0
                intAlertTimeTo = 600

        End Select

        For intAlertTime = intAlertTimeFrom To intAlertTimeTo Step 5

            strAlertTime = intAlertTime.ToString("0")

            ' Each of the ten alert lists gets the same value, used as both the text and the
            ' value. The Integer is converted to a string for the value.
            lstAlert1.Items.Add(New ListItem(strAlertTime, intAlertTime))
            lstAlert2.Items.Add(New ListItem(strAlertTime, intAlertTime))
            lstAlert3.Items.Add(New ListItem(strAlertTime, intAlertTime))
            lstAlert4.Items.Add(New ListItem(strAlertTime, intAlertTime))
            lstAlert5.Items.Add(New ListItem(strAlertTime, intAlertTime))
            lstAlert6.Items.Add(New ListItem(strAlertTime, intAlertTime))
            lstAlert7.Items.Add(New ListItem(strAlertTime, intAlertTime))
            lstAlert8.Items.Add(New ListItem(strAlertTime, intAlertTime))
            lstAlert9.Items.Add(New ListItem(strAlertTime, intAlertTime))
            lstAlert10.Items.Add(New ListItem(strAlertTime, intAlertTime))

        Next

        lstAlert1.DataBind()
        lstAlert2.DataBind()
        lstAlert3.DataBind()
        lstAlert4.DataBind()
        lstAlert5.DataBind()
        lstAlert6.DataBind()
        lstAlert7.DataBind()
        lstAlert8.DataBind()
        lstAlert9.DataBind()
        lstAlert10.DataBind()

        Return True

    End Function

    'These are the times for the time shift following email notifications
    Public Function Set_TimeShift() As Boolean

        Dim intTimeShift As Integer = 0
        Dim strTimeShift As String = String.Empty

        ' The range runs from -600 to 600 in steps of 5, which gives 241 entries, so shifts can go
        ' backward as well as forward.
        For intTimeShift = -600 To 600 Step 5

            strTimeShift = intTimeShift.ToString("0")

            lstTimeShift.Items.Add(New ListItem(strTimeShift, intTimeShift.ToString))

        Next

        lstTimeShift.DataBind()

        Return True

    End Function

    Public Function Set_Timezone() As Boolean

        ' Rows are sorted by TimezoneOffsetMinutes even though that column is not selected. The
        ' list value is TimezoneName and the shown text is TimezoneLabel.
        strSQL = "SELECT TimezoneName, TimezoneLabel " &
                 "FROM tbl_Timezone " &
                 "ORDER BY TimezoneOffsetMinutes"

        Dim objDatabase As SqlDatabase = New SqlDatabase(strConnect)

        Dim objDataset As New DataSet

        objDataset = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstTimezone.DataSource = objDataset.Tables(0).DefaultView
        lstTimezone.DataTextField = "TimezoneLabel"
        lstTimezone.DataValueField = "TimezoneName"
        lstTimezone.DataBind()

        ' This entry is added after binding, at index 0, so it comes first. Its value is empty,
        ' unlike every bound row, which carries a TimezoneName.
        lstTimezone.Items.Insert(0, New ListItem("{ Default }", ""))

        Return True

    End Function

    'lstDDAlert
    'lstESDAlert
    Public Function Set_EmailAlertTimes() As Boolean

        Dim intAlertTime As Integer = 0
        Dim strAlertTime As String = String.Empty

        ' The range runs from 0 to 600 in steps of 5, which gives 121 entries. Six lists share it:
        ' a DD and an ESD list for each of three alert groups.
        For intAlertTime = 0 To 600 Step 5

            strAlertTime = intAlertTime.ToString("0")

            lstDDAlert.Items.Add(New ListItem(strAlertTime, intAlertTime))
            lstESDAlert.Items.Add(New ListItem(strAlertTime, intAlertTime))

            lstProblemDDAlert.Items.Add(New ListItem(strAlertTime, intAlertTime))
            lstProblemESDAlert.Items.Add(New ListItem(strAlertTime, intAlertTime))

            lstRFCDDAlert.Items.Add(New ListItem(strAlertTime, intAlertTime))
            lstRFCESDAlert.Items.Add(New ListItem(strAlertTime, intAlertTime))

        Next

        lstDDAlert.DataBind()
        lstESDAlert.DataBind()
        lstProblemDDAlert.DataBind()
        lstProblemESDAlert.DataBind()
        lstRFCDDAlert.DataBind()
        lstRFCESDAlert.DataBind()


        Return True

    End Function

End Class
