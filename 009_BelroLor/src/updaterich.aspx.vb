' Code-behind for a page that records an update against one call or several calls, and that also
' creates or edits reusable update templates. On first load, Page_Load checks access and reads
' global settings. It then picks a mode from the dmode query value and prefills recipients,
' subject and HTML body from the call, a quoted audit entry or a stored template, and fills the
' drop-downs through the Set_ helpers. On postback it either saves the template through
' Manage_Template or runs Update_Click once per call. Update_Click writes audit entries, commits
' attachments, changes status, solution, closure type and resolver, and releases the lock taken at
' first load. Hidden fields carry call IDs, the update GUID and policy flags from the first render
' to the postback.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Partial Public Class updaterich
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Designer hook; it only calls the empty InitializeComponent, so nothing on the page depends
    ''' on it.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


#Region " Class Declarations"
    ''' <summary>
    ''' Scratch SQL text shared by most helpers below. Each helper assigns it just before executing,
    ''' so its value means nothing between calls. A few helpers declare a local strSQL that hides
    ''' this field.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Evaluated when the page object is constructed, before Page_Load runs. The page's own SQL
    ''' helpers use this value, while the library objects are given oGlobalSettings.ConnectionString
    ''' in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegionID As Integer = 0
    Dim intSiteID As Integer = 0
    ''' <summary>
    ''' Selects which addresses prefill txtRequestors. 1 uses the call's Email, 2 its ReqEmail and 3
    ''' both; any other value adds nothing.
    ''' </summary>
    Dim intEmailRequestors As Integer = 0
    ''' <summary>
    ''' Only filled on postback, from the session, and passed as the last argument to every audit
    ''' entry Update_Click writes.
    ''' </summary>
    Dim strGeoLocation As String = String.Empty
    ''' <summary>
    ''' On first load this seeds the status list. During Update_Click, Get_CallStatus overwrites it
    ''' through ByRef with the status stored in the database, which is then compared with the posted
    ''' status.
    ''' </summary>
    Dim intCallStatusID As Integer = 0
    Dim strCallStatusTitle As String = String.Empty
    ''' <summary>
    ''' Same pattern as the status pair: it seeds the closure list on first load, and
    ''' Get_CallClosureType refreshes it during Update_Click for the change check.
    ''' </summary>
    Dim intCallClosureTypeID As Integer = 0
    Dim strCallClosureType As String = String.Empty
    ''' <summary>
    ''' Library objects are created with the page, but each one only gets its connection string in
    ''' Page_Load, so none may query before that point.
    ''' </summary>
    Public oQueueDetails As New QueueDetails
    ''' <summary>
    ''' Created in Page_Load because its constructor needs strConnect. Both the first-load display
    ''' format and Update_Click's CorrectFormat parsing go through it.
    ''' </summary>
    Public oDateFormat As DateFormatTools
    Public oUtils1 As New utils1
    Public oMailUtil As New MailUtil
    Public oCallDetails As New CallDetails
    Public AuthToken As String = String.Empty
    ''' <summary>
    ''' Holds the template being edited in mode 1. Manage_Template fills and saves it on postback.
    ''' </summary>
    Private oCallUpdateTemplateDetails As New CallUpdateTemplateDetails
    ''' <summary>
    ''' 1 or 2 make a resolve-and-close update take the signature path. 2 also routes the comments
    ''' into the close confirmation through the [RESOLVE_AND_CLOSE_COMMENTS] token and attaches
    ''' files there. Other values log that nothing was sent.
    ''' </summary>
    Dim intEmailResolveAndClose As Integer = 0
    ''' <summary>
    ''' Only value 1 is acted on: it shows billing details on load and saves them after an update.
    ''' Any other value is reset to 0 on first load.
    ''' </summary>
    Dim intBillingModule As Integer = 0
    Dim intBillingPrompt As Integer = 0
    ''' <summary>
    ''' 0 means no dependency warning, 1 means the client gets a confirm text, and 2 means a
    ''' cannot-close text. Page_Load drops it to 0 when Check_Dependencies finds nothing.
    ''' </summary>
    Dim intForceCallDependencies As Integer = 0
    Dim intForceCommentsOnClose As Integer = 0
    ''' <summary>
    ''' Decides whether Set_UpdateTypes offers "Send Fax" with value 5.
    ''' </summary>
    Dim blnEnableFax As Boolean = False
    Private oUserDetails As New UserDetails
    Private oSecurityCheck As New SecurityCheck
    Private oSecurityProfile As New SecurityProfile
    Public oGlobalSettings As New GlobalSettings

#End Region

    ''' <summary>
    ''' Statements before the IsPostBack test run on every request, because a new page object (and
    ''' new fields) exists each time. The first request builds and prefills the form; the postback
    ''' applies it. State needed across the two travels in hidden fields and view state, not in
    ''' these fields.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim i As Integer = 0
        Dim strName As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim intDefaultUpdateType As Integer = 1
        Dim strMailUpdateID As String = String.Empty
        Dim intDefaultSignature As Integer = 0
        Dim intCallID As Integer = 0
        Dim intTemplateID As Integer = 0
        Dim strHTML As String = String.Empty
        Dim strHours As String = String.Empty
        Dim strMins As String = String.Empty
        Dim strSec As String = String.Empty
        Dim intAddToSol As Integer = 0
        Dim intPostMode As Integer = 0
        Dim intUpdateContactModule As Integer = 0
        Dim notifyOnClose As Boolean = False

        ' Copies settings into fields so Update_Click, which runs later in the same request, sees
        ' the same region, site and requestor policy.
        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        intEmailRequestors = oGlobalSettings.EmailRequestors

        ' Every library object needs its connection string before its first query. The security
        ' check just below is the first such query.
        oDateFormat = New DateFormatTools(strConnect)
        oCallDetails.ConnectionString = oGlobalSettings.ConnectionString
        oCallUpdateTemplateDetails.ConnectionString = oGlobalSettings.ConnectionString
        oQueueDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        oMailUtil.ConnectionString = oGlobalSettings.ConnectionString

        ' Response.Redirect ends the request by default, so the Else branch runs only for users
        ' who pass. oUserDetails then holds that user's details; Update_Click reads its Signature
        ' when the personal signature option is chosen.
        If oSecurityCheck.RunCheck = False Then
            Response.Redirect("denied.aspx")
        Else
            oUserDetails = oSecurityCheck.UserDetails
            AuthToken = oUserDetails.AuthenticationToken
        End If


        intEmailResolveAndClose = oGlobalSettings.EmailResolveAndClose
        intDefaultUpdateType = oGlobalSettings.DefaultUpdateType
        ' Keeps the default within 1 to 4, for example a setting of 7 becomes 1. Request modes and
        ' templates can still raise it to other list values later.
        If intDefaultUpdateType < 1 Or intDefaultUpdateType > 4 Then intDefaultUpdateType = 1

        intBillingModule = oGlobalSettings.BillingModule
        If intBillingModule < 0 Then intBillingModule = 0

        intBillingPrompt = 0
        intBillingPrompt = oGlobalSettings.BillingPrompt

        intDefaultSignature = oGlobalSettings.DefaultSignature

        intForceCallDependencies = oGlobalSettings.ForceCallDependencies
        ' Converted to 1 or 0 because it is later written into a hidden field as text for
        ' client-side checks.
        If oGlobalSettings.ForceCommentsOnClose = True Then intForceCommentsOnClose = 1 Else intForceCommentsOnClose = 0
        intUpdateContactModule = oGlobalSettings.UpdateContactModule

        intAddToSol = oGlobalSettings.AddCommentsToSolution

        blnEnableFax = False
        If oGlobalSettings.EnableFax = True Then blnEnableFax = True

        ' The survey button is hidden unless surveys are enabled. The same setting also decides in
        ' Update_Click whether ApplySurveyCheckSum runs.
        If oGlobalSettings.VersaSurveys = False Then
            divButtonSurvey.Visible = False
        End If

        ' Adds a script tag to the page head, which requires the page to have a server-side head
        ' element.
        If oGlobalSettings.EnableCustomScripts = True Then
            Dim vLiteral As New LiteralControl
            vLiteral.Text = "<script type=""text/javascript"" src=""scripts/custom_update_call.js""></script>"
            Me.Page.Header.Controls.Add(vLiteral)
        End If

        Dim sectionRuntime As System.Web.Configuration.HttpRuntimeSection
        ' MaxRequestLength is in kilobytes, so multiplying by 1024 gives bytes for the client-side
        ' upload limit; for example 4096 becomes 4194304. When the section is missing, the
        ' fallback is 10485760 bytes, which is 10 × 1024 × 1024.
        sectionRuntime = CType(System.Configuration.ConfigurationManager.GetSection("system.web/httpRuntime"), System.Web.Configuration.HttpRuntimeSection)

        If IsNothing(sectionRuntime) = False Then
            hdnMaxFileSize.Value = CStr(sectionRuntime.MaxRequestLength * 1024)
        Else
            hdnMaxFileSize.Value = CStr(10485760)
        End If

        If Not (Page.IsPostBack) Then

            ' dmode 0 or 2 edits a call and 1 edits a template; non-numeric input falls back to 0.
            ' The value is stored in txtDisplayMode because the postback branch reads the mode
            ' from there, not from the query string.
            If IsNumeric(Request.QueryString("dmode")) Then
                intPostMode = CInt(Request.QueryString("dmode"))
            Else
                intPostMode = 0
            End If
            txtDisplayMode.Value = intPostMode.ToString

            ' This local decides the close-confirmation checkbox near the end of first load.
            ' Template mode may replace it with the template's own setting.
            If oGlobalSettings.NotifyOnClose = True Then
                notifyOnClose = True
            Else
                notifyOnClose = False
            End If


            ' The AddCommentsToSolution setting picks one box: 1 ticks "add to", 2 ticks
            ' "override", and any other value leaves both clear. Template mode may later change
            ' the add box.
            If intAddToSol = 1 Then
                cboxAddToSolution.Checked = True
            Else
                cboxAddToSolution.Checked = False
            End If

            If intAddToSol = 2 Then
                cboxSetAsSolution.Checked = True
            Else
                cboxSetAsSolution.Checked = False
            End If

            Dim strUserRole As String = String.Empty
            ' The menu role follows the mode, so call updates and template edits get different
            ' menu entries from update_rich_Menu.xml.
            If intPostMode = 0 Or intPostMode = 2 Then
                strUserRole = "CallUpdate"
            Else
                strUserRole = "CallUpdateTemplate"
            End If

            Dim uc1 As UserControl = LoadControl("~/Controls/versaMenu/VersaMenuControl.ascx")
            CType(uc1, AlreRen.versaMenuDN2.versaMenuControl).xmlsrc = "menus/update_rich_Menu.xml"
            CType(uc1, AlreRen.versaMenuDN2.versaMenuControl).role = strUserRole
            uc1.ID = "VM1"
            uc1.Visible = True
            plc1.Controls.Add(uc1)

            'get the unique id for this particular post, used for attachments
            strMailUpdateID = oUtils1.GUIDGen()

            ' Call-update modes. Both bulk and single paths must end with blnCheck True and
            ' oCallDetails loaded, or the request is transferred to denied.aspx.
            If intPostMode = 0 Or intPostMode = 2 Then

                Dim intCallQueueID As Integer = 0
                Dim intSecurityCheck As Integer = 0

                Dim blnCheck As Boolean = False

                ' bulkids is a comma-separated list of call IDs. Non-numeric entries are skipped.
                ' Each numeric one is checked for access, and its requestor addresses and
                ' dependency state are merged into the form.
                If Request.QueryString("bulkids") <> "" Then

                    Dim strCallIDs() As String
                    Dim intCallCount As Integer = 0

                    strCallIDs = Split(Request.QueryString("bulkids"), ",")
                    ' UBound returns the last index, so "5,7,9" gives 2 and the loop visits three
                    ' entries.
                    intCallCount = UBound(strCallIDs)
                    For i = 0 To intCallCount
                        If IsNumeric(strCallIDs(i)) Then
                            intCallID = CInt(strCallIDs(i))
                            ' A 0 from CheckCall is treated as no access. One denied call ends the
                            ' loop with blnCheck False, so the whole bulk request is denied.
                            intSecurityCheck = oSecurityCheck.CheckCall(intCallID, CType(Session("HD_USER"), UserDetails).UserID)
                            If intSecurityCheck = 0 Then
                                blnCheck = False
                                Exit For
                            Else
                                oCallDetails.CallID = intCallID
                                If oCallDetails.GetCallDetails = True Then
                                    blnCheck = True
                                    intCallQueueID = oCallDetails.QueueID
                                    Select Case intEmailRequestors
                                        Case 1 'Requestor
                                            If oCallDetails.Email <> "" Then
                                                ' InStr with CompareMethod.Text ignores case, so an
                                                ' address already in the box, in any casing, is not
                                                ' added twice. Every added address is followed by ";
                                                ' ".
                                                If InStr(txtRequestors.Text, oCallDetails.Email, CompareMethod.Text) = 0 Then
                                                    txtRequestors.Text = txtRequestors.Text & oCallDetails.Email & "; "
                                                End If
                                            End If
                                        Case 2 'Requestor Email
                                            If oCallDetails.ReqEmail <> "" Then
                                                If InStr(txtRequestors.Text, oCallDetails.ReqEmail, CompareMethod.Text) = 0 Then
                                                    txtRequestors.Text = txtRequestors.Text & oCallDetails.ReqEmail & "; "
                                                End If
                                            End If
                                        Case 3 ' Both
                                            If oCallDetails.Email <> "" Then
                                                If InStr(txtRequestors.Text, oCallDetails.Email, CompareMethod.Text) = 0 Then
                                                    txtRequestors.Text = txtRequestors.Text & oCallDetails.Email & "; "
                                                End If
                                            End If
                                            If oCallDetails.ReqEmail <> "" Then
                                                If InStr(txtRequestors.Text, oCallDetails.ReqEmail, CompareMethod.Text) = 0 Then
                                                    txtRequestors.Text = txtRequestors.Text & oCallDetails.ReqEmail & "; "
                                                End If
                                            End If
                                    End Select
                                    ' Dependencies are only re-evaluated while the hidden value is
                                    ' empty or "0". Once a call with dependencies sets a non-zero
                                    ' policy, later calls in the list cannot clear it.
                                    If hdnForceCallDependencies.Value = "" Or hdnForceCallDependencies.Value = "0" Then
                                        If Check_Dependencies(intCallID) = False Then
                                            intForceCallDependencies = 0
                                        Else
                                            intForceCallDependencies = oGlobalSettings.ForceCallDependencies
                                        End If
                                        hdnForceCallDependencies.Value = CStr(intForceCallDependencies)
                                        Select Case intForceCallDependencies
                                            Case 0
                                                ltDependenciesMsg.Text = ""
                                            Case 1
                                                ' VB strings have no escape sequences, so \n is
                                                ' written as a backslash and an n for the client
                                                ' script to read. SysLabel21 supplies the plural
                                                ' noun in lower case.
                                                ltDependenciesMsg.Text = "One or more of these " + CType(oGlobalSettings.SysLabels("SysLabel21"), String).ToLower + " has active dependencies.\n\nSelect ""OK"" to confirm you still wish to close these " + CType(oGlobalSettings.SysLabels("SysLabel21"), String).ToLower
                                            Case 2
                                                ltDependenciesMsg.Text = "One or more of these " + CType(oGlobalSettings.SysLabels("SysLabel21"), String).ToLower + " has active dependencies and cannot be closed.\n\n"
                                        End Select
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' Drops the final "; " left by the loop, for example "a@x; b@y; " becomes
                    ' "a@x; b@y".
                    If txtRequestors.Text <> "" Then
                        txtRequestors.Text = Trim(Mid(txtRequestors.Text, 1, txtRequestors.Text.Length - 2))
                    End If
                    ' After the loop, oCallDetails holds whichever call was read last. Reloading
                    ' the first ID makes the queue, subject, status and lock below follow the
                    ' first call of the list.
                    If blnCheck = True Then
                        hdnBulkCallIDs.Value = Request.QueryString("bulkids")
                        intCallID = CInt(strCallIDs(0))
                        intSecurityCheck = oSecurityCheck.CheckCall(intCallID, CType(Session("HD_USER"), UserDetails).UserID)
                        If intSecurityCheck = 0 Then
                            blnCheck = False
                        Else
                            oCallDetails.CallID = intCallID
                            If oCallDetails.GetCallDetails = True Then
                                blnCheck = True
                                intCallQueueID = oCallDetails.QueueID
                            End If
                        End If
                    End If
                    ' The raw query string is HTML-encoded because it is shown in the page title.
                    strName = "Bulk Update [ " + CStr(oGlobalSettings.SysLabels("SysLabel2")) + " " + HttpUtility.HtmlEncode(Request.QueryString("bulkids").ToString) + " ]"

                Else
                    ' Single-call path. A missing or non-numeric callid leaves blnCheck False,
                    ' which leads to denied.aspx.
                    If IsNumeric(Request.QueryString("callid")) Then
                        intCallID = CInt(Request.QueryString("callid"))
                        intSecurityCheck = oSecurityCheck.CheckCall(intCallID, CType(Session("HD_USER"), UserDetails).UserID)
                        If intSecurityCheck = 0 Then
                            blnCheck = False
                        Else
                            oCallDetails.CallID = intCallID
                            If oCallDetails.GetCallDetails = True Then
                                blnCheck = True
                                intCallQueueID = oCallDetails.QueueID
                            End If
                        End If
                    End If
                End If

                ' Server.Transfer ends processing of this page, so nothing below runs for a denied
                ' user.
                If Not (blnCheck) Then Server.Transfer("denied.aspx")

                Dim blnDenyItem As Boolean = False
                ' The update is refused when the call has status 9 or the user's profile for the
                ' call's queue lacks ManageCalls. It is also refused when locking applies and
                ' CheckCall returned -1.
                If oCallDetails.CallStatusID = 9 Then blnDenyItem = True
                If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, oCallDetails.QueueID) = True Then
                    If oSecurityProfile.ManageCalls = False Then blnDenyItem = True
                End If
                ' Unless nounlock=1 is passed, the call is locked with the user's ID as the lock
                ' value. Update_Click clears the lock with 0 at its end, under the same nounlock
                ' test.
                If Request.QueryString("nounlock") <> "1" Then
                    If intSecurityCheck <> -1 And blnDenyItem = False Then
                        Call Lock_Unlock_Call(intCallID, CType(Session("HD_USER"), UserDetails).UserID)
                    Else
                        blnDenyItem = True
                    End If
                End If
                If blnDenyItem = True Then
                    ' The call ID is passed on so the message page can refer to the call; msgmode
                    ' 3 selects which message it shows.
                    Server.Transfer("SystemMsg.aspx?msgmode=3&callid=" + intCallID.ToString)
                End If

                oQueueDetails.QueueID = intCallQueueID
                oQueueDetails.GetQueueDetails()

                ' This is only a starting subject. The request-mode branches below can replace it
                ' with the quoted entry's subject.
                If oCallDetails.Problem <> "" Then strSubject = "RE: " + oCallDetails.Problem


                intCallStatusID = oCallDetails.CallStatusID
                intCallClosureTypeID = oCallDetails.ClosureTypeID


                ' Bulk requests already set a title, so only single calls get the "Update [ ... ]"
                ' title here.
                If strName = "" Then
                    strName = "Update [ " + CStr(oGlobalSettings.SysLabels("SysLabel2")) + " " + intCallID.ToString + " ]"
                End If

                trTemplateName.Visible = False

                ' Single-call dependency check. Unlike the bulk path, it keeps the global policy
                ' only when dependencies exist and otherwise sets 0.
                If hdnBulkCallIDs.Value = "" Then
                    If Check_Dependencies(intCallID) = False Then
                        intForceCallDependencies = 0
                    End If
                    hdnForceCallDependencies.Value = CStr(intForceCallDependencies)
                    Select Case intForceCallDependencies
                        Case 0
                            ltDependenciesMsg.Text = ""
                        Case 1
                            ltDependenciesMsg.Text = "The " + CType(oGlobalSettings.SysLabels("SysLabel1"), String).ToLower + " has active dependencies.\n\nSelect OK to confirm you wish to close the " + CType(oGlobalSettings.SysLabels("SysLabel1"), String).ToLower
                        Case 2
                            ltDependenciesMsg.Text = "The " + CType(oGlobalSettings.SysLabels("SysLabel1"), String).ToLower + " has active dependencies and cannot be closed.\n\n"
                    End Select
                End If

                ' These hidden flags let the client warn before closing: comments required,
                ' closure type required, and (below) whether the parent is notified.
                hdnForceCommentsOnClose.Value = CStr(intForceCommentsOnClose)

                If oGlobalSettings.EnforceClosureType = True Then
                    hdnEnforceClosureType.Value = "1"
                Else
                    hdnEnforceClosureType.Value = "0"
                End If

                ' Parent notification is only armed when the setting is positive and the call is
                ' not already in status 3. Update_Click acts on it only for the transition into
                ' status 3.
                If oGlobalSettings.NotifyParentCall > 0 And oCallDetails.CallStatusID <> 3 Then
                    hdnNotifyParentCall.Value = oGlobalSettings.NotifyParentCall.ToString
                    hdnCallPID.Value = oCallDetails.CallPID.ToString
                Else
                    hdnNotifyParentCall.Value = "0"
                    hdnCallPID.Value = "0"
                End If

                lblPerformedOn.Text = "Performed On"
                lblHour.Text = "HH"
                lblMin.Text = "MM"
                lblSec.Text = "SS"
                lblLogTime.Text = "Log Time"
                lblResolvedBy.Text = "Resolved By"

                ' Only module 1 has display and update helpers. Any other value becomes 0, and
                ' that value also decides whether Update_Click saves billing details.
                Select Case intBillingModule
                    Case 1
                        Call Display_BillingDetails1()
                    Case Else
                        intBillingModule = 0
                End Select

                ltBillingPrompt.Text = intBillingPrompt.ToString
                ' SysLabel1 supplies the record noun. Like the dependency texts, \n stays as two
                ' characters for the client script.
                ltBillingPromptMsg.Text = "You are about to close the " + CType(oGlobalSettings.SysLabels("SysLabel1"), String).ToLower + ". Please make sure you have completed the billing information.\nSelect OK to continue, Cancel to return and complete the billing information."

                ' Fills the resolver list with the queue's users and preselects the call's current
                ' resolver if that user is in the queue.
                Call Set_QueueUsers(intCallQueueID, oCallDetails.ResUserID)

                ' The bulk loop may already have filled the box; otherwise the call's addresses
                ' are used. For example, with policy 3, Email "a@x" and ReqEmail "b@y", the box
                ' shows "a@x; b@y".
                If txtRequestors.Text = "" Then
                    Select Case intEmailRequestors
                        Case 1 'Requestor
                            If oCallDetails.Email <> "" Then txtRequestors.Text = oCallDetails.Email
                        Case 2 'Requestor Email
                            If oCallDetails.ReqEmail <> "" Then txtRequestors.Text = oCallDetails.ReqEmail
                        Case 3 ' Both
                            If oCallDetails.Email <> "" Then txtRequestors.Text = oCallDetails.Email
                            If oCallDetails.ReqEmail <> "" Then
                                If oCallDetails.Email <> "" Then
                                    txtRequestors.Text = txtRequestors.Text & "; " & oCallDetails.ReqEmail
                                Else
                                    txtRequestors.Text = oCallDetails.ReqEmail
                                End If
                            End If
                    End Select
                End If

                ' The box is for display only; Update_Click takes recipients from txtTo, txtCc and
                ' txtBcc, not from here.
                txtRequestors.Enabled = False

                Dim strAction As String = ""
                Dim blnHasAction As Boolean = False
                Dim intReqMode As Integer = 0
                Dim intReqCorType As Integer = 0


                ' reqactioncount names one audit entry to quote. If that entry loads, blnHasAction
                ' becomes True even when it belongs to another call, and then the fallback branch
                ' below is skipped and nothing is quoted.
                If IsNumeric(Request.QueryString("reqactioncount")) Then
                    Dim intReqActionCount As Integer = 0
                    Dim objActionDetails As ActionDetails
                    intReqActionCount = CInt(Request.QueryString("reqactioncount"))
                    objActionDetails = New ActionDetails
                    objActionDetails.ConnectionString = strConnect
                    If objActionDetails.Get_ActionDetails(intReqActionCount) = True Then
                        blnHasAction = True
                        If intCallID = objActionDetails.CallID Then
                            strAction = objActionDetails.Message
                            ' Passing a property ByRef in VB writes the stripped value back into
                            ' Subject, so the call and task tags are removed before the RE:/FW:
                            ' clean-up.
                            CheckSubject(objActionDetails.Subject, intCallID, objActionDetails.LinkID)

                            ' Removes every RE: and FW: in any case and at any position, then
                            ' trims. For example "RE: FW: Printer" becomes "Printer".
                            objActionDetails.Subject = Replace(objActionDetails.Subject, "RE:", "", 1, -1, CompareMethod.Text)
                            objActionDetails.Subject = Replace(objActionDetails.Subject, "FW:", "", 1, -1, CompareMethod.Text)
                            If Not IsNothing(objActionDetails.Subject) Then
                                objActionDetails.Subject = objActionDetails.Subject.Trim
                            End If

                            intReqMode = 0
                            If IsNumeric(Request.QueryString("reqmode")) Then
                                intReqMode = CInt(Request.QueryString("reqmode"))
                                hdnReqMode.Value = CStr(intReqMode)
                            End If

                            ' Modes 8, 13, 15 and 16 mark the quoted entry as read. Each mode then
                            ' presets the update type and recipients; other modes change neither.
                            If intReqMode = 8 Or intReqMode = 13 Or intReqMode = 15 Or intReqMode = 16 Then
                                Call MarkedAsRead(intReqActionCount)

                                If intReqMode = 8 Then
                                    intDefaultUpdateType = 4
                                    txtTo.Text = objActionDetails.MailFrom
                                End If

                                If intReqMode = 13 Then

                                    Dim strMailto As String = String.Empty
                                    Dim strMailcc As String = String.Empty
                                    strMailto = objActionDetails.MailTo
                                    strMailcc = objActionDetails.MailCc

                                    intDefaultUpdateType = 4
                                    txtTo.Text = objActionDetails.MailFrom

                                    Dim objSystemTools As New SystemTools
                                    objSystemTools.ConnectionString = strConnect
                                    ' Queue addresses are removed from the original To and Cc, so
                                    ' only the other recipients are added after the original
                                    ' sender.
                                    strMailto = objSystemTools.RemoveQueueAddressesFromRecipients(strMailto)
                                    strMailcc = objSystemTools.RemoveQueueAddressesFromRecipients(strMailcc)

                                    If strMailto <> "" Then
                                        If txtTo.Text <> "" Then
                                            txtTo.Text = txtTo.Text & "; " & strMailto
                                        Else
                                            txtTo.Text = strMailto
                                        End If
                                    End If
                                    txtCc.Text = strMailcc
                                End If

                                If intReqMode = 15 Then
                                    Dim objSystemTools As New SystemTools
                                    objSystemTools.ConnectionString = strConnect
                                    intDefaultUpdateType = 4
                                    ' Copies the quoted entry's attachments under this update's
                                    ' GUID, so they are committed with the new audit entry when
                                    ' Update_Click runs.
                                    objSystemTools.CopyFowardAttachments(intSiteID, intCallID, 1, strMailUpdateID, intReqActionCount)
                                End If

                                If intReqMode = 16 Then
                                    intDefaultUpdateType = 3
                                    ' Mode 16 presets both the update type and the status to 3;
                                    ' Set_CallStatus and Set_UpdateTypes select them later in
                                    ' first load.
                                    intCallStatusID = 3
                                    txtTo.Text = objActionDetails.MailFrom
                                End If

                            End If

                            ' Falls back to the call's Problem text when the entry has no subject.
                            ' Tags and RE:/FW: are stripped again because Problem may carry them.
                            If objActionDetails.Subject = "" Then
                                strSubject = oCallDetails.Problem
                            Else
                                strSubject = objActionDetails.Subject
                            End If

                            CheckSubject(strSubject, intCallID, objActionDetails.LinkID)

                            strSubject = Replace(strSubject, "RE:", "", 1, -1, CompareMethod.Text)
                            strSubject = Replace(strSubject, "FW:", "", 1, -1, CompareMethod.Text)
                            If Not IsNothing(strSubject) Then
                                strSubject = strSubject.Trim
                            End If
                            ' After stripping, exactly one prefix is added back: "FW: " for mode
                            ' 15 and "RE: " for all other modes.
                            If intReqMode = 15 Then
                                strSubject = "FW: " + strSubject
                            Else
                                strSubject = "RE: " + strSubject
                            End If

                            ' Builds the quoted header. Header values are HTML-encoded, but the
                            ' message is appended as stored HTML. An entry with a To address gets
                            ' From/Sent/To; otherwise it gets an optional Requestor line and a
                            ' Date line.
                            strHTML = "<p><font face=""Verdana"" size=""2""><br /><br /><hr />"
                            If objActionDetails.MailTo.Trim <> "" Then
                                strHTML = strHTML + "<b>From:</b> " + HttpUtility.HtmlEncode(objActionDetails.MailFrom) + "<br /><b>Sent:</b> " + objActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") + "<br /><b>To:</b> " + HttpUtility.HtmlEncode(objActionDetails.MailTo) + "<br />"
                            Else
                                If objActionDetails.MailFrom.Trim <> "" Then
                                    strHTML = strHTML + "<b>Requestor:</b> " + HttpUtility.HtmlEncode(objActionDetails.MailFrom) + "<br />"
                                End If
                                strHTML = strHTML + "<b>Date:</b> " + objActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") + "<br />"
                            End If
                            If objActionDetails.MailCc.Trim <> "" Then
                                strHTML = strHTML + "<b>Cc:</b> " + HttpUtility.HtmlEncode(objActionDetails.MailCc) + "<br />"
                            End If
                            strHTML = strHTML + "<b>Subject:</b> " + HttpUtility.HtmlEncode(objActionDetails.Subject) + "<br /><br /></font></p>" + objActionDetails.Message
                        End If
                    End If
                    objActionDetails = Nothing
                End If

                ' No quoted entry was loaded. A numeric reqmode then finds the last correspondence
                ' itself, while no reqmode lets a keyset template or a default greeting shape the
                ' body.
                If blnHasAction = False Then
                    If IsNumeric(Request.QueryString("reqmode")) Then

                        intReqMode = CInt(Request.QueryString("reqmode"))
                        hdnReqMode.Value = CStr(intReqMode)

                        If intReqMode = 8 Or intReqMode = 9 Or intReqMode = 13 Or intReqMode = 14 Or intReqMode = 15 Or intReqMode = 16 Or intReqMode = 19 Then

                            ' Maps the mode to the correspondence type passed to
                            ' Get_LastCorrespondence: 0 for 8, 13 and 15, and 1 for 9, 14, 16 and
                            ' 19. The Case Else is unreachable given the list test above.
                            Select Case intReqMode
                                Case 8
                                    intReqCorType = 0
                                Case 9
                                    intReqCorType = 1
                                Case 13
                                    intReqCorType = 0
                                Case 14
                                    intReqCorType = 1
                                Case 15
                                    intReqCorType = 0
                                Case 16
                                    intReqCorType = 1
                                Case 19
                                    intReqCorType = 1
                                Case Else
                                    intReqCorType = 0
                            End Select

                            ' Only these five modes fetch and quote the last correspondence; 16
                            ' and 19 just preset status 3.
                            If intReqMode = 8 Or intReqMode = 9 Or intReqMode = 13 Or intReqMode = 14 Or intReqMode = 15 Then
                                Dim objActionDetails As New ActionDetails
                                objActionDetails.ConnectionString = strConnect
                                objActionDetails.Region = oGlobalSettings.Region
                                If objActionDetails.Get_LastCorrespondence(intCallID, intReqCorType) = True Then
                                    ' An entry with ActionID 20 switches the default to update
                                    ' type 2 and fills its empty message, subject and sender from
                                    ' the call. Any other entry switches to type 4 and addresses
                                    ' the reply to its sender.
                                    If objActionDetails.ActionID = 20 Then
                                        intDefaultUpdateType = 2
                                        If objActionDetails.Message = "" Then
                                            objActionDetails.Message = oCallDetails.Description
                                        End If
                                        If objActionDetails.Subject = "" Then
                                            objActionDetails.Subject = oCallDetails.Problem
                                        End If
                                        If objActionDetails.MailFrom = "" Then
                                            objActionDetails.MailFrom = oCallDetails.Email
                                        End If
                                    Else
                                        intDefaultUpdateType = 4
                                        txtTo.Text = objActionDetails.MailFrom
                                    End If

                                    ' Modes 13 and 14 force update type 4 and rebuild To and Cc
                                    ' from the entry, whatever the ActionID branch set.
                                    If intReqMode = 13 Or intReqMode = 14 Then

                                        Dim strMailto As String = String.Empty
                                        Dim strMailcc As String = String.Empty
                                        strMailto = objActionDetails.MailTo
                                        strMailcc = objActionDetails.MailCc

                                        intDefaultUpdateType = 4
                                        txtTo.Text = objActionDetails.MailFrom

                                        Dim objSystemTools As New SystemTools
                                        objSystemTools.ConnectionString = strConnect
                                        strMailto = objSystemTools.RemoveQueueAddressesFromRecipients(strMailto)
                                        strMailcc = objSystemTools.RemoveQueueAddressesFromRecipients(strMailcc)

                                        If strMailto <> "" Then
                                            If txtTo.Text <> "" Then
                                                txtTo.Text = txtTo.Text & "; " & strMailto
                                            Else
                                                txtTo.Text = strMailto
                                            End If
                                        End If
                                        txtCc.Text = strMailcc
                                    End If

                                    If intReqMode = 15 Then
                                        Dim objSystemTools As New SystemTools
                                        objSystemTools.ConnectionString = strConnect
                                        intDefaultUpdateType = 4
                                        ' Uses the fetched entry's ActionCount, since this branch
                                        ' has no reqactioncount value.
                                        objSystemTools.CopyFowardAttachments(intSiteID, intCallID, 1, strMailUpdateID, objActionDetails.ActionCount)
                                    End If

                                    If objActionDetails.Subject = "" Then
                                        strSubject = oCallDetails.Problem
                                    Else
                                        strSubject = objActionDetails.Subject
                                    End If

                                    CheckSubject(strSubject, intCallID, objActionDetails.LinkID)

                                    strSubject = Replace(strSubject, "RE:", "", 1, -1, CompareMethod.Text)
                                    strSubject = Replace(strSubject, "FW:", "", 1, -1, CompareMethod.Text)
                                    If Not IsNothing(strSubject) Then
                                        strSubject = strSubject.Trim
                                    End If
                                    If intReqMode = 15 Then
                                        strSubject = "FW: " + strSubject
                                    Else
                                        strSubject = "RE: " + strSubject
                                    End If

                                    strHTML = "<p><font face=""Verdana"" size=""2""><br /><br /><hr />"
                                    If objActionDetails.MailTo.Trim <> "" Then
                                        strHTML = strHTML + "<b>From:</b> " + HttpUtility.HtmlEncode(objActionDetails.MailFrom) + "<br /><b>Sent:</b> " + objActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") + "<br /><b>To:</b> " + HttpUtility.HtmlEncode(objActionDetails.MailTo) + "<br />"
                                    Else
                                        strHTML = strHTML + "<b>Requestor:</b> " + HttpUtility.HtmlEncode(objActionDetails.MailFrom) + "<br />" + "<b>Date:</b> " + objActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") + "<br />"
                                    End If
                                    If objActionDetails.MailCc.Trim <> "" Then
                                        strHTML = strHTML + "<b>Cc:</b> " + HttpUtility.HtmlEncode(objActionDetails.MailCc) + "<br />"
                                    End If
                                    strHTML = strHTML + "<b>Subject:</b> " + HttpUtility.HtmlEncode(objActionDetails.Subject) + "<br /><br /></font></p>" + objActionDetails.Message
                                End If
                                objActionDetails = Nothing
                            ElseIf intReqMode = 16 Or intReqMode = 19 Then
                                intCallStatusID = 3
                            End If
                        End If
                    Else
                        ' Looks up a template for the call's queue and key combination and stores
                        ' its ID in a hidden field. When none exists (ID "0") and the default type
                        ' is 2, a greeting body is built instead.
                        hdnUpdateTemplateID.Value = CStr(GetKeysetUpdateTemplate(oCallDetails.QueueID, oCallDetails.Key1, oCallDetails.Key2, oCallDetails.Key3))
                        If hdnUpdateTemplateID.Value = "0" Then
                            If intDefaultUpdateType = 2 Then
                                Dim objActionDetails As New ActionDetails
                                Dim strBody As String = String.Empty
                                objActionDetails.ConnectionString = strConnect
                                objActionDetails.Region = oGlobalSettings.Region
                                objActionDetails.Get_LastCorrespondence(intCallID, 1)
                                ' Quotes the last type-1 correspondence under a "Dear <FirstName>"
                                ' greeting. The [SIGNATURE] marker is replaced or cleared in
                                ' Update_Click according to the chosen signature option.
                                strBody = "<font face=""Verdana"" size=""2"">" + _
                                          "Date / Time: " + objActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") + "</font><br />" + _
                                          "<font face=""Verdana"" size=""2"">Subject: " + HttpUtility.HtmlEncode(objActionDetails.Subject) + "</font><br />" + _
                                          "<font face=""Verdana"" size=""2"">Message:</font><br /><br />" + _
                                          objActionDetails.Message + "<br />"
                                strHTML = "<p><font face=""Verdana"" size=""2"">Dear " + oCallDetails.FirstName + ",<br /><br /><br /><br />" + _
                                          "[SIGNATURE]<br /><br /></font></p>" + strBody
                                objActionDetails = Nothing
                            Else
                                strHTML = ""
                            End If
                        End If
                    End If

                End If

            End If

            ' Template mode. It resets all call-specific values so the form describes a template,
            ' and loads the stored template when a valid templateid is given.
            If intPostMode = 1 Then 'New Update Template

                intCallID = 0
                intCallStatusID = 2
                intCallClosureTypeID = 0
                strName = "New Template"
                strHTML = ""

                If IsNumeric(Request.QueryString("templateid")) Then

                    intTemplateID = CInt(Request.QueryString("templateid"))
                    oCallUpdateTemplateDetails.TemplateID = intTemplateID

                    If oCallUpdateTemplateDetails.GetCallUpdateTemplateDetails = False Then

                        ' An unknown templateid is treated like a new template: ID 0 goes into
                        ' txtTemplateID, and Manage_Template saves under that ID.
                        intTemplateID = 0

                    Else

                        strName = "Edit Template"

                        txtTemplateName.Text = oCallUpdateTemplateDetails.TemplateName
                        txtTo.Text = oCallUpdateTemplateDetails.MailTo
                        txtCc.Text = oCallUpdateTemplateDetails.MailCc
                        txtBcc.Text = oCallUpdateTemplateDetails.MailBcc
                        strSubject = oCallUpdateTemplateDetails.Subject
                        strHTML = oCallUpdateTemplateDetails.Body
                        intDefaultUpdateType = oCallUpdateTemplateDetails.UpdateTypeID
                        intCallStatusID = oCallUpdateTemplateDetails.CallStatusID
                        intDefaultSignature = oCallUpdateTemplateDetails.SignatureID

                        ' Manage_Template stores CInt(True), which is -1, so the test is <> 0
                        ' rather than = 1.
                        If oCallUpdateTemplateDetails.CommentsToSolution <> 0 Then
                            cboxAddToSolution.Checked = True
                        Else
                            cboxAddToSolution.Checked = False
                        End If

                        cboxCloseConfirmation.Checked = oCallUpdateTemplateDetails.ClosedConfirmation
                        ' The template's close-confirmation flag replaces the global NotifyOnClose
                        ' value, which the block after this mode applies to the checkbox.
                        notifyOnClose = oCallUpdateTemplateDetails.ClosedConfirmation

                        intCallClosureTypeID = oCallUpdateTemplateDetails.ClosureTypeID

                    End If

                Else

                    intTemplateID = 0

                End If

                ' Hides everything that only makes sense for a real call: requestors, timing,
                ' resolver, sending, attachments and watchers.
                trRequestors.Visible = False
                txtPerformedOn.Visible = False
                imgCal1.Visible = False
                imgStartStopClock.Visible = False
                lstHours.Visible = False
                lstMins.Visible = False
                lstSec.Visible = False
                lstResolvedBy.Visible = False
                divSpacer1.Visible = False
                divButtonSend.Visible = False
                divAttachment.Visible = False
                divAttachmentSpacer.Visible = False
                btnAttach.Disabled = False
                divButtonCallWatchers.Visible = False
                ' The closure-type list can only be edited when the template's status is 3,
                ' matching Manage_Template, which saves a closure type only for status 3.
                If intCallStatusID = 3 Then
                    lstClosureType.Disabled = False
                Else
                    lstClosureType.Disabled = True
                End If

                tab1_2.Attributes.Add("class", "mditabdisabled")
                tab1_3.Attributes.Add("class", "mditabdisabled")
                tab1_4.Attributes.Add("class", "mditabdisabled")
                tab1_5.Attributes.Add("class", "mditabdisabled")
                tab1_6.Attributes.Add("class", "mditabdisabled")
                tab1_7.Attributes.Add("class", "mditabdisabled")

                ' Carried to the postback, where Manage_Template reads it to decide which template
                ' to save.
                txtTemplateID.Value = intTemplateID.ToString

                cboxForReview.Enabled = False

            End If

            hdnContactModule.Value = intUpdateContactModule.ToString

            ' Applies the final notify flag in every mode, so it overrides whatever the template
            ' branch set on the checkbox.
            If notifyOnClose = True Then
                ltNotifyOnClose.Text = "true"
                cboxCloseConfirmation.Checked = True
            Else
                ltNotifyOnClose.Text = "false"
                cboxCloseConfirmation.Checked = False
            End If
            txtResCloseEmail.Value = intEmailResolveAndClose.ToString

            ' Shows the current time in the site's display format; Update_Click parses it back
            ' with CorrectFormat and falls back to the current time if the text is not a date.
            txtPerformedOn.Text = oDateFormat.DisplayFormat(CDate(Format(Now, "yyyy/MM/dd h:mm:ss tt")), True)

            ' The hour list runs 0 to 12 and the minute and second lists 0 to 59. Item values are
            ' plain integers, while the text is zero-padded; Update_Click builds the duration from
            ' the values.
            For i = 0 To 12
                strHours = i.ToString("00")
                lstHours.Items.Add(New ListItem(strHours, i.ToString))
            Next
            lstHours.DataBind()
            For i = 0 To 59
                strMins = i.ToString("00")
                lstMins.Items.Add(New ListItem(strMins, i.ToString))
            Next
            lstMins.DataBind()
            For i = 0 To 59
                strSec = i.ToString("00")
                lstSec.Items.Add(New ListItem(strSec, i.ToString))
            Next
            lstSec.DataBind()

            ' Called after every branch has settled intDefaultUpdateType, so request modes and
            ' templates decide the selected type. A value missing from the list, such as 5 with
            ' fax disabled, leaves the first item selected.
            Call Set_UpdateTypes(intDefaultUpdateType)

            ' Template mode stores 0 here, and the postback never reaches Update_Click in that
            ' mode. The GUID in updateguid is what Update_Click and the bulk loop use for
            ' attachments.
            hdnCallID.Value = intCallID.ToString
            updateguid.Value = strMailUpdateID
            LiteralTitle.Text = strName
            LiteralTitle.DataBind()

            rbSig1.Text = "Apply " & CStr(oGlobalSettings.SysLabels("SysLabel8")) & " Signature"

            cboxAddToSolution.Attributes.Add("onclick", "cmdCheckCommentToSolution(this);")
            cboxAddToSolution.Text = "Add comments to " & CStr(oGlobalSettings.SysLabels("SysLabel7"))
            cboxSetAsSolution.Attributes.Add("onclick", "cmdCheckCommentToSolution(this);")
            cboxSetAsSolution.Text = "Override " & CStr(oGlobalSettings.SysLabels("SysLabel7")) & " with comments"

            HDUserID.Text = CType(Session("HD_User"), AlreRen.belroLor.Library.UserDetails).UserID.ToString
            HDUserID.DataBind()

            ' 0, 1 and 2 map to the three signature options, the same numbering Manage_Template
            ' writes back; any other value falls back to the first option.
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

            ' Page.DataBind rebinds child controls. The status and closure lists are bound after
            ' it, so their removed items, inserted placeholder and selection are not replaced by a
            ' second binding.
            Page.DataBind()

            ' Status and closure type use values that may have been overridden above, for example
            ' status 3 from reqmode 16 or the template's stored values.
            Call Set_CallStatus(intCallStatusID)

            Call Set_ClosureType(intCallClosureTypeID)

            ' The resolver list is shown disabled after being filled and preselected.
            lstResolvedBy.Enabled = False

            txtTo.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtTo');")

            txtCc.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtCc');")

            txtBcc.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtBcc');")

            ' Trims the field and drops one trailing semicolon, for example "a@x; b@y;" becomes
            ' "a@x; b@y". Cc and Bcc get the same treatment below.
            If txtTo.Text.Length > 0 Then
                txtTo.Text = txtTo.Text.Trim()
                If txtTo.Text.LastIndexOf(";") = (txtTo.Text.Length - 1) Then
                    txtTo.Text = Mid(txtTo.Text, 1, txtTo.Text.Length - 1)
                End If
            End If
            If txtCc.Text.Length > 0 Then
                txtCc.Text = txtCc.Text.Trim()
                If txtCc.Text.LastIndexOf(";") = (txtCc.Text.Length - 1) Then
                    txtCc.Text = Mid(txtCc.Text, 1, txtCc.Text.Length - 1)
                End If
            End If
            If txtBcc.Text.Length > 0 Then
                txtBcc.Text = txtBcc.Text.Trim()
                If txtBcc.Text.LastIndexOf(";") = (txtBcc.Text.Length - 1) Then
                    txtBcc.Text = Mid(txtBcc.Text, 1, txtBcc.Text.Length - 1)
                End If
            End If

            ' The prefilled HTML travels in this field to the editor and comes back on postback as
            ' the update body.
            txtHTMLDocument.Value = strHTML
            txtHTMLDocument.DataBind()

        Else

            ' Postback branch: the geolocation is taken from the session, if present, so every
            ' audit entry in this request carries it.
            If IsNothing(Session("HD_GEOLOCATION")) = False Then
                strGeoLocation = CStr(Session("HD_GEOLOCATION"))
            End If

            ' Mode 1 only saves the template and then redirects to close.htm, which ends the
            ' request.
            If CInt(txtDisplayMode.Value) = 1 Then 'New Update Template
                intTemplateID = Manage_Template()
                Response.Redirect("close.htm")
            ElseIf hdnBulkCallIDs.Value <> "" Then
                Dim intCounter As Integer = 0
                Dim strCallIDs() As String
                Dim intCallCount As Integer = 0

                strCallIDs = Split(hdnBulkCallIDs.Value, ",")
                intCallCount = UBound(strCallIDs)

                For i = 0 To intCallCount
                    hdnCallID.Value = strCallIDs(i)
                    If intCounter > 0 Then
                        Dim objSystemTools As New SystemTools
                        objSystemTools.ConnectionString = strConnect
                        objSystemTools.CopyFowardAttachments(intSiteID, CInt(hdnCallID.Value), 1, updateguid.Value, intCounter)
                    End If
                    Call Update_Click(intCounter)
                Next
                ' Cleared so the bulk list is not replayed from view state.
                hdnBulkCallIDs.Value = ""
            Else
                Dim intActionCount As Integer = 0
                Call Update_Click(intActionCount)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns the template ID stored for the exact queue and key combination, or 0 when no row
    ''' matches or the column is null. Only the first row read is used.
    ''' </summary>
    Function GetKeysetUpdateTemplate(ByVal intQueueID As Integer, ByVal intPrimaryKeyID As Integer, ByVal intSecondaryKeyID As Integer, ByVal intTertiaryKeyID As Integer) As Integer

        Dim myDataReader As SqlClient.SqlDataReader
        GetKeysetUpdateTemplate = 0
        strSQL = "SELECT UpdateTemplateID FROM tbl_QueueKeysets " & _
                 "WHERE QueueID = " & intQueueID.ToString & " AND PrimaryKeyID = " & intPrimaryKeyID.ToString & _
                 " AND SecondaryKeyID = " & intSecondaryKeyID.ToString & " AND TertiaryKeyID = " & intTertiaryKeyID.ToString

        Dim db As Database = New SqlDatabase(strConnect)
        myDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        If myDataReader.Read Then
            If Not IsDBNull(myDataReader("UpdateTemplateID")) Then
                GetKeysetUpdateTemplate = CInt(myDataReader("UpdateTemplateID"))
            Else
                GetKeysetUpdateTemplate = 0
            End If
        End If

        myDataReader.Close()
        myDataReader = Nothing

    End Function

    ''' <summary>
    ''' Binds the status list from tbl_CallStatus (without 9), then reshapes it around the call's
    ''' current status. Value 1 is removed whenever a status is known, and value 8 is removed unless
    ''' it is the current status. With 0, the full list is left as bound.
    ''' </summary>
    Function Set_CallStatus(ByVal intListValue As Integer) As Boolean

        Dim intIdx As Integer = 0
        Dim intOpenIdx As Integer = 0

        Dim db As Database = New SqlDatabase(strConnect)
        Dim ds As DataSet = New DataSet()

        strSQL = "SELECT CallStatusID, CallStatusTitle FROM tbl_CallStatus " & _
                 "WHERE CallStatusID NOT IN (9) " & _
                 "ORDER BY CallStatusID"

        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstStatus.DataSource = ds.Tables(0).DefaultView
        lstStatus.DataValueField = "CallStatusID"
        lstStatus.DataTextField = "CallStatusTitle"
        lstStatus.DataBind()

        If intListValue <> 0 Then

            ' Because the query sorts by CallStatusID, value 1 comes before higher values, and
            ' removing it shifts them down by one. For example, with statuses 1,2,3, value 3 sits
            ' at index 2 and ends up at index 1.
            intIdx = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))
            If intIdx <> -1 Then
                intOpenIdx = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue("1"))
                If intOpenIdx <> -1 Then
                    lstStatus.Items.RemoveAt(intOpenIdx)
                End If
                ' When the current status is 1 itself, it has just been removed, so value 2 is
                ' selected instead.
                If intIdx = intOpenIdx Then
                    intIdx = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue("2"))
                    If intIdx <> -1 Then
                        lstStatus.SelectedIndex = intIdx
                    End If
                Else
                    lstStatus.SelectedIndex = intIdx - 1
                End If
            End If

            If intListValue <> 8 Then
                intIdx = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue("8"))
                If intIdx <> -1 Then
                    lstStatus.Items.RemoveAt(intIdx)
                End If
            End If

        End If

        ds.Dispose()
        ds = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Builds the fixed update-type list; the values are the codes Update_Click maps to audit
    ''' actions. The list order differs from value order, so selection goes through FindByValue.
    ''' </summary>
    Function Set_UpdateTypes(ByVal intListValue As Integer) As Boolean

        Dim intIdx As Integer = 0

        lstUpdateType.Items.Add(New ListItem("Comments", "1"))
        lstUpdateType.Items.Add(New ListItem("Confidential Comments", "7"))
        lstUpdateType.Items.Add(New ListItem("Meeting", "9"))
        lstUpdateType.Items.Add(New ListItem("Response to Requestors", "2"))
        lstUpdateType.Items.Add(New ListItem("Resolve and Close", "3"))
        lstUpdateType.Items.Add(New ListItem("Resolve and Close Linked Records", "10"))
        lstUpdateType.Items.Add(New ListItem("Send Email", "4"))
        If blnEnableFax = True Then lstUpdateType.Items.Add(New ListItem("Send Fax", "5"))
        lstUpdateType.Items.Add(New ListItem("Telephone Call", "8"))
        lstUpdateType.DataBind()

        If intListValue <> 0 Then
            intIdx = lstUpdateType.Items.IndexOf(lstUpdateType.Items.FindByValue(intListValue.ToString))
            If intIdx <> -1 Then lstUpdateType.SelectedIndex = intIdx
        End If

        Return True

    End Function

    ''' <summary>
    ''' Fills the resolver list for one queue: a "{ Select Below }" entry with value 0, then queue
    ''' users sorted by first and last name. A user ID that is not numeric is listed with value 0.
    ''' </summary>
    Function Set_QueueUsers(ByVal intQueueID As Integer, ByVal intListValue As Integer) As Boolean

        Dim myDataReader As SqlClient.SqlDataReader
        Dim intUserID As Integer = 0
        Dim intIdx As Integer = 0
        Dim strFirstname As String = String.Empty
        Dim strLastname As String = String.Empty
        Dim strUser As String = String.Empty
        Dim db As Database = New SqlDatabase(strConnect)

        strSQL = "Select tbl_QueueUsers.UserID, tbl_Users.Username, tbl_Users.FirstName, tbl_Users.LastName " & _
                 "From tbl_QueueUsers Inner Join tbl_Users On tbl_QueueUsers.UserID = tbl_Users.UserID " & _
                 "Where QueueID = " & intQueueID.ToString & " Order By tbl_Users.FirstName, tbl_Users.LastName"

        myDataReader = db.ExecuteReader(CommandType.Text, strSQL)

        lstResolvedBy.Items.Add(New ListItem("{ Select Below }", "0"))

        While myDataReader.Read
            If IsNumeric(myDataReader("UserID")) Then
                intUserID = CInt(myDataReader("UserID"))
            Else
                intUserID = 0
            End If

            strUser = ""

            If IsDBNull(myDataReader("FirstName")) = False Then
                strFirstname = CStr(myDataReader("FirstName"))
            Else
                strFirstname = ""
            End If
            If IsDBNull(myDataReader("LastName")) = False Then
                strLastname = CStr(myDataReader("LastName"))
            Else
                strLastname = ""
            End If

            ' Missing name parts become empty, so a user with neither name is listed as a single
            ' space.
            strUser = strFirstname + " " + strLastname

            lstResolvedBy.Items.Add(New ListItem(strUser, intUserID.ToString))
        End While

        myDataReader.Close()
        myDataReader = Nothing

        lstResolvedBy.DataBind()

        If intListValue <> 0 Then
            intIdx = lstResolvedBy.Items.IndexOf(lstResolvedBy.Items.FindByValue(intListValue.ToString))
            If intIdx <> -1 Then
                lstResolvedBy.SelectedIndex = intIdx
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Binds all closure types sorted by name, then inserts the value-0 placeholder at the top. It
    ''' is inserted after DataBind because binding replaces the list items.
    ''' </summary>
    Function Set_ClosureType(ByVal intListValue As Integer) As Boolean

        Dim intIdx As Integer = 0
        Dim db As Database = New SqlDatabase(strConnect)
        Dim ds As DataSet = New DataSet()

        strSQL = "Select tbl_ClosureType.ClosureTypeID, tbl_ClosureType.ClosureType " & _
                 "From tbl_ClosureType Order By ClosureType"

        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstClosureType.DataSource = ds.Tables(0).DefaultView
        lstClosureType.DataValueField = "ClosureTypeID"
        lstClosureType.DataTextField = "ClosureType"
        lstClosureType.DataBind()
        lstClosureType.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            intIdx = lstClosureType.Items.IndexOf(lstClosureType.Items.FindByValue(intListValue.ToString))
            If intIdx <> -1 Then
                lstClosureType.SelectedIndex = intIdx
            End If
        End If

        ds.Dispose()
        ds = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Loads the stored status ID and title for a call into the ByRef arguments. If no row matches,
    ''' the arguments keep their previous values.
    ''' </summary>
    Sub Get_CallStatus(ByVal intCallID As Integer, ByRef intCallStatusID As Integer, ByRef strCallStatusTitle As String)

        Dim myDataReader As SqlClient.SqlDataReader
        Dim db As Database = New SqlDatabase(strConnect)
        Dim intRecCount As Integer = 0

        strSQL = "SELECT tbl_Calls.CallID, tbl_Calls.CallStatusID, tbl_CallStatus.CallStatusTitle " & _
                 "FROM tbl_Calls Inner Join tbl_CallStatus On tbl_Calls.CallStatusID = tbl_CallStatus.CallStatusID " & _
                 "WHERE CallID = " & intCallID.ToString

        myDataReader = db.ExecuteReader(CommandType.Text, strSQL)

        intRecCount = 0

        If myDataReader.Read Then
            intRecCount = intRecCount + 1
            intCallStatusID = CInt(myDataReader("CallStatusID"))
            strCallStatusTitle = CStr(myDataReader("CallStatusTitle"))
        End If

        myDataReader.Close()
        myDataReader = Nothing

    End Sub

    ''' <summary>
    ''' Unlike Get_CallStatus, this resets the outputs to 0 and "" first. Because of the inner join,
    ''' a call whose ClosureTypeID has no matching type row also returns 0 and "".
    ''' </summary>
    Sub Get_CallClosureType(ByVal intCallID As Integer, ByRef intCallClosureTypeID As Integer, ByRef strCallClosureType As String)

        Dim myDataReader As SqlClient.SqlDataReader
        Dim db As Database = New SqlDatabase(strConnect)
        Dim intRecCount As Integer = 0

        intCallClosureTypeID = 0
        strCallClosureType = ""

        strSQL = "SELECT tbl_Calls.CallID, tbl_Calls.ClosureTypeID, tbl_ClosureType.ClosureType " & _
                 "FROM tbl_Calls Inner Join tbl_ClosureType On tbl_Calls.ClosureTypeID = tbl_ClosureType.ClosureTypeID " & _
                 "WHERE CallID = " & intCallID.ToString

        myDataReader = db.ExecuteReader(CommandType.Text, strSQL)

        intRecCount = 0

        If myDataReader.Read Then
            intRecCount = intRecCount + 1
            intCallClosureTypeID = CInt(myDataReader("ClosureTypeID"))
            strCallClosureType = CStr(myDataReader("ClosureType"))
        End If

        myDataReader.Close()
        myDataReader = Nothing

    End Sub

    ''' <summary>
    ''' Replaces the call's Solution through a parameter, with Nothing stored as "". It returns True
    ''' when a row changed. SysReplication is set to the site's bit, for example site 3 gives 2^3 =
    ''' 8.
    ''' </summary>
    Function Update_CallSolution(ByVal intCallID As Integer, ByVal intSiteID As Integer, ByVal strCallSolution As String) As Boolean

        Dim db As Database = New SqlDatabase(strConnect)
        Dim strSQL As String
        Dim intSysReplication As Integer

        intSysReplication = Math.Pow(2, intSiteID)

        strSQL = "UPDATE tbl_Calls Set SysReplication = " & intSysReplication.ToString & _
                 ", Solution = @Solution" & _
                 " WHERE CallID = " & intCallID.ToString

        Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@Solution", DbType.String, If(strCallSolution, ""))

        If db.ExecuteNonQuery(cmd) > 0 Then
            Update_CallSolution = True
        Else
            Update_CallSolution = False
        End If

        db = Nothing

    End Function

    ''' <summary>
    ''' Sets the closure type and the site's SysReplication bit; returns True when the call row
    ''' exists.
    ''' </summary>
    Function Update_ClosureType(ByVal intCallID As Integer, ByVal intSiteID As Integer, ByVal intClosureTypeID As Integer) As Boolean

        Dim db As Database = New SqlDatabase(strConnect)
        Dim strSQL As String = String.Empty
        Dim intSysReplication As Integer = 0

        intSysReplication = Math.Pow(2, intSiteID)

        strSQL = "UPDATE tbl_Calls Set SysReplication = " & intSysReplication.ToString & _
                 ", ClosureTypeID = " & intClosureTypeID.ToString & _
                 " WHERE CallID = " & intCallID.ToString

        If db.ExecuteNonQuery(CommandType.Text, strSQL) > 0 Then
            Update_ClosureType = True
        Else
            Update_ClosureType = False
        End If

        db = Nothing

    End Function

    ''' <summary>
    ''' Sets ResUserID and the site's SysReplication bit; returns True when a row changed.
    ''' </summary>
    Function Update_ResolvedBy(ByVal intCallID As Integer, ByVal intSiteID As Integer, ByVal intResolvedByID As Integer) As Boolean

        Dim db As Database = New SqlDatabase(strConnect)
        Dim strSQL As String = String.Empty
        Dim intSysReplication As Integer = 0

        intSysReplication = Math.Pow(2, intSiteID)

        strSQL = "UPDATE tbl_Calls Set SysReplication = " & intSysReplication.ToString & _
                 ", ResUserID = " & intResolvedByID.ToString & _
                 " WHERE CallID = " & intCallID.ToString

        If db.ExecuteNonQuery(CommandType.Text, strSQL) > 0 Then
            Update_ResolvedBy = True
        Else
            Update_ResolvedBy = False
        End If

        db = Nothing

    End Function

    ''' <summary>
    ''' Writes the new status and the site bit. The closing fields are added when the posted
    ''' lstStatus value is 3 (for Update_Click, the same value as intCallStatusID): PerformedOn,
    ''' Closed set to now, and ResUserID. It always returns True, whether or not a row changed.
    ''' </summary>
    Function Update_CallStatus(ByVal intCallID As Integer, ByVal intSiteID As Integer, ByVal intCallStatusID As Integer, ByVal intResolvedByID As Integer, ByVal strPerformedOn As String) As Boolean

        Dim db As Database = New SqlDatabase(strConnect)
        Dim strSQL As String = String.Empty
        Dim intSysReplication As Integer = 0

        intSysReplication = Math.Pow(2, intSiteID)

        strSQL = "UPDATE tbl_Calls Set SysReplication = " & _
                 intSysReplication.ToString & ", CallStatusID = " & intCallStatusID.ToString

        If IsNumeric(lstStatus.Value) Then
            If CInt(lstStatus.Value) = 3 Then
                strSQL = strSQL & ", PerformedOn = '" & strPerformedOn & "', Closed = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', ResUserID = " & intResolvedByID
            End If
        End If

        strSQL = strSQL & " WHERE CallID = " & intCallID.ToString

        db.ExecuteNonQuery(CommandType.Text, strSQL)

        db = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Returns the call's queue ID, or 0 when the call does not exist or the column is null.
    ''' </summary>
    Function Get_QueueID(ByVal intCallID As Integer) As Integer

        Dim db As Database = New SqlDatabase(strConnect)
        Dim myDataReader As SqlClient.SqlDataReader
        Dim strSQL As String = "SELECT QueueID FROM tbl_Calls WHERE CallID = " & intCallID.ToString

        Get_QueueID = 0
        myDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        If myDataReader.Read Then
            If IsDBNull(myDataReader("QueueID")) = False Then Get_QueueID = CInt(myDataReader("QueueID"))
        End If

        myDataReader.Close()
        myDataReader = Nothing

    End Function

    ''' <summary>
    ''' Applies the posted form to the call in hdnCallID. It writes the main audit entry and commits
    ''' attachments. A status change is logged and, for a move into status 3, the parent call is
    ''' notified. The solution may be updated, and closing runs confirmation, closure type and
    ''' resolver steps. Billing is saved and the lock released. intAttActionCount is ByRef: 0 means
    ''' commit this update's new uploads, and on return it holds the entry number that received
    ''' them, for the bulk loop.
    ''' </summary>
    Sub Update_Click(Optional ByRef intAttActionCount As Integer = 0)

        Dim intQueueID As Integer = 0
        Dim intType As Integer = 0
        Dim strName As String = String.Empty
        Dim intCallID As Integer = 0
        Dim intUserID As Integer = 0
        Dim strHours As String = String.Empty
        Dim strMins As String = String.Empty
        Dim strSec As String = String.Empty
        Dim intActionID As Integer = 0
        Dim strMailUpdateID As String = String.Empty
        Dim strMailTo As String = String.Empty
        Dim strMailCc As String = String.Empty
        Dim strMailBcc As String = String.Empty
        Dim strMailSubject As String = String.Empty
        Dim intNewCallStatusID As Integer = 0
        Dim strPerformedOn As String = String.Empty
        Dim strCallStatus As String = ""
        Dim intResolvedBy As Integer = 0
        Dim strCallSolution As String = String.Empty
        Dim strMailTemp As String = String.Empty
        Dim strMailBody As String = String.Empty
        Dim strSolutionTemp As String = String.Empty
        Dim strColor As String
        Dim notifyOnClose As Boolean = False
        Dim intSecActionCount As Integer = 0
        Dim intDuration As Integer = 0
        Dim strBillHTML As String = String.Empty
        Dim strClosureType As String = String.Empty
        Dim intClosureTypeID As Integer = 0
        Dim newActionDetails As New ActionDetails
        newActionDetails.ConnectionString = strConnect
        Dim intUnObtrusive As Integer = 0

        ' When the setting is on, carriage returns in the mailed body become <br>. strMailBody
        ' keeps the original text, so solution updates are not changed.
        intUnObtrusive = 0
        If oGlobalSettings.UpdateBodyCRTOBR = True Then intUnObtrusive = 1
        If intUnObtrusive <> 1 Then intUnObtrusive = 0

        intCallID = CInt(hdnCallID.Value)

        ' Rechecked on every postback, because hdnCallID comes from the client.
        If oSecurityCheck.CheckCall(intCallID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
            Server.Transfer("denied.aspx")
        End If

        strMailUpdateID = updateguid.Value

        intType = CInt(lstUpdateType.Value)

        ' Only update types 4 and 5 have a To address. Cc and Bcc are taken for every type.
        If intType = 4 Or intType = 5 Then
            strMailTo = txtTo.Text
        Else
            strMailTo = ""
        End If
        strMailCc = txtCc.Text
        strMailBcc = txtBcc.Text
        ' The call tag is appended to every subject, for example prefix "[" and suffix "]" on call
        ' 42 turn "Printer" into "Printer [42]". CheckSubject strips such tags when quoting.
        strMailSubject = txtSubject.Text & " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix

        intNewCallStatusID = CInt(lstStatus.Value)
        strCallStatus = lstStatus.Items(lstStatus.SelectedIndex).Text

        ' Read from the form as posted. The disabled resolver list still yields a selected item
        ' from view state.
        intResolvedBy = CInt(lstResolvedBy.SelectedItem.Value)
        intClosureTypeID = CInt(lstClosureType.Value)
        strClosureType = lstClosureType.Items(lstClosureType.SelectedIndex).Text
        ' Bad or empty input falls back to the current time, so strPerformedOn is always a
        ' "yyyy/MM/dd HH:mm:ss" string. strBillHTML keeps that value for Update_CallStatus.
        strPerformedOn = oDateFormat.CorrectFormat(Trim(txtPerformedOn.Text), True)
        If IsDate(strPerformedOn) Then
            strPerformedOn = Format(CDate(strPerformedOn), "yyyy/MM/dd HH:mm:ss")
        Else
            strPerformedOn = Format(Now(), "yyyy/MM/dd HH:mm:ss")
        End If
        strBillHTML = strPerformedOn

        strHours = lstHours.SelectedItem.Value
        strMins = lstMins.SelectedItem.Value
        strSec = lstSec.SelectedItem.Value
        ' Duration in seconds, for example 1 hour, 30 minutes and 15 seconds give 3600 + 1800 + 15
        ' = 5415.
        intDuration = (3600 * CInt(Int(strHours))) + (60 * CInt(Int(strMins))) + CInt(Int(strSec))

        strMailTemp = txtHTMLDocument.Value

        strSolutionTemp = ""
        strMailBody = strMailTemp
        strCallSolution = ""

        If intUnObtrusive = 1 Then
            strMailTemp = Replace(strMailTemp, vbCr, "<br>")
        End If

        'This routine gathers information for the email notification

        oCallDetails.CallID = intCallID
        ' The call and its queue are reloaded here. The queue supplies the queue signature and the
        ' closed subject and message used below.
        oCallDetails.GetCallDetails()
        intQueueID = oCallDetails.QueueID

        oQueueDetails.QueueID = intQueueID
        oQueueDetails.GetQueueDetails()


        ' Maps the update type to the audit ActionID and text, and decides whether the signature
        ' path applies (notifyOnClose). Type 10 has no case, so it leaves ActionID 0 and an empty
        ' text.
        Select Case intType
            Case 1
                intActionID = 14
                strName = "Comments added to " & CStr(oGlobalSettings.SysLabels("SysLabel1"))
                notifyOnClose = False
            Case 2
                intActionID = 15
                strName = "Response sent to requestor(s)"
                notifyOnClose = True
            Case 3
                intActionID = 16
                strName = CStr(oGlobalSettings.SysLabels("SysLabel1")) + " resolved and closed by " + lstResolvedBy.SelectedItem.Text
                ' With EmailResolveAndClose 1 or 2 the update takes the signature path; with 2,
                ' the text records that it is part of the close confirmation. Other values log
                ' that it was not sent.
                If intEmailResolveAndClose = 1 Or intEmailResolveAndClose = 2 Then
                    notifyOnClose = True
                    If intEmailResolveAndClose = 2 Then strName = strName + ". (Included in 'Close Confirmation')"
                Else
                    strName = strName + ". (This was not sent out due to configuration settings)"
                    notifyOnClose = False
                End If
            Case 4
                intActionID = 26
                strName = "Email Sent"
                notifyOnClose = True
            Case 5
                intActionID = 80
                strName = "Fax Sent"
                notifyOnClose = False
            Case 7
                intActionID = 78
                strName = "Confidential Comments added to " + CStr(oGlobalSettings.SysLabels("SysLabel1"))
                notifyOnClose = False
            Case 8
                intActionID = 79
                strName = "Telephone Call recorded against " + CStr(oGlobalSettings.SysLabels("SysLabel1"))
                notifyOnClose = False
            Case 9
                intActionID = 89
                strName = "Meeting recorded against " + CStr(oGlobalSettings.SysLabels("SysLabel1"))
                notifyOnClose = False
        End Select

        ' For the signature path, option 1 uses the queue signature and option 2 the user's. Each
        ' either replaces the [SIGNATURE] marker or is appended to the HTML; option 3 only removes
        ' the marker. Without the signature path, any marker is simply removed.
        If notifyOnClose = True Then
            If rbSig1.Checked = True Then
                If InStr(strMailTemp, "[SIGNATURE]") <> 0 Then
                    strMailTemp = Replace(strMailTemp, "[SIGNATURE]", oQueueDetails.QueueSignature, 1, -1, CompareMethod.Text)
                Else
                    strMailTemp = oMailUtil.AppendToHTML(strMailTemp, oQueueDetails.QueueSignature)
                End If
            End If

            If rbSig2.Checked = True Then
                If InStr(strMailTemp, "[SIGNATURE]") <> 0 Then
                    strMailTemp = Replace(strMailTemp, "[SIGNATURE]", oUserDetails.Signature, 1, -1, CompareMethod.Text)
                Else
                    strMailTemp = oMailUtil.AppendToHTML(strMailTemp, oUserDetails.Signature)
                End If
            End If

            If rbSig3.Checked = True Then
                If InStr(strMailTemp, "[SIGNATURE]") <> 0 Then
                    strMailTemp = Replace(strMailTemp, "[SIGNATURE]", "", 1, -1, CompareMethod.Text)
                End If
            End If
        Else
            If InStr(strMailTemp, "[SIGNATURE]") <> 0 Then
                strMailTemp = Replace(strMailTemp, "[SIGNATURE]", "", 1, -1, CompareMethod.Text)
            End If
        End If

        ' Placeholders are only expanded when oMailUtil can load the call. Otherwise subject and
        ' bodies go into the audit entry as written.
        If oMailUtil.GetCallDetails(intCallID) = True Then
            strMailSubject = oMailUtil.ParseMailText(strMailSubject, intRegionID, True)
            strMailTemp = oMailUtil.ParseMailText(strMailTemp, intRegionID, True)
            strMailBody = oMailUtil.ParseMailText(strMailBody, intRegionID, True)
        End If

        If oGlobalSettings.VersaSurveys = True Then
            strMailTemp = oMailUtil.ApplySurveyCheckSum(strMailTemp, oGlobalSettings.VersaSurveyURL, intCallID)
        End If

        ' Keeps the final body of the main update, because strMailTemp is reused for the parent
        ' notice and the close confirmation. The parent notice later takes its body from here.
        strColor = strMailTemp

        intUserID = CType(Session("HD_User"), UserDetails).UserID

        ' Update_AuditLog returns the new entry's number. Attachments, review marks and billing
        ' attach to the entry whose number is held in intSecActionCount.
        intSecActionCount = newActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intUserID, strName, "", strMailTo, strMailCc, strMailBcc, strMailSubject, strMailTemp, strPerformedOn, intDuration, intResolvedBy, 1, 1, strGeoLocation)

        ' Uploads under the update GUID are committed to this entry, except for a
        ' resolve-and-close with setting 2, where they go to the close confirmation instead. A
        ' non-zero intAttActionCount means a bulk copy for this call, so the call ID is passed
        ' instead of -1.
        If intType = 3 Then 'Call Resolved
            If intEmailResolveAndClose <> 2 Then
                If intAttActionCount = 0 Then
                    newActionDetails.CommitAttachments(strMailUpdateID, intSecActionCount, -1)
                    intAttActionCount = intSecActionCount
                Else
                    newActionDetails.CommitAttachments(strMailUpdateID, intSecActionCount, intCallID)
                End If
            End If
        Else
            If intAttActionCount = 0 Then
                newActionDetails.CommitAttachments(strMailUpdateID, intSecActionCount, -1)
                intAttActionCount = intSecActionCount
            Else
                newActionDetails.CommitAttachments(strMailUpdateID, intSecActionCount, intCallID)
            End If
        End If

        ' Flags the main update entry for review; the other arguments are fixed by this page.
        If cboxForReview.Checked = True Then
            Dim objSystemTools As New SystemTools
            objSystemTools.ConnectionString = strConnect
            objSystemTools.MarkForReview(intSecActionCount, 3, 1, True)
        End If

        ' Must run after the audit entry and before Update_CallStatus, so intCallStatusID holds
        ' the stored status that the change check and the audit text compare against.
        Call Get_CallStatus(intCallID, intCallStatusID, strCallStatusTitle)

        If intNewCallStatusID <> intCallStatusID Then

            ' Leaving status 5 pushes the due date forward by the time since the last
            ' status-change entry. A zero result, meaning no such entry, skips it. The due-date
            ' change is logged only when the update succeeds.
            If intCallStatusID = 5 Then
                Dim datTotalUpdateDueDate As DateTime = ReCalcDueDateFromStalledDate(intCallID, oCallDetails.DueDate)
                If datTotalUpdateDueDate <> #12:00:00 AM# Then
                    If UpdateCallDueDate(intCallID, intSiteID, datTotalUpdateDueDate) Then

                    strName = "Due Date updated from " & oCallDetails.DueDate.ToString & " to " & datTotalUpdateDueDate.ToString
                    intActionID = 5
                    newActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intUserID, strName, "", "", "", "", oCallDetails.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
                    End If

                End If
            End If

            ' The status is written before its audit entry; Update_CallStatus returns True
            ' whatever happened.
            Call Update_CallStatus(intCallID, intSiteID, intNewCallStatusID, intResolvedBy, strBillHTML)
            strName = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Status changed from " & strCallStatusTitle & " to " & strCallStatus
            intActionID = 17
            newActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intUserID, strName, "", "", "", "", oCallDetails.Problem, "", "", 0, 0, 1, 1, strGeoLocation)

            ' The parent is written to only on the transition into status 3, and only when the call
            ' has a parent and the notify value is positive. A NotifyParentCall value of 1 passes notify flag 1; any
            ' other positive value logs the entry with flag 0.
            If intCallStatusID <> 3 And intNewCallStatusID = 3 Then
                If IsNumeric(hdnCallPID.Value) = True And IsNumeric(hdnNotifyParentCall.Value) = True Then
                    If oCallDetails.CallPID > 0 And CInt(hdnNotifyParentCall.Value) > 0 Then
                        Dim intNotifyParentCall As Integer = 0
                        strMailSubject = "Child record has been set to " & strCallStatus
                        strMailTemp = "The " & CStr(oGlobalSettings.SysLabels("SysLabel1")) & " " & intCallID.ToString & " has been set to " & strCallStatus
                        strName = strMailTemp
                        strMailTemp = strColor
                        intActionID = 32
                        If CInt(hdnNotifyParentCall.Value) = 1 Then
                            intNotifyParentCall = 1
                        Else
                            intNotifyParentCall = 0
                        End If
                        newActionDetails.Update_AuditLog(oCallDetails.CallPID, 0, intSiteID, intActionID, intUserID, strName, "", "", "", "", strMailSubject, strMailTemp, "", 0, 0, 1, intNotifyParentCall, strGeoLocation)
                    End If
                End If
            End If

        End If

        ' Appends the original body (without <br> conversion or signature) to the Solution loaded
        ' at the start, joined by CRLF. It is logged only when the update reports a changed row.
        If cboxAddToSolution.Checked = True Then 'Commit the solution comments to the solutions area
            strSolutionTemp = oCallDetails.Solution
            strCallSolution = strSolutionTemp + vbCrLf + strMailBody
            If Update_CallSolution(intCallID, intSiteID, strCallSolution) = True Then
                strName = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " " & CStr(oGlobalSettings.SysLabels("SysLabel7")) & " changed from " & strSolutionTemp & " to " & strCallSolution
                intActionID = 11
                newActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intUserID, strName, "", "", "", "", oCallDetails.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If
        End If

        ' Replaces the solution with the body. If both boxes are ticked, this runs second and
        ' wins, but both audit texts start from the Solution loaded before either update.
        If cboxSetAsSolution.Checked = True Then 'Override the existing solution comments
            strSolutionTemp = oCallDetails.Solution
            strCallSolution = strMailBody
            If Update_CallSolution(intCallID, intSiteID, strCallSolution) = True Then
                strName = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " " & CStr(oGlobalSettings.SysLabels("SysLabel7")) & " changed from " & strSolutionTemp & " to " & strCallSolution
                intActionID = 11
                newActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intUserID, strName, "", "", "", "", oCallDetails.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If
        End If

        ' Closing steps run for a resolve-and-close update or for any update whose new status is
        ' 3.
        If intType = 3 Or intNewCallStatusID = 3 Then 'Resolve and Close

            ' The confirmation uses the queue's closed subject and message. An empty closed
            ' subject gives an empty subject without the call tag.
            If cboxCloseConfirmation.Checked = True Then 'close confirmation
                If oQueueDetails.ClosedSubject <> "" Then
                    strMailSubject = oQueueDetails.ClosedSubject + " " + oGlobalSettings.CallTagPrefix + intCallID.ToString + oGlobalSettings.CallTagSuffix
                Else
                    strMailSubject = ""
                End If
                strMailTemp = oQueueDetails.ClosedMessage
                If oMailUtil.GetCallDetails(intCallID) = True Then
                    strMailSubject = oMailUtil.ParseMailText(strMailSubject, intRegionID, True)
                    strMailTemp = oMailUtil.ParseMailText(strMailTemp, intRegionID, True)
                End If
                If oGlobalSettings.VersaSurveys = True Then
                    strMailTemp = oMailUtil.ApplySurveyCheckSum(strMailTemp, oGlobalSettings.VersaSurveyURL, intCallID)
                End If
                ' Setting 2 folds the original resolve comments into the confirmation at the
                ' [RESOLVE_AND_CLOSE_COMMENTS] token.
                If intType = 3 And intEmailResolveAndClose = 2 Then
                    strMailTemp = Replace(strMailTemp, "[RESOLVE_AND_CLOSE_COMMENTS]", strMailBody, 1, -1, CompareMethod.Text)
                End If
                intActionID = 22
                strName = CStr(oGlobalSettings.SysLabels("SysLabel1")) + " closed confirmation"

                intSecActionCount = newActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intUserID, strName, "", "", "", "", strMailSubject, strMailTemp, "", 0, 0, 1, 1, strGeoLocation)
                ' This is where attachments go when the main update skipped them.
                ' intSecActionCount now points at the confirmation, so billing below also attaches
                ' to it.
                If intType = 3 And intEmailResolveAndClose = 2 Then
                    If intAttActionCount = 0 Then
                        newActionDetails.CommitAttachments(strMailUpdateID, intSecActionCount, -1)
                        intAttActionCount = intSecActionCount
                    Else
                        newActionDetails.CommitAttachments(strMailUpdateID, intSecActionCount, intCallID)
                    End If
                End If
            End If

            ' The old type is read before the update, for the audit text. An unmatched type is
            ' shown as "Not Assigned", for example a change from 0 to a real type.
            Call Get_CallClosureType(intCallID, intCallClosureTypeID, strCallClosureType)
            If intCallClosureTypeID <> intClosureTypeID Then

                If strCallClosureType = "" Then
                    strCallClosureType = "Not Assigned"
                End If

                strName = CStr(oGlobalSettings.SysLabels("SysLabel31")) & " changed from " & strCallClosureType & " to " & strClosureType
                intActionID = 82
                newActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intUserID, strName, "", "", "", "", oCallDetails.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
                Call Update_ClosureType(intCallID, intSiteID, intClosureTypeID)

            End If

            ' Always rewritten when closing, whether or not the resolver changed.
            Call Update_ResolvedBy(intCallID, intSiteID, intResolvedBy)

        End If

        Select Case intBillingModule
            Case 1
                ' Receives the last entry number captured: the main update, or the close
                ' confirmation when that ran.
                Call Update_BillingDetails1(intSecActionCount, oCallDetails, intSiteID)
            Case Else
        End Select

        ' Releases the lock taken on first load by writing 0, under the same nounlock test.
        If Request.QueryString("nounlock") <> "1" Then
            Call Lock_Unlock_Call(intCallID, 0)
        End If

    End Sub

    Function UpdateCallDueDate(ByVal intCallID As Integer, ByVal intSiteID As Integer, ByVal datDueDate As DateTime) As Boolean

        Dim db As Database
        Dim strSQL As String = ""
        Dim intRowsAffected As Integer = 0
        Dim intSysReplication As Integer = 0
        Dim blnUpdated As Boolean = False

        intSysReplication = Math.Pow(2, intSiteID)

        db = New SqlDatabase(strConnect)

        ' Also clears DueDateNotification and stamps LastUpdated. The escalation triggers are
        ' cleared only when the call row itself was updated.
        strSQL = "UPDATE tbl_Calls SET DueDateNotification = 0, DueDate = '" & Format(datDueDate, "yyyy/MM/dd HH:mm:ss") & _
                 "', SysReplication = " & intSysReplication.ToString & ", LastUpdated = '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & _
                 "' WHERE CallID = " & intCallID.ToString

        Try
            intRowsAffected = db.ExecuteNonQuery(CommandType.Text, strSQL)
        Catch ex As Exception

        End Try

        If intRowsAffected > 0 Then

            strSQL = "UPDATE tbl_CallEscalations Set Trigger1 = 0, Trigger2 = 0, Trigger3 = 0, Trigger4 = 0, " & _
                    "Trigger5 = 0, Trigger6 = 0, Trigger7 = 0, Trigger8 = 0, Trigger9 = 0, Trigger10 = 0, " & _
                    "SysReplication = " & intSysReplication.ToString & " WHERE CallID = " & intCallID.ToString

            Try
                intRowsAffected = intRowsAffected + db.ExecuteNonQuery(CommandType.Text, strSQL)
            Catch ex As Exception

            End Try

        End If

        db = Nothing

        ' True when the call row changed (a call may have no escalation row).
        ' Exceptions from either statement are swallowed, and they leave the count short.
        If intRowsAffected > 0 Then
            blnUpdated = True
        End If

        Return blnUpdated

    End Function

    ''' <summary>
    ''' Copies the form into the template object and saves it, returning the save result. The last
    ''' ticked signature option wins, and a closure type is kept only for status 3.
    ''' </summary>
    Function Manage_Template() As Integer

        oCallUpdateTemplateDetails.TemplateID = CInt(txtTemplateID.Value)
        oCallUpdateTemplateDetails.TemplateName = txtTemplateName.Text
        oCallUpdateTemplateDetails.UpdateTypeID = CInt(lstUpdateType.Value)
        oCallUpdateTemplateDetails.CallStatusID = CInt(lstStatus.Value)
        oCallUpdateTemplateDetails.MailTo = txtTo.Text
        oCallUpdateTemplateDetails.MailCc = txtCc.Text
        oCallUpdateTemplateDetails.MailBcc = txtBcc.Text
        oCallUpdateTemplateDetails.Subject = txtSubject.Text
        oCallUpdateTemplateDetails.Body = txtHTMLDocument.Value
        oCallUpdateTemplateDetails.SignatureID = 0
        If rbSig1.Checked Then oCallUpdateTemplateDetails.SignatureID = 0
        If rbSig2.Checked Then oCallUpdateTemplateDetails.SignatureID = 1
        If rbSig3.Checked Then oCallUpdateTemplateDetails.SignatureID = 2
        ' CInt(True) is -1 in VB, so a ticked box stores -1; the load path accepts any non-zero
        ' value.
        oCallUpdateTemplateDetails.CommentsToSolution = CInt(cboxAddToSolution.Checked)
        oCallUpdateTemplateDetails.ClosedConfirmation = cboxCloseConfirmation.Checked
        If CDbl(lstStatus.Value) = 3 Then
            oCallUpdateTemplateDetails.ClosureTypeID = CInt(lstClosureType.Value)
        Else
            oCallUpdateTemplateDetails.ClosureTypeID = 0
        End If

        Return oCallUpdateTemplateDetails.SetCallTemplateDetails

    End Function

    ''' <summary>
    ''' Writes intStatus straight into CallLocked: the user's ID locks the call and 0 unlocks it. It
    ''' always returns True.
    ''' </summary>
    Function Lock_Unlock_Call(ByVal intCallID As Integer, ByVal intStatus As Integer) As Boolean

        Dim db As Database = New SqlDatabase(strConnect)

        strSQL = "UPDATE tbl_Calls SET CallLocked = " & intStatus.ToString & _
                 " WHERE CallID = " & intCallID.ToString

        db.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True

    End Function

    Function Update_BillingDetails1(ByVal intActionCount As Integer, ByVal objCallDetails As CallDetails, ByVal intSiteID As Integer) As Boolean
        ' Passes the page's global settings along with the entry number the billing rows belong
        ' to.
        Return vBillingModule.Update_BillingDetails(intActionCount, objCallDetails, oGlobalSettings, intSiteID)
    End Function

    Function Display_BillingDetails1() As Boolean
        ' Display uses the call loaded on first load.
        Return vBillingModule.Display_BillingDetails(oCallDetails, oGlobalSettings)
    End Function

    ''' <summary>
    ''' True when the call has child calls in statuses 1, 2, 4, 5 or 7, or record-type-1 tasks in
    ''' action statuses 2 to 6. The task query only runs when no child call matched.
    ''' </summary>
    Function Check_Dependencies(ByVal intCallID As Integer) As Boolean

        Dim myDataReader As SqlClient.SqlDataReader
        Dim blnFound As Boolean = False
        Dim intRecCount As Integer = 0
        Dim db As Database = New SqlDatabase(strConnect)

        Check_Dependencies = False

        'call check

        strSQL = "SELECT COUNT(CallID) AS NumRec FROM tbl_Calls " & _
                 "WHERE CallPID = " & intCallID.ToString & " AND CallStatusID IN (1, 2, 4, 5, 7)"

        myDataReader = db.ExecuteReader(CommandType.Text, strSQL)

        If myDataReader.Read Then
            If IsDBNull(myDataReader("NumRec")) = False Then
                intRecCount = CInt(myDataReader("NumRec"))
            End If
        End If
        myDataReader.Close()

        If intRecCount > 0 Then
            blnFound = True
        Else
            strSQL = "SELECT COUNT(TaskID) AS NumRec FROM tbl_Actions " & _
                     "WHERE RecordID = " & intCallID.ToString & " AND RecordTypeID = 1 AND ActionStatusID IN (2, 3, 4, 5, 6)"

            myDataReader = db.ExecuteReader(CommandType.Text, strSQL)

            If myDataReader.Read Then
                If IsDBNull(myDataReader("NumRec")) = False Then
                    intRecCount = CInt(myDataReader("NumRec"))
                End If
            End If
            myDataReader.Close()
        End If

        myDataReader = Nothing
        db = Nothing

        If intRecCount > 0 Then
            blnFound = True
        End If

        Check_Dependencies = blnFound

    End Function

    ''' <summary>
    ''' Shifts the due date by the seconds since the latest status-change entry (ActionID 17,
    ''' written by Update_Click). For example, a last change 7200 seconds ago moves the due date 2
    ''' hours later. It returns midnight of the default date when no entry exists.
    ''' </summary>
    Function ReCalcDueDateFromStalledDate(ByVal intCallID As Integer, ByVal datDueDate As DateTime) As DateTime

        Dim db As Database
        Dim myDataReader As SqlClient.SqlDataReader
        Dim datHoldDate As Date

        db = New SqlDatabase(strConnect)

        strSQL = "SELECT TOP 1 ActionDate FROM tbl_CallAudit " & _
                 "WHERE CallID = " & intCallID.ToString & " AND ActionID = 17 " & _
                 "ORDER BY ActionDate DESC"

        myDataReader = db.ExecuteReader(CommandType.Text, strSQL)

        ReCalcDueDateFromStalledDate = #12:00:00 AM#

        If myDataReader.Read Then
            If IsDBNull(myDataReader("ActionDate")) = False Then
                datHoldDate = CDate(myDataReader("ActionDate"))
                ReCalcDueDateFromStalledDate = DateAdd(DateInterval.Second, DateDiff(DateInterval.Second, datHoldDate, Now), datDueDate)
            End If
        End If

        myDataReader.Close()
        myDataReader = Nothing
        db = Nothing

    End Function

    ''' <summary>
    ''' Clears the unread flag on one audit entry; it always returns True.
    ''' </summary>
    Function MarkedAsRead(ByVal intActionCount As Integer) As Boolean

        Dim db As Database
        Dim strSQL As String = String.Empty

        strSQL = "UPDATE tbl_CallAudit SET IsUnRead = 0 WHERE ActionCount = " + intActionCount.ToString

        If strSQL <> "" Then
            db = New SqlDatabase(strConnect)
            db.ExecuteNonQuery(CommandType.Text, strSQL)
            db = Nothing
        End If

        Return True

    End Function

    ''' <summary>
    ''' Removes the call tag and the task tag for LinkID from a subject, ignoring case. The extended
    ''' check also removes variants with spaces dropped one at a time from the left and, separately,
    ''' from the right. For example "[ 12 ]" also removes "[12 ]" and "[12]", then "[ 12]" and
    ''' "[12]".
    ''' </summary>
    Sub CheckSubject(ByRef Subject As String, ByVal CallID As Integer, ByVal TaskID As Integer)

        Dim strCallTicket As String = String.Empty
        Dim strTaskTicket As String = String.Empty

        strCallTicket = oGlobalSettings.CallTagPrefix & CallID.ToString & oGlobalSettings.CallTagSuffix
        Subject = Replace(Subject, strCallTicket, "", 1, -1, CompareMethod.Text)

        strTaskTicket = oGlobalSettings.TaskTagPrefix & TaskID.ToString & oGlobalSettings.TaskTagSuffix
        Subject = Replace(Subject, strTaskTicket, "", 1, -1, CompareMethod.Text)

        If oGlobalSettings.ExtendedSubjectTagCheck = True Then

            While InStr(strCallTicket, " ", CompareMethod.Text) <> 0
                strCallTicket = Replace(strCallTicket, " ", "", 1, 1, CompareMethod.Text)
                Subject = Replace(Subject, strCallTicket, "", 1, -1, CompareMethod.Text)
            End While

            strCallTicket = oGlobalSettings.CallTagPrefix & CallID.ToString & oGlobalSettings.CallTagSuffix
            While InStr(strCallTicket, " ", CompareMethod.Text) <> 0
                ' Reversing before and after a single-count Replace makes it remove the last space
                ' instead of the first.
                ReverseString(strCallTicket)
                strCallTicket = Replace(strCallTicket, " ", "", 1, 1, CompareMethod.Text)
                ReverseString(strCallTicket)
                Subject = Replace(Subject, strCallTicket, "", 1, -1, CompareMethod.Text)
            End While

            While InStr(strTaskTicket, " ", CompareMethod.Text) <> 0
                strTaskTicket = Replace(strTaskTicket, " ", "", 1, 1, CompareMethod.Text)
                Subject = Replace(Subject, strTaskTicket, "", 1, -1, CompareMethod.Text)
            End While

            strTaskTicket = oGlobalSettings.TaskTagPrefix & TaskID.ToString & oGlobalSettings.TaskTagSuffix
            While InStr(strTaskTicket, " ", CompareMethod.Text) <> 0
                ReverseString(strTaskTicket)
                strTaskTicket = Replace(strTaskTicket, " ", "", 1, 1, CompareMethod.Text)
                ReverseString(strTaskTicket)
                Subject = Replace(Subject, strTaskTicket, "", 1, -1, CompareMethod.Text)
            End While

        End If

    End Sub

    ''' <summary>
    ''' The string is reversed in place through ByRef; a Nothing argument is left unchanged.
    ''' </summary>
    Private Sub ReverseString(ByRef Source As String)

        'reverses a string, an array ArrayList was considered however, string, not a character array was needed

        If IsNothing(Source) = False Then

            Dim SourceArray() As Char = Source.ToCharArray()

            System.Array.Reverse(SourceArray)
            Source = New String(SourceArray)

        End If

    End Sub

End Class
