Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library


''' <summary>
''' A new page instance is created for every request, so values set during the first render reach
''' the save only through hidden fields and view state, never through these fields.
''' </summary>
Public Class update_action_rich
    Inherits System.Web.UI.Page

#Region "Local variables"
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read once when the page instance is built. DateFormatTools, TaskDetails, TaskActionDetails,
    ''' SystemTools, the parent action-detail objects and CommitTaskToParentAttachments use it,
    ''' while the other detail objects are given oGlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    ''' <summary>
    ''' Copied from the global settings at the start of every Page_Load. The region drives mail
    ''' template parsing, and the site ID is written with each audit record and attachment copy.
    ''' </summary>
    Dim intRegionID As Integer = 0
    Dim intSiteID As Integer = 0
    ''' <summary>
    ''' Filled only on postback, from the HD_GEOLOCATION session value, and stored with every audit
    ''' record Update_Click writes. It stays empty when the session holds none.
    ''' </summary>
    Dim strGeoLocation As String = String.Empty
#End Region

#Region "Class Utility Objects"
    ''' <summary>
    ''' Helper objects shared by Page_Load and Update_Click. Each needs its ConnectionString set,
    ''' which Page_Load does before any of them is used.
    ''' </summary>
    Public oRequestorDetails As New RequestorDetails()
    Public oQueueDetails As New QueueDetails()
    ''' <summary>
    ''' Created in Page_Load after the security check. It formats the performed-on date for display,
    ''' and Update_Click uses it to convert the edited text back.
    ''' </summary>
    Public oDateFormat As DateFormatTools
    Public oUtils1 As New utils1
    Public oMailUtil As New MailUtil
    Public oCallDetails As New CallDetails
    Public oProblemDetails As New ProblemDetails
    Public oChangeRequestDetails As New ChangeRequestDetails
    Public oTaskDetails As New TaskDetails
    ''' <summary>
    ''' Set from the authenticated user's details once RunCheck succeeds.
    ''' </summary>
    Public AuthToken As String = String.Empty


#End Region

    ''' <summary>
    ''' Decides whether Set_UpdateTypes offers "Send Fax", so it must be set before that call.
    ''' </summary>
    Dim blnEnableFax As Boolean = False


    ''' <summary>
    ''' Replaced by the user returned from the security check. Update_Click reads its Signature when
    ''' the second signature option is chosen.
    ''' </summary>
    Private oUserDetails As New UserDetails
    Private oSecurityCheck As New SecurityCheck

    ''' <summary>
    ''' Source of the connection string, display labels, subject tag prefixes and suffixes, and the
    ''' defaults for update type, signature and contact module.
    ''' </summary>
    Public oGlobalSettings As New GlobalSettings


#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs before Load and only calls the empty designer initializer.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Handles both the first render and the save. Shared setup (connection strings, security
    ''' check, defaults, custom script) happens on every request. After that, the first request
    ''' validates the task or task list, builds the title, subject and any quoted email, and fills
    ''' the controls, while a postback hands each task to Update_Click.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim i As Integer = 0
        ' Holds an update-type list value. It starts from the configured default, and replying or
        ' forwarding switches it to 4 so that Set_UpdateTypes preselects the "Send Email" entry.
        Dim j As Integer = 1                'Default Update Type (Comments)
        Dim intDefaultSignature As Integer = 0
        Dim strObject As String = String.Empty
        Dim strCounter As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strMailContent As String = String.Empty
        Dim intTaskID As Integer = 0
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intDisplayMode As Integer = 0
        Dim intUpdateContactModule As Integer = 0
        Dim blnValidAccess As Boolean = False
        Dim strUpdateGUID As String = String.Empty

        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID

        ' Every helper must have a connection string before its first call; oSecurityCheck needs
        ' it for RunCheck just below.
        oCallDetails.ConnectionString = oGlobalSettings.ConnectionString
        oProblemDetails.ConnectionString = oGlobalSettings.ConnectionString
        oChangeRequestDetails.ConnectionString = oGlobalSettings.ConnectionString
        oQueueDetails.ConnectionString = oGlobalSettings.ConnectionString
        oRequestorDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        oMailUtil.ConnectionString = oGlobalSettings.ConnectionString

        ' The single-argument Response.Redirect ends the response, so nothing after it runs for a
        ' user who fails the check.
        If Not (oSecurityCheck.RunCheck) Then
            Response.Redirect("denied.aspx")
        Else
            oUserDetails = oSecurityCheck.UserDetails
            AuthToken = oUserDetails.AuthenticationToken
        End If


        oDateFormat = New DateFormatTools(strConnect)

        j = oGlobalSettings.DefaultUpdateType
        ' Only 1 to 4 survive, so a configured default of 7 becomes 1 (Comments). Values 2 and 3
        ' pass this clamp but match no list entry, so Set_UpdateTypes leaves the first entry
        ' selected.
        If j < 1 Or j > 4 Then j = 1
        'Set the default
        intDefaultSignature = oGlobalSettings.DefaultSignature
        ' Copied into hdnContactModule on the first render for the client-side contact lookup.
        intUpdateContactModule = oGlobalSettings.UpdateContactModule

        blnEnableFax = False

        If oGlobalSettings.EnableFax Then
            blnEnableFax = True
        End If

        ' Must be set before the first GetTaskDetails call in the task lookup below.
        oTaskDetails.ConnectionString = strConnect

        ' The script tag is added on every request, postbacks included. Page.Header is Nothing
        ' unless the page's head element runs at the server.
        If oGlobalSettings.EnableCustomScripts Then
            Dim CustomScriptsLit As New LiteralControl
            CustomScriptsLit.Text = "<script type=""text/javascript"" src=""scripts/custom_update_action.js""></script>"
            Me.Page.Header.Controls.Add(CustomScriptsLit)
        End If

        ' The first request prepares the form; postbacks take the Else branch and save.
        If Not (Page.IsPostBack) Then

            ' A missing or non-numeric dmode becomes 0. Only modes 0 and 2 run the task lookup,
            ' access check and prefill below; any other mode leaves the task and record IDs at 0.
            If IsNumeric(Request.QueryString("dmode")) Then
                intDisplayMode = CInt(Request.QueryString("dmode"))
            Else
                intDisplayMode = 0
            End If
            txtDisplayMode.Value = intDisplayMode.ToString

            ' Wires the client functions initialise and cmdUpdateScreen to the body's load and
            ' resize events.
            pgBody.Attributes.Add("onload", "initialise();")
            pgBody.Attributes.Add("onresize", "cmdUpdateScreen();")


            ' An empty role string is passed to the menu control.
            Dim roleslist As String = ""

            ' The menu is added only on the first request. Dynamically added controls are not
            ' recreated on postback unless added again, so it is absent from the save response.
            Dim selectedMenu As UserControl = LoadControl("~/Controls/versaMenu/VersaMenuControl.ascx")
            CType(selectedMenu, AlreRen.versaMenuDN2.versaMenuControl).xmlsrc = "menus\update_action_rich_Menu.xml"
            CType(selectedMenu, AlreRen.versaMenuDN2.versaMenuControl).role = roleslist
            selectedMenu.ID = "VM1"
            selectedMenu.Visible = True
            plc1.Controls.Add(selectedMenu)

            ' One GUID is made per rendered form. Uploaded attachments are grouped under it, and
            ' the forward mode copies earlier attachments into it. It comes back through the
            ' updateguid hidden field so Update_Click can commit them.
            strUpdateGUID = oUtils1.GUIDGen()

            If intDisplayMode = 0 Or intDisplayMode = 2 Then
                'Setup a couple of default text items
                blnValidAccess = False

                'Check Bulk Task List Mode
                If Request.QueryString("bulkids") <> "" Then

                    ' In bulk mode each comma-separated entry is treated as a task ID, and entries
                    ' that are not numeric are skipped. A CheckTask result of 0 for any numeric
                    ' entry denies the request and ends the loop.
                    Dim strTaskArray() As String = Split(Request.QueryString("bulkids"), ",")
                    Dim tmpCounter As Integer = UBound(strTaskArray)
                    i = 0
                    While i <= tmpCounter
                        If IsNumeric(strTaskArray(i)) Then
                            intTaskID = CInt(strTaskArray(i))

                            ' Checks direct task access before anything is loaded for that task.
                            If oSecurityCheck.CheckTask(intTaskID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                                blnValidAccess = False
                                Exit While
                            End If

                            oTaskDetails.TaskID = intTaskID
                            If oTaskDetails.GetTaskDetails Then
                                ' A task counts as linked when it has either a record ID or a
                                ' record type.
                                If oTaskDetails.RecordID <> 0 Or oTaskDetails.RecordTypeID <> 0 Then
                                    intRecordID = oTaskDetails.RecordID
                                    intRecordTypeID = oTaskDetails.RecordTypeID

                                    ' Record types 1, 4 and 8 are checked with CheckCall,
                                    ' CheckProblem and CheckChangeRequest. Access to the parent
                                    ' record is enough; otherwise access falls back to the task
                                    ' itself. Where a check returns a number, comparing it with
                                    ' Nothing is a comparison with 0. Any other record type leaves
                                    ' the flag as it was.
                                    Select Case intRecordTypeID
                                        Case 1
                                            If oSecurityCheck.CheckCall(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing Then
                                                blnValidAccess = False
                                                If Not (oSecurityCheck.CheckTask(oTaskDetails.TaskID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing) Then
                                                    blnValidAccess = True
                                                Else
                                                    blnValidAccess = False
                                                End If
                                            Else
                                                blnValidAccess = True
                                            End If

                                        Case 4
                                            If oSecurityCheck.CheckProblem(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing Then
                                                blnValidAccess = False
                                                If Not (oSecurityCheck.CheckTask(oTaskDetails.TaskID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing) Then
                                                    blnValidAccess = True
                                                Else
                                                    blnValidAccess = False
                                                End If
                                            Else
                                                blnValidAccess = True
                                            End If

                                        Case 8
                                            If oSecurityCheck.CheckChangeRequest(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing Then
                                                blnValidAccess = False
                                                If Not (oSecurityCheck.CheckTask(oTaskDetails.TaskID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing) Then
                                                    blnValidAccess = True
                                                Else
                                                    blnValidAccess = False
                                                End If
                                            Else
                                                blnValidAccess = True
                                            End If

                                    End Select

                                    ' Overwritten near the end of the first render by the address
                                    ' of the task then held in oTaskDetails, which in bulk mode is
                                    ' the first listed task after the reload below.
                                    If blnValidAccess Then
                                        txtAssignedTo.Text = oTaskDetails.AssignedToEmail
                                    End If
                                Else
                                    ' An unlinked task has no parent record to check, and its
                                    ' CheckTask call above has already passed.
                                    intRecordID = 0
                                    intRecordTypeID = 0
                                    blnValidAccess = True
                                End If
                            End If

                        End If
                        'End loop code here
                        i += 1
                    End While

                    ' After the loop the first listed task is loaded again, so the subject and
                    ' assigned-to address come from it. CInt throws if that first entry is not
                    ' numeric.
                    If blnValidAccess Then
                        ' Carried to the postback, where Update_Click runs once for each ID in
                        ' this list.
                        hdnBulkTaskIDs.Value = Request.QueryString("bulkids")

                        intTaskID = CInt(strTaskArray(0))
                        If oSecurityCheck.CheckTask(intTaskID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                            blnValidAccess = False
                        Else
                            oTaskDetails.TaskID = intTaskID
                            If oTaskDetails.GetTaskDetails Then
                                blnValidAccess = True
                            End If
                        End If
                    End If

                    ' Uses the record ID and type left by the last task the loop loaded; an
                    ' unlinked task resets them to 0. For bulkids "12,15" on record type 1 with
                    ' record 300, the title is "Bulk Task Update [ " + SysLabel2 + " 300 - Task
                    ' Number(s) 12,15 ]".
                    Select Case intRecordTypeID
                        Case 1
                            ' The raw query value is HTML-encoded because it ends up in
                            ' LiteralTitle.
                            strObject = "Bulk Task Update [ " + oGlobalSettings.SysLabels("SysLabel2") + " " + intRecordID.ToString + " - Task Number(s) " + HttpUtility.HtmlEncode(Request.QueryString("bulkids").ToString) + " ]"
                        Case 4
                            strObject = "Bulk Task Update [ " + oGlobalSettings.SysLabels("SysLabel34") + " " + intRecordID.ToString + " - Task Number(s) " + HttpUtility.HtmlEncode(Request.QueryString("bulkids").ToString) + " ]"
                        Case 8
                            strObject = "Bulk Task Update [ " + oGlobalSettings.SysLabels("SysLabel42") + " " + intRecordID.ToString + " - Task Number(s) " + HttpUtility.HtmlEncode(Request.QueryString("bulkids").ToString) + " ]"
                        Case Else
                            strObject = "Task Update [ Task Number(s) " + HttpUtility.HtmlEncode(Request.QueryString("bulkids").ToString) + " ]"
                    End Select

                Else

                    'Next check Task ID.
                    If IsNumeric(Request.QueryString("taskid")) Then
                        ' When taskid is missing or not numeric, this block is skipped and
                        ' blnValidAccess stays False, so the request ends at denied.aspx. The same
                        ' happens when GetTaskDetails fails.
                        intTaskID = CInt(Request.QueryString("taskid"))

                        oTaskDetails.TaskID = intTaskID

                        If oTaskDetails.GetTaskDetails Then

                            'Check the record ID to make sure it is valid
                            If oTaskDetails.RecordID <> 0 Or oTaskDetails.RecordTypeID <> 0 Then
                                intRecordID = oTaskDetails.RecordID
                                intRecordTypeID = oTaskDetails.RecordTypeID

                                ' Applies the same rule as bulk mode: parent record access first,
                                ' then task access.
                                Select Case intRecordTypeID
                                    Case 1
                                        If oSecurityCheck.CheckCall(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing Then
                                            blnValidAccess = False
                                            If Not (oSecurityCheck.CheckTask(oTaskDetails.TaskID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing) Then
                                                blnValidAccess = True
                                            Else
                                                blnValidAccess = False
                                            End If
                                        Else
                                            blnValidAccess = True
                                        End If

                                    Case 4
                                        If oSecurityCheck.CheckProblem(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing Then
                                            blnValidAccess = False
                                            If Not (oSecurityCheck.CheckTask(oTaskDetails.TaskID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing) Then
                                                blnValidAccess = True
                                            Else
                                                blnValidAccess = False
                                            End If
                                        Else
                                            blnValidAccess = True
                                        End If

                                    Case 8
                                        If oSecurityCheck.CheckChangeRequest(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing Then
                                            blnValidAccess = False
                                            If Not (oSecurityCheck.CheckTask(oTaskDetails.TaskID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing) Then
                                                blnValidAccess = True
                                            Else
                                                blnValidAccess = False
                                            End If
                                        Else
                                            blnValidAccess = True
                                        End If
                                End Select

                            Else

                                ' No parent record exists. The IDs are reset to 0, so the title
                                ' omits the record and Set_UpdateTypes does not offer "Update
                                ' Parent".
                                intRecordID = 0
                                intRecordTypeID = 0
                                blnValidAccess = True

                            End If


                        End If

                    End If

                End If

                ' Server.Transfer stops this page and renders denied.aspx under the current URL.
                If Not (blnValidAccess) Then
                    Server.Transfer("denied.aspx")
                End If


                ' Default subject, replaced below when an earlier action is quoted.
                If oTaskDetails.ActionTitle <> "" Then
                    strSubject = "RE: " + oTaskDetails.ActionTitle
                End If

                ' An empty title means single-task mode, since the bulk branch always sets one.
                ' For record type 4, record 57 and task 9, the title reads "Task Update [ " +
                ' SysLabel34 + " 57 - Task Number 9 ]".
                If strObject = "" Then
                    Select Case intRecordTypeID
                        Case 1
                            strObject = "Task Update [ " + oGlobalSettings.SysLabels("SysLabel2") + " " + intRecordID.ToString + " - Task Number " + intTaskID.ToString + " ]"
                        Case 4
                            strObject = "Task Update [ " + oGlobalSettings.SysLabels("SysLabel34") + " " + intRecordID.ToString + " - Task Number " + intTaskID.ToString + " ]"
                        Case 8
                            strObject = "Task Update [ " + oGlobalSettings.SysLabels("SysLabel42") + " " + intRecordID.ToString + " - Task Number " + intTaskID.ToString + " ]"
                        Case Else
                            strObject = "Task Update [ Task Number " + intTaskID.ToString + " ]"
                    End Select
                End If

                ' Fixed captions for the performed-on date and the duration lists.
                lblPerformedOn.Text = "Performed On"
                lblHour.Text = "HH"
                lblMin.Text = "MM"
                lblSec.Text = "SS"
                lblLogTime.Text = "Log Time"

                'attach Contact module type
                hdnContactModule.Value = intUpdateContactModule.ToString

                ' Shown read-only; Update_Click uses it as the recipient for update type 11.
                txtAssignedTo.Text = oTaskDetails.AssignedToEmail
                txtAssignedTo.Enabled = False

                'Pick Up any existing items
                'Check for required Mail
                strMailContent = ""
                ' reqmode selects how a quoted email is reused: 8 replies to the sender, 13
                ' replies to the sender and the original recipients, and 15 forwards with the
                ' original attachments. Any other value quotes the mail as an "RE:" reply and
                ' fills no recipients.
                Dim intReqMode As Integer = 0

                If IsNumeric(Request.QueryString("reqmode")) Then
                    intReqMode = CInt(Request.QueryString("reqmode"))
                End If
                ' reqactioncount names an earlier action to quote. It is used only when that
                ' action belongs to the same record and record type as the task, so unlinked tasks
                ' (type 0) get no prefill.
                If IsNumeric(Request.QueryString("reqactioncount")) Then

                    'Pickup the requested existing mail


                    Dim oActionDetails As New TaskActionDetails
                    oActionDetails.ConnectionString = strConnect

                    Dim actioncount As Integer = 0
                    actioncount = CInt(Request.QueryString("reqactioncount"))

                    Select Case intRecordTypeID

                        Case 1
                            ' When Get_ActionDetails cannot load the action, nothing is prefilled
                            ' and the defaults above stand.
                            If oActionDetails.Get_ActionDetails(actioncount) Then
                                If intRecordID = oActionDetails.RecordID And intRecordTypeID = oActionDetails.RecordTypeID Then
                                    strMailContent = oActionDetails.Message
                                    ' CheckSubject takes the property ByRef, and Visual Basic
                                    ' copies the cleaned value back into Subject after the call.
                                    ' Then "RE:" and "FW:" are removed anywhere in the text,
                                    ' ignoring case, and the result is trimmed, so "RE: fw:
                                    ' Printer down" becomes "Printer down".
                                    CheckSubject(oActionDetails.Subject, 1, intRecordID, oActionDetails.TaskID)
                                    oActionDetails.Subject = Replace(oActionDetails.Subject, "RE:", "", 1, -1, 1)
                                    oActionDetails.Subject = Replace(oActionDetails.Subject, "FW:", "", 1, -1, 1)

                                    ' Guards Trim against a Nothing subject.
                                    If Not IsNothing(oActionDetails.Subject) Then
                                        oActionDetails.Subject = oActionDetails.Subject.Trim()
                                    End If


                                    ' Reply: switches the update to Send Email and addresses it to
                                    ' the original sender.
                                    If intReqMode = 8 Then
                                        j = 4
                                        txtTo.Text = oActionDetails.MailFrom
                                    End If

                                    ' Reply all: the sender goes first in To, followed by the
                                    ' original To list after RemoveQueueAddressesFromRecipients,
                                    ' and the filtered Cc list replaces Cc. When the filtered To
                                    ' list is empty, only the sender remains.
                                    If intReqMode = 13 Then
                                        Dim tmpMailTo As String = String.Empty
                                        Dim tmpMailCC As String = String.Empty

                                        tmpMailTo = oActionDetails.MailTo
                                        tmpMailCC = oActionDetails.MailCc

                                        j = 4
                                        txtTo.Text = oActionDetails.MailFrom

                                        Dim oSystemTools As New SystemTools
                                        oSystemTools.ConnectionString = strConnect
                                        tmpMailTo = oSystemTools.RemoveQueueAddressesFromRecipients(tmpMailTo)
                                        tmpMailCC = oSystemTools.RemoveQueueAddressesFromRecipients(tmpMailCC)

                                        ' The two parts are joined with "; " only when both have
                                        ' text.
                                        If tmpMailTo <> "" Then
                                            If txtTo.Text <> "" Then
                                                txtTo.Text = txtTo.Text & "; " & tmpMailTo
                                            Else
                                                txtTo.Text = tmpMailTo
                                            End If
                                        End If

                                        txtCc.Text = tmpMailCC

                                    End If

                                    ' Forward: attachments from the quoted action are copied under
                                    ' this form's update GUID, so they are committed with the new
                                    ' action on save. To is left empty.
                                    If intReqMode = 15 Then
                                        'Forward an Email
                                        Dim oSystemTools As New SystemTools
                                        oSystemTools.ConnectionString = strConnect

                                        oSystemTools.CopyFowardAttachments(intSiteID, intTaskID, 2, strUpdateGUID, actioncount)

                                        j = 4
                                    End If

                                    ' A blank subject becomes "No Subject". After the tag and
                                    ' prefix cleanup, a single prefix is added back.
                                    If oActionDetails.Subject = "" Then
                                        strSubject = "No Subject"
                                    Else
                                        strSubject = oActionDetails.Subject
                                    End If

                                    CheckSubject(strSubject, 1, intRecordID, oActionDetails.TaskID)
                                    strSubject = Replace(strSubject, "RE:", "", 1, -1, 1)
                                    strSubject = Replace(strSubject, "FW:", "", 1, -1, 1)

                                    If Not IsNothing(strSubject) Then
                                        strSubject = strSubject.Trim()
                                    End If

                                    ' Adds "FW: " for a forward and "RE: " otherwise, so "Printer
                                    ' down" quoted with reqmode 13 yields "RE: Printer down".
                                    If intReqMode = 15 Then
                                        strSubject = "FW: " + strSubject
                                    Else
                                        strSubject = "RE: " + strSubject
                                    End If

                                    ' Builds the quoted header. When the original has a To list,
                                    ' it shows From, Sent and To; otherwise it shows Requestor
                                    ' (only if a sender exists) and Date. Addresses and subject
                                    ' are HTML-encoded, and the date shows the weekday name, day
                                    ' without leading zero, full month name, four-digit year and
                                    ' 24-hour time. The original message is then appended as HTML.
                                    ' Trim requires MailTo, MailFrom and MailCc to be non-null.
                                    strMailContent = "<p><font face=""Verdana"" size=""2""><br /><br /><hr />"
                                    If oActionDetails.MailTo.Trim() <> "" Then
                                        strMailContent = strMailContent + "<b>From:</b> " & HttpUtility.HtmlEncode(oActionDetails.MailFrom) + "<br /><b>Sent:</b> " + oActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") + "<br /><b>To:</b> " + HttpUtility.HtmlEncode(oActionDetails.MailTo) + "<br />"
                                    Else
                                        If oActionDetails.MailFrom.Trim() <> "" Then
                                            strMailContent = strMailContent + "<b>Requestor:</b> " + HttpUtility.HtmlEncode(oActionDetails.MailFrom) + "<br />"
                                        End If
                                        strMailContent = strMailContent + "<b>Date:</b> " + oActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") + "<br />"
                                    End If
                                    ' The Cc line appears only when the original had Cc
                                    ' recipients.
                                    If oActionDetails.MailCc.Trim() <> "" Then
                                        strMailContent = strMailContent + "<b>Cc:</b> " + HttpUtility.HtmlEncode(oActionDetails.MailCc) + "<br />"
                                    End If
                                    strMailContent = strMailContent + "<b>Subject:</b> " + HttpUtility.HtmlEncode(oActionDetails.Subject) + "<br /><br /></font></p>"
                                    strMailContent = strMailContent + oActionDetails.Message
                                End If

                            End If
                            oActionDetails = Nothing
                        ' Same steps as record type 1, with CheckSubject building problem tags.
                        Case 4
                            If oActionDetails.Get_ActionDetails(actioncount) Then
                                If intRecordID = oActionDetails.RecordID And intRecordTypeID = oActionDetails.RecordTypeID Then
                                    strMailContent = oActionDetails.Message
                                    CheckSubject(oActionDetails.Subject, 4, intRecordID, oActionDetails.TaskID)
                                    oActionDetails.Subject = Replace(oActionDetails.Subject, "RE:", "", 1, -1, 1)
                                    oActionDetails.Subject = Replace(oActionDetails.Subject, "FW:", "", 1, -1, 1)

                                    If Not IsNothing(oActionDetails.Subject) Then
                                        oActionDetails.Subject = oActionDetails.Subject.Trim()
                                    End If


                                    If intReqMode = 8 Then
                                        j = 4
                                        txtTo.Text = oActionDetails.MailFrom
                                    End If

                                    If intReqMode = 13 Then
                                        Dim tmpMailTo As String = String.Empty
                                        Dim tmpMailCC As String = String.Empty

                                        tmpMailTo = oActionDetails.MailTo
                                        tmpMailCC = oActionDetails.MailCc

                                        j = 4
                                        txtTo.Text = oActionDetails.MailFrom

                                        Dim oSystemTools As New SystemTools
                                        oSystemTools.ConnectionString = strConnect
                                        tmpMailTo = oSystemTools.RemoveQueueAddressesFromRecipients(tmpMailTo)
                                        tmpMailCC = oSystemTools.RemoveQueueAddressesFromRecipients(tmpMailCC)

                                        If tmpMailTo <> "" Then
                                            If txtTo.Text <> "" Then
                                                txtTo.Text = txtTo.Text & "; " & tmpMailTo
                                            Else
                                                txtTo.Text = tmpMailTo
                                            End If
                                        End If

                                        txtCc.Text = tmpMailCC

                                    End If

                                    If intReqMode = 15 Then
                                        'Forward an Email
                                        Dim oSystemTools As New SystemTools
                                        oSystemTools.ConnectionString = strConnect

                                        oSystemTools.CopyFowardAttachments(intSiteID, intTaskID, 2, strUpdateGUID, actioncount)

                                        j = 4
                                    End If

                                    If oActionDetails.Subject = "" Then
                                        strSubject = "No Subject"
                                    Else
                                        strSubject = oActionDetails.Subject
                                    End If

                                    CheckSubject(strSubject, 4, intRecordID, oActionDetails.TaskID)
                                    strSubject = Replace(strSubject, "RE:", "", 1, -1, 1)
                                    strSubject = Replace(strSubject, "FW:", "", 1, -1, 1)

                                    If Not IsNothing(strSubject) Then
                                        strSubject = strSubject.Trim()
                                    End If

                                    If intReqMode = 15 Then
                                        strSubject = "FW: " + strSubject
                                    Else
                                        strSubject = "RE: " + strSubject
                                    End If

                                    strMailContent = "<p><font face=""Verdana"" size=""2""><br /><br /><hr />"
                                    If oActionDetails.MailTo.Trim() <> "" Then
                                        strMailContent = strMailContent + "<b>From:</b> " & HttpUtility.HtmlEncode(oActionDetails.MailFrom) + "<br /><b>Sent:</b> " + oActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") + "<br /><b>To:</b> " + HttpUtility.HtmlEncode(oActionDetails.MailTo) + "<br />"
                                    Else
                                        If oActionDetails.MailFrom.Trim() <> "" Then
                                            strMailContent = strMailContent + "<b>Requestor:</b> " + HttpUtility.HtmlEncode(oActionDetails.MailFrom) + "<br />"
                                        End If
                                        strMailContent = strMailContent + "<b>Date:</b> " + oActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") + "<br />"
                                    End If
                                    If oActionDetails.MailCc.Trim() <> "" Then
                                        strMailContent = strMailContent + "<b>Cc:</b> " + HttpUtility.HtmlEncode(oActionDetails.MailCc) + "<br />"
                                    End If
                                    strMailContent = strMailContent + "<b>Subject:</b> " + HttpUtility.HtmlEncode(oActionDetails.Subject) + "<br /><br /></font></p>"
                                    strMailContent = strMailContent + oActionDetails.Message
                                End If
                            End If
                            oActionDetails = Nothing
                        ' Same steps again, with CheckSubject building change request tags.
                        Case 8
                            If oActionDetails.Get_ActionDetails(actioncount) Then
                                If intRecordID = oActionDetails.RecordID And intRecordTypeID = oActionDetails.RecordTypeID Then
                                    strMailContent = oActionDetails.Message
                                    CheckSubject(oActionDetails.Subject, 8, intRecordID, oActionDetails.TaskID)
                                    oActionDetails.Subject = Replace(oActionDetails.Subject, "RE:", "", 1, -1, 1)
                                    oActionDetails.Subject = Replace(oActionDetails.Subject, "FW:", "", 1, -1, 1)

                                    If Not IsNothing(oActionDetails.Subject) Then
                                        oActionDetails.Subject = oActionDetails.Subject.Trim()
                                    End If


                                    If intReqMode = 8 Then
                                        j = 4
                                        txtTo.Text = oActionDetails.MailFrom
                                    End If

                                    If intReqMode = 13 Then
                                        Dim tmpMailTo As String = String.Empty
                                        Dim tmpMailCC As String = String.Empty

                                        tmpMailTo = oActionDetails.MailTo
                                        tmpMailCC = oActionDetails.MailCc

                                        j = 4
                                        txtTo.Text = oActionDetails.MailFrom

                                        Dim oSystemTools As New SystemTools
                                        oSystemTools.ConnectionString = strConnect
                                        tmpMailTo = oSystemTools.RemoveQueueAddressesFromRecipients(tmpMailTo)
                                        tmpMailCC = oSystemTools.RemoveQueueAddressesFromRecipients(tmpMailCC)

                                        If tmpMailTo <> "" Then
                                            If txtTo.Text <> "" Then
                                                txtTo.Text = txtTo.Text & "; " & tmpMailTo
                                            Else
                                                txtTo.Text = tmpMailTo
                                            End If
                                        End If

                                        txtCc.Text = tmpMailCC

                                    End If

                                    If intReqMode = 15 Then
                                        'Forward an Email
                                        Dim oSystemTools As New SystemTools
                                        oSystemTools.ConnectionString = strConnect

                                        oSystemTools.CopyFowardAttachments(intSiteID, intTaskID, 2, strUpdateGUID, actioncount)

                                        j = 4
                                    End If

                                    If oActionDetails.Subject = "" Then
                                        strSubject = "No Subject"
                                    Else
                                        strSubject = oActionDetails.Subject
                                    End If

                                    CheckSubject(strSubject, 8, intRecordID, oActionDetails.TaskID)
                                    strSubject = Replace(strSubject, "RE:", "", 1, -1, 1)
                                    strSubject = Replace(strSubject, "FW:", "", 1, -1, 1)

                                    If Not IsNothing(strSubject) Then
                                        strSubject = strSubject.Trim()
                                    End If

                                    If intReqMode = 15 Then
                                        strSubject = "FW: " + strSubject
                                    Else
                                        strSubject = "RE: " + strSubject
                                    End If

                                    strMailContent = "<p><font face=""Verdana"" size=""2""><br /><br /><hr />"
                                    If oActionDetails.MailTo.Trim() <> "" Then
                                        strMailContent = strMailContent + "<b>From:</b> " & HttpUtility.HtmlEncode(oActionDetails.MailFrom) + "<br /><b>Sent:</b> " + oActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") + "<br /><b>To:</b> " + HttpUtility.HtmlEncode(oActionDetails.MailTo) + "<br />"
                                    Else
                                        If oActionDetails.MailFrom.Trim() <> "" Then
                                            strMailContent = strMailContent & "<b>Requestor:</b> " & HttpUtility.HtmlEncode(oActionDetails.MailFrom) & "<br />"
                                        End If
                                        strMailContent = strMailContent + "<b>Date:</b> " + oActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") + "<br />"
                                    End If
                                    If oActionDetails.MailCc.Trim() <> "" Then
                                        strMailContent = strMailContent & "<b>Cc:</b> " & HttpUtility.HtmlEncode(oActionDetails.MailCc) & "<br />"
                                    End If
                                    strMailContent = strMailContent + "<b>Subject:</b> " + HttpUtility.HtmlEncode(oActionDetails.Subject) + "<br /><br /></font></p>"
                                    strMailContent = strMailContent & oActionDetails.Message
                                End If
                            End If
                    End Select
                    oActionDetails = Nothing

                End If

            End If

            ' Current server time in display format; Update_Click converts the edited text back
            ' with CorrectFormat.
            txtPerformedOn.Text = oDateFormat.DisplayFormat(Now, True)
            i = 0
            ' Hours run 0 to 12, and minutes and seconds 0 to 59. Each item shows two digits
            ' ("05") but carries the plain number ("5") as its value. The longest pickable
            ' duration is 12:59:59, which Update_Click turns into 46799 seconds.
            While i <= 12
                strCounter = i.ToString("00")
                lstHours.Items.Add(New ListItem(strCounter, i.ToString))
                i += 1
            End While
            lstHours.DataBind()

            i = 0
            While i <= 59
                strCounter = i.ToString("00")
                lstMins.Items.Add(New ListItem(strCounter, i.ToString))
                i += 1
            End While
            lstMins.DataBind()

            i = 0
            While i <= 59
                strCounter = i.ToString("00")
                lstSec.Items.Add(New ListItem(strCounter, i.ToString))
                i += 1
            End While
            lstSec.DataBind()

            ' Must run after blnEnableFax is set and after any reply mode has changed j. The
            ' record IDs decide whether "Update Parent" is offered.
            Set_UpdateTypes(j, intRecordID, intRecordTypeID)

            'attach Task id to button object for retrieval
            hdnTaskID.Value = intTaskID.ToString
            ' Update_Click does not read these two fields back; it reloads the record ID and type
            ' from the task.
            hdnRecordID.Value = intRecordID.ToString
            hdnRecordTypeID.Value = intRecordTypeID.ToString

            'create and attach update GUID to Page
            updateguid.Value = strUpdateGUID

            ' The title built above, already HTML-encoded where it contains query text.
            LiteralTitle.Text = strObject
            LiteralTitle.DataBind()

            ' Caption for the first signature option, built from SysLabel8.
            rbSig1.Text = "Apply " + oGlobalSettings.SysLabels("SysLabel8") + " Signature"
            ' Session keys are not case-sensitive, so HD_User here and HD_USER elsewhere read the
            ' same entry.
            HDUserID.Text = CType(Session("HD_User"), UserDetails).UserID.ToString
            HDUserID.DataBind()
            ' Values 0, 1 and 2 select the first, second and third signature option; any other
            ' value falls back to the first.
            Select Case intDefaultSignature
                Case 0
                    rbSig1.Checked = True
                Case 1
                    rbSig2.Checked = True
                Case 2
                    rbSig3.Checked = True
                Case Else
                    rbSig1.Checked = True
            End Select

            txtSubject.Text = strSubject
            txtSubject.DataBind()
            ' Binds every data-binding expression on the page, after all the values above have
            ' been set.
            Page.DataBind()

            ' Each address box calls the client contact lookup on key down, passing its own ID.
            txtTo.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtTo');")
            txtCc.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtCc');")
            txtBcc.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtBcc');")

            ' The text is trimmed first, then one trailing semicolon is removed, so "x; y; "
            ' becomes "x; y". Cc and Bcc get the same treatment below.
            If txtTo.Text.Length > 0 Then
                txtTo.Text = txtTo.Text.Trim
                If txtTo.Text.LastIndexOf(";") = txtTo.Text.Length - 1 Then txtTo.Text = Mid(txtTo.Text, 1, txtTo.Text.Length - 1)
            End If

            If txtCc.Text.Length > 0 Then
                txtCc.Text = txtCc.Text.Trim
                If txtCc.Text.LastIndexOf(";") = txtCc.Text.Length - 1 Then txtCc.Text = Mid(txtCc.Text, 1, txtCc.Text.Length - 1)
            End If

            If txtBcc.Text.Length > 0 Then
                txtBcc.Text = txtBcc.Text.Trim
                If txtBcc.Text.LastIndexOf(";") = txtBcc.Text.Length - 1 Then txtBcc.Text = Mid(txtBcc.Text, 1, txtBcc.Text.Length - 1)
            End If

            ' The quoted mail, empty unless an earlier action was quoted, goes into the hidden
            ' field that holds the body; Update_Click reads the same field back.
            txtHTMLDocument.Value = strMailContent
            txtHTMLDocument.DataBind()

        Else
            'Replies from the user controls (attachments).

            If Not IsNothing(Session("HD_GEOLOCATION")) Then
                ' Postback path: the save starts here.
                strGeoLocation = CStr(Session("HD_GEOLOCATION"))
            End If

            ' For a bulk save, hdnTaskID is set to each ID in turn before Update_Click runs.
            ' actionindex is passed ByRef: the first call commits the uploaded attachments for the
            ' first task and returns its new action count. Every later task first receives a copy
            ' of that action's attachments under the same GUID, which Update_Click then commits
            ' with that task's ID. For "12,15", task 12 saves first and task 15 receives copies of
            ' task 12's attachments.
            If hdnBulkTaskIDs.Value <> "" Then
                Dim actionindex As Integer = 0

                Dim strTaskArray() As String = Split(hdnBulkTaskIDs.Value, ",")
                Dim tmpCounter As Integer = UBound(strTaskArray)
                i = 0
                While i <= tmpCounter
                    hdnTaskID.Value = strTaskArray(i)

                    If actionindex > 0 Then
                        Dim oSystemTools As New SystemTools
                        oSystemTools.ConnectionString = strConnect

                        oSystemTools.CopyFowardAttachments(intSiteID, CInt(hdnTaskID.Value), 2, updateguid.Value, actionindex)
                    End If

                    Update_Click(actionindex)

                    i += 1
                End While
                ' Cleared so the list is not processed again on a later postback.
                hdnBulkTaskIDs.Value = ""
            Else
                ' Starting at 0 makes Update_Click commit the uploaded attachments as belonging to
                ' this task.
                Dim intAttActionCount As Integer = 0
                Update_Click(intAttActionCount)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Adds update types in a fixed order, using as values the codes Update_Click switches on.
    ''' "Update Parent" appears only for a task linked to a record, and "Send Fax" only when fax is
    ''' enabled. intListValue is preselected when it is non-zero and present; with fax disabled, a
    ''' value of 5 matches no item, FindByValue returns Nothing, IndexOf gives -1 and the first
    ''' entry stays selected. Always returns True.
    ''' </summary>
    Function Set_UpdateTypes(ByVal intListValue As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer) As Boolean
        Dim intIndex As Integer = 0

        lstUpdateType.Items.Add(New ListItem("Comments", "1"))
        lstUpdateType.Items.Add(New ListItem("Confidential Comments", "7"))
        lstUpdateType.Items.Add(New ListItem("Meeting", "9"))
        lstUpdateType.Items.Add(New ListItem("Send Email", "4"))
        If intRecordID > 0 And intRecordTypeID > 0 Then
            lstUpdateType.Items.Add(New ListItem("Update Parent", "10"))
        End If
        lstUpdateType.Items.Add(New ListItem("Response to Owner", "11"))
        If blnEnableFax Then
            lstUpdateType.Items.Add(New ListItem("Send Fax", "5"))
        End If
        lstUpdateType.Items.Add(New ListItem("Telephone Call", "8"))

        lstUpdateType.DataBind()


        If Not intListValue = 0 Then
            intIndex = lstUpdateType.Items.IndexOf(lstUpdateType.Items.FindByValue(intListValue.ToString))
            If Not intIndex = -1 Then lstUpdateType.SelectedIndex = intIndex
        End If

        Return True

    End Function


    ''' <summary>
    ''' Saves one update for the task in hdnTaskID. intAttActionCount works as both input and
    ''' output. A value of 0 means the uploaded attachments belong to this task: they are committed
    ''' with -1 and the new action count is written back. A non-zero value means they were copied
    ''' for this task, so they are committed with its task ID.
    ''' </summary>
    Sub Update_Click(Optional ByRef intAttActionCount As Integer = 0)

#Region "Declarations"
        Dim blnValidAccess As Boolean = False

        Dim intTaskID As Integer = 0
        Dim intRecordID As Integer = 0
        Dim intRequestorID As Integer = 0
        Dim strComments As String = String.Empty
        Dim intQueueID As Integer = 0
        Dim intUpdateActionCode As Integer = 0
        Dim intUpdateType As Integer = 0
        Dim strMailTo As String = String.Empty
        Dim strMailCc As String = String.Empty
        Dim strMailBCc As String = String.Empty
        Dim intResolutionTime As Integer = 0
        Dim strSubject As String = String.Empty
        Dim strPerformedOn As String = String.Empty
        Dim strPerformedOnHr As String = String.Empty
        Dim strPerformedOnMin As String = String.Empty
        Dim strPerformedOnSec As String = String.Empty
        Dim strMailHTML As String = String.Empty

        Dim intRecordTypeID As Integer = 0
        Dim blnStartReq As Boolean = False

        Dim strUpdateGUID As String = String.Empty
        Dim intActionCount As Integer = 0

        Dim oActionDetails As New TaskActionDetails
        ' Writes the task audit record and commits the attachments below.
        oActionDetails.ConnectionString = strConnect

#End Region

        Dim intstripLFCR As Integer = 0
        ' Set to 1 when UpdateBodyCRTOBR is on; carriage returns in the body are then turned into
        ' line breaks further down.
        intstripLFCR = If(oGlobalSettings.UpdateBodyCRTOBR, 1, 0)
        If Not (intstripLFCR = 1) Then
            intstripLFCR = 0
        End If

        ' The task ID comes from the posted hidden field, so access is checked again on the
        ' reloaded task. CInt throws if the field is not numeric.
        intTaskID = CInt(hdnTaskID.Value)
        blnValidAccess = False

        oTaskDetails.TaskID = intTaskID
        If oTaskDetails.GetTaskDetails Then
            intRecordID = oTaskDetails.RecordID
            intRecordTypeID = oTaskDetails.RecordTypeID

            ' Applies the same rule as the first render: parent record access first, then task
            ' access. An unlinked task (type 0 with record 0) is accepted. Any other type, or a
            ' task that GetTaskDetails cannot load, leaves the flag False.
            Select Case intRecordTypeID
                Case 1
                    If oSecurityCheck.CheckCall(oTaskDetails.RecordID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing Then
                        blnValidAccess = False
                        If Not (oSecurityCheck.CheckTask(oTaskDetails.TaskID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing) Then
                            blnValidAccess = True
                        Else
                            blnValidAccess = False
                        End If
                    Else
                        blnValidAccess = True
                    End If

                Case 4
                    If oSecurityCheck.CheckProblem(oTaskDetails.RecordID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing Then
                        blnValidAccess = False
                        If Not (oSecurityCheck.CheckTask(oTaskDetails.TaskID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing) Then
                            blnValidAccess = True
                        Else
                            blnValidAccess = False
                        End If
                    Else
                        blnValidAccess = True
                    End If

                Case 8
                    If oSecurityCheck.CheckChangeRequest(oTaskDetails.RecordID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing Then
                        blnValidAccess = False
                        If Not (oSecurityCheck.CheckTask(oTaskDetails.TaskID, CType(Session("HD_USER"), UserDetails).UserID) = Nothing) Then
                            blnValidAccess = True
                        Else
                            blnValidAccess = False
                        End If
                    Else
                        blnValidAccess = True
                    End If
                Case 0
                    If intRecordID = 0 Then
                        blnValidAccess = True
                    End If
            End Select
        End If

        If Not (blnValidAccess) Then
            ' Ends the response for a denied user.
            Response.Redirect("denied.aspx")
        End If


        strUpdateGUID = updateguid.Value

        ' The update type chosen by the user picks the recipients, the action code and whether a
        ' signature applies.
        intUpdateType = CInt(lstUpdateType.Value)

        ' Only Send Email and Send Fax take the To box, Response to Owner takes the assigned-to
        ' address, and every other type has no To. Cc and Bcc are always taken from their boxes.
        Select Case intUpdateType
            Case 4, 5
                strMailTo = txtTo.Text
            Case 11
                strMailTo = txtAssignedTo.Text
            Case Else
                strMailTo = ""
        End Select

        strMailCc = txtCc.Text
        strMailBCc = txtBcc.Text

        ' Appends the record tag and the task tag to the typed subject; CheckSubject is the
        ' inverse. For record type 1, record 300 and task 12, the result is the subject, a space,
        ' CallTagPrefix + "300" + CallTagSuffix, a space, then TaskTagPrefix + "12" +
        ' TaskTagSuffix. Only record types 1, 4 and 8 build a subject here.
        Select Case intRecordTypeID
            Case 1
                strSubject = txtSubject.Text + " " + oGlobalSettings.CallTagPrefix + intRecordID.ToString + oGlobalSettings.CallTagSuffix + " " + oGlobalSettings.TaskTagPrefix + intTaskID.ToString + oGlobalSettings.TaskTagSuffix
            Case 4
                strSubject = txtSubject.Text + " " + oGlobalSettings.ProblemTagPrefix + intRecordID.ToString + oGlobalSettings.ProblemTagSuffix + " " + oGlobalSettings.TaskTagPrefix + intTaskID.ToString + oGlobalSettings.TaskTagSuffix
            Case 8
                strSubject = txtSubject.Text + " " + oGlobalSettings.ChangeRequestTagPrefix + intRecordID.ToString + oGlobalSettings.ChangeRequestTagSuffix + " " + oGlobalSettings.TaskTagPrefix + intTaskID.ToString + oGlobalSettings.TaskTagSuffix
        End Select

        ' A date that cannot be converted back falls back to the current server time. Either way
        ' it is written as yyyy/MM/dd HH:mm:ss.
        strPerformedOn = oDateFormat.CorrectFormat(Trim(txtPerformedOn.Text), True)
        If IsDate(strPerformedOn) Then
            strPerformedOn = Format(CDate(strPerformedOn), "yyyy/MM/dd HH:mm:ss")
        Else
            strPerformedOn = Format(Now, "yyyy/MM/dd HH:mm:ss")
        End If
        strPerformedOnHr = lstHours.SelectedItem.Value
        strPerformedOnMin = lstMins.SelectedItem.Value
        strPerformedOnSec = lstSec.SelectedItem.Value

        ' Converts the duration to seconds: 1 hour, 30 minutes and 15 seconds give 3600 + 1800 +
        ' 15 = 5415.
        intResolutionTime = (3600 * CInt(Int(strPerformedOnHr)) + 60 * CInt(Int(strPerformedOnMin)) + CInt(Int(strPerformedOnSec)))

        strMailHTML = txtHTMLDocument.Value
        ' Only carriage returns become <br>; line feeds stay, so a CR LF pair becomes "<br>"
        ' followed by a line feed.
        If intstripLFCR = 1 Then
            strMailHTML = Replace(strMailHTML, vbCr, "<br>")
        End If

        ' The parent record supplies the queue whose signature the first option inserts. For other
        ' record types the queue ID stays 0.
        Select Case intRecordTypeID
            Case 1
                oCallDetails.CallID = intRecordID
                oCallDetails.GetCallDetails()
                intQueueID = oCallDetails.QueueID
            Case 4
                oProblemDetails.ProblemID = intRecordID
                oProblemDetails.GetProblemDetails()
                intQueueID = oProblemDetails.QueueID
            Case 8
                oChangeRequestDetails.ChangeRequestID = intRecordID
                oChangeRequestDetails.GetChangeRequestDetails()
                intQueueID = oChangeRequestDetails.QueueID
        End Select

        oQueueDetails.QueueID = intQueueID
        oQueueDetails.GetQueueDetails()

        ' Maps the update type to the audit action code and comment. blnStartReq marks the two
        ' email types, 4 and 11, that get a signature. A type not listed leaves the action code at
        ' 0 and the comment empty.
        Select Case intUpdateType
            Case 1
                intUpdateActionCode = 84
                strComments = "Comments added to Task"
                blnStartReq = False
            Case 4
                intUpdateActionCode = 86
                strComments = "Email Sent"
                blnStartReq = True
            Case 5
                intUpdateActionCode = 87
                strComments = "Fax Sent"
                blnStartReq = False
            Case 7
                intUpdateActionCode = 85
                strComments = "Confidential Comments added to Task"
                blnStartReq = False
            Case 8
                intUpdateActionCode = 88
                strComments = "Telephone Call recorded against Task"
                blnStartReq = False
            Case 9
                intUpdateActionCode = 90
                strComments = "Meeting recorded against Task"
                blnStartReq = False
            Case 10
                intUpdateActionCode = 262
                strComments = "Task Update to Parent"
                blnStartReq = False
            Case 11
                intUpdateActionCode = 266
                strComments = "Task Response To Owner - Email Sent"
                blnStartReq = True
        End Select

        ' The first option puts the queue signature and the second the user's own signature at a
        ' [SIGNATURE] placeholder, matched without regard to case, or appends it through
        ' AppendToHTML when the body has none. The third option only removes the placeholder.
        ' InStr returns a position, and any non-zero position counts as True.
        If blnStartReq = True Then
            If rbSig1.Checked Then
                If InStr(strMailHTML, "[SIGNATURE]") Then
                    strMailHTML = Replace(strMailHTML, "[SIGNATURE]", oQueueDetails.QueueSignature, 1, -1, 1)
                Else
                    strMailHTML = oMailUtil.AppendToHTML(strMailHTML, oQueueDetails.QueueSignature)
                End If
            End If
            If rbSig2.Checked Then
                If InStr(strMailHTML, "[SIGNATURE]") Then
                    strMailHTML = Replace(strMailHTML, "[SIGNATURE]", oUserDetails.Signature, 1, -1, 1)
                Else
                    strMailHTML = oMailUtil.AppendToHTML(strMailHTML, oUserDetails.Signature)
                End If
            End If
            If rbSig3.Checked Then
                If InStr(strMailHTML, "[SIGNATURE]") Then
                    strMailHTML = Replace(strMailHTML, "[SIGNATURE]", "", 1, -1, 1)
                End If
            End If
        Else
            ' Non-email updates never carry a signature, so any placeholder is dropped.
            If InStr(strMailHTML, "[SIGNATURE]") Then
                strMailHTML = Replace(strMailHTML, "[SIGNATURE]", "", 1, -1, 1)
            End If
        End If

        ' Record-level template tokens are expanded first, and only when the record's details
        ' load; task-level tokens are then expanded in both subject and body.
        Select Case intRecordTypeID
            Case 1
                If oMailUtil.GetCallDetails(intRecordID) Then
                    strSubject = oMailUtil.ParseMailText(strSubject, intRegionID, True)
                    strMailHTML = oMailUtil.ParseMailText(strMailHTML, intRegionID, True)
                End If
            Case 4
                If oMailUtil.GetProblemDetails(intRecordID) Then
                    strSubject = oMailUtil.ParseProblemMailText(strSubject, intRegionID, True)
                    strMailHTML = oMailUtil.ParseProblemMailText(strMailHTML, intRegionID, True)
                End If
            Case 8
                If oMailUtil.GetChangeRequestDetails(intRecordID) Then
                    strSubject = oMailUtil.ParseChangeRequestMailText(strSubject, intRegionID, True)
                    strMailHTML = oMailUtil.ParseChangeRequestMailText(strMailHTML, intRegionID, True)
                End If
        End Select

        strSubject = oMailUtil.ParseActionMailText(oTaskDetails, strSubject, intRegionID, 0, True)
        strMailHTML = oMailUtil.ParseActionMailText(oTaskDetails, strMailHTML, intRegionID, 0, True)

#Region "Insert Action Audit Record"

        ' The audit record is written in the name of the signed-in user.
        intRequestorID = CType(Session("HD_User"), UserDetails).UserID

        ' Update_AuditLog returns the new action count, which keys the attachment commit, the
        ' review mark and the copy to the parent record.
        intActionCount = oActionDetails.Update_AuditLog(intTaskID, intRecordID, intRecordTypeID, intSiteID, intUpdateActionCode, intRequestorID, strComments, "", strMailTo, strMailCc, strMailBCc, strSubject, strMailHTML, strPerformedOn, intResolutionTime, 0, 1, 1, strGeoLocation)

        'Commit the uploaded attachments
        If intAttActionCount = 0 Then
            'Insert attachments for the parent task
            oActionDetails.CommitAttachments(strUpdateGUID, intActionCount, -1)
            'return parent task actioncount
            intAttActionCount = intActionCount
        Else
            'Insert attachments for a forked task
            oActionDetails.CommitAttachments(strUpdateGUID, intActionCount, intTaskID)
        End If

        ' Flags the new task action for review when the box is ticked.
        If cboxForReview.Checked Then
            Dim oSystemTools As New SystemTools
            oSystemTools.ConnectionString = strConnect
            oSystemTools.MarkForReview(intActionCount, 2, 1, True)
        End If


        'Copy to linked record
        If intUpdateActionCode = 262 Then

            ' The task's action count is kept here because intActionCount is about to hold the
            ' parent record's new action count, and the attachment copy needs both.
            Dim intTaskActionCount As Integer = intActionCount
            Select Case intRecordTypeID
                Case 1
                    Dim oTmpCallActionDetails As New ActionDetails
                    oTmpCallActionDetails.ConnectionString = strConnect
                    ' Writes the same subject, body, recipients and duration to the parent
                    ' record's audit log, with action code 263 here, 264 for type 4 and 265 for
                    ' type 8.
                    intActionCount = oTmpCallActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, 263, intRequestorID, strComments, "", strMailTo, strMailCc, strMailBCc, strSubject, strMailHTML, strPerformedOn, intResolutionTime, 0, 1, 1, strGeoLocation)
                    ' Copies the attachments of the task action to this new parent action.
                    CommitTaskToParentAttachments(intRecordID, 1, intActionCount, strUpdateGUID, intTaskActionCount)

                Case 4
                    Dim oTmpProblemActionDetails As New ProblemActionDetails
                    oTmpProblemActionDetails.ConnectionString = strConnect
                    intActionCount = oTmpProblemActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, 264, intRequestorID, strComments, "", strMailTo, strMailCc, strMailBCc, strSubject, strMailHTML, strPerformedOn, intResolutionTime, 0, 1, 1, strGeoLocation)
                    CommitTaskToParentAttachments(intRecordID, 4, intActionCount, strUpdateGUID, intTaskActionCount)

                Case 8
                    Dim oTmpChangeRequestActionDetails As New ChangeRequestActionDetails
                    oTmpChangeRequestActionDetails.ConnectionString = strConnect
                    intActionCount = oTmpChangeRequestActionDetails.Update_AuditLog(intRecordID, 0, intSiteID, 265, intRequestorID, strComments, "", strMailTo, strMailCc, strMailBCc, strSubject, strMailHTML, strPerformedOn, intResolutionTime, 0, 1, 1, strGeoLocation)
                    CommitTaskToParentAttachments(intRecordID, 8, intActionCount, strUpdateGUID, intTaskActionCount)


            End Select
        End If

#End Region

        oActionDetails = Nothing

    End Sub

    ''' <summary>
    ''' Copies every attachment row stored with the given update GUID and task action count into the
    ''' attachment table for the parent record type. Each copy gets the parent record ID and parent
    ''' action count and keeps the sequence number, file data, GUID, site and replication values.
    ''' Update_Click calls it only with record types 1, 4 and 8, after CommitAttachments has run for
    ''' the task action.
    ''' </summary>
    Sub CommitTaskToParentAttachments(ByVal RecordID As Integer, ByVal RecordTypeID As Integer, ByVal RecordActionAcount As Integer, ByVal UpdateGUID As String, ByVal TaskActionCount As Integer)
        Dim SQLstmt As String = String.Empty

        Select Case RecordTypeID
            Case 1
                SQLstmt = "INSERT INTO tbl_CallAuditAttach (CallID, ActionCount, SeqNum, Filename, FileSize, FileObject, UpdateGUID, SiteID, SysReplication) " & _
                                "SELECT " & RecordID.ToString & ", " & RecordActionAcount.ToString & ", SeqNum, Filename, FileSize, FileObject, UpdateGUID, SiteID, SysReplication FROM tbl_ActionAuditAttach " & _
                                "WHERE UpdateGUID = @UpdateGUID AND ActionCount = " & TaskActionCount.ToString
            Case 4
                SQLstmt = "INSERT INTO tbl_ProblemAuditAttach (ProblemID, ActionCount, SeqNum, Filename, FileSize, FileObject, UpdateGUID, SiteID, SysReplication) " & _
                                "SELECT " & RecordID.ToString & ", " & RecordActionAcount.ToString & ", SeqNum, Filename, FileSize, FileObject, UpdateGUID, SiteID, SysReplication FROM tbl_ActionAuditAttach " & _
                                "WHERE UpdateGUID = @UpdateGUID AND ActionCount = " & TaskActionCount.ToString
            Case 8
                SQLstmt = "INSERT INTO tbl_ChangeRequestAuditAttach (ChangeRequestID, ActionCount, SeqNum, Filename, FileSize, FileObject, UpdateGUID, SiteID, SysReplication) " & _
                                "SELECT " & RecordID.ToString & ", " & RecordActionAcount.ToString & ", SeqNum, Filename, FileSize, FileObject, UpdateGUID, SiteID, SysReplication FROM tbl_ActionAuditAttach " & _
                                "WHERE UpdateGUID = @UpdateGUID AND ActionCount = " & TaskActionCount.ToString
        End Select

        Dim db As Database = New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = db.GetSqlStringCommand(SQLstmt)
        ' The GUID is sent as a parameter, and a Nothing GUID becomes an empty string.
        db.AddInParameter(dbCommand, "@UpdateGUID", DbType.String, If(UpdateGUID, String.Empty))
        db.ExecuteNonQuery(dbCommand)
    End Sub

    ''' <summary>
    ''' Removes the record tag and task tag that Update_Click appends, editing Subject in place and
    ''' matching without regard to case. The record tag is built from the prefix and suffix for
    ''' types 1, 4 and 8. For any other type it stays empty, and Replace with an empty search string
    ''' leaves the subject unchanged.
    ''' </summary>
    Sub CheckSubject(ByRef Subject As String, ByVal RecordTypeID As Integer, ByVal RecordID As Integer, ByVal TaskID As Integer)
        Dim strRecordTag As String = String.Empty
        Dim strTaskTag As String = String.Empty

        If RecordTypeID = 1 Then
            strRecordTag = oGlobalSettings.CallTagPrefix + RecordID.ToString + oGlobalSettings.CallTagSuffix
        End If

        If RecordTypeID = 4 Then
            strRecordTag = oGlobalSettings.ProblemTagPrefix + RecordID.ToString + oGlobalSettings.ProblemTagSuffix
        End If

        If RecordTypeID = 8 Then
            strRecordTag = oGlobalSettings.ChangeRequestTagPrefix + RecordID.ToString + oGlobalSettings.ChangeRequestTagSuffix
        End If

        Subject = Replace(Subject, strRecordTag, "", 1, -1, 1)

        strTaskTag = oGlobalSettings.TaskTagPrefix + TaskID.ToString + oGlobalSettings.TaskTagSuffix
        Subject = Replace(Subject, strTaskTag, "", 1, -1, 1)

        ' The extended check also removes tags whose spaces were dropped: the first loop removes
        ' spaces from the left one at a time, the later loop from the right. With a prefix of
        ' "[Ref " and a suffix of " ]", tag "[Ref 300 ]" also strips "[Ref300 ]" and "[Ref300]" in
        ' the left pass, and "[Ref 300]" and "[Ref300]" in the right pass.
        If oGlobalSettings.ExtendedSubjectTagCheck Then
            Do While InStr(strRecordTag, " ", CompareMethod.Text)
                strRecordTag = Replace(strRecordTag, " ", "", 1, 1, 1)
                Subject = Replace(Subject, strRecordTag, "", 1, -1, 1)
            Loop

            ' The tag is rebuilt because the first loop removed all its spaces.
            If RecordTypeID = 1 Then
                strRecordTag = oGlobalSettings.CallTagPrefix + RecordID.ToString + oGlobalSettings.CallTagSuffix
            End If

            If RecordTypeID = 4 Then
                strRecordTag = oGlobalSettings.ProblemTagPrefix + RecordID.ToString + oGlobalSettings.ProblemTagSuffix
            End If

            If RecordTypeID = 8 Then
                strRecordTag = oGlobalSettings.ChangeRequestTagPrefix + RecordID.ToString + oGlobalSettings.ChangeRequestTagSuffix
            End If

            ' Reversing first makes Replace with a count of 1 drop the last space instead of the
            ' first; each loop stops once the tag has no spaces.
            Do While InStr(strRecordTag, " ", CompareMethod.Text)
                ReverseString(strRecordTag)
                strRecordTag = Replace(strRecordTag, " ", "", 1, 1, 1)
                ReverseString(strRecordTag)
                Subject = Replace(Subject, strRecordTag, "", 1, -1, 1)
            Loop

            ' The same left-then-right passes are applied to the task tag.
            Do While InStr(strTaskTag, " ", CompareMethod.Text)
                strTaskTag = Replace(strTaskTag, " ", "", 1, 1, 1)
                Subject = Replace(Subject, strTaskTag, "", 1, -1, 1)
            Loop

            ' Rebuilt before the right-hand pass, for the same reason as the record tag.
            strTaskTag = oGlobalSettings.TaskTagPrefix + TaskID.ToString + oGlobalSettings.TaskTagSuffix
            Do While InStr(strTaskTag, " ", CompareMethod.Text)
                ReverseString(strTaskTag)
                strTaskTag = Replace(strTaskTag, " ", "", 1, 1, 1)
                ReverseString(strTaskTag)
                Subject = Replace(Subject, strTaskTag, "", 1, -1, 1)
            Loop

        End If

    End Sub


    ''' <summary>
    ''' Reverses the string in place through the ByRef argument and leaves Nothing as it is.
    ''' </summary>
    Private Sub ReverseString(ByRef Source As String)
        If Not IsNothing(Source) Then
            Dim sourceClean As Char() = Source.ToCharArray()
            Array.Reverse(sourceClean)
            Source = New String(sourceClean)
        End If
    End Sub

End Class
