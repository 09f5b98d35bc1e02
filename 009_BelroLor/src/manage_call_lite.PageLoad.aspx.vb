' Drives the call-logging form through two paths, chosen by whether the request is a postback. On
' the first request it reads the query string to pick one of four forms: a call template, an
' existing call, a child or copy of a call, or a brand-new call. A phone route can shape that
' choice, using key data loaded from PhoneRoutes.xml. It then fills labels, lookup handlers and
' drop-downs. On postback it reads the save mode posted in a hidden field, saves either the
' template or the call, and then redisplays the form or redirects to close.htm. State is shared
' through page-level fields and detail objects such as oCallDetails1, so loading details must come
' before any step that reads them. Hidden fields carry flags to client script and to the next
' postback.
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.Utilities

Partial Public Class manage_call_lite
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Runs on every request. Global settings, connection strings and security are set up before
    ''' the branch on IsPostBack, so both the display path and the save path rely on them.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Filled from the session user further down and passed as the requester user ID to the
        ' template, new-call and assignment helpers.
        Dim intNewReqUserID As Integer = 0
        Dim strNewCallLoggedDate As String = String.Empty
        Dim strCallID As String = String.Empty
        Dim strDefaultKeys As String = String.Empty
        Dim blnUseContact As Boolean = False
        Dim strCompanyIDGuid As String = String.Empty
        Dim strContactIDGUID As String = String.Empty
        Dim intGetSLA As Integer = 0
        Dim intCallTemplateID As Integer = 0
        Dim intReqAssetID As Integer = 0
        Dim strUserEntry As String = String.Empty
        Dim strCallerID As String = String.Empty
        ' Holds the numeric userentrymode or reqcontactmode query value. When both are numeric,
        ' reqcontactmode wins because it is assigned second.
        Dim intUserEntryMode As Integer = 0
        Dim strPhoneRouteKey As String = String.Empty
        Dim strLocation As String = String.Empty
        Dim strLanguage As String = String.Empty
        ' Taken from the matched phone route row. A value of 1 makes the caller's entry act as a
        ' call ID, and 2 combined with the captcha flag sends the request to the route URL.
        Dim intRouteCallType As Integer = 0
        Dim intRouteScreenPop As Integer = 0
        Dim blnReqShowContacts As Boolean = False
        Dim blnReqShowKBKeySets As Boolean = False
        Dim blnReqShowCaptcha As Boolean = False

        ' These values are compared with hdnSaveMode, which the client posts back. Any other
        ' value, including 0 when the field is not numeric, triggers neither save branch.
        Const SAVE As Integer = 1
        Const SAVEANDCLOSE As Integer = 2

        Dim intSaveMode As Integer = 0

        'Setup the objects to work with that connection.
        intRegionID = oGlobalSettings.Region
        ' Copied into page-level fields on every request because both the display path and the
        ' postback path read them.
        intSiteID = oGlobalSettings.SiteID
        blnPriorityDueDateChangedPrompt = oGlobalSettings.PriorityDueDateChangedPrompt
        intEmailRequestors = oGlobalSettings.EmailRequestors

        hdnCRMModuleID.Value = oGlobalSettings.CRMModule

        ' Connection strings must be assigned before any of these objects is used below.
        ' oUserDetails is replaced by the security check's own object when RunCheck succeeds.
        oCallTemplateDetails.ConnectionString = oGlobalSettings.ConnectionString
        oCallDetails1.ConnectionString = oGlobalSettings.ConnectionString
        oCallDetails2.ConnectionString = oGlobalSettings.ConnectionString
        oQueueDetails1.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        'This should refresh the security and we can now check based on the
        'users Session State or whether or not they logged in explicitly with
        'the user name and password.
        If oSecurityCheck.RunCheck Then
            intUserID = oSecurityCheck.UserID
            oUserDetails = oSecurityCheck.UserDetails

            ' hdnTS is set to "0" when the session user has TerminalServices and "1" otherwise.
            If DirectCast(Session("HD_User"), UserDetails).TerminalServices Then
                hdnTS.Value = "0"
            Else
                hdnTS.Value = "1"
            End If

        End If

        ' Reads the session user whether or not RunCheck succeeded, so this relies on
        ' Session("HD_User") holding a UserDetails.
        intNewReqUserID = DirectCast(Session("HD_User"), UserDetails).UserID

        ' These two use strConnect rather than oGlobalSettings.ConnectionString.
        oSystemTools.ConnectionString = strConnect
        oDateFormat = New DateFormatTools(strConnect)

        Dim strCustLabel8 As String
        ' For example, if SysLabel8 is "Queue" this yields "{ Select Queue }". The same text is
        ' passed to SetFormToNewCall and SetFormDefaultKeys.
        strCustLabel8 = "{ Select " & oGlobalSettings.SysLabels("SysLabel8") & " }"
        ltDefaultKeyLabel.Text = strCustLabel8

        ' Each ID is reset to 0 before any branch runs. If no later step overwrites them, the
        ' Set_* drop-down fillers near the end receive 0.
        blnNewCall = False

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

        ' 0 marks a new record and 1 an existing call or template. The value is sent to the client
        ' through hdnUpdate and also gates the SLA lookup icons.
        intUpdate = 0

        ' Global switches are mirrored as "1" or "0" strings so client script can read them from
        ' hidden fields.
        If oGlobalSettings.IxvadorAssets Then
            hdnIxvadorAssets.Value = "1"
        Else
            hdnIxvadorAssets.Value = "0"
        End If
        If oGlobalSettings.FormsModule Then
            hdnFormsModule.Value = "1"
        Else
            hdnFormsModule.Value = "0"
        End If

        If blnPriorityDueDateChangedPrompt Then
            hdnPriorityDueDateChangedPrompt.Value = "1"
        Else
            hdnPriorityDueDateChangedPrompt.Value = "0"
        End If

        ' First request: build the form. The Else branch handles saving on postback.
        If Not Page.IsPostBack Then

            Dim blnLicensed As Boolean = False
            Dim oLicense As New ApplicationLicense
            oLicense.ConnectionString = strConnect
            ' Phone routing is considered only when both the license key check and the module 15
            ' check pass. Otherwise blnPhoneRoute stays at whatever it held and the route code is
            ' skipped.
            If oLicense.CheckLicenseKey("") AndAlso oLicense.CheckModule(15) Then
                blnLicensed = True
            End If
            oLicense = Nothing

            If blnLicensed Then

                ' Every "!" in the key is replaced with "#" (start 1, count -1, text compare), so
                ' "1!2" becomes "1#2" before lookup.
                strPhoneRouteKey = Request.QueryString("keypress")
                strPhoneRouteKey = Replace(strPhoneRouteKey, "!", "#", 1, -1, CompareMethod.Text)

                If strPhoneRouteKey <> "" Then

                    ' The route XML is loaded from the application root, and only when a key press
                    ' was supplied.
                    Dim doc As New System.Xml.XmlDocument()
                    doc.Load(System.Web.HttpContext.Current.Server.MapPath("~/PhoneRoutes.xml"))

                    'We use a data table here to store the multi dimensional array.
                    dtPhoneRoutes.Columns.Add("key", System.Type.GetType("System.String"))
                    dtPhoneRoutes.Columns.Add("template", System.Type.GetType("System.Int32"))
                    dtPhoneRoutes.Columns.Add("userentrytype", System.Type.GetType("System.Int32"))
                    dtPhoneRoutes.Columns.Add("showcontacts", System.Type.GetType("System.Int32"))
                    dtPhoneRoutes.Columns.Add("showkbkeysets", System.Type.GetType("System.Int32"))
                    dtPhoneRoutes.Columns.Add("nocall", System.Type.GetType("System.Int32"))

                    ' The table must be attached before GetRoute runs, since the key lookup below
                    ' selects from dsPhoneRoutes.Tables(0).
                    dsPhoneRoutes.Tables.Clear()
                    dsPhoneRoutes.Tables.Add(dtPhoneRoutes)
                    GetRoute(doc.ChildNodes, 0)

                    ' Keys at or above intRouteKeyPressRejectLength send the caller to
                    ' ClosePhoneRoute.aspx. For example, with a limit of 3, "12#" is redirected.
                    ' Response.Redirect ends the request, so nothing below runs.
                    If strPhoneRouteKey.Length >= intRouteKeyPressRejectLength Then
                        Response.Redirect("ClosePhoneRoute.aspx")
                    End If
                End If

                ' Either numeric parameter marks this as a phone-routed request, even when no
                ' keypress was given.
                If IsNumeric(Request.QueryString("userentrymode")) Or IsNumeric(Request.QueryString("reqcontactmode")) Then
                    blnPhoneRoute = True
                    If IsNumeric(Request.QueryString("userentrymode")) Then intUserEntryMode = CInt(Request.QueryString("userentrymode"))
                    If IsNumeric(Request.QueryString("reqcontactmode")) Then intUserEntryMode = CInt(Request.QueryString("reqcontactmode"))
                    strUserEntry = Request.QueryString("userentry")
                    strCallerID = Request.QueryString("callerid")

                    ' Uses the same "!" to "#" substitution as the key press.
                    strUserEntry = Replace(strUserEntry, "!", "#", 1, -1, CompareMethod.Text)
                    strCallerID = Replace(strCallerID, "!", "#", 1, -1, CompareMethod.Text)

                    strLocation = Request.QueryString("location")
                    strLanguage = Request.QueryString("language")

                    If strPhoneRouteKey <> "" Then
                        If strPhoneRouteKey <> "" Then
                            Dim intRouteShowContacts As Integer = 0

                            Dim strFind As String = String.Empty
                            ' Single quotes are doubled so the key fits the DataTable filter
                            ' syntax. For example, a'b becomes key = 'a''b'.
                            strFind = "key = '" & Replace(strPhoneRouteKey, "'", "''") & "'"

                            Dim FoundRows As DataRow()
                            Dim dRoutes As DataRow

                            FoundRows = dsPhoneRoutes.Tables(0).Select(strFind)
                            ' A nonzero Length counts as True. When several rows share the key,
                            ' only the first is used.
                            If FoundRows.Length Then
                                dRoutes = DirectCast(FoundRows.GetValue(0), DataRow)

                                ' Column 2 (userentrytype) becomes the route call type, and column
                                ' 1 (template) becomes the screen pop value. Null cells fall back
                                ' to 0.
                                If Not IsDBNull(dRoutes.Item(2)) Then
                                    intRouteCallType = CInt(dRoutes.Item(2))
                                Else
                                    intRouteCallType = 0
                                End If

                                If Not IsDBNull(dRoutes.Item(1)) Then
                                    intRouteScreenPop = CInt(dRoutes.Item(1))
                                Else
                                    intRouteScreenPop = 0
                                End If

                                ' Call type 1 opens an existing call by its number, so no screen
                                ' pop applies.
                                If intRouteCallType = 1 Then intRouteScreenPop = 0

                                Dim intReqShowContacts As Integer = 0
                                If Not IsDBNull(dRoutes.Item(3)) Then
                                    intReqShowContacts = CInt(dRoutes.Item(3))
                                Else
                                    intReqShowContacts = 0
                                End If
                                If intReqShowContacts = 1 Then
                                    blnReqShowContacts = True
                                End If

                                Dim intReqShowKBKeySets As Integer = 0
                                If Not IsDBNull(dRoutes.Item(4)) Then
                                    intReqShowKBKeySets = CInt(dRoutes.Item(4))
                                Else
                                    intReqShowKBKeySets = 0
                                End If
                                If intReqShowKBKeySets = 1 Then
                                    blnReqShowKBKeySets = True
                                End If

                                ' The nocall column (5) is what drives blnReqShowCaptcha. The
                                ' local name intRouteShowContacts does not reflect this.
                                If Not IsDBNull(dRoutes.Item(5)) Then
                                    intRouteShowContacts = CInt(dRoutes.Item(5))
                                Else
                                    intRouteShowContacts = 0
                                End If
                                If intRouteShowContacts = 1 Then
                                    blnReqShowCaptcha = True
                                End If

                                ' These are written only when a route row matched, and they are
                                ' cleared to "0" after a postback save.
                                hdnShowContacts.Value = intReqShowContacts.ToString
                                hdnShowKBKeySets.Value = intReqShowKBKeySets.ToString

                            End If

                            dRoutes = Nothing
                            FoundRows = Nothing


                            ' Captcha routes of type 2 never show the form. Contact details are
                            ' set, the route is logged with call ID 0, and the browser is
                            ' redirected to the route URL.
                            If blnPhoneRoute = True And blnReqShowCaptcha = True And intRouteCallType = 2 Then

                                'Display the call Details
                                Set_ContactDetails(blnUseContact, strCompanyIDGuid, strContactIDGUID, blnPhoneRoute, True, intUserEntryMode, strUserEntry, strCallerID)

                                'Now save to the phone log
                                SetPhoneRouteLog(intUserEntryMode, strUserEntry, strPhoneRouteKey, strCallerID, 0, intRouteScreenPop, strLocation, strLanguage, blnReqShowContacts, blnReqShowKBKeySets, blnReqShowCaptcha)


                                Dim strRouteCRMUrl As String = String.Empty
                                strRouteCRMUrl = strRouteCRMBaseURL

                                ' "&reqemail=" is appended as-is, so the base URL is expected to
                                ' already contain a query string.
                                If strPhoneRouteReqEmail <> "" Then
                                    strRouteCRMUrl = strRouteCRMUrl & "&reqemail=" & strPhoneRouteReqEmail
                                End If

                                Response.Redirect(strRouteCRMUrl)

                            End If

                        End If
                    End If

                End If
            End If

            ' A numeric templateid switches the page to template editing, which bypasses the call
            ' path below.
            If IsNumeric(Request.QueryString("templateid")) Then
                SetDefaultRichText()

                intCallTemplateID = CInt(Request.QueryString("templateid"))

                ' If loading fails, the ID becomes -99. That value means a new template: intUpdate
                ' stays 0 and default keys are set.
                If Get_TemplateDetails(intCallTemplateID, intNewReqUserID) Then
                    intUpdate = 1
                Else
                    intCallTemplateID = -99
                End If

                SetFormToEditMode()
                ' Assignment comes from the template object, which Get_TemplateDetails is given
                ' the chance to fill first.
                SetFormCallAssignment(oCallTemplateDetails.QueueID, oCallTemplateDetails.SkillGroupID, oCallTemplateDetails.UserID, intNewReqUserID)

                ActionLog_Buttons(0)

                vBillingModule.Visible = False

                ' A template has no real start time, so placeholder text is shown.
                txtStartTime.Value = "Time Logged"
                Title = oGlobalSettings.SysLabels("SysLabel1") & " Template Properties"

                If intCallTemplateID = -99 Then
                    SetFormDefaultKeys(strCustLabel8)
                End If

                txtTemplateID.Value = intCallTemplateID.ToString
            Else
                ' 0 selects the call path. A loaded template ID or -99 skips it.
                intCallTemplateID = 0
            End If

            If intCallTemplateID = 0 Then

                divRowTemplateName.Visible = False

                strCallID = Request.QueryString("callid")
                ' Mode 2 logs a service request under the call, mode 3 logs a separate call copied
                ' from it, and anything else edits or views it.
                If IsNumeric(Request.QueryString("mode")) Then
                    intMode = CInt(Request.QueryString("mode"))
                Else
                    intMode = 0
                End If

                If blnPhoneRoute Then
                    ' For route call type 1, the caller's entry is treated as the call ID and mode
                    ' 1 is forced, which lands in the edit/view case.
                    If intRouteCallType = 1 Then
                        strCallID = strUserEntry
                        intMode = 1
                    End If

                    'Not yet handleing called line options for company.
                    blnUseContact = True
                End If

                ' Contact mode is switched on by contactidguid alone. companyidguid is read
                ' alongside it and may be empty.
                If Request.QueryString("contactidguid") <> "" Then
                    blnUseContact = True
                    strCompanyIDGuid = Request.QueryString("companyidguid")
                    strContactIDGUID = Request.QueryString("contactidguid")
                End If

                ' IsNumeric("") is False, so an empty or non-numeric ID falls through to a new
                ' call.
                If strCallID <> "" And IsNumeric(strCallID) Then

                    'We are updating an existing call or
                    'viewing the properties of an existing call.
                    intCallID = CInt(strCallID)
                    Dim intCallCheck As Integer = 0

                    ' A result of 0 stops the request: Server.Transfer to denied.aspx when the
                    ' call is valid, otherwise a system message with msgmode=2. A result of -1 is
                    ' rejected only in the edit case.
                    intCallCheck = oSecurityCheck.CheckCall(intCallID, DirectCast(Session("HD_USER"), UserDetails).UserID)
                    If intCallCheck = 0 Then
                        If oSecurityCheck.IsCallValid Then
                            Server.Transfer("../../denied.aspx")
                        Else
                            Response.Redirect("../../SystemMsg.aspx?msgmode=2&callid=" & intCallID.ToString)
                        End If
                    End If

                    Select Case intMode

                        Case 2
                            'Logging a Service Request against this call.
                            blnNewCall = True
                            ' The parent ID is kept in intCallPID and posted back through
                            ' txtCallPID.
                            intCallPID = intCallID
                            SetFormToNewCall(False, False, 0, "", "", "", "", "", 0, "", "", strCustLabel8, intNewReqUserID)
                            ' Parent details are loaded after the new-call defaults are set. This
                            ' makes the queue and assignment come from the parent, and the
                            ' logged-by name is then overwritten with the current user.
                            Get_CallDetails(intCallPID, 0)
                            intQueueID = oCallDetails1.QueueID

                            oCallDetails1.HDUserFullName = DirectCast(Session("HD_USER"), UserDetails).UserFirstName & " " & DirectCast(Session("HD_USER"), UserDetails).UserLastName

                            lblLoggedBy.Text = oCallDetails1.HDUserFullName

                            SetFormCallAssignment(oCallDetails1.QueueID, oCallDetails1.SkillGroupID, oCallDetails1.UserID, intNewReqUserID)

                            txtCallPID.Value = intCallPID.ToString

                        Case 3
                            'Log a new seperate call based on existing data from another call.
                            blnNewCall = True
                            ' Unlike mode 2, no parent details are loaded here. Only the default
                            ' keys are applied on top of the new-call form.
                            intCallPID = intCallID
                            SetFormToNewCall(False, False, 0, "", "", "", "", "", 0, "", "", strCustLabel8, intNewReqUserID)
                            SetFormDefaultKeys(strCustLabel8)

                            txtCallPID.Value = intCallPID.ToString

                        Case Else
                            'Editing or Viewing Properties of a call.
                            If intCallCheck = -1 Then
                                ' -1 from CheckCall sends the user to the msgmode=1 system message
                                ' instead of opening the call.
                                Response.Redirect("../../SystemMsg.aspx?msgmode=1&callid=" & intCallID.ToString)
                            End If

                            blnNewCall = False

                            Get_CallDetails(intCallID, 0)

                            intUpdate = 1
                            intQueueID = oCallDetails1.QueueID
                            SetFormToEditMode()
                            SetFormCallAssignment(oCallDetails1.QueueID, oCallDetails1.SkillGroupID, oCallDetails1.UserID, intNewReqUserID)

                            ' An existing call opened by route is logged with its real call ID.
                            If blnPhoneRoute Then
                                SetPhoneRouteLog(intUserEntryMode, strUserEntry, strPhoneRouteKey, strCallerID, intCallID, intRouteScreenPop, strLocation, strLanguage, blnReqShowContacts, blnReqShowKBKeySets, blnReqShowCaptcha)
                            End If

                            ' Every open of an existing call is audited when user access auditing
                            ' is on.
                            If oGlobalSettings.UserAccessAudit Then
                                'Add an audit record to the audit table.
                                oSecurityCheck.SetUserAccessAudit(DirectCast(Session("HD_USER"), UserDetails).UserID, intCallID, RecordTypes.Calls, 0, 0, "")
                            End If

                    End Select

                Else

                    'We are creating a brand new call.

                    blnNewCall = True

                    ' The requested logged date is kept only if it parses as a date. Otherwise an
                    ' empty string is passed on.
                    strNewCallLoggedDate = Request.QueryString("reqloggeddate")

                    If Not IsDate(strNewCallLoggedDate) Then
                        strNewCallLoggedDate = ""
                    End If

                    SetFormToNewCall(blnUseContact, blnPhoneRoute, intRouteScreenPop, strLocation, strLanguage, strCompanyIDGuid, strContactIDGUID, strNewCallLoggedDate, intUserEntryMode, strUserEntry, strCallerID, strCustLabel8, intNewReqUserID)

                    If blnPhoneRoute Then
                        ' Contact details are filled from the caller's entry before the route is
                        ' logged.
                        Set_ContactDetails(blnUseContact, strCompanyIDGuid, strContactIDGUID, blnPhoneRoute, True, intUserEntryMode, strUserEntry, strCallerID)

                        SetPhoneRouteLog(intUserEntryMode, strUserEntry, strPhoneRouteKey, strCallerID, intCallID, intRouteScreenPop, strLocation, strLanguage, blnReqShowContacts, blnReqShowKBKeySets, blnReqShowCaptcha)
                    End If

                    ' Only a numeric reqtemplateid is passed to the client. Anything else clears
                    ' the field.
                    If IsNumeric(Request.QueryString("reqtemplateid")) Then
                        txtReqTemplateID.Value = Request.QueryString("reqtemplateid")
                    Else
                        txtReqTemplateID.Value = ""
                    End If

                    ' The asset is attached only when the Ixvador assets setting is on, using
                    ' record type 1 and the current intCallID.
                    If IsNumeric(Request.QueryString("reqassetid")) Then
                        intReqAssetID = CInt(Request.QueryString("reqassetid"))
                        If oGlobalSettings.IxvadorAssets Then
                            Dim oVAInfo As New IxvadorAssetDetails
                            oVAInfo.ConnectionString = oGlobalSettings.IxvadorAssetsDSN
                            oVAInfo.AddAssetToRecord(intCallID, 1, intReqAssetID, intSiteID)
                        End If
                    End If

                End If

                Dim strCallStatus As String = ""
                If blnNewCall Then
                    ' New calls show the first system status. Existing calls show the status
                    ' loaded into oCallDetails1.
                    strCallStatus = oGlobalSettings.SysCallStatus(1)
                Else
                    strCallStatus = oCallDetails1.CallStatus
                End If

                Dim ReadOnlyText As String = String.Empty

                ' Status ID 9 forces read-only.
                If oCallDetails1.CallStatusID = 9 Then
                    hdnReadOnly.Value = "1"
                    ReadOnlyText = " READ ONLY"
                End If

                ' A user without ManageCalls on this queue also gets read-only. Neither check ever
                ' sets hdnReadOnly back to "0".
                If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, oCallDetails1.QueueID) = True Then
                    If oSecurityProfile.ManageCalls = False Then
                        hdnReadOnly.Value = "1"
                        ReadOnlyText = " READ ONLY"
                    End If
                End If

                ' For example, SysLabel1 "Call", call 42 and status "Open" give "Call Details [ 42
                ' - Open ]", with " READ ONLY" appended when flagged.
                Title = oGlobalSettings.SysLabels("SysLabel1") & " Details [ " & intCallID.ToString & " - " & strCallStatus & " ]" & ReadOnlyText

                ' Records when the form was opened, formatted like 2:05:09 PM, replacing the
                ' template placeholder text.
                txtStartTime.Value = Format(Now, "h:mm:ss tt")

            End If

            ' Runs for both template and call forms, so client script always sees 0 or 1.
            hdnUpdate.Value = intUpdate.ToString

            ltProblemText.Text = oGlobalSettings.SysLabels("SysLabel3")
            ltQueueText.Text = oGlobalSettings.SysLabels("SysLabel8")
            ltSkillGroupText.Text = oGlobalSettings.SysLabels("SysLabel9")
            ltUserText.Text = oGlobalSettings.SysLabels("SysLabel10")

            Dim intManageClientDetails As Integer
            intManageClientDetails = oGlobalSettings.ManualClientDetails
            ' Any nonzero setting is passed through to lock client detail editing.
            If intManageClientDetails <> 0 Then
                Disable_EditClientDetails(intManageClientDetails)
            End If

            intGetSLA = 0
            If oGlobalSettings.SLALookup Then intGetSLA = 1
            ' SLA lookup icons are active only when the setting is on, the user is an
            ' administrator, and the record already exists. Otherwise they are hidden.
            If intGetSLA = 1 And oSecurityCheck.IsAdministrator = True And intUpdate <> 0 Then
                imgSLALookup1.Attributes.Add("onclick", "cmdGetSLA(1);")
                imgSLALookup2.Attributes.Add("onclick", "cmdGetSLA(2);")
            Else
                imgSLALookup1.Visible = False
                imgSLALookup2.Visible = False
            End If

            '****************************************
            'define double click lookup list
            '****************************************
            txtCallID.Value = intCallID.ToString
            ' Each caller field and its requester twin share one lookup list number. The second
            ' argument tells cmdLookupList which box to fill.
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


            ' The argument '1' targets the caller email and '2' the requester email.
            txtEmail.Attributes.Add("ondblclick", "cmdCRMLookUp('1');")
            'Email for Requester
            txtReqEmail.Attributes.Add("ondblclick", "cmdCRMLookUp('2');")

            If oGlobalSettings.NotifyOnClose Then
                ltNotifyOnClose.Text = "true"
            Else
                ltNotifyOnClose.Text = "false"
            End If

            ' The call ID is set before DataBind so bound expressions see it.
            oCallDetails1.CallID = intCallID
            SetTypeAheadEvents()

            ' Binding happens before the drop-downs are filled, so the Set_* calls below run after
            ' it.
            Page.DataBind()

            'Now do a lookup for all possible drop downs.
            ' "callid" supplied in the querystring implies that this is not a new call.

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
            ' Priorities are filled last and depend on the queue chosen above.
            Set_Priority(intQueueID, intPriorityID)

            'Put the dynamic system labels on the form.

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
            ' Labels 20 to 24 reuse SysLabel15 to SysLabel19, so they show the same text as labels
            ' 15 to 19.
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
        Else

            ' Postback: persist the form according to the posted save mode.
            If Not IsNothing(Session("HD_GEOLOCATION")) Then
                strGeoLocation = CStr(Session("HD_GEOLOCATION"))
            End If

            If IsNumeric(hdnSaveMode.Value) Then
                intSaveMode = CInt(hdnSaveMode.Value)
            End If

            ' A numeric txtTemplateID means the posted form is a template (set when the template
            ' form was built), so the template save path runs instead of a call save.
            If IsNumeric(txtTemplateID.Value) Then

                intCallTemplateID = CInt(txtTemplateID.Value)

                ' The returned ID replaces the posted one, so a plain save reloads the template by
                ' the ID this call gives back.
                intCallTemplateID = Set_CallTemplateDetails(intCallTemplateID)
                ' Only a plain save redisplays. Save-and-close goes on to the redirect at the end.
                If intSaveMode = SAVE Then

                    Get_TemplateDetails(intCallTemplateID, intNewReqUserID)
                    txtTemplateID.Value = intCallTemplateID.ToString

                    intUpdate = 1
                    hdnUpdate.Value = intUpdate.ToString

                    ActionLog_Buttons(0)
                    SetFormToEditMode()

                    Page.DataBind()
                End If

            Else

                'We need to do a new update or insert...
                intCallID = Update_Click()
                ' Route display flags are cleared so they do not carry over into the saved form.
                hdnShowContacts.Value = "0"
                hdnShowKBKeySets.Value = "0"
                'Now reset any buttons we need based on whether we updated or inserted :
                If intSaveMode = SAVE Then

                    'We need to Lock and then Unlock the call when we just save.
                    Lock_Unlock_Call(intCallID, DirectCast(Session("HD_USER"), UserDetails).UserID)

                    Get_CallDetails(intCallID, 0)
                    intUpdate = 1
                    hdnUpdate.Value = intUpdate.ToString
                    ' Clearing the mode means a later postback saves only if the client sets it
                    ' again.
                    hdnSaveMode.Value = ""

                    ' Override, assignment alert and due-date notification flags are reset so the
                    ' next save does not repeat them.
                    hdnOverrideLoggedDate.Value = "0"

                    ActionLog_Buttons(1)
                    SetFormToEditMode()
                    SetFormCallAssignment(oCallDetails1.QueueID, oCallDetails1.SkillGroupID, oCallDetails1.UserID, intNewReqUserID)

                    txtAssignmentAlertComments.Value = ""
                    txtAssignmentAlertStatus.Value = "0"

                    txtDueDateNotificationComments.Value = ""
                    hdnDueDateChangeNotification.Value = "0"

                    Page.DataBind()

                End If

                If intSaveMode = SAVEANDCLOSE Then

                    Lock_Unlock_Call(intCallID, 0)

                End If
            End If

            ' Applies to both template and call saves.
            If intSaveMode = SAVEANDCLOSE Then
                Response.Redirect("close.htm")
            End If

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Empties the details and solution boxes. It always returns True, and its caller ignores the
    ''' result.
    ''' </summary>
    Public Function SetDefaultRichText() As Boolean

        txtDetails.Value = ""
        txtSolution.Value = ""

        Return True
    End Function

    Public Function SetTypeAheadEvents() As Boolean

        Return True
    End Function

End Class
