' Sets up the rich problem-record page on the first request and handles saves on postback. Every
' request first gives the business components a connection string, checks the licence for module
' 12 and the user's session, and copies global settings into page fields and hidden inputs. On a
' first load it builds the form in one of several ways: from a template, as a view or copy of an
' existing problem, or as a blank new problem. It then fills labels, type-ahead handlers and
' dropdowns. On a postback it saves either the template or the problem according to hidden fields
' written earlier, then re-renders the form, locks the problem or closes the window. Page-level
' fields such as intProblemID, intUpdate, intQueueID and the oProblemDetails1 component carry
' state between these steps and the helper methods. Because of this, the order of calls in
' Page_Load matters.
Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.VisualBasic
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.Web


Partial Public Class manage_problem_rich
    Inherits System.Web.UI.Page

#Region "Class Level Variables"

    ''' <summary>
    ''' Billing user control. It is hidden when the form edits a template instead of a problem.
    ''' </summary>
    Protected WithEvents vBillingModule As ProblemBillingModule

#End Region

    ''' <summary>
    ''' Runs on every request. Response.Redirect and Server.Transfer end the current response, so no
    ''' code after a redirect here runs.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim intSaveMode As Integer = 0
        Dim strProblemID As String = String.Empty
        Dim strProblemPID As String = String.Empty 'Parent ProblemID
        Dim strDefaultKeyLabel As String = String.Empty
        Dim strReqLoggedDate As String = String.Empty
        Dim blnCompanyExists As Boolean = False
        Dim strCompanyIDGUID As String = String.Empty
        Dim strContactIDGUID As String = String.Empty
        Dim intTemplateID As Integer = 0
        Dim intManualClientDetails As Integer = 0
        'GOT TO GET THESE VARIABLES BEFORE MODIFICATION IS CHECKED
        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        blnPriorityDueDateChangedPrompt = oGlobalSettings.PriorityDueDateChangedPrompt
        intEmailRequestors = oGlobalSettings.EmailRequestors
        ' The CRM module number is written to a hidden field as text so the page can post it back.
        hdnCRMModuleID.Value = CStr(oGlobalSettings.CRMModule)

        'Initialize Business Components
        oProblemTemplateDetails.ConnectionString = oGlobalSettings.ConnectionString
        oProblemDetails1.ConnectionString = oGlobalSettings.ConnectionString
        oProblemDetails2.ConnectionString = oGlobalSettings.ConnectionString
        oQueueDetails1.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        'check if the Service Request module is enabled on the site
        Dim blnCheckModule As Boolean = False
        Dim oAppLic As New AlreRen.belroLor.Library.ApplicationLicense
        ' The licence check reads its connection string from AppConfiguration, not from
        ' oGlobalSettings like the other components.
        oAppLic.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If oAppLic.CheckLicenseKey("") Then
            blnCheckModule = oAppLic.CheckModule(12)
        End If
        oAppLic = Nothing
        ' If the key check fails, blnCheckModule stays False. Both a bad key and a disabled module
        ' therefore lead to the same restriction page.
        If blnCheckModule = False Then
            Response.Redirect("LicenseRestriction.aspx?moduleid=12")
        End If

        'GET USER DETAILS - REQUIRED
        If oSecurityCheck.RunCheck() Then
            intUserID = oSecurityCheck.UserID
            oUserDetails = oSecurityCheck.UserDetails
            ' The mapping is TerminalServices True to "0" and False to "1". Anything that reads
            ' hdnTS depends on this mapping.
            If CType(Session("HD_User"), UserDetails).TerminalServices Then
                hdnTS.Value = "0"
            Else
                hdnTS.Value = "1"
            End If
        Else
            Response.Redirect("denied.aspx")
        End If
        ' The date tools are built from the page-level strConnect, and the region is set just
        ' below. Any date formatting must run after that assignment.
        oDateFormat = New DateFormatTools(strConnect)
        oSystemTools.ConnectionString = strConnect

        'Set the Format Date Tools region
        oDateFormat.Region = intRegionID

        ' The label of the empty choice is built from a system label. For example, a SysLabel8 of
        ' "Queue" gives "{ Select Queue }".
        strDefaultKeyLabel = "{ Select " + CStr(oGlobalSettings.SysLabels("SysLabel8")) + " }"
        ltDefaultKeyLabel.Text = strDefaultKeyLabel

        blnNewProblem = False
        If oGlobalSettings.EnableCustomScripts = True Then
            Dim oLit As New LiteralControl
            oLit.Text = "<script type=""text/javascript"" src=""scripts/custom_manage_problem.js""></script>"
            Page.Header.Controls.Add(oLit)
        End If
        ' These IDs are reset to 0 on every request, postbacks included. The dropdown setters
        ' further down receive whatever values they hold by then.
        intProblemTypeID = 0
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
        intRootCauseDeterminedByID = 0
        intRootCauseCodeID = 0
        intWorkaroundCreatedByID = 0
        intWorkaroundCategoryID = 0
        intUpdate = 0 'Flag denoting if this is an existing problem or a new one.
        ' Global feature flags are written into hidden inputs as "1" or "0" so they reach the
        ' browser with the page.
        If oGlobalSettings.VersaAssets = True Then
            hdnVersaAssets.Value = "1"
        Else
            hdnVersaAssets.Value = "0"
        End If

        If oGlobalSettings.FormsModule = True Then
            hdnFormsModule.Value = "1"
        Else
            hdnFormsModule.Value = "0"
        End If

        If blnPriorityDueDateChangedPrompt = True Then
            hdnPriorityDueDateChangedPrompt.Value = "1"
        Else
            hdnPriorityDueDateChangedPrompt.Value = "0"
        End If

        '*************
        '* FORM SETUP
        '*************
        If Page.IsPostBack = False Then

            'Set display mode
            If IsNumeric(Request.QueryString("dmode")) = True Then
                ' Any numeric dmode is taken as it is. A missing or non-numeric value defaults to
                ' "1", and the save branch checks that same value before closing the window.
                hdnDisplayMode.Value = Request.QueryString("dmode")
            Else
                hdnDisplayMode.Value = "1"
            End If

            'check if a template is being used to create a new problem
            If IsNumeric(Request.QueryString("templateid")) = True Then
                'new problem from a template

                SetDefaultRichText()
                'Check for a template id and set the update mode.
                intTemplateID = CInt(Request.QueryString("templateid"))
                ' A template that loads switches the form to update mode (intUpdate = 1). If it
                ' does not load, -99 is kept as a marker, and the default keys are set below
                ' instead.
                If Get_TemplateDetails(intTemplateID) = True Then
                    intUpdate = 1
                Else
                    intTemplateID = -99
                End If
                SetFormToEditMode()
                ' Queue, skill group and user assignment come from the template component just
                ' loaded.
                SetFormProblemAssignment(oProblemTemplateDetails.QueueID, oProblemTemplateDetails.SkillGroupID, oProblemTemplateDetails.UserID)

                'Hide unwanted form buttons
                divChildProblem.Visible = False
                divLinkToChild.Visible = False
                divButtonProblemWatchers.Visible = False
                ActionLog_Buttons(0)
                vBillingModule.Visible = False
                divArchiveSpacer.Visible = False
                divArchive.Visible = False

                ' Templates show this fixed text where problems show the current time.
                txtStartTime.Value = "Time Logged"

                Title = CType(oGlobalSettings.SysLabels("SysLabel33"), String) + " Template Properties"
                'Set Form Default Keys - search type-ahead label with associated hidden field

                If intTemplateID = -99 Then
                    SetFormDefaultKeys(strDefaultKeyLabel)
                End If
                ' Writing the ID (or -99) into txtTemplateID routes the next postback into the
                ' template-save branch, because IsNumeric succeeds for both values.
                txtTemplateID.Value = intTemplateID.ToString
            Else
                'new problem from scratch
                intTemplateID = 0
            End If

            ' Reached only when no numeric templateid was supplied. Here the form edits a problem
            ' instead of a template.
            If intTemplateID = 0 Then
                divRowTemplateName.Visible = False
                strProblemID = Request.QueryString("problemid")

                If IsNumeric(Request.QueryString("mode")) Then
                    intMode = CInt(Request.QueryString("mode"))
                Else
                    intMode = 0
                End If

                ' A missing query-string value is Nothing, and Nothing <> "" is False in VB. Both
                ' GUIDs must therefore be present and non-empty for the company lookup to be used.
                If Request.QueryString("companyidguid") <> "" And Request.QueryString("contactidguid") <> "" Then
                    blnCompanyExists = True
                    strCompanyIDGUID = Request.QueryString("companyidguid")
                    strContactIDGUID = Request.QueryString("contactidguid")
                Else
                    blnCompanyExists = False
                End If

                ' A missing problemid also counts as empty, so the request falls through to the
                ' blank new-problem branch below.
                If strProblemID <> "" And IsNumeric(strProblemID) = True Then
                    'we have passed a problem id
                    intProblemID = CInt(strProblemID)
                    'Mode #2 NEW CLIENT REQUEST FROM AN EXISTING PROBLEM
                    'Mode #3 NEW PROBLEM BASED ON AN EXISTING PROBLEM
                    'Mode #-1 READ ONLY
                    Dim intSecurityResult As Integer = 0
                    ' A result of 0 denies access or shows a message, depending on IsProblemValid.
                    ' A result of -1 redirects only in the default mode (Case Else), not in modes
                    ' 2, 3 or -1.
                    intSecurityResult = oSecurityCheck.CheckProblem(intProblemID, CType(Session("HD_USER"), UserDetails).UserID)
                    If intSecurityResult = 0 Then
                        If oSecurityCheck.IsProblemValid Then
                            Server.Transfer("denied.aspx")
                        Else
                            Response.Redirect("SystemMsg.aspx?msgmode=42&problemid=" & intProblemID.ToString)
                        End If
                    End If
                    ' For example, "?problemid=57&mode=2" opens a new problem whose parent is 57.
                    ' With mode=-1 the form opens 57 read-only, and any other mode opens 57 for
                    ' editing.
                    Select Case intMode
                        Case 2
                            blnNewProblem = True

                            ' The parent ID must be saved before SetFormToNewProblem runs, because
                            ' that method replaces intProblemID with a newly allocated number.
                            intProblemPID = intProblemID 'Parent ProblemID
                            SetFormToNewProblem(False, "", "", "", strDefaultKeyLabel)
                            ' The parent's details are loaded into oProblemDetails1 so the new
                            ' problem can start from them. The parent's queue is kept in
                            ' intQueueID for Set_Priority.
                            Me.Get_ProblemDetails(intProblemPID, 0, 0, 0)
                            intQueueID = oProblemDetails1.QueueID 'store the original problems queueid for the new problem priority
                            ' The name is set again after the parent is loaded, so the logged-by
                            ' label shows the current session user.
                            oProblemDetails1.HDUserFullName = CType(Session("HD_USER"), UserDetails).UserFirstName + " " + CType(Session("HD_USER"), UserDetails).UserLastName
                            lblLoggedBy.Text = oProblemDetails1.HDUserFullName
                            SetFormProblemAssignment(oProblemDetails1.QueueID, oProblemDetails1.SkillGroupID, oProblemDetails1.UserID)
                            ' This must come after SetFormToNewProblem, which resets txtProblemPID
                            ' to "0".
                            txtProblemPID.Value = intProblemPID.ToString 'Parent ProblemID
                        Case 3
                            blnNewProblem = True

                            intProblemPID = intProblemID
                            ' Mode 3 loads no parent details. The new problem starts from default
                            ' keys, with only the parent link kept.
                            SetFormToNewProblem(False, "", "", "", strDefaultKeyLabel)
                            SetFormDefaultKeys(strDefaultKeyLabel)
                            ' Set after SetFormToNewProblem for the same reason as in mode 2.
                            txtProblemPID.Value = intProblemPID.ToString 'Parent ProblemID
                        Case -1
                            ' The read-only flag goes into a hidden field and into the title
                            ' suffix. The problem still loads in edit mode so that its values are
                            ' shown.
                            hdnReadOnly.Value = "1"
                            strReadOnly = " READ ONLY"
                            blnNewProblem = False
                            Me.Get_ProblemDetails(intProblemID, 0, 0, 0)
                            intUpdate = 1
                            intQueueID = oProblemDetails1.QueueID 'store the original problems queueid for the new problem priority
                            SetFormToEditMode()
                            SetFormProblemAssignment(oProblemDetails1.QueueID, oProblemDetails1.SkillGroupID, oProblemDetails1.UserID)
                        Case Else
                            ' Only in this default mode does a security result of -1 send the user
                            ' to a message page instead of opening the problem.
                            If intSecurityResult = -1 Then
                                Response.Redirect("SystemMsg.aspx?msgmode=41&problemid=" & intProblemID.ToString)
                            End If
                            blnNewProblem = False

                            Me.Get_ProblemDetails(intProblemID, 0, 0, 0)
                            intUpdate = 1
                            intQueueID = oProblemDetails1.QueueID 'store the original problems queueid for the new problem priority
                            SetFormToEditMode()
                            SetFormProblemAssignment(oProblemDetails1.QueueID, oProblemDetails1.SkillGroupID, oProblemDetails1.UserID)
                    End Select
                Else
                    'populate form with userdetails instead of a new client etc
                    blnNewProblem = True

                    ' Only a value that parses as a date is kept. Anything else becomes empty, so
                    ' SetFormToNewProblem uses the current time and clears the override flag.
                    strReqLoggedDate = Request.QueryString("reqloggeddate")
                    If IsDate(strReqLoggedDate) = False Then strReqLoggedDate = ""
                    Me.SetFormToNewProblem(blnCompanyExists, strCompanyIDGUID, strContactIDGUID, strReqLoggedDate, strDefaultKeyLabel)
                    'run the request from request call
                    If IsNumeric(Request.QueryString("reqtemplateid")) = True Then
                        ' A non-numeric or missing reqtemplateid leaves the field empty.
                        txtReqTemplateID.Value = Request.QueryString("reqtemplateid")
                    Else
                        txtReqTemplateID.Value = ""
                    End If
                    Dim intReqAssetID As Integer = 0
                    If IsNumeric(Request.QueryString("reqassetid")) = True Then
                        intReqAssetID = CInt(Request.QueryString("reqassetid"))
                        If oGlobalSettings.VersaAssets = True Then
                            Dim oAssetSystem As New VersaAssetDetails
                            oAssetSystem.ConnectionString = oGlobalSettings.VersaAssetsDSN
                            oAssetSystem = Nothing
                        End If
                    End If
                    ' With a numeric reqcallid, details are loaded with mode arguments 2 and 1
                    ' against the problem number just allocated by SetFormToNewProblem. The
                    ' resulting queue is kept for Set_Priority.
                    If IsNumeric(Request.QueryString("reqcallid")) = True Then
                        Dim intReqCallID As Integer = 0
                        intReqCallID = CInt(Request.QueryString("reqcallid"))
                        Get_ProblemDetails(intProblemID, 2, intReqCallID, 1)
                        intQueueID = oProblemDetails1.QueueID 'store the original problems queueid for the new problem priority
                    End If

                End If
                ' Only an existing problem puts its status text into the title. New problems show
                ' an empty status.
                Dim strMode As String = ""
                If blnNewProblem = False Then
                    strMode = oProblemDetails1.ProblemStatus
                End If
                ' Status ID 9 forces read-only. For any other status the archive controls are
                ' hidden.
                If oProblemDetails1.ProblemStatusID = 9 Then
                    hdnReadOnly.Value = "1"
                    strReadOnly = " READ ONLY"
                Else
                    divArchiveSpacer.Visible = False
                    divArchive.Visible = False
                End If

                ' The unread count uses the current intProblemID, so it must run after that field
                ' is final for this request.
                If CountUnreadEmails() = 0 Then
                    divUnreadEmail.Visible = False
                End If

                ' This repeats the suffix for the read-only flag set in mode -1. The title then
                ' reflects the hidden field, whichever branch set it.
                If hdnReadOnly.Value = "1" Then strReadOnly = " READ ONLY"
                ' For example, a SysLabel33 of "Call", problem 57, status "Open" and read-only
                ' give "Call Details [ 57 - Open ] READ ONLY".
                Title = CType(oGlobalSettings.SysLabels("SysLabel33"), String) + " Details [ " + intProblemID.ToString + " - " & strMode & " ]" & strReadOnly
                ' The start time uses a 12-hour clock with seconds, for example "2:05:09 PM".
                txtStartTime.Value = Format(Now, "h:mm:ss tt")
            End If
            ' The hidden field carries 0 (new) or 1 (existing problem or loaded template) to the
            ' browser and back on postback.
            hdnUpdate.Value = intUpdate.ToString

            'Initilise dynamic labels
            ltProblemText.Text = oGlobalSettings.SysLabels("SysLabel3")
            ltQueueText.Text = oGlobalSettings.SysLabels("SysLabel8")
            ltSkillGroupText.Text = oGlobalSettings.SysLabels("SysLabel9")
            ltUserText.Text = oGlobalSettings.SysLabels("SysLabel10")
            divUpdateProblem.Attributes.Add("title", "Update " + CStr(oGlobalSettings.SysLabels("SysLabel33")))
            divChildProblem.Attributes.Add("title", "New Child " + CStr(oGlobalSettings.SysLabels("SysLabel33")))
            divLinkToChild.Attributes.Add("title", "Link To Child " + CStr(oGlobalSettings.SysLabels("SysLabel33")))
            intManualClientDetails = oGlobalSettings.ManualClientDetails
            ' Any non-zero setting is passed on, so the helper receives the actual value, not just
            ' a flag.
            If intManualClientDetails <> 0 Then
                Disable_EditClientDetails(intManualClientDetails)
            End If
            hdnProblemID.Value = intProblemID.ToString

            'SETUP PROBLEM CLIENT TYPEAHEADS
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
            If oGlobalSettings.NotifyOnClose = True Then
                ltNotifyOnClose.Text = "true"
            Else
                ltNotifyOnClose.Text = "false"
            End If
            ' The component's ProblemID is kept in line with the page field before data binding
            ' runs.
            oProblemDetails1.ProblemID = intProblemID

            SetTypeAheadEvents()

            ' Data binding runs after the labels, hidden fields and component properties above are
            ' set, so binding expressions see their final values.
            Page.DataBind()

            '************************
            'setup the dropdown lists
            '************************
            'Get problem types

            Set_ProblemTypes(intProblemTypeID)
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
            ' Priorities are loaded for the queue kept earlier: the parent's or the loaded
            ' problem's queue, or the template queue copied in SetFormToNewProblem.
            Set_Priority(intQueueID, intPriorityID)
            Set_RootCauseDeterminedBy(intRootCauseDeterminedByID)
            Set_RootCauseCode(intRootCauseCodeID)
            Set_WorkaroundCreatedBy(intWorkaroundCreatedByID)
            Set_WorkaroundCategory(intWorkaroundCategoryID)

            'Populate the Dynamic Labels
            lblCustLabel3.Text = CType(oGlobalSettings.SysLabels("SysLabel3"), String)
            lblCustLabel4.Text = CType(oGlobalSettings.SysLabels("SysLabel35"), String)
            lblCustLabel6.Text = CType(oGlobalSettings.SysLabels("SysLabel6"), String)
            lblCustLabel8.Text = CType(oGlobalSettings.SysLabels("SysLabel8"), String)
            lblCustLabel9.Text = CType(oGlobalSettings.SysLabels("SysLabel9"), String)
            lblCustLabel10.Text = CType(oGlobalSettings.SysLabels("SysLabel10"), String)
            lblCustLabel11.Text = CType(oGlobalSettings.SysLabels("SysLabel11"), String)
            lblCustLabel12.Text = CType(oGlobalSettings.SysLabels("SysLabel12"), String)
            lblCustLabel13.Text = CType(oGlobalSettings.SysLabels("SysLabel13"), String)
            lblCustLabel14.Text = CType(oGlobalSettings.SysLabels("SysLabel14"), String)
            lblCustLabel15.Text = CType(oGlobalSettings.SysLabels("SysLabel15"), String)
            lblCustLabel16.Text = CType(oGlobalSettings.SysLabels("SysLabel16"), String)
            lblCustLabel17.Text = CType(oGlobalSettings.SysLabels("SysLabel17"), String)
            lblCustLabel18.Text = CType(oGlobalSettings.SysLabels("SysLabel18"), String)
            lblCustLabel19.Text = CType(oGlobalSettings.SysLabels("SysLabel19"), String)
            ' Labels 20 to 24 show the same system texts as labels 15 to 19.
            lblCustLabel20.Text = CType(oGlobalSettings.SysLabels("SysLabel15"), String)
            lblCustLabel21.Text = CType(oGlobalSettings.SysLabels("SysLabel16"), String)
            lblCustLabel22.Text = CType(oGlobalSettings.SysLabels("SysLabel17"), String)
            lblCustLabel23.Text = CType(oGlobalSettings.SysLabels("SysLabel18"), String)
            lblCustLabel24.Text = CType(oGlobalSettings.SysLabels("SysLabel19"), String)
            lblCustLabel25.Text = CType(oGlobalSettings.SysLabels("SysLabel46"), String)
            lblCustLabel26.Text = CType(oGlobalSettings.SysLabels("SysLabel47"), String)
            lblCustLabel27.Text = CType(oGlobalSettings.SysLabels("SysLabel48"), String)
            lblCustLabel28.Text = CType(oGlobalSettings.SysLabels("SysLabel49"), String)
            lblCustLabel29.Text = CType(oGlobalSettings.SysLabels("SysLabel50"), String)
            lblCustLabel30.Text = CType(oGlobalSettings.SysLabels("SysLabel51"), String)

            lblCustLabel501.Text = CType(oGlobalSettings.SysLabels("SysLabel501"), String)
            lblCustLabel502.Text = CType(oGlobalSettings.SysLabels("SysLabel502"), String)
            lblCustLabel503.Text = CType(oGlobalSettings.SysLabels("SysLabel503"), String)
            lblCustLabel504.Text = CType(oGlobalSettings.SysLabels("SysLabel504"), String)
            lblCustLabel505.Text = CType(oGlobalSettings.SysLabels("SysLabel505"), String)
            lblCustLabel506.Text = CType(oGlobalSettings.SysLabels("SysLabel506"), String)
            lblCustLabel507.Text = CType(oGlobalSettings.SysLabels("SysLabel507"), String)
            lblCustLabel508.Text = CType(oGlobalSettings.SysLabels("SysLabel508"), String)
            lblCustLabel509.Text = CType(oGlobalSettings.SysLabels("SysLabel509"), String)
            lblCustLabel510.Text = CType(oGlobalSettings.SysLabels("SysLabel510"), String)
            lblCustLabel511.Text = CType(oGlobalSettings.SysLabels("SysLabel511"), String)
            lblCustLabel512.Text = CType(oGlobalSettings.SysLabels("SysLabel512"), String)
            lblCustLabel513.Text = CType(oGlobalSettings.SysLabels("SysLabel513"), String)
            lblCustLabel514.Text = CType(oGlobalSettings.SysLabels("SysLabel514"), String)
            lblCustLabel515.Text = CType(oGlobalSettings.SysLabels("SysLabel515"), String)
            lblCustLabel516.Text = CType(oGlobalSettings.SysLabels("SysLabel516"), String)
            lblCustLabel517.Text = CType(oGlobalSettings.SysLabels("SysLabel517"), String)
            lblCustLabel518.Text = CType(oGlobalSettings.SysLabels("SysLabel518"), String)
            lblCustLabel519.Text = CType(oGlobalSettings.SysLabels("SysLabel519"), String)
            lblCustLabel520.Text = CType(oGlobalSettings.SysLabels("SysLabel520"), String)
        Else
            '*************
            '* SAVE SETUP
            '*************
            If IsNothing(Session("HD_GEOLOCATION")) = False Then
                ' The session geolocation is copied only when present. Otherwise strGeoLocation
                ' keeps its earlier value.
                strGeoLocation = CStr(Session("HD_GEOLOCATION"))
            End If
            ' A blank or non-numeric save mode leaves intSaveMode at 0. In that case neither the
            ' re-render (mode 1) nor the lock and close steps (mode 2) run.
            If IsNumeric(hdnSaveMode.Value) Then
                intSaveMode = CInt(hdnSaveMode.Value)
            End If
            If IsNumeric(txtTemplateID.Value) Then
                intTemplateID = CInt(txtTemplateID.Value)
                ' The template is saved, and the returned ID replaces the posted one. This is how
                ' a first save of a template picks up its stored ID.
                intTemplateID = Set_ProblemTemplateDetails(intTemplateID)
                If intSaveMode = 1 Then
                    ' Save mode 1 keeps the user on the form. The template is reloaded, its ID
                    ' written back, and the form switched to edit mode with updated bindings.
                    Get_TemplateDetails(intTemplateID)
                    txtTemplateID.Value = intTemplateID.ToString
                    intUpdate = 1
                    hdnUpdate.Value = intUpdate.ToString
                    ActionLog_Buttons(0)
                    SetFormToEditMode()
                    Page.DataBind()
                End If
            Else
                ' Update_Click saves the problem and returns its ID. The ID is used for the lock,
                ' the reload and the hidden fields below.
                intProblemID = Update_Click()
                If intSaveMode = 1 Then
                    ' The problem is locked to the current user and reloaded, so the re-rendered
                    ' form shows the saved values.
                    Lock_Unlock_Problem(intProblemID, CType(Session("HD_USER"), UserDetails).UserID)
                    Get_ProblemDetails(intProblemID, 0, 0, 0)
                    intUpdate = 1
                    hdnUpdate.Value = intUpdate.ToString
                    ' Clearing the save mode means the next postback saves nothing further unless
                    ' the browser sets the mode again.
                    hdnSaveMode.Value = ""
                    ' The logged-date override applies only to the first save, so the flag is
                    ' reset afterwards.
                    hdnOverrideLoggedDate.Value = "0"
                    ActionLog_Buttons(1)
                    SetFormToEditMode()
                    SetFormProblemAssignment(oProblemDetails1.QueueID, oProblemDetails1.SkillGroupID, oProblemDetails1.UserID)
                    ' Child and link buttons, hidden on a new problem, are shown once a saved
                    ' record exists.
                    divChildProblem.Visible = True
                    divLinkToChild.Visible = True
                    ' The assignment and due-date notification inputs are reset so that the same
                    ' alert is not sent again on the next save.
                    txtAssignmentAlertComments.Value = ""
                    txtAssignmentAlertStatus.Value = "0"
                    txtDueDateNotificationComments.Value = ""
                    hdnDueDateChangeNotification.Value = "0"
                    Page.DataBind()
                End If
                If intSaveMode = 2 Then
                    ' Save mode 2 passes 0 as the user to the lock routine.
                    Lock_Unlock_Problem(intProblemID, 0)
                End If
            End If
            ' The window closes only in save mode 2 with display mode "1". That is also the
            ' default set when dmode is absent.
            If intSaveMode = 2 AndAlso hdnDisplayMode.Value = "1" Then
                Response.Redirect("close.htm")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the six rich-text inputs and always returns True. It is used by the template path and
    ''' by SetFormToNewProblem.
    ''' </summary>
    Function SetDefaultRichText() As Boolean
        txtDetails.Value = ""
        txtABusinessImpactAnalysis.Value = ""
        txtATechnicalResources.Value = ""
        txtRootCauseDetails.Value = ""
        txtWorkaroundDetails.Value = ""
        txtSolution.Value = ""

        Return True
    End Function

    ''' <summary>
    ''' Counts audit rows with ActionID 132 that are still unread for the current intProblemID. It
    ''' returns 0 when no row is read or the count is null.
    ''' </summary>
    Function CountUnreadEmails() As Integer
        Dim intCount As Integer = 0
        Dim oSQLDR As SqlClient.SqlDataReader
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        ' strSQL is a page-level field, and this assignment overwrites it.
        strSQL = "SELECT COUNT(ActionCount) As NumRecs FROM tbl_ProblemAudit WHERE ActionID = 132 AND IsUnread = 1 AND ProblemID = " + intProblemID.ToString
        oSQLDR = db.ExecuteReader(CommandType.Text, strSQL)
        If oSQLDR.Read Then
            If IsDBNull(oSQLDR("NumRecs")) = False Then
                intCount = CInt(oSQLDR("NumRecs"))
            End If
        End If
        ' The reader is closed before returning, so the connection opened for it is released.
        oSQLDR.Close()
        oSQLDR = Nothing

        Return intCount
    End Function

    Function SetTypeAheadEvents() As Boolean

        Return True
    End Function

    ''' <summary>
    ''' Prepares the form for a new problem and allocates its number. It overwrites intProblemID, so
    ''' callers that need the old ID must keep it first.
    ''' </summary>
    Function SetFormToNewProblem(blnVelveRexLookup As Boolean, strCompanyIDGUID As String, strContactIDGUID As String, strReqLoggedDate As String, strDefaultKeyLabel As String) As Boolean
        'process the form removing any status labels or form template buttons
        intUpdate = 0
        divChildProblem.Visible = False
        divLinkToChild.Visible = False
        txtProblemPID.Value = "0"
        ActionLog_Buttons(0)

        ' With a company and contact GUID pair, the contact helper fills the client fields.
        ' Otherwise all client and requester IDs are reset to "0" and their GUIDs to empty.
        If blnVelveRexLookup = True Then
            Me.Set_ContactDetails(blnVelveRexLookup, strCompanyIDGUID, strContactIDGUID)
        Else

            txtCompanyID.Value = "0"
            txtContactID.Value = "0"
            txtReqCompanyID.Value = "0"
            txtReqContactID.Value = "0"
            txtCompanyIDGUID.Value = ""
            txtContactIDGUID.Value = ""
            txtReqCompanyIDGUID.Value = ""
            txtReqContactIDGUID.Value = ""
        End If

        ' The session user's details are loaded only when the session user ID is numeric.
        If IsNumeric(CType(Session("HD_User"), UserDetails).UserID) = True Then
            oUserDetails.UserID = CType(Session("HD_User"), UserDetails).UserID
            oUserDetails.GetUserDetails()


            ' Queue and priority are copied from the template component. They set the first
            ' assignment list below and the priority list later in Page_Load.
            intQueueID = oProblemTemplateDetails.QueueID
            intPriorityID = oProblemTemplateDetails.PriorityID
        End If

        ' A supplied requested date is shown and flagged with "1" so it overrides the logged time
        ' on save. Otherwise the current time is shown with a 24-hour clock, and the flag is "0".
        If strReqLoggedDate <> "" Then
            txtRecordLogDate.Value = strReqLoggedDate
            hdnOverrideLoggedDate.Value = "1"
        Else
            txtRecordLogDate.Value = Format(Now, "yyyy-MM-dd HH:mm:ss")
            hdnOverrideLoggedDate.Value = "0"
        End If

        ' Only the first assignment list receives a queue ID. The other two are built with zeros.
        Set_AssignmentList(1, 0, 0, intQueueID)
        Set_AssignmentList(2, 0, 0, 0)
        Set_AssignmentList(3, 0, 0, 0)
        SetFormDefaultKeys(strDefaultKeyLabel)
        SetDefaultRichText()

        ' The starting tab comes from the global call default.
        _strDefaultTab = oGlobalSettings.CallDefaultTab

        Set_ConfirmationCheckboxes()

        ' A new problem number is allocated here, optionally from master counters. The title and
        ' hdnProblemID in Page_Load then show this number.
        intProblemID = oSystemTools.Get_NewProblem(oGlobalSettings.UseMasterCounters)
        oProblemDetails1.HDUserFullName = CType(Session("HD_USER"), UserDetails).UserFirstName + " " + CType(Session("HD_USER"), UserDetails).UserLastName
        lblLoggedBy.Text = oProblemDetails1.HDUserFullName
        ' Each new form gets a fresh GUID in txtUpdateGuid.
        txtUpdateGuid.Value = oUtils1.GUIDGen()
        Return True
    End Function

End Class
