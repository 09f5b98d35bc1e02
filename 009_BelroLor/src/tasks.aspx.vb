' Shows the tasks attached to one record, or the action templates attached to a record template,
' after confirming that licensing enables module 6. On the first request the record, record type
' and template IDs come from the query string. On postback the template and record type come back
' from hidden fields, along with the IDs of a template action to add or remove, which is applied
' before the grid is reloaded. Page_Load picks one of two views: Get_RecordActions plus
' AccessCheck when both a record ID and a record type are known, otherwise Get_TemplateActions.
' The two row handlers format each grid row as it binds, using the region read in Page_Load, and
' hidden fields are rewritten at the end of each load so the next postback carries the same
' context.
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor

Public Class Tasks
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared SQL text buffer; each query method overwrites it before running, so it carries no
    ''' state between calls.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read once when the page object is built; every database call on the page and every detail
    ''' and profile object use this connection string.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Date display mode for CheckAction; it is set in Page_Load before any grid binds, and binding
    ''' must keep happening after that assignment.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim intSiteID As Integer = 0
    ''' <summary>
    ''' Supplies the current user ID to AccessCheck; its connection string is assigned in Page_Load
    ''' before any check runs.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Source of the region, the site, the security connection string and the SysLabels captions
    ''' used when building template row text.
    ''' </summary>
    Public oGlobalSettings As New GlobalSettings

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

    ''' <summary>
    ''' Order matters: licence check, then reading IDs, then any add or remove, then hiding all
    ''' optional controls, then loading one view, which re-shows what it needs, then saving the IDs
    ''' to hidden fields.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lngRecordID As Integer = 0
        Dim lngRecordTypeID As Integer = 0
        Dim lngTemplateID As Integer = 0
        Dim lngActionTemplateID As Integer = 0
        Dim lngInstanceID As Integer = 0
        Dim lngDelActionTemplateID As Integer = 0

        intRegion = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        'check that licensing allows access to this option
        Dim bolLicensed As Boolean = False
        Dim oAppL As New ApplicationLicense
        oAppL.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' The licence key is checked with an empty argument, and module 6 is checked only if that
        ' passes; otherwise access is refused.
        If oAppL.CheckLicenseKey("") = True Then
            bolLicensed = oAppL.CheckModule(6)
        Else
            bolLicensed = False
        End If
        oAppL = Nothing
        If bolLicensed = False Then
            ' The one-argument Redirect ends the response, so nothing below runs for an unlicensed
            ' user.
            Response.Redirect("LicenseRestriction.aspx?moduleid=6")
        End If

        'run the page load operations
        If Page.IsPostBack = False Then
            'check the query string to determine what data to load
            If IsNumeric(Request.QueryString("recordid")) Then
                ' A missing or non-numeric value becomes 0, which later means not supplied; CInt
                ' rounds a decimal string to a whole number.
                lngRecordID = CInt(Request.QueryString("recordid"))
            Else
                lngRecordID = 0
            End If
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                lngRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            Else
                lngRecordTypeID = 0
            End If
            If IsNumeric(Request.QueryString("templateid")) Then
                lngTemplateID = CInt(Request.QueryString("templateid"))
            Else
                lngTemplateID = 0
            End If

            If lngRecordID <> 0 And lngRecordTypeID <> 0 Then
                ' The New button state set here is overwritten by the reset further down, and
                ' AccessCheck runs again after the record grid loads.
                AccessCheck(lngRecordTypeID, lngRecordID)
            End If
        Else
            'check what postback data is available
            If IsNumeric(Me.hdnTemplateID.Value) Then
                ' On postback the record ID is not read back, so lngRecordID stays 0 and the
                ' template view is the one shown.
                lngTemplateID = CInt(Me.hdnTemplateID.Value)
            Else
                lngTemplateID = 0
            End If
            If IsNumeric(Me.hdnRecordTypeID.Value) Then
                lngRecordTypeID = CInt(Me.hdnRecordTypeID.Value)
            Else
                lngRecordTypeID = 0
            End If
            If IsNumeric(Me.hdnActionTemplateID.Value) Then
                lngActionTemplateID = CInt(Me.hdnActionTemplateID.Value)
            Else
                lngActionTemplateID = 0
            End If
            If IsNumeric(Me.hdnInstanceID.Value) Then
                lngInstanceID = CInt(Me.hdnInstanceID.Value)
            Else
                lngInstanceID = 0
            End If
            If IsNumeric(Me.hdnDelActionTemplateID.Value) Then
                lngDelActionTemplateID = CInt(Me.hdnDelActionTemplateID.Value)
            Else
                lngDelActionTemplateID = 0
            End If

            If lngTemplateID <> 0 And lngRecordTypeID <> 0 Then
                ' Removal wins when a delete ID and an add ID arrive in the same postback; nothing
                ' changes unless both the template and the record type are nonzero.
                If lngDelActionTemplateID <> 0 Then
                    Me.Remove_ActionTemplate(lngTemplateID, lngRecordTypeID, lngDelActionTemplateID, lngInstanceID)
                ElseIf lngActionTemplateID <> 0 Then
                    Me.Add_ActionTemplate(lngTemplateID, lngRecordTypeID, lngActionTemplateID)
                End If
            End If
        End If
        ' Every optional control is hidden first; whichever loader runs below turns back on only
        ' the controls its view uses.
        Me.dgActions.Visible = False
        Me.dgActionTemplates.Visible = False
        Me.btnNew.Visible = False
        Me.btnSelect.Visible = False
        Me.btnTimeline.Visible = False
        If lngRecordID <> 0 And lngRecordTypeID <> 0 Then
            Me.Get_RecordActions(lngRecordID, lngRecordTypeID)
            ' This runs after Get_RecordActions, which may have shown the New button, so the
            ' status and permission checks here can hide it again.
            AccessCheck(lngRecordTypeID, lngRecordID)
        Else
            ' With record type 0 this loads nothing, and the page shows no grid.
            Me.Get_TemplateActions(lngTemplateID, lngRecordTypeID)
        End If
        Me.hdnRecordID.Value = lngRecordID.ToString
        Me.hdnRecordTypeID.Value = lngRecordTypeID.ToString
        Me.hdnTemplateID.Value = lngTemplateID.ToString
        ' Clearing the action fields stops a later postback from repeating the same add or remove.
        Me.hdnDelActionTemplateID.Value = 0
        Me.hdnActionTemplateID.Value = 0
        Me.hdnInstanceID.Value = 0

    End Sub
    ''' <summary>
    ''' Only ever hides the New button, never shows it. The button is hidden when the record's
    ''' status ID is 9, or when the user's profile for the record's queue lacks the matching manage
    ''' right. Record types 1, 4 and 8 are loaded through CallDetails, ProblemDetails and
    ''' ChangeRequestDetails; any other type, or a failed load, leaves the button as it was.
    ''' </summary>
    Public Sub AccessCheck(ByVal intRecordTypeID As Integer, ByVal intRecordID As Integer)
        'set the generic user profile access values

        Dim oProfile As New SecurityProfile
        oProfile.ConnectionString = strConnect

        Select Case intRecordTypeID
            Case 1
                Dim oDetails As New CallDetails
                oDetails.ConnectionString = strConnect
                oDetails.CallID = intRecordID
                If oDetails.GetCallDetails = True Then
                    If oDetails.CallStatusID = 9 Then
                        Me.btnNew.Visible = False

                    End If

                    ' If the profile cannot be loaded for this user and queue, the button is left
                    ' unchanged.
                    If oProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, oDetails.QueueID) = True Then
                        If oProfile.ManageCalls = False Then
                            Me.btnNew.Visible = False
                        End If
                    End If
                End If
                oDetails = Nothing
            Case 4
                Dim oDetails As New ProblemDetails
                oDetails.ConnectionString = strConnect
                oDetails.ProblemID = intRecordID
                If oDetails.GetProblemDetails = True Then
                    If oDetails.ProblemStatusID = 9 Then
                        Me.btnNew.Visible = False

                    End If

                    If oProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, oDetails.QueueID) = True Then
                        If oProfile.ManageProblems = False Then
                            Me.btnNew.Visible = False
                        End If
                    End If
                End If
                oDetails = Nothing
            Case 8
                Dim oDetails As New ChangeRequestDetails
                oDetails.ConnectionString = strConnect
                oDetails.ChangeRequestID = intRecordID
                If oDetails.GetChangeRequestDetails = True Then
                    If oDetails.ChangeRequestStatusID = 9 Then
                        Me.btnNew.Visible = False

                    End If

                    If oProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, oDetails.QueueID) = True Then
                        If oProfile.ManageChangeRequests = False Then
                            Me.btnNew.Visible = False
                        End If
                    End If
                End If
                oDetails = Nothing

        End Select
    End Sub
    ''' <summary>
    ''' Sets the New button from the record's status, hidden for status ID 9 and shown otherwise. It
    ''' then loads every task for the record ID and type into dgActions and shows the timeline
    ''' button. It always returns True; if the details fail to load or the type is not 1, 4 or 8,
    ''' the New button keeps its current state.
    ''' </summary>
    Public Function Get_RecordActions(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer) As Boolean
        Dim objSQL1 As SqlDatabase
        Dim objDataSet1 As DataSet

        Select Case intRecordTypeID
            Case 1
                Dim oDetails As New CallDetails
                oDetails.ConnectionString = strConnect
                oDetails.CallID = intRecordID
                If oDetails.GetCallDetails = True Then
                    If oDetails.CallStatusID = 9 Then
                        Me.btnNew.Visible = False
                    Else
                        Me.btnNew.Visible = True
                    End If
                End If
                oDetails = Nothing
            Case 4
                Dim oDetails As New ProblemDetails
                oDetails.ConnectionString = strConnect
                oDetails.ProblemID = intRecordID
                If oDetails.GetProblemDetails = True Then
                    If oDetails.ProblemStatusID = 9 Then
                        Me.btnNew.Visible = False
                    Else
                        Me.btnNew.Visible = True
                    End If
                End If
                oDetails = Nothing
            Case 8
                Dim oDetails As New ChangeRequestDetails
                oDetails.ConnectionString = strConnect
                oDetails.ChangeRequestID = intRecordID
                If oDetails.GetChangeRequestDetails = True Then
                    If oDetails.ChangeRequestStatusID = 9 Then
                        Me.btnNew.Visible = False
                    Else
                        Me.btnNew.Visible = True
                    End If
                End If
                oDetails = Nothing
        End Select

        ' AssignedTo is the distribution group name when a group ID above 0 is set, otherwise the
        ' first and last names joined by a space. The left joins keep tasks that have no risk,
        ' status or workflow row; tasks with no workflow have a null WorkflowOrder, which SQL
        ' Server sorts before any number, and ties are ordered by due date.
        strSQL = "SELECT tbl_Actions.TaskID, tbl_Actions.ActionTitle, tbl_ActionStatus.ActionStatus, tbl_Actions.PercentComplete, (CASE WHEN tbl_Actions.DistributionGroupID > 0 THEN (SELECT DistributionGroup FROM tbl_VCRMDistributionGroups WHERE DistributionGroupID = tbl_Actions.DistributionGroupID) ELSE tbl_Actions.AssignedToFirstName + ' ' + tbl_Actions.AssignedToLastName END) AS AssignedTo, tbl_ActionRisk.Risk, tbl_Actions.DateEntered, tbl_Actions.DueDate, tbl_ActionWorkflows.PredecessorID, tbl_ActionWorkflows.SuccessorID, dbo.tbl_ActionWorkflows.WorkflowOrder FROM tbl_Actions LEFT OUTER JOIN tbl_ActionRisk ON tbl_Actions.RiskID = tbl_ActionRisk.RiskID LEFT OUTER JOIN tbl_ActionStatus ON tbl_Actions.ActionStatusID = tbl_ActionStatus.ActionStatusID LEFT OUTER JOIN tbl_ActionWorkflows ON tbl_Actions.TaskID = tbl_ActionWorkflows.TaskID WHERE tbl_Actions.RecordID = " & intRecordID.ToString() & " AND tbl_Actions.RecordTypeID = " & intRecordTypeID.ToString() & " ORDER BY WorkflowOrder, DueDate ASC"

        objSQL1 = New SqlDatabase(strConnect)
        objDataSet1 = New DataSet
        objDataSet1 = objSQL1.ExecuteDataSet(CommandType.Text, strSQL)

        Me.dgActions.Visible = True
        Me.dgActions.DataSource = objDataSet1.Tables(0).DefaultView
        Me.dgActions.DataBind()

        'clean up
        objDataSet1.Dispose()
        objDataSet1 = Nothing

        ' Shown only in the record view; Get_TemplateActions never turns it on.
        Me.btnTimeline.Visible = True

        Return True
    End Function
    ''' <summary>
    ''' Runs only when the record type is above 0. The template ID is used as given, so template 0
    ''' still queries and returns whatever rows are stored under 0. It shows the select button and
    ''' the template grid, and always returns True.
    ''' </summary>
    Public Function Get_TemplateActions(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer) As Boolean
        Dim objSQL1 As SqlDatabase
        Dim objDataSet1 As DataSet

        If intRecordTypeID > 0 Then
            ' Each row is one instance of an action template linked to the record template. The
            ' inner join drops links whose action template row is absent. The left join to the
            ' workflow table matches on all four key columns, so a null WorkflowOrder marks an
            ' instance outside any workflow. Rows are ordered by workflow order, then title, then
            ' instance number.
            strSQL = "SELECT dbo.tbl_RecordTemplatesActions.TemplateID, dbo.tbl_RecordTemplatesActions.RecordTypeID, dbo.tbl_RecordTemplatesActions.ActionTemplateID, dbo.tbl_RecordTemplatesActions.InstanceID, " & _
                 "dbo.tbl_RecordTemplatesActions.LoggedRelativeToID, dbo.tbl_RecordTemplatesActions.LoggedRelativeToValue, dbo.tbl_RecordTemplatesActions.NotificationWhenLogged, " & _
                   "dbo.tbl_RecordTemplatesActions.RelativeToID, dbo.tbl_RecordTemplatesActions.RelativeToValue, " & _
                     "dbo.tbl_ActionTemplates.TemplateName, dbo.tbl_ActionTemplates.ActionTitle, " & _
                     "dbo.tbl_ActionTemplateWorkflows.WorkflowOrder " & _
                     "FROM dbo.tbl_RecordTemplatesActions INNER JOIN " & _
                     "dbo.tbl_ActionTemplates ON dbo.tbl_RecordTemplatesActions.ActionTemplateID = dbo.tbl_ActionTemplates.TemplateID LEFT OUTER JOIN " & _
                     "dbo.tbl_ActionTemplateWorkflows ON dbo.tbl_RecordTemplatesActions.TemplateID = dbo.tbl_ActionTemplateWorkflows.TemplateID AND dbo.tbl_RecordTemplatesActions.RecordTypeID = dbo.tbl_ActionTemplateWorkflows.RecordTypeID AND dbo.tbl_RecordTemplatesActions.ActionTemplateID = dbo.tbl_ActionTemplateWorkflows.ActionTemplateID AND " & _
                     "dbo.tbl_RecordTemplatesActions.InstanceID = dbo.tbl_ActionTemplateWorkflows.InstanceID WHERE (dbo.tbl_RecordTemplatesActions.TemplateID = " & intTemplateID.ToString & ") And " & _
                     "(dbo.tbl_RecordTemplatesActions.RecordTypeID = " & intRecordTypeID & ") ORDER BY dbo.tbl_ActionTemplateWorkflows.WorkflowOrder, dbo.tbl_ActionTemplates.ActionTitle, dbo.tbl_RecordTemplatesActions.InstanceID"
            objSQL1 = New SqlDatabase(strConnect)
            objDataSet1 = New DataSet
            objDataSet1 = objSQL1.ExecuteDataSet(CommandType.Text, strSQL)

            Me.btnSelect.Visible = True
            Me.dgActionTemplates.Visible = True
            Me.dgActionTemplates.DataSource = objDataSet1.Tables(0).DefaultView
            Me.dgActionTemplates.DataBind()

            'clean up
            objDataSet1.Dispose()
            objDataSet1 = Nothing
        End If

        Return True
    End Function
    ''' <summary>
    ''' Runs for each bound row of the task grid and skips header, footer and other item types,
    ''' which carry no data row. It wires the row's click and double-click to client script with the
    ''' task ID, formats the entered and due dates by intRegion, and shows the workflow icon only
    ''' for tasks that have a workflow order.
    ''' </summary>
    Public Sub CheckAction(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drvRow As DataRowView
            drvRow = objArgs.Item.DataItem

            Dim dteSourceDate As DateTime = DateTime.MinValue
            Dim strRegionalTime As String = String.Empty
            Dim lngRecordID As Integer = 0

            lngRecordID = 0
            ' A null TaskID sends 0 to the client script.
            If Not IsDBNull(drvRow.Item("TaskID")) Then lngRecordID = CInt(drvRow("TaskID"))
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & lngRecordID.ToString & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & lngRecordID.ToString & "');"

            Dim lblTemp As Label
            ' The label keeps its markup text when the date column is null.
            lblTemp = objArgs.Item.FindControl("dateentered")

            If Not IsDBNull(drvRow.Item("DateEntered")) Then
                dteSourceDate = CDate(drvRow("DateEntered"))
                ' Region -1 gives month-first 24-hour time and -2 day-first 24-hour time. Region 1
                ' gives month-first 12-hour time with the AM/PM designator, and 2 or any other
                ' value gives day-first 12-hour time. For example, a time of 14:05:09 shows as
                ' 14:05:09 under -1 and as 2:05:09 PM under 1.
                Select Case intRegion
                    Case -1
                        strRegionalTime = Format(dteSourceDate, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strRegionalTime = Format(dteSourceDate, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strRegionalTime = Format(dteSourceDate, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strRegionalTime = Format(dteSourceDate, "dd/MM/yyyy h:mm:ss tt")
                    Case Else ' assume local server time
                        strRegionalTime = Format(dteSourceDate, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblTemp.Text = strRegionalTime
            End If

            lblTemp = objArgs.Item.FindControl("datedue")
            If Not IsDBNull(drvRow.Item("DueDate")) Then
                dteSourceDate = CDate(drvRow("DueDate"))
                ' This uses the same mapping as the entered date, so a change to one switch must
                ' be made in both.
                Select Case intRegion
                    Case -1
                        strRegionalTime = Format(dteSourceDate, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strRegionalTime = Format(dteSourceDate, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strRegionalTime = Format(dteSourceDate, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strRegionalTime = Format(dteSourceDate, "dd/MM/yyyy h:mm:ss tt")
                    Case Else ' assume local server time
                        strRegionalTime = Format(dteSourceDate, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblTemp.Text = strRegionalTime
            End If

            Dim imgTemp As Image
            imgTemp = objArgs.Item.FindControl("imgWorkflow")
            If Not IsDBNull(drvRow.Item("WorkflowOrder")) Then
                imgTemp.Visible = True
            Else
                imgTemp.Visible = False
            End If

        End If
    End Sub
    ''' <summary>
    ''' Builds the task settings text for each template row: when the task is logged relative to the
    ''' record, whether a notification is sent when it is logged, and when it falls due. Offsets are
    ''' stored as signed seconds and shown as weeks, days, hours, minutes and seconds with a plus or
    ''' minus sign.
    ''' </summary>
    Public Sub CheckActionTemplate(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim lngLoggedRelativeToID As Integer = 0
        Dim lngLoggedRelativeToValue As Integer = 0
        Dim blnNotificationWhenLogged As Boolean = False
        Dim lngRelativeToID As Integer = 0
        Dim lngRelativeToValue As Integer = 0

        Dim strLoggedText As String = String.Empty
        Dim strDueText As String = String.Empty
        Dim strTaskSetting As String = String.Empty

        Dim lngInterval As Integer = 0
        Dim lngWeeks As Integer = 0
        Dim lngDays As Integer = 0
        Dim lngHours As Integer = 0
        Dim lngMins As Integer = 0
        Dim lngSecs As Integer = 0

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drvRow As DataRowView
            drvRow = objArgs.Item.DataItem

            If Not IsDBNull(drvRow.Item("LoggedRelativeToID")) Then lngLoggedRelativeToID = CInt(drvRow("LoggedRelativeToID"))
            If Not IsDBNull(drvRow.Item("LoggedRelativeToValue")) Then
                lngLoggedRelativeToValue = CInt(drvRow("LoggedRelativeToValue"))

                'convert total secs to readable interval value
                lngInterval = lngLoggedRelativeToValue
                ' The breakdown works on the absolute value; the sign is added back as text
                ' afterwards.
                If lngInterval < 0 Then lngInterval = (lngInterval * -1)
                ' Each step takes the whole units left after the larger ones are removed: 604800
                ' seconds per week, 86400 per day, 3600 per hour and 60 per minute. For example,
                ' 694861 gives 1 week and leaves 90061. That is 1 day, leaving 3661, then 1 hour,
                ' leaving 61, then 1 minute and 1 second.
                lngWeeks = Int(lngInterval / (604800))
                lngDays = Int((lngInterval - (lngWeeks * 604800)) / (86400))
                lngHours = Int((lngInterval - (lngWeeks * 604800) - (lngDays * 86400)) / (3600))
                lngMins = Int((lngInterval - (lngWeeks * 604800) - (lngDays * 86400) - (lngHours * 3600)) / (60))
                lngSecs = lngInterval - (lngWeeks * 604800) - (lngDays * 86400) - (lngHours * 3600) - (lngMins * 60)
                strLoggedText = lngWeeks.ToString & " Weeks, " & lngDays.ToString & " Days, " & lngHours.ToString & " Hours, " & lngMins.ToString & " Mins, " & lngSecs.ToString & " Secs"
                ' A value of -3600 becomes " - 0 Weeks, 0 Days, 1 Hours, 0 Mins, 0 Secs", and zero
                ' gets a plus sign.
                If lngLoggedRelativeToValue < 0 Then strLoggedText = " - " & strLoggedText Else strLoggedText = " + " & strLoggedText
            End If
            ' ID 1 labels the offset against the logged date and ID 2 against the due date, each
            ' after the SysLabel1 caption. Any other ID, including a null column, replaces the
            ' whole text with Unassigned and drops any offset.
            Select Case lngLoggedRelativeToID
                Case 1
                    strLoggedText = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Logged Date " & strLoggedText
                Case 2
                    strLoggedText = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Due Date " & strLoggedText
                Case Else
                    strLoggedText = "<i>Unassigned</i>"
            End Select
            strTaskSetting = CStr(oGlobalSettings.SysLabels("SysLabel32")) & " Logged Date: " & strLoggedText
            If Not IsDBNull(drvRow.Item("NotificationWhenLogged")) Then blnNotificationWhenLogged = CBool(drvRow("NotificationWhenLogged"))
            If blnNotificationWhenLogged = True Then strTaskSetting = strTaskSetting & "<br />Send notification when logged"

            ' Due-date settings accept a third anchor: ID 3 uses the SysLabel32 caption with the
            ' logged date.
            If Not IsDBNull(drvRow.Item("RelativeToID")) Then lngRelativeToID = CInt(drvRow("RelativeToID"))
            If Not IsDBNull(drvRow.Item("RelativeToValue")) Then
                lngRelativeToValue = CInt(drvRow("RelativeToValue"))

                'convert total secs to readable interval value
                lngInterval = lngRelativeToValue
                If lngInterval < 0 Then lngInterval = (lngInterval * -1)
                lngWeeks = Int(lngInterval / (604800))
                lngDays = Int((lngInterval - (lngWeeks * 604800)) / (86400))
                lngHours = Int((lngInterval - (lngWeeks * 604800) - (lngDays * 86400)) / (3600))
                lngMins = Int((lngInterval - (lngWeeks * 604800) - (lngDays * 86400) - (lngHours * 3600)) / (60))
                lngSecs = lngInterval - (lngWeeks * 604800) - (lngDays * 86400) - (lngHours * 3600) - (lngMins * 60)
                strDueText = lngWeeks.ToString & " Weeks, " & lngDays.ToString & " Days, " & lngHours.ToString & " Hours, " & lngMins.ToString & " Mins, " & lngSecs.ToString & " Secs"
                If lngRelativeToValue < 0 Then strDueText = " - " & strDueText Else strDueText = " + " & strDueText
            End If
            Select Case lngRelativeToID
                Case 1
                    strDueText = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Logged Date " & strDueText
                Case 2
                    strDueText = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Due Date " & strDueText
                Case 3
                    strDueText = CStr(oGlobalSettings.SysLabels("SysLabel32")) & " Logged Date " & strDueText
                Case Else
                    strDueText = "<i>Unassigned</i>"
            End Select

            ' The parts are joined with HTML line breaks and Unassigned is in italics, so the
            ' label has to write its text as markup without encoding.
            strTaskSetting = strTaskSetting & "<br />" & CStr(oGlobalSettings.SysLabels("SysLabel32")) & " Due Date: " & strDueText

            Dim lblTemp As Label
            lblTemp = objArgs.Item.FindControl("lblTaskSettings")
            lblTemp.Text = strTaskSetting

            Dim imgTemp As Image
            imgTemp = objArgs.Item.FindControl("imgWorkflow")
            If Not IsDBNull(drvRow.Item("WorkflowOrder")) Then
                imgTemp.Visible = True
            Else
                imgTemp.Visible = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Links one more instance of an action template to a record template and returns the affected
    ''' row count from ExecuteNonQuery. The new InstanceID is one above the highest existing for the
    ''' same template, record type and action template, or 1 when there are none; existing instances
    ''' 1 and 3 give 4. UPDLOCK and HOLDLOCK lock that key range while MAX is read, so concurrent
    ''' adds for the same key wait rather than taking the same number.
    ''' </summary>
    Public Function Add_ActionTemplate(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer,
        ByVal intActionTemplateID As Integer) As Integer

        strSQL = "INSERT INTO tbl_RecordTemplatesActions (TemplateID, RecordTypeID, ActionTemplateID, InstanceID) SELECT " & _
            intTemplateID.ToString & ", " & intRecordTypeID.ToString & ", " & _
            intActionTemplateID.ToString & ", ISNULL(MAX(InstanceID), 0) + 1 FROM tbl_RecordTemplatesActions WITH (UPDLOCK, HOLDLOCK)" & _
            " WHERE TemplateID = " & intTemplateID.ToString & " AND RecordTypeID = " & intRecordTypeID.ToString & " AND ActionTemplateID = " & intActionTemplateID.ToString
        Return (New SqlDatabase(strConnect)).ExecuteNonQuery(CommandType.Text, strSQL)
    End Function
    ''' <summary>
    ''' Deletes only the single instance identified by all four keys and leaves other instances and
    ''' their numbers as they are, so a later add still counts up from the highest remaining number.
    ''' Returns the deleted row count, which is 0 when nothing matched.
    ''' </summary>
    Public Function Remove_ActionTemplate(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer,
        ByVal intActionTemplateID As Integer, ByVal intInstanceID As Integer) As Integer


        strSQL = "DELETE FROM tbl_RecordTemplatesActions WHERE ActionTemplateID = " & intActionTemplateID.ToString &
            " AND RecordTypeID = " & intRecordTypeID.ToString & " AND TemplateID = " & intTemplateID.ToString & " AND InstanceID = " & intInstanceID.ToString
        Return (New SqlDatabase(strConnect)).ExecuteNonQuery(CommandType.Text, strSQL)
    End Function
End Class
