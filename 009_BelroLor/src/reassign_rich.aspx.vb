' Lets a user move a call, problem or change request (record types 1, 4 and 8) to another queue,
' skill group and user, either one record or a comma-separated batch. On the first request,
' Page_Load checks access to each requested record and diverts closed or unmanageable ones. It
' then locks the record, fills the three assignment lists through Set_AssignmentList, and stores
' the record id and type in hidden fields. On postback, Update_Click reads those hidden fields and
' the posted list values, and compares the old names from Get_RecordAssignment with the new names
' from the Get_*Name functions. It then writes the new assignment and an audit row for each
' changed level, may queue an assignment alert, and clears the lock. The methods share the
' class-level strSQL, strConnect, site and region fields, so Update_Click relies on Page_Load
' having set them earlier in the same request.
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class reassign_rich
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    ' NOTE: Do not modify or move this method in the Code Editor
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs before Page_Load and only calls the empty designer initialiser, so no controls are
    ''' created or wired here.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Class Declarations "

    Protected WithEvents LiteralTitle As System.Web.UI.WebControls.Literal
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' Carries the record id from the first request to the postback; in a batch postback Page_Load
    ''' overwrites it with each id in turn before each Update_Click call.
    ''' </summary>
    Protected WithEvents recordid As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Carries the record type (1, 4 or 8) to the postback, where Update_Click uses it to pick the
    ''' table, the audit object and codes, the mail templates and the lock routine.
    ''' </summary>
    Protected WithEvents recordtypeid As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Set from the "dmode" query value when it is numeric; nothing in this class reads it back.
    ''' </summary>
    Protected WithEvents hdnDisplayMode As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Receives the raw "bulkids" query string only after the batch passes validation; a non-empty
    ''' value on postback sends Page_Load down the batch-update branch instead of the single update.
    ''' </summary>
    Protected WithEvents hdnBulkIDs As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblAssignedTo As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Update_Click reads the queue choice through this control's Value, but reads the skill group
    ''' and user choices from Request.Form by control name.
    ''' </summary>
    Protected WithEvents lstQueue As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstSkillGroup As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstUser As System.Web.UI.HtmlControls.HtmlSelect
    ''' <summary>
    ''' Update_Click reads the comment through Request.Form("txtComments"); that text goes into
    ''' every audit row and replaces the comments placeholder in the alert body.
    ''' </summary>
    Protected WithEvents txtComments As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' When checked, Update_Click queues an assignment alert, but only if both the new queue id and
    ''' the new user id are non-zero.
    ''' </summary>
    Protected WithEvents cbNotifyonClose As System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnOK As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCancel As System.Web.UI.HtmlControls.HtmlInputButton

    ''' <summary>
    ''' The "1" objects hold the assignment as it stood before the update (filled from
    ''' Get_RecordAssignment). The "2" objects hold the display names of the new assignment.
    ''' Update_Click compares the two by name to decide which audit rows to write.
    ''' </summary>
    Dim oCallDetails1 As New AlreRen.belroLor.Library.CallDetails
    Dim oCallDetails2 As New AlreRen.belroLor.Library.CallDetails
    Dim oProblemDetails1 As New AlreRen.belroLor.Library.ProblemDetails
    Dim oProblemDetails2 As New AlreRen.belroLor.Library.ProblemDetails
    Dim oChangeRequestDetails1 As New AlreRen.belroLor.Library.ChangeRequestDetails
    Dim oChangeRequestDetails2 As New AlreRen.belroLor.Library.ChangeRequestDetails

    ''' <summary>
    ''' Shared SQL text buffer that Set_AssignmentList, Get_RecordAssignment, the Get_*Name
    ''' functions and the lock functions each overwrite before executing, so its value only means
    ''' something right after it is set. Update_Click declares a local strSQL that hides it.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Used for every direct SqlDatabase call in this class, while the library objects are given
    ''' oGlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Both start at 0 and are set from global settings at the top of every Page_Load. Update_Click
    ''' uses the site id for the replication value and the audit rows, and the region id for mail
    ''' text parsing.
    ''' </summary>
    Dim intSiteID As Integer = 0
    Dim intRegionID As Integer = 0

    ''' <summary>
    ''' Loaded on the first request to validate the record, supply its current queue, group and user
    ''' for the lists and the label, and give the queue for the security profile lookup.
    ''' </summary>
    Dim oCallDetails As New AlreRen.belroLor.Library.CallDetails
    Dim oProblemDetails As New AlreRen.belroLor.Library.ProblemDetails
    Dim oChangeRequestDetails As New AlreRen.belroLor.Library.ChangeRequestDetails
    ''' <summary>
    ''' Used for the page-level RunCheck, the per-record CheckCall/CheckProblem/CheckChangeRequest
    ''' calls (0 means no access), and as the source of the UserID for the profile lookup.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
    Dim oSecurityProfile As New AlreRen.belroLor.Library.SecurityProfile

    ''' <summary>
    ''' Filled from the "HD_GEOLOCATION" session value and passed as the last argument of every
    ''' audit row; it stays empty when the session holds none.
    ''' </summary>
    Dim strGeoLocation As String = String.Empty

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

#End Region

    ''' <summary>
    ''' Both request kinds pass through here: the first request validates, locks and displays; a
    ''' postback runs Update_Click once, or once per id in a batch. Page.DataBind runs at the end in
    ''' every case.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Declared as Object because it is the For counter over the split id arrays in both batch
        ' branches and is used directly as the array index.
        Dim intReference As Object

        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID

        ' Every library object, including the "1" and "2" snapshot objects that only Update_Click
        ' fills, gets the connection string before any of them is used.
        oCallDetails.ConnectionString = oGlobalSettings.ConnectionString
        oCallDetails1.ConnectionString = oGlobalSettings.ConnectionString
        oCallDetails2.ConnectionString = oGlobalSettings.ConnectionString
        oProblemDetails.ConnectionString = oGlobalSettings.ConnectionString
        oProblemDetails1.ConnectionString = oGlobalSettings.ConnectionString
        oProblemDetails2.ConnectionString = oGlobalSettings.ConnectionString
        oChangeRequestDetails.ConnectionString = oGlobalSettings.ConnectionString
        oChangeRequestDetails1.ConnectionString = oGlobalSettings.ConnectionString
        oChangeRequestDetails2.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString

        '*****
        'Check the current users security to access the information requested
        '*****
        If Not (oSecurityCheck.RunCheck) Then
            ' Response.Redirect ends the current response by default, so nothing below runs for a
            ' user who fails the page-level check.
            Response.Redirect("denied.aspx")
        End If

        ' Session("HD_USER") must hold a UserDetails object; its UserID is passed to
        ' Set_AssignmentList so that a restricted queue list can be built for this user.
        Dim intUserID As Integer = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID
        '*****
        'Collect the variables for the geo-location
        '*****        
        If Not IsNothing(Session("HD_GEOLOCATION")) Then
            strGeoLocation = Session("HD_GEOLOCATION")
        End If

        ' Only the first request validates and locks; postbacks skip straight to the update
        ' branches below.
        If Not Page.IsPostBack Then

            '******
            'Check the querystring to determine which record to work with
            '******
            Dim blnRecordIsValid As Boolean = False
            ' Set when a record is closed or when the user lacks the manage right for its queue;
            ' either case sends the user to SystemMsg.aspx instead of the form.
            Dim blnShowSystemMsg As Boolean = False
            Dim intRecordID As Integer = 0
            Dim intRecordTypeID As Integer = 0
            If IsNumeric(Request.QueryString("dmode")) Then hdnDisplayMode.Value = Request.QueryString("dmode")

            ' A non-empty "bulkids" value selects batch mode; in that case any "recordid" query
            ' value is ignored.
            If Request.QueryString("bulkids") <> "" Then
                Dim aryItem() As String
                If IsNumeric(Request.QueryString("recordtypeid")) Then intRecordTypeID = Request.QueryString("recordtypeid")
                ' Split on commas, e.g. "12,abc,15" gives three items; "abc" fails IsNumeric and
                ' is skipped, and 12 and 15 are each checked against the record type.
                aryItem = Split(Request.QueryString("bulkids"), ",")
                ' The valid flag ends with the result of the last record that loaded. A security
                ' result of 0 exits at once with False, so one inaccessible id rejects the whole
                ' batch. A closed record exits with the message flag set. A record that fails to
                ' load leaves the flag as the previous item left it.
                For intReference = 0 To UBound(aryItem)

                    If IsNumeric(aryItem(intReference)) Then
                        intRecordID = aryItem(intReference)

                        ' Both values must be positive. A record type other than 1, 4 or 8 matches
                        ' no Case and leaves the flag unchanged, which ends at the denied page.
                        If (intRecordTypeID > 0 And intRecordID > 0) Then

                            Select Case intRecordTypeID
                                Case 1 'Call Records
                                    If oSecurityCheck.CheckCall(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) = 0 Then
                                        blnRecordIsValid = False
                                        Exit For
                                    Else
                                        oCallDetails.CallID = intRecordID
                                        If oCallDetails.GetCallDetails Then
                                            blnRecordIsValid = True
                                            If oCallDetails.CallStatusID = 9 Then
                                                '******
                                                'The Call is closed
                                                '******
                                                blnShowSystemMsg = True
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Case 4 'Problem Records
                                    If oSecurityCheck.CheckProblem(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) = 0 Then
                                        blnRecordIsValid = False
                                        Exit For
                                    Else
                                        oProblemDetails.ProblemID = intRecordID
                                        If oProblemDetails.GetProblemDetails Then
                                            blnRecordIsValid = True
                                            If oProblemDetails.ProblemStatusID = 9 Then
                                                '******
                                                'The Problem is closed
                                                '******
                                                blnShowSystemMsg = True
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Case 8 'Change Request Records
                                    If oSecurityCheck.CheckChangeRequest(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) = 0 Then
                                        blnRecordIsValid = False
                                        Exit For
                                    Else
                                        oChangeRequestDetails.ChangeRequestID = intRecordID
                                        If oChangeRequestDetails.GetChangeRequestDetails Then
                                            blnRecordIsValid = True
                                            If oChangeRequestDetails.ChangeRequestStatusID = 9 Then
                                                '******
                                                'The Change Request is closed
                                                '******
                                                blnShowSystemMsg = True
                                                Exit For
                                            End If
                                        End If
                                    End If

                            End Select
                        End If
                    End If
                Next
                ' Once the batch validates, the id list is kept for the postback, and only the
                ' first id is loaded again to build the title, the current-assignment label and
                ' the list selections. The later ids receive whatever the user picks for this
                ' first record.
                If blnRecordIsValid Then
                    hdnBulkIDs.Value = Request.QueryString("bulkids")
                    ' From here on intRecordID is the first batch item, e.g. "15,22" gives 15.
                    ' That id is written to recordid, locked below and passed to SystemMsg.aspx.
                    intRecordID = aryItem(0)
                    If (intRecordTypeID > 0 And intRecordID > 0) Then

                        Select Case intRecordTypeID
                            Case 1 'Call Records
                                If oSecurityCheck.CheckCall(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) = 0 Then
                                    blnRecordIsValid = False
                                Else
                                    oCallDetails.CallID = intRecordID
                                    If oCallDetails.GetCallDetails Then
                                        ' The title shows the whole HTML-encoded bulkids text
                                        ' after the record-type label, e.g. "Bulk [ <label> 15,22
                                        ' ]".
                                        LiteralTitle.Text = "Bulk [ " & oGlobalSettings.SysLabels("SysLabel2") & " " & HttpUtility.HtmlEncode(Request.QueryString("bulkids").ToString) & " ]"
                                        blnRecordIsValid = True
                                        If oCallDetails.CallStatusID = 9 Then
                                            '******
                                            'The Call is closed
                                            '******
                                            blnShowSystemMsg = True
                                        End If
                                    End If
                                End If
                            Case 4 'Problem Records
                                If oSecurityCheck.CheckProblem(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) = 0 Then
                                    blnRecordIsValid = False
                                Else
                                    oProblemDetails.ProblemID = intRecordID
                                    If oProblemDetails.GetProblemDetails Then
                                        LiteralTitle.Text = "Bulk [ " & oGlobalSettings.SysLabels("SysLabel33") & " " & HttpUtility.HtmlEncode(Request.QueryString("bulkids").ToString) & " ]"
                                        blnRecordIsValid = True
                                        If oProblemDetails.ProblemStatusID = 9 Then
                                            '******
                                            'The Problem is closed
                                            '******
                                            blnShowSystemMsg = True
                                        End If
                                    End If
                                End If
                            Case 8 'Change Request Records
                                If oSecurityCheck.CheckChangeRequest(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) = 0 Then
                                    blnRecordIsValid = False
                                Else
                                    oChangeRequestDetails.ChangeRequestID = intRecordID
                                    If oChangeRequestDetails.GetChangeRequestDetails Then
                                        LiteralTitle.Text = "Bulk [ " & oGlobalSettings.SysLabels("SysLabel41") & " " & HttpUtility.HtmlEncode(Request.QueryString("bulkids").ToString) & " ]"
                                        blnRecordIsValid = True
                                        If oChangeRequestDetails.ChangeRequestStatusID = 9 Then
                                            '******
                                            'The Change Request is closed
                                            '******
                                            blnShowSystemMsg = True
                                        End If
                                    End If
                                End If

                        End Select
                    End If
                End If
            Else
                ' Single-record mode needs numeric, positive recordid and recordtypeid values;
                ' otherwise the valid flag stays False and the user is sent to denied.aspx.
                If IsNumeric(Request.QueryString("recordid")) Then
                    intRecordID = Request.QueryString("recordid")

                    If IsNumeric(Request.QueryString("recordtypeid")) Then intRecordTypeID = Request.QueryString("recordtypeid")

                    If (intRecordTypeID > 0 And intRecordID > 0) Then

                        Select Case intRecordTypeID
                            Case 1 'Call Records
                                If oSecurityCheck.CheckCall(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) = 0 Then
                                    blnRecordIsValid = False
                                Else
                                    oCallDetails.CallID = intRecordID
                                    If oCallDetails.GetCallDetails Then
                                        ' Passes the session user id as the lock value; the lock
                                        ' functions store that value in the record's lock column,
                                        ' and Update_Click clears it by writing 0.
                                        Call Lock_Unlock_Call(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID)
                                        blnRecordIsValid = True
                                        If oCallDetails.CallStatusID = 9 Then
                                            '******
                                            'The Call is closed
                                            '******
                                            blnShowSystemMsg = True
                                        End If
                                    End If
                                End If
                            Case 4 'Problem Records
                                If oSecurityCheck.CheckProblem(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) = 0 Then
                                    blnRecordIsValid = False
                                Else
                                    oProblemDetails.ProblemID = intRecordID
                                    If oProblemDetails.GetProblemDetails Then
                                        Call Lock_Unlock_Problem(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID)
                                        blnRecordIsValid = True
                                        If oProblemDetails.ProblemStatusID = 9 Then
                                            '******
                                            'The Problem is closed
                                            '******
                                            blnShowSystemMsg = True
                                        End If
                                    End If
                                End If
                            Case 8 'Change Request Records
                                If oSecurityCheck.CheckChangeRequest(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID) = 0 Then
                                    blnRecordIsValid = False
                                Else
                                    oChangeRequestDetails.ChangeRequestID = intRecordID
                                    If oChangeRequestDetails.GetChangeRequestDetails Then
                                        Call Lock_Unlock_ChangeRequest(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID)
                                        blnRecordIsValid = True
                                        If oChangeRequestDetails.ChangeRequestStatusID = 9 Then
                                            '******
                                            'The Change Request is closed
                                            '******
                                            blnShowSystemMsg = True
                                        End If
                                    End If
                                End If
                        End Select

                    End If
                End If
            End If
            '******
            'The record is NOT valid transfer to the denied page
            '******     
            If Not (blnRecordIsValid) Then
                ' Server.Transfer ends the current request, so the checks and display below run
                ' only for a record that passed validation.
                Server.Transfer("denied.aspx")
            End If
            '******
            'CHECK if the user can manage the SRS record
            '******                        
            Select Case intRecordTypeID
                Case 1 'Call Record
                    If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, oCallDetails.QueueID) Then
                        If oSecurityProfile.ManageCalls = False Then
                            blnShowSystemMsg = True
                        End If
                    End If
                Case 4 'Problem Record
                    If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, oProblemDetails.QueueID) Then
                        If oSecurityProfile.ManageProblems = False Then
                            blnShowSystemMsg = True
                        End If
                    End If
                Case 8 'Change Request Record
                    If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, oChangeRequestDetails.QueueID) Then
                        If oSecurityProfile.ManageChangeRequests = False Then
                            blnShowSystemMsg = True
                        End If
                    End If
            End Select
            '******
            'The record is closed or the user can NOT manage it, transfer to the system message page
            '******            
            If blnShowSystemMsg Then
                ' Each record type has its own msgmode and id parameter on SystemMsg.aspx; only
                ' intRecordID is passed, which in batch mode is the first id even when a later one
                ' was closed.
                Select Case intRecordTypeID
                    Case 1 'Call Record
                        Server.Transfer("SystemMsg.aspx?msgmode=3&callid=" & intRecordID.ToString)
                    Case 4 'Problem Record
                        Server.Transfer("SystemMsg.aspx?msgmode=43&problemid=" & intRecordID.ToString)
                    Case 8 'Change Request Record
                        Server.Transfer("SystemMsg.aspx?msgmode=83&changerequestid=" & intRecordID.ToString)
                End Select
            End If


            Dim strAssignedTo As String = String.Empty
            ' These hidden fields are the only source of the record id and type that Update_Click
            ' sees on the postback.
            recordtypeid.Value = intRecordTypeID.ToString
            recordid.Value = intRecordID.ToString

            Select Case intRecordTypeID
                Case 1 'Call Record
                    ' The three list levels are filled from the record's own values. Level 1 gets
                    ' the session user for the restricted queue query, level 2 gets the record's
                    ' queue, and level 3 gets its queue and group. The last argument before the
                    ' user id selects the current value in each list.
                    Call Lock_Unlock_Call(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID)
                    Call Set_AssignmentList(1, 0, 0, oCallDetails.QueueID, intUserID)
                    Call Set_AssignmentList(2, oCallDetails.QueueID, 0, oCallDetails.SkillGroupID, intUserID)
                    Call Set_AssignmentList(3, oCallDetails.QueueID, oCallDetails.SkillGroupID, oCallDetails.UserID, intUserID)
                    ' Builds "Queue \\ Group \\ User", e.g. a record in queue "Desk" with no group
                    ' or user gives "Desk \\ Not Assigned \\ Not Assigned". The user counts as
                    ' unassigned only when both first and last names are empty.
                    If oCallDetails.QueueName <> "" Then
                        strAssignedTo = oCallDetails.QueueName
                    Else
                        strAssignedTo = "Not Assigned"
                    End If
                    If oCallDetails.SkillGroupName <> "" Then
                        strAssignedTo = strAssignedTo & " \\ " & oCallDetails.SkillGroupName
                    Else
                        strAssignedTo = strAssignedTo & " \\ Not Assigned"
                    End If
                    If oCallDetails.UserFirstName = "" And oCallDetails.UserLastName = "" Then
                        strAssignedTo = strAssignedTo & " \\ Not Assigned"
                    Else
                        strAssignedTo = strAssignedTo & " \\ " & oCallDetails.UserFullName
                    End If
                ' Same label-building steps as the call branch, using the problem record's fields
                ' and problem lock.
                Case 4 'Problem Record
                    Call Lock_Unlock_Problem(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID)
                    Call Set_AssignmentList(1, 0, 0, oProblemDetails.QueueID, intUserID)
                    Call Set_AssignmentList(2, oProblemDetails.QueueID, 0, oProblemDetails.SkillGroupID, intUserID)
                    Call Set_AssignmentList(3, oProblemDetails.QueueID, oProblemDetails.SkillGroupID, oProblemDetails.UserID, intUserID)
                    If oProblemDetails.QueueName <> "" Then
                        strAssignedTo = oProblemDetails.QueueName
                    Else
                        strAssignedTo = "Not Assigned"
                    End If
                    If oProblemDetails.SkillGroupName <> "" Then
                        strAssignedTo = strAssignedTo & " \\ " & oProblemDetails.SkillGroupName
                    Else
                        strAssignedTo = strAssignedTo & " \\ Not Assigned"
                    End If
                    If oProblemDetails.UserFirstName = "" And oProblemDetails.UserLastName = "" Then
                        strAssignedTo = strAssignedTo & " \\ Not Assigned"
                    Else
                        strAssignedTo = strAssignedTo & " \\ " & oProblemDetails.UserFullName
                    End If
                ' Same steps again for change requests, using the change request fields and lock.
                Case 8 'Change Request Record
                    Call Lock_Unlock_ChangeRequest(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID)
                    Call Set_AssignmentList(1, 0, 0, oChangeRequestDetails.QueueID, intUserID)
                    Call Set_AssignmentList(2, oChangeRequestDetails.QueueID, 0, oChangeRequestDetails.SkillGroupID, intUserID)
                    Call Set_AssignmentList(3, oChangeRequestDetails.QueueID, oChangeRequestDetails.SkillGroupID, oChangeRequestDetails.UserID, intUserID)
                    If oChangeRequestDetails.QueueName <> "" Then
                        strAssignedTo = oChangeRequestDetails.QueueName
                    Else
                        strAssignedTo = "Not Assigned"
                    End If
                    If oChangeRequestDetails.SkillGroupName <> "" Then
                        strAssignedTo = strAssignedTo & " \\ " & oChangeRequestDetails.SkillGroupName
                    Else
                        strAssignedTo = strAssignedTo & " \\ Not Assigned"
                    End If
                    If oChangeRequestDetails.UserFirstName = "" And oChangeRequestDetails.UserLastName = "" Then
                        strAssignedTo = strAssignedTo & " \\ Not Assigned"
                    Else
                        strAssignedTo = strAssignedTo & " \\ " & oChangeRequestDetails.UserFullName
                    End If
            End Select

            ' Encoded before display because the queue, group and user names come from stored
            ' data.
            lblAssignedTo.Text = HttpUtility.HtmlEncode(strAssignedTo)

            ' Only single-record mode sets the title here; batch mode already set a "Bulk [...]"
            ' title while reloading the first id.
            If hdnBulkIDs.Value = "" Then
                Select Case intRecordTypeID
                    Case 1 'Call Record
                        LiteralTitle.Text = "[ " & oGlobalSettings.SysLabels("SysLabel2") & " " & intRecordID.ToString & " ]"
                    Case 4 'Problem Record
                        LiteralTitle.Text = "[ " & oGlobalSettings.SysLabels("SysLabel33") & " " & intRecordID.ToString & " ]"
                    Case 8 'Change Request Record
                        LiteralTitle.Text = "[ " & oGlobalSettings.SysLabels("SysLabel41") & " " & intRecordID.ToString & " ]"
                End Select


            End If

            ' Binds the title now; the full Page.DataBind at the end of Page_Load binds everything
            ' else.
            LiteralTitle.DataBind()

        ElseIf hdnBulkIDs.Value <> "" Then
            '******
            'Bulk process here
            '******
            Dim aryItem() As String

            ' Batch postback: each stored id is written into recordid and handled by Update_Click
            ' as a single record, with the same record type and the same posted list values. An id
            ' that fails Can_AccessRecord transfers to denied.aspx and stops the loop, leaving the
            ' earlier ids already updated.
            aryItem = Split(hdnBulkIDs.Value, ",")
            For intReference = 0 To UBound(aryItem)

                ' CInt rejects a non-numeric item with an exception, unlike the IsNumeric filter
                ' used on the first request; ids pass through CInt so recordid holds the plain
                ' integer text.
                recordid.Value = CInt(aryItem(intReference)).ToString

                Call Update_Click()
            Next
        Else
            ' Single-record postback; the record id and type come from the hidden fields set on
            ' the first request.
            Call Update_Click()
        End If

        ' Runs on every request, including postbacks after the update has been written.
        Me.Page.DataBind()

    End Sub

    ''' <summary>
    ''' Fills one drop-down chosen by intAssignmentLevel: 1 queues, 2 active groups of queue
    ''' intParent1ID, 3 assignable users of queue intParent1ID and group intParent2ID. It adds a "{
    ''' Select Below }" item with value "0" first, then one item per row. It then selects the item
    ''' whose value equals intAssignmentValue when that value is non-zero and present. It returns
    ''' True whenever it completes.
    ''' </summary>
    Public Function Set_AssignmentList(ByVal intAssignmentLevel As Integer, ByVal intParent1ID As Integer, _
                              ByVal intParent2ID As Integer, ByVal intAssignmentValue As Integer, ByVal intSessionUserID As Integer) As Boolean
        Dim intReference As Integer = 0
        Dim intSelectedIndex As Integer = 0
        Dim strValueField As String = String.Empty
        Dim strDisplayField As String = String.Empty
        Dim strLastName As String = String.Empty

        Dim drAssignmentItem As SqlClient.SqlDataReader

        Select Case intAssignmentLevel
            Case 1
                ' With RestrictQueueAssignment set, level 1 lists only the active queues linked to
                ' intSessionUserID in tbl_QueueUsers; otherwise every active queue is listed.
                If oGlobalSettings.RestrictQueueAssignment Then
                    strSQL = "SELECT tbl_QueueUsers.QueueID, tbl_Queues.QueueName FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID WHERE UserID = " & intSessionUserID.ToString & " AND QueueStatus = 1 ORDER BY QueueName"
                Else
                    strSQL = "SELECT tbl_Queues.QueueID, tbl_Queues.QueueName From tbl_Queues WHERE QueueStatus = 1 ORDER BY QueueName"
                End If
                strValueField = "QueueID"
                strDisplayField = "QueueName"
            Case 2
                ' Level 2 lists only active groups (GroupStatus = 1) linked to the given queue,
                ' ordered by group name; the value is GroupID and the text is GroupName.
                strSQL = "SELECT DISTINCT tbl_QueueGroups.QueueID, tbl_QueueGroups.GroupID, tbl_Groups.GroupName, tbl_Groups.GroupStatus " & _
                            "From tbl_QueueGroups INNER JOIN tbl_Groups ON tbl_QueueGroups.GroupID = tbl_Groups.GroupID " & _
                            "WHERE QueueID = " & intParent1ID.ToString & " AND GroupStatus = 1 ORDER BY GroupName"
                strValueField = "GroupID"
                strDisplayField = "GroupName"
            Case 3
                ' Level 3 lists only users flagged CanBeAssignedJobs = 1 for the given queue and
                ' group, ordered by last name but shown as first name then last name.
                strSQL = "SELECT DISTINCT tbl_QueueGroupUsers.QueueID, tbl_QueueGroupUsers.GroupID, tbl_QueueGroupUsers.UserID, tbl_Users.Username, " & _
                                    "tbl_Users.FirstName, tbl_Users.LastName, tbl_Users.CanBeAssignedJobs " & _
                                        "From tbl_QueueGroupUsers INNER JOIN tbl_Users ON tbl_QueueGroupUsers.UserID = tbl_Users.UserID " & _
                                            "WHERE QueueID = " & intParent1ID.ToString & " AND GroupID = " & intParent2ID.ToString & " AND CanBeAssignedJobs = 1 ORDER BY LastName"
                strValueField = "UserID"
                strDisplayField = "FirstName"
                strLastName = "LastName"
        End Select

        ' The reader stays open through the fill loop below and is closed after the Select.
        drAssignmentItem = (New SqlDatabase(strConnect)).ExecuteReader(CommandType.Text, strSQL)

        intReference = 0

        Select Case intAssignmentLevel
            Case 1
                ' The "0" placeholder means unassigned: when it is posted back, Update_Click
                ' writes 0 to that column and resolves the name to "Not Assigned".
                lstQueue.Items.Add(New ListItem("{ Select Below }", "0"))
                Do While drAssignmentItem.Read()
                    intReference = intReference + 1
                    lstQueue.Items.Add(New ListItem(drAssignmentItem(strDisplayField), drAssignmentItem(strValueField)))
                Loop
                ' Only the queue list is bound here; its items were added by hand, and
                ' Page.DataBind later binds the whole page anyway.
                lstQueue.DataBind()
                If intAssignmentValue <> 0 Then
                    ' E.g. intAssignmentValue 7 looks up value "7"; if no item has it, FindByValue
                    ' returns Nothing, IndexOf gives -1, and the placeholder stays selected.
                    intSelectedIndex = lstQueue.Items.IndexOf(lstQueue.Items.FindByValue(intAssignmentValue.ToString))
                    If intSelectedIndex <> -1 Then
                        lstQueue.SelectedIndex = intSelectedIndex
                    End If
                End If
            Case 2
                lstSkillGroup.Items.Add(New ListItem("{ Select Below }", "0"))
                Do While drAssignmentItem.Read()
                    intReference = intReference + 1
                    lstSkillGroup.Items.Add(New ListItem(drAssignmentItem(strDisplayField), drAssignmentItem(strValueField)))
                Loop
                If intAssignmentValue <> 0 Then
                    intSelectedIndex = lstSkillGroup.Items.IndexOf(lstSkillGroup.Items.FindByValue(intAssignmentValue.ToString))
                    If intSelectedIndex <> -1 Then
                        lstSkillGroup.SelectedIndex = intSelectedIndex
                    End If
                End If
            Case 3
                lstUser.Items.Add(New ListItem("{ Select Below }", "0"))
                Dim strFullName As String
                Do While drAssignmentItem.Read()
                    intReference = intReference + 1
                    strFullName = ""
                    ' Null names are skipped: first name only gives the first name, while last
                    ' name only gives a leading space followed by the last name.
                    If drAssignmentItem(strDisplayField) IsNot DBNull.Value Then
                        strFullName = drAssignmentItem(strDisplayField)
                    End If
                    If drAssignmentItem(strLastName) IsNot DBNull.Value Then
                        strFullName = strFullName & " " & drAssignmentItem(strLastName)
                    End If
                    lstUser.Items.Add(New ListItem(strFullName, drAssignmentItem(strValueField)))
                Loop
                If intAssignmentValue <> 0 Then
                    intSelectedIndex = lstUser.Items.IndexOf(lstUser.Items.FindByValue(intAssignmentValue.ToString))
                    If intSelectedIndex <> -1 Then
                        lstUser.SelectedIndex = intSelectedIndex
                    End If
                End If

        End Select

        ' Closing the reader releases its connection before the next list level opens a new one.
        drAssignmentItem.Close()
        drAssignmentItem = Nothing

        Return True
    End Function
    ''' <summary>
    ''' Reads the record's current queue, group and user ids and display names into the ByRef
    ''' parameters. The LEFT OUTER JOINs keep the row even when any of the three is unset, and those
    ''' nulls become 0 or "Not Assigned". When no row matches, only strUserFullName changes (to
    ''' empty) and the other outputs keep the caller's values.
    ''' </summary>
    Public Sub Get_RecordAssignment(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByRef intQueueID As Integer, _
                    ByRef strQueueName As String, ByRef intSkillGroupID As Integer, ByRef strSkillGroupName As String, _
                    ByRef intUserID As Integer, ByRef strUserFullName As String)

        Dim intReference As Integer = 0

        Dim cnCommand As New SqlDatabase(strConnect)
        Dim drCallDataItem As SqlClient.SqlDataReader

        ' Only types 1, 4 and 8 build a query; the type decides both the table and the id column
        ' in the WHERE clause.
        Select Case intRecordTypeID
            Case 1 'Call Records
                strSQL = "SELECT tbl_Calls.QueueID, tbl_Calls.GroupID, tbl_Calls.UserID, tbl_Queues.QueueName, tbl_Groups.GroupName, " & _
                "tbl_Users.FirstName, tbl_Users.LastName FROM tbl_Calls LEFT OUTER JOIN tbl_Queues ON tbl_Calls.QueueID = tbl_Queues.QueueID " & _
                "LEFT OUTER JOIN tbl_Groups ON tbl_Calls.GroupID = tbl_Groups.GroupID " & _
                "LEFT OUTER JOIN tbl_Users ON tbl_Calls.UserID = tbl_Users.UserID WHERE CallID = " & intRecordID.ToString
            Case 4 'Problem Records
                strSQL = "SELECT tbl_Problems.QueueID, tbl_Problems.GroupID, tbl_Problems.UserID, tbl_Queues.QueueName, tbl_Groups.GroupName, " & _
                "tbl_Users.FirstName, tbl_Users.LastName FROM tbl_Problems LEFT OUTER JOIN tbl_Queues ON tbl_Problems.QueueID = tbl_Queues.QueueID " & _
                "LEFT OUTER JOIN tbl_Groups ON tbl_Problems.GroupID = tbl_Groups.GroupID " & _
                "LEFT OUTER JOIN tbl_Users ON tbl_Problems.UserID = tbl_Users.UserID WHERE ProblemID = " & intRecordID.ToString
            Case 8 'Change Request Records
                strSQL = "SELECT tbl_ChangeRequests.QueueID, tbl_ChangeRequests.GroupID, tbl_ChangeRequests.UserID, tbl_Queues.QueueName, " & _
               "tbl_Groups.GroupName, tbl_Users.FirstName, tbl_Users.LastName FROM tbl_ChangeRequests LEFT OUTER JOIN tbl_Queues ON tbl_ChangeRequests.QueueID = tbl_Queues.QueueID " & _
               "LEFT OUTER JOIN tbl_Groups ON tbl_ChangeRequests.GroupID = tbl_Groups.GroupID " & _
               "LEFT OUTER JOIN tbl_Users ON tbl_ChangeRequests.UserID = tbl_Users.UserID WHERE ChangeRequestID = " & intRecordID.ToString
        End Select

        'Execute Command
        drCallDataItem = cnCommand.ExecuteReader(CommandType.Text, strSQL)

        intReference = 0
        ' Cleared before reading so that a missing row leaves an empty user name instead of
        ' whatever the caller passed in.
        strUserFullName = String.Empty
        ' Filtered by the record id, so a single row is read; if several rows came back, the last
        ' one would set the outputs.
        Do While drCallDataItem.Read()
            intReference = intReference + 1

            If drCallDataItem("QueueID") IsNot DBNull.Value Then
                intQueueID = drCallDataItem("QueueID")
            Else
                intQueueID = 0
            End If

            If drCallDataItem("GroupID") IsNot DBNull.Value Then
                intSkillGroupID = drCallDataItem("GroupID")
            Else
                intSkillGroupID = 0
            End If

            If drCallDataItem("UserID") IsNot DBNull.Value Then
                intUserID = drCallDataItem("UserID")
            Else
                intUserID = 0
            End If

            If drCallDataItem("QueueName") IsNot DBNull.Value Then
                strQueueName = drCallDataItem("QueueName")
            Else
                strQueueName = "Not Assigned"
            End If

            If drCallDataItem("GroupName") IsNot DBNull.Value Then
                strSkillGroupName = drCallDataItem("GroupName")
            Else
                strSkillGroupName = "Not Assigned"
            End If

            ' The name is built only when FirstName is present: a null first name gives "Not
            ' Assigned" even when a last name exists. Update_Click compares this text with
            ' Get_UserFullName's result.
            If drCallDataItem("FirstName") IsNot DBNull.Value Then
                strUserFullName = drCallDataItem("FirstName")
                If drCallDataItem("LastName") IsNot DBNull.Value Then
                    strUserFullName = strUserFullName & " " & drCallDataItem("LastName")
                End If
            Else
                strUserFullName = "Not Assigned"
            End If

        Loop

        drCallDataItem.Close()
        drCallDataItem = Nothing
        cnCommand = Nothing

    End Sub
    ''' <summary>
    ''' Applies the posted assignment to the record named by the hidden fields. It checks access,
    ''' captures the old assignment, reads the new ids and resolves their names. It then updates the
    ''' record, writes an audit row for each level whose name changed, may queue an alert, and
    ''' clears the lock. Batch mode calls it once per id with the same posted values.
    ''' </summary>
    Public Sub Update_Click()
        '******
        'Initialize variables
        '******        
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intSiteIdentifier As Integer = 0
        Dim intNewQueueID As Integer = 0
        Dim intOldQueueID As Integer = 0
        Dim intNewSkillGroupID As Integer = 0
        Dim intOldSkillGroupID As Integer = 0
        Dim intNewUserID As Integer = 0
        Dim intOldUserID As Integer = 0
        ' This local hides the class-level strSQL for the UPDATE text; the Get_*Name functions
        ' called below still overwrite the class field.
        Dim strSQL As String = String.Empty
        Dim strQueueName As String = String.Empty
        Dim strSkillGroupName As String = String.Empty
        Dim strUserFullName As String = String.Empty
        Dim intLoggedInUserID As Integer = 0
        Dim strNewValue As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strMessage As String = String.Empty
        'Initialize Objects
        Dim objQueues As New AlreRen.belroLor.Library.QueueDetails
        objQueues.ConnectionString = strConnect
        Dim objMailUtil As New AlreRen.belroLor.Library.MailUtil
        objMailUtil.ConnectionString = strConnect

        '******
        'Set the UserID for the Audit Log
        '******
        intLoggedInUserID = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID
        '******
        'Check the hidden fields to determine which record to work with
        '******
        intRecordID = recordid.Value
        intRecordTypeID = recordtypeid.Value
        If Not Can_AccessRecord(intRecordID, intRecordTypeID, intLoggedInUserID) Then
            Server.Transfer("denied.aspx")
        End If
        Dim strComments As String
        strComments = Request.Form("txtComments")

        ' Update_Click starts these ids at 0 and the names empty, so a record with no matching row
        ' is treated as fully unassigned except for the queue and group names, which stay empty.
        Call Get_RecordAssignment(intRecordID, intRecordTypeID, intOldQueueID, strQueueName, intOldSkillGroupID, _
                                strSkillGroupName, intOldUserID, strUserFullName)

        ' Copies the old values into the "1" snapshot for the record type; only its names are used
        ' in the comparisons below.
        Select Case intRecordTypeID
            Case 1 'Call Records
                oCallDetails1.QueueID = intOldQueueID
                oCallDetails1.QueueName = strQueueName
                oCallDetails1.SkillGroupID = intOldSkillGroupID
                oCallDetails1.SkillGroupName = strSkillGroupName
                oCallDetails1.UserID = intOldUserID
                oCallDetails1.UserFullName = strUserFullName
            Case 4 'Problem Records
                oProblemDetails1.QueueID = intOldQueueID
                oProblemDetails1.QueueName = strQueueName
                oProblemDetails1.SkillGroupID = intOldSkillGroupID
                oProblemDetails1.SkillGroupName = strSkillGroupName
                oProblemDetails1.UserID = intOldUserID
                oProblemDetails1.UserFullName = strUserFullName
            Case 8 'Change Request Records
                oChangeRequestDetails1.QueueID = intOldQueueID
                oChangeRequestDetails1.QueueName = strQueueName
                oChangeRequestDetails1.SkillGroupID = intOldSkillGroupID
                oChangeRequestDetails1.SkillGroupName = strSkillGroupName
                oChangeRequestDetails1.UserID = intOldUserID
                oChangeRequestDetails1.UserFullName = strUserFullName
        End Select
        ' A non-numeric or missing value becomes 0, the same as the "{ Select Below }"
        ' placeholder, and 0 is written to the record as unassigned.
        If IsNumeric(lstQueue.Value) Then
            intNewQueueID = lstQueue.Value
        Else
            intNewQueueID = 0
        End If
        If IsNumeric(Request.Form("lstSkillGroup")) Then
            intNewSkillGroupID = Request.Form("lstSkillGroup")
        Else
            intNewSkillGroupID = 0
        End If
        If IsNumeric(Request.Form("lstUser")) Then
            intNewUserID = Request.Form("lstUser")
        Else
            intNewUserID = 0
        End If

        ' Raises 2 to the site id, e.g. site 3 gives 8 and site 0 gives 1. The ^ operator yields a
        ' Double that is converted to Integer on assignment, and the result goes into
        ' SysReplication.
        intSiteIdentifier = 2 ^ intSiteID


        Dim sqlDB As New SqlDatabase(strConnect)
        Select Case intRecordTypeID
            Case 1 'Call Records
                '******
                'Return the new label values
                '******
                oCallDetails2.QueueName = Get_QueueName(intNewQueueID)
                oCallDetails2.SkillGroupName = Get_SkillGroupName(intNewSkillGroupID)
                oCallDetails2.UserFullName = Get_UserFullName(intNewUserID)
                ' All three columns and SysReplication are rewritten even when the user changed
                ' nothing.
                strSQL = "UPDATE tbl_Calls Set SysReplication = " & intSiteIdentifier.ToString & ", QueueID = " & intNewQueueID.ToString & ", GroupID = " & intNewSkillGroupID.ToString & _
                            ", UserID = " & intNewUserID.ToString & " WHERE CallID = " & intRecordID.ToString
                sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)
                '******
                'Insert row in Audit Log
                '******                                
                Dim objCallAction As New AlreRen.belroLor.Library.ActionDetails
                objCallAction.ConnectionString = strConnect
                ' Compared by display name rather than id, e.g. old "Not Assigned" and new "Desk"
                ' write one row "<label> changed from Not Assigned to Desk". Each row passes the
                ' record id, the site id, a per-level code (8, 9 and 10 for calls), the logged-in
                ' user, the same subject and the comments.
                If oCallDetails1.QueueName <> oCallDetails2.QueueName Then
                    strNewValue = oGlobalSettings.SysLabels("SysLabel8") & " changed from " & oCallDetails1.QueueName & " to " & oCallDetails2.QueueName
                    Call objCallAction.Update_AuditLog(intRecordID, 0, intSiteID, 8, _
                                            intLoggedInUserID, strNewValue, "", "", "", "", "Help Desk Notification", strComments, "", 0, 0, 1, 1, strGeoLocation)
                End If
                If oCallDetails1.SkillGroupName <> oCallDetails2.SkillGroupName Then
                    strNewValue = oGlobalSettings.SysLabels("SysLabel9") & " changed from " & oCallDetails1.SkillGroupName & " to " & oCallDetails2.SkillGroupName
                    Call objCallAction.Update_AuditLog(intRecordID, 0, intSiteID, 9, _
                                            intLoggedInUserID, strNewValue, "", "", "", "", "Help Desk Notification", strComments, "", 0, 0, 1, 1, strGeoLocation)
                End If
                If oCallDetails1.UserFullName <> oCallDetails2.UserFullName Then
                    strNewValue = oGlobalSettings.SysLabels("SysLabel20") & " changed from " & oCallDetails1.UserFullName & " to " & oCallDetails2.UserFullName
                    Call objCallAction.Update_AuditLog(intRecordID, 0, intSiteID, 10, _
                                            intLoggedInUserID, strNewValue, "", "", "", "", "Help Desk Notification", strComments, "", 0, 0, 1, 1, strGeoLocation)
                End If

                ' The alert needs a new user and a new queue as well as the checked box; the new
                ' group may be 0.
                If intNewUserID <> 0 And intNewQueueID <> 0 And cbNotifyonClose.Checked Then
                    '******
                    'Add new audit record for the QUEUE ASSIGNMENT ALERT (Type 25, ActionID 1 = Email)
                    '******
                    objQueues.QueueID = intNewQueueID
                    If objQueues.GetQueueDetails Then
                        ' An empty queue template gives an empty subject; otherwise the tag is
                        ' appended, e.g. template "New call", prefix "[", suffix "]" and id 42
                        ' give "New call [42]".
                        If objQueues.CAASubject <> "" Then
                            strSubject = objQueues.CAASubject & " " & oGlobalSettings.CallTagPrefix & intRecordID.ToString & oGlobalSettings.CallTagSuffix
                        Else
                            strSubject = ""
                        End If
                        strMessage = objQueues.CAAMessage

                        ' Placeholders in the subject and message are filled only when the mail
                        ' helper can load the record's details; otherwise the template text stays
                        ' unparsed.
                        If objMailUtil.GetCallDetails(intRecordID) Then
                            strSubject = objMailUtil.ParseMailText(strSubject, intRegionID, True)
                            strMessage = objMailUtil.ParseMailText(strMessage, intRegionID, True)
                        End If

                        ' Start 1 and count -1 replace every occurrence, and CompareMethod.Text
                        ' matches the placeholder regardless of case.
                        strMessage = Replace(strMessage, "[ASSIGNMENTALERTCOMMENTS]", strComments, 1, -1, CompareMethod.Text)
                        strNewValue = oGlobalSettings.SysLabels("SysLabel1") & " assignment alert"
                        ' The alert goes into the audit log with the new user's email from the "2"
                        ' snapshot as recipient and the parsed subject and message.
                        Call objCallAction.Update_AuditLog(intRecordID, 0, intSiteID, 25, _
                                        1, strNewValue, "", oCallDetails2.UserEmail, "", "", strSubject, strMessage, "", 0, 0, 1, 1, strGeoLocation)
                    End If
                End If
                objCallAction = Nothing
                ' Clears the lock by writing 0, after the update and audit rows, whether or not
                ' anything changed.
                Call Lock_Unlock_Call(intRecordID, 0)
            ' The problem branch mirrors the call branch. It uses tbl_Problems,
            ' ProblemActionDetails, codes 100 to 102 for the three levels and 138 for the alert,
            ' and the problem mail templates and tags.
            Case 4 'Problem Records
                '******
                'Return the new label values
                '******
                oProblemDetails2.QueueName = Get_QueueName(intNewQueueID)
                oProblemDetails2.SkillGroupName = Get_SkillGroupName(intNewSkillGroupID)
                oProblemDetails2.UserFullName = Get_UserFullName(intNewUserID)
                strSQL = "UPDATE tbl_Problems Set SysReplication = " & intSiteIdentifier.ToString & ", QueueID = " & intNewQueueID.ToString & ", GroupID = " & intNewSkillGroupID.ToString & _
                            ", UserID = " & intNewUserID.ToString & " WHERE ProblemID = " & intRecordID.ToString
                sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)
                '******
                'Insert row in Audit Log
                '******                
                Dim objProblemAction As New AlreRen.belroLor.Library.ProblemActionDetails
                objProblemAction.ConnectionString = strConnect
                If oProblemDetails1.QueueName <> oProblemDetails2.QueueName Then
                    strNewValue = oGlobalSettings.SysLabels("SysLabel8") & " changed from " & oProblemDetails1.QueueName & " to " & oProblemDetails2.QueueName
                    Call objProblemAction.Update_AuditLog(intRecordID, 0, intSiteID, 100, _
                                            intLoggedInUserID, strNewValue, "", "", "", "", "Help Desk Notification", strComments, "", 0, 0, 1, 1, strGeoLocation)
                End If
                If oProblemDetails1.SkillGroupName <> oProblemDetails2.SkillGroupName Then
                    strNewValue = oGlobalSettings.SysLabels("SysLabel9") & " changed from " & oProblemDetails1.SkillGroupName & " to " & oProblemDetails2.SkillGroupName
                    Call objProblemAction.Update_AuditLog(intRecordID, 0, intSiteID, 101, _
                                            intLoggedInUserID, strNewValue, "", "", "", "", "Help Desk Notification", strComments, "", 0, 0, 1, 1, strGeoLocation)
                End If
                If oProblemDetails1.UserFullName <> oProblemDetails2.UserFullName Then
                    strNewValue = oGlobalSettings.SysLabels("SysLabel20") & " changed from " & oProblemDetails1.UserFullName & " to " & oProblemDetails2.UserFullName
                    Call objProblemAction.Update_AuditLog(intRecordID, 0, intSiteID, 102, _
                                            intLoggedInUserID, strNewValue, "", "", "", "", "Help Desk Notification", strComments, "", 0, 0, 1, 1, strGeoLocation)
                End If
                If intNewUserID <> 0 And intNewQueueID <> 0 And cbNotifyonClose.Checked Then
                    '******
                    'Add new audit record for the QUEUE ASSIGNMENT ALERT (Type 138, ActionID 1 = Email)
                    '******
                    objQueues.QueueID = intNewQueueID
                    If objQueues.GetQueueDetails Then
                        If objQueues.ProblemPAASubject <> "" Then
                            strSubject = objQueues.ProblemPAASubject & " " & oGlobalSettings.ProblemTagPrefix & intRecordID.ToString & oGlobalSettings.ProblemTagSuffix
                        Else
                            strSubject = ""
                        End If
                        strMessage = objQueues.ProblemPAAMessage

                        ' Problem templates are parsed with the problem-specific helper calls; the
                        ' comments placeholder is replaced the same way as for calls.
                        If objMailUtil.GetProblemDetails(intRecordID) Then
                            strSubject = objMailUtil.ParseProblemMailText(strSubject, intRegionID, True)
                            strMessage = objMailUtil.ParseProblemMailText(strMessage, intRegionID, True)
                        End If

                        strMessage = Replace(strMessage, "[ASSIGNMENTALERTCOMMENTS]", strComments, 1, -1, CompareMethod.Text)
                        strNewValue = oGlobalSettings.SysLabels("SysLabel33") & " assignment alert"
                        Call objProblemAction.Update_AuditLog(intRecordID, 0, intSiteID, 138, _
                                        1, strNewValue, "", oProblemDetails2.UserEmail, "", "", strSubject, strMessage, "", 0, 0, 1, 1, strGeoLocation)
                    End If

                End If
                objProblemAction = Nothing
                Call Lock_Unlock_Problem(intRecordID, 0)
            ' The change request branch mirrors the call branch. It uses tbl_ChangeRequests,
            ' ChangeRequestActionDetails, codes 206 to 208 for the levels and 247 for the alert,
            ' and the change request templates and tags.
            Case 8 'Change Request Records
                oChangeRequestDetails2.QueueName = Get_QueueName(intNewQueueID)
                oChangeRequestDetails2.SkillGroupName = Get_SkillGroupName(intNewSkillGroupID)
                oChangeRequestDetails2.UserFullName = Get_UserFullName(intNewUserID)
                strSQL = "UPDATE tbl_ChangeRequests Set SysReplication = " & intSiteIdentifier.ToString & ", QueueID = " & intNewQueueID.ToString & ", GroupID = " & intNewSkillGroupID.ToString & _
                            ", UserID = " & intNewUserID.ToString & " WHERE ChangeRequestID = " & intRecordID.ToString
                sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)
                '******
                'Insert row in Audit Log
                '******
                Dim objChangeRequestAction As New AlreRen.belroLor.Library.ChangeRequestActionDetails
                objChangeRequestAction.ConnectionString = strConnect
                If oChangeRequestDetails1.QueueName <> oChangeRequestDetails2.QueueName Then
                    strNewValue = oGlobalSettings.SysLabels("SysLabel8") & " changed from " & oChangeRequestDetails1.QueueName & " to " & oChangeRequestDetails2.QueueName
                    Call objChangeRequestAction.Update_AuditLog(intRecordID, 0, intSiteID, 206, _
                                            intLoggedInUserID, strNewValue, "", "", "", "", "Help Desk Notification", strComments, "", 0, 0, 1, 1, strGeoLocation)
                End If
                If oChangeRequestDetails1.SkillGroupName <> oChangeRequestDetails2.SkillGroupName Then
                    strNewValue = oGlobalSettings.SysLabels("SysLabel9") & " changed from " & oChangeRequestDetails1.SkillGroupName & " to " & oChangeRequestDetails2.SkillGroupName
                    Call objChangeRequestAction.Update_AuditLog(intRecordID, 0, intSiteID, 207, _
                                            intLoggedInUserID, strNewValue, "", "", "", "", "Help Desk Notification", strComments, "", 0, 0, 1, 1, strGeoLocation)
                End If
                If oChangeRequestDetails1.UserFullName <> oChangeRequestDetails2.UserFullName Then
                    strNewValue = oGlobalSettings.SysLabels("SysLabel20") & " changed from " & oChangeRequestDetails1.UserFullName & " to " & oChangeRequestDetails2.UserFullName
                    Call objChangeRequestAction.Update_AuditLog(intRecordID, 0, intSiteID, 208, _
                                            intLoggedInUserID, strNewValue, "", "", "", "", "Help Desk Notification", strComments, "", 0, 0, 1, 1, strGeoLocation)
                End If
                If intNewUserID <> 0 And intNewQueueID <> 0 And cbNotifyonClose.Checked Then
                    '******
                    'Add new audit record for the QUEUE ASSIGNMENT ALERT (Type 247, ActionID 1 = Email)
                    '******
                    objQueues.QueueID = intNewQueueID
                    If objQueues.GetQueueDetails Then
                        If objQueues.ChangeRequestCRAASubject <> "" Then
                            strSubject = objQueues.ChangeRequestCRAASubject & " " & oGlobalSettings.ChangeRequestTagPrefix & intRecordID.ToString & oGlobalSettings.ChangeRequestTagSuffix
                        Else
                            strSubject = ""
                        End If
                        strMessage = objQueues.ChangeRequestCRAAMessage

                        ' Change request templates are parsed only when the mail helper loads that
                        ' record's details.
                        If objMailUtil.GetChangeRequestDetails(intRecordID) Then
                            strSubject = objMailUtil.ParseChangeRequestMailText(strSubject, intRegionID, True)
                            strMessage = objMailUtil.ParseChangeRequestMailText(strMessage, intRegionID, True)
                        End If

                        strMessage = Replace(strMessage, "[ASSIGNMENTALERTCOMMENTS]", strComments, 1, -1, CompareMethod.Text)
                        strNewValue = oGlobalSettings.SysLabels("SysLabel41") & " assignment alert"
                        Call objChangeRequestAction.Update_AuditLog(intRecordID, 0, intSiteID, 247, _
                                        1, strNewValue, "", oChangeRequestDetails2.UserEmail, "", "", strSubject, strMessage, "", 0, 0, 1, 1, strGeoLocation)
                    End If

                End If
                objChangeRequestAction = Nothing
                ' Unlocks the change request with 0, as the other branches do for their records.
                Call Lock_Unlock_ChangeRequest(intRecordID, 0)
        End Select
        sqlDB = Nothing
        objQueues = Nothing
    End Sub
    ''' <summary>
    ''' Returns "Not Assigned" when no row matches, which includes id 0, and an empty string when
    ''' the queue exists but its name is null.
    ''' </summary>
    Public Function Get_QueueName(ByVal intQueueID As Integer) As String

        Dim strQueueName As String = String.Empty
        strQueueName = "Not Assigned"
        '******
        'Return the new label values
        '******
        Dim sqlDB As New SqlDatabase(strConnect)
        strSQL = "SELECT QueueName From tbl_Queues Where QueueID = " & intQueueID.ToString
        Dim drItem As SqlClient.SqlDataReader = sqlDB.ExecuteReader(CommandType.Text, strSQL)
        If drItem.Read() Then
            If drItem("QueueName") IsNot DBNull.Value Then
                strQueueName = drItem("QueueName")
            Else
                strQueueName = String.Empty
            End If
        End If
        drItem.Close()
        drItem = Nothing

        Return strQueueName

    End Function
    ''' <summary>
    ''' Same rules as Get_QueueName for groups: no row gives "Not Assigned", and a null GroupName
    ''' gives an empty string.
    ''' </summary>
    Public Function Get_SkillGroupName(ByVal intSkillGroupID As Integer) As String

        Dim strSkillGroupName As String = String.Empty
        strSkillGroupName = "Not Assigned"
        '******
        'Return the new label values
        '******
        Dim sqlDB As New SqlDatabase(strConnect)
        strSQL = "SELECT GroupName From tbl_Groups Where GroupID = " & intSkillGroupID.ToString
        Dim drItem As SqlClient.SqlDataReader = sqlDB.ExecuteReader(CommandType.Text, strSQL)
        If drItem.Read() Then
            If drItem("GroupName") IsNot DBNull.Value Then
                strSkillGroupName = drItem("GroupName")
            Else
                strSkillGroupName = String.Empty
            End If
        End If
        drItem.Close()
        drItem = Nothing

        Return strSkillGroupName
    End Function
    ''' <summary>
    ''' No row gives "Not Assigned". For a matching user, the name is rebuilt from the non-null
    ''' parts: both null gives empty, first only gives the first name, and last only gives a leading
    ''' space followed by the last name.
    ''' </summary>
    Public Function Get_UserFullName(ByVal intUserID As Integer) As String

        Dim strUserFullName As String = String.Empty
        strUserFullName = "Not Assigned"
        '******
        'Return the new label values
        '******
        Dim sqlDB As New SqlDatabase(strConnect)
        strSQL = "SELECT FirstName, LastName From tbl_Users Where UserID = " & intUserID.ToString
        Dim drItem As SqlClient.SqlDataReader = sqlDB.ExecuteReader(CommandType.Text, strSQL)
        If drItem.Read() Then
            strUserFullName = String.Empty
            If drItem("FirstName") IsNot DBNull.Value Then
                strUserFullName = drItem("FirstName")
            End If
            If drItem("LastName") IsNot DBNull.Value Then
                strUserFullName = strUserFullName & " " & drItem("LastName")
            End If
        End If
        drItem.Close()
        drItem = Nothing

        Return strUserFullName
    End Function
    ''' <summary>
    ''' A non-positive id or an unknown record type denies access; otherwise a non-zero result from
    ''' the matching SecurityCheck call allows it, which is the same rule Page_Load applies.
    ''' </summary>
    Private Function Can_AccessRecord(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intUserID As Integer) As Boolean
        If intRecordID <= 0 Then Return False
        Select Case intRecordTypeID
            Case 1 'Call Records
                Return oSecurityCheck.CheckCall(intRecordID, intUserID) <> 0
            Case 4 'Problem Records
                Return oSecurityCheck.CheckProblem(intRecordID, intUserID) <> 0
            Case 8 'Change Request Records
                Return oSecurityCheck.CheckChangeRequest(intRecordID, intUserID) <> 0
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Writes intStatus into CallLocked. Page_Load passes the session user id to lock the call, and
    ''' Update_Click passes 0 to release it. It returns True whenever the update runs without an
    ''' exception.
    ''' </summary>
    Public Function Lock_Unlock_Call(ByVal intCallID As Integer, ByVal intStatus As Integer) As Boolean
        Dim sqlDB As New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_Calls SET CallLocked = " & intStatus.ToString & " WHERE CallID = " & intCallID.ToString
        sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)
        Return True
    End Function
    ''' <summary>
    ''' Same lock scheme for problems, storing the user id or 0 in ProblemLocked.
    ''' </summary>
    Public Function Lock_Unlock_Problem(ByVal intProblemID As Integer, ByVal intStatus As Integer) As Boolean
        Dim sqlDB As New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_Problems SET ProblemLocked = " & intStatus.ToString & " WHERE ProblemID = " & intProblemID.ToString
        sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)
        Return True
    End Function
    ''' <summary>
    ''' Same lock scheme for change requests, storing the user id or 0 in ChangeRequestLocked.
    ''' </summary>
    Public Function Lock_Unlock_ChangeRequest(ByVal intChangeRequestID As Integer, ByVal intStatus As Integer) As Boolean
        Dim sqlDB As New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = " & intStatus.ToString & " WHERE ChangeRequestID = " & intChangeRequestID.ToString
        sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)
        Return True
    End Function


End Class
