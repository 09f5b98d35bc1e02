' Saves the call form. When editing, it compares the submitted call with the stored one and writes
' one audit log entry for each changed field. When adding, it writes one summary entry for the new
' call and links any staged attachments to that entry. Both modes then call Set_CallDetails, may
' update billing, and write notification audit entries built from queue email templates.
' Class-level fields carry state between these steps and are shared with the rest of the partial
' class: intUpdate, intCallID, intHDUserID, oCallDetails1, oCallDetails2, strActionDesc and
' intActionID. In add mode, the queue loaded for the summary also supplies the open and closed
' notification templates used further down.
#Region "   Imports  "

Imports AlreRen.belroLor.Library
Imports System.Web
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

#End Region

#Region "   Class manage_call_rich  "

Partial Public Class manage_call_rich
    Inherits System.Web.UI.Page

#Region " Class Methods  "

#Region "   Update_Click - Updates the call details fields  "

    ''' <summary>
    ''' Runs the whole save in a fixed order: read the hidden fields, build oCallDetails2 from the
    ''' form, write the audit entries for the mode, call Set_CallDetails, update billing, then queue
    ''' the notifications. It returns the class-level intCallID.
    ''' </summary>
    Public Function Update_Click() As Integer

        ' strActionDetails is reused by every audit entry below. Each change branch overwrites it
        ' completely before writing, so a later entry never carries text from an earlier one.
        Dim strActionDetails As String = String.Empty
        Dim strEmailSubject As String = String.Empty
        Dim strEmailMessage As String = String.Empty
        Dim strUpdateGuid As String = String.Empty
        Dim intActionLogID As Integer = 0
        Dim intNotify As Integer = 0
        Dim oQueueDetails As New QueueDetails
        Dim oGroupDetails As New GroupDetails
        Dim oUserDetails As New UserDetails
        Dim oActionDetails As New ActionDetails
        Dim oMailUtil As New MailUtil
        ' strReason holds the assignment alert comments. It goes into the reason argument of the
        ' queue, skill group and user change entries, and it also replaces the
        ' [ASSIGNMENTALERTCOMMENTS] placeholder in the alert email.
        Dim strReason As String = String.Empty
        ' strDDNReason only fills the [DUEDATECHANGEDCOMMENTS] placeholder in the due date change
        ' notification near the end.
        Dim strDDNReason As String = String.Empty
        ' Stays False unless the due date notification hidden field is exactly 1. It then combines
        ' with update mode to decide whether that notification is written.
        Dim blnNotifyDDNChange As Boolean = False

        ' Every helper object gets the page's strConnect before use. This keeps all audit, queue,
        ' group, user and mail lookups on one database.
        oActionDetails.ConnectionString = strConnect
        oGroupDetails.ConnectionString = strConnect
        oQueueDetails.ConnectionString = strConnect
        oUserDetails.ConnectionString = strConnect
        oMailUtil.ConnectionString = strConnect


        ' CInt throws if either hidden field is blank or not numeric, so the page must always post
        ' both. intUpdate 1 means edit, and 0 means add a new call.
        intUpdate = CInt(hdnUpdate.Value)
        intCallID = CInt(hdnCallID.Value)
        strUpdateGuid = txtUpdateGuid.Value
        ' Requires a UserDetails object in Session("HD_USER"). If it is missing, the cast yields
        ' Nothing and reading UserID throws. The resulting ID is recorded as the acting user on
        ' most audit entries.
        intHDUserID = CType(Session("HD_USER"), UserDetails).UserID

        ' oCallDetails2 holds the submitted values. Every branch below reads it, both as the "to"
        ' side of a comparison and as the source of the new call summary.
        oCallDetails2 = Get_FormCallDetails(intUpdate)

        strReason = txtAssignmentAlertComments.Value
        strDDNReason = txtDueDateNotificationComments.Value

        ' Edit mode. Each field compared below produces its own audit entry only when its value
        ' differs, so an unchanged form writes no field entries.
        If intUpdate = 1 Then

            ' The comparisons below treat oCallDetails1 as the call's stored state, so it is
            ' loaded here before any of them run.
            Get_CallDetails(intCallID, 1)

            If oCallDetails2.Problem <> oCallDetails1.Problem Then
                ' Problem and Description are free text. They are logged as separate old and new
                ' blocks split by blank HTML lines, while the shorter fields use a single "from X
                ' to Y" line.
                strActionDetails = oGlobalSettings.SysLabels("SysLabel3") & " updated from" & "<br>" & "<br>" & oCallDetails1.Problem & "<br>" & "<br>" & "to" & "<br>" & "<br>" & oCallDetails2.Problem
                ' Each field entry passes the new Problem text in the same argument slot. That
                ' gives every entry the call's current subject, whichever field changed.
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 27, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.Description <> oCallDetails1.Description Then
                strActionDetails = oGlobalSettings.SysLabels("SysLabel5") & " updated from" & "<br>" & "<br>" & oCallDetails1.Description & "<br>" & "<br>" & "to" & "<br>" & "<br>" & oCallDetails2.Description
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 28, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            ' The type is compared by ID, but the logged text uses the display names from both
            ' snapshots.
            If oCallDetails2.CallTypeID <> oCallDetails1.CallTypeID Then
                strActionDetails = oGlobalSettings.SysLabels("SysLabel4") & " updated from " & oCallDetails1.CallType & " to " & oCallDetails2.CallType
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 1, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.ReceivedByID <> oCallDetails1.ReceivedByID Then
                strActionDetails = "The " & oGlobalSettings.SysLabels("SysLabel1") & " Received By has been updated from " & oCallDetails1.ReceivedBy & " to " & oCallDetails2.ReceivedBy
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 2, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.SolutionTypeID <> oCallDetails1.SolutionTypeID Then
                strActionDetails = oGlobalSettings.SysLabels("SysLabel6") & " updated from " & oCallDetails1.SolutionType & " to " & oCallDetails2.SolutionType
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 7, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.Solution <> oCallDetails1.Solution Then
                strActionDetails = oGlobalSettings.SysLabels("SysLabel7") & " updated from " & oCallDetails1.Solution & " to " & oCallDetails2.Solution
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 11, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.PriorityID <> oCallDetails1.PriorityID Then
                ' Priority is logged as its numeric IDs, not as names. For example, a change from
                ' 2 to 4 reads "... updated from 2 to 4".
                strActionDetails = oGlobalSettings.SysLabels("SysLabel11") & " updated from " & oCallDetails1.PriorityID.ToString & " to " & oCallDetails2.PriorityID.ToString
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 3, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            ' Key values are converted to text with GetKey only when they differ. Both old and new
            ' text are fetched so the entry shows readable values rather than raw keys.
            If oCallDetails2.Key1 <> oCallDetails1.Key1 Then
                oCallDetails1.Key1Text = GetKey(1, oCallDetails1.Key1)
                oCallDetails2.Key1Text = GetKey(1, oCallDetails2.Key1)
                strActionDetails = oGlobalSettings.SysLabels("SysLabel12") & " updated from " & oCallDetails1.Key1Text & " to " & oCallDetails2.Key1Text
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 4, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.Key2 <> oCallDetails1.Key2 Then
                oCallDetails1.Key2Text = GetKey(2, oCallDetails1.Key2)
                oCallDetails2.Key2Text = GetKey(2, oCallDetails2.Key2)
                strActionDetails = oGlobalSettings.SysLabels("SysLabel13") & " updated from " & oCallDetails1.Key2Text & " to " & oCallDetails2.Key2Text
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 4, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.Key3 <> oCallDetails1.Key3 Then
                oCallDetails1.Key3Text = GetKey(3, oCallDetails1.Key3)
                oCallDetails2.Key3Text = GetKey(3, oCallDetails2.Key3)
                strActionDetails = oGlobalSettings.SysLabels("SysLabel14") & " updated from " & oCallDetails1.Key3Text & " to " & oCallDetails2.Key3Text
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 4, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.UrgencyID <> oCallDetails1.UrgencyID Then
                ' These six fields build their text in the class-level strActionDesc with fixed
                ' English labels, not SysLabels. Each still gets its own action type from 33 to 38
                ' and 39 to 40.
                strActionDesc = "Urgency updated from " & oCallDetails1.Urgency & " to " & oCallDetails2.Urgency
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 33, intHDUserID, strActionDesc, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.RiskID <> oCallDetails1.RiskID Then
                strActionDesc = "Risk updated from " & oCallDetails1.Risk & " to " & oCallDetails2.Risk
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 34, intHDUserID, strActionDesc, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.ProductTypeID <> oCallDetails1.ProductTypeID Then
                strActionDesc = "Product Type updated from " & oCallDetails1.ProductType & " to " & oCallDetails2.ProductType
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 35, intHDUserID, strActionDesc, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.ProductID <> oCallDetails1.ProductID Then
                strActionDesc = "Product updated from " & oCallDetails1.Product & " to " & oCallDetails2.Product
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 36, intHDUserID, strActionDesc, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.ImpactID <> oCallDetails1.ImpactID Then
                strActionDesc = "Impact updated from " & oCallDetails1.Impact & " to " & oCallDetails2.Impact
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 37, intHDUserID, strActionDesc, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.ServiceAreaID <> oCallDetails1.ServiceAreaID Then
                strActionDesc = "Service Area updated from " & oCallDetails1.ServiceArea & " to " & oCallDetails2.ServiceArea
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 38, intHDUserID, strActionDesc, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.SymptomCodeID <> oCallDetails1.SymptomCodeID Then
                strActionDesc = "Symptom Code updated from " & oCallDetails1.SymptomCode & " to " & oCallDetails2.SymptomCode
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 39, intHDUserID, strActionDesc, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.CauseCodeID <> oCallDetails1.CauseCodeID Then
                strActionDesc = "Cause Code updated from " & oCallDetails1.CauseCode & " to " & oCallDetails2.CauseCode
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 40, intHDUserID, strActionDesc, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            ' The queue, skill group and user changes resolve names on demand. Unlike the other
            ' field entries, they pass strReason, so the assignment comments are stored with the
            ' reassignment.
            If oCallDetails2.QueueID <> oCallDetails1.QueueID Then
                oCallDetails1.QueueName = Get_QueueName(oCallDetails1.QueueID)
                oCallDetails2.QueueName = Get_QueueName(oCallDetails2.QueueID)
                strActionDesc = oGlobalSettings.SysLabels("SysLabel8") & " changed from " & oCallDetails1.QueueName & " to " & oCallDetails2.QueueName
                ' intActionLogID keeps the ID of the last reassignment entry written. When several
                ' of these three fields change together, the user change entry's ID is the one
                ' that remains.
                intActionLogID = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 8, intHDUserID, strActionDesc, "", "", "", "", oCallDetails2.Problem, strReason, "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.SkillGroupID <> oCallDetails1.SkillGroupID Then
                oCallDetails1.SkillGroupName = Get_SkillGroupName(oCallDetails1.SkillGroupID)
                oCallDetails2.SkillGroupName = Get_SkillGroupName(oCallDetails2.SkillGroupID)
                strActionDesc = oGlobalSettings.SysLabels("SysLabel9") & " changed from " & oCallDetails1.SkillGroupName & " to " & oCallDetails2.SkillGroupName
                intActionLogID = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 9, intHDUserID, strActionDesc, "", "", "", "", oCallDetails2.Problem, strReason, "", 0, 0, 1, 1, strGeoLocation)
            End If

            If oCallDetails2.UserID <> oCallDetails1.UserID Then
                oCallDetails1.UserFullName = Get_UserFullName(oCallDetails1.UserID)
                oCallDetails2.UserFullName = Get_UserFullName(oCallDetails2.UserID)
                strActionDesc = oGlobalSettings.SysLabels("SysLabel20") & " changed from " & oCallDetails1.UserFullName & " to " & oCallDetails2.UserFullName
                intActionLogID = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 10, intHDUserID, strActionDesc, "", "", "", "", oCallDetails2.Problem, strReason, "", 0, 0, 1, 1, strGeoLocation)
            End If

            ' The due date is compared only when the form supplied one. An empty form date equals
            ' the default Date value from CDate(Nothing), so neither the audit entry nor
            ' blnDueDateChange is touched and the flag keeps its earlier value.
            If oCallDetails2.DueDate <> CDate(Nothing) Then
                If oCallDetails2.DueDate <> oCallDetails1.DueDate Then
                    strActionDetails = "Due Date updated from " & oCallDetails1.DueDate.ToString & " to " & oCallDetails2.DueDate.ToString
                    oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 5, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
                    ' blnDueDateChange is class-level rather than local, so other members of the
                    ' partial class can read the result after this method runs.
                    blnDueDateChange = True
                Else
                    blnDueDateChange = False
                End If
            End If

            ' Same rule as the due date: an empty estimated solution date skips the comparison and
            ' leaves blnEstSolDateChange unchanged.
            If oCallDetails2.EstSolDate <> CDate(Nothing) Then
                If oCallDetails2.EstSolDate <> oCallDetails1.EstSolDate Then
                    strActionDetails = "Estimated Solution Date updated from " & oCallDetails1.EstSolDate.ToString & " to " & oCallDetails2.EstSolDate.ToString
                    oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 6, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
                    blnEstSolDateChange = True
                Else
                    blnEstSolDateChange = False
                End If
            End If

            ' Any one of these eleven primary requestor fields differing triggers a single
            ' combined entry. Or evaluates every comparison, which only costs time since none has
            ' side effects.
            If oCallDetails2.CompanyName <> oCallDetails1.CompanyName _
                Or oCallDetails2.JobTitle <> oCallDetails1.JobTitle _
                Or oCallDetails2.Username <> oCallDetails1.Username _
                Or oCallDetails2.FirstName <> oCallDetails1.FirstName _
                Or oCallDetails2.LastName <> oCallDetails1.LastName _
                Or oCallDetails2.Email <> oCallDetails1.Email _
                Or oCallDetails2.Phone <> oCallDetails1.Phone _
                Or oCallDetails2.Division <> oCallDetails1.Division _
                Or oCallDetails2.Department <> oCallDetails1.Department _
                Or oCallDetails2.Location <> oCallDetails1.Location _
                Or oCallDetails2.Computer <> oCallDetails1.Computer _
            Then

                ' The entry holds a full before and after snapshot of all requestor fields, not
                ' just the changed ones. Lines are separated with vbCrLf here, while the field
                ' entries above use HTML breaks.
                strActionDetails = "The Primary Requestor has been updated from " _
                                    & vbCrLf & vbCrLf _
                                    & "Company: " & oCallDetails1.CompanyName & vbCrLf _
                                    & "Job Title: " & oCallDetails1.JobTitle & vbCrLf _
                                    & "First Name: " & oCallDetails1.FirstName & vbCrLf _
                                    & "LastName: " & oCallDetails1.LastName & vbCrLf _
                                    & "Email: " & oCallDetails1.Email & vbCrLf _
                                    & "Phone: " & oCallDetails1.Phone & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel15") & ": " & oCallDetails1.Division & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel16") & ": " & oCallDetails1.Department & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel17") & ": " & oCallDetails1.Location & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel18") & ": " & oCallDetails1.Computer & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel19") & ": " & oCallDetails1.Username & vbCrLf & vbCrLf _
                                    & "To " _
                                    & vbCrLf & vbCrLf _
                                    & "Company: " & oCallDetails2.CompanyName & vbCrLf _
                                    & "Job Title: " & oCallDetails2.JobTitle & vbCrLf _
                                    & "First Name: " & oCallDetails2.FirstName & vbCrLf _
                                    & "LastName: " & oCallDetails2.LastName & vbCrLf _
                                    & "Email: " & oCallDetails2.Email & vbCrLf _
                                    & "Phone: " & oCallDetails2.Phone & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel15") & ": " & oCallDetails2.Division & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel16") & ": " & oCallDetails2.Department & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel17") & ": " & oCallDetails2.Location & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel18") & ": " & oCallDetails2.Computer & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel19") & ": " & oCallDetails2.Username & vbCrLf

                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 12, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            ' Same rule for the secondary requestor: any of the eleven Req fields differing writes
            ' one combined snapshot entry with action type 13.
            If oCallDetails2.ReqCompanyName <> oCallDetails1.ReqCompanyName _
                Or oCallDetails2.ReqJobTitle <> oCallDetails1.ReqJobTitle _
                Or oCallDetails2.ReqUsername <> oCallDetails1.ReqUsername _
                Or oCallDetails2.ReqFirstName <> oCallDetails1.ReqFirstName _
                Or oCallDetails2.ReqLastName <> oCallDetails1.ReqLastName _
                Or oCallDetails2.ReqEmail <> oCallDetails1.ReqEmail _
                Or oCallDetails2.ReqPhone <> oCallDetails1.ReqPhone _
                Or oCallDetails2.ReqDivision <> oCallDetails1.ReqDivision _
                Or oCallDetails2.ReqDepartment <> oCallDetails1.ReqDepartment _
                Or oCallDetails2.ReqLocation <> oCallDetails1.ReqLocation _
                Or oCallDetails2.ReqComputer <> oCallDetails1.ReqComputer _
            Then

                strActionDetails = "The Secondary Requestor has been updated from " _
                                    & vbCrLf & vbCrLf _
                                    & "Company: " & oCallDetails1.ReqCompanyName & vbCrLf _
                                    & "Job Title: " & oCallDetails1.ReqJobTitle & vbCrLf _
                                    & "First Name: " & oCallDetails1.ReqFirstName & vbCrLf _
                                    & "Last Name: " & oCallDetails1.ReqLastName & vbCrLf _
                                    & "Email: " & oCallDetails1.ReqEmail & vbCrLf _
                                    & "Phone: " & oCallDetails1.ReqPhone & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel15") & ": " & oCallDetails1.ReqDivision & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel16") & ": " & oCallDetails1.ReqDepartment & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel17") & ": " & oCallDetails1.ReqLocation & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel18") & ": " & oCallDetails1.ReqComputer & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel19") & ": " & oCallDetails1.ReqUsername & vbCrLf & vbCrLf _
                                    & "To " _
                                    & vbCrLf & vbCrLf _
                                    & "Company: " & oCallDetails2.ReqCompanyName & vbCrLf _
                                    & "Job Title: " & oCallDetails2.ReqJobTitle & vbCrLf _
                                    & "First Name: " & oCallDetails2.ReqFirstName & vbCrLf _
                                    & "Last Name: " & oCallDetails2.ReqLastName & vbCrLf _
                                    & "Email: " & oCallDetails2.ReqEmail & vbCrLf _
                                    & "Phone: " & oCallDetails2.ReqPhone & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel15") & ": " & oCallDetails2.ReqDivision & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel16") & ": " & oCallDetails2.ReqDepartment & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel17") & ": " & oCallDetails2.ReqLocation & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel18") & ": " & oCallDetails2.ReqComputer & vbCrLf _
                                    & oGlobalSettings.SysLabels("SysLabel19") & ": " & oCallDetails2.ReqUsername & vbCrLf

                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 13, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)

            End If

        End If

        '''''''''''''''''''''''''''''''''''''''''''''''
        'Add New call 
        '''''''''''''''''''''''''''''''''''''''''''''''
        If intUpdate = 0 Then

            ' Add mode. The queue is loaded into oQueueDetails here, and the open and closed
            ' notifications further down read their subject and message templates from this same
            ' object. This lookup must therefore stay ahead of them.
            oQueueDetails.QueueID = oCallDetails2.QueueID
            oQueueDetails.GetQueueDetails()
            oCallDetails2.QueueName = oQueueDetails.QueueName

            ' Group and user names are looked up by ID because the summary shows names, and
            ' oCallDetails2 holds only the IDs from the form.
            oGroupDetails.GroupID = oCallDetails2.SkillGroupID
            oGroupDetails.SetGroupDetails()
            oCallDetails2.SkillGroupName = oGroupDetails.GroupName

            oUserDetails.UserID = oCallDetails2.UserID
            oUserDetails.GetUserDetails()
            oCallDetails2.UserFirstName = oUserDetails.UserFirstName
            oCallDetails2.UserLastName = oUserDetails.UserLastName

            ' Urgency, Risk, and the product and code fields below are read from the lists'
            ' SelectedItem. Each list must have a selection, or reading Text throws a
            ' NullReferenceException.
            strActionDetails = oGlobalSettings.SysLabels("SysLabel2") & ": " & oCallDetails2.CallID & "<br>" _
                                & "Logged By: " & oCallDetails2.HDUserFullName _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel3") & ": " & oCallDetails2.Problem _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel4") & ": " & oCallDetails2.CallType _
                                & "<br>" & "Received By: " & oCallDetails2.ReceivedBy _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel5") & ": " & oCallDetails2.Description _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel6") & ": " & oCallDetails2.SolutionType _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel7") & ": " & oCallDetails2.Solution _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel8") & ": " & oCallDetails2.QueueName _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel9") & ": " & oCallDetails2.SkillGroupName _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel10") & ": " & oCallDetails2.UserFirstName & " " & oCallDetails2.UserLastName _
                                & "<br>" & "Urgency: " & lstUrgency.SelectedItem.Text _
                                & "Risk: " & lstRisk.SelectedItem.Text _
                                & oGlobalSettings.SysLabels("SysLabel11") & ": " & oCallDetails2.PriorityID _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel12") & ": " & GetKey(1, oCallDetails2.Key1) _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel13") & ": " & GetKey(2, oCallDetails2.Key2) _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel14") & ": " & GetKey(3, oCallDetails2.Key3) _
                                & "<br>"

            ' An empty date still prints its label with a blank value, so the summary always has
            ' the same set of lines.
            If oCallDetails2.DueDate <> CDate(Nothing) Then
                strActionDetails = strActionDetails & "Due Date: " & oCallDetails2.DueDate & "<br>"
            Else
                strActionDetails = strActionDetails & "Due Date: " & "<br>"
            End If

            If oCallDetails2.EstSolDate <> CDate(Nothing) Then
                strActionDetails = strActionDetails & "Est Soln Date: " & oCallDetails2.EstSolDate & "<br>"
            Else
                strActionDetails = strActionDetails & "Est Soln Date: " & "<br>"
            End If

            ' The requestor blocks repeat the same fields as the change entries but use HTML
            ' breaks, so the summary displays as HTML.
            strActionDetails = strActionDetails _
                                & "Product Type: " & lstProductType.SelectedItem.Text _
                                & "Product: " & lstProduct.SelectedItem.Text _
                                & "Impact: " & lstImpact.SelectedItem.Text _
                                & "Service Area: " & lstServiceArea.SelectedItem.Text _
                                & "Symptom Code: " & lstSymptomCode.SelectedItem.Text _
                                & "Cause Code: " & lstCauseCode.SelectedItem.Text _
                                & "Primary Requestor " _
                                & "<br>Company: " & oCallDetails2.CompanyName _
                                & "<br>Job Title: " & oCallDetails2.JobTitle _
                                & "<br>First Name: " & oCallDetails2.FirstName _
                                & "<br>Last Name: " & oCallDetails2.LastName _
                                & "<br>Email: " & oCallDetails2.Email _
                                & "<br>Phone: " & oCallDetails2.Phone _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel15") & ": " & oCallDetails2.Division _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel16") & ": " & oCallDetails2.Department _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel17") & ": " & oCallDetails2.Location _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel18") & ": " & oCallDetails2.Computer _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel19") & ": " & oCallDetails2.Username _
                                & "<br>" _
                                & "Secondary Requestor " _
                                & "<br>Company: " & oCallDetails2.ReqCompanyName _
                                & "<br>Job Title: " & oCallDetails2.ReqJobTitle _
                                & "<br>First Name: " & oCallDetails2.ReqFirstName _
                                & "<br>Last Name: " & oCallDetails2.ReqLastName _
                                & "<br>Email: " & oCallDetails2.ReqEmail _
                                & "<br>Phone: " & oCallDetails2.ReqPhone _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel15") & ": " & oCallDetails2.ReqDivision _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel16") & ": " & oCallDetails2.ReqDepartment _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel17") & ": " & oCallDetails2.ReqLocation _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel18") & ": " & oCallDetails2.ReqComputer _
                                & "<br>" & oGlobalSettings.SysLabels("SysLabel19") & ": " & oCallDetails2.ReqUsername _
                                & "<br>"

            ' Only this summary has its single quotes doubled before it is stored. For example,
            ' "it's" becomes "it''s"; the field change entries above pass their text unchanged.
            strActionDetails = Replace(strActionDetails, "'", "''")

            ' The ID of this summary entry is kept so the next line can link attachments to it.
            intActionLogID = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 20, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)

            ' Attachments uploaded during the form session are grouped under strUpdateGuid. This
            ' call ties them to the new summary entry's ID.
            oActionDetails.CommitAttachments(strUpdateGuid, intActionLogID, -1)

        End If

        ' Runs in both modes, after all the field and summary audit entries have been built.
        Set_CallDetails()

        If Not oGlobalSettings.CallBillingReadOnly Then
            ' Billing details are written only when the global settings allow billing edits on
            ' calls.
            Update_BillingDetails1(oCallDetails2, intSiteID)
        End If

        ' The back-dating, open, resolved and closed steps apply to new calls only.
        If intUpdate = 0 Then

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Update the DateEntered for the call (back date call)
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If IsNumeric(hdnOverrideLoggedDate.Value) AndAlso CInt(hdnOverrideLoggedDate.Value) = 1 AndAlso IsDate(txtRecordLogDate.Value) Then
                ' The guard before this line uses AndAlso, so CInt runs only on a numeric value
                ' and CDate only on a valid date string.
                Dim dteLogDate As Date = CDate(txtRecordLogDate.Value)
                ' The replication value is one bit per site, 2 raised to the site ID. For example,
                ' site 3 gives 8. CInt converts the Double result and throws OverflowException
                ' once the site ID makes it exceed the Integer range.
                Dim intSysReplication As Integer = CInt(2 ^ intSiteID)

                ' The date is written in the fixed "yyyy/MM/dd HH:mm:ss" pattern with a 24-hour
                ' clock, whatever display format the user sees.
                strSQL = "UPDATE tbl_Calls SET DateEntered = '" & Format(dteLogDate, "yyyy/MM/dd HH:mm:ss") & "', SysReplication = " & intSysReplication.ToString() & " WHERE CallID = " & intCallID.ToString()
                Dim oDB As Database = New SqlDatabase(strConnect)
                oDB.ExecuteNonQuery(CommandType.Text, strSQL)

                ' Both dates are shown through oDateFormat.DisplayFormat, so the audit text
                ' follows the display format, not the storage pattern used in the update.
                strActionDetails = "Date Logged changed from " & oDateFormat.DisplayFormat(oCallDetails1.DateEntered, True) & " to " & oDateFormat.DisplayFormat(dteLogDate, True)
                intActionLogID = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 30, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
            End If

            'Send Notify User Call Open Notification (Action Type = 21)
            If cboxNotify1.Checked Then

                ' A subject is built only when the queue defines one. The call tag is the prefix,
                ' the call ID and the suffix joined with no spaces, so a subject "Opened", prefix
                ' "[" and suffix "]" give "Opened [42]". Otherwise the subject stays empty.
                If oQueueDetails.OpenSubject <> "" Then
                    strEmailSubject = oQueueDetails.OpenSubject & " " _
                                & oGlobalSettings.CallTagPrefix _
                                & oCallDetails2.CallID.ToString() _
                                & oGlobalSettings.CallTagSuffix
                Else
                    strEmailSubject = ""
                End If

                strEmailMessage = oQueueDetails.OpenMessage

                ' Template placeholders are filled only when the mail helper can load the call. If
                ' it cannot, the raw template text is stored.
                If oMailUtil.GetCallDetails(intCallID) Then
                    strEmailSubject = oMailUtil.ParseMailText(strEmailSubject, intRegionID, True)
                    strEmailMessage = oMailUtil.ParseMailText(strEmailMessage, intRegionID, True)
                End If

                'apply checksum to Survey link within email
                If oGlobalSettings.VersaSurveys = True Then
                    ' When surveys are enabled, the survey link in the message gets a checksum for
                    ' this call ID. This runs after placeholder parsing, on the final message
                    ' text.
                    strEmailMessage = oMailUtil.ApplySurveyCheckSum(strEmailMessage, oGlobalSettings.VersaSurveyURL, intCallID)
                End If

                intActionID = 21
                strActionDesc = oGlobalSettings.SysLabels("SysLabel1") & " open confirmation"
                ' For notifications, the subject and message take the argument slots that field
                ' entries use for Problem and reason, and the notify flag is set to 1.
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intHDUserID, strActionDesc, "", "", "", "", strEmailSubject, strEmailMessage, "", 0, 0, 1, 1, strGeoLocation)

            End If


            'If call logged as resolved and closed post resolve action
            If oCallDetails2.SolutionTypeID = 3 Then
                ' A new call logged with solution type 3 also gets an action 16 entry. That entry
                ' is the only one here that passes intHDUserID in the fifteenth argument.
                intActionID = 16
                strActionDetails = oGlobalSettings.SysLabels("SysLabel1") & " resolved and closed"
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intHDUserID, strActionDetails, "", "", "", "", oCallDetails2.Problem, "", "", 0, intHDUserID, 1, 1, strGeoLocation)
            End If

            'Send Notify User Call Closed Notification (Action Type = 22)
            If cboxNotify2.Checked Then

                ' The closed notification follows the open one's steps with the queue's closed
                ' templates. It depends only on the checkbox, not on the solution type.
                If oQueueDetails.ClosedSubject <> "" Then
                    strEmailSubject = oQueueDetails.ClosedSubject & " " _
                                & oGlobalSettings.CallTagPrefix _
                                & oCallDetails2.CallID.ToString() _
                                & oGlobalSettings.CallTagSuffix

                Else
                    strEmailSubject = ""
                End If

                strEmailMessage = oQueueDetails.ClosedMessage

                If oMailUtil.GetCallDetails(intCallID) Then
                    strEmailSubject = oMailUtil.ParseMailText(strEmailSubject, intRegionID, True)
                    strEmailMessage = oMailUtil.ParseMailText(strEmailMessage, intRegionID, True)
                End If

                'apply checksum to Survey link within email
                If oGlobalSettings.VersaSurveys = True Then
                    strEmailMessage = oMailUtil.ApplySurveyCheckSum(strEmailMessage, oGlobalSettings.VersaSurveyURL, intCallID)
                End If


                intActionID = 22
                strActionDesc = oGlobalSettings.SysLabels("SysLabel1") & " closed confirmation"
                oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, intHDUserID, strActionDesc, "", "", "", "", strEmailSubject, strEmailMessage, "", 0, 0, 1, 1, strGeoLocation)

            End If

        End If

        'Send Notify User Call on Assignment Alert (Action Type = 25)
        If oCallDetails2.UserID <> 0 And _
            oCallDetails2.UserID <> intHDUserID And _
            oCallDetails2.QueueID <> 0 And _
            txtAssignmentAlertStatus.Value = "1" And _
            oCallDetails2.SolutionTypeID <> 3 _
        Then
            ' Reached for new and edited calls alike, when five conditions all hold. The assigned
            ' user must be set and not the current user, a queue must be set, the alert status
            ' field must be "1", and the solution type must not be 3. The queue is reloaded
            ' because edit mode has not loaded it yet.
            oQueueDetails.QueueID = oCallDetails2.QueueID
            If oQueueDetails.GetQueueDetails Then

                ' The subject uses intCallID here, while the open and closed subjects use
                ' oCallDetails2.CallID.
                If oQueueDetails.CAASubject <> "" Then
                    strEmailSubject = oQueueDetails.CAASubject & " " _
                                & oGlobalSettings.CallTagPrefix _
                                & intCallID.ToString() _
                                & oGlobalSettings.CallTagSuffix
                Else
                    strEmailSubject = ""
                End If

                strEmailMessage = oQueueDetails.CAAMessage

                If oMailUtil.GetCallDetails(intCallID) Then
                    strEmailSubject = oMailUtil.ParseMailText(strEmailSubject, intRegionID, True)
                    strEmailMessage = oMailUtil.ParseMailText(strEmailMessage, intRegionID, True)
                End If

                'apply checksum to Survey link within email
                If oGlobalSettings.VersaSurveys = True Then
                    strEmailMessage = oMailUtil.ApplySurveyCheckSum(strEmailMessage, oGlobalSettings.VersaSurveyURL, intCallID)
                End If

                ' The comments are inserted after template parsing, so placeholder-like text typed
                ' into them is not expanded. Replace matches the placeholder without regard to
                ' case and replaces every occurrence (start 1, count -1).
                strEmailMessage = Replace(strEmailMessage, "[ASSIGNMENTALERTCOMMENTS]", strReason, 1, -1, CompareMethod.Text)

                intActionID = 25
                strActionDesc = oGlobalSettings.SysLabels("SysLabel1") & " assignment alert"
                intNotify = 1

                ' This entry is recorded with user ID 1 instead of the current user, and it passes
                ' the assigned user's email as a recipient. The notify flag is 1.
                intActionLogID = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, 1, strActionDesc, "", oCallDetails2.UserEmail, "", "", strEmailSubject, strEmailMessage, "", 0, 0, intNotify, 1, strGeoLocation)
            End If
        End If
        'END SEND ASSIGNMENT ALERT


        ''''''BEGIN DUE DATE CHANGE NOTIFICATION CODE''''''''''''''''''''''''''''''
        If IsNumeric(hdnDueDateChangeNotification.Value) AndAlso CInt(hdnDueDateChangeNotification.Value) = 1 Then
            ' IsNumeric guards the CInt conversion, so a blank or non-numeric hidden field simply
            ' leaves the flag False.
            blnNotifyDDNChange = True
        End If

        ' The due date change notification applies only in edit mode. Its queue is reloaded from
        ' the submitted queue ID so the templates match the call's current queue.
        If intUpdate <> 0 And blnNotifyDDNChange Then

            oQueueDetails.QueueID = oCallDetails2.QueueID
            If oQueueDetails.GetQueueDetails Then


                If oQueueDetails.DDNSubject <> "" Then
                    strEmailSubject = oQueueDetails.DDNSubject & " " _
                                & oGlobalSettings.CallTagPrefix _
                                & intCallID.ToString() _
                                & oGlobalSettings.CallTagSuffix
                Else
                    strEmailSubject = ""
                End If

                strEmailMessage = oQueueDetails.DDNMessage

                If oMailUtil.GetCallDetails(intCallID) Then
                    strEmailSubject = oMailUtil.ParseMailText(strEmailSubject, intRegionID, True)
                    strEmailMessage = oMailUtil.ParseMailText(strEmailMessage, intRegionID, True)
                End If

                'apply checksum to Survey link within email
                If oGlobalSettings.VersaSurveys = True Then
                    strEmailMessage = oMailUtil.ApplySurveyCheckSum(strEmailMessage, oGlobalSettings.VersaSurveyURL, intCallID)
                End If


                ' As with the assignment alert, the comments go in after parsing and the survey
                ' checksum step, and the replacement ignores case.
                strEmailMessage = Replace(strEmailMessage, "[DUEDATECHANGEDCOMMENTS]", strDDNReason, 1, -1, CompareMethod.Text)

                intActionID = 31
                strActionDesc = oGlobalSettings.SysLabels("SysLabel1") & " Due Date / Priority Change Notification"
                intNotify = 1

                ' Unlike the assignment alert, no recipient email is passed here. The entry is
                ' recorded with user ID 1 and the notify flag set.
                intActionLogID = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionID, 1, strActionDesc, "", "", "", "", strEmailSubject, strEmailMessage, "", 0, 0, intNotify, 1, strGeoLocation)
            End If

        End If

        ''''''END DUE DATE CHANGE NOTIFICATION CODE''''''''''''''''''''''''''''''

        oQueueDetails = Nothing
        ' Clears the local references to the helper objects before returning.
        oGroupDetails = Nothing
        oUserDetails = Nothing
        oActionDetails = Nothing
        oMailUtil = Nothing

        ' Returns the class-level call ID read from the hidden field at the start, unless
        ' something called in between changed it.
        Return (intCallID)

    End Function

#End Region

#End Region

End Class

#End Region
