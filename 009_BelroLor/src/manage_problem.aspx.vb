' Code-behind for the problem management page. It fills three cascading key lists from the queue's
' key sets and looks up display text for keys, solution types and queues. It loads contact details
' from the CRM database through a configured lookup query, and moves problem template data between
' the form controls and oProblemTemplateDetails in both directions. The methods share page-level
' state such as strSQL, strConnect, oGlobalSettings, oProblemTemplateDetails and the
' intKey1/intKey2/intKey3 fields. When a template is loaded, the key lists must be filled in order
' from level 1 to level 3, because each lower level is filtered by the keys chosen above it.
Option Compare Text

Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Net.Mail
Imports System.Web
Imports System.Web.Mail
Imports System.Drawing
Imports System.Linq

Partial Public Class manage_problem_rich
    Inherits System.Web.UI.Page

#Region "Functions/Subs"

    ''' <summary>
    ''' Fills one key dropdown for a queue. intKeyLevel 1, 2 or 3 picks lstKey1, lstKey2 or lstKey3.
    ''' Level 2 rows are filtered by intParent1ID, and level 3 rows by both intParent1ID and
    ''' intParent2ID. The list is cleared, given a "{ Select Below }" item with value "0", and then
    ''' filled with the query rows. For any other level no list is changed. The function always
    ''' returns True.
    ''' </summary>
    Function Set_KeyList(intQueueID As Integer, intKeyLevel As Integer, intParent1ID As Integer, intParent2ID As Integer, intKeyValue As Integer) As Boolean

        Dim drpSLA As SqlDataReader
        Dim intCount As Integer = 0
        Dim i As Integer = 0
        Dim strKeyIDField As String = String.Empty
        Dim strKeyField As String = String.Empty

        ' Example: level 3 with queue 5 and parents 2 and 7 returns the tertiary keys from key-set
        ' rows whose QueueID is 5, PrimaryKeyID is 2 and SecondaryKeyID is 7, sorted by key name.
        Select Case intKeyLevel
            Case 1
                ' DISTINCT is needed because the same primary key can appear in several key-set
                ' rows of one queue, once for each secondary or tertiary combination under it.
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.PrimaryKeyID, tbl_PrimaryKeys.PrimaryKey From tbl_QueueKeySets INNER JOIN tbl_PrimaryKeys ON tbl_QueueKeySets.PrimaryKeyID = tbl_PrimaryKeys.PrimaryKeyID WHERE QueueID = " & intQueueID.ToString & " Order By PrimaryKey"
                strKeyIDField = "PrimaryKeyID"
                strKeyField = "PrimaryKey"
            Case 2
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.SecondaryKeyID, tbl_SecondaryKeys.SecondaryKey From tbl_QueueKeySets INNER JOIN tbl_SecondaryKeys ON tbl_QueueKeySets.SecondaryKeyID = tbl_SecondaryKeys.SecondaryKeyID WHERE QueueID = " & intQueueID.ToString & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString & " Order By SecondaryKey"
                strKeyIDField = "SecondaryKeyID"
                strKeyField = "SecondaryKey"
            Case 3
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.TertiaryKeyID, tbl_TertiaryKeys.TertiaryKey From tbl_QueueKeySets INNER JOIN tbl_TertiaryKeys ON tbl_QueueKeySets.TertiaryKeyID = tbl_TertiaryKeys.TertiaryKeyID " & _
                         "WHERE QueueID = " & intQueueID.ToString & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString & " AND tbl_QueueKeySets.SecondaryKeyID = " & intParent2ID.ToString & " Order By TertiaryKey"
                strKeyIDField = "TertiaryKeyID"
                strKeyField = "TertiaryKey"
        End Select

        ' The reader opened here is shared by all three list branches below and is closed only
        ' after whichever branch ran.
        Dim db1 = New SqlDatabase(strConnect)
        drpSLA = db1.ExecuteReader(CommandType.Text, strSQL)

        i = 0
        Select Case intKeyLevel
            Case 1
                lstKey1.Items.Clear()
                ' The placeholder's value "0" matches the 0 that the template code stores when no
                ' key is chosen, so an unset key leaves this item selected.
                lstKey1.Items.Add(New System.Web.UI.WebControls.ListItem("{ Select Below }", "0"))

                Do While drpSLA.Read
                    i = i + 1
                    ' Each item's text comes from the key name column and its value from the key
                    ' ID column, both chosen by the level above.
                    lstKey1.Items.Add(New System.Web.UI.WebControls.ListItem(drpSLA(strKeyField), drpSLA(strKeyIDField)))
                Loop

                lstKey1.DataBind()

                ' A nonzero Integer converts to True, so a key value of 0 skips the lookup.
                ' FindByValue returns Nothing for a value not in the list, which makes IndexOf
                ' give -1 and leaves the placeholder selected.
                If intKeyValue Then
                    intCount = lstKey1.Items.IndexOf(lstKey1.Items.FindByValue(intKeyValue.ToString))

                    If intCount <> -1 Then
                        lstKey1.SelectedIndex = intCount
                    End If
                End If

            Case 2
                ' Same fill-and-preselect pattern as level 1, but the rows are already limited to
                ' the chosen primary key.
                lstKey2.Items.Clear()
                lstKey2.Items.Add(New System.Web.UI.WebControls.ListItem("{ Select Below }", "0"))

                Do While drpSLA.Read
                    i = i + 1
                    lstKey2.Items.Add(New System.Web.UI.WebControls.ListItem(drpSLA(strKeyField), drpSLA(strKeyIDField)))
                Loop

                If intKeyValue Then
                    intCount = lstKey2.Items.IndexOf(lstKey2.Items.FindByValue(intKeyValue.ToString))

                    If intCount <> -1 Then
                        lstKey2.SelectedIndex = intCount
                    End If
                End If

            Case 3
                ' Same pattern again, with the rows limited to the chosen primary and secondary
                ' keys.
                lstKey3.Items.Clear()
                lstKey3.Items.Add(New System.Web.UI.WebControls.ListItem("{ Select Below }", "0"))

                Do While drpSLA.Read
                    i = i + 1
                    lstKey3.Items.Add(New System.Web.UI.WebControls.ListItem(drpSLA(strKeyField), drpSLA(strKeyIDField)))
                Loop

                If intKeyValue Then
                    intCount = lstKey3.Items.IndexOf(lstKey3.Items.FindByValue(intKeyValue.ToString))

                    If intCount <> -1 Then
                        lstKey3.SelectedIndex = intCount
                    End If
                End If

        End Select

        drpSLA.Close()
        drpSLA = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Returns the display name for a key ID at level 1, 2 or 3. It returns "Unassigned" when the
    ''' ID is 0 or when no row matches. Example: GetKey(2, 14) reads SecondaryKey from the
    ''' tbl_SecondaryKeys row with ID 14.
    ''' </summary>
    Function GetKey(intKeyLevel As Integer, intKeyID As Integer) As String

        Dim drpKeys As SqlDataReader
        Dim strReturn As String = String.Empty
        Dim strKeyField As String = String.Empty

        strReturn = "Unassigned"

        ' Nonzero check: an ID of 0 means no key, so no query runs and "Unassigned" is returned.
        If intKeyID Then
            Select Case intKeyLevel
                Case 1
                    strSQL = "SELECT PrimaryKey FROM tbl_PrimaryKeys WHERE PrimaryKeyID = " & intKeyID.ToString
                    strKeyField = "PrimaryKey"
                Case 2
                    strSQL = "SELECT SecondaryKey FROM tbl_SecondaryKeys WHERE SecondaryKeyID = " & intKeyID.ToString
                    strKeyField = "SecondaryKey"
                Case 3
                    strSQL = "SELECT TertiaryKey FROM tbl_TertiaryKeys WHERE TertiaryKeyID = " & intKeyID.ToString
                    strKeyField = "TertiaryKey"
            End Select

            Dim db1 = New SqlDatabase(strConnect)
            drpKeys = db1.ExecuteReader(CommandType.Text, strSQL)

            If drpKeys.Read Then
                ' Only the first row is read. The ID columns are looked up by exact ID, so at most
                ' one match is expected.
                strReturn = drpKeys.Item(strKeyField)
            End If

            drpKeys.Close()
            drpKeys = Nothing
        End If

        Return strReturn

    End Function

    ''' <summary>
    ''' Returns SolutionTypeText for the given ID, or "Unassigned" if no row matches. Unlike GetKey
    ''' there is no zero check, so an ID of 0 still queries the table.
    ''' </summary>
    Function GetSolutionType(intSolutionTypeID As Integer) As String

        Dim drpSolType As SqlDataReader
        Dim strReturn As String = String.Empty

        strReturn = "Unassigned"

        Dim db1 = New SqlDatabase(strConnect)
        strSQL = "SELECT SolutionTypeText FROM tbl_SolutionTypes WHERE SolutionTypeID = " & intSolutionTypeID.ToString
        drpSolType = db1.ExecuteReader(CommandType.Text, strSQL)

        If drpSolType.Read Then
            strReturn = drpSolType.Item("SolutionTypeText")
        End If

        drpSolType.Close()
        drpSolType = Nothing

        Return strReturn

    End Function

    ''' <summary>
    ''' Loads one contact from the CRM database into the primary contact textboxes. When
    ''' blnVelveRexLookup is True it runs the lookup query from the global settings, binding the
    ''' company and contact GUIDs as parameters. It returns True only if a row was read without an
    ''' exception. Whatever happens, the numeric company, contact and requestor IDs are reset to "0"
    ''' and the textboxes are overwritten.
    ''' </summary>
    Function Set_ContactDetails(blnVelveRexLookup As Boolean, strCompanyIDGUID As String, strContactIDGUID As String) As Boolean

        Dim strCompanyID As String = "0"
        Dim strContactID As String = "0"
        Dim strCompanyName As String = String.Empty
        Dim strFirstName As String = String.Empty
        Dim strLastName As String = String.Empty
        Dim strEmail As String = String.Empty
        Dim strPhone As String = String.Empty
        Dim strDivision As String = String.Empty
        Dim strDepartment As String = String.Empty
        Dim strLocation As String = String.Empty
        Dim strComputer As String = String.Empty
        Dim strUsername As String = String.Empty
        Dim strJobTitle As String = String.Empty
        Dim blnCoInfo As Boolean = False

        Try

            Dim db2 = New SqlDatabase(oGlobalSettings.CRMDSN)

            blnCoInfo = False

            ' The configured query marks where the GUIDs go with [COMPANYID] and [CONTACTID].
            ' These are rewritten into named parameters, so the values are bound rather than
            ' pasted into the SQL text.
            If blnVelveRexLookup Then
                strSQL = oGlobalSettings.VelveRexContactLookupQuery
                strSQL = BindPlaceholder(strSQL, "[COMPANYID]", "@CompanyIDGUID")
                strSQL = BindPlaceholder(strSQL, "[CONTACTID]", "@ContactIDGUID")
            Else
                ' This query returns no rows, so the read below finds nothing. The shared path
                ' then leaves every field empty and the function returns False.
                strSQL = "SELECT NULL WHERE 1 = 0"
            End If

            Dim cmdData As System.Data.Common.DbCommand = db2.GetSqlStringCommand(strSQL)

            If blnVelveRexLookup Then
                ' A Nothing GUID is sent as an empty string, so the parameter always carries a
                ' value.
                db2.AddInParameter(cmdData, "@CompanyIDGUID", DbType.String, If(strCompanyIDGUID, String.Empty))
                db2.AddInParameter(cmdData, "@ContactIDGUID", DbType.String, If(strContactIDGUID, String.Empty))
            End If

            Dim drpData As IDataReader = db2.ExecuteReader(cmdData)

            If drpData.Read Then

                blnCoInfo = True

                ' Each column is read in its own Try, so a column missing from the configured
                ' query leaves only that field empty while the rest still load.
                Try
                    If Not IsDBNull(drpData("CField1")) Then
                        ' CField1 through CField11 map in order to company name, first name, last
                        ' name, email, phone, division, department, location, computer, username
                        ' and job title.
                        strCompanyName = drpData("CField1")
                    Else
                        strCompanyName = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(drpData("CField2")) Then
                        strFirstName = drpData("CField2")
                    Else
                        strFirstName = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(drpData("CField3")) Then
                        strLastName = drpData("CField3")
                    Else
                        strLastName = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(drpData("CField4")) Then
                        strEmail = drpData("CField4")
                    Else
                        strEmail = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(drpData("CField5")) Then
                        strPhone = drpData("CField5")
                    Else
                        strPhone = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(drpData("CField6")) Then
                        strDivision = drpData("CField6")
                    Else
                        strDivision = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(drpData("CField7")) Then
                        strDepartment = drpData("CField7")
                    Else
                        strDepartment = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(drpData("CField8")) Then
                        strLocation = drpData("CField8")
                    Else
                        strLocation = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(drpData("CField9")) Then
                        strComputer = drpData("CField9")
                    Else
                        strComputer = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(drpData("CField10")) Then
                        strUsername = drpData("CField10")
                    Else
                        strUsername = ""
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not IsDBNull(drpData("CField11")) Then
                        strJobTitle = drpData("CField11")
                    Else
                        strJobTitle = ""
                    End If
                Catch ex As Exception

                End Try

            End If

            drpData.Close()
            drpData = Nothing

            ' The GUID hidden fields are set only when no exception was thrown before this point;
            ' on failure they keep their previous values.
            txtCompanyIDGUID.Value = strCompanyIDGUID
            txtContactIDGUID.Value = strContactIDGUID

        Catch ex As Exception
            blnCoInfo = False
        End Try

        ' This runs after the outer Try whether or not the lookup succeeded. The numeric IDs are
        ' always "0" here because this contact is identified only by its GUIDs.
        txtCompanyID.Value = strCompanyID
        txtContactID.Value = strContactID
        txtReqCompanyID.Value = "0"
        txtReqContactID.Value = "0"

        txtCompanyName.Text = strCompanyName
        txtJobTitle.Text = strJobTitle
        txtFirstName.Text = strFirstName
        txtLastName.Text = strLastName
        txtEmail.Text = strEmail
        txtPhone.Text = strPhone
        txtDivision.Text = strDivision
        txtDepartment.Text = strDepartment
        txtLocation.Text = strLocation
        txtComputer.Text = strComputer
        txtUsername.Text = strUsername

        Return blnCoInfo

    End Function

    Private Shared Function BindPlaceholder(strQuery As String, strPlaceholder As String, strParameter As String) As String

        strQuery = Replace(strQuery, "N'" & strPlaceholder & "'", strParameter)
        strQuery = Replace(strQuery, "'" & strPlaceholder & "'", strParameter)
        Return Replace(strQuery, strPlaceholder, strParameter)

    End Function

    ''' <summary>
    ''' Disables the contact and requestor detail textboxes. The two email boxes are disabled only
    ''' when intEditMode is 2; in every other mode they stay editable. The function always returns
    ''' True.
    ''' </summary>
    Function Disable_EditClientDetails(intEditMode As Integer) As Boolean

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
    ''' Writes intStatus into ProblemLocked for the given problem. It returns True without checking
    ''' whether any row was updated.
    ''' </summary>
    Function Lock_Unlock_Problem(intProblemID As Integer, intStatus As Integer) As Boolean

        Dim db1 = New SqlDatabase(strConnect)
        strSQL = "UPDATE tbl_Problems SET ProblemLocked = " & intStatus.ToString & " WHERE ProblemID = " & intProblemID.ToString
        db1.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True

    End Function

    ''' <summary>
    ''' Copies the form's current state into oProblemTemplateDetails and saves it, returning the
    ''' template ID that the save produces. A template ID of -99 is treated the same as 0 before
    ''' saving.
    ''' </summary>
    Function Set_ProblemTemplateDetails(intTemplateID As Integer) As Integer

        If intTemplateID = -99 Then
            intTemplateID = 0
        End If

        ' The key, skill group and user lists are read from the raw posted values rather than from
        ' the controls' state. A missing or non-numeric value becomes 0, and the lists' "0"
        ' placeholder also gives 0.
        If IsNumeric(Request.Form("lstKey1")) Then
            intKey1 = Request.Form("lstKey1")
        Else
            intKey1 = 0
        End If

        If IsNumeric(Request.Form("lstKey2")) Then
            intKey2 = Request.Form("lstKey2")
        Else
            intKey2 = 0
        End If

        If IsNumeric(Request.Form("lstKey3")) Then
            intKey3 = Request.Form("lstKey3")
        Else
            intKey3 = 0
        End If

        If IsNumeric(Request.Form("lstSkillGroup")) Then
            intSkillGroupID = Request.Form("lstSkillGroup")
        Else
            intSkillGroupID = 0
        End If

        If IsNumeric(Request.Form("lstUser")) Then
            intUserID = Request.Form("lstUser")
        Else
            intUserID = 0
        End If

        oProblemTemplateDetails.TemplateID = intTemplateID
        oProblemTemplateDetails.TemplateName = txtTemplateName.Text
        oProblemTemplateDetails.Problem = txtProblem.Text
        oProblemTemplateDetails.Description = txtDetails.Value
        oProblemTemplateDetails.Solution = txtSolution.Value

        oProblemTemplateDetails.CompanyName = txtCompanyName.Text
        oProblemTemplateDetails.JobTitle = txtJobTitle.Text

        ' Hidden ID fields may hold empty or non-numeric text, for example after a failed contact
        ' lookup, so anything that is not numeric is stored as 0.
        If IsNumeric(txtCompanyID.Value) Then
            oProblemTemplateDetails.CompanyID = txtCompanyID.Value
        Else
            oProblemTemplateDetails.CompanyID = 0
        End If

        If IsNumeric(txtContactID.Value) Then
            oProblemTemplateDetails.ContactID = txtContactID.Value
        Else
            oProblemTemplateDetails.ContactID = 0
        End If

        oProblemTemplateDetails.CompanyIDGUID = txtCompanyIDGUID.Value
        oProblemTemplateDetails.ContactIDGUID = txtContactIDGUID.Value

        oProblemTemplateDetails.FirstName = txtFirstName.Text
        oProblemTemplateDetails.LastName = txtLastName.Text
        oProblemTemplateDetails.Email = txtEmail.Text
        oProblemTemplateDetails.Phone = txtPhone.Text
        oProblemTemplateDetails.Division = txtDivision.Text
        oProblemTemplateDetails.Department = txtDepartment.Text
        oProblemTemplateDetails.Location = txtLocation.Text
        oProblemTemplateDetails.Computer = txtComputer.Text
        oProblemTemplateDetails.Username = txtUsername.Text

        oProblemTemplateDetails.ReqCompanyName = txtReqCompanyName.Text
        oProblemTemplateDetails.ReqJobTitle = txtReqJobTitle.Text

        If IsNumeric(txtReqCompanyID.Value) Then
            oProblemTemplateDetails.ReqCompanyID = txtReqCompanyID.Value
        Else
            oProblemTemplateDetails.ReqCompanyID = 0
        End If

        If IsNumeric(txtReqContactID.Value) Then
            oProblemTemplateDetails.ReqContactID = txtReqContactID.Value
        Else
            oProblemTemplateDetails.ReqContactID = 0
        End If

        oProblemTemplateDetails.ReqCompanyIDGUID = txtReqCompanyIDGUID.Value
        oProblemTemplateDetails.ReqContactIDGUID = txtReqContactIDGUID.Value

        oProblemTemplateDetails.ReqFirstName = txtReqFirstName.Text
        oProblemTemplateDetails.ReqLastName = txtReqLastName.Text
        oProblemTemplateDetails.ReqEmail = txtReqEmail.Text
        oProblemTemplateDetails.ReqPhone = txtReqPhone.Text
        oProblemTemplateDetails.ReqDivision = txtReqDivision.Text
        oProblemTemplateDetails.ReqDepartment = txtReqDepartment.Text
        oProblemTemplateDetails.ReqLocation = txtReqLocation.Text
        oProblemTemplateDetails.ReqComputer = txtReqComputer.Text
        oProblemTemplateDetails.ReqUsername = txtReqUsername.Text

        ' SelectedItem is used directly, so lstProblemType and lstReceivedBy must have a selected
        ' item when this runs.
        oProblemTemplateDetails.ProblemTypeID = lstProblemType.SelectedItem.Value
        oProblemTemplateDetails.ReceivedByID = lstReceivedBy.SelectedItem.Value
        oProblemTemplateDetails.PriorityID = lstPriority.Value
        oProblemTemplateDetails.QueueID = lstQueue.Value
        oProblemTemplateDetails.SkillGroupID = intSkillGroupID
        oProblemTemplateDetails.UserID = intUserID
        oProblemTemplateDetails.Key1 = intKey1
        oProblemTemplateDetails.Key2 = intKey2
        oProblemTemplateDetails.Key3 = intKey3
        oProblemTemplateDetails.BusinessImpactAnalysis = txtABusinessImpactAnalysis.Value
        oProblemTemplateDetails.BusinessProductivityLoss = txtAProductivityLoss.Text
        oProblemTemplateDetails.TechnicalResources = txtATechnicalResources.Value

        ' The value returned by the save replaces the ID passed in, so callers get the stored
        ' template's ID back.
        intTemplateID = oProblemTemplateDetails.SetProblemTemplateDetails

        Return intTemplateID

    End Function

    ''' <summary>
    ''' Sets the open-notification checkbox from the NotifyOnOpen setting and always disables the
    ''' close-notification checkbox. The labels follow intEmailRequestors: 1 names the primary
    ''' requestor, 2 the secondary requestor, and 3 or any other value names requestor(s). The
    ''' function always returns True.
    ''' </summary>
    Function Set_ConfirmationCheckboxes() As Boolean

        If oGlobalSettings.NotifyOnOpen = True Then
            cboxNotify1.Checked = True
        Else
            cboxNotify1.Checked = False
        End If

        cboxNotify2.Disabled = True

        Select Case intEmailRequestors
            Case 1
                lblcboxNotify1.Text = "Send open confirmation email to primary requestor on log"
                lblcboxNotify2.Text = "Send closed confirmation email to primary requestor on log"
            Case 2
                lblcboxNotify1.Text = "Send open confirmation email to secondary requestor on log"
                lblcboxNotify2.Text = "Send closed confirmation email to secondary requestor on log"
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
    ''' Loads a template by ID into the page's ID fields and form controls. It returns True only
    ''' when GetProblemTemplateDetails reports success; otherwise no control is changed and it
    ''' returns False.
    ''' </summary>
    Function Get_TemplateDetails(intTemplateID As Integer) As Boolean

        Dim strProblemBIA As String = String.Empty
        Dim strProblemTechnicalResources As String = String.Empty
        Dim blnTemplateInfo As Boolean = False

        blnTemplateInfo = False

        oProblemTemplateDetails.TemplateID = intTemplateID

        If oProblemTemplateDetails.GetProblemTemplateDetails Then

            blnTemplateInfo = True

            ' These page-level IDs are kept for use elsewhere on the page. The key lists get their
            ' values directly from the template further down.
            intProblemTypeID = oProblemTemplateDetails.ProblemTypeID
            intReceivedByID = oProblemTemplateDetails.ReceivedByID
            intPriorityID = oProblemTemplateDetails.PriorityID
            intSolutionTypeID = oProblemTemplateDetails.SolutionTypeID
            intQueueID = oProblemTemplateDetails.QueueID

            txtTemplateName.Text = oProblemTemplateDetails.TemplateName
            txtProblem.Text = oProblemTemplateDetails.Problem
            txtDetails.Value = oProblemTemplateDetails.Description
            txtSolution.Value = oProblemTemplateDetails.Solution

            txtCompanyName.Text = oProblemTemplateDetails.CompanyName
            txtJobTitle.Text = oProblemTemplateDetails.JobTitle
            txtCompanyID.Value = oProblemTemplateDetails.CompanyID.ToString
            txtContactID.Value = oProblemTemplateDetails.ContactID.ToString

            txtCompanyIDGUID.Value = oProblemTemplateDetails.CompanyIDGUID
            txtContactIDGUID.Value = oProblemTemplateDetails.ContactIDGUID

            txtFirstName.Text = oProblemTemplateDetails.FirstName
            txtLastName.Text = oProblemTemplateDetails.LastName
            txtEmail.Text = oProblemTemplateDetails.Email
            txtPhone.Text = oProblemTemplateDetails.Phone
            txtDivision.Text = oProblemTemplateDetails.Division
            txtDepartment.Text = oProblemTemplateDetails.Department
            txtLocation.Text = oProblemTemplateDetails.Location
            txtComputer.Text = oProblemTemplateDetails.Computer
            txtUsername.Text = oProblemTemplateDetails.Username

            txtReqCompanyName.Text = oProblemTemplateDetails.ReqCompanyName
            txtReqJobTitle.Text = oProblemTemplateDetails.ReqJobTitle
            txtReqCompanyID.Value = oProblemTemplateDetails.ReqCompanyID.ToString
            txtReqContactID.Value = oProblemTemplateDetails.ReqContactID.ToString

            txtReqCompanyIDGUID.Value = oProblemTemplateDetails.ReqCompanyIDGUID
            txtReqContactIDGUID.Value = oProblemTemplateDetails.ReqContactIDGUID

            txtReqFirstName.Text = oProblemTemplateDetails.ReqFirstName
            txtReqLastName.Text = oProblemTemplateDetails.ReqLastName
            txtReqEmail.Text = oProblemTemplateDetails.ReqEmail
            txtReqPhone.Text = oProblemTemplateDetails.ReqPhone
            txtReqDivision.Text = oProblemTemplateDetails.ReqDivision
            txtReqDepartment.Text = oProblemTemplateDetails.ReqDepartment
            txtReqLocation.Text = oProblemTemplateDetails.ReqLocation
            txtReqComputer.Text = oProblemTemplateDetails.ReqComputer
            txtReqUsername.Text = oProblemTemplateDetails.ReqUsername

            txtAProductivityLoss.Text = oProblemTemplateDetails.BusinessProductivityLoss


            strProblemBIA = oProblemTemplateDetails.BusinessImpactAnalysis
            ' When CheckBodyForHTML is on and HTMLCheck finds no HTML in the text, each carriage
            ' return becomes "<br>" using a case-sensitive binary compare. Example: "a" & vbCr &
            ' vbLf & "b" becomes "a<br>" & vbLf & "b". Text that already contains HTML is kept as
            ' is.
            If AppConfiguration.CheckBodyForHTML = True Then

                If oUtils1.HTMLCheck(strProblemBIA) = False Then
                    txtABusinessImpactAnalysis.Value = Replace(strProblemBIA, Microsoft.VisualBasic.Constants.vbCr, "<br>", 1, -1, CompareMethod.Binary)
                Else
                    txtABusinessImpactAnalysis.Value = strProblemBIA
                End If
            Else
                txtABusinessImpactAnalysis.Value = strProblemBIA
            End If

            strProblemTechnicalResources = oProblemTemplateDetails.TechnicalResources
            ' Technical resources text gets the same carriage-return handling as the business
            ' impact analysis above.
            If AppConfiguration.CheckBodyForHTML = True Then

                If oUtils1.HTMLCheck(strProblemTechnicalResources) = False Then
                    txtATechnicalResources.Value = Replace(strProblemTechnicalResources, Microsoft.VisualBasic.Constants.vbCr, "<br>", 1, -1, CompareMethod.Binary)
                Else
                    txtATechnicalResources.Value = strProblemTechnicalResources
                End If
            Else
                txtATechnicalResources.Value = strProblemTechnicalResources
            End If

            ' The assignment controls for the template's queue, skill group and user are set
            ' before the key lists are filled.
            SetFormProblemAssignment(oProblemTemplateDetails.QueueID, oProblemTemplateDetails.SkillGroupID, oProblemTemplateDetails.UserID)

            ' The lists must be filled in this order: level 2 is filtered by Key1, and level 3 by
            ' Key1 and Key2. Each call also preselects the template's key at that level.
            Set_KeyList(oProblemTemplateDetails.QueueID, 1, 0, 0, oProblemTemplateDetails.Key1)
            Set_KeyList(oProblemTemplateDetails.QueueID, 2, oProblemTemplateDetails.Key1, 0, oProblemTemplateDetails.Key2)
            Set_KeyList(oProblemTemplateDetails.QueueID, 3, oProblemTemplateDetails.Key1, oProblemTemplateDetails.Key2, oProblemTemplateDetails.Key3)

            ' The loaded template's ID is stored in a hidden field so a later postback can save
            ' back to the same template.
            txtTemplateID.Value = intTemplateID.ToString
            txtTemplateID.DataBind()

        End If

        Return blnTemplateInfo

    End Function

    ''' <summary>
    ''' Hides the update section when intMode is 0 and shows it for any other value. The function
    ''' always returns True.
    ''' </summary>
    Function ActionLog_Buttons(intMode As Integer) As Boolean

        If intMode = 0 Then
            divUpdateProblem.Visible = False
        Else
            divUpdateProblem.Visible = True
        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns the queue's name: "Not Assigned" when no row matches, and an empty string when the
    ''' row exists but QueueName is NULL.
    ''' </summary>
    Function Get_QueueName(intQueueID As Integer) As String

        Dim strName As String = String.Empty
        Dim drp1 As SqlDataReader

        strName = "Not Assigned"

        Dim db1 = New SqlDatabase(strConnect)
        strSQL = "SELECT QueueName From tbl_Queues Where QueueID = " & intQueueID.ToString

        drp1 = db1.ExecuteReader(CommandType.Text, strSQL)

        If drp1.Read Then
            If Not IsDBNull(drp1.Item("QueueName")) Then
                strName = drp1.Item("QueueName")
            Else
                strName = ""
            End If
        End If

        drp1.Close()
        drp1 = Nothing

        Return strName

    End Function

#End Region

End Class
