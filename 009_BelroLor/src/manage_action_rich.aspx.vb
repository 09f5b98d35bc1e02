' Serves the page that creates, edits and copies a task tied to a call, problem or change request
' record, and also edits task templates. On first load, Page_Load picks a mode from the query
' string: a template, an existing task, a task forwarded from another action, or a new task. It
' then checks the licence and record access, and fills the controls through Set_Form or
' Get_TemplateDetails and the list fillers. On postback it reads the controls back. Template
' changes go through Set_TemplateDetails. Task changes go through Get_Form, a reload of the stored
' task into oTaskDetails2, Set_AuditLog, the save calls and ApplyWorkflowChecks. The two
' TaskDetails fields and the hidden fields txtTemplateID, txtTaskID, txtRecordID and
' txtRecordTypeID carry the state between the two passes.
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.Common

Partial Class manage_action_rich
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page-level query text that the list fillers overwrite on each call. Get_Form,
    ''' CopyAuditAttachments, Get_TemplateDetails, Set_TemplateDetails and MarkForResend each
    ''' declare a local of the same name, which hides this field inside them.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read from the application configuration when the page object is built. Objects set up after
    ''' the licence check use it, while those set up first in Page_Load take their connection string
    ''' from oGlobalSettings instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Dim intRegionID As Integer = 0
    Dim intSiteID As Integer = 0
    Dim intListValue As Integer = 0
    Dim datDateEntered As Date
    ''' <summary>
    ''' Set only when oSecurityCheck.RunCheck succeeds. The later access checks, the notification
    ''' entry and template saves all pass it on as the acting user.
    ''' </summary>
    Dim intHDUserID As Integer = 0
    Dim strHDUserFullName As String = String.Empty

    Dim blnDueDateChange As Boolean = False
    Dim blnEstSolDateChange As Boolean = False
    ''' <summary>
    ''' Filled from the HD_GEOLOCATION session value on postback only, and passed to the
    ''' notification entry and the audit logs, so it stays empty on first load.
    ''' </summary>
    Dim strGeoLocation As String = String.Empty

    ''' <summary>
    ''' Filled for the signed-in user after the security check; Set_Form shows this user's name when
    ''' the task has no logging user yet.
    ''' </summary>
    Public oUserDetails As New UserDetails
    Public _strDefaultTab As String = String.Empty
    Public oDateFormat As DateFormatTools
    Public oUtils1 As New utils1
    Public oSystemTools As New AlreRen.belroLor.Library.SystemTools
    Private oSecurityCheck As New SecurityCheck

    ''' <summary>
    ''' Given a connection string in Page_Load; the Calls branch of Set_AuditLog declares a local of
    ''' the same name, so that branch works on its own instance.
    ''' </summary>
    Private oCallDetails1 As New AlreRen.belroLor.Library.CallDetails
    ''' <summary>
    ''' Working copy of the task: loaded from the database on first load, refilled from the controls
    ''' by Get_Form on postback, and then saved.
    ''' </summary>
    Private oTaskDetails1 As New AlreRen.belroLor.Library.TaskDetails
    ''' <summary>
    ''' Stored copy of the task, reloaded on postback before the save. It is used for the access
    ''' checks, as the before side of the audit comparison, and to carry over the start and
    ''' completion dates that the form does not post.
    ''' </summary>
    Private oTaskDetails2 As New AlreRen.belroLor.Library.TaskDetails
    ''' <summary>
    ''' Template shown on first load or saved on postback; Page_Load sets it to Nothing at the end
    ''' of every postback, after any template save.
    ''' </summary>
    Private oActionTemplateDetails As New AlreRen.belroLor.Library.ActionTemplateDetails

    ''' <summary>
    ''' Source of region, site, connection string, feature switches, system labels and subject tags
    ''' read all through the page.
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
    ''' Runs on every request. The shared part sets connection strings, runs the security and
    ''' licence checks and may add the custom script. A failed check redirects, and
    ''' Response.Redirect with one argument ends the response, so nothing after it runs. The
    ''' first-load branch ends with Exit Sub, so all code after it handles postbacks only.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intMode As Integer = 0
        Dim intHasSLA As Integer = 0
        Dim intTemplateID As Integer = 0
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intTaskID As Integer = 0
        Dim intCheck As Integer = 0
        Dim intReqActionCount As Integer = 0
        Dim intAttActionCount As Integer = 0
        Dim blnDenied As Boolean = False
        Dim blnNewTask As Boolean = False
        Dim blnUseActionTitle As Boolean = False
        Dim intSourceRecordID As Integer = 0
        Dim intSourceRecordTypeID As Integer = 0

        intRegionID = oGlobalSettings.Region()
        intSiteID = oGlobalSettings.SiteID()
        oCallDetails1.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        ' A failed security check redirects to the denied page before any user details are read,
        ' so intHDUserID is only nonzero for a user who passed.
        If oSecurityCheck.RunCheck Then
            intHDUserID = oSecurityCheck.UserID
            oUserDetails.UserID = intHDUserID
            oUserDetails.GetUserDetails()
        Else
            DenyUser()
        End If

        ' Created after the security check; its Region is set further down, before Set_Form or
        ' Get_TemplateDetails format any date.
        oDateFormat = New DateFormatTools(strConnect)

        Dim blnLicensedModule As Boolean = False
        Dim oAppLicense As New ApplicationLicense
        oAppLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' The module check runs only if the key check passes. Either failure leaves
        ' blnLicensedModule False and sends the user to the restriction page with module id 6.
        If oAppLicense.CheckLicenseKey("") Then
            blnLicensedModule = oAppLicense.CheckModule(6)
        End If
        oAppLicense = Nothing
        If Not blnLicensedModule Then
            Response.Redirect("LicenseRestriction.aspx?moduleid=6")
        End If

        ' The task, template and system tools objects use strConnect, unlike the security and user
        ' objects set above from oGlobalSettings.
        oTaskDetails1.ConnectionString = strConnect
        oActionTemplateDetails.ConnectionString = strConnect
        oSystemTools.ConnectionString = strConnect
        oDateFormat.Region = intRegionID

        ' Hidden by default on every request; ApplyWorkflowChecks shows it again only for tasks
        ' with both a predecessor and a successor id.
        spanWorkflowTask.Visible = False

        ' When custom scripts are switched on, a script tag for custom_manage_action.js is added
        ' to the page head on every request, postbacks included.
        If oGlobalSettings.EnableCustomScripts Then
            Dim oControl As New LiteralControl
            oControl.Text = "<script type=""text/javascript"" src=""scripts/custom_manage_action.js""></script>"
            Page.Header.Controls.Add(oControl)
        End If

        If Not Page.IsPostBack Then
            ' The display mode is kept in a hidden field so the postback can still read it. A
            ' missing or non-numeric value falls back to 1, the value with which a save in mode 2
            ' redirects to close.htm.
            If IsNumeric(Request.QueryString("dmode")) Then hdnDisplayMode.Value = Request.QueryString("dmode") Else hdnDisplayMode.Value = "1"
            ' A numeric templateid selects template editing, and then the taskid, recordid,
            ' recordtypeid and mode parameters are not read. A templateid of 0 still ends up in
            ' the task path below, with all those ids at zero.
            If IsNumeric(Request.QueryString("templateid")) Then
                'load task template
                intTemplateID = Request.QueryString("templateid")
                If Get_TemplateDetails(intTemplateID) Then
                    intHasSLA = 1
                End If
                ' In template mode the archive banner is hidden and the five trigger date boxes
                ' are disabled; Get_TemplateDetails also fills those boxes with fixed text.
                divArchiveSpacer.Visible = False
                divArchive.Visible = False
                txtTrigger1.Disabled = True
                txtTrigger2.Disabled = True
                txtTrigger3.Disabled = True
                txtTrigger4.Disabled = True
                txtTrigger5.Disabled = True
            Else
                If IsNumeric(Request.QueryString("taskid")) Then
                    intTaskID = Request.QueryString("taskid")
                End If
                If IsNumeric(Request.QueryString("recordid")) Then
                    intRecordID = Request.QueryString("recordid")
                End If
                If IsNumeric(Request.QueryString("recordtypeid")) Then
                    intRecordTypeID = Request.QueryString("recordtypeid")
                End If
                ' Mode 1 turns an existing task into a new one below. Mode 0, the default, is the
                ' only mode that gets the read-only banner and the blank new-task form.
                If IsNumeric(Request.QueryString("mode")) Then intMode = Request.QueryString("mode")
            End If
            'load task
            If intTemplateID = 0 Then
                ' For an existing task, the record id and type stored on the task replace those
                ' from the query string whenever either one is nonzero, so a task id alone is
                ' enough to open it.
                If intTaskID <> 0 Then
                    oTaskDetails1.TaskID = intTaskID
                    If oTaskDetails1.GetTaskDetails() Then
                        'load task notify
                        If ((oTaskDetails1.RecordID <> 0) Or (oTaskDetails1.RecordTypeID <> 0)) Then
                            intRecordID = oTaskDetails1.RecordID
                            intRecordTypeID = oTaskDetails1.RecordTypeID
                        End If
                        'load task escalations
                        If Not oTaskDetails1.GetTaskEscalations Then
                            'something went wrong here - clear task
                            oTaskDetails1.Clear()
                            ' A task whose escalations cannot be read is cleared and its id
                            ' zeroed, so the page carries on as for a new task and gets a freshly
                            ' issued number below.
                            intTaskID = 0
                        End If
                        ' With mode 1 the loaded values stay in oTaskDetails1 but the id is
                        ' zeroed. A new task number is then issued below, and the form opens as a
                        ' copy of the old task.
                        If intMode = 1 Then
                            'reqest to force task into new task mode
                            intTaskID = 0
                        End If
                    Else
                        'something went wrong here - clear task
                        oTaskDetails1.Clear()
                        ' On a failed load, hdnNew holds the text Invalid Record. The new-task
                        ' branches below set it to 1 only when it is empty, so this marker reaches
                        ' the client unchanged.
                        intTaskID = 0
                        hdnNew.Value = "Invalid Record"
                    End If
                    ' Expects the HD_USER session entry to hold a UserDetails object. The audit
                    ' receives intTaskID after the resets above, so a failed load or mode 1 logs
                    ' task 0.
                    If oGlobalSettings.UserAccessAudit = True Then oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, intTaskID, RecordTypes.Tasks, 0, 0, "")
                ElseIf IsNumeric(Request.QueryString("reqactioncount")) Then
                    ' With no task id but a numeric reqactioncount, the new task is forwarded from
                    ' an existing action, whose subject and message become the task's title and
                    ' description.
                    intReqActionCount = Request.QueryString("reqactioncount")
                    ' The original record is kept as the attachment source, because the Tasks
                    ' branch below may replace intRecordID and intRecordTypeID.
                    intSourceRecordID = intRecordID
                    intSourceRecordTypeID = intRecordTypeID
                    'get action title and description from action
                    Select Case intRecordTypeID
                        Case RecordTypes.Calls
                            Dim oActionDetails As New AlreRen.belroLor.Library.ActionDetails
                            oActionDetails.ConnectionString = strConnect
                            ' The action is used only if it belongs to the record named in the
                            ' query string. Otherwise the task data is cleared and
                            ' blnUseActionTitle stays False, so no attachments are copied either.
                            If oActionDetails.Get_ActionDetails(intReqActionCount) Then
                                If intRecordID = oActionDetails.CallID Then
                                    blnUseActionTitle = True
                                    oTaskDetails1.ActionTitle = oActionDetails.Subject
                                    oTaskDetails1.ActionDescription = oActionDetails.Message
                                Else
                                    'something went wrong here - clear task
                                    oTaskDetails1.Clear()
                                End If
                            End If
                            oActionDetails = Nothing
                        Case RecordTypes.Tasks
                            Dim oActionDetails As New AlreRen.belroLor.Library.TaskActionDetails
                            oActionDetails.ConnectionString = strConnect
                            ' Same ownership check, here against the task id the action belongs
                            ' to.
                            If oActionDetails.Get_ActionDetails(intReqActionCount) Then
                                If intRecordID = oActionDetails.TaskID Then
                                    blnUseActionTitle = True
                                    oTaskDetails1.ActionTitle = oActionDetails.Subject
                                    oTaskDetails1.ActionDescription = oActionDetails.Message
                                Else
                                    'something went wrong here - clear task
                                    oTaskDetails1.Clear()
                                End If
                            End If

                            'if the originating task action is not on the same record as the current task...
                            'then use the record details on the current task as opposed to the originating task action

                            'get the task from the action to see what the record id/recordtypeid is
                            Dim oForwardingTask As New TaskDetails
                            oForwardingTask.ConnectionString = strConnect
                            ' The new task takes the record of the task that owns the action, not
                            ' that task itself. For example, an action on task 50, which has
                            ' record id 120 and type id 1, gives the new task record 120 and type
                            ' 1. If that task cannot be loaded, both ids become 0.
                            oForwardingTask.TaskID = oActionDetails.TaskID
                            If oForwardingTask.GetTaskDetails Then
                                intRecordID = oForwardingTask.RecordID
                                intRecordTypeID = oForwardingTask.RecordTypeID
                            Else
                                intRecordID = 0
                                intRecordTypeID = 0
                            End If
                            oForwardingTask = Nothing
                            oActionDetails = Nothing
                        Case RecordTypes.Problems
                            Dim oActionDetails As New AlreRen.belroLor.Library.ProblemActionDetails
                            oActionDetails.ConnectionString = strConnect
                            ' Same ownership check against the problem id of the action.
                            If oActionDetails.Get_ActionDetails(intReqActionCount) Then
                                If intRecordID = oActionDetails.ProblemID Then
                                    blnUseActionTitle = True
                                    oTaskDetails1.ActionTitle = oActionDetails.Subject
                                    oTaskDetails1.ActionDescription = oActionDetails.Message
                                Else
                                    'something went wrong here - clear task
                                    oTaskDetails1.Clear()
                                End If
                            End If
                            oActionDetails = Nothing
                        Case RecordTypes.ChangeRequests
                            Dim oActionDetails As New AlreRen.belroLor.Library.ChangeRequestActionDetails
                            oActionDetails.ConnectionString = strConnect
                            ' Same ownership check against the change request id of the action.
                            If oActionDetails.Get_ActionDetails(intReqActionCount) Then
                                If intRecordID = oActionDetails.ChangeRequestID Then
                                    blnUseActionTitle = True
                                    oTaskDetails1.ActionTitle = oActionDetails.Subject
                                    oTaskDetails1.ActionDescription = oActionDetails.Message
                                Else
                                    'something went wrong here - clear task
                                    oTaskDetails1.Clear()
                                End If
                            End If
                            oActionDetails = Nothing
                    End Select
                End If

                'check record access
                blnDenied = False
                ' Access is checked by raw type number. For types 1, 4 and 8, a failed record
                ' check is overridden when the user has access to the task itself. Types 2 and 3,
                ' and any other type, are not checked here.
                Select Case intRecordTypeID
                    Case 1
                        'get call satisfaction status
                        If oSecurityCheck.CheckCall(intRecordID, intHDUserID) = 0 Then
                            blnDenied = True
                            If oSecurityCheck.CheckTask(oTaskDetails1.TaskID, intHDUserID) = 0 Then blnDenied = True Else blnDenied = False
                        End If
                        ' The goto button's tooltip wording comes from a system label, and
                        ' clicking it calls the client function cmdGotoRecord.
                        divGotoCallButton.InnerHtml = "<img class=""toolbarbuttonimg"" src=""images/gotocall.png"" alt="""" title=""Goto " & oGlobalSettings.SysLabels("SysLabel1") & """ onclick=""cmdGotoRecord();"" />"
                    Case 2
                    Case 3
                    Case 4
                        'get problem satisfaction status
                        If oSecurityCheck.CheckProblem(intRecordID, intHDUserID) = 0 Then
                            blnDenied = True
                            If oSecurityCheck.CheckTask(oTaskDetails1.TaskID, intHDUserID) = 0 Then blnDenied = True Else blnDenied = False
                        End If
                        divGotoCallButton.InnerHtml = "<img class=""toolbarbuttonimg"" src=""images/gotoproblem.png"" alt="""" title=""Goto " & oGlobalSettings.SysLabels("SysLabel33") & """ onclick=""cmdGotoRecord();"" />"
                    Case 8
                        'get changerequest satisfaction status
                        If oSecurityCheck.CheckChangeRequest(intRecordID, intHDUserID) = 0 Then
                            blnDenied = True
                            If oSecurityCheck.CheckTask(oTaskDetails1.TaskID, intHDUserID) = 0 Then blnDenied = True Else blnDenied = False
                        End If
                        divGotoCallButton.InnerHtml = "<img class=""toolbarbuttonimg"" src=""images/gotoRFC.png"" alt="""" title=""Goto " & oGlobalSettings.SysLabels("SysLabel41") & """ onclick=""cmdGotoRecord();"" />"
                End Select
                ' A denied user is redirected here, before any new task number is requested or
                ' attachments copied.
                If blnDenied Then DenyUser()

                If intTaskID = 0 Then
                    blnNewTask = True
                    ' Requested on every first load that reaches here without a task id, whether
                    ' or not the form is later saved; the site id is set on the task only in this
                    ' case.
                    intTaskID = oSystemTools.Get_NewTask(oGlobalSettings.UseMasterCounters)
                    oTaskDetails1.SiteID = intSiteID
                End If

                'is action with attachments?
                intAttActionCount = oTaskDetails1.IsActionAttachmentsLog(intTaskID, intRecordID, intRecordTypeID)
                If blnUseActionTitle And Not blnDenied Then
                    'copy audit attach records from original action to the new task
                    CopyAuditAttachments(intSourceRecordID, intSourceRecordTypeID, intReqActionCount, intTaskID, ActionTypes.Tasks, intAttActionCount, "ActionAttachment")
                End If
            End If
            'check if sla lookups are allowed
            intCheck = 0
            If oGlobalSettings.SLALookup Then intCheck = 1
            ' The SLA lookup icon is wired to cmdGetSLA(1) only when lookups are on, the user is
            ' an administrator and intHasSLA is nonzero. In every other case the icon is hidden.
            If intCheck = 1 And oSecurityCheck.IsAdministrator() And intHasSLA <> 0 Then imgSLALookup1.Attributes.Add("onclick", "cmdGetSLA(1);") Else imgSLALookup1.Visible = False

            'do not bind xml data to form if we are creating a new task template
            If intTemplateID = 0 Then
                'add read only disclaimer if applicable
                Dim strReadOnly As String = String.Empty
                ' Read-only applies to archived tasks opened in mode 0. The hidden flag carries
                ' that state to the client, and the title gains the READ ONLY suffix below.
                If oTaskDetails1.ActionStatusID = ActionStatususes.Archived And intMode = 0 Then
                    strReadOnly = " READ ONLY"
                    hdnReadOnly.Value = "1"
                Else
                    divArchiveSpacer.Visible = False
                    divArchive.Visible = False
                End If
                ' Set_Form runs after this page-wide bind, so the values it assigns are the ones
                ' rendered rather than any binding results.
                Page.DataBind()
                divRowTemplateName.Visible = False
                'set title of form
                Select Case intRecordTypeID
                    ' Example: task 45 on record 120 of the Calls type gives a title like Task
                    ' Details [ label 120 - Task Number 45 ]. A type outside the three cases shows
                    ' only the task number.
                    Case RecordTypes.Calls : LiteralTitle.Text = "Task Details [ " & oGlobalSettings.SysLabels("SysLabel2") & " " & intRecordID.ToString & " - Task Number " & intTaskID.ToString & " ]" & strReadOnly
                    Case RecordTypes.Problems : LiteralTitle.Text = "Task Details [ " & oGlobalSettings.SysLabels("SysLabel34") & " " & intRecordID.ToString & " - Task Number " & intTaskID.ToString & " ]" & strReadOnly
                    Case RecordTypes.ChangeRequests : LiteralTitle.Text = "Task Details [ " & oGlobalSettings.SysLabels("SysLabel42") & " " & intRecordID.ToString & " - Task Number " & intTaskID.ToString & " ]" & strReadOnly
                    Case Else : LiteralTitle.Text = "Task Details [ Task Number " & intTaskID.ToString & " ]" & strReadOnly
                End Select
                'bind xml data to form
                Set_Form(intRecordID, intRecordTypeID, intTaskID, intAttActionCount)
                ' A fresh task in mode 0 starts with empty rich text editors. If the task came
                ' from a forwarded action, that action's message is put back into the details
                ' editor. The update section stays hidden until the first save.
                If (blnNewTask And intMode = 0) Then
                    'set rich textareas to blank
                    SetDefaultRichText()
                    If blnUseActionTitle Then txtDetails.Value = oTaskDetails1.ActionDescription
                    If hdnNew.Value = "" Then hdnNew.Value = "1"
                    divUpdateTask.Visible = False

                ElseIf (blnNewTask And intMode = 1) Then
                    'clear assigned to user details
                    txtCompanyID.Value = 0
                    ' Mode 1 copies keep the task's text and settings but drop the assignee: the
                    ' numeric ids are reset to 0, and the GUIDs and contact text fields are
                    ' emptied.
                    txtCompanyIDGUID.Value = ""
                    txtContactID.Value = 0
                    txtContactIDGUID.Value = ""
                    txtCompanyName.Text = ""
                    txtFirstName.Text = ""
                    txtLastName.Text = ""
                    txtEmail.Text = ""
                    txtPhone.Text = ""
                    txtDivision.Text = ""
                    txtDepartment.Text = ""
                    txtLocation.Text = ""
                    txtComputer.Text = ""
                    txtUsername.Text = ""

                    If hdnNew.Value = "" Then hdnNew.Value = "1"
                    divUpdateTask.Visible = False
                End If
            Else
                'set title of form
                LiteralTitle.Text = "Task Template Properties"
                ' Template editing hides the attachments, the update section and the goto button,
                ' since the hidden record and task ids were set to 0 by Get_TemplateDetails.
                divAttachment.Visible = False
                divAttachmentSpacer.Visible = False
                divUpdateTask.Visible = False
                divGotoCallButton.Visible = False
            End If
            ' populate custom fields
            lblCustLabel1.Text = oGlobalSettings.SysLabels("SysLabel24")
            lblCustLabel2.Text = oGlobalSettings.SysLabels("SysLabel25")
            lblCustLabel3.Text = oGlobalSettings.SysLabels("SysLabel26")
            cboxCustom1.Text = oGlobalSettings.SysLabels("SysLabel27")
            lblCustLabel15.Text = oGlobalSettings.SysLabels("SysLabel15")
            lblCustLabel16.Text = oGlobalSettings.SysLabels("SysLabel16")
            lblCustLabel17.Text = oGlobalSettings.SysLabels("SysLabel17")
            lblCustLabel18.Text = oGlobalSettings.SysLabels("SysLabel18")
            lblCustLabel19.Text = oGlobalSettings.SysLabels("SysLabel19")
            ' Keeps the postback handling below from running on the first load.
            Exit Sub
        End If
        'form is little Post Back...

        If Not IsNothing(Session("HD_GEOLOCATION")) Then strGeoLocation = Session("HD_GEOLOCATION")

        ' The hidden template id decides the postback path. Any value other than 0, including -99
        ' for a template that failed to load, saves a template; 0 saves a task.
        If Not txtTemplateID.Value = "0" Then
            'changes are being made to a template
            intTemplateID = txtTemplateID.Value 'load task template
            ' The id returned by the save is written back, so the next postback passes that id
            ' instead of the one the page was opened with.
            intTemplateID = Set_TemplateDetails(intTemplateID)
            txtTemplateID.Value = intTemplateID.ToString
        Else

            'changes are being made to a normal task

            'fill actiontype from the form
            Get_Form()
            ' oTaskDetails2 is loaded using the ids Get_Form just read from the hidden fields. If
            ' no stored task is found, blnNewTask stays True and no audit comparison is made
            ' later.
            oTaskDetails2.ConnectionString = strConnect
            oTaskDetails2.RecordID = oTaskDetails1.RecordID
            oTaskDetails2.RecordTypeID = oTaskDetails1.RecordTypeID
            oTaskDetails2.TaskID = oTaskDetails1.TaskID
            blnNewTask = True
            If oTaskDetails2.GetTaskDetails Then
                'get previous details
                ' to be able to compare,
                'but don't compare/change them in this routine
                blnNewTask = False
            End If
            ' Escalations are read into the stored copy too, so they are present when it is handed
            ' to the audit comparison.
            oTaskDetails2.GetTaskEscalations()

            'check record access
            Select Case oTaskDetails2.RecordTypeID
                Case RecordTypes.Calls
                    If oSecurityCheck.CheckCall(oTaskDetails2.RecordID, intHDUserID) = 0 Then
                        If oSecurityCheck.CheckTask(oTaskDetails2.TaskID, intHDUserID) = 0 Then
                            DenyUser()
                        End If
                    End If
                Case RecordTypes.Problems
                    If oSecurityCheck.CheckProblem(oTaskDetails2.RecordID, intHDUserID) = 0 Then
                        If oSecurityCheck.CheckTask(oTaskDetails2.TaskID, intHDUserID) = 0 Then
                            DenyUser()
                        End If
                    End If
                Case RecordTypes.ChangeRequests
                    If oSecurityCheck.CheckChangeRequest(oTaskDetails2.RecordID, intHDUserID) = 0 Then
                        If oSecurityCheck.CheckTask(oTaskDetails2.TaskID, intHDUserID) = 0 Then
                            DenyUser()
                        End If
                    End If
                Case Else
                    If Not blnNewTask Then
                        If oSecurityCheck.CheckTask(oTaskDetails2.TaskID, intHDUserID) = 0 Then
                            DenyUser()
                        End If
                    End If
            End Select

            ' The form does not post the start and completion dates, so they are copied from the
            ' stored version before saving. On a new task they are whatever the unfilled stored
            ' copy holds.
            oTaskDetails1.DateStarted = oTaskDetails2.DateStarted
            oTaskDetails1.DateCompleted = oTaskDetails2.DateCompleted

            ' Runs before SetTaskDetails. It compares the stored copy in oTaskDetails2 with the
            ' posted values in oTaskDetails1 and may write a notification entry.
            Set_AuditLog(blnNewTask, oTaskDetails2.WorkflowPredecessorID, oTaskDetails2.WorkflowSuccessorID)

            oTaskDetails1.ConnectionString = strConnect
            oTaskDetails1.SetTaskDetails()
            oTaskDetails1.SetTaskEscalations()

            ' Billing is saved through the shared billing module after the task and its
            ' escalations.
            Update_BillingDetails(oTaskDetails1, intSiteID)

            ' The status lock is recalculated from the stored copy's workflow ids and the newly
            ' saved status, so completing a workflow task makes the page read-only right after the
            ' save.
            ApplyWorkflowChecks(oTaskDetails2.WorkflowPredecessorID, oTaskDetails2.WorkflowSuccessorID, oTaskDetails1.ActionStatusID)
        End If

        oActionTemplateDetails = Nothing

        ' hdnSaveMode, set by the client, decides what follows the save. Mode 2 in popup display
        ' mode redirects to close.htm; mode 2 in any other display mode does nothing further.
        If IsNumeric(hdnSaveMode.Value) Then intMode = hdnSaveMode.Value
        If intMode = 2 Then
            'close the window if in popup mode
            If hdnDisplayMode.Value = "1" Then
                Response.Redirect("close.htm")
            End If
        ElseIf txtTemplateID.Value = "0" Then
            ' After a normal task save the notification box is cleared, so a later save does not
            ' send the same notification again, and the update section is shown.
            cboxActionNotification.Checked = False
            hdnNew.Value = "0" 'form is now no longer new and was just saved
            divUpdateTask.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Decides whether the status list can be changed for a task in a workflow. Only tasks with
    ''' both predecessor and successor ids nonzero are affected. Completed or reopened tasks become
    ''' read-only. Otherwise the list is enabled only while the predecessor is completed or
    ''' reopened. A predecessor that cannot be loaded leaves status 0 and so disables the list. A
    ''' negative predecessor id skips the lookup and leaves the list enabled. Always returns True.
    ''' </summary>
    Public Function ApplyWorkflowChecks(intWorkflowPredecessorID As Integer, intWorkflowSuccessorID As Integer, intTaskStatusID As Integer) As Boolean
        Dim strReadOnly As String = String.Empty
        Dim intPredecessorTaskStatusID As Integer = 0

        spanWorkflowTask.Visible = False
        lstStatus.Enabled = True

        If intWorkflowPredecessorID <> 0 And intWorkflowSuccessorID <> 0 Then

            spanWorkflowTask.Visible = True

            'is task completed
            If intTaskStatusID = ActionStatususes.Completed Or intTaskStatusID = ActionStatususes.ReOpen Then
                lstStatus.Enabled = False
                strReadOnly = " READ ONLY"
                hdnReadOnly.Value = "1"
                'apply to title
                LiteralTitle.Text = LiteralTitle.Text & strReadOnly
            Else
                'task is not completed
                'get predecessor task details
                If intWorkflowPredecessorID > 0 Then
                    Dim oPredecessorTaskDetails As New TaskDetails
                    oPredecessorTaskDetails.ConnectionString = strConnect
                    oPredecessorTaskDetails.TaskID = intWorkflowPredecessorID
                    If oPredecessorTaskDetails.GetTaskDetails Then
                        intPredecessorTaskStatusID = oPredecessorTaskDetails.ActionStatusID
                    End If
                    oPredecessorTaskDetails = Nothing

                    If intPredecessorTaskStatusID = ActionStatususes.Completed Or intPredecessorTaskStatusID = ActionStatususes.ReOpen Then
                        'predecessor task is completed
                        'we can allow status changes
                        lstStatus.Enabled = True
                    Else
                        'disable status changes
                        lstStatus.Enabled = False
                    End If
                End If
            End If
        End If

        Return True
    End Function

    Public Function Get_Form() As Boolean
        'Fills the classes with data from the form
        Dim strSQL As String = String.Empty

        ' The hidden ids were written by Set_Form or Get_TemplateDetails on first load and must
        ' hold integers, or CInt throws here.
        oTaskDetails1.TaskID = CInt(txtTaskID.Value)
        oTaskDetails1.RecordID = CInt(txtRecordID.Value)
        oTaskDetails1.RecordTypeID = CInt(txtRecordTypeID.Value)
        oTaskDetails1.SiteID = intSiteID

        oTaskDetails1.HDUserID = oSecurityCheck.UserID
        oTaskDetails1.ActionTitle = txtTitle.Text
        oTaskDetails1.ActionDescription = txtDetails.Value
        oTaskDetails1.Notes = txtNotes.Value
        oTaskDetails1.Resolution = txtResolution.Value
        oTaskDetails1.ActionTypeID = CInt(lstActionType.SelectedItem.Value)
        oTaskDetails1.ActionType = lstActionType.SelectedItem.Text
        oTaskDetails1.ActionCustom1ID = CInt(lstActionCustom1.SelectedItem.Value)
        oTaskDetails1.ActionCustom1 = lstActionCustom1.SelectedItem.Text
        oTaskDetails1.ActionCustom2ID = CInt(lstActionCustom2.SelectedItem.Value)
        oTaskDetails1.ActionCustom2 = lstActionCustom2.SelectedItem.Text
        oTaskDetails1.ActionCustom3ID = CInt(lstActionCustom3.SelectedItem.Value)
        oTaskDetails1.ActionCustom3 = lstActionCustom3.SelectedItem.Text
        oTaskDetails1.ActionCheck1 = cboxCustom1.Checked
        oTaskDetails1.ActionStatusID = CInt(lstStatus.SelectedItem.Value)
        oTaskDetails1.ActionStatus = lstStatus.SelectedItem.Text
        ' Each list's placeholder item carries value 0, so an untouched list is stored as 0.
        oTaskDetails1.PercentComplete = lstPercentComplete.SelectedItem.Value
        oTaskDetails1.RiskID = lstRisk.SelectedItem.Value
        oTaskDetails1.Risk = lstRisk.SelectedItem.Text
        ' Both times are set to the current time on every save, for new and existing tasks alike.
        oTaskDetails1.DateEntered = Now()
        oTaskDetails1.LastUpdated = Now()
        ' The typed text goes through CorrectFormat before IsDate. An empty or invalid due date
        ' leaves DueDate as it was instead of clearing it.
        strSQL = oDateFormat.CorrectFormat(Trim(txtDueDate.Text), True)
        If IsDate(strSQL) Then oTaskDetails1.DueDate = CDate(strSQL)
        oTaskDetails1.DistributionGroupID = CInt(lstDistributionGroup.SelectedItem.Value)
        oTaskDetails1.AssignedToCompanyID = CInt(txtCompanyID.Value)
        oTaskDetails1.AssignedToContactID = CInt(txtContactID.Value)
        oTaskDetails1.AssignedToCompanyIDGUID = txtCompanyIDGUID.Value
        oTaskDetails1.AssignedToContactIDGUID = txtContactIDGUID.Value
        oTaskDetails1.AssignedToCompanyName = txtCompanyName.Text
        oTaskDetails1.AssignedToJobTitle = txtJobTitle.Text
        oTaskDetails1.AssignedToFirstName = txtFirstName.Text
        oTaskDetails1.AssignedToLastName = txtLastName.Text
        oTaskDetails1.AssignedToEmail = txtEmail.Text
        oTaskDetails1.AssignedToPhone = txtPhone.Text
        oTaskDetails1.AssignedToDivision = txtDivision.Text
        oTaskDetails1.AssignedToDepartment = txtDepartment.Text
        oTaskDetails1.AssignedToLocation = txtLocation.Text
        oTaskDetails1.AssignedToComputer = txtComputer.Text
        oTaskDetails1.AssignedToUsername = txtUsername.Text

        ' Each trigger gets status -1 when its date is now or earlier, or when the box holds no
        ' valid date, and 0 only for a future date. Example: a trigger of 10:00 saved at 10:05
        ' gives DateDiff 300 seconds, which is at least 0, so status -1. Saved at 09:55 it gives
        ' -300, so status 0.
        strSQL = oDateFormat.CorrectFormat(Trim(txtTrigger1.Value), True)
        If IsDate(strSQL) Then
            oTaskDetails1.Trigger1 = CDate(strSQL)
            If (DateDiff(DateInterval.Second, (oTaskDetails1.Trigger1), Now) >= 0) Then
                oTaskDetails1.TriggerStatus1 = -1   'email notification created
            Else
                oTaskDetails1.TriggerStatus1 = 0    'email notificaiton not created
            End If
        Else
            oTaskDetails1.TriggerStatus1 = -1
        End If

        strSQL = oDateFormat.CorrectFormat(Trim(txtTrigger2.Value), True)
        If IsDate(strSQL) Then
            oTaskDetails1.Trigger2 = CDate(strSQL)
            If (DateDiff(DateInterval.Second, (oTaskDetails1.Trigger2), Now) >= 0) Then
                oTaskDetails1.TriggerStatus2 = -1   'email notification created
            Else
                oTaskDetails1.TriggerStatus2 = 0    'email notificaiton not created
            End If
        Else
            oTaskDetails1.TriggerStatus2 = -1
        End If

        strSQL = oDateFormat.CorrectFormat(Trim(txtTrigger3.Value), True)
        If IsDate(strSQL) Then
            oTaskDetails1.Trigger3 = CDate(strSQL)
            If (DateDiff(DateInterval.Second, (oTaskDetails1.Trigger3), Now) >= 0) Then
                oTaskDetails1.TriggerStatus3 = -1   'email notification created
            Else
                oTaskDetails1.TriggerStatus3 = 0    'email notificaiton not created
            End If
        Else
            oTaskDetails1.TriggerStatus3 = -1
        End If

        strSQL = oDateFormat.CorrectFormat(Trim(txtTrigger4.Value), True)
        If IsDate(strSQL) Then
            oTaskDetails1.Trigger4 = CDate(strSQL)
            If (DateDiff(DateInterval.Second, (oTaskDetails1.Trigger4), Now) >= 0) Then
                oTaskDetails1.TriggerStatus4 = -1   'email notification created
            Else
                oTaskDetails1.TriggerStatus4 = 0    'email notificaiton not created
            End If
        Else
            oTaskDetails1.TriggerStatus4 = -1
        End If

        strSQL = oDateFormat.CorrectFormat(Trim(txtTrigger5.Value), True)
        If IsDate(strSQL) Then
            oTaskDetails1.Trigger5 = CDate(strSQL)
            If (DateDiff(DateInterval.Second, (oTaskDetails1.Trigger5), Now) >= 0) Then
                oTaskDetails1.TriggerStatus5 = -1   'email notification created
            Else
                oTaskDetails1.TriggerStatus5 = 0    'email notificaiton not created
            End If
        Else
            oTaskDetails1.TriggerStatus5 = -1
        End If

        ' Recipient text is copied as typed; the client-side cmdCheckEmail from SetEmailValidation
        ' is the check on this page.
        oTaskDetails1.Recipients1 = txtRecipients1.Text
        oTaskDetails1.Recipients2 = txtRecipients2.Text
        oTaskDetails1.Recipients3 = txtRecipients3.Text
        oTaskDetails1.Recipients4 = txtRecipients4.Text
        oTaskDetails1.Recipients5 = txtRecipients5.Text
        oTaskDetails1.ReasonForRejection = txtReasonForRejection.Value
        Return True
    End Function

    ''' <summary>
    ''' Writes oTaskDetails1 and the given ids into the controls. txtTemplateID is forced to 0, so
    ''' the next postback is handled as a task save. It also fills every list, adds the email
    ''' checks, shows the billing details and applies the workflow lock. For that reason it must run
    ''' after oTaskDetails1 is loaded and oDateFormat has its region.
    ''' </summary>
    Public Function Set_Form(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intTaskID As Integer, ByVal intAttActionCount As Integer) As Boolean
        'Fills the form with data from the classes

        txtTemplateID.Value = "0"
        txtRecordID.Value = intRecordID.ToString
        txtRecordTypeID.Value = intRecordTypeID.ToString
        txtTaskID.Value = intTaskID.ToString
        hdnAttActionCount.Value = intAttActionCount.ToString

        ' A task with no logging user yet, such as a new one, shows the current user's name
        ' instead.
        If oTaskDetails1.HDUserID = 0 Then
            lblLoggedBy.Text = oUserDetails.UserFirstName & " " & oUserDetails.UserLastName
        Else
            lblLoggedBy.Text = oTaskDetails1.HDUserFullName
        End If

        txtTitle.Text = oTaskDetails1.ActionTitle
        txtDetails.Value = oTaskDetails1.ActionDescription
        txtNotes.Value = oTaskDetails1.Notes
        txtResolution.Value = oTaskDetails1.Resolution
        txtCompanyID.Value = oTaskDetails1.AssignedToCompanyID.ToString
        txtContactID.Value = oTaskDetails1.AssignedToContactID.ToString
        txtCompanyIDGUID.Value = oTaskDetails1.AssignedToCompanyIDGUID
        txtContactIDGUID.Value = oTaskDetails1.AssignedToContactIDGUID
        txtCompanyName.Text = oTaskDetails1.AssignedToCompanyName
        txtJobTitle.Text = oTaskDetails1.AssignedToJobTitle
        txtFirstName.Text = oTaskDetails1.AssignedToFirstName
        txtLastName.Text = oTaskDetails1.AssignedToLastName
        txtEmail.Text = oTaskDetails1.AssignedToEmail
        txtPhone.Text = oTaskDetails1.AssignedToPhone
        txtDivision.Text = oTaskDetails1.AssignedToDivision
        txtDepartment.Text = oTaskDetails1.AssignedToDepartment
        txtLocation.Text = oTaskDetails1.AssignedToLocation
        txtComputer.Text = oTaskDetails1.AssignedToComputer
        txtUsername.Text = oTaskDetails1.AssignedToUsername
        cboxCustom1.Checked = oTaskDetails1.ActionCheck1

        ' A VB date literal holding only a time equals Date.MinValue, the default of an unset
        ' Date. An unset due date therefore shows as a blank box instead of that date.
        If oTaskDetails1.DueDate = #12:00:00 AM# Then
            txtDueDate.Text = ""
        Else
            txtDueDate.Text = oDateFormat.DisplayFormat(oTaskDetails1.DueDate, True)
        End If

        ' Same unset-date test for each of the five trigger boxes.
        If oTaskDetails1.Trigger1 = #12:00:00 AM# Then
            txtTrigger1.Value = ""
        Else
            txtTrigger1.Value = oDateFormat.DisplayFormat(oTaskDetails1.Trigger1, True)
        End If

        If oTaskDetails1.Trigger2 = #12:00:00 AM# Then
            txtTrigger2.Value = ""
        Else
            txtTrigger2.Value = oDateFormat.DisplayFormat(oTaskDetails1.Trigger2, True)
        End If

        If oTaskDetails1.Trigger3 = #12:00:00 AM# Then
            txtTrigger3.Value = ""
        Else
            txtTrigger3.Value = oDateFormat.DisplayFormat(oTaskDetails1.Trigger3, True)
        End If

        If oTaskDetails1.Trigger4 = #12:00:00 AM# Then
            txtTrigger4.Value = ""
        Else
            txtTrigger4.Value = oDateFormat.DisplayFormat(oTaskDetails1.Trigger4, True)
        End If

        If oTaskDetails1.Trigger5 = #12:00:00 AM# Then
            txtTrigger5.Value = ""
        Else
            txtTrigger5.Value = oDateFormat.DisplayFormat(oTaskDetails1.Trigger5, True)
        End If

        txtRecipients1.Text = oTaskDetails1.Recipients1
        txtRecipients2.Text = oTaskDetails1.Recipients2
        txtRecipients3.Text = oTaskDetails1.Recipients3
        txtRecipients4.Text = oTaskDetails1.Recipients4
        txtRecipients5.Text = oTaskDetails1.Recipients5

        'add email validation for textboxes
        SetEmailValidation()

        'Fills dropdowns
        Set_ActionType(oTaskDetails1.ActionTypeID)
        ' Every list is rebuilt from its table here, and the stored id is selected if it is still
        ' present.
        Set_Custom1(oTaskDetails1.ActionCustom1ID)
        Set_Custom2(oTaskDetails1.ActionCustom2ID)
        Set_Custom3(oTaskDetails1.ActionCustom3ID)
        Set_PercentComplete(oTaskDetails1.PercentComplete)
        Set_Risk(oTaskDetails1.RiskID)
        Set_Status(oTaskDetails1.ActionStatusID)
        Set_DistributionGroup(oTaskDetails1.DistributionGroupID)
        ' Billing display is delegated to the shared billing module with the page's global
        ' settings.
        Display_BillingDetails(oTaskDetails1)

        ' Runs last, so the workflow lock decides the final enabled state of the status list that
        ' Set_Status just filled.
        ApplyWorkflowChecks(oTaskDetails1.WorkflowPredecessorID, oTaskDetails1.WorkflowSuccessorID, oTaskDetails1.ActionStatusID)

        Return True
    End Function

    Public Function SetEmailValidation() As Boolean
        ' Adds a client-side cmdCheckEmail call when each of the five recipient boxes loses focus;
        ' Set_Form and Get_TemplateDetails both call this.
        txtRecipients1.Attributes.Add("onblur", "cmdCheckEmail(this);")
        txtRecipients2.Attributes.Add("onblur", "cmdCheckEmail(this);")
        txtRecipients3.Attributes.Add("onblur", "cmdCheckEmail(this);")
        txtRecipients4.Attributes.Add("onblur", "cmdCheckEmail(this);")
        txtRecipients5.Attributes.Add("onblur", "cmdCheckEmail(this);")
        Return True
    End Function

    ''' <summary>
    ''' Writes an optional notification entry and the change audit for the posted task. If the
    ''' notification box is ticked, the branch for the task's record type runs. It loads the record
    ''' and its queue, builds the subject from the queue's notification subject plus the record and
    ''' task tags, and fills placeholders from the task and then from the record. It then stores the
    ''' result with Update_AuditLog. Other record types get no notification. Existing tasks then get
    ''' audit entries comparing oTaskDetails2 with oTaskDetails1. Always returns True.
    ''' </summary>
    Public Function Set_AuditLog(ByVal blnNewTask As Boolean, intWorkflowPredecessorID As Integer, intWorkflowSuccessorID As Integer) As Boolean
        Dim oQueue As New QueueDetails
        Dim oMailUtil As New MailUtil

        Dim intReturnValue As Integer = 0
        Dim strAction As String = String.Empty
        Dim strBCC As String = String.Empty
        Dim strANBody As String = String.Empty
        Dim strSMTP_To As String = String.Empty

        oQueue.ConnectionString = strConnect
        oMailUtil.ConnectionString = strConnect

        If cboxActionNotification.Checked = True Then
            Dim intRecordType As Integer = oTaskDetails1.RecordTypeID
            Select Case intRecordType
                Case RecordTypes.Calls
                    'get user details
                    Dim oCallDetails1 As New CallDetails
                    Dim oTaskActionDetails3 As New TaskActionDetails

                    oCallDetails1.ConnectionString = strConnect
                    oTaskActionDetails3.ConnectionString = strConnect
                    oCallDetails1.CallID = oTaskDetails1.RecordID
                    oCallDetails1.GetCallDetails()
                    oQueue.QueueID = oCallDetails1.QueueID
                    oQueue.GetQueueDetails()
                    strAction = "Action Notification"

                    ' A selected distribution group sends to the group's recipients. Value 0, the
                    ' { Single Contact } entry, sends only to the assignee's email.
                    If oTaskDetails1.DistributionGroupID > 0 Then
                        strSMTP_To = oTaskDetails1.GetAssignedToRecipients(oTaskDetails1)
                    Else
                        strSMTP_To = oTaskDetails1.AssignedToEmail
                    End If

                    ' Example: with a call tag prefix [C and suffix ], a task prefix [T and suffix
                    ' ], record 120 and task 45, the text is the queue subject followed by [C120]
                    ' [T45].
                    strBCC = oQueue.ANSubject() & " " & oGlobalSettings.CallTagPrefix & oTaskDetails1.RecordID.ToString() & oGlobalSettings.CallTagSuffix & " " & oGlobalSettings.TaskTagPrefix & oTaskDetails1.TaskID.ToString() & oGlobalSettings.TaskTagSuffix
                    strANBody = oQueue.ANMessage()

                    ' Task placeholders are filled first. The record placeholders are filled only
                    ' when MailUtil can load the call; otherwise they stay as written.
                    strBCC = oMailUtil.ParseActionMailText(oTaskDetails1, strBCC, intRegionID, 0, True)
                    strANBody = oMailUtil.ParseActionMailText(oTaskDetails1, strANBody, intRegionID, 0, True)

                    If oMailUtil.GetCallDetails(oTaskDetails1.RecordID) Then
                        strBCC = oMailUtil.ParseMailText(strBCC, intRegionID, True)
                        strANBody = oMailUtil.ParseMailText(strANBody, intRegionID, True)
                    End If

                    ' The returned value is used as the new entry's action count by the attachment
                    ' copy and by MarkForResend; 74 and the trailing flags are the same for every
                    ' notification.
                    intReturnValue = oTaskActionDetails3.Update_AuditLog(oTaskDetails1.TaskID, oTaskDetails1.RecordID, oTaskDetails1.RecordTypeID, intSiteID, 74, intHDUserID, strAction, "", strSMTP_To, "", "", strBCC, strANBody, "", 0, 0, 0, 1, strGeoLocation)
                    If cboxIncludeAttachments.Checked Then
                        Dim intActionCount As Integer = 0
                        Dim strTargetGUID As String = String.Empty
                        ' Attachments are copied from the action IsActionAttachmentsLog finds for
                        ' this task onto the new entry, under a freshly generated GUID.
                        intActionCount = oTaskDetails1.IsActionAttachmentsLog(oTaskDetails1.TaskID, oTaskDetails1.RecordID, oTaskDetails1.RecordTypeID)
                        strTargetGUID = oUtils1.GUIDGen()
                        CopyAuditAttachments(oTaskDetails1.TaskID, ActionTypes.Tasks, intActionCount, oTaskActionDetails3.TaskID, ActionTypes.Tasks, intReturnValue, strTargetGUID)
                    End If
                    ' The Calls branch uses this page's MarkForResend, which updates
                    ' tbl_ActionAudit directly. The Problems and ChangeRequests branches call the
                    ' TaskActionDetails method of the same name.
                    MarkForResend(intReturnValue, intSiteID)
                    oCallDetails1 = Nothing
                    oTaskActionDetails3 = Nothing
                ' Same steps as the Calls branch, but with the problem record, the problem tags
                ' and MailUtil.GetProblemDetails.
                Case RecordTypes.Problems
                    'get user details
                    Dim oProblemDetails1 As New ProblemDetails
                    Dim oTaskActionDetails3 As New TaskActionDetails

                    oProblemDetails1.ConnectionString = strConnect
                    oTaskActionDetails3.ConnectionString = strConnect
                    oProblemDetails1.ProblemID = oTaskDetails1.RecordID
                    oProblemDetails1.GetProblemDetails()
                    oQueue.QueueID = oProblemDetails1.QueueID
                    oQueue.GetQueueDetails()
                    strAction = "Action Notification"

                    If oTaskDetails1.DistributionGroupID > 0 Then
                        strSMTP_To = oTaskDetails1.GetAssignedToRecipients(oTaskDetails1)
                    Else
                        strSMTP_To = oTaskDetails1.AssignedToEmail
                    End If

                    strBCC = oQueue.ANSubject() & " " & oGlobalSettings.ProblemTagPrefix & oTaskDetails1.RecordID.ToString() & oGlobalSettings.ProblemTagSuffix & " " & oGlobalSettings.TaskTagPrefix & oTaskDetails1.TaskID.ToString() & oGlobalSettings.TaskTagSuffix
                    strANBody = oQueue.ANMessage()

                    strBCC = oMailUtil.ParseActionMailText(oTaskDetails1, strBCC, intRegionID, 0, True)
                    strANBody = oMailUtil.ParseActionMailText(oTaskDetails1, strANBody, intRegionID, 0, True)

                    If oMailUtil.GetProblemDetails(oTaskDetails1.RecordID) Then
                        strBCC = oMailUtil.ParseMailText(strBCC, intRegionID, True)
                        strANBody = oMailUtil.ParseMailText(strANBody, intRegionID, True)
                    End If

                    intReturnValue = oTaskActionDetails3.Update_AuditLog(oTaskDetails1.TaskID, oTaskDetails1.RecordID, oTaskDetails1.RecordTypeID, intSiteID, 74, intHDUserID, strAction, "", strSMTP_To, "", "", strBCC, strANBody, "", 0, 0, 0, 1, strGeoLocation)
                    If cboxIncludeAttachments.Checked Then
                        Dim intActionCount As Integer = 0
                        Dim strTargetGUID As String = String.Empty
                        intActionCount = oTaskDetails1.IsActionAttachmentsLog(oTaskDetails1.TaskID, oTaskDetails1.RecordID, oTaskDetails1.RecordTypeID)
                        strTargetGUID = oUtils1.GUIDGen
                        CopyAuditAttachments(oTaskDetails1.TaskID, ActionTypes.Tasks, intActionCount, oTaskActionDetails3.TaskID, ActionTypes.Tasks, intReturnValue, strTargetGUID)
                    End If
                    oTaskActionDetails3.MarkForResend(intReturnValue, intSiteID)
                    oProblemDetails1 = Nothing
                    oTaskActionDetails3 = Nothing
                ' Same steps again, with the change request record, its tags and
                ' MailUtil.GetChangeRequestDetails.
                Case RecordTypes.ChangeRequests
                    'get user details
                    Dim oChangeRequestDetails1 As New ChangeRequestDetails
                    Dim oTaskActionDetails3 As New TaskActionDetails

                    oChangeRequestDetails1.ConnectionString = strConnect
                    oTaskActionDetails3.ConnectionString = strConnect
                    oChangeRequestDetails1.ChangeRequestID = oTaskDetails1.RecordID
                    oChangeRequestDetails1.GetChangeRequestDetails()
                    oQueue.QueueID = oChangeRequestDetails1.QueueID
                    oQueue.GetQueueDetails()
                    strAction = "Action Notification"

                    If oTaskDetails1.DistributionGroupID > 0 Then
                        strSMTP_To = oTaskDetails1.GetAssignedToRecipients(oTaskDetails1)
                    Else
                        strSMTP_To = oTaskDetails1.AssignedToEmail
                    End If

                    strBCC = oQueue.ANSubject() & " " & oGlobalSettings.ChangeRequestTagPrefix & oTaskDetails1.RecordID.ToString() & oGlobalSettings.ChangeRequestTagSuffix & " " & oGlobalSettings.TaskTagPrefix & oTaskDetails1.TaskID.ToString() & oGlobalSettings.TaskTagSuffix
                    strANBody = oQueue.ANMessage()

                    strBCC = oMailUtil.ParseActionMailText(oTaskDetails1, strBCC, intRegionID, 0, True)
                    strANBody = oMailUtil.ParseActionMailText(oTaskDetails1, strANBody, intRegionID, 0, True)

                    If oMailUtil.GetChangeRequestDetails(oTaskDetails1.RecordID) Then
                        strBCC = oMailUtil.ParseMailText(strBCC, intRegionID, True)
                        strANBody = oMailUtil.ParseMailText(strANBody, intRegionID, True)
                    End If

                    intReturnValue = oTaskActionDetails3.Update_AuditLog(oTaskDetails1.TaskID, oTaskDetails1.RecordID, oTaskDetails1.RecordTypeID, intSiteID, 74, intHDUserID, strAction, "", strSMTP_To, "", "", strBCC, strANBody, "", 0, 0, 0, 1, strGeoLocation)
                    If cboxIncludeAttachments.Checked Then
                        Dim intActionCount As Integer = 0
                        Dim strTargetGUID As String = String.Empty
                        intActionCount = oTaskDetails1.IsActionAttachmentsLog(oTaskDetails1.TaskID, oTaskDetails1.RecordID, oTaskDetails1.RecordTypeID)
                        strTargetGUID = oUtils1.GUIDGen
                        CopyAuditAttachments(oTaskDetails1.TaskID, ActionTypes.Tasks, intActionCount, oTaskActionDetails3.TaskID, ActionTypes.Tasks, intReturnValue, strTargetGUID)
                    End If
                    oTaskActionDetails3.MarkForResend(intReturnValue, intSiteID)
                    oChangeRequestDetails1 = Nothing
                    oTaskActionDetails3 = Nothing
            End Select
        End If

        'generate audit log
        If Not blnNewTask Then oTaskDetails1.GenerateAuditLogs(oTaskDetails2, oTaskDetails1, oGlobalSettings, strGeoLocation, "")

        oQueue = Nothing
        oMailUtil = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Copies the attachments of one audit action to a target record's action. The source record
    ''' type picks which audit attachment table is read. Each non-null SeqNum for the source action
    ''' count is then passed, with the source and target ids, to sp_CopyAttachment. Returns the
    ''' number of procedure calls made. Example: SeqNums 3, 2 and 1 give three calls in that
    ''' descending order and a return of 3.
    ''' </summary>
    Public Function CopyAuditAttachments(ByVal _intSourceRecordID As Integer, ByVal _intSourceRecordTypeID As Integer, ByVal intSourceActionCount As Integer, ByVal _intTargetRecordID As Integer, ByVal _intTargetRecordTypeID As Integer, ByVal intTargetActionCount As Integer, ByVal _strTargetUpdateGUID As String) As Integer
        Dim intReturnValue As Integer = 0
        Dim intCount As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim intResult As Integer = 0
        Dim strSQL As String = String.Empty
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim DataSet1 As DataSet
        Dim cmdToExecute As DbCommand

        Select Case _intSourceRecordTypeID
            Case RecordTypes.Calls
                'get audit attachments on the source  version of the callaction record
                strSQL = "SELECT SeqNum FROM tbl_CallAuditAttach WHERE ActionCount = " & intSourceActionCount.ToString & " ORDER BY SeqNum DESC"
            Case RecordTypes.Tasks
                'get audit attachments on the source  version of the taskaction record
                strSQL = "SELECT SeqNum FROM tbl_ActionAuditAttach WHERE ActionCount = " & intSourceActionCount.ToString & " ORDER BY SeqNum DESC"
            Case RecordTypes.Problems
                'get audit attachments on the source  version of the problemaction record
                strSQL = "SELECT SeqNum FROM tbl_ProblemAuditAttach WHERE ActionCount = " & intSourceActionCount.ToString & " ORDER BY SeqNum DESC"
            Case RecordTypes.ChangeRequests
                'get audit attachments on the source  version of the changerequestaction record
                strSQL = "SELECT SeqNum FROM tbl_ChangeRequestAuditAttach WHERE ActionCount = " & intSourceActionCount.ToString & " ORDER BY SeqNum DESC"
            Case RecordTypes.ActionTemplates

        End Select

        DataSet1 = New DataSet
        DataSet1 = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        ' Rows whose SeqNum is null are skipped and not counted.
        For intCount = 0 To DataSet1.Tables(0).Rows.Count - 1
            If Not IsDBNull(DataSet1.Tables(0).Rows(intCount).Item("SeqNum")) Then
                intReturnValue = intReturnValue + 1
                intSeqNum = CInt(DataSet1.Tables(0).Rows(intCount).Item("SeqNum"))

                'set parameters
                cmdToExecute = oDatabase.GetStoredProcCommand("sp_CopyAttachment")
                oDatabase.AddInParameter(cmdToExecute, "SourceRecordID", SqlDbType.Int, _intSourceRecordID)
                oDatabase.AddInParameter(cmdToExecute, "SourceRecordTypeID", SqlDbType.Int, _intSourceRecordTypeID)
                oDatabase.AddInParameter(cmdToExecute, "SourceActionCount", SqlDbType.Int, intSourceActionCount)
                oDatabase.AddInParameter(cmdToExecute, "SourceSeqNum", SqlDbType.Int, intSeqNum)
                oDatabase.AddInParameter(cmdToExecute, "TargetRecordID", SqlDbType.Int, _intTargetRecordID)
                oDatabase.AddInParameter(cmdToExecute, "TargetRecordTypeID", SqlDbType.Int, _intTargetRecordTypeID)
                oDatabase.AddInParameter(cmdToExecute, "TargetActionCount", SqlDbType.Int, intTargetActionCount)
                oDatabase.AddInParameter(cmdToExecute, "TargetUpdateGUID", SqlDbType.NVarChar, _strTargetUpdateGUID)
                ' The replication value is one bit per site, 2 raised to the site id: site 0 gives
                ' 1 and site 3 gives 8. Site ids above 30 do not fit an Integer, and CInt throws.
                oDatabase.AddInParameter(cmdToExecute, "TargetSysReplication", SqlDbType.Int, CInt(2 ^ intSiteID))
                oDatabase.AddOutParameter(cmdToExecute, "RetVal", SqlDbType.Int, 4)

                oDatabase.ExecuteNonQuery(cmdToExecute)
                intResult = CInt(oDatabase.GetParameterValue(cmdToExecute, "RetVal"))

                cmdToExecute.Dispose()
                cmdToExecute = Nothing
            End If
        Next

        DataSet1.Dispose()
        DataSet1 = Nothing
        oDatabase = Nothing

        Return intReturnValue

    End Function
    'fills action basedropdown, dependant on the value which the calling form passes
    Public Function Set_ActionType(ByVal intListValue As Integer) As Boolean
        ' Binds the list to all action types sorted by name and puts a { Select Below } entry with
        ' value 0 first. The given id is selected only if it is nonzero and present; otherwise the
        ' first entry stays selected. Example: id 7 missing from the table makes FindByValue
        ' return Nothing and IndexOf return -1, so nothing changes.
        Dim intCount As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim DataSet2 As New DataSet

        strSQL = "Select ActionTypeID, ActionType From tbl_ActionTypes Order By ActionType"
        DataSet2 = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstActionType.DataSource = DataSet2.Tables(0).DefaultView
        lstActionType.DataValueField = "ActionTypeID"
        lstActionType.DataTextField = "ActionType"
        lstActionType.DataBind()
        lstActionType.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            intCount = lstActionType.Items.IndexOf(lstActionType.Items.FindByValue(intListValue.ToString))
            If Not intCount = -1 Then
                lstActionType.SelectedIndex = intCount
            End If
        End If

        DataSet2.Dispose()
        DataSet2 = Nothing

        Return True
    End Function
    'fills action basedropdown, dependant on the value which the calling form passes
    Public Function Set_Custom1(ByVal intListValue As Integer) As Boolean
        ' Same bind-and-select pattern as the action type list, for the first custom action list.
        Dim intCount As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim DataSet2 As New DataSet

        strSQL = "Select ActionCustom1ID, ActionCustom1 From tbl_ActionCustom1 Order By ActionCustom1"
        DataSet2 = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstActionCustom1.DataSource = DataSet2.Tables(0).DefaultView
        lstActionCustom1.DataValueField = "ActionCustom1ID"
        lstActionCustom1.DataTextField = "ActionCustom1"
        lstActionCustom1.DataBind()
        lstActionCustom1.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            intCount = lstActionCustom1.Items.IndexOf(lstActionCustom1.Items.FindByValue(intListValue.ToString))
            If Not intCount = -1 Then
                lstActionCustom1.SelectedIndex = intCount
            End If
        End If

        DataSet2.Dispose()
        DataSet2 = Nothing

        Return True
    End Function
    'fills action basedropdown, dependant on the value which the calling form passes
    Public Function Set_Custom2(ByVal intListValue As Integer) As Boolean
        ' Second custom list, with the same placeholder and select-by-id rule.
        Dim intCount As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim DataSet2 As New DataSet

        strSQL = "Select ActionCustom2ID, ActionCustom2 From tbl_ActionCustom2 Order By ActionCustom2"
        DataSet2 = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstActionCustom2.DataSource = DataSet2.Tables(0).DefaultView
        lstActionCustom2.DataValueField = "ActionCustom2ID"
        lstActionCustom2.DataTextField = "ActionCustom2"
        lstActionCustom2.DataBind()
        lstActionCustom2.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            intCount = lstActionCustom2.Items.IndexOf(lstActionCustom2.Items.FindByValue(intListValue.ToString))
            If Not intCount = -1 Then
                lstActionCustom2.SelectedIndex = intCount
            End If
        End If

        DataSet2.Dispose()
        DataSet2 = Nothing

        Return True
    End Function
    'fills action basedropdown, dependant on the value which the calling form passes
    Public Function Set_Custom3(ByVal intListValue As Integer) As Boolean
        ' Third custom list, with the same placeholder and select-by-id rule.
        Dim intCount As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim DataSet2 As New DataSet

        strSQL = "Select ActionCustom3ID, ActionCustom3 From tbl_ActionCustom3 Order By ActionCustom3"
        DataSet2 = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstActionCustom3.DataSource = DataSet2.Tables(0).DefaultView
        lstActionCustom3.DataValueField = "ActionCustom3ID"
        lstActionCustom3.DataTextField = "ActionCustom3"
        lstActionCustom3.DataBind()
        lstActionCustom3.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            intCount = lstActionCustom3.Items.IndexOf(lstActionCustom3.Items.FindByValue(intListValue.ToString))
            If Not intCount = -1 Then
                lstActionCustom3.SelectedIndex = intCount
            End If
        End If

        DataSet2.Dispose()
        DataSet2 = Nothing

        Return True
    End Function
    'fills action basedropdown, dependant on the value which the calling form passes
    Public Function Set_DistributionGroup(ByVal intListValue As Integer) As Boolean
        ' Distribution groups use { Single Contact } as the value-0 entry, which Set_AuditLog
        ' treats as sending to the assignee alone.
        Dim intCount As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim DataSet2 As New DataSet

        strSQL = "Select DistributionGroupID, DistributionGroup From tbl_VCRMDistributionGroups Order By DistributionGroup"
        DataSet2 = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstDistributionGroup.DataSource = DataSet2.Tables(0).DefaultView
        lstDistributionGroup.DataValueField = "DistributionGroupID"
        lstDistributionGroup.DataTextField = "DistributionGroup"
        lstDistributionGroup.DataBind()
        lstDistributionGroup.Items.Insert(0, New ListItem("{ Single Contact }", "0"))

        If intListValue <> 0 Then
            intCount = lstDistributionGroup.Items.IndexOf(lstDistributionGroup.Items.FindByValue(intListValue.ToString))
            If Not intCount = -1 Then
                lstDistributionGroup.SelectedIndex = intCount
            End If
        End If

        DataSet2.Dispose()
        DataSet2 = Nothing

        Return True
    End Function
    'fills action basedropdown, dependant on the value which the calling form passes
    Public Function Set_Status(ByVal intListValue As Integer) As Boolean
        ' The query leaves out status 8 entirely. Status 9 is removed after binding unless it is
        ' the value being shown, so it appears only for a task or template that already holds it.
        Dim intCount As Integer = 0
        Dim intCount_delete As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim DataSet2 As New DataSet


        strSQL = "SELECT ActionStatusID, ActionStatus FROM tbl_ActionStatus WHERE ActionStatusID NOT IN (8) ORDER BY ActionStatus"
        DataSet2 = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstStatus.DataSource = DataSet2.Tables(0).DefaultView
        lstStatus.DataValueField = "ActionStatusID"
        lstStatus.DataTextField = "ActionStatus"
        lstStatus.DataBind()
        lstStatus.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            intCount = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))
            If Not intCount = -1 Then
                lstStatus.SelectedIndex = intCount
            End If
        End If

        If Not intListValue = 9 Then
            intCount_delete = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue("9"))
            If Not intCount_delete = -1 Then
                lstStatus.Items.RemoveAt(intCount_delete)
            End If
        End If

        DataSet2.Dispose()
        DataSet2 = Nothing

        Return True
    End Function
    'fills action basedropdown, dependant on the value which the calling form passes
    Public Function Set_PercentComplete(ByVal intListValue As Integer) As Boolean
        ' Builds 21 fixed entries: 0, 5, and so on up to 100. A value of 0, or one that is not
        ' among them such as 37, selects nothing and leaves the first entry, 0, selected.
        Dim intCount As Integer = 0
        Dim intCount_delete As Integer = 0

        For intCount_delete = 0 To 100 Step 5
            lstPercentComplete.Items.Add(New ListItem(intCount_delete.ToString, intCount_delete.ToString))
        Next

        If intListValue <> 0 Then
            intCount = lstPercentComplete.Items.IndexOf(lstPercentComplete.Items.FindByValue(intListValue.ToString))
            If Not intCount = -1 Then
                lstPercentComplete.SelectedIndex = intCount
            End If
        End If

        Return True
    End Function
    'fills action basedropdown, dependant on the value which the calling form passes
    Public Function Set_Risk(ByVal intListValue As Integer) As Boolean
        ' Risk list, with the same placeholder and select-by-id rule.
        Dim intCount As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim DataSet2 As New DataSet

        strSQL = "Select RiskID, Risk From tbl_ActionRisk Order By Risk"
        DataSet2 = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        lstRisk.DataSource = DataSet2.Tables(0).DefaultView
        lstRisk.DataValueField = "RiskID"
        lstRisk.DataTextField = "Risk"
        lstRisk.DataBind()
        lstRisk.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            intCount = lstRisk.Items.IndexOf(lstRisk.Items.FindByValue(intListValue.ToString))
            If Not intCount = -1 Then
                lstRisk.SelectedIndex = intCount
            End If
        End If
        DataSet2.Dispose()
        DataSet2 = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Page_Load calls this for new tasks after Set_Form. It then puts back the details text when
    ''' that text came from a forwarded action.
    ''' </summary>
    Public Function SetDefaultRichText() As Boolean
        txtDetails.Value = ""
        txtNotes.Value = ""
        txtResolution.Value = ""

        Return True
    End Function
    Public Function ActionLog_Buttons(ByVal intMode As Integer) As Boolean
        ' Any nonzero mode shows the update section; only 0 hides it.
        If intMode = 0 Then
            divUpdateTask.Visible = False
        Else
            divUpdateTask.Visible = True
        End If
        Return True
    End Function
    ''' <summary>
    ''' Response.Redirect with one argument ends the response, so callers do not continue past this
    ''' call.
    ''' </summary>
    Public Sub DenyUser()
        Response.Redirect("denied.aspx")
    End Sub
    ''' <summary>
    ''' Wraps the public _strDefaultTab field, which can also be read or written directly.
    ''' </summary>
    Public Overloads Property DefaultTab() As String
        Get
            Return _strDefaultTab
        End Get
        Set(ByVal Value As String)
            _strDefaultTab = Value
        End Set
    End Property
    ''' <summary>
    ''' Loads a task template into the form and its escalation row into hidden fields. A template
    ''' that cannot be loaded turns the local id into -99. That value is written to txtTemplateID
    ''' and used in the escalation query, and Set_TemplateDetails later maps it back to 0. The
    ''' record and task ids are zeroed, so the form carries no record or task.
    ''' </summary>
    Public Function Get_TemplateDetails(ByVal intTemplateID As Integer) As Boolean
        oActionTemplateDetails.TemplateID = intTemplateID
        If Not oActionTemplateDetails.GetActionTemplateDetails Then
            intTemplateID = -99
        End If

        txtRecordID.Value = "0"
        txtRecordTypeID.Value = "0"
        txtTaskID.Value = "0"

        lblLoggedBy.Text = ""

        txtTemplateName.Text = oActionTemplateDetails.TemplateName
        txtTitle.Text = oActionTemplateDetails.ActionTitle
        txtDetails.Value = oActionTemplateDetails.ActionDescription
        txtNotes.Value = oActionTemplateDetails.Notes
        txtResolution.Value = oActionTemplateDetails.Resolution
        txtCompanyID.Value = oActionTemplateDetails.AssignedToCompanyID.ToString
        txtContactID.Value = oActionTemplateDetails.AssignedToContactID.ToString
        txtCompanyIDGUID.Value = oActionTemplateDetails.AssignedToCompanyIDGUID
        txtContactIDGUID.Value = oActionTemplateDetails.AssignedToContactIDGUID
        txtCompanyName.Text = oActionTemplateDetails.AssignedToCompanyName
        txtJobTitle.Text = oActionTemplateDetails.AssignedToJobTitle
        txtFirstName.Text = oActionTemplateDetails.AssignedToFirstName
        txtLastName.Text = oActionTemplateDetails.AssignedToLastName
        txtEmail.Text = oActionTemplateDetails.AssignedToEmail
        txtPhone.Text = oActionTemplateDetails.AssignedToPhone
        txtDivision.Text = oActionTemplateDetails.AssignedToDivision
        txtDepartment.Text = oActionTemplateDetails.AssignedToDepartment
        txtLocation.Text = oActionTemplateDetails.AssignedToLocation
        txtComputer.Text = oActionTemplateDetails.AssignedToComputer
        txtUsername.Text = oActionTemplateDetails.AssignedToUsername
        cboxCustom1.Checked = oActionTemplateDetails.ActionCheck1

        If oActionTemplateDetails.DueDate = #12:00:00 AM# Then
            txtDueDate.Text = ""
        Else
            txtDueDate.Text = oDateFormat.DisplayFormat(oActionTemplateDetails.DueDate, True)
        End If

        ' The due date box is disabled for templates; it shows the template's date, and
        ' Set_TemplateDetails does not read it back.
        txtDueDate.Enabled = False

        ' Include-attachments is ticked only when send-notification is ticked too;
        ' Set_TemplateDetails applies the same rule when saving.
        cboxActionNotification.Checked = False
        cboxIncludeAttachments.Checked = False
        If oActionTemplateDetails.SendNotification Then
            cboxActionNotification.Checked = True
            If oActionTemplateDetails.IncludeAttachments Then
                cboxIncludeAttachments.Checked = True
            End If
        End If

        'add email validation for textboxes
        SetEmailValidation()


        'Fills dropdowns
        Set_ActionType(oActionTemplateDetails.ActionTypeID)
        Set_Custom1(oActionTemplateDetails.ActionCustom1ID)
        Set_Custom2(oActionTemplateDetails.ActionCustom2ID)
        Set_Custom3(oActionTemplateDetails.ActionCustom3ID)
        Set_PercentComplete(oActionTemplateDetails.PercentComplete)
        Set_Risk(oActionTemplateDetails.RiskID)
        Set_Status(oActionTemplateDetails.ActionStatusID)
        Set_DistributionGroup(oActionTemplateDetails.DistributionGroupID)

        ' Written after the lists are filled; a nonzero value here is what sends the next postback
        ' into the template save path.
        txtTemplateID.Value = intTemplateID.ToString
        txtTemplateID.DataBind()

        Dim strSQL As String = String.Empty
        Dim intTrigger1RelativeTo As Integer = 0
        Dim intTrigger2RelativeTo As Integer = 0
        Dim intTrigger3RelativeTo As Integer = 0
        Dim intTrigger4RelativeTo As Integer = 0
        Dim intTrigger5RelativeTo As Integer = 0
        Dim intTrigger1RelativeTime As Integer = 0
        Dim intTrigger2RelativeTime As Integer = 0
        Dim intTrigger3RelativeTime As Integer = 0
        Dim intTrigger4RelativeTime As Integer = 0
        Dim intTrigger5RelativeTime As Integer = 0
        Dim strRecipients1 As String = String.Empty
        Dim strRecipients2 As String = String.Empty
        Dim strRecipients3 As String = String.Empty
        Dim strRecipients4 As String = String.Empty
        Dim strRecipients5 As String = String.Empty
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim dbReader As SqlClient.SqlDataReader
        Dim blnReturn As Boolean = False

        'get the escalations details
        strSQL = "SELECT Trigger1RelativeTo, Trigger1RelativeTime, Recipients1, Trigger2RelativeTo, Trigger2RelativeTime, Recipients2, Trigger3RelativeTo, Trigger3RelativeTime, Recipients3, Trigger4RelativeTo, Trigger4RelativeTime, Recipients4, Trigger5RelativeTo, Trigger5RelativeTime, Recipients5 FROM tbl_ActionTemplatesEscalations WHERE TemplateID = " & intTemplateID.ToString
        dbReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)
        ' At most one escalation row is read. A missing row or null columns leave every offset at
        ' 0 and every recipient list empty.
        If dbReader.Read Then
            'get trigger to...
            If Not IsDBNull(dbReader.Item("Trigger1RelativeTo")) Then intTrigger1RelativeTo = CInt(dbReader.Item("Trigger1RelativeTo")) Else intTrigger1RelativeTo = 0
            'get trigger time...
            If Not IsDBNull(dbReader.Item("Trigger1RelativeTime")) Then intTrigger1RelativeTime = CInt(dbReader.Item("Trigger1RelativeTime")) Else intTrigger1RelativeTime = 0
            'get recipients...
            If Not IsDBNull(dbReader.Item("Recipients1")) Then strRecipients1 = CStr(dbReader.Item("Recipients1")) Else strRecipients1 = ""

            'get trigger to...
            If Not IsDBNull(dbReader.Item("Trigger2RelativeTo")) Then intTrigger2RelativeTo = CInt(dbReader.Item("Trigger2RelativeTo")) Else intTrigger2RelativeTo = 0
            'get trigger time...
            If Not IsDBNull(dbReader.Item("Trigger2RelativeTime")) Then intTrigger2RelativeTime = CInt(dbReader.Item("Trigger2RelativeTime")) Else intTrigger2RelativeTime = 0
            'get recipients...
            If Not IsDBNull(dbReader.Item("Recipients2")) Then strRecipients2 = CStr(dbReader.Item("Recipients2")) Else strRecipients2 = ""

            'get trigger to...
            If Not IsDBNull(dbReader.Item("Trigger3RelativeTo")) Then intTrigger3RelativeTo = CInt(dbReader.Item("Trigger3RelativeTo")) Else intTrigger3RelativeTo = 0
            'get trigger time...
            If Not IsDBNull(dbReader.Item("Trigger3RelativeTime")) Then intTrigger3RelativeTime = CInt(dbReader.Item("Trigger3RelativeTime")) Else intTrigger3RelativeTime = 0
            'get recipients...
            If Not IsDBNull(dbReader.Item("Recipients3")) Then strRecipients3 = CStr(dbReader.Item("Recipients3")) Else strRecipients3 = ""

            'get trigger to...
            If Not IsDBNull(dbReader.Item("Trigger4RelativeTo")) Then intTrigger4RelativeTo = CInt(dbReader.Item("Trigger4RelativeTo")) Else intTrigger4RelativeTo = 0
            'get trigger time...
            If Not IsDBNull(dbReader.Item("Trigger4RelativeTime")) Then intTrigger4RelativeTime = CInt(dbReader.Item("Trigger4RelativeTime")) Else intTrigger4RelativeTime = 0
            'get recipients...
            If Not IsDBNull(dbReader.Item("Recipients4")) Then strRecipients4 = CStr(dbReader.Item("Recipients4")) Else strRecipients4 = ""

            'get trigger to...
            If Not IsDBNull(dbReader.Item("Trigger5RelativeTo")) Then intTrigger5RelativeTo = CInt(dbReader.Item("Trigger5RelativeTo")) Else intTrigger5RelativeTo = 0
            'get trigger time...
            If Not IsDBNull(dbReader.Item("Trigger5RelativeTime")) Then intTrigger5RelativeTime = CInt(dbReader.Item("Trigger5RelativeTime")) Else intTrigger5RelativeTime = 0
            'get recipients...
            If Not IsDBNull(dbReader.Item("Recipients5")) Then strRecipients5 = CStr(dbReader.Item("Recipients5")) Else strRecipients5 = ""
        End If
        dbReader.Close()
        dbReader = Nothing
        oDatabase = Nothing
        ' The offsets are kept in hidden fields; Set_TemplateDetails reads them back and treats
        ' any non-numeric text as 0.
        hdnTrigger1RelTo.Value = intTrigger1RelativeTo.ToString
        hdnTrigger1RelTo.DataBind()
        hdnTrigger2RelTo.Value = intTrigger2RelativeTo.ToString
        hdnTrigger2RelTo.DataBind()
        hdnTrigger3RelTo.Value = intTrigger3RelativeTo.ToString
        hdnTrigger3RelTo.DataBind()
        hdnTrigger4RelTo.Value = intTrigger4RelativeTo.ToString
        hdnTrigger4RelTo.DataBind()
        hdnTrigger5RelTo.Value = intTrigger5RelativeTo.ToString
        hdnTrigger5RelTo.DataBind()

        hdnTrigger1RelTime.Value = intTrigger1RelativeTime.ToString
        hdnTrigger1RelTime.DataBind()
        hdnTrigger2RelTime.Value = intTrigger2RelativeTime.ToString
        hdnTrigger2RelTime.DataBind()
        hdnTrigger3RelTime.Value = intTrigger3RelativeTime.ToString
        hdnTrigger3RelTime.DataBind()
        hdnTrigger4RelTime.Value = intTrigger4RelativeTime.ToString
        hdnTrigger4RelTime.DataBind()
        hdnTrigger5RelTime.Value = intTrigger5RelativeTime.ToString
        hdnTrigger5RelTime.DataBind()

        txtRecipients1.Text = strRecipients1
        txtRecipients2.Text = strRecipients2
        txtRecipients3.Text = strRecipients3
        txtRecipients4.Text = strRecipients4
        txtRecipients5.Text = strRecipients5

        ' The trigger date boxes show fixed placeholder text and are disabled; a template keeps
        ' its triggers as the offsets above.
        txtTrigger1.Value = "Select Calendar"
        txtTrigger1.Disabled = True

        txtTrigger2.Value = "Select Calendar"
        txtTrigger2.Disabled = True

        txtTrigger3.Value = "Select Calendar"
        txtTrigger3.Disabled = True

        txtTrigger4.Value = "Select Calendar"
        txtTrigger4.Disabled = True

        txtTrigger5.Value = "Select Calendar"
        txtTrigger5.Disabled = True

        Return blnReturn
    End Function
    ''' <summary>
    ''' Saves the template from the controls and returns its id. An id of -99, the marker for a
    ''' template that failed to load, is sent as 0. The id returned by SetActionTemplateDetails then
    ''' keys the escalation row. That row is inserted if none exists and updated otherwise, with
    ''' offsets from the hidden fields and recipients from the text boxes.
    ''' </summary>
    Public Function Set_TemplateDetails(ByVal intTemplateID As Integer) As Integer
        If intTemplateID = -99 Then intTemplateID = 0

        oActionTemplateDetails.TemplateID = intTemplateID
        oActionTemplateDetails.TemplateName = txtTemplateName.Text

        oActionTemplateDetails.HDUserID = intHDUserID

        oActionTemplateDetails.ActionTitle = txtTitle.Text
        oActionTemplateDetails.ActionDescription = txtDetails.Value
        oActionTemplateDetails.Notes = txtNotes.Value
        oActionTemplateDetails.Resolution = txtResolution.Value

        oActionTemplateDetails.AssignedToCompanyName = txtCompanyName.Text
        oActionTemplateDetails.AssignedToJobTitle = txtJobTitle.Text

        ' Non-numeric company and contact ids are saved as 0 instead of failing in CInt.
        If IsNumeric(txtCompanyID.Value) Then
            oActionTemplateDetails.AssignedToCompanyID = CInt(txtCompanyID.Value)
        Else
            oActionTemplateDetails.AssignedToCompanyID = 0
        End If
        If IsNumeric(txtContactID.Value) Then
            oActionTemplateDetails.AssignedToContactID = CInt(txtContactID.Value)
        Else
            oActionTemplateDetails.AssignedToContactID = 0
        End If

        ' Each list's placeholder entry saves as value 0.
        oActionTemplateDetails.DistributionGroupID = lstDistributionGroup.SelectedItem.Value

        oActionTemplateDetails.AssignedToCompanyIDGUID = txtCompanyIDGUID.Value
        oActionTemplateDetails.AssignedToContactIDGUID = txtContactIDGUID.Value

        oActionTemplateDetails.AssignedToFirstName = txtFirstName.Text
        oActionTemplateDetails.AssignedToLastName = txtLastName.Text
        oActionTemplateDetails.AssignedToEmail = txtEmail.Text
        oActionTemplateDetails.AssignedToPhone = txtPhone.Text
        oActionTemplateDetails.AssignedToDivision = txtDivision.Text
        oActionTemplateDetails.AssignedToDepartment = txtDepartment.Text
        oActionTemplateDetails.AssignedToLocation = txtLocation.Text
        oActionTemplateDetails.AssignedToComputer = txtComputer.Text
        oActionTemplateDetails.AssignedToUsername = txtUsername.Text

        oActionTemplateDetails.ActionCustom1ID = lstActionCustom1.SelectedItem.Value
        oActionTemplateDetails.ActionCustom2ID = lstActionCustom2.SelectedItem.Value
        oActionTemplateDetails.ActionCustom3ID = lstActionCustom3.SelectedItem.Value

        oActionTemplateDetails.ActionStatusID = lstStatus.SelectedItem.Value
        oActionTemplateDetails.ActionTypeID = lstActionType.SelectedItem.Value
        oActionTemplateDetails.PercentComplete = lstPercentComplete.SelectedItem.Value
        oActionTemplateDetails.RiskID = lstRisk.SelectedItem.Value
        oActionTemplateDetails.ActionCheck1 = cboxCustom1.Checked

        oActionTemplateDetails.SendNotification = cboxActionNotification.Checked
        ' Include-attachments is stored as False whenever notification is off, whatever that box
        ' shows.
        If cboxActionNotification.Checked Then
            oActionTemplateDetails.IncludeAttachments = cboxIncludeAttachments.Checked
        Else
            oActionTemplateDetails.IncludeAttachments = False
        End If

        ' From here on intTemplateID holds the id the save returned, so the escalation row is
        ' keyed by that id.
        intTemplateID = oActionTemplateDetails.SetActionTemplateDetails()

        Dim intTrigger1RelativeTo As Integer = 0
        Dim intTrigger2RelativeTo As Integer = 0
        Dim intTrigger3RelativeTo As Integer = 0
        Dim intTrigger4RelativeTo As Integer = 0
        Dim intTrigger5RelativeTo As Integer = 0
        Dim intTrigger1RelativeTime As Integer = 0
        Dim intTrigger2RelativeTime As Integer = 0
        Dim intTrigger3RelativeTime As Integer = 0
        Dim intTrigger4RelativeTime As Integer = 0
        Dim intTrigger5RelativeTime As Integer = 0

        If IsNumeric(hdnTrigger1RelTo.Value) Then intTrigger1RelativeTo = CInt(hdnTrigger1RelTo.Value)
        If IsNumeric(hdnTrigger2RelTo.Value) Then intTrigger2RelativeTo = CInt(hdnTrigger2RelTo.Value)
        If IsNumeric(hdnTrigger3RelTo.Value) Then intTrigger3RelativeTo = CInt(hdnTrigger3RelTo.Value)
        If IsNumeric(hdnTrigger4RelTo.Value) Then intTrigger4RelativeTo = CInt(hdnTrigger4RelTo.Value)
        If IsNumeric(hdnTrigger5RelTo.Value) Then intTrigger5RelativeTo = CInt(hdnTrigger5RelTo.Value)

        If IsNumeric(hdnTrigger1RelTime.Value) Then intTrigger1RelativeTime = CInt(hdnTrigger1RelTime.Value)
        If IsNumeric(hdnTrigger2RelTime.Value) Then intTrigger2RelativeTime = CInt(hdnTrigger2RelTime.Value)
        If IsNumeric(hdnTrigger3RelTime.Value) Then intTrigger3RelativeTime = CInt(hdnTrigger3RelTime.Value)
        If IsNumeric(hdnTrigger4RelTime.Value) Then intTrigger4RelativeTime = CInt(hdnTrigger4RelTime.Value)
        If IsNumeric(hdnTrigger5RelTime.Value) Then intTrigger5RelativeTime = CInt(hdnTrigger5RelTime.Value)

        Dim strSQL As String = String.Empty
        Dim strFields As String = String.Empty
        Dim strQueryString As String = String.Empty

        Dim intRecExists As Integer = 0
        Dim blnRecNotExist As Boolean = False
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim dbReader As SqlClient.SqlDataReader
        Dim strDB As String = String.Empty

        ' Existence is checked by counting rows for the template. A count of 0 chooses INSERT; any
        ' other count chooses UPDATE, which rewrites every row with that id.
        strDB = "SELECT COUNT(TemplateID) AS NumRec FROM tbl_ActionTemplatesEscalations WHERE TemplateID = " & intTemplateID.ToString
        dbReader = oDatabase.ExecuteReader(CommandType.Text, strDB)
        intRecExists = 0

        If dbReader.Read Then
            intRecExists = CInt(dbReader.Item("NumRec"))
        End If
        If intRecExists = 0 Then blnRecNotExist = True
        dbReader.Close()
        dbReader = Nothing

        If blnRecNotExist Then
            'insert a new task escalation entry
            strFields = "(TemplateID, Trigger1RelativeTo, Trigger1RelativeTime, Recipients1, Trigger2RelativeTo, Trigger2RelativeTime, Recipients2, Trigger3RelativeTo, Trigger3RelativeTime, Recipients3, Trigger4RelativeTo, Trigger4RelativeTime, Recipients4, Trigger5RelativeTo, Trigger5RelativeTime, Recipients5)"
            ' The numbers are written into the SQL text, while the five recipient strings go in as
            ' NVarChar parameters, in both the INSERT and the UPDATE.
            strQueryString = "(" & intTemplateID.ToString & ", " & intTrigger1RelativeTo.ToString & ", " & intTrigger1RelativeTime.ToString & ", @Recipients1, " & intTrigger2RelativeTo.ToString & ", " & intTrigger2RelativeTime.ToString & ", @Recipients2, " & intTrigger3RelativeTo.ToString & ", " & intTrigger3RelativeTime.ToString & ", @Recipients3, " & intTrigger4RelativeTo.ToString & ", " & intTrigger4RelativeTime.ToString & ", @Recipients4, " & intTrigger5RelativeTo.ToString & ", " & intTrigger5RelativeTime.ToString & ", @Recipients5 )"
            strSQL = "INSERT INTO tbl_ActionTemplatesEscalations " & strFields & " VALUES " & strQueryString
        Else
            'update task notify details
            strSQL = "UPDATE tbl_ActionTemplatesEscalations Set Trigger1RelativeTo = " & intTrigger1RelativeTo.ToString & ", Trigger1RelativeTime = " & intTrigger1RelativeTime.ToString & ", Recipients1 = @Recipients1, Trigger2RelativeTo = " & intTrigger2RelativeTo.ToString & ", Trigger2RelativeTime = " & intTrigger2RelativeTime.ToString & ", Recipients2 = @Recipients2, Trigger3RelativeTo = " & intTrigger3RelativeTo.ToString & ", Trigger3RelativeTime = " & intTrigger3RelativeTime.ToString & ", Recipients3 = @Recipients3, Trigger4RelativeTo = " & intTrigger4RelativeTo.ToString & ", Trigger4RelativeTime = " & intTrigger4RelativeTime.ToString & ", Recipients4 = @Recipients4, Trigger5RelativeTo = " & intTrigger5RelativeTo.ToString & ", Trigger5RelativeTime = " & intTrigger5RelativeTime.ToString & ", Recipients5 = @Recipients5 WHERE TemplateID = " & intTemplateID.ToString
        End If
        Dim cmdToExecute As DbCommand = oDatabase.GetSqlStringCommand(strSQL)
        oDatabase.AddInParameter(cmdToExecute, "Recipients1", SqlDbType.NVarChar, txtRecipients1.Text)
        oDatabase.AddInParameter(cmdToExecute, "Recipients2", SqlDbType.NVarChar, txtRecipients2.Text)
        oDatabase.AddInParameter(cmdToExecute, "Recipients3", SqlDbType.NVarChar, txtRecipients3.Text)
        oDatabase.AddInParameter(cmdToExecute, "Recipients4", SqlDbType.NVarChar, txtRecipients4.Text)
        oDatabase.AddInParameter(cmdToExecute, "Recipients5", SqlDbType.NVarChar, txtRecipients5.Text)
        oDatabase.ExecuteNonQuery(cmdToExecute)
        cmdToExecute.Dispose()
        cmdToExecute = Nothing
        oDatabase = Nothing

        Return intTemplateID
    End Function
    ''' <summary>
    ''' Delegates to the shared billing module with the page's global settings; Set_Form calls it
    ''' for display.
    ''' </summary>
    Public Function Display_BillingDetails(objTaskDetails As TaskDetails) As Boolean
        Return vCallActionBillingModule.Display_BillingDetails(objTaskDetails, oGlobalSettings)
    End Function
    ''' <summary>
    ''' Delegates billing saves to the same module; Page_Load calls it after the task and
    ''' escalations are saved.
    ''' </summary>
    Public Function Update_BillingDetails(objTaskDetails As TaskDetails, intSiteID As Integer) As Boolean
        Return vCallActionBillingModule.Update_BillingDetails(objTaskDetails, oGlobalSettings, intSiteID)
    End Function
    ''' <summary>
    ''' Flags one tbl_ActionAudit row, matched by action count, for sending and stamps it with this
    ''' site's replication bit, 2 raised to the site id. Returns True when at least one row changed.
    ''' A database error is caught and gives False, but the bit is computed before the Try, so a
    ''' site id above 30 still throws.
    ''' </summary>
    Public Function MarkForResend(ByVal intActionCount As Integer, ByVal intSiteID As Integer) As Boolean
        Dim blnReturn As Boolean = False
        Dim strSQL As String = String.Empty
        Dim intSysReplication As Integer = 0

        intSysReplication = CInt(2 ^ intSiteID)
        strSQL = "UPDATE tbl_ActionAudit SET SendMail = 1, SysReplication = " & intSysReplication.ToString & " WHERE ActionCount = " & intActionCount.ToString
        Try
            If New SqlDatabase(strConnect).ExecuteNonQuery(CommandType.Text, strSQL) > 0 Then blnReturn = True
        Catch ex As Exception
        End Try
        Return blnReturn
    End Function
End Class
