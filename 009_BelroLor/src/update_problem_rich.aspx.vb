' Serves a web page that posts an update against one problem record, or against a comma-separated
' batch of them, and then writes that update to the database. On the first request Page_Load
' checks the licence and the user's access, loads the problem, and locks it to the current user.
' It also fills the status, update-type, closure-type and resolved-by lists, and can pre-fill a
' reply or forward from earlier correspondence. On postback it calls Update_Click once per
' problem, which writes audit entries, commits attachments staged under the page's GUID, changes
' status, solution, closure type and billing, and finally releases the lock. Hidden fields carry
' the problem ID, the batch IDs and several settings from the first request to the postback.
Imports System.Web.UI
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports AlreRen.belroLor.Library
Imports System.Web

Public Class update_problem_rich
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared scratch buffer for SQL text. Most query helpers on the page overwrite it, so its
    ''' content only describes the query issued by the helper that set it last.
    ''' </summary>
    Private strSQL As String = String.Empty
    ''' <summary>
    ''' Evaluated when the page object is created. The SqlDatabase instances built inside each
    ''' helper use this string, while the detail objects are pointed at the global-settings
    ''' connection string in Page_Load.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private intRegionID As Integer = 0
    Private intSiteID As Integer = 0
    ''' <summary>
    ''' Chooses which addresses fill the requestors box: 1 takes the problem's Email, 2 takes its
    ''' ReqEmail, and 3 takes both. Any other value leaves the box empty.
    ''' </summary>
    Private intEmailRequestors As Integer = 0
    ''' <summary>
    ''' Holds the stored status of the problem. Get_ProblemStatus refreshes it inside Update_Click
    ''' so the chosen status can be compared with the database value. On the first request it only
    ''' seeds the status list, unless reply mode 16 forces it to 3.
    ''' </summary>
    Private intProblemStatusID As Integer = 0
    Private strProblemStatusTitle As String = String.Empty
    ''' <summary>
    ''' Refreshed by Get_ProblemClosureType during a close, so the audit label can show the old
    ''' closure type. On the first request it pre-selects the closure list.
    ''' </summary>
    Private intProblemClosureTypeID As Integer = 0
    Private strProblemClosureType As String = String.Empty
    ''' <summary>
    ''' Taken from the session on postback and passed into every audit entry Update_Click writes. It
    ''' stays empty when the session holds no value.
    ''' </summary>
    Private strGeoLocation As String = String.Empty
    Public oQueueDetails As New QueueDetails()
    Public oDateFormat As DateFormatTools
    Public oUtils1 As New utils1()
    Public oMailUtil As New MailUtil()
    Public oProblemDetails As New ProblemDetails()
    ''' <summary>
    ''' Set from the user details returned by a successful security check. A failed check redirects
    ''' before this assignment is reached.
    ''' </summary>
    Public AuthToken As String = String.Empty
    Private oProblemUpdateTemplateDetails As New CallUpdateTemplateDetails()
    ''' <summary>
    ''' Is 1 only when the global resolve-and-close email setting equals -1, and 0 otherwise.
    ''' Update_Click uses it to decide whether a Resolve and Close update is treated as an email and
    ''' receives a signature.
    ''' </summary>
    Private intEmailResolveAndClose As Integer = 0
    ''' <summary>
    ''' Only the value 1 switches on the billing display and the billing update. Negative values are
    ''' clamped to 0 in Page_Load.
    ''' </summary>
    Private intBillingModule As Integer = 0
    Private intBillingPrompt As Integer = 0
    ''' <summary>
    ''' Takes the values 0, 1 or 2, matching the message cases in Page_Load: no action, a
    ''' confirm-before-close alert, or a block on closing. For a single problem without open
    ''' dependencies it is reset to 0.
    ''' </summary>
    Private intForceProblemDependencies As Integer = 0
    Private intForceCommentsOnClose As Integer = 0
    ''' <summary>
    ''' Decides whether Set_UpdateTypes offers the Send Fax item with value 5.
    ''' </summary>
    Private blnEnableFax As Boolean = False
    ''' <summary>
    ''' Replaced by the security check's own user details, so signatures and the auth token come
    ''' from the signed-in user.
    ''' </summary>
    Private oUserDetails As New UserDetails()

    Private oSecurityCheck As New SecurityCheck()
    Private oSecurityProfile As New SecurityProfile()
    Public oGlobalSettings As New GlobalSettings

    ''' <summary>
    ''' Runs in two modes. On the first request it validates access, prepares every list and
    ''' pre-fills the editor, then exits. On postback it hands each problem ID to Update_Click.
    ''' Settings are copied into fields before the split because Update_Click reads those fields on
    ''' postback.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim i As Integer = 0
        ' Update type pre-selected in the list. The setting is clamped to 1–4 below, and reply
        ' modes may later change it to 4, 3 or 2.
        Dim intDefaultUpdateType As Integer = 1
        Dim intDefaultSignature As Integer = 0
        Dim intAddCommentsToSolution As Integer = 0
        Dim strValue As String = String.Empty
        Dim strUpdateGuid As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strUpdateBody As String = String.Empty
        Dim intProblemID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intContactModule As Integer = 0
        Dim intModalDisplayMode As Integer = 0
        Dim intReqMode As Integer = 0
        Dim z2 As Integer = 0
        Dim blnIsProblemValid As Boolean = False
        Dim blnNotifyOnClose As Boolean = False
        Dim blnIsReq As Boolean = False
        Dim strWindowTitle As String = String.Empty

        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        intEmailRequestors = oGlobalSettings.EmailRequestors
        ' Every helper object must receive a connection string before any of its database calls.
        ' The steps below assume this has already happened.
        oDateFormat = New DateFormatTools(strConnect)
        oProblemDetails.ConnectionString = oGlobalSettings.ConnectionString
        oProblemUpdateTemplateDetails.ConnectionString = oGlobalSettings.ConnectionString
        oQueueDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        oMailUtil.ConnectionString = oGlobalSettings.ConnectionString
        ' start license check
        Dim blnAccessOK As Boolean = False
        Dim oApplicationLicense As New ApplicationLicense()
        oApplicationLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' CheckModule is only asked when the key check passes. A bad key and a missing module
        ' therefore end in the same redirect, which carries the module number in the query string.
        If oApplicationLicense.CheckLicenseKey("") Then
            blnAccessOK = oApplicationLicense.CheckModule(12)
        End If
        oApplicationLicense = Nothing
        If blnAccessOK = False Then
            Response.Redirect("LicenseRestriction.aspx?moduleid=12")
        End If
        ' end license check
        If oSecurityCheck.RunCheck() = False Then
            Response.Redirect("denied.aspx")
        Else
            oUserDetails = oSecurityCheck.UserDetails
            AuthToken = oUserDetails.AuthenticationToken
        End If

        intEmailResolveAndClose = 0
        ' The setting is compared with -1, the integer form of True in VB, and mapped to 1. Any
        ' other value gives 0.
        If oGlobalSettings.EmailResolveAndClose = -1 Then
            intEmailResolveAndClose = 1
        End If

        intDefaultUpdateType = oGlobalSettings.DefaultUpdateType
        ' Out-of-range defaults fall back to Comments (1). For example, a stored 7 becomes 1, so
        ' the configured default is always one of types 1 to 4.
        If intDefaultUpdateType < 1 Or intDefaultUpdateType > 4 Then
            intDefaultUpdateType = 1
        End If

        ' A negative billing module is treated as 0. Only module 1 activates billing further down.
        intBillingModule = CType(oGlobalSettings.BillingModule, Integer)
        If intBillingModule < 0 Then
            intBillingModule = 0
        End If

        intBillingPrompt = 0
        intBillingPrompt = CType(oGlobalSettings.BillingPrompt, Integer)

        intDefaultSignature = oGlobalSettings.DefaultSignature

        intForceProblemDependencies = oGlobalSettings.ForceCallDependencies

        ' Converted to "1" or "0" so it can be written into hdnForceCommentsOnClose for the
        ' browser.
        If (oGlobalSettings.ForceCommentsOnClose = True) Then
            intForceCommentsOnClose = 1
        Else
            intForceCommentsOnClose = 0
        End If
        intContactModule = oGlobalSettings.UpdateContactModule
        intAddCommentsToSolution = oGlobalSettings.AddCommentsToSolution

        blnEnableFax = False
        If oGlobalSettings.EnableFax = True Then
            blnEnableFax = True
        End If

        ' The survey button is hidden whenever surveys are switched off, on every request.
        If oGlobalSettings.VersaSurveys = False Then
            divButtonSurvey.Visible = False
        End If

        ' The custom script tag is appended to the page head on every request, postbacks included.
        If oGlobalSettings.EnableCustomScripts = True Then
            Dim JSControl As New System.Web.UI.LiteralControl()
            JSControl.Text = "<script type=""text/javascript"" src=""scripts/custom_update_problem.js""></script>"
            Page.Header.Controls.Add(JSControl)
        End If

        ' The whole first-request block ends with Exit Sub, so postbacks skip it and go straight
        ' to the update handling at the end of this method.
        If Page.IsPostBack = False Then
            ' A numeric dmode is kept in a hidden field; a missing or non-numeric value becomes 0.
            If IsNumeric(Request.QueryString("dmode")) Then
                intModalDisplayMode = CType(Request.QueryString("dmode"), Integer)
            Else
                intModalDisplayMode = 0
            End If
            txtDisplayMode.Value = intModalDisplayMode.ToString()
            If (oGlobalSettings.NotifyOnClose = True) Then
                blnNotifyOnClose = True
            Else
                blnNotifyOnClose = False
            End If


            ' A setting of 1 pre-checks "add to solution" and 2 pre-checks "override solution".
            ' Other values leave both boxes unchecked.
            If intAddCommentsToSolution = 1 Then
                cboxAddToSolution.Checked = True
            Else
                cboxAddToSolution.Checked = False
            End If

            If intAddCommentsToSolution = 2 Then
                cboxSetAsSolution.Checked = True
            Else
                cboxSetAsSolution.Checked = False
            End If

            ' set menu 
            Dim strRole As String = String.Empty
            ' The menu control is loaded from the page's menu XML file with an empty role string
            ' and placed into plc1.
            Dim vMenu As UserControl = CType(LoadControl("~/Controls/versaMenu/VersaMenuControl.ascx"), UserControl)
            CType(vMenu, AlreRen.versaMenuDN2.versaMenuControl).xmlsrc = "menus\update_problem_rich_Menu.xml"
            CType(vMenu, AlreRen.versaMenuDN2.versaMenuControl).role = strRole
            vMenu.ID = "VM1"
            vMenu.Visible = True
            plc1.Controls.Add(vMenu)

            ' updating multiple problems
            ' set guid
            strUpdateGuid = oUtils1.GUIDGen()
            ' set/declare problem variables
            blnIsProblemValid = False
            z2 = 0
            ' CHECK QUERY
            If Request.QueryString("bulkids") <> "" Then
                Dim arrBulkProblems As String() = Split(Request.QueryString("bulkids"), ",")
                Dim arrSize As Integer = UBound(arrBulkProblems)
                For i = 0 To arrSize
                    If IsNumeric(arrBulkProblems(i)) Then
                        intProblemID = CType(arrBulkProblems(i), Integer)
                        z2 = oSecurityCheck.CheckProblem(intProblemID, CType(Session("HD_USER"), UserDetails).UserID)
                        If (z2 = 0) Then
                            blnIsProblemValid = False
                            Exit For
                        End If
                        oProblemDetails.ProblemID = intProblemID
                        If (oProblemDetails.GetProblemDetails = True) Then
                            blnIsProblemValid = True
                            intQueueID = oProblemDetails.QueueID
                            Select Case intEmailRequestors
                                Case 1
                                    ' populate requestor's email
                                    If (oProblemDetails.Email <> "") Then
                                        If (InStr(txtRequestors.Text, oProblemDetails.Email, CompareMethod.Text) = 0) Then
                                            txtRequestors.Text = txtRequestors.Text & oProblemDetails.Email & "; "
                                        End If
                                    End If
                                Case 2
                                    ' populate requestor's email
                                    If (oProblemDetails.ReqEmail <> "") Then
                                        If (InStr(txtRequestors.Text, oProblemDetails.ReqEmail, CompareMethod.Text) = 0) Then
                                            txtRequestors.Text = txtRequestors.Text & oProblemDetails.ReqEmail & "; "
                                        End If
                                    End If
                                Case 3
                                    ' populate both requestor and creator's email
                                    ' requestor
                                    If (oProblemDetails.Email <> "") Then
                                        If (InStr(txtRequestors.Text, oProblemDetails.Email, CompareMethod.Text) = 0) Then
                                            txtRequestors.Text = txtRequestors.Text & oProblemDetails.Email & "; "
                                        End If
                                    End If
                                    ' creator
                                    If (oProblemDetails.ReqEmail <> "") Then
                                        If (InStr(txtRequestors.Text, oProblemDetails.ReqEmail, CompareMethod.Text) = 0) Then
                                            txtRequestors.Text = txtRequestors.Text & oProblemDetails.ReqEmail & "; "
                                        End If
                                    End If
                            End Select
                            ' check dependencies
                            If (hdnForceProblemDependencies.Value = "" Or hdnForceProblemDependencies.Value = "0") Then
                                If (Check_Dependencies(intProblemID) = False) Then
                                    hdnForceProblemDependencies.Value = "0"
                                Else
                                    hdnForceProblemDependencies.Value = intForceProblemDependencies.ToString()
                                End If
                                ' The cases follow the force setting: 0 clears the message, 1 asks
                                ' for confirmation, and 2 states that the records cannot be
                                ' closed. The \n pairs are literal backslash-n characters in the
                                ' VB string, not line breaks.
                                Select Case CType(hdnForceProblemDependencies.Value, Integer)
                                    Case 0 'no action
                                        ltDependenciesMsg.Text = ""
                                    Case 1 'alert
                                        ltDependenciesMsg.Text = "One or more of these " & CType(oGlobalSettings.SysLabels("SysLabel36"), String).ToLower() & " has active dependencies.\n\nSelect ""OK"" to confirm you still wish to close these " & CType(oGlobalSettings.SysLabels("SysLabel36"), String).ToLower()
                                    Case 2 'alert
                                        ltDependenciesMsg.Text = "One or more of these " & CType(oGlobalSettings.SysLabels("SysLabel36"), String).ToLower() & " has active dependencies and cannot be closed.\n\n"
                                End Select
                            End If
                        End If
                    End If
                Next
                ' Drops the last two characters, which are the trailing "; " added by the loop.
                ' For example, "a@x; b@x; " becomes "a@x; b@x".
                If txtRequestors.Text <> "" Then
                    txtRequestors.Text = Trim(Mid(txtRequestors.Text, 1, (txtRequestors.Text.Length - 2)))
                End If
                ' set bulk problems
                If blnIsProblemValid = True Then
                    hdnBulkProblemIDs.Value = Request.QueryString("bulkids")
                    intProblemID = CType(arrBulkProblems(0), Integer)
                    z2 = oSecurityCheck.CheckProblem(intProblemID, CType(Session("HD_USER"), UserDetails).UserID)
                    If (z2 = 0) Then
                        blnIsProblemValid = False
                    Else
                        oProblemDetails.ProblemID = intProblemID
                        If (oProblemDetails.GetProblemDetails = True) Then
                            blnIsProblemValid = True
                            intQueueID = oProblemDetails.QueueID
                        End If
                    End If
                End If
                ' set window title
                strWindowTitle = "Bulk Update [ " & CType(oGlobalSettings.SysLabels("SysLabel34"), String) & " " & HttpUtility.HtmlEncode(Request.QueryString("bulkids").ToString()) & " ]"
            ElseIf IsNumeric(Request.QueryString("problemid")) Then
                intProblemID = CType(Request.QueryString("problemid"), Integer)
                z2 = oSecurityCheck.CheckProblem(intProblemID, CType(Session("HD_USER"), UserDetails).UserID)
                If (z2 = 0) Then
                    blnIsProblemValid = False
                Else
                    oProblemDetails.ProblemID = intProblemID
                    If (oProblemDetails.GetProblemDetails = True) Then
                        blnIsProblemValid = True
                        intQueueID = oProblemDetails.QueueID
                    End If
                End If
            End If
            ' Server.Transfer ends this request, so none of the locking or list filling below runs
            ' for a problem that failed validation.
            If blnIsProblemValid = False Then
                Server.Transfer("denied.aspx")
            End If

            ' check locking
            Dim blnProblemLocked As Boolean = False
            ' A problem counts as locked when its status is 9, or when the user's security profile
            ' for the queue lacks ManageProblems. When nounlock is not "1", it is also locked when
            ' CheckProblem returned -1. Otherwise the row is locked by writing the user's ID, and
            ' Update_Click writes 0 back after saving.
            If (oProblemDetails.ProblemStatusID = 9) Then
                blnProblemLocked = True
            End If
            If (oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, oProblemDetails.QueueID) = True) Then
                If (oSecurityProfile.ManageProblems = False) Then
                    blnProblemLocked = True
                End If
            End If
            ' With nounlock=1 the page neither takes nor checks the row lock, and Update_Click
            ' leaves the lock alone as well.
            If (Request.QueryString("nounlock") <> "1") Then
                If (z2 <> -1 And blnProblemLocked = False) Then
                    Lock_Unlock_Problem(intProblemID, CType(Session("HD_USER"), UserDetails).UserID)
                Else
                    blnProblemLocked = True
                End If
            End If
            ' Locked problems are handed to the system message page with msgmode 43 and the
            ' problem ID.
            If blnProblemLocked = True Then
                Server.Transfer("SystemMsg.aspx?msgmode=43&problemid=" & intProblemID.ToString())
            End If

            ' Default subject is "RE: " plus the problem title. The reply paths further down
            ' replace it when they find correspondence.
            If oProblemDetails.Problem <> "" Then
                strSubject = "RE: " & oProblemDetails.Problem
            End If
            intProblemStatusID = oProblemDetails.ProblemStatusID
            intProblemClosureTypeID = oProblemDetails.ClosureTypeID

            If (strWindowTitle = "") Then strWindowTitle = "Update [ " & CType(oGlobalSettings.SysLabels("SysLabel34"), String) & " " & intProblemID.ToString() & " ]"

            ' check dependencies
            If (Request.QueryString("bulkids") = "") Then
                If (Check_Dependencies(intProblemID) = False) Then
                    intForceProblemDependencies = 0
                End If
                hdnForceProblemDependencies.Value = intForceProblemDependencies.ToString()
                Select Case intForceProblemDependencies
                    Case 0 'no action
                        ltDependenciesMsg.Text = ""
                    Case 1 'alert
                        ltDependenciesMsg.Text = "The " & CType(oGlobalSettings.SysLabels("SysLabel33"), String) & " has active dependencies.\n\nSelect OK to confirm you wish to close the " & CType(oGlobalSettings.SysLabels("SysLabel33"), String)
                    Case 2 'alert
                        ltDependenciesMsg.Text = "The " & CType(oGlobalSettings.SysLabels("SysLabel33"), String) & " has active dependencies and cannot be closed.\n\n"
                End Select
            End If

            hdnForceCommentsOnClose.Value = intForceCommentsOnClose.ToString()

            ' Passed to the browser as "1" or "0".
            If (oGlobalSettings.EnforceClosureType = True) Then
                hdnEnforceClosureType.Value = "1"
            Else
                hdnEnforceClosureType.Value = "0"

            End If

            ' Parent notification data is only sent when the setting is positive and the problem
            ' is not at status 3. Otherwise both hidden fields become "0", which makes
            ' Update_Click skip the parent notice.
            If (oGlobalSettings.NotifyParentProblem > 0 And oProblemDetails.ProblemStatusID <> 3) Then
                hdnNotifyParentProblem.Value = oGlobalSettings.NotifyParentProblem.ToString()
                hdnProblemPID.Value = oProblemDetails.ProblemPID.ToString()
            Else
                hdnNotifyParentProblem.Value = "0"
                hdnProblemPID.Value = "0"
            End If
            ' update language labels
            lblPerformedOn.Text = "Performed On"
            lblHour.Text = "HH"
            lblMin.Text = "MM"
            lblSec.Text = "SS"
            lblLogTime.Text = "Log Time"
            lblResolvedBy.Text = "Resolved By"

            ' Only module 1 shows billing details. Any other value is reset to 0 for the rest of
            ' this request.
            Select Case intBillingModule
                Case 1
                    Display_BillingDetails1()
                Case Else

                    intBillingModule = 0
            End Select
            ' The billing prompt setting and its confirmation text are written into literals as
            ' plain text.
            ltBillingPrompt.Text = intBillingPrompt.ToString()
            ltBillingPromptMsg.Text = "You are about to close the " & CType(oGlobalSettings.SysLabels("SysLabel33"), String) & ". Please make sure you have completed the billing information.\nSelect OK to continue, Cancel to return and complete the billing information."

            ' set queue users base on problems queueid for resolved by
            Set_QueueUsers(intQueueID, oProblemDetails.ResUserID)

            ' Single-problem version of the requestor fill. It assigns rather than appends, and
            ' for mode 3 it joins the two addresses with "; " only when both exist. Batch mode has
            ' already filled the box, and in both modes it is then disabled for editing.
            If (Request.QueryString("bulkids") = "") Then
                Select Case intEmailRequestors
                    Case 1
                        ' populate requestor's email
                        If (oProblemDetails.Email <> "") Then
                            txtRequestors.Text = oProblemDetails.Email
                        End If
                    Case 2
                        ' populate requestor's email
                        If (oProblemDetails.ReqEmail <> "") Then
                            txtRequestors.Text = oProblemDetails.ReqEmail
                        End If
                    Case 3
                        ' populate both requestor and creator's email
                        ' requestor
                        If (oProblemDetails.Email <> "") Then
                            txtRequestors.Text = oProblemDetails.Email
                        End If
                        ' creator
                        If (oProblemDetails.ReqEmail <> "") Then
                            If (oProblemDetails.Email <> "") Then
                                txtRequestors.Text = txtRequestors.Text & "; " & oProblemDetails.ReqEmail
                            Else
                                txtRequestors.Text = oProblemDetails.ReqEmail
                            End If
                        End If
                End Select
            End If
            txtRequestors.Enabled = False

            strUpdateBody = ""
            blnIsReq = False
            intReqMode = 0
            z2 = 0
            ' Reply to one specific earlier correspondence, identified by its action count.
            ' blnIsReq is set as soon as the action loads, which skips the last-correspondence
            ' fallback below. The action's content is only used when it belongs to this problem;
            ' otherwise the body stays empty and the subject keeps its default.
            If IsNumeric(Request.QueryString("reqactioncount")) Then
                Dim intReqActionCount As Integer = 0
                intReqActionCount = CType(Request.QueryString("reqactioncount"), Integer)
                Dim oReqActionDetails As New ProblemActionDetails()
                oReqActionDetails.ConnectionString = strConnect
                ' get correspondence details
                If (oReqActionDetails.Get_ActionDetails(intReqActionCount) = True) Then
                    blnIsReq = True
                    If (intProblemID = oReqActionDetails.ProblemID) Then
                        strUpdateBody = oReqActionDetails.Message
                        ' VB copies a property passed ByRef back after the call. The stored
                        ' subject therefore loses its problem and task tags before the RE:/FW:
                        ' markers are removed and before it is quoted in the header.
                        CheckSubject(oReqActionDetails.Subject, intProblemID, oReqActionDetails.LinkID)
                        oReqActionDetails.Subject = Replace(oReqActionDetails.Subject, "RE:", "", 1, -1, CompareMethod.Text)
                        oReqActionDetails.Subject = Replace(oReqActionDetails.Subject, "FW:", "", 1, -1, CompareMethod.Text)
                        If (IsNothing(oReqActionDetails.Subject) = False) Then
                            oReqActionDetails.Subject = oReqActionDetails.Subject.Trim()
                        End If
                        intReqMode = 0
                        If (IsNumeric(Request.QueryString("reqmode")) = True) Then
                            intReqMode = CType(Request.QueryString("reqmode"), Integer)
                            hdnReqMode.Value = intReqMode.ToString()
                        End If
                        ' Modes 8, 13, 15 and 16 mark the source action as read. Mode 8 switches
                        ' to email and addresses the sender. Mode 13 also adds the original To
                        ' list and Cc, minus queue addresses. Mode 15 copies the source
                        ' attachments under this update's GUID. Mode 16 selects update type 3 and
                        ' status 3 with the sender in To.
                        If (intReqMode = 8 Or intReqMode = 13 Or intReqMode = 15 Or intReqMode = 16) Then
                            MarkedAsRead(intReqActionCount)
                            If (intReqMode = 8) Then
                                intDefaultUpdateType = 4
                                txtTo.Text = oReqActionDetails.MailFrom
                            End If
                            If (intReqMode = 13) Then
                                Dim mto As String = String.Empty
                                Dim mcc As String = String.Empty

                                mto = oReqActionDetails.MailTo
                                mcc = oReqActionDetails.MailCc

                                intDefaultUpdateType = 4
                                txtTo.Text = oReqActionDetails.MailFrom
                                Dim osys As New SystemTools()
                                osys.ConnectionString = strConnect
                                ' The sender goes first, followed by what remains of the original
                                ' To list after queue addresses are removed, joined with "; ". Cc
                                ' is replaced outright with the filtered original Cc.
                                mto = osys.RemoveQueueAddressesFromRecipients(mto)
                                mcc = osys.RemoveQueueAddressesFromRecipients(mcc)
                                If (mto <> "") Then
                                    If (txtTo.Text <> "") Then
                                        txtTo.Text = txtTo.Text & "; " & mto
                                    Else
                                        txtTo.Text = mto
                                    End If
                                End If
                                txtCc.Text = mcc
                            End If
                            If (intReqMode = 15) Then
                                intDefaultUpdateType = 4
                                Dim osys As New SystemTools()
                                osys.ConnectionString = strConnect
                                osys.CopyFowardAttachments(intSiteID, intProblemID, 4, strUpdateGuid, intReqActionCount)
                            End If
                            If (intReqMode = 16) Then
                                intDefaultUpdateType = 3
                                intProblemStatusID = 3
                                txtTo.Text = oReqActionDetails.MailFrom
                            End If
                        End If
                        ' The subject falls back to the problem title when the correspondence has
                        ' none. Tags and every RE:/FW: occurrence are removed, case-insensitively
                        ' and anywhere in the text, before a single prefix is added. Example: "Re:
                        ' FW: Printer jam" becomes "RE: Printer jam", or "FW: Printer jam" in mode
                        ' 15.
                        If (oReqActionDetails.Subject = "") Then
                            strSubject = oProblemDetails.Problem
                        Else
                            strSubject = oReqActionDetails.Subject
                        End If
                        CheckSubject(strSubject, intProblemID, oReqActionDetails.LinkID)
                        strSubject = Replace(strSubject, "RE:", "", 1, -1, CompareMethod.Text)
                        strSubject = Replace(strSubject, "FW:", "", 1, -1, CompareMethod.Text)
                        If (IsNothing(strSubject) = False) Then
                            strSubject = strSubject.Trim()
                        End If
                        If (intReqMode = 15) Then
                            strSubject = "FW: " & strSubject
                        Else
                            strSubject = "RE: " & strSubject
                        End If
                        ' Builds the quoted history below a blank area and a horizontal rule. It
                        ' shows From/Sent/To when the source had recipients; otherwise it shows
                        ' Requestor (if any) and Date. Cc and Subject follow. Header values are
                        ' HTML-encoded, while the original Message is appended as stored.
                        strUpdateBody = "<p><font face=""Verdana"" size=""2""><br /><br /><hr />"
                        If (oReqActionDetails.MailTo.Trim() <> "") Then
                            strUpdateBody = strUpdateBody & "<b>From:</b> " & HttpUtility.HtmlEncode(oReqActionDetails.MailFrom) & "<br /><b>Sent:</b> " & oReqActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") & "<br /><b>To:</b> " & HttpUtility.HtmlEncode(oReqActionDetails.MailTo) & "<br />"
                        Else
                            If (oReqActionDetails.MailFrom.Trim() <> "") Then
                                strUpdateBody = strUpdateBody & "<b>Requestor:</b> " & HttpUtility.HtmlEncode(oReqActionDetails.MailFrom) & "<br />"
                            End If
                            strUpdateBody = strUpdateBody & "<b>Date:</b> " & oReqActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") & "<br />"
                        End If
                        If (oReqActionDetails.MailCc.Trim() <> "") Then
                            strUpdateBody = strUpdateBody & "<b>Cc:</b> " & HttpUtility.HtmlEncode(oReqActionDetails.MailCc) & "<br />"
                        End If
                        strUpdateBody = strUpdateBody & "<b>Subject:</b> " & HttpUtility.HtmlEncode(oReqActionDetails.Subject) & "<br /><br /></font></p>" & oReqActionDetails.Message

                    End If
                End If
                oReqActionDetails = Nothing
            End If
            If (blnIsReq = False) Then
                If IsNumeric(Request.QueryString("reqmode")) = True Then
                    intReqMode = CType(Request.QueryString("reqmode"), Integer)
                    ' Without a specific action, modes 8, 9, 13, 14 and 15 quote the problem's
                    ' last correspondence. Modes 9 and 14 pass 1 as the second argument of
                    ' Get_LastCorrespondence, and the other modes pass 0.
                    If (intReqMode = 8 Or intReqMode = 9 Or intReqMode = 13 Or intReqMode = 14 Or intReqMode = 15) Then
                        Select Case intReqMode
                            Case 8
                                z2 = 0 'telephone call
                            Case 9
                                z2 = 1 'meeting
                            Case 13 'reply all
                                z2 = 0
                            Case 14 'reply all
                                z2 = 1
                            Case 15 'forward
                                z2 = 0
                            Case Else
                                z2 = 0
                        End Select
                        Dim oReqActionDetails As New ProblemActionDetails()
                        oReqActionDetails.ConnectionString = strConnect
                        oReqActionDetails.Region = oGlobalSettings.Region
                        If (oReqActionDetails.Get_LastCorrespondence(intProblemID, z2) = True) Then
                            ' check type
                            If (oReqActionDetails.ActionID = 133) Then
                                ' get text from problem itself
                                intDefaultUpdateType = 2
                                If (oReqActionDetails.Message = "") Then
                                    oReqActionDetails.Message = oProblemDetails.Description
                                End If
                                If (oReqActionDetails.Subject = "") Then
                                    oReqActionDetails.Subject = oProblemDetails.Problem
                                End If
                                If (oReqActionDetails.MailFrom = "") Then
                                    oReqActionDetails.MailFrom = oProblemDetails.Email
                                End If

                            Else
                                intDefaultUpdateType = 4
                                txtTo.Text = oReqActionDetails.MailFrom
                            End If
                            If (intReqMode = 13 Or intReqMode = 14) Then
                                Dim mto As String = String.Empty
                                Dim mcc As String = String.Empty

                                mto = oReqActionDetails.MailTo
                                mcc = oReqActionDetails.MailCc

                                intDefaultUpdateType = 4
                                txtTo.Text = oReqActionDetails.MailFrom
                                Dim osys As New SystemTools()
                                osys.ConnectionString = strConnect
                                mto = osys.RemoveQueueAddressesFromRecipients(mto)
                                mcc = osys.RemoveQueueAddressesFromRecipients(mcc)
                                If (mto <> "") Then
                                    If (txtTo.Text <> "") Then
                                        txtTo.Text = txtTo.Text & "; " & mto
                                    Else
                                        txtTo.Text = mto
                                    End If
                                End If
                                txtCc.Text = mcc
                            End If
                            ' A forward copies the attachments of the correspondence that was
                            ' found, using its action count, under this page's GUID.
                            If (intReqMode = 15) Then
                                intDefaultUpdateType = 4
                                Dim osys As New SystemTools()
                                osys.ConnectionString = strConnect
                                osys.CopyFowardAttachments(intSiteID, intProblemID, 4, strUpdateGuid, oReqActionDetails.ActionCount)
                            End If
                            If oReqActionDetails.Subject = "" Then
                                strSubject = oProblemDetails.Problem
                            Else
                                strSubject = oReqActionDetails.Subject
                            End If
                            CheckSubject(strSubject, intProblemID, oReqActionDetails.LinkID)
                            strSubject = Replace(strSubject, "RE:", "", 1, -1, CompareMethod.Text)
                            strSubject = Replace(strSubject, "FW:", "", 1, -1, CompareMethod.Text)
                            If (IsNothing(strSubject) = False) Then
                                strSubject = strSubject.Trim()
                            End If
                            If (intReqMode = 15) Then
                                strSubject = "FW: " & strSubject
                            Else
                                strSubject = "RE: " & strSubject
                            End If
                            strUpdateBody = "<p><font face=""Verdana"" size=""2""><br /><br /><hr />"
                            If (oReqActionDetails.MailTo.Trim() <> "") Then
                                strUpdateBody = strUpdateBody & "<b>From:</b> " & HttpUtility.HtmlEncode(oReqActionDetails.MailFrom) & "<br /><b>Sent:</b> " & oReqActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") & "<br /><b>To:</b> " & HttpUtility.HtmlEncode(oReqActionDetails.MailTo) & "<br />"
                            Else
                                ' Unlike the specific-action path, this header always includes a
                                ' Requestor line, even when the sender is empty.
                                strUpdateBody = strUpdateBody & "<b>Requestor:</b> " & HttpUtility.HtmlEncode(oReqActionDetails.MailFrom) & "<br /><b>Date:</b> " & oReqActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") & "<br />"
                            End If
                            If (oReqActionDetails.MailCc.Trim() <> "") Then
                                strUpdateBody = strUpdateBody & "<b>Cc:</b> " & HttpUtility.HtmlEncode(oReqActionDetails.MailCc) & "<br />"
                            End If
                            strUpdateBody = strUpdateBody & "<b>Subject:</b> " & HttpUtility.HtmlEncode(oReqActionDetails.Subject) & "<br /><br /></font></p>" & oReqActionDetails.Message
                        End If
                        oReqActionDetails = Nothing
                    End If
                Else
                    ' Without a reply mode and with default type 2, the body greets the problem's
                    ' first name and includes a [SIGNATURE] marker, followed by the last
                    ' correspondence's message. Update_Click later swaps the marker for the chosen
                    ' signature. The lookup's return value is not checked here.
                    If (intDefaultUpdateType = 2) Then
                        Dim oReqActionDetails As New ProblemActionDetails()
                        oReqActionDetails.ConnectionString = strConnect
                        oReqActionDetails.Region = oGlobalSettings.Region
                        oReqActionDetails.Get_LastCorrespondence(intProblemID, 1)

                        strUpdateBody = "<p><font face=""Verdana"" size=""2"">Dear " & oProblemDetails.FirstName & ",<br /><br /><br /><br />[SIGNATURE]<br /><br /></font></p>" & oReqActionDetails.Message
                        oReqActionDetails = Nothing
                    Else
                        strUpdateBody = ""
                    End If
                End If
            End If
            hdnContactModule.Value = intContactModule.ToString()
            ' The setting both sets the client flag text and pre-checks the close confirmation
            ' box, which Update_Click reads when closing.
            If blnNotifyOnClose = True Then
                ltNotifyOnClose.Text = "true"
                cboxCloseConfirmation.Checked = True

            Else
                ltNotifyOnClose.Text = "false"
                cboxCloseConfirmation.Checked = False
            End If
            txtResCloseEmail.Value = intEmailResolveAndClose.ToString()

            ' Now is formatted to a fixed pattern, parsed back with CDate, and passed through
            ' DisplayFormat to show the current time in the site's display format. Update_Click
            ' reverses this with CorrectFormat.
            txtPerformedOn.Text = oDateFormat.DisplayFormat(CDate(Format(Now, "yyyy/MM/dd h:mm:ss tt")), True)

            ' Hours run 0 to 12, and minutes and seconds 0 to 59. Each item shows two digits but
            ' carries the plain number as its value, for example text "05" with value "5".
            ' Update_Click turns the three picks into seconds.
            For i = 0 To 12
                strValue = i.ToString("00")
                lstHours.Items.Add(New System.Web.UI.WebControls.ListItem(strValue, i.ToString()))
            Next
            lstHours.DataBind()

            For i = 0 To 59
                strValue = i.ToString("00")
                lstMins.Items.Add(New ListItem(strValue, i.ToString()))
            Next
            lstMins.DataBind()

            For i = 0 To 59
                strValue = i.ToString("00")
                lstSec.Items.Add(New ListItem(strValue, i.ToString()))
            Next
            lstSec.DataBind()

            ' Called after every reply-mode branch has had its chance to change the default update
            ' type.
            Set_UpdateTypes(intDefaultUpdateType)

            ' These hidden fields carry the problem ID and GUID into the postback. In batch mode
            ' this is the first problem, and the postback overwrites it for each ID.
            hdnProblemID.Value = intProblemID.ToString()
            updateguid.Value = strUpdateGuid

            Title = strWindowTitle
            rbSig1.Text = "Apply " & CType(oGlobalSettings.SysLabels("SysLabel8"), String) & " Signature"
            cboxAddToSolution.Attributes.Add("onclick", "cmdCheckCommentToSolution(this);")
            cboxAddToSolution.Text = "Add comments to " & CType(oGlobalSettings.SysLabels("SysLabel7"), String)
            cboxSetAsSolution.Attributes.Add("onclick", "cmdCheckCommentToSolution(this);")
            cboxSetAsSolution.Text = "Override " & CType(oGlobalSettings.SysLabels("SysLabel7"), String) & " with comments"

            HDUserID.Text = CType(Session("HD_User"), UserDetails).UserID.ToString()
            HDUserID.DataBind()

            ' Signature radios: 0 selects the first button, 1 the second, and 2 the third.
            ' Anything else falls back to the first.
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

            ' The status and closure-type lists are filled after this page-wide DataBind. Each
            ' helper binds its own list and then adjusts its items and selection.
            Page.DataBind()

            ' Receives 3 when reply mode 16 forced the status; otherwise it receives the problem's
            ' stored status.
            Set_ProblemStatus(intProblemStatusID)
            Set_ClosureType(intProblemClosureTypeID)
            ' The resolved-by list is disabled for editing after being filled.
            lstResolvedBy.Enabled = False

            ' for auto lookup
            txtTo.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtTo');")
            txtCc.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtCc');")
            txtBcc.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtBcc');")

            ' Trims whitespace and one trailing ";" from each address box. For example, "a@x; "
            ' becomes "a@x".
            If txtTo.Text.Length > 0 Then
                txtTo.Text = txtTo.Text.Trim()
                If (txtTo.Text.LastIndexOf(";") = (txtTo.Text.Length - 1)) Then
                    txtTo.Text = Mid(txtTo.Text, 1, (txtTo.Text.Length - 1))
                End If
            End If
            If txtCc.Text.Length > 0 Then
                txtCc.Text = txtCc.Text.Trim()
                If (txtCc.Text.LastIndexOf(";") = (txtCc.Text.Length - 1)) Then
                    txtCc.Text = Mid(txtCc.Text, 1, (txtCc.Text.Length - 1))
                End If
            End If

            If txtBcc.Text.Length > 0 Then
                txtBcc.Text = txtBcc.Text.Trim()
                If (txtBcc.Text.LastIndexOf(";") = (txtBcc.Text.Length - 1)) Then
                    txtBcc.Text = Mid(txtBcc.Text, 1, (txtBcc.Text.Length - 1))
                End If
            End If

            ' The prepared HTML body is handed to the editor through a hidden field. Update_Click
            ' reads it back from the same field.
            txtHTMLDocument.Value = strUpdateBody
            txtHTMLDocument.DataBind()
            Exit Sub
        End If
        If Not IsNothing(Session("HD_GEOLOCATION")) Then
            strGeoLocation = CType(Session("HD_GEOLOCATION"), String)
        End If
        ' Batch postback: each ID is written to hdnProblemID, which Update_Click reads, and one
        ' counter is passed ByRef. The first call commits the staged attachments to its own audit
        ' entry and returns that entry's count. Each later problem first receives copies of those
        ' attachments under the same GUID, then commits them to its own entry.
        If hdnBulkProblemIDs.Value <> "" Then
            ' begin bulk update 
            Dim intCount As Integer = 0
            Dim arrBulkProblems As String() = Split(hdnBulkProblemIDs.Value, ",")
            Dim arrSize As Integer = UBound(arrBulkProblems)
            For i = 0 To arrSize
                hdnProblemID.Value = arrBulkProblems(i)
                If intCount > 0 Then
                    ' copy attachments
                    Dim oSys As New SystemTools()
                    oSys.ConnectionString = strConnect
                    oSys.CopyFowardAttachments(intSiteID, CType(hdnProblemID.Value, Integer), 4, updateguid.Value, intCount)
                End If
                Update_Click(intCount)
            Next
            ' Clearing the list means a further postback is treated as a single update of the last
            ' ID left in hdnProblemID.
            hdnBulkProblemIDs.Value = ""
            Exit Sub
        Else
            ' effectively sets intActionCount by ref
            Update_Click(0)
        End If

    End Sub

    ''' <summary>
    ''' Fills the status list from the database, excluding status 9, in ascending ID order. For a
    ''' known current status it removes status 1 and selects the current status, or selects status 2
    ''' when the current one was 1. It hides status 8 unless that is the current status. A value of
    ''' 0 leaves every status and no selection.
    ''' </summary>
    Public Function Set_ProblemStatus(ByVal intListValue As Integer) As Boolean
        Dim z As Integer = 0
        Dim z1 As Integer = 0
        Dim z2 As Integer = 0
        Dim db As Database = New SqlDatabase(strConnect)
        Dim oDataset As New DataSet()
        strSQL = "SELECT ProblemStatusID, ProblemStatusTitle FROM tbl_ProblemStatus WHERE ProblemStatusID NOT IN (9) ORDER BY ProblemStatusID"
        oDataset = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstStatus.DataSource = oDataset.Tables(0).DefaultView
        lstStatus.DataValueField = "ProblemStatusID"
        lstStatus.DataTextField = "ProblemStatusTitle"
        lstStatus.DataBind()
        If (intListValue <> 0) Then
            z = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString()))
            If (z <> -1) Then
                ' Ordering by ID puts status 1 first when present, so removing it shifts every
                ' other item left by one. For example, status 4 found at index 3 ends up at index
                ' 2, which is why z - 1 is selected.
                z1 = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue("1"))
                If (z1 <> -1) Then
                    lstStatus.Items.RemoveAt(z1)
                End If
                If (z = z1) Then
                    ' if open selected then allow alternative "in progress"
                    z = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue("2"))
                    If (z <> -1) Then
                        lstStatus.SelectedIndex = z
                    End If
                Else
                    lstStatus.SelectedIndex = (z - 1)
                End If

            End If
            ' This removal of status 8 sits inside the non-zero branch, so it only runs when a
            ' current status was given.
            If (intListValue <> 8) Then
                z2 = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue("8"))
                If (z2 <> -1) Then
                    lstStatus.Items.RemoveAt(z2)
                End If
            End If

        End If
        oDataset.Dispose()
        oDataset = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Adds the update types in a fixed display order with their numeric codes, adding fax only
    ''' when enabled. It then selects the requested code if that code is in the list. The codes
    ''' match the cases Update_Click maps to audit actions.
    ''' </summary>
    Public Function Set_UpdateTypes(ByVal intListValue As Integer) As Boolean
        Dim z As Integer = 0
        lstUpdateType.Items.Add(New ListItem("Comments", "1"))
        lstUpdateType.Items.Add(New ListItem("Confidential Comments", "7"))
        lstUpdateType.Items.Add(New ListItem("Meeting", "9"))
        lstUpdateType.Items.Add(New ListItem("Response to Requestors", "2"))
        lstUpdateType.Items.Add(New ListItem("Resolve and Close", "3"))
        lstUpdateType.Items.Add(New ListItem("Send Email", "4"))
        If (blnEnableFax = True) Then
            lstUpdateType.Items.Add(New ListItem("Send Fax", "5"))
        End If
        lstUpdateType.Items.Add(New ListItem("Telephone Call", "8"))
        lstUpdateType.DataBind()
        If (intListValue <> 0) Then
            z = lstUpdateType.Items.IndexOf(lstUpdateType.Items.FindByValue(intListValue.ToString()))
            If z <> -1 Then
                lstUpdateType.SelectedIndex = z
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Lists the users of one queue, sorted by first and last name, after a "{ Select Below }" item
    ''' with value 0. Null names become empty strings, so a user with no first name shows " Smith".
    ''' A non-numeric user ID becomes 0. The given user is pre-selected when present.
    ''' </summary>
    Public Function Set_QueueUsers(ByVal intQueueID As Integer, ByVal intListValue As Integer) As Boolean
        Dim z As Integer = 0
        Dim intUserID As Integer = 0
        Dim strFirstName As String = String.Empty
        Dim strLastName As String = String.Empty
        Dim strFullName As String = String.Empty
        Dim db As Database = New SqlDatabase(strConnect)
        strSQL = "" _
        & "Select tbl_QueueUsers.UserID, " _
        & "tbl_Users.Username, " _
        & "tbl_Users.FirstName, " _
        & "tbl_Users.LastName " _
        & "From tbl_QueueUsers " _
        & "Inner Join tbl_Users On tbl_QueueUsers.UserID = tbl_Users.UserID " _
        & "Where QueueID = " & intQueueID.ToString() & " " _
        & "Order By tbl_Users.FirstName, tbl_Users.LastName"
        Dim dr As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        lstResolvedBy.Items.Add(New ListItem("{ Select Below }", "0"))
        While dr.Read()
            If IsNumeric(dr("UserID")) Then
                intUserID = CType(dr("UserID"), Integer)
            Else
                intUserID = 0
            End If
            strFullName = ""
            If (Not IsDBNull(dr("FirstName"))) Then
                strFirstName = CType(dr("FirstName"), String)
            Else
                strFirstName = ""
            End If
            If (Not IsDBNull(dr("LastName"))) Then
                strLastName = CType(dr("LastName"), String)
            Else
                strLastName = ""
            End If
            strFullName = strFirstName & " " & strLastName
            lstResolvedBy.Items.Add(New ListItem(strFullName, intUserID.ToString()))
        End While
        dr.Close()
        dr = Nothing
        lstResolvedBy.DataBind()
        If (intListValue <> 0) Then
            z = lstResolvedBy.Items.IndexOf(lstResolvedBy.Items.FindByValue(intListValue.ToString()))
            If (z <> -1) Then
                lstResolvedBy.SelectedIndex = z
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Binds all closure types alphabetically, then inserts the "{ Select Below }" item with value
    ''' 0 at the top after binding. The given ID is selected when found; otherwise the placeholder
    ''' stays first.
    ''' </summary>
    Public Function Set_ClosureType(ByVal intListValue As Integer) As Boolean
        Dim z As Integer = 0
        Dim db As Database = New SqlDatabase(strConnect)
        Dim oDataset As New DataSet()
        strSQL = "" _
        & "Select tbl_ClosureType.ClosureTypeID, " _
        & "tbl_ClosureType.ClosureType " _
        & "From tbl_ClosureType " _
        & "Order By ClosureType"
        oDataset = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstClosureType.DataSource = oDataset.Tables(0).DefaultView
        lstClosureType.DataValueField = "ClosureTypeID"
        lstClosureType.DataTextField = "ClosureType"
        lstClosureType.DataBind()
        lstClosureType.Items.Insert(0, New ListItem("{ Select Below }", "0"))
        If (intListValue <> 0) Then
            z = lstClosureType.Items.IndexOf(lstClosureType.Items.FindByValue(intListValue.ToString()))
            If (z <> -1) Then
                lstClosureType.SelectedIndex = z
            End If
        End If
        oDataset.Dispose()
        oDataset = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Reads the stored status ID and title of one problem into the caller's variables. When no row
    ''' matches, the ByRef values are left as they were rather than reset, unlike
    ''' Get_ProblemClosureType.
    ''' </summary>
    Public Sub Get_ProblemStatus(ByVal intProblemID As Integer, ByRef intProblemStatusID As Integer, ByRef strProblemStatusTitle As String)
        Dim db As Database = New SqlDatabase(strConnect)
        strSQL = "SELECT tbl_Problems.ProblemID, tbl_Problems.ProblemStatusID, tbl_ProblemStatus.ProblemStatusTitle FROM tbl_Problems Inner Join tbl_ProblemStatus On tbl_Problems.ProblemStatusID = tbl_ProblemStatus.ProblemStatusID WHERE ProblemID = " & intProblemID.ToString()
        Dim y As Integer
        Dim dr As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        y = 0
        If dr.Read() Then
            y = y + 1
            intProblemStatusID = CType(dr("ProblemStatusID"), Integer)
            strProblemStatusTitle = CType(dr("ProblemStatusTitle"), String)
        End If
        dr.Close()
        dr = Nothing
    End Sub

    ''' <summary>
    ''' Resets both outputs to 0 and "" before querying. Because of the inner join, a problem whose
    ''' closure type has no matching row also returns 0 and "", which Update_Click shows as "Not
    ''' Assigned".
    ''' </summary>
    Public Sub Get_ProblemClosureType(ByVal intProblemID As Integer, ByRef intProblemClosureTypeID As Integer, ByRef strProblemClosureType As String)
        Dim y As Integer = 0
        intProblemClosureTypeID = 0
        strProblemClosureType = ""

        Dim db As Database = New SqlDatabase(strConnect)
        strSQL = "SELECT tbl_Problems.ProblemID, tbl_Problems.ClosureTypeID, tbl_ClosureType.ClosureType FROM tbl_Problems Inner Join tbl_ClosureType On tbl_Problems.ClosureTypeID = tbl_ClosureType.ClosureTypeID WHERE ProblemID = " & intProblemID.ToString()
        Dim dr As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        y = 0
        If dr.Read() Then
            y = y + 1
            intProblemClosureTypeID = CType(dr("ClosureTypeID"), Integer)
            strProblemClosureType = CType(dr("ClosureType"), String)
        End If
        dr.Close()
        dr = Nothing
    End Sub

    ''' <summary>
    ''' Replaces the stored solution through a command parameter, with Nothing sent as an empty
    ''' string, and sets SysReplication from the site ID. Returns True when at least one row was
    ''' updated.
    ''' </summary>
    Public Function Update_ProblemSolution(ByVal intProblemID As Integer, ByVal intSiteID As Integer, ByVal strProblemSolution As String) As Boolean
        Dim i As Boolean
        Dim strSQL As String
        Dim intSysRepValue As Integer
        Dim db As Database = New SqlDatabase(strConnect)
        ' SysReplication is 2 raised to the site ID. For example, site 3 gives 8, a single set
        ' bit; the other update helpers use the same formula.
        intSysRepValue = CType(Math.Pow(2, intSiteID), Integer)
        strSQL = "UPDATE tbl_Problems Set SysReplication = " & intSysRepValue.ToString() & ", Solution = @Solution WHERE ProblemID = " & intProblemID.ToString()
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@Solution", DbType.String, If(strProblemSolution, String.Empty))
        Dim z As Integer = db.ExecuteNonQuery(cmd)
        db = Nothing
        If z > 0 Then
            i = True
        Else
            i = False
        End If
        Return i
    End Function

    ''' <summary>
    ''' Writes the closure type and replication value for one problem. Returns True when at least
    ''' one row changed.
    ''' </summary>
    Public Function Update_ClosureType(ByVal intProblemID As Integer, ByVal intSiteID As Integer, ByVal intClosureTypeID As Integer) As Boolean
        Dim i As Boolean
        Dim strSQL As String = String.Empty
        Dim intSysRepValue As Integer = 0
        intSysRepValue = CType(Math.Pow(2, intSiteID), Integer)
        Dim db As Database = New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_Problems Set SysReplication = " & intSysRepValue.ToString() & ", ClosureTypeID = " & intClosureTypeID.ToString() & " WHERE ProblemID = " & intProblemID.ToString()
        Dim z As Integer = db.ExecuteNonQuery(CommandType.Text, strSQL)
        db = Nothing
        If z > 0 Then
            i = True
        Else
            i = False
        End If
        Return i
    End Function

    ''' <summary>
    ''' Writes the resolver user ID and replication value. Returns True when at least one row
    ''' changed.
    ''' </summary>
    Public Function Update_ResolvedBy(ByVal intProblemID As Integer, ByVal intSiteID As Integer, ByVal intResolvedByID As Integer) As Boolean
        Dim i As Boolean
        Dim strSQL As String = String.Empty
        Dim intSysRepValue As Integer = 0
        intSysRepValue = CType(Math.Pow(2, intSiteID), Integer)
        Dim db As Database = New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_Problems Set SysReplication = " & intSysRepValue.ToString() & ", ResUserID = " & intResolvedByID.ToString() & " WHERE ProblemID = " & intProblemID.ToString()
        Dim z As Integer = db.ExecuteNonQuery(CommandType.Text, strSQL)
        db = Nothing
        If z > 0 Then
            i = True
        Else
            i = False
        End If
        Return i
    End Function

    ''' <summary>
    ''' Writes the new status. If the posted status list value is 3, it also stores PerformedOn, the
    ''' current time as Closed, and the resolver, all in "yyyy/MM/dd HH:mm:ss" form. Always returns
    ''' True, whatever number of rows changed.
    ''' </summary>
    Public Function Update_ProblemStatus(ByVal intProblemID As Integer, ByVal intSiteID As Integer, ByVal intProblemStatusID As Integer, ByVal intResolvedByID As Integer, ByVal strPerformedOn As String) As Boolean
        Dim strSQL As String = String.Empty
        Dim intSysRepValue As Integer = 0
        intSysRepValue = CType(Math.Pow(2, intSiteID), Integer)
        Dim db As Database = New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_Problems Set SysReplication = " & intSysRepValue.ToString() & ", ProblemStatusID = " & intProblemStatusID.ToString()
        If (IsNumeric(lstStatus.Value) = True) Then
            If (CType(lstStatus.Value, Integer) = 3) Then
                ' if closed
                strSQL = strSQL & ", PerformedOn = '" & strPerformedOn & "', Closed = '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', ResUserID = " & intResolvedByID
            End If
        End If
        strSQL = strSQL & " WHERE ProblemID = " & intProblemID.ToString()

        db.ExecuteNonQuery(CommandType.Text, strSQL)
        db = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Returns the problem's queue ID, or 0 when the problem is missing or its queue is null.
    ''' </summary>
    Public Function Get_QueueID(ByVal intProblemID As Integer) As Integer
        Dim db As Database = New SqlDatabase(strConnect)
        Dim i As Integer
        Dim strSQL As String = "SELECT QueueID FROM tbl_Problems WHERE ProblemID = " & intProblemID.ToString()
        i = 0
        Dim dr As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        If dr.Read() Then
            If Not (IsDBNull(dr("QueueID"))) Then
                i = CType(dr("QueueID"), Integer)
            End If
        End If
        dr.Close()
        dr = Nothing
        Return i
    End Function

    ''' <summary>
    ''' Saves one update for the problem in hdnProblemID. It writes the main audit entry, commits
    ''' attachments, and records status, solution and closure changes as separate audit entries,
    ''' then handles billing and unlocking. intAttActionCount is 0 for the first problem and is set
    ''' to that problem's action count. Later batch problems receive that count back and commit
    ''' their copied attachments under their own problem ID.
    ''' </summary>
    Public Sub Update_Click(Optional ByRef intAttActionCount As Integer = 0)
        Dim intProblemID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intActionID As Integer = 0
        Dim intUserID As Integer = 0
        Dim strSysLabel As String = String.Empty
        Dim intListValue As Integer = 0
        Dim strMailTo As String = String.Empty
        Dim strMailCc As String = String.Empty
        Dim strMailBcc As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim intListStatusID As Integer = 0
        Dim strListText As String = String.Empty
        Dim intClosureTypeID As Integer = 0
        Dim strClosureTypeText As String = String.Empty
        Dim intResolvedByID As Integer = 0
        Dim intTimeSpent As Integer = 0
        Dim strHH As String = String.Empty
        Dim strMM As String = String.Empty
        Dim strSS As String = String.Empty
        Dim strUpdateBody As String = String.Empty
        Dim strPerformedOn As String = String.Empty
        Dim blnEmailClient2 As Boolean = False
        Dim strUpdateGuid As String = String.Empty

        Dim strOldSolution As String = String.Empty
        Dim strNewPerformedOn As String = String.Empty
        Dim strNewSolution As String = String.Empty
        Dim strComments As String = String.Empty


        Dim oActionDetails As New ProblemActionDetails()
        oActionDetails.ConnectionString = strConnect
        Dim intActionCount As Integer = 0

        Dim intForcePlainText As Integer = 0

        ' A Boolean True converts to -1, so negation yields 1. Any result other than 1 resets the
        ' flag to 0.
        intForcePlainText = -CType(oGlobalSettings.UpdateBodyCRTOBR, Integer)

        If intForcePlainText <> 1 Then
            intForcePlainText = 0
        End If
        ' Access is checked again on postback, because the ID comes from a hidden field.
        intProblemID = CType(hdnProblemID.Value, Integer)
        If (oSecurityCheck.CheckProblem(intProblemID, CType(Session("HD_USER"), UserDetails).UserID) = 0) Then
            Server.Transfer("denied.aspx")
        End If
        strUpdateGuid = updateguid.Value
        intListValue = CType(lstUpdateType.Value, Integer)
        ' Only email (4) and fax (5) updates store the To addresses. Cc and Bcc are taken for
        ' every type.
        If intListValue = 4 Or intListValue = 5 Then
            strMailTo = txtTo.Text
        Else
            strMailTo = ""
        End If
        strMailCc = txtCc.Text
        strMailBcc = txtBcc.Text
        ' The problem tag is appended to the subject. For example, "RE: Printer jam" with prefix
        ' "[#", ID 42 and suffix "]" becomes "RE: Printer jam [#42]".
        strSubject = txtSubject.Text & " " & oGlobalSettings.ProblemTagPrefix & intProblemID.ToString() & oGlobalSettings.ProblemTagSuffix

        intListStatusID = CType(lstStatus.Value, Integer)
        ' The selected item's text is kept for the status-change audit label and the parent
        ' notice.
        strListText = lstStatus.Items(lstStatus.SelectedIndex).Text

        intResolvedByID = CType(lstResolvedBy.SelectedItem.Value, Integer)

        intClosureTypeID = CType(lstClosureType.Value, Integer)
        strClosureTypeText = lstClosureType.Items(lstClosureType.SelectedIndex).Text

        ' The shown date is converted back with CorrectFormat. An unparseable entry silently
        ' becomes the current time.
        strPerformedOn = oDateFormat.CorrectFormat(Trim(txtPerformedOn.Text), True)
        If IsDate(strPerformedOn) Then
            strPerformedOn = Format(CType(strPerformedOn, Date), "yyyy/MM/dd HH:mm:ss")
        Else
            strPerformedOn = Format(Now, "yyyy/MM/dd HH:mm:ss")
        End If
        strNewPerformedOn = strPerformedOn
        strHH = lstHours.SelectedItem.Value
        strMM = lstMins.SelectedItem.Value
        strSS = lstSec.SelectedItem.Value
        ' Time spent in seconds. For example, 1 h, 30 min and 15 s give 3600 + 1800 + 15 = 5415.
        intTimeSpent = ((3600 * CInt(Int(strHH))) + (60 * CInt(Int(strMM))) + CInt(Int(strSS)))

        strUpdateBody = txtHTMLDocument.Value
        ' The comments copy is taken before line-break conversion and signatures, so the solution
        ' text and the resolve-and-close macro receive the editor's text without a signature.
        strComments = strUpdateBody
        ' Only carriage returns are replaced, so a CR LF pair becomes "<br>" followed by the LF.
        If (intForcePlainText = 1) Then
            strUpdateBody = Replace(strUpdateBody, vbCr, "<br>")
        End If

        ' The problem and its queue are reloaded here because the queue signature, the closed
        ' message and the stored solution come from these objects.
        oProblemDetails.ProblemID = intProblemID
        oProblemDetails.GetProblemDetails()

        intQueueID = oProblemDetails.QueueID
        oQueueDetails.QueueID = intQueueID
        oQueueDetails.GetQueueDetails()

        ' Maps the update type to an audit action and label, and decides whether it counts as an
        ' outgoing message for signature handling. Resolve and Close counts only when
        ' intEmailResolveAndClose is 1. An unlisted value leaves action 0 and an empty label.
        Select Case intListValue
            Case 1
                intActionID = 127
                strSysLabel = "Comments added to " & CType(oGlobalSettings.SysLabels("SysLabel33"), String)
                blnEmailClient2 = False
            Case 2
                intActionID = 128
                strSysLabel = "Response sent to requestor(s)"
                blnEmailClient2 = True
            Case 3
                intActionID = 129
                strSysLabel = CType(oGlobalSettings.SysLabels("SysLabel33"), String) & " resolved and closed by " & lstResolvedBy.SelectedItem.Text
                If intEmailResolveAndClose = 1 Then
                    blnEmailClient2 = True
                Else
                    blnEmailClient2 = False
                End If
            Case 4
                intActionID = 139
                strSysLabel = "Email Sent"
                blnEmailClient2 = True
            Case 5
                intActionID = 146
                strSysLabel = "Fax Sent"
                blnEmailClient2 = False
            Case 7
                intActionID = 144
                strSysLabel = "Confidential Comments added to " & CType(oGlobalSettings.SysLabels("SysLabel33"), String)
                blnEmailClient2 = False
            Case 8
                intActionID = 145
                strSysLabel = "Telephone Call recorded against " & CType(oGlobalSettings.SysLabels("SysLabel33"), String)
                blnEmailClient2 = False
            Case 9
                intActionID = 149
                strSysLabel = "Meeting recorded against " & CType(oGlobalSettings.SysLabels("SysLabel33"), String)
                blnEmailClient2 = False
        End Select
        ' For message types, the first radio uses the queue signature and the second the user's
        ' signature. Each replaces every [SIGNATURE] marker case-insensitively, or is appended to
        ' the HTML when there is no marker. The third radio deletes the marker. Non-message types
        ' always delete it.
        If blnEmailClient2 = True Then
            If (rbSig1.Checked = True) Then
                'update document
                If (InStr(strUpdateBody, "[SIGNATURE]") <> 0) Then
                    strUpdateBody = Replace(strUpdateBody, "[SIGNATURE]", oQueueDetails.QueueSignature, 1, -1, CompareMethod.Text)
                Else
                    strUpdateBody = oMailUtil.AppendToHTML(strUpdateBody, oQueueDetails.QueueSignature)
                End If
            End If
            If (rbSig2.Checked = True) Then
                'update document
                If (InStr(strUpdateBody, "[SIGNATURE]") <> 0) Then
                    strUpdateBody = Replace(strUpdateBody, "[SIGNATURE]", oUserDetails.Signature, 1, -1, CompareMethod.Text)
                Else
                    strUpdateBody = oMailUtil.AppendToHTML(strUpdateBody, oUserDetails.Signature)
                End If
            End If
            If (rbSig3.Checked = True) Then
                If (InStr(strUpdateBody, "[SIGNATURE]") <> 0) Then
                    strUpdateBody = Replace(strUpdateBody, "[SIGNATURE]", "", 1, -1, CompareMethod.Text)
                End If
            End If
        Else
            If (InStr(strUpdateBody, "[SIGNATURE]") <> 0) Then
                strUpdateBody = Replace(strUpdateBody, "[SIGNATURE]", "", 1, -1, CompareMethod.Text)
            End If
        End If
        ' parse template
        If (oMailUtil.GetProblemDetails(intProblemID) = True) Then
            strSubject = oMailUtil.ParseProblemMailText(strSubject, intRegionID, True)
            strUpdateBody = oMailUtil.ParseProblemMailText(strUpdateBody, intRegionID, True)
            strComments = oMailUtil.ParseProblemMailText(strComments, intRegionID, True)
        End If
        ' The survey checksum is applied to the body only, never to the comments used for the
        ' solution.
        If (oGlobalSettings.VersaSurveys = True) Then
            strUpdateBody = oMailUtil.ApplySurveyCheckSum(strUpdateBody, oGlobalSettings.VersaSurveyURL, intProblemID)
        End If

        intUserID = CType(Session("HD_User"), UserDetails).UserID

        ' The main audit entry carries the recipients, subject, body, performed date, time spent
        ' and resolver. Its returned count identifies the entry for attachments, the review mark
        ' and billing.
        intActionCount = oActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, intActionID, intUserID, strSysLabel, "", strMailTo, strMailCc, strMailBcc, strSubject, strUpdateBody, strPerformedOn, intTimeSpent, intResolvedByID, 1, 1, strGeoLocation)

        ' Attachments are committed unless this is a Resolve and Close update and
        ' intEmailResolveAndClose equals 2. In that case the confirmation entry below receives
        ' them instead.
        If (intListValue = 3) Then
            If (intEmailResolveAndClose <> 2) Then
                If intAttActionCount = 0 Then
                    oActionDetails.CommitAttachments(strUpdateGuid, intActionCount, -1)
                    intAttActionCount = intActionCount
                Else
                    oActionDetails.CommitAttachments(strUpdateGuid, intActionCount, intProblemID)
                End If
            End If
        Else
            If intAttActionCount = 0 Then
                oActionDetails.CommitAttachments(strUpdateGuid, intActionCount, -1)
                intAttActionCount = intActionCount
            Else
                oActionDetails.CommitAttachments(strUpdateGuid, intActionCount, intProblemID)
            End If
        End If
        ' The review mark is attached to the new entry's count with fixed arguments.
        If (cboxForReview.Checked = True) Then
            ' mark for review
            Dim oSys As New SystemTools
            oSys.ConnectionString = strConnect
            oSys.MarkForReview(intActionCount, 5, 1, True)
        End If

        ' update status
        Get_ProblemStatus(intProblemID, intProblemStatusID, strProblemStatusTitle)
        If (intListStatusID <> intProblemStatusID) Then
            ' When moving away from status 5, the due date is pushed forward by the time since the
            ' last status-change entry. That move gets its own audit entry (103), written before
            ' the status entry.
            If intProblemStatusID = 5 Then
                Dim datCallDueDate As Date = ReCalcDueDateFromStalledDate(intProblemID, oProblemDetails.DueDate)
                ' A Date compared with Nothing means Date.MinValue, which
                ' ReCalcDueDateFromStalledDate returns when no status-change entry exists. In that
                ' case the due date is left unchanged.
                If (datCallDueDate = Nothing) = False Then
                    If (UpdateProblemDueDate(intProblemID, intSiteID, datCallDueDate) = True) Then
                        strSysLabel = "Due Date updated from " & oProblemDetails.DueDate.ToString() & " to " & datCallDueDate.ToString()
                        intActionID = 103
                        oActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, intActionID, intUserID, strSysLabel, "", "", "", "", oProblemDetails.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                End If
            End If
            ' The status-change entry written here with action 130 is the one
            ' ReCalcDueDateFromStalledDate looks up on a later change.
            Update_ProblemStatus(intProblemID, intSiteID, intListStatusID, intResolvedByID, strNewPerformedOn)
            strSysLabel = CType(oGlobalSettings.SysLabels("SysLabel33"), String) & " Status changed from " & strProblemStatusTitle & " to " & strListText
            intActionID = 130
            oActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, intActionID, intUserID, strSysLabel, "", "", "", "", oProblemDetails.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            ' A parent notice is written into the parent problem's audit log only when the old
            ' status was not 3, the problem has a parent, and the hidden setting is positive. The
            ' mail flag is 1 only when that setting equals 1.
            If (intProblemStatusID <> 3) Then
                ' if notify parent on lock changes then notify parent of change
                If (IsNumeric(hdnProblemPID.Value) = True And IsNumeric(hdnNotifyParentProblem.Value) = True) Then
                    If (CType(oProblemDetails.ProblemPID, Integer) > 0 And CType(hdnNotifyParentProblem.Value, Integer) > 0) Then
                        Dim intSendSysMail As Integer = 0
                        strSubject = "Child record has been set to " & strListText
                        strUpdateBody = "The " & CType(oGlobalSettings.SysLabels("SysLabel33"), String) & " " & intProblemID.ToString() & " has been set to " & strListText
                        strSysLabel = strUpdateBody
                        strUpdateBody = "<p><font face=""Verdana"" size=""2"">" & strUpdateBody & "</font></p>"
                        intActionID = 143
                        If (CType(hdnNotifyParentProblem.Value, Integer) = 1) Then
                            intSendSysMail = 1
                        Else
                            intSendSysMail = 0
                        End If
                        oActionDetails.Update_AuditLog(CType(oProblemDetails.ProblemPID, Integer), 0, intSiteID, intActionID, intUserID, strSysLabel, "", "", "", "", strSubject, strUpdateBody, "", 0, 0, 1, intSendSysMail, strGeoLocation)
                    End If
                End If
            End If
        End If
        'update solution
        If cboxAddToSolution.Checked = True Then
            strOldSolution = oProblemDetails.Solution
            strNewSolution = strOldSolution & vbCrLf & strComments
            If Update_ProblemSolution(intProblemID, intSiteID, strNewSolution) = True Then
                strSysLabel = CType(oGlobalSettings.SysLabels("SysLabel33"), String) & " " & CType(oGlobalSettings.SysLabels("SysLabel7"), String) & " changed from " & strOldSolution & " to " & strNewSolution
                intActionID = 97
                oActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, intActionID, intUserID, strSysLabel, "", "", "", "", oProblemDetails.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If
        End If
        If cboxSetAsSolution.Checked = True Then
            strOldSolution = oProblemDetails.Solution
            strNewSolution = strComments
            If Update_ProblemSolution(intProblemID, intSiteID, strNewSolution) = True Then
                strSysLabel = CType(oGlobalSettings.SysLabels("SysLabel33"), String) & " " & CType(oGlobalSettings.SysLabels("SysLabel7"), String) & " changed from " & strOldSolution & " to " & strNewSolution
                intActionID = 97
                oActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, intActionID, intUserID, strSysLabel, "", "", "", "", oProblemDetails.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If
        End If
        ' Closing work runs for a Resolve and Close update and for any update whose chosen status
        ' is 3.
        If (intListValue = 3) Or (intListStatusID = 3) Then
            'get closure confirm msg
            If (cboxCloseConfirmation.Checked = True) Then
                ' The queue's closed subject receives the problem tag. When the queue has no
                ' closed subject, the subject stays empty.
                If (oQueueDetails.ProblemClosedSubject <> "") Then
                    strSubject = oQueueDetails.ProblemClosedSubject & " " & oGlobalSettings.ProblemTagPrefix & intProblemID.ToString() & oGlobalSettings.ProblemTagSuffix
                Else
                    strSubject = ""
                End If
                strUpdateBody = oQueueDetails.ProblemClosedMessage
                ' parse template
                If (oMailUtil.GetProblemDetails(intProblemID) = True) Then
                    strSubject = oMailUtil.ParseProblemMailText(strSubject, intRegionID, True)
                    strUpdateBody = oMailUtil.ParseProblemMailText(strUpdateBody, intRegionID, True)
                End If
                If (oGlobalSettings.VersaSurveys = True) Then
                    strUpdateBody = oMailUtil.ApplySurveyCheckSum(strUpdateBody, oGlobalSettings.VersaSurveyURL, intProblemID)
                End If
                ' if resolve and close email confirmation and the [RESOLVE_AND_CLOSE_COMMENTS] macro is used, replace it with the comments
                If (intListValue = 3 AndAlso intEmailResolveAndClose = 2) Then
                    strUpdateBody = Replace(strUpdateBody, "[RESOLVE_AND_CLOSE_COMMENTS]", strComments, 1, -1, CompareMethod.Text)
                End If
                intActionID = 135
                strSysLabel = CType(oGlobalSettings.SysLabels("SysLabel33"), String) & " closed confirmation"
                Dim intConfirmActionCount As Integer = oActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, intActionID, intUserID, strSysLabel, "", "", "", "", strSubject, strUpdateBody, "", 0, 0, 1, 1, strGeoLocation)
                If (intListValue = 3 And intEmailResolveAndClose = 2) Then
                    oActionDetails.CommitAttachments(strUpdateGuid, intConfirmActionCount, -1)
                End If
            End If
            ' A closure-type change is audited before it is written, using "Not Assigned" when
            ' nothing was stored before. For example, moving from none to "Fixed" records "…
            ' changed from Not Assigned to Fixed".
            Get_ProblemClosureType(intProblemID, intProblemClosureTypeID, strProblemClosureType)
            If (intProblemClosureTypeID <> intClosureTypeID) Then
                If (strProblemClosureType = "") Then
                    strProblemClosureType = "Not Assigned"
                End If
                strSysLabel = CType(oGlobalSettings.SysLabels("SysLabel31"), String) & " changed from " & strProblemClosureType & " to " & strClosureTypeText
                intActionID = 148
                oActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, intActionID, intUserID, strSysLabel, "", "", "", "", oProblemDetails.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
                Update_ClosureType(intProblemID, intSiteID, intClosureTypeID)
            End If
            ' update resolved by
            Update_ResolvedBy(intProblemID, intSiteID, intResolvedByID)
        End If
        ' Billing is saved against the main audit entry's count.
        Select Case intBillingModule
            Case 1 'default sys billing module
                Update_BillingDetails1(intActionCount, oProblemDetails, intSiteID)
        End Select
        ' unlock
        If (Request.QueryString("nounlock") <> "1") Then
            Lock_Unlock_Problem(intProblemID, 0)
        End If
    End Sub

    ''' <summary>
    ''' Sets a new due date and LastUpdated, clears DueDateNotification, then clears all ten
    ''' escalation triggers for the problem. Database errors are swallowed, leaving the row count at
    ''' its last value.
    ''' </summary>
    Public Function UpdateProblemDueDate(ByVal intProblemID As Integer, ByVal intSiteID As Integer, ByVal datDueDate As DateTime) As Boolean
        Dim strSQL As String = String.Empty
        Dim z As Integer = 0
        Dim intSysRepValue As Integer = 0
        Dim blnProblemUpdated As Boolean = False
        intSysRepValue = CType(Math.Pow(2, intSiteID), Integer)
        Dim db As Database = New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_Problems SET DueDateNotification = 0, DueDate = '" & Format(datDueDate, "yyyy/MM/dd HH:mm:ss") & "', SysReplication = " & intSysRepValue.ToString() & ", LastUpdated = '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "' WHERE ProblemID = " & intProblemID.ToString()
        Try
            z = db.ExecuteNonQuery(CommandType.Text, strSQL)
        Catch ex As Exception
        End Try
        If z > 0 Then
            ' Escalation triggers are only reset after the problem row itself was updated. Their
            ' row count is added to z.
            strSQL = "UPDATE tbl_ProblemEscalations Set Trigger1 = 0, Trigger2 = 0, Trigger3 = 0, Trigger4 = 0, Trigger5 = 0, Trigger6 = 0, Trigger7 = 0, Trigger8 = 0, Trigger9 = 0, Trigger10 = 0, SysReplication = " & intSysRepValue.ToString() & " WHERE ProblemID = " & intProblemID.ToString()
            Try
                z = z + db.ExecuteNonQuery(CommandType.Text, strSQL)
            Catch ex As Exception
            End Try
        End If
        db = Nothing
        ' the due date is updated with the problem row (a problem may have no escalation row)
        If z > 0 Then
            blnProblemUpdated = True
        End If
        Return blnProblemUpdated
    End Function

    ''' <summary>
    ''' intStatus is written straight into ProblemLocked: Page_Load passes the user ID to lock the
    ''' row, and Update_Click passes 0 to release it. Always returns True.
    ''' </summary>
    Public Function Lock_Unlock_Problem(ByVal intProblemID As Integer, ByVal intStatus As Integer) As Boolean
        Dim db As Database = New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_Problems SET ProblemLocked = " & intStatus.ToString() & " WHERE ProblemID = " & intProblemID.ToString()
        db.ExecuteNonQuery(CommandType.Text, strSQL)
        Return True
    End Function

    ''' <summary>
    ''' Delegates to the billing module control, passing the audit entry count, the problem and the
    ''' global settings.
    ''' </summary>
    Public Function Update_BillingDetails1(ByVal intActionCount As Integer, ByVal objProblemDetails As ProblemDetails, ByVal intSiteID As Integer) As Boolean
        Return vBillingModule.Update_BillingDetails(intActionCount, objProblemDetails, oGlobalSettings, intSiteID)
    End Function


    ''' <summary>
    ''' Delegates to the billing module control to show billing fields for the loaded problem.
    ''' </summary>
    Public Function Display_BillingDetails1() As Boolean
        Return vBillingModule.Display_BillingDetails(oProblemDetails, oGlobalSettings)
    End Function
    ' check dependencies
    Public Function Check_Dependencies(ByVal intProblemID As Integer) As Boolean
        ' Returns True when the problem has child problems in the listed statuses. Failing that,
        ' it returns True when it has tasks of record type 4 in the listed action statuses. The
        ' task query only runs when no open child was found.
        Dim blnDependencies As Boolean = False
        Dim intRecordCount As Integer = 0
        Dim db As Database = New SqlDatabase(strConnect)
        strSQL = "SELECT COUNT(ProblemID) AS NumRec FROM tbl_Problems WHERE ProblemPID = " & intProblemID.ToString() & " AND ProblemStatusID IN (1, 2, 4, 5, 7)"
        Dim dr As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        If dr.Read() Then
            If (Not IsDBNull(dr("NumRec"))) Then
                intRecordCount = CType(dr("NumRec"), Integer)
            End If
        End If
        dr.Close()
        If intRecordCount > 0 Then
            blnDependencies = True
        Else
            ' get tasks assigned against call
            strSQL = "SELECT COUNT(TaskID) AS NumRec FROM tbl_Actions WHERE RecordID = " & intProblemID.ToString() & " AND RecordTypeID = 4 AND ActionStatusID IN (2, 3, 4, 5, 6)"
            dr = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
            If dr.Read() Then
                If (Not IsDBNull(dr("NumRec"))) Then
                    intRecordCount = CType(dr("NumRec"), Integer)
                End If
            End If
            dr.Close()
        End If
        dr = Nothing
        db = Nothing
        If intRecordCount > 0 Then
            blnDependencies = True
        End If
        Return blnDependencies
    End Function

    ''' <summary>
    ''' Shifts the due date forward by the seconds since the latest status-change entry (action
    ''' 130). For example, a change recorded two days ago with a due date of Monday 09:00 gives
    ''' Wednesday 09:00. Without such an entry it returns Nothing.
    ''' </summary>
    Public Function ReCalcDueDateFromStalledDate(ByVal intProblemID As Integer, ByVal datDueDate As Date) As Date
        Dim db As Database = New SqlDatabase(strConnect)
        strSQL = "SELECT TOP 1 ActionDate FROM tbl_ProblemAudit WHERE ProblemID = " & intProblemID.ToString() & " AND ActionID = 130 ORDER BY ActionDate DESC"
        Dim datNewDueDate As DateTime
        Dim datActionDate As DateTime
        Dim dr As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        datNewDueDate = Nothing
        If dr.Read() Then
            If (Not IsDBNull(dr("ActionDate"))) Then
                datActionDate = CDate(dr("ActionDate"))
                datNewDueDate = DateAdd(DateInterval.Second, DateDiff(DateInterval.Second, datActionDate, Now), datDueDate)
            End If
        End If
        dr.Close()
        dr = Nothing
        Return datNewDueDate
    End Function

    ''' <summary>
    ''' Clears the unread flag of one audit entry by its action count. Always returns True.
    ''' </summary>
    Public Function MarkedAsRead(ByVal intActionCount As Integer) As Boolean
        Dim strSQL As String = String.Empty
        strSQL = "UPDATE tbl_ProblemAudit SET IsUnRead = 0 WHERE ActionCount = " & intActionCount.ToString()
        If strSQL <> "" Then
            Dim db As Database = New SqlDatabase(strConnect)
            db.ExecuteNonQuery(CommandType.Text, strSQL)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Removes this problem's tag and the task tag from the subject, case-insensitively, via the
    ''' ByRef parameter. With the extended check, spaces inside each tag are dropped one at a time
    ''' from the left and then from the right, removing each variant. For example, "[Ref: 42 ]" also
    ''' removes "[Ref:42 ]", "[Ref:42]" and "[Ref: 42]".
    ''' </summary>
    Public Sub CheckSubject(ByRef Subject As String, ByVal ProblemID As Integer, ByVal TaskID As Integer)

        Dim strProblemTag As String = String.Empty
        Dim strTaskTag As String = String.Empty

        strProblemTag = oGlobalSettings.ProblemTagPrefix & ProblemID.ToString() & oGlobalSettings.ProblemTagSuffix
        Subject = Replace(Subject, strProblemTag, "", 1, -1, CompareMethod.Text)
        strTaskTag = oGlobalSettings.TaskTagPrefix & TaskID.ToString() & oGlobalSettings.TaskTagSuffix
        Subject = Replace(Subject, strTaskTag, "", 1, -1, CompareMethod.Text)

        If oGlobalSettings.ExtendedSubjectTagCheck = True Then
            Do While (InStr(strProblemTag, " ", CompareMethod.Text) <> 0)
                strProblemTag = Replace(strProblemTag, " ", "", 1, 1, CompareMethod.Text)
                Subject = Replace(Subject, strProblemTag, "", 1, -1, CompareMethod.Text)
            Loop

            strProblemTag = oGlobalSettings.ProblemTagPrefix & ProblemID.ToString() & oGlobalSettings.ProblemTagSuffix

            Do While (InStr(strProblemTag, " ", CompareMethod.Text) <> 0)
                ReverseString(strProblemTag)
                strProblemTag = Replace(strProblemTag, " ", "", 1, 1, CompareMethod.Text)
                ReverseString(strProblemTag)
                Subject = Replace(Subject, strProblemTag, "", 1, -1, CompareMethod.Text)
            Loop

            Do While (InStr(strTaskTag, " ", CompareMethod.Text) <> 0)
                strTaskTag = Replace(strTaskTag, " ", "", 1, 1, CompareMethod.Text)
                Subject = Replace(Subject, strTaskTag, "", 1, -1, CompareMethod.Text)
            Loop

            strTaskTag = oGlobalSettings.TaskTagPrefix & TaskID.ToString() & oGlobalSettings.TaskTagSuffix

            Do While (InStr(strTaskTag, " ", CompareMethod.Text) <> 0)
                ReverseString(strTaskTag)
                strTaskTag = Replace(strTaskTag, " ", "", 1, 1, CompareMethod.Text)
                ReverseString(strTaskTag)
                Subject = Replace(Subject, strTaskTag, "", 1, -1, CompareMethod.Text)
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Reverses the string in place and ignores Nothing. CheckSubject wraps a single-space Replace
    ''' between two reversals so that the last space is removed instead of the first.
    ''' </summary>
    Private Sub ReverseString(ByRef Source As String)

        If IsNothing(Source) = False Then
            Dim CharArray As Char() = Source.ToCharArray()
            Array.Reverse(CharArray)
            Source = New String(CharArray)
        End If
    End Sub


End Class
