' Loads one call record into this page's controls, reads the edited form back into a call object,
' and fills the drop-down lists the form uses. Get_CallDetails copies fields from oCallDetails1
' into text boxes, hidden fields and page-level variables. It then decides read-only state, locks
' the call and fills the three cascading key lists. Get_FormCallDetails works the other way,
' building oCallDetails2 from the posted controls and raw form values. The Set_ functions each
' fill one list from a lookup table and preselect a given ID, all sharing the page-level
' strConnect and strSQL.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlTypes
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports BelroLor.Utility
Imports BelroLor.Data.Schema
Imports BelroLor.Data
Imports AlreRen.belroLor.Library
Imports System.Web

Partial Public Class manage_call_rich
    Inherits System.Web.UI.Page

    'Main call variables

    Function Get_CallDetails(ByVal intCallID As Integer, ByVal intMode As Integer) As Boolean
        ' The function name is the return value; it stays False unless GetCallDetails succeeds, in
        ' either mode.
        Get_CallDetails = False

        Dim strDescription As String
        Dim strSolution As String

        strDescription = String.Empty
        strSolution = String.Empty


        Get_CallDetails = False

        ' The ID must be set before GetCallDetails, which loads the record for whatever CallID the
        ' object holds.
        Me.oCallDetails1.CallID = intCallID

        ' Mode 0 fills the whole form and locks the call, while mode 1 (further down) only reloads
        ' the record into oCallDetails1 without touching any control. Any other mode value does
        ' nothing and returns False.
        If intMode = 0 Then

            If Me.oCallDetails1.GetCallDetails Then
                Get_CallDetails = True
                ' The ByVal parameter is overwritten from the loaded record, and this value is the
                ' one later passed to Lock_Unlock_Call.
                intCallID = Me.oCallDetails1.CallID
                ' These page-level fields hold the loaded values for use outside this method.
                ' Within it, only intQueueID and the three key IDs are read again, for the key
                ' lists and oQueueDetails1.
                intHDUserID = Me.oCallDetails1.HDUserID
                Me.txtCallPID.Value = CStr(Me.oCallDetails1.CallPID)
                datDateEntered = Me.oCallDetails1.DateEntered
                strHDUserFullName = Me.oCallDetails1.HDUserFullName
                Me.lblLoggedBy.Text = strHDUserFullName
                Me.txtProblem.Text = Me.oCallDetails1.Problem

                strDescription = Me.oCallDetails1.Description
                ' When CheckBodyForHTML is on and HTMLCheck returns False for the text, each
                ' carriage return becomes <br> so line breaks still show in the rich text field.
                ' For example, "Line1" & vbCr & "Line2" becomes "Line1<br>Line2". Only vbCr is
                ' replaced, so a CRLF pair leaves its line feed after the <br>.
                If AppConfiguration.CheckBodyForHTML Then
                    If Not Me.oUtils1.HTMLCheck(strDescription) Then
                        Me.txtDetails.Value = Replace(strDescription, vbCr, "<br>")
                    Else
                        Me.txtDetails.Value = strDescription
                    End If
                Else
                    Me.txtDetails.Value = strDescription
                End If

                ' The solution text gets the same HTML check and line-break conversion as the
                ' description.
                strSolution = Me.oCallDetails1.Solution
                If AppConfiguration.CheckBodyForHTML Then
                    If Not Me.oUtils1.HTMLCheck(strSolution) Then
                        Me.txtSolution.Value = Replace(strSolution, vbCr, "<br>")
                    Else
                        Me.txtSolution.Value = strSolution
                    End If
                Else
                    Me.txtSolution.Value = strSolution
                End If

                ' The lookup IDs stay in page-level fields rather than being selected in the lists
                ' here.
                intCallTypeID = Me.oCallDetails1.CallTypeID
                intReceivedByID = Me.oCallDetails1.ReceivedByID
                intPriorityID = Me.oCallDetails1.PriorityID
                intSolutionTypeID = Me.oCallDetails1.SolutionTypeID
                intUrgencyID = Me.oCallDetails1.UrgencyID
                intRiskID = Me.oCallDetails1.RiskID
                intProductTypeID = Me.oCallDetails1.ProductTypeID
                intProductID = Me.oCallDetails1.ProductID
                intImpactID = Me.oCallDetails1.ImpactID
                intServiceAreaID = Me.oCallDetails1.ServiceAreaID
                intSymptomCodeID = Me.oCallDetails1.SymptomCodeID
                intCauseCodeID = Me.oCallDetails1.CauseCodeID

                'Check for date set to minimum value
                'We dont want to display these dates !

                If Me.oCallDetails1.DueDate = DateTime.MinValue Then
                    Me.txtDueDate.Text = ""
                Else
                    Me.txtDueDate.Text = Me.oDateFormat.DisplayFormat(Me.oCallDetails1.DueDate, True)
                End If

                If Me.oCallDetails1.EstSolDate = DateTime.MinValue Then
                    Me.txtEstSolDate.Text = ""
                Else
                    Me.txtEstSolDate.Text = Me.oDateFormat.DisplayFormat(Me.oCallDetails1.EstSolDate, True)
                End If

                intQueueID = Me.oCallDetails1.QueueID
                intSkillGroupID = Me.oCallDetails1.SkillGroupID
                intUserID = Me.oCallDetails1.UserID
                intKey1 = Me.oCallDetails1.Key1
                intKey2 = Me.oCallDetails1.Key2
                intKey3 = Me.oCallDetails1.Key3

                ' The numeric IDs go into hidden fields as strings so they post back.
                ' Get_FormCallDetails converts them with CInt, so these fields must keep holding
                ' numeric text.
                Me.txtCompanyID.Value = CStr(Me.oCallDetails1.CompanyID)
                Me.txtContactID.Value = CStr(Me.oCallDetails1.ContactID)

                Me.txtCompanyIDGUID.Value = Me.oCallDetails1.CompanyIDGUID
                Me.txtContactIDGUID.Value = Me.oCallDetails1.ContactIDGUID


                ' The organization link and billable-times icons are only made visible when a GUID
                ' exists; nothing in this method hides them again. The GUID is
                ' JavaScript-string-encoded because it is embedded inside a single-quoted argument
                ' of the onclick script. The first argument is 1 for organization links and 2 for
                ' contact links.
                If Not Me.oCallDetails1.CompanyIDGUID = "" Then
                    Me.imgLinkOrganization.Visible = True
                    Me.imgLinkOrganization.AlternateText = "Goto " & CStr(oGlobalSettings.SysLabels("SysLabel101"))
                    Me.imgLinkOrganization.ToolTip = "Goto " & CStr(oGlobalSettings.SysLabels("SysLabel101"))
                    Me.imgLinkOrganization.Attributes("onclick") = "CmdOpenCRMRecord(1, '" & HttpUtility.JavaScriptStringEncode(Me.oCallDetails1.CompanyIDGUID) & "');"
                    Me.imgLinkOrganization.Attributes("style") = "cursor:pointer;"
                    ' The billable-time icon is keyed on the same company GUID as the organization
                    ' link.
                    Me.imgBillableTimes.Visible = True
                    Me.imgBillableTimes.Attributes("onclick") = "cmdGetBillableTime('" & HttpUtility.JavaScriptStringEncode(Me.oCallDetails1.CompanyIDGUID) & "');"
                    Me.imgBillableTimes.Attributes("style") = "cursor:pointer;"
                End If

                ' The contact link follows the same pattern with record type 2, and has no tooltip
                ' or alternate text.
                If Not Me.oCallDetails1.ContactIDGUID = "" Then
                    Me.imgLinkContact.Visible = True
                    Me.imgLinkContact.Attributes("onclick") = "CmdOpenCRMRecord(2, '" & HttpUtility.JavaScriptStringEncode(Me.oCallDetails1.ContactIDGUID) & "');"
                    Me.imgLinkContact.Attributes("style") = "cursor:pointer;"
                End If

                Me.txtCompanyName.Text = Me.oCallDetails1.CompanyName
                Me.txtJobTitle.Text = Me.oCallDetails1.JobTitle
                Me.txtFirstName.Text = Me.oCallDetails1.FirstName
                Me.txtLastName.Text = Me.oCallDetails1.LastName
                Me.txtEmail.Text = Me.oCallDetails1.Email

                Me.txtUsername.Text = Me.oCallDetails1.Username

                Me.txtPhone.Text = Me.oCallDetails1.Phone
                Me.txtDivision.Text = Me.oCallDetails1.Division
                Me.txtDepartment.Text = Me.oCallDetails1.Department
                Me.txtLocation.Text = Me.oCallDetails1.Location
                Me.txtComputer.Text = Me.oCallDetails1.Computer
                Me.txtReqCompanyID.Value = CStr(Me.oCallDetails1.ReqCompanyID)
                Me.txtReqContactID.Value = CStr(Me.oCallDetails1.ReqContactID)
                Me.txtReqCompanyIDGUID.Value = Me.oCallDetails1.ReqCompanyIDGUID
                Me.txtReqContactIDGUID.Value = Me.oCallDetails1.ReqContactIDGUID

                ' The Req organization and contact links repeat the pattern above for the Req
                ' GUIDs, without a billable-times icon.
                If Not Me.oCallDetails1.ReqCompanyIDGUID = "" Then
                    Me.imgLinkReqOrganization.Visible = True
                    Me.imgLinkReqOrganization.AlternateText = "Goto " & CStr(oGlobalSettings.SysLabels("SysLabel101"))
                    Me.imgLinkReqOrganization.ToolTip = "Goto " & CStr(oGlobalSettings.SysLabels("SysLabel101"))
                    Me.imgLinkReqOrganization.Attributes("onclick") = "CmdOpenCRMRecord(1, '" & HttpUtility.JavaScriptStringEncode(Me.oCallDetails1.ReqCompanyIDGUID) & "');"
                    Me.imgLinkReqOrganization.Attributes("style") = "cursor:pointer;"
                End If

                If Not Me.oCallDetails1.ReqContactIDGUID = "" Then
                    Me.imgLinkReqContact.Visible = True
                    Me.imgLinkReqContact.Attributes("onclick") = "CmdOpenCRMRecord(2, '" & HttpUtility.JavaScriptStringEncode(Me.oCallDetails1.ReqContactIDGUID) & "');"
                    Me.imgLinkReqContact.Attributes("style") = "cursor:pointer;"
                End If

                Me.txtReqCompanyName.Text = Me.oCallDetails1.ReqCompanyName
                Me.txtReqJobTitle.Text = Me.oCallDetails1.ReqJobTitle
                Me.txtReqFirstName.Text = Me.oCallDetails1.ReqFirstName
                Me.txtReqLastName.Text = Me.oCallDetails1.ReqLastName
                Me.txtReqEmail.Text = Me.oCallDetails1.ReqEmail
                Me.txtReqUsername.Text = Me.oCallDetails1.ReqUsername
                Me.txtReqPhone.Text = Me.oCallDetails1.ReqPhone
                Me.txtReqDivision.Text = Me.oCallDetails1.ReqDivision
                Me.txtReqDepartment.Text = Me.oCallDetails1.ReqDepartment
                Me.txtReqLocation.Text = Me.oCallDetails1.ReqLocation
                Me.txtReqComputer.Text = Me.oCallDetails1.ReqComputer

                If Me.txtEmail.Text = "" Or Me.txtLastName.Text = "" Then
                    Me.cboxOverride1.Checked = True
                Else
                    Me.cboxOverride1.Checked = False
                End If

                ' The loaded queue is handed to oQueueDetails1 so that it refers to this call's
                ' queue.
                Me.oQueueDetails1.QueueID = intQueueID

            End If

            ' Custom fields, the security check and locking run only after a successful load in
            ' mode 0.
            If Get_CallDetails Then
                Call Get_CustomFreeTextDetails()

                'Addition of read only code for modify
                If Me.oSecurityProfile.Get_UserSecurityProfile(Me.oSecurityCheck.UserID, Me.oCallDetails1.QueueID) Then
                    If Not Me.oSecurityProfile.ManageCalls Then
                        Me.hdnReadOnly.Value = "1"
                    End If
                End If

                'Lock the call if mode is not read only
                If Not Me.hdnReadOnly.Value = "1" Then
                    ' The call is locked for the session user only in editable mode, so read-only
                    ' viewers never take the lock.
                    Call Lock_Unlock_Call(intCallID, CType(Session("HD_USER"), UserDetails).UserID)
                End If
            End If

            ' The key lists cascade, so the order matters. Level 1 has no parent keys, level 2 is
            ' filtered by key 1, and level 3 by keys 1 and 2. These calls run even when the load
            ' failed, in which case they use whatever the page-level fields already held.
            Call Set_KeyList(intQueueID, 1, 0, 0, intKey1)
            Call Set_KeyList(intQueueID, 2, intKey1, 0, intKey2)
            Call Set_KeyList(intQueueID, 3, intKey1, intKey2, intKey3)

            'Load in the billing details
            Call Display_BillingDetails1(Me.oCallDetails1)

        End If

        ' Mode 1 only refreshes oCallDetails1 from the database and reports success.
        If intMode = 1 Then
            If oCallDetails1.GetCallDetails Then
                Get_CallDetails = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Builds the page-level oCallDetails2 from the posted form and returns that same instance, so
    ''' each call overwrites the previous values. The intUpdate argument is not read here.
    ''' </summary>
    Function Get_FormCallDetails(ByVal intUpdate As Integer) As CallDetails

        Dim strDate As String = String.Empty

        ' hdnCallID must hold an integer string, or CInt throws.
        Me.oCallDetails2.CallID = CInt(Me.hdnCallID.Value)
        ' The full name comes from the current session user as first name, a space, then last
        ' name, not from the user who logged the call.
        Me.oCallDetails2.HDUserFullName = CType(Session("HD_USER"), UserDetails).UserFirstName & " " & CType(Session("HD_USER"), UserDetails).UserLastName
        Me.oCallDetails2.CallTypeID = CInt(Me.lstCallType.SelectedItem.Value)
        Me.oCallDetails2.CallType = Me.lstCallType.SelectedItem.Text
        Me.oCallDetails2.ReceivedByID = CInt(Me.lstReceivedBy.SelectedItem.Value)
        Me.oCallDetails2.ReceivedBy = Me.lstReceivedBy.SelectedItem.Text
        ' Priority and solution type are read through the list's Value rather than SelectedItem,
        ' and both must be numeric.
        Me.oCallDetails2.PriorityID = CInt(Me.lstPriority.Value)
        Me.oCallDetails2.Problem = Me.txtProblem.Text
        Me.oCallDetails2.Description = Me.txtDetails.Value
        Me.oCallDetails2.Solution = Me.txtSolution.Value
        Me.oCallDetails2.SolutionTypeID = CInt(Me.lstSolutionType.Value)
        ' The solution type text comes from GetSolutionType for the chosen ID, rather than from
        ' the list's display text.
        Me.oCallDetails2.SolutionType = Me.GetSolutionType(Me.oCallDetails2.SolutionTypeID)
        Me.oCallDetails2.UrgencyID = CInt(Me.lstUrgency.SelectedItem.Value)
        Me.oCallDetails2.Urgency = Me.lstUrgency.SelectedItem.Text
        Me.oCallDetails2.RiskID = CInt(Me.lstRisk.SelectedItem.Value)
        Me.oCallDetails2.Risk = Me.lstRisk.SelectedItem.Text
        Me.oCallDetails2.ProductTypeID = CInt(Me.lstProductType.SelectedItem.Value)
        Me.oCallDetails2.ProductType = Me.lstProductType.SelectedItem.Text
        Me.oCallDetails2.ProductID = CInt(Me.lstProduct.SelectedItem.Value)
        Me.oCallDetails2.Product = Me.lstProduct.SelectedItem.Text
        Me.oCallDetails2.ImpactID = CInt(Me.lstImpact.SelectedItem.Value)
        Me.oCallDetails2.Impact = Me.lstImpact.SelectedItem.Text
        Me.oCallDetails2.ServiceAreaID = CInt(Me.lstServiceArea.SelectedItem.Value)
        Me.oCallDetails2.ServiceArea = Me.lstServiceArea.SelectedItem.Text
        Me.oCallDetails2.SymptomCodeID = CInt(Me.lstSymptomCode.SelectedItem.Value)
        Me.oCallDetails2.SymptomCode = Me.lstSymptomCode.SelectedItem.Text
        Me.oCallDetails2.CauseCodeID = CInt(Me.lstCauseCode.SelectedItem.Value)
        Me.oCallDetails2.CauseCode = Me.lstCauseCode.SelectedItem.Text
        ' The keys, queue, skill group and user are read from Request.Form by field name, not from
        ' server controls. The posted names must match these strings, and a value that is not
        ' numeric makes the conversion throw.
        Me.oCallDetails2.Key1 = CType(Request.Form("lstKey1"), Integer)
        Me.oCallDetails2.Key2 = CType(Request.Form("lstKey2"), Integer)
        Me.oCallDetails2.Key3 = CType(Request.Form("lstKey3"), Integer)
        Me.oCallDetails2.QueueID = CType(Request.Form("lstQueue"), Integer)
        Me.oCallDetails2.SkillGroupID = CType(Request.Form("lstSkillGroup"), Integer)
        Me.oCallDetails2.UserID = CType(Request.Form("lstUser"), Integer)

        'Get and correct the date Format the user entered
        'Then check to see if they entered a valid date
        'If so then load the date into the object
        'If not then set to nothing


        strDate = Me.oDateFormat.CorrectFormat(Trim(Me.txtDueDate.Text), True)
        ' An empty or unparseable date stores Nothing, which for a Date is DateTime.MinValue. That
        ' is the same value Get_CallDetails shows as a blank box, so a cleared date survives a
        ' save and reload as blank.
        If IsDate(strDate) Then
            Me.oCallDetails2.DueDate = CDate(strDate)
        Else
            Me.oCallDetails2.DueDate = Nothing
        End If

        ' The estimated solution date follows the same correct, validate, else Nothing path as the
        ' due date.
        strDate = Me.oDateFormat.CorrectFormat(Trim(Me.txtEstSolDate.Text), True)
        If IsDate(strDate) Then
            Me.oCallDetails2.EstSolDate = CDate(strDate)
        Else
            Me.oCallDetails2.EstSolDate = Nothing
        End If

        ' These hidden fields were filled with CStr values by Get_CallDetails; CInt throws if one
        ' was left empty or changed to text that is not numeric.
        Me.oCallDetails2.CompanyID = CInt(Me.txtCompanyID.Value)
        Me.oCallDetails2.ContactID = CInt(Me.txtContactID.Value)
        Me.oCallDetails2.CompanyIDGUID = Me.txtCompanyIDGUID.Value
        Me.oCallDetails2.ContactIDGUID = Me.txtContactIDGUID.Value
        Me.oCallDetails2.CompanyName = Me.txtCompanyName.Text
        Me.oCallDetails2.JobTitle = Me.txtJobTitle.Text
        Me.oCallDetails2.FirstName = Me.txtFirstName.Text
        Me.oCallDetails2.LastName = Me.txtLastName.Text
        Me.oCallDetails2.Email = Me.txtEmail.Text
        Me.oCallDetails2.Username = Me.txtUsername.Text
        Me.oCallDetails2.Phone = Me.txtPhone.Text
        Me.oCallDetails2.Division = Me.txtDivision.Text
        Me.oCallDetails2.Department = Me.txtDepartment.Text
        Me.oCallDetails2.Location = Me.txtLocation.Text
        Me.oCallDetails2.Computer = Me.txtComputer.Text
        Me.oCallDetails2.ReqCompanyID = CInt(Me.txtReqCompanyID.Value)
        Me.oCallDetails2.ReqContactID = CInt(Me.txtReqContactID.Value)
        Me.oCallDetails2.ReqCompanyIDGUID = Me.txtReqCompanyIDGUID.Value
        Me.oCallDetails2.ReqContactIDGUID = Me.txtReqContactIDGUID.Value
        Me.oCallDetails2.ReqCompanyName = Me.txtReqCompanyName.Text
        Me.oCallDetails2.ReqJobTitle = Me.txtReqJobTitle.Text
        Me.oCallDetails2.ReqFirstName = Me.txtReqFirstName.Text
        Me.oCallDetails2.ReqLastName = Me.txtReqLastName.Text
        Me.oCallDetails2.ReqEmail = Me.txtReqEmail.Text
        Me.oCallDetails2.ReqUsername = Me.txtReqUsername.Text
        Me.oCallDetails2.ReqPhone = Me.txtReqPhone.Text
        Me.oCallDetails2.ReqDivision = Me.txtReqDivision.Text
        Me.oCallDetails2.ReqDepartment = Me.txtReqDepartment.Text
        Me.oCallDetails2.ReqLocation = Me.txtReqLocation.Text
        Me.oCallDetails2.ReqComputer = Me.txtReqComputer.Text

        Return Me.oCallDetails2

    End Function
    ''' <summary>
    ''' Each lookup filler builds a fresh SystemWebTools on the page connection string and lets
    ''' Set_ListBox query, bind and preselect intListValue. The result is True once Set_ListBox
    ''' returns, and an exception propagates rather than producing False. Urgency is ordered by ID.
    ''' </summary>
    Function Set_Urgency(ByVal intListValue As Integer) As Boolean

        Dim oSystemWebTools1 As SystemWebTools
        oSystemWebTools1 = New SystemWebTools
        oSystemWebTools1.ConnectionString = strConnect

        Set_Urgency = False

        Call oSystemWebTools1.Set_ListBox(Me.lstUrgency, "SELECT tbl_Urgency.UrgencyID ,tbl_Urgency.Urgency FROM tbl_Urgency ORDER BY UrgencyID", "UrgencyID", "Urgency", True, intListValue)

        Set_Urgency = True

    End Function
    ''' <summary>
    ''' Risk follows the urgency pattern and is also ordered by ID.
    ''' </summary>
    Function Set_Risk(ByVal intListValue As Integer) As Boolean

        Dim oSystemWebTools1 As SystemWebTools
        oSystemWebTools1 = New SystemWebTools
        oSystemWebTools1.ConnectionString = strConnect

        Set_Risk = False

        Call oSystemWebTools1.Set_ListBox(Me.lstRisk, "SELECT tbl_Risk.RiskID ,tbl_Risk.Risk FROM tbl_Risk ORDER BY RiskID", "RiskID", "Risk", True, intListValue)

        Set_Risk = True

    End Function
    ''' <summary>
    ''' Product types are sorted by name rather than ID.
    ''' </summary>
    Function Set_ProductType(ByVal intListValue As Integer) As Boolean

        Dim oSystemWebTools1 As SystemWebTools
        oSystemWebTools1 = New SystemWebTools
        oSystemWebTools1.ConnectionString = strConnect

        Set_ProductType = False

        Call oSystemWebTools1.Set_ListBox(Me.lstProductType, "SELECT tbl_ProductType.ProductTypeID ,tbl_ProductType.ProductType FROM tbl_ProductType ORDER BY ProductType", "ProductTypeID", "ProductType", True, intListValue)

        Set_ProductType = True

    End Function
    ''' <summary>
    ''' Products are sorted by name and the list is not filtered by product type here.
    ''' </summary>
    Function Set_Product(ByVal intListValue As Integer) As Boolean

        Dim oSystemWebTools1 As SystemWebTools
        oSystemWebTools1 = New SystemWebTools
        oSystemWebTools1.ConnectionString = strConnect

        Set_Product = False

        Call oSystemWebTools1.Set_ListBox(Me.lstProduct, "SELECT tbl_Product.ProductID ,tbl_Product.Product FROM tbl_Product ORDER BY Product", "ProductID", "Product", True, intListValue)

        Set_Product = True

    End Function
    ''' <summary>
    ''' Impact values are ordered by ID, like urgency and risk.
    ''' </summary>
    Function Set_Impact(ByVal intListValue As Integer) As Boolean

        Dim oSystemWebTools1 As SystemWebTools
        oSystemWebTools1 = New SystemWebTools
        oSystemWebTools1.ConnectionString = strConnect

        Set_Impact = False

        Call oSystemWebTools1.Set_ListBox(Me.lstImpact, "SELECT tbl_Impact.ImpactID ,tbl_Impact.Impact FROM tbl_Impact ORDER BY ImpactID", "ImpactID", "Impact", True, intListValue)

        Set_Impact = True

    End Function
    ''' <summary>
    ''' Service areas are sorted by name.
    ''' </summary>
    Function Set_ServiceArea(ByVal intListValue As Integer) As Boolean

        Dim oSystemWebTools1 As SystemWebTools
        oSystemWebTools1 = New SystemWebTools
        oSystemWebTools1.ConnectionString = strConnect

        Set_ServiceArea = False

        Call oSystemWebTools1.Set_ListBox(Me.lstServiceArea, "SELECT tbl_ServiceArea.ServiceAreaID ,tbl_ServiceArea.ServiceArea FROM tbl_ServiceArea ORDER BY ServiceArea", "ServiceAreaID", "ServiceArea", True, intListValue)

        Set_ServiceArea = True

    End Function
    ''' <summary>
    ''' Symptom codes are sorted by name.
    ''' </summary>
    Function Set_SymptomCode(ByVal intListValue As Integer) As Boolean

        Dim oSystemWebTools1 As SystemWebTools
        oSystemWebTools1 = New SystemWebTools
        oSystemWebTools1.ConnectionString = strConnect

        Set_SymptomCode = False

        Call oSystemWebTools1.Set_ListBox(Me.lstSymptomCode, "SELECT tbl_SymptomCode.SymptomCodeID ,tbl_SymptomCode.SymptomCode FROM tbl_SymptomCode ORDER BY SymptomCode", "SymptomCodeID", "SymptomCode", True, intListValue)

        Set_SymptomCode = True

    End Function
    ''' <summary>
    ''' Cause codes are sorted by name, matching the symptom code list.
    ''' </summary>
    Function Set_CauseCode(ByVal intListValue As Integer) As Boolean

        Dim oSystemWebTools1 As SystemWebTools
        oSystemWebTools1 = New SystemWebTools
        oSystemWebTools1.ConnectionString = strConnect

        Set_CauseCode = False

        Call oSystemWebTools1.Set_ListBox(Me.lstCauseCode, "SELECT tbl_CauseCode.CauseCodeID ,tbl_CauseCode.CauseCode FROM tbl_CauseCode ORDER BY CauseCode", "CauseCodeID", "CauseCode", True, intListValue)

        Set_CauseCode = True

    End Function
    ''' <summary>
    ''' Fills the call type list manually from a data reader, sorted by title, behind a "{ Select
    ''' Below }" entry valued "0". Because of that entry, an unchosen type posts back as 0 to
    ''' Get_FormCallDetails.
    ''' </summary>
    Function Set_CallTypes(ByVal intListValue As Integer) As Boolean

        Dim oSqlDatabase As SqlDatabase
        Dim oSQLDataReader As SqlClient.SqlDataReader
        Dim i As Integer
        Dim intItem As Integer
        Set_CallTypes = False
        ' The reader is opened before the Try block, so if ExecuteReader throws there is nothing
        ' for the Finally to close.
        oSqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT CallTypeID, CallTypeTitle From tbl_CallType Order By CallTypeTitle"
        oSQLDataReader = CType(oSqlDatabase.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
        Try
            i = 0
            Me.lstCallType.Items.Clear()
            ' The placeholder takes index 0, so the first database row sits at index 1.
            Me.lstCallType.Items.Add(New ListItem("{ Select Below }", "0"))
            While oSQLDataReader.Read()
                i = i + 1
                Me.lstCallType.Items.Add(New ListItem(CStr(oSQLDataReader("CallTypeTitle")), CInt(oSQLDataReader("CallTypeID")).ToString))
            End While
            Me.lstCallType.DataBind()
            ' A value of 0 skips preselection. An ID not in the list makes FindByValue return
            ' Nothing and IndexOf return -1, which leaves the default selection. For example, ID 7
            ' found as the third data row gives SelectedIndex 3.
            If Not intListValue = 0 Then
                intItem = Me.lstCallType.Items.IndexOf(Me.lstCallType.Items.FindByValue(intListValue.ToString))
                If Not intItem = -1 Then
                    Me.lstCallType.SelectedIndex = intItem
                End If
            End If

        Finally
            ' Closing the reader in the Finally block releases the connection even if adding items
            ' throws.
            oSQLDataReader.Close()
            oSQLDataReader = Nothing
        End Try


        Set_CallTypes = True
    End Function
    ''' <summary>
    ''' Binds received-by options straight from a DataSet ordered by ID with no placeholder, so the
    ''' first row is the default when intListValue is 0 or not found. The result is set only to
    ''' True.
    ''' </summary>
    Function Set_ReceivedBy(ByVal intListValue As Integer) As Boolean

        Dim oSqlDatabase As SqlDatabase
        Dim oDataSet As DataSet
        Dim intItem As Integer

        oSqlDatabase = New SqlDatabase(strConnect)
        oDataSet = New DataSet

        strSQL = "SELECT ReceivedByID, ReceivedByTitle From tbl_ReceivedBy Order By ReceivedByID"
        oDataSet = oSqlDatabase.ExecuteDataSet(CommandType.Text, strSQL)
        Me.lstReceivedBy.DataSource = oDataSet.Tables(0).DefaultView
        Me.lstReceivedBy.DataValueField = "ReceivedByID"
        Me.lstReceivedBy.DataTextField = "ReceivedByTitle"
        Me.lstReceivedBy.DataBind()
        ' Preselection uses the same FindByValue and IndexOf check as the call types, matching on
        ' the ID's string form.
        If Not intListValue = 0 Then
            intItem = Me.lstReceivedBy.Items.IndexOf(Me.lstReceivedBy.Items.FindByValue(intListValue.ToString))
            If Not intItem = -1 Then
                Me.lstReceivedBy.SelectedIndex = intItem
            End If
        End If

        oDataSet.Dispose()
        oDataSet = Nothing


        Set_ReceivedBy = True

    End Function
    ''' <summary>
    ''' Uses the same DataSet binding as received-by, keyed on SolutionTypeID, which
    ''' Get_FormCallDetails later reads back with CInt.
    ''' </summary>
    Function Set_SolutionType(ByVal intListValue As Integer) As Boolean

        Dim oSqlDatabase As SqlDatabase
        Dim oDataSet As DataSet
        Dim intItem As Integer

        oSqlDatabase = New SqlDatabase(strConnect)
        oDataSet = New DataSet

        strSQL = "SELECT SolutionTypeID, SolutionTypeText From tbl_SolutionTypes Order By SolutionTypeID"
        oDataSet = oSqlDatabase.ExecuteDataSet(CommandType.Text, strSQL)
        Me.lstSolutionType.DataSource = oDataSet.Tables(0).DefaultView
        Me.lstSolutionType.DataValueField = "SolutionTypeID"
        Me.lstSolutionType.DataTextField = "SolutionTypeText"
        Me.lstSolutionType.DataBind()
        If Not intListValue = 0 Then
            intItem = Me.lstSolutionType.Items.IndexOf(Me.lstSolutionType.Items.FindByValue(intListValue.ToString))
            If Not intItem = -1 Then
                Me.lstSolutionType.SelectedIndex = intItem
            End If
        End If

        oDataSet.Dispose()
        oDataSet = Nothing


        Set_SolutionType = True

    End Function
    ''' <summary>
    ''' Lists every priority, each with an optional label from tbl_QueueDueDates for the given
    ''' queue, so the text can differ by queue while the values stay plain priority IDs.
    ''' </summary>
    Function Set_Priority(ByVal intQueueID As Integer, ByVal intListValue As Integer) As Boolean

        Dim oSqlDatabase As SqlDatabase
        Dim oSQLDataReader As SqlClient.SqlDataReader
        Dim intItem As Integer
        Dim intPriorityID As Integer
        Dim strLabel As String = String.Empty

        Set_Priority = False

        oSqlDatabase = New SqlDatabase(strConnect)

        ' The subquery returns NULL when the queue has no row for a priority, and the reader loop
        ' checks for that.
        strSQL = "SELECT tbl_Priority.PriorityID, tbl_Priority.PriorityDesc, (Select tbl_QueueDueDates.DisplayLabel From tbl_QueueDueDates Where QueueID = " & intQueueID.ToString & " And PriorityID = tbl_Priority.PriorityID) AS DisplayLabel From tbl_Priority Order By tbl_Priority.PriorityID"

        oSQLDataReader = CType(oSqlDatabase.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
        Try
            ' Clearing first keeps repeated calls, for example after a queue change, from
            ' duplicating entries; there is no placeholder item.
            Me.lstPriority.Items.Clear()

            'Loop through the datareader and add the items to our selection list
            While oSQLDataReader.Read()
                intPriorityID = CInt(oSQLDataReader("PriorityID"))
                ' The text is the ID, plus a space and the label when one exists. For example,
                ' priority 2 with label "4 hours" shows "2 4 hours", and without a label it shows
                ' "2".
                If Not IsDBNull(oSQLDataReader("DisplayLabel")) Then
                    strLabel = intPriorityID.ToString & " " & CStr(oSQLDataReader("DisplayLabel"))
                Else
                    strLabel = intPriorityID.ToString
                End If
                Me.lstPriority.Items.Add(New ListItem(strLabel, intPriorityID.ToString))

            End While
            Me.lstPriority.DataBind()
            ' A value of 0 or an unmatched ID leaves the default selection in place.
            If Not intListValue = 0 Then
                intItem = Me.lstPriority.Items.IndexOf(Me.lstPriority.Items.FindByValue(intListValue.ToString))
                If Not intItem = -1 Then
                    Me.lstPriority.SelectedIndex = intItem
                End If
            End If

        Finally
            ' The reader is closed in the Finally block even if building the list fails.
            oSQLDataReader.Close()
            oSQLDataReader = Nothing
        End Try


        Set_Priority = True

    End Function

End Class
