' Fills and reads the change-request page's form controls for keys, contact details and templates.
' Key lists cascade: the primary list comes from the queue's key sets, and each lower list is
' filtered by the choices above it. GetKey turns a chosen ID back into its text. Contact boxes are
' filled from a lookup query kept in settings and can then be disabled.
' Set_ChangeRequestTemplateDetails gathers everything posted into oChangeRequestTemplateDetails
' and saves it. Every SQL-building method writes the non-local strSQL, so each call overwrites the
' text left by the one before.
Imports System
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Net.Mail
Imports BelroLor.belroLor
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class manage_changerequest_rich
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills one of three cascading key lists (intKeyLevel 1, 2 or 3) for queue intQueueID and
    ''' preselects intKeyValue when it is non-zero. Level 2 is narrowed by the primary key
    ''' intParent1ID, and level 3 by both intParent1ID and intParent2ID, so lower levels must be
    ''' refilled after an upper choice changes. Only levels 1 to 3 build a query and fill a list.
    ''' The result is always True.
    ''' </summary>
    Public Function Set_KeyList(ByVal intQueueID As Integer, ByVal intKeyLevel As Integer, ByVal intParent1ID As Integer, ByVal intParent2ID As Integer, ByVal intKeyValue As Integer) As Boolean
        Dim intSelectedIndex As Integer = 0
        Dim intCounter As Integer = 0
        Dim strValueField As String = String.Empty
        Dim strTextField As String = String.Empty

        Dim dtrData As SqlDataReader

        ' DISTINCT collapses repeats, since one key ID can sit in many tbl_QueueKeySets rows for a
        ' queue; e.g. two rows sharing PrimaryKeyID 4 but with different SecondaryKeyID give one
        ' level-1 entry.
        Select Case intKeyLevel
            Case 1
                '// Primary Key
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.PrimaryKeyID, tbl_PrimaryKeys.PrimaryKey From tbl_QueueKeySets " _
                & "INNER JOIN tbl_PrimaryKeys ON tbl_QueueKeySets.PrimaryKeyID = tbl_PrimaryKeys.PrimaryKeyID " _
                & "WHERE QueueID = " & intQueueID.ToString() & " Order By PrimaryKey"
                ' strValueField and strTextField name the columns read by the fill loop, so that
                ' loop is the same for every level.
                strValueField = "PrimaryKeyID"
                strTextField = "PrimaryKey"
            ' Secondary keys are limited to those paired with the chosen primary key; with
            ' intParent1ID 0, only rows stored with PrimaryKeyID 0 match.
            Case 2
                '// Secondary Key
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.SecondaryKeyID, tbl_SecondaryKeys.SecondaryKey From tbl_QueueKeySets " _
                & "INNER JOIN tbl_SecondaryKeys ON tbl_QueueKeySets.SecondaryKeyID = tbl_SecondaryKeys.SecondaryKeyID " _
                & "WHERE QueueID = " & intQueueID.ToString() & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString() & " Order By SecondaryKey"
                strValueField = "SecondaryKeyID"
                strTextField = "SecondaryKey"
            ' Tertiary keys must match both parents; with no secondary choice (0), only rows
            ' stored with SecondaryKeyID 0 are listed.
            Case 3
                '// Tertiary Key
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.TertiaryKeyID, tbl_TertiaryKeys.TertiaryKey From tbl_QueueKeySets " _
                & "INNER JOIN tbl_TertiaryKeys ON tbl_QueueKeySets.TertiaryKeyID = tbl_TertiaryKeys.TertiaryKeyID " _
                & "WHERE QueueID = " & intQueueID.ToString() & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString() & " AND tbl_QueueKeySets.SecondaryKeyID = " & intParent2ID.ToString() & " Order By TertiaryKey"
                strValueField = "TertiaryKeyID"
                strTextField = "TertiaryKey"
        End Select

        ' One reader serves whichever list the second Select Case picks; it is opened before that
        ' choice and closed after it.
        dtrData = (New SqlDatabase(strConnect)).ExecuteReader(CommandType.Text, strSQL)
        intCounter = 0
        Select Case intKeyLevel
            Case 1
                '// Primary Key
                lstKey1.Items.Clear()

                ' The placeholder has value "0", so a posted 0 means no key was chosen.
                ' Set_ChangeRequestTemplateDetails also stores 0 for a missing or non-numeric key.
                lstKey1.Items.Add(New ListItem("{ Select Below }", "0"))

                Do While dtrData.Read
                    intCounter = intCounter + 1
                    lstKey1.Items.Add(New ListItem((CType(dtrData.Item(strTextField), String)), CType(dtrData.Item(strValueField), String)))
                Loop
                lstKey1.DataBind()

                If intKeyValue <> 0 Then
                    ' Example: with items "0", "3" and "7" and intKeyValue 7, FindByValue returns
                    ' the third item and IndexOf gives 2. If the key is not in the queue's set,
                    ' FindByValue returns Nothing, IndexOf gives -1 and the selection is left
                    ' unchanged.
                    intSelectedIndex = lstKey1.Items.IndexOf(lstKey1.Items.FindByValue(intKeyValue.ToString()))
                    If intSelectedIndex <> -1 Then
                        lstKey1.SelectedIndex = intSelectedIndex
                    End If
                End If
            Case 2
                '// Secondary Key
                lstKey2.Items.Clear()

                lstKey2.Items.Add(New ListItem("{ Select Below }", "0"))

                Do While dtrData.Read
                    intCounter = intCounter + 1
                    lstKey2.Items.Add(New ListItem((CType(dtrData.Item(strTextField), String)), CType(dtrData.Item(strValueField), String)))
                Loop

                If intKeyValue <> 0 Then
                    intSelectedIndex = lstKey2.Items.IndexOf(lstKey2.Items.FindByValue(intKeyValue.ToString()))
                    If intSelectedIndex <> -1 Then
                        lstKey2.SelectedIndex = intSelectedIndex
                    End If
                End If
            Case 3
                '// Tertiary Key
                lstKey3.Items.Clear()

                lstKey3.Items.Add(New ListItem("{ Select Below }", "0"))

                Do While dtrData.Read
                    intCounter = intCounter + 1
                    lstKey3.Items.Add(New ListItem((CType(dtrData.Item(strTextField), String)), CType(dtrData.Item(strValueField), String)))
                Loop

                If intKeyValue <> 0 Then
                    intSelectedIndex = lstKey3.Items.IndexOf(lstKey3.Items.FindByValue(intKeyValue.ToString()))
                    If intSelectedIndex <> -1 Then
                        lstKey3.SelectedIndex = intSelectedIndex
                    End If
                End If
        End Select

        dtrData.Close()
        dtrData = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Returns the display text for a key ID at the given level. It returns "Unassigned" when
    ''' intKeyID is 0 or no row matches. Example: GetKey(2, 5) reads SecondaryKey from
    ''' tbl_SecondaryKeys where SecondaryKeyID is 5. Only levels 1 to 3 are mapped to a table.
    ''' </summary>
    Public Function GetKey(ByVal intKeyLevel As Integer, ByVal intKeyID As Integer) As String
        Dim strKey As String = String.Empty
        Dim strFieldName As String = String.Empty
        Dim dtrData As SqlDataReader

        strKey = "Unassigned"

        If intKeyID <> 0 Then
            Select Case intKeyLevel
                Case 1
                    strSQL = "SELECT PrimaryKey FROM tbl_PrimaryKeys WHERE PrimaryKeyID = " & intKeyID.ToString
                    strFieldName = "PrimaryKey"
                Case 2
                    strSQL = "SELECT SecondaryKey FROM tbl_SecondaryKeys WHERE SecondaryKeyID = " & intKeyID.ToString
                    strFieldName = "SecondaryKey"
                Case 3
                    strSQL = "SELECT TertiaryKey FROM tbl_TertiaryKeys WHERE TertiaryKeyID = " & intKeyID.ToString
                    strFieldName = "TertiaryKey"
            End Select

            dtrData = (New SqlDatabase(strConnect)).ExecuteReader(CommandType.Text, strSQL)
            ' Only the first row is read. A NULL in the key column would make CStr throw.
            If dtrData.Read Then
                strKey = CStr(dtrData.Item(strFieldName))
            End If
            dtrData.Close()
            dtrData = Nothing
        End If

        Return strKey
    End Function


    ''' <summary>
    ''' Fills the contact text boxes and hidden ID fields. When blnVelveRexLookup is True, it runs
    ''' the configured lookup query against the oGlobalSettings.CRMDSN database and reads the first
    ''' row; otherwise every contact box is cleared. Returns True only when a row was read and no
    ''' exception ended the outer Try.
    ''' </summary>
    Public Function Set_ContactDetails(ByVal blnVelveRexLookup As Boolean, ByVal strCompanyIDGUID As String, ByVal strContactIDGUID As String) As Boolean
        Dim dtrData As SqlDataReader

        Dim strCompanyID As String = "0"
        Dim strContactID As String = "0"
        Dim strCompanyName As String = String.Empty
        Dim strFirstName As String = String.Empty
        Dim strLastName As String = String.Empty
        Dim strEmail As String = String.Empty
        Dim strPhoneNumber As String = String.Empty
        Dim strDivision As String = String.Empty
        Dim strDepartment As String = String.Empty
        Dim strLocation As String = String.Empty
        Dim strComputer As String = String.Empty
        Dim strUsername As String = String.Empty
        Dim strJobTitle As String = String.Empty

        Dim dbsVelveRex As SqlDatabase
        Dim blnFound As Boolean = False

        Try
            ' Any exception from here on, including while building the database object, skips the
            ' GUID hidden-field assignments below and leaves blnFound False.
            dbsVelveRex = New SqlDatabase(oGlobalSettings.CRMDSN)

            blnFound = False

            If blnVelveRexLookup = True Then
                '// VelveRex
                strSQL = oGlobalSettings.VelveRexContactLookupQuery

                ' The query text comes from settings and holds [COMPANYID] and [CONTACTID] tokens.
                ' Replace with start 1 and count -1 substitutes every occurrence, matching the
                ' token case-insensitively. Single quotes in the GUIDs are doubled first, e.g.
                ' ab'c becomes ab''c, so a value placed inside a quoted SQL literal keeps that
                ' literal closed.
                strSQL = Replace(strSQL, "[COMPANYID]", Replace(strCompanyIDGUID, "'", "''"), 1, -1, CompareMethod.Text)
                strSQL = Replace(strSQL, "[CONTACTID]", Replace(strContactIDGUID, "'", "''"), 1, -1, CompareMethod.Text)

                ' strSQL is assigned above only when blnVelveRexLookup is True.
                dtrData = dbsVelveRex.ExecuteReader(CommandType.Text, strSQL)
                ' Only the first row counts. blnFound is set before the columns are read, so a row
                ' whose columns cannot be read still reports success.
                If dtrData.Read Then
                    blnFound = True

                    ' Each column is read in its own Try with an empty Catch, so a column missing
                    ' from the configured query leaves only that field empty and the rest are
                    ' still read; NULL becomes "". CField1 to CField11 map in order to company
                    ' name, first name, last name, email, phone, division, department, location,
                    ' computer, username and job title.
                    Try
                        If IsDBNull(dtrData.Item("CField1")) = False Then
                            strCompanyName = CStr(dtrData.Item("CField1"))
                        Else
                            strCompanyName = ""
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        If IsDBNull(dtrData.Item("CField2")) = False Then
                            strFirstName = CStr(dtrData.Item("CField2"))
                        Else
                            strFirstName = ""
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        If IsDBNull(dtrData.Item("CField3")) = False Then
                            strLastName = CStr(dtrData.Item("CField3"))
                        Else
                            strLastName = ""
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        If IsDBNull(dtrData.Item("CField4")) = False Then
                            strEmail = CStr(dtrData.Item("CField4"))
                        Else
                            strEmail = ""
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        If IsDBNull(dtrData.Item("CField5")) = False Then
                            strPhoneNumber = CStr(dtrData.Item("CField5"))
                        Else
                            strPhoneNumber = ""
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        If IsDBNull(dtrData.Item("CField6")) = False Then
                            strDivision = CStr(dtrData.Item("CField6"))
                        Else
                            strDivision = ""
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        If IsDBNull(dtrData.Item("CField7")) = False Then
                            strDepartment = CStr(dtrData.Item("CField7"))
                        Else
                            strDepartment = ""
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        If IsDBNull(dtrData.Item("CField8")) = False Then
                            strLocation = CStr(dtrData.Item("CField8"))
                        Else
                            strLocation = ""
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        If IsDBNull(dtrData.Item("CField9")) = False Then
                            strComputer = CStr(dtrData.Item("CField9"))
                        Else
                            strComputer = ""
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        If IsDBNull(dtrData.Item("CField10")) = False Then
                            strUsername = CStr(dtrData.Item("CField10"))
                        Else
                            strUsername = ""
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        If IsDBNull(dtrData.Item("CField11")) = False Then
                            strJobTitle = CStr(dtrData.Item("CField11"))
                        Else
                            strJobTitle = ""
                        End If
                    Catch ex As Exception
                    End Try
                End If
                dtrData.Close()
                dtrData = Nothing
            End If

            ' The GUIDs are kept in hidden fields so that Set_ChangeRequestTemplateDetails later
            ' saves them as CompanyIDGUID and ContactIDGUID.
            txtCompanyIDGUID.Value = strCompanyIDGUID
            txtContactIDGUID.Value = strContactIDGUID
        Catch ex As Exception
            blnFound = False
        End Try

        ' The numeric company and contact IDs are always written as "0", whatever the lookup
        ' finds.
        txtCompanyID.Value = strCompanyID
        txtContactID.Value = strContactID

        ' The requestor IDs are reset to "0", while the requestor text boxes keep their current
        ' contents.
        txtReqCompanyID.Value = "0"
        txtReqContactID.Value = "0"

        txtCompanyName.Text = strCompanyName
        txtJobTitle.Text = strJobTitle

        txtFirstName.Text = strFirstName
        txtLastName.Text = strLastName
        txtEmail.Text = strEmail
        txtPhone.Text = strPhoneNumber
        txtDivision.Text = strDivision
        txtDepartment.Text = strDepartment
        txtLocation.Text = strLocation
        txtComputer.Text = strComputer
        txtUsername.Text = strUsername

        Return blnFound

    End Function

    ''' <summary>
    ''' Disables every contact and requestor text box except the two email boxes, which are disabled
    ''' only when intEditMode is 2. Nothing is re-enabled here, so in other modes the email boxes
    ''' keep their current state. Always returns True.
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
    ''' Writes intStatus into ChangeRequestLocked for one change request. It returns True whether or
    ''' not a row matched. Database errors are not caught here, so they reach the caller.
    ''' </summary>
    Public Function Lock_Unlock_ChangeRequest(ByVal intChangeRequestID As Integer, ByVal intStatus As Integer) As Boolean
        Dim DataHelper As New SqlDatabase(strConnect)

        '// Lock call
        strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = " & intStatus.ToString & " " _
        & "WHERE ChangeRequestID = " & intChangeRequestID.ToString()

        DataHelper.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True
    End Function

    ''' <summary>
    ''' Copies every form field into oChangeRequestTemplateDetails and saves it through
    ''' SetChangeRequestTemplateDetails. It returns that call's result rather than the ID passed in.
    ''' A template ID of -99 is passed on as 0.
    ''' </summary>
    Public Function Set_ChangeRequestTemplateDetails(ByVal intTemplateID As Integer) As Integer
        Dim strFormattedDate As String = String.Empty
        Dim intTime As Integer = 0

        If intTemplateID = -99 Then
            intTemplateID = 0
        End If

        '// Retrieve values from form
        If IsNumeric(Request.Form("lstKey1")) = True Then
            intKey1 = CInt(Request.Form("lstKey1"))
        Else
            intKey1 = 0
        End If
        If IsNumeric(Request.Form("lstKey2")) = True Then
            intKey2 = CInt(Request.Form("lstKey2"))
        Else
            intKey2 = 0
        End If
        If IsNumeric(Request.Form("lstKey3")) = True Then
            intKey3 = CInt(Request.Form("lstKey3"))
        Else
            intKey3 = 0
        End If
        If IsNumeric(Request.Form("lstSkillGroup")) = True Then
            intSkillGroupID = CInt(Request.Form("lstSkillGroup"))
        Else
            intSkillGroupID = 0
        End If
        If IsNumeric(Request.Form("lstUser")) = True Then
            intUserID = CInt(Request.Form("lstUser"))
        Else
            intUserID = 0
        End If

        oChangeRequestTemplateDetails.TemplateID = intTemplateID
        oChangeRequestTemplateDetails.TemplateName = txtTemplateName.Text
        oChangeRequestTemplateDetails.ChangeRequest = txtChangeRequest.Text
        oChangeRequestTemplateDetails.Description = txtDetails.Value

        oChangeRequestTemplateDetails.CompanyName = txtCompanyName.Text
        oChangeRequestTemplateDetails.JobTitle = txtJobTitle.Text

        ' Hidden fields come back as strings. Anything non-numeric, including an empty value, is
        ' stored as 0 instead of throwing.
        If IsNumeric(txtCompanyID.Value) = True Then
            oChangeRequestTemplateDetails.CompanyID = CInt(txtCompanyID.Value)
        Else
            oChangeRequestTemplateDetails.CompanyID = 0
        End If

        If IsNumeric(txtContactID.Value) = True Then
            oChangeRequestTemplateDetails.ContactID = CInt(txtContactID.Value)
        Else
            oChangeRequestTemplateDetails.ContactID = 0
        End If

        oChangeRequestTemplateDetails.CompanyIDGUID = txtCompanyIDGUID.Value
        oChangeRequestTemplateDetails.ContactIDGUID = txtContactIDGUID.Value

        oChangeRequestTemplateDetails.FirstName = txtFirstName.Text
        oChangeRequestTemplateDetails.LastName = txtLastName.Text
        oChangeRequestTemplateDetails.Email = txtEmail.Text
        oChangeRequestTemplateDetails.Phone = txtPhone.Text
        oChangeRequestTemplateDetails.Division = txtDivision.Text
        oChangeRequestTemplateDetails.Department = txtDepartment.Text
        oChangeRequestTemplateDetails.Location = txtLocation.Text
        oChangeRequestTemplateDetails.Computer = txtComputer.Text
        oChangeRequestTemplateDetails.Username = txtUsername.Text

        oChangeRequestTemplateDetails.ReqCompanyName = txtReqCompanyName.Text
        oChangeRequestTemplateDetails.ReqJobTitle = txtReqJobTitle.Text

        If IsNumeric(txtReqCompanyID.Value) = True Then
            oChangeRequestTemplateDetails.ReqCompanyID = CInt(txtReqCompanyID.Value)
        Else
            oChangeRequestTemplateDetails.ReqCompanyID = 0
        End If

        If IsNumeric(txtReqContactID.Value) = True Then
            oChangeRequestTemplateDetails.ReqContactID = CInt(txtReqContactID.Value)
        Else
            oChangeRequestTemplateDetails.ReqContactID = 0
        End If

        oChangeRequestTemplateDetails.ReqCompanyIDGUID = txtReqCompanyIDGUID.Value
        oChangeRequestTemplateDetails.ReqContactIDGUID = txtReqContactIDGUID.Value

        oChangeRequestTemplateDetails.ReqFirstName = txtReqFirstName.Text
        oChangeRequestTemplateDetails.ReqLastName = txtReqLastName.Text
        oChangeRequestTemplateDetails.ReqEmail = txtReqEmail.Text
        oChangeRequestTemplateDetails.ReqPhone = txtReqPhone.Text
        oChangeRequestTemplateDetails.ReqDivision = txtReqDivision.Text
        oChangeRequestTemplateDetails.ReqDepartment = txtReqDepartment.Text
        oChangeRequestTemplateDetails.ReqLocation = txtReqLocation.Text
        oChangeRequestTemplateDetails.ReqComputer = txtReqComputer.Text
        oChangeRequestTemplateDetails.ReqUsername = txtReqUsername.Text

        ' These lists are converted without a check. A list with no selected item makes
        ' SelectedItem Nothing and the line throws, and a non-numeric value makes CInt throw, so
        ' the save never happens.
        oChangeRequestTemplateDetails.ChangeRequestTypeID = CInt(lstChangeRequestType.SelectedItem.Value)
        oChangeRequestTemplateDetails.ReceivedByID = CInt(lstReceivedBy.SelectedItem.Value)

        ' lstPriority and lstQueue are read through Value rather than SelectedItem, but the same
        ' unchecked CInt conversion applies.
        oChangeRequestTemplateDetails.PriorityID = CInt(lstPriority.Value)
        oChangeRequestTemplateDetails.QueueID = CInt(lstQueue.Value)
        oChangeRequestTemplateDetails.SkillGroupID = intSkillGroupID
        oChangeRequestTemplateDetails.UserID = intUserID
        oChangeRequestTemplateDetails.Key1 = intKey1
        oChangeRequestTemplateDetails.Key2 = intKey2
        oChangeRequestTemplateDetails.Key3 = intKey3

        oChangeRequestTemplateDetails.UrgencyID = CInt(lstUrgency.SelectedItem.Value)
        oChangeRequestTemplateDetails.Urgency = lstUrgency.SelectedItem.Text

        oChangeRequestTemplateDetails.RiskID = CInt(lstRisk.SelectedItem.Value)
        oChangeRequestTemplateDetails.Risk = lstRisk.SelectedItem.Text

        oChangeRequestTemplateDetails.ProductTypeID = CInt(lstProductType.SelectedItem.Value)
        oChangeRequestTemplateDetails.ProductType = lstProductType.SelectedItem.Text
        oChangeRequestTemplateDetails.ProductID = CInt(lstProduct.SelectedItem.Value)
        oChangeRequestTemplateDetails.Product = lstProduct.SelectedItem.Text

        oChangeRequestTemplateDetails.ImpactID = CInt(lstImpact.SelectedItem.Value)
        oChangeRequestTemplateDetails.Impact = lstImpact.SelectedItem.Text

        oChangeRequestTemplateDetails.ServiceAreaID = CInt(lstServiceArea.SelectedItem.Value)
        oChangeRequestTemplateDetails.ServiceArea = lstServiceArea.SelectedItem.Text

        oChangeRequestTemplateDetails.SymptomCodeID = CInt(lstSymptomCode.SelectedItem.Value)
        oChangeRequestTemplateDetails.SymptomCode = lstSymptomCode.SelectedItem.Text

        oChangeRequestTemplateDetails.CauseCodeID = CInt(lstCauseCode.SelectedItem.Value)
        oChangeRequestTemplateDetails.CauseCode = lstCauseCode.SelectedItem.Text

        ' Each date is trimmed and passed through oDateFormat.CorrectFormat. If the result is not
        ' a valid date, the property gets Nothing, so a blank or malformed box clears that date on
        ' the template.
        strFormattedDate = oDateFormat.CorrectFormat(Trim(txtCRPlanStart.Text), True)
        If IsDate(strFormattedDate) = True Then
            oChangeRequestTemplateDetails.PlanStart = CDate(strFormattedDate)
        Else
            oChangeRequestTemplateDetails.PlanStart = Nothing
        End If

        strFormattedDate = oDateFormat.CorrectFormat(Trim(txtCRPlanEnd.Text), True)
        If IsDate(strFormattedDate) = True Then
            oChangeRequestTemplateDetails.PlanEnd = CDate(strFormattedDate)
        Else
            oChangeRequestTemplateDetails.PlanEnd = Nothing
        End If

        strFormattedDate = oDateFormat.CorrectFormat(Trim(txtCRActualStart.Text), True)
        If IsDate(strFormattedDate) = True Then
            oChangeRequestTemplateDetails.ActualStart = CDate(strFormattedDate)
        Else
            oChangeRequestTemplateDetails.ActualStart = Nothing
        End If

        strFormattedDate = oDateFormat.CorrectFormat(Trim(txtCRActualEnd.Text), True)
        If IsDate(strFormattedDate) = True Then
            oChangeRequestTemplateDetails.ActualEnd = CDate(strFormattedDate)
        Else
            oChangeRequestTemplateDetails.ActualEnd = Nothing
        End If

        '// Calculate estimated time in seconds
        intTime = 0
        ' Hours, minutes and seconds are summed into one seconds value; e.g. 1, 30 and 15 give
        ' 3600 + 1800 + 15 = 5415. IsNumeric accepts decimals and CInt rounds them, so "1.5" hours
        ' becomes 2 and adds 7200. Non-numeric boxes add nothing. Hours above 596523 overflow
        ' Integer and throw.
        If IsNumeric(txtCREstimatedHour.Value) = True Then
            intTime = intTime + (CInt(txtCREstimatedHour.Value) * 3600)
        End If
        If IsNumeric(txtCREstimatedMin.Value) = True Then
            intTime = intTime + (CInt(txtCREstimatedMin.Value) * 60)
        End If
        If IsNumeric(txtCREstimatedSec.Value) = True Then
            intTime = intTime + CInt(txtCREstimatedSec.Value)
        End If
        oChangeRequestTemplateDetails.EstimatedTime = intTime

        '// Calculate actual time in seconds
        intTime = 0
        ' The actual time uses the same conversion as the estimate. intTime is reset to 0 first so
        ' the two totals do not mix.
        If IsNumeric(txtCRActualHour.Value) = True Then
            intTime = intTime + (CInt(txtCRActualHour.Value) * 3600)
        End If
        If IsNumeric(txtCRActualMin.Value) = True Then
            intTime = intTime + (CInt(txtCRActualMin.Value) * 60)
        End If
        If IsNumeric(txtCRActualSec.Value) = True Then
            intTime = intTime + CInt(txtCRActualSec.Value)
        End If
        oChangeRequestTemplateDetails.ActualTime = intTime

        ' Unlike the other fields, a non-numeric cost keeps whatever EstimatedCost or ActualCost
        ' the object already held instead of setting 0.
        If IsNumeric(txtCREstimatedCost.Value) = True Then
            oChangeRequestTemplateDetails.EstimatedCost = CDec(txtCREstimatedCost.Value)
        End If
        If IsNumeric(txtCRActualCost.Value) = True Then
            oChangeRequestTemplateDetails.ActualCost = CDec(txtCRActualCost.Value)
        End If

        oChangeRequestTemplateDetails.BusinessImpactAnalysis = txtABusinessImpactAnalysis.Value
        oChangeRequestTemplateDetails.BusinessProductivityLoss = txtAProductivityLoss.Text
        oChangeRequestTemplateDetails.TechnicalResources = txtATechnicalResources.Value

        oChangeRequestTemplateDetails.JustificationCodeID = CInt(lstJustificationCode.SelectedItem.Value)
        oChangeRequestTemplateDetails.JustificationCode = lstJustificationCode.SelectedItem.Text
        oChangeRequestTemplateDetails.Justification = txtJustification.Value

        oChangeRequestTemplateDetails.PostImplementationReview = txtPostImplementationReview.Value

        ' The save is the last step, so every property above must be set before it runs.
        intTemplateID = oChangeRequestTemplateDetails.SetChangeRequestTemplateDetails()

        Return intTemplateID
    End Function

    ''' <summary>
    ''' Sets the open-confirmation checkbox from oGlobalSettings.NotifyOnOpen. The label is worded
    ''' by intEmailRequestors: 1 names the primary requestor, 2 the secondary, and 3 or any other
    ''' value all requestors. Always returns True.
    ''' </summary>
    Public Function Set_ConfirmationCheckboxes() As Boolean

        If oGlobalSettings.NotifyOnOpen = True Then
            cboxNotify1.Checked = True
        Else
            cboxNotify1.Checked = False
        End If

        '// Primary email
        Select Case intEmailRequestors
            Case 1
                '// Prim
                lblcboxNotify1.Text = "Send open confirmation email to primary requestor on log"
            Case 2
                '// Sec
                lblcboxNotify1.Text = "Send open confirmation email to secondary requestor on log"
            Case 3
                '// All
                lblcboxNotify1.Text = "Send open confirmation email to requestor(s) on log"
            Case Else
                lblcboxNotify1.Text = "Send open confirmation email to requestor(s) on log"
        End Select

        Return True
    End Function
End Class
