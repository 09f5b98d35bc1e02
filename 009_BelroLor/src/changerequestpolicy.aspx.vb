' Serves an administrator-only page that edits one change request policy: its name, type and
' active flag, the criteria it holds (type, queue, skill group, three keys, priority, product,
' service area, symptom code), its approvers and a relative decision deadline. On the first
' request Page_Load loads the policy named in the query string into the shared ChangeRequestPolicy
' object, then each Set_ method fills one control and preselects the stored value. On postback
' Update_Click copies every control and posted field back into that same object and saves it, and
' the page then redirects to a closing page. Hidden fields carry the policy ID and the approvers
' as JSON between the two requests.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Partial Class manage_changerequestpolicy
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Read once per page instance. Page_Load hands it to the library objects, and each Set_ method
    ''' passes it to its own helper or database.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private oSecurityCheck As New SecurityCheck()
    Private oSecurityProfile As New AlreRen.belroLor.Library.SecurityProfile()
    ''' <summary>
    ''' Shared across the request. Page_Load fills it from the database, the Set_ methods and
    ''' Set_Approvers read its values, and Update_Click overwrites it from the posted form before
    ''' saving. When no policy is loaded, the controls show its property defaults.
    ''' </summary>
    Private oChangeRequestPolicy As New ChangeRequestPolicy()
    ''' <summary>
    ''' Supplies the configurable captions assigned at the end of Page_Load.
    ''' </summary>
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings()

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim policyID As Integer = 0


        ' The connection strings must be set before RunCheck, Get_ChangeRequestPolicy or
        ' Save_ChangeRequestPolicy is called.
        oSecurityCheck.ConnectionString = strConnect
        oSecurityProfile.ConnectionString = strConnect
        oChangeRequestPolicy.ConnectionString = strConnect

        ' A failed check and a non-administrator both go to the denied page. Response.Redirect
        ' ends the response, so nothing below runs for them.
        If oSecurityCheck.RunCheck = True Then
            If Not oSecurityCheck.IsAdministrator Then
                Response.Redirect("../../denied.aspx")
            End If
        Else
            Response.Redirect("../../denied.aspx")
        End If

        If Not Page.IsPostBack Then

            ' A missing or non-numeric policyid means a new policy, which is carried as ID 0.
            If IsNumeric(Request.QueryString("policyid")) Then
                policyID = CType(Request.QueryString("policyid"), Integer)
            Else
                policyID = 0
            End If

            'Load criteria from exisiting policy
            If policyID > 0 Then
                oChangeRequestPolicy.PolicyID = policyID

                ' If the load fails, the ID is reset to 0 so the hidden field does not carry an ID
                ' that could not be read.
                If oChangeRequestPolicy.Get_ChangeRequestPolicy = False Then
                    policyID = 0
                End If
            End If
        Else
            'Save the policy changes
            Update_Click()
            ' Saving happens before any control is refilled. The redirect ends the response, so
            ' the list-building code below only runs on the first request.
            Response.Redirect("../../close.htm")
        End If

        ' hdnPolicyID carries the ID to the postback, where Update_Click reads it back into
        ' PolicyID.
        hdnPolicyID.Value = policyID.ToString
        txtPolicyName.Text = oChangeRequestPolicy.PolicyName
        cboxEnablePolicy.Checked = oChangeRequestPolicy.IsActive
        cboxOnlyWorkingHours.Checked = oChangeRequestPolicy.IsWorkingHours
        txtInstructions.Text = oChangeRequestPolicy.PolicyDetails

        Page.DataBind()

        ' Each Set_ call builds its list and then selects the stored value. A value of 0, or one
        ' not in the list, leaves the first entry selected.
        Set_PolicyType(oChangeRequestPolicy.PolicyType)
        Set_Priority(oChangeRequestPolicy.PriorityID)
        Set_ChangeRequestTypes(oChangeRequestPolicy.ChangeRequestTypeID)
        Set_Queue(oChangeRequestPolicy.QueueID)
        ' Skill groups depend on the stored queue, so this list only shows groups linked to that
        ' queue.
        Set_SkillGroup(oChangeRequestPolicy.GroupID, oChangeRequestPolicy.QueueID)
        ' The three key lists cascade. Level 1 is filtered by queue, level 2 also by the stored
        ' Key1, and level 3 by Key1 and Key2. With Key1 at 0, as for a new policy, level 2 only
        ' matches key-set rows whose primary key ID is 0.
        Set_KeyList(oChangeRequestPolicy.QueueID, 1, 0, 0, oChangeRequestPolicy.Key1)
        Set_KeyList(oChangeRequestPolicy.QueueID, 2, oChangeRequestPolicy.Key1, 0, oChangeRequestPolicy.Key2)
        Set_KeyList(oChangeRequestPolicy.QueueID, 3, oChangeRequestPolicy.Key1, oChangeRequestPolicy.Key2, oChangeRequestPolicy.Key3)
        Set_ProductType(oChangeRequestPolicy.ProductTypeID)
        Set_Product(oChangeRequestPolicy.ProductID)
        Set_ServiceArea(oChangeRequestPolicy.ServiceAreaID)
        Set_SymptomCode(oChangeRequestPolicy.SymptomCodeID)
        ' RelativeDueDate is a count of hours, which is split back into weeks, days and hours.
        Set_DecisionDueDate(oChangeRequestPolicy.RelativeDueDate)
        ' Set_Approvers also builds the minimum-approvers list from the approver count and the
        ' loaded MinNumApprovers.
        Set_Approvers(oChangeRequestPolicy.PolicyApprovers)

        ' The captions are looked up in SysLabels by key. lblCustLabel4 takes key SysLabel43; the
        ' others take the key with their own number.
        lblCustLabel4.Text = CType(oGlobalSettings.SysLabels("SysLabel43"), String)
        lblCustLabel8.Text = CType(oGlobalSettings.SysLabels("SysLabel8"), String)
        lblCustLabel9.Text = CType(oGlobalSettings.SysLabels("SysLabel9"), String)
        lblCustLabel11.Text = CType(oGlobalSettings.SysLabels("SysLabel11"), String)
        lblCustLabel12.Text = CType(oGlobalSettings.SysLabels("SysLabel12"), String)
        lblCustLabel13.Text = CType(oGlobalSettings.SysLabels("SysLabel13"), String)
        lblCustLabel14.Text = CType(oGlobalSettings.SysLabels("SysLabel14"), String)
    End Sub
    ''' <summary>
    ''' Copies every form value into oChangeRequestPolicy and returns what Save_ChangeRequestPolicy
    ''' returns. Server controls are read through their properties, and CType throws if one of them
    ''' holds a non-numeric value.
    ''' </summary>
    Public Function Update_Click() As Integer
        Dim intReturn As Integer = 0

        ' The ID comes from the hidden field set in Page_Load, so the save acts on the policy that
        ' was loaded, or on ID 0.
        oChangeRequestPolicy.PolicyID = CType(hdnPolicyID.Value, Integer)
        oChangeRequestPolicy.PolicyName = CType(txtPolicyName.Text, String)
        oChangeRequestPolicy.PolicyType = CType(lstPolicyType.SelectedValue, Integer)
        oChangeRequestPolicy.IsActive = cboxEnablePolicy.Checked

        oChangeRequestPolicy.ChangeRequestTypeID = CType(lstChangeRequestType.SelectedValue, Integer)
        oChangeRequestPolicy.QueueID = CType(lstQueue.Value, Integer)
       
        ' Skill group, the three keys and the minimum approvers are read from the raw posted form
        ' by field name. A missing or non-numeric value is stored as 0.
        If IsNumeric(Request.Form("lstSkillGroup")) Then
            oChangeRequestPolicy.GroupID = CType(Request.Form("lstSkillGroup"), Integer)
        Else
            oChangeRequestPolicy.GroupID = 0
        End If
        If IsNumeric(Request.Form("lstKey1")) Then
            oChangeRequestPolicy.Key1 = CType(Request.Form("lstKey1"), Integer)
        Else
            oChangeRequestPolicy.Key1 = 0
        End If
        If IsNumeric(Request.Form("lstKey2")) Then
            oChangeRequestPolicy.Key2 = CType(Request.Form("lstKey2"), Integer)
        Else
            oChangeRequestPolicy.Key2 = 0
        End If
        If IsNumeric(Request.Form("lstKey3")) Then
            oChangeRequestPolicy.Key3 = CType(Request.Form("lstKey3"), Integer)
        Else
            oChangeRequestPolicy.Key3 = 0
        End If
        oChangeRequestPolicy.PriorityID = CType(lstPriority.Value, Integer)
        oChangeRequestPolicy.ProductTypeID = CType(lstProductType.Value, Integer)
        oChangeRequestPolicy.ProductID = CType(lstProduct.Value, Integer)
        oChangeRequestPolicy.ServiceAreaID = CType(lstServiceArea.Value, Integer)
        oChangeRequestPolicy.SymptomCodeID = CType(lstSymptomCode.Value, Integer)
        oChangeRequestPolicy.IsWorkingHours = CType(cboxOnlyWorkingHours.Checked, Boolean)
        oChangeRequestPolicy.PolicyDetails = txtInstructions.Text

        ' Rebuilds the hour count as hours + days × 24 + weeks × 168. For example, 2 weeks, 3 days
        ' and 5 hours give 5 + 72 + 336 = 413. The largest choice, 99 weeks, 6 days and 23 hours,
        ' gives 16799. Here intReturn is only a running total.
        intReturn = CType(lstHours.SelectedValue, Integer)
        intReturn = intReturn + (CType(lstDays.SelectedValue, Integer) * 24)
        intReturn = intReturn + (CType(lstWeeks.SelectedValue, Integer) * 168)
        oChangeRequestPolicy.RelativeDueDate = intReturn

        If IsNumeric(Request.Form("lstMinApprovers")) Then
            oChangeRequestPolicy.MinNumApprovers = CType(Request.Form("lstMinApprovers"), Integer)
        Else
            oChangeRequestPolicy.MinNumApprovers = 0
        End If

        ' hdnJSONApprovers holds the approver list as JSON posted back from the client, and it is
        ' handed to SetApprovers before the save.
        oChangeRequestPolicy.SetApprovers(hdnJSONApprovers.Value)
        Return oChangeRequestPolicy.Save_ChangeRequestPolicy
    End Function
    ''' <summary>
    ''' Adds the two fixed policy types, Simultaneous as 1 and Sequential as 2. A value of 0 keeps
    ''' Simultaneous selected.
    ''' </summary>
    Public Function Set_PolicyType(ByVal intListValue As Integer) As Boolean
        Dim intLoop As Integer = 0

        lstPolicyType.Items.Insert(0, New ListItem("Simultaneous", "1"))
        lstPolicyType.Items.Insert(1, New ListItem("Sequential", "2"))

        If intListValue <> 0 Then
            intLoop = lstPolicyType.Items.IndexOf(lstPolicyType.Items.FindByValue(intListValue.ToString))
            If intLoop <> -1 Then
                lstPolicyType.SelectedIndex = intLoop
            End If
        End If
        Return True
    End Function
    Public Function Set_Priority(ByVal intListValue As Integer) As Boolean
        Dim intLoop As Integer = 0
        Dim TempWebTools As New SystemWebTools
       
        TempWebTools.ConnectionString = strConnect
        ' Fills the list with PriorityID values and PriorityDesc text in ID order. This list is
        ' filled with False and gets { Any } at position 0, while the lists filled with True below
        ' get it at position 1.
        TempWebTools.Set_HTMLListBox(lstPriority, "SELECT PriorityID, PriorityDesc FROM tbl_Priority ORDER BY PriorityID", "PriorityID", "PriorityDesc", False, intListValue)
        
        ' -2 is the value Update_Click saves when { Any } is chosen, and it is placed first.
        lstPriority.Items.Insert(0, New ListItem("{ Any }", "-2"))

        If intListValue <> 0 Then
            intLoop = lstPriority.Items.IndexOf(lstPriority.Items.FindByValue(intListValue.ToString))
            If intLoop <> -1 Then
                lstPriority.SelectedIndex = intLoop
            End If
        End If

        Return True
    End Function
    Public Function Set_ChangeRequestTypes(ByVal intListValue As Integer) As Boolean
        Dim intLoop As Integer = 0
        Dim TempWebTools As New SystemWebTools

        TempWebTools.ConnectionString = strConnect
        ' Filled through Set_ListBox and ordered by title, because Update_Click reads this list
        ' through SelectedValue.
        TempWebTools.Set_ListBox(lstChangeRequestType, "SELECT ChangeRequestTypeID, ChangeRequestTypeTitle FROM tbl_ChangeRequestType ORDER BY ChangeRequestTypeTitle", "ChangeRequestTypeID", "ChangeRequestTypeTitle", False, intListValue)
        lstChangeRequestType.Items.Insert(0, New ListItem("{ Any }", "-2"))

        If intListValue <> 0 Then
            intLoop = lstChangeRequestType.Items.IndexOf(lstChangeRequestType.Items.FindByValue(intListValue.ToString))
            If intLoop <> -1 Then
                lstChangeRequestType.SelectedIndex = intLoop
            End If
        End If

        Return True
    End Function
    Public Function Set_Queue(ByVal intListValue As Integer) As Boolean
        Dim intLoop As Integer = 0
        Dim TempWebTools As New SystemWebTools

       
        TempWebTools.ConnectionString = strConnect
        ' Queues are ordered by name. The chosen queue also decides which skill groups and keys
        ' Page_Load offers.
        TempWebTools.Set_HTMLListBox(lstQueue, "SELECT QueueID, QueueName FROM tbl_Queues ORDER BY QueueName", "QueueID", "QueueName", False, intListValue)
        lstQueue.Items.Insert(0, New ListItem("{ Any }", "-2"))

        If intListValue <> 0 Then
            intLoop = lstQueue.Items.IndexOf(lstQueue.Items.FindByValue(intListValue.ToString))
            If intLoop <> -1 Then
                lstQueue.SelectedIndex = intLoop
            End If
        End If

        Return True
    End Function

    Public Function Set_SkillGroup(ByVal intListValue As Integer, ByVal intQueueID As Integer) As Boolean
        Dim intLoop As Integer = 0
        Dim TempWebTools As New SystemWebTools

       
        TempWebTools.ConnectionString = strConnect
    ' Keeps only groups with GroupStatus 1 that are linked to intQueueID, ordered by GroupName.
    TempWebTools.Set_HTMLListBox(lstSkillGroup, "SELECT DISTINCT tbl_QueueGroups.QueueID, tbl_QueueGroups.GroupID, tbl_Groups.GroupName, tbl_Groups.GroupStatus FROM tbl_QueueGroups INNER JOIN tbl_Groups ON tbl_QueueGroups.GroupID = tbl_Groups.GroupID WHERE QueueID = " & intQueueID.ToString & " AND GroupStatus = 1 Order By GroupName", "GroupID", "GroupName", True, intListValue)

        ' Inserting at position 1 needs an entry already at position 0, so { Any } ends up second.
        ' The product type, product, service area and symptom code lists follow the same pattern.
        lstSkillGroup.Items.Insert(1, New ListItem("{ Any }", "-2"))

        If intListValue <> 0 Then
            intLoop = lstSkillGroup.Items.IndexOf(lstSkillGroup.Items.FindByValue(intListValue.ToString))
            If intLoop <> -1 Then
                lstSkillGroup.SelectedIndex = intLoop
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Lists every product type by name, with no filter, and then adds { Any } as -2.
    ''' </summary>
    Public Function Set_ProductType(ByVal intListValue As Integer) As Boolean
        Dim intLoop As Integer = 0
        Dim TempWebTools As New SystemWebTools

     
        TempWebTools.ConnectionString = strConnect
        TempWebTools.Set_HTMLListBox(lstProductType, "SELECT tbl_ProductType.ProductTypeID ,tbl_ProductType.ProductType " & _
                                      "FROM tbl_ProductType ORDER BY ProductType", "ProductTypeID", "ProductType", True, intListValue)

        lstProductType.Items.Insert(1, New ListItem("{ Any }", "-2"))

        If intListValue <> 0 Then
            intLoop = lstProductType.Items.IndexOf(lstProductType.Items.FindByValue(intListValue.ToString))
            If intLoop <> -1 Then
                lstProductType.SelectedIndex = intLoop
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Lists every product by name, independent of the chosen product type.
    ''' </summary>
    Public Function Set_Product(ByVal intListValue As Integer) As Boolean
        Dim intLoop As Integer = 0
        Dim TempWebTools As New SystemWebTools

     
        TempWebTools.ConnectionString = strConnect
        TempWebTools.Set_HTMLListBox(lstProduct, "SELECT tbl_Product.ProductID ,tbl_Product.Product " & _
                                     "FROM tbl_Product ORDER BY Product", "ProductID", "Product", True, intListValue)

        lstProduct.Items.Insert(1, New ListItem("{ Any }", "-2"))

        If intListValue <> 0 Then
            intLoop = lstProduct.Items.IndexOf(lstProduct.Items.FindByValue(intListValue.ToString))
            If intLoop <> -1 Then
                lstProduct.SelectedIndex = intLoop
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Lists every service area by name, with { Any } second.
    ''' </summary>
    Public Function Set_ServiceArea(ByVal intListValue As Integer) As Boolean
        Dim intLoop As Integer = 0
        Dim TempWebTools As New SystemWebTools


        TempWebTools.ConnectionString = strConnect
        TempWebTools.Set_HTMLListBox(lstServiceArea, "SELECT tbl_ServiceArea.ServiceAreaID ,tbl_ServiceArea.ServiceArea " & _
                                     "FROM tbl_ServiceArea ORDER BY ServiceArea", "ServiceAreaID", "ServiceArea", True, intListValue)

        lstServiceArea.Items.Insert(1, New ListItem("{ Any }", "-2"))

        If intListValue <> 0 Then
            intLoop = lstServiceArea.Items.IndexOf(lstServiceArea.Items.FindByValue(intListValue.ToString))
            If intLoop <> -1 Then
                lstServiceArea.SelectedIndex = intLoop
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Lists every symptom code by name, with { Any } second.
    ''' </summary>
    Public Function Set_SymptomCode(ByVal intListValue As Integer) As Boolean
        Dim intLoop As Integer = 0
        Dim TempWebTools As New SystemWebTools

  
        TempWebTools.ConnectionString = strConnect
        TempWebTools.Set_HTMLListBox(lstSymptomCode, "SELECT tbl_SymptomCode.SymptomCodeID ,tbl_SymptomCode.SymptomCode " & _
                                     "FROM tbl_SymptomCode ORDER BY SymptomCode", "SymptomCodeID", "SymptomCode", True, intListValue)

        lstSymptomCode.Items.Insert(1, New ListItem("{ Any }", "-2"))

        If intListValue <> 0 Then
            intLoop = lstSymptomCode.Items.IndexOf(lstSymptomCode.Items.FindByValue(intListValue.ToString))
            If intLoop <> -1 Then
                lstSymptomCode.SelectedIndex = intLoop
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Shows each approver as "First Last (email)", adds " - (Mandatory)" where flagged, and uses
    ''' ContactID as the item value. It also builds a comma-separated run of the approvers' JSON
    ''' objects for the client script.
    ''' </summary>
    Public Sub Set_Approvers(ByVal Approvers As System.Collections.Generic.List(Of ChangeRequestPolicy.ChangeRequestPolicyApprover))
        Dim strJSONApprovers As String = String.Empty
        Dim intLoop As Integer = 0
        Dim strContactID As String = String.Empty
        Dim strFullName As String = String.Empty
        Dim oChangeRequestApprover As ChangeRequestPolicy.ChangeRequestPolicyApprover

        lstCurrentApprovers.Items.Clear()
        ' Approvers must not be Nothing. An empty list gives an empty approver box, empty JSON and
        ' a minimum list holding only { All }.
        For intLoop = 0 To (Approvers.Count - 1)
            oChangeRequestApprover = New ChangeRequestPolicy.ChangeRequestPolicyApprover
            oChangeRequestApprover = Approvers(intLoop)

            strContactID = Approvers(intLoop).ContactID
            strFullName = Approvers(intLoop).FirstName & " " & Approvers(intLoop).LastName & " (" & Approvers(intLoop).Email & ")"
            If Approvers(intLoop).IsMandatory Then
                strFullName = strFullName & " - (Mandatory)"
            End If

            ' The first object is written alone and later ones follow ", ". Two approvers
            ' therefore give "A, B" with no surrounding brackets.
            If strJSONApprovers = String.Empty Then
                strJSONApprovers = ChangeRequestPolicy.SerializeToJsonString(oChangeRequestApprover)
            Else
                strJSONApprovers = strJSONApprovers & ", " & ChangeRequestPolicy.SerializeToJsonString(oChangeRequestApprover)
            End If

            oChangeRequestApprover = Nothing

            ' The box was cleared first, so inserting at intLoop keeps the items in the same order
            ' as Approvers.
            lstCurrentApprovers.Items.Insert(intLoop, New ListItem(strFullName, strContactID))
        Next

        'JSON is rendered out to client side (helps with reloading approvers based on JSON)
        ltJSON.Text = strJSONApprovers
        ltJSON.DataBind()

        ' The number of approvers caps the choices offered for the minimum.
        Set_MinimumApprovers(oChangeRequestPolicy.MinNumApprovers, Approvers.Count)
    End Sub
    ''' <summary>
    ''' Builds the lists for hours 0–23, days 0–6 and weeks 0–99, then splits the stored hour count
    ''' among them. Items are appended without clearing, so the method expects one call per request.
    ''' </summary>
    Public Function Set_DecisionDueDate(ByVal intDecisionDueDate As Integer) As Boolean
        Dim intLoop As Integer = 0

        Dim intWeeks As Integer = 0
        Dim intDays As Integer = 0
        Dim intHours As Integer = 0
        Dim strListItem As String = String.Empty

        For intLoop = 0 To 23 Step 1
            strListItem = intLoop.ToString("00")
            lstHours.Items.Add(New ListItem(strListItem, intLoop.ToString))
        Next
        lstHours.DataBind()

        For intLoop = 0 To 6 Step 1
            strListItem = intLoop.ToString("00")
            lstDays.Items.Add(New ListItem(strListItem, intLoop.ToString))
        Next
        lstDays.DataBind()

        For intLoop = 0 To 99 Step 1
            strListItem = intLoop.ToString("00")
            lstWeeks.Items.Add(New ListItem(strListItem, intLoop.ToString))
        Next
        lstWeeks.DataBind()

        ' Math.Floor over floating division gives whole weeks and days. For 413 hours: weeks = 2
        ' (413/168 = 2.46), the remainder is 77, days = 3 (77/24 = 3.2), and hours = 77 − 72 = 5.
        ' A count of 16800 or more needs more than 99 weeks, which is not found, so the weeks list
        ' stays at 00.
        intWeeks = CType(Math.Floor(intDecisionDueDate / 168), Integer)
        intDays = CType(Math.Floor((intDecisionDueDate - (intWeeks * 168)) / 24), Integer)
        intHours = (intDecisionDueDate - (intWeeks * 168)) - (intDays * 24)

        ' A zero part needs no search, because 00 is already the first entry.
        If intHours <> 0 Then
            intLoop = lstHours.Items.IndexOf(lstHours.Items.FindByValue(intHours.ToString))
            If intLoop <> -1 Then
                lstHours.SelectedIndex = intLoop
            End If
        End If

        If intDays <> 0 Then
            intLoop = lstDays.Items.IndexOf(lstDays.Items.FindByValue(intDays.ToString))
            If intLoop <> -1 Then
                lstDays.SelectedIndex = intLoop
            End If
        End If

        If intWeeks <> 0 Then
            intLoop = lstWeeks.Items.IndexOf(lstWeeks.Items.FindByValue(intWeeks.ToString))
            If intLoop <> -1 Then
                lstWeeks.SelectedIndex = intLoop
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Offers { All } (value 0) and then 1 through intListMax. With three approvers the choices are
    ''' All, 1, 2 and 3. A stored minimum above the approver count is not found and leaves { All }
    ''' selected.
    ''' </summary>
    Public Function Set_MinimumApprovers(ByVal intListValue As Integer, ByVal intListMax As Integer) As Boolean
        Dim intLoop As Integer = 0

        lstMinApprovers.Items.Insert(0, New ListItem("{ All }", "0"))

        If intListMax > 0 Then
            For intLoop = 1 To intListMax
                lstMinApprovers.Items.Add(New ListItem(intLoop.ToString, intLoop.ToString))
            Next
        End If

        lstMinApprovers.DataBind()

        If intListValue <> 0 Then
            intLoop = lstMinApprovers.Items.IndexOf(lstMinApprovers.Items.FindByValue(intListValue.ToString))
            If intLoop <> -1 Then
                lstMinApprovers.SelectedIndex = intLoop
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Fills one of the three cascading key lists; intKeyLevel picks the list, the table and the
    ''' filters. Level 2 filters on intParent1ID and level 3 on both parents. intParent2ID only
    ''' affects level 3.
    ''' </summary>
    Public Function Set_KeyList(ByVal intQueueID As Integer, ByVal intKeyLevel As Integer, ByVal intParent1ID As Integer, ByVal intParent2ID As Integer, ByVal intKeyValue As Integer) As Boolean
        Dim intLoop As Integer = 0
        Dim ialtListItem As Integer = 0
        Dim strSQL As String = String.Empty
        Dim strIDField As String = String.Empty
        Dim strValueField As String = String.Empty
        Dim oDR As SqlDataReader

    
        Select Case intKeyLevel
            Case 1
                ' DISTINCT collapses key IDs that repeat across the queue's key-set rows.
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.PrimaryKeyID, tbl_PrimaryKeys.PrimaryKey " & _
                         "From tbl_QueueKeySets INNER JOIN tbl_PrimaryKeys " & _
                         "ON tbl_QueueKeySets.PrimaryKeyID = tbl_PrimaryKeys.PrimaryKeyID " & _
                         "WHERE QueueID = " & intQueueID.ToString & " Order By PrimaryKey"
                strIDField = "PrimaryKeyID"
                strValueField = "PrimaryKey"
            Case 2
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.SecondaryKeyID, tbl_SecondaryKeys.SecondaryKey " & _
                         "From tbl_QueueKeySets INNER JOIN tbl_SecondaryKeys " & _
                         "ON tbl_QueueKeySets.SecondaryKeyID = tbl_SecondaryKeys.SecondaryKeyID " & _
                         "WHERE QueueID = " & intQueueID.ToString & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString & " Order By SecondaryKey"
                strIDField = "SecondaryKeyID"
                strValueField = "SecondaryKey"
            Case 3
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.TertiaryKeyID, tbl_TertiaryKeys.TertiaryKey " & _
                         "From tbl_QueueKeySets INNER JOIN tbl_TertiaryKeys " & _
                         "ON tbl_QueueKeySets.TertiaryKeyID = tbl_TertiaryKeys.TertiaryKeyID " & _
                         "WHERE QueueID = " & intQueueID.ToString & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString & " AND tbl_QueueKeySets.SecondaryKeyID = " & intParent2ID.ToString & " Order By TertiaryKey"
                strIDField = "TertiaryKeyID"
                strValueField = "TertiaryKey"
        End Select

      
        ' Opens the reader through the Enterprise Library SqlDatabase. The matching branch below
        ' then reads it to the end.
        Dim db = New SqlDatabase(strConnect)
        oDR = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        intLoop = 0
        Select Case intKeyLevel
            Case 1
                ' Each level starts from an empty list holding { Select Below } (0) and { Any }
                ' (-2) ahead of the query rows, so a stored 0 keeps the first entry.
                lstKey1.Items.Clear()
                lstKey1.Items.Insert(0, New ListItem("{ Select Below }", "0"))
                lstKey1.Items.Insert(1, New ListItem("{ Any }", "-2"))
                Do While oDR.Read()
                    intLoop = intLoop + 1
                    ' Each item takes the key text as its label and the key ID as its value, and
                    ' intLoop counts the rows read.
                    lstKey1.Items.Add(New ListItem(CStr(oDR(strValueField)), CStr(oDR(strIDField))))
                Loop
                lstKey1.DataBind()
                If intKeyValue <> 0 Then
                    ialtListItem = lstKey1.Items.IndexOf(lstKey1.Items.FindByValue(intKeyValue.ToString))
                    If ialtListItem <> -1 Then
                        lstKey1.SelectedIndex = ialtListItem
                    End If
                End If
            Case 2
                lstKey2.Items.Clear()
                lstKey2.Items.Insert(0, New ListItem("{ Select Below }", "0"))
                lstKey2.Items.Insert(1, New ListItem("{ Any }", "-2"))
                Do While oDR.Read()
                    intLoop = intLoop + 1
                    lstKey2.Items.Add(New ListItem(CStr(oDR(strValueField)), CStr(oDR(strIDField))))
                Loop
                If intKeyValue <> 0 Then
                    ialtListItem = lstKey2.Items.IndexOf(lstKey2.Items.FindByValue(intKeyValue.ToString))
                    If ialtListItem <> -1 Then
                        lstKey2.SelectedIndex = ialtListItem
                    End If
                End If
            Case 3
                lstKey3.Items.Clear()
                lstKey3.Items.Insert(0, New ListItem("{ Select Below }", "0"))
                lstKey3.Items.Insert(1, New ListItem("{ Any }", "-2"))
                Do While oDR.Read()
                    intLoop = intLoop + 1
                    lstKey3.Items.Add(New ListItem(CStr(oDR(strValueField)), CStr(oDR(strIDField))))
                Loop

                If intKeyValue <> 0 Then
                    ialtListItem = lstKey3.Items.IndexOf(lstKey3.Items.FindByValue(intKeyValue.ToString))
                    If ialtListItem <> -1 Then
                        lstKey3.SelectedIndex = ialtListItem
                    End If
                End If
        End Select

        ' Closes the reader after whichever branch ran.
        oDR.Close()
        oDR = Nothing

        Return True
    End Function
End Class
