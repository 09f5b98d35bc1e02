' Edits a single call record. On the first request it checks the user's access to the call, copies
' the stored call into hidden fields and visible controls, and reads those hidden fields back as
' defaults. It then fills the cascading assignment lists (queue, then group, then user), the
' priority list and the three-level key lists, with the stored values preselected. On postback it
' checks access again, loads the stored call as a baseline and builds an updated copy from the
' posted fields. It writes one audit-log entry per changed field and then saves. The hidden fields
' are the state shared between GetCallDetails, the defaults in Page_Load and SetCallDetails.
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Public Class manage_call_lite10
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Supplies the connection string, site ID, SysLabels text and the RestrictQueueAssignment flag
    ''' used throughout the page; strConnect on the next line depends on it being initialised first.
    ''' </summary>
    Public oGlobalSettings As New GlobalSettings
    Dim strConnect As String = oGlobalSettings.ConnectionString

    ''' <summary>
    ''' Gets its connection string in Page_Load before RunCheck is called, and is used again by
    ''' SetCallDetails to re-check access on each save.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Stays 0 until Page_Load runs, becomes -1 when RunCheck fails, and must be positive for any
    ''' loading or saving to happen; it is also the acting user written to every audit entry.
    ''' </summary>
    Private intReqUserID As Integer = 0
    ''' <summary>
    ''' Set only on the authorised path and passed to every audit-log entry written by
    ''' SetCallDetails.
    ''' </summary>
    Private intSiteID As Integer = 0
    ''' <summary>
    ''' Created only after the security check passes; GetCallDetails and SetCallDetails both call
    ''' it, so they must not run before it is assigned in Page_Load.
    ''' </summary>
    Private oDateFormatTools As AlreRen.belroLor.Library.DateFormatTools


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Declared without a type, so these are Object and stay Nothing when no call is loaded;
        ' passing Nothing to the Integer parameters of Set_KeyList yields 0, which selects no key.
        Dim intDefaultKey1, intDefaultKey2, intDefaultKey3
        Dim strDefaultKeyLabel As String = String.Empty
        Dim intDefaultQueue As Integer = 0
        Dim intDefaultGroup As Integer = 0
        Dim intDefaultUser As Integer = 0
        Dim intDefaultPriority As Integer = 0

        ' The connection string has to be set before RunCheck, which is the first call that uses
        ' it.
        oSecurityCheck.ConnectionString = strConnect

        ' On failure the user ID becomes -1, which skips all loading and saving below; only the
        ' permission message and the final DataBind remain.
        If (oSecurityCheck.RunCheck()) Then
            intReqUserID = oSecurityCheck.UserDetails.UserID
        Else
            intReqUserID = -1
            divDetails.InnerHtml = "You do not have permission to view this record."
        End If

        ' Any non-positive ID, including a 0 from UserDetails, is treated the same as a failed
        ' check.
        If intReqUserID > 0 Then
            oDateFormatTools = New DateFormatTools(strConnect)

            intSiteID = oGlobalSettings.SiteID

            ' The first request displays the record, and a postback saves it; the lists are not
            ' rebuilt on the save path.
            If Not (Me.Page.IsPostBack) Then

                ' A missing or non-numeric callid skips the record load, but the lists below are
                ' still filled using the zero defaults, so only parent-0 rows can appear in the
                ' dependent lists.
                If IsNumeric(Request.QueryString("callid")) Then

                    ' The call ID is kept in a hidden field because SetCallDetails reads it from
                    ' there on postback.
                    hdnCallID.Value = Request.QueryString("callid")

                    ' A result of 0 from CheckCall means no access. If IsCallValid is true, the
                    ' request moves to the denied page; otherwise it redirects to the system
                    ' message page with msgmode=2 and the call ID. Either way, the rest of this
                    ' page is not processed.
                    If (oSecurityCheck.CheckCall(CInt(hdnCallID.Value), intReqUserID) = 0) Then
                        If (oSecurityCheck.IsCallValid) Then
                            Server.Transfer("../../denied.aspx")
                        Else
                            Response.Redirect("../../SystemMsg.aspx?msgmode=2&callid=" & CInt(hdnCallID.Value))
                        End If
                    End If

                    ' GetCallDetails writes the stored IDs into the hidden fields as text, and the
                    ' lines below read them back as the defaults for list selection.
                    If GetCallDetails() Then

                        ' Only the queue value is converted without a numeric guard; it relies on
                        ' GetCallDetails having just written QueueID.ToString. For the others, an
                        ' empty field such as hdnGroupID = "" falls back to 0.
                        intDefaultQueue = CInt(txtQueueID.Value)
                        intDefaultGroup = If(IsNumeric(hdnGroupID.Value), CInt(hdnGroupID.Value), 0)
                        intDefaultUser = If(IsNumeric(hdnUserID.Value), CInt(hdnUserID.Value), 0)
                        intDefaultPriority = If(IsNumeric(hdnPriorityID.Value), CInt(hdnPriorityID.Value), 0)
                        intDefaultKey1 = If(IsNumeric(hdnKey1ID.Value), CInt(hdnKey1ID.Value), 0)
                        intDefaultKey2 = If(IsNumeric(hdnKey2ID.Value), CInt(hdnKey2ID.Value), 0)
                        intDefaultKey3 = If(IsNumeric(hdnKey3ID.Value), CInt(hdnKey3ID.Value), 0)

                    Else
                        ' These controls are overwritten with error text, so the description area
                        ' no longer holds call content.
                        headerText.InnerText = "Invalid Record"
                        divDetails.InnerHtml = "Record not found or invalid record number."
                    End If

                End If

                'Set assignment combos
                Set_AssignmentList(1, 0, 0, intDefaultQueue, intReqUserID)
                ' The order matters: the group list is filtered by the chosen queue, and the user
                ' list by both queue and group, so each call needs the parent default from the
                ' line before.
                Set_AssignmentList(2, intDefaultQueue, 0, intDefaultGroup, intReqUserID)
                Set_AssignmentList(3, intDefaultQueue, intDefaultGroup, intDefaultUser, intReqUserID)

                ' The priority labels depend on the queue, because each priority's display label
                ' is looked up per queue.
                Set_Priority(intDefaultQueue, intDefaultPriority)

                ' The key lists cascade the same way: level 2 is filtered by key 1, and level 3 by
                ' keys 1 and 2.
                Set_KeyList(intDefaultQueue, 1, 0, 0, intDefaultKey1)
                Set_KeyList(intDefaultQueue, 2, intDefaultKey1, 0, intDefaultKey2)
                Set_KeyList(intDefaultQueue, 3, intDefaultKey1, intDefaultKey2, intDefaultKey3)

                ' The placeholder text is built from the SysLabel8 entry, which is also the label
                ' used when queue changes are logged.
                strDefaultKeyLabel = "{ Select " & CType(oGlobalSettings.SysLabels.Item("SysLabel8"), String) & " }"
                ltDefaultKeyLabel.Text = strDefaultKeyLabel

            Else

                ' The Boolean result is ignored; denial is handled inside the method by transfer
                ' or redirect.
                SetCallDetails() '-- save record if post back

            End If

        End If

        ' Runs on every path, including the unauthorised one, so data-binding expressions on the
        ' page are always evaluated.
        Me.Page.DataBind()
    End Sub

    ''' <summary>
    ''' Returns True only when hdnCallID is numeric and CallDetails.GetCallDetails reports success.
    ''' It copies the record's IDs into hidden fields, the problem into the header and the
    ''' description into divDetails as HTML.
    ''' </summary>
    Public Function GetCallDetails() As Boolean

        Dim blnRecordFound As Boolean = False

        If IsNumeric(hdnCallID.Value) Then
            Dim callDetails As New CallDetails
            callDetails.ConnectionString = strConnect
            callDetails.CallID = CInt(hdnCallID.Value)

            If (callDetails.GetCallDetails) Then

                blnRecordFound = True

                ' These hidden fields are the round trip for the record: Page_Load turns them into
                ' list defaults, and SetCallDetails converts them back with CInt on save.
                txtQueueID.Value = callDetails.QueueID.ToString
                hdnGroupID.Value = callDetails.SkillGroupID.ToString
                hdnUserID.Value = callDetails.UserID.ToString
                hdnPriorityID.Value = callDetails.PriorityID.ToString
                hdnKey1ID.Value = CType(callDetails.Key1, String)
                hdnKey2ID.Value = CType(callDetails.Key2, String)
                hdnKey3ID.Value = CType(callDetails.Key3, String)
                headerText.InnerText = callDetails.Problem
                ' The description is set as raw HTML, and SetCallDetails later reads
                ' divDetails.InnerHtml back as the new description.
                divDetails.InnerHtml = callDetails.Description
                ' Shown through DisplayFormat with the True flag; on save, CorrectFormat is called
                ' with the same flag to turn the text back into a date.
                txtDueDate.Value = oDateFormatTools.DisplayFormat(callDetails.DueDate, True)

            End If
            callDetails = Nothing
        End If

        ' Stays False when the ID is not numeric or the record could not be loaded, which makes
        ' Page_Load show the invalid-record message.
        Return blnRecordFound
    End Function

    ''' <summary>
    ''' Re-checks access, loads the stored call as the before state, and loads it a second time into
    ''' an object that is then overwritten from the posted fields. For each changed field it writes
    ''' an audit entry, then saves the updated copy.
    ''' </summary>
    Public Function SetCallDetails() As Boolean

        If IsNumeric(hdnCallID.Value) Then

            Dim intCallID As Integer = CInt(hdnCallID.Value)

            ' The check is repeated on every save because the call ID here comes from the posted
            ' hidden field, not from the first-request query string.
            If (oSecurityCheck.CheckCall(intCallID, intReqUserID) = 0) Then
                If (oSecurityCheck.IsCallValid) Then
                    Server.Transfer("../../denied.aspx")
                Else
                    Response.Redirect("../../SystemMsg.aspx?msgmode=2&callid=" & intCallID)
                End If
                Return False
            End If

            ' Holds the stored values; every comparison below uses it as the before side.
            Dim saveCallDetails As New CallDetails
            saveCallDetails.ConnectionString = strConnect
            saveCallDetails.CallID = intCallID

            ' If the stored record cannot be loaded, nothing is logged or saved, but the method
            ' still returns True.
            If (saveCallDetails.GetCallDetails) Then
                Dim strSessionGeoLocation As String = String.Empty
                ' The session value is optional; when it is missing, every audit entry gets an
                ' empty geolocation.
                If (Not IsNothing(Session("HD_GEOLOCATION"))) Then
                    strSessionGeoLocation = Session("HD_GEOLOCATION")
                End If

                ' Loading the record again means fields not on this form, such as Problem, keep
                ' their stored values; only the fields assigned below are replaced from the form.
                Dim updatedCallDetails As New CallDetails
                updatedCallDetails.ConnectionString = strConnect
                updatedCallDetails.CallID = intCallID
                updatedCallDetails.GetCallDetails()
                updatedCallDetails.Description = divDetails.InnerHtml
                ' CInt needs every posted ID to be numeric; an empty hidden field makes the
                ' conversion throw before any audit entry is written or anything is saved.
                updatedCallDetails.QueueID = CInt(txtQueueID.Value)
                updatedCallDetails.SkillGroupID = CInt(hdnGroupID.Value)
                updatedCallDetails.UserID = CInt(hdnUserID.Value)
                updatedCallDetails.PriorityID = CInt(hdnPriorityID.Value)
                updatedCallDetails.Key1 = CInt(hdnKey1ID.Value)
                updatedCallDetails.Key2 = CInt(hdnKey2ID.Value)
                updatedCallDetails.Key3 = CInt(hdnKey3ID.Value)
                ' CorrectFormat converts the displayed date text back before CDate parses it,
                ' mirroring the DisplayFormat call in GetCallDetails.
                updatedCallDetails.DueDate = CDate(oDateFormatTools.CorrectFormat(txtDueDate.Value, True))

                '///////////// Log Description Updates /////////////
                Dim strUpdateComment As String = String.Empty
                ' One ActionDetails instance is reused for every audit entry written during this
                ' save.
                Dim objActions As New AlreRen.belroLor.Library.ActionDetails
                objActions.ConnectionString = strConnect

                ' The audit text holds the full old and new descriptions separated by HTML line
                ' breaks, so it can be long when the description is large.
                If (Not updatedCallDetails.Description = saveCallDetails.Description) Then
                    strUpdateComment = CType(oGlobalSettings.SysLabels.Item("SysLabel5"), String) & " updated from<br><br>" & saveCallDetails.Description & "<br><br>to<br><br>" & updatedCallDetails.Description
                    ' Each kind of change passes its own code as the fourth argument: 28 for
                    ' description, 3 for priority, 4 for all three keys, and 8, 9 and 10 for
                    ' queue, group and user.
                    objActions.Update_AuditLog(intCallID, 0, intSiteID, 28, intReqUserID, strUpdateComment, "", "", "", "", updatedCallDetails.Problem, "", "", 0, 0, 1, 1, strSessionGeoLocation)
                End If
                '///////////////////////////////////////////////

                If (updatedCallDetails.PriorityID <> saveCallDetails.PriorityID) Then
                    ' Priority is logged as raw IDs, so a change from priority 2 to 4 reads
                    ' "<SysLabel11> updated from 2 to 4" with no descriptions.
                    strUpdateComment = CType(oGlobalSettings.SysLabels.Item("SysLabel11"), String) & " updated from " & saveCallDetails.PriorityID.ToString & " to " & updatedCallDetails.PriorityID.ToString
                    objActions.Update_AuditLog(intCallID, 0, intSiteID, 3, intReqUserID, strUpdateComment, "", "", "", "", updatedCallDetails.Problem, "", "", 0, 0, 1, 1, strSessionGeoLocation)
                End If

                ' Key IDs are turned into text only when they differ; GetKey returns "Unassigned"
                ' for 0, so clearing key 1 from 5 logs its text change to "Unassigned".
                If (updatedCallDetails.Key1 <> saveCallDetails.Key1) Then
                    saveCallDetails.Key1Text = GetKey(1, saveCallDetails.Key1)
                    updatedCallDetails.Key1Text = GetKey(1, updatedCallDetails.Key1)
                    strUpdateComment = CType(oGlobalSettings.SysLabels.Item("SysLabel12"), String) & " updated from " & saveCallDetails.Key1Text & " to " & updatedCallDetails.Key1Text
                    objActions.Update_AuditLog(intCallID, 0, intSiteID, 4, intReqUserID, strUpdateComment, "", "", "", "", updatedCallDetails.Problem, "", "", 0, 0, 1, 1, strSessionGeoLocation)
                End If

                ' Same pattern as key 1, using level 2 lookups and the SysLabel13 label.
                If (updatedCallDetails.Key2 <> saveCallDetails.Key2) Then
                    saveCallDetails.Key2Text = GetKey(2, saveCallDetails.Key2)
                    updatedCallDetails.Key2Text = GetKey(2, updatedCallDetails.Key2)
                    strUpdateComment = CType(oGlobalSettings.SysLabels.Item("SysLabel13"), String) & " updated from " & saveCallDetails.Key2Text & " to " & updatedCallDetails.Key2Text
                    objActions.Update_AuditLog(intCallID, 0, intSiteID, 4, intReqUserID, strUpdateComment, "", "", "", "", updatedCallDetails.Problem, "", "", 0, 0, 1, 1, strSessionGeoLocation)
                End If


                ' Same pattern, using level 3 lookups and the SysLabel14 label.
                If (updatedCallDetails.Key3 <> saveCallDetails.Key3) Then
                    saveCallDetails.Key3Text = GetKey(3, saveCallDetails.Key3)
                    updatedCallDetails.Key3Text = GetKey(3, updatedCallDetails.Key3)
                    strUpdateComment = CType(oGlobalSettings.SysLabels.Item("SysLabel14"), String) & " updated from " & saveCallDetails.Key3Text & " to " & updatedCallDetails.Key3Text
                    objActions.Update_AuditLog(intCallID, 0, intSiteID, 4, intReqUserID, strUpdateComment, "", "", "", "", updatedCallDetails.Problem, "", "", 0, 0, 1, 1, strSessionGeoLocation)
                End If

                ' Queue IDs are resolved to names; an ID with no matching row is logged as "Not
                ' Assigned".
                If (updatedCallDetails.QueueID <> saveCallDetails.QueueID) Then
                    saveCallDetails.QueueName = Get_QueueName(saveCallDetails.QueueID)
                    updatedCallDetails.QueueName = Get_QueueName(updatedCallDetails.QueueID)
                    strUpdateComment = CType(oGlobalSettings.SysLabels.Item("SysLabel8"), String) & " changed from " & saveCallDetails.QueueName & " to " & updatedCallDetails.QueueName
                    ' Only the queue, group and user entries pass txtAssignmentAlertStatus.Value;
                    ' the other entries pass an empty string in that position.
                    objActions.Update_AuditLog(intCallID, 0, intSiteID, 8, intReqUserID, strUpdateComment, "", "", "", "", updatedCallDetails.Problem, txtAssignmentAlertStatus.Value, "", 0, 0, 1, 1, strSessionGeoLocation)
                End If

                ' Group names are resolved the same way as queue names, through
                ' Get_SkillGroupName.
                If (updatedCallDetails.SkillGroupID <> saveCallDetails.SkillGroupID) Then
                    saveCallDetails.SkillGroupName = Get_SkillGroupName(saveCallDetails.SkillGroupID)
                    updatedCallDetails.SkillGroupName = Get_SkillGroupName(updatedCallDetails.SkillGroupID)
                    strUpdateComment = CType(oGlobalSettings.SysLabels.Item("SysLabel9"), String) & " changed from " & saveCallDetails.SkillGroupName & " to " & updatedCallDetails.SkillGroupName
                    objActions.Update_AuditLog(intCallID, 0, intSiteID, 9, intReqUserID, strUpdateComment, "", "", "", "", updatedCallDetails.Problem, txtAssignmentAlertStatus.Value, "", 0, 0, 1, 1, strSessionGeoLocation)
                End If

                ' User names are built as "First Last", or "Not Assigned" when the user ID has no
                ' row.
                If (updatedCallDetails.UserID <> saveCallDetails.UserID) Then
                    saveCallDetails.UserFullName = Get_UserFullName(saveCallDetails.UserID)
                    updatedCallDetails.UserFullName = Get_UserFullName(updatedCallDetails.UserID)
                    strUpdateComment = CType(oGlobalSettings.SysLabels.Item("SysLabel20"), String) & " changed from " & saveCallDetails.UserFullName & " to " & updatedCallDetails.UserFullName
                    objActions.Update_AuditLog(intCallID, 0, intSiteID, 10, intReqUserID, strUpdateComment, "", "", "", "", updatedCallDetails.Problem, txtAssignmentAlertStatus.Value, "", 0, 0, 1, 1, strSessionGeoLocation)
                End If

                ' The save runs only after every audit entry has been written, so the log entries
                ' exist even if this update then fails.
                updatedCallDetails.SetCallDetails()
            End If

        End If

        ' True is also returned when the ID was not numeric or the record was not found, so
        ' callers cannot tell from the result whether anything was saved.
        Return True

    End Function

    ''' <summary>
    ''' Handles only levels 1 (queue), 2 (group) and 3 (user). It builds the query for the level,
    ''' fills the matching list with a "{ Select Below }" item of value "0" followed by the rows,
    ''' and selects intAssignmentValue when that value is in the list.
    ''' </summary>
    Public Function Set_AssignmentList(ByVal intAssignmentLevel As Integer, ByVal intParent1ID As Integer, ByVal intParent2ID As Integer, ByVal intAssignmentValue As Integer, ByVal intSessionUserID As Integer) As Boolean
        Dim strQuery As String
        Dim i As Integer = 0
        Dim intFieldValue As Integer = 0
        Dim strFieldValue As String = String.Empty
        Dim strFieldText As String = String.Empty
        Dim strFieldTextEx1 As String = String.Empty
        Dim strFieldTextEx2 As String = String.Empty
        Dim objDR As SqlDataReader

        Select Case intAssignmentLevel
            Case 1 'Queue
                ' With the restriction on, only active queues linked to the session user through
                ' tbl_QueueUsers are offered; otherwise every active queue is.
                If oGlobalSettings.RestrictQueueAssignment = True Then
                    strQuery = "SELECT tbl_QueueUsers.QueueID, tbl_Queues.QueueName FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID WHERE UserID = " & intSessionUserID.ToString & " AND QueueStatus = 1 ORDER BY QueueName"
                Else
                    strQuery = "SELECT tbl_Queues.QueueID, tbl_Queues.QueueName From tbl_Queues WHERE QueueStatus = 1 Order By QueueName"
                End If
                strFieldValue = "QueueID"
                strFieldText = "QueueName"

            Case 2 'SkillGroup
                ' Lists the active groups linked to the parent queue; with a parent of 0, only
                ' groups linked to queue 0 appear.
                strQuery = "SELECT DISTINCT tbl_QueueGroups.QueueID, tbl_QueueGroups.GroupID, tbl_Groups.GroupName, tbl_Groups.GroupStatus " &
                            "From tbl_QueueGroups INNER JOIN tbl_Groups ON tbl_QueueGroups.GroupID = tbl_Groups.GroupID " &
                            "WHERE QueueID = " & intParent1ID.ToString & " AND GroupStatus = 1 Order By GroupName"
                strFieldValue = "GroupID"
                strFieldText = "GroupName"

            Case 3 'Users
                ' Lists users who can be assigned jobs in the given queue and group, ordered by
                ' last name; the display text is put together from the first and last names
                ' further down.
                strQuery = "SELECT DISTINCT tbl_QueueGroupUsers.QueueID, tbl_QueueGroupUsers.GroupID, tbl_QueueGroupUsers.UserID, tbl_Users.Username, tbl_Users.FirstName, tbl_Users.LastName, tbl_Users.CanBeAssignedJobs " &
                            "From tbl_QueueGroupUsers INNER JOIN tbl_Users ON tbl_QueueGroupUsers.UserID = tbl_Users.UserID " &
                            "WHERE QueueID = " & intParent1ID.ToString & " AND GroupID = " & intParent2ID.ToString & " AND CanBeAssignedJobs = 1 Order By LastName"
                strFieldValue = "UserID"
                strFieldText = "FirstName"
                strFieldTextEx1 = "LastName"

        End Select

        ' The same reader serves whichever level was chosen and is closed at the end of the
        ' method.
        objDR = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strQuery)
        i = 0
        Select Case intAssignmentLevel
            Case 1 'Queue
                lstQueue.Items.Clear()
                ' The placeholder's value "0" matches the zero that Page_Load uses for "nothing
                ' chosen".
                lstQueue.Items.Add(New System.Web.UI.WebControls.ListItem("{ Select Below }", "0"))
                Do While objDR.Read() = True
                    i = i + 1
                    lstQueue.Items.Add(New System.Web.UI.WebControls.ListItem(CType(objDR(strFieldText), String), CType(objDR(strFieldValue), String)))
                Loop
                lstQueue.DataBind()
                ' When the value is not in the list, FindByValue returns Nothing and IndexOf gives
                ' -1; for example, a stored queue 7 missing from a restricted list leaves the
                ' placeholder selected.
                If (intAssignmentValue <> 0) Then
                    intFieldValue = lstQueue.Items.IndexOf(lstQueue.Items.FindByValue(intAssignmentValue.ToString))
                    If (intFieldValue <> -1) Then
                        lstQueue.SelectedIndex = intFieldValue
                    End If
                End If

            Case 2 'SkillGroup
                lstSkillGroup.Items.Clear()
                lstSkillGroup.Items.Add(New System.Web.UI.WebControls.ListItem("{ Select Below }", "0"))
                Do While objDR.Read() = True
                    i = i + 1
                    lstSkillGroup.Items.Add(New System.Web.UI.WebControls.ListItem(CType(objDR(strFieldText), String), CType(objDR(strFieldValue), String)))
                Loop
                If (intAssignmentValue <> 0) Then
                    intFieldValue = lstSkillGroup.Items.IndexOf(lstSkillGroup.Items.FindByValue(intAssignmentValue.ToString))
                    If (intFieldValue <> -1) Then
                        lstSkillGroup.SelectedIndex = intFieldValue
                    End If
                End If

            Case 3 'Users
                lstUser.Items.Clear()
                lstUser.Items.Add(New System.Web.UI.WebControls.ListItem("{ Select Below }", "0"))
                Do While objDR.Read() = True
                    i = i + 1
                    ' Null name parts are skipped; a null first name with a present last name
                    ' gives " " plus the last name, with a leading space.
                    strFieldTextEx2 = ""
                    If Not (IsDBNull(objDR(strFieldText))) Then
                        strFieldTextEx2 = CType(objDR(strFieldText), String)
                    End If
                    If Not (IsDBNull(objDR(strFieldTextEx1))) Then
                        strFieldTextEx2 = strFieldTextEx2 & " " & CType(objDR(strFieldTextEx1), String)
                    End If
                    lstUser.Items.Add(New System.Web.UI.WebControls.ListItem(strFieldTextEx2, CType(objDR(strFieldValue), String)))
                Loop
                If (intAssignmentValue <> 0) Then
                    intFieldValue = lstUser.Items.IndexOf(lstUser.Items.FindByValue(intAssignmentValue.ToString))
                    If (intFieldValue <> -1) Then
                        lstUser.SelectedIndex = intFieldValue
                    End If
                End If

        End Select

        ' The reader is closed on every handled level so its connection is released.
        objDR.Close()
        objDR = Nothing

        ' Always True; an empty result just leaves the placeholder as the only item.
        Return True

    End Function

    ''' <summary>
    ''' Lists every priority in ID order and uses a correlated subquery to pick up the queue's
    ''' display label for each. An item reads "3 Label" when a label exists, or just "3" when none
    ''' does.
    ''' </summary>
    Public Function Set_Priority(ByVal intQueueID As Integer, ByVal intListValue As Integer) As Boolean
        Dim strQuery As String
        Dim i As Integer = 0
        Dim intFieldValue As Integer = 0
        Dim strFieldText As String = String.Empty

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        strQuery = "SELECT tbl_Priority.PriorityID, tbl_Priority.PriorityDesc, " &
                    "(Select tbl_QueueDueDates.DisplayLabel From tbl_QueueDueDates Where QueueID = " & intQueueID.ToString & " And PriorityID = tbl_Priority.PriorityID) AS DisplayLabel From tbl_Priority Order By tbl_Priority.PriorityID"

        Dim objDR As SqlDataReader = db.ExecuteReader(CommandType.Text, strQuery)

        ' No placeholder is added, so when intListValue is 0 or not found, the first priority
        ' stays selected and is posted back as the value.
        lstPriority.Items.Clear()
        Do While objDR.Read() = True
            ' PriorityID is converted implicitly from the reader's Object value to Integer.
            intFieldValue = objDR("PriorityID")

            If Not (IsDBNull(objDR("DisplayLabel"))) Then
                strFieldText = intFieldValue.ToString & " " & CStr(objDR("DisplayLabel"))
            Else
                strFieldText = intFieldValue.ToString
            End If
            lstPriority.Items.Add(New System.Web.UI.WebControls.ListItem(strFieldText, intFieldValue.ToString))
        Loop

        lstPriority.DataBind()
        ' Selection uses the same FindByValue/IndexOf pattern; -1 leaves the default selection
        ' unchanged.
        If (intListValue <> 0) Then
            i = lstPriority.Items.IndexOf(lstPriority.Items.FindByValue(intListValue.ToString))
            If (i <> -1) Then lstPriority.SelectedIndex = i
        End If

        objDR.Close()
        objDR = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Fills one of three cascading key lists from tbl_QueueKeySets. Level 1 is filtered by queue,
    ''' level 2 also by primary key, and level 3 by primary and secondary keys. Each list starts
    ''' with a "0" placeholder and intKeyValue is preselected when present.
    ''' </summary>
    Public Function Set_KeyList(ByVal intQueueID As Integer, ByVal intKeyLevel As Integer, ByVal intParent1ID As Integer, ByVal intParent2ID As Integer, ByVal intKeyValue As Integer) As Boolean
        Dim strQuery As String
        Dim i As Integer = 0
        Dim intFieldValue As Integer = 0
        Dim strFieldValue As String = String.Empty
        Dim strFieldText As String = String.Empty

        Select Case intKeyLevel
            Case 1
                ' DISTINCT is needed because a primary key appears in many key-set rows, one per
                ' secondary and tertiary combination.
                strQuery = "SELECT DISTINCT tbl_QueueKeySets.PrimaryKeyID, tbl_PrimaryKeys.PrimaryKey " &
                            "From tbl_QueueKeySets INNER JOIN tbl_PrimaryKeys ON tbl_QueueKeySets.PrimaryKeyID = tbl_PrimaryKeys.PrimaryKeyID " &
                            "WHERE QueueID = " & intQueueID.ToString & " Order By PrimaryKey"
                strFieldValue = "PrimaryKeyID"
                strFieldText = "PrimaryKey"
            Case 2
                ' With intParent1ID = 0, only key sets whose primary key is 0 match, so in
                ' practice just the placeholder shows until a primary key is chosen.
                strQuery = "SELECT DISTINCT tbl_QueueKeySets.SecondaryKeyID, tbl_SecondaryKeys.SecondaryKey " &
                            "From tbl_QueueKeySets INNER JOIN tbl_SecondaryKeys ON tbl_QueueKeySets.SecondaryKeyID = tbl_SecondaryKeys.SecondaryKeyID " &
                            "WHERE QueueID = " & intQueueID.ToString & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString & " Order By SecondaryKey"
                strFieldValue = "SecondaryKeyID"
                strFieldText = "SecondaryKey"
            Case 3
                ' Both parent IDs must match, so the tertiary list depends on the full chain above
                ' it.
                strQuery = "SELECT DISTINCT tbl_QueueKeySets.TertiaryKeyID, tbl_TertiaryKeys.TertiaryKey " &
                            "From tbl_QueueKeySets INNER JOIN tbl_TertiaryKeys ON tbl_QueueKeySets.TertiaryKeyID = tbl_TertiaryKeys.TertiaryKeyID " &
                            "WHERE QueueID = " & intQueueID.ToString & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString & " AND tbl_QueueKeySets.SecondaryKeyID = " & intParent2ID.ToString & " Order By TertiaryKey"
                strFieldValue = "TertiaryKeyID"
                strFieldText = "TertiaryKey"
        End Select

        Dim db As Database = New SqlDatabase(strConnect)
        Dim objDR As SqlDataReader
        objDR = db.ExecuteReader(CommandType.Text, strQuery)
        i = 0
        Select Case intKeyLevel
            Case 1
                lstKey1.Items.Clear()
                ' As with the assignment lists, "0" stands for no key, and SetCallDetails posts it
                ' back as Key = 0.
                lstKey1.Items.Add(New System.Web.UI.WebControls.ListItem("{ Select Below }", "0"))
                Do While objDR.Read() = True
                    i = i + 1
                    lstKey1.Items.Add(New System.Web.UI.WebControls.ListItem(CType(objDR(strFieldText), String), CType(objDR(strFieldValue), String)))
                Loop
                lstKey1.DataBind()
                ' A key value that is not in the filtered list leaves the placeholder selected.
                If (intKeyValue <> 0) Then
                    intFieldValue = lstKey1.Items.IndexOf(lstKey1.Items.FindByValue(intKeyValue.ToString))
                    If (intFieldValue <> -1) Then
                        lstKey1.SelectedIndex = intFieldValue
                    End If
                End If

            Case 2
                lstKey2.Items.Clear()
                lstKey2.Items.Add(New System.Web.UI.WebControls.ListItem("{ Select Below }", "0"))
                Do While objDR.Read() = True
                    i = i + 1
                    lstKey2.Items.Add(New System.Web.UI.WebControls.ListItem(CType(objDR(strFieldText), String), CType(objDR(strFieldValue), String)))
                Loop
                If (intKeyValue <> 0) Then
                    intFieldValue = lstKey2.Items.IndexOf(lstKey2.Items.FindByValue(intKeyValue.ToString))
                    If (intFieldValue <> -1) Then
                        lstKey2.SelectedIndex = intFieldValue
                    End If
                End If

            Case 3
                lstKey3.Items.Clear()
                lstKey3.Items.Add(New System.Web.UI.WebControls.ListItem("{ Select Below }", "0"))
                Do While objDR.Read() = True
                    i = i + 1
                    lstKey3.Items.Add(New System.Web.UI.WebControls.ListItem(CType(objDR(strFieldText), String), CType(objDR(strFieldValue), String)))
                Loop
                If (intKeyValue <> 0) Then
                    intFieldValue = lstKey3.Items.IndexOf(lstKey3.Items.FindByValue(intKeyValue.ToString))
                    If (intFieldValue <> -1) Then
                        lstKey3.SelectedIndex = intFieldValue
                    End If
                End If

        End Select

        objDR.Close()
        objDR = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Returns "Not Assigned" when no queue row matches, and an empty string when the row exists
    ''' but its name is null.
    ''' </summary>
    Public Function Get_QueueName(ByVal intQueueID As Integer) As String
        Dim strQueueName As String = String.Empty
        strQueueName = "Not Assigned"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim strQuery As String
        strQuery = "SELECT QueueName From tbl_Queues Where QueueID = " & intQueueID.ToString
        Dim objDR As SqlDataReader = db.ExecuteReader(CommandType.Text, strQuery)

        If (objDR.Read()) Then
            If Not (IsDBNull(objDR("QueueName"))) Then
                strQueueName = objDR("QueueName")
            Else
                strQueueName = ""
            End If
        End If

        objDR.Close()
        objDR = Nothing

        Return strQueueName

    End Function

    ''' <summary>
    ''' Same rules as Get_QueueName: "Not Assigned" for a missing row, an empty string for a null
    ''' name.
    ''' </summary>
    Public Function Get_SkillGroupName(ByVal intSkillGroupID As Integer) As String
        Dim strSkillGroupName As String = String.Empty
        strSkillGroupName = "Not Assigned"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim strQuery As String
        strQuery = "SELECT GroupName From tbl_Groups Where GroupID = " & intSkillGroupID.ToString
        Dim objDR As SqlDataReader = db.ExecuteReader(CommandType.Text, strQuery)

        If (objDR.Read()) Then
            If Not (IsDBNull(objDR("GroupName"))) Then
                strSkillGroupName = objDR("GroupName")
            Else
                strSkillGroupName = ""
            End If
        End If
        objDR.Close()
        objDR = Nothing

        Return strSkillGroupName
    End Function

    ''' <summary>
    ''' Returns "Not Assigned" when no user row matches; otherwise the name is built from its
    ''' non-null parts.
    ''' </summary>
    Public Function Get_UserFullName(ByVal intUserID As Integer) As String
        Dim strUserFullName As String = String.Empty
        strUserFullName = "Not Assigned"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim strQuery As String

        strQuery = "SELECT FirstName, LastName From tbl_Users Where UserID = " & intUserID.ToString
        Dim objDR As SqlDataReader = db.ExecuteReader(CommandType.Text, strQuery)
        If (objDR.Read()) Then
            ' The default is cleared once a row is found, so a user with both names null gives an
            ' empty string rather than "Not Assigned".
            strUserFullName = ""
            If Not (IsDBNull(objDR("FirstName"))) Then
                strUserFullName = objDR("FirstName")
            End If
            If Not (IsDBNull(objDR("LastName"))) Then
                strUserFullName = strUserFullName & " " & CStr(objDR("LastName"))
            End If
        End If
        objDR.Close()
        objDR = Nothing

        Return strUserFullName
    End Function

    ''' <summary>
    ''' A key ID of 0 returns "Unassigned" without querying. Otherwise the level selects the table
    ''' to read, and "Unassigned" is also returned when no row matches.
    ''' </summary>
    Public Function GetKey(ByVal intKeyLevel As Integer, ByVal intKeyID As Integer) As String
        Dim strQuery As String
        Dim objDR As SqlDataReader
        Dim strKey As String = String.Empty
        Dim strKeyFieldName As String = String.Empty

        strKey = "Unassigned"
        If Not (intKeyID = 0) Then
            Select Case intKeyLevel
                Case 1
                    strQuery = "SELECT PrimaryKey FROM tbl_PrimaryKeys WHERE PrimaryKeyID = " & intKeyID.ToString
                    strKeyFieldName = "PrimaryKey"
                Case 2
                    strQuery = "SELECT SecondaryKey FROM tbl_SecondaryKeys WHERE SecondaryKeyID = " & intKeyID.ToString
                    strKeyFieldName = "SecondaryKey"
                Case 3
                    strQuery = "SELECT TertiaryKey FROM tbl_TertiaryKeys WHERE TertiaryKeyID = " & intKeyID.ToString
                    strKeyFieldName = "TertiaryKey"
            End Select

            objDR = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strQuery)
            If (objDR.Read()) Then
                ' The reader's Object value is converted implicitly to String.
                strKey = objDR(strKeyFieldName)
            End If
            objDR.Close()
            objDR = Nothing
        End If

        Return strKey

    End Function

End Class
