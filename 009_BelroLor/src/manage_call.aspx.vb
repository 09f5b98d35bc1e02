' Saves a support call's form data, either as a new call or as an update to an existing one.
' Set_CallDetails first reads hidden fields, list selections and raw posted form values into
' fields shared with the rest of the page, then branches on hdnUpdate. For a new call it copies
' every value onto oCallDetails1 and calls its SetCallDetails method. For an update it writes
' tbl_Calls directly through an Enterprise Library SqlDatabase built from strConnect, relying on
' oCallDetails1 already holding the stored contact values and oCallDetails2 holding the
' classification IDs. Both paths end with Set_CustomFreeTextDetails, so that step always runs
' after the main call data is written.
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Net.Mail
Imports System.Management
Imports System.Security.Principal
Imports System.Security.Permissions
Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Web.UI.HtmlControls
Imports System.Security.Cryptography
Imports ionic.zip
Imports AlreRen.belroLor.Library.Constants
Imports AlreRen.belroLor.Library
Imports System.Net.Mime.MediaTypeNames

Partial Public Class manage_call_rich
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Date helper whose CorrectFormat is applied to the trimmed due date and estimated solution
    ''' date text before each IsDate check; both branches call it, so it must be assigned before
    ''' Set_CallDetails runs or a NullReferenceException follows.
    ''' </summary>
    Public oDateFormat As DateFormatTools

    ''' <summary>
    ''' Call identifier that Set_CallDetails converts with CInt, which raises an exception on blank
    ''' or non-numeric text; the update branch places it in the WHERE clause of both statements.
    ''' </summary>
    Protected WithEvents hdnCallID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Optional parent call identifier; any non-numeric value is stored as 0.
    ''' </summary>
    Protected WithEvents txtCallPID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Mode switch: 0 creates a new call, and any other integer updates the call named by
    ''' hdnCallID.
    ''' </summary>
    Protected WithEvents hdnUpdate As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Elapsed-time value; the posted field of the same name is read first, and for a new call this
    ''' control's value then replaces it.
    ''' </summary>
    Protected WithEvents seccount As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' When it holds exactly 1, a new call that is not closed on the call gets status 8 instead of
    ''' 1.
    ''' </summary>
    Protected WithEvents hdnOverrideLoggedDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Carries the call description, saved as Description on both paths.
    ''' </summary>
    Protected WithEvents txtDetails As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtProblem As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPhone As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDivision As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDepartment As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLocation As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtComputer As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtUsername As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReqCompanyName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReqJobTitle As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReqFirstName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReqLastName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReqEmail As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReqPhone As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReqDivision As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReqDepartment As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReqLocation As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReqComputer As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReqUsername As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Carries the solution text, saved together with lstSolutionType on both paths.
    ''' </summary>
    Protected WithEvents txtSolution As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Solution type 3 marks a new call as closed on the call, which sets status 3 and the closing
    ''' fields.
    ''' </summary>
    Protected WithEvents lstSolutionType As Global.System.Web.UI.HtmlControls.HtmlSelect
    ''' <summary>
    ''' Controls both Notification (1 or 0) and OpenNotificationOnLog for new calls; the update
    ''' branch reads neither checkbox.
    ''' </summary>
    Protected WithEvents cboxNotify1 As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    ''' <summary>
    ''' Controls CloseNotificationOnLog for new calls only.
    ''' </summary>
    Protected WithEvents cboxNotify2 As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    ''' <summary>
    ''' Collects the posted call form, then either creates the call through oCallDetails1 or updates
    ''' tbl_Calls, and finally saves custom free-text details; it returns True whenever it reaches
    ''' the end, while conversion and database errors propagate as exceptions instead of producing
    ''' False.
    ''' </summary>
    Public Function Set_CallDetails() As Boolean
        '--------------------------------------------------------------------------------------------
        ' Initialise variables
        '--------------------------------------------------------------------------------------------
        Dim strSQL As String = String.Empty
        Dim strCallDescription As String = String.Empty
        Dim strSolutionDetails As String = String.Empty
        Dim intElapsedTime As Integer = 0
        Dim strNewDate As String = String.Empty
        Dim strLoggedDateNotify As String = String.Empty
        ' Status for a new call not closed on the call: starts at 1 and becomes 8 when
        ' hdnOverrideLoggedDate is 1.
        Dim intCallStatus As Integer = 0		        'New Call status
        ' Set below to 2 raised to intSiteID, so site 3 gives 8 and each site maps to its own bit;
        ' a site ID of 31 or more overflows the CInt conversion and raises an exception.
        Dim lngSysReplication As Integer = 0

        '--------------------------------------------------------------------------------------------
        ' Get details from form
        '--------------------------------------------------------------------------------------------
        intCallID = CInt(hdnCallID.Value)
        ' Blank or non-numeric input becomes 0 here instead of raising an error.
        If IsNumeric(txtCallPID.Value) Then
            intCallPID = CInt(txtCallPID.Value)
        Else
            intCallPID = 0
        End If

        ' Converted with no IsNumeric guard, so a blank or non-numeric value raises an exception
        ' before anything is written.
        intUpdate = CInt(hdnUpdate.Value)

        ' The three keys come from raw posted fields rather than server controls; each defaults to
        ' 0 when missing or non-numeric, and the update branch writes them into the SQL as integer
        ' text.
        If IsNumeric(Request.Form("lstKey1")) Then
            intKey1 = CInt(Request.Form("lstKey1"))
        Else
            intKey1 = 0
        End If

        If IsNumeric(Request.Form("lstKey2")) Then
            intKey2 = CInt(Request.Form("lstKey2"))
        Else
            intKey2 = 0
        End If

        If IsNumeric(Request.Form("lstKey3")) Then
            intKey3 = CInt(Request.Form("lstKey3"))
        Else
            intKey3 = 0
        End If

        '--------------------------------------------------------------------------------------------
        ' Calculate system replication
        '--------------------------------------------------------------------------------------------


        lngSysReplication = CInt(2 ^ intSiteID)

        ' A queue of 0 is replaced by 1, so neither path saves queue 0; CInt raises an exception
        ' on non-numeric text.
        intQueueID = CInt(lstQueue.Value)
        If intQueueID = 0 Then
            intQueueID = 1
        End If

        ' Skill group and assigned user default to 0 when the posted value is missing or
        ' non-numeric.
        If IsNumeric(Request.Form("lstSkillGroup")) Then
            intSkillGroupID = CInt(Request.Form("lstSkillGroup"))
        Else
            intSkillGroupID = 0
        End If

        If IsNumeric(Request.Form("lstUser")) Then
            intUserID = CInt(Request.Form("lstUser"))
        Else
            intUserID = 0
        End If

        ' For a new call this value is overwritten below with the seccount control's value, so
        ' only the update path keeps the posted one on oCallDetails1.
        If IsNumeric(Request.Form("seccount")) Then
            oCallDetails1.ElapsedTime = CInt(Request.Form("seccount"))
        Else
            oCallDetails1.ElapsedTime = 0
        End If

        If intUpdate = 0 Then
            ' New Call
            If IsNumeric(seccount.Value) Then
                intElapsedTime = CInt(seccount.Value)
            Else
                intElapsedTime = 0
            End If

            '--------------------------------------------------------------------------------------------
            ' Assign new call details
            '--------------------------------------------------------------------------------------------
            oCallDetails1.CallID = intCallID
            ' Every property is copied onto oCallDetails1 before SetCallDetails runs at the end of
            ' this branch; list values pass through CInt, so an empty or non-numeric selection
            ' raises an exception.
            oCallDetails1.CallPID = intCallPID
            oCallDetails1.SiteID = intSiteID
            oCallDetails1.SysReplication = lngSysReplication
            ' Session("HD_USER") must hold a UserDetails object; if it is missing, the cast yields
            ' Nothing and reading UserID throws.
            oCallDetails1.HDUserID = CType(Session("HD_USER"), UserDetails).UserID
            oCallDetails1.DateEntered = Now()
            oCallDetails1.LastUpdated = Now()
            oCallDetails1.ElapsedTime = intElapsedTime
            oCallDetails1.CallTypeID = CInt(lstCallType.SelectedItem.Value)
            oCallDetails1.ReceivedByID = CInt(lstReceivedBy.SelectedItem.Value)
            oCallDetails1.UrgencyID = CInt(lstUrgency.SelectedItem.Value)
            oCallDetails1.RiskID = CInt(lstRisk.SelectedItem.Value)
            oCallDetails1.ProductTypeID = CInt(lstProductType.SelectedItem.Value)
            oCallDetails1.ProductID = CInt(lstProduct.SelectedItem.Value)
            oCallDetails1.ImpactID = CInt(lstImpact.SelectedItem.Value)
            oCallDetails1.ServiceAreaID = CInt(lstServiceArea.SelectedItem.Value)
            oCallDetails1.SymptomCodeID = CInt(lstSymptomCode.SelectedItem.Value)
            oCallDetails1.CauseCodeID = CInt(lstCauseCode.SelectedItem.Value)
            oCallDetails1.Problem = txtProblem.Text
            oCallDetails1.Description = txtDetails.Value
            oCallDetails1.SolutionTypeID = CInt(lstSolutionType.Value)
            oCallDetails1.Solution = txtSolution.Value
            oCallDetails1.PriorityID = CInt(lstPriority.Value)
            oCallDetails1.Key1 = intKey1
            oCallDetails1.Key2 = intKey2
            oCallDetails1.Key3 = intKey3
            oCallDetails1.QueueID = intQueueID
            oCallDetails1.SkillGroupID = intSkillGroupID
            oCallDetails1.UserID = intUserID
            ' Solution type 3 forces status 3; otherwise the status is 1, or 8 when
            ' hdnOverrideLoggedDate is numeric and equals 1. For example, type 2 with override "1"
            ' gives 8, and with "0" or blank it gives 1.
            If oCallDetails1.SolutionTypeID = 3 Then
                oCallDetails1.CallStatusID = 3
            Else
                intCallStatus = 1       'This is for New Calls
                If IsNumeric(hdnOverrideLoggedDate.Value) Then
                    If CInt(hdnOverrideLoggedDate.Value) = 1 Then
                        intCallStatus = 8
                    End If
                End If
                oCallDetails1.CallStatusID = intCallStatus
            End If
            ' ID fields must hold numeric text ("0" when there is no linked record), while the
            ' GUID fields pass through as strings.
            oCallDetails1.CompanyID = CInt(txtCompanyID.Value)
            oCallDetails1.ContactID = CInt(txtContactID.Value)
            oCallDetails1.CompanyIDGUID = txtCompanyIDGUID.Value
            oCallDetails1.ContactIDGUID = txtContactIDGUID.Value
            oCallDetails1.CompanyName = txtCompanyName.Text
            oCallDetails1.JobTitle = txtJobTitle.Text
            oCallDetails1.FirstName = txtFirstName.Text
            oCallDetails1.LastName = txtLastName.Text
            oCallDetails1.Email = txtEmail.Text
            oCallDetails1.Username = txtUsername.Text
            oCallDetails1.Phone = txtPhone.Text
            oCallDetails1.Division = txtDivision.Text
            oCallDetails1.Department = txtDepartment.Text
            oCallDetails1.Location = txtLocation.Text
            oCallDetails1.Computer = txtComputer.Text
            ' Requester fields repeat the contact block above using the Req-prefixed controls and
            ' properties.
            oCallDetails1.ReqCompanyID = CInt(txtReqCompanyID.Value)
            oCallDetails1.ReqContactID = CInt(txtReqContactID.Value)
            oCallDetails1.ReqCompanyIDGUID = txtReqCompanyIDGUID.Value
            oCallDetails1.ReqContactIDGUID = txtReqContactIDGUID.Value
            oCallDetails1.ReqCompanyName = txtReqCompanyName.Text
            oCallDetails1.ReqJobTitle = txtReqJobTitle.Text
            oCallDetails1.ReqFirstName = txtReqFirstName.Text
            oCallDetails1.ReqLastName = txtReqLastName.Text
            oCallDetails1.ReqEmail = txtReqEmail.Text
            oCallDetails1.ReqUsername = txtReqUsername.Text
            oCallDetails1.ReqPhone = txtReqPhone.Text
            oCallDetails1.ReqDivision = txtReqDivision.Text
            oCallDetails1.ReqDepartment = txtReqDepartment.Text
            oCallDetails1.ReqLocation = txtReqLocation.Text
            oCallDetails1.ReqComputer = txtReqComputer.Text

            ' Notification and OpenNotificationOnLog both follow cboxNotify1, while
            ' EmailNotification is always False for a new call.
            If cboxNotify1.Checked Then
                oCallDetails1.Notification = 1
            Else
                oCallDetails1.Notification = 0
            End If

            oCallDetails1.EmailNotification = False

            If cboxNotify1.Checked Then
                oCallDetails1.OpenNotificationOnLog = True
            Else
                oCallDetails1.OpenNotificationOnLog = False
            End If

            If cboxNotify2.Checked Then
                oCallDetails1.CloseNotificationOnLog = True
            Else
                oCallDetails1.CloseNotificationOnLog = False
            End If

            ' Closed on the call: the closing and performed times become now and the resolving
            ' user is the session user; otherwise those properties are left as they are.
            If oCallDetails1.SolutionTypeID = 3 Then	'Closed on call
                oCallDetails1.ClosedOnCall = True
                oCallDetails1.Closed = Now()
                oCallDetails1.PerformedOn = Now()
                oCallDetails1.ResUserID = CType(Session("HD_USER"), UserDetails).UserID
            Else
                oCallDetails1.ClosedOnCall = False
            End If

            'Assign dates
            strNewDate = oDateFormat.CorrectFormat(Trim(txtDueDate.Text), True)
            ' When the corrected text is not a valid date, DueDate is not assigned and keeps
            ' whatever oCallDetails1 already holds; the estimated solution date below follows the
            ' same rule.
            If IsDate(strNewDate) Then
                oCallDetails1.DueDate = CDate(strNewDate)
            End If

            strNewDate = oDateFormat.CorrectFormat(Trim(txtEstSolDate.Text), True)
            If IsDate(strNewDate) Then
                oCallDetails1.EstSolDate = CDate(strNewDate)
            End If
            ' Persists the assembled details, so all assignments above must be finished before
            ' this call.
            oCallDetails1.SetCallDetails()
        Else
            'Update
            'Firstly check contact details have not completely been changed - if so reset ContactID to 0 and GUID to null also Company details (All fields should be complete)
            If txtFirstName.Text <> oCallDetails1.FirstName Or txtLastName.Text <> oCallDetails1.LastName Or txtEmail.Text <> oCallDetails1.Email Then
                ' If the first name, last name or email changed, the contact counts as replaced:
                ' IDs and GUIDs still equal to the stored ones are cleared to 0 and "", while
                ' values the client already changed are kept. For example, stored ContactID 42
                ' with the form still at 42 and a new email becomes 0.
                If txtContactIDGUID.Value = oCallDetails1.ContactIDGUID Then txtContactIDGUID.Value = ""
                If txtCompanyIDGUID.Value = oCallDetails1.CompanyIDGUID Then txtCompanyIDGUID.Value = ""
                ' CDbl compares numerically, so "42" matches 42; non-numeric text raises an
                ' exception.
                If CDbl(txtContactID.Value) = oCallDetails1.ContactID Then txtContactID.Value = 0
                If CDbl(txtCompanyID.Value) = oCallDetails1.CompanyID Then txtCompanyID.Value = 0
            End If

            ' Same reset for the requester, triggered by a change to the requester's first name,
            ' last name or email.
            If txtReqFirstName.Text <> oCallDetails1.ReqFirstName Or txtReqLastName.Text <> oCallDetails1.ReqLastName Or txtReqEmail.Text <> oCallDetails1.ReqEmail Then
                If txtReqContactIDGUID.Value = oCallDetails1.ReqContactIDGUID Then txtReqContactIDGUID.Value = ""
                If txtReqCompanyIDGUID.Value = oCallDetails1.ReqCompanyIDGUID Then txtReqCompanyIDGUID.Value = ""
                If CDbl(txtReqContactID.Value) = oCallDetails1.ReqContactID Then txtReqContactID.Value = 0
                If CDbl(txtReqCompanyID.Value) = oCallDetails1.ReqCompanyID Then txtReqCompanyID.Value = 0
            End If

            ' The statement is built in pieces: every fragment ends with ", " except the final
            ' ReqComputer assignment before WHERE, so the optional date fragments can be inserted
            ' or skipped without breaking the syntax. Free text goes through parameters, integer
            ' IDs and LastUpdated are concatenated, and the classification IDs come from
            ' oCallDetails2 rather than the form lists.
            strSQL = "UPDATE tbl_Calls " &
                    "Set SysReplication = " & lngSysReplication.ToString & ", " &
                    "LastUpdated = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', " &
                    "Subject = @Subject, " &
                    "Description = @Description, " &
                    "CallType = @CallType, " &
                    "ReceivedBy = @ReceivedBy, " &
                    "PriorityID = @PriorityID, " &
                    "Key1 = " & intKey1.ToString & ", " &
                    "Key2 = " & intKey2.ToString & ", " &
                    "Key3 = " & intKey3.ToString & ", " &
                    "RiskID = " & oCallDetails2.RiskID.ToString & ", " &
                    "ProductTypeID = " & oCallDetails2.ProductTypeID.ToString & ", " &
                    "ProductID = " & oCallDetails2.ProductID.ToString & ", " &
                    "ImpactID = " & oCallDetails2.ImpactID.ToString & ", " &
                    "UrgencyID = " & oCallDetails2.UrgencyID.ToString & ", " &
                    "ServiceAreaID = " & oCallDetails2.ServiceAreaID.ToString & ", " &
                    "SymptomCodeID = " & oCallDetails2.SymptomCodeID.ToString & ", " &
                    "CauseCodeID = " & oCallDetails2.CauseCodeID.ToString & ", "

            'Save dates
            strNewDate = oDateFormat.CorrectFormat(Trim(txtDueDate.Text), True)
            ' DueDate is written as yyyy/MM/dd HH:mm:ss only when the corrected text parses;
            ' otherwise the column is left out of the SET list and keeps its stored value.
            If IsDate(strNewDate) Then
                strSQL = strSQL & "DueDate = '" & Format(CDate(strNewDate), "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            ' Whenever blnDueDateChange is set, DueDateNotification is cleared, even if the new
            ' date text did not parse.
            If blnDueDateChange Then strSQL = strSQL & "DueDateNotification = 0, "

            strNewDate = oDateFormat.CorrectFormat(Trim(txtEstSolDate.Text), True)
            If IsDate(strNewDate) Then
                strSQL = strSQL & "EstSolDate = '" & Format(CDate(strNewDate), "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            ' Same pattern for the estimated solution date and its notification flag.
            If blnEstSolDateChange Then strSQL = strSQL & "EstSolDateNotification = 0, "

            ' Closing fragment; its parameter placeholders must match the AddInParameter names
            ' below exactly, or execution fails.
            strSQL = strSQL & "QueueID = " & intQueueID.ToString & ", " &
                            "GroupID = " & intSkillGroupID.ToString & ", " &
                            "UserID = " & intUserID.ToString & ", " &
                            "SolutionTypeID = @SolutionTypeID, " &
                            "Solution = @Solution, " &
                            "CompanyID = @CompanyID, " &
                            "ContactID = @ContactID, " &
                            "CompanyIDGUID = @CompanyIDGUID, " &
                            "ContactIDGUID = @ContactIDGUID, " &
                            "CompanyName = @CompanyName, " &
                            "JobTitle = @JobTitle, " &
                            "FirstName = @FirstName, " &
                            "LastName = @LastName, " &
                            "Email = @Email, " &
                            "Username = @Username, " &
                            "Phone = @Phone, " &
                            "Division = @Division, " &
                            "Department = @Department, " &
                            "Location = @Location, " &
                            "Computer = @Computer, " &
                            "ReqCompanyID = @ReqCompanyID, " &
                            "ReqContactID = @ReqContactID, " &
                            "ReqCompanyIDGUID = @ReqCompanyIDGUID, " &
                            "ReqContactIDGUID = @ReqContactIDGUID, " &
                            "ReqCompanyName = @ReqCompanyName, " &
                            "ReqJobTitle = @ReqJobTitle, " &
                            "ReqFirstName = @ReqFirstName, " &
                            "ReqLastName = @ReqLastName, " &
                            "ReqEmail = @ReqEmail, " &
                            "ReqUsername = @ReqUsername, " &
                            "ReqPhone = @ReqPhone, " &
                            "ReqDivision = @ReqDivision, " &
                            "ReqDepartment = @ReqDepartment, " &
                            "ReqLocation = @ReqLocation, " &
                            "ReqComputer = @ReqComputer " &
                            "WHERE CallID = " & intCallID.ToString

            ' The same db object is reused for the escalation reset below.
            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            Dim cmdUpdate As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmdUpdate, "@Subject", DbType.String, txtProblem.Text)
            db.AddInParameter(cmdUpdate, "@Description", DbType.String, txtDetails.Value)
            db.AddInParameter(cmdUpdate, "@CallType", DbType.Int32, CInt(lstCallType.SelectedItem.Value))
            db.AddInParameter(cmdUpdate, "@ReceivedBy", DbType.Int32, CInt(lstReceivedBy.SelectedItem.Value))
            db.AddInParameter(cmdUpdate, "@PriorityID", DbType.Int32, CInt(lstPriority.Value))
            db.AddInParameter(cmdUpdate, "@SolutionTypeID", DbType.Int32, CInt(lstSolutionType.Value))
            db.AddInParameter(cmdUpdate, "@Solution", DbType.String, txtSolution.Value)
            ' Read after the contact reset above, so an ID cleared there is saved as 0.
            db.AddInParameter(cmdUpdate, "@CompanyID", DbType.Int32, CInt(txtCompanyID.Value))
            db.AddInParameter(cmdUpdate, "@ContactID", DbType.Int32, CInt(txtContactID.Value))
            db.AddInParameter(cmdUpdate, "@CompanyIDGUID", DbType.String, txtCompanyIDGUID.Value)
            db.AddInParameter(cmdUpdate, "@ContactIDGUID", DbType.String, txtContactIDGUID.Value)
            db.AddInParameter(cmdUpdate, "@CompanyName", DbType.String, txtCompanyName.Text)
            db.AddInParameter(cmdUpdate, "@JobTitle", DbType.String, txtJobTitle.Text)
            db.AddInParameter(cmdUpdate, "@FirstName", DbType.String, txtFirstName.Text)
            db.AddInParameter(cmdUpdate, "@LastName", DbType.String, txtLastName.Text)
            db.AddInParameter(cmdUpdate, "@Email", DbType.String, txtEmail.Text)
            db.AddInParameter(cmdUpdate, "@Username", DbType.String, txtUsername.Text)
            db.AddInParameter(cmdUpdate, "@Phone", DbType.String, txtPhone.Text)
            db.AddInParameter(cmdUpdate, "@Division", DbType.String, txtDivision.Text)
            db.AddInParameter(cmdUpdate, "@Department", DbType.String, txtDepartment.Text)
            db.AddInParameter(cmdUpdate, "@Location", DbType.String, txtLocation.Text)
            db.AddInParameter(cmdUpdate, "@Computer", DbType.String, txtComputer.Text)
            ' Requester IDs are likewise read after their reset, and CInt raises an exception on
            ' non-numeric text.
            db.AddInParameter(cmdUpdate, "@ReqCompanyID", DbType.Int32, CInt(txtReqCompanyID.Value))
            db.AddInParameter(cmdUpdate, "@ReqContactID", DbType.Int32, CInt(txtReqContactID.Value))
            db.AddInParameter(cmdUpdate, "@ReqCompanyIDGUID", DbType.String, txtReqCompanyIDGUID.Value)
            db.AddInParameter(cmdUpdate, "@ReqContactIDGUID", DbType.String, txtReqContactIDGUID.Value)
            db.AddInParameter(cmdUpdate, "@ReqCompanyName", DbType.String, txtReqCompanyName.Text)
            db.AddInParameter(cmdUpdate, "@ReqJobTitle", DbType.String, txtReqJobTitle.Text)
            db.AddInParameter(cmdUpdate, "@ReqFirstName", DbType.String, txtReqFirstName.Text)
            db.AddInParameter(cmdUpdate, "@ReqLastName", DbType.String, txtReqLastName.Text)
            db.AddInParameter(cmdUpdate, "@ReqEmail", DbType.String, txtReqEmail.Text)
            db.AddInParameter(cmdUpdate, "@ReqUsername", DbType.String, txtReqUsername.Text)
            db.AddInParameter(cmdUpdate, "@ReqPhone", DbType.String, txtReqPhone.Text)
            db.AddInParameter(cmdUpdate, "@ReqDivision", DbType.String, txtReqDivision.Text)
            db.AddInParameter(cmdUpdate, "@ReqDepartment", DbType.String, txtReqDepartment.Text)
            db.AddInParameter(cmdUpdate, "@ReqLocation", DbType.String, txtReqLocation.Text)
            db.AddInParameter(cmdUpdate, "@ReqComputer", DbType.String, txtReqComputer.Text)
            ' Executes the update for the row matching intCallID; an exception here stops the
            ' method before the escalation reset and the free-text save.
            db.ExecuteNonQuery(cmdUpdate)

            'Reset if user has changed date
            If blnDueDateChange Then
                ' When the due date changed, all ten escalation triggers for the call are set back
                ' to 0 and SysReplication is stamped with the same site bit.
                strSQL = "UPDATE tbl_CallEscalations " &
                    "Set Trigger1 = 0, " &
                    "Trigger2 = 0, " &
                    "Trigger3 = 0, " &
                    "Trigger4 = 0, " &
                    "Trigger5 = 0, " &
                    "Trigger6 = 0, " &
                    "Trigger7 = 0, " &
                    "Trigger8 = 0, " &
                    "Trigger9 = 0, " &
                    "Trigger10 = 0, " &
                    "SysReplication = " & lngSysReplication.ToString & " " &
                    "WHERE CallID = " & intCallID.ToString
                ' An error from this second statement is ignored, so the call update above stands
                ' even if the escalation reset fails.
                Try
                    db.ExecuteNonQuery(CommandType.Text, strSQL)
                Catch
                End Try
            End If

            db = Nothing
        End If

        ' Runs after either branch, so custom free-text details are saved only once the call has
        ' been created or updated.
        Set_CustomFreeTextDetails()

        ' The only return value is True; failures surface as exceptions instead.
        Return True

    End Function


End Class
