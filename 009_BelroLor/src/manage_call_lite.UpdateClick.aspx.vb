' Saves the call submitted on the manage_call_lite page, records what changed in the audit log and
' returns the call id. The hdnUpdate value picks the path. With 1, the stored call is loaded into
' oCallDetails1 and each field that differs from the submitted oCallDetails2 gets its own audit
' entry. With 0, names are looked up, one creation entry listing every field is written, and
' attachments stored under the txtUpdateGuid value are committed to it. Set_CallDetails and the
' billing update follow, then an optional override of the logged date for new calls. Finally the
' confirmation, assignment-alert and due-date notification entries are built from queue mail
' templates that MailUtil fills in.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.VisualBasic
Imports System.Web.UI

Partial Public Class manage_call_lite
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Handles both an edit (hdnUpdate 1) and a new call (hdnUpdate 0). Any other value skips both
    ''' the per-field audit and the creation block. It still reaches the due-date notification
    ''' check, because that check only tests intUpdate &lt;&gt; 0.
    ''' </summary>
    Public Function Update_Click() As Integer

        ' Reused for every entry. Each branch overwrites it before use, except the creation
        ' narrative, which is built up across several statements.
        Dim strAuditNarrative As String = String.Empty
        Dim strEmailSubject As String = String.Empty
        Dim strEmailMessage As String = String.Empty
        Dim strAttachmentGuid As String = String.Empty
        ' Receives results from Update_AuditLog. Its only read is the creation entry's value,
        ' which goes to CommitAttachments.
        Dim intAlertSet As Integer = 0
        Dim intSendMail As Integer = 0
        Dim ActionDetails As New AlreRen.belroLor.Library.ActionDetails
        Dim QueueDetails As New AlreRen.belroLor.Library.QueueDetails
        Dim GroupDetails As New AlreRen.belroLor.Library.GroupDetails
        Dim UserDetails As New AlreRen.belroLor.Library.UserDetails
        Dim MailUtil As New AlreRen.belroLor.Library.MailUtil
        Dim strAssignmentAlertComments As String = String.Empty
        Dim strDueDateChangeComments As String = String.Empty
        ' Set from hdnDueDateChangeNotification near the end and gates the due-date notification
        ' mail. It is separate from blnDueDateChange, which only records whether the due date
        ' differs.
        Dim blnDueDateNotification As Boolean = False


        ' All five helpers share the page connection string and need it before any lookup or log
        ' write runs.
        ActionDetails.ConnectionString = strConnect
        GroupDetails.ConnectionString = strConnect
        QueueDetails.ConnectionString = strConnect
        UserDetails.ConnectionString = strConnect
        MailUtil.ConnectionString = strConnect

        ' The control values are strings converted implicitly to integer fields, so a blank or
        ' non-numeric value throws here, before anything is written.
        intUpdate = hdnUpdate.Value
        intCallID = txtCallID.Value
        ' The attachment guid is used only on the new-call path, where it is passed to
        ' CommitAttachments.
        strAttachmentGuid = txtUpdateGuid.Value

        ' The session must hold a UserDetails object under HD_USER; if it is missing, the cast
        ' yields Nothing and reading UserID throws. This id is the actor on most audit entries.
        intHDUserID = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID

        ' oCallDetails2 holds the submitted values. Every comparison below treats it as the new
        ' state and oCallDetails1 as the old one.
        oCallDetails2 = Get_FormCallDetails(intUpdate)

        ' Each comment box is read once. The assignment comments go into the queue, skill group
        ' and user change entries and replace [ASSIGNMENTALERTCOMMENTS] in the alert mail. The
        ' due-date comments replace [DUEDATECHANGEDCOMMENTS].
        strAssignmentAlertComments = txtAssignmentAlertComments.Value
        strDueDateChangeComments = txtDueDateNotificationComments.Value

        ' On the update path each changed field writes its own entry, so editing three fields
        ' writes three entries. The fourth argument of Update_AuditLog is a numeric code per kind
        ' of change; the three key fields all pass 4.
        If intUpdate = 1 Then 'got a call ID 
            ' Called before any comparison, because every branch below reads oCallDetails1 as the
            ' stored values.
            Get_CallDetails(intCallID, 1)
            If oCallDetails2.Problem <> oCallDetails1.Problem Then
            ' The problem and description narratives quote the full old and new text with <br>
            ' breaks. The other single-value changes use inline from/to wording.
            strAuditNarrative = CStr(oGlobalSettings.SysLabels("SysLabel3")) & " updated from<br><br>" & oCallDetails1.Problem & "<br><br>to<br><br>" & oCallDetails2.Problem
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 27, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If
            If oCallDetails2.Description <> oCallDetails1.Description Then
            strAuditNarrative = CStr(oGlobalSettings.SysLabels("SysLabel5")) & " updated from<br><br>" & oCallDetails1.Description & "<br><br>to<br><br>" & oCallDetails2.Description
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 28, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If
            ' Changes are detected by id but reported by display text. For example, CallTypeID
            ' moving from 2 to 5 is logged with the CallType text of each details object.
            If oCallDetails2.CallTypeID <> oCallDetails1.CallTypeID Then
            strAuditNarrative = CStr(oGlobalSettings.SysLabels("SysLabel4")) & " updated from " & oCallDetails1.CallType & " to " & oCallDetails2.CallType
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 1, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If
            If oCallDetails2.ReceivedByID <> oCallDetails1.ReceivedByID Then
                strAuditNarrative = "The " & CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Received By has been updated from " & oCallDetails1.ReceivedBy & " to " & oCallDetails2.ReceivedBy
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 2, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If
            If oCallDetails2.SolutionTypeID <> oCallDetails1.SolutionTypeID Then
            strAuditNarrative = CStr(oGlobalSettings.SysLabels("SysLabel6")) & " updated from " & oCallDetails1.SolutionType & " to " & oCallDetails2.SolutionType
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 7, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If
            If oCallDetails2.Solution <> oCallDetails1.Solution Then
            strAuditNarrative = CStr(oGlobalSettings.SysLabels("SysLabel7")) & " updated from " & oCallDetails1.Solution & " to " & oCallDetails2.Solution
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 11, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If
            If oCallDetails2.PriorityID <> oCallDetails1.PriorityID Then
            ' Priority is logged as raw ids, for example "updated from 2 to 4", because no name
            ' lookup is done for it.
            strAuditNarrative = CStr(oGlobalSettings.SysLabels("SysLabel11")) & " updated from " & oCallDetails1.PriorityID.ToString & " to " & oCallDetails2.PriorityID.ToString
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 3, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If
            If oCallDetails2.Key1 <> oCallDetails1.Key1 Then
                ' GetKey is called only when the key value changed, once for the old value and
                ' once for the new one, so unchanged keys cost no lookup.
                oCallDetails1.Key1Text = GetKey(1, oCallDetails1.Key1)
                oCallDetails2.Key1Text = GetKey(1, oCallDetails2.Key1)
                strAuditNarrative = CStr(oGlobalSettings.SysLabels("SysLabel12")) & " updated from " & oCallDetails1.Key1Text & " to " & oCallDetails2.Key1Text
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 4, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If
            If oCallDetails2.Key2 <> oCallDetails1.Key2 Then
                oCallDetails1.Key2Text = GetKey(2, oCallDetails1.Key2)
                oCallDetails2.Key2Text = GetKey(2, oCallDetails2.Key2)
                strAuditNarrative = CStr(oGlobalSettings.SysLabels("SysLabel13")) & " updated from " & oCallDetails1.Key2Text & " to " & oCallDetails2.Key2Text
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 4, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If
            If oCallDetails2.Key3 <> oCallDetails1.Key3 Then
                oCallDetails1.Key3Text = GetKey(3, oCallDetails1.Key3)
                oCallDetails2.Key3Text = GetKey(3, oCallDetails2.Key3)
                strAuditNarrative = CStr(oGlobalSettings.SysLabels("SysLabel14")) & " updated from " & oCallDetails1.Key3Text & " to " & oCallDetails2.Key3Text
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 4, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            ' Urgency through cause code use fixed English wording in the page field strActionDesc
            ' instead of a SysLabel. They pass codes 33 to 40 in order.
            If oCallDetails2.UrgencyID <> oCallDetails1.UrgencyID Then

                strActionDesc = "Urgency updated from " & oCallDetails1.Urgency & " to " & oCallDetails2.Urgency
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 33, intHDUserID, strActionDesc, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)


            End If

            If oCallDetails2.RiskID <> oCallDetails1.RiskID Then
                strActionDesc = "Risk updated from " & oCallDetails1.Risk & " to " & oCallDetails2.Risk
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 34, intHDUserID, strActionDesc, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.ProductTypeID <> oCallDetails1.ProductTypeID Then
                strActionDesc = "Product Type updated from " & oCallDetails1.ProductType & " to " & oCallDetails2.ProductType
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 35, intHDUserID, strActionDesc, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.ProductID <> oCallDetails1.ProductID Then
                strActionDesc = "Product updated from " & oCallDetails1.Product & " to " & oCallDetails2.Product
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 36, intHDUserID, strActionDesc, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.ImpactID <> oCallDetails1.ImpactID Then
                strActionDesc = "Impact updated from " & oCallDetails1.Impact & " to " & oCallDetails2.Impact
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 37, intHDUserID, strActionDesc, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.ServiceAreaID <> oCallDetails1.ServiceAreaID Then
                strActionDesc = "Service Area updated from " & oCallDetails1.ServiceArea & " to " & oCallDetails2.ServiceArea
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 38, intHDUserID, strActionDesc, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.SymptomCodeID <> oCallDetails1.SymptomCodeID Then
                strActionDesc = "Symptom Code updated from " & oCallDetails1.SymptomCode & " to " & oCallDetails2.SymptomCode
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 39, intHDUserID, strActionDesc, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.CauseCodeID <> oCallDetails1.CauseCodeID Then
                strActionDesc = "Cause Code updated from " & oCallDetails1.CauseCode & " to " & oCallDetails2.CauseCode
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 40, intHDUserID, strActionDesc, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            ' Queue, skill group and user changes resolve names for both ids. They pass "Help Desk
            ' Notification" and the assignment comments in the eleventh and twelfth argument
            ' positions, the same positions the mail entries below use for subject and message.
            If oCallDetails2.QueueID <> oCallDetails1.QueueID Then
                oCallDetails1.QueueName = Get_QueueName(oCallDetails1.QueueID)
                oCallDetails2.QueueName = Get_QueueName(oCallDetails2.QueueID)
            strActionDesc = CStr(oGlobalSettings.SysLabels("SysLabel8")) & " changed from " & oCallDetails1.QueueName & " to " & oCallDetails2.QueueName
                intAlertSet = ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 8, intHDUserID, strActionDesc, "", "", "", "", "Help Desk Notification", strAssignmentAlertComments, "", 0, 0, 1, 1, strGeoLocation)
            End If
            If oCallDetails2.SkillGroupID <> oCallDetails1.SkillGroupID Then
                oCallDetails1.SkillGroupName = Get_SkillGroupName(oCallDetails1.SkillGroupID)
                oCallDetails2.SkillGroupName = Get_SkillGroupName(oCallDetails2.SkillGroupID)
            strActionDesc = CStr(oGlobalSettings.SysLabels("SysLabel9")) & " changed from " & oCallDetails1.SkillGroupName & " to " & oCallDetails2.SkillGroupName
                intAlertSet = ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 9, intHDUserID, strActionDesc, "", "", "", "", "Help Desk Notification", strAssignmentAlertComments, "", 0, 0, 1, 1, strGeoLocation)
            End If
            If oCallDetails2.UserID <> oCallDetails1.UserID Then
                oCallDetails1.UserFullName = Get_UserFullName(oCallDetails1.UserID)
                oCallDetails2.UserFullName = Get_UserFullName(oCallDetails2.UserID)
            strActionDesc = CStr(oGlobalSettings.SysLabels("SysLabel20")) & " changed from " & oCallDetails1.UserFullName & " to " & oCallDetails2.UserFullName
                intAlertSet = ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 10, intHDUserID, strActionDesc, "", "", "", "", "Help Desk Notification", strAssignmentAlertComments, "", 0, 0, 1, 1, strGeoLocation)
            End If
            ' DateTime.MinValue marks a due date left empty on the form. In that case no entry is
            ' written and blnDueDateChange keeps whatever value it already had. Any difference
            ' down to the tick counts as a change.
            If oCallDetails2.DueDate <> System.DateTime.MinValue Then
                If oCallDetails2.DueDate <> oCallDetails1.DueDate Then
                    strAuditNarrative = "Due Date updated from " & oCallDetails1.DueDate.ToString & " to " & oCallDetails2.DueDate.ToString
                    ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 5, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    blnDueDateChange = True
                Else
                    blnDueDateChange = False
                End If
            End If
            ' Follows the due-date pattern for the estimated solution date, with code 6, and sets
            ' blnEstSolDateChange.
            If oCallDetails2.EstSolDate <> System.DateTime.MinValue Then
                If oCallDetails2.EstSolDate <> oCallDetails1.EstSolDate Then
                    strAuditNarrative = "Estimated Solution Date updated from " & oCallDetails1.EstSolDate.ToString & " to " & oCallDetails2.EstSolDate.ToString
                    ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 6, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    blnEstSolDateChange = True
                Else
                    blnEstSolDateChange = False
                End If
            End If
            ' A difference in any of the eleven primary requestor fields writes one combined entry
            ' listing all eleven before and after, not one entry per field.
            If oCallDetails2.CompanyName <> oCallDetails1.CompanyName Or _
                oCallDetails2.JobTitle <> oCallDetails1.JobTitle Or _
                  oCallDetails2.Username <> oCallDetails1.Username Or _
                  oCallDetails2.FirstName <> oCallDetails1.FirstName Or _
                  oCallDetails2.LastName <> oCallDetails1.LastName Or _
                  oCallDetails2.Email <> oCallDetails1.Email Or _
                  oCallDetails2.Phone <> oCallDetails1.Phone Or _
                  oCallDetails2.Division <> oCallDetails1.Division Or _
                  oCallDetails2.Department <> oCallDetails1.Department Or _
                  oCallDetails2.Location <> oCallDetails1.Location Or _
                  oCallDetails2.Computer <> oCallDetails1.Computer Then
                ' This narrative separates lines with vbNewLine, unlike the <br> used by the
                ' problem and description entries.
                strAuditNarrative = "The Primary Requestor has been updated from " & vbNewLine & vbNewLine _
                    & "Company: " & oCallDetails1.CompanyName & vbNewLine _
                    & "Job Title: " & oCallDetails1.JobTitle & vbNewLine _
                    & "First Name: " & oCallDetails1.FirstName & vbNewLine _
                    & "LastName: " & oCallDetails1.LastName & vbNewLine _
                    & "Email: " & oCallDetails1.Email & vbNewLine _
                    & "Phone: " & oCallDetails1.Phone & vbNewLine _
                    & CStr(oGlobalSettings.SysLabels("SysLabel15")) & ": " & oCallDetails1.Division & vbNewLine _
                    & CStr(oGlobalSettings.SysLabels("SysLabel16")) & ": " & oCallDetails1.Department & vbNewLine _
                    & CStr(oGlobalSettings.SysLabels("SysLabel17")) & ": " & oCallDetails1.Location & vbNewLine _
                    & CStr(oGlobalSettings.SysLabels("SysLabel18")) & ": " & oCallDetails1.Computer & vbNewLine _
                     & CStr(oGlobalSettings.SysLabels("SysLabel19")) & ": " & oCallDetails1.Username & vbNewLine & vbNewLine _
                     & "To " & vbNewLine & vbNewLine _
                    & "Company: " & oCallDetails2.CompanyName & vbNewLine _
                    & "Job Title: " & oCallDetails2.JobTitle & vbNewLine _
                    & "First Name: " & oCallDetails2.FirstName & vbNewLine _
                    & "LastName: " & oCallDetails2.LastName & vbNewLine _
                    & "Email: " & oCallDetails2.Email & vbNewLine _
                    & "Phone: " & oCallDetails2.Phone & vbNewLine _
                    & CStr(oGlobalSettings.SysLabels("SysLabel15")) & ": " & oCallDetails2.Division & vbNewLine _
                    & CStr(oGlobalSettings.SysLabels("SysLabel16")) & ": " & oCallDetails2.Department & vbNewLine _
                    & CStr(oGlobalSettings.SysLabels("SysLabel17")) & ": " & oCallDetails2.Location & vbNewLine _
                    & CStr(oGlobalSettings.SysLabels("SysLabel18")) & ": " & oCallDetails2.Computer & vbNewLine _
                    & CStr(oGlobalSettings.SysLabels("SysLabel19")) & ": " & oCallDetails2.Username & vbNewLine
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 12, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If
            ' Same check and combined narrative as the primary requestor, for the Req-prefixed
            ' fields, logged with code 13.
            If oCallDetails2.ReqCompanyName <> oCallDetails1.ReqCompanyName Or _
                 oCallDetails2.ReqJobTitle <> oCallDetails1.ReqJobTitle Or _
                   oCallDetails2.ReqUsername <> oCallDetails1.ReqUsername Or _
                   oCallDetails2.ReqFirstName <> oCallDetails1.ReqFirstName Or _
                   oCallDetails2.ReqLastName <> oCallDetails1.ReqLastName Or _
                   oCallDetails2.ReqEmail <> oCallDetails1.ReqEmail Or _
                   oCallDetails2.ReqPhone <> oCallDetails1.ReqPhone Or _
                   oCallDetails2.ReqDivision <> oCallDetails1.ReqDivision Or _
                   oCallDetails2.ReqDepartment <> oCallDetails1.ReqDepartment Or _
                   oCallDetails2.ReqLocation <> oCallDetails1.ReqLocation Or _
                   oCallDetails2.ReqComputer <> oCallDetails1.ReqComputer Then
                strAuditNarrative = "The Secondary Requestor has been updated from " & vbNewLine & vbNewLine _
                   & "Company: " & oCallDetails1.ReqCompanyName & vbNewLine _
                   & "Job Title: " & oCallDetails1.ReqJobTitle & vbNewLine _
                   & "First Name: " & oCallDetails1.ReqFirstName & vbNewLine _
                   & "Last Name: " & oCallDetails1.ReqLastName & vbNewLine _
                   & "Email: " & oCallDetails1.ReqEmail & vbNewLine _
                   & "Phone: " & oCallDetails1.ReqPhone & vbNewLine _
                   & CStr(oGlobalSettings.SysLabels("SysLabel15")) & ": " & oCallDetails1.ReqDivision & vbNewLine _
                   & CStr(oGlobalSettings.SysLabels("SysLabel16")) & ": " & oCallDetails1.ReqDepartment & vbNewLine _
                   & CStr(oGlobalSettings.SysLabels("SysLabel17")) & ": " & oCallDetails1.ReqLocation & vbNewLine _
                   & CStr(oGlobalSettings.SysLabels("SysLabel18")) & ": " & oCallDetails1.ReqComputer & vbNewLine _
                   & CStr(oGlobalSettings.SysLabels("SysLabel19")) & ": " & oCallDetails1.ReqUsername & vbNewLine & vbNewLine _
                   & "To " & vbNewLine & vbNewLine _
                   & "Company: " & oCallDetails2.ReqCompanyName & vbNewLine _
                   & "Job Title: " & oCallDetails2.ReqJobTitle & vbNewLine _
                   & "First Name: " & oCallDetails2.ReqFirstName & vbNewLine _
                   & "Last Name: " & oCallDetails2.ReqLastName & vbNewLine _
                   & "Email: " & oCallDetails2.ReqEmail & vbNewLine _
                   & "Phone: " & oCallDetails2.ReqPhone & vbNewLine _
                   & CStr(oGlobalSettings.SysLabels("SysLabel15")) & ": " & oCallDetails2.ReqDivision & vbNewLine _
                   & CStr(oGlobalSettings.SysLabels("SysLabel16")) & ": " & oCallDetails2.ReqDepartment & vbNewLine _
                   & CStr(oGlobalSettings.SysLabels("SysLabel17")) & ": " & oCallDetails2.ReqLocation & vbNewLine _
                   & CStr(oGlobalSettings.SysLabels("SysLabel18")) & ": " & oCallDetails2.ReqComputer & vbNewLine _
                   & CStr(oGlobalSettings.SysLabels("SysLabel19")) & ": " & oCallDetails2.ReqUsername & vbNewLine
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 13, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
            End If

        End If

        ' On the creation path, queue, skill group and assigned user names are looked up by id for
        ' the narrative. QueueDetails stays loaded and later supplies the open and closed mail
        ' templates, so this lookup must stay ahead of those blocks.
        If intUpdate = 0 Then   '------------------------------------ creating new call
            QueueDetails.QueueID = oCallDetails2.QueueID
            QueueDetails.GetQueueDetails()
            oCallDetails2.QueueName = QueueDetails.QueueName
            GroupDetails.GroupID = oCallDetails2.SkillGroupID
            GroupDetails.SetGroupDetails()
            oCallDetails2.SkillGroupName = GroupDetails.GroupName
            UserDetails.UserID = oCallDetails2.UserID
            UserDetails.GetUserDetails()
            oCallDetails2.UserFirstName = UserDetails.UserFirstName
            oCallDetails2.UserLastName = UserDetails.UserLastName

        ' The creation narrative lists every field of the new call. Urgency and risk come from
        ' SelectedItem.Text, so both drop-downs must have a selection or this statement throws.
        strAuditNarrative = CStr(oGlobalSettings.SysLabels("SysLabel2")) & ": " & oCallDetails2.CallID & "<br>Logged By: " & oCallDetails2.HDUserFullName & "<br>" _
   & CStr(oGlobalSettings.SysLabels("SysLabel3")) & ": " & oCallDetails2.Problem & "<br>" _
   & CStr(oGlobalSettings.SysLabels("SysLabel4")) & ": " & oCallDetails2.CallType & "<br>Received By: " & oCallDetails2.ReceivedBy & "<br>" _
   & CStr(oGlobalSettings.SysLabels("SysLabel5")) & ": " & oCallDetails2.Description & "<br>" _
   & CStr(oGlobalSettings.SysLabels("SysLabel6")) & ": " & oCallDetails2.SolutionType & "<br>" _
   & CStr(oGlobalSettings.SysLabels("SysLabel7")) & ": " & oCallDetails2.Solution & "<br>" _
   & CStr(oGlobalSettings.SysLabels("SysLabel8")) & ": " & oCallDetails2.QueueName & "<br>" _
   & CStr(oGlobalSettings.SysLabels("SysLabel9")) & ": " & oCallDetails2.SkillGroupName & "<br>" _
   & CStr(oGlobalSettings.SysLabels("SysLabel10")) & ": " & oCallDetails2.UserFirstName & " " & oCallDetails2.UserLastName & "<br>" _
& "Urgency: " & lstUrgency.SelectedItem.Text & "<br>" _
& "Risk: " & lstRisk.SelectedItem.Text & "<br>" _
   & CStr(oGlobalSettings.SysLabels("SysLabel11")) & ": " & oCallDetails2.PriorityID & "<br>" _
   & CStr(oGlobalSettings.SysLabels("SysLabel12")) & ": " & GetKey(1, oCallDetails2.Key1) & "<br>" _
   & CStr(oGlobalSettings.SysLabels("SysLabel13")) & ": " & GetKey(2, oCallDetails2.Key2) & "<br>" _
   & CStr(oGlobalSettings.SysLabels("SysLabel14")) & ": " & GetKey(3, oCallDetails2.Key3) & "<br>"

        ' An empty due or estimated solution date prints its label with no value instead of the
        ' MinValue date.
        If oCallDetails2.DueDate <> System.DateTime.MinValue Then
            strAuditNarrative = strAuditNarrative & "Due Date: " & oCallDetails2.DueDate & "<br>"
        Else
            strAuditNarrative = strAuditNarrative & "Due Date: " & "<br>"
        End If
        If oCallDetails2.EstSolDate <> System.DateTime.MinValue Then
            strAuditNarrative = strAuditNarrative & "Est Soln Date: " & oCallDetails2.EstSolDate & "<br>"
        Else
            strAuditNarrative = strAuditNarrative & "Est Soln Date: " & "<br>"
        End If

        ' Appends the remaining list fields and both requestor blocks with <br> separators. Each
        ' lst control read here also needs a selected item.
        strAuditNarrative = strAuditNarrative _
               & "Product Type: " & lstProductType.SelectedItem.Text & "<br>" _
                & "Product: " & lstProduct.SelectedItem.Text & "<br>" _
                & "Impact: " & lstImpact.SelectedItem.Text & "<br>" _
                & "Service Area: " & lstServiceArea.SelectedItem.Text & "<br>" _
                & "Symptom Code: " & lstSymptomCode.SelectedItem.Text & "<br>" _
                & "Cause Code: " & lstCauseCode.SelectedItem.Text & "<br>" _
                      & "Primary Requestor " & "<br>" _
      & "Company: " & oCallDetails2.CompanyName & "<br>" _
      & "Job Title: " & oCallDetails2.JobTitle & "<br>" _
      & "First Name: " & oCallDetails2.FirstName & "<br>" _
      & "Last Name: " & oCallDetails2.LastName & "<br>" _
      & "Email: " & oCallDetails2.Email & "<br>" _
      & "Phone: " & oCallDetails2.Phone & "<br>" _
       & CStr(oGlobalSettings.SysLabels("SysLabel15")) & ": " & oCallDetails2.Division & "<br>" _
      & CStr(oGlobalSettings.SysLabels("SysLabel16")) & ": " & oCallDetails2.Department & "<br>" _
      & CStr(oGlobalSettings.SysLabels("SysLabel17")) & ": " & oCallDetails2.Location & "<br>" _
      & CStr(oGlobalSettings.SysLabels("SysLabel18")) & ": " & oCallDetails2.Computer & "<br>" _
         & CStr(oGlobalSettings.SysLabels("SysLabel19")) & ": " & oCallDetails2.Username & "<br>" _
   & "Secondary Requestor " & "<br>" _
      & "Company: " & oCallDetails2.ReqCompanyName & "<br>" _
      & "Job Title: " & oCallDetails2.ReqJobTitle & "<br>" _
      & "First Name: " & oCallDetails2.ReqFirstName & "<br>" _
      & "Last Name: " & oCallDetails2.ReqLastName & "<br>" _
      & "Email: " & oCallDetails2.ReqEmail & "<br>" _
      & "Phone: " & oCallDetails2.ReqPhone & "<br>" _
       & CStr(oGlobalSettings.SysLabels("SysLabel15")) & ": " & oCallDetails2.ReqDivision & "<br>" _
      & CStr(oGlobalSettings.SysLabels("SysLabel16")) & ": " & oCallDetails2.ReqDepartment & "<br>" _
      & CStr(oGlobalSettings.SysLabels("SysLabel17")) & ": " & oCallDetails2.ReqLocation & "<br>" _
      & CStr(oGlobalSettings.SysLabels("SysLabel18")) & ": " & oCallDetails2.ReqComputer & "<br>" _
                        & CStr(oGlobalSettings.SysLabels("SysLabel19")) & ": " & oCallDetails2.ReqUsername & "<br>"

        ' Single quotes in the creation narrative are doubled before it is passed on; for example,
        ' it's becomes it''s.
        strAuditNarrative = Replace(strAuditNarrative, "'", "''")
            ' The value returned for the creation entry goes to CommitAttachments as its second
            ' argument, along with the guid. The eleventh argument carries the problem text.
            intAlertSet = ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 20, intHDUserID, strAuditNarrative, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            ActionDetails.CommitAttachments(strAttachmentGuid, intAlertSet, -1)

        End If   '-------------------------------------------- end of intUpdate = 0

        ' Called after all the audit comparisons above. The logged-date override below follows it
        ' and updates tbl_Calls by CallID.
        Set_CallDetails()


        ' Billing is written only when the global setting does not mark it read-only; the site id
        ' is passed along.
        If Not oGlobalSettings.CallBillingReadOnly Then
            Update_BillingDetails1(oCallDetails2, intSiteID)
        End If

        ' For a new call, an override flag of 1 and a parseable date replace DateEntered.
        ' IsNumeric and IsDate guard the conversions, so a blank or malformed value skips the
        ' override without an error.
        If intUpdate = 0 Then     '-------------------------------- set date entered after call Created flagged
            If IsNumeric(hdnOverrideLoggedDate.Value) Then
                If CInt(hdnOverrideLoggedDate.Value) = 1 Then
                    If IsDate(txtRecordLogDate.Value) Then
                        Dim dtRecordLoggedDate As Date = txtRecordLogDate.Value
                        ' 2 ^ intSiteID has a single bit set for this site, for example site 3
                        ' gives 8. The ^ operator yields a Double, which is converted to Integer
                        ' here.
                        Dim intSysReplication As Integer = 2 ^ intSiteID
                        ' The date is written year first with a 24-hour clock, so the text does
                        ' not depend on the server's culture settings.
                        strSQL = "UPDATE tbl_Calls SET DateEntered = '" & Format(dtRecordLoggedDate, "yyyy/MM/dd HH:mm:ss") & "', " & _
                                 "SysReplication = " & intSysReplication.ToString & " " & _
                                 "WHERE CallID = " & intCallID.ToString
                        ' The update goes through an Enterprise Library SqlDatabase on the same
                        ' connection string, outside the helper classes.
                        Dim oDatabase As New SqlDatabase(strConnect)
                        oDatabase.ExecuteNonQuery(CommandType.Text, strSQL)
                        ' Both dates are shown through oDateFormat.DisplayFormat with True as the
                        ' second argument, and the change is logged with code 30.
                        strAuditNarrative = "Date Logged changed from " & oDateFormat.DisplayFormat(oCallDetails1.DateEntered, True) & " to " & oDateFormat.DisplayFormat(dtRecordLoggedDate, True)
                        intAlertSet = ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 30, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                End If
            End If
        End If


        ' Mail text for a new call is handed to Update_AuditLog as the eleventh and twelfth
        ' arguments; this method calls no send routine itself.
        If intUpdate = 0 Then
            If cboxNotify1.Checked Then
                ' The subject is the template subject, a space, and then the call id wrapped in
                ' the configured tag prefix and suffix. For example, "Opened" with prefix [ and
                ' suffix ] for call 42 gives "Opened [42]". An empty template subject gives an
                ' empty subject, not a bare tag.
                If QueueDetails.OpenSubject <> "" Then
                    strEmailSubject = QueueDetails.OpenSubject & " " & oGlobalSettings.CallTagPrefix & oCallDetails2.CallID.ToString & oGlobalSettings.CallTagSuffix
                Else
                    strEmailSubject = ""
                End If
                strEmailMessage = QueueDetails.OpenMessage
                ' Placeholders are expanded only when MailUtil.GetCallDetails returns True;
                ' otherwise the raw template text is used.
                If MailUtil.GetCallDetails(intCallID) Then
                    strEmailSubject = MailUtil.ParseMailText(strEmailSubject, intRegionID, True)
                    strEmailMessage = MailUtil.ParseMailText(strEmailMessage, intRegionID, True)
                End If
                ' The survey checksum is applied after placeholder parsing, so it sees the parsed
                ' message.
                If oGlobalSettings.IxvadorSurveys Then
                    strEmailMessage = MailUtil.ApplySurveyCheckSum(strEmailMessage, oGlobalSettings.IxvadorSurveyURL, intCallID)
                End If

                intActionID = 21
                strActionDesc = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " open confirmation"
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intHDUserID, strActionDesc, "", "", "", "", strEmailSubject, strEmailMessage, "", 0, 0, 1, 1, strGeoLocation)
            End If


            ' A new call saved with solution type id 3 gets a resolved-and-closed entry with code
            ' 16. This entry passes the current user id in the fifteenth position, where the other
            ' entries pass 0.
            If oCallDetails2.SolutionTypeID = 3 Then
                intActionID = 16
                strAuditNarrative = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " resolved and closed"
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intHDUserID, strAuditNarrative, "", "", "", "", "", "", "", 0, intHDUserID, 1, 1, strGeoLocation)
            End If

            ' The closed confirmation repeats the open-confirmation steps with the queue's closed
            ' templates and code 22.
            If cboxNotify2.Checked Then
                If QueueDetails.ClosedSubject <> "" Then
                    strEmailSubject = QueueDetails.ClosedSubject & " " & oGlobalSettings.CallTagPrefix & oCallDetails2.CallID.ToString & oGlobalSettings.CallTagSuffix
                Else
                    strEmailSubject = ""
                End If
                strEmailMessage = QueueDetails.ClosedMessage
                If MailUtil.GetCallDetails(intCallID) Then
                    strEmailSubject = MailUtil.ParseMailText(strEmailSubject, intRegionID, True)
                    strEmailMessage = MailUtil.ParseMailText(strEmailMessage, intRegionID, True)
                End If
                If oGlobalSettings.IxvadorSurveys Then
                    strEmailMessage = MailUtil.ApplySurveyCheckSum(strEmailMessage, oGlobalSettings.IxvadorSurveyURL, intCallID)
                End If

                intActionID = 22
                strActionDesc = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " closed confirmation"
                ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intHDUserID, strActionDesc, "", "", "", "", strEmailSubject, strEmailMessage, "", 0, 0, 1, 1, strGeoLocation)

            End If
        End If

        ' The assignment alert needs an assigned user other than the current user, a queue, and
        ' txtAssignmentAlertStatus equal to the string "1". It applies to new and updated calls
        ' alike.
        If (oCallDetails2.UserID <> 0) And _
        (oCallDetails2.UserID <> intHDUserID) And _
        (oCallDetails2.QueueID <> 0) And _
        (txtAssignmentAlertStatus.Value = "1") Then

            ' Calls with solution type id 3 get no assignment alert.
            If oCallDetails2.SolutionTypeID <> 3 Then


                ' QueueDetails is reloaded here because the update path never loaded it. If
                ' GetQueueDetails returns False, no alert entry is written.
                QueueDetails.QueueID = oCallDetails2.QueueID
                If QueueDetails.GetQueueDetails() Then
                    If QueueDetails.CAASubject <> "" Then
                        ' The subject tag uses intCallID here, whereas the new-call mails above
                        ' use oCallDetails2.CallID.
                        strEmailSubject = QueueDetails.CAASubject & " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix
                    Else
                        strEmailSubject = ""
                    End If
                    strEmailMessage = QueueDetails.CAAMessage
                    If MailUtil.GetCallDetails(intCallID) Then
                        strEmailSubject = MailUtil.ParseMailText(strEmailSubject, intRegionID, True)
                        strEmailMessage = MailUtil.ParseMailText(strEmailMessage, intRegionID, True)
                    End If
                    If oGlobalSettings.IxvadorSurveys Then
                        strEmailMessage = MailUtil.ApplySurveyCheckSum(strEmailMessage, oGlobalSettings.IxvadorSurveyURL, intCallID)
                    End If

                    ' Replaces every [ASSIGNMENTALERTCOMMENTS] token, matched case-insensitively;
                    ' start 1 and count -1 mean all occurrences. This runs after parsing and the
                    ' survey checksum.
                    strEmailMessage = Replace(strEmailMessage, "[ASSIGNMENTALERTCOMMENTS]", strAssignmentAlertComments, 1, -1, CompareMethod.Text)
                    intActionID = 25
                    strActionDesc = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " assignment alert"

                    intSendMail = 1
                    ' The assigned user's email goes in the eighth argument, and the fifth
                    ' argument is 1 instead of intHDUserID.
                    intAlertSet = ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, 1, strActionDesc, "", oCallDetails2.UserEmail, "", "", strEmailSubject, strEmailMessage, "", 0, 0, intSendMail, 1, strGeoLocation)

                End If

            End If

        End If

        ' IsNumeric is checked first, so a blank value leaves the notification off instead of
        ' throwing in CInt.
        If IsNumeric(hdnDueDateChangeNotification.Value) Then
            If CInt(hdnDueDateChangeNotification.Value) = 1 Then
                blnDueDateNotification = True
            End If
        End If


        ' Written only when intUpdate is nonzero and the flag is 1. blnDueDateChange is not
        ' consulted, so the form flag alone decides.
        If intUpdate <> 0 And blnDueDateNotification = True Then

            QueueDetails.QueueID = oCallDetails2.QueueID
            ' QueueDetails is reloaded for the call's current queue, and nothing is written if the
            ' lookup returns False.
            If QueueDetails.GetQueueDetails() Then


                If QueueDetails.DDNSubject <> "" Then
                    strEmailSubject = QueueDetails.DDNSubject & " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix
                Else
                    strEmailSubject = ""
                End If
                strEmailMessage = QueueDetails.DDNMessage
                If MailUtil.GetCallDetails(intCallID) Then
                    strEmailSubject = MailUtil.ParseMailText(strEmailSubject, intRegionID, True)
                    strEmailMessage = MailUtil.ParseMailText(strEmailMessage, intRegionID, True)
                End If
                If oGlobalSettings.IxvadorSurveys Then
                    strEmailMessage = MailUtil.ApplySurveyCheckSum(strEmailMessage, oGlobalSettings.IxvadorSurveyURL, intCallID)
                End If


                ' Replaces every [DUEDATECHANGEDCOMMENTS] token case-insensitively, after
                ' placeholder parsing and the survey checksum.
                strEmailMessage = Replace(strEmailMessage, "[DUEDATECHANGEDCOMMENTS]", strDueDateChangeComments, 1, -1, CompareMethod.Text)
                intActionID = 31
                strActionDesc = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Due Date / Priority Change Notification"

                intSendMail = 1
                ' Unlike the assignment alert, no recipient address is passed here. The entry uses
                ' code 31 and 1 as the fifth argument.
                intAlertSet = ActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, 1, strActionDesc, "", "", "", "", strEmailSubject, strEmailMessage, "", 0, 0, intSendMail, 1, strGeoLocation)

            End If
        End If

        ' Only the references are cleared here; none of the helpers is disposed explicitly.
        QueueDetails = Nothing
        GroupDetails = Nothing
        UserDetails = Nothing
        ActionDetails = Nothing
        MailUtil = Nothing

        ' Returns the page field intCallID to the caller for both new and updated calls.
        Return intCallID

    End Function


End Class
