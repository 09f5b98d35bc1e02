' Serves the page where a support user adds one update to a single change request or to a
' comma-separated batch of them. The update can be comments, a reply, an email, a fax, a call, a
' meeting or a resolve-and-close. On first load Page_Load checks the licence and access and locks
' the record. It then fills the status, closure type, update type and resolver lists, and prefills
' recipients, subject and a quoted HTML body from stored correspondence. On postback it calls
' Update_Click once per request ID, which writes the audit entries, commits attachments staged
' under the page's GUID, and applies status, due date, parent, closure and billing changes. The
' helper functions run SQL text through the Enterprise Library SqlDatabase and share the strSQL
' field.
Imports Microsoft.Practices
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports AlreRen.belroLor.Library

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Xml

''' <summary>
''' Every request builds a new instance, so each field below is only valid after Page_Load has
''' filled it. Update_Click depends on the settings, connection strings and user details that
''' Page_Load sets up before it runs.
''' </summary>
Public Class update_changerequest_rich
    Inherits System.Web.UI.Page

#Region "  version 7.0 "

#Region " Local Variables "

    ''' <summary>
    ''' SQL text shared by the list builders, the status and closure readers, the lock, the
    ''' dependency check and the due date recalculation. The other update helpers declare a local
    ''' strSQL that hides this field.
    ''' </summary>
    Private strSQL As String = String.Empty
    ''' <summary>
    ''' Read once when the page object is built. Most helper objects are instead given
    ''' oGlobalSettings.ConnectionString in Page_Load, while direct SqlDatabase calls use this
    ''' value.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private intRegionID As Integer = 0
    Private intSiteID As Integer = 0
    ''' <summary>
    ''' Chooses which addresses the read-only requestor box collects: 1 the request's Email, 2 its
    ''' ReqEmail, 3 both. Any other value leaves the box empty.
    ''' </summary>
    Private intEmailRequestors As Integer = 0

    ''' <summary>
    ''' In Update_Click these are filled by reference from the database, so they hold the stored
    ''' status and closure type. They are compared with the user's choices to decide whether to log
    ''' a change. In Page_Load the status and closure fields start from the loaded request.
    ''' </summary>
    Private intChangeRequestStatusID As Integer = 0
    Private strChangeRequestStatusTitle As String = String.Empty
    Private intChangeRequestClosureTypeID As Integer = 0
    Private strChangeRequestClosureType As String = String.Empty
    ''' <summary>
    ''' Copied from the session on postback and passed with every audit entry that Update_Click
    ''' writes; it stays empty when the session has no value.
    ''' </summary>
    Private strGeoLocation As String = String.Empty

#End Region

#Region " Public Declarations "

    Public oQueueDetails As New QueueDetails
    Public oDateFormat As DateFormatTools
    Public oUtils1 As New utils1
    ''' <summary>
    ''' Loads a request's details so its ParseChangeRequestMailText can resolve tags in subjects and
    ''' bodies; also appends signatures and survey checksums to HTML.
    ''' </summary>
    Public oMailUtil As New MailUtil
    Public oChangeRequestDetails As New ChangeRequestDetails
    Public AuthToken As String = String.Empty
    Private oChangeRequestUpdateTemplateDetails As New CallUpdateTemplateDetails

    ''' <summary>
    ''' Resolve-and-close mode from settings. Modes 1 and 2 send the resolve text as a notification.
    ''' Mode 2 also defers the attachments to the close confirmation and puts the text into it
    ''' through the [RESOLVE_AND_CLOSE_COMMENTS] tag. Any other value sends nothing.
    ''' </summary>
    Dim intEmailResolveAndClose As Integer = 0
    ''' <summary>
    ''' Only the value 1 shows the billing control on load and saves billing details after an
    ''' update; negative settings are raised to 0.
    ''' </summary>
    Dim intBillingModule As Integer = 0
    Dim intBillingPrompt As Integer = 0
    ''' <summary>
    ''' Dependency policy from settings, as shown by the messages built from it: 1 asks for
    ''' confirmation before closing and 2 says closing is not possible. On first load it is zeroed
    ''' when the request has no open dependencies.
    ''' </summary>
    Dim intForceChangeRequestDependencies As Integer = 0
    ''' <summary>
    ''' Boolean setting turned into 0 or 1 so it can be written into a hidden field for the client.
    ''' </summary>
    Dim intForceCommentsOnClose As Integer = 0
    Dim blnEnableFax As Boolean = False

    ''' <summary>
    ''' Replaced by the security check's user details once the check passes. Its Signature is used
    ''' when the personal signature option is chosen.
    ''' </summary>
    Private oUserDetails As New UserDetails
    Private oSecurityCheck As New SecurityCheck
    Private oSecurityProfile As New SecurityProfile
    ''' <summary>
    ''' Supplies labels, subject tag prefixes and suffixes, defaults and feature switches for every
    ''' method in the page.
    ''' </summary>
    Public oGlobalSettings As New GlobalSettings
#End Region

#Region " Page Controls "

    Protected WithEvents HDUserID As System.Web.UI.WebControls.Literal
    Protected WithEvents ltNotifyOnClose As System.Web.UI.WebControls.Literal
    Protected WithEvents ltBillingPrompt As System.Web.UI.WebControls.Literal
    Protected WithEvents ltBillingPromptMsg As System.Web.UI.WebControls.Literal
    Protected WithEvents ltDependenciesMsg As System.Web.UI.WebControls.Literal
    Protected WithEvents editor As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnSaving As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtDisplayMode As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtResCloseEmail As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Carries the request ID into the postback. The bulk loop overwrites it before each
    ''' Update_Click call, and Update_Click reads the ID only from here.
    ''' </summary>
    Protected WithEvents hdnChangeRequestID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnChangeRequestPID As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Parent notification mode and parent ID for the postback. Update_Click treats mode 1 as plain
    ''' text and any other positive value as rich text. Both are 0 when the request's status was 3
    ''' on load.
    ''' </summary>
    Protected WithEvents hdnNotifyParentChangeRequest As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Attachment staging GUID created on first load. Update_Click commits whatever is staged under
    ''' it, and bulk updates copy files back under it between requests.
    ''' </summary>
    Protected WithEvents updateguid As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtTemplateID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnForceChangeRequestDependencies As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnForceCommentsOnClose As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnEnforceClosureType As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnContactModule As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnReqMode As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Keeps the validated bulkids list across the postback. A non-empty value sends the postback
    ''' into the bulk loop, which clears it when done.
    ''' </summary>
    Protected WithEvents hdnBulkChangeRequestIDs As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnAlertMsg As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents plc1 As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents divButtonChangeRequestWatchers As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divButtonSurvey As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divButtonSend As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divAttachmentSpacer As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divAttachment As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divSpacer1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tab1_2 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tab1_3 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tab1_4 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tab1_5 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tab1_6 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tab1_7 As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lstUpdateType As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lblPerformedOn As System.Web.UI.WebControls.Label
    Protected WithEvents txtPerformedOn As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgCal1 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lstStatus As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lblLogTime As System.Web.UI.WebControls.Label
    Protected WithEvents lblHour As System.Web.UI.WebControls.Label
    Protected WithEvents lstHours As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblMin As System.Web.UI.WebControls.Label
    Protected WithEvents lstMins As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblSec As System.Web.UI.WebControls.Label
    Protected WithEvents lstSec As System.Web.UI.WebControls.DropDownList
    Protected WithEvents imgStartStopClock As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lstClosureType As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lblResolvedBy As System.Web.UI.WebControls.Label
    Protected WithEvents lstResolvedBy As System.Web.UI.WebControls.DropDownList
    Protected WithEvents trRequestors As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents txtRequestors As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCc As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBcc As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtSubject As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnAttach As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents AttachmentsFrame As System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents txtHTMLDocument As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents VersaEditFrame As System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents rbSig1 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbSig2 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbSig3 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents cboxCloseConfirmation As System.Web.UI.WebControls.CheckBox
    Protected WithEvents cboxForReview As System.Web.UI.WebControls.CheckBox
    Protected WithEvents SupportFrame As System.Web.UI.HtmlControls.HtmlIframe

    ''' <summary>
    ''' Billing user control used only through Display_BillingDetails1 and Update_BillingDetails1.
    ''' </summary>
    Protected WithEvents vBillingModule As ChangeRequestBillingModule
#End Region

#Region " Page Load "

    ''' <summary>
    ''' Runs on every request. It reads the settings and gives each helper its connection string,
    ''' then enforces the licence and sign-in. After that it either prepares the form on first load
    ''' or performs the updates on postback. Response.Redirect and Server.Transfer end the current
    ''' request, so nothing after a failed check runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Declared as Object so it stays Nothing until some bulk ID loads; CBool later turns
        ' Nothing into False, which leads to denied.aspx.
        Dim objValidChangeRequest As Object
        ' Holds the dependency policy for the bulk loop (0, or intForceChangeRequestDependencies)
        ' before it is written to the hidden field.
        Dim intRecCount As Object
        Dim intLoop As Integer = 0
        Dim intUpdateType As Integer = 1
        Dim intDefaultSignature As Integer = 0
        Dim strTitleBar As String = String.Empty
        Dim strDDValue As String = String.Empty
        Dim strChangeRequest As String = String.Empty
        Dim strHTMLPopUp As String = String.Empty
        Dim intQueueID As Integer = 0
        Dim intTmp As Integer = 0
        Dim intContactModule As Integer = 0
        Dim intDisplayMode As Integer = 0
        Dim blnValidChangeRequest As Boolean = False
        Dim blnNotifyOnClose As Boolean = False
        Dim strGUID As String = String.Empty
        Dim blnValidApprover As Boolean = False
        Dim intReturn As Integer = 0

        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        intEmailRequestors = oGlobalSettings.EmailRequestors

        ' Every helper gets its connection string here, before any of them is called further down
        ' in Page_Load or in Update_Click.
        oDateFormat = New DateFormatTools(strConnect)
        oChangeRequestDetails.ConnectionString = oGlobalSettings.ConnectionString
        oChangeRequestUpdateTemplateDetails.ConnectionString = oGlobalSettings.ConnectionString
        oQueueDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        oMailUtil.ConnectionString = oGlobalSettings.ConnectionString

        ' check for module licensing
        Dim blnModule As Boolean = False
        Dim oLicense As New ApplicationLicense
        oLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' The module is only checked when the licence key check passes. In any other case
        ' blnModule stays False and the user is sent to the licence restriction page.
        If oLicense.CheckLicenseKey("") Then
            blnModule = oLicense.CheckModule(13)  ' change requests
        End If
        oLicense = Nothing
        If Not blnModule Then Response.Redirect("LicenseRestriction.aspx?moduleid=13")

        ' A failed check redirects and ends the request. After a pass, the signed-in user's
        ' details replace the field, so Update_Click later uses this user's signature.
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("denied.aspx")
        Else
            oUserDetails = oSecurityCheck.UserDetails
            AuthToken = oUserDetails.AuthenticationToken
        End If

        intEmailResolveAndClose = oGlobalSettings.EmailResolveAndClose

        intUpdateType = oGlobalSettings.DefaultUpdateType
        ' Only values 1 to 4 are kept as the preselected update type; for example a setting of 0
        ' or 7 falls back to 1 (Comments).
        If intUpdateType < 1 Or intUpdateType > 4 Then
            intUpdateType = 1
        End If

        intBillingModule = oGlobalSettings.BillingModule
        If intBillingModule < 0 Then
            intBillingModule = 0
        End If

        intBillingPrompt = 0
        intBillingPrompt = oGlobalSettings.BillingPrompt

        intDefaultSignature = oGlobalSettings.DefaultSignature
        intForceChangeRequestDependencies = oGlobalSettings.ForceCallDependencies

        ' Maps the Boolean setting to 1 or 0 for hdnForceCommentsOnClose.
        Select Case oGlobalSettings.ForceCommentsOnClose
            Case True
                intForceCommentsOnClose = 1
            Case Else
                intForceCommentsOnClose = 0
        End Select

        intContactModule = oGlobalSettings.UpdateContactModule

        blnEnableFax = False
        ' Decides whether Set_UpdateTypes offers the "Send Fax" item.
        If oGlobalSettings.EnableFax Then
            blnEnableFax = True
        End If

        If oGlobalSettings.VersaSurveys = False Then
            divButtonSurvey.Visible = False
        End If

        ' Adds a script tag for the custom script file to the page header when custom scripts are
        ' enabled.
        If oGlobalSettings.EnableCustomScripts Then
            Dim oLtrl As New LiteralControl
            oLtrl.Text = "<script type=""text/javascript"" src=""scripts/custom_update_changerequest.js""></script>"
            Me.Page.Header.Controls.Add(oLtrl)
        End If

        ' First load builds the form. The Else branch near the end handles the postback, where
        ' updates are performed without rebuilding the lists.
        If Not Me.Page.IsPostBack Then

            ' A dmode that is missing or not numeric becomes 0. The value goes into a hidden field
            ' so it comes back with the postback.
            If IsNumeric(Request.QueryString("dmode")) Then
                intDisplayMode = Request.QueryString("dmode")
            Else
                intDisplayMode = 0
            End If

            ' reset the display mode
            txtDisplayMode.Value = intDisplayMode.ToString

            blnNotifyOnClose = oGlobalSettings.NotifyOnClose

            ' add the VersaMenu
            Dim strRole As String = ""
            ' Menu control loaded at runtime from an XML menu definition with an empty role, and
            ' placed in plc1.
            Dim vm1 As AlreRen.versaMenuDN2.versaMenuControl = CType(LoadControl("~/Controls/versaMenu/VersaMenuControl.ascx"), AlreRen.versaMenuDN2.versaMenuControl)
            vm1.xmlsrc = "menus\update_changerequest_rich_Menu.xml"
            vm1.role = strRole
            vm1.ID = "VM1"
            vm1.Visible = True
            plc1.Controls.Add(vm1)

            ' reset the global guid that is used for the attachment commits
            strGUID = oUtils1.GUIDGen()

            blnValidChangeRequest = False
            intReturn = 0

            ' A bulkids query value selects batch mode; without it the changerequestid query value
            ' is used.
            If Request.QueryString("bulkids") <> "" Then
                ' process bulk updates
                Dim strValues() As String = Split(Request.QueryString("bulkids"), ",")
                Dim intUpper As Integer = UBound(strValues)
                intLoop = 0

                Do While intLoop <= intUpper

                    If IsNumeric(strValues(intLoop)) Then
                        intTmp = Convert.ToInt32(strValues(intLoop))

                        ' If the access check returns 0 for any ID, the whole batch is marked
                        ' invalid and the loop stops. So a single forbidden ID sends the user to
                        ' denied.aspx.
                        intReturn = oSecurityCheck.CheckChangeRequest(intTmp, CType(Session("HD_USER"), UserDetails).UserID)
                        If intReturn = 0 Then
                            objValidChangeRequest = False
                            Exit Do
                        Else
                            oChangeRequestDetails.ChangeRequestID = intTmp
                            ' A numeric ID that does not load leaves the validity flag unchanged.
                            ' intQueueID ends up as the queue of the last request that loaded.
                            If oChangeRequestDetails.GetChangeRequestDetails() Then
                                objValidChangeRequest = True
                                intQueueID = oChangeRequestDetails.QueueID

                                ' Addresses are appended with a "; " separator. An address already
                                ' in the box (case-insensitive substring test) is skipped, so
                                ' several requests from one requestor add it once.
                                Select Case intEmailRequestors
                                    Case 1
                                        ' email the last person to amend the request
                                        If oChangeRequestDetails.Email <> "" Then
                                            If InStr(txtRequestors.Text, oChangeRequestDetails.Email, vbTextCompare) = 0 Then
                                                txtRequestors.Text = txtRequestors.Text & oChangeRequestDetails.Email & "; "
                                            End If
                                        End If
                                    Case 2
                                        ' email the original logger of the request
                                        If oChangeRequestDetails.ReqEmail <> "" Then
                                            If InStr(txtRequestors.Text, oChangeRequestDetails.ReqEmail, vbTextCompare) = 0 Then
                                                txtRequestors.Text = txtRequestors.Text & oChangeRequestDetails.ReqEmail & "; "
                                            End If
                                        End If
                                    Case 3
                                        ' email the last person to amend the request and the original logger of the request
                                        If oChangeRequestDetails.Email <> "" Then
                                            If InStr(txtRequestors.Text, oChangeRequestDetails.Email, vbTextCompare) = 0 Then
                                                txtRequestors.Text = txtRequestors.Text & oChangeRequestDetails.Email & "; "
                                            End If
                                        End If
                                        If oChangeRequestDetails.ReqEmail <> "" Then
                                            If InStr(txtRequestors.Text, oChangeRequestDetails.ReqEmail, vbTextCompare) = 0 Then
                                                txtRequestors.Text = txtRequestors.Text & oChangeRequestDetails.ReqEmail & "; "
                                            End If
                                        End If
                                End Select
                                ' Dependencies are checked until one request gives a non-zero
                                ' policy. After that the hidden field is neither "" nor "0", so
                                ' later IDs are skipped. With policy 0 every ID is checked and the
                                ' value stays 0.
                                If hdnForceChangeRequestDependencies.Value = "" Or hdnForceChangeRequestDependencies.Value = "0" Then
                                    If Check_Dependencies(intTmp) = False Then
                                        intRecCount = 0
                                    Else
                                        intRecCount = intForceChangeRequestDependencies
                                    End If
                                    hdnForceChangeRequestDependencies.Value = intRecCount.ToString
                                    Select Case intRecCount
                                        Case 0
                                            ltDependenciesMsg.Text = ""
                                        Case 1
                                            ' The \n sequences are written as literal backslash-n
                                            ' text for use by client script. They are not .NET
                                            ' newlines.
                                            ltDependenciesMsg.Text = "One or more of these " & CType(oGlobalSettings.SysLabels("SysLabel44"), String).ToLower & " has active dependencies.\n\nSelect ""OK"" to confirm you still wish to close these " & CType(oGlobalSettings.SysLabels("SysLabel44"), String).ToLower
                                        Case 2
                                            ltDependenciesMsg.Text = "One or more of these " & CType(oGlobalSettings.SysLabels("SysLabel44"), String).ToLower & " has active dependencies and cannot be closed.\n\n"
                                    End Select
                                End If
                            End If
                        End If
                    End If

                    intLoop = intLoop + 1
                Loop

                If txtRequestors.Text <> "" Then
                    ' Removes the last "; " separator. For example "a@x; b@y; " becomes "a@x;
                    ' b@y".
                    txtRequestors.Text = Trim(Mid(txtRequestors.Text, 1, txtRequestors.Text.Length - 2))
                End If

                ' When the batch is valid, the list is saved for the postback and the first ID is
                ' checked and loaded again. The form's subject, resolver list and status lists
                ' then come from the first request.
                If objValidChangeRequest Then
                    ' first record is ok so let's assume we can update the rest
                    hdnBulkChangeRequestIDs.Value = Request.QueryString("bulkids")
                    intTmp = strValues(0)
                    intReturn = oSecurityCheck.CheckChangeRequest(intTmp, CType(Session("HD_USER"), UserDetails).UserID)
                    If intReturn = 0 Then
                        objValidChangeRequest = False
                    Else
                        ' does this record exist?
                        oChangeRequestDetails.ChangeRequestID = intTmp
                        If oChangeRequestDetails.GetChangeRequestDetails() Then
                            objValidChangeRequest = True
                            intQueueID = oChangeRequestDetails.QueueID
                        End If
                    End If
                End If

                ' Nothing (no ID loaded) and False both mean an invalid batch.
                blnValidChangeRequest = CBool(objValidChangeRequest)

                ' The ID list comes from the query string, so it is HTML-encoded before going into
                ' the title.
                strTitleBar = "Bulk Update [ " & CType(oGlobalSettings.SysLabels("SysLabel42"), String) & " " & HttpUtility.HtmlEncode(Request.QueryString("bulkids").ToString) & " ]"

            Else
                ' process single updates
                If IsNumeric(Request.QueryString("changerequestid")) Then
                    intTmp = Request.QueryString("changerequestid")
                    intReturn = oSecurityCheck.CheckChangeRequest(intTmp, CType(Session("HD_USER"), UserDetails).UserID)
                    If intReturn = 0 Then
                        ' user has no rights to view this call
                        blnValidChangeRequest = False
                    Else
                        ' does this record exist?
                        oChangeRequestDetails.ChangeRequestID = intTmp
                        If oChangeRequestDetails.GetChangeRequestDetails() Then
                            blnValidChangeRequest = True
                            intQueueID = oChangeRequestDetails.QueueID
                        End If
                    End If
                End If
            End If

            ' Server.Transfer ends this request, so all code below runs only for a request that
            ' loaded and passed the access check.
            If Not blnValidChangeRequest Then Server.Transfer("denied.aspx")

            ' The request becomes read-only in any of these cases: its status is 9; the user's
            ' profile for its queue lacks ManageChangeRequests; or, unless nounlock=1, the access
            ' check returned -1. A read-only request goes to a system message page instead of the
            ' edit form.
            Dim blnReadCheck As Boolean = False

            ' do we have read or write access to this call?
            If oChangeRequestDetails.ChangeRequestStatusID = 9 Then
                ' user has read access to closed call
                blnReadCheck = True
            End If
            ' if the user is a site administrator -- grant it read access
            If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, oChangeRequestDetails.QueueID) Then
                If oSecurityProfile.ManageChangeRequests = False Then blnReadCheck = True
            End If

            ' With nounlock=1 the record is neither locked nor made read-only by the -1 result. In
            ' other cases an editable request is locked to the current user ID, and Update_Click
            ' sets it back to 0 under the same test.
            If Request.QueryString("nounlock") <> "1" Then
                If intReturn <> -1 And blnReadCheck = False Then
                    ' don't change the lock if the Master or QueueAdmin role has read access
                    Lock_Unlock_ChangeRequest(intTmp, CType(Session("HD_USER"), UserDetails).UserID)
                Else
                    blnReadCheck = True
                End If
            End If

            If blnReadCheck Then
                ' Message mode 83 is shown for the request ID that was checked last (the first ID
                ' in batch mode).
                Server.Transfer("SystemMsg.aspx?msgmode=83&changerequestid=" & intTmp.ToString)
            End If

            ' Default subject is "RE: " plus the request title. The correspondence branches below
            ' can replace it.
            If oChangeRequestDetails.ChangeRequest <> "" Then
                strChangeRequest = "RE: " & oChangeRequestDetails.ChangeRequest
            End If

            intChangeRequestStatusID = oChangeRequestDetails.ChangeRequestStatusID
            intChangeRequestClosureTypeID = oChangeRequestDetails.ClosureTypeID

            If strTitleBar = "" Then strTitleBar = "Update [ " & CType(oGlobalSettings.SysLabels("SysLabel42"), String) & " " & intTmp.ToString & " ]"

            ' The single-request dependency policy is set here. Batch mode already did this inside
            ' its loop.
            If Request.QueryString("bulkids") = "" Then
                If Not Check_Dependencies(intTmp) Then
                    intForceChangeRequestDependencies = 0
                End If
                hdnForceChangeRequestDependencies.Value = intForceChangeRequestDependencies.ToString
                Select Case intForceChangeRequestDependencies
                    Case 0
                        ltDependenciesMsg.Text = ""
                    Case 1
                        ltDependenciesMsg.Text = "The " & CType(oGlobalSettings.SysLabels("SysLabel41"), String) & " has active dependencies.\n\nSelect OK to confirm you wish to close the " & CType(oGlobalSettings.SysLabels("SysLabel41"), String)
                    Case 2
                        ltDependenciesMsg.Text = "The " & CType(oGlobalSettings.SysLabels("SysLabel41"), String) & " has active dependencies and cannot be closed.\n\n"
                End Select
            End If

            hdnForceCommentsOnClose.Value = intForceCommentsOnClose.ToString

            If oGlobalSettings.EnforceClosureType Then
                hdnEnforceClosureType.Value = "1"
            Else
                hdnEnforceClosureType.Value = "0"
            End If

            ' The parent ID is only passed on when notification is enabled and the request is not
            ' in status 3. Otherwise both hidden fields are zero, which turns off Update_Click's
            ' parent message.
            If oGlobalSettings.NotifyParentChangeRequest > 0 And oChangeRequestDetails.ChangeRequestStatusID <> 3 Then
                hdnNotifyParentChangeRequest.Value = oGlobalSettings.NotifyParentChangeRequest.ToString
                hdnChangeRequestPID.Value = oChangeRequestDetails.ChangeRequestPID.ToString
            Else
                hdnNotifyParentChangeRequest.Value = "0"
                hdnChangeRequestPID.Value = "0"
            End If

            lblPerformedOn.Text = "Performed On"
            lblHour.Text = "HH"
            lblMin.Text = "MM"
            lblSec.Text = "SS"
            lblLogTime.Text = "Log Time"
            lblResolvedBy.Text = "Resolved By"

            ' Only value 1 shows the billing control. Any other value is stored as 0 for the rest
            ' of this first load.
            Select Case intBillingModule
                Case 1
                    Display_BillingDetails1()
                Case Else
                    intBillingModule = 0
            End Select

            ' The prompt flag and text are written into literals so the page can warn before
            ' closing without billing details.
            ltBillingPrompt.Text = intBillingPrompt.ToString
            ltBillingPromptMsg.Text = "You are about to close the " & CType(oGlobalSettings.SysLabels("SysLabel41"), String) & ". Please make sure you have completed the billing information.\nSelect OK to continue, Cancel to return and complete the billing information."

            ' Fills the resolver list from the request's queue, with the request's current
            ' resolver preselected.
            Set_QueueUsers(intQueueID, oChangeRequestDetails.ResUserID)

            ' For a single request the box is set directly. In mode 3 both addresses are joined,
            ' for example "a@x; b@y", and either one alone appears without a separator.
            If Request.QueryString("bulkids") = "" Then
                Select Case intEmailRequestors
                    Case 1
                        ' email the last person to amend the request
                        If oChangeRequestDetails.Email <> "" Then
                            txtRequestors.Text = oChangeRequestDetails.Email
                        End If
                    Case 2
                        ' email the original logger of the request
                        If oChangeRequestDetails.ReqEmail <> "" Then
                            txtRequestors.Text = oChangeRequestDetails.ReqEmail
                        End If
                    Case 3
                        ' email the last person to amend the request and the original logger of the request
                        If oChangeRequestDetails.Email <> "" Then
                            txtRequestors.Text = oChangeRequestDetails.Email
                        End If
                        If oChangeRequestDetails.ReqEmail <> "" Then
                            If oChangeRequestDetails.Email <> "" Then
                                txtRequestors.Text = txtRequestors.Text & "; " & oChangeRequestDetails.ReqEmail
                            Else
                                txtRequestors.Text = oChangeRequestDetails.ReqEmail
                            End If
                        End If
                End Select
            End If
            ' The requestor box is display-only; Update_Click does not read it.
            txtRequestors.Enabled = False

            strHTMLPopUp = ""

            Dim blnMarkActionAsRead As Boolean = False
            Dim intCallEmailMode As Integer = 0
            Dim intCalendarMode As Integer = 0

            ' reqactioncount names one stored audit action to reply to or forward. It is loaded
            ' with the page's own connection string.
            If IsNumeric(Request.QueryString("reqactioncount")) Then
                Dim intReqActionCount As Integer = 0
                intReqActionCount = Request.QueryString("reqactioncount")
                Dim objType8Details As New ChangeRequestActionDetails
                objType8Details.ConnectionString = strConnect
                ' Finding the action sets blnMarkActionAsRead even when the action belongs to
                ' another request, and this skips the reqmode fallback below. Only an action on
                ' this request fills the subject, recipients and quoted body.
                If objType8Details.Get_ActionDetails(intReqActionCount) Then
                    blnMarkActionAsRead = True
                    If intTmp = objType8Details.ChangeRequestID Then
                        strHTMLPopUp = objType8Details.Message
                        ' CheckSubject takes this request's tag and the linked task's tag out of
                        ' the stored subject. The RE: and FW: markers are then removed wherever
                        ' they appear, ignoring case, before trimming.
                        CheckSubject(objType8Details.Subject, intTmp, objType8Details.LinkID)
                        objType8Details.Subject = Replace(objType8Details.Subject, "RE:", "", 1, -1, CompareMethod.Text)
                        objType8Details.Subject = Replace(objType8Details.Subject, "FW:", "", 1, -1, CompareMethod.Text)
                        If Not IsNothing(objType8Details.Subject) Then objType8Details.Subject = objType8Details.Subject.Trim

                        intCallEmailMode = 0
                        If IsNumeric(Request.QueryString("reqmode")) Then
                            intCallEmailMode = Request.QueryString("reqmode")
                            hdnReqMode.Value = intCallEmailMode.ToString
                        End If

                        ' 7.0 additions
                        If intCallEmailMode = 8 Or intCallEmailMode = 13 Or intCallEmailMode = 15 Or intCallEmailMode = 16 Then
                            Me.MarkedAsRead(intReqActionCount)

                            ' Mode 8 replies to the sender as a Send Email update.
                            If intCallEmailMode = 8 Then
                                intUpdateType = 4
                                txtTo.Text = objType8Details.MailFrom
                            End If

                            ' Mode 13 replies to all: the sender first, then the original To
                            ' recipients with the queue's own addresses removed by SystemTools,
                            ' and the filtered Cc.
                            If intCallEmailMode = 13 Then
                                Dim strTo As String = String.Empty
                                Dim strCc As String = String.Empty
                                strTo = objType8Details.MailTo
                                strCc = objType8Details.MailCc

                                intUpdateType = 4
                                txtTo.Text = objType8Details.MailFrom
                                Dim oST As New SystemTools With {
                                    .ConnectionString = strConnect
                                }
                                strTo = oST.RemoveQueueAddressesFromRecipients(strTo)
                                strCc = oST.RemoveQueueAddressesFromRecipients(strCc)

                                If strTo <> "" Then
                                    If txtTo.Text <> "" Then
                                        txtTo.Text = txtTo.Text & "; " & strTo
                                    Else
                                        txtTo.Text = strTo
                                    End If
                                End If
                                txtCc.Text = strCc
                            End If

                            ' Mode 15 forwards the message. Attachments of this action are copied
                            ' under the page GUID so they are committed with the forward.
                            If intCallEmailMode = 15 Then
                                ' forward the original call and attachments if any
                                intUpdateType = 4
                                ' copy the attachments to be forwarded
                                Dim oST As New SystemTools With {
                                    .ConnectionString = strConnect
                                }
                                oST.CopyFowardAttachments(intSiteID, intTmp, 4, strGUID, intReqActionCount)
                            End If

                            ' Mode 16 replies and resolves: Resolve and Close is preselected as
                            ' the update type, status 3 is preselected, and the reply goes to the
                            ' sender.
                            If intCallEmailMode = 16 Then
                                ' reply and resolve
                                intUpdateType = 3
                                intChangeRequestStatusID = 3

                                txtTo.Text = objType8Details.MailFrom
                            End If

                        End If

                        ' If the stored subject is empty after cleaning, the request title is used
                        ' instead.
                        If objType8Details.Subject = "" Then
                            strChangeRequest = oChangeRequestDetails.ChangeRequest
                        Else
                            strChangeRequest = objType8Details.Subject
                        End If

                        ' The subject is cleaned again with the same steps, then given exactly one
                        ' prefix. For example "RE: FW: Printer" becomes "RE: Printer", or "FW:
                        ' Printer" in mode 15.
                        CheckSubject(strChangeRequest, intTmp, objType8Details.LinkID)
                        strChangeRequest = Replace(strChangeRequest, "RE:", "", 1, -1, CompareMethod.Text)
                        strChangeRequest = Replace(strChangeRequest, "FW:", "", 1, -1, CompareMethod.Text)
                        If Not IsNothing(strChangeRequest) Then strChangeRequest = strChangeRequest.Trim

                        If intCallEmailMode = 15 Then
                            strChangeRequest = "FW: " & strChangeRequest
                        Else
                            strChangeRequest = "RE: " & strChangeRequest
                        End If

                        ' Builds the quoted header above the original text. Each header field is
                        ' HTML-encoded, while the stored message is appended as it is.
                        strHTMLPopUp = "<p><font face=""Verdana"" size=""2""><br /><br /><hr />"
                        ' A stored To address gives an email-style From/Sent/To header. Without
                        ' one, a Requestor line (only if a sender exists) and a Date line are
                        ' shown.
                        If objType8Details.MailTo.Trim <> "" Then
                            strHTMLPopUp = strHTMLPopUp & "<b>From:</b> " & HttpUtility.HtmlEncode(objType8Details.MailFrom) & "<br /><b>Sent:</b> " & objType8Details.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") & "<br /><b>To:</b> " & HttpUtility.HtmlEncode(objType8Details.MailTo) & "<br />"
                        Else
                            If objType8Details.MailFrom.Trim <> "" Then strHTMLPopUp = strHTMLPopUp & "<b>Requestor:</b> " & HttpUtility.HtmlEncode(objType8Details.MailFrom) & "<br />"
                            strHTMLPopUp = strHTMLPopUp & "<b>Date:</b> " & objType8Details.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") & "<br />"
                        End If
                        If objType8Details.MailCc.Trim <> "" Then strHTMLPopUp = strHTMLPopUp & "<b>Cc:</b> " & HttpUtility.HtmlEncode(objType8Details.MailCc) & "<br />"
                        strHTMLPopUp = strHTMLPopUp & "<b>Subject:</b> " & HttpUtility.HtmlEncode(objType8Details.Subject) & "<br /><br /></font></p>" & objType8Details.Message

                    End If
                End If
                objType8Details = Nothing
            End If

            ' Runs when no action was found through reqactioncount. In that case the last
            ' correspondence on the request is used as the source.
            If blnMarkActionAsRead = False Then

                If IsNumeric(Request.QueryString("reqmode")) Then
                    intCallEmailMode = Request.QueryString("reqmode")
                    ' Modes 9 and 14 ask Get_LastCorrespondence for calendar mode 1. Modes 8, 13
                    ' and 15 use mode 0, and any other reqmode skips this block.
                    If intCallEmailMode = 8 Or intCallEmailMode = 9 Or intCallEmailMode = 13 Or intCallEmailMode = 14 Or intCallEmailMode = 15 Then

                        ' work out if it is the calendar mode we are processing
                        intCalendarMode = 0

                        ' intCalendarMode 0 = Email or standard text mode
                        ' intCalendarMode 1 = Calendar {First Occurrence}

                        Select Case intCallEmailMode
                            Case 8
                                intCalendarMode = 0
                            Case 9
                                intCalendarMode = 1
                            Case 13
                                intCalendarMode = 0
                            Case 14
                                intCalendarMode = 1
                            Case 15
                                intCalendarMode = 0
                            Case Else
                                intCalendarMode = 0
                        End Select

                        Dim objType8Details As New ChangeRequestActionDetails
                        objType8Details.ConnectionString = strConnect
                        objType8Details.Region = oGlobalSettings.Region
                        ' Nothing is prefilled when no correspondence is found, and strHTMLPopUp
                        ' stays empty.
                        If objType8Details.Get_LastCorrespondence(intTmp, intCalendarMode) Then

                            ' For action 242 a Response to Requestors update is preselected. An
                            ' empty message, subject or sender is filled from the request's
                            ' description, title and Email.
                            If objType8Details.ActionID = 242 Then
                                intUpdateType = 2

                                If objType8Details.Message = "" Then
                                    objType8Details.Message = oChangeRequestDetails.Description
                                End If
                                If objType8Details.Subject = "" Then
                                    objType8Details.Subject = oChangeRequestDetails.ChangeRequest
                                End If
                                If objType8Details.MailFrom = "" Then
                                    objType8Details.MailFrom = oChangeRequestDetails.Email
                                End If

                            Else
                                ' Any other correspondence becomes a Send Email reply to its
                                ' sender.
                                intUpdateType = 4
                                txtTo.Text = objType8Details.MailFrom
                            End If

                            ' 7.3 additions
                            If intCallEmailMode = 13 Or intCallEmailMode = 14 Then
                                Dim strTo As String = String.Empty
                                Dim strCc As String = String.Empty
                                strTo = objType8Details.MailTo
                                strCc = objType8Details.MailCc

                                intUpdateType = 4
                                txtTo.Text = objType8Details.MailFrom
                                Dim oST As New SystemTools With {
                                    .ConnectionString = strConnect
                                }
                                strTo = oST.RemoveQueueAddressesFromRecipients(strTo)
                                strCc = oST.RemoveQueueAddressesFromRecipients(strCc)

                                If strTo <> "" Then
                                    If txtTo.Text <> "" Then
                                        txtTo.Text = txtTo.Text & "; " & strTo
                                    Else
                                        txtTo.Text = strTo
                                    End If
                                End If
                                txtCc.Text = strCc
                            End If

                            ' This forward copies attachments from the found correspondence's
                            ' action count, with 8 as the third argument where the branch above
                            ' passes 4.
                            If intCallEmailMode = 15 Then
                                ' forward the original call and attachments if any
                                intUpdateType = 4
                                ' copy the attachments to be forwarded
                                Dim oST As New SystemTools With {
                                    .ConnectionString = strConnect
                                }
                                oST.CopyFowardAttachments(intSiteID, intTmp, 8, strGUID, objType8Details.ActionCount)
                            End If

                            If objType8Details.Subject = "" Then
                                strChangeRequest = oChangeRequestDetails.ChangeRequest
                            Else
                                strChangeRequest = objType8Details.Subject
                            End If

                            CheckSubject(strChangeRequest, intTmp, objType8Details.LinkID)
                            strChangeRequest = Replace(strChangeRequest, "RE:", "", 1, -1, CompareMethod.Text)
                            strChangeRequest = Replace(strChangeRequest, "FW:", "", 1, -1, CompareMethod.Text)
                            If Not IsNothing(strChangeRequest) Then strChangeRequest = strChangeRequest.Trim

                            If intCallEmailMode = 15 Then
                                strChangeRequest = "FW: " & strChangeRequest
                            Else
                                strChangeRequest = "RE: " & strChangeRequest
                            End If

                            strHTMLPopUp = "<p><font face=""Verdana"" size=""2""><br /><br /><hr />"
                            If objType8Details.MailTo.Trim <> "" Then
                                strHTMLPopUp = strHTMLPopUp & "<b>From:</b> " & HttpUtility.HtmlEncode(objType8Details.MailFrom) & "<br /><b>Sent:</b> " & objType8Details.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") & "<br /><b>To:</b> " & HttpUtility.HtmlEncode(objType8Details.MailTo) & "<br />"
                            Else
                                ' In this branch the Requestor line is always written, even when
                                ' the sender is blank.
                                strHTMLPopUp = strHTMLPopUp & "<b>Requestor:</b> " & HttpUtility.HtmlEncode(objType8Details.MailFrom) & "<br /><b>Date:</b> " & objType8Details.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") & "<br />"
                            End If
                            If objType8Details.MailCc.Trim <> "" Then strHTMLPopUp = strHTMLPopUp & "<b>Cc:</b> " & HttpUtility.HtmlEncode(objType8Details.MailCc) & "<br />"
                            strHTMLPopUp = strHTMLPopUp & "<b>Subject:</b> " & HttpUtility.HtmlEncode(objType8Details.Subject) & "<br /><br /></font></p>" & objType8Details.Message

                        End If
                        objType8Details = Nothing
                    End If
                Else
                    ' With no numeric reqmode and a default update type of 2, the body starts with
                    ' a greeting and a [SIGNATURE] placeholder. Update_Click replaces or removes
                    ' that placeholder, and the last calendar-mode correspondence message is added
                    ' after it.
                    If intUpdateType = 2 Then
                        Dim objType8Details As New ChangeRequestActionDetails
                        objType8Details.ConnectionString = strConnect
                        objType8Details.Region = oGlobalSettings.Region
                        objType8Details.Get_LastCorrespondence(intTmp, 1)

                        strHTMLPopUp = "<p><font face=""Verdana"" size=""2"">" & "Dear " & oChangeRequestDetails.FirstName & ",<br /><br /><br /><br />" & "[SIGNATURE]" & "<br /><br /></font></p>" & objType8Details.Message

                        objType8Details = Nothing
                    Else
                        strHTMLPopUp = ""
                    End If

                End If
            End If

            ' An approval log entry whose approver belongs to this request and has an email
            ' address fills To. It also makes Set_UpdateTypes add and preselect "Email Approver".
            If IsNumeric(Request.QueryString("approvallogid")) Then
                Dim intApprovalLogID As Integer = 0
                intApprovalLogID = Request.QueryString("approvallogid")

                If intApprovalLogID > 0 Then
                    Dim objApproverDetails As New ChangeRequestDetails.ChangeRequestApprover
                    objApproverDetails = oChangeRequestDetails.GetChangeRequestApproverByApprovalLogID(intApprovalLogID)
                    If objApproverDetails.ChangeRequestID = intTmp Then
                        If objApproverDetails.Email <> "" Then
                            blnValidApprover = True
                            txtTo.Text = objApproverDetails.Email
                        End If
                    End If
                    objApproverDetails = Nothing
                End If
            End If

            hdnContactModule.Value = intContactModule.ToString

            ' The setting is written both as a script literal and as the close-confirmation
            ' checkbox default.
            If blnNotifyOnClose = True Then
                ltNotifyOnClose.Text = "true"
                cboxCloseConfirmation.Checked = True
            Else
                ltNotifyOnClose.Text = "false"
                cboxCloseConfirmation.Checked = False
            End If
            txtResCloseEmail.Value = intEmailResolveAndClose.ToString
            ' The current time is formatted to text, converted back to DateTime, and shown in the
            ' site's date display format.
            txtPerformedOn.Text = oDateFormat.DisplayFormat(CType(Format(Now, "yyyy/MM/dd h:mm:ss tt"), DateTime), True)

            ' Hours offer 0 to 12, and minutes and seconds offer 0 to 59. The text is zero-padded
            ' ("05") and the value is not ("5"), so Update_Click can convert the values directly.
            intLoop = 0
            Do While intLoop <= 12
                strDDValue = intLoop.ToString("00")
                lstHours.Items.Add(New ListItem(strDDValue, intLoop.ToString))
                intLoop = intLoop + 1
            Loop
            lstHours.DataBind()

            intLoop = 0
            Do While intLoop <= 59
                strDDValue = intLoop.ToString("00")
                lstMins.Items.Add(New ListItem(strDDValue, intLoop.ToString))
                intLoop = intLoop + 1
            Loop
            lstMins.DataBind()

            intLoop = 0
            Do While intLoop <= 59
                strDDValue = intLoop.ToString("00")
                lstSec.Items.Add(New ListItem(strDDValue, intLoop.ToString))
                intLoop = intLoop + 1
            Loop
            lstSec.DataBind()

            ' Runs after the correspondence and approver branches so their choice of update type
            ' is the one preselected.
            Set_UpdateTypes(intUpdateType, blnValidApprover)

            hdnChangeRequestID.Value = intTmp.ToString
            updateguid.Value = strGUID
            Me.Title = strTitleBar

            rbSig1.Text = "Apply " & CType(oGlobalSettings.SysLabels("SysLabel8"), String) & " Signature"
            HDUserID.Text = CType(Session("HD_User"), UserDetails).UserID.ToString
            HDUserID.DataBind()

            ' 0 selects the queue signature, 1 the user's own signature, and 2 no signature. Any
            ' other value falls back to the queue signature.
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

            txtSubject.Text = strChangeRequest

            txtSubject.DataBind()
            ' Data-binds the whole page after the controls are filled. The status and closure
            ' lists are bound afterwards by their own methods.
            Me.Page.DataBind()

            Set_ChangeRequestStatus(intChangeRequestStatusID)
            Set_ClosureType(intChangeRequestClosureTypeID)
            ' The resolver list starts disabled.
            Me.lstResolvedBy.Enabled = False

            ' Each address box calls the client contact lookup on key down.
            txtTo.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtTo');")
            txtCc.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtCc');")
            txtBcc.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtBcc');")

            ' Trims each address box and drops one trailing ";". For example "a; b; " becomes "a;
            ' b;" after Trim and then "a; b".
            If txtTo.Text.Length > 0 Then
                txtTo.Text = txtTo.Text.Trim
                If txtTo.Text.LastIndexOf(";") = txtTo.Text.Length - 1 Then
                    txtTo.Text = Mid(txtTo.Text, 1, txtTo.Text.Length - 1)
                End If
            End If
            If txtCc.Text.Length > 0 Then
                txtCc.Text = txtCc.Text.Trim
                If txtCc.Text.LastIndexOf(";") = txtCc.Text.Length - 1 Then
                    txtCc.Text = Mid(txtCc.Text, 1, txtCc.Text.Length - 1)
                End If
            End If
            If txtBcc.Text.Length > 0 Then
                txtBcc.Text = txtBcc.Text.Trim
                If txtBcc.Text.LastIndexOf(";") = txtBcc.Text.Length - 1 Then
                    txtBcc.Text = Mid(txtBcc.Text, 1, txtBcc.Text.Length - 1)
                End If
            End If

            ' The built HTML body goes to the hidden field that feeds the editor frame.
            txtHTMLDocument.Value = strHTMLPopUp
            txtHTMLDocument.DataBind()

        Else

            ' we are processing record so let's do that without redisplaying as we go 

            If Not IsNothing(Session("HD_GEOLOCATION")) Then
                ' On postback the session's geolocation is stored once so every audit entry in
                ' this request carries it.
                strGeoLocation = Session("HD_GEOLOCATION")
            End If

            ' In bulk mode Update_Click runs once per saved ID. intActionUpdate is passed by
            ' reference, so the first update's action count is available to the later ones.
            If hdnBulkChangeRequestIDs.Value <> "" Then
                ' process bulk updates
                Dim intActionUpdate As Integer = 0
                Dim strValues() As String = Split(hdnBulkChangeRequestIDs.Value, ",")
                Dim intUpper As Integer = UBound(strValues)
                intLoop = 0
                Do While intLoop <= intUpper
                    hdnChangeRequestID.Value = strValues(intLoop)

                    ' Take IDs 12,15. Updating 12 commits the staged files to its new action (say
                    ' count 500) and sets intActionUpdate to 500. Before 15, the files of action
                    ' 500 are copied back under the same GUID, so 15's update commits its own
                    ' copy.
                    If intActionUpdate > 0 Then
                        'copy the hidden attachments guid folder back to the main guid folder
                        'intActionCount needs to be the first update
                        Dim oST As New SystemTools With {
                            .ConnectionString = strConnect
                        }
                        oST.CopyFowardAttachments(intSiteID, CType(strValues(0), Integer), 8, updateguid.Value, intActionUpdate)
                    End If

                    Update_Click(intActionUpdate)

                    intLoop = intLoop + 1
                Loop

                ' Clears the list so the bulk IDs are not carried into another postback.
                hdnBulkChangeRequestIDs.Value = ""

            Else
                ' process single updates

                Dim intActionUpdate As Integer = 0
                ' A single update starts with attachment count 0, so Update_Click commits the
                ' staged files with -1 as the owner argument.
                Update_Click(intActionUpdate)
            End If

        End If

    End Sub

#End Region

#Region " Page Functions "

    ''' <summary>
    ''' Binds every status except 9 in ID order. When a current status is given, it preselects that
    ''' status and removes status 1, and also status 8 unless the request is in status 8. With 0 it
    ''' only binds. It always returns True.
    ''' </summary>
    Public Function Set_ChangeRequestStatus(ByVal intListValue As Integer) As Boolean

        Dim intResultValue As Integer = 0
        Dim intInvalidClosed As Integer = 0
        Dim intInvalidCallEmail As Integer = 0

        'set up objects
        Dim objDB As New SqlDatabase(strConnect)
        Dim ds As New DataSet

        strSQL = "SELECT ChangeRequestStatusID, ChangeRequestStatusTitle FROM tbl_ChangeRequestStatus WHERE ChangeRequestStatusID NOT IN (9) ORDER BY ChangeRequestStatusID"
        ds = objDB.ExecuteDataSet(CommandType.Text, strSQL)

        lstStatus.DataSource = ds.Tables(0).DefaultView
        lstStatus.DataValueField = "ChangeRequestStatusID"
        lstStatus.DataTextField = "ChangeRequestStatusTitle"
        lstStatus.DataBind()

        If intListValue <> 0 Then
            ' The index of the current status is found before any removal. It stays -1 when the
            ' status is not in the list, and then only the status 8 rule applies.
            intResultValue = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))
            If intResultValue <> -1 Then

                ' always remove unassigned from the Status list
                intInvalidClosed = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue("1"))
                If intInvalidClosed <> -1 Then
                    lstStatus.Items.RemoveAt(intInvalidClosed)
                End If

                ' If the request was in status 1, its entry was just removed, so status 2 is
                ' selected instead when present.
                If intResultValue = intInvalidClosed Then
                    intResultValue = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue("2"))
                    If intResultValue <> -1 Then
                        lstStatus.SelectedIndex = intResultValue
                    End If
                Else
                    ' The index was taken before status 1 was removed. Because the list is ordered
                    ' by ID, status 1 came before every other entry. For example, with statuses 1,
                    ' 2, 3, 4 and current status 3, the index 2 becomes 1 after the removal.
                    lstStatus.SelectedIndex = intResultValue - 1
                End If
            End If
            ' Status 8 is kept only when it is the request's current status.
            If intListValue <> 8 Then
                ' always remove telephone call from the Status list
                intInvalidCallEmail = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue("8"))
                If intInvalidCallEmail <> -1 Then
                    lstStatus.Items.RemoveAt(intInvalidCallEmail)
                End If
            End If
        End If
        ds.Dispose()
        ds = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Builds the update type list. Each value is the action ID that Update_Click maps to an audit
    ''' entry, and the order is only the display order. The fax item depends on the fax setting. A
    ''' valid approver adds "Email Approver" (260) and forces it to be preselected over the passed
    ''' value.
    ''' </summary>
    Public Function Set_UpdateTypes(ByVal intListValue As Integer, ByVal blnValidApprover As Boolean) As Boolean

        Dim intResultValue As Integer = 0

        lstUpdateType.Items.Add(New ListItem("Comments", "1"))
        lstUpdateType.Items.Add(New ListItem("Confidential Comments", "7"))
        lstUpdateType.Items.Add(New ListItem("Meeting", "9"))
        lstUpdateType.Items.Add(New ListItem("Response to Requestors", "2"))
        lstUpdateType.Items.Add(New ListItem("Resolve and Close", "3"))
        lstUpdateType.Items.Add(New ListItem("Send Email", "4"))

        If blnEnableFax Then lstUpdateType.Items.Add(New ListItem("Send Fax", "5"))

        If blnValidApprover Then
            lstUpdateType.Items.Add(New ListItem("Email Approver", "260"))
            intListValue = 260
        End If

        lstUpdateType.Items.Add(New ListItem("Telephone Call", "8"))
        lstUpdateType.DataBind()

        ' A value that is 0 or not in the list leaves the first item, Comments, selected.
        If intListValue <> 0 Then
            intResultValue = lstUpdateType.Items.IndexOf(lstUpdateType.Items.FindByValue(intListValue.ToString))
            If intResultValue <> -1 Then lstUpdateType.SelectedIndex = intResultValue
        End If

        Return True

    End Function

    ''' <summary>
    ''' Fills the resolver list with the queue's users ordered by first and last name, after a "{
    ''' Select Below }" entry with value 0. It preselects the given user when listed and always
    ''' returns True.
    ''' </summary>
    Public Function Set_QueueUsers(ByVal intQueueID As Integer, ByVal intListValue As Integer) As Boolean

        Dim intResultValue As Integer = 0

        Dim strTempValue As String = String.Empty
        Dim strFirstname As String = String.Empty
        Dim strSurname As String = String.Empty
        Dim intID As Integer = 0

        Dim objDB As New SqlDatabase(strConnect)

        strSQL = "Select tbl_QueueUsers.UserID, tbl_Users.Username, tbl_Users.FirstName, tbl_Users.LastName From tbl_QueueUsers Inner Join tbl_Users On tbl_QueueUsers.UserID = tbl_Users.UserID Where QueueID = " & intQueueID.ToString & " Order By tbl_Users.FirstName, tbl_Users.LastName"
        Dim objReader As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)

        lstResolvedBy.Items.Add(New ListItem("{ Select Below }", "0"))

        While objReader.Read
            ' A non-numeric UserID is listed with value 0, the same value as the placeholder.
            If IsNumeric(objReader("UserID")) Then
                intID = objReader("UserID")
            Else
                intID = 0
            End If
            strTempValue = ""
            If Not IsDBNull(objReader("FirstName")) Then
                strFirstname = objReader("FirstName")
            Else
                strFirstname = ""
            End If
            If Not IsDBNull(objReader("LastName")) Then
                strSurname = objReader("LastName")
            Else
                strSurname = ""
            End If
            ' A NULL name part becomes empty. For example FirstName "A" with a NULL LastName shows
            ' as "A ".
            strTempValue = strFirstname & " " & strSurname
            lstResolvedBy.Items.Add(New ListItem(strTempValue, intID.ToString))
        End While

        objReader.Close()
        objReader = Nothing
        lstResolvedBy.DataBind()

        If intListValue <> 0 Then
            intResultValue = lstResolvedBy.Items.IndexOf(lstResolvedBy.Items.FindByValue(intListValue.ToString))
            If intResultValue <> -1 Then lstResolvedBy.SelectedIndex = intResultValue
        End If

        Return True

    End Function

    ''' <summary>
    ''' Binds the closure types alphabetically and then inserts a placeholder with value 0 at the
    ''' top. A request with no closure type, or one not in the table, therefore shows the
    ''' placeholder. It always returns True.
    ''' </summary>
    Public Function Set_ClosureType(ByVal intListValue As Integer) As Boolean

        Dim intResultValue As Integer = 0

        Dim objDB As New SqlDatabase(strConnect)
        Dim ds As New DataSet

        strSQL = "Select tbl_ClosureType.ClosureTypeID, tbl_ClosureType.ClosureType From tbl_ClosureType Order By ClosureType"
        ds = objDB.ExecuteDataSet(CommandType.Text, strSQL)

        lstClosureType.DataSource = ds.Tables(0).DefaultView
        lstClosureType.DataValueField = "ClosureTypeID"
        lstClosureType.DataTextField = "ClosureType"
        lstClosureType.DataBind()

        lstClosureType.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            intResultValue = lstClosureType.Items.IndexOf(lstClosureType.Items.FindByValue(intListValue.ToString))
            If intResultValue <> -1 Then lstClosureType.SelectedIndex = intResultValue
        End If

        ds.Dispose()
        ds = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Writes the stored status ID and title into the reference arguments. With no matching row, or
    ''' a status missing from the status table, the arguments keep their earlier values because the
    ''' query uses an inner join.
    ''' </summary>
    Public Sub Get_ChangeRequestStatus(ByVal intChangeRequestID As Integer, ByRef intChangeRequestStatusID As Integer, ByRef strChangeRequestStatusTitle As String)

        ' this function returns the ChangeRequestStatusID / StatusTitle of the ChangeRequest ID
        Dim intRecCount As Integer = 0

        Dim objDB As New SqlDatabase(strConnect)
        strSQL = "SELECT tbl_ChangeRequests.ChangeRequestID, tbl_ChangeRequests.ChangeRequestStatusID, tbl_ChangeRequestStatus.ChangeRequestStatusTitle FROM tbl_ChangeRequests Inner Join tbl_ChangeRequestStatus On tbl_ChangeRequests.ChangeRequestStatusID = tbl_ChangeRequestStatus.ChangeRequestStatusID WHERE ChangeRequestID = " & intChangeRequestID.ToString
        Dim objCallReader As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)

        intRecCount = 0

        If objCallReader.Read Then
            intRecCount = intRecCount + 1

            intChangeRequestStatusID = objCallReader("ChangeRequestStatusID")
            strChangeRequestStatusTitle = objCallReader("ChangeRequestStatusTitle")

        End If

        objCallReader.Close()
        objCallReader = Nothing

    End Sub

    ''' <summary>
    ''' Both outputs are cleared first. A request with no closure type, or one missing from
    ''' tbl_ClosureType (inner join), then reads as 0 and "", which Update_Click shows as "Not
    ''' Assigned".
    ''' </summary>
    Public Sub Get_ChangeRequestClosureType(ByVal intChangeRequestID As Integer, ByRef intChangeRequestClosureTypeID As Integer, ByRef strChangeRequestClosureType As String)

        ' this function returns the ClosureTypeID / ClosureType of the ChangeRequest ID
        Dim intRecCount As Integer = 0
        intChangeRequestClosureTypeID = 0
        strChangeRequestClosureType = ""

        Dim objDB As New SqlDatabase(strConnect)
        strSQL = "SELECT tbl_ChangeRequests.ChangeRequestID, tbl_ChangeRequests.ClosureTypeID, tbl_ClosureType.ClosureType FROM tbl_ChangeRequests Inner Join tbl_ClosureType On tbl_ChangeRequests.ClosureTypeID = tbl_ClosureType.ClosureTypeID WHERE ChangeRequestID = " & intChangeRequestID.ToString
        Dim objCallReader As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)

        intRecCount = 0

        If objCallReader.Read Then
            intRecCount = intRecCount + 1

            intChangeRequestClosureTypeID = objCallReader("ClosureTypeID")
            strChangeRequestClosureType = objCallReader("ClosureType")

        End If

        objCallReader.Close()
        objCallReader = Nothing

    End Sub

    ''' <summary>
    ''' Sets the closure type and the replication mark, and returns True when at least one row
    ''' changed.
    ''' </summary>
    Public Function Update_ClosureType(ByVal intChangeRequestID As Integer, ByVal intSiteID As Integer, ByVal intClosureTypeID As Integer) As Boolean

        Dim strSQL As String = String.Empty
        Dim intSysRep As Integer = 0

        ' The replication mark is 2 to the power of the site ID; for example site 3 gives 8.
        ' Math.Pow returns a Double, which is converted to Integer here.
        intSysRep = Math.Pow(2, intSiteID)

        ' this function updates the ClosureType for the intChangeRequestID record
        Dim objDB As New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_ChangeRequests Set SysReplication = " & intSysRep.ToString & ", ClosureTypeID = " & intClosureTypeID.ToString & " WHERE ChangeRequestID = " & intChangeRequestID.ToString
        Dim recAffected As Integer = objDB.ExecuteNonQuery(CommandType.Text, strSQL)
        objDB = Nothing

        If recAffected > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Sets the resolving user with the same replication mark as Update_ClosureType, and returns
    ''' True when a row changed.
    ''' </summary>
    Public Function Update_ResolvedBy(ByVal intChangeRequestID As Integer, ByVal intSiteID As Integer, ByVal intResolvedByID As Integer) As Boolean

        Dim strSQL As String = String.Empty
        Dim intSysRep As Integer = 0

        intSysRep = Math.Pow(2, intSiteID)

        ' this function updates the ResolvedBy user for the intChangeRequestID record
        Dim objDB As New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_ChangeRequests Set SysReplication = " & intSysRep.ToString & ", ResUserID = " & intResolvedByID.ToString & " WHERE ChangeRequestID = " & intChangeRequestID.ToString
        Dim recAffected As Integer = objDB.ExecuteNonQuery(CommandType.Text, strSQL)
        objDB = Nothing

        If recAffected > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Writes the new status and the replication mark. It returns True whatever the number of rows
    ''' changed.
    ''' </summary>
    Public Function Update_ChangeRequestStatus(ByVal intChangeRequestID As Integer, ByVal intSiteID As Integer, ByVal intChangeRequestStatusID As Integer, ByVal intResolvedByID As Integer, ByVal strPerformedOn As String) As Boolean

        Dim strSQL As String = String.Empty
        Dim intSysRep As Integer = 0

        intSysRep = Math.Pow(2, intSiteID)

        Dim objDB As New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_ChangeRequests Set SysReplication = " & intSysRep.ToString & ", ChangeRequestStatusID = " & intChangeRequestStatusID.ToString
        ' The closing fields follow the posted status list value, not the status argument. When
        ' that value is 3, the performed-on date, the current time as Closed, and the resolver are
        ' written as well.
        If IsNumeric(lstStatus.Value) Then
            If CType(lstStatus.Value, Integer) = 3 Then strSQL = strSQL & ", PerformedOn = '" & strPerformedOn & "', Closed = '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', ResUserID = " & intResolvedByID
        End If
        strSQL = strSQL & " WHERE ChangeRequestID = " & intChangeRequestID.ToString
        Dim recAffected As Integer = objDB.ExecuteNonQuery(CommandType.Text, strSQL)
        objDB = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Returns the request's queue, or 0 when the row is missing or QueueID is NULL.
    ''' </summary>
    Public Function Get_QueueID(ByVal intChangeRequestID As Integer) As Integer

        'set up objects
        Dim objDB As New SqlDatabase(strConnect)

        ' get the QueueID from the ChangeRequestID
        Dim strSQL As String = "SELECT QueueID FROM tbl_ChangeRequests WHERE ChangeRequestID = " & intChangeRequestID.ToString
        Get_QueueID = 0

        Dim QueueIDReader As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)
        If QueueIDReader.Read Then
            If Not IsDBNull(QueueIDReader("QueueID")) Then Get_QueueID = QueueIDReader("QueueID")
        End If
        QueueIDReader.Close()
        QueueIDReader = Nothing

    End Function

    ''' <summary>
    ''' Performs one update for the request ID held in hdnChangeRequestID. It writes the main audit
    ''' entry and commits staged attachments to it. It then applies any status change (with due date
    ''' recalculation and parent notice), the closing steps, and billing, and finally unlocks the
    ''' request. intAttActionCount links the attachments in a bulk run: at 0 the staged files are
    ''' committed with -1 and the new action count is returned through it; when non-zero, the
    ''' request ID is passed instead.
    ''' </summary>
    Public Sub Update_Click(Optional ByRef intAttActionCount As Integer = 0)

        Dim intChangeRequestID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intAuditActionID As Integer = 0
        Dim intSupportUserID As Integer = 0
        Dim strAction As String = String.Empty
        Dim intActionID As Integer = 0
        Dim strEmailTo As String = String.Empty
        Dim strEmailCc As String = String.Empty
        Dim strEmailBcc As String = String.Empty
        Dim strSubject As String = String.Empty

        Dim intChangeRequestStatus As Integer = 0
        Dim strChangeRequestStatus As String = String.Empty
        Dim intClosureTypeID As Integer = 0
        Dim strClosureType As String = String.Empty
        Dim intResolvedByID As Integer = 0
        Dim intLogTime As Integer = 0

        Dim strHours As String = String.Empty
        Dim strMins As String = String.Empty
        Dim strSec As String = String.Empty

        Dim strHTMLDocument As String = String.Empty
        Dim strPerformedOn As String = String.Empty
        Dim blnNotify As Boolean = False
        Dim strGUID As String = String.Empty
        Dim strDocument As String = String.Empty
        Dim strHTMLDocumentSnippet As String = String.Empty   ' needed to cope with duplicate attachments when doing merge updates
        Dim strChangeRequest As String = String.Empty

        Dim oActionDetails As New ChangeRequestActionDetails
        oActionDetails.ConnectionString = strConnect

        Dim intActionCount As Integer = 0
        Dim intNotifyMode As Integer = 0

        intNotifyMode = 0
        If oGlobalSettings.UpdateBodyCRTOBR Then
            intNotifyMode = 1
        End If

        ' The ID comes from the hidden field, so access is checked again for every request in a
        ' batch before anything is written.
        intChangeRequestID = Me.hdnChangeRequestID.Value
        If oSecurityCheck.CheckChangeRequest(intChangeRequestID, CType(Session("HD_User"), UserDetails).UserID) = 0 Then
            ' user has no rights to update this record
            Server.Transfer("denied.aspx")
        End If
        strGUID = Me.updateguid.Value
        intActionID = lstUpdateType.Value

        ' Only Send Email, Send Fax and Email Approver keep the To address. Cc and Bcc are passed
        ' for every update type.
        If intActionID = 4 Or intActionID = 5 Or intActionID = 260 Then
            strEmailTo = txtTo.Text
        Else
            strEmailTo = ""
        End If

        strEmailCc = txtCc.Text
        strEmailBcc = txtBcc.Text

        ' Adds this request's tag to the subject. For example, subject "Printer" with ID 42
        ' becomes "Printer " followed by the tag prefix, 42 and the tag suffix.
        strSubject = txtSubject.Text & " " & oGlobalSettings.ChangeRequestTagPrefix & intChangeRequestID.ToString & oGlobalSettings.ChangeRequestTagSuffix

        intChangeRequestStatus = lstStatus.Value
        strChangeRequestStatus = lstStatus.Items(lstStatus.SelectedIndex).Text
        intResolvedByID = lstResolvedBy.SelectedItem.Value
        intClosureTypeID = lstClosureType.Value
        strClosureType = lstClosureType.Items(lstClosureType.SelectedIndex).Text

        ' The typed date is corrected to the site format and stored as "yyyy/MM/dd HH:mm:ss". Text
        ' that cannot be read as a date falls back to the current time.
        strPerformedOn = oDateFormat.CorrectFormat(Trim(txtPerformedOn.Text), True)
        If IsDate(strPerformedOn) Then
            strPerformedOn = Format(CDate(strPerformedOn), "yyyy/MM/dd HH:mm:ss")
        Else
            strPerformedOn = Format(Now, "yyyy/MM/dd HH:mm:ss")
        End If

        ' Keeps the performed-on text for Update_ChangeRequestStatus, because strDocument is not
        ' changed later while the other strings are reused.
        strDocument = strPerformedOn

        strHours = lstHours.SelectedItem.Value
        strMins = lstMins.SelectedItem.Value
        strSec = lstSec.SelectedItem.Value
        ' The log time is in seconds. For example 1 h 30 m 15 s gives 3600 + 1800 + 15 = 5415.
        intLogTime = (CInt(Int(strHours)) * 3600) + (CInt(Int(strMins)) * 60) + CInt(Int(strSec))

        strHTMLDocument = txtHTMLDocument.Value
        ' The snippet keeps the typed text before line-break conversion and signatures. It is
        ' placed into the close confirmation when resolve mode 2 is used.
        strHTMLDocumentSnippet = strHTMLDocument

        ' When the UpdateBodyCRTOBR setting is on, carriage returns in the body become <br> tags.
        ' The snippet is not converted.
        If intNotifyMode = 1 Then
            strHTMLDocument = Replace(strHTMLDocument, vbCr, "<br>")
        End If

        ' The request is reloaded per ID because in bulk mode each pass handles a different
        ' request. Its queue supplies the queue signature and the close confirmation texts.
        oChangeRequestDetails.ChangeRequestID = intChangeRequestID
        oChangeRequestDetails.GetChangeRequestDetails()
        intQueueID = oChangeRequestDetails.QueueID

        ' get the queue details for the signatures
        oQueueDetails.QueueID = intQueueID
        oQueueDetails.GetQueueDetails()

        ' Maps the update type to its audit action number, its action text, and whether the body
        ' is sent as a notification. For type 6 no audit number or text is set.
        Select Case intActionID
            Case 1
                intAuditActionID = 236
                strAction = "Comments added to " & CType(oGlobalSettings.SysLabels("SysLabel41"), String)
                blnNotify = False
            Case 2
                intAuditActionID = 237
                strAction = "Response sent to requestor(s)"
                blnNotify = True
            Case 3
                intAuditActionID = 238
                strAction = CType(oGlobalSettings.SysLabels("SysLabel41"), String) & " resolved and closed by " & lstResolvedBy.SelectedItem.Text
                ' A resolve only notifies in modes 1 and 2, and its audit text records whether it
                ' was sent or held for the close confirmation.
                If intEmailResolveAndClose = 1 Or intEmailResolveAndClose = 2 Then
                    blnNotify = True
                    If intEmailResolveAndClose = 2 Then
                        strAction = strAction & ". (Included in 'Close Confirmation')"
                    End If
                Else
                    strAction = strAction & ". (This was not sent out due to configuration settings)"
                    blnNotify = False
                End If
            Case 4
                intAuditActionID = 248
                strAction = "Email Sent"
                blnNotify = True
            Case 5
                intAuditActionID = 255
                strAction = "Fax Sent"
                blnNotify = False
            Case 7
                intAuditActionID = 253
                strAction = "Confidential Comments added to " & CType(oGlobalSettings.SysLabels("SysLabel41"), String)
                blnNotify = False
            Case 8
                intAuditActionID = 254
                strAction = "Telephone Call recorded against " & CType(oGlobalSettings.SysLabels("SysLabel41"), String)
                blnNotify = False
            Case 9
                intAuditActionID = 258
                strAction = "Meeting recorded against " & CType(oGlobalSettings.SysLabels("SysLabel41"), String)
                blnNotify = False
            Case 260
                intAuditActionID = 260
                strAction = "Email Approver"
                blnNotify = True
            Case 6
                ' Outlook email has already been sent
        End Select

        ' For a notification, the chosen signature replaces every [SIGNATURE] placeholder,
        ' ignoring case. When there is no placeholder, the signature is appended to the HTML. The
        ' no-signature option only removes placeholders.
        If blnNotify Then
            If rbSig1.Checked Then
                If InStr(strHTMLDocument, "[SIGNATURE]") Then
                    strHTMLDocument = Replace(strHTMLDocument, "[SIGNATURE]", oQueueDetails.QueueSignature, 1, -1, vbTextCompare)
                Else
                    strHTMLDocument = oMailUtil.AppendToHTML(strHTMLDocument, oQueueDetails.QueueSignature)
                End If
            End If
            If rbSig2.Checked Then
                If InStr(strHTMLDocument, "[SIGNATURE]") Then
                    strHTMLDocument = Replace(strHTMLDocument, "[SIGNATURE]", oUserDetails.Signature, 1, -1, vbTextCompare)
                Else
                    strHTMLDocument = oMailUtil.AppendToHTML(strHTMLDocument, oUserDetails.Signature)
                End If
            End If
            If rbSig3.Checked Then
                If InStr(strHTMLDocument, "[SIGNATURE]") Then
                    strHTMLDocument = Replace(strHTMLDocument, "[SIGNATURE]", "", 1, -1, vbTextCompare)
                End If
            End If
        Else
            ' A non-notification update never keeps the placeholder text.
            If InStr(strHTMLDocument, "[SIGNATURE]") Then
                strHTMLDocument = Replace(strHTMLDocument, "[SIGNATURE]", "", 1, -1, vbTextCompare)
            End If
        End If

        ' now get the record details to resolve the tags in the Subject and Texts
        If oMailUtil.GetChangeRequestDetails(intChangeRequestID) Then
            strSubject = oMailUtil.ParseChangeRequestMailText(strSubject, intRegionID, True)
            strHTMLDocument = oMailUtil.ParseChangeRequestMailText(strHTMLDocument, intRegionID, True)    ' first name may be in the text
            strHTMLDocumentSnippet = oMailUtil.ParseChangeRequestMailText(strHTMLDocumentSnippet, intRegionID, True)
        End If

        ' With surveys enabled, the survey checksum for this request is applied to the body.
        If oGlobalSettings.VersaSurveys Then
            strHTMLDocument = oMailUtil.ApplySurveyCheckSum(strHTMLDocument, oGlobalSettings.VersaSurveyURL, intChangeRequestID)
        End If

        intSupportUserID = CType(Session("HD_User"), UserDetails).UserID
        ' The action count returned here identifies the new entry. It is used for the attachments,
        ' the review mark and the billing details.
        intActionCount = oActionDetails.Update_AuditLog(intChangeRequestID, 0, intSiteID, intAuditActionID, intSupportUserID, strAction, "", strEmailTo, strEmailCc, strEmailBcc, strSubject, strHTMLDocument, strPerformedOn, intLogTime, intResolvedByID, 1, 1, strGeoLocation)
        ' A resolve in mode 2 does not commit attachments here. They are committed to the close
        ' confirmation entry instead, so they go out with that message.
        If intActionID = 3 Then
            If intEmailResolveAndClose <> 2 Then
                If intAttActionCount = 0 Then
                    oActionDetails.CommitAttachments(strGUID, intActionCount, -1)
                    intAttActionCount = intActionCount
                Else
                    oActionDetails.CommitAttachments(strGUID, intActionCount, intChangeRequestID)
                End If
            End If
        Else
            If intAttActionCount = 0 Then
                oActionDetails.CommitAttachments(strGUID, intActionCount, -1)
                intAttActionCount = intActionCount
            Else
                oActionDetails.CommitAttachments(strGUID, intActionCount, intChangeRequestID)
            End If
        End If

        ' have we to mark this item for review -- default for this is 5 days
        If cboxForReview.Checked Then
            Dim oST As New SystemTools With {
                .ConnectionString = strConnect
            }
            oST.MarkForReview(intActionCount, 5, 1, True)
        End If

        ' The stored status is read only after the main audit entry, so the comparison and the
        ' "changed from" text use the value before this update.
        Get_ChangeRequestStatus(intChangeRequestID, intChangeRequestStatusID, strChangeRequestStatusTitle)

        If intChangeRequestStatus <> intChangeRequestStatusID Then

            ' Leaving status 5 moves the due date later by the time spent in it. For example, if
            ' the last status change was 2 hours ago, the due date moves 7200 seconds later, the
            ' change is logged as action 209, and the escalation triggers are reset.
            If intChangeRequestStatusID = 5 Then
                Dim datDueDate As DateTime
                datDueDate = ReCalcDueDateFromStalledDate(intChangeRequestID, oChangeRequestDetails.DueDate)
                ' Nothing is the default DateTime, which ReCalcDueDateFromStalledDate returns when
                ' no earlier status change is logged. In that case the due date is left as it is.
                If datDueDate <> Nothing Then
                    If UpdateChangeRequestDueDate(intChangeRequestID, intSiteID, datDueDate) Then
                        strAction = "Due Date updated from " & oChangeRequestDetails.DueDate.ToString & " to " & datDueDate.ToString
                        intAuditActionID = 209
                        oActionDetails.Update_AuditLog(intChangeRequestID, 0, intSiteID, intAuditActionID, intSupportUserID, strAction, "", "", "", "", oChangeRequestDetails.ChangeRequest, "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                End If
            End If

            ' The performed-on text prepared above is passed on and written only when the posted
            ' status is 3.
            Update_ChangeRequestStatus(intChangeRequestID, intSiteID, intChangeRequestStatus, intResolvedByID, strDocument)
            strAction = CType(oGlobalSettings.SysLabels("SysLabel41"), String) & " Status changed from " & strChangeRequestStatusTitle & " to " & strChangeRequestStatus
            intAuditActionID = 239
            oActionDetails.Update_AuditLog(intChangeRequestID, 0, intSiteID, intAuditActionID, intSupportUserID, strAction, "", "", "", "", oChangeRequestDetails.ChangeRequest, "", "", 0, 0, 1, 1, strGeoLocation)
            ' Unless the stored (previous) status was 3, and the request has a parent and
            ' notification is on, a message is logged against the parent ID. Mode 1 sends it as
            ' plain text and other values as rich text.
            If intChangeRequestStatusID <> 3 Then
                If IsNumeric(hdnChangeRequestPID.Value) And IsNumeric(hdnNotifyParentChangeRequest.Value) Then
                    If oChangeRequestDetails.ChangeRequestPID > 0 And CInt(hdnNotifyParentChangeRequest.Value) > 0 Then     ' only 1 and 2 are valid at the moment
                        ' set the details for the parent request
                        Dim intSendMode As Integer = 0

                        strSubject = "Child record has been set to " & strChangeRequestStatus
                        strHTMLDocument = "The " & CType(oGlobalSettings.SysLabels("SysLabel41"), String) & " " & intChangeRequestID.ToString & " has been set to " & strChangeRequestStatus
                        strChangeRequest = strHTMLDocument
                        strHTMLDocument = "<p><font face=""Verdana"" size=""2"">" & strHTMLDocument & "</font></p>"
                        intAuditActionID = 252

                        If CInt(hdnNotifyParentChangeRequest.Value) = 1 Then
                            intSendMode = 1  ' plain text email
                        Else
                            intSendMode = 0  ' rich text email
                        End If

                        oActionDetails.Update_AuditLog(oChangeRequestDetails.ChangeRequestPID, 0, intSiteID, intAuditActionID, intSupportUserID, strChangeRequest, "", "", "", "", strSubject, strHTMLDocument, "", 0, 0, 1, intSendMode, strGeoLocation)

                    End If
                End If
            End If
        End If

        ' The closing steps run for Resolve and Close or for any update that sets status 3.
        If intActionID = 3 Or intChangeRequestStatus = 3 Then
            If cboxCloseConfirmation.Checked Then
                ' An empty queue closed subject gives an empty subject without a tag. Otherwise
                ' the request's tag is appended as in the main subject.
                If oQueueDetails.ChangeRequestClosedSubject <> "" Then
                    strSubject = oQueueDetails.ChangeRequestClosedSubject & " " & oGlobalSettings.ChangeRequestTagPrefix & intChangeRequestID.ToString & oGlobalSettings.ChangeRequestTagSuffix
                Else
                    strSubject = ""
                End If

                strHTMLDocument = oQueueDetails.ChangeRequestClosedMessage

                ' now get the record details to resolve the tags in the Subject and Texts
                If oMailUtil.GetChangeRequestDetails(intChangeRequestID) Then
                    strSubject = oMailUtil.ParseChangeRequestMailText(strSubject, intRegionID, True)
                    strHTMLDocument = oMailUtil.ParseChangeRequestMailText(strHTMLDocument, intRegionID, True)
                End If

                If oGlobalSettings.VersaSurveys Then
                    strHTMLDocument = oMailUtil.ApplySurveyCheckSum(strHTMLDocument, oGlobalSettings.VersaSurveyURL, intChangeRequestID)
                End If

                ' In resolve mode 2 the typed comments (the snippet) are inserted wherever the
                ' close message holds [RESOLVE_AND_CLOSE_COMMENTS].
                If intActionID = 3 AndAlso intEmailResolveAndClose = 2 Then
                    strHTMLDocument = Replace(strHTMLDocument, "[RESOLVE_AND_CLOSE_COMMENTS]", strHTMLDocumentSnippet, 1, -1, vbTextCompare)
                End If

                intAuditActionID = 244
                strAction = CType(oGlobalSettings.SysLabels("SysLabel41"), String) & " closed confirmation"
                Dim intConfirmActionCount As Integer = oActionDetails.Update_AuditLog(intChangeRequestID, 0, intSiteID, intAuditActionID, intSupportUserID, strAction, "", "", "", "", strSubject, strHTMLDocument, "", 0, 0, 1, 1, strGeoLocation)
                ' These are the attachments that the resolve skipped above. They are always
                ' committed with -1, even in a batch.
                If intActionID = 3 And intEmailResolveAndClose = 2 Then
                    oActionDetails.CommitAttachments(strGUID, intConfirmActionCount, -1)
                End If
            End If

            Get_ChangeRequestClosureType(intChangeRequestID, intChangeRequestClosureTypeID, strChangeRequestClosureType)

            ' A closure type change is logged before it is written, so the audit text shows the
            ' old and new names.
            If intChangeRequestClosureTypeID <> intClosureTypeID Then
                If strChangeRequestClosureType = "" Then
                    strChangeRequestClosureType = "Not Assigned"
                End If

                strAction = CType(oGlobalSettings.SysLabels("SysLabel31"), String) & " changed from " & strChangeRequestClosureType & " to " & strClosureType
                intAuditActionID = 257
                oActionDetails.Update_AuditLog(intChangeRequestID, 0, intSiteID, intAuditActionID, intSupportUserID, strAction, "", "", "", "", oChangeRequestDetails.ChangeRequest, "", "", 0, 0, 1, 1, strGeoLocation)
                Update_ClosureType(intChangeRequestID, intSiteID, intClosureTypeID)
            End If

            ' The resolver is written on every close, even when it did not change.
            Update_ResolvedBy(intChangeRequestID, intSiteID, intResolvedByID)

        End If

        ' Billing details are tied to the main action of this update, and only when the billing
        ' module is 1.
        Select Case intBillingModule
            Case 1
                Update_BillingDetails1(intActionCount, oChangeRequestDetails, intSiteID)
        End Select

        ' reset the recall check
        If Request.QueryString("nounlock") <> "1" Then
            ' only set the recall tags back to 0 if we are not in a popup
            Lock_Unlock_ChangeRequest(intChangeRequestID, 0)
        End If

    End Sub

#End Region

#Region " Support Functions "

    ''' <summary>
    ''' Sets the new due date, clears DueDateNotification, and stamps the replication mark and
    ''' LastUpdated. Only after that succeeds does it reset escalation triggers 1 to 10. It returns
    ''' True when any row changed.
    ''' </summary>
    Public Function UpdateChangeRequestDueDate(intChangeRequestID As Integer, intSiteID As Integer, datDueDate As DateTime) As Boolean
        Dim strSQL As String = String.Empty
        Dim intReturn As Integer = 0
        Dim intSysRep As Integer = 0
        Dim blnReturn As Boolean = False

        intSysRep = Math.Pow(2, intSiteID)

        Dim objDB As New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_ChangeRequests SET DueDateNotification = 0, DueDate = '" & Format(datDueDate, "yyyy/MM/dd HH:mm:ss") & "', SysReplication = " & intSysRep.ToString & ", LastUpdated = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "' WHERE ChangeRequestID = " & intChangeRequestID.ToString
        ' A database error is caught and ignored, so the count stays 0, the trigger reset is
        ' skipped, and the function returns False.
        Try
            intReturn = objDB.ExecuteNonQuery(CommandType.Text, strSQL)
        Catch ex As Exception

        End Try

        If intReturn > 0 Then
            ' The trigger rows count toward the return value. If the request has no escalation
            ' row, the earlier update alone still gives True.
            strSQL = "UPDATE tbl_ChangeRequestEscalations Set Trigger1 = 0, Trigger2 = 0, Trigger3 = 0, Trigger4 = 0, Trigger5 = 0, Trigger6 = 0, Trigger7 = 0, Trigger8 = 0, Trigger9 = 0, Trigger10 = 0, SysReplication = " & intSysRep.ToString & " WHERE ChangeRequestID = " & intChangeRequestID.ToString
            Try
                intReturn = intReturn + objDB.ExecuteNonQuery(CommandType.Text, strSQL)
            Catch ex As Exception

            End Try
        End If
        objDB = Nothing

        If intReturn > 0 Then
            blnReturn = True
        End If

        Return blnReturn

    End Function

    ''' <summary>
    ''' Writes the lock value: the user ID when the form opens, and 0 after an update. It always
    ''' returns True.
    ''' </summary>
    Public Function Lock_Unlock_ChangeRequest(ByVal intChangeRequestID As Integer, ByVal intStatus As Integer) As Boolean

        Dim objDB As New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = " & intStatus.ToString & " WHERE ChangeRequestID = " & intChangeRequestID.ToString
        objDB.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True

    End Function

    ''' <summary>
    ''' Passes the main action count, the loaded request and the settings to the billing control,
    ''' and returns its result.
    ''' </summary>
    Public Function Update_BillingDetails1(ByVal intActionCount As Integer, ByVal objChangeRequestDetails As ChangeRequestDetails, ByVal intSiteID As Integer) As Boolean
        Return vBillingModule.Update_BillingDetails(intActionCount, objChangeRequestDetails, oGlobalSettings, intSiteID)
    End Function

    Public Function Display_BillingDetails1() As Boolean
        Return vBillingModule.Display_BillingDetails(oChangeRequestDetails, oGlobalSettings)
    End Function

    ''' <summary>
    ''' Returns True when the request has child requests in status 1, 2, 4, 5 or 7. Failing that, it
    ''' returns True when it has actions with record type 8 in action status 2 to 6. In all other
    ''' cases it returns False, the default value of the function.
    ''' </summary>
    Public Function Check_Dependencies(ByVal intChangeRequestID As Integer) As Boolean

        Dim intRecCount As Integer = 0

        'set up objects
        Dim objDB As New SqlDatabase(strConnect)

        strSQL = "SELECT COUNT(ChangeRequestID) AS NumRec FROM tbl_ChangeRequests WHERE ChangeRequestPID = " & intChangeRequestID.ToString & " AND ChangeRequestStatusID IN (1, 2, 4, 5, 7)"
        Dim objCallReader As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)

        If objCallReader.Read Then
            If Not IsDBNull(objCallReader("NumRec")) Then intRecCount = objCallReader("NumRec")
        End If
        ' The first reader is closed before the second query reuses the variable.
        objCallReader.Close()

        If intRecCount > 0 Then
            Check_Dependencies = True
        Else
            ' This count only runs when no open child request was found, because one positive
            ' count is enough.
            strSQL = "SELECT COUNT(TaskID) AS NumRec FROM tbl_Actions WHERE RecordID = " & intChangeRequestID.ToString & " AND RecordTypeID = 8 AND ActionStatusID IN (2, 3, 4, 5, 6)"
            objCallReader = objDB.ExecuteReader(CommandType.Text, strSQL)

            If objCallReader.Read Then
                If Not IsDBNull(objCallReader("NumRec")) Then intRecCount = objCallReader("NumRec")
            End If
            objCallReader.Close()
        End If
        objCallReader = Nothing
        objDB = Nothing

        If intRecCount > 0 Then Check_Dependencies = True

    End Function

    ''' <summary>
    ''' Finds the latest status-change entry (action 239, the number Update_Click writes for status
    ''' changes). It adds the seconds since that entry to the given due date. With no entry or a
    ''' NULL date it returns Nothing.
    ''' </summary>
    Public Function ReCalcDueDateFromStalledDate(intChangeRequestID As Integer, datDueDate As DateTime) As DateTime

        'set up objects
        Dim objDB As New SqlDatabase(strConnect)
        strSQL = "SELECT TOP 1 ActionDate FROM tbl_ChangeRequestAudit WHERE ChangeRequestID = " & intChangeRequestID.ToString & " AND ActionID = 239 ORDER BY ActionDate DESC"
        Dim objCallReader As SqlDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)

        Dim datReturnDate As DateTime = Nothing

        Dim dtStallDate As DateTime
        If objCallReader.Read Then
            If Not IsDBNull(objCallReader("ActionDate")) Then
                dtStallDate = objCallReader("ActionDate")
                ' For example, a due date 1 day away and a last status change 3 hours ago give a
                ' due date 1 day and 3 hours away.
                datReturnDate = DateAdd(DateInterval.Second, DateDiff(DateInterval.Second, dtStallDate, Now()), datDueDate)
            End If
        End If
        objCallReader.Close()

        objCallReader = Nothing

        Return datReturnDate

    End Function

    ''' <summary>
    ''' Clears IsUnRead on the single audit row with the given action count. It always returns True.
    ''' </summary>
    Public Function MarkedAsRead(intActionCount As Integer) As Boolean

        ' this function runs from the GUI and so only marks it as read and sets the IsUnRead to false

        Dim strSQL As String = String.Empty

        strSQL = "UPDATE tbl_ChangeRequestAudit SET IsUnRead = 0 WHERE ActionCount = " + intActionCount.ToString
        If strSQL <> "" Then
            Dim objDB As New SqlDatabase(strConnect)
            objDB.ExecuteNonQuery(CommandType.Text, strSQL)
        End If
        Return (True)

    End Function

    ''' <summary>
    ''' Removes this request's tag and the linked task's tag from Subject wherever they appear,
    ''' ignoring case. The cleaned text is returned through the reference argument. With the
    ''' extended check on, it also removes versions of each tag with some spaces dropped.
    ''' </summary>
    Public Sub CheckSubject(ByRef Subject As String, ChangeRequestID As Integer, TaskID As Integer)
        ' this function removes the CRx or Tx tags from the subject to avoid duplication
        Dim strTag As String = String.Empty
        Dim strTaskTag As String = String.Empty

        strTag = oGlobalSettings.ChangeRequestTagPrefix & ChangeRequestID.ToString & oGlobalSettings.ChangeRequestTagSuffix
        Subject = Replace(Subject, strTag, "", 1, -1, CompareMethod.Text)

        strTaskTag = oGlobalSettings.TaskTagPrefix & TaskID.ToString & oGlobalSettings.TaskTagSuffix
        Subject = Replace(Subject, strTaskTag, "", 1, -1, CompareMethod.Text)

        If oGlobalSettings.ExtendedSubjectTagCheck Then

            ' do it first to remove additional spaces [e.g. < C R x x x x > ] to ensure they are all tidied up before cleaning
            Do While InStr(strTag, " ", CompareMethod.Text) <> 0
                strTag = Replace(strTag, " ", "", 1, 1, CompareMethod.Text)
                Subject = Replace(Subject, strTag, "", 1, -1, CompareMethod.Text)
            Loop

            ' The tag is rebuilt and now loses its spaces from the right by reversing, removing
            ' the first space, and reversing back. "A B C" becomes "A BC" and then "ABC", which
            ' covers the variants the left-to-right pass misses.
            strTag = oGlobalSettings.ChangeRequestTagPrefix & ChangeRequestID.ToString & oGlobalSettings.ChangeRequestTagSuffix
            Do While InStr(strTag, " ", CompareMethod.Text) <> 0
                ReverseString(strTag)
                strTag = Replace(strTag, " ", "", 1, 1, CompareMethod.Text)
                ReverseString(strTag)
                Subject = Replace(Subject, strTag, "", 1, -1, CompareMethod.Text)
            Loop

            ' The same two passes run for the task tag built from the TaskID argument.
            Do While InStr(strTaskTag, " ", CompareMethod.Text) <> 0
                strTaskTag = Replace(strTaskTag, " ", "", 1, 1, CompareMethod.Text)
                Subject = Replace(Subject, strTaskTag, "", 1, -1, CompareMethod.Text)
            Loop

            strTaskTag = oGlobalSettings.TaskTagPrefix & TaskID.ToString & oGlobalSettings.TaskTagSuffix
            Do While InStr(strTaskTag, " ", CompareMethod.Text) <> 0
                ReverseString(strTaskTag)
                strTaskTag = Replace(strTaskTag, " ", "", 1, 1, CompareMethod.Text)
                ReverseString(strTaskTag)
                Subject = Replace(Subject, strTaskTag, "", 1, -1, CompareMethod.Text)
            Loop
        End If

    End Sub

    ''' <summary>
    ''' Reverses the characters of Source in place through the reference argument. A Nothing value
    ''' is left as it is.
    ''' </summary>
    Private Sub ReverseString(ByRef Source As String)

        If IsNothing(Source) Then Exit Sub
        Dim TempString As Char() = Source.ToCharArray()
        Array.Reverse(TempString)
        Source = New String(TempString)

    End Sub


#End Region

#End Region

End Class
