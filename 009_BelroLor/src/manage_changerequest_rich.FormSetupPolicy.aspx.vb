' Prepares the change-request page for a new or an existing record, works out which approval
' policy applies, and shows that policy's status along with the approver lists. For a new request,
' SetFormToNewChangeRequest resets the hidden ID fields, fills the contact details or their
' defaults, sets the logged date, and fills the assignment lists and key lists. It then reserves a
' new change request number. Set_ChangeRequestPolicy copies the classification currently on the
' form into a ChangeRequestPolicy and stores the matched policy ID in hdnAppliedPolicyID. For a
' templated request it also writes the policy onto the template, and it finishes by calling
' Refresh_Approvals. Refresh_Approvals reads either the saved change request or the template and
' fills the policy summary fields. Both methods take their targets from hdnChangeRequestID and
' txtTemplateID, and they share page-level fields such as intChangeRequestID, strConnect and
' blnPageIsLoading.
Imports System.Web.Optimization
Imports VS = AlreRen.belroLor.Library
Imports System.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI.WebControls

Partial Public Class manage_changerequest_rich
    Inherits System.Web.UI.Page

    ''''' Generate the form to process new change request
    Public Function SetFormToNewChangeRequest(ByVal blnVelveRexLookup As Boolean, ByVal strCompanyIDGUID As String, ByVal strContactIDGUID As String, ByVal strReqLoggedDate As String, ByVal strDefaultKeyLabel As String) As Boolean
        ' Clears the update flag, hides both child-request panels and sets the hidden PID field to
        ' "0", so nothing from a previously shown record carries into the new one.
        intUpdate = 0
        divChildChangeRequest.Visible = False
        divLinkToChild.Visible = False
        txtChangeRequestPID.Value = "0"

        ActionLog_Buttons(0)
        'populate the form with the attributes of the submitted company
        If blnVelveRexLookup = True Then
            ' Company and contact are filled from the GUIDs passed in only when the lookup flag is
            ' set.
            Set_ContactDetails(blnVelveRexLookup, strCompanyIDGUID, strContactIDGUID)
        Else          'required hidden fields need to be set with defaults for velveRex to work properly
            ' Numeric ID fields get "0" and GUID fields get empty strings, for both the plain pair
            ' and the Req-prefixed pair.
            txtCompanyID.Value = "0"
            txtContactID.Value = "0"
            txtReqCompanyID.Value = "0"
            txtReqContactID.Value = "0"
            txtCompanyIDGUID.Value = ""
            txtContactIDGUID.Value = ""
            txtReqCompanyIDGUID.Value = ""
            txtReqContactIDGUID.Value = ""
        End If
        ' The session must hold a VS.UserDetails under "HD_User", because the cast result is used
        ' directly. Queue and priority are read from the page-level oChangeRequestTemplateDetails,
        ' whatever values it holds at this point.
        If IsNumeric(CType(Session("HD_User"), VS.UserDetails).UserID) = True Then
            oUserDetails.UserID = CType(Session("HD_User"), VS.UserDetails).UserID
            oUserDetails.GetUserDetails()
            intQueueID = oChangeRequestTemplateDetails.QueueID
            intPriorityID = oChangeRequestTemplateDetails.PriorityID

        End If


        ''''' Need to determine if the Logged Date is filled in 
        If strReqLoggedDate <> "" Then
            ' A caller-supplied logged date is used exactly as given, and the override flag "1"
            ' records that it did not come from the server clock.
            txtRecordLogDate.Value = strReqLoggedDate
            hdnOverrideLoggedDate.Value = "1"
        Else
            ' With no date supplied, the current server time is written in 24-hour "yyyy-MM-dd
            ' HH:mm:ss" form, and the flag is set to "0".
            txtRecordLogDate.Value = Format(Now(), "yyyy-MM-dd HH:mm:ss")
            hdnOverrideLoggedDate.Value = "0"
        End If

        'populate the form with the variables set above
        Set_AssignmentList(1, 0, 0, intQueueID)         'fill queue list
        ' Only the queue list gets a preselected value (intQueueID, in the call just above). The
        ' skill group and user lists receive zeros for queue, group and selection.
        Set_AssignmentList(2, 0, 0, 0)         'fill skill group list
        Set_AssignmentList(3, 0, 0, 0)         'fill user list

        SetFormDefaultKeys(strDefaultKeyLabel) 'assign default values to the 3 key labels

        SetDefaultRichText()

        _strDefaultTab = oGlobalSettings.CallDefaultTab ''''  sets the Call History tab as the default display
        Set_ConfirmationCheckboxes()
        'populate the form with the new change request ID and current user attributes
        intChangeRequestID = oSystemTools.Get_NewChangeRequest(oGlobalSettings.UseMasterCounters)    'set new change request number
        ' Session keys are case-insensitive, so "HD_USER" reads the same entry as "HD_User" above.
        ' The name is the first name, one space, then the last name.
        oChangeRequestDetails1.HDUserFullName = CType(Session("HD_USER"), VS.UserDetails).UserFirstName & " " & CType(Session("HD_USER"), VS.UserDetails).UserLastName
        lblLoggedBy.Text = oChangeRequestDetails1.HDUserFullName
        ' A new GUID is generated for txtUpdateGuid each time a new form is prepared.
        txtUpdateGuid.Value = oUtils1.GUIDGen()

        ' True is returned on every path, so failures show up only as exceptions.
        Return True
    End Function


    ''' <summary>
    ''' Resolves the approval policy that matches the form's current classification and stores its
    ''' ID in hdnAppliedPolicyID. The field gets "-999" when the change request or template cannot
    ''' be loaded. The method then refreshes the approval display.
    ''' </summary>
    Public Function Set_ChangeRequestPolicy() As Boolean
        Dim intTemplateID As Integer = 0
        ' The page-level intChangeRequestID is replaced only when the hidden field is numeric;
        ' otherwise the existing value is kept.
        If IsNumeric(hdnChangeRequestID.Value) Then
            intChangeRequestID = hdnChangeRequestID.Value
        End If

        ' A blank or non-numeric template ID falls back to 0, which selects the branch that has no
        ' template.
        If IsNumeric(txtTemplateID.Value) Then
            intTemplateID = txtTemplateID.Value
        Else
            intTemplateID = 0
        End If

        If intTemplateID = 0 Then
            ' Change Request without Template

            Dim oChangeRequestDetails As New VS.ChangeRequestDetails
            oChangeRequestDetails.ConnectionString = strConnect
            oChangeRequestDetails.ChangeRequestID = intChangeRequestID

            ' The stored record is loaded only to confirm it exists. The object is then replaced
            ' by the form's values, so the policy is matched against what is on screen, not
            ' against what is saved.
            If oChangeRequestDetails.GetChangeRequestDetails Then
                Dim oChangeRequestPolicy As New ChangeRequestPolicy
                oChangeRequestPolicy.ConnectionString = strConnect

                oChangeRequestDetails = Get_FormChangeRequestDetails(0)

                ' Eleven criteria are copied across, and the form's SkillGroupID feeds the
                ' policy's GroupID.
                oChangeRequestPolicy.ChangeRequestTypeID = oChangeRequestDetails.ChangeRequestTypeID
                oChangeRequestPolicy.QueueID = oChangeRequestDetails.QueueID
                oChangeRequestPolicy.GroupID = oChangeRequestDetails.SkillGroupID
                oChangeRequestPolicy.PriorityID = oChangeRequestDetails.PriorityID
                oChangeRequestPolicy.Key1 = oChangeRequestDetails.Key1
                oChangeRequestPolicy.Key2 = oChangeRequestDetails.Key2
                oChangeRequestPolicy.Key3 = oChangeRequestDetails.Key3
                oChangeRequestPolicy.ProductTypeID = oChangeRequestDetails.ProductTypeID
                oChangeRequestPolicy.ProductID = oChangeRequestDetails.ProductID
                oChangeRequestPolicy.ServiceAreaID = oChangeRequestDetails.ServiceAreaID
                oChangeRequestPolicy.SymptomCodeID = oChangeRequestDetails.SymptomCodeID

                ' Passing the request ID applies the policy to that record, whereas the template
                ' branch passes 0.
                oChangeRequestPolicy.SetChangeRequestPolicy(oChangeRequestDetails.ChangeRequestID)

                hdnAppliedPolicyID.Value = oChangeRequestPolicy.PolicyID.ToString
                oChangeRequestPolicy = Nothing

            Else
                ' "-999" marks a record that failed to load, which keeps it distinct from any real
                ' policy ID.
                hdnAppliedPolicyID.Value = "-999"
            End If

            oChangeRequestDetails = Nothing

        Else
            ' Change Request with Template
            Dim oChangeRequestTemplateDetails As New ChangeRequestTemplateDetails
            oChangeRequestTemplateDetails.ConnectionString = strConnect
            oChangeRequestTemplateDetails.TemplateID = intTemplateID
            ' The template must load before any policy work is done, but the matching criteria
            ' still come from the form, not from the template.
            If oChangeRequestTemplateDetails.GetChangeRequestTemplateDetails Then
                Dim oChangeRequestPolicy As New ChangeRequestPolicy
                oChangeRequestPolicy.ConnectionString = strConnect

                Dim oChangeRequestDetails As New VS.ChangeRequestDetails
                oChangeRequestDetails = Get_FormChangeRequestDetails(0)

                oChangeRequestPolicy.ChangeRequestTypeID = oChangeRequestDetails.ChangeRequestTypeID
                oChangeRequestPolicy.QueueID = oChangeRequestDetails.QueueID
                oChangeRequestPolicy.GroupID = oChangeRequestDetails.SkillGroupID
                oChangeRequestPolicy.PriorityID = oChangeRequestDetails.PriorityID
                oChangeRequestPolicy.Key1 = oChangeRequestDetails.Key1
                oChangeRequestPolicy.Key2 = oChangeRequestDetails.Key2
                oChangeRequestPolicy.Key3 = oChangeRequestDetails.Key3
                oChangeRequestPolicy.ProductTypeID = oChangeRequestDetails.ProductTypeID
                oChangeRequestPolicy.ProductID = oChangeRequestDetails.ProductID
                oChangeRequestPolicy.ServiceAreaID = oChangeRequestDetails.ServiceAreaID
                oChangeRequestPolicy.SymptomCodeID = oChangeRequestDetails.SymptomCodeID

                ' No change request ID is passed here, so the match result is used only to update
                ' the template below.
                oChangeRequestPolicy.SetChangeRequestPolicy(0)

                hdnAppliedPolicyID.Value = oChangeRequestPolicy.PolicyID.ToString

                ' A policy counts as matched only when PolicyID is greater than 0. Both branches
                ' reset approval status and decision dates, so the template starts with no
                ' decision recorded.
                If oChangeRequestPolicy.PolicyID > 0 Then
                    oChangeRequestTemplateDetails.PolicyID = oChangeRequestPolicy.PolicyID
                    oChangeRequestTemplateDetails.PolicyName = oChangeRequestPolicy.PolicyName
                    oChangeRequestTemplateDetails.PolicyType = oChangeRequestPolicy.PolicyType

                    oChangeRequestTemplateDetails.ApprovalStatusID = 0
                    oChangeRequestTemplateDetails.ApprovalStatus = ""
                    oChangeRequestTemplateDetails.PolicyDecisionDueDate = Nothing
                    oChangeRequestTemplateDetails.PolicyDecisionCompletedDate = Nothing
                    ' A minimum of 0 is later displayed as "All" by Refresh_Approvals.
                    oChangeRequestTemplateDetails.MinNumberApprovers = oChangeRequestPolicy.MinNumApprovers
                Else
                    oChangeRequestTemplateDetails.PolicyID = 0
                    oChangeRequestTemplateDetails.PolicyName = ""
                    oChangeRequestTemplateDetails.PolicyType = 0

                    oChangeRequestTemplateDetails.ApprovalStatusID = 0
                    oChangeRequestTemplateDetails.ApprovalStatus = ""
                    oChangeRequestTemplateDetails.PolicyDecisionDueDate = Nothing
                    oChangeRequestTemplateDetails.PolicyDecisionCompletedDate = Nothing
                    oChangeRequestTemplateDetails.MinNumberApprovers = 0
                End If
                ' The template is saved with the policy fields that were just set, and
                ' Refresh_Approvals reads them back.
                oChangeRequestTemplateDetails.SetChangeRequestTemplateDetails()

                oChangeRequestDetails = Nothing
                oChangeRequestPolicy = Nothing

            Else
                hdnAppliedPolicyID.Value = "-999"
            End If
            oChangeRequestTemplateDetails = Nothing

        End If

        ' The approval display is always re-read after the policy is applied, whichever branch ran
        ' and even if loading failed.
        Refresh_Approvals()

        Return True
    End Function

    ''' <summary>
    ''' Fills the policy summary fields from the saved change request, or from the template when
    ''' txtTemplateID holds a non-zero number. It resolves IDs the same way as
    ''' Set_ChangeRequestPolicy.
    ''' </summary>
    Public Function Refresh_Approvals() As Boolean
        Dim intTemplateID As Integer = 0
        If IsNumeric(hdnChangeRequestID.Value) Then
            intChangeRequestID = hdnChangeRequestID.Value
        End If

        If IsNumeric(txtTemplateID.Value) Then
            intTemplateID = txtTemplateID.Value
        Else
            intTemplateID = 0
        End If

        If intTemplateID = 0 Then
            Dim oChangeRequestDetails As New VS.ChangeRequestDetails
            oChangeRequestDetails.ConnectionString = strConnect
            oChangeRequestDetails.ChangeRequestID = intChangeRequestID

            If oChangeRequestDetails.GetChangeRequestDetails Then
                txtPolicyName.Text = oChangeRequestDetails.PolicyName
                ' PolicyType 1 displays "Simultaneous", 2 displays "Sequential", and any other
                ' value displays a blank.
                Select Case oChangeRequestDetails.PolicyType
                    Case 1
                        txtPolicyType.Text = "Simultaneous"
                    Case 2
                        txtPolicyType.Text = "Sequential"
                    Case Else
                        txtPolicyType.Text = ""
                End Select
                txtApprovalStatus.Text = oChangeRequestDetails.ApprovalStatus
                ' In VB, comparing a Date with Nothing tests for the default date value, so an
                ' unset date displays as blank rather than as a formatted date.
                If oChangeRequestDetails.PolicyDecisionDueDate = Nothing Then
                    txtDecisionDueDate.Text = ""
                Else
                    txtDecisionDueDate.Text = oDateFormat.DisplayFormat(oChangeRequestDetails.PolicyDecisionDueDate, True)
                End If
                If oChangeRequestDetails.PolicyDecisionCompletedDate = Nothing Then
                    txtDecisionCompleted.Text = ""
                Else
                    txtDecisionCompleted.Text = oDateFormat.DisplayFormat(oChangeRequestDetails.PolicyDecisionCompletedDate, True)
                End If

                ' 0 is shown as "All", meaning every approver; a value such as 2 is shown as "2".
                If oChangeRequestDetails.MinNumberApprovers = 0 Then
                    txtMinNumApprovers.Text = "All"
                Else
                    txtMinNumApprovers.Text = oChangeRequestDetails.MinNumberApprovers.ToString
                End If

                ' The Enterprise Library SqlDatabase uses the same connection string as the detail
                ' objects, and both grids below are filled through it.
                Dim Database As New SqlDatabase(strConnect)
                Dim ds As New DataSet

                ' The LEFT OUTER JOIN keeps approver rows whose status ID has no match, and those
                ' rows show a null ApprovalStatus. Rows are ordered by SeqNum so they follow
                ' approval order.
                strSQL = "SELECT tbl_ChangeRequestApprovalLog.ApprovalLogID, tbl_ChangeRequestApprovalLog.ChangeRequestID, tbl_ChangeRequestApprovalLog.DateEntered, tbl_ChangeRequestApprovalLog.LastUpdated, tbl_ChangeRequestApprovalLog.SeqNum, tbl_ChangeRequestApprovalLog.ContactID, tbl_ChangeRequestApprovalLog.FirstName, tbl_ChangeRequestApprovalLog.LastName, tbl_ChangeRequestApprovalLog.Email, tbl_ChangeRequestApprovalLog.IsMandatory, tbl_ChangeRequestApprovalLog.ApprovalStatusID, tbl_ChangeRequestApproverStatus.ApprovalStatus" & _
                    " FROM tbl_ChangeRequestApprovalLog LEFT OUTER JOIN tbl_ChangeRequestApproverStatus ON tbl_ChangeRequestApprovalLog.ApprovalStatusID = tbl_ChangeRequestApproverStatus.ApprovalStatusID" & _
                    " WHERE ChangeRequestID = " & intChangeRequestID.ToString & " ORDER BY SeqNum"
                ' Only the first result table is bound to the approver grid.
                ds = Database.ExecuteDataSet(CommandType.Text, strSQL)
                dgApprovers.DataSource = ds.Tables(0).DefaultView
                dgApprovers.DataBind()

                ' The audit rows are limited to three action IDs and listed newest first. The
                ' inner joins drop audit rows that have no matching action or user. The subqueries
                ' add an attachment count and the IsForReview flag for record type 8 with SeqNum
                ' 1.
                strSQL = "SELECT tbl_ChangeRequestAudit.ActionCount, tbl_ChangeRequestAudit.ActionID, tbl_ChangeRequestAudit.ActionDate, tbl_ChangeRequestAudit.UserID, tbl_ChangeRequestAudit.IsUnRead, tbl_ChangeRequestAudit.Flag, tbl_ChangeRequestAudit.Subject, tbl_ChangeRequestAudit.MailFrom, tbl_ChangeRequestAudit.MailTo, tbl_ChangeRequestAudit.MailCc, tbl_ChangeRequestAudit.MailBcc, tbl_SystemActions.ActionName, SPACE(0) AS [Description], tbl_Users.FirstName As ABFN, tbl_Users.LastName As ABLN, (Select Count(ChangeRequestID) From tbl_ChangeRequestAuditAttach Where ActionCount = tbl_ChangeRequestAudit.ActionCount) AS NumAtt, (Select IsForReview From tbl_RecordReview Where RecordID = tbl_ChangeRequestAudit.ActionCount And RecordTypeID = 8 And SeqNum = 1) AS IsForReview " & _
                        " FROM tbl_ChangeRequestAudit Inner Join tbl_SystemActions On tbl_ChangeRequestAudit.ActionID = tbl_SystemActions.ActionID Inner Join tbl_Users On tbl_ChangeRequestAudit.UserID = tbl_Users.UserID" & _
                        " WHERE ChangeRequestID = " & intChangeRequestID.ToString & " AND tbl_ChangeRequestAudit.ActionID IN (259, 260, 261)" & _
                        " ORDER BY ActionDate DESC"
                strSQL = Replace(strSQL, "'", "''")
                ds = Database.ExecuteDataSet(CommandType.Text, strSQL)
                dgApproverHistory.DataSource = ds.Tables(0).DefaultView
                dgApproverHistory.DataBind()


                ' The DataSet is released once both grids have been bound from its tables.
                ds.Dispose()
                ds = Nothing
            Else
                ' A failed load stores "-999" on later requests but an empty value while the page
                ' is loading, so the hidden field's meaning depends on blnPageIsLoading.
                If blnPageIsLoading = False Then
                    hdnAppliedPolicyID.Value = "-999"
                Else
                    hdnAppliedPolicyID.Value = ""
                End If
            End If
            oChangeRequestDetails = Nothing

        Else
            ' The template branch fills the same summary fields, but neither grid is bound here.
            Dim oChangeRequestTemplateDetails As New ChangeRequestTemplateDetails
            oChangeRequestTemplateDetails.ConnectionString = strConnect
            oChangeRequestTemplateDetails.TemplateID = intTemplateID

            If oChangeRequestTemplateDetails.GetChangeRequestTemplateDetails Then
                txtPolicyName.Text = oChangeRequestTemplateDetails.PolicyName
                Select Case oChangeRequestTemplateDetails.PolicyType
                    Case 1
                        txtPolicyType.Text = "Simultaneous"
                    Case 2
                        txtPolicyType.Text = "Sequential"
                    Case Else
                        txtPolicyType.Text = ""
                End Select
                txtApprovalStatus.Text = oChangeRequestTemplateDetails.ApprovalStatus
                If oChangeRequestTemplateDetails.PolicyDecisionDueDate = Nothing Then
                    txtDecisionDueDate.Text = ""
                Else
                    txtDecisionDueDate.Text = oDateFormat.DisplayFormat(oChangeRequestTemplateDetails.PolicyDecisionDueDate, True)
                End If
                If oChangeRequestTemplateDetails.PolicyDecisionCompletedDate = Nothing Then
                    txtDecisionCompleted.Text = ""
                Else
                    txtDecisionCompleted.Text = oDateFormat.DisplayFormat(oChangeRequestTemplateDetails.PolicyDecisionCompletedDate, True)
                End If

                If oChangeRequestTemplateDetails.MinNumberApprovers = 0 Then
                    txtMinNumApprovers.Text = "All"
                Else
                    txtMinNumApprovers.Text = oChangeRequestTemplateDetails.MinNumberApprovers.ToString
                End If
            Else
                ' The failure handling matches the change-request branch above.
                If blnPageIsLoading = False Then
                    hdnAppliedPolicyID.Value = "-999"
                Else
                    hdnAppliedPolicyID.Value = ""
                End If
            End If
            oChangeRequestTemplateDetails = Nothing

        End If

        Return True
    End Function


    ''Get the default key labels and populate
    Public Function SetFormDefaultKeys(ByVal strDefaultKeyLabel As String) As Boolean

        ' Each key list gets one item with value "0" added rather than having its items replaced,
        ' so calling this twice produces duplicate default entries.
        lstKey1.Items.Add(New ListItem(strDefaultKeyLabel, "0"))
        lstKey2.Items.Add(New ListItem(strDefaultKeyLabel, "0"))
        lstKey3.Items.Add(New ListItem(strDefaultKeyLabel, "0"))

        Return True
    End Function


    ''''''''  SetFormChangeRequestAssignment   ''''''''
    ''''' Prepopulates form with assignment information from which the change request was initiated
    Public Function SetFormChangeRequestAssignment(ByVal intQueueID As Integer, ByVal intSkillGroupID As Integer, ByVal intUserID As Integer) As Boolean
        'populate the form with the variables copied from the originating change request

        Set_AssignmentList(1, 0, 0, intQueueID)         'get value for lstQueue
        ' Each call also receives the selections above it (the queue for the group list, the queue
        ' and group for the user list). SetFormToNewChangeRequest passes zeros instead.
        Set_AssignmentList(2, intQueueID, 0, intSkillGroupID)         'get value for lstSkillGroup
        Set_AssignmentList(3, intQueueID, intSkillGroupID, intUserID)         'get values for lstUser

        Return True
    End Function


    ''The form is being activated for an existing change request so set the edit events
    Public Function SetFormToEditMode() As Boolean
        ' The logged date comes from the page-level datDateEntered, using the same 24-hour format
        ' as a new record, and tab "1" is made the default.
        txtRecordLogDate.Value = Format(datDateEntered, "yyyy-MM-dd HH:mm:ss")
        _strDefaultTab = "1"

        ' The confirmation panel and attachment sections are hidden for existing records.
        pnlConf.Visible = False
        divAttachment.Visible = False
        divAttachmentSpacer.Visible = False

        Return True
    End Function

End Class
