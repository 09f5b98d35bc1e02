' Moves help-desk call records between this page's form controls and storage, either saving what
' the user entered or loading a stored call back into the form. Set_CallDetails takes one of two
' paths depending on the hidden update flag. For a new call it fills oCallDetails1 from the
' controls and hands it to SetCallDetails. For an existing call it builds one UPDATE statement on
' tbl_Calls from the controls and the classification IDs already held in oCallDetails2, and it can
' also reset escalation triggers. Get_CallDetails either fills the controls and page fields from
' the stored call, then locks the call, rebuilds the key lists and shows billing, or only checks
' that the call exists. Both methods share page-level state such as oCallDetails1, intQueueID and
' intKey1 to intKey3, so the update path expects oCallDetails1 to still hold the values last
' loaded.
Option Strict Off
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.Security
Imports AlreRen.belroLor.Library.Library_Call
Imports AlreRen.belroLor.Library.Library_Attachment
Imports AlreRen.belroLor.Library.Library_Admin
Imports AlreRen.belroLor.Library.Library_Attribute
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI.WebControls

Partial Public Class manage_call_lite
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Always returns True. Errors from SetCallDetails or from the main UPDATE surface as
    ''' exceptions; only a failure of the escalation reset is ignored.
    ''' </summary>
    Public Function Set_CallDetails() As Boolean
        Dim strDueDate, strEstSolDate, strSinceModified, strDateClosed As String
        Dim strOSATDate As String
        strDueDate = String.Empty
        strEstSolDate = String.Empty
        strSinceModified = String.Empty

        Dim intElapsedTime As Integer = 0
        Dim strSQL As String = String.Empty
        Dim strDate As String = String.Empty
        Dim intCallStatusID As Integer = 0
        Dim intSys_Replication As Integer = 0

        '****************************** New Call *******************************
        intCallID = txtCallID.Value
        ' Because Option Strict is Off, the posted text is converted to Integer implicitly. A
        ' blank or non-numeric parent ID becomes 0.
        If IsNumeric(txtCallPID.Value) Then intCallPID = txtCallPID.Value Else intCallPID = 0
        ' The hidden field must hold a number. A value of 0 selects the insert path and any other
        ' value selects the update path.
        intUpdate = hdnUpdate.Value
        ' The key values are read from the raw posted form rather than from server controls. A
        ' missing or blank post gives 0.
        If IsNumeric(Request.Form("lstKey1")) Then intKey1 = Request.Form("lstKey1") Else intKey1 = 0
        If IsNumeric(Request.Form("lstKey2")) Then intKey2 = Request.Form("lstKey2") Else intKey2 = 0
        If IsNumeric(Request.Form("lstKey3")) Then intKey3 = Request.Form("lstKey3") Else intKey3 = 0

        ' Gives each site its own bit. For example, site 3 gives 2^3 = 8. The ^ operator returns a
        ' Double, which is converted to Integer here.
        intSys_Replication = 2 ^ intSiteID

        intQueueID = lstQueue.Value
        ' Queue 0 is replaced with queue 1, so a saved call never carries queue 0.
        If intQueueID = 0 Then intQueueID = 1
        If IsNumeric(Request.Form("lstSkillGroup")) Then intSkillGroupID = Request.Form("lstSkillGroup") Else intSkillGroupID = 0
        If IsNumeric(Request.Form("lstUser")) Then intUserID = Request.Form("lstUser") Else intUserID = 0
        ' On the insert path this value is overwritten below by the seccount control's own value,
        ' so the posted value only stands on the update path.
        If IsNumeric(Request.Form("seccount")) Then oCallDetails1.ElapsedTime = Request.Form("seccount") Else oCallDetails1.ElapsedTime = 0
        If intUpdate = 0 Then
            If IsNumeric(seccount.Value) Then intElapsedTime = seccount.Value Else intElapsedTime = 0
            oCallDetails1.CallID = intCallID
            oCallDetails1.CallPID = intCallPID
            oCallDetails1.SiteID = intSiteID
            oCallDetails1.SysReplication = intSys_Replication
            ' The session must hold a UserDetails object under HD_USER, otherwise the cast fails.
            oCallDetails1.HDUserID = CType(Session("HD_USER"), UserDetails).UserID
            oCallDetails1.DateEntered = Now
            oCallDetails1.LastUpdated = Now
            oCallDetails1.ElapsedTime = intElapsedTime
            oCallDetails1.CallTypeID = lstCallType.SelectedItem.Value
            oCallDetails1.ReceivedByID = lstReceivedBy.SelectedItem.Value
            oCallDetails1.UrgencyID = lstUrgency.SelectedItem.Value
            oCallDetails1.RiskID = lstRisk.SelectedItem.Value
            oCallDetails1.ProductTypeID = lstProductType.SelectedItem.Value
            oCallDetails1.ProductID = lstProduct.SelectedItem.Value
            oCallDetails1.ImpactID = lstImpact.SelectedItem.Value
            oCallDetails1.ServiceAreaID = lstServiceArea.SelectedItem.Value
            oCallDetails1.SymptomCodeID = CInt(lstSymptomCode.SelectedItem.Value) ' Changed to CInt after lstSymptomCode.SelectedItem.Value Was Returned As A Date.
            oCallDetails1.CauseCodeID = lstCauseCode.SelectedItem.Value
            oCallDetails1.Problem = txtProblem.Text
            oCallDetails1.Description = txtDetails.Value 'CHANGED TO VALUE
            oCallDetails1.SolutionTypeID = lstSolutionType.Value
            oCallDetails1.Solution = txtSolution.Value
            oCallDetails1.PriorityID = lstPriority.Value
            oCallDetails1.Key1 = intKey1
            oCallDetails1.Key2 = intKey2
            oCallDetails1.Key3 = intKey3
            oCallDetails1.QueueID = intQueueID
            oCallDetails1.SkillGroupID = intSkillGroupID
            oCallDetails1.UserID = intUserID
            ' Solution type 3 forces status 3. Any other solution type gives status 1, or status 8
            ' when the override-logged-date flag is posted as 1.
            If oCallDetails1.SolutionTypeID = 3 Then
                oCallDetails1.CallStatusID = 3
            Else
                intCallStatusID = 1
                ' The IsNumeric guard keeps a blank or non-numeric hidden value from being
                ' compared with 1.
                If IsNumeric(hdnOverrideLoggedDate.Value) Then
                    If hdnOverrideLoggedDate.Value = 1 Then
                        intCallStatusID = 8
                    End If
                End If
                oCallDetails1.CallStatusID = intCallStatusID
            End If
            oCallDetails1.CompanyID = txtCompanyID.Value
            oCallDetails1.ContactID = txtContactID.Value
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
            oCallDetails1.ReqCompanyID = txtReqCompanyID.Value
            oCallDetails1.ReqContactID = txtReqContactID.Value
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
            ' cboxNotify1 drives both the numeric Notification flag (1 or 0) and
            ' OpenNotificationOnLog. EmailNotification is always False on this path.
            If cboxNotify1.Checked = True Then
                oCallDetails1.Notification = 1
            Else
                oCallDetails1.Notification = 0
            End If
            oCallDetails1.EmailNotification = False
            If cboxNotify1.Checked = True Then
                oCallDetails1.OpenNotificationOnLog = True
            Else
                oCallDetails1.OpenNotificationOnLog = False
            End If
            If cboxNotify2.Checked = True Then
                oCallDetails1.CloseNotificationOnLog = True
            Else
                oCallDetails1.CloseNotificationOnLog = False
            End If
            ' The same solution type 3 that set status 3 also marks the call closed on call,
            ' stamps the closed and performed times, and records the current session user as the
            ' resolver.
            If oCallDetails1.SolutionTypeID = 3 Then
                oCallDetails1.ClosedOnCall = True
                oCallDetails1.Closed = Now
                oCallDetails1.PerformedOn = Now
                oCallDetails1.ResUserID = CType(Session("HD_USER"), UserDetails).UserID
            Else
                oCallDetails1.ClosedOnCall = False
            End If

            ' Dates are normalised by CorrectFormat first. A blank or unparseable result leaves
            ' DueDate on the object as it already was.
            strDate = oDateFormat.CorrectFormat(Trim(txtDueDate.Text), True)
            If IsDate(strDate) Then oCallDetails1.DueDate = strDate
            strDate = oDateFormat.CorrectFormat(Trim(txtEstSolDate.Text), True)
            If IsDate(strDate) Then oCallDetails1.EstSolDate = strDate

            ' Persists the newly built call from the populated object.
            oCallDetails1.SetCallDetails()
        Else
            ' If the contact's first name, last name or email was edited, any linked ID that still
            ' equals the stored one is cleared: GUIDs become empty and numeric IDs become 0. For
            ' example, renaming the contact while keeping ContactID 42 sends ContactID 0, but
            ' picking a different contact with ID 57 keeps 57.
            If txtFirstName.Text <> oCallDetails1.FirstName Or txtLastName.Text <> oCallDetails1.LastName Or txtEmail.Text <> oCallDetails1.Email Then
                If txtContactIDGUID.Value = oCallDetails1.ContactIDGUID Then txtContactIDGUID.Value = ""
                If txtCompanyIDGUID.Value = oCallDetails1.CompanyIDGUID Then txtCompanyIDGUID.Value = ""
                If txtContactID.Value = oCallDetails1.ContactID Then txtContactID.Value = 0
                If txtCompanyID.Value = oCallDetails1.CompanyID Then txtCompanyID.Value = 0
            End If
            ' Applies the same unlinking rule to the requester fields, independently of the
            ' contact fields.
            If txtReqFirstName.Text <> oCallDetails1.ReqFirstName Or txtReqLastName.Text <> oCallDetails1.ReqLastName Or txtReqEmail.Text <> oCallDetails1.ReqEmail Then
                If txtReqContactIDGUID.Value = oCallDetails1.ReqContactIDGUID Then txtReqContactIDGUID.Value = ""
                If txtReqCompanyIDGUID.Value = oCallDetails1.ReqCompanyIDGUID Then txtReqCompanyIDGUID.Value = ""
                If txtReqContactID.Value = oCallDetails1.ReqContactID Then txtReqContactID.Value = 0
                If txtReqCompanyID.Value = oCallDetails1.ReqCompanyID Then txtReqCompanyID.Value = 0
            End If

            ' Text values are wrapped in N'' Unicode literals with single quotes doubled, so
            ' O'Neil becomes O''Neil. List values pass through CInt. The classification IDs from
            ' risk to cause code are taken from oCallDetails2, not from the controls. The trailing
            ' comma expects more columns to be appended.
            strSQL = "UPDATE tbl_Calls Set SysReplication = " & intSys_Replication.ToString & ", LastUpdated = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', Subject = N'" & Replace(txtProblem.Text, "'", "''") & "', Description = N'" & Replace(txtDetails.Value, "'", "''") & "', CallType = " & CInt(lstCallType.SelectedItem.Value).ToString & ", ReceivedBy = " & CInt(lstReceivedBy.SelectedItem.Value).ToString & ", PriorityID = " & CInt(lstPriority.Value).ToString & ", Key1 = " & intKey1.ToString & ", Key2 = " & intKey2.ToString & ", Key3 = " & intKey3.ToString & ", RiskID = " & oCallDetails2.RiskID.ToString & ", ProductTypeID = " & oCallDetails2.ProductTypeID.ToString & ", ProductID = " & oCallDetails2.ProductID.ToString & ", ImpactID = " & oCallDetails2.ImpactID.ToString & ", UrgencyID = " & oCallDetails2.UrgencyID.ToString & ", ServiceAreaID = " & oCallDetails2.ServiceAreaID.ToString & ", SymptomCodeID = " & oCallDetails2.SymptomCodeID.ToString & ", CauseCodeID = " & oCallDetails2.CauseCodeID.ToString & ", "

            strDate = oDateFormat.CorrectFormat(Trim(txtDueDate.Text), True)
            ' DueDate is written only when it parses. A blank field leaves the stored due date
            ' unchanged instead of clearing it.
            If IsDate(strDate) Then strSQL = strSQL & "DueDate = '" & Format(CDate(strDate), "yyyy/MM/dd HH:mm:ss") & "', "

            ' blnDueDateChange is set outside this method. When it is True, the due-date
            ' notification flag is reset to 0 in the same statement.
            If blnDueDateChange Then strSQL = strSQL & "DueDateNotification = 0, "
            strDate = oDateFormat.CorrectFormat(Trim(txtEstSolDate.Text), True)
            If IsDate(strDate) Then strSQL = strSQL & "EstSolDate = '" & Format(CDate(strDate), "yyyy/MM/dd HH:mm:ss") & "', "

            If blnEstSolDateChange Then strSQL = strSQL & "EstSolDateNotification = 0, "
            ' Closes the statement with the WHERE on the current call. The CInt calls on the
            ' company and contact IDs rely on those fields holding numbers, including the 0
            ' written by the unlinking steps above.
            strSQL = strSQL & "QueueID = " & intQueueID.ToString & ", GroupID = " & intSkillGroupID.ToString & ", UserID = " & intUserID.ToString & ", SolutionTypeID = " & CInt(lstSolutionType.Value).ToString & ", Solution = N'" & Replace(txtSolution.Value, "'", "''") & "', CompanyID = " & CInt(txtCompanyID.Value).ToString & ", ContactID = " & CInt(txtContactID.Value).ToString & ", CompanyIDGUID = '" & Replace(txtCompanyIDGUID.Value, "'", "''") & "', ContactIDGUID = '" & Replace(txtContactIDGUID.Value, "'", "''") & "', CompanyName = N'" & Replace(txtCompanyName.Text, "'", "''") & "', JobTitle = N'" & Replace(txtJobTitle.Text, "'", "''") & "', FirstName = N'" & Replace(txtFirstName.Text, "'", "''") & "', LastName = N'" & Replace(txtLastName.Text, "'", "''") & "', Email = N'" & Replace(txtEmail.Text, "'", "''") & "', Username = N'" & Replace(txtUsername.Text, "'", "''") & "', Phone = N'" & Replace(txtPhone.Text, "'", "''") & "', Division = N'" & Replace(txtDivision.Text, "'", "''") & "', Department = N'" & Replace(txtDepartment.Text, "'", "''") & "', Location = N'" & Replace(txtLocation.Text, "'", "''") & "', Computer = N'" & Replace(txtComputer.Text, "'", "''") & "', ReqCompanyID = " & CInt(txtReqCompanyID.Value).ToString & ", ReqContactID = " & CInt(txtReqContactID.Value).ToString & ", ReqCompanyIDGUID = '" & Replace(txtReqCompanyIDGUID.Value, "'", "''") & "', ReqContactIDGUID = '" & Replace(txtReqContactIDGUID.Value, "'", "''") & "', ReqCompanyName = N'" & Replace(txtReqCompanyName.Text, "'", "''") & "', ReqJobTitle = N'" & Replace(txtReqJobTitle.Text, "'", "''") & "', ReqFirstName = N'" & Replace(txtReqFirstName.Text, "'", "''") & "', ReqLastName = N'" & Replace(txtReqLastName.Text, "'", "''") & "', ReqEmail = N'" & Replace(txtReqEmail.Text, "'", "''") & "', ReqUsername = N'" & Replace(txtReqUsername.Text, "'", "''") & "', ReqPhone = N'" & Replace(txtReqPhone.Text, "'", "''") & "', ReqDivision = N'" & Replace(txtReqDivision.Text, "'", "''") & "', ReqDepartment = N'" & Replace(txtReqDepartment.Text, "'", "''") & "', ReqLocation = N'" & Replace(txtReqLocation.Text, "'", "''") & "', ReqComputer = N'" & Replace(txtReqComputer.Text, "'", "''") & "' WHERE CallID = " & intCallID.ToString
            Dim db As Database
            ' Opens a fresh database object from strConnect on each save and releases it
            ' afterwards.
            db = New SqlDatabase(strConnect)
            db.ExecuteNonQuery(CommandType.Text, strSQL)
            ' After the call row is already updated, a due-date change zeroes all ten escalation
            ' triggers. Any error here is swallowed, so it neither undoes the main update nor
            ' changes the return value.
            If blnDueDateChange Then
                strSQL = "UPDATE tbl_CallEscalations Set Trigger1 = 0, Trigger2 = 0, Trigger3 = 0, Trigger4 = 0, Trigger5 = 0, Trigger6 = 0, Trigger7 = 0, Trigger8 = 0, Trigger9 = 0, Trigger10 = 0, SysReplication = " & intSys_Replication.ToString & " WHERE CallID = " & intCallID.ToString
                Try
                    db.ExecuteNonQuery(CommandType.Text, strSQL)
                Catch
                End Try
            End If
            db = Nothing
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when the call record was found. Any intMode other than 0 or 1 returns
    ''' False without reading anything.
    ''' </summary>
    Public Function Get_CallDetails(intCallID As Integer, intMode As Integer) As Boolean
        Dim blnRetVal As Boolean = False
        Dim strDetails As String = String.Empty
        Dim strSolution As String = String.Empty
        blnRetVal = False
        ' The ID is set before either mode, so GetCallDetails reads this call.
        oCallDetails1.CallID = intCallID
        If intMode = 0 Then 'LOAD INTO PAGE
            If oCallDetails1.GetCallDetails = True Then
                blnRetVal = True
                ' This assigns to the parameter, which shadows any field of the same name. That
                ' parameter value is what gets passed to Lock_Unlock_Call below.
                intCallID = oCallDetails1.CallID
                intHDUserID = oCallDetails1.HDUserID
                txtCallPID.Value = oCallDetails1.CallPID
                datDateEntered = oCallDetails1.DateEntered
                strHDUserFullName = oCallDetails1.HDUserFullName
                lblLoggedBy.Text = strHDUserFullName
                txtProblem.Text = oCallDetails1.Problem
                strDetails = oCallDetails1.Description
                ' When HTML checking is on and the text is not detected as HTML, carriage returns
                ' are turned into <br> so the line breaks render. For example, "a" & vbCr & "b"
                ' becomes "a<br>b". Any line feeds are left as they are.
                If AppConfiguration.CheckBodyForHTML Then
                    If oUtils1.HTMLCheck(strDetails) = False Then
                        txtDetails.Value = Replace(strDetails, vbCr, "<br>")
                    Else
                        txtDetails.Value = strDetails
                    End If
                Else
                    txtDetails.Value = strDetails
                End If
                strSolution = oCallDetails1.Solution
                ' The solution text gets the same HTML-check and line-break conversion as the
                ' description.
                If AppConfiguration.CheckBodyForHTML Then
                    If oUtils1.HTMLCheck(strSolution) = False Then
                        txtSolution.Value = Replace(strSolution, vbCr, "<br>")
                    Else
                        txtSolution.Value = strSolution
                    End If
                Else
                    txtSolution.Value = strSolution
                End If
                ' The list selections are kept in page fields rather than being written straight
                ' into the controls.
                intCallTypeID = oCallDetails1.CallTypeID
                intReceivedByID = oCallDetails1.ReceivedByID
                intPriorityID = oCallDetails1.PriorityID
                intSolutionTypeID = oCallDetails1.SolutionTypeID
                intUrgencyID = oCallDetails1.UrgencyID
                intRiskID = oCallDetails1.RiskID
                intProductTypeID = oCallDetails1.ProductTypeID
                intProductID = oCallDetails1.ProductID
                intImpactID = oCallDetails1.ImpactID
                intServiceAreaID = oCallDetails1.ServiceAreaID
                intSymptomCodeID = oCallDetails1.SymptomCodeID
                intCauseCodeID = oCallDetails1.CauseCodeID
                ' A Date compared with Nothing matches the default date, so an unset due date
                ' shows as blank instead of a formatted default.
                If oCallDetails1.DueDate = Nothing Then
                    txtDueDate.Text = ""
                Else
                    txtDueDate.Text = oDateFormat.DisplayFormat(oCallDetails1.DueDate, True)
                End If
                If oCallDetails1.EstSolDate = Nothing Then
                    txtEstSolDate.Text = ""
                Else
                    txtEstSolDate.Text = oDateFormat.DisplayFormat(oCallDetails1.EstSolDate, True)
                End If
                intQueueID = oCallDetails1.QueueID
                intSkillGroupID = oCallDetails1.SkillGroupID
                intUserID = oCallDetails1.UserID
                intKey1 = oCallDetails1.Key1
                intKey2 = oCallDetails1.Key2
                intKey3 = oCallDetails1.Key3
                txtCompanyID.Value = oCallDetails1.CompanyID
                txtContactID.Value = oCallDetails1.ContactID
                txtCompanyIDGUID.Value = oCallDetails1.CompanyIDGUID
                txtContactIDGUID.Value = oCallDetails1.ContactIDGUID
                txtCompanyName.Text = oCallDetails1.CompanyName
                txtJobTitle.Text = oCallDetails1.JobTitle
                txtFirstName.Text = oCallDetails1.FirstName
                txtLastName.Text = oCallDetails1.LastName
                txtEmail.Text = oCallDetails1.Email
                txtUsername.Text = oCallDetails1.Username
                txtPhone.Text = oCallDetails1.Phone
                txtDivision.Text = oCallDetails1.Division
                txtDepartment.Text = oCallDetails1.Department
                txtLocation.Text = oCallDetails1.Location
                txtComputer.Text = oCallDetails1.Computer
                txtReqCompanyID.Value = oCallDetails1.ReqCompanyID
                txtReqContactID.Value = oCallDetails1.ReqContactID
                txtReqCompanyIDGUID.Value = oCallDetails1.ReqCompanyIDGUID
                txtReqContactIDGUID.Value = oCallDetails1.ReqContactIDGUID
                txtReqCompanyName.Text = oCallDetails1.ReqCompanyName
                txtReqJobTitle.Text = oCallDetails1.ReqJobTitle
                txtReqFirstName.Text = oCallDetails1.ReqFirstName
                txtReqLastName.Text = oCallDetails1.ReqLastName
                txtReqEmail.Text = oCallDetails1.ReqEmail
                txtReqUsername.Text = oCallDetails1.ReqUsername
                txtReqPhone.Text = oCallDetails1.ReqPhone
                txtReqDivision.Text = oCallDetails1.ReqDivision
                txtReqDepartment.Text = oCallDetails1.ReqDepartment
                txtReqLocation.Text = oCallDetails1.ReqLocation
                txtReqComputer.Text = oCallDetails1.ReqComputer
                ' The override box is ticked when either the email or the last name is empty.
                If txtEmail.Text = "" Or txtLastName.Text = "" Then
                    cboxOverride1.Checked = True
                Else
                    cboxOverride1.Checked = False
                End If
                ' Points the queue details object at the loaded call's queue.
                oQueueDetails1.QueueID = intQueueID
            End If
            ' The lock is taken only after a successful load, and it is taken for the current
            ' session user.
            If blnRetVal Then
                Lock_Unlock_Call(intCallID, CType(Session("HD_USER"), UserDetails).UserID)
            End If
            ' The three key lists are rebuilt in order, each one receiving the keys chosen above
            ' it. These rebuilds and the billing display run even when the load failed, in which
            ' case they use whatever the page fields already held.
            Set_KeyList(intQueueID, 1, 0, 0, intKey1)
            Set_KeyList(intQueueID, 2, intKey1, 0, intKey2)
            Set_KeyList(intQueueID, 3, intKey1, intKey2, intKey3)
            Display_BillingDetails1(oCallDetails1)
        End If
        If intMode = 1 Then 'TO ONLY SET BLNRETVAL TRUE IF RECORD EXISTS. TO BE USED TO ALTER ADD IN BANNER DETAILS WHEN SUBMIT CLICK REPEATEDLY 
            ' Fills oCallDetails1 from the record but leaves every control untouched.
            If oCallDetails1.GetCallDetails = True Then blnRetVal = True
        End If
        Return blnRetVal
    End Function

End Class
