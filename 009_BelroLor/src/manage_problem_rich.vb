Imports System.Net.Mail
Imports System.Web.HttpServerUtility
Imports AlreRen.MailBee
Imports AlreRen.MailBee.Exceptions
Imports AlreRen.MailBee.Security
Imports AlreRen.MailBee.Mime
Imports AlreRen.MailBee.TnefStuff
Imports AlreRen.MailBee.ImapMail
Imports AlreRen.MailBee.Utilities
Imports AlreRen.belroLor.Library
Imports System.Web.HttpResponse
Imports System.Web.HttpRequest
Imports System.Data.SqlClient
Imports AlreRen.ixvadorMenuDN4
Imports AlreRen.ixvadorControls
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Math

Partial Class manage_problem_rich
    Inherits System.Web.UI.Page
    Private datDateEntered As DateTime
    Public oDateFormat As DateFormatTools

    Protected WithEvents txtProblemPID As HtmlInputHidden
    Protected WithEvents hdnUpdate As HtmlInputHidden
    Protected WithEvents seccount As HtmlInputHidden
    Protected WithEvents txtRecordLogDate As HtmlInputHidden
    Protected WithEvents hdnOverrideLoggedDate As HtmlInputHidden
    Protected WithEvents divAttachmentSpacer As HtmlGenericControl
    Protected WithEvents divAttachment As HtmlGenericControl

    ''' <summary>
    ''' Adds an entry with value "0" to each key list. Set_ProblemDetails reads 0 as no key, so the
    ''' default entry and an absent selection are stored alike. Always returns True.
    ''' </summary>
    Public Function SetFormDefaultKeys(ByVal strDefaultKeyLabel As String) As Boolean
        lstKey1.Items.Add(New ListItem(strDefaultKeyLabel, "0"))
        lstKey2.Items.Add(New ListItem(strDefaultKeyLabel, "0"))
        lstKey3.Items.Add(New ListItem(strDefaultKeyLabel, "0"))
        Return True

    End Function

    ''' <summary>
    ''' The three lists are filled in order, and each later call is passed the IDs chosen at the
    ''' levels before it. The parameters hide the fields of the same name, so those fields are left
    ''' unchanged. Always returns True.
    ''' </summary>
    Public Function SetFormProblemAssignment(ByVal intQueueID As Integer, ByVal intSkillGroupID As Integer, ByVal intUserID As Integer) As Boolean
        Set_AssignmentList(1, 0, 0, intQueueID)
        Set_AssignmentList(2, intQueueID, 0, intSkillGroupID)
        Set_AssignmentList(3, intQueueID, intSkillGroupID, intUserID)
        Return True
    End Function

    ''' <summary>
    ''' datDateEntered must be set before this runs. It is written to txtRecordLogDate as yyyy-MM-dd
    ''' HH:mm:ss in 24-hour time. Always returns True.
    ''' </summary>
    Public Function SetFormToEditMode() As Boolean

        'Record the date entered for use later on
        txtRecordLogDate.Value = Format(datDateEntered, "yyyy-MM-dd HH:mm:ss")
        'Force the Basic Details tab to be loaded
        _strDefaultTab = "1"

        'Disable the solution type as this can't be changed
        lstSolutionType.Disabled = True

        'Hide the section that deals with contact loging and notifications
        pnlConf.Visible = False

        'Hide the attachment area
        divAttachment.Visible = False
        divAttachmentSpacer.Visible = False

        Return True
    End Function

    ''' <summary>
    ''' Builds oProblemDetails1 from the posted form and saves it. hdnProblemID and hdnUpdate must
    ''' post numbers, as they are converted without a check. hdnUpdate 0 means a new problem, and
    ''' any other value means an update. intSiteID, oDateFormat, oProblemDetails1 and, for updates,
    ''' oProblemDetails2 must be set first.
    ''' </summary>
    Public Function Set_ProblemDetails() As Boolean
        Dim strProblemStatus As String = String.Empty
        Dim strProblemHistoryType As String = String.Empty
        Dim strDetails As String = String.Empty
        Dim intElapsedTime As Integer = 0
        Dim intHDUserID As Integer
        Dim strDateClosed As String = String.Empty
        Dim strTemp As String = String.Empty
        Dim intProblemStatusID As Integer = 0
        Dim intQSiteReplicationParam As Integer = 0
        Dim intRCTimeSpent As Integer = 0
        Dim intWTimeSpent As Integer = 0

        'Record the problem ID
        intProblemID = hdnProblemID.Value

        'Record the Problem PID
        If IsNumeric(txtProblemPID.Value) Then
            intProblemPID = txtProblemPID.Value
        Else
            intProblemPID = 0
        End If

        'Record if this is an update or new problem
        intUpdate = hdnUpdate.Value

        'Record the Week Day Hours
        If IsNumeric(Request.form("lstKey1")) Then
            intKey1 = Request.form("lstKey1")
        Else
            ' 0 matches the value of the default entry added by SetFormDefaultKeys, so a missing,
            ' blank or default key all save as 0.
            intKey1 = 0
        End If

        'Record the Week Night Hours
        If IsNumeric(Request.form("lstKey2")) Then
            intKey2 = Request.form("lstKey2")
        Else
            intKey2 = 0
        End If

        'Record the Weekend Hours
        If IsNumeric(Request.form("lstKey3")) Then
            intKey3 = Request.form("lstKey3")
        Else
            intKey3 = 0
        End If

        'Make sure the site is set
        intQSiteReplicationParam = Pow(2, intSiteID)

        'Record the QueueID
        intQueueID = lstQueue.Value
        ' Queue 0 is replaced by 1, so a saved problem always has a queue. lstQueue must post a
        ' number, because its value is converted to Integer without a check.
        If intQueueID = 0 Then intQueueID = 1

        'Record the SkillGroupID
        If IsNumeric(Request.form("lstSkillGroup")) Then
            ' Skill group and user fall back to 0 when not posted as numbers, and unlike the
            ' queue, 0 is kept.
            intSkillGroupID = Request.form("lstSkillGroup")
        Else
            intSkillGroupID = 0
        End If

        'Record the UserID
        If IsNumeric(Request.form("lstUser")) Then
            intUserID = Request.form("lstUser")
        Else
            intUserID = 0
        End If

        'Record the Problem IDs
        oProblemDetails1.ProblemID = intProblemID
        oProblemDetails1.ProblemPID = intProblemPID
        oProblemDetails1.SiteID = intSiteID
        ' One bit per site: site 3 gives 8 and site 0 gives 1. Pow returns a Double, and a site of
        ' 31 or more does not fit the Integer, so the conversion throws.
        oProblemDetails1.SysReplication = intQSiteReplicationParam

        'Record the UserID of the current logged in user who is making the problem updates
        'This will be recorded in teh problem history for audit purposes
        intHDUserID = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID
        ' Session("HD_USER") must hold a UserDetails, because an expired or empty session makes
        ' the line above throw a NullReferenceException.
        oProblemDetails1.HDUserID = intHDUserID

        'Record the last updated time
        oProblemDetails1.LastUpdated = Now()

        'Record the Problem Class details
        oProblemDetails1.ElapsedTime = intElapsedTime
        ' Each of these ListBoxes must have a selected item. With none, selectedItem is Nothing
        ' and the read throws.
        oProblemDetails1.ProblemTypeID = lstProblemType.selectedItem.Value
        oProblemDetails1.ReceivedByID = lstReceivedBy.selectedItem.Value

        oProblemDetails1.UrgencyID = CType(lstUrgency.selectedItem.Value, Integer)
        oProblemDetails1.RiskID = CType(lstRisk.selectedItem.Value, Integer)

        oProblemDetails1.ProductTypeID = lstProductType.selectedItem.Value
        oProblemDetails1.ProductID = lstProduct.selectedItem.Value
        oProblemDetails1.ImpactID = CType(lstImpact.selectedItem.Value, Integer)
        oProblemDetails1.ServiceAreaID = CType(lstServiceArea.selectedItem.Value, Integer)
        oProblemDetails1.SymptomCodeID = CType(lstSymptomCode.selectedItem.Value, Integer)

        oProblemDetails1.CauseCodeID = CType(lstCauseCode.selectedItem.Value, Integer)
        oProblemDetails1.Problem = txtProblem.Text
        oProblemDetails1.Description = txtDetails.Value
        oProblemDetails1.SolutionTypeID = lstSolutionType.Value
        oProblemDetails1.Solution = txtSolution.Value
        oProblemDetails1.PriorityID = lstPriority.Value
        oProblemDetails1.Key1 = intKey1
        oProblemDetails1.Key2 = intKey2
        oProblemDetails1.Key3 = intKey3

        'Record the problem assignment
        oProblemDetails1.QueueID = intQueueID
        oProblemDetails1.SkillGroupID = intSkillGroupID
        oProblemDetails1.UserID = intUserID

        'Record if there is any problem notification
        'Record if the problem should be shown as opened on logging the problem
        'Record if the problem should be shown as closed on logging the problem
        'Record the available on site date of the problem if applicable
        If intUpdate = 0 Then
            ' Status and the notification flags are set only for a new problem, and an update
            ' keeps whatever oProblemDetails1 already holds. Solution type 3 gives status 3 and
            ' sets the closed-on-call fields further down.
            If oProblemDetails1.SolutionTypeID = 3 Then
                oProblemDetails1.ProblemStatusID = 3
            Else
                intProblemStatusID = 1

                'If no contact is logged then set problem status to Not Logged
                If IsNumeric(hdnOverrideLoggedDate.Value) Then
                    If CType(hdnOverrideLoggedDate.Value, Integer) = 1 Then
                        ' Status 8 applies only when the override flag is exactly 1. Any other
                        ' value, or a non-numeric one, leaves status 1.
                        intProblemStatusID = 8
                    End If
                End If

                oProblemDetails1.ProblemStatusID = intProblemStatusID
            End If

            'If the checkbox is checked the notificaiton on basic configuration should be ON
            If cboxNotify1.Checked = True Then
                oProblemDetails1.Notification = 1
            Else
                oProblemDetails1.Notification = 0
            End If

            'Always set email notification to false as we never want to email anything out on a new log
            oProblemDetails1.EmailNotification = False

            'Record if open notifications should be sent out either to the person logging or the ticket assigned
            If cboxNotify1.Checked = True Then
                oProblemDetails1.OpenNotificationOnLog = True
            Else
                oProblemDetails1.OpenNotificationOnLog = False
            End If


            'Record if close notifications should be sent out either to the person logging or the ticket assigned
            If cboxNotify2.Checked = True Then
                oProblemDetails1.CloseNotificationOnLog = True
            Else
                oProblemDetails1.CloseNotificationOnLog = False
            End If

            'If the solution type selected is a call closure on call, then set the following
            If oProblemDetails1.SolutionTypeID = 3 Then
                ' Closed and PerformedOn take separate Now() calls, so they can differ slightly.
                ' ResUserID needs the same session user as HDUserID.
                oProblemDetails1.ClosedOnCall = True
                oProblemDetails1.Closed = Now()
                oProblemDetails1.PerformedOn = Now()
                oProblemDetails1.ResUserID = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID
            Else
                oProblemDetails1.ClosedOnCall = False
            End If
        End If

        'Record contact details
        'Reset contact ID and GUID if any of the contact details has been changed and is not part of the original list of
        'contact details
        If txtFirstName.Text <> oProblemDetails1.FirstName Or txtLastName.Text <> oProblemDetails1.LastName Or txtEmail.Text <> oProblemDetails1.Email Then
            ' This block must run before the contact fields are copied in below, because it
            ' compares the form with the contact still held in oProblemDetails1. A change to first
            ' name, last name or email clears only the IDs and GUIDs that still equal the held
            ' ones. An ID for a different contact picked on the form is kept.
            If txtContactIDGUID.Value = oProblemDetails1.ContactIDGUID Then txtContactIDGUID.Value = ""
            If txtCompanyIDGUID.Value = oProblemDetails1.CompanyIDGUID Then txtCompanyIDGUID.Value = ""
            If txtContactID.Value = oProblemDetails1.ContactID Then txtContactID.Value = 0
            If txtCompanyID.Value = oProblemDetails1.CompanyID Then txtCompanyID.Value = 0
        End If
        ' The requester contact follows the same rule as the contact above.
        If txtReqFirstName.Text <> oProblemDetails1.ReqFirstName Or txtReqLastName.Text <> oProblemDetails1.ReqLastName Or txtReqEmail.Text <> oProblemDetails1.ReqEmail Then
            If txtReqContactIDGUID.Value = oProblemDetails1.ReqContactIDGUID Then txtReqContactIDGUID.Value = ""
            If txtReqCompanyIDGUID.Value = oProblemDetails1.ReqCompanyIDGUID Then txtReqCompanyIDGUID.Value = ""
            If txtReqContactID.Value = oProblemDetails1.ReqContactID Then txtReqContactID.Value = 0
            If txtReqCompanyID.Value = oProblemDetails1.ReqCompanyID Then txtReqCompanyID.Value = 0
        End If

        'Record contact ID
        oProblemDetails1.CompanyID = txtCompanyID.Value
        oProblemDetails1.ContactID = txtContactID.Value
        oProblemDetails1.CompanyIDGUID = txtCompanyIDGUID.Value
        oProblemDetails1.ContactIDGUID = txtContactIDGUID.Value
        oProblemDetails1.CompanyName = txtCompanyName.Text
        oProblemDetails1.JobTitle = txtJobTitle.Text
        oProblemDetails1.FirstName = txtFirstName.Text
        oProblemDetails1.LastName = txtLastName.Text
        oProblemDetails1.Email = txtEmail.Text
        oProblemDetails1.Username = txtUsername.Text
        oProblemDetails1.Phone = txtPhone.Text
        oProblemDetails1.Division = txtDivision.Text
        oProblemDetails1.Department = txtDepartment.Text
        oProblemDetails1.Location = txtLocation.Text
        oProblemDetails1.Computer = txtComputer.Text

        'Record required contact ID
        oProblemDetails1.ReqCompanyID = txtReqCompanyID.Value
        oProblemDetails1.ReqContactID = txtReqContactID.Value
        oProblemDetails1.ReqCompanyIDGUID = txtReqCompanyIDGUID.Value
        oProblemDetails1.ReqContactIDGUID = txtReqContactIDGUID.Value
        oProblemDetails1.ReqCompanyName = txtReqCompanyName.Text
        oProblemDetails1.ReqJobTitle = txtReqJobTitle.Text
        oProblemDetails1.ReqFirstName = txtReqFirstName.Text
        oProblemDetails1.ReqLastName = txtReqLastName.Text
        oProblemDetails1.ReqEmail = txtReqEmail.Text
        oProblemDetails1.ReqUsername = txtReqUsername.Text
        oProblemDetails1.ReqPhone = txtReqPhone.Text
        oProblemDetails1.ReqDivision = txtReqDivision.Text
        oProblemDetails1.ReqDepartment = txtReqDepartment.Text
        oProblemDetails1.ReqLocation = txtReqLocation.Text
        oProblemDetails1.ReqComputer = txtReqComputer.Text

        'Record the due date
        strTemp = oDateFormat.CorrectFormat(Trim(txtDueDate.Text), True)
        ' A blank or unparseable due date leaves the DueDate already on oProblemDetails1 in place.
        ' The root cause and workaround dates below are set to Nothing instead.
        If IsDate(strTemp) Then
            oProblemDetails1.DueDate = CDate(strTemp)
        End If

        'Record estimated solution date
        strTemp = oDateFormat.CorrectFormat(Trim(txtEstSolDate.Text), True)
        ' Same rule as the due date: with no valid date, the held value is kept.
        If IsDate(strTemp) Then
            oProblemDetails1.EstSolDate = CDate(strTemp)
        End If

        'Record the Analysis details
        oProblemDetails1.BusinessImpactAnalysis = txtABusinessImpactAnalysis.Value
        oProblemDetails1.BusinessProductivityLoss = txtAProductivityLoss.Text
        oProblemDetails1.TechnicalResources = txtATechnicalResources.Value

        'Record the root cause details
        strTemp = oDateFormat.CorrectFormat(Trim(txtRCDateDetermined.Text), True)
        If IsDate(strTemp) Then
            oProblemDetails1.RootCauseDateDetermined = CDate(strTemp)
        Else
            oProblemDetails1.RootCauseDateDetermined = Nothing
        End If
        oProblemDetails1.RootCauseDeterminedByID = lstRCDeterminedBy.Value
        oProblemDetails1.RootCauseCodeID = lstRCCode.Value
        intRCTimeSpent = 0
        ' Time spent is stored in seconds. For example, 1 h, 30 min and 15 s gives 3600 + 1800 +
        ' 15 = 5415. A blank or non-numeric part adds nothing, and CInt rounds a fractional entry.
        If IsNumeric(txtRCTimeSpentHour.Value) Then intRCTimeSpent += (CInt(txtRCTimeSpentHour.Value) * 3600)
        If IsNumeric(txtRCTimeSpentMin.Value) Then intRCTimeSpent += (CInt(txtRCTimeSpentMin.Value) * 60)
        If IsNumeric(txtRCTimeSpentSec.Value) Then intRCTimeSpent += CInt(txtRCTimeSpentSec.Value)
        oProblemDetails1.RootCauseTimeSpent = intRCTimeSpent
        oProblemDetails1.RootCauseKnownError = cboxRCKnownError.Checked
        oProblemDetails1.RootCauseDetails = txtRootCauseDetails.Value

        'Record the workaround details
        strTemp = oDateFormat.CorrectFormat(Trim(txtWorkAroundDate.Text), True)
        If IsDate(strTemp) Then
            oProblemDetails1.WorkaroundDateCreated = CDate(strTemp)
        Else
            oProblemDetails1.WorkaroundDateCreated = Nothing
        End If
        oProblemDetails1.WorkaroundCreatedByID = lstWCreatedBy.Value
        oProblemDetails1.WorkaroundCategoryID = lstWCategory.Value
        intWTimeSpent = 0
        ' This is the same seconds sum as the root cause time. For example, 0 h, 45 min and 0 s
        ' gives 2700.
        If IsNumeric(txtWTimeSpentHour.Value) Then intWTimeSpent += (CInt(txtWTimeSpentHour.Value) * 3600)
        If IsNumeric(txtWTimeSpentMin.Value) Then intWTimeSpent += (CInt(txtWTimeSpentMin.Value) * 60)
        If IsNumeric(txtWTimeSpentSec.Value) Then intWTimeSpent += CInt(txtWTimeSpentSec.Value)
        oProblemDetails1.WorkaroundTimeSpent = intWTimeSpent
        oProblemDetails1.WorkaroundTitle = txtWTitle.Text
        oProblemDetails1.WorkaroundDetails = txtWorkaroundDetails.Value


        'How ever we need to record the date entered if it is a new problem
        If intUpdate = 0 Then
            oProblemDetails1.DateEntered = Now()
            If IsNumeric(seccount.Value) Then
                intElapsedTime = seccount.Value
            Else
                intElapsedTime = 0
            End If
            ' This replaces the 0 set with the class details above, and a blank or non-numeric
            ' seccount leaves 0.
            oProblemDetails1.ElapsedTime = intElapsedTime
            'Set the problem details in the DB
            oProblemDetails1.SetProblemDetails()
        Else
            'Retrieve the date entered of the problem for use later on
            oProblemDetails1.DateEntered = oProblemDetails2.DateEntered
            ' An update keeps the stored DateEntered and elapsed time from oProblemDetails2, so
            ' seccount is read only for new problems. oProblemDetails2 must be loaded before an
            ' update is saved.
            oProblemDetails1.ElapsedTime = oProblemDetails2.ElapsedTime

            'Set a flag to record if the due date has changed
            If blnDueDateChange Then
                ' When blnDueDateChange is set, DueDateNotification is cleared. Otherwise the
                ' stored flag is carried over, and the estimated solution date below works the
                ' same way.
                oProblemDetails1.DueDateNotification = False
            Else
                oProblemDetails1.DueDateNotification = oProblemDetails2.DueDateNotification
            End If
            If blnEstSolDateChange Then
                oProblemDetails1.EstSolDateNotification = False
            Else
                oProblemDetails1.EstSolDateNotification = oProblemDetails2.EstSolDateNotification
            End If

            'Set the problem details in the DB
            oProblemDetails1.SetProblemDetails()
            ' The escalation trigger reset runs only after the save, and only for an update whose
            ' due date changed. New problems never reach it.
            If blnDueDateChange Then
                oProblemDetails1.ResetProblemEscalationTriggerStatus()
            End If
        End If

        'Set custom free text details
        Set_CustomFreeTextDetails()

        ' Set_CustomFreeTextDetails above runs for both new and updated problems, after the main
        ' record is saved. Always returns True, so failures show only as exceptions.
        Return True
    End Function
End Class
