' Builds and saves a rich-text call or call-template form in a single load handler. On the first
' request it sets up the page for a template, an existing call, a call based on a parent call, an
' archived read-only call or a new call; for CRM-licensed sites, phone-route query parameters
' looked up in PhoneRoutes.xml can prefill or short-circuit that setup. On postback it saves
' through Set_CallTemplateDetails or Update_Click, then locks or unlocks the call and reloads it.
' State passes between requests in hidden fields such as txtTemplateID, hdnSaveMode,
' hdnDisplayMode and hdnUpdate, and within a request in page-level fields such as intCallID,
' intUpdate and blnNewCall. Connection strings are assigned first and the security check runs
' before any call data is read.
Imports System.Web
Imports System.Web.UI
Imports AlreRen.belroLor.Library

Partial Public Class manage_call_rich
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request. The first request ends at Exit Sub after building the form, so the
    ''' save logic at the bottom only runs on postbacks.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Locals for one request; the route and contact values below are filled from the query
        ' string and the phone-route table, then passed on to SetFormToNewCall, Set_ContactDetails
        ' and SetPhoneRouteLog.
        Dim intCreator As Integer = 0
        Dim intSaveMode As Integer = 0
        Dim strCallID As String = String.Empty
        Dim strCreator As String = String.Empty
        Dim strNewCallLoggedDate As String = String.Empty
        Dim blnContactDetails As Boolean = False
        Dim strContactID As String = String.Empty
        Dim strCompanyID As String = String.Empty
        Dim intReqAssetID As Integer = 0
        Dim intOverrideUserEntryMode As Integer = 0
        Dim strRouteKey As String = String.Empty
        Dim strRouteCallerID As String = String.Empty
        Dim strRouteKeyCode As String = String.Empty
        Dim intTemplateID As Integer = 0
        Dim intPhoneRouteTemplateID As Integer = 0
        Dim intUserEntryMode As Integer = 0
        Dim strLocation As String = String.Empty
        Dim strLanguage As String = String.Empty
        Dim blnshowcontacts As Boolean = False
        Dim blnshowkbkeysets As Boolean = False
        Dim blnnocall As Boolean = False
        Dim strmessage As String = String.Empty

        '--- Define Global Variables
        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        blnPriorityDueDateChangedPrompt = oGlobalSettings.PriorityDueDateChangedPrompt
        intEmailRequestors = oGlobalSettings.EmailRequestors
        hdnCRMModuleID.Value = oGlobalSettings.CRMModule

        '--- Execute Common Code Functions
        oCallTemplateDetails.ConnectionString = oGlobalSettings.ConnectionString
        ' Every data helper gets its connection string before first use, because the security
        ' check and the detail loaders below query through them.
        oCallDetails1.ConnectionString = oGlobalSettings.ConnectionString
        oCallDetails2.ConnectionString = oGlobalSettings.ConnectionString
        oQueueDetails1.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        '--- Check Security
        If oSecurityCheck.RunCheck() = True Then
            intUserID = oSecurityCheck.UserID
            ' The security check's user object replaces the one created for the page, so later
            ' lookups use the signed-in user.
            oUserDetails = oSecurityCheck.UserDetails
            ' The session entry HD_User must hold a UserDetails; the cast and property read fail
            ' if it is missing or of another type.
            If CType(Session("HD_User"), UserDetails).TerminalServices Then
                hdnTS.Value = "0"
            Else
                hdnTS.Value = "1"
            End If

        Else
            Response.Redirect("denied.aspx")
        End If
        oDateFormat = New DateFormatTools(strConnect)

        ' The signed-in user's ID is passed to every form setup and assignment call as the
        ' creator.
        intCreator = CType(Session("HD_User"), UserDetails).UserID
        oSystemTools.ConnectionString = strConnect

        '---Get the default key setting to set all textboxes so the user doesnt have to!
        Dim strDefaultKeyLabel As String = String.Empty
        ' Default prompt shown in unselected key lists, e.g. SysLabel8 = "Queue" gives "{ Select
        ' Queue }".
        strDefaultKeyLabel = "{ Select " & oGlobalSettings.SysLabels("SysLabel8") & " }"
        ltDefaultKeyLabel.Text = strDefaultKeyLabel
        ' Starts each request as not-new; only the new-call and parent-call paths below set it to
        ' True.
        blnNewCall = False
        ' The optional custom script is added to the page head on every request, postbacks
        ' included.
        If oGlobalSettings.EnableCustomScripts Then
            Dim scriptElem = New LiteralControl()
            scriptElem.Text = "<script type=""text/javascript"" src=""scripts/custom_manage_call.js""></script>"
            Page.Header.Controls.Add(scriptElem)
        End If

        ' Lookup IDs start at the default call type and zero. The Set_ list calls near the end of
        ' the first-load path read these fields after call or template details have been loaded.
        intCallTypeID = oGlobalSettings.DefaultCallType
        intReceivedByID = 0
        intPriorityID = 0
        intSolutionTypeID = 0
        intUrgencyID = 0
        intRiskID = 0
        intProductTypeID = 0
        intProductID = 0
        intImpactID = 0
        intServiceAreaID = 0
        intSymptomCodeID = 0
        intCauseCodeID = 0
        intUpdate = 0
        ' These hidden fields expose settings to client script as "1" or "0".
        If oGlobalSettings.VersaAssets Then
            hdnVersaAssets.Value = "1"
        Else
            hdnVersaAssets.Value = "0"
        End If
        If oGlobalSettings.FormsModule Then
            hdnFormsModule.Value = "1"
        Else
            hdnFormsModule.Value = "0"
        End If

        If blnPriorityDueDateChangedPrompt = True Then
            hdnPriorityDueDateChangedPrompt.Value = "1"
        Else
            hdnPriorityDueDateChangedPrompt.Value = "0"
        End If

        '--- If not a postback from update button then display call details
        If Page.IsPostBack = False Then
            ' CRM phone-route handling is enabled only when the license key check passes and
            ' CheckModule(15) also returns True; any other result leaves blnIsCRM False.
            Dim blnIsCRM As Boolean = False
            Dim oApplicationLicense As New ApplicationLicense
            oApplicationLicense.ConnectionString = strConnect
            If oApplicationLicense.CheckLicenseKey("") Then
                If oApplicationLicense.CheckModule(15) Then
                    blnIsCRM = True
                End If
            End If
            oApplicationLicense = Nothing

            '--- Code For PhoneRoute Keypress Call Creation
            If blnIsCRM = True Then
                ' An incoming "!" is turned back into "#", since a raw "#" in a URL starts the
                ' fragment and never reaches the server.
                strRouteKeyCode = Request.QueryString("keypress")
                strRouteKeyCode = Replace(strRouteKeyCode, "!", "#", 1, -1, CompareMethod.Text)
                If strRouteKeyCode <> "" Then
                    ' The route table is rebuilt from PhoneRoutes.xml on each first request that
                    ' carries a keypress. Its column order (key, template, userentrytype,
                    ' showcontacts, showkbkeysets, nocall) is what the row.Item(1) to row.Item(5)
                    ' reads below rely on.
                    Dim oxmlDocument As New Xml.XmlDocument()

                    Dim document = HttpContext.Current.Server.MapPath("~/PhoneRoutes.xml")
                    oxmlDocument.Load(document)

                    dtPhoneRoutes.Columns.Add("key", Type.GetType("System.String"))
                    dtPhoneRoutes.Columns.Add("template", Type.GetType("System.Int32"))
                    dtPhoneRoutes.Columns.Add("userentrytype", Type.GetType("System.Int32"))
                    dtPhoneRoutes.Columns.Add("showcontacts", Type.GetType("System.Int32"))
                    dtPhoneRoutes.Columns.Add("showkbkeysets", Type.GetType("System.Int32"))
                    dtPhoneRoutes.Columns.Add("nocall", Type.GetType("System.Int32"))

                    ' The data set is cleared before the table is added, so Tables(0) in the
                    ' lookup below is always this table.
                    dsPhoneRoutes.Tables.Clear()
                    dsPhoneRoutes.Tables.Add(dtPhoneRoutes)

                    GetRoute(oxmlDocument.ChildNodes, 0)
                    ' A key code whose length reaches intRouteKeyPressRejectLength ends the page
                    ' at ClosePhoneRoute.aspx. For example, with a limit of 4, the code "1234" is
                    ' redirected.
                    If strRouteKeyCode.Length >= intRouteKeyPressRejectLength Then
                        Response.Redirect("ClosePhoneRoute.aspx")
                    End If
                End If
                ' Either parameter marks the request as phone-routed. If both are numeric,
                ' reqcontactmode wins: userentrymode=2&reqcontactmode=3 leaves the override at 3.
                If IsNumeric(Request.QueryString("userentrymode")) Or IsNumeric(Request.QueryString("reqcontactmode")) Then
                    blnPhoneRoute = True
                    If IsNumeric(Request.QueryString("userentrymode")) Then intOverrideUserEntryMode = Request.QueryString("userentrymode")
                    If IsNumeric(Request.QueryString("reqcontactmode")) Then
                        intOverrideUserEntryMode = Request.QueryString("reqcontactmode")
                    End If
                    strRouteKey = Request.QueryString("userentry")
                    strRouteCallerID = Request.QueryString("callerid")
                    strRouteKey = Replace(strRouteKey, "!", "#", 1, -1, CompareMethod.Text)
                    strRouteCallerID = Replace(strRouteCallerID, "!", "#", 1, -1, CompareMethod.Text)
                    strLocation = Request.QueryString("location")
                    strLanguage = Request.QueryString("language")
                    ' The route row is looked up only when a keypress code was supplied. Without
                    ' one, the template ID, entry mode and flags all stay at 0 or False.
                    If Not strRouteKeyCode = "" Then
                        If Not strRouteKeyCode = "" Then
                            Dim intRouteNoCall As Integer = 0
                            Dim strFilter As String = String.Empty
                            ' Quotes are doubled for the DataTable.Select expression, so the code
                            ' 1'2 becomes the filter key = '1''2'.
                            strFilter = "key = '" & strRouteKeyCode.Replace("'", "''") & "'"
                            Dim row As DataRow
                            Dim foundRows As DataRow()

                            foundRows = dsPhoneRoutes.Tables(0).Select(strFilter)
                            ' With no matching key nothing is read, and the route values keep
                            ' their defaults.
                            If foundRows.Length = 0 Then
                            Else
                                row = foundRows.GetValue(0)
                                ' Null cells in the route row count as 0. A flag column becomes
                                ' True only when its value is exactly 1.
                                If Not IsDBNull(row.Item(1)) Then
                                    intPhoneRouteTemplateID = CType(row.Item(1), Integer)
                                Else
                                    intPhoneRouteTemplateID = 0
                                End If
                                If Not IsDBNull(row.Item(2)) Then
                                    intUserEntryMode = CType(row.Item(2), Integer)
                                Else
                                    intUserEntryMode = 0
                                End If
                                ' Entry mode 1 treats the caller's entry as a call ID (see the
                                ' call-mode branch), so any route template is dropped. For
                                ' example, template 12 with userentrytype 1 ends as template 0.
                                If intUserEntryMode = 1 Then
                                    intPhoneRouteTemplateID = 0
                                End If

                                Dim introutedefaultshowcontacts As Integer = 0
                                Dim introutedefaultshowkbkeysets As Integer = 0
                                If Not IsDBNull(row.Item(3)) Then
                                    introutedefaultshowcontacts = CType(row.Item(3), Integer)
                                Else
                                    introutedefaultshowcontacts = 0
                                End If
                                If introutedefaultshowcontacts = 1 Then
                                    blnshowcontacts = True
                                End If


                                If Not IsDBNull(row.Item(4)) Then
                                    introutedefaultshowkbkeysets = CType(row.Item(4), Integer)
                                Else
                                    introutedefaultshowkbkeysets = 0
                                End If
                                If introutedefaultshowkbkeysets = 1 Then
                                    blnshowkbkeysets = True
                                End If

                                If Not IsDBNull(row.Item(5)) Then
                                    intRouteNoCall = CType(row.Item(5), Integer)
                                Else
                                    intRouteNoCall = 0
                                End If
                                If intRouteNoCall = 1 Then
                                    blnnocall = True
                                End If


                                ' The route's show-contacts and show-KB-keysets defaults go to the
                                ' client as "0" or "1"; a postback resets both to "0".
                                hdnShowContacts.Value = introutedefaultshowcontacts.ToString
                                hdnShowKBKeySets.Value = introutedefaultshowkbkeysets.ToString

                            End If
                            row = Nothing
                            foundRows = Nothing

                            ' A "no call" route in entry mode 2 records the contact and a route
                            ' log with call ID 0, then redirects to the CRM base URL without
                            ' opening a call. The reqemail parameter is appended only when
                            ' strPhoneRouteReqEmail is non-empty.
                            If blnPhoneRoute = True And blnnocall = True And intUserEntryMode = 2 Then
                                Set_ContactDetails(blnContactDetails, strCompanyID, strContactID, blnPhoneRoute, True, intOverrideUserEntryMode, strRouteKey, strRouteCallerID)
                                SetPhoneRouteLog(intOverrideUserEntryMode, strRouteKey, strRouteKeyCode, strRouteCallerID, 0, intPhoneRouteTemplateID, strLocation, strLanguage, blnshowcontacts, blnshowkbkeysets, blnnocall)
                                Dim strTargetURL As String = String.Empty
                                strTargetURL = strRouteCRMBaseURL

                                If strPhoneRouteReqEmail <> "" Then
                                    strTargetURL = strTargetURL & "&reqemail=" & strPhoneRouteReqEmail
                                End If

                                Response.Redirect(strTargetURL)
                            End If
                        End If

                    End If
                End If
            End If

            Dim strReadOnly As String = String.Empty
            ' Display mode defaults to "1". With that mode, a postback with save mode 2 ends at
            ' close.htm.
            If IsNumeric(Request.QueryString("dmode")) Then
                hdnDisplayMode.Value = Request.QueryString("dmode")
            Else
                hdnDisplayMode.Value = "1"
            End If
            ' A numeric templateid switches the page to template editing. An existing template
            ' sets intUpdate to 1; otherwise the ID becomes -99, which marks a new template.
            If IsNumeric(Request.QueryString("templateid")) Then
                SetDefaultRichText()
                intTemplateID = Request.QueryString("templateid")
                If Get_TemplateDetails(intTemplateID, intCreator) = True Then
                    intUpdate = 1
                Else
                    ' -99 is still numeric, so once stored in txtTemplateID it routes the postback
                    ' into the template branch instead of the call save.
                    intTemplateID = -99
                End If
                ' Call-only features (child call, linking, watchers, billing, archive) are hidden
                ' for templates, and the action log buttons are set with 0.
                SetFormToEditMode()
                SetFormCallAssignment(oCallTemplateDetails.QueueID, oCallTemplateDetails.SkillGroupID, oCallTemplateDetails.UserID, intCreator)
                divChildCall.Visible = False
                divLinkToChild.Visible = False
                divButtonCallWatchers.Visible = False
                ActionLog_Buttons(0)
                vBillingModule.Visible = False
                divArchiveSpacer.Visible = False
                divArchive.Visible = False
                txtStartTime.Value = "Time Logged"
                Title = oGlobalSettings.SysLabels("SysLabel1") & " Template Properties"
                ' Only a new template gets the default key prompts; an existing one keeps the
                ' values Get_TemplateDetails loaded.
                If intTemplateID = -99 Then
                    SetFormDefaultKeys(strDefaultKeyLabel)
                End If
                txtTemplateID.Value = intTemplateID.ToString
            Else
                intTemplateID = 0
            End If

            ' Template ID 0 means call mode; both template outcomes above skip this block.
            If intTemplateID = 0 Then
                divRowTemplateName.Visible = False
                strCallID = Request.QueryString("callid")
                If IsNumeric(Request.QueryString("mode")) Then
                    intMode = Request.QueryString("mode")
                Else
                    intMode = 0
                End If
                ' A phone-routed request always enables contact details. When the route's entry
                ' mode is 1, the caller's entry is used as the call ID in mode 1, which reaches
                ' the Case Else edit path if it is numeric.
                If blnPhoneRoute Then
                    If intUserEntryMode = 1 Then
                        strCallID = strRouteKey
                        intMode = 1
                    End If
                    blnContactDetails = True
                End If
                ' A contactidguid in the query string also turns on contact details, together with
                ' the company GUID.
                If Not Request.QueryString("contactidguid") = "" Then
                    blnContactDetails = True
                    strCompanyID = Request.QueryString("companyidguid")
                    strContactID = Request.QueryString("contactidguid")
                End If

                '--- Load Call Details Into Form

                If Not strCallID = "" And IsNumeric(strCallID) Then
                    intCallID = CInt(strCallID)
                    Dim intResult As Integer = 0
                    ' A result of 0 means no access. Server.Transfer and Response.Redirect both
                    ' end the request, so the Select below is never reached in that case.
                    intResult = oSecurityCheck.CheckCall(intCallID, CType(Session("HD_USER"), UserDetails).UserID)
                    If intResult = 0 Then
                        If oSecurityCheck.IsCallValid Then
                            Server.Transfer("denied.aspx")
                        Else
                            Response.Redirect("SystemMsg.aspx?msgmode=2&callid=" & intCallID.ToString)
                        End If
                    End If
                    ' Modes 2 and 3 start a new call tied to intCallID as its parent ID. Mode 2
                    ' copies the parent's details and assignment; mode 3 starts from default keys.
                    ' Mode -1 opens the call read-only. Any other mode edits the call.
                    Select Case intMode
                        Case 2
                            blnNewCall = True
                            intCallPID = intCallID
                            SetFormToNewCall(False, False, 0, "", "", "", "", "", 0, "", "", strDefaultKeyLabel, intCreator)
                            ' Get_CallDetails fills oCallDetails1 with the parent call. The
                            ' logged-by name is then replaced with the current user, so the new
                            ' call is not shown as logged by the parent's author.
                            Get_CallDetails(intCallPID, 0)
                            intQueueID = oCallDetails1.QueueID
                            oCallDetails1.HDUserFullName = CType(Session("HD_USER"), UserDetails).UserFirstName & " " & CType(Session("HD_USER"), UserDetails).UserLastName
                            lblLoggedBy.Text = oCallDetails1.HDUserFullName
                            SetFormCallAssignment(oCallDetails1.QueueID, oCallDetails1.SkillGroupID, oCallDetails1.UserID, intCreator)
                            txtCallPID.Value = intCallPID.ToString
                        Case 3
                            blnNewCall = True
                            intCallPID = intCallID
                            SetFormToNewCall(False, False, 0, "", "", "", "", "", 0, "", "", strDefaultKeyLabel, intCreator)
                            SetFormDefaultKeys(strDefaultKeyLabel)
                            txtCallPID.Value = intCallPID.ToString
                        Case -1
                            'Clicked Read Only Link From Admin->Archive Page
                            hdnReadOnly.Value = "1"
                            strReadOnly = " READ ONLY"
                            blnNewCall = False
                            ' The read-only path loads the call like an edit. Only the hidden flag
                            ' and the title suffix mark it as read-only, and the access is audited
                            ' when UserAccessAudit is on.
                            Get_CallDetails(intCallID, 0)
                            intUpdate = 1
                            intQueueID = oCallDetails1.QueueID
                            SetFormToEditMode()
                            SetFormCallAssignment(oCallDetails1.QueueID, oCallDetails1.SkillGroupID, oCallDetails1.UserID, intCreator)
                            If oGlobalSettings.UserAccessAudit Then
                                oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, intCallID, RecordTypes.Calls, 0, 0, "")
                            End If
                        Case Else
                            ' A security result of -1 is acted on only here: plain edits redirect
                            ' to message mode 1, while modes 2, 3 and -1 ignore it.
                            If intResult = -1 Then Response.Redirect("SystemMsg.aspx?msgmode=1&callid=" & intCallID.ToString)
                            blnNewCall = False
                            Get_CallDetails(intCallID, 0)
                            intUpdate = 1
                            intQueueID = oCallDetails1.QueueID
                            SetFormToEditMode()
                            SetFormCallAssignment(oCallDetails1.QueueID, oCallDetails1.SkillGroupID, oCallDetails1.UserID, intCreator)
                            ' A routed edit (entry mode 1) is logged against the loaded call ID.
                            If blnPhoneRoute = True Then
                                SetPhoneRouteLog(intOverrideUserEntryMode, strRouteKey, strRouteKeyCode, strRouteCallerID, intCallID, intPhoneRouteTemplateID, strLocation, strLanguage, blnshowcontacts, blnshowkbkeysets, blnnocall)
                            End If
                            If oGlobalSettings.UserAccessAudit Then
                                oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, intCallID, RecordTypes.Calls, 0, 0, "")
                            End If
                    End Select

                Else

                    'ADD NEW CALL MODE
                    blnNewCall = True
                    ' A logged date from the query string is kept only if IsDate accepts it;
                    ' otherwise an empty string is passed on.
                    strNewCallLoggedDate = Request.QueryString("reqloggeddate")
                    If IsDate(strNewCallLoggedDate) = False Then
                        strNewCallLoggedDate = ""
                    End If

                    '--- Add New Call
                    SetFormToNewCall(blnContactDetails, blnPhoneRoute, intPhoneRouteTemplateID, strLocation, strLanguage, strCompanyID, strContactID, strNewCallLoggedDate, intOverrideUserEntryMode, strRouteKey, strRouteCallerID, strDefaultKeyLabel, intCreator)
                    ' For a new routed call, contact details are resolved and the route is logged
                    ' after the form has been set up.
                    If blnPhoneRoute = True Then
                        Set_ContactDetails(blnContactDetails, strCompanyID, strContactID, blnPhoneRoute, True, intOverrideUserEntryMode, strRouteKey, strRouteCallerID)
                        SetPhoneRouteLog(intOverrideUserEntryMode, strRouteKey, strRouteKeyCode, strRouteCallerID, intCallID, intPhoneRouteTemplateID, strLocation, strLanguage, blnshowcontacts, blnshowkbkeysets, blnnocall)
                    End If


                    If IsNumeric(Request.QueryString("reqtemplateid")) Then
                        txtReqTemplateID.Value = Request.QueryString("reqtemplateid")
                    Else
                        txtReqTemplateID.Value = ""
                    End If
                    ' A numeric reqassetid is attached to the record only when VersaAssets is
                    ' enabled, using the separate VersaAssets connection string.
                    If IsNumeric(Request.QueryString("reqassetid")) Then
                        intReqAssetID = Request.QueryString("reqassetid")
                        If oGlobalSettings.VersaAssets Then
                            Dim oAsset As VersaAssetDetails = New VersaAssetDetails
                            oAsset.ConnectionString = oGlobalSettings.VersaAssetsDSN
                            oAsset.AddAssetToRecord(intCallID, 1, intReqAssetID, intSiteID)
                        End If
                    End If
                End If

                Dim strCurrentStatus As String = ""
                ' A new call shows the first system call status; an existing one shows the status
                ' loaded into oCallDetails1.
                If blnNewCall = True Then
                    strCurrentStatus = CStr(oGlobalSettings.SysCallStatus(1))
                Else
                    strCurrentStatus = oCallDetails1.CallStatus
                End If
                ' Status ID 9 makes the form read-only and leaves the archive controls visible;
                ' every other status hides them.
                If oCallDetails1.CallStatusID = 9 Then
                    hdnReadOnly.Value = "1"
                    strReadOnly = " READ ONLY"
                Else
                    divArchiveSpacer.Visible = False
                    divArchive.Visible = False
                End If

                If CountUnreadEmails() = 0 Or intTemplateID <> 0 Then
                    divUnreadEmail.Visible = False
                End If

                ' hdnReadOnly may already be "1" from mode -1 or status 9; either way the title
                ' gets the READ ONLY suffix.
                If hdnReadOnly.Value = "1" Then
                    strReadOnly = " READ ONLY"
                End If
                ' For example, SysLabel1 "Call", ID 42 and status "Open" give "Call Details [ 42 -
                ' Open ] READ ONLY".
                Title = oGlobalSettings.SysLabels("SysLabel1") & " Details [ " & intCallID.ToString & " - " & strCurrentStatus & " ]" & strReadOnly
                txtStartTime.Value = oDateFormat.DisplayTimeFormat(Now(), True)

            End If


            ' hdnUpdate tells the client whether an existing record (1) or a new one (0) is open.
            hdnUpdate.Value = intUpdate.ToString
            ltProblemText.Text = oGlobalSettings.SysLabels("SysLabel3")
            ltQueueText.Text = oGlobalSettings.SysLabels("SysLabel8")
            ltSkillGroupText.Text = oGlobalSettings.SysLabels("SysLabel9")
            ltUserText.Text = oGlobalSettings.SysLabels("SysLabel10")
            divUpdateCall.Attributes.Add("title", "Update " & oGlobalSettings.SysLabels("SysLabel1"))
            divChildCall.Attributes.Add("title", "New Child " & oGlobalSettings.SysLabels("SysLabel1"))
            divLinkToChild.Attributes.Add("title", "Link To Child " & oGlobalSettings.SysLabels("SysLabel1"))
            ' A non-zero ManualClientDetails setting is passed to Disable_EditClientDetails; zero
            ' leaves client details editable.
            Dim intClientDetails As Integer = 0
            intClientDetails = oGlobalSettings.ManualClientDetails
            If intClientDetails <> 0 Then
                Disable_EditClientDetails(intClientDetails)
            End If
            Dim intSLALookup As Integer = 0
            If oGlobalSettings.SLALookup Then
                intSLALookup = 1
            End If
            ' The SLA lookup icons work only when SLALookup is on, the user is an administrator
            ' and an existing record is open; otherwise they are hidden.
            If intSLALookup = 1 And oSecurityCheck.IsAdministrator() And intUpdate <> 0 Then
                imgSLALookup1.Attributes.Add("onclick", "cmdGetSLA(1);")
                imgSLALookup2.Attributes.Add("onclick", "cmdGetSLA(2);")
            Else
                imgSLALookup1.Visible = False
                imgSLALookup2.Visible = False
            End If

            hdnCallID.Value = intCallID.ToString
            ' Each double-click opens a lookup list by numeric type. The main and requester
            ' variants of a field share the same type number; the email fields use the CRM lookup
            ' instead.
            txtProblem.Attributes.Add("ondblclick", "cmdLookupList(10, 'txtProblem');")

            txtCompanyName.Attributes.Add("ondblclick", "cmdLookupList(1, 'txtCompanyName');")
            txtReqCompanyName.Attributes.Add("ondblclick", "cmdLookupList(1, 'txtReqCompanyName');")
            txtJobTitle.Attributes.Add("ondblclick", "cmdLookupList(10, 'txtJobTitle');")
            txtReqJobTitle.Attributes.Add("ondblclick", "cmdLookupList(10, 'txtReqJobTitle');")
            txtFirstName.Attributes.Add("ondblclick", "cmdLookupList(2, 'txtFirstName');")
            txtReqFirstName.Attributes.Add("ondblclick", "cmdLookupList(2, 'txtReqFirstName');")
            txtLastName.Attributes.Add("ondblclick", "cmdLookupList(3, 'txtLastName');")
            txtReqLastName.Attributes.Add("ondblclick", "cmdLookupList(3, 'txtReqLastName');")
            txtPhone.Attributes.Add("ondblclick", "cmdLookupList(4, 'txtPhone');")
            txtReqPhone.Attributes.Add("ondblclick", "cmdLookupList(4, 'txtReqPhone');")
            txtDivision.Attributes.Add("ondblclick", "cmdLookupList(5, 'txtDivision');")
            txtReqDivision.Attributes.Add("ondblclick", "cmdLookupList(5, 'txtReqDivision');")
            txtDepartment.Attributes.Add("ondblclick", "cmdLookupList(6, 'txtDepartment');")
            txtReqDepartment.Attributes.Add("ondblclick", "cmdLookupList(6, 'txtReqDepartment');")
            txtLocation.Attributes.Add("ondblclick", "cmdLookupList(7, 'txtLocation');")
            txtReqLocation.Attributes.Add("ondblclick", "cmdLookupList(7, 'txtReqLocation');")
            txtComputer.Attributes.Add("ondblclick", "cmdLookupList(8, 'txtComputer');")
            txtReqComputer.Attributes.Add("ondblclick", "cmdLookupList(8, 'txtReqComputer');")
            txtUsername.Attributes.Add("ondblclick", "cmdLookupList(9, 'txtUsername');")
            txtReqUsername.Attributes.Add("ondblclick", "cmdLookupList(9, 'txtReqUsername');")
            txtEmail.Attributes.Add("ondblclick", "cmdCRMLookUp('1');")
            txtReqEmail.Attributes.Add("ondblclick", "cmdCRMLookUp('2');")

            If oGlobalSettings.NotifyOnClose Then
                ltNotifyOnClose.Text = "true"
            Else
                ltNotifyOnClose.Text = "false"
            End If
            ' The call ID is set on oCallDetails1 before data binding so that bound expressions
            ' see the current call.
            oCallDetails1.CallID = intCallID
            SetTypeAheadEvents()
            ' The Set_ list calls run after Page.DataBind and select the IDs held in the page
            ' fields. Priority also depends on the queue ID, so it is set last.
            Page.DataBind()
            Set_CallTypes(intCallTypeID)
            Set_ReceivedBy(intReceivedByID)
            Set_Urgency(intUrgencyID)
            Set_Risk(intRiskID)
            Set_ProductType(intProductTypeID)
            Set_Product(intProductID)
            Set_Impact(intImpactID)
            Set_ServiceArea(intServiceAreaID)
            Set_SymptomCode(intSymptomCodeID)
            Set_CauseCode(intCauseCodeID)
            Set_SolutionType(intSolutionTypeID)
            Set_Priority(intQueueID, intPriorityID)
            ' Field captions come from the configurable system labels.
            lblCustLabel3.Text = oGlobalSettings.SysLabels("SysLabel3")
            lblCustLabel4.Text = oGlobalSettings.SysLabels("SysLabel4")
            lblCustLabel6.Text = oGlobalSettings.SysLabels("SysLabel6")
            lblCustLabel8.Text = oGlobalSettings.SysLabels("SysLabel8")
            lblCustLabel9.Text = oGlobalSettings.SysLabels("SysLabel9")
            lblCustLabel10.Text = oGlobalSettings.SysLabels("SysLabel10")
            lblCustLabel11.Text = oGlobalSettings.SysLabels("SysLabel11")
            lblCustLabel12.Text = oGlobalSettings.SysLabels("SysLabel12")
            lblCustLabel13.Text = oGlobalSettings.SysLabels("SysLabel13")
            lblCustLabel14.Text = oGlobalSettings.SysLabels("SysLabel14")
            lblCustLabel15.Text = oGlobalSettings.SysLabels("SysLabel15")
            lblCustLabel16.Text = oGlobalSettings.SysLabels("SysLabel16")
            lblCustLabel17.Text = oGlobalSettings.SysLabels("SysLabel17")
            lblCustLabel18.Text = oGlobalSettings.SysLabels("SysLabel18")
            lblCustLabel19.Text = oGlobalSettings.SysLabels("SysLabel19")
            lblCustLabel20.Text = oGlobalSettings.SysLabels("SysLabel15")
            lblCustLabel21.Text = oGlobalSettings.SysLabels("SysLabel16")
            lblCustLabel22.Text = oGlobalSettings.SysLabels("SysLabel17")
            lblCustLabel23.Text = oGlobalSettings.SysLabels("SysLabel18")
            lblCustLabel24.Text = oGlobalSettings.SysLabels("SysLabel19")
            lblCustLabel25.Text = oGlobalSettings.SysLabels("SysLabel46")
            lblCustLabel26.Text = oGlobalSettings.SysLabels("SysLabel47")
            lblCustLabel27.Text = oGlobalSettings.SysLabels("SysLabel48")
            lblCustLabel28.Text = oGlobalSettings.SysLabels("SysLabel49")
            lblCustLabel29.Text = oGlobalSettings.SysLabels("SysLabel50")
            lblCustLabel30.Text = oGlobalSettings.SysLabels("SysLabel51")

            lblCustLabel501.Text = oGlobalSettings.SysLabels("SysLabel501")
            lblCustLabel502.Text = oGlobalSettings.SysLabels("SysLabel502")
            lblCustLabel503.Text = oGlobalSettings.SysLabels("SysLabel503")
            lblCustLabel504.Text = oGlobalSettings.SysLabels("SysLabel504")
            lblCustLabel505.Text = oGlobalSettings.SysLabels("SysLabel505")
            lblCustLabel506.Text = oGlobalSettings.SysLabels("SysLabel506")
            lblCustLabel507.Text = oGlobalSettings.SysLabels("SysLabel507")
            lblCustLabel508.Text = oGlobalSettings.SysLabels("SysLabel508")
            lblCustLabel509.Text = oGlobalSettings.SysLabels("SysLabel509")
            lblCustLabel510.Text = oGlobalSettings.SysLabels("SysLabel510")
            lblCustLabel511.Text = oGlobalSettings.SysLabels("SysLabel511")
            lblCustLabel512.Text = oGlobalSettings.SysLabels("SysLabel512")
            lblCustLabel513.Text = oGlobalSettings.SysLabels("SysLabel513")
            lblCustLabel514.Text = oGlobalSettings.SysLabels("SysLabel514")
            lblCustLabel515.Text = oGlobalSettings.SysLabels("SysLabel515")
            lblCustLabel516.Text = oGlobalSettings.SysLabels("SysLabel516")
            lblCustLabel517.Text = oGlobalSettings.SysLabels("SysLabel517")
            lblCustLabel518.Text = oGlobalSettings.SysLabels("SysLabel518")
            lblCustLabel519.Text = oGlobalSettings.SysLabels("SysLabel519")
            lblCustLabel520.Text = oGlobalSettings.SysLabels("SysLabel520")
            ' Ends first-load handling; the save logic below is for postbacks only.
            Exit Sub

        ElseIf Not IsNothing(Session("HD_GEOLOCATION")) Then
            ' On postback, the geolocation stored in the session is copied into the page field.
            strGeoLocation = Session("HD_GEOLOCATION")
        End If

        '--- Process Posted Page From Save Button
        If IsNumeric(hdnSaveMode.Value) Then intSaveMode = CInt(hdnSaveMode.Value)

        ' A numeric txtTemplateID (an existing ID or -99) saves the template.
        ' Set_CallTemplateDetails returns the ID used afterwards, so a new template continues
        ' under its saved ID.
        If IsNumeric(txtTemplateID.Value) Then
            intTemplateID = txtTemplateID.Value
            intTemplateID = Set_CallTemplateDetails(intTemplateID)
            If intSaveMode = 1 Then
                Title = oGlobalSettings.SysLabels("SysLabel1") & " Template Properties"
                Get_TemplateDetails(intTemplateID, intCreator)
                txtTemplateID.Value = intTemplateID.ToString
                intUpdate = 1
                hdnUpdate.Value = intUpdate.ToString
                ActionLog_Buttons(0)
                SetFormToEditMode()
                Page.DataBind()
            End If
        Else
            ' Without a template ID, every postback saves the call through Update_Click, which
            ' returns the call ID used for locking and reloading. The route display flags are
            ' reset so they apply only to the first load.
            intCallID = Update_Click()
            hdnShowContacts.Value = "0"
            hdnShowKBKeySets.Value = "0"

            ' Mode 1 saves and stays: the call is locked for the current user, reloaded and shown
            ' in edit mode with the child-call actions enabled.
            If intSaveMode = 1 Then
                'save
                Lock_Unlock_Call(intCallID, CType(Session("HD_USER"), UserDetails).UserID)

                Get_CallDetails(intCallID, 0)
                intUpdate = 1
                hdnUpdate.Value = intUpdate.ToString
                ' The save mode and logged-date override are cleared, so the next postback does
                ' not repeat them unless the client sets them again.
                hdnSaveMode.Value = ""
                hdnOverrideLoggedDate.Value = "0"

                ActionLog_Buttons(1)

                SetFormToEditMode()
                SetFormCallAssignment(oCallDetails1.QueueID, oCallDetails1.SkillGroupID, oCallDetails1.UserID, intCreator)

                divChildCall.Visible = True
                divLinkToChild.Visible = True

                '--- clear the assignment alert comments
                txtAssignmentAlertComments.Value = ""
                txtAssignmentAlertStatus.Value = "0"
                txtDueDateNotificationComments.Value = ""
                hdnDueDateChangeNotification.Value = "0"


                Title = oGlobalSettings.SysLabels("SysLabel1") & " Details [ " & intCallID.ToString & " - " & oCallDetails1.CallStatus & " ]"
                Page.DataBind()

            End If
            ' Mode 2 releases the call by locking it with user ID 0.
            If intSaveMode = 2 Then
                Lock_Unlock_Call(intCallID, 0)
            End If
        End If

        ' After a save-and-close in display mode 1 the page redirects to close.htm; other display
        ' modes stay on the page.
        If intSaveMode = 2 AndAlso hdnDisplayMode.Value = "1" Then Response.Redirect("close.htm")

    End Sub

End Class
