' Saves the problem edit form on this page, either updating an existing problem or recording a new
' one, and writes the matching audit-log entries and e-mail notification actions. Update_Click
' drives the save: it reads hidden fields and page-level state (strConnect, intSiteID,
' intRegionID, oGlobalSettings, oProblemDetails1/2), writes audit entries, calls
' Set_ProblemDetails, then logs notifications. Set_AssignmentList and Get_Users build the queue →
' skill group → user choices, one as server-side dropdowns and the other as JavaScript array text.
' Get_ProblemAssignment and Get_QueuePriority read single values back from tbl_Problems and
' tbl_Queues. The shared strSQL field is overwritten by most methods here, so its value never
' survives from one call to the next.
Imports System.Collections.Generic
Imports AlreRen.belroLor.Library
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Collections
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Exchange.WebServices.Data

Partial Public Class manage_problem_rich
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Returns the problem ID read from hdnProblemID. hdnUpdate selects the path: 1 logs field
    ''' changes against the stored problem, 0 logs a full initial record plus optional logged-date
    ''' override, open/close confirmations and a close entry. Both paths then save the form, update
    ''' billing, and may log an assignment alert; the due-date alert is logged only on the update
    ''' path.
    ''' </summary>
    Public Function Update_Click() As Integer

        Dim strAuditDesc As String = String.Empty
        Dim strActionSubject As String = String.Empty
        Dim strActionMessage As String = String.Empty
        Dim strActionNoteGUID As String = String.Empty
        Dim intAuditLogID As Integer = 0
        Dim intHDNotifyUser As Integer = 0
        Dim oQueueDetails As New QueueDetails()
        Dim oGroupDetails As New GroupDetails()
        Dim oHDUserDetails As New UserDetails()
        Dim oProblemActionDetails As New ProblemActionDetails()
        Dim oMailUtil As New MailUtil()
        Dim strAssignmentAlertComments As String = String.Empty
        Dim strDueDateChangeNotificationComments As String = String.Empty
        Dim blnDueDateChangeNotification As Boolean = False

        ' Every helper gets the page connection string before any of its lookups or audit writes
        ' run.
        oProblemActionDetails.ConnectionString = strConnect
        oGroupDetails.ConnectionString = strConnect
        oQueueDetails.ConnectionString = strConnect
        oHDUserDetails.ConnectionString = strConnect
        oMailUtil.ConnectionString = strConnect

        'Get Key Fields
        intUpdate = hdnUpdate.Value
        ' The hidden values are assigned to Integer fields by implicit conversion, so an empty or
        ' non-numeric value makes this throw before anything is written.
        intProblemID = hdnProblemID.Value
        strActionNoteGUID = txtUpdateGuid.Value
        ' Assumes a UserDetails object is already in Session("HD_USER"); without it this line
        ' fails and nothing is saved.
        intHDUserID = CType(Session("HD_USER"), UserDetails).UserID

        'Get form values 
        oProblemDetails2 = Me.Get_FormProblemDetails(intUpdate)

        ' Read up front because the assignment-alert comments go both to GenerateAuditLogs on the
        ' update path and into the [ASSIGNMENTALERTCOMMENTS] placeholder further down.
        strAssignmentAlertComments = txtAssignmentAlertComments.Value
        strDueDateChangeNotificationComments = txtDueDateNotificationComments.Value

        'If problem being updated...
        If intUpdate = 1 Then
            ' Reloads the stored problem just before GenerateAuditLogs, which is handed
            ' oProblemDetails1 alongside the form-built oProblemDetails2.
            Get_ProblemDetails(intProblemID, 1, 0, 0)
            oProblemDetails2.GenerateAuditLogs(intHDUserID, oProblemDetails1, oProblemDetails2, oProblemActionDetails, oGlobalSettings, strAssignmentAlertComments, strGeoLocation)
        End If

        'If problem being added...
        If intUpdate = 0 Then
            'Get queue, skill group and user names
            oQueueDetails.QueueID = oProblemDetails2.QueueID
            ' oQueueDetails filled here is reused by the open and closed confirmation blocks later
            ' on the add path; those blocks read its subject and message templates without
            ' reloading.
            oQueueDetails.GetQueueDetails()
            oProblemDetails2.QueueName = oQueueDetails.QueueName
            oGroupDetails.GroupID = oProblemDetails2.SkillGroupID
            oGroupDetails.SetGroupDetails()
            oProblemDetails2.SkillGroupName = oGroupDetails.GroupName
            oHDUserDetails.UserID = oProblemDetails2.UserID
            oHDUserDetails.GetUserDetails()
            oProblemDetails2.UserFirstName = oHDUserDetails.UserFirstName
            oProblemDetails2.UserLastName = oHDUserDetails.UserLastName

            'log problem details into audit log as intial record of problem action record
            strAuditDesc = oGlobalSettings.SysLabels("SysLabel34") & ": " & oProblemDetails2.ProblemID & "<br>" & _
            "Logged By: " & oProblemDetails2.HDUserFullName & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel3") & ": " & oProblemDetails2.Problem & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel35") & ": " & oProblemDetails2.ProblemType & "<br>" & _
            "Received By: " & oProblemDetails2.ReceivedBy & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel5") & ": " & oProblemDetails2.Description & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel6") & ": " & oProblemDetails2.SolutionType & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel7") & ": " & oProblemDetails2.Solution & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel8") & ": " & oProblemDetails2.QueueName & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel9") & ": " & oProblemDetails2.SkillGroupName & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel10") & ": " & oProblemDetails2.UserFirstName & " " & oProblemDetails2.UserLastName & "<br>" & _
            "Urgency: " & Me.lstUrgency.SelectedItem.Text & "Risk: " & Me.lstRisk.SelectedItem.Text & _
            oGlobalSettings.SysLabels("SysLabel11") & ": " & oProblemDetails2.PriorityID & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel12") & ": " & GetKey(1, oProblemDetails2.Key1) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel13") & ": " & GetKey(2, oProblemDetails2.Key2) & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel14") & ": " & GetKey(3, oProblemDetails2.Key3) & "<br>" &
            "Due Date: "
            ' Comparing a Date with Nothing tests for the default Date value, so an unset due date
            ' adds only the line break after the label.
            If oProblemDetails2.DueDate <> Nothing Then
                strAuditDesc = strAuditDesc & oProblemDetails2.DueDate & "<br>"
            Else
                strAuditDesc = strAuditDesc & "<br>"
            End If
            strAuditDesc = strAuditDesc & "Est Soln Date: "
            If oProblemDetails2.EstSolDate <> Nothing Then
                strAuditDesc = strAuditDesc & oProblemDetails2.EstSolDate & "<br>"
            Else
                strAuditDesc = strAuditDesc & "<br>"
            End If

            strAuditDesc = strAuditDesc & "Product Type: " & Me.lstProductType.SelectedItem.Text & "Product: " & Me.lstProduct.SelectedItem.Text & "Impact: " & Me.lstImpact.SelectedItem.Text & "Service Area: " & Me.lstServiceArea.SelectedItem.Text & "Symptom Code: " & Me.lstSymptomCode.SelectedItem.Text & "Cause Code: " & Me.lstCauseCode.SelectedItem.Text & "Primary Requestor <br>" & _
            "Company: " & oProblemDetails2.CompanyName & "<br>" & _
            "Job Title: " & oProblemDetails2.JobTitle & "<br>" & _
            "First Name: " & oProblemDetails2.FirstName & "<br>" & _
            "Last Name: " & oProblemDetails2.LastName & "<br>" & _
            "Email: " & oProblemDetails2.Email & "<br>" & _
            "Phone: " & oProblemDetails2.Phone & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel15") & ": " & oProblemDetails2.Division & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel16") & ": " & oProblemDetails2.Department & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel17") & ": " & oProblemDetails2.Location & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel18") & ": " & oProblemDetails2.Computer & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel19") & ": " & oProblemDetails2.Username & "<br>" & _
            "Secondary Requestor <br>" & _
            "Company: " & oProblemDetails2.ReqCompanyName & "<br>" & _
            "Job Title: " & oProblemDetails2.ReqJobTitle & "<br>" & _
            "First Name: " & oProblemDetails2.ReqFirstName & "<br>" & _
            "Last Name: " & oProblemDetails2.ReqLastName & "<br>" & _
            "Email: " & oProblemDetails2.ReqEmail & "<br>" & _
            "Phone: " & oProblemDetails2.ReqPhone & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel15") & ": " & oProblemDetails2.ReqDivision & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel16") & ": " & oProblemDetails2.ReqDepartment & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel17") & ": " & oProblemDetails2.ReqLocation & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel18") & ": " & oProblemDetails2.ReqComputer & "<br>" & _
            oGlobalSettings.SysLabels("SysLabel19") & ": " & oProblemDetails2.ReqUsername & "<br>"

            ' Doubles each apostrophe before the text goes to Update_AuditLog, so "it's" is stored
            ' as "it''s".
            strAuditDesc = Replace(strAuditDesc, "'", "''")
            ' The returned audit-log ID is needed by CommitAttachments on the next line to attach
            ' files uploaded under the form's GUID to this entry.
            intAuditLogID = oProblemActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, 133, intHDUserID, strAuditDesc, "", "", "", "", oProblemDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            oProblemActionDetails.CommitAttachments(strActionNoteGUID, intAuditLogID, -1)

        End If

        'Update problem record with form values 
        Set_ProblemDetails()

        'Update/Add Call Billing
        If oGlobalSettings.CallBillingReadOnly = False Then
            ' Billing is written only when the global setting allows editing; otherwise billing
            ' details stay as they are.
            Update_BillingDetails1(oProblemDetails2, intSiteID)
        End If

        If intUpdate = 0 Then
            'Update Date logged
            If IsNumeric(Me.hdnOverrideLoggedDate.Value) = True Then
                ' Override runs only when the hidden flag is numeric and exactly 1, and then only
                ' if the typed date parses; an unparsable date skips both the UPDATE and its audit
                ' entry.
                If CInt(Me.hdnOverrideLoggedDate.Value) = 1 Then
                    Dim dtNewLoggedDate As Date = Nothing
                    Dim intReplicationID As Integer = 0
                    If IsDate(Me.txtRecordLogDate.Value) = True Then
                        dtNewLoggedDate = CDate(Me.txtRecordLogDate.Value)
                        ' 2 ^ intSiteID gives a Double that is converted to Integer, so site 3
                        ' gives 8; a site ID of 31 or more does not fit in an Integer and raises
                        ' an overflow.
                        intReplicationID = 2 ^ intSiteID
                        ' The date is written as yyyy/MM/dd HH:mm:ss, e.g. 2 March at 14:05
                        ' becomes "…/03/02 14:05:00", a fixed order that does not depend on the
                        ' server culture. This runs after Set_ProblemDetails, so the direct write
                        ' is the last change made to DateEntered here.
                        strSQL = "UPDATE tbl_Problems SET DateEntered = '" & Format(dtNewLoggedDate, "yyyy/MM/dd HH:mm:ss") & "', SysReplication = " & intReplicationID.ToString & " WHERE ProblemID = " & CStr(intProblemID)
                        Dim oDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
                        oDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

                        ' The old value comes from oProblemDetails1.DateEntered and the new one
                        ' from the parsed text box, both shown through oDateFormat.DisplayFormat.
                        strAuditDesc = "Date Logged changed from " & _
                        oDateFormat.DisplayFormat(oProblemDetails1.DateEntered, True) & " to " & oDateFormat.DisplayFormat(dtNewLoggedDate, True)

                        intAuditLogID = oProblemActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, 141, intHDUserID, strAuditDesc, "", "", "", "", oProblemDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)

                    End If
                End If
            End If

            'Check to see if the open problem notification is being send
            If cboxNotify1.Checked = True Then
                'Get email subject
                If oQueueDetails.ProblemOpenSubject <> "" Then
                    ' With a template "Request opened", a prefix "[" and a suffix "]", problem 42
                    ' gives "Request opened [42]"; an empty template leaves the subject empty with
                    ' no tag at all.
                    strActionSubject = oQueueDetails.ProblemOpenSubject & " " & oGlobalSettings.ProblemTagPrefix & oProblemDetails2.ProblemID.ToString() & oGlobalSettings.ProblemTagSuffix
                Else
                    strActionSubject = ""
                End If
                'Get email message
                strActionMessage = oQueueDetails.ProblemOpenMessage
                'Parse mail message, new subject, list of hdusers to email and answer arrays
                If oMailUtil.GetProblemDetails(intProblemID) = True Then
                    ' Placeholders are substituted only when GetProblemDetails finds the problem;
                    ' if it returns False the raw template subject and message are logged
                    ' unchanged.
                    strActionSubject = oMailUtil.ParseProblemMailText(strActionSubject, intRegionID, True)
                    strActionMessage = oMailUtil.ParseProblemMailText(strActionMessage, intRegionID, True)
                End If
                'Log open confirmation action
                intActionID = 134
                strActionDesc = oGlobalSettings.SysLabels("SysLabel33") & " open confirmation"
                intAuditLogID = oProblemActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, intActionID, intHDUserID, strActionDesc, "", "", "", "", strActionSubject, strActionMessage, "", 0, 0, 1, 1, strGeoLocation)
            End If

            'Check to see if we need to close the problem
            If oProblemDetails2.SolutionTypeID = 3 Then
                ' Written only when the solution type ID is 3, and unlike the other entries it
                ' passes intHDUserID in the fifteenth argument instead of 0.
                intActionID = 129
                strAuditDesc = oGlobalSettings.SysLabels("SysLabel33") & " resolved and closed"
                intAuditLogID = oProblemActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, intActionID, intHDUserID, strAuditDesc, "", "", "", "", oProblemDetails2.Problem, "", "", 0, intHDUserID, 1, 1, strGeoLocation)
            End If

            'Check to see if the closed problem notification is being send
            If cboxNotify2.Checked = True Then
                'Get email subject
                If oQueueDetails.ProblemClosedSubject <> "" Then
                    strActionSubject = oQueueDetails.ProblemClosedSubject & " " & oGlobalSettings.ProblemTagPrefix & oProblemDetails2.ProblemID.ToString() & oGlobalSettings.ProblemTagSuffix
                Else
                    strActionSubject = ""
                End If
                'Get email message
                strActionMessage = oQueueDetails.ProblemClosedMessage
                'Parse mail message, new subject, list of hdusers to email and answer arrays
                If oMailUtil.GetProblemDetails(intProblemID) = True Then
                    strActionSubject = oMailUtil.ParseProblemMailText(strActionSubject, intRegionID, True)
                    strActionMessage = oMailUtil.ParseProblemMailText(strActionMessage, intRegionID, True)
                End If
                'Log Request Closed action
                intActionID = 135
                strActionDesc = oGlobalSettings.SysLabels("SysLabel33") & " closed confirmation"
                intAuditLogID = oProblemActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, intActionID, intHDUserID, strActionDesc, "", "", "", "", strActionSubject, strActionMessage, "", 0, 0, 1, 1, strGeoLocation)
            End If
        End If

        'Check to see if the exception has been selected and we need to notify someone
        If oProblemDetails2.UserID <> 0 And oProblemDetails2.UserID <> intHDUserID And oProblemDetails2.QueueID <> 0 And Me.txtAssignmentAlertStatus.Value = "1" And oProblemDetails2.SolutionTypeID <> 3 Then
            ' Reached only when the problem has an assignee who is not the current user, has a
            ' queue, the hidden alert status is "1" and the solution type is not 3. The queue is
            ' reloaded here because on the update path oQueueDetails has not been filled yet.
            oQueueDetails.QueueID = oProblemDetails2.QueueID
            If oQueueDetails.GetQueueDetails = True Then

                'Get email subject
                If oQueueDetails.ProblemPAASubject <> "" Then
                    strActionSubject = oQueueDetails.ProblemPAASubject & " " & oGlobalSettings.ProblemTagPrefix & intProblemID.ToString() & oGlobalSettings.ProblemTagSuffix
                Else
                    strActionSubject = ""
                End If
                'Get email notifications
                strActionMessage = oQueueDetails.ProblemPAAMessage
                'Parse mail message, new subject, list of hdusers to email and answer arrays
                If oMailUtil.GetProblemDetails(intProblemID) = True Then
                    strActionSubject = oMailUtil.ParseProblemMailText(strActionSubject, intRegionID, True)
                    strActionMessage = oMailUtil.ParseProblemMailText(strActionMessage, intRegionID, True)
                End If

                ' Applied after ParseProblemMailText, so the user's comments are inserted as typed
                ' and are never parsed for placeholders; the match ignores case and replaces every
                ' occurrence.
                strActionMessage = Replace(strActionMessage, "[ASSIGNMENTALERTCOMMENTS]", strAssignmentAlertComments, 1, -1, CompareMethod.Text)

                'Log Notification action
                intActionID = 138
                strActionDesc = oGlobalSettings.SysLabels("SysLabel33") & " assignment alert"
                intHDNotifyUser = 1
                ' Unlike the confirmation entries, this passes 1 instead of intHDUserID as the
                ' fifth argument, puts the assignee's e-mail in the eighth and sets the notify
                ' flag to 1.
                intAuditLogID = oProblemActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, intActionID, 1, strActionDesc, "", oProblemDetails2.UserEmail, "", "", strActionSubject, strActionMessage, "", 0, 0, intHDNotifyUser, 1, strGeoLocation)
            End If
        End If

        'Check to see if we need to notify someone of the change due date
        If IsNumeric(Me.hdnDueDateChangeNotification.Value) = True Then
            ' A missing or non-numeric hidden value leaves the due-date notification off rather
            ' than raising an error.
            If CInt(Me.hdnDueDateChangeNotification.Value) = 1 Then
                blnDueDateChangeNotification = True
            End If
        End If

        'Check to see if the exception has been selected and we need to notify someone
        If intUpdate <> 0 And blnDueDateChangeNotification = True Then
            ' Only on the update path; the queue is loaded again from the form's queue ID, and if
            ' GetQueueDetails returns False no entry is logged.
            oQueueDetails.QueueID = oProblemDetails2.QueueID
            If oQueueDetails.GetQueueDetails = True Then

                'Get email subject
                If oQueueDetails.ProblemDDNSubject <> "" Then
                    strActionSubject = oQueueDetails.ProblemDDNSubject & " " & oGlobalSettings.ProblemTagPrefix & intProblemID.ToString() & oGlobalSettings.ProblemTagSuffix
                Else
                    strActionSubject = ""
                End If
                'Get email notifications
                strActionMessage = oQueueDetails.ProblemDDNMessage
                'Parse mail message, new subject, list of hdusers to email and answer arrays
                If oMailUtil.GetProblemDetails(intProblemID) = True Then
                    strActionSubject = oMailUtil.ParseProblemMailText(strActionSubject, intRegionID, True)
                    strActionMessage = oMailUtil.ParseProblemMailText(strActionMessage, intRegionID, True)
                End If

                ' Same ordering as the assignment alert: comments are inserted after parsing,
                ' case-insensitively, for every occurrence of the token.
                strActionMessage = Replace(strActionMessage, "[DUEDATECHANGEDCOMMENTS]", strDueDateChangeNotificationComments, 1, -1, CompareMethod.Text)

                'Log Notification action
                intActionID = 142
                strActionDesc = oGlobalSettings.SysLabels("SysLabel33") & " Due Date / Priority Change Notification"
                intHDNotifyUser = 1
                ' No recipient address is passed here, unlike the assignment alert, which passes
                ' the assignee's e-mail.
                intAuditLogID = oProblemActionDetails.Update_AuditLog(intProblemID, 0, intSiteID, intActionID, 1, strActionDesc, "", "", "", "", strActionSubject, strActionMessage, "", 0, 0, intHDNotifyUser, 1, strGeoLocation)
            End If
        End If

        ' Releases the local helpers; oProblemDetails1 and oProblemDetails2 stay as page-level
        ' state for later use in the request.
        oQueueDetails = Nothing
        oGroupDetails = Nothing
        oHDUserDetails = Nothing
        oProblemActionDetails = Nothing
        oMailUtil = Nothing

        ' On the add path this is still the value read from hdnProblemID, not one read back after
        ' saving.
        Return intProblemID

    End Function

    ''' <summary>
    ''' Fills one of the three assignment dropdowns: level 1 lists active queues, 2 the active skill
    ''' groups of queue intParent1ID, 3 the assignable users of that queue and group intParent2ID.
    ''' intAssignmentValue, when non-zero and present, becomes the selected item. Only levels 1 to 3
    ''' build a query or fill a list. The result is always True.
    ''' </summary>
    Public Function Set_AssignmentList(ByVal intAssignmentLevel As Integer, ByVal intParent1ID As Integer, ByVal intParent2ID As Integer, ByVal intAssignmentValue As Integer) As Boolean

        Dim intCount As Integer = 0
        Dim i As Integer = 0
        Dim strItemText As String = String.Empty
        Dim strLastNameField As String = String.Empty
        Dim strDataField1 As String = String.Empty
        Dim strDataField2 As String = String.Empty
        Dim oAssignmentReader As SqlClient.SqlDataReader
        Dim strFullName As String = String.Empty

        Select Case intAssignmentLevel
            Case 1 'Queue
                strSQL = "SELECT tbl_Queues.QueueID, tbl_Queues.QueueName From tbl_Queues WHERE QueueStatus = 1 Order By QueueName"
                strDataField1 = "QueueID"
                strDataField2 = "QueueName"
            Case 2 'Skill Group
                strSQL = "SELECT DISTINCT tbl_QueueGroups.QueueID, tbl_QueueGroups.GroupID, tbl_Groups.GroupName, tbl_Groups.GroupStatus From tbl_QueueGroups INNER JOIN tbl_Groups ON tbl_QueueGroups.GroupID = tbl_Groups.GroupID WHERE QueueID = " & intParent1ID.ToString() & " AND GroupStatus = 1 Order By GroupName"
                strDataField1 = "GroupID"
                strDataField2 = "GroupName"
            Case 3 'User
                strSQL = "SELECT DISTINCT tbl_QueueGroupUsers.QueueID, tbl_QueueGroupUsers.GroupID, tbl_QueueGroupUsers.UserID, tbl_Users.Username, tbl_Users.FirstName, tbl_Users.LastName, tbl_Users.Archived From tbl_QueueGroupUsers INNER JOIN tbl_Users ON tbl_QueueGroupUsers.UserID = tbl_Users.UserID WHERE QueueID = " & intParent1ID.ToString() & " AND GroupID = " & intParent2ID.ToString() & " AND CanBeAssignedJobs = 1"
                ' The UNION adds the problem's current user from oProblemDetails1 when that user
                ' is archived, so an archived assignee still appears and stays selectable. UNION
                ' also drops a row that is identical in both halves, and ORDER BY LastName sorts
                ' the combined list.
                strSQL = strSQL & " UNION  SELECT " & intParent1ID.ToString() & " As QueueID, " & intParent2ID.ToString() & " As GroupID, UserID,  Username, FirstName, LastName, Archived  FROM tbl_Users WHERE UserID = " & oProblemDetails1.UserID & " AND Archived = 1 Order By LastName"
                strDataField1 = "UserID"
                strDataField2 = "FirstName"
                strLastNameField = "LastName"
        End Select

        ' The reader is consumed in the matching Select branch below and closed once at the end
        ' for all three levels.
        Dim oDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        oAssignmentReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)
        intCount = 0
        Select Case intAssignmentLevel
            Case 1 'Queue
                Me.lstQueue.Items.Clear()
                ' Each list starts with a "{ Select Below }" item of value "0", so a value of 0 or
                ' one that is not found leaves this placeholder selected.
                Me.lstQueue.Items.Add(New ListItem("{ Select Below }", "0"))
                Do While oAssignmentReader.Read()
                    intCount = intCount + 1
                    strItemText = oAssignmentReader(strDataField2)
                    Me.lstQueue.Items.Add(New ListItem(strItemText, CStr(oAssignmentReader(strDataField1))))
                Loop
                Me.lstQueue.DataBind()
                If intAssignmentValue <> 0 Then
                    ' Selection is matched by the item's value (the ID as text), not by its
                    ' position; FindByValue returns Nothing when absent and IndexOf then gives -1,
                    ' which skips the assignment.
                    i = Me.lstQueue.Items.IndexOf(Me.lstQueue.Items.FindByValue(intAssignmentValue.ToString()))
                    If i <> -1 Then
                        Me.lstQueue.SelectedIndex = i
                    End If
                End If
            Case 2 'Skill Group
                Me.lstSkillGroup.Items.Clear()
                Me.lstSkillGroup.Items.Add(New ListItem("{ Select Below }", "0"))
                Do While oAssignmentReader.Read()
                    intCount = intCount + 1
                    strItemText = oAssignmentReader(strDataField2)
                    Me.lstSkillGroup.Items.Add(New ListItem(strItemText, CStr(oAssignmentReader(strDataField1))))
                Loop
                If intAssignmentValue <> 0 Then
                    i = Me.lstSkillGroup.Items.IndexOf(Me.lstSkillGroup.Items.FindByValue(intAssignmentValue.ToString()))
                    If i <> -1 Then
                        Me.lstSkillGroup.SelectedIndex = i
                    End If
                End If
            Case 3 'User
                Me.lstUser.Items.Clear()
                Me.lstUser.Items.Add(New ListItem("{ Select Below }", "0"))
                Do While oAssignmentReader.Read()
                    intCount = intCount + 1
                    ' Builds "First Last", dropping a null part, e.g. FirstName "Ann" with a null
                    ' LastName gives "Ann"; a null first name with last name "Lee" gives " Lee".
                    strFullName = ""
                    If Not IsDBNull(oAssignmentReader(strDataField2)) Then
                        strFullName = CStr(oAssignmentReader(strDataField2))
                    End If
                    If Not IsDBNull(oAssignmentReader(strLastNameField)) Then
                        strFullName = strFullName & " " & CStr(oAssignmentReader(strLastNameField))
                    End If
                    ' Archived users get a " (Archived)" suffix, so "Ann Lee" becomes "Ann Lee
                    ' (Archived)"; only users from the UNION half can carry it, because the first
                    ' half has no archived filter but does require CanBeAssignedJobs = 1.
                    If Not IsDBNull(oAssignmentReader("Archived")) Then
                        If CBool(oAssignmentReader("Archived")) = True Then
                            strFullName = strFullName & " (Archived)"
                        End If
                    End If
                    Me.lstUser.Items.Add(New ListItem(strFullName, CStr(oAssignmentReader(strDataField1))))
                Loop
                If intAssignmentValue <> 0 Then
                    i = Me.lstUser.Items.IndexOf(Me.lstUser.Items.FindByValue(intAssignmentValue.ToString()))
                    If i <> -1 Then
                        Me.lstUser.SelectedIndex = i
                    End If
                End If
        End Select
        oAssignmentReader.Close()
        oAssignmentReader = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Returns the problem's queue, skill group and user through the ByRef arguments. The LEFT
    ''' joins keep the problem row even when an assignment is missing: IDs then come back as 0 and
    ''' names as "Not Assigned". If no row matches intProblemID, every ByRef value keeps what the
    ''' caller passed except strUserFullName, which is reset to empty.
    ''' </summary>
    Public Sub Get_ProblemAssignment(ByVal intProblemID As Integer, ByRef intQueueID As Integer, ByRef strQueueName As String, ByRef intSkillGroupID As Integer, ByRef strSkillGroupName As String, ByRef intUserID As Integer, ByRef strUserFullName As String)

        Dim intCount As Integer = 0
        Dim oDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        'Get the assignment of the problem
        strSQL = "SELECT tbl_Problems.QueueID, tbl_Problems.GroupID, tbl_Problems.UserID, tbl_Queues.QueueName, tbl_Groups.GroupName, tbl_Users.FirstName, tbl_Users.LastName " & _
        "FROM tbl_Problems LEFT OUTER JOIN tbl_Queues ON tbl_Problems.QueueID = tbl_Queues.QueueID LEFT OUTER JOIN tbl_Groups ON tbl_Problems.GroupID = tbl_Groups.GroupID LEFT OUTER JOIN tbl_Users ON tbl_Problems.UserID = tbl_Users.UserID WHERE ProblemID = " & intProblemID.ToString
        Dim oProblemReader As SqlClient.SqlDataReader
        oProblemReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)
        intCount = 0
        ' Reset before reading so a missing problem row gives an empty name rather than the
        ' caller's previous text.
        strUserFullName = String.Empty
        Do While oProblemReader.Read()
            intCount = intCount + 1
            If Not IsDBNull(oProblemReader("QueueID")) Then
                intQueueID = oProblemReader("QueueID")
            Else
                intQueueID = 0
            End If
            If Not IsDBNull(oProblemReader("GroupID")) Then
                intSkillGroupID = oProblemReader("GroupID")
            Else
                intSkillGroupID = 0
            End If
            If Not IsDBNull(oProblemReader("UserID")) Then
                intUserID = oProblemReader("UserID")
            Else
                intUserID = 0
            End If
            If Not IsDBNull(oProblemReader("QueueName")) Then
                strQueueName = oProblemReader("QueueName")
            Else
                strQueueName = "Not Assigned"
            End If
            If Not IsDBNull(oProblemReader("GroupName")) Then
                strSkillGroupName = oProblemReader("GroupName")
            Else
                strSkillGroupName = "Not Assigned"
            End If
            ' A null first name gives "Not Assigned" even when a last name exists; otherwise the
            ' last name is appended after a space when present.
            If Not IsDBNull(oProblemReader("FirstName")) Then
                strUserFullName = oProblemReader("FirstName")
                If Not IsDBNull(oProblemReader("LastName")) Then
                    strUserFullName = strUserFullName & " " & CStr(oProblemReader("LastName"))
                End If
            Else
                strUserFullName = "Not Assigned"
            End If
        Loop
        oProblemReader.Close()
        oProblemReader = Nothing

    End Sub

    ''' <summary>
    ''' Writes JavaScript text into strJSText3 defining two parallel arrays per queue/group pair
    ''' (ii, jj): SubSubCats1 holds user IDs and SubSubCats2 the encoded full names. intNumUsers
    ''' gets the number of users found. intSubSubCatIndex is set only when ii and jj equal the
    ''' current category indexes and the user matches intUserID; otherwise it keeps its incoming
    ''' value.
    ''' </summary>
    Public Sub Get_Users(ByVal intHDQueueID As Integer, ByVal intHDGroupID As Integer, ByVal ii As Integer, ByVal jj As Integer, ByRef intNumUsers As Integer, ByRef strJSText3 As String, ByVal intUserID As Integer, ByVal intCatIndex As Integer, ByVal intSubCatIndex As Integer, ByRef intSubSubCatIndex As Integer)
        ' *** populates USERS "2nd level sub-sub-categories" 

        Dim intSSCount As Integer = 0
        Dim intSSSID As Integer = 0
        Dim strFirstName As String = String.Empty
        Dim strLastName As String = String.Empty
        Dim strSSSFullName As String = String.Empty

        ' Both outputs are cleared first so a queue/group with no assignable users returns an
        ' empty string and 0.
        strJSText3 = ""
        intNumUsers = 0

        Dim oDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        strSQL = "SELECT tbl_QueueGroupUsers.QueueID, tbl_QueueGroupUsers.GroupID, tbl_QueueGroupUsers.UserID, " & _
        "tbl_Users.FirstName, tbl_Users.LastName, tbl_Users.CanBeAssignedJobs " & _
        "FROM tbl_QueueGroupUsers Inner Join tbl_Users ON tbl_QueueGroupUsers.UserID = tbl_Users.UserID WHERE QueueID = " & intHDQueueID.ToString() & " AND GroupID = " & intHDGroupID.ToString() & " AND CanBeAssignedJobs = 1 ORDER BY LastName"
        Dim oSubSubCatReader As SqlClient.SqlDataReader
        oSubSubCatReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)
        intSSCount = 0
        Do While oSubSubCatReader.Read()
            intSSCount = intSSCount + 1
            intSSSID = oSubSubCatReader("UserID")
            strFirstName = oSubSubCatReader("FirstName").ToString()
            strLastName = oSubSubCatReader("LastName").ToString()
            strSSSFullName = strFirstName & " " & strLastName

            ' Entries are numbered from 1, e.g. for ii=2, jj=5 the first user yields
            ' SubSubCats1_2_5[1] and SubSubCats2_2_5[1]. Names go through JavaScriptStringEncode
            ' so quotes cannot end the single-quoted literal; IDs are integers and need no
            ' encoding.
            strJSText3 = strJSText3 & "SubSubCats1_" & ii.ToString() & "_" & jj.ToString() & "[" & intSSCount.ToString & "] = '" & intSSSID.ToString() & "';" & vbCrLf & _
            "SubSubCats2_" & ii.ToString() & "_" & jj.ToString() & "[" & intSSCount.ToString & "] = '" & System.Web.HttpUtility.JavaScriptStringEncode(strSSSFullName) & "';" & vbCrLf & vbCrLf

            ' The index stored is the 1-based array position, matching the numbering used in the
            ' generated script.
            If intCatIndex = ii AndAlso intSubCatIndex = jj AndAlso intSSSID = intUserID Then
                intSubSubCatIndex = intSSCount
            End If

        Loop
        oSubSubCatReader.Close()
        oSubSubCatReader = Nothing
        oDatabase = Nothing
        intNumUsers = intSSCount
        ' The declarations are prepended after the loop because the count is known only then;
        ' arrays are sized count + 1, so two users give new Array(3) with slot 0 unused. With no
        ' users nothing is declared.
        If intSSCount <> 0 Then
            strJSText3 = "var SubSubCats1_" & ii.ToString() & "_" & jj.ToString() & " = new Array(" & (intSSCount + 1).ToString() & ");" & vbCrLf & _
            "var SubSubCats2_" & ii.ToString() & "_" & jj.ToString() & " = new Array(" & (intSSCount + 1).ToString() & ");" & vbCrLf & vbCrLf & strJSText3
        End If

    End Sub

    ''' <summary>
    ''' Returns the queue's PriorityStart, or 0 when the queue row is missing or the column is null.
    ''' </summary>
    Public Function Get_QueuePriority(ByVal intQueueID As Integer) As Integer

        Dim intPriorityStart As Integer = 0
        ' This local strSQL hides the page-level field, so unlike the other methods here this one
        ' leaves the shared query text unchanged.
        Dim strSQL As String = String.Empty
        Dim oDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        strSQL = "SELECT tbl_Queues.PriorityStart FROM tbl_Queues WHERE QueueID = " & intQueueID.ToString
        intPriorityStart = 0
        Dim oQueueReader As SqlClient.SqlDataReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)
        ' Only the first row is read; QueueID is expected to identify a single queue.
        If oQueueReader.Read() Then
            If IsDBNull(oQueueReader("PriorityStart")) = False Then
                intPriorityStart = CInt(oQueueReader("PriorityStart"))
            End If
        End If
        oQueueReader.Close()
        oQueueReader = Nothing
        Return intPriorityStart

    End Function

End Class
