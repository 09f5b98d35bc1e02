' Code-behind for a CRM page that creates or edits one organization entry of a contact, together
' with the address attached to it. Page_Load first checks the session and the user's security
' profile. On first load it reads ContactID and OrgNum from the query string, confirms that the
' pair exists, and fills the form through Get_ContactOrganizationInfo and Get_AddressDetails. On a
' postback carrying a numeric hdnSave, it rebuilds the GUIDs from hidden fields and repeats the
' access checks; unless the form is read-only, it saves the address first and then the
' organization entry, so the entry can store the address's AddressID. Hidden inputs carry state
' between requests, and strSelectedState and strSelectedCountry tell Setup_Countries and
' Setup_States which items to select when they rebuild the dropdowns on every request.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.Common
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.Utilities
Imports AlreRen.ixvadorMenuDN4
Imports AlreRen.belroLor.Library.Utilities.DateFormatTools
Imports AlreRen.belroLor.Library.Utilities.SecurityTools
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class ManageContactOrganization
    Inherits System.Web.UI.Page

    '************************
    'Web Form Designer Generated Code

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    End Sub
    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    '************************

    'Page Vars
    Dim oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Replaced with oGlobalSettings.SysLabels on every load, before Page.DataBind runs.
    ''' </summary>
    Public hshSystemLabels As New Hashtable
    ''' <summary>
    ''' Field initializers run in declaration order, so oGlobalSettings must stay declared above
    ''' every field that reads from it.
    ''' </summary>
    Dim intRegion As Integer = oGlobalSettings.Region
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String
    ''' <summary>
    ''' The three GUIDs live only for one request; Page_Load rebuilds them from the hidden inputs
    ''' and leaves them at Guid.Empty when an input is blank.
    ''' </summary>
    Dim guidContactID As Guid
    Dim guidOrganizationID As Guid
    Dim guidAddressID As Guid
    Dim objSecurityCheck As New SecurityCheck
    Dim objSecurityProfile As New CRMSecurityProfile
    Dim objAddressDetails As New AddressDetails
    Dim objBusinessDetails As New BusinessDetails
    ''' <summary>
    ''' Starts as a default name and becomes a numeric ID string once an address is loaded or saved;
    ''' Setup_States and Setup_Countries match either form, e.g. "12" by ID and a text name by name.
    ''' </summary>
    Dim strSelectedState As String = oGlobalSettings.DefaultStateName
    Dim strSelectedCountry As String = oGlobalSettings.DefaultCountryName
    ''' <summary>
    ''' Becomes "Edit Existing Organization" for existing records and is finally replaced by the
    ''' organization name when hdnOrganization is filled.
    ''' </summary>
    Public strPageTitle As String = "New Organization"

    ''' <summary>
    ''' Created in Page_Load and set to Nothing at its end, so it is only usable by the methods
    ''' Page_Load calls.
    ''' </summary>
    Dim objDateFormatTools As DateFormatTools

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        objSecurityCheck.ConnectionString = strConnect
        ' Response.Redirect(url) ends the response, so no code below runs for a user who fails the
        ' basic check.
        If Not objSecurityCheck.RunCheck Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            'Setup security items from role
            objSecurityProfile.ConnectionString = strConnect
            ' Assumes the session holds a UserDetails object under "HD_USER"; the same cast is
            ' repeated wherever the current user ID is needed.
            objSecurityProfile.UserID = CType(Session.Item("HD_USER"), UserDetails).UserID
        End If

        hshSystemLabels = oGlobalSettings.SysLabels
        objDateFormatTools = New DateFormatTools(strConnect)

        If Not Page.IsPostBack Then
            ' Without a ContactID nothing is loaded, and the form stays in new-record mode.
            If Request.QueryString("ContactID") <> "" Then
                '	 Set the ContactID Hidden Input Control Text Value
                hdnContactID.Value = Request.QueryString("ContactID")
                ' New Guid throws on text that is not a valid GUID.
                guidContactID = New Guid(hdnContactID.Value)

                If IsNumeric(Request.QueryString("OrgNum")) Then
                    hdnOrganizationNumber.Value = Request.QueryString("OrgNum")

                    ' CheckValidContact reads guidContactID and hdnOrganizationNumber, so both
                    ' must be set before this call.
                    If CheckValidContact() Then
                        strPageTitle = "Edit Existing Organization"

                        ' Get Contact Info from tbl_VCRMContactOrganization
                        Get_ContactOrganizationInfo()

                        ' Get Address Info from Address Table
                        If hdnAddressID.Value <> "" Then
                            ' hdnAddressID was filled by Get_ContactOrganizationInfo just above,
                            ' so the address can only be loaded after the organization entry.
                            guidAddressID = New Guid(hdnAddressID.Value)
                            Get_AddressDetails()
                        End If
                    Else
                        'Someone messing with QueryStrings
                        Response.Redirect("crm_denied.aspx")
                    End If
                End If
            End If
            ' SecurityChecking relies on hdnGroupOwnerIDList and chkPrivate, which the two Get_
            ' methods filled; CheckRecordLocked may then switch the form to read-only.
            SecurityChecking()
            CheckRecordLocked()
        Else 'POSTBACK
            If hdnContactID.Value <> "" Then guidContactID = New Guid(hdnContactID.Value)
            If hdnOrganizationID.Value <> "" Then guidOrganizationID = New Guid(hdnOrganizationID.Value)
            If hdnAddressID.Value <> "" Then guidAddressID = New Guid(hdnAddressID.Value)
            ' Only a postback with a numeric hdnSave saves; any other postback just rebuilds the
            ' dropdowns and menu.
            If IsNumeric(hdnSave.Value) Then
                ' Cleared so that read-only is recomputed below by SecurityChecking and
                ' CheckRecordLocked rather than taken from the posted form.
                hdnReadonly.Value = ""
                If CInt(hdnOrganizationNumber.Value) > 0 Then
                    If Not CheckValidContact() Then Response.Redirect("crm_denied.aspx")
                    ' Uses the privacy flag stored in the database, because chkPrivate at this
                    ' point holds the posted value.
                    If StoredRecordIsPrivate() AndAlso Not objSecurityProfile.CanViewPrivate Then Response.Redirect("crm_denied.aspx")
                    ' Reloads the group list from the database before SecurityChecking uses
                    ' hdnGroupOwnerIDList.
                    hdnGroupOwnerIDList.Value = objSecurityProfile.GetCRMRecordSecurityProfiles(2, guidContactID)
                End If
                SecurityChecking()
                CheckRecordLocked()
                ' The order matters: Save_AddressDetails sets guidAddressID, which
                ' Save_ContactOrganizationInfo then stores on the entry.
                If hdnReadonly.Value <> "1" Then
                    ' Update Address Info (If Changed)
                    Save_AddressDetails()
                    ' Update Contact Info (If Changed)
                    Save_ContactOrganizationInfo()
                End If
                strPageTitle = "Edit Existing Organization"
            End If
        End If

        'Always run on page load
        Setup_Countries()
        ' Runs after Setup_Countries and after any load or save, so both lists select the values
        ' that load or save left in strSelectedCountry and strSelectedState.
        Setup_States()

        If hdnOrganization.Value <> "" Then strPageTitle = hdnOrganization.Value
        objSecurityProfile = Nothing
        objSecurityCheck = Nothing
        objDateFormatTools = Nothing

        'Always run
        BuildMenu()

        ' Runs last, so binding sees the final strPageTitle and hshSystemLabels for this request.
        Page.DataBind()

    End Sub
    ''' <summary>
    ''' Loads the menu user control, hands it the XML of general_Menu.xml, and adds it to plc1 on
    ''' every request.
    ''' </summary>
    Public Sub BuildMenu()
        Dim vMenu = CType(LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx"), UserControl)
        vMenu.ID = "VCRMM1"

        'Capture the query string to send to the ixvadorMenu menu control,
        'so that menu items link with the appropriate Record ID

        Dim strFilePath As String = Request.PhysicalPath
        Dim doc As New System.Xml.XmlDocument
        doc.Load(Left(strFilePath, InStrRev(strFilePath, "\")) & "menus\" & "general_Menu.xml")
        Dim itemElemN As System.Xml.XmlNodeList = doc.GetElementsByTagName("MenuItem")

        'Pass the xmlDoc to the ixvadorMenu control
        CType(vMenu, ixvadorMenuControl).xmlDoc = doc.OuterXml

        vMenu.Visible = True
        plc1.Controls.Add(vMenu)

    End Sub
    ''' <summary>
    ''' Returns True only when the contact row's CreatedBy equals the current user's ID; with no
    ''' hdnContactID it returns False without querying.
    ''' </summary>
    Public Function UserCreated() As Boolean
        UserCreated = False
        strSQL = ""
        'Check if Record was created by Current User
        If hdnContactID.Value <> "" Then
            strSQL = "Select CreatedBy From tbl_VCRMContact Where ContactID = @ContactID And CreatedBy = " & CType(Session.Item("HD_USER"), UserDetails).UserID
        End If
        If strSQL <> "" Then
            Dim dbFetch As Database = New SqlDatabase(strConnect)
            Dim cmdFetch As DbCommand = dbFetch.GetSqlStringCommand(strSQL)
            dbFetch.AddInParameter(cmdFetch, "@ContactID", DbType.String, hdnContactID.Value)
            Dim dr As SqlClient.SqlDataReader = CType(dbFetch.ExecuteReader(cmdFetch), SqlClient.SqlDataReader)
            If dr.Read = True Then
                UserCreated = True
            End If
            dr.Close()
        End If
    End Function
    ''' <summary>
    ''' An organization number above zero means an existing record, which is checked against its
    ''' group list and private flag. Otherwise a new record is checked against the user's own
    ''' security group and edit right. Each denial redirects and ends the request; the only other
    ''' outcome is hdnReadonly set to "1".
    ''' </summary>
    Public Sub SecurityChecking()
        If CInt(hdnOrganizationNumber.Value) > 0 Then 'User is trying to update the record
            'Security Group is considered because it is built purposely to manipulate security
            'as exception to the rule and not as a rule
            If Not objSecurityProfile.UserInSecurityGroup(hdnGroupOwnerIDList.Value) Then
                'User is not part of the group that has access to the record
                Response.Redirect("crm_denied.aspx")
            Else
                'User is in the group that has access to the record
                If objSecurityProfile.CanViewRecords Then
                    'User can view records but let's see if the record is in fact private
                    If Not objSecurityProfile.CanViewPrivate And chkPrivate.Checked Then
                        'Record is PRIVATE but the user doesn't have access to view private records
                        Response.Redirect("crm_denied.aspx")
                    Else
                        'Record is not private or the record is private and the user has access
                        If Not objSecurityProfile.CanEditRecords Then
                            hdnReadonly.Value = "1"
                        End If
                    End If
                Else
                    'User doesn't have access to view any records
                    Response.Redirect("crm_denied.aspx")
                End If
            End If
        Else 'ADDING A NEW RECORD
            'The system will check permissions with the values set in the Current User's profile.
            'This means that if the chkPrivate is checked in the form, private won't be a security factor in this case.
            'A new PRIVATE record is created with PUBLIC permissions to be edited by another user who can access PRIVATE records.
            Dim strGroupPerm As String = ""
            ' An empty string means the user has no suitable group, and the user is denied below.
            strGroupPerm = objSecurityProfile.UserHasSecurityGroup 'Gets the security group with permissions

            If strGroupPerm = "" Then
                'User doesn't have a security group with an appropriate GroupOwnerID
                Response.Redirect("crm_denied.aspx?errorid=1002")
            Else
                If Not objSecurityProfile.UserInSecurityGroup(strGroupPerm) Then
                    'User is not part of the group that has access to the record
                    Response.Redirect("crm_denied.aspx?errorid=1002")
                Else
                    'User is in the group that has access to the record
                    If Not objSecurityProfile.CanEditRecords Then
                        Response.Redirect("crm_denied.aspx?errorid=1002")
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads the stored organization entry for this contact and number, then its address, and
    ''' returns that address's IsPrivate; an entry whose AddressID is Guid.Empty counts as not
    ''' private.
    ''' </summary>
    Private Function StoredRecordIsPrivate() As Boolean
        Dim objStoredBusiness As New BusinessDetails
        objStoredBusiness.ConnectionString = strConnect
        objStoredBusiness.ContactID = guidContactID
        objStoredBusiness.OrganizationNumber = CInt(hdnOrganizationNumber.Value)
        objStoredBusiness.GetContactOrganization()
        If objStoredBusiness.AddressID = Guid.Empty Then Return False
        Dim objStoredAddress As New AddressDetails
        objStoredAddress.ConnectionString = strConnect
        objStoredAddress.ParentID = guidContactID
        ' Parent type 2 is the same value used with guidContactID throughout this page.
        objStoredAddress.ParentTypeID = 2
        objStoredAddress.AddressID = objStoredBusiness.AddressID
        objStoredAddress.Get_AddressDetails()
        Return objStoredAddress.IsPrivate
    End Function
    ''' <summary>
    ''' True only when tbl_VCRMContactOrganization has a row for this contact and organization
    ''' number; CInt turns the posted number into an integer before it is put into the text.
    ''' </summary>
    Public Function CheckValidContact() As Boolean
        CheckValidContact = False

        ' Retrieve Contact Info for Specific Contact
        strSQL = "Select ContactID From tbl_VCRMContactOrganization Where ContactID = '" & guidContactID.ToString & "' And OrganizationNumber = " & CInt(hdnOrganizationNumber.Value)

        Dim dbFetch As Database = New SqlDatabase(strConnect)
        Dim dr As SqlClient.SqlDataReader = CType(dbFetch.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        If dr.Read = True Then
            CheckValidContact = True
        End If
        dr.Close()
    End Function
    ''' <summary>
    ''' Copies the stored organization entry into the form and hidden fields, including
    ''' hdnAddressID, which Page_Load then uses to load the address.
    ''' </summary>
    Public Sub Get_ContactOrganizationInfo()

        objBusinessDetails.ConnectionString = strConnect
        objBusinessDetails.ContactID = guidContactID
        objBusinessDetails.OrganizationNumber = CInt(hdnOrganizationNumber.Value)
        objBusinessDetails.GetContactOrganization()

        hdnOrganizationID.Value = objBusinessDetails.OrganizationID.ToString
        hdnOrganization.Value = objBusinessDetails.Name1
        hdnAddressID.Value = objBusinessDetails.AddressID.ToString
        txtJobTitle.Value = objBusinessDetails.JobTitle
        hdnEmployeeID.Value = objBusinessDetails.EmployeeID
        hdnOrgLevel1.Value = objBusinessDetails.OrganizationLevel1
        hdnOrgLevel2.Value = objBusinessDetails.OrganizationLevel2
        hdnOrgLevel3.Value = objBusinessDetails.OrganizationLevel3
        hdnOrgLevel4.Value = objBusinessDetails.OrganizationLevel4
        hdnAssistantName.Value = objBusinessDetails.AssistantName
        hdnAssistantPhone.Value = objBusinessDetails.AssistantPhone
        hdnManagerName.Value = objBusinessDetails.ManagerName
        hdnManagerPhone.Value = objBusinessDetails.ManagerPhone
        txtNotes.Text = objBusinessDetails.Notes
        ' An unset date is DateTime.MinValue, which formats as "0001-01-01"; in that case txtDate
        ' is left empty instead of showing year 1.
        If Format(objBusinessDetails.ScheduledMaintenance, "yyyy-MM-dd") <> "0001-01-01" Then
            txtDate.Value = objDateFormatTools.DisplayFormat(objBusinessDetails.ScheduledMaintenance, True)
        End If
        txtInstructions.Text = objBusinessDetails.ScheduledMaintenanceNotes
        ' The group list stored here is what SecurityChecking tests on first load.
        hdnGroupOwnerIDList.Value = objSecurityProfile.GetCRMRecordSecurityProfiles(2, guidContactID)

    End Sub
    ''' <summary>
    ''' Writes the form back through SetContactOrganization, using the AddressID that
    ''' Save_AddressDetails has just set.
    ''' </summary>
    Public Sub Save_ContactOrganizationInfo()

        objBusinessDetails.ConnectionString = strConnect
        objBusinessDetails.ContactID = guidContactID
        objBusinessDetails.OrganizationNumber = CInt(hdnOrganizationNumber.Value)
        objBusinessDetails.OrganizationID = guidOrganizationID
        ' Name1 is only passed when no organization is linked by ID, so the typed name is used
        ' only for an entry without an OrganizationID.
        If hdnOrganizationID.Value = "" Then
            objBusinessDetails.Name1 = hdnOrganization.Value
        End If
        objBusinessDetails.AddressID = guidAddressID
        objBusinessDetails.CreatedBy = CType(Session.Item("HD_USER"), UserDetails).UserID
        objBusinessDetails.LastUpdatedBy = CType(Session.Item("HD_USER"), UserDetails).UserID

        objBusinessDetails.JobTitle = txtJobTitle.Value
        objBusinessDetails.EmployeeID = hdnEmployeeID.Value
        objBusinessDetails.AssistantName = hdnAssistantName.Value
        objBusinessDetails.AssistantPhone = hdnAssistantPhone.Value
        objBusinessDetails.ManagerName = hdnManagerName.Value
        objBusinessDetails.ManagerPhone = hdnManagerPhone.Value
        objBusinessDetails.OrganizationLevel1 = hdnOrgLevel1.Value
        objBusinessDetails.OrganizationLevel2 = hdnOrgLevel2.Value
        objBusinessDetails.OrganizationLevel3 = hdnOrgLevel3.Value
        objBusinessDetails.OrganizationLevel4 = hdnOrgLevel4.Value
        objBusinessDetails.Notes = txtNotes.Text
        If txtDate.Value <> "" Then
            ' CorrectFormat turns the displayed date back into a form CDate can parse; an empty
            ' box leaves the property untouched.
            objBusinessDetails.ScheduledMaintenance = CDate(objDateFormatTools.CorrectFormat(txtDate.Value, True))
        End If
        objBusinessDetails.ScheduledMaintenanceNotes = txtInstructions.Text
        objBusinessDetails.SetContactOrganization()
        ' Copies back the number SetContactOrganization leaves, so a record that has just been
        ' created posts a number above zero next time and takes the existing-record checks.
        hdnOrganizationNumber.Value = objBusinessDetails.OrganizationNumber

    End Sub
    ''' <summary>
    ''' Fills the address inputs and sets the dropdown selection fields to the stored IDs, which
    ''' Setup_States and Setup_Countries then match numerically.
    ''' </summary>
    Public Sub Get_AddressDetails()

        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidContactID
        objAddressDetails.ParentTypeID = 2
        objAddressDetails.AddressID = guidAddressID
        objAddressDetails.Get_AddressDetails()

        txtStreet1.Value = objAddressDetails.Address1
        txtStreet2.Value = objAddressDetails.Address2
        txtStreet3.Value = objAddressDetails.Address3
        txtCity.Value = objAddressDetails.City
        strSelectedState = objAddressDetails.StateID
        txtPCode.Value = objAddressDetails.Zip
        strSelectedCountry = objAddressDetails.CountryID
        txtPhone1.Value = objAddressDetails.Telephone1
        txtPhone2.Value = objAddressDetails.Telephone2
        txtPhone3.Value = objAddressDetails.Telephone3
        txtFax1.Value = objAddressDetails.Fax1
        txtFax2.Value = objAddressDetails.Fax2
        txtEmail1.Value = objAddressDetails.EmailAddress1
        txtEmail2.Value = objAddressDetails.EmailAddress2
        txtEmail3.Value = objAddressDetails.EmailAddress3
        txtWebSiteURL.Value = objAddressDetails.WebSiteURL
        txtFTPSiteURL.Value = objAddressDetails.FTPSiteURL
        chkMailingAddress.Checked = objAddressDetails.IsMailingAddress
        ' chkPrivate is later read by SecurityChecking on first load.
        chkPrivate.Checked = objAddressDetails.IsPrivate

    End Sub
    ''' <summary>
    ''' Saves the address with fixed type 1 and number 0, named after the organization, then copies
    ''' the resulting AddressID back into guidAddressID and hdnAddressID.
    ''' </summary>
    Public Sub Save_AddressDetails()

        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidContactID
        objAddressDetails.ParentTypeID = 2
        objAddressDetails.AddressTypeID = 1
        objAddressDetails.AddressNumber = 0
        objAddressDetails.AddressID = guidAddressID
        objAddressDetails.CreatedBy = CType(Session.Item("HD_USER"), UserDetails).UserID
        objAddressDetails.LastUpdatedBy = CType(Session.Item("HD_USER"), UserDetails).UserID
        objAddressDetails.AddressName = hdnOrganization.Value
        objAddressDetails.IsMailingAddress = chkMailingAddress.Checked
        objAddressDetails.IsPrivate = chkPrivate.Checked
        objAddressDetails.Address1 = txtStreet1.Value
        objAddressDetails.Address2 = txtStreet2.Value
        objAddressDetails.Address3 = txtStreet3.Value
        objAddressDetails.City = txtCity.Value
        ' The states are refilled in the browser for the chosen country (CRM-Country-State.asmx), so the posted one is read.
        objAddressDetails.StateID = CInt(Val(Request.Form(selStates.UniqueID)))
        objAddressDetails.Zip = txtPCode.Value
        ' If no real country was chosen, index 0 is the "{Select Below}" item, whose value "0"
        ' gives CountryID 0.
        objAddressDetails.CountryID = CType(selCountries.Items(selCountries.SelectedIndex).Value, Integer)
        objAddressDetails.Telephone1 = txtPhone1.Value
        objAddressDetails.Telephone2 = txtPhone2.Value
        objAddressDetails.Telephone3 = txtPhone3.Value
        objAddressDetails.Fax1 = txtFax1.Value
        objAddressDetails.Fax2 = txtFax2.Value
        objAddressDetails.EmailAddress1 = txtEmail1.Value
        objAddressDetails.EmailAddress2 = txtEmail2.Value
        objAddressDetails.EmailAddress3 = txtEmail3.Value
        objAddressDetails.WebSiteURL = txtWebSiteURL.Value
        objAddressDetails.FTPSiteURL = txtFTPSiteURL.Value
        objAddressDetails.Set_AddressDetails()
        ' Set New Address GUID Back to Field
        guidAddressID = objAddressDetails.AddressID
        hdnAddressID.Value = guidAddressID.ToString
        ' Numeric IDs here make the dropdown rebuild later in Page_Load keep the saved choice.
        strSelectedState = objAddressDetails.StateID
        strSelectedCountry = objAddressDetails.CountryID
    End Sub
    ''' <summary>
    ''' Filters states by country ID when strSelectedCountry is numeric and by country name
    ''' otherwise, and selects the state matching strSelectedState by ID or by name.
    ''' </summary>
    Public Sub Setup_States()
        Dim intItemCount As Integer = 0
        selStates.Items.Clear()

        If IsNumeric(strSelectedCountry) Then
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                " Where tbl_VCRMCountries.CountryID = " & CInt(strSelectedCountry) & " Order By StateName"
        Else
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
               " Where tbl_VCRMCountries.CountryName = @CountryName Order By StateName"
        End If

        Dim dbFetch As Database = New SqlDatabase(strConnect)
        Dim cmdFetch As DbCommand = dbFetch.GetSqlStringCommand(strSQL)
        dbFetch.AddInParameter(cmdFetch, "@CountryName", DbType.String, strSelectedCountry)
        Dim dr As SqlClient.SqlDataReader = CType(dbFetch.ExecuteReader(cmdFetch), SqlClient.SqlDataReader)

        While dr.Read
            selStates.Items.Add(New ListItem(dr("StateName"), dr("StateID")))

            ' A numeric state is compared by StateID, e.g. "5" selects the row with StateID 5; any
            ' other text is compared with StateName.
            If IsNumeric(strSelectedState) Then
                If CInt(dr("StateID")) = CInt(strSelectedState) Then
                    selStates.Items(intItemCount).Selected = True
                End If
            Else
                If CStr(dr("StateName")) = strSelectedState Then
                    selStates.Items(intItemCount).Selected = True
                End If
            End If
            ' Tracks the index of the item just added, which equals its position because items are
            ' only appended inside the loop.
            intItemCount = intItemCount + 1
        End While
        dr.Close()
        dr = Nothing

        ' Insert the default selection at the top of the list
        selStates.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub
    ''' <summary>
    ''' Lists every country by name and selects the one matching strSelectedCountry, by CountryID
    ''' when it is numeric and by trimmed CountryName otherwise.
    ''' </summary>
    Public Sub Setup_Countries()
        selCountries.Items.Clear()
        strSQL = "Select * From tbl_VCRMCountries Order By CountryName"

        Dim dbFetch As Database = New SqlDatabase(strConnect)
        Dim dr As SqlClient.SqlDataReader = CType(dbFetch.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
        Dim intItemCount As Integer = 0

        While dr.Read
            selCountries.Items.Add(New ListItem(dr("CountryName"), dr("CountryID")))

            If IsNumeric(strSelectedCountry) Then
                If CInt(strSelectedCountry) = CInt(dr("CountryID")) Then
                    selCountries.Items(intItemCount).Selected = True
                End If
            Else
                If strSelectedCountry = Trim(dr("CountryName")) Then
                    selCountries.Items(intItemCount).Selected = True
                End If
            End If
            intItemCount = intItemCount + 1
        End While
        dr.Close()
        dr = Nothing

        ' Insert the default selection at the top of the list
        selCountries.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub
    Function DetermineParentGroupID() As String
        Dim oContact As New ContactDetails
        Dim intDisgroupID As Integer

        oContact.ConnectionString = strConnect
        oContact.ContactID = guidContactID
        oContact.Get_ContactDetails()

        Return intDisgroupID

    End Function
    ''' <summary>
    ''' Sets hdnReadonly to "1" when the record is locked by a different user; an unlocked record,
    ''' or one locked by the current user, leaves the flag as it is.
    ''' </summary>
    Sub CheckRecordLocked()
        Dim strSQL As String = String.Empty

        If hdnOrganizationID.Value <> "" Then
            strSQL = "Select RecordLockedBy From tbl_VCRMOrganization " & _
            " WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0) AND (OrganizationID = @OrganizationID)"
        End If

        ' When both hidden IDs are set, this contact query replaces the organization query above,
        ' so the contact lock is the one checked.
        If hdnContactID.Value <> "" Then
            strSQL = "Select RecordLockedBy From tbl_VCRMContact " & _
            " WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0) AND (ContactID = @ContactID)"
        End If

        If strSQL <> "" Then
            Dim dbFetch As Database = New SqlDatabase(strConnect)
            Dim dsFetch As New DataSet
            Dim cmdFetch As DbCommand = dbFetch.GetSqlStringCommand(strSQL)
            ' Both parameters are always added; each query only refers to its own.
            dbFetch.AddInParameter(cmdFetch, "@OrganizationID", DbType.String, hdnOrganizationID.Value)
            dbFetch.AddInParameter(cmdFetch, "@ContactID", DbType.String, hdnContactID.Value)
            dsFetch = dbFetch.ExecuteDataSet(cmdFetch)
            If dsFetch.Tables(0).Rows.Count > 0 Then
                ' A lock by another user makes the form read-only, e.g. RecordLockedBy 7 with user
                ' 7 stays editable, and with user 9 it becomes read-only.
                If CInt(dsFetch.Tables(0).Rows(0).Item("RecordLockedBy")) <> CType(Session.Item("HD_USER"), UserDetails).UserID Then
                    hdnReadonly.Value = "1"
                End If
            End If
            dsFetch.Dispose()
        End If

    End Sub
End Class
