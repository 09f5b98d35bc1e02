Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

' manage_call_lite: the methods its other pieces call and none defines. The page runs the same flow as
' manage_call_rich, whose pieces hold them (contact details, templates, action log buttons, call lock,
' confirmations, billing module); the lookups by id run with parameters.
Partial Public Class manage_call_lite

    ' The asset module's on/off flag for the page's scripts (hdnVersaAssets under the newer name).
    Protected WithEvents hdnIxvadorAssets As Global.System.Web.UI.HtmlControls.HtmlInputHidden

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' The page's Init handler (no piece of the lite page had one), as manage_call_rich's.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Fills the contact fields from one lookup row and returns True only when a row was read and
    ''' no exception followed. Either way every contact text box is overwritten, with blanks and "0"
    ''' IDs when nothing is found.
    ''' </summary>
    Public Function Set_ContactDetails(ByVal blnVelveRexLookup As Boolean, ByVal strCompanyIDGUID As String, ByVal strContactIDGUID As String, ByVal blnPhoneRoute As Boolean, ByVal blnPhoneRouteLookupOnly As Boolean, ByVal intUserEntryMode As Integer, ByVal strUserEntry As String, ByVal strCallerID As String) As Boolean

        Dim strLocalCompanyID As String = "0"
        Dim strLocalContactID As String = "0"
        Dim strLocalCompanyName As String = ""
        Dim strLocalFirstName As String = ""
        Dim strLocalLastName As String = ""
        Dim strLocalEmail As String = ""
        Dim strLocalPhone As String = ""
        Dim strLocalDivision As String = ""
        Dim strLocalDepartment As String = ""
        Dim strLocalLocation As String = ""
        Dim strLocalComputer As String = ""
        Dim strLocalUsername As String = ""
        Dim strLocalJobTitle As String = ""
        Dim blnRecordExists As Boolean = False

        Dim sdrContactDetail As SqlDataReader = Nothing

        Try

            Dim localDataBaseObj As New SqlDatabase(oGlobalSettings.CRMDSN)

            blnRecordExists = False

            ' If both lookup flags are set, the phone route block below assigns strSQL again, so
            ' the routing query is the one that runs.
            If blnVelveRexLookup = True Then

                strSQL = oGlobalSettings.VelveRexContactLookupQuery

                ' Single quotes are doubled so each value stays inside a SQL string literal. Start
                ' 1 and count -1 replace every occurrence, and CompareMethod.Text matches
                ' "[companyid]" as well as "[COMPANYID]".
                strSQL = Replace(strSQL, "[COMPANYID]", Replace(strCompanyIDGUID, "'", "''"), 1, -1, CompareMethod.Text)
                strSQL = Replace(strSQL, "[CONTACTID]", Replace(strContactIDGUID, "'", "''"), 1, -1, CompareMethod.Text)

            End If

            If blnPhoneRoute = True Then

                ' Modes other than 1 to 4 leave strSQL as it already was, and the placeholders are
                ' then replaced in that text.
                Select Case intUserEntryMode

                    Case 1

                        strSQL = strRouteContactQuery1

                    Case 2

                        strSQL = strRouteContactQuery2

                    Case 3

                        strSQL = strRouteContactQuery3

                    Case 4

                        strSQL = strRouteContactQuery4

                End Select

                strSQL = Replace(strSQL, "[CONTACTLOOKUPKEY]", Replace(strUserEntry, "'", "''"), 1, -1, CompareMethod.Text)
                strSQL = Replace(strSQL, "[CALLERID]", Replace(strCallerID, "'", "''"), 1, -1, CompareMethod.Text)

            End If

            sdrContactDetail = localDataBaseObj.ExecuteReader(CommandType.Text, strSQL)

            If sdrContactDetail.Read Then

                blnRecordExists = True

                ' Only the routing query supplies IDs and GUIDs. A CRM lookup keeps the GUIDs
                ' passed in and leaves the local IDs at "0".
                If blnPhoneRoute = True Then

                    ' Each column has its own Try, so a column the configured query does not
                    ' return only leaves that one value at its default. The other fields are still
                    ' read.
                    Try
                        If Not IsDBNull(sdrContactDetail("CompanyIDGUID")) Then
                            strCompanyIDGUID = sdrContactDetail("CompanyIDGUID")
                        Else
                            strCompanyIDGUID = ""
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        If Not IsDBNull(sdrContactDetail("ContactIDGUID")) Then
                            strContactIDGUID = sdrContactDetail("ContactIDGUID")
                        Else
                            strContactIDGUID = ""
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        If Not IsDBNull(sdrContactDetail("CompanyID")) Then
                            strLocalCompanyID = sdrContactDetail("CompanyID")
                        Else
                            ' A null ID becomes "" rather than "0". Set_CallTemplateDetails turns
                            ' any non-numeric ID back into 0 when saving.
                            strLocalCompanyID = ""
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        If Not IsDBNull(sdrContactDetail("ContactID")) Then
                            strLocalContactID = sdrContactDetail("ContactID")
                        Else
                            strLocalContactID = ""
                        End If
                    Catch ex As Exception

                    End Try

                End If

                Try
                    If Not IsDBNull(sdrContactDetail("CField1")) Then
                        strLocalCompanyName = sdrContactDetail("CField1")
                    Else
                        strLocalCompanyName = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(sdrContactDetail("CField2")) Then
                        strLocalFirstName = sdrContactDetail("CField2")
                    Else
                        strLocalFirstName = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(sdrContactDetail("CField3")) Then
                        strLocalLastName = sdrContactDetail("CField3")
                    Else
                        strLocalLastName = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(sdrContactDetail("CField4")) Then
                        strLocalEmail = sdrContactDetail("CField4")
                    Else
                        strLocalEmail = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(sdrContactDetail("CField5")) Then
                        strLocalPhone = sdrContactDetail("CField5")
                    Else
                        strLocalPhone = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(sdrContactDetail("CField6")) Then
                        strLocalDivision = sdrContactDetail("CField6")
                    Else
                        strLocalDivision = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(sdrContactDetail("CField7")) Then
                        strLocalDepartment = sdrContactDetail("CField7")
                    Else
                        strLocalDepartment = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(sdrContactDetail("CField8")) Then
                        strLocalLocation = sdrContactDetail("CField8")
                    Else
                        strLocalLocation = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(sdrContactDetail("CField9")) Then
                        strLocalComputer = sdrContactDetail("CField9")
                    Else
                        strLocalComputer = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(sdrContactDetail("CField10")) Then
                        strLocalUsername = sdrContactDetail("CField10")
                    Else
                        strLocalUsername = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(sdrContactDetail("CField11")) Then
                        strLocalJobTitle = sdrContactDetail("CField11")
                    Else
                        strLocalJobTitle = ""
                    End If
                Catch ex As Exception

                End Try

            End If

            ' An exception before this point jumps to the Catch, which closes the reader and forces
            ' the result to False.
            sdrContactDetail.Close()
            sdrContactDetail = Nothing
            localDataBaseObj = Nothing

            ' The GUID fields are written only inside the Try. A failed lookup leaves their
            ' previous values, while the ID and text fields below are always reset.
            txtCompanyIDGUID.Value = strCompanyIDGUID
            txtContactIDGUID.Value = strContactIDGUID

        Catch ex As Exception
            If sdrContactDetail IsNot Nothing Then
                sdrContactDetail.Close()
                sdrContactDetail = Nothing
            End If
            blnRecordExists = False
        End Try

        txtCompanyID.Value = strLocalCompanyID
        txtContactID.Value = strLocalContactID
        ' The requestor IDs are reset to "0" on every lookup, whatever was found.
        txtReqCompanyID.Value = "0"
        txtReqContactID.Value = "0"

        txtCompanyName.Text = strLocalCompanyName
        txtJobTitle.Text = strLocalJobTitle
        txtFirstName.Text = strLocalFirstName
        txtLastName.Text = strLocalLastName
        txtEmail.Text = strLocalEmail
        txtPhone.Text = strLocalPhone
        txtDivision.Text = strLocalDivision
        txtDepartment.Text = strLocalDepartment
        txtLocation.Text = strLocalLocation
        txtComputer.Text = strLocalComputer
        txtUsername.Text = strLocalUsername

        ' In lookup-only mode the found email is also kept for the routing request. It is "" when
        ' no row matched.
        If blnPhoneRouteLookupOnly = True Then
            strPhoneRouteReqEmail = strLocalEmail
        End If


        Return blnRecordExists

    End Function

    ''' <summary>
    ''' Returns whether the template was found. The form is filled from oCallTemplateDetails either
    ''' way, so a miss loads whatever values that object holds.
    ''' </summary>
    Public Function Get_TemplateDetails(ByVal intTemplateID As Integer, ByVal intSessionUserID As Integer) As Boolean

        Dim blnTemplateRecordFound As Boolean = False

        blnTemplateRecordFound = False

        oCallTemplateDetails.TemplateID = intTemplateID

        If oCallTemplateDetails.GetCallTemplateDetails() = True Then

            blnTemplateRecordFound = True

        End If

        intCallTypeID = oCallTemplateDetails.CallTypeID
        intReceivedByID = oCallTemplateDetails.ReceivedByID
        intPriorityID = oCallTemplateDetails.PriorityID
        intSolutionTypeID = oCallTemplateDetails.SolutionTypeID
        intUrgencyID = oCallTemplateDetails.UrgencyID
        intRiskID = oCallTemplateDetails.RiskID
        intProductTypeID = oCallTemplateDetails.ProductTypeID
        intProductID = oCallTemplateDetails.ProductID
        intImpactID = oCallTemplateDetails.ImpactID
        intServiceAreaID = oCallTemplateDetails.ServiceAreaID
        intSymptomCodeID = oCallTemplateDetails.SymptomCodeID
        intCauseCodeID = oCallTemplateDetails.CauseCodeID
        intQueueID = oCallTemplateDetails.QueueID

        txtTemplateName.Text = oCallTemplateDetails.TemplateName
        txtProblem.Text = oCallTemplateDetails.Problem
        txtDetails.Value = oCallTemplateDetails.Description
        txtSolution.Value = oCallTemplateDetails.Solution
        txtCompanyName.Text = oCallTemplateDetails.CompanyName
        txtJobTitle.Text = oCallTemplateDetails.JobTitle
        txtCompanyID.Value = oCallTemplateDetails.CompanyID.ToString
        txtContactID.Value = oCallTemplateDetails.ContactID.ToString
        txtCompanyIDGUID.Value = oCallTemplateDetails.CompanyIDGUID
        txtContactIDGUID.Value = oCallTemplateDetails.ContactIDGUID
        txtFirstName.Text = oCallTemplateDetails.FirstName
        txtLastName.Text = oCallTemplateDetails.LastName
        txtEmail.Text = oCallTemplateDetails.Email
        txtPhone.Text = oCallTemplateDetails.Phone
        txtDivision.Text = oCallTemplateDetails.Division
        txtDepartment.Text = oCallTemplateDetails.Department
        txtLocation.Text = oCallTemplateDetails.Location
        txtComputer.Text = oCallTemplateDetails.Computer
        txtUsername.Text = oCallTemplateDetails.Username
        txtReqCompanyName.Text = oCallTemplateDetails.ReqCompanyName
        txtReqJobTitle.Text = oCallTemplateDetails.ReqJobTitle
        txtReqCompanyID.Value = oCallTemplateDetails.ReqCompanyID.ToString
        txtReqContactID.Value = oCallTemplateDetails.ReqContactID.ToString
        txtReqCompanyIDGUID.Value = oCallTemplateDetails.ReqCompanyIDGUID
        txtReqContactIDGUID.Value = oCallTemplateDetails.ReqContactIDGUID
        txtReqFirstName.Text = oCallTemplateDetails.ReqFirstName
        txtReqLastName.Text = oCallTemplateDetails.ReqLastName
        txtReqEmail.Text = oCallTemplateDetails.ReqEmail
        txtReqPhone.Text = oCallTemplateDetails.ReqPhone
        txtReqDivision.Text = oCallTemplateDetails.ReqDivision
        txtReqDepartment.Text = oCallTemplateDetails.ReqDepartment
        txtReqLocation.Text = oCallTemplateDetails.ReqLocation
        txtReqComputer.Text = oCallTemplateDetails.ReqComputer
        txtReqUsername.Text = oCallTemplateDetails.ReqUsername

        ' Assignment is set before the key lists, which all take the template's queue.
        SetFormCallAssignment(oCallTemplateDetails.QueueID, oCallTemplateDetails.SkillGroupID, oCallTemplateDetails.UserID, intSessionUserID)
        Set_KeyList(oCallTemplateDetails.QueueID, 1, 0, 0, oCallTemplateDetails.Key1)
        ' Each key level is filtered by the keys above it. Level 2 gets Key1, level 3 gets Key1
        ' and Key2, so these calls must run from the top level down.
        Set_KeyList(oCallTemplateDetails.QueueID, 2, oCallTemplateDetails.Key1, 0, oCallTemplateDetails.Key2)
        Set_KeyList(oCallTemplateDetails.QueueID, 3, oCallTemplateDetails.Key1, oCallTemplateDetails.Key2, oCallTemplateDetails.Key3)

        ' The requested ID is written back even when no template was found.
        txtTemplateID.Value = intTemplateID.ToString
        txtTemplateID.DataBind()

        Return blnTemplateRecordFound

    End Function

    Public Function ActionLog_Buttons(ByVal intMode As Integer) As Boolean

        ' Only mode 0 (a new call, nothing logged yet) hides the action log. Any other value shows it.
        ' The lite page has no update section of its own; its actions frame holds the log.
        If intMode = 0 Then
            ActionsFrame.Visible = False
        Else
            ActionsFrame.Visible = True
        End If

        Return True

    End Function

    ''' <summary>
    ''' The intCallID parameter shadows the page field of the same name. intStatus is written
    ''' unchanged into CallLocked. Always returns True.
    ''' </summary>
    Public Function Lock_Unlock_Call(ByVal intCallID As Integer, ByVal intStatus As Integer) As Boolean

        Dim localDatabase As New SqlDatabase(strConnect)

        Dim oCmd As System.Data.Common.DbCommand = localDatabase.GetSqlStringCommand("UPDATE tbl_Calls SET CallLocked = @CallLocked WHERE CallID = @CallID")
        localDatabase.AddInParameter(oCmd, "@CallLocked", DbType.Int32, intStatus)
        localDatabase.AddInParameter(oCmd, "@CallID", DbType.Int32, intCallID)

        localDatabase.ExecuteNonQuery(oCmd)

        Return True

    End Function

    Public Function Set_CallTemplateDetails(ByVal intTemplateID As Integer) As Integer

        ' -99 arrives from the caller and is stored as TemplateID 0.
        If intTemplateID = -99 Then
            intTemplateID = 0
        End If

        ' The list values come straight from the posted form. A missing or non-numeric value is
        ' saved as 0.
        If IsNumeric(Request.Form("lstKey1")) = True Then
            intKey1 = Request.Form("lstKey1")
        Else
            intKey1 = 0
        End If

        If IsNumeric(Request.Form("lstKey2")) = True Then
            intKey2 = Request.Form("lstKey2")
        Else
            intKey2 = 0
        End If

        If IsNumeric(Request.Form("lstKey3")) = True Then
            intKey3 = Request.Form("lstKey3")
        Else
            intKey3 = 0
        End If

        If IsNumeric(Request.Form("lstSkillGroup")) = True Then
            intSkillGroupID = Request.Form("lstSkillGroup")
        Else
            intSkillGroupID = 0
        End If

        If IsNumeric(Request.Form("lstUser")) = True Then
            intUserID = Request.Form("lstUser")
        Else
            intUserID = 0
        End If

        oCallTemplateDetails.TemplateID = intTemplateID
        oCallTemplateDetails.TemplateName = txtTemplateName.Text
        oCallTemplateDetails.Problem = txtProblem.Text
        oCallTemplateDetails.Description = txtDetails.Value
        oCallTemplateDetails.Solution = txtSolution.Value
        oCallTemplateDetails.UrgencyID = lstUrgency.SelectedItem.Value
        oCallTemplateDetails.RiskID = lstRisk.SelectedItem.Value
        oCallTemplateDetails.ProductTypeID = lstProductType.SelectedItem.Value
        oCallTemplateDetails.ProductID = lstProduct.SelectedItem.Value
        oCallTemplateDetails.ImpactID = lstImpact.SelectedItem.Value
        oCallTemplateDetails.ServiceAreaID = lstServiceArea.SelectedItem.Value
        oCallTemplateDetails.SymptomCodeID = lstSymptomCode.SelectedItem.Value
        oCallTemplateDetails.CauseCodeID = lstCauseCode.SelectedItem.Value
        oCallTemplateDetails.CompanyName = txtCompanyName.Text
        oCallTemplateDetails.JobTitle = txtJobTitle.Text
        ' After a lookup with a null ID the hidden field holds "". IsNumeric rejects that, so the
        ' template stores 0.
        If IsNumeric(txtCompanyID.Value) = True Then
            oCallTemplateDetails.CompanyID = txtCompanyID.Value
        Else
            oCallTemplateDetails.CompanyID = 0
        End If
        If IsNumeric(txtContactID.Value) = True Then
            oCallTemplateDetails.ContactID = txtContactID.Value
        Else
            oCallTemplateDetails.ContactID = 0
        End If
        oCallTemplateDetails.CompanyIDGUID = txtCompanyIDGUID.Value
        oCallTemplateDetails.ContactIDGUID = txtContactIDGUID.Value
        oCallTemplateDetails.FirstName = txtFirstName.Text
        oCallTemplateDetails.LastName = txtLastName.Text
        oCallTemplateDetails.Email = txtEmail.Text
        oCallTemplateDetails.Phone = txtPhone.Text
        oCallTemplateDetails.Division = txtDivision.Text
        oCallTemplateDetails.Department = txtDepartment.Text
        oCallTemplateDetails.Location = txtLocation.Text
        oCallTemplateDetails.Computer = txtComputer.Text
        oCallTemplateDetails.Username = txtUsername.Text
        oCallTemplateDetails.ReqCompanyName = txtReqCompanyName.Text
        oCallTemplateDetails.ReqJobTitle = txtReqJobTitle.Text
        If IsNumeric(txtReqCompanyID.Value) = True Then
            oCallTemplateDetails.ReqCompanyID = txtReqCompanyID.Value
        Else
            oCallTemplateDetails.ReqCompanyID = 0
        End If
        If IsNumeric(txtReqContactID.Value) = True Then
            oCallTemplateDetails.ReqContactID = txtReqContactID.Value
        Else
            oCallTemplateDetails.ReqContactID = 0
        End If
        oCallTemplateDetails.ReqCompanyIDGUID = txtReqCompanyIDGUID.Value
        oCallTemplateDetails.ReqContactIDGUID = txtReqContactIDGUID.Value
        oCallTemplateDetails.ReqFirstName = txtReqFirstName.Text
        oCallTemplateDetails.ReqLastName = txtReqLastName.Text
        oCallTemplateDetails.ReqEmail = txtReqEmail.Text
        oCallTemplateDetails.ReqPhone = txtReqPhone.Text
        oCallTemplateDetails.ReqDivision = txtReqDivision.Text
        oCallTemplateDetails.ReqDepartment = txtReqDepartment.Text
        oCallTemplateDetails.ReqLocation = txtReqLocation.Text
        oCallTemplateDetails.ReqComputer = txtReqComputer.Text
        oCallTemplateDetails.ReqUsername = txtReqUsername.Text
        oCallTemplateDetails.CallTypeID = lstCallType.SelectedItem.Value
        oCallTemplateDetails.ReceivedByID = lstReceivedBy.SelectedItem.Value
        oCallTemplateDetails.PriorityID = lstPriority.Value
        oCallTemplateDetails.QueueID = lstQueue.Value
        oCallTemplateDetails.SkillGroupID = intSkillGroupID
        oCallTemplateDetails.UserID = intUserID
        oCallTemplateDetails.Key1 = intKey1
        oCallTemplateDetails.Key2 = intKey2
        oCallTemplateDetails.Key3 = intKey3

        ' The returned ID replaces the one passed in, and it is what the caller receives.
        intTemplateID = oCallTemplateDetails.SetCallTemplateDetails()

        Return intTemplateID

    End Function

    Public Function Set_ConfirmationCheckboxes() As Boolean

        If oGlobalSettings.NotifyOnOpen = True Then
            cboxNotify1.Checked = True
        Else
            cboxNotify1.Checked = False
        End If

        ' The closed confirmation box is always disabled. Only its label changes with
        ' intEmailRequestors.
        cboxNotify2.Disabled = True

        Select Case intEmailRequestors
            Case 1
                lblcboxNotify1.Text = "Send open confirmation email to primary requestor on log"
                lblcboxNotify2.Text = "Send closed confirmation email to primary requestor on log"
            Case 2
                lblcboxNotify1.Text = "Send open confirmation email to secondary requestor on log"
                lblcboxNotify2.Text = "Send closed confirmation email to secondary requestor on log"
            ' Case 3 and any unlisted value share the same wording.
            Case 3
                lblcboxNotify1.Text = "Send open confirmation email to requestor(s) on log"
                lblcboxNotify2.Text = "Send closed confirmation email to requestor(s) on log"
            Case Else
                lblcboxNotify1.Text = "Send open confirmation email to requestor(s) on log"
                lblcboxNotify2.Text = "Send closed confirmation email to requestor(s) on log"
        End Select

        Return True

    End Function

    ''' <summary>
    ''' The email fields are locked only in mode 2. Any other mode leaves both email boxes editable
    ''' while the other contact fields are locked. Always returns True.
    ''' </summary>
    Public Function Disable_EditClientDetails(ByVal intEditMode As Integer) As Boolean

        txtCompanyName.Enabled = False
        txtJobTitle.Enabled = False
        txtFirstName.Enabled = False
        txtLastName.Enabled = False
        txtPhone.Enabled = False
        txtDivision.Enabled = False
        txtDepartment.Enabled = False
        txtLocation.Enabled = False
        txtComputer.Enabled = False
        txtUsername.Enabled = False
        txtReqCompanyName.Enabled = False
        txtReqJobTitle.Enabled = False
        txtReqFirstName.Enabled = False
        txtReqLastName.Enabled = False
        txtReqPhone.Enabled = False
        txtReqDivision.Enabled = False
        txtReqDepartment.Enabled = False
        txtReqLocation.Enabled = False
        txtReqComputer.Enabled = False
        txtReqUsername.Enabled = False

        If intEditMode = 2 Then
            txtEmail.Enabled = False
            txtReqEmail.Enabled = False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Returns "Not Assigned" when no queue row exists, and "" when the row exists but QueueName is
    ''' null.
    ''' </summary>
    Public Function Get_QueueName(ByVal intQueueID As Integer) As String

        Dim strQName As String = String.Empty

        strQName = "Not Assigned"

        Dim localDatabase As New SqlDatabase(strConnect)
        Dim sdrQueueDetail As SqlDataReader

        Dim oCmd As System.Data.Common.DbCommand = localDatabase.GetSqlStringCommand("SELECT QueueName From tbl_Queues Where QueueID = @QueueID")
        localDatabase.AddInParameter(oCmd, "@QueueID", DbType.Int32, intQueueID)
        sdrQueueDetail = localDatabase.ExecuteReader(oCmd)

        If sdrQueueDetail.Read Then

            If Not IsDBNull(sdrQueueDetail("QueueName")) Then
                strQName = sdrQueueDetail("QueueName")
            Else
                strQName = ""
            End If

        End If

        sdrQueueDetail.Close()
        sdrQueueDetail = Nothing

        Return strQName

    End Function


    Public Function Display_BillingDetails1(objCallDetails As CallDetails) As Boolean
        ' The module is frozen before it is displayed, so it renders read-only.
        If oGlobalSettings.CallBillingReadOnly = True Then
            'Freeze Billing Area
            vBillingModule.SetReadOnly()
        End If

        Return vBillingModule.Display_BillingDetails(objCallDetails, oGlobalSettings)
    End Function

    Public Function Update_BillingDetails1(objCallDetails As CallDetails, intSiteID As Integer) As Boolean
        Return vBillingModule.Update_BillingDetails(0, objCallDetails, oGlobalSettings, intSiteID)
    End Function


    ''' <summary>
    ''' Name of a skill group, "Not Assigned" when there is no such group (as Get_QueueName for queues).
    ''' </summary>
    Public Function Get_SkillGroupName(ByVal intSkillGroupID As Integer) As String
        Dim strSkillGroupName As String = "Not Assigned"

        Dim db As New SqlDatabase(strConnect)
        Dim oCmd As System.Data.Common.DbCommand = db.GetSqlStringCommand("SELECT GroupName From tbl_Groups Where GroupID = @GroupID")
        db.AddInParameter(oCmd, "@GroupID", DbType.Int32, intSkillGroupID)
        Using objDR As IDataReader = db.ExecuteReader(oCmd)
            If objDR.Read() Then
                If Not IsDBNull(objDR("GroupName")) Then
                    strSkillGroupName = CStr(objDR("GroupName"))
                Else
                    strSkillGroupName = ""
                End If
            End If
        End Using

        Return strSkillGroupName
    End Function

    ''' <summary>
    ''' First and last name of a user, "Not Assigned" when there is no such user.
    ''' </summary>
    Public Function Get_UserFullName(ByVal intUserID As Integer) As String
        Dim strUserFullName As String = "Not Assigned"

        Dim db As New SqlDatabase(strConnect)
        Dim oCmd As System.Data.Common.DbCommand = db.GetSqlStringCommand("SELECT FirstName, LastName From tbl_Users Where UserID = @UserID")
        db.AddInParameter(oCmd, "@UserID", DbType.Int32, intUserID)
        Using objDR As IDataReader = db.ExecuteReader(oCmd)
            If objDR.Read() Then
                strUserFullName = ""
                If Not IsDBNull(objDR("FirstName")) Then
                    strUserFullName = CStr(objDR("FirstName"))
                End If
                If Not IsDBNull(objDR("LastName")) Then
                    strUserFullName = strUserFullName & " " & CStr(objDR("LastName"))
                End If
            End If
        End Using

        Return strUserFullName
    End Function

End Class
