' Copies the change request form's posted values onto oChangeRequestDetails1 and saves them
' through its SetChangeRequestDetails method, as either a new record or an update.
' Set_ChangeRequestDetails gathers page fields, hidden fields and raw Request.Form list values,
' turns text into numbers, dates and second totals, and fills contact and requester details. The
' mode comes from hdnUpdate: zero means a new record, with a starting status, notification flags
' and the logged elapsed time. Any other value keeps DateEntered and ElapsedTime from
' oChangeRequestDetails2 and may clear the date notification flags. Both paths then call
' Set_CustomFreeTextDetails.
Option Explicit On

Imports System.Web.UI
Imports AlreRen.belroLor.Library

Partial Public Class manage_changerequest_rich
    Inherits System.Web.UI.Page

#Region "Declare Global Variables"

    'Declare Global Variables

#End Region

#Region "Declare Server Controls"

#End Region

#Region "Change Request Details"


    ''' <summary>
    ''' The intUpdate argument is overwritten from hdnUpdate before it is first read, so the hidden
    ''' field alone decides between adding and updating.
    ''' </summary>
    Function Set_ChangeRequestDetails(ByVal intUpdate As Integer) As Boolean

        'Declare Variables
        Dim intSysReplication As Integer
        ' strNewDate is reused for each of the six date boxes in turn, and intElapsedTime is
        ' reused for the estimated, actual and logged second totals.
        Dim strNewDate As String = String.Empty
        Dim intElapsedTime As Integer = 0

        Dim intChangeRequestStatusID As Integer = 0

        'Set ChangeRequestID
        intChangeRequestID = CInt(hdnChangeRequestID.Value)
        ' A blank or non-numeric parent id is stored as 0 rather than raising a conversion error.
        If IsNumeric(txtChangeRequestPID.Value) Then
            intChangeRequestPID = CInt(txtChangeRequestPID.Value)
        Else
            intChangeRequestPID = 0
        End If

        'Set Update
        intUpdate = hdnUpdate.Value

        'Set Key1 value
        If IsNumeric(Request.Form("lstKey1")) Then
            ' Key lists are read from Request.Form by name instead of from a server control, so
            ' any value the browser posts is used if it is numeric and becomes 0 otherwise.
            intKey1 = Request.Form("lstKey1")
        Else
            intKey1 = 0
        End If

        'Set Key2 value
        If IsNumeric(Request.Form("lstKey2")) Then
            intKey2 = Request.Form("lstKey2")
        Else
            intKey2 = 0
        End If

        'Set Key3 value
        If IsNumeric(Request.Form("lstKey3")) Then
            intKey3 = Request.Form("lstKey3")
        Else
            intKey3 = 0
        End If

        'Set Site Replication
        intSysReplication = 2 ^ intSiteID

        'Set QueueID
        intQueueID = lstQueue.Value
        ' A queue value of 0 is replaced by queue 1, so the record never goes out with queue 0.
        If intQueueID = 0 Then intQueueID = 1

        'Set SkillGroupID
        If IsNumeric(Request.Form("lstSkillGroup")) Then
            intSkillGroupID = Request.Form("lstSkillGroup")
        Else
            intSkillGroupID = 0
        End If

        'Set UserID
        If IsNumeric(Request.Form("lstUser")) Then
            intUserID = Request.Form("lstUser")
        Else
            intUserID = 0
        End If

        'Set values
        oChangeRequestDetails1.ChangeRequestID = intChangeRequestID
        ' The replication value is 2 raised to the site id, giving one bit per site: site 0 gives
        ' 1, and site 3 gives 8.
        oChangeRequestDetails1.ChangeRequestPID = intChangeRequestPID
        oChangeRequestDetails1.SiteID = intSiteID
        oChangeRequestDetails1.SysReplication = intSysReplication
        ' This needs a UserDetails object in Session("HD_USER"); if the entry is missing, the cast
        ' yields Nothing and reading UserID throws.
        oChangeRequestDetails1.HDUserID = DirectCast(Session("HD_USER"), UserDetails).UserID
        oChangeRequestDetails1.LastUpdated = Now()
        oChangeRequestDetails1.ElapsedTime = intElapsedTime
        ' Each list is read through SelectedItem, so every one of these lists must have a selected
        ' item, or the read throws before anything is saved.
        oChangeRequestDetails1.ChangeRequestTypeID = lstChangeRequestType.SelectedItem.Value
        oChangeRequestDetails1.ReceivedByID = lstReceivedBy.SelectedItem.Value
        oChangeRequestDetails1.UrgencyID = lstUrgency.SelectedItem.Value
        oChangeRequestDetails1.RiskID = lstRisk.SelectedItem.Value
        oChangeRequestDetails1.ProductTypeID = lstProductType.SelectedItem.Value
        oChangeRequestDetails1.ProductID = lstProduct.SelectedItem.Value
        oChangeRequestDetails1.ImpactID = lstImpact.SelectedItem.Value
        oChangeRequestDetails1.ServiceAreaID = lstServiceArea.SelectedItem.Value
        oChangeRequestDetails1.SymptomCodeID = lstSymptomCode.SelectedItem.Value
        oChangeRequestDetails1.CauseCodeID = lstCauseCode.SelectedItem.Value
        oChangeRequestDetails1.ChangeRequest = txtChangeRequest.Text
        oChangeRequestDetails1.Description = txtDetails.Value
        oChangeRequestDetails1.PriorityID = lstPriority.Value
        oChangeRequestDetails1.Key1 = intKey1
        oChangeRequestDetails1.Key2 = intKey2
        oChangeRequestDetails1.Key3 = intKey3
        oChangeRequestDetails1.QueueID = intQueueID
        oChangeRequestDetails1.SkillGroupID = intSkillGroupID
        oChangeRequestDetails1.UserID = intUserID

        ' Only new records get a starting status, notification settings and approval status here;
        ' on an update these properties keep the values the object already holds.
        If intUpdate = 0 Then
            ' New records start at status 1, and at status 8 when hdnOverrideLoggedDate holds 1.
            intChangeRequestStatusID = 1

            'Check if override logged time
            If IsNumeric(hdnOverrideLoggedDate.Value) AndAlso CInt(hdnOverrideLoggedDate.Value) = 1 Then intChangeRequestStatusID = 8
            oChangeRequestDetails1.ChangeRequestStatusID = intChangeRequestStatusID

            If cboxNotify1.Checked Then
                oChangeRequestDetails1.Notification = 1
            Else
                oChangeRequestDetails1.Notification = 0
            End If

            ' The single cboxNotify1 checkbox drives both Notification (1 or 0) and
            ' OpenNotificationOnLog, while EmailNotification is always False for a new record.
            oChangeRequestDetails1.EmailNotification = False
            If cboxNotify1.Checked Then
                oChangeRequestDetails1.OpenNotificationOnLog = True
            Else
                oChangeRequestDetails1.OpenNotificationOnLog = False
            End If
        End If

        If intUpdate = 0 Then oChangeRequestDetails1.ApprovalStatusID = 4

        ' The form's name and email are compared with the values still on the object, before the
        ' assignments further down replace them. When any of them differs, each GUID or id that
        ' still equals the stored one is cleared to "" or 0, so the edited contact is not linked
        ' to the old contact or company.
        If (txtFirstName.Text <> oChangeRequestDetails1.FirstName) Or (txtLastName.Text <> oChangeRequestDetails1.LastName) Or (txtEmail.Text <> oChangeRequestDetails1.Email) Then
            If txtContactIDGUID.Value = oChangeRequestDetails1.ContactIDGUID Then txtContactIDGUID.Value = ""
            If txtCompanyIDGUID.Value = oChangeRequestDetails1.CompanyIDGUID Then txtCompanyIDGUID.Value = ""
            If CDbl(txtContactID.Value) = oChangeRequestDetails1.ContactID Then txtContactID.Value = 0
            If CDbl(txtCompanyID.Value) = oChangeRequestDetails1.CompanyID Then txtCompanyID.Value = 0
        End If

        ' The requester fields follow the same rule as the contact fields above and are cleared
        ' the same way.
        If (txtReqFirstName.Text <> oChangeRequestDetails1.ReqFirstName) Or (txtReqLastName.Text <> oChangeRequestDetails1.ReqLastName) Or (txtReqEmail.Text <> oChangeRequestDetails1.ReqEmail) Then
            If txtReqContactIDGUID.Value = oChangeRequestDetails1.ReqContactIDGUID Then txtReqContactIDGUID.Value = ""
            If txtReqCompanyIDGUID.Value = oChangeRequestDetails1.ReqCompanyIDGUID Then txtReqCompanyIDGUID.Value = ""
            If CDbl(txtReqContactID.Value) = oChangeRequestDetails1.ReqContactID Then txtReqContactID.Value = 0
            If CDbl(txtReqCompanyID.Value) = oChangeRequestDetails1.ReqCompanyID Then txtReqCompanyID.Value = 0
        End If

        ' The id and GUID boxes may have been cleared just above, so these assignments must come
        ' after that check.
        oChangeRequestDetails1.CompanyID = txtCompanyID.Value
        oChangeRequestDetails1.ContactID = txtContactID.Value
        oChangeRequestDetails1.CompanyIDGUID = txtCompanyIDGUID.Value
        oChangeRequestDetails1.ContactIDGUID = txtContactIDGUID.Value
        oChangeRequestDetails1.CompanyName = txtCompanyName.Text
        oChangeRequestDetails1.JobTitle = txtJobTitle.Text
        oChangeRequestDetails1.FirstName = txtFirstName.Text
        oChangeRequestDetails1.LastName = txtLastName.Text
        oChangeRequestDetails1.Email = txtEmail.Text
        oChangeRequestDetails1.Username = txtUsername.Text
        oChangeRequestDetails1.Phone = txtPhone.Text
        oChangeRequestDetails1.Division = txtDivision.Text
        oChangeRequestDetails1.Department = txtDepartment.Text
        oChangeRequestDetails1.Location = txtLocation.Text
        oChangeRequestDetails1.Computer = txtComputer.Text

        oChangeRequestDetails1.ReqCompanyID = txtReqCompanyID.Value
        oChangeRequestDetails1.ReqContactID = txtReqContactID.Value
        oChangeRequestDetails1.ReqCompanyIDGUID = txtReqCompanyIDGUID.Value
        oChangeRequestDetails1.ReqContactIDGUID = txtReqContactIDGUID.Value
        oChangeRequestDetails1.ReqCompanyName = txtReqCompanyName.Text
        oChangeRequestDetails1.ReqJobTitle = txtReqJobTitle.Text
        oChangeRequestDetails1.ReqFirstName = txtReqFirstName.Text
        oChangeRequestDetails1.ReqLastName = txtReqLastName.Text
        oChangeRequestDetails1.ReqEmail = txtReqEmail.Text
        oChangeRequestDetails1.ReqUsername = txtReqUsername.Text
        oChangeRequestDetails1.ReqPhone = txtReqPhone.Text
        oChangeRequestDetails1.ReqDivision = txtReqDivision.Text
        oChangeRequestDetails1.ReqDepartment = txtReqDepartment.Text
        oChangeRequestDetails1.ReqLocation = txtReqLocation.Text
        oChangeRequestDetails1.ReqComputer = txtReqComputer.Text

        ' Due date and estimated solution date are only set when the reformatted text parses as a
        ' date, so a blank or invalid entry leaves whatever value the object already held.
        strNewDate = oDateFormat.CorrectFormat(Trim(txtDueDate.Text), True)

        If IsDate(strNewDate) Then
            oChangeRequestDetails1.DueDate = CDate(strNewDate)
        End If

        strNewDate = oDateFormat.CorrectFormat(Trim(txtEstSolDate.Text), True)


        If IsDate(strNewDate) Then
            oChangeRequestDetails1.EstSolDate = CDate(strNewDate)
        End If

        ' Plan and actual dates differ from the two above: an entry that does not parse clears the
        ' stored date to Nothing.
        strNewDate = oDateFormat.CorrectFormat(Trim(txtCRPlanStart.Text), True)

        If IsDate(strNewDate) Then
            oChangeRequestDetails1.PlanStart = CDate(strNewDate)
        Else
            oChangeRequestDetails1.PlanStart = Nothing
        End If

        strNewDate = oDateFormat.CorrectFormat(Trim(txtCRPlanEnd.Text), True)

        If IsDate(strNewDate) Then
            oChangeRequestDetails1.PlanEnd = CDate(strNewDate)
        Else
            oChangeRequestDetails1.PlanEnd = Nothing
        End If

        strNewDate = oDateFormat.CorrectFormat(Trim(txtCRActualStart.Text), True)

        If IsDate(strNewDate) Then
            oChangeRequestDetails1.ActualStart = CDate(strNewDate)
        Else
            oChangeRequestDetails1.ActualStart = Nothing
        End If

        strNewDate = oDateFormat.CorrectFormat(Trim(txtCRActualEnd.Text), True)

        If IsDate(strNewDate) Then
            oChangeRequestDetails1.ActualEnd = CDate(strNewDate)
        Else
            oChangeRequestDetails1.ActualEnd = Nothing
        End If

        intElapsedTime = 0
        'Set other values
        intElapsedTime = 0
        ' Hours, minutes and seconds are folded into one total of seconds, and non-numeric parts
        ' count as zero. For example, 1 h 30 min 15 s gives 3600 + 1800 + 15 = 5415.
        If IsNumeric(txtCREstimatedHour.Value) Then intElapsedTime = intElapsedTime + (CInt(txtCREstimatedHour.Value) * 3600)
        If IsNumeric(txtCREstimatedMin.Value) Then intElapsedTime = intElapsedTime + (CInt(txtCREstimatedMin.Value) * 60)
        If IsNumeric(txtCREstimatedSec.Value) Then intElapsedTime = intElapsedTime + CInt(txtCREstimatedSec.Value)
        oChangeRequestDetails1.EstimatedTime = intElapsedTime

        ' The total is reset to zero so the actual time does not include the estimated seconds.
        intElapsedTime = 0
        If IsNumeric(txtCRActualHour.Value) Then intElapsedTime = intElapsedTime + (CInt(txtCRActualHour.Value) * 3600)
        If IsNumeric(txtCRActualMin.Value) Then intElapsedTime = intElapsedTime + (CInt(txtCRActualMin.Value) * 60)
        If IsNumeric(txtCRActualSec.Value) Then intElapsedTime = intElapsedTime + CInt(txtCRActualSec.Value)
        oChangeRequestDetails1.ActualTime = intElapsedTime

        ' Costs are only assigned when numeric, so a blank entry keeps the object's previous cost
        ' instead of failing conversion.
        If IsNumeric(txtCREstimatedCost.Value) Then oChangeRequestDetails1.EstimatedCost = txtCREstimatedCost.Value
        If IsNumeric(txtCRActualCost.Value) Then oChangeRequestDetails1.ActualCost = txtCRActualCost.Value

        oChangeRequestDetails1.BusinessImpactAnalysis = txtABusinessImpactAnalysis.Value
        oChangeRequestDetails1.BusinessProductivityLoss = txtAProductivityLoss.Text
        oChangeRequestDetails1.TechnicalResources = txtATechnicalResources.Value

        oChangeRequestDetails1.JustificationCodeID = lstJustificationCode.SelectedItem.Value
        oChangeRequestDetails1.Justification = txtJustification.Value
        oChangeRequestDetails1.PostImplementationReview = txtPostImplementationReview.Value

        'Add or Update record
        If intUpdate = 0 Then
            ' For a new record, ElapsedTime is overwritten with the seconds from the seccount
            ' hidden field, replacing the 0 set earlier. DateEntered becomes the current time.
            oChangeRequestDetails1.DateEntered = Now()

            If IsNumeric(seccount.Value) Then
                intElapsedTime = CInt(seccount.Value)
            Else
                intElapsedTime = 0
            End If
            oChangeRequestDetails1.ElapsedTime = intElapsedTime

            oChangeRequestDetails1.SetChangeRequestDetails()
        Else
            ' An update keeps the entry date and elapsed time held in oChangeRequestDetails2, so
            ' editing a request does not restart them.
            oChangeRequestDetails1.DateEntered = oChangeRequestDetails2.DateEntered
            oChangeRequestDetails1.ElapsedTime = oChangeRequestDetails2.ElapsedTime

            ' When blnDueDateChange is set, DueDateNotification is stored as False; otherwise the
            ' flag is carried over from oChangeRequestDetails2. The estimated solution date
            ' follows the same rule below.
            If blnDueDateChange = True Then
                oChangeRequestDetails1.DueDateNotification = False
            Else
                oChangeRequestDetails1.DueDateNotification = oChangeRequestDetails2.DueDateNotification
            End If

            If blnEstSolDateChange = True Then
                oChangeRequestDetails1.EstSolDateNotification = False
            Else
                oChangeRequestDetails1.EstSolDateNotification = oChangeRequestDetails2.EstSolDateNotification
            End If

            oChangeRequestDetails1.SetChangeRequestDetails()

            ' The escalation trigger status is reset only after the save, and only when
            ' blnDueDateChange is set.
            If blnDueDateChange = True Then
                oChangeRequestDetails1.ResetChangeRequestEscalationTriggerStatus()
            End If
        End If

        'Set CustomFreeText fields
        Set_CustomFreeTextDetails()

        ' The function returns True on every path that finishes; a failing conversion or save
        ' throws instead of returning False.
        Return True

    End Function

#End Region

End Class
