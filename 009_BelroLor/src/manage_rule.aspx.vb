' Edits one call routing rule. On the first request it loads the rule named by the query string
' into dropdowns, checkboxes and text fields. On a post back it copies those fields back into the
' rule and saves it. Page_Load checks the routing module license on every request. On first load
' it fills each list through a Set_ helper that queries a lookup table, adds a zero-valued
' placeholder at the top and preselects the rule's stored ID. On post back only administrators get
' through: Set_Rule fills the shared oRoutingRule from the form and calls Set_RouteDetails, and
' then the browser is sent to close.htm.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class manage_rule
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Shared by every Set_ helper; each one assigns its own query text before executing it, so no
    ''' value carries from one helper to the next.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' Read from the application configuration when the page object is built, so it is ready before
    ''' Page_Load; the lookup queries, the date formatter and the routing rule all use it, while
    ''' oSecurityCheck gets its connection string from oGlobalSettings instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegionID As Integer = 0
    ''' <summary>
    ''' 0 is the value the page falls back to when the query string or hidden field is not numeric,
    ''' or when the requested rule could not be loaded.
    ''' </summary>
    Dim intRuleID As Integer = 0
    Dim oSecurityCheck As New SecurityCheck
    Public oDateFormat As DateFormatTools

    ''' <summary>
    ''' Created fresh for every request, so its values come only from Get_RouteDetails on first load
    ''' or from the form fields on post back.
    ''' </summary>
    Public oRoutingRule As New RoutingRule
    Public oGlobalSettings As New GlobalSettings

    ''' <summary>
    ''' Runs the license check on every request. It then either fills the form from the stored rule
    ''' (first load) or saves the posted form and closes the window (post back).
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The security object needs its connection string before either branch below calls
        ' RunCheck.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        intRegionID = oGlobalSettings.Region

        Dim blnAuthorize As Boolean = False
        Dim oAppLicense As New ApplicationLicense

        'Check if we are licensed for this module
        oAppLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' The module is only asked about when the key check passes; a failed key check leaves
        ' blnAuthorize False and leads to the redirect below.
        If oAppLicense.CheckLicenseKey("") = True Then
            blnAuthorize = oAppLicense.CheckModule(ApplicationLicense.ModuleType.Routing)
        End If
        oAppLicense = Nothing

        If blnAuthorize = False Then
            ' Response.Redirect with a single argument ends the response, so an unlicensed request
            ' never reaches the rule loading or saving code.
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=2")
        End If

        oDateFormat = New DateFormatTools(strConnect)

        ' Must be set before Get_RouteDetails or Set_RouteDetails is called on the rule object.
        oRoutingRule.ConnectionString = strConnect

        If Not Page.IsPostBack Then

            ' IsNumeric guards the conversion: "ruleid=12" loads rule 12, while a missing or text
            ' value such as "ruleid=abc" leaves the ID at 0. If loading 12 fails, the ID drops
            ' back to 0 but the form is still filled from whatever the rule object holds.
            If IsNumeric(Request.QueryString("ruleid")) Then
                intRuleID = Request.QueryString("ruleid")
                oRoutingRule.RuleID = intRuleID
                If oRoutingRule.Get_RouteDetails = False Then
                    intRuleID = 0
                End If
            Else
                intRuleID = 0
            End If

            ' The post back reads the rule ID from this hidden field, so the value chosen here
            ' decides which rule Set_Rule saves.
            hdnRuleID.Value = intRuleID.ToString

            txtName.Value = oRoutingRule.RuleName
            ' Binds page-level expressions before the lists are filled; each Set_ helper below
            ' then binds its own list with its own data source.
            Page.DataBind()

            ' Every list helper takes the stored ID to preselect; an ID of 0 or one no longer in
            ' its table leaves the placeholder at index 0 selected.
            Set_Templates(oRoutingRule.TemplateID, 1)
            Set_Queues(oRoutingRule.QueueID)
            Set_Groups(oRoutingRule.GroupID)
            Set_Users(oRoutingRule.UserID)
            ' The first argument picks the primary, secondary or tertiary key table inside
            ' Set_Keys.
            Set_Keys(1, oRoutingRule.Key1)
            Set_Keys(2, oRoutingRule.Key2)
            Set_Keys(3, oRoutingRule.Key3)
            Set_CallTypes(oRoutingRule.CallTypeID)
            Set_Priority(oRoutingRule.PriorityID)
            Set_Urgencies(oRoutingRule.UrgencyID)
            Set_Risks(oRoutingRule.RiskID)
            Set_ProductTypes(oRoutingRule.ProductTypeID)
            Set_Products(oRoutingRule.ProductID)
            Set_Impact(oRoutingRule.ImpactID)
            Set_ServiceArea(oRoutingRule.ServiceAreaID)
            Set_SymptomCode(oRoutingRule.SymptomCodeID)
            Set_CauseCode(oRoutingRule.CauseCodeID)
            ' Rule 3 has no text box; its comma-separated data is shown as separate entries in
            ' lstWords.
            Set_Words(oRoutingRule.Rule3Data)
            cbApplyRule.Checked = oRoutingRule.RouteStatus
            cbOpenConfirmation.Checked = oRoutingRule.OpenConfirmation

            ' A nonzero record ID is taken to mean the sub-rule exists, so its checkbox is ticked
            ' and, for rules 1 and 2, its text is shown.
            If oRoutingRule.Rule1RecID <> 0 Then
                cbRule1.Checked = True
                txtRule1.Value = oRoutingRule.Rule1Data
            End If

            If oRoutingRule.Rule2RecID <> 0 Then
                cbRule2.Checked = True
                txtRule2.Value = oRoutingRule.Rule2Data
            End If

            If oRoutingRule.Rule3RecID <> 0 Then
                cbRule3.Checked = True
            End If

            ' The OK button stays disabled unless RunCheck passes and the user is an
            ' administrator, so other users can view the rule but not submit it from this button.
            btnOK.Disabled = True
            If oSecurityCheck.RunCheck = True Then
                If oSecurityCheck.IsAdministrator Then
                    btnOK.Disabled = False
                End If
            End If

        Else
            ' Non-administrators are sent to close.htm before anything is saved; OrElse skips the
            ' IsAdministrator call when RunCheck has already failed.
            If oSecurityCheck.RunCheck = False OrElse oSecurityCheck.IsAdministrator = False Then
                Response.Redirect("../../close.htm")
            End If

            ' The rule ID comes back from the hidden field written on first load; a non-numeric
            ' value becomes 0.
            If IsNumeric(hdnRuleID.Value) Then
                intRuleID = hdnRuleID.Value
            Else
                intRuleID = 0
            End If

            Set_Rule(intRuleID)
            ' The window is closed whether or not the save reports success.
            Response.Redirect("../../close.htm")
        End If

    End Sub

    ''' <summary>
    ''' Copies every form field into oRoutingRule and returns whatever Set_RouteDetails returns. The
    ''' rule ID is read again from hdnRuleID rather than taken from the parameter.
    ''' </summary>
    Function Set_Rule(ByVal intRuleID As Integer) As Integer

        If IsNumeric(hdnRuleID.Value) Then
            oRoutingRule.RuleID = hdnRuleID.Value
        Else
            oRoutingRule.RuleID = 0
        End If

        ' Index 0 is the "{ Select Below }" placeholder, so only a real template choice takes this
        ' branch. When a template is chosen, only TemplateID is set, and the queue, group, user,
        ' key and classification lists are not read. Otherwise TemplateID keeps the value the new
        ' rule object starts with.
        If lstCallTemplates.SelectedIndex > 0 Then
            oRoutingRule.TemplateID = lstCallTemplates.Value
        Else
            ' Each SelectedItem.Value is the ID string bound by the matching Set_ helper; a
            ' placeholder selection gives "0".
            oRoutingRule.QueueID = lstQueue.SelectedItem.Value
            oRoutingRule.GroupID = lstGroup.SelectedItem.Value
            oRoutingRule.UserID = lstUser.SelectedItem.Value
            oRoutingRule.Key1 = lstKey1.SelectedItem.Value
            oRoutingRule.Key2 = lstKey2.SelectedItem.Value
            oRoutingRule.Key3 = lstKey3.SelectedItem.Value
            oRoutingRule.CallTypeID = lstCallType.SelectedItem.Value
            oRoutingRule.PriorityID = lstPriority.SelectedItem.Value
            oRoutingRule.UrgencyID = lstUrgency.SelectedItem.Value
            oRoutingRule.RiskID = lstRisk.SelectedItem.Value
            oRoutingRule.ProductTypeID = lstProductType.SelectedItem.Value
            oRoutingRule.ProductID = lstProduct.SelectedItem.Value
            oRoutingRule.ImpactID = lstImpact.SelectedItem.Value
            oRoutingRule.ServiceAreaID = lstServiceArea.SelectedItem.Value
            oRoutingRule.SymptomCodeID = lstSymptomCode.SelectedItem.Value
            oRoutingRule.CauseCodeID = lstCauseCode.SelectedItem.Value
        End If

        ' The name, the apply flag and the confirmation flag are saved in both template and
        ' non-template cases.
        oRoutingRule.RuleName = txtName.Value
        oRoutingRule.RouteStatus = cbApplyRule.Checked
        oRoutingRule.OpenConfirmation = cbOpenConfirmation.Checked

        ' Data is kept only when the box is ticked and the text is not empty. For example, a
        ' ticked box with empty text saves "", the same as an unticked box.
        If cbRule1.Checked And txtRule1.Value <> "" Then
            oRoutingRule.Rule1Data = txtRule1.Value
        Else
            oRoutingRule.Rule1Data = ""
        End If

        If cbRule2.Checked And txtRule2.Value <> "" Then
            oRoutingRule.Rule2Data = txtRule2.Value
        Else
            oRoutingRule.Rule2Data = ""
        End If

        ' Rule 3 reads the hidden field hdnRule3, not lstWords, so words added on the page reach
        ' the server only through that field's value.
        If cbRule3.Checked And hdnRule3.Value <> "" Then
            oRoutingRule.Rule3Data = hdnRule3.Value
        Else
            oRoutingRule.Rule3Data = ""
        End If

        Return oRoutingRule.Set_RouteDetails

    End Function

#Region " Public Functions "

    ''' <summary>
    ''' Fills lstCallTemplates from tbl_CallTemplates in name order and preselects intListValue. It
    ''' returns True whenever the query succeeds, since there is no other return path.
    ''' </summary>
    Function Set_Templates(ByVal intListValue As Integer, ByVal intRecordTypeID As Integer) As Boolean

        Dim intCount As Integer = 0

        Dim db As New SqlDatabase(strConnect)
        Dim dsTemplates As New DataSet

        strSQL = "SELECT TemplateID, TemplateName FROM tbl_CallTemplates ORDER BY TemplateName"
        dsTemplates = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstCallTemplates.DataSource = dsTemplates.Tables(0).DefaultView
        lstCallTemplates.DataValueField = "TemplateID"
        lstCallTemplates.DataTextField = "TemplateName"
        lstCallTemplates.DataBind()

        ' Inserted after DataBind so that binding does not replace it; its value "0" matches the
        ' "nothing chosen" ID that the other code tests for.
        lstCallTemplates.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            ' FindByValue returns Nothing when no item has that value, and IndexOf(Nothing) gives
            ' -1, which leaves the placeholder selected. For example, ID 7 in the third bound row
            ' is found at index 3, because the placeholder sits at 0.
            intCount = lstCallTemplates.Items.IndexOf(lstCallTemplates.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then lstCallTemplates.SelectedIndex = intCount
        End If

        dsTemplates.Dispose()
        dsTemplates = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Same pattern as Set_Templates for tbl_Queues: bind in name order, add a zero placeholder,
    ''' preselect the stored queue.
    ''' </summary>
    Function Set_Queues(ByVal intListValue As Integer) As Boolean

        Dim intCount As Integer = 0

        Dim db As New SqlDatabase(strConnect)
        Dim dsQueues As New DataSet

        strSQL = "SELECT QueueID, QueueName FROM tbl_Queues ORDER BY QueueName"
        dsQueues = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstQueue.DataSource = dsQueues.Tables(0).DefaultView
        lstQueue.DataValueField = "QueueID"
        lstQueue.DataTextField = "QueueName"
        lstQueue.DataBind()

        lstQueue.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        'Select the desired queue
        If intListValue <> 0 Then
            intCount = lstQueue.Items.IndexOf(lstQueue.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then lstQueue.SelectedIndex = intCount
        End If

        dsQueues.Dispose()
        dsQueues = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Same pattern for tbl_Groups, except the placeholder reads "{ Unassigned }" because a rule
    ''' may have no group.
    ''' </summary>
    Function Set_Groups(ByVal intListValue As Integer) As Boolean

        Dim intCount As Integer = 0

        Dim db As New SqlDatabase(strConnect)
        Dim dsQueues As New DataSet

        strSQL = "SELECT GroupID, GroupName From tbl_Groups Order By GroupName"
        dsQueues = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstGroup.DataSource = dsQueues.Tables(0).DefaultView
        lstGroup.DataValueField = "GroupID"
        lstGroup.DataTextField = "GroupName"
        lstGroup.DataBind()

        lstGroup.Items.Insert(0, New ListItem("{ Unassigned }", "0"))

        If intListValue <> 0 Then
            intCount = lstGroup.Items.IndexOf(lstGroup.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then lstGroup.SelectedIndex = intCount
        End If

        dsQueues.Dispose()
        dsQueues = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Builds lstUser by hand from a data reader so that first and last names can be joined into
    ''' one display text, with the user ID as each item's value.
    ''' </summary>
    Function Set_Users(ByVal intListValue As Integer) As Boolean

        Dim intCount As Integer = 0
        Dim intUserID As Integer = 0
        Dim strFirstName As String = ""
        Dim strLastName As String = ""
        Dim strFullName As String = ""

        ' Because the list is filled by Items.Add rather than by binding, the placeholder goes in
        ' first and stays at index 0.
        lstUser.Items.Insert(0, New ListItem("{ Unassigned }", "0"))

        Dim db As New SqlDatabase(strConnect)

        Dim dr As SqlClient.SqlDataReader
        'Get A list of Users
        strSQL = "SELECT tbl_Users.UserID, tbl_Users.FirstName, tbl_Users.LastName " & _
            "FROM tbl_Users WHERE Archived = 0 OR Archived IS NULL " & _
            "ORDER BY tbl_Users.LastName"
        dr = db.ExecuteReader(CommandType.Text, strSQL)

        Do While dr.Read
            ' A non-numeric ID gives the value "0", the same as the placeholder.
            If IsNumeric(dr("UserID")) Then
                intUserID = CType(dr("UserID"), Integer)
            Else
                intUserID = 0
            End If

            strFullName = ""
            If Not (IsDBNull(dr("FirstName"))) Then
                strFirstName = dr("FirstName")
            Else
                strFirstName = ""
            End If

            If Not (IsDBNull(dr("LastName"))) Then
                strLastName = dr("LastName")
            Else
                strLastName = ""
            End If

            ' Null name parts become empty strings, so a user with first name "Ann" and a null
            ' last name is shown as "Ann " with a trailing space.
            strFullName = strFirstName & " " & strLastName
            lstUser.Items.Add(New ListItem(strFullName, intUserID.ToString))
        Loop

        ' The reader is closed before the preselection step below.
        dr.Close()
        dr = Nothing

        lstUser.DataBind()

        If Not (intListValue = 0) Then
            intCount = lstUser.Items.IndexOf(lstUser.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then lstUser.SelectedIndex = intCount
        End If

        Return True

    End Function

    ''' <summary>
    ''' Fills lstPriority with a "{ Default }" placeholder. Unlike the other lists, it is ordered by
    ''' PriorityID rather than by the description text.
    ''' </summary>
    Function Set_Priority(ByVal intListValue As Integer) As Boolean

        Dim intCount As Integer = 0

        Dim db As New SqlDatabase(strConnect)
        Dim dsPriority As New DataSet

        strSQL = "SELECT PriorityID, PriorityDesc From tbl_Priority Order By PriorityID"
        dsPriority = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstPriority.DataSource = dsPriority.Tables(0).DefaultView
        lstPriority.DataValueField = "PriorityID"
        lstPriority.DataTextField = "PriorityDesc"
        lstPriority.DataBind()

        lstPriority.Items.Insert(0, New ListItem("{ Default }", "0"))

        If intListValue <> 0 Then
            intCount = lstPriority.Items.IndexOf(lstPriority.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then lstPriority.SelectedIndex = intCount
        End If

        dsPriority.Dispose()
        dsPriority = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Same bind, placeholder and preselect pattern for tbl_CallType, ordered by title with a "{
    ''' Default }" placeholder.
    ''' </summary>
    Function Set_CallTypes(ByVal intListValue As Integer) As Boolean

        Dim intCount As Integer = 0

        Dim db As New SqlDatabase(strConnect)

        Dim dsCallTypes As New DataSet

        strSQL = "SELECT CallTypeID, CallTypeTitle From tbl_CallType Order By CallTypeTitle"

        dsCallTypes = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstCallType.DataSource = dsCallTypes.Tables(0).DefaultView
        lstCallType.DataValueField = "CallTypeID"
        lstCallType.DataTextField = "CallTypeTitle"
        lstCallType.DataBind()

        lstCallType.Items.Insert(0, New ListItem("{ Default }", "0"))
        If intListValue <> 0 Then
            intCount = lstCallType.Items.IndexOf(lstCallType.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then lstCallType.SelectedIndex = intCount
        End If

        dsCallTypes.Dispose()
        dsCallTypes = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Fills one of the three key lists, chosen by intKeyLevel. Each key table's ID and text are
    ''' aliased to KeyID and KeyText, so every level binds with the same field names.
    ''' </summary>
    Function Set_Keys(ByVal intKeyLevel As Integer, ByVal intListValue As Integer) As Boolean

        Dim intCount As Integer = 0
        ' Cleared first, so a level other than 1, 2 or 3 leaves it empty and skips the query. For
        ' example, Set_Keys(4, 5) changes nothing and still returns True.
        strSQL = ""

        Select Case intKeyLevel
            Case 1
                strSQL = "SELECT PrimaryKeyID AS KeyID, PrimaryKey AS KeyText FROM tbl_PrimaryKeys ORDER BY PrimaryKey"
            Case 2
                strSQL = "SELECT SecondaryKeyID AS KeyID, SecondaryKey AS KeyText FROM tbl_SecondaryKeys ORDER BY SecondaryKey"
            Case 3
                strSQL = "SELECT TertiaryKeyID AS KeyID, TertiaryKey AS KeyText FROM tbl_TertiaryKeys ORDER BY TertiaryKey"
        End Select

        If strSQL <> "" Then

            Dim db As New SqlDatabase(strConnect)
            Dim dsCallTypes As New DataSet

            dsCallTypes = db.ExecuteDataSet(CommandType.Text, strSQL)

            ' The second Select Case sends the rows to the list that matches the level used to
            ' build the query.
            Select Case intKeyLevel
                Case 1
                    lstKey1.DataSource = dsCallTypes.Tables(0).DefaultView
                    lstKey1.DataValueField = "KeyID"
                    lstKey1.DataTextField = "KeyText"
                    lstKey1.DataBind()
                    lstKey1.Items.Insert(0, New ListItem("{ Unassigned }", "0"))
                    If intListValue <> 0 Then
                        intCount = lstKey1.Items.IndexOf(lstKey1.Items.FindByValue(intListValue.ToString))
                        If intCount <> -1 Then lstKey1.SelectedIndex = intCount
                    End If
                Case 2
                    lstKey2.DataSource = dsCallTypes.Tables(0).DefaultView
                    lstKey2.DataValueField = "KeyID"
                    lstKey2.DataTextField = "KeyText"
                    lstKey2.DataBind()
                    lstKey2.Items.Insert(0, New ListItem("{ Unassigned }", "0"))
                    If intListValue <> 0 Then
                        intCount = lstKey2.Items.IndexOf(lstKey2.Items.FindByValue(intListValue.ToString))
                        If intCount <> -1 Then lstKey2.SelectedIndex = intCount
                    End If
                Case 3
                    lstKey3.DataSource = dsCallTypes.Tables(0).DefaultView
                    lstKey3.DataValueField = "KeyID"
                    lstKey3.DataTextField = "KeyText"
                    lstKey3.DataBind()
                    lstKey3.Items.Insert(0, New ListItem("{ Unassigned }", "0"))
                    If intListValue <> 0 Then
                        intCount = lstKey3.Items.IndexOf(lstKey3.Items.FindByValue(intListValue.ToString))
                        If intCount <> -1 Then lstKey3.SelectedIndex = intCount
                    End If
            End Select
            dsCallTypes.Dispose()
            dsCallTypes = Nothing

        End If

        Return True

    End Function

    ''' <summary>
    ''' Same bind, placeholder and preselect pattern for tbl_Urgency, ordered by the urgency text.
    ''' </summary>
    Function Set_Urgencies(ByVal intListValue As Integer) As Boolean

        Dim intCount As Integer = 0

        Dim db As New SqlDatabase(strConnect)
        Dim dsUrgency As New DataSet

        strSQL = "SELECT UrgencyID, Urgency From tbl_Urgency Order By Urgency"
        dsUrgency = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstUrgency.DataSource = dsUrgency.Tables(0).DefaultView
        lstUrgency.DataValueField = "UrgencyID"
        lstUrgency.DataTextField = "Urgency"
        lstUrgency.DataBind()

        lstUrgency.Items.Insert(0, New ListItem("{ Default }", "0"))

        If intListValue <> 0 Then
            intCount = lstUrgency.Items.IndexOf(lstUrgency.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then lstUrgency.SelectedIndex = intCount
        End If

        dsUrgency.Dispose()
        dsUrgency = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Same pattern for tbl_Risk, ordered by the risk text with a "{ Default }" placeholder.
    ''' </summary>
    Function Set_Risks(ByVal intListValue As Integer) As Boolean

        Dim intCount As Integer = 0

        Dim db As New SqlDatabase(strConnect)
        Dim dsRisk As New DataSet

        strSQL = "SELECT RiskID, Risk From tbl_Risk Order By Risk"
        dsRisk = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstRisk.DataSource = dsRisk.Tables(0).DefaultView
        lstRisk.DataValueField = "RiskID"
        lstRisk.DataTextField = "Risk"
        lstRisk.DataBind()

        lstRisk.Items.Insert(0, New ListItem("{ Default }", "0"))

        If intListValue <> 0 Then
            intCount = lstRisk.Items.IndexOf(lstRisk.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then lstRisk.SelectedIndex = intCount
        End If

        dsRisk.Dispose()
        dsRisk = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Same pattern for tbl_ProductType. It is filled on its own and not filtered against
    ''' lstProduct.
    ''' </summary>
    Function Set_ProductTypes(ByVal intListValue As Integer) As Boolean

        Dim intCount As Integer = 0

        Dim db As New SqlDatabase(strConnect)
        Dim dsProductType As New DataSet

        strSQL = "SELECT ProductTypeID, ProductType From tbl_ProductType Order By ProductType"
        dsProductType = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstProductType.DataSource = dsProductType.Tables(0).DefaultView
        lstProductType.DataValueField = "ProductTypeID"
        lstProductType.DataTextField = "ProductType"
        lstProductType.DataBind()

        lstProductType.Items.Insert(0, New ListItem("{ Default }", "0"))

        If intListValue <> 0 Then
            intCount = lstProductType.Items.IndexOf(lstProductType.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then lstProductType.SelectedIndex = intCount
        End If

        dsProductType.Dispose()
        dsProductType = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Same pattern for tbl_Product, listing every product regardless of the product type chosen
    ''' above.
    ''' </summary>
    Function Set_Products(ByVal intListValue As Integer) As Boolean

        Dim intCount As Integer = 0

        Dim db As New SqlDatabase(strConnect)
        Dim dsProduct As New DataSet

        strSQL = "SELECT ProductID, Product From tbl_Product Order By Product"
        dsProduct = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstProduct.DataSource = dsProduct.Tables(0).DefaultView
        lstProduct.DataValueField = "ProductID"
        lstProduct.DataTextField = "Product"
        lstProduct.DataBind()

        lstProduct.Items.Insert(0, New ListItem("{ Default }", "0"))

        If intListValue <> 0 Then
            intCount = lstProduct.Items.IndexOf(lstProduct.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then lstProduct.SelectedIndex = intCount
        End If

        dsProduct.Dispose()
        dsProduct = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Same pattern for tbl_Impact, ordered by the impact text.
    ''' </summary>
    Function Set_Impact(ByVal intListValue As Integer) As Boolean

        Dim intCount As Integer = 0

        Dim db As New SqlDatabase(strConnect)
        Dim dsImpact As New DataSet

        strSQL = "SELECT ImpactID, Impact From tbl_Impact Order By Impact"
        dsImpact = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstImpact.DataSource = dsImpact.Tables(0).DefaultView
        lstImpact.DataValueField = "ImpactID"
        lstImpact.DataTextField = "Impact"
        lstImpact.DataBind()

        lstImpact.Items.Insert(0, New ListItem("{ Default }", "0"))

        If intListValue <> 0 Then
            intCount = lstImpact.Items.IndexOf(lstImpact.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then lstImpact.SelectedIndex = intCount
        End If

        dsImpact.Dispose()
        dsImpact = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Same pattern for tbl_ServiceArea, ordered by the service area text.
    ''' </summary>
    Function Set_ServiceArea(ByVal intListValue As Integer) As Boolean

        Dim intCount As Integer = 0

        Dim db As New SqlDatabase(strConnect)
        Dim dsServiceArea As New DataSet

        strSQL = "SELECT ServiceAreaID, ServiceArea From tbl_ServiceArea Order By ServiceArea"
        dsServiceArea = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstServiceArea.DataSource = dsServiceArea.Tables(0).DefaultView
        lstServiceArea.DataValueField = "ServiceAreaID"
        lstServiceArea.DataTextField = "ServiceArea"
        lstServiceArea.DataBind()

        lstServiceArea.Items.Insert(0, New ListItem("{ Default }", "0"))

        If intListValue <> 0 Then
            intCount = lstServiceArea.Items.IndexOf(lstServiceArea.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then lstServiceArea.SelectedIndex = intCount
        End If

        dsServiceArea.Dispose()
        dsServiceArea = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Same pattern for tbl_SymptomCode, ordered by code text with a "{ Default }" placeholder.
    ''' </summary>
    Function Set_SymptomCode(ByVal intListValue As Integer) As Boolean

        Dim intCount As Integer = 0

        Dim db As New SqlDatabase(strConnect)
        Dim dsServiceArea As New DataSet

        strSQL = "SELECT SymptomCodeID, SymptomCode From tbl_SymptomCode Order By SymptomCode"
        dsServiceArea = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstSymptomCode.DataSource = dsServiceArea.Tables(0).DefaultView
        lstSymptomCode.DataValueField = "SymptomCodeID"
        lstSymptomCode.DataTextField = "SymptomCode"
        lstSymptomCode.DataBind()

        lstSymptomCode.Items.Insert(0, New ListItem("{ Default }", "0"))

        If intListValue <> 0 Then
            intCount = lstSymptomCode.Items.IndexOf(lstSymptomCode.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then lstSymptomCode.SelectedIndex = intCount
        End If

        dsServiceArea.Dispose()
        dsServiceArea = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Same pattern for tbl_CauseCode, ordered by code text with a "{ Default }" placeholder.
    ''' </summary>
    Function Set_CauseCode(ByVal intListValue As Integer) As Boolean

        Dim intCount As Integer = 0

        Dim db As New SqlDatabase(strConnect)
        Dim dsServiceArea As New DataSet

        strSQL = "SELECT CauseCodeID, CauseCode From tbl_CauseCode Order By CauseCode"
        dsServiceArea = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstCauseCode.DataSource = dsServiceArea.Tables(0).DefaultView
        lstCauseCode.DataValueField = "CauseCodeID"
        lstCauseCode.DataTextField = "CauseCode"
        lstCauseCode.DataBind()

        lstCauseCode.Items.Insert(0, New ListItem("{ Default }", "0"))

        If intListValue <> 0 Then
            intCount = lstCauseCode.Items.IndexOf(lstCauseCode.Items.FindByValue(intListValue.ToString))
            If intCount <> -1 Then lstCauseCode.SelectedIndex = intCount
        End If

        dsServiceArea.Dispose()
        dsServiceArea = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Turns the stored rule 3 data into lstWords entries, one per comma-separated word; an empty
    ''' string adds nothing.
    ''' </summary>
    Function Set_Words(ByVal strListData As String) As Boolean

        Dim intCount As Integer = 0

        If strListData <> "" Then
            Dim strWords() As String
            ' Splits on every comma, so "red, green,blue" gives "red", " green" and "blue", and
            ' the Trim below turns these into "red", "green" and "blue".
            strWords = Split(strListData, ",", , CompareMethod.Binary)
            For intCount = 0 To UBound(strWords)
                ' Text and value are both the trimmed word. Inserting at intCount keeps the words
                ' in their stored order ahead of any items the list already held.
                lstWords.Items.Insert(intCount, New ListItem(strWords(intCount).Trim, strWords(intCount).Trim))
            Next
        End If

        Return True

    End Function

#End Region

End Class
