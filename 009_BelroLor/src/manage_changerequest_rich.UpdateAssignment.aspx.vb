' Saves a change request from the page form and fills the controls used to assign it to a queue,
' skill group and user. Update_Click fills oChangeRequestDetails2 from the form and writes audit
' entries: on an update, a comparison with the stored record; on a new record, an HTML summary. It
' then saves through Set_ChangeRequestDetails, updates billing, may rewrite the logged date, and
' records notification entries. Set_AssignmentList, Get_ChangeRequestAssignment, Get_Users and
' Get_QueuePriority each run one query against strConnect. Most of them also share the page-level
' strSQL field, and Set_AssignmentList's user level reads oChangeRequestDetails1, so that record
' must be loaded first.
Imports Microsoft.VisualBasic
Imports System
Imports System.Linq
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class manage_changerequest_rich
  Inherits System.Web.UI.Page

  ''' <summary>
  ''' Returns the change request id read from hdnChangeRequestID, not a success flag. The order
  ''' matters: build the form copy, audit it, save it, then notify. Notifications are not sent from
  ''' this method. They are written through Update_AuditLog with the subject, body and send flags
  ''' passed as arguments.
  ''' </summary>
  Public Function Update_Click() As Integer

    Dim strUpdateDesc As String = String.Empty
    Dim strSubject As String = String.Empty
    Dim strBody As String = String.Empty
    Dim strAttachFiles As String = String.Empty
    Dim intAudit As Integer = 0
    Dim intSendEmail As Integer = 0
    Dim oQueueDetails As New QueueDetails
    Dim oGroupDetails As New GroupDetails
    Dim oUserDetails As New UserDetails
    Dim oChangeRequestActionDetails As New ChangeRequestActionDetails
    Dim oMailUtil As New MailUtil
    Dim strAssignmentAlertComments As String = String.Empty
    Dim strDueDateComments As String = String.Empty
    Dim blnSendDueDateEmail As Boolean = False

    ' Each helper object runs its own queries, so each needs the connection string before its
    ' first lookup call.
    oChangeRequestActionDetails.ConnectionString = strConnect
    oGroupDetails.ConnectionString = strConnect
    oQueueDetails.ConnectionString = strConnect
    oUserDetails.ConnectionString = strConnect
    oMailUtil.ConnectionString = strConnect

    ' Going by the branches below, 0 means a new record and 1 an update of an existing one. CInt
    ' throws if the hidden field is empty or not numeric.
    intUpdate = CInt(Me.hdnUpdate.Value)
    intChangeRequestID = CInt(Me.hdnChangeRequestID.Value)
    strAttachFiles = Me.txtUpdateGuid.Value
    ' Requires a UserDetails object in Session("HD_USER"). If the session holds nothing, reading
    ' UserID throws before anything is saved.
    intHDUserID = CType(Session("HD_USER"), UserDetails).UserID
    oChangeRequestDetails2 = Get_FormChangeRequestDetails(intUpdate)

    strAssignmentAlertComments = Me.txtAssignmentAlertComments.Value
    strDueDateComments = Me.txtDueDateNotificationComments.Value

    ' Modified selection on each update, prepare audit
    If intUpdate = 1 Then
      ' Runs before Set_ChangeRequestDetails writes the form values. This lets GenerateAuditLogs
      ' compare oChangeRequestDetails1 with the form copy in oChangeRequestDetails2.
      Get_ChangeRequestDetails(intChangeRequestID, 1, 0, 0)
      oChangeRequestDetails2.GenerateAuditLogs(intHDUserID, oChangeRequestDetails1, oChangeRequestDetails2,
                                          oChangeRequestActionDetails, oGlobalSettings, strAssignmentAlertComments,
                                          strGeoLocation)
    End If

    ' On new, set logged by into record
    If intUpdate = 0 Then

      ' Looks up queue, skill group and user names, so the summary below shows names instead of
      ' ids. oQueueDetails stays loaded after this block, and the open-confirmation step reads its
      ' subject and message from it. On an update nothing loads it before that step.
      oQueueDetails.QueueID = oChangeRequestDetails2.QueueID
      Call oQueueDetails.GetQueueDetails()
      oChangeRequestDetails2.QueueName = oQueueDetails.QueueName
      oGroupDetails.GroupID = oChangeRequestDetails2.SkillGroupID
      Call oGroupDetails.SetGroupDetails()
      oChangeRequestDetails2.SkillGroupName = oGroupDetails.GroupName
      oUserDetails.UserID = oChangeRequestDetails2.UserID
      Call oUserDetails.GetUserDetails()
      oChangeRequestDetails2.UserFirstName = oUserDetails.UserFirstName
      oChangeRequestDetails2.UserLastName = oUserDetails.UserLastName

      ' The summary is HTML joined with <br>. Most captions come from oGlobalSettings.SysLabels,
      ' so their wording follows the configured labels rather than fixed text.
      strUpdateDesc = CStr(oGlobalSettings.SysLabels("SysLabel42")) & ": " & CStr(oChangeRequestDetails2.ChangeRequestID) & _
                      "<br>" & "Logged By: " & oChangeRequestDetails2.HDUserFullName & "<br>" & _
                      CStr(oGlobalSettings.SysLabels("SysLabel45")) & ": " & oChangeRequestDetails2.ChangeRequest & "<br>" & _
                      CStr(oGlobalSettings.SysLabels("SysLabel43")) & ": " & oChangeRequestDetails2.ChangeRequestType & "<br>" & _
                      "Received By: " & oChangeRequestDetails2.ReceivedBy & "<br>" & _
                      CStr(oGlobalSettings.SysLabels("SysLabel5")) & ": " & oChangeRequestDetails2.Description & "<br>" & _
                      CStr(oGlobalSettings.SysLabels("SysLabel8")) & ": " & oChangeRequestDetails2.QueueName & "<br>" & _
          CStr(oGlobalSettings.SysLabels("SysLabel9")) & ": " & oChangeRequestDetails2.SkillGroupName & "<br>" & _
          CStr(oGlobalSettings.SysLabels("SysLabel10")) & ": " & oChangeRequestDetails2.UserFirstName & " " & oChangeRequestDetails2.UserLastName & "<br>" & _
          "Urgency: " & lstUrgency.SelectedItem.Text & "Risk: " & lstRisk.SelectedItem.Text & _
          CStr(oGlobalSettings.SysLabels("SysLabel11")) & ": " & oChangeRequestDetails2.PriorityID & "<br>" & _
          CStr(oGlobalSettings.SysLabels("SysLabel12")) & ": " & GetKey(1, oChangeRequestDetails2.Key1) & "<br>" & _
                      CStr(oGlobalSettings.SysLabels("SysLabel13")) & ": " & GetKey(2, oChangeRequestDetails2.Key2) & "<br>" & _
                      CStr(oGlobalSettings.SysLabels("SysLabel14")) & ": " & GetKey(3, oChangeRequestDetails2.Key3) & "<br>"
      ' Comparing with Nothing tests for the type's default value. An unset date therefore prints
      ' its caption with no value, keeping the layout the same for every record.
      If oChangeRequestDetails2.DueDate <> Nothing Then strUpdateDesc = strUpdateDesc & "Due Date: " & oChangeRequestDetails2.DueDate & "<br>" Else strUpdateDesc = strUpdateDesc & "Due Date: <br>"
      If oChangeRequestDetails2.EstSolDate <> Nothing Then strUpdateDesc = strUpdateDesc & "Est Soln Date: " & oChangeRequestDetails2.EstSolDate & "<br>" Else strUpdateDesc = strUpdateDesc & "Est Soln Date: <br>"
      ' The primary requestor block uses the base contact fields and the secondary block uses the
      ' Req-prefixed fields. Both use the same SysLabel captions for division, department,
      ' location, computer and username.
      strUpdateDesc = strUpdateDesc &
                      "Product Type: " & lstProductType.SelectedItem.Text & "Product: " & lstProduct.SelectedItem.Text &
                      "Impact: " & lstImpact.SelectedItem.Text & "Service Area: " & lstServiceArea.SelectedItem.Text &
                      "Symptom Code: " & lstSymptomCode.SelectedItem.Text & "Cause Code: " & lstCauseCode.SelectedItem.Text &
                      "Primary Requestor " &
                      "<br>Company: " & oChangeRequestDetails2.CompanyName &
                      "<br>Job Title: " & oChangeRequestDetails2.JobTitle &
                      "<br>First Name: " & oChangeRequestDetails2.FirstName &
                      "<br>Last Name: " & oChangeRequestDetails2.LastName &
                      "<br>Email: " & oChangeRequestDetails2.Email &
                      "<br>Phone: " & oChangeRequestDetails2.Phone &
                      "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel15")) & ": " & oChangeRequestDetails2.Division &
                      "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel16")) & ": " & oChangeRequestDetails2.Department &
                      "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel17")) & ": " & oChangeRequestDetails2.Location &
                      "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel18")) & ": " & oChangeRequestDetails2.Computer &
                      "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel19")) & ": " & oChangeRequestDetails2.Username & "<br>" &
                      "Secondary Requestor " &
                      "<br>Company: " & oChangeRequestDetails2.ReqCompanyName &
                      "<br>Job Title: " & oChangeRequestDetails2.ReqJobTitle &
                      "<br>First Name: " & oChangeRequestDetails2.ReqFirstName &
                      "<br>Last Name: " & oChangeRequestDetails2.ReqLastName &
                      "<br>Email: " & oChangeRequestDetails2.ReqEmail &
                      "<br>Phone: " & oChangeRequestDetails2.ReqPhone &
                      "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel15")) & ": " & oChangeRequestDetails2.ReqDivision &
                      "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel16")) & ": " & oChangeRequestDetails2.ReqDepartment &
                      "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel17")) & ": " & oChangeRequestDetails2.ReqLocation &
                      "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel18")) & ": " & oChangeRequestDetails2.ReqComputer &
                      "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel19")) & ": " & oChangeRequestDetails2.ReqUsername & "<br>"
      ' Doubles every single quote, the SQL string-literal escape, before the text goes to
      ' Update_AuditLog. For example, O'Neil becomes O''Neil.
      strUpdateDesc = Replace(strUpdateDesc, "'", "''")

      ' The returned id is kept in intAudit because the next step links the uploaded files to this
      ' entry.
      intAudit = oChangeRequestActionDetails.Update_AuditLog(intChangeRequestID, 0, intSiteID, 242, intHDUserID,
                                            strUpdateDesc, "", "", "", "", oChangeRequestDetails2.ChangeRequest, "", "", _
                                            0, 0, 1, 1, strGeoLocation)

      ' Links the files identified by the GUID in txtUpdateGuid to the summary entry. This must
      ' follow the Update_AuditLog call that produced intAudit.
      Call oChangeRequestActionDetails.CommitAttachments(strAttachFiles, intAudit, -1)

    End If

    ' Set changes to ChangeRequest
    Set_ChangeRequestDetails(intUpdate)

    ' Update Billing if needed
    If Not oGlobalSettings.CallBillingReadOnly Then
      ' Runs after the save, so billing is updated from the same oChangeRequestDetails2 that was
      ' just written.
      Call Update_BillingDetails1(oChangeRequestDetails2, intSiteID)
    End If

    ' When OverrideLoggedDate = 1, when New
    If intUpdate = 0 AndAlso IsNumeric(hdnOverrideLoggedDate.Value) AndAlso CInt(hdnOverrideLoggedDate.Value) = 1 Then
      ' Reached only for new records whose hdnOverrideLoggedDate holds 1. IsNumeric runs first, so
      ' a non-numeric value is skipped instead of reaching CInt. If txtRecordLogDate is not a
      ' date, the record keeps its logged date and no audit entry is written.
      Dim dtNewDateLogged As Date = Nothing
      Dim lngReplicationValue As Integer = 0
      If IsDate(txtRecordLogDate.Value) Then
        dtNewDateLogged = CDate(txtRecordLogDate.Value)
        ' SysReplication is 2 raised to the site id: site 3 gives 8, and site 0 gives 1. For a
        ' site id of 31 or more the result exceeds the Integer range, and the conversion throws
        ' OverflowException.
        lngReplicationValue = CType(Math.Pow(2, intSiteID), Integer)
        ' Writes straight to tbl_ChangeRequests after Set_ChangeRequestDetails has stored the
        ' record. The date uses a year-first layout with 24-hour time.
        strSQL = "UPDATE tbl_ChangeRequests SET DateEntered = '" & Format(dtNewDateLogged, "yyyy/MM/dd HH:mm:ss") & "', SysReplication = " & lngReplicationValue.ToString & " WHERE ChangeRequestID = " & intChangeRequestID.ToString
        Dim db As Database = New SqlDatabase(strConnect)

        Call db.ExecuteNonQuery(CommandType.Text, strSQL)
        ' The audit text shows the old and new logged dates through oDateFormat.DisplayFormat, not
        ' the layout used in the SQL.
        strUpdateDesc = "Date Logged changed from " & oDateFormat.DisplayFormat(oChangeRequestDetails1.DateEntered, True) & " to " & oDateFormat.DisplayFormat(dtNewDateLogged, True)
        intAudit = oChangeRequestActionDetails.Update_AuditLog(intChangeRequestID, 0, intSiteID, 141, intHDUserID,
                                              strUpdateDesc, "", "", "", "", oChangeRequestDetails2.ChangeRequest, "", "", _
                                              0, 0, 1, 1, strGeoLocation)
      End If
    End If

    ' Send Open Notification
    If cboxNotify1.Checked Then
      ' Appends the tag prefix, id and suffix to a non-empty template subject. For example,
      ' subject "Opened", prefix "[CR#", id 57 and suffix "]" give "Opened [CR#57]". An empty
      ' template subject stays empty and gets no tag.
      If oQueueDetails.ChangeRequestOpenSubject <> "" Then
        strSubject = oQueueDetails.ChangeRequestOpenSubject & " " & oGlobalSettings.ChangeRequestTagPrefix & oChangeRequestDetails2.ChangeRequestID.ToString & oGlobalSettings.ChangeRequestTagSuffix
      Else
        strSubject = ""
      End If

      strBody = oQueueDetails.ChangeRequestOpenMessage
      ' Placeholders in the subject and body are replaced only when GetChangeRequestDetails
      ' returns True. Otherwise the raw template text is logged.
      If oMailUtil.GetChangeRequestDetails(intChangeRequestID) Then
        strSubject = oMailUtil.ParseChangeRequestMailText(strSubject, intRegionID, True)
        strBody = oMailUtil.ParseChangeRequestMailText(strBody, intRegionID, True)
      End If

      ' Applied after placeholder parsing, so the checksum is added to the final body text.
      If oGlobalSettings.VersaSurveys Then
        strBody = oMailUtil.ApplySurveyCheckSum(strBody, oGlobalSettings.VersaSurveyURL, intChangeRequestID)
      End If

      intActionID = 243
      strActionDesc = CStr(oGlobalSettings.SysLabels("SysLabel41")) & " open confirmation"
      ' The address argument, which the assignment alert fills with the assignee's email, is empty
      ' here. The acting user id is passed where the later alerts pass 1, and the returned id is
      ' not kept.
      Call oChangeRequestActionDetails.Update_AuditLog(intChangeRequestID, 0, intSiteID,
                                intActionID, intHDUserID, strActionDesc, "", "", "", "", _
                                strSubject, strBody, "", 0, 0, 1, 1, strGeoLocation)

    End If

    ' Send Assignment Notification
    If oChangeRequestDetails2.UserID <> 0 And oChangeRequestDetails2.UserID <> intHDUserID And oChangeRequestDetails2.QueueID <> 0 And Me.txtAssignmentAlertStatus.Value = "1" Then
      ' Runs when the record has an assignee who is not the person saving, has a queue, and
      ' txtAssignmentAlertStatus reads "1". The queue is reloaded here because on an update
      ' nothing earlier has loaded it.
      oQueueDetails.QueueID = oChangeRequestDetails2.QueueID
      If oQueueDetails.GetQueueDetails Then

        If oQueueDetails.ChangeRequestCRAASubject <> "" Then
          strSubject = oQueueDetails.ChangeRequestCRAASubject & " " & oGlobalSettings.ChangeRequestTagPrefix & intChangeRequestID.ToString & oGlobalSettings.ChangeRequestTagSuffix
        Else
          strSubject = ""
        End If

        strBody = oQueueDetails.ChangeRequestCRAAMessage

        If oMailUtil.GetChangeRequestDetails(intChangeRequestID) Then
          strSubject = oMailUtil.ParseChangeRequestMailText(strSubject, intRegionID, True)
          strBody = oMailUtil.ParseChangeRequestMailText(strBody, intRegionID, True)
        End If

        ' The Replace arguments start at position 1, replace every occurrence (-1) and use
        ' vbTextCompare, so the token matches in any letter case. It runs after template parsing,
        ' so the typed comments are not themselves parsed for placeholders.
        strBody = Replace(strBody, "[ASSIGNMENTALERTCOMMENTS]", strAssignmentAlertComments, 1, -1, vbTextCompare)

        intActionID = 247
        strActionDesc = CStr(oGlobalSettings.SysLabels("SysLabel41")) & " assignment alert"
        intSendEmail = 1

        ' Passes the assignee's email and intSendEmail = 1, with user id 1 in the slot where the
        ' open confirmation passes intHDUserID.
        intAudit = oChangeRequestActionDetails.Update_AuditLog(intChangeRequestID, 0, intSiteID,
                                   intActionID, 1, strActionDesc, "", oChangeRequestDetails2.UserEmail, "",
                                   "", strSubject, strBody, "", 0, 0, intSendEmail, 1, strGeoLocation)

      End If

    End If

    ' Send due date changed / priority changed email
    If IsNumeric(hdnDueDateChangeNotification.Value) AndAlso CInt(hdnDueDateChangeNotification.Value) = 1 Then blnSendDueDateEmail = True
    ' Only for updates, and only when hdnDueDateChangeNotification reads 1. No recipient address
    ' is passed in this entry.
    If intUpdate <> 0 And blnSendDueDateEmail = True Then
      oQueueDetails.QueueID = oChangeRequestDetails2.QueueID
      If oQueueDetails.GetQueueDetails() Then

        If oQueueDetails.ChangeRequestDDNSubject <> "" Then
          strSubject = oQueueDetails.ChangeRequestDDNSubject & " " & oGlobalSettings.ChangeRequestTagPrefix & intChangeRequestID.ToString & oGlobalSettings.ChangeRequestTagSuffix
        Else
          strSubject = ""
        End If

        strBody = oQueueDetails.ChangeRequestDDNMessage

        If oMailUtil.GetChangeRequestDetails(intChangeRequestID) Then
          strSubject = oMailUtil.ParseChangeRequestMailText(strSubject, intRegionID, True)
          strBody = oMailUtil.ParseChangeRequestMailText(strBody, intRegionID, True)
        End If

        ' Same case-insensitive, all-occurrence replacement as the assignment alert, using the due
        ' date comments typed on the form.
        strBody = Replace(strBody, "[DUEDATECHANGEDCOMMENTS]", strDueDateComments, 1, -1, vbTextCompare)

        intActionID = 251
        strActionDesc = CStr(oGlobalSettings.SysLabels("SysLabel41")) & " Due Date / Priority Change Notification"
        intSendEmail = 1

        intAudit = oChangeRequestActionDetails.Update_AuditLog(intChangeRequestID, 0, intSiteID,
                                   intActionID, 1, strActionDesc, "", "", "",
                                   "", strSubject, strBody, "", 0, 0, intSendEmail, 1, strGeoLocation)

      End If
    End If

    ' Only drops the references. No Dispose or Close is called on these helpers.
    oQueueDetails = Nothing
    oGroupDetails = Nothing
    oUserDetails = Nothing
    oChangeRequestActionDetails = Nothing
    oMailUtil = Nothing

    ' The id comes from the hidden field, so it matches the value read at the start even if
    ' nothing was saved.
    Return intChangeRequestID

  End Function
  ''' <summary>
  ''' intAssignmentLevel picks the list: 1 is active queues, 2 is active groups of queue
  ''' intParent1ID, and 3 is users of that queue and group intParent2ID. After filling the list, it
  ''' selects the item whose value equals intAssignmentValue. It always returns True, whatever it
  ''' finds.
  ''' </summary>
  Public Function Set_AssignmentList(intAssignmentLevel As Integer, intParent1ID As Integer, intParent2ID As Integer, intAssignmentValue As Integer) As Boolean

    Dim intRecordIndex As Integer = 0
    Dim intRecordCount As Integer = 0
    Dim strItemID As String = String.Empty
    Dim strItemName As String = String.Empty
    Dim strItemNameLF As String = String.Empty
    Dim strItemDisplayName As String = String.Empty

    Dim dbRecordSet As SqlDataReader

    Select Case intAssignmentLevel
      Case 1
        strSQL = "SELECT tbl_Queues.QueueID, tbl_Queues.QueueName " & _
                 "From tbl_Queues " & _
                 "WHERE QueueStatus = 1 " & _
                 "Order By QueueName"
        ' strItemID and strItemName name the reader columns that the fill loop below uses as each
        ' item's value and text.
        strItemID = "QueueID"
        strItemName = "QueueName"
      Case 2
        ' Only groups with GroupStatus = 1 are offered. Inactive groups never appear, even if the
        ' record is already assigned to one.
        strSQL = "SELECT DISTINCT tbl_QueueGroups.QueueID, tbl_QueueGroups.GroupID, tbl_Groups.GroupName, tbl_Groups.GroupStatus " & _
                 "From tbl_QueueGroups " & _
                 "INNER JOIN tbl_Groups ON tbl_QueueGroups.GroupID = tbl_Groups.GroupID " & _
                 "WHERE QueueID = " & intParent1ID.ToString & " AND GroupStatus = 1 " & _
                 "Order By GroupName"

        strItemID = "GroupID"
        strItemName = "GroupName"
      Case 3
        strSQL = "SELECT DISTINCT tbl_QueueGroupUsers.QueueID, tbl_QueueGroupUsers.GroupID, tbl_QueueGroupUsers.UserID, tbl_Users.Username, tbl_Users.FirstName, tbl_Users.LastName, tbl_Users.Archived " &
                 "From tbl_QueueGroupUsers " &
                 "INNER JOIN tbl_Users ON tbl_QueueGroupUsers.UserID = tbl_Users.UserID " &
                 "WHERE QueueID = " & intParent1ID.ToString & " AND GroupID = " & intParent2ID.ToString & " AND CanBeAssignedJobs = 1"

        ' The UNION adds the record's stored assignee when that user is archived, even if they are
        ' not in this queue and group. The constant QueueID and GroupID columns make the column
        ' lists match, and the ORDER BY applies to the combined result. This reads
        ' oChangeRequestDetails1.UserID, so that record must be loaded before level 3 is
        ' requested.
        strSQL += " UNION " &
                  " SELECT " & intParent1ID.ToString & " As QueueID, " &
                  intParent2ID.ToString & " As GroupID, UserID,  Username, FirstName, LastName, Archived " &
                  " FROM tbl_Users WHERE UserID = " & oChangeRequestDetails1.UserID & " AND Archived = 1 " &
                  "Order By LastName"

        strItemID = "UserID"
        strItemName = "FirstName"
        ' Level 3 shows "First Last", so a second name column is kept for the display loop.
        strItemNameLF = "LastName"

    End Select

    Dim db As Database = New SqlDatabase(strConnect)

    dbRecordSet = db.ExecuteReader(CommandType.Text, strSQL)

    intRecordCount = 0

    Select Case intAssignmentLevel
      Case 1
        lstQueue.Items.Clear()
        ' Every list starts with a placeholder whose value is "0". An intAssignmentValue of 0
        ' skips preselection.
        lstQueue.Items.Add(New ListItem("{ Select Below }", "0"))
        While dbRecordSet.Read()
          intRecordCount += 1
          lstQueue.Items.Add(New ListItem(CStr(dbRecordSet.Item(strItemName)), CStr(dbRecordSet.Item(strItemID))))
        End While
        lstQueue.DataBind()

        If intAssignmentValue <> 0 Then
          ' FindByValue returns Nothing when no item has that value, and IndexOf(Nothing) gives
          ' -1. For example, a stored queue id 12 whose queue is now inactive selects nothing new.
          intRecordIndex = lstQueue.Items.IndexOf(lstQueue.Items.FindByValue(intAssignmentValue.ToString))
          If intRecordIndex <> -1 Then
            lstQueue.SelectedIndex = intRecordIndex
          End If
        End If

      Case 2
        lstSkillGroup.Items.Clear()
        lstSkillGroup.Items.Add(New ListItem("{ Select Below }", "0"))
        While dbRecordSet.Read()
          intRecordCount += 1
          lstSkillGroup.Items.Add(New ListItem(CStr(dbRecordSet.Item(strItemName)), CStr(dbRecordSet.Item(strItemID))))
        End While

        If intAssignmentValue <> 0 Then
          intRecordIndex = lstSkillGroup.Items.IndexOf(lstSkillGroup.Items.FindByValue(intAssignmentValue.ToString))
          If intRecordIndex <> -1 Then
            lstSkillGroup.SelectedIndex = intRecordIndex
          End If
        End If
      Case 3
        lstUser.Items.Clear()
        lstUser.Items.Add(New ListItem("{ Select Below }", "0"))

        While dbRecordSet.Read()
          intRecordCount += 1
          strItemDisplayName = ""
          ' Null name parts are skipped and archived users get a suffix. For example, FirstName
          ' Ann, LastName Lee and Archived 1 give "Ann Lee (Archived)". A null FirstName with
          ' LastName Lee gives " Lee".
          If Not IsDBNull(dbRecordSet.Item(strItemName)) Then strItemDisplayName = CStr(dbRecordSet.Item(strItemName))
          If Not IsDBNull(dbRecordSet.Item(strItemNameLF)) Then strItemDisplayName = strItemDisplayName & " " & CStr(dbRecordSet.Item(strItemNameLF))
          If Not IsDBNull(dbRecordSet.Item("Archived")) AndAlso CBool(dbRecordSet.Item("Archived")) Then strItemDisplayName = strItemDisplayName & " (Archived)"
          lstUser.Items.Add(New ListItem(strItemDisplayName, CStr(dbRecordSet.Item(strItemID))))
        End While

        If intAssignmentValue <> 0 Then
          intRecordIndex = lstUser.Items.IndexOf(lstUser.Items.FindByValue(intAssignmentValue.ToString))
          If intRecordIndex <> -1 Then
            lstUser.SelectedIndex = intRecordIndex
          End If
        End If
    End Select

    dbRecordSet.Close()
    dbRecordSet = Nothing

    Return True

  End Function
  ''' <summary>
  ''' Returns the stored assignment through the ByRef arguments. The LEFT OUTER JOINs still return
  ''' the row when the queue, group or user is missing. In that case the id becomes 0 when the
  ''' column is null and the name becomes "Not Assigned". If no change request matches, only
  ''' strUserFullName is reset (to empty), and the other outputs keep the caller's values.
  ''' </summary>
  Public Sub Get_ChangeRequestAssignment(intChangeRequestID As Integer, ByRef intQueueID As Integer, _
                              ByRef strQueueName As String, _
                              ByRef intSkillGroupID As Integer, _
                              ByRef strSkillGroupName As String, _
                              ByRef intUserID As Integer, _
                              ByRef strUserFullName As String)

    Dim intRecordCount As Integer = 0

    Dim db As Database = New SqlDatabase(strConnect)

    strSQL = "SELECT tbl_ChangeRequests.QueueID, tbl_ChangeRequests.GroupID, tbl_ChangeRequests.UserID, " & _
             "tbl_Queues.QueueName, " & _
             "tbl_Groups.GroupName, " & _
             "tbl_Users.FirstName, tbl_Users.LastName " & _
             "FROM tbl_ChangeRequests " & _
             "LEFT OUTER JOIN tbl_Queues ON tbl_ChangeRequests.QueueID = tbl_Queues.QueueID " & _
             "LEFT OUTER JOIN tbl_Groups ON tbl_ChangeRequests.GroupID = tbl_Groups.GroupID " & _
             "LEFT OUTER JOIN tbl_Users ON tbl_ChangeRequests.UserID = tbl_Users.UserID " & _
             "WHERE ChangeRequestID = " & intChangeRequestID.ToString

    Dim dbRecordSet As SqlDataReader

    dbRecordSet = db.ExecuteReader(CommandType.Text, strSQL)

    intRecordCount = 0
    strUserFullName = String.Empty
    While dbRecordSet.Read()
      intRecordCount += 1

      If Not IsDBNull(dbRecordSet.Item("QueueID")) Then intQueueID = CInt(dbRecordSet.Item("QueueID")) Else intQueueID = 0
      If Not IsDBNull(dbRecordSet.Item("GroupID")) Then intSkillGroupID = CInt(dbRecordSet.Item("GroupID")) Else intSkillGroupID = 0
      If Not IsDBNull(dbRecordSet.Item("UserID")) Then intUserID = CInt(dbRecordSet.Item("UserID")) Else intUserID = 0

      If Not IsDBNull(dbRecordSet.Item("QueueName")) Then
        strQueueName = CStr(dbRecordSet.Item("QueueName"))
      Else
        strQueueName = "Not Assigned"
      End If

      If Not IsDBNull(dbRecordSet.Item("GroupName")) Then
        strSkillGroupName = CStr(dbRecordSet.Item("GroupName"))
      Else
        strSkillGroupName = "Not Assigned"
      End If

      ' The full name needs a first name. A row with only a last name still reads "Not Assigned".
      If Not IsDBNull(dbRecordSet.Item("FirstName")) Then
        strUserFullName = CStr(dbRecordSet.Item("FirstName"))
        If Not IsDBNull(dbRecordSet.Item("LastName")) Then strUserFullName = strUserFullName & " " & CStr(dbRecordSet.Item("LastName"))
      Else
        strUserFullName = "Not Assigned"
      End If
    End While
    dbRecordSet.Close()
    dbRecordSet = Nothing

  End Sub
  ''' <summary>
  ''' Builds JavaScript that fills two arrays per queue/group pair: SubSubCats1_ii_jj holds user ids
  ''' and SubSubCats2_ii_jj holds "First Last" names, both 1-based. intSubSubCatIndex is set to the
  ''' position of intUserID only when ii and jj equal intCatIndex and intSubCatIndex. Otherwise it
  ''' keeps the caller's value.
  ''' </summary>
  Public Sub Get_Users(ByVal intHDQueueID As Integer, _
                       ByVal intHDGroupID As Integer, _
                       ByVal ii As Integer, _
                       ByVal jj As Integer, _
                       ByRef intNumUsers As Integer, _
                       ByRef strJSText3 As String, _
                       ByVal intUserID As Integer, _
                       ByVal intCatIndex As Integer, _
                       ByVal intSubCatIndex As Integer, _
                       ByRef intSubSubCatIndex As Integer)

    Dim intRecordCount As Integer = 0
    Dim intSubSubCatID As Integer = 0
    Dim strCatName As String = String.Empty
    Dim strSubCatName As String = String.Empty
    Dim strSubSubCatName As String = String.Empty

    strJSText3 = ""
    intNumUsers = 0

    Dim db As Database = New SqlDatabase(strConnect)

    strSQL = "SELECT tbl_QueueGroupUsers.QueueID, tbl_QueueGroupUsers.GroupID, tbl_QueueGroupUsers.UserID, tbl_Users.FirstName, tbl_Users.LastName, tbl_Users.CanBeAssignedJobs " & _
             "FROM tbl_QueueGroupUsers " & _
             "Inner Join tbl_Users ON tbl_QueueGroupUsers.UserID = tbl_Users.UserID " & _
             "WHERE QueueID = " & intHDQueueID.ToString & " AND GroupID = " & intHDGroupID.ToString & " AND CanBeAssignedJobs = 1 " & _
             "ORDER BY LastName"

    Dim dbRecordSet As SqlDataReader

    dbRecordSet = db.ExecuteReader(CommandType.Text, strSQL)

    intRecordCount = 0
    Try
      While dbRecordSet.Read()
        intRecordCount += 1
        intSubSubCatID = CInt(dbRecordSet.Item("UserID"))
        Dim strFirstName As String = If(IsDBNull(dbRecordSet.Item("FirstName")), "", CStr(dbRecordSet.Item("FirstName")))
        strSubSubCatName = If(IsDBNull(dbRecordSet.Item("LastName")), "", CStr(dbRecordSet.Item("LastName")))
        strCatName = strFirstName & " " & strSubSubCatName
        ' The index is the 1-based row counter, so slot 0 of each array is never filled.
        strJSText3 = strJSText3 & "SubSubCats1_" & ii.ToString & "_" & jj.ToString & "[" & intRecordCount.ToString & "] = '" & intSubSubCatID.ToString & "';" & vbCrLf
        ' JavaScriptStringEncode escapes quotes and control characters, so a name like O'Neil
        ' cannot end the single-quoted literal early. The ids are integers and need no encoding.
        strJSText3 = strJSText3 & "SubSubCats2_" & ii.ToString & "_" & jj.ToString & "[" & intRecordCount.ToString & "] = '" & System.Web.HttpUtility.JavaScriptStringEncode(strCatName) & "';" & vbCrLf & vbCrLf
        If intCatIndex = ii AndAlso intSubCatIndex = jj AndAlso intSubSubCatID = intUserID Then intSubSubCatIndex = intRecordCount
      End While
    Finally
      dbRecordSet.Close()
    End Try
    dbRecordSet = Nothing

    db = Nothing

    intNumUsers = intRecordCount

    ' The declarations are prepended after the loop because the size is only known then. For
    ' example, 3 users with ii 2 and jj 5 give "var SubSubCats1_2_5 = new Array(4);" followed by
    ' entries [1] to [3]. With no users the text stays empty and no arrays are declared.
    If intRecordCount <> 0 Then strJSText3 = "var SubSubCats1_" & ii.ToString & "_" & jj.ToString & " = new Array(" & (intRecordCount + 1).ToString & ");" & vbCrLf & "var SubSubCats2_" & ii.ToString & "_" & jj.ToString & " = new Array(" & (intRecordCount + 1).ToString & ");" & vbCrLf & vbCrLf & strJSText3

  End Sub
  ''' <summary>
  ''' Returns the queue's PriorityStart, or 0 when the queue does not exist or the column is null.
  ''' The local strSQL hides the page-level field, so this call leaves the shared query text
  ''' unchanged.
  ''' </summary>
  Public Function Get_QueuePriority(ByVal intQueueID As Integer) As Integer

    Dim intQueuePriority As Integer = 0
    Dim strSQL As String = String.Empty

    Dim db As Database = New SqlDatabase(strConnect)

    strSQL = "SELECT tbl_Queues.PriorityStart " & _
             "FROM tbl_Queues " & _
             "WHERE QueueID = " & intQueueID.ToString

    Dim dbRecordSet As SqlDataReader

    intQueuePriority = 0

    dbRecordSet = db.ExecuteReader(CommandType.Text, strSQL)

    If dbRecordSet.Read() Then
      If Not IsDBNull(dbRecordSet.Item("PriorityStart")) Then intQueuePriority = CInt(dbRecordSet.Item("PriorityStart"))
    End If

    dbRecordSet.Close()
    dbRecordSet = Nothing

    db = Nothing

    Return intQueuePriority

  End Function

End Class
