' Shows and saves a form that adds an update to an existing call. On the first request, Page_Load
' checks that the user may see the call and sends read-only calls away. It then locks the call and
' pre-fills the recipients, subject and quoted body, either from a requested action or from the
' call's last correspondence. It also fills the status, closure type, resolver, update type and
' time-spent lists. On postback, Page_Load does only the settings and access setup, then calls
' Update_Click. Update_Click writes audit entries and commits attachments by the GUID kept in a
' hidden field. It applies status, due-date, closure type and resolver changes through the helper
' methods, unlocks the call and redirects to closelite.htm.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library
Partial Public Class updatelite
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared SQL text buffer. Set_CallStatus, Set_QueueUsers, Set_ClosureType, Get_CallStatus,
    ''' Get_CallClosureType, Lock_Unlock_Call, Check_Dependencies and ReCalcDueDateFromStalledDate
    ''' each overwrite it before running their query. The Update_ methods, Get_QueueID and
    ''' UpdateCallDueDate declare a local of the same name that hides it.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read when the page object is built. Every SqlDatabase in this page uses it, as do
    ''' DateFormatTools, ActionDetails and SystemTools. The helper objects get
    ''' oGlobalSettings.ConnectionString in Page_Load instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Passed to ParseMailText so dynamic fields in the subject and body are expanded for this
    ''' region.
    ''' </summary>
    Dim intRegionID As Int32 = 0
    ''' <summary>
    ''' Site number used as the exponent in every 2 ^ intSiteID SysReplication value, and passed to
    ''' Update_AuditLog and CopyFowardAttachments.
    ''' </summary>
    Dim intSiteID As Int32 = 0
    ''' <summary>
    ''' Chooses what pre-fills txtRequestors: 1 uses the call's Email, 2 its ReqEmail, 3 both joined
    ''' by "; ". Any other value leaves the box empty.
    ''' </summary>
    Dim intEmailRequestors As Integer = 0
    ''' <summary>
    ''' Current status of the call. On first load it is copied from oCallDetails. On postback this
    ''' is a new page object, so it starts at 0 until Get_CallStatus fills it from the database.
    ''' </summary>
    Dim intCallStatusID As Integer = 0
    Dim strCallStatusTitle As String = String.Empty
    ''' <summary>
    ''' Current closure type of the call. It is filled from oCallDetails on first load and by
    ''' Get_CallClosureType on postback, where it is compared with the posted choice.
    ''' </summary>
    Dim intCallClosureTypeID As Integer = 0
    Dim strCallClosureType As String = String.Empty

    'Create Class Objects
    Public oQueueDetails As New QueueDetails
    Public oUserDetails As New UserDetails
    ''' <summary>
    ''' Not created at declaration. Page_Load builds it before anything uses it, so Update_Click and
    ''' the form setup rely on Page_Load having run first.
    ''' </summary>
    Public oDateFormat As DateFormatTools
    Public oUtils1 As New utils1
    Public oMailUtil As New MailUtil
    Public oCallDetails As New CallDetails
    ''' <summary>
    ''' Set to 1 only when the EmailResolveAndClose setting is -1. Update_Click then treats "Resolve
    ''' and Close" as an update that notifies the requestor.
    ''' </summary>
    Dim intEmailResolveAndClose As Int32 = 0
    ''' <summary>
    ''' 0 means no dependency prompt, 1 asks for confirmation and 2 blocks closing. It is forced to
    ''' 0 on first load when Check_Dependencies finds nothing open.
    ''' </summary>
    Dim intForceCallDependencies As Int32 = 0
    ''' <summary>
    ''' 0/1 copy of the ForceCommentsOnClose setting, handed to the client in
    ''' hdnForceCommentsOnClose.
    ''' </summary>
    Dim intForceCommentsOnClose As Int32 = 0

    'Security Class Objects
    Private oSecurityCheck As New SecurityCheck
    Private oSecurityProfile As New SecurityProfile

    'GEO Location
    Dim strGeoLocation As String = String.Empty

    'Global Settings
    Public oGlobalSettings As New GlobalSettings


    ''' <summary>
    ''' Runs on every request. It loads settings, sets connection strings and runs the security
    ''' check. The first request builds the form and exits. A postback skips the form setup and
    ''' calls Update_Click, so saving happens on any postback of this page rather than in a button
    ''' event handler.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim g As Integer = 0
        Dim intUpdateType As Integer = 1
        Dim intDefaultSig As Integer = 0
        Dim strTimeValue As String = String.Empty
        Dim strProblem As String = String.Empty
        Dim strBody As String = String.Empty
        Dim intQueueID As Integer = 0
        Dim intCallID As Integer = 0
        Dim i As Integer = 0
        Dim intUpdateCon As Integer = 0
        Dim blnCallAuthorised As Boolean = False
        Dim blnNotifyOnClose As Boolean = False
        Dim strUpdateGUID As String = String.Empty

        'Get Region from Web.Config
        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        intEmailRequestors = oGlobalSettings.EmailRequestors

        'Set Date Format Object
        oDateFormat = New DateFormatTools(strConnect)

        'Setup Class Connection Strings
        oCallDetails.ConnectionString = oGlobalSettings.ConnectionString
        oQueueDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        oMailUtil.ConnectionString = oGlobalSettings.ConnectionString

        ' A failed check redirects to the denied page. The one-argument Response.Redirect ends the
        ' response, so nothing below runs.
        If oSecurityCheck.RunCheck() = False Then
            Response.Redirect("../../denied.aspx")
        End If

        intEmailResolveAndClose = 0
        ' Only the exact value -1 turns resolve-and-close emails on; any other value leaves 0.
        If oGlobalSettings.EmailResolveAndClose = -1 Then
            intEmailResolveAndClose = 1
        End If

        'Work out Default Update Type
        intUpdateType = oGlobalSettings.DefaultUpdateType
        ' Values outside 1 to 4 fall back to Comments. For example, a default of 7 becomes 1, even
        ' though the update type list also offers 7, 8 and 9.
        If intUpdateType < 1 Or intUpdateType > 4 Then intUpdateType = 1

        'Work out Default Signature
        intDefaultSig = oGlobalSettings.DefaultSignature

        'Work out Force Call Dependencies
        intForceCallDependencies = oGlobalSettings.ForceCallDependencies

        'Work out Force Comments On Close
        If oGlobalSettings.ForceCommentsOnClose = True Then
            intForceCommentsOnClose = 1
        Else
            intForceCommentsOnClose = 0
        End If

        'Work out if Update is associated with a Contact Module Contact
        intUpdateCon = oGlobalSettings.UpdateContactModule

        ' First request only: build and pre-fill the form, then leave the method at the Exit Sub
        ' below.
        If Not Page.IsPostBack Then
            If oGlobalSettings.NotifyOnClose = True Then
                blnNotifyOnClose = True
            Else
                blnNotifyOnClose = False
            End If

            ' A fresh GUID per form. It goes into the hidden updateguid field, and attachments
            ' copied here or added while the form is open are later committed under it by
            ' Update_Click.
            strUpdateGUID = oUtils1.GUIDGen()

            ' i is still 0 here, so this block always runs.
            If i = 0 Then
                blnCallAuthorised = False

                'Get Calls ID
                If IsNumeric(Request.QueryString("callid")) = True Then
                    intCallID = CInt(Request.QueryString("callid"))

                    ' Needs a UserDetails object in Session("HD_USER"). A result of 0 from
                    ' CheckCall means the user may not open this call.
                    If oSecurityCheck.CheckCall(intCallID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                        blnCallAuthorised = False
                    Else
                        'Get Call Details
                        oCallDetails.CallID = intCallID
                        ' The call counts as authorised only if its details also load; QueueID is
                        ' taken from them for the resolver list.
                        If oCallDetails.GetCallDetails() = True Then
                            blnCallAuthorised = True
                            intQueueID = oCallDetails.QueueID
                        End If
                    End If
                End If

                'Was Call Authorised
                If blnCallAuthorised = False Then
                    ' Server.Transfer ends this request, so no locking or form filling happens for
                    ' a call the user may not open.
                    Server.Transfer("../../denied.aspx")
                End If

                'Check Call Status & Any Restrictions
                Dim blnReadOnly As Boolean = False
                ' Status 9 is also the status Set_CallStatus leaves out of the list. A call in it,
                ' or a user whose profile lacks ManageCalls, is sent to the message page in mode 3
                ' instead of getting the form.
                If oCallDetails.CallStatusID = 9 Then
                    blnReadOnly = True
                End If
                ' If no profile is found for this user and queue, ManageCalls is not checked and
                ' only the status decides.
                If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, oCallDetails.QueueID) = True Then
                    If oSecurityProfile.ManageCalls = False Then
                        blnReadOnly = True
                    End If
                End If
                If blnReadOnly = True Then
                    Server.Transfer("../../SystemMsg.aspx?msgmode=3&callid=" & intCallID.ToString)
                End If

                'Lock the Call
                Lock_Unlock_Call(intCallID, CType(Session("HD_USER"), UserDetails).UserID)

                'Set Call Problem
                If oCallDetails.Problem <> "" Then strProblem = "RE: " & oCallDetails.Problem

                ' Kept in the page fields so Set_CallStatus and Set_ClosureType, called later, can
                ' pre-select the call's current values.
                intCallStatusID = oCallDetails.CallStatusID
                intCallClosureTypeID = oCallDetails.ClosureTypeID

                ' Lists the queue's users and pre-selects the call's current resolver.
                Set_QueueUsers(intQueueID, oCallDetails.ResUserID)

                ' For example, with mode 3, Email "a@x" and ReqEmail "b@y" give "a@x; b@y". With
                ' only ReqEmail set, the box holds "b@y" alone.
                Select Case intEmailRequestors
                    Case 1
                        If oCallDetails.Email <> "" Then
                            txtRequestors.Text = oCallDetails.Email
                        End If
                    Case 2
                        If oCallDetails.ReqEmail <> "" Then
                            txtRequestors.Text = oCallDetails.ReqEmail
                        End If
                    Case 3
                        If oCallDetails.Email <> "" Then
                            txtRequestors.Text = oCallDetails.Email
                        End If

                        If oCallDetails.ReqEmail <> "" Then
                            If oCallDetails.Email <> "" Then
                                txtRequestors.Text = txtRequestors.Text & "; " & oCallDetails.ReqEmail
                            Else
                                txtRequestors.Text = oCallDetails.ReqEmail
                            End If
                        End If
                    Case Else
                End Select

                ' Display only; Update_Click never reads this box.
                txtRequestors.Enabled = False
                strBody = ""
                ' Set when a requested action is found. This stops the last-correspondence
                ' fallback below, even when the action turns out to belong to another call.
                Dim GotReqActionCount As Boolean = False
                Dim intReqMode As Integer = 0
                Dim intReqType As Integer = 0
                Dim intActionCount As Integer

                ' reqactioncount names one action to quote. Its text, subject and recipients are
                ' used only if it belongs to this call.
                If IsNumeric(Request.QueryString("reqactioncount")) = True Then
                    intActionCount = 0
                    intActionCount = CType(Request.QueryString("reqactioncount"), Integer)
                    Dim oActionDetails As New ActionDetails
                    oActionDetails.ConnectionString = strConnect

                    ' If the action does not belong to this call, the body stays empty and the
                    ' subject keeps the "RE: " + problem value set earlier.
                    If oActionDetails.Get_ActionDetails(intActionCount) = True Then
                        GotReqActionCount = True

                        'Does Action Belong to this call
                        If intCallID = oActionDetails.CallID Then
                            strBody = oActionDetails.Message

                            ' Strips the call tag, task tag, "RE: " and "FW: " anywhere in the
                            ' subject, in any letter case. For example, "RE: FW: Printer down"
                            ' becomes "Printer down" before one prefix is added back below. The
                            ' tags only match when a space comes before them.
                            oActionDetails.Subject = Replace(oActionDetails.Subject, " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix, "", 1, -1, vbTextCompare)
                            oActionDetails.Subject = Replace(oActionDetails.Subject, " " & oGlobalSettings.TaskTagPrefix & oActionDetails.LinkID.ToString & oGlobalSettings.TaskTagSuffix, "", 1, -1, vbTextCompare)
                            oActionDetails.Subject = Replace(oActionDetails.Subject, "RE: ", "", 1, -1, vbTextCompare)
                            oActionDetails.Subject = Replace(oActionDetails.Subject, "FW: ", "", 1, -1, vbTextCompare)

                            intReqMode = 0
                            ' reqmode picks the kind of reply: 8 sends to the sender, 13 replies
                            ' to all, 15 forwards. Every other value keeps the default update
                            ' type.
                            If IsNumeric(Request.QueryString("reqmode")) = True Then
                                intReqMode = CType(Request.QueryString("reqmode"), Integer)
                            End If

                            ' In a single-line If, the statement after the colon also depends on
                            ' the condition, so txtTo is only set for mode 8.
                            If intReqMode = 8 Then intUpdateType = 4 : txtTo.Text = oActionDetails.MailFrom
                            ' Reply to all: To becomes the original sender plus the original To
                            ' list, and Cc the original Cc. Addresses
                            ' RemoveQueueAddressesFromRecipients strips are dropped from both
                            ' lists.
                            If intReqMode = 13 Then
                                Dim strmailto As String = String.Empty
                                Dim strmailcc As String = String.Empty
                                strmailto = oActionDetails.MailTo
                                strmailcc = oActionDetails.MailCc
                                intUpdateType = 4
                                txtTo.Text = oActionDetails.MailFrom
                                Dim objST As New SystemTools
                                objST.ConnectionString = strConnect
                                strmailto = objST.RemoveQueueAddressesFromRecipients(strmailto)
                                strmailcc = objST.RemoveQueueAddressesFromRecipients(strmailcc)
                                If strmailto <> "" Then
                                    If txtTo.Text <> "" Then
                                        txtTo.Text = txtTo.Text & "; " & strmailto
                                    Else
                                        txtTo.Text = strmailto
                                    End If
                                End If
                                txtCc.Text = strmailcc
                            End If
                            ' Forward: the quoted action's attachments are copied under this
                            ' form's GUID, so they are committed with the update when it is saved.
                            If intReqMode = 15 Then
                                intUpdateType = 4
                                Dim objSysTools As New SystemTools
                                objSysTools.ConnectionString = strConnect
                                objSysTools.CopyFowardAttachments(intSiteID, intCallID, 1, strUpdateGUID, intActionCount)
                            End If

                            ' An action with no subject falls back to the call's problem text.
                            If oActionDetails.Subject = "" Then
                                strProblem = oCallDetails.Problem
                            Else
                                strProblem = oActionDetails.Subject
                            End If

                            strProblem = Replace(strProblem, " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix, "", 1, -1, vbTextCompare)
                            strProblem = Replace(strProblem, " " & oGlobalSettings.TaskTagPrefix & oActionDetails.LinkID.ToString & oGlobalSettings.TaskTagSuffix, "", 1, -1, vbTextCompare)
                            strProblem = Replace(strProblem, "RE: ", "", 1, -1, vbTextCompare)
                            strProblem = Replace(strProblem, "FW: ", "", 1, -1, vbTextCompare)

                            ' Prefixes are stripped before one is added, so repeated replies do
                            ' not stack. "RE: Printer down" answered again stays "RE: Printer
                            ' down".
                            If intReqMode = 15 Then
                                strProblem = "FW: " & strProblem
                            Else
                                strProblem = "RE: " & strProblem
                            End If
                            ' Builds a mail-style quote header after two blank lines. Emails with
                            ' a To list get From/Sent/To lines, other actions get Requestor (only
                            ' when a sender exists) and Date.
                            strBody = vbCrLf & vbCrLf

                            If oActionDetails.MailTo.Trim <> "" Then
                                strBody = strBody & "From: " & oActionDetails.MailFrom & vbCrLf & "Sent: " & oActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") & vbCrLf & "To: " & oActionDetails.MailTo & vbCrLf
                            Else
                                If oActionDetails.MailFrom.Trim <> "" Then
                                    strBody = strBody & "Requestor: " & oActionDetails.MailFrom & vbCrLf
                                End If
                                strBody = strBody & "Date: " & oActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") & vbCrLf
                            End If

                            If oActionDetails.MailCc.Trim <> "" Then
                                strBody = strBody & "Cc: " & oActionDetails.MailCc & vbCrLf
                            End If
                            strBody = strBody & "Subject: " & oActionDetails.Subject & vbCrLf & vbCrLf & oActionDetails.Message
                        End If
                    End If
                    oActionDetails = Nothing
                End If

                ' Fallback when no reqactioncount was given or its action could not be read: quote
                ' the call's last correspondence instead.
                If GotReqActionCount = False Then
                    If IsNumeric(Request.QueryString("reqmode")) = True Then
                        intReqMode = CType(Request.QueryString("reqmode"), Integer)

                        Select Case intReqMode
                            ' Modes 8, 13 and 15 ask Get_LastCorrespondence for type 0, and modes
                            ' 9 and 14 for type 1. Any other mode quotes nothing.
                            Case 8, 9, 13, 14, 15
                                Select Case intReqMode
                                    Case 8
                                        intReqType = 0
                                    Case 9
                                        intReqType = 1
                                    Case 13
                                        intReqType = 0
                                    Case 14
                                        intReqType = 1
                                    Case 15
                                        intReqType = 0
                                    Case Else
                                        intReqType = 0
                                End Select

                                Dim oActionDetails As New ActionDetails
                                oActionDetails.ConnectionString = strConnect
                                oActionDetails.Region = oGlobalSettings.Region

                                If oActionDetails.Get_LastCorrespondence(intCallID, intReqType) = True Then
                                    ' An action with ActionID 20 switches the form to "Response to
                                    ' Requestors" and fills its blank message, subject and sender
                                    ' from the call. Any other action switches to "Send Email"
                                    ' addressed to its sender.
                                    If oActionDetails.ActionID = 20 Then
                                        intUpdateType = 2
                                        If oActionDetails.Message = "" Then
                                            oActionDetails.Message = oCallDetails.Description
                                        End If
                                        If oActionDetails.Subject = "" Then
                                            oActionDetails.Subject = oCallDetails.Problem
                                        End If
                                        If oActionDetails.MailFrom = "" Then
                                            oActionDetails.MailFrom = oCallDetails.Email
                                        End If
                                    Else
                                        intUpdateType = 4
                                        txtTo.Text = oActionDetails.MailFrom
                                    End If

                                    ' Modes 13 and 14 add the other original recipients, minus
                                    ' queue addresses, as in the reply-to-all branch above.
                                    If intReqMode = 13 Or intReqMode = 14 Then
                                        Dim strmailto As String = String.Empty
                                        Dim strmailcc As String = String.Empty
                                        strmailto = oActionDetails.MailTo
                                        strmailcc = oActionDetails.MailCc
                                        intUpdateType = 4
                                        txtTo.Text = oActionDetails.MailFrom
                                        Dim objST As New SystemTools
                                        objST.ConnectionString = strConnect
                                        strmailto = objST.RemoveQueueAddressesFromRecipients(strmailto)
                                        strmailcc = objST.RemoveQueueAddressesFromRecipients(strmailcc)
                                        If strmailto <> "" Then
                                            If txtTo.Text <> "" Then
                                                txtTo.Text = txtTo.Text & "; " & strmailto
                                            Else
                                                txtTo.Text = strmailto
                                            End If
                                        End If
                                        txtCc.Text = strmailcc
                                    End If

                                    ' Here the attachments are taken from the ActionCount of the
                                    ' correspondence that was found, not from a query-string
                                    ' value.
                                    If intReqMode = 15 Then
                                        intUpdateType = 4
                                        Dim objSysTools As New SystemTools
                                        objSysTools.ConnectionString = strConnect
                                        objSysTools.CopyFowardAttachments(intSiteID, intCallID, 1, strUpdateGUID, oActionDetails.ActionCount)
                                    End If

                                    If oActionDetails.Subject = "" Then
                                        strProblem = oCallDetails.Problem
                                    Else
                                        strProblem = oActionDetails.Subject
                                    End If

                                    strProblem = Replace(strProblem, " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix, "", 1, -1, vbTextCompare)
                                    strProblem = Replace(strProblem, " " & oGlobalSettings.TaskTagPrefix & oActionDetails.LinkID.ToString & oGlobalSettings.TaskTagSuffix, "", 1, -1, vbTextCompare)
                                    strProblem = Replace(strProblem, "RE: ", "", 1, -1, vbTextCompare)
                                    strProblem = Replace(strProblem, "FW: ", "", 1, -1, vbTextCompare)
                                    If intReqMode = 15 Then
                                        strProblem = "FW: " & strProblem
                                    Else
                                        strProblem = "RE: " & strProblem
                                    End If
                                    strBody = vbCrLf & vbCrLf
                                    If oActionDetails.MailTo.Trim <> "" Then
                                        strBody = strBody & "From: " & oActionDetails.MailFrom & vbCrLf & "Sent: " & oActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") & vbCrLf & "To: " & oActionDetails.MailTo & vbCrLf
                                    Else
                                        ' Unlike the requested-action branch, the Requestor line
                                        ' is written even when MailFrom is blank.
                                        strBody = strBody & "Requestor: " & oActionDetails.MailFrom & vbCrLf & "Date: " & oActionDetails.ActionDate.ToString("dddd, d MMMM yyyy HH:mm:ss") & vbCrLf
                                    End If

                                    If oActionDetails.MailCc.Trim <> "" Then
                                        strBody = strBody & "Cc: " & oActionDetails.MailCc & vbCrLf
                                    End If
                                    strBody = strBody & "Subject: " & oActionDetails.Subject & vbCrLf & vbCrLf & oActionDetails.Message
                                End If
                                oActionDetails = Nothing
                        End Select
                    Else
                        ' With no reqmode and a default type of "Response to Requestors", the body
                        ' starts with a greeting and a [SIGNATURE] marker. Update_Click later
                        ' swaps the marker for the chosen signature or removes it.
                        If intUpdateType = 2 Then
                            Dim oActionDetails As New ActionDetails
                            oActionDetails.ConnectionString = strConnect
                            oActionDetails.Region = oGlobalSettings.Region
                            Call oActionDetails.Get_LastCorrespondence(intCallID, 1)

                            strBody = "Dear " & oCallDetails.FirstName & "," & vbCrLf & vbCrLf & "[SIGNATURE]" & vbCrLf & vbCrLf
                            oActionDetails = Nothing
                        Else
                            strBody = ""
                        End If
                    End If
                End If
            End If

            ' Hidden and literal values below are read by the page's client-side script, not by
            ' Update_Click.
            hdnContactModule.Value = intUpdateCon.ToString

            ' The checkbox default matters on save: Update_Click sends the queue's closure
            ' confirmation only when it is ticked.
            If blnNotifyOnClose = True Then
                ltNotifyOnClose.Text = "true"
                cboxCloseConfirmation.Checked = True
            Else
                ltNotifyOnClose.Text = "false"
                cboxCloseConfirmation.Checked = False
            End If

            txtResCloseEmail.Value = intEmailResolveAndClose.ToString

            'Date and Time Details
            txtPerformedOn.Text = oDateFormat.DisplayFormat(CType(Format(Now(), "yyyy/MM/dd h:mm:ss tt"), Date), True)

            ' Hours run 0 to 12, so the longest time that can be entered is 12:59:59. The item
            ' text is zero-padded ("07") but the value is not ("7"), and Update_Click works from
            ' the values.
            For g = 0 To 12
                strTimeValue = g.ToString("00")
                lstHours.Items.Add(New ListItem(strTimeValue, g.ToString))
            Next
            lstHours.DataBind()

            For g = 0 To 59
                strTimeValue = g.ToString("00")
                lstMins.Items.Add(New ListItem(strTimeValue, g.ToString))
            Next
            lstMins.DataBind()

            For g = 0 To 59
                strTimeValue = g.ToString("00")
                lstSec.Items.Add(New ListItem(strTimeValue, g.ToString))
            Next
            lstSec.DataBind()

            ' Called after the reqmode handling, so a reply or forward pre-selects type 4 or 2
            ' instead of the configured default.
            Set_UpdateTypes(intUpdateType)
            ' Update_Click reads the call back from this hidden field and runs CheckCall again on
            ' it.
            callid.Value = intCallID.ToString
            updateguid.Value = strUpdateGUID
            rbSig1.Text = "Apply " & CStr(oGlobalSettings.SysLabels("SysLabel8")) & " Signature"

            cboxAddToSolution.Text = "Add comments to " & CStr(oGlobalSettings.SysLabels("SysLabel7"))

            HDUserID.Text = CType(Session("HD_User"), UserDetails).UserID.ToString
            HDUserID.DataBind()

            ' 0 pre-selects the queue signature, 1 the user's own signature and 2 no signature,
            ' matching how Update_Click treats rbSig1, rbSig2 and rbSig3. Other values select the
            ' queue signature.
            Select Case intDefaultSig
                Case 0
                    rbSig1.Checked = True
                Case 1
                    rbSig2.Checked = True
                Case 2
                    rbSig3.Checked = True
                Case Else
                    rbSig1.Checked = True
            End Select

            txtSubject.Text = strProblem
            txtSubject.DataBind()

            '*******************************************************************************
            'Check For Dependencies
            '*******************************************************************************
            If Check_Dependencies(intCallID) = False Then
                ' Without open child calls or open tasks there is nothing to warn about, so the
                ' setting is ignored for this call.
                intForceCallDependencies = 0
            End If
            hdnForceCallDependencies.Value = intForceCallDependencies.ToString

            ' VB does not treat \n as an escape, so these messages hold literal backslash-n pairs.
            Select Case intForceCallDependencies
                Case 0
                    ltDependenciesMsg.Text = ""

                Case 1
                    ltDependenciesMsg.Text = "The " & CStr(oGlobalSettings.SysLabels("SysLabel1")) & " has active dependencies.\n\nSelect OK to confirm you wish to close the " & CStr(oGlobalSettings.SysLabels("SysLabel1"))

                Case 2
                    ltDependenciesMsg.Text = "The " & CStr(oGlobalSettings.SysLabels("SysLabel1")) & " has active dependencies and cannot be closed.\n\n"

            End Select

            hdnForceCommentsOnClose.Value = intForceCommentsOnClose.ToString

            If oGlobalSettings.EnforceClosureType = True Then
                hdnEnforceClosureType.Value = "1"
            Else
                hdnEnforceClosureType.Value = "0"
            End If

            ' Parent-call notification details go to the client only when the call's status is not
            ' 3. Status 3 is the status that makes Update_CallStatus stamp the Closed date.
            If oGlobalSettings.NotifyParentCall > 0 And oCallDetails.CallStatusID <> 3 Then
                hdnNotifyParentCall.Value = oGlobalSettings.NotifyParentCall.ToString
                hdnCallPID.Value = oCallDetails.CallPID.ToString
            Else
                hdnNotifyParentCall.Value = "0"
                hdnCallPID.Value = "0"
            End If

            Page.DataBind()

            'Populate Call Status List
            Set_CallStatus(intCallStatusID)

            'Populate Closure Type List
            Set_ClosureType(intCallClosureTypeID)

            ' Starts disabled; Update_Click still reads its selected value as the resolver.
            lstResolvedBy.Enabled = False

            ' Each address box calls the client-side contact lookup as keys are pressed, passing
            ' the box's own ID.
            txtTo.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtTo');")
            txtCc.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtCc');")
            txtBcc.Attributes.Add("onkeydown", "return versaContactLookup.GetContactByEmail(event, 'txtBcc');")

            ' The quoted text is turned into plain text and placed under a separator line, with
            ' two blank lines above it for the new message.
            txtBody.Value = vbCrLf & vbCrLf & "------------------------------------------------------" & oUtils1.HTMLToPlainText(strBody)
            txtBody.DataBind()
            ' Leaves before the save code, so the first request never writes anything except the
            ' lock.
            Exit Sub
        End If

        ' Passed to every Update_AuditLog call made by Update_Click; empty when the session holds
        ' no location.
        If IsNothing(Session("HD_GEOLOCATION")) = False Then
            strGeoLocation = CType(Session("HD_GEOLOCATION"), String)
        End If

        ' Reached on every postback, whichever control caused it.
        Update_Click()

    End Sub
    ''' <summary>
    ''' Fills the status list with every status except 9, ordered by ID. When a current status is
    ''' given, it removes status 1 and, unless the call is already in status 8, status 8, then
    ''' selects the current status. With 0 nothing is removed or selected.
    ''' </summary>
    Public Function Set_CallStatus(ByVal intListValue As Integer) As Boolean
        Dim sqlDB As SqlDatabase = New SqlDatabase(strConnect)
        Dim sqlDS As New DataSet
        Dim fromListIndex As Integer = 0

        strSQL = "SELECT CallStatusID, CallStatusTitle FROM tbl_CallStatus WHERE CallStatusID NOT IN (9) ORDER BY CallStatusID"
        sqlDS = sqlDB.ExecuteDataSet(CommandType.Text, strSQL)
        lstStatus.DataSource = sqlDS.Tables(0).DefaultView
        lstStatus.DataValueField = "CallStatusID"
        lstStatus.DataTextField = "CallStatusTitle"
        lstStatus.DataBind()

        ' For example, with IDs 1 to 8 and current status 4, status 4 sits at index 3. Removing
        ' status 1 from index 0 moves it to index 2, hence fromListIndex - 1. A call in status 1
        ' finds itself removed and gets status 2 selected instead.
        If intListValue <> 0 Then
            fromListIndex = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))
            If fromListIndex <> -1 Then
                Dim stageListIndex As Integer = 0
                stageListIndex = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue("1"))

                If stageListIndex <> -1 Then
                    lstStatus.Items.RemoveAt(stageListIndex)
                End If

                If fromListIndex = stageListIndex Then
                    fromListIndex = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue("2"))
                    If fromListIndex <> -1 Then
                        lstStatus.SelectedIndex = fromListIndex
                    End If
                Else
                    lstStatus.SelectedIndex = fromListIndex - 1
                End If
            End If

            ' Status 8 is only offered to a call already in that status.
            If intListValue <> 8 Then
                Dim stageListIndex As Integer = 0
                stageListIndex = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue("8"))
                If stageListIndex <> -1 Then
                    lstStatus.Items.RemoveAt(stageListIndex)
                End If
            End If
        End If

        sqlDS.Dispose()
        sqlDS = Nothing

        Return True
    End Function
    ''' <summary>
    ''' Builds the fixed update type list. The values match the cases in Update_Click, which also
    ''' handles 5 even though no item here carries it. A value not in the list leaves the first
    ''' item, Comments, selected.
    ''' </summary>
    Public Function Set_UpdateTypes(ByVal intListValue As Integer) As Boolean
        Dim fromListIndex As Integer = 0

        lstUpdateType.Items.Add(New ListItem("Comments", "1"))
        lstUpdateType.Items.Add(New ListItem("Confidential Comments", "7"))
        lstUpdateType.Items.Add(New ListItem("Meeting", "9"))
        lstUpdateType.Items.Add(New ListItem("Response to Requestors", "2"))
        lstUpdateType.Items.Add(New ListItem("Resolve and Close", "3"))
        lstUpdateType.Items.Add(New ListItem("Send Email", "4"))
        lstUpdateType.Items.Add(New ListItem("Telephone Call", "8"))
        lstUpdateType.DataBind()

        If intListValue <> 0 Then
            fromListIndex = lstUpdateType.Items.IndexOf(lstUpdateType.Items.FindByValue(intListValue.ToString))
            If fromListIndex <> -1 Then
                lstUpdateType.SelectedIndex = fromListIndex
            End If
        End If


        Return True
    End Function
    ''' <summary>
    ''' Fills the resolver list with the queue's users, ordered by user name and shown as "First
    ''' Last", after a "{ Select Below }" item worth 0. It then selects the given user if that user
    ''' is in the queue.
    ''' </summary>
    Public Function Set_QueueUsers(ByVal intQueueID As Integer, ByVal intListValue As Integer) As Boolean
        Dim sqlDB As SqlDatabase = New SqlDatabase(strConnect)
        Dim sqlDR As SqlDataReader
        Dim fromListIndex As Integer = 0
        Dim strFirstName As String = String.Empty
        Dim strLastName As String = String.Empty
        Dim strDisplayName As String = String.Empty
        Dim intUserID As Integer = 0

        strSQL = "Select tbl_QueueUsers.UserID, tbl_Users.Username, tbl_Users.FirstName, tbl_Users.LastName From tbl_QueueUsers Inner Join tbl_Users On tbl_QueueUsers.UserID = tbl_Users.UserID Where QueueID = " & intQueueID.ToString & " Order By Username"
        sqlDR = CType(sqlDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        lstResolvedBy.Items.Add(New ListItem("{ Select Below }", "0"))

        Do While sqlDR.Read
            ' A non-numeric UserID becomes 0, the same value as the placeholder.
            If IsNumeric(sqlDR("UserID")) = True Then
                intUserID = CType(sqlDR("UserID"), Integer)
            Else
                intUserID = 0
            End If

            'Work Out Display Name
            strDisplayName = ""

            If IsDBNull(sqlDR("FirstName")) = False Then
                strFirstName = CType(sqlDR("FirstName"), String)
            Else
                strFirstName = ""
            End If
            If IsDBNull(sqlDR("LastName")) = False Then
                strLastName = CType(sqlDR("LastName"), String)
            Else
                strLastName = ""
            End If

            ' A missing name part leaves an extra space, e.g. only a first name gives "Ann ".
            strDisplayName = strFirstName & " " & strLastName
            lstResolvedBy.Items.Add(New ListItem(strDisplayName, intUserID.ToString))
        Loop

        sqlDR.Close()
        sqlDR = Nothing
        lstResolvedBy.DataBind()

        If intListValue <> 0 Then
            fromListIndex = lstResolvedBy.Items.IndexOf(lstResolvedBy.Items.FindByValue(intListValue.ToString))
            If fromListIndex <> -1 Then
                lstResolvedBy.SelectedIndex = fromListIndex
            End If
        End If

        Return True

    End Function
    ''' <summary>
    ''' Lists closure types by name. The "{ Select Below }" item (value 0) is inserted after binding
    ''' so it stays at the top. The call's current type is selected when it is present.
    ''' </summary>
    Public Function Set_ClosureType(ByVal intListValue As Integer) As Boolean
        Dim sqlDB As SqlDatabase = New SqlDatabase(strConnect)
        Dim sqlDS As New DataSet
        Dim fromListIndex As Integer = 0

        strSQL = "Select tbl_ClosureType.ClosureTypeID, tbl_ClosureType.ClosureType From tbl_ClosureType Order By ClosureType"
        sqlDS = sqlDB.ExecuteDataSet(CommandType.Text, strSQL)
        lstClosureType.DataSource = sqlDS.Tables(0).DefaultView
        lstClosureType.DataValueField = "ClosureTypeID"
        lstClosureType.DataTextField = "ClosureType"
        lstClosureType.DataBind()

        lstClosureType.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            fromListIndex = lstClosureType.Items.IndexOf(lstClosureType.Items.FindByValue(intListValue.ToString))
            If fromListIndex <> -1 Then
                lstClosureType.SelectedIndex = fromListIndex
            End If
        End If

        sqlDS.Dispose()
        sqlDS = Nothing

        Return True
    End Function
    ''' <summary>
    ''' Writes the call's status ID and title into the ByRef arguments. The inner join means a call
    ''' whose status has no row in tbl_CallStatus returns nothing, and the arguments keep their
    ''' previous values.
    ''' </summary>
    Public Sub Get_CallStatus(ByVal intCallID As Integer, ByRef intCallStatusID As Integer, ByRef strCallStatusTitle As String)
        Dim sqlDB As SqlDatabase = New SqlDatabase(strConnect)
        Dim sqlDR As SqlDataReader
        Dim i As Integer

        strSQL = "SELECT tbl_Calls.CallID, tbl_Calls.CallStatusID, tbl_CallStatus.CallStatusTitle FROM tbl_Calls Inner Join tbl_CallStatus On tbl_Calls.CallStatusID = tbl_CallStatus.CallStatusID WHERE CallID = " & intCallID.ToString
        sqlDR = CType(sqlDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        i = 0

        If sqlDR.Read() Then
            i = i + 1
            intCallStatusID = CType(sqlDR("CallStatusID"), Integer)
            strCallStatusTitle = CType(sqlDR("CallStatusTitle"), String)
        End If

        sqlDR.Close()
        sqlDR = Nothing
    End Sub
    ''' <summary>
    ''' Clears both outputs first. If the call's ClosureTypeID has no matching tbl_ClosureType row,
    ''' they stay 0 and "", and Update_Click then logs the old type as "Not Assigned".
    ''' </summary>
    Public Sub Get_CallClosureType(ByVal intCallID As Integer, ByRef intCallClosureTypeID As Integer, ByRef strCallClosureType As String)
        Dim i As Integer = 0
        intCallClosureTypeID = 0
        strCallClosureType = ""
        Dim sqlDB As SqlDatabase = New SqlDatabase(strConnect)
        Dim sqlDR As SqlDataReader

        strSQL = "SELECT tbl_Calls.CallID, tbl_Calls.ClosureTypeID, tbl_ClosureType.ClosureType FROM tbl_Calls Inner Join tbl_ClosureType On tbl_Calls.ClosureTypeID = tbl_ClosureType.ClosureTypeID WHERE CallID = " & intCallID.ToString
        sqlDR = CType(sqlDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        i = 0

        If sqlDR.Read() Then
            i = i + 1
            intCallClosureTypeID = CType(sqlDR("ClosureTypeID"), Integer)
            strCallClosureType = CType(sqlDR("ClosureType"), String)
        End If

        sqlDR.Close()
        sqlDR = Nothing

    End Sub
    ''' <summary>
    ''' Saves the solution text. Single quotes are doubled and the N prefix keeps it Unicode. It
    ''' returns True when at least one row changed.
    ''' </summary>
    Public Function Update_CallSolution(ByVal intCallID As Integer, ByVal intSiteID As Integer, ByVal strCallSolution As String) As Boolean
        Dim strSQL As String
        Dim intSysReplication As Integer
        Dim sqlDB As SqlDatabase = New SqlDatabase(strConnect)

        'Work out SysReplication Value
        intSysReplication = CInt(2 ^ intSiteID)

        strSQL = "UPDATE tbl_Calls Set SysReplication = " & intSysReplication.ToString & ", Solution = N'" & Replace(strCallSolution, "'", "''") & "' WHERE CallID = " & intCallID.ToString
        Dim intResult As Integer = sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)

        sqlDB = Nothing

        If intResult > 0 Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Sets the closure type and SysReplication on the call; True when a row was updated.
    ''' </summary>
    Public Function Update_ClosureType(ByVal intCallID As Integer, ByVal intSiteID As Integer, ByVal intClosureTypeID As Integer) As Boolean
        Dim intResult As Integer
        Dim strSQL As String = String.Empty
        Dim intSysReplication As Integer = 0

        'Work out SysReplication Value
        intSysReplication = CInt(2 ^ intSiteID)

        Dim sqlDB As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "UPDATE tbl_Calls Set SysReplication = " & intSysReplication.ToString & ", ClosureTypeID = " & intClosureTypeID.ToString & " WHERE CallID = " & intCallID.ToString
        intResult = sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)

        sqlDB = Nothing

        If intResult > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Sets the resolver and SysReplication on the call; True when a row was updated.
    ''' </summary>
    Public Function Update_ResolvedBy(ByVal intCallID As Integer, ByVal intSiteID As Integer, ByVal intResolvedByID As Integer) As Boolean
        Dim intResult As Integer
        Dim strSQL As String = String.Empty
        Dim intSysReplication As Integer = 0

        'Work out SysReplication Value
        intSysReplication = CInt(2 ^ intSiteID)

        Dim sqlDB As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "UPDATE tbl_Calls Set SysReplication = " & intSysReplication.ToString & ", ResUserID = " & intResolvedByID.ToString & " WHERE CallID = " & intCallID.ToString
        intResult = sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)

        sqlDB = Nothing

        If intResult > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Sets the new status. It returns True whatever the row count.
    ''' </summary>
    Public Function Update_CallStatus(ByVal intCallID As Integer, ByVal intSiteID As Integer, ByVal intCallStatusID As Integer, ByVal intResolvedByID As Integer, ByVal strPerformedOn As String) As Boolean
        Dim strSQL As String = String.Empty
        Dim intSysReplication As Integer = 0

        'Work out SysReplication Value
        intSysReplication = CInt(2 ^ intSiteID)

        Dim sqlDB As SqlDatabase = New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_Calls Set SysReplication = " & intSysReplication.ToString & ", CallStatusID = " & intCallStatusID.ToString
        ' Whether the closing columns are written depends on the posted lstStatus value, not on
        ' the intCallStatusID argument. Only a posted 3 also stores PerformedOn, Closed set to
        ' now, and ResUserID.
        If IsNumeric(lstStatus.Value) = True Then
            If CType(lstStatus.Value, Integer) = 3 Then
                strSQL = strSQL & ", PerformedOn = '" & strPerformedOn & "', Closed = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', ResUserID = " & CStr(intResolvedByID)
            End If
        End If

        strSQL = strSQL & " WHERE CallID = " & intCallID.ToString
        sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)

        sqlDB = Nothing

        Return True
    End Function
    ''' <summary>
    ''' Returns the call's QueueID, or 0 when the call is missing or the column is null.
    ''' </summary>
    Public Function Get_QueueID(ByVal intCallID As Integer) As Integer
        Dim sqlDB As SqlDatabase = New SqlDatabase(strConnect)
        Dim sqlDR As SqlDataReader
        Dim strSQL As String
        Dim intGetQueueID As Integer

        strSQL = "SELECT QueueID FROM tbl_Calls WHERE CallID = " & intCallID.ToString
        intGetQueueID = 0

        sqlDR = CType(sqlDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        If sqlDR.Read() Then
            If IsDBNull(sqlDR("QueueID")) = False Then
                intGetQueueID = CType(sqlDR("QueueID"), Integer)
            End If
        End If
        sqlDR.Close()
        sqlDR = Nothing
        Return intGetQueueID

    End Function
    ''' <summary>
    ''' Saves one update. It re-checks access, reads the form, turns the body into HTML and applies
    ''' or strips the signature. It expands dynamic fields and writes the main audit entry with its
    ''' attachments. It then applies any status change, recalculating the due date when leaving
    ''' status 5, and, for closures, sends the confirmation and sets the closure type and resolver.
    ''' Finally it unlocks the call and redirects.
    ''' </summary>
    Public Sub Update_Click()
        Dim intCallID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intAuditActionID As Integer = 0
        Dim intUserID As Integer = 0
        Dim strLogMessage As String = String.Empty
        Dim intUpdateType As Integer = 0
        Dim strTo As String = String.Empty
        Dim strCC As String = String.Empty
        Dim strBcc As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim intNewCallStatusID As Integer = 0
        Dim strCallStatus As String = String.Empty
        Dim intClosureTypeID As Integer = 0
        Dim strClosureType As String = String.Empty
        Dim intResolvedByID As Integer = 0
        Dim i As Integer = 0
        Dim strUpdateBody As String = String.Empty
        Dim strDateCleared As String = String.Empty
        Dim blnNotifyRequestor As Boolean = False
        Dim oCheckDetails As Boolean
        Dim strCallAttachmentGUID As String = String.Empty
        Dim strPerformedOn As String = String.Empty
        Dim strUpdateFormat As String = String.Empty

        Dim objActionDetails As New ActionDetails()
        objActionDetails.ConnectionString = strConnect

        ' Fixed at 1, so the check below never changes it and the HTML conversion always runs.
        Dim intCondense As Integer = 1
        If intCondense <> 1 Then
            intCondense = 0
        End If

        'Get Call NO
        intCallID = CType(callid.Value, Integer)
        ' The call ID comes back from a hidden field, so access is checked again before anything
        ' is written.
        If oSecurityCheck.CheckCall(intCallID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
            Server.Transfer("../../denied.aspx")
        End If
        strCallAttachmentGUID = updateguid.Value

        'Get Update Method and Type
        intUpdateType = CInt(lstUpdateType.Value)

        ' Only Send Email (4) and Fax (5) keep a To address. Cc and Bcc are taken for every type.
        If intUpdateType = 4 Or intUpdateType = 5 Then
            strTo = txtTo.Text
        Else
            strTo = ""
        End If
        strCC = txtCc.Text
        strBcc = txtBcc.Text
        ' The call tag is appended to every subject; the first-load code strips it again when the
        ' message is later quoted.
        strSubject = txtSubject.Text & " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix
        intNewCallStatusID = CType(lstStatus.Value, Integer)
        strCallStatus = lstStatus.Items(lstStatus.SelectedIndex).Text
        intResolvedByID = CType(lstResolvedBy.SelectedItem.Value, Integer)
        intClosureTypeID = CType(lstClosureType.Value, Integer)

        strClosureType = lstClosureType.Items(lstClosureType.SelectedIndex).Text
        ' The entered date is normalised to "yyyy/MM/dd HH:mm:ss". Text that is not a valid date
        ' falls back to now, and the same value is stored as PerformedOn when the call closes.
        strDateCleared = oDateFormat.CorrectFormat(Trim(txtPerformedOn.Text), True)
        If IsDate(strDateCleared) = True Then
            strDateCleared = Format(CType(strDateCleared, Date), "yyyy/MM/dd HH:mm:ss")
        Else
            strDateCleared = Format(Now(), "yyyy/MM/dd HH:mm:ss")
        End If
        strPerformedOn = strDateCleared

        Dim strHour As String = lstHours.SelectedItem.Value
        Dim strMin As String = lstMins.SelectedItem.Value
        Dim strSec As String = lstSec.SelectedItem.Value
        ' Time spent in seconds, e.g. 2 h 15 m 30 s gives 7200 + 900 + 30 = 8130. It is passed to
        ' Update_AuditLog.
        i = (3600 * CInt(Int(strHour))) + (60 * CInt(Int(strMin))) + CInt(Int(strSec))
        strUpdateBody = txtBody.Value

        strUpdateFormat = strUpdateBody

        If intCondense = 1 Then
            ' Only carriage returns are replaced, so "a" & vbCrLf & "b" becomes "a<br />" & vbLf &
            ' "b".
            strUpdateBody = Replace(strUpdateBody, vbCr, "<br />")
            strUpdateBody = "<font face=""Arial"" size=""2"">" & strUpdateBody & "</font>"
        End If

        'Get Call,Queue and User Object Details
        oCallDetails.CallID = intCallID
        ' Reloaded on postback, because the queue signature, closure texts and due date below come
        ' from these objects.
        oCallDetails.GetCallDetails()
        intQueueID = oCallDetails.QueueID
        oQueueDetails.QueueID = intQueueID
        oQueueDetails.GetQueueDetails()
        oUserDetails.UserID = CType(Session("HD_User"), UserDetails).UserID
        oUserDetails.GetUserDetails()

        ' Maps the update type to an audit action, a log message and whether the requestor is
        ' notified. A type not listed (e.g. 6) leaves action 0 and no notification.
        Select Case intUpdateType
            Case 1
                intAuditActionID = 14
                strLogMessage = "Comments added to " & CStr(oGlobalSettings.SysLabels("SysLabel1"))
                blnNotifyRequestor = False
            Case 2
                intAuditActionID = 15
                strLogMessage = "Response sent to requestor(s)"
                blnNotifyRequestor = True
            Case 3
                intAuditActionID = 16
                strLogMessage = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " resolved and closed by " & lstResolvedBy.SelectedItem.Text

                If intEmailResolveAndClose = 1 Then
                    blnNotifyRequestor = True
                Else
                    blnNotifyRequestor = False
                End If
            Case 4
                intAuditActionID = 26
                strLogMessage = "Email Sent"
                blnNotifyRequestor = True
            Case 5
                intAuditActionID = 80
                strLogMessage = "Fax Sent"
                blnNotifyRequestor = False
            Case 7
                intAuditActionID = 78
                strLogMessage = "Confidential Comments added to " & CStr(oGlobalSettings.SysLabels("SysLabel1"))
                blnNotifyRequestor = False
            Case 8
                intAuditActionID = 79
                strLogMessage = "Telephone Call recorded against " & CStr(oGlobalSettings.SysLabels("SysLabel1"))
                blnNotifyRequestor = False
            Case 9
                intAuditActionID = 89
                strLogMessage = "Meeting recorded against " & CStr(oGlobalSettings.SysLabels("SysLabel1"))
                blnNotifyRequestor = False
        End Select

        ' Notifying types replace every [SIGNATURE] marker, in any letter case, with the queue or
        ' user signature, or append the signature when there is no marker. rbSig3 only removes
        ' markers. Non-notifying types always remove them.
        If blnNotifyRequestor = True Then

            If rbSig1.Checked = True Then
                If InStr(strUpdateBody, "[SIGNATURE]") <> 0 Then
                    strUpdateBody = Replace(strUpdateBody, "[SIGNATURE]", oQueueDetails.QueueSignature, 1, -1, vbTextCompare)
                Else
                    strUpdateBody = oMailUtil.AppendToHTML(strUpdateBody, oQueueDetails.QueueSignature)
                End If
            End If

            If rbSig2.Checked = True Then
                If InStr(strUpdateBody, "[SIGNATURE]") <> 0 Then
                    strUpdateBody = Replace(strUpdateBody, "[SIGNATURE]", oUserDetails.Signature, 1, -1, vbTextCompare)
                Else
                    strUpdateBody = oMailUtil.AppendToHTML(strUpdateBody, oUserDetails.Signature)
                End If
            End If

            If rbSig3.Checked = True Then
                If InStr(strUpdateBody, "[SIGNATURE]") <> 0 Then
                    strUpdateBody = Replace(strUpdateBody, "[SIGNATURE]", "", 1, -1, vbTextCompare)
                End If
            End If

        Else
            If InStr(strUpdateBody, "[SIGNATURE]") <> 0 Then
                strUpdateBody = Replace(strUpdateBody, "[SIGNATURE]", "", 1, -1, vbTextCompare)
            End If
        End If

        'Parse Dynamic Fields
        oCheckDetails = oMailUtil.GetCallDetails(intCallID)
        ' Dynamic fields are expanded only when oMailUtil can load the call's details.
        If oCheckDetails = True Then
            strSubject = oMailUtil.ParseMailText(strSubject, intRegionID, True)
            strUpdateBody = oMailUtil.ParseMailText(strUpdateBody, intRegionID, True)
            strUpdateFormat = oMailUtil.ParseMailText(strUpdateFormat, intRegionID, True)
        End If

        'Have we set up versaSurveys
        If oGlobalSettings.VersaSurveys = True Then
            strUpdateBody = oMailUtil.ApplySurveyCheckSum(strUpdateBody, oGlobalSettings.VersaSurveyURL, intCallID)
        End If

        'Update Audit Log
        intUserID = CType(Session("HD_User"), UserDetails).UserID
        ' The count Update_AuditLog returns is handed to CommitAttachments along with the form's
        ' GUID, so attachments gathered under that GUID are committed with this entry.
        Dim intAttachmentCount As Integer = objActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intAuditActionID, intUserID, strLogMessage, "", strTo, strCC, strBcc, strSubject, strUpdateBody, strDateCleared, i, intResolvedByID, 1, 1, strGeoLocation)
        objActionDetails.CommitAttachments(strCallAttachmentGUID, intAttachmentCount, -1)

        ' Reads the stored status before it is changed, so the log can show both the old and the
        ' new title.
        Get_CallStatus(intCallID, intCallStatusID, strCallStatusTitle)
        If intNewCallStatusID <> intCallStatusID Then
            ' Leaving status 5 pushes the due date back. This runs before this request's own
            ' status-change entry is written, so ReCalcDueDateFromStalledDate measures from the
            ' previous one.
            If intCallStatusID = 5 Then
                Dim datNewDueDate As DateTime = ReCalcDueDateFromStalledDate(intCallID, oCallDetails.DueDate)
                ' For a DateTime, Nothing is DateTime.MinValue, which ReCalcDueDateFromStalledDate
                ' returns when it finds no earlier status change. In that case the due date is
                ' left as it is.
                If datNewDueDate <> Nothing Then
                    Call UpdateCallDueDate(intCallID, intSiteID, datNewDueDate)
                    strLogMessage = "Due Date updated from " & oCallDetails.DueDate.ToString & " to " & datNewDueDate.ToString
                    intAuditActionID = 5
                    Call objActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intAuditActionID, intUserID, strLogMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                End If
            End If
            Call Update_CallStatus(intCallID, intSiteID, intNewCallStatusID, intResolvedByID, strPerformedOn)
            strLogMessage = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Status changed from " & strCallStatusTitle & " to " & strCallStatus
            intAuditActionID = 17

            Call objActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intAuditActionID, intUserID, strLogMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
        End If

        ' The closure steps run when the update type is Resolve and Close or the chosen status is
        ' 3, even if the call was already in status 3.
        If intUpdateType = 3 Or intNewCallStatusID = 3 Then

            ' The confirmation is only an audit entry (action 22) holding the queue's closed
            ' subject and message. A blank ClosedSubject gives a blank subject with no call tag.
            If cboxCloseConfirmation.Checked = True Then
                If oQueueDetails.ClosedSubject <> "" Then
                    strSubject = oQueueDetails.ClosedSubject & " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix
                Else
                    strSubject = ""
                End If
                strUpdateBody = oQueueDetails.ClosedMessage

                'Parse Dynamic Fields
                oCheckDetails = oMailUtil.GetCallDetails(intCallID)
                If oCheckDetails = True Then
                    strSubject = oMailUtil.ParseMailText(strSubject, intRegionID, True)
                    strUpdateBody = oMailUtil.ParseMailText(strUpdateBody, intRegionID, True)
                End If
                'Have we set up versaSurveys
                If oGlobalSettings.VersaSurveys = True Then
                    strUpdateBody = oMailUtil.ApplySurveyCheckSum(strUpdateBody, oGlobalSettings.VersaSurveyURL, intCallID)
                End If

                'Write to Audit Log
                intAuditActionID = 22
                strLogMessage = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " closed confirmation"
                Call objActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intAuditActionID, intUserID, strLogMessage, "", "", "", "", strSubject, strUpdateBody, "", 0, 0, 1, 1, strGeoLocation)
            End If

            ' Compares the posted closure type with the stored one. Only a difference is logged
            ' (action 82) and written.
            Get_CallClosureType(intCallID, intCallClosureTypeID, strCallClosureType)
            If intCallClosureTypeID <> intClosureTypeID Then
                If strCallClosureType = "" Then strCallClosureType = "Not Assigned"
                strLogMessage = CStr(oGlobalSettings.SysLabels("SysLabel31")) & " changed from " & strCallClosureType & " to " & strClosureType

                intAuditActionID = 82
                Call objActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intAuditActionID, intUserID, strLogMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)

                Call Update_ClosureType(intCallID, intSiteID, intClosureTypeID)
            End If

            ' The resolver is written on every closure path, even when it did not change.
            Call Update_ResolvedBy(intCallID, intSiteID, intResolvedByID)

        End If

        ' Passing nounlock=1 leaves the call locked after saving.
        If Request.QueryString("nounlock") <> "1" Then
            Call Lock_Unlock_Call(intCallID, 0)
        End If

        Response.Redirect("closelite.htm")

    End Sub
    ''' <summary>
    ''' Sets a new due date, clears DueDateNotification and stamps LastUpdated. The call's
    ''' escalation triggers are reset only if the call row was updated. It returns True only when
    ''' exactly two rows changed in total, so a call with no escalation row, or with several,
    ''' returns False.
    ''' </summary>
    Function UpdateCallDueDate(ByVal intCallID As Integer, ByVal intSiteID As Integer, ByVal datDueDate As DateTime) As Boolean
        Dim strSQL As String = ""
        Dim i As Integer = 0
        Dim intSysReplication As Integer = 0
        Dim blnOK As Boolean = False
        'Work out SysReplication Value
        intSysReplication = CInt(2 ^ intSiteID)
        Dim sqlDB As SqlDatabase = New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_Calls SET DueDateNotification = 0, DueDate = '" & Format(datDueDate, "yyyy/MM/dd HH:mm:ss") & "', SysReplication = " & intSysReplication.ToString & ", LastUpdated = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "' WHERE CallID = " & intCallID.ToString
        Try
            ' An exception leaves i at 0, so the escalation reset is skipped and False is
            ' returned.
            i = sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)
        Catch ex As Exception
            'Do Nothing - Most likely duplicate record in tbl_Calls
        End Try
        If i > 0 Then
            strSQL = "UPDATE tbl_CallEscalations Set Trigger1 = 0, Trigger2 = 0, Trigger3 = 0, Trigger4 = 0, Trigger5 = 0, Trigger6 = 0, Trigger7 = 0, Trigger8 = 0, Trigger9 = 0, Trigger10 = 0, SysReplication = " & intSysReplication.ToString & " WHERE CallID = " & intCallID.ToString
            Try
                i = i + sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)
            Catch
                'Do Nothing - Most likely duplicate record in tbl_CallEscalations
            End Try
        End If

        sqlDB = Nothing

        '2 tables updated
        If i = 2 Then
            blnOK = True
        End If

        Return blnOK
    End Function
    ''' <summary>
    ''' Stores intStatus in CallLocked. First load passes the user's ID to lock, and Update_Click
    ''' passes 0 to unlock. It returns True whatever the row count.
    ''' </summary>
    Function Lock_Unlock_Call(ByVal intCallID As Integer, ByVal intStatus As Integer) As Boolean
        Dim sqlDB As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "UPDATE tbl_Calls SET CallLocked = " & intStatus.ToString & " WHERE CallID = " & intCallID.ToString
        sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True
    End Function
    ''' <summary>
    ''' True when the call has open dependencies. It first counts child calls (CallPID equal to this
    ''' call) in statuses 1, 2, 4, 5 or 7. Only if there are none does it count this call's tasks
    ''' (RecordTypeID 1) in action statuses 2 to 6.
    ''' </summary>
    Function Check_Dependencies(ByVal intCallID As Integer) As Boolean
        Dim sqlDR As SqlDataReader
        Dim blnOK As Boolean = False
        Dim i As Integer = 0
        Dim sqlDB As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT COUNT(CallID) AS NumRec FROM tbl_Calls WHERE CallPID = " & intCallID.ToString & " AND CallStatusID IN (1, 2, 4, 5, 7)"
        sqlDR = CType(sqlDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        If sqlDR.Read() Then
            If IsDBNull(sqlDR("NumRec")) = False Then
                i = CType(sqlDR("NumRec"), Integer)
            End If
        End If

        sqlDR.Close()

        If i > 0 Then
            blnOK = True
        Else
            strSQL = "SELECT COUNT(TaskID) AS NumRec FROM tbl_Actions WHERE RecordID = " & intCallID.ToString & " AND RecordTypeID = 1 AND ActionStatusID IN (2, 3, 4, 5, 6)"
            sqlDR = CType(sqlDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
            If sqlDR.Read() Then
                If IsDBNull(sqlDR("NumRec")) = False Then
                    i = CType(sqlDR("NumRec"), Integer)
                End If
            End If

            sqlDR.Close()
        End If

        sqlDR = Nothing
        sqlDB = Nothing
        If i > 0 Then
            blnOK = True
        End If

        Return blnOK

    End Function
    ''' <summary>
    ''' Finds the latest audit entry with ActionID 17, the action Update_Click writes for status
    ''' changes. It moves the due date forward by the seconds passed since then. For example, a due
    ''' date of 10:00 and a change three hours ago give 13:00. With no such entry it returns
    ''' DateTime.MinValue.
    ''' </summary>
    Public Function ReCalcDueDateFromStalledDate(ByVal intCallID As Integer, ByVal datDueDate As DateTime) As DateTime
        'Recalc Due DateTime based on length of time stalled
        Dim sqlDB As SqlDatabase = New SqlDatabase(strConnect)
        Dim sqlDR As SqlDataReader
        Dim datStallDate As DateTime
        Dim datOldStallDate As DateTime

        strSQL = "SELECT TOP 1 ActionDate FROM tbl_CallAudit WHERE CallID = " & intCallID.ToString & " AND ActionID = 17 ORDER BY ActionDate DESC"
        sqlDR = CType(sqlDB.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        datStallDate = Nothing

        If sqlDR.Read Then
            If IsDBNull(sqlDR("ActionDate")) = False Then
                datOldStallDate = CType(sqlDR("ActionDate"), DateTime)
                datStallDate = DateAdd(DateInterval.Second, DateDiff(DateInterval.Second, datOldStallDate, Now()), datDueDate)
            End If
        End If

        sqlDR.Close()
        sqlDR = Nothing

        Return datStallDate
    End Function

End Class
