' Fills the change-request page's controls and page-level fields, either from a stored change
' request or by seeding a new one from a call or a problem, depending on a mode number. One
' function does all the work. It points oChangeRequestDetails1 at the requested ID, then runs at
' most one mode block, copying values into text boxes, hidden fields and page fields such as the
' queue and key IDs that Set_KeyList is later given. The same steps recur in every block: a blank
' display for unset dates, seconds split into hours, minutes and seconds, money formatting, and
' optional conversion of carriage returns to <br> for text that HTMLCheck doesn't accept. The
' editing paths also take a record lock through Lock_Unlock_ChangeRequest for the session user.
Imports System
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Imports Microsoft.VisualBasic

Partial Class manage_changerequest_rich
  Inherits System.Web.UI.Page


  ''' <summary>
  ''' Returns True when the chosen mode went ahead. For modes 0 and 1 that means only when
  ''' GetChangeRequestDetails succeeds. For modes 2 and 3 it is True as soon as the mode is entered,
  ''' even if the source record fails to load or the access check refuses it. Any other intMode
  ''' returns False and changes nothing except the ChangeRequestID set on oChangeRequestDetails1.
  ''' Mode 0 loads and displays an existing request, mode 1 only loads it, mode 2 seeds from the
  ''' call intRecordID and mode 3 from the problem intRecordID.
  ''' </summary>
  Public Function Get_ChangeRequestDetails(ByVal intChangeRequestID As Int32, ByVal intMode As Int32, ByVal intRecordID As Int32, ByVal intRecordTypeID As Int32) As Boolean

    ' Scratch copies of the long text fields, read once from the source object and then passed
    ' through the HTML step before display.
    Dim strDesc As String = String.Empty
    Dim strBusImpAnal As String = String.Empty
    Dim strTechRes As String = String.Empty
    Dim strJustifications As String = String.Empty
    Dim strPostImp As String = String.Empty
    ' Hour, minute and second parts, reused for both the estimated and the actual time split.
    Dim intCHours As Int32 = 0
    Dim intCMins As Int32 = 0
    Dim intCSecs As Int32 = 0


    ' Starts as False; each mode block sets True only on its own success condition.
    Get_ChangeRequestDetails = False



    ' Set before any mode so the load calls below know which request to fetch. In modes 2 and 3
    ' this function never calls GetChangeRequestDetails, yet it still reads that object's dates,
    ' costs and approval status.
    oChangeRequestDetails1.ChangeRequestID = intChangeRequestID

    ' The mode checks are separate Ifs, but intMode is never reassigned, so at most one block
    ' runs.
    If intMode = 0 Then

      If oChangeRequestDetails1.GetChangeRequestDetails Then

        Get_ChangeRequestDetails = True

        ' Reassigns only the local ByVal copy; this is the value the lock call further down
        ' receives.
        intChangeRequestID = oChangeRequestDetails1.ChangeRequestID
        intHDUserID = oChangeRequestDetails1.HDUserID


        ' Hidden field, so the PID posts back with the form rather than being shown.
        txtChangeRequestPID.Value = oChangeRequestDetails1.ChangeRequestPID

        ' These page fields keep their values after this call returns, unlike the locals declared
        ' above.
        datDateEntered = oChangeRequestDetails1.DateEntered
        strHDUserFullName = oChangeRequestDetails1.HDUserFullName

        lblLoggedBy.Text = strHDUserFullName
        txtChangeRequest.Text = oChangeRequestDetails1.ChangeRequest

        strDesc = oChangeRequestDetails1.Description

        ' With HTML checking on, text for which HTMLCheck returns False has each carriage return
        ' turned into <br>, so its line breaks show when rendered as HTML. Line feeds stay, so
        ' CRLF text becomes <br> followed by LF. Text HTMLCheck accepts, or any text when checking
        ' is off, is shown unchanged. The same pattern repeats for every long text field below.
        If AppConfiguration.CheckBodyForHTML Then
          If Not oUtils1.HTMLCheck(strDesc) Then
            txtDetails.Value = Replace(strDesc, vbCr, "<br>")
          Else
            txtDetails.Value = strDesc
          End If
        Else
          txtDetails.Value = strDesc
        End If

        ' These IDs go into page fields rather than straight into dropdowns; the queue and key IDs
        ' are later passed to Set_KeyList.
        intChangeRequestTypeID = oChangeRequestDetails1.ChangeRequestTypeID

        intReceivedByID = oChangeRequestDetails1.ReceivedByID

        intPriorityID = oChangeRequestDetails1.PriorityID
        intUrgencyID = oChangeRequestDetails1.UrgencyID
        intRiskID = oChangeRequestDetails1.RiskID

        intProductTypeID = oChangeRequestDetails1.ProductTypeID
        intProductID = oChangeRequestDetails1.ProductID


        intImpactID = oChangeRequestDetails1.ImpactID
        intServiceAreaID = oChangeRequestDetails1.ServiceAreaID
        intSymptomCodeID = oChangeRequestDetails1.SymptomCodeID
        intCauseCodeID = oChangeRequestDetails1.CauseCodeID


        ' #12:00:00 AM# has no date part, so it equals the default Date value (1 Jan 0001,
        ' midnight). A date equal to it is treated as unset and shown blank instead of being
        ' formatted; the same test guards every date below.
        If oChangeRequestDetails1.DueDate = #12:00:00 AM# Then
          txtDueDate.Text = ""
        Else
          txtDueDate.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.DueDate, True)
        End If

        If oChangeRequestDetails1.EstSolDate = #12:00:00 AM# Then
          txtEstSolDate.Text = ""
        Else
          txtEstSolDate.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.EstSolDate, True)
        End If

        intQueueID = oChangeRequestDetails1.QueueID
        intSkillGroupID = oChangeRequestDetails1.SkillGroupID
        intUserID = oChangeRequestDetails1.UserID

        ' The three keys form a chain that is handed to Set_KeyList one level at a time after
        ' loading.
        intKey1 = oChangeRequestDetails1.Key1
        intKey2 = oChangeRequestDetails1.Key2
        intKey3 = oChangeRequestDetails1.Key3


        ' Numeric IDs and GUIDs both go into hidden fields so they post back with the form.
        txtCompanyID.Value = oChangeRequestDetails1.CompanyID
        txtContactID.Value = oChangeRequestDetails1.ContactID

        txtCompanyIDGUID.Value = oChangeRequestDetails1.CompanyIDGUID
        txtContactIDGUID.Value = oChangeRequestDetails1.ContactIDGUID

        ' Link icons appear only when a GUID exists. The GUID is inserted into the client-side
        ' onclick call; organisation links pass 1 and contact links pass 2 as the first argument
        ' to CmdOpenCRMRecord. The billable-time icon uses the same company GUID.
        If oChangeRequestDetails1.CompanyIDGUID <> "" Then
          imgLinkOrganization.Visible = True
          imgLinkOrganization.AlternateText = "Goto " & oGlobalSettings.SysLabels("SysLabel101")
          imgLinkOrganization.ToolTip = "Goto " & oGlobalSettings.SysLabels("SysLabel101")
          imgLinkOrganization.Attributes("onclick") = "CmdOpenCRMRecord(1, '" & oChangeRequestDetails1.CompanyIDGUID & "');"
          imgLinkOrganization.Attributes("style") = "cursor:pointer;"

          imgBillableTimes.Visible = True
          imgBillableTimes.Attributes("onclick") = "cmdGetBillableTime('" & oChangeRequestDetails1.CompanyIDGUID & "');"
          imgBillableTimes.Attributes("style") = "cursor:pointer;"
        End If
        If oChangeRequestDetails1.ContactIDGUID <> "" Then
          imgLinkContact.Visible = True
          imgLinkContact.Attributes("onclick") = "CmdOpenCRMRecord(2, '" & oChangeRequestDetails1.ContactIDGUID & "');"
          imgLinkContact.Attributes("style") = "cursor:pointer;"
        End If


        ' Contact details are copied as plain text with no HTML step.
        txtCompanyName.Text = oChangeRequestDetails1.CompanyName
        txtJobTitle.Text = oChangeRequestDetails1.JobTitle
        txtFirstName.Text = oChangeRequestDetails1.FirstName
        txtLastName.Text = oChangeRequestDetails1.LastName
        txtEmail.Text = oChangeRequestDetails1.Email
        txtUsername.Text = oChangeRequestDetails1.Username
        txtPhone.Text = oChangeRequestDetails1.Phone
        txtDivision.Text = oChangeRequestDetails1.Division
        txtDepartment.Text = oChangeRequestDetails1.Department
        txtLocation.Text = oChangeRequestDetails1.Location
        txtComputer.Text = oChangeRequestDetails1.Computer

        ' The requester block mirrors the contact block above and has its own link icons.
        txtReqCompanyID.Value = oChangeRequestDetails1.ReqCompanyID
        txtReqContactID.Value = oChangeRequestDetails1.ReqContactID

        txtReqCompanyIDGUID.Value = oChangeRequestDetails1.ReqCompanyIDGUID
        txtReqContactIDGUID.Value = oChangeRequestDetails1.ReqContactIDGUID

        If oChangeRequestDetails1.ReqCompanyIDGUID <> "" Then
          imgLinkReqOrganization.Visible = True
          imgLinkReqOrganization.AlternateText = "Goto " & oGlobalSettings.SysLabels("SysLabel101")
          imgLinkReqOrganization.ToolTip = "Goto " & oGlobalSettings.SysLabels("SysLabel101")
          imgLinkReqOrganization.Attributes("onclick") = "CmdOpenCRMRecord(1, '" & oChangeRequestDetails1.ReqCompanyIDGUID & "');"
          imgLinkReqOrganization.Attributes("style") = "cursor:pointer;"
        End If
        If oChangeRequestDetails1.ReqContactIDGUID <> "" Then
          imgLinkReqContact.Visible = True
          imgLinkReqContact.Attributes("onclick") = "CmdOpenCRMRecord(2, '" & oChangeRequestDetails1.ReqContactIDGUID & "');"
          imgLinkReqContact.Attributes("style") = "cursor:pointer;"
        End If


        txtReqCompanyName.Text = oChangeRequestDetails1.ReqCompanyName
        txtReqJobTitle.Text = oChangeRequestDetails1.ReqJobTitle
        txtReqFirstName.Text = oChangeRequestDetails1.ReqFirstName
        txtReqLastName.Text = oChangeRequestDetails1.ReqLastName
        txtReqEmail.Text = oChangeRequestDetails1.ReqEmail
        txtReqUsername.Text = oChangeRequestDetails1.ReqUsername
        txtReqPhone.Text = oChangeRequestDetails1.ReqPhone
        txtReqDivision.Text = oChangeRequestDetails1.ReqDivision
        txtReqDepartment.Text = oChangeRequestDetails1.ReqDepartment
        txtReqLocation.Text = oChangeRequestDetails1.ReqLocation
        txtReqComputer.Text = oChangeRequestDetails1.ReqComputer




        ' The override box is checked when either the email or the last name is blank, and
        ' explicitly cleared otherwise, so an earlier state doesn't carry over.
        If txtEmail.Text = "" Or txtLastName.Text = "" Then
          cboxOverride1.Checked = True
        Else
          cboxOverride1.Checked = False
        End If

        If oChangeRequestDetails1.PlanStart = #12:00:00 AM# Then
          txtCRPlanStart.Text = ""
        Else
          txtCRPlanStart.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.PlanStart, True)
        End If

        If oChangeRequestDetails1.PlanEnd = #12:00:00 AM# Then
          txtCRPlanEnd.Text = ""
        Else
          txtCRPlanEnd.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.PlanEnd, True)
        End If

        If oChangeRequestDetails1.ActualStart = #12:00:00 AM# Then
          txtCRActualStart.Text = ""
        Else
          txtCRActualStart.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.ActualStart, True)
        End If

        If oChangeRequestDetails1.ActualEnd = #12:00:00 AM# Then
          txtCRActualEnd.Text = ""
        Else
          txtCRActualEnd.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.ActualEnd, True)
        End If

        ' EstimatedTime is a count of seconds, split into h, mm and ss. The / operator divides as
        ' Double, hence Math.Floor. Example: 3725 gives floor(3725/3600) = 1 hour,
        ' floor((3725-3600)/60) = 2 minutes and 3725-3600-120 = 5 seconds, shown as 1, 02 and 05.
        ' Hours are neither padded nor capped, so 90000 seconds shows as 25.
        Dim lngWork As Long = oChangeRequestDetails1.EstimatedTime

        intCHours = CInt(Math.Floor(lngWork / (60 * 60)))
        intCMins = CInt(Math.Floor((lngWork - (intCHours * 3600)) / 60))
        intCSecs = lngWork - (intCHours * 3600) - (intCMins * 60)

        txtCREstimatedHour.Value = intCHours.ToString
        txtCREstimatedMin.Value = intCMins.ToString("00")
        txtCREstimatedSec.Value = intCSecs.ToString("00")

        ' Actual time goes through the same split, reusing the same three variables.
        lngWork = oChangeRequestDetails1.ActualTime

        intCHours = CInt(Math.Floor(lngWork / (60 * 60)))
        intCMins = CInt(Math.Floor((lngWork - (intCHours * 3600)) / 60))
        intCSecs = lngWork - (intCHours * 3600) - (intCMins * 60)

        txtCRActualHour.Value = intCHours.ToString
        txtCRActualMin.Value = intCMins.ToString("00")
        txtCRActualSec.Value = intCSecs.ToString("00")

        ' Costs get digit grouping and two decimals, so 1234.5 becomes 1,234.50 and 0 becomes
        ' 0.00; the separators follow the current culture.
        txtCREstimatedCost.Value = Format(oChangeRequestDetails1.EstimatedCost, "##,##0.00")
        txtCRActualCost.Value = Format(oChangeRequestDetails1.ActualCost, "##,##0.00")

        strBusImpAnal = oChangeRequestDetails1.BusinessImpactAnalysis
        If AppConfiguration.CheckBodyForHTML Then
          If Not oUtils1.HTMLCheck(strBusImpAnal) Then
            txtABusinessImpactAnalysis.Value = Replace(strBusImpAnal, vbCr, "<br>")
          Else
            txtABusinessImpactAnalysis.Value = strBusImpAnal
          End If
        Else
          txtABusinessImpactAnalysis.Value = strBusImpAnal
        End If
        strTechRes = oChangeRequestDetails1.TechnicalResources
        If AppConfiguration.CheckBodyForHTML Then
          If Not oUtils1.HTMLCheck(strTechRes) Then
            txtATechnicalResources.Value = Replace(strTechRes, vbCr, "<br>")
          Else
            txtATechnicalResources.Value = strTechRes
          End If
        Else
          txtATechnicalResources.Value = strTechRes
        End If

        ' Productivity loss goes straight into a TextBox without the HTML step.
        txtAProductivityLoss.Text = oChangeRequestDetails1.BusinessProductivityLoss

        intJustificationCodeID = oChangeRequestDetails1.JustificationCodeID

        strJustifications = oChangeRequestDetails1.Justification
        If AppConfiguration.CheckBodyForHTML Then
          If Not oUtils1.HTMLCheck(strJustifications) Then
            txtJustification.Value = Replace(strJustifications, vbCr, "<br>")
          Else
            txtJustification.Value = strJustifications
          End If
        Else
          txtJustification.Value = strJustifications
        End If


        strPostImp = oChangeRequestDetails1.PostImplementationReview
        If AppConfiguration.CheckBodyForHTML Then
          If Not oUtils1.HTMLCheck(strPostImp) Then
            txtPostImplementationReview.Value = Replace(strPostImp, vbCr, "<br>")
          Else
            txtPostImplementationReview.Value = strPostImp
          End If
        Else
          txtPostImplementationReview.Value = strPostImp
        End If


        ' Points the queue object at the loaded queue.
        oQueueDetails1.QueueID = intQueueID


      End If

      ' The follow-up steps run only after a successful load: custom free-text fields, the
      ' read-only decision and the lock.
      If Get_ChangeRequestDetails Then

        Get_CustomFreeTextDetails()

        ' Loads the signed-in user's profile for this request's queue. If it loads and
        ' ManageChangeRequests is False, the page is marked read-only. If the profile doesn't
        ' load, hdnReadOnly keeps whatever value it already had.
        If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, oChangeRequestDetails1.QueueID) Then
          If oSecurityProfile.ManageChangeRequests = False Then
            hdnReadOnly.Value = "1"
          End If
        End If

        ' Only a writable page takes the lock, for the session user. Session("HD_USER") must hold
        ' a UserDetails; otherwise the cast or the UserID access throws.
        If hdnReadOnly.Value <> "1" Then
          Lock_Unlock_ChangeRequest(intChangeRequestID, CType(Session("HD_USER"), UserDetails).UserID)
        End If

      End If

      ' These steps run even when the load failed, using whatever values the page fields hold.
      ' Levels 1 to 3 are filled in order; each call passes the keys from the levels above it and
      ' then the key to select.
      Set_KeyList(intQueueID, 1, 0, 0, intKey1)
      Set_KeyList(intQueueID, 2, intKey1, 0, intKey2)
      Set_KeyList(intQueueID, 3, intKey1, intKey2, intKey3)



      ' Billing details are drawn from the same change request object, whether or not it loaded.
      Display_BillingDetails1(oChangeRequestDetails1)

      ' The two approval buttons stay enabled only when the approval status is 4; any other value
      ' disables both.
      If oChangeRequestDetails1.ApprovalStatusID <> 4 Then
        btnStartApproval.Enabled = False
        btnApplyPolicy.Enabled = False

      End If

    End If

    ' Mode 1 loads the request into oChangeRequestDetails1 for the caller without touching any
    ' control.
    If intMode = 1 Then

      If oChangeRequestDetails1.GetChangeRequestDetails Then

        Get_ChangeRequestDetails = True

      End If

    End If

    ' Mode 2 seeds a new change request from a call. The True result is set before the call is
    ' fetched, so a missing call or a failed access check still returns True, with the form left
    ' untouched by this block.
    If intMode = 2 Then

      Get_ChangeRequestDetails = True
      ' A separate CallDetails instance using the page's connection string; its reference is
      ' dropped at the end of the block.
      Dim oCall As New CallDetails

      oCall.ConnectionString = strConnect
      oCall.CallID = intRecordID


      If oCall.GetCallDetails Then

        ' The form is filled only if the session user passes CheckCall for this call ID.
        If oSecurityCheck.CheckCall(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) Then

          ' The PID is reset to 0, and below the type is set to 0, instead of taking either from
          ' the call.
          txtChangeRequestPID.Value = "0"
          txtChangeRequest.Text = oCall.Problem


          strDesc = oCall.Description
          If AppConfiguration.CheckBodyForHTML Then
            If Not oUtils1.HTMLCheck(strDesc) Then
              txtDetails.Value = Replace(strDesc, vbCr, "<br>")
            Else
              txtDetails.Value = strDesc
            End If
          Else
            txtDetails.Value = strDesc
          End If

          intChangeRequestTypeID = 0

          intReceivedByID = oCall.ReceivedByID

          intPriorityID = oCall.PriorityID
          intUrgencyID = oCall.UrgencyID
          intRiskID = oCall.RiskID

          intProductTypeID = oCall.ProductTypeID
          intProductID = oCall.ProductID
          intImpactID = oCall.ImpactID
          intServiceAreaID = oCall.ServiceAreaID


          intSymptomCodeID = oCall.SymptomCodeID
          intCauseCodeID = oCall.CauseCodeID


          ' Dates, times, costs, justification and review in this block come from
          ' oChangeRequestDetails1, not from the call. That object isn't loaded in this mode, so
          ' they show whatever it currently holds. The due date set here is replaced further down.
          If oChangeRequestDetails1.DueDate = #12:00:00 AM# Then
            txtDueDate.Text = ""
          Else
            txtDueDate.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.DueDate, True)
          End If

          If oChangeRequestDetails1.EstSolDate = #12:00:00 AM# Then
            txtEstSolDate.Text = ""
          Else
            txtEstSolDate.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.EstSolDate, True)
          End If


          intQueueID = oCall.QueueID
          intSkillGroupID = oCall.SkillGroupID
          intUserID = oCall.UserID

          intKey1 = oCall.Key1
          intKey2 = oCall.Key2
          intKey3 = oCall.Key3


          txtCompanyID.Value = oCall.CompanyID
          txtContactID.Value = oCall.ContactID

          txtCompanyIDGUID.Value = oCall.CompanyIDGUID
          txtContactIDGUID.Value = oCall.ContactIDGUID

          txtCompanyName.Text = oCall.CompanyName
          txtJobTitle.Text = oCall.JobTitle
          txtFirstName.Text = oCall.FirstName
          txtLastName.Text = oCall.LastName
          txtEmail.Text = oCall.Email
          txtUsername.Text = oCall.Username
          txtPhone.Text = oCall.Phone
          txtDivision.Text = oCall.Division
          txtDepartment.Text = oCall.Department
          txtLocation.Text = oCall.Location
          txtComputer.Text = oCall.Computer

          txtReqCompanyID.Value = oCall.ReqCompanyID
          txtReqContactID.Value = oCall.ReqContactID

          txtReqCompanyIDGUID.Value = oCall.ReqCompanyIDGUID
          txtReqContactIDGUID.Value = oCall.ReqContactIDGUID

          txtReqCompanyName.Text = oCall.ReqCompanyName
          txtReqJobTitle.Text = oCall.ReqJobTitle
          txtReqFirstName.Text = oCall.ReqFirstName
          txtReqLastName.Text = oCall.ReqLastName
          txtReqEmail.Text = oCall.ReqEmail
          txtReqUsername.Text = oCall.ReqUsername
          txtReqPhone.Text = oCall.ReqPhone
          txtReqDivision.Text = oCall.ReqDivision
          txtReqDepartment.Text = oCall.ReqDepartment
          txtReqLocation.Text = oCall.ReqLocation
          txtReqComputer.Text = oCall.ReqComputer


          ' The same blank email or last-name test as mode 0, now applied to the call's contact.
          If txtEmail.Text = "" Or txtLastName.Text = "" Then
            cboxOverride1.Checked = True
          Else
            cboxOverride1.Checked = False
          End If

          If oChangeRequestDetails1.PlanStart = #12:00:00 AM# Then
            txtCRPlanStart.Text = ""
          Else
            txtCRPlanStart.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.PlanStart, True)
          End If

          If oChangeRequestDetails1.PlanEnd = #12:00:00 AM# Then
            txtCRPlanEnd.Text = ""
          Else
            txtCRPlanEnd.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.PlanEnd, True)
          End If

          If oChangeRequestDetails1.ActualStart = #12:00:00 AM# Then
            txtCRActualStart.Text = ""
          Else
            txtCRActualStart.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.ActualStart, True)
          End If

          If oChangeRequestDetails1.ActualEnd = #12:00:00 AM# Then
            txtCRActualEnd.Text = ""
          Else
            txtCRActualEnd.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.ActualEnd, True)
          End If

          Dim lngWork As Long = oChangeRequestDetails1.EstimatedTime

          ' Same seconds split as in mode 0, worked on the estimated time that
          ' oChangeRequestDetails1 holds.
          intCHours = CInt(Math.Floor(lngWork / (60 * 60)))
          intCMins = CInt(Math.Floor((lngWork - (intCHours * 3600)) / 60))
          intCSecs = lngWork - (intCHours * 3600) - (intCMins * 60)

          txtCREstimatedHour.Value = intCHours.ToString
          txtCREstimatedMin.Value = intCMins.ToString("00")
          txtCREstimatedSec.Value = intCSecs.ToString("00")

          lngWork = oChangeRequestDetails1.ActualTime

          intCHours = CInt(Math.Floor(lngWork / (60 * 60)))
          intCMins = CInt(Math.Floor((lngWork - (intCHours * 3600)) / 60))
          intCSecs = lngWork - (intCHours * 3600) - (intCMins * 60)

          txtCRActualHour.Value = intCHours.ToString
          txtCRActualMin.Value = intCMins.ToString("00")
          txtCRActualSec.Value = intCSecs.ToString("00")

          txtCREstimatedCost.Value = Format(oChangeRequestDetails1.EstimatedCost, "##,##0.00")
          txtCRActualCost.Value = Format(oChangeRequestDetails1.ActualCost, "##,##0.00")

          ' The business impact, technical resources and productivity loss fields are cleared
          ' rather than copied.
          strBusImpAnal = ""
          If AppConfiguration.CheckBodyForHTML Then
            If Not oUtils1.HTMLCheck(strBusImpAnal) Then
              txtABusinessImpactAnalysis.Value = Replace(strBusImpAnal, vbCr, "<br>")
            Else
              txtABusinessImpactAnalysis.Value = strBusImpAnal
            End If
          Else
            txtABusinessImpactAnalysis.Value = strBusImpAnal
          End If
          strTechRes = ""
          If AppConfiguration.CheckBodyForHTML Then
            If Not oUtils1.HTMLCheck(strTechRes) Then
              txtATechnicalResources.Value = Replace(strTechRes, vbCr, "<br>")
            Else
              txtATechnicalResources.Value = strTechRes
            End If
          Else
            txtATechnicalResources.Value = strTechRes
          End If

          txtAProductivityLoss.Text = ""

          ' Justification and post-implementation review are read from oChangeRequestDetails1, not
          ' from the call.
          intJustificationCodeID = oChangeRequestDetails1.JustificationCodeID

          strJustifications = oChangeRequestDetails1.Justification
          If AppConfiguration.CheckBodyForHTML Then
            If Not oUtils1.HTMLCheck(strJustifications) Then
              txtJustification.Value = Replace(strJustifications, vbCr, "<br>")
            Else
              txtJustification.Value = strJustifications
            End If
          Else
            txtJustification.Value = strJustifications
          End If


          strPostImp = oChangeRequestDetails1.PostImplementationReview
          If AppConfiguration.CheckBodyForHTML Then
            If Not oUtils1.HTMLCheck(strPostImp) Then
              txtPostImplementationReview.Value = Replace(strPostImp, vbCr, "<br>")
            Else
              txtPostImplementationReview.Value = strPostImp
            End If
          Else
            txtPostImplementationReview.Value = strPostImp
          End If


          ' Points the queue object at the call's queue.
          oQueueDetails1.QueueID = intQueueID

          ' Get_ChangeRequestDetails was set True on entering this mode, so the lock is always
          ' taken here, for the ID passed in.
          If Get_ChangeRequestDetails Then
            Lock_Unlock_ChangeRequest(intChangeRequestID, CType(Session("HD_USER"), UserDetails).UserID)
          End If

          ' Assignment uses the call's queue, skill group and user directly.
          SetFormChangeRequestAssignment(oCall.QueueID, oCall.SkillGroupID, oCall.UserID)

          ' Key lists are filled in level order from the call's keys, as in mode 0.
          Set_KeyList(intQueueID, 1, 0, 0, intKey1)
          Set_KeyList(intQueueID, 2, intKey1, 0, intKey2)
          Set_KeyList(intQueueID, 3, intKey1, intKey2, intKey3)
          ' The due date is recalculated from the call's queue and priority, starting now, in the
          ' configured region. This replaces the value set earlier, and the box is rebound
          ' afterwards.
          txtDueDate.Text = oSystemTools.CalcDueDate(oCall.QueueID, oCall.PriorityID, Now(), oGlobalSettings.Region, 0)
          txtDueDate.DataBind()
          ' Same approval-button rule as in mode 0, read from oChangeRequestDetails1.
          If oChangeRequestDetails1.ApprovalStatusID <> 4 Then
            btnStartApproval.Enabled = False
            btnApplyPolicy.Enabled = False
          End If
          ' Links the change request to the source call; this branch passes 1 as the fourth
          ' argument, where the problem branch passes 4.
          CreateLink(intChangeRequestID, 8, intRecordID, 1, intSiteID)
          txtReqTemplateID.Value = "-1"
        End If
      End If
      ' Drops the local reference to the call object.
      oCall = Nothing
    End If


    ' Mode 3 repeats mode 2 with a problem record: the same early True, the same mix of source and
    ' oChangeRequestDetails1 values, the same recalculated due date and the same lock.
    If intMode = 3 Then

      Get_ChangeRequestDetails = True
      Dim oProblem As New ProblemDetails

      oProblem.ConnectionString = strConnect
      oProblem.ProblemID = intRecordID


      ' If the problem doesn't load, or the user fails CheckProblem, the form is left untouched
      ' but the function still returns True.
      If oProblem.GetProblemDetails Then

        If oSecurityCheck.CheckProblem(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) Then

          txtChangeRequestPID.Value = "0"
          txtChangeRequest.Text = oProblem.Problem


          strDesc = oProblem.Description
          If AppConfiguration.CheckBodyForHTML Then
            If Not oUtils1.HTMLCheck(strDesc) Then
              txtDetails.Value = Replace(strDesc, vbCr, "<br>")
            Else
              txtDetails.Value = strDesc
            End If
          Else
            txtDetails.Value = strDesc
          End If

          intChangeRequestTypeID = 0

          intReceivedByID = oProblem.ReceivedByID

          intPriorityID = oProblem.PriorityID
          intUrgencyID = oProblem.UrgencyID
          intRiskID = oProblem.RiskID

          intProductTypeID = oProblem.ProductTypeID
          intProductID = oProblem.ProductID
          intImpactID = oProblem.ImpactID
          intServiceAreaID = oProblem.ServiceAreaID

          intSymptomCodeID = oProblem.SymptomCodeID
          intCauseCodeID = oProblem.CauseCodeID


          ' As in mode 2, these dates come from oChangeRequestDetails1, and the due date is
          ' replaced below.
          If oChangeRequestDetails1.DueDate = #12:00:00 AM# Then
            txtDueDate.Text = ""
          Else
            txtDueDate.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.DueDate, True)
          End If

          If oChangeRequestDetails1.EstSolDate = #12:00:00 AM# Then
            txtEstSolDate.Text = ""
          Else
            txtEstSolDate.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.EstSolDate, True)
          End If

          intQueueID = oProblem.QueueID
          intSkillGroupID = oProblem.SkillGroupID
          intUserID = oProblem.UserID

          intKey1 = oProblem.Key1
          intKey2 = oProblem.Key2
          intKey3 = oProblem.Key3


          txtCompanyID.Value = oProblem.CompanyID
          txtContactID.Value = oProblem.ContactID

          txtCompanyIDGUID.Value = oProblem.CompanyIDGUID
          txtContactIDGUID.Value = oProblem.ContactIDGUID

          txtCompanyName.Text = oProblem.CompanyName
          txtJobTitle.Text = oProblem.JobTitle
          txtFirstName.Text = oProblem.FirstName
          txtLastName.Text = oProblem.LastName
          txtEmail.Text = oProblem.Email
          txtUsername.Text = oProblem.Username
          txtPhone.Text = oProblem.Phone
          txtDivision.Text = oProblem.Division
          txtDepartment.Text = oProblem.Department
          txtLocation.Text = oProblem.Location
          txtComputer.Text = oProblem.Computer

          txtReqCompanyID.Value = oProblem.ReqCompanyID
          txtReqContactID.Value = oProblem.ReqContactID

          txtReqCompanyIDGUID.Value = oProblem.ReqCompanyIDGUID
          txtReqContactIDGUID.Value = oProblem.ReqContactIDGUID

          txtReqCompanyName.Text = oProblem.ReqCompanyName
          txtReqJobTitle.Text = oProblem.ReqJobTitle
          txtReqFirstName.Text = oProblem.ReqFirstName
          txtReqLastName.Text = oProblem.ReqLastName
          txtReqEmail.Text = oProblem.ReqEmail
          txtReqUsername.Text = oProblem.ReqUsername
          txtReqPhone.Text = oProblem.ReqPhone
          txtReqDivision.Text = oProblem.ReqDivision
          txtReqDepartment.Text = oProblem.ReqDepartment
          txtReqLocation.Text = oProblem.ReqLocation
          txtReqComputer.Text = oProblem.ReqComputer


          If txtEmail.Text = "" Or txtLastName.Text = "" Then
            cboxOverride1.Checked = True
          Else
            cboxOverride1.Checked = False
          End If

          If oChangeRequestDetails1.PlanStart = #12:00:00 AM# Then
            txtCRPlanStart.Text = ""
          Else
            txtCRPlanStart.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.PlanStart, True)
          End If

          If oChangeRequestDetails1.PlanEnd = #12:00:00 AM# Then
            txtCRPlanEnd.Text = ""
          Else
            txtCRPlanEnd.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.PlanEnd, True)
          End If

          If oChangeRequestDetails1.ActualStart = #12:00:00 AM# Then
            txtCRActualStart.Text = ""
          Else
            txtCRActualStart.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.ActualStart, True)
          End If

          If oChangeRequestDetails1.ActualEnd = #12:00:00 AM# Then
            txtCRActualEnd.Text = ""
          Else
            txtCRActualEnd.Text = oDateFormat.DisplayFormat(oChangeRequestDetails1.ActualEnd, True)
          End If

          Dim lngWork As Long = oChangeRequestDetails1.EstimatedTime

          intCHours = CInt(Math.Floor(lngWork / (60 * 60)))
          intCMins = CInt(Math.Floor((lngWork - (intCHours * 3600)) / 60))
          intCSecs = lngWork - (intCHours * 3600) - (intCMins * 60)

          txtCREstimatedHour.Value = intCHours.ToString
          txtCREstimatedMin.Value = intCMins.ToString("00")
          txtCREstimatedSec.Value = intCSecs.ToString("00")

          lngWork = oChangeRequestDetails1.ActualTime

          intCHours = CInt(Math.Floor(lngWork / (60 * 60)))
          intCMins = CInt(Math.Floor((lngWork - (intCHours * 3600)) / 60))
          intCSecs = lngWork - (intCHours * 3600) - (intCMins * 60)

          txtCRActualHour.Value = intCHours.ToString
          txtCRActualMin.Value = intCMins.ToString("00")
          txtCRActualSec.Value = intCSecs.ToString("00")

          txtCREstimatedCost.Value = Format(oChangeRequestDetails1.EstimatedCost, "##,##0.00")
          txtCRActualCost.Value = Format(oChangeRequestDetails1.ActualCost, "##,##0.00")

          ' The business impact, technical resources and productivity loss fields are cleared
          ' rather than copied from the problem.
          strBusImpAnal = ""
          If AppConfiguration.CheckBodyForHTML Then
            If Not oUtils1.HTMLCheck(strBusImpAnal) Then
              txtABusinessImpactAnalysis.Value = Replace(strBusImpAnal, vbCr, "<br>")
            Else
              txtABusinessImpactAnalysis.Value = strBusImpAnal
            End If
          Else
            txtABusinessImpactAnalysis.Value = strBusImpAnal
          End If
          strTechRes = ""
          If AppConfiguration.CheckBodyForHTML Then
            If Not oUtils1.HTMLCheck(strTechRes) Then
              txtATechnicalResources.Value = Replace(strTechRes, vbCr, "<br>")
            Else
              txtATechnicalResources.Value = strTechRes
            End If
          Else
            txtATechnicalResources.Value = strTechRes
          End If

          txtAProductivityLoss.Text = ""

          intJustificationCodeID = oChangeRequestDetails1.JustificationCodeID

          strJustifications = oChangeRequestDetails1.Justification
          If AppConfiguration.CheckBodyForHTML Then
            If Not oUtils1.HTMLCheck(strJustifications) Then
              txtJustification.Value = Replace(strJustifications, vbCr, "<br>")
            Else
              txtJustification.Value = strJustifications
            End If
          Else
            txtJustification.Value = strJustifications
          End If


          strPostImp = oChangeRequestDetails1.PostImplementationReview
          If AppConfiguration.CheckBodyForHTML Then
            If Not oUtils1.HTMLCheck(strPostImp) Then
              txtPostImplementationReview.Value = Replace(strPostImp, vbCr, "<br>")
            Else
              txtPostImplementationReview.Value = strPostImp
            End If
          Else
            txtPostImplementationReview.Value = strPostImp
          End If


          oQueueDetails1.QueueID = intQueueID

          ' Always True at this point, so the lock is always taken for the ID passed in.
          If Get_ChangeRequestDetails Then
            Lock_Unlock_ChangeRequest(intChangeRequestID, CType(Session("HD_USER"), UserDetails).UserID)
          End If

          ' Assignment uses the problem's queue, skill group and user.
          SetFormChangeRequestAssignment(oProblem.QueueID, oProblem.SkillGroupID, oProblem.UserID)

          Set_KeyList(intQueueID, 1, 0, 0, intKey1)
          Set_KeyList(intQueueID, 2, intKey1, 0, intKey2)
          Set_KeyList(intQueueID, 3, intKey1, intKey2, intKey3)
          ' The due date is recalculated from the problem's queue and priority, starting now.
          txtDueDate.Text = oSystemTools.CalcDueDate(oProblem.QueueID, oProblem.PriorityID, Now(), oGlobalSettings.Region, 0)
          txtDueDate.DataBind()
          If oChangeRequestDetails1.ApprovalStatusID <> 4 Then
            btnStartApproval.Enabled = False
            btnApplyPolicy.Enabled = False
          End If
          ' The same link call as the call branch, except that the fourth argument is 4.
          CreateLink(intChangeRequestID, 8, intRecordID, 4, intSiteID)
          txtReqTemplateID.Value = "-1"
        End If
      End If
      ' Drops the local reference to the problem object.
      oProblem = Nothing
    End If

  End Function


End Class
