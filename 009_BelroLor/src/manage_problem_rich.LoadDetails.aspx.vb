' Loads the problem-management page from stored data and keeps its custom free-text fields in step
' with the database. Get_ProblemDetails branches on a mode. Mode 0 copies an existing problem from
' oProblemDetails1 into page controls and page-level fields, sets the read-only flag and lock,
' then fills key lists and billing. Mode 1 only fetches the problem. Mode 2 seeds a new problem
' from a call and links that call. Every long text body goes through the same HTMLCheck-driven
' line-break conversion, and stored second counts are split into hour, minute and second boxes.
' The two custom free-text methods read and write twenty text boxes as XML keyed on record type 4,
' intProblemID and intSiteID, so those page fields must be set before either runs.
Partial Public Class manage_problem_rich
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns True when mode 0 or 1 fetched the problem, or whenever mode 2 runs. Any other mode
    ''' value returns False and changes nothing but oProblemDetails1.ProblemID. Results are written
    ''' to page-level fields such as intQueueID and intKey1..intKey3 and to the form controls, where
    ''' later code reads them. In mode 2, intRecordID is the call ID.
    ''' </summary>
    Function Get_ProblemDetails(ByVal intProblemID As Integer, ByVal intMode As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer) As Boolean
        Dim blnGotDetails As Boolean = False

        Dim strProblemDescription As String = String.Empty
        Dim strProblemBusinessImpactAnalysis As String = String.Empty
        Dim strProblemTechnicalResources As String = String.Empty
        Dim strRootCauseDetails As String = String.Empty
        Dim strWorkaroundDetails As String = String.Empty
        Dim strProblemSolution As String = String.Empty

        Dim intTimeSpentHour As Integer = 0
        Dim intTimeSpentMin As Integer = 0
        Dim intTimeSpentSec As Integer = 0

        blnGotDetails = False

        ' Set before the mode branches so that modes 0 and 1 fetch the same record. Mode 2 never
        ' fetches it but still reads this object's date properties.
        oProblemDetails1.ProblemID = intProblemID
        If intMode = 0 Then
            If oProblemDetails1.GetProblemDetails Then

                blnGotDetails = True

                ' The parameter is ByVal, so this assignment only changes the ID passed later to
                ' Lock_Unlock_Problem in this call.
                intProblemID = oProblemDetails1.ProblemID
                intHDUserID = oProblemDetails1.HDUserID
                txtProblemPID.Value = oProblemDetails1.ProblemPID
                datDateEntered = oProblemDetails1.DateEntered
                strHDUserFullName = oProblemDetails1.HDUserFullName
                lblLoggedBy.Text = strHDUserFullName
                txtProblem.Text = oProblemDetails1.Problem
                strProblemDescription = oProblemDetails1.Description
                ' When CheckBodyForHTML is on and HTMLCheck returns False, only carriage returns
                ' become <br>: "a" & vbCrLf & "b" becomes "a<br>" & vbLf & "b". When the setting
                ' is off, or the check returns True, the text is stored as it is. The same pattern
                ' repeats for each long text field below.
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(strProblemDescription) Then
                        txtDetails.Value = Replace(strProblemDescription, vbCr, "<br>")
                    Else
                        txtDetails.Value = strProblemDescription
                    End If
                Else
                    txtDetails.Value = strProblemDescription
                End If

                strProblemSolution = oProblemDetails1.Solution
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(strProblemSolution) Then
                        txtSolution.Value = Replace(strProblemSolution, vbCr, "<br>")
                    Else
                        txtSolution.Value = strProblemSolution
                    End If
                Else
                    txtSolution.Value = strProblemSolution
                End If

                intProblemTypeID = oProblemDetails1.ProblemTypeID
                intReceivedByID = oProblemDetails1.ReceivedByID
                intPriorityID = oProblemDetails1.PriorityID
                intSolutionTypeID = oProblemDetails1.SolutionTypeID
                intUrgencyID = oProblemDetails1.UrgencyID
                intRiskID = oProblemDetails1.RiskID
                intProductTypeID = oProblemDetails1.ProductTypeID
                intProductID = oProblemDetails1.ProductID
                intImpactID = oProblemDetails1.ImpactID
                intServiceAreaID = oProblemDetails1.ServiceAreaID
                intSymptomCodeID = oProblemDetails1.SymptomCodeID
                intCauseCodeID = oProblemDetails1.CauseCodeID
                intRootCauseDeterminedByID = oProblemDetails1.RootCauseDeterminedByID
                intRootCauseCodeID = oProblemDetails1.RootCauseCodeID
                intWorkaroundCreatedByID = oProblemDetails1.WorkaroundCreatedByID
                intWorkaroundCategoryID = oProblemDetails1.WorkaroundCategoryID
                ' #12:00:00 AM# is a literal with no date part, so it equals midnight on 1 Jan
                ' 0001, the default Date value. Dates equal to it show as an empty box rather than
                ' a formatted minimum date.
                If oProblemDetails1.DueDate = #12:00:00 AM# Then
                    txtDueDate.Text = ""
                Else
                    txtDueDate.Text = oDateFormat.DisplayFormat(oProblemDetails1.DueDate, True)
                End If
                If oProblemDetails1.EstSolDate = #12:00:00 AM# Then
                    txtEstSolDate.Text = ""
                Else
                    txtEstSolDate.Text = oDateFormat.DisplayFormat(oProblemDetails1.EstSolDate, True)
                End If

                intQueueID = oProblemDetails1.QueueID
                intSkillGroupID = oProblemDetails1.SkillGroupID
                intUserID = oProblemDetails1.UserID
                intKey1 = oProblemDetails1.Key1
                intKey2 = oProblemDetails1.Key2
                intKey3 = oProblemDetails1.Key3

                ' Numeric IDs and GUIDs go into hidden fields so they come back on postback
                ' alongside the visible contact text.
                txtCompanyID.Value = oProblemDetails1.CompanyID
                txtContactID.Value = oProblemDetails1.ContactID
                txtCompanyIDGUID.Value = oProblemDetails1.CompanyIDGUID
                txtContactIDGUID.Value = oProblemDetails1.ContactIDGUID

                ' The organization and billable-time links are only switched on when a company
                ' GUID exists. Otherwise they keep whatever visibility the markup gives them.
                If oProblemDetails1.CompanyIDGUID <> "" Then
                    imgLinkOrganization.Visible = True
                    imgLinkOrganization.AlternateText = "Goto " & oGlobalSettings.SysLabels.Item("SysLabel101")
                    imgLinkOrganization.ToolTip = "Goto " & oGlobalSettings.SysLabels.Item("SysLabel101")
                    ' The GUID is embedded in single quotes inside the client script call. The
                    ' first argument is 1 for organization links and 2 for contact links
                    ' throughout this method.
                    imgLinkOrganization.Attributes("onclick") = "CmdOpenCRMRecord(1, '" & oProblemDetails1.CompanyIDGUID & "');"
                    imgLinkOrganization.Attributes("style") = "cursor:pointer;"

                    imgBillableTimes.Visible = True
                    ' Billable time is looked up by the same company GUID as the organization
                    ' link.
                    imgBillableTimes.Attributes("onclick") = "cmdGetBillableTime('" & oProblemDetails1.CompanyIDGUID & "');"
                    imgBillableTimes.Attributes("style") = "cursor:pointer;"
                End If

                If oProblemDetails1.ContactIDGUID <> "" Then
                    imgLinkContact.Visible = True
                    imgLinkContact.Attributes("onclick") = "CmdOpenCRMRecord(2, '" & oProblemDetails1.ContactIDGUID & "');"
                    imgLinkContact.Attributes("style") = "cursor:pointer;"
                End If

                txtCompanyName.Text = oProblemDetails1.CompanyName
                txtJobTitle.Text = oProblemDetails1.JobTitle
                txtFirstName.Text = oProblemDetails1.FirstName
                txtLastName.Text = oProblemDetails1.LastName
                txtEmail.Text = oProblemDetails1.Email
                txtUsername.Text = oProblemDetails1.Username
                txtPhone.Text = oProblemDetails1.Phone
                txtDivision.Text = oProblemDetails1.Division
                txtDepartment.Text = oProblemDetails1.Department
                txtLocation.Text = oProblemDetails1.Location
                txtComputer.Text = oProblemDetails1.Computer

                txtReqCompanyID.Value = oProblemDetails1.ReqCompanyID
                txtReqContactID.Value = oProblemDetails1.ReqContactID
                txtReqCompanyIDGUID.Value = oProblemDetails1.ReqCompanyIDGUID
                txtReqContactIDGUID.Value = oProblemDetails1.ReqContactIDGUID

                ' This requester block mirrors the company and contact block above but reads the
                ' Req-prefixed properties and drives separate link images. Only the organization
                ' and contact links are set here, with no billable-time link.
                If oProblemDetails1.ReqCompanyIDGUID <> "" Then
                    imgLinkReqOrganization.Visible = True
                    imgLinkReqOrganization.AlternateText = "Goto " & oGlobalSettings.SysLabels.Item("SysLabel101")
                    imgLinkReqOrganization.ToolTip = "Goto " & oGlobalSettings.SysLabels.Item("SysLabel101")
                    imgLinkReqOrganization.Attributes("onclick") = "CmdOpenCRMRecord(1, '" & oProblemDetails1.ReqCompanyIDGUID & "');"
                    imgLinkReqOrganization.Attributes("style") = "cursor:pointer;"
                End If

                If oProblemDetails1.ReqContactIDGUID <> "" Then
                    imgLinkReqContact.Visible = True
                    imgLinkReqContact.Attributes("onclick") = "CmdOpenCRMRecord(2, '" & oProblemDetails1.ReqContactIDGUID & "');"
                    imgLinkReqContact.Attributes("style") = "cursor:pointer;"
                End If

                txtReqCompanyName.Text = oProblemDetails1.ReqCompanyName
                txtReqJobTitle.Text = oProblemDetails1.ReqJobTitle
                txtReqFirstName.Text = oProblemDetails1.ReqFirstName
                txtReqLastName.Text = oProblemDetails1.ReqLastName
                txtReqEmail.Text = oProblemDetails1.ReqEmail
                txtReqUsername.Text = oProblemDetails1.ReqUsername
                txtReqPhone.Text = oProblemDetails1.ReqPhone
                txtReqDivision.Text = oProblemDetails1.ReqDivision
                txtReqDepartment.Text = oProblemDetails1.ReqDepartment
                txtReqLocation.Text = oProblemDetails1.ReqLocation
                txtReqComputer.Text = oProblemDetails1.ReqComputer

                ' The override box is ticked when either the email or the last name is empty, and
                ' cleared only when both are filled.
                If txtEmail.Text = "" Or txtLastName.Text = "" Then
                    cboxOverride1.Checked = True
                Else
                    cboxOverride1.Checked = False
                End If

                strProblemBusinessImpactAnalysis = oProblemDetails1.BusinessImpactAnalysis
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(strProblemBusinessImpactAnalysis) Then
                        txtABusinessImpactAnalysis.Value = Replace(strProblemBusinessImpactAnalysis, vbCr, "<br>")
                    Else
                        txtABusinessImpactAnalysis.Value = strProblemBusinessImpactAnalysis
                    End If
                Else
                    txtABusinessImpactAnalysis.Value = strProblemBusinessImpactAnalysis
                End If

                strProblemTechnicalResources = oProblemDetails1.TechnicalResources
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(strProblemTechnicalResources) Then
                        txtATechnicalResources.Value = Replace(strProblemTechnicalResources, vbCr, "<br>")

                    Else
                        txtATechnicalResources.Value = strProblemTechnicalResources

                    End If
                Else
                    txtATechnicalResources.Value = strProblemTechnicalResources

                End If
                txtAProductivityLoss.Text = oProblemDetails1.BusinessProductivityLoss
                If oProblemDetails1.RootCauseDateDetermined = #12:00:00 AM# Then
                    txtRCDateDetermined.Text = ""
                Else
                    txtRCDateDetermined.Text = oDateFormat.DisplayFormat(oProblemDetails1.RootCauseDateDetermined, True)
                End If
                ' These reread the same two properties already assigned earlier in this branch, so
                ' the values do not change.
                intRootCauseDeterminedByID = oProblemDetails1.RootCauseDeterminedByID
                intRootCauseCodeID = oProblemDetails1.RootCauseCodeID

                ' RootCauseTimeSpent is a count of seconds split by whole division. For example,
                ' 3725 gives hour 1, minute Floor(125/60)=2 and second 5, shown as "1", "02" and
                ' "05". Hours are not padded, and minutes and seconds always show two digits.
                Dim intTimespentRC As Integer = oProblemDetails1.RootCauseTimeSpent
                intTimeSpentHour = Math.Floor(intTimespentRC / 3600)
                intTimeSpentMin = Math.Floor((intTimespentRC - (intTimeSpentHour * 3600)) / 60)
                intTimeSpentSec = intTimespentRC - (intTimeSpentHour * 3600) - (intTimeSpentMin * 60)
                txtRCTimeSpentHour.Value = intTimeSpentHour.ToString()
                txtRCTimeSpentMin.Value = intTimeSpentMin.ToString("00")
                txtRCTimeSpentSec.Value = intTimeSpentSec.ToString("00")

                ' The known-error checkbox is taken directly from the stored Boolean.
                cboxRCKnownError.Checked = oProblemDetails1.RootCauseKnownError
                strRootCauseDetails = oProblemDetails1.RootCauseDetails
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(strRootCauseDetails) Then
                        txtRootCauseDetails.Value = Replace(strRootCauseDetails, vbCr, "<br>")

                    Else
                        txtRootCauseDetails.Value = strRootCauseDetails

                    End If
                Else
                    txtRootCauseDetails.Value = strRootCauseDetails

                End If

                If oProblemDetails1.WorkaroundDateCreated = #12:00:00 AM# Then
                    txtWorkAroundDate.Text = ""
                Else
                    txtWorkAroundDate.Text = oDateFormat.DisplayFormat(oProblemDetails1.WorkaroundDateCreated, True)
                End If
                intWorkaroundCreatedByID = oProblemDetails1.WorkaroundCreatedByID
                intWorkaroundCategoryID = oProblemDetails1.WorkaroundCategoryID
                ' Uses the same seconds-to-h/m/s split as the root-cause time, applied to the
                ' workaround's stored seconds.
                Dim intTimespentWA As Integer = oProblemDetails1.WorkaroundTimeSpent
                intTimeSpentHour = Math.Floor(intTimespentWA / 3600)
                intTimeSpentMin = Math.Floor((intTimespentWA - (intTimeSpentHour * 3600)) / 60)
                intTimeSpentSec = intTimespentWA - (intTimeSpentHour * 3600) - (intTimeSpentMin * 60)
                txtWTimeSpentHour.Value = intTimeSpentHour.ToString()
                txtWTimeSpentMin.Value = intTimeSpentMin.ToString("00")
                txtWTimeSpentSec.Value = intTimeSpentSec.ToString("00")
                txtWTitle.Text = oProblemDetails1.WorkaroundTitle
                strWorkaroundDetails = oProblemDetails1.WorkaroundDetails
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(strWorkaroundDetails) Then
                        txtWorkaroundDetails.Value = Replace(strWorkaroundDetails, vbCr, "<br>")

                    Else
                        txtWorkaroundDetails.Value = strWorkaroundDetails

                    End If
                Else
                    txtWorkaroundDetails.Value = strWorkaroundDetails

                End If

                ' Points the shared queue object at the loaded problem's queue for code that runs
                ' after this method.
                oQueueDetails1.QueueID = intQueueID

            End If

            ' Read-only and locking apply only after a successful fetch. If the user's security
            ' profile for the problem's queue lacks ManageProblems, hdnReadOnly becomes "1". A
            ' read-only user never takes the lock. If the profile lookup fails, the flag is left
            ' as it was.
            If blnGotDetails Then
                ' check if the user is ReadOnly
                If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, oProblemDetails1.QueueID) Then
                    If Not oSecurityProfile.ManageProblems Then
                        hdnReadOnly.Value = "1"
                    End If
                End If

                ' Lock the problem
                ' If its not Read Only
                If hdnReadOnly.Value <> "1" Then
                    ' The current user's ID comes from the UserDetails object kept in
                    ' Session("HD_USER").
                    Lock_Unlock_Problem(intProblemID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID)
                End If
            End If

            ' The three levels are filled in order because each passes the keys chosen above it:
            ' level 2 gets intKey1, and level 3 gets intKey1 and intKey2. These calls and the
            ' billing display run even when the fetch failed, using whatever values the page
            ' fields already hold.
            Set_KeyList(intQueueID, 1, 0, 0, intKey1)
            Set_KeyList(intQueueID, 2, intKey1, 0, intKey2)
            Set_KeyList(intQueueID, 3, intKey1, intKey2, intKey3)

            ' Billing display is given the same oProblemDetails1 object that was just loaded.
            Display_BillingDetails1(oProblemDetails1)
        End If

        ' Mode 1 only loads oProblemDetails1 and touches no controls. The caller is expected to
        ' read the loaded values from that object.
        If intMode = 1 Then ' Get Problem Details to save as a Template from Existing Problem

            If oProblemDetails1.GetProblemDetails Then
                blnGotDetails = True

            End If

        End If

        If intMode = 2 Then '   Get Problem Details from a Call
            ' Set before the call lookup, so mode 2 returns True whether or not the call loads or
            ' passes the permission check.
            blnGotDetails = True
            Dim objCallDetails As New AlreRen.belroLor.Library.CallDetails
            objCallDetails.ConnectionString = strConnect
            objCallDetails.CallID = intRecordID

            ' Form fields are filled only when the call exists and CheckCall returns nonzero for
            ' the current user. With AndAlso, the permission check runs only after the call has
            ' loaded.
            If objCallDetails.GetCallDetails AndAlso oSecurityCheck.CheckCall(intRecordID, (CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails)).UserID) <> 0 Then

                ' A ProblemPID of 0 marks the form as a new problem rather than an existing one.
                txtProblemPID.Value = 0
                txtProblem.Text = objCallDetails.Problem
                strProblemDescription = objCallDetails.Description
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(strProblemDescription) Then
                        txtDetails.Value = Replace(strProblemDescription, vbCr, "<br>")
                    Else
                        txtDetails.Value = strProblemDescription
                    End If
                Else
                    txtDetails.Value = strProblemDescription

                End If

                strProblemSolution = objCallDetails.Solution
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(strProblemSolution) Then
                        txtSolution.Value = Replace(strProblemSolution, vbCr, "<br>")

                    Else
                        txtSolution.Value = strProblemSolution

                    End If
                Else
                    txtSolution.Value = strProblemSolution

                End If
                ' Problem type and all root-cause and workaround IDs start at 0 because a call
                ' carries none of them. The classification fields come from the call.
                intProblemTypeID = 0
                intReceivedByID = objCallDetails.ReceivedByID
                intPriorityID = objCallDetails.PriorityID
                intSolutionTypeID = objCallDetails.SolutionTypeID
                intUrgencyID = objCallDetails.UrgencyID
                intRiskID = objCallDetails.RiskID
                intProductTypeID = objCallDetails.ProductTypeID
                intProductID = objCallDetails.ProductID
                intImpactID = objCallDetails.ImpactID
                intServiceAreaID = objCallDetails.ServiceAreaID
                intSymptomCodeID = objCallDetails.SymptomCodeID
                intCauseCodeID = objCallDetails.CauseCodeID
                intRootCauseDeterminedByID = 0
                intRootCauseCodeID = 0
                intWorkaroundCreatedByID = 0
                intWorkaroundCategoryID = 0
                ' These dates are read from oProblemDetails1, not from the call. The due date is
                ' overwritten further down with a value calculated from the call.
                If oProblemDetails1.DueDate = #12:00:00 AM# Then
                    txtDueDate.Text = ""
                Else
                    txtDueDate.Text = oDateFormat.DisplayFormat(oProblemDetails1.DueDate, True)
                End If

                If oProblemDetails1.EstSolDate = #12:00:00 AM# Then
                    txtEstSolDate.Text = ""
                Else
                    txtEstSolDate.Text = oDateFormat.DisplayFormat(oProblemDetails1.EstSolDate, True)
                End If

                intQueueID = objCallDetails.QueueID
                intSkillGroupID = objCallDetails.SkillGroupID
                intUserID = objCallDetails.UserID
                intKey1 = objCallDetails.Key1
                intKey2 = objCallDetails.Key2
                intKey3 = objCallDetails.Key3

                txtCompanyID.Value = objCallDetails.CompanyID
                txtContactID.Value = objCallDetails.ContactID
                txtCompanyIDGUID.Value = objCallDetails.CompanyIDGUID
                txtContactIDGUID.Value = objCallDetails.ContactIDGUID

                txtCompanyName.Text = objCallDetails.CompanyName
                txtJobTitle.Text = objCallDetails.JobTitle
                txtFirstName.Text = objCallDetails.FirstName
                txtLastName.Text = objCallDetails.LastName
                txtEmail.Text = objCallDetails.Email
                txtUsername.Text = objCallDetails.Username
                txtPhone.Text = objCallDetails.Phone
                txtDivision.Text = objCallDetails.Division
                txtDepartment.Text = objCallDetails.Department
                txtLocation.Text = objCallDetails.Location
                txtComputer.Text = objCallDetails.Computer

                txtReqCompanyID.Value = objCallDetails.ReqCompanyID
                txtReqContactID.Value = objCallDetails.ReqContactID
                txtReqCompanyIDGUID.Value = objCallDetails.ReqCompanyIDGUID
                txtReqContactIDGUID.Value = objCallDetails.ReqContactIDGUID

                txtReqCompanyName.Text = objCallDetails.ReqCompanyName
                txtReqJobTitle.Text = objCallDetails.ReqJobTitle
                txtReqFirstName.Text = objCallDetails.ReqFirstName
                txtReqLastName.Text = objCallDetails.ReqLastName
                txtReqEmail.Text = objCallDetails.ReqEmail
                txtReqUsername.Text = objCallDetails.ReqUsername
                txtReqPhone.Text = objCallDetails.ReqPhone
                txtReqDivision.Text = objCallDetails.ReqDivision
                txtReqDepartment.Text = objCallDetails.ReqDepartment
                txtReqLocation.Text = objCallDetails.ReqLocation
                txtReqComputer.Text = objCallDetails.ReqComputer

                If txtEmail.Text = "" Or txtLastName.Text = "" Then
                    cboxOverride1.Checked = True
                Else
                    cboxOverride1.Checked = False
                End If

                ' Empty strings are pushed through the same conversion, so these controls end up
                ' empty in every branch.
                strProblemBusinessImpactAnalysis = ""
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(strProblemBusinessImpactAnalysis) Then
                        txtABusinessImpactAnalysis.Value = Replace(strProblemBusinessImpactAnalysis, vbCr, "<br>")

                    Else
                        txtABusinessImpactAnalysis.Value = strProblemBusinessImpactAnalysis

                    End If
                Else
                    txtABusinessImpactAnalysis.Value = strProblemBusinessImpactAnalysis

                End If

                strProblemTechnicalResources = ""
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(strProblemTechnicalResources) Then
                        txtATechnicalResources.Value = Replace(strProblemTechnicalResources, vbCr, "<br>")

                    Else
                        txtATechnicalResources.Value = strProblemTechnicalResources

                    End If
                Else
                    txtATechnicalResources.Value = strProblemTechnicalResources

                End If
                txtAProductivityLoss.Text = ""
                If oProblemDetails1.RootCauseDateDetermined = #12:00:00 AM# Then
                    txtRCDateDetermined.Text = ""
                Else
                    txtRCDateDetermined.Text = oDateFormat.DisplayFormat(oProblemDetails1.RootCauseDateDetermined, True)
                End If
                intRootCauseDeterminedByID = 0
                intRootCauseCodeID = 0
                ' A zero second count gives "0", "00" and "00" in the time boxes.
                Dim intTimespentRC As Integer = 0
                intTimeSpentHour = Math.Floor(intTimespentRC / 3600)
                intTimeSpentMin = Math.Floor((intTimespentRC - (intTimeSpentHour * 3600)) / 60)
                intTimeSpentSec = intTimespentRC - (intTimeSpentHour * 3600) - (intTimeSpentMin * 60)
                txtRCTimeSpentHour.Value = intTimeSpentHour.ToString()
                txtRCTimeSpentMin.Value = intTimeSpentMin.ToString("00")
                txtRCTimeSpentSec.Value = intTimeSpentSec.ToString("00")
                ' 0 converts to False, leaving the known-error box clear.
                cboxRCKnownError.Checked = 0
                strRootCauseDetails = ""
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(strRootCauseDetails) Then
                        txtRootCauseDetails.Value = Replace(strRootCauseDetails, vbCr, "<br>")

                    Else
                        txtRootCauseDetails.Value = strRootCauseDetails

                    End If
                Else
                    txtRootCauseDetails.Value = strRootCauseDetails

                End If

                If oProblemDetails1.WorkaroundDateCreated = #12:00:00 AM# Then
                    txtWorkAroundDate.Text = ""
                Else
                    txtWorkAroundDate.Text = oDateFormat.DisplayFormat(oProblemDetails1.WorkaroundDateCreated, True)
                End If
                intWorkaroundCreatedByID = 0
                intWorkaroundCategoryID = 0
                Dim intTimespentWA As Integer = 0
                intTimeSpentHour = Math.Floor(intTimespentWA / 3600)
                intTimeSpentMin = Math.Floor((intTimespentWA - (intTimeSpentHour * 3600)) / 60)
                intTimeSpentSec = intTimespentWA - (intTimeSpentHour * 3600) - (intTimeSpentMin * 60)
                txtWTimeSpentHour.Value = intTimeSpentHour.ToString()
                txtWTimeSpentMin.Value = intTimeSpentMin.ToString("00")
                txtWTimeSpentSec.Value = intTimeSpentSec.ToString("00")
                txtWTitle.Text = ""
                strWorkaroundDetails = ""
                If AppConfiguration.CheckBodyForHTML Then
                    If Not oUtils1.HTMLCheck(strWorkaroundDetails) Then
                        txtWorkaroundDetails.Value = Replace(strWorkaroundDetails, vbCr, "<br>")

                    Else
                        txtWorkaroundDetails.Value = strWorkaroundDetails

                    End If
                Else
                    txtWorkaroundDetails.Value = strWorkaroundDetails

                End If

                ' The shared queue object takes the call's queue.
                oQueueDetails1.QueueID = intQueueID

                ' Always True here because of the earlier assignment. This block loads the custom
                ' free text for intProblemID and locks that ID for the current user, with no
                ' read-only check as in mode 0.
                If blnGotDetails Then
                    ' Get the Custom Free Text Details
                    Get_CustomFreeTextDetails()
                    ' Lock the problem
                    Lock_Unlock_Problem(intProblemID, (CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails)).UserID)
                End If

                ' Get the Problem Assignment Information based on the Call details
                SetFormProblemAssignment(objCallDetails.QueueID, objCallDetails.SkillGroupID, objCallDetails.UserID)
                ' The key lists cascade from the call's keys in the same order as in mode 0.
                Set_KeyList(intQueueID, 1, 0, 0, intKey1)
                Set_KeyList(intQueueID, 2, intKey1, 0, intKey2)
                Set_KeyList(intQueueID, 3, intKey1, intKey2, intKey3)

                ' The due date is calculated from the call's queue and priority, counting from the
                ' current time, in the configured region. It replaces the value set earlier, and
                ' DataBind refreshes the box. A call-to-problem link is then created with record
                ' types 4 and 1, and the template ID is set to "-1" so the save does not also
                ' store a template.
                txtDueDate.Text = oSystemTools.CalcDueDate(objCallDetails.QueueID, objCallDetails.PriorityID, Now, oGlobalSettings.Region, 0)
                txtDueDate.DataBind()

                ' Create a link between the Problem and the Call
                CreateLink(intProblemID, 4, intRecordID, 1, intSiteID)

                ' Reset the Template so it will not save as Template
                ' This prevents creating duplicate problems and linking multiple calls to a single problem
                txtReqTemplateID.Value = "-1"

            End If

            ' Releases the reference to the call object only. The page fields it filled stay set.
            objCallDetails = Nothing

        End If

        ' The result is returned by assigning to the function name.
        Get_ProblemDetails = blnGotDetails

    End Function

    ''' <summary>
    ''' Fills text boxes txtCustomText501 to txtCustomText520 from the stored XML for record type 4,
    ''' using the page's intProblemID and intSiteID. A box whose element is missing, or a record
    ''' that fails to load or has no XML, keeps its current text.
    ''' </summary>
    Sub Get_CustomFreeTextDetails()

        Dim objCustomFreeTextDetails As New AlreRen.belroLor.Library.CustomFreeTextDetails

        objCustomFreeTextDetails.ConnectionString = strConnect

        objCustomFreeTextDetails.RecordTypeID = 4
        objCustomFreeTextDetails.RecordID = intProblemID
        objCustomFreeTextDetails.SiteID = intSiteID

        If objCustomFreeTextDetails.GetCustomFreeTextDetails Then
            If Not IsNothing(objCustomFreeTextDetails.CustomDataXml) Then
                Dim i As Integer
                Dim objTextBox As TextBox
                Dim objXmlDoc As New Xml.XmlDocument

                ' The XmlDocument created on the line above is replaced by the object's own
                ' document, so the library's instance is the one read.
                objXmlDoc = objCustomFreeTextDetails.CustomDataXml
                ' Index i pairs control 500+i with element Custom{i}. For example, i=3 reads the
                ' first <Custom3> element's InnerText into txtCustomText503. Only the first
                ' matching element is used.
                For i = 1 To 20
                    objTextBox = FindControl("txtCustomText" & (500 + i).ToString)
                    If objXmlDoc.GetElementsByTagName("Custom" & i.ToString).Count > 0 Then objTextBox.Text = objXmlDoc.GetElementsByTagName("Custom" & i.ToString).Item(0).InnerText
                Next
            End If
        End If

        objCustomFreeTextDetails = Nothing

    End Sub

    ''' <summary>
    ''' Saves the twenty custom boxes as one XML string and writes an audit entry that compares the
    ''' stored version before and after the save. It uses the same record type 4, intProblemID and
    ''' intSiteID as the loader.
    ''' </summary>
    Sub Set_CustomFreeTextDetails()

        Dim strCustomFreeTextDetails As String = String.Empty

        strCustomFreeTextDetails = "<CustomFreeText>"

        Dim i As Integer = 0
        For i = 1 To 20
            ' Each box's text is escaped with SecurityElement.Escape so markup characters cannot
            ' break the XML. For example, "a<b" in txtCustomText501 becomes
            ' <Custom1>a&lt;b</Custom1>. Each element is wrapped in CR/LF pairs.
            strCustomFreeTextDetails = strCustomFreeTextDetails & vbCrLf & "<Custom" & i.ToString & ">" & System.Security.SecurityElement.Escape(DirectCast(Page.FindControl("txtCustomText" & (500 + i).ToString), TextBox).Text) & "</Custom" & i.ToString & ">" & vbCrLf
        Next

        strCustomFreeTextDetails = strCustomFreeTextDetails & "</CustomFreeText>"

        ' The current stored XML is read into a separate object before the save. Doing it
        ' afterwards would hand the audit the new values as the "before" snapshot.
        Dim objTempCustomFreeTextDetails As New AlreRen.belroLor.Library.CustomFreeTextDetails
        objTempCustomFreeTextDetails.ConnectionString = strConnect
        objTempCustomFreeTextDetails.RecordTypeID = 4
        objTempCustomFreeTextDetails.RecordID = intProblemID
        objTempCustomFreeTextDetails.SiteID = intSiteID
        objTempCustomFreeTextDetails.GetCustomFreeTextDetails()

        Dim objCustomFreeTextDetails As New AlreRen.belroLor.Library.CustomFreeTextDetails

        objCustomFreeTextDetails.ConnectionString = strConnect

        objCustomFreeTextDetails.RecordTypeID = 4
        objCustomFreeTextDetails.RecordID = intProblemID
        objCustomFreeTextDetails.SiteID = intSiteID
        ' The whole string replaces the stored custom data. Any element not written here is not
        ' carried over from the earlier version.
        objCustomFreeTextDetails.CustomData = strCustomFreeTextDetails

        objCustomFreeTextDetails.SetCustomFreeTextDetails()

        ' The audit takes the current user, oProblemDetails2's Problem text, the earlier snapshot
        ' and the new XML, plus global settings and strGeoLocation. It must run after
        ' SetCustomFreeTextDetails so the saved data is the "after" side of the comparison.
        objCustomFreeTextDetails.GenerateAuditLogs(oSecurityCheck.UserID, oProblemDetails2.Problem, objTempCustomFreeTextDetails.CustomDataXml, objCustomFreeTextDetails.CustomDataXml, oGlobalSettings, strGeoLocation)

    End Sub

End Class
