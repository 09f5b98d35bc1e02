' Drives the rich-text change request page: the first load builds the form for the request, and
' later postbacks save it. Every request first wires connection strings from the global settings,
' then checks the license, the logged-in user and the page flags. On first load, a numeric
' templateid selects template editing; otherwise the changerequestid and mode query values choose
' between copying an existing request, viewing one read-only, opening one for edit, or starting a
' new one. The new request can be seeded from a call or problem, and afterwards the lookup lists,
' labels and client handlers are bound. On postback, work happens only when the client has set
' hdnSaving to "1": the template or change request is saved, then the form is reloaded (save mode
' 1) or closed (save mode 2). Page-level fields such as intChangeRequestID, intQueueID, intUpdate
' and the per-list selection IDs carry state between the branch that loads the data and the Set_
' calls that bind it.
Imports AlreRen.belroLor.Library
Imports System.IO
Imports AlreRen.versaMenuDN2
Imports EvoPdf
Imports System.Linq
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient

Partial Public Class manage_changerequest_rich
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The order matters: connection strings are set before the license and security checks that
    ''' use the database, and both checks run before any query-string branch so a failing user never
    ''' reaches data loading.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Stays 0 unless hdnSaveMode holds a number; with 0 a save still happens on postback but
        ' neither the reload (1) nor the close (2) handling below runs.
        Dim intSaveMode As Integer = 0
        Dim strRecordID As String = String.Empty
        Dim strDefaultKeyLabel As String = String.Empty
        Dim strReqLoggedDate As String = String.Empty
        Dim blnCreateChangeRequest As Boolean = False
        Dim strCompanyIDGUID As String = String.Empty
        Dim strContactIDGUID As String = String.Empty
        Dim intTemplateID As Integer = 0
        Dim intManualClientDetails As Integer = 0
        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        blnPriorityDueDateChangedPrompt = oGlobalSettings.PriorityDueDateChangedPrompt
        intEmailRequestors = oGlobalSettings.EmailRequestors
        hdnCRMModuleID.Value = oGlobalSettings.CRMModule
        ' Assigned on every request, postbacks included, because each object is rebuilt per
        ' request and the loaders and savers below query through it.
        oChangeRequestTemplateDetails.ConnectionString = oGlobalSettings.ConnectionString
        oChangeRequestDetails1.ConnectionString = oGlobalSettings.ConnectionString
        oChangeRequestDetails2.ConnectionString = oGlobalSettings.ConnectionString
        oQueueDetails1.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        Dim blnFeatureValid As Boolean = False
        Dim oLicense As New ApplicationLicense
        ' The license object reads its connection string from AppConfiguration rather than from
        ' oGlobalSettings like the other objects.
        oLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' CheckModule is only asked when the key check passes; otherwise blnFeatureValid stays
        ' False and the user is redirected.
        If oLicense.CheckLicenseKey("") Then
            blnFeatureValid = oLicense.CheckModule(13)
        End If
        oLicense = Nothing

        If Not blnFeatureValid Then
            ' Response.Redirect with a single argument ends the response, so nothing below runs
            ' for an unlicensed request.
            Response.Redirect("LicenseRestriction.aspx?moduleid=13")
        End If

        If oSecurityCheck.RunCheck() = True Then
            intUserID = oSecurityCheck.UserID
            'get the current user details
            oUserDetails = oSecurityCheck.UserDetails
            ' The mapping is inverted on purpose as written: a TerminalServices user gets "0" and
            ' everyone else gets "1".
            If CType(Session("HD_User"), UserDetails).TerminalServices Then
                hdnTS.Value = "0"
            Else
                hdnTS.Value = "1"
            End If
        Else
            'user not logged in. redirect to login page
            Response.Redirect("denied.aspx")
        End If
        ' Region is applied after construction, so any date formatting done later in the request
        ' uses the global region setting.
        oDateFormat = New DateFormatTools(strConnect)
        oSystemTools.ConnectionString = strConnect
        oDateFormat.Region = intRegionID
        ' The label is wrapped in braces as a placeholder entry; for example, a SysLabel8 of
        ' "Queue" gives "{ Select Queue }".
        strDefaultKeyLabel = "{ Select " & oGlobalSettings.SysLabels.Item("SysLabel8") & " }"
        ltDefaultKeyLabel.Text = strDefaultKeyLabel
        blnNewChangeRequest = False
        'Check for global preferences. If custom scripts enabled, then add custom script file to header
        If oGlobalSettings.EnableCustomScripts Then
            ' Added outside the IsPostBack check, so the custom script tag is placed in the header
            ' on every request, including postbacks.
            Dim mycontrol As New LiteralControl
            mycontrol.Text = "<script type=""text/javascript"" src=""scripts/custom_manage_changerequest.js""></script>"
            Page.Header.Controls.Add(mycontrol)
        End If
        ' The selection IDs are reset to 0 on every request; the branches below may change them,
        ' and the Set_ calls later bind whatever value each one holds by then.
        intChangeRequestTypeID = 0
        intReceivedByID = 0
        intPriorityID = 0
        intUrgencyID = 0
        intRiskID = 0
        intProductTypeID = 0
        intProductID = 0
        intImpactID = 0
        intServiceAreaID = 0
        intSymptomCodeID = 0
        intCauseCodeID = 0
        intJustificationCodeID = 0
        intUpdate = 0
        ' The feature flags are written as "1"/"0" hidden values so client script can read them.
        If oGlobalSettings.VersaAssets() Then
            hdnVersaAssets.Value = "1"
        Else
            hdnVersaAssets.Value = "0"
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

        ' Registered against UpdatePanel1 under the key "AM", so the policy message script is
        ' queued again on full and partial postbacks alike.
        ScriptManager.RegisterStartupScript(UpdatePanel1, UpdatePanel1.GetType(), "AM", "cmdDisplayPolicyMessage();", True)
        If Not Page.IsPostBack Then
            'Page is being loaded for the first time
            blnPageIsLoading = True
            ' A missing or non-numeric dmode defaults to "1"; a later save with mode 2 redirects
            ' to close.htm only in that display mode.
            If IsNumeric(Request.QueryString("dmode")) Then
                hdnDisplayMode.Value = Request.QueryString("dmode")
            Else
                hdnDisplayMode.Value = "1"
            End If
            ' Template path: the rich-text fields are cleared first so template content is not
            ' mixed with earlier values.
            If IsNumeric(Request.QueryString("templateid")) Then
                SetDefaultRichText()
                intTemplateID = Request.QueryString("templateid")
                ' A failed template load marks the ID as -99, which later triggers the default
                ' keys and is stored in txtTemplateID.
                If Get_ChangeRequestTemplateDetails(intTemplateID) Then
                    'Fill the controls with the template details
                    intUpdate = 1
                Else
                    intTemplateID = -99
                End If
                ' Template editing reuses the edit-mode form but hides child, link, watcher,
                ' approval, billing and archive controls that only apply to a saved change
                ' request.
                SetFormToEditMode()
                SetFormChangeRequestAssignment(oChangeRequestTemplateDetails.QueueID,
                                               oChangeRequestTemplateDetails.SkillGroupID,
                                               oChangeRequestTemplateDetails.UserID)
                divChildChangeRequest.Visible = False
                divLinkToChild.Visible = False
                divButtonChangeRequestWatchers.Visible = False
                ActionLog_Buttons(0)
                btnStartApproval.Enabled = False
                vBillingModule.Visible = False
                divArchiveSpacer.Visible = False
                divArchive.Visible = False
                txtStartTime.Value = "Time Logged"
                Set_PageTitle(2)
                If intTemplateID = -99 Then
                    SetFormDefaultKeys(strDefaultKeyLabel)
                End If
                ' txtTemplateID carries the ID into postbacks; because even "-99" is numeric, a
                ' later save goes through Set_ChangeRequestTemplateDetails instead of
                ' Update_Click.
                txtTemplateID.Value = intTemplateID.ToString
            Else
                ' A missing or non-numeric templateid sets the ID to 0, and only an ID of 0 enters
                ' the change request branch below.
                intTemplateID = 0
            End If
            If intTemplateID = 0 Then
                divRowTemplateName.Visible = False
                strRecordID = Request.QueryString("changerequestid")
                ' A missing or non-numeric mode becomes 0, which falls through to Case Else and
                ' opens the record for normal viewing.
                If IsNumeric(Request.QueryString("mode")) Then
                    intMode = Request.QueryString("mode")
                Else
                    intMode = 0
                End If

                ' Both GUIDs must be present; they are only used when a brand-new request is
                ' created from a company and contact.
                If Request.QueryString("companyidguid") <> "" And Request.QueryString("contactidguid") <> "" Then
                    blnCreateChangeRequest = True
                    strCompanyIDGUID = Request.QueryString("companyidguid")
                    strContactIDGUID = Request.QueryString("contactidguid")
                Else
                    blnCreateChangeRequest = False
                End If

                ' IsNumeric guards the implicit string-to-integer conversion on the next line.
                If strRecordID <> "" And IsNumeric(strRecordID) Then
                    intChangeRequestID = strRecordID
                    Dim intResult As Integer = 0
                    ' A result of 0 blocks access: the user is sent to denied.aspx when the record
                    ' is valid, or to message 82 when it is not. Server.Transfer and
                    ' Response.Redirect both end the current page.
                    intResult = oSecurityCheck.CheckChangeRequest(intChangeRequestID, CType(Session("HD_USER"), UserDetails).UserID)
                    If intResult = 0 Then
                        If oSecurityCheck.IsChangeRequestValid Then
                            Server.Transfer("denied.aspx")
                        Else
                            Response.Redirect("SystemMsg.aspx?msgmode=82&changerequestid=" & intChangeRequestID.ToString)
                        End If
                    End If
                    Select Case intMode
                        ' Copying a request: the source is loaded into the form, but the logged-by
                        ' name is replaced by the current user and the source ID is kept as the
                        ' parent in txtChangeRequestPID.
                        Case 2
                            'create new change request based on existing change request
                            blnNewChangeRequest = True
                            intChangeRequestPID = intChangeRequestID
                            SetFormToNewChangeRequest(False, "", "", "", strDefaultKeyLabel)
                            Get_ChangeRequestDetails(intChangeRequestPID, 0, 0, 0)
                            intQueueID = oChangeRequestDetails1.QueueID
                            oChangeRequestDetails1.HDUserFullName = CType(Session("HD_USER"), UserDetails).UserFirstName & " " & CType(Session("HD_USER"), UserDetails).UserLastName
                            lblLoggedBy.Text = oChangeRequestDetails1.HDUserFullName
                            SetFormChangeRequestAssignment(oChangeRequestDetails1.QueueID, oChangeRequestDetails1.SkillGroupID, oChangeRequestDetails1.UserID)
                            txtChangeRequestPID.Value = intChangeRequestPID.ToString
                        ' Unlike mode 2, no source details are loaded here; the form gets default
                        ' keys, and intQueueID is not set in this branch before Set_Priority uses
                        ' it.
                        Case 3
                            'create new change request based on existing change request for new client
                            blnNewChangeRequest = True
                            intChangeRequestPID = intChangeRequestID
                            SetFormToNewChangeRequest(False, "", "", "", strDefaultKeyLabel)
                            SetFormDefaultKeys(strDefaultKeyLabel)
                            txtChangeRequestPID.Value = intChangeRequestPID.ToString
                        ' Read-only view: hdnReadOnly "1" later selects page title -1, and no
                        ' access audit is written on this path.
                        Case -1
                            'view existing change request. Lets lock out all input fields
                            hdnReadOnly.Value = "1"
                            blnNewChangeRequest = False
                            Get_ChangeRequestDetails(intChangeRequestID, 0, 0, 0)
                            intUpdate = 1
                            intQueueID = oChangeRequestDetails1.QueueID
                            SetFormToEditMode()
                            SetFormChangeRequestAssignment(oChangeRequestDetails1.QueueID, oChangeRequestDetails1.SkillGroupID, oChangeRequestDetails1.UserID)
                        Case Else
                            'view existing change request
                            If intResult = -1 Then
                                Response.Redirect("SystemMsg.aspx?msgmode=81&changerequestid=" & intChangeRequestID.ToString)
                            End If
                            blnNewChangeRequest = False
                            Get_ChangeRequestDetails(intChangeRequestID, 0, 0, 0)
                            intUpdate = 1
                            intQueueID = oChangeRequestDetails1.QueueID
                            SetFormToEditMode()
                            SetFormChangeRequestAssignment(oChangeRequestDetails1.QueueID, oChangeRequestDetails1.SkillGroupID, oChangeRequestDetails1.UserID)
                            ' An access audit is recorded only for this normal view path, and only
                            ' when the global setting is on.
                            If oGlobalSettings.UserAccessAudit Then
                                oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, intChangeRequestID, RecordTypes.ChangeRequests, 0, 0, "")
                            End If
                    End Select

                Else
                    'create a new change request
                    blnNewChangeRequest = True
                    ' A reqloggeddate that is not a valid date is dropped, so the new request uses
                    ' no preset logged date.
                    strReqLoggedDate = Request.QueryString("reqloggeddate")
                    If IsDate(strReqLoggedDate) = False Then
                        strReqLoggedDate = ""
                    End If
                    SetFormToNewChangeRequest(blnCreateChangeRequest, strCompanyIDGUID, strContactIDGUID, strReqLoggedDate, strDefaultKeyLabel)
                    If IsNumeric(Request.QueryString("reqtemplateid")) Then
                        ' A numeric reqtemplateid is passed through to a hidden field; anything
                        ' else leaves the field empty.
                        txtReqTemplateID.Value = Request.QueryString("reqtemplateid")
                    Else
                        txtReqTemplateID.Value = ""
                    End If
                    If IsNumeric(Request.QueryString("reqassetid")) Then
                        Dim intAssetID As Integer
                        intAssetID = Request.QueryString("reqassetid")
                        If (oGlobalSettings.VersaAssets() = True) Then
                            Dim oAsset As New VersaAssetDetails
                            oAsset.ConnectionString = oGlobalSettings.VersaAssetsDSN
                        End If
                    End If

                    ' Seeds the new request from a call (source type 2). If both reqcallid and
                    ' reqproblemid are present, the problem load below runs second, so its queue
                    ' ends up in intQueueID.
                    If IsNumeric(Request.QueryString("reqcallid")) Then
                        Dim intCallID As Integer = 0
                        intCallID = Request.QueryString("reqcallid")
                        Get_ChangeRequestDetails(intChangeRequestID, 2, intCallID, 1)
                        intQueueID = oChangeRequestDetails1.QueueID
                    End If
                    If IsNumeric(Request.QueryString("reqproblemid")) Then
                        Dim intProblemID As Integer = 0
                        intProblemID = Request.QueryString("reqproblemid")
                        Get_ChangeRequestDetails(intChangeRequestID, 3, intProblemID, 1)
                        intQueueID = oChangeRequestDetails1.QueueID
                    End If
                End If

                ' The title code is -1 for read-only, 1 for all other change request views, and 2
                ' on the template path above.
                If hdnReadOnly.Value = "1" Then
                    Set_PageTitle(-1)
                Else
                    Set_PageTitle(1)
                End If
                ' Records the time the form was opened, formatted like "2:05:09 PM"; the template
                ' path shows the literal "Time Logged" instead.
                txtStartTime.Value = Format(Now, "h:mm:ss tt")

            End If
            ' hdnUpdate is 1 when an existing record or a found template was loaded, and 0 for new
            ' entries and missing templates.
            hdnUpdate.Value = intUpdate.ToString
            ltChangeRequestText.Text = oGlobalSettings.SysLabels.Item("SysLabel45")
            ltQueueText.Text = oGlobalSettings.SysLabels.Item("SysLabel8")
            ltSkillGroupText.Text = oGlobalSettings.SysLabels.Item("SysLabel9")
            ltUserText.Text = oGlobalSettings.SysLabels.Item("SysLabel10")
            divUpdateChangeRequest.Attributes.Add("title", "Update " & oGlobalSettings.SysLabels.Item("SysLabel41"))
            divChildChangeRequest.Attributes.Add("title", "New Child " & oGlobalSettings.SysLabels.Item("SysLabel41"))
            divLinkToChild.Attributes.Add("title", "Link To Child " & oGlobalSettings.SysLabels.Item("SysLabel41"))
            intManualClientDetails = oGlobalSettings.ManualClientDetails()
            ' The manual-client-details setting value is handed to Disable_EditClientDetails; 0
            ' leaves the client fields editable.
            If intManualClientDetails <> 0 Then
                Disable_EditClientDetails(intManualClientDetails)
            End If

            hdnChangeRequestID.Value = intChangeRequestID.ToString
            ' Each double-click handler passes a lookup list number and the target field name; the
            ' contact and requester versions of a field share the same list number.
            txtChangeRequest.Attributes.Add("ondblclick", "cmdLookupList(10, 'txtChangeRequest');")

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

            ' The email fields use the CRM lookup instead, with '1' for the contact and '2' for
            ' the requester.
            txtEmail.Attributes.Add("ondblclick", "cmdCRMLookUp('1');")
            txtReqEmail.Attributes.Add("ondblclick", "cmdCRMLookUp('2');")

            If oGlobalSettings.NotifyOnClose Then
                ltNotifyOnClose.Text = "true"
            Else
                ltNotifyOnClose.Text = "false"
            End If
            ' Assigned before the page-wide DataBind and the list setters below, so they see the
            ' same ID stored in hdnChangeRequestID.
            oChangeRequestDetails1.ChangeRequestID = intChangeRequestID
            SetTypeAheadEvents()
            ' DataBind runs first; the Set_ calls after it then fill each list using the selection
            ' ID left by the branch above, or 0.
            Me.Page.DataBind()
            Set_ChangeRequestTypes(intChangeRequestTypeID)
            Set_ReceivedBy(intReceivedByID)
            Set_Urgency(intUrgencyID)
            Set_Risk(intRiskID)
            Set_ProductType(intProductTypeID)
            Set_Product(intProductID)
            Set_Impact(intImpactID)
            Set_ServiceArea(intServiceAreaID)
            Set_SymptomCode(intSymptomCodeID)
            Set_CauseCode(intCauseCodeID)
            Set_JustificationCode(intJustificationCodeID)
            ' Priority also takes intQueueID, which only the paths that load details or seed from
            ' a call or problem set.
            Set_Priority(intQueueID, intPriorityID)
            Refresh_Approvals()

            ' Labels 20 to 24 reuse SysLabel15 to 19, so they show the same text as labels 15 to
            ' 19.
            lblCustLabel3.Text = oGlobalSettings.SysLabels.Item("SysLabel45")
            lblCustLabel4.Text = oGlobalSettings.SysLabels.Item("SysLabel43")
            lblCustLabel8.Text = oGlobalSettings.SysLabels.Item("SysLabel8")
            lblCustLabel9.Text = oGlobalSettings.SysLabels.Item("SysLabel9")
            lblCustLabel10.Text = oGlobalSettings.SysLabels.Item("SysLabel10")
            lblCustLabel11.Text = oGlobalSettings.SysLabels.Item("SysLabel11")
            lblCustLabel12.Text = oGlobalSettings.SysLabels.Item("SysLabel12")
            lblCustLabel13.Text = oGlobalSettings.SysLabels.Item("SysLabel13")
            lblCustLabel14.Text = oGlobalSettings.SysLabels.Item("SysLabel14")
            lblCustLabel15.Text = oGlobalSettings.SysLabels.Item("SysLabel15")
            lblCustLabel16.Text = oGlobalSettings.SysLabels.Item("SysLabel16")
            lblCustLabel17.Text = oGlobalSettings.SysLabels.Item("SysLabel17")
            lblCustLabel18.Text = oGlobalSettings.SysLabels.Item("SysLabel18")
            lblCustLabel19.Text = oGlobalSettings.SysLabels.Item("SysLabel19")
            lblCustLabel20.Text = oGlobalSettings.SysLabels.Item("SysLabel15")
            lblCustLabel21.Text = oGlobalSettings.SysLabels.Item("SysLabel16")
            lblCustLabel22.Text = oGlobalSettings.SysLabels.Item("SysLabel17")
            lblCustLabel23.Text = oGlobalSettings.SysLabels.Item("SysLabel18")
            lblCustLabel24.Text = oGlobalSettings.SysLabels.Item("SysLabel19")
            lblCustLabel25.Text = oGlobalSettings.SysLabels.Item("SysLabel46")
            lblCustLabel26.Text = oGlobalSettings.SysLabels.Item("SysLabel47")
            lblCustLabel27.Text = oGlobalSettings.SysLabels.Item("SysLabel48")
            lblCustLabel28.Text = oGlobalSettings.SysLabels.Item("SysLabel49")
            lblCustLabel29.Text = oGlobalSettings.SysLabels.Item("SysLabel50")
            lblCustLabel30.Text = oGlobalSettings.SysLabels.Item("SysLabel51")
            lblCustLabel501.Text = oGlobalSettings.SysLabels.Item("SysLabel501")
            lblCustLabel502.Text = oGlobalSettings.SysLabels.Item("SysLabel502")
            lblCustLabel503.Text = oGlobalSettings.SysLabels.Item("SysLabel503")
            lblCustLabel504.Text = oGlobalSettings.SysLabels.Item("SysLabel504")
            lblCustLabel505.Text = oGlobalSettings.SysLabels.Item("SysLabel505")
            lblCustLabel506.Text = oGlobalSettings.SysLabels.Item("SysLabel506")
            lblCustLabel507.Text = oGlobalSettings.SysLabels.Item("SysLabel507")
            lblCustLabel508.Text = oGlobalSettings.SysLabels.Item("SysLabel508")
            lblCustLabel509.Text = oGlobalSettings.SysLabels.Item("SysLabel509")
            lblCustLabel510.Text = oGlobalSettings.SysLabels.Item("SysLabel510")
            lblCustLabel511.Text = oGlobalSettings.SysLabels.Item("SysLabel511")
            lblCustLabel512.Text = oGlobalSettings.SysLabels.Item("SysLabel512")
            lblCustLabel513.Text = oGlobalSettings.SysLabels.Item("SysLabel513")
            lblCustLabel514.Text = oGlobalSettings.SysLabels.Item("SysLabel514")
            lblCustLabel515.Text = oGlobalSettings.SysLabels.Item("SysLabel515")
            lblCustLabel516.Text = oGlobalSettings.SysLabels.Item("SysLabel516")
            lblCustLabel517.Text = oGlobalSettings.SysLabels.Item("SysLabel517")
            lblCustLabel518.Text = oGlobalSettings.SysLabels.Item("SysLabel518")
            lblCustLabel519.Text = oGlobalSettings.SysLabels.Item("SysLabel519")
            lblCustLabel520.Text = oGlobalSettings.SysLabels.Item("SysLabel520")
        Else
            'page has been posted back
            If hdnSaving.Value = "1" Then
                ' The session geolocation is copied only when present; otherwise strGeoLocation
                ' keeps its existing value.
                If Not IsNothing(Session("HD_GEOLOCATION")) Then
                    strGeoLocation = Session("HD_GEOLOCATION")
                End If
                If IsNumeric(hdnSaveMode.Value) Then
                    intSaveMode = hdnSaveMode.Value
                End If
                If IsNumeric(txtTemplateID.Value) Then
                    intTemplateID = txtTemplateID.Value
                    ' The save returns the template ID that is used from here on, which replaces
                    ' the posted value, including -99.
                    intTemplateID = Set_ChangeRequestTemplateDetails(intTemplateID)
                    If intSaveMode = 1 Then
                        Get_ChangeRequestTemplateDetails(intTemplateID)
                        txtTemplateID.Value = intTemplateID.ToString
                        intUpdate = 1
                        hdnUpdate.Value = intUpdate.ToString
                        ' Clearing hdnSaving stops the next postback from saving again.
                        hdnSaving.Value = ""

                        ActionLog_Buttons(0)
                        SetFormToEditMode()
                        Set_PageTitle(2)
                        Me.Page.DataBind()
                    End If
                Else
                    ' Update_Click saves the form and returns the change request ID that the
                    ' reload and the lock handling use.
                    intChangeRequestID = Update_Click()

                    If intSaveMode = 1 Then
                        ' In save mode 1 the current user's ID is passed to
                        ' Lock_Unlock_ChangeRequest before the saved record is reloaded into the
                        ' form.
                        Lock_Unlock_ChangeRequest(intChangeRequestID, CType(Session("HD_USER"), UserDetails).UserID)
                        Get_ChangeRequestDetails(intChangeRequestID, 0, 0, 0)
                        intUpdate = 1
                        hdnUpdate.Value = intUpdate.ToString
                        ' The save flags, the logged-date override and the assignment and due-date
                        ' alert fields are reset, so the reloaded form starts a fresh edit and a
                        ' later postback does not repeat the save or the alerts.
                        hdnSaving.Value = ""
                        hdnSaveMode.Value = ""
                        hdnOverrideLoggedDate.Value = "0"
                        ActionLog_Buttons(1)
                        SetFormToEditMode()
                        SetFormChangeRequestAssignment(oChangeRequestDetails1.QueueID, oChangeRequestDetails1.SkillGroupID, oChangeRequestDetails1.UserID)
                        divChildChangeRequest.Visible = True
                        divLinkToChild.Visible = True
                        txtAssignmentAlertComments.Value = ""
                        txtAssignmentAlertStatus.Value = "0"
                        txtDueDateNotificationComments.Value = ""
                        hdnDueDateChangeNotification.Value = "0"
                        Refresh_Approvals()
                        Set_PageTitle(1)
                        Me.Page.DataBind()
                    End If

                    ' Save mode 2 passes 0 as the user ID to Lock_Unlock_ChangeRequest and skips
                    ' the reload.
                    If intSaveMode = 2 Then
                        Lock_Unlock_ChangeRequest(intChangeRequestID, 0)
                    End If
                End If

                ' Sits outside the template check, so it applies to both template and change
                ' request saves; in other display modes the page just renders again.
                If intSaveMode = 2 Then
                    If hdnDisplayMode.Value = "1" Then
                        Response.Redirect("close.htm")
                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the four rich-text fields and always returns True; Page_Load ignores the result.
    ''' </summary>
    Public Function SetDefaultRichText() As Boolean
        txtDetails.Value = ""
        txtABusinessImpactAnalysis.Value = ""
        txtATechnicalResources.Value = ""
        txtPostImplementationReview.Value = ""
        Return True

    End Function


    ''' <summary>
    ''' Counts audit rows for the current intChangeRequestID that have ActionID 241 and IsUnread 1;
    ''' COUNT(ActionCount) leaves out rows whose ActionCount is null.
    ''' </summary>
    Public Function CountUnreadEmails() As Integer
        Dim intCount As Integer = 0
        ' Builds the query in the shared strSQL field, with the ID taken from the page field
        ' rather than a parameter.
        strSQL = "SELECT COUNT(ActionCount) As NumRecs " &
                 "FROM tbl_ChangeRequestAudit " &
                 "WHERE ActionID = 241 AND IsUnread = 1 AND ChangeRequestID = " & intChangeRequestID.ToString
        Dim dbExecute As New SqlDatabase(strConnect)
        Dim dr As IDataReader = dbExecute.ExecuteReader(CommandType.Text, strSQL)

        ' A COUNT query returns one row, so Read normally succeeds; the DBNull check and the
        ' starting value of 0 cover any other case.
        If dr.Read Then
            If Not (IsDBNull(dr.Item("NumRecs"))) Then
                intCount = dr.Item("NumRecs")
            End If
        End If
        dr.Close()
        dr = Nothing
        Return intCount
    End Function


    ''' <summary>
    ''' Returns True and does nothing else; Page_Load calls it on first load before the page-wide
    ''' DataBind.
    ''' </summary>
    Public Function SetTypeAheadEvents() As Boolean
        Return True
    End Function

End Class
