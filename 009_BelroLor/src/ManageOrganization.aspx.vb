' Drives one organization record page. On the first request it loads the organization, its primary
' business address, account settings, classifications, group owner and logo into the form, and
' takes the edit lock for the current user. On a postback it rechecks access and, unless the page
' is read-only, writes each tab back in a fixed order and then reloads the derived values.
' Page_Init runs first and builds the custom tabs, reading the record IDs from the query string
' itself. The load and save methods fill page fields such as the lookup IDs and
' strSelectedState/strSelectedCountry, and the Setup_ list builders read those fields, so the
' builders must run after any load or save. The public title, count and owner fields are read when
' Page.DataBind runs at the end.
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports AlreRen.VersaMenuDN2
Imports System.Xml

''' <summary>
''' Every field below is rebuilt for each request. Values that must survive a postback travel in the
''' page's hdn controls: the organization and contact IDs, the group owner list, and the read-only,
''' delete-logo and close flags. The postback branch of Page_Load reads them back at its start.
''' </summary>
Public Class ManageOrganization
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Field initializers run top to bottom, so this settings object must stay declared above every
    ''' field that reads from it, such as strConnect and the defaults below.
    ''' </summary>
    Public oGlobalSettings As New GlobalSettings
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String
    ''' <summary>
    ''' Left as Guid.Empty for a new record. It is set from the OrganizationID query value in
    ''' Setup_Additional_Tabs and Page_Load, from hdnOrganizationID on postback, and from the saved
    ''' record in SaveOrganization; the later save methods then use it.
    ''' </summary>
    Dim guidOrganizationID As System.Guid 'Organization ID.  Represents the unique row identifer for the contact table.
    ''' <summary>
    ''' Guid.Empty means the organization has no primary contact yet. SaveOrganization then calls
    ''' Create_NewContact, which sets this field to the new contact's ID.
    ''' </summary>
    Dim guidContactID As System.Guid 'Primary Contact ID.  Represents the unique row identifer for the contact table.
    Dim guidAddressID As System.Guid 'Represents the unique row identifer for the address table.
    ''' <summary>
    ''' Shared by GetOrganization and SaveOrganization, and read again by the audit text in
    ''' Page_Load after either has filled it.
    ''' </summary>
    Dim objOrganizationDetails As New OrganizationDetails
    ''' <summary>
    ''' Filled by Get_BusinessAddress and Save_BusinessAddress. RecordCount and Create_NewContact
    ''' each declare a local of the same name, which hides this field inside those methods.
    ''' </summary>
    Dim objAddressDetails As New AddressDetails
    Dim objBusinessDetails As New BusinessDetails
    ''' <summary>
    ''' When False, Setup_Additional_Tabs skips the custom control query and adds only the closing
    ''' filler cell to the tab row.
    ''' </summary>
    Dim blnCustomControlsEnabled As Boolean = oGlobalSettings.EnableCustomControls
    ''' <summary>
    ''' Fallback group owner, used when a record has no stored owner list or the list is "0", both
    ''' on first load and in CheckPostedRecordAccess.
    ''' </summary>
    Dim intDefaultSecurityProfileID As Integer = oGlobalSettings.DefaultCRMSecurityProfileID

    ''' <summary>
    ''' Sets how many entries selClassification offers and the declared size of the client array
    ''' written by Get_CategoryClassifications.
    ''' </summary>
    Public intMaxClassificationLevel As Integer = oGlobalSettings.NumClassificationLevel
    ''' <summary>
    ''' These start as default names and become numeric IDs in string form once Get_BusinessAddress
    ''' or Save_BusinessAddress runs. Setup_States and Setup_Countries test IsNumeric to decide
    ''' whether to match by ID or by name.
    ''' </summary>
    Dim strSelectedState As String = oGlobalSettings.DefaultStateName
    Dim strSelectedCountry As String = oGlobalSettings.DefaultCountryName
    ''' <summary>
    ''' The lookup IDs below stay 0 until GetOrganization, SaveOrganization or Get_AccountInfo fill
    ''' them. The matching Setup_ method then marks the list item whose value equals the ID as
    ''' selected.
    ''' </summary>
    Dim intContactMethodID As Integer
    Dim intRatingID As Integer
    Dim intLeadSourceID As Integer
    Dim intOrganizationTypeID As Integer
    Dim intIndustryID As Integer
    Dim intTaxCodeID As Integer
    Dim intCreditTermID As Integer
    ''' <summary>
    ''' A whole percentage. Setup_Discount only offers multiples of 5 from 0 to 100, so any other
    ''' value preselects nothing.
    ''' </summary>
    Dim intDiscount As Integer
    Dim intAccountStatusID As Integer
    ''' <summary>
    ''' These stay Nothing unless RecordCount finds at least one linked row, in which case each
    ''' becomes "*". They are public so the page's binding expressions can read them during
    ''' Page.DataBind.
    ''' </summary>
    Public strAddressCount, strContactCount, strCorrespondenceCount, strNotesCount, strCaseCount, strAssetCount As String
    Public strContractCount, strDocumentCount As String
    Public strGroupOwner As String
    Public strPageTitle As String = ""
    ''' <summary>
    ''' Starts at 5 and grows by one for each custom control loaded in Setup_Additional_Tabs. The
    ''' current value also numbers each new tab in its cell ID, its script calls and its Layer1_
    ''' content container.
    ''' </summary>
    Public intMaxTopTabs As Integer = 5 'Maximum number of additional tabs allowed, not including the default tab
    Dim objDateFormatTools As DateFormatTools
    Dim objSecurityProfile As New CRMSecurityProfile
    Dim objSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Replaced in Page_Load with oGlobalSettings.SysLabels; the key SysLabel101 supplies the word
    ''' used in the page title and the audit text.
    ''' </summary>
    Public hshSystemLabels As New Hashtable 'Contains system labels and values. This can be used to retrieve system names such as Organization, Contact, etc...

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs before Page_Load, so the custom tabs and their controls exist on every request,
    ''' postbacks included, before view state and posted values are applied to them.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        Setup_Additional_Tabs()
    End Sub

    ''' <summary>
    ''' Loads each active custom control for organizations, passes it the record context through
    ''' reflection, and builds one spacer cell, one tab cell and one content container per control.
    ''' It then closes the tab row with a filler cell.
    ''' </summary>
    Private Sub Setup_Additional_Tabs()
        ' Index of the cell for the newest tab, 2*intMaxTopTabs-2. With the starting value 5 this
        ' is 8, and the cell math below assumes the last row of tblTopTabs already holds 9 cells
        ' (indexes 0 to 8) from the markup.
        Dim intTabCounter As Integer = (intMaxTopTabs + (intMaxTopTabs - 2))

        'Make sure to get the Organization ID before creating the additional tabs.  The child tabs will need the parent ID in order to display correctly.
        If Request.QueryString("OrganizationID") <> "" Then
            ' Page_Load has not run yet, so the IDs are taken from the query string here. A value
            ' that is not a valid GUID makes New System.Guid throw a FormatException.
            hdnOrganizationID.Value = Request.QueryString("OrganizationID")
            guidOrganizationID = New System.Guid(hdnOrganizationID.Value)
            If Request.QueryString("ContactID") <> "" Then
                ' A contact ID is only read when an organization ID is also present.
                hdnContactID.Value = Request.QueryString("ContactID")
                guidContactID = New System.Guid(hdnContactID.Value)
            Else
                hdnContactID.Value = ""
            End If
        Else
            hdnOrganizationID.Value = ""
        End If

        'Gets the list of custom controls linking to this module (ParentTypeID=1) which are active (Status=1) and sorts based upon the tab id
        If blnCustomControlsEnabled = True Then
            strSQL = "Select * From tbl_CustomControls Where ParentTypeID = 1 And Status = 1 Order By TabID"
            Dim objSqlConnection As New SqlDatabase(strConnect)
            Dim objDataReader As SqlDataReader
            ' Rows arrive ordered by TabID, so tabs are appended left to right in that order.
            objDataReader = objSqlConnection.ExecuteReader(CommandType.Text, strSQL)

            Dim objControlSettings As versaControls.ModuleSettings
            Dim objControl As versaControls.ModuleControl
            Dim intTabID As Integer = 0
            Dim intCounter As Integer = 0
            'Loop through each control
            Do While objDataReader.Read()
                'Create module settings object and first add basic required settings
                objControlSettings = New versaControls.ModuleSettings
                objControlSettings.ControlID = CInt(objDataReader("ControlID")) 'Custom control module id, not the actual database row identifier
                objControlSettings.ControlPath = CStr(objDataReader("ControlPath"))  'This field is the physical location for the module
                ' A row whose ControlPath does not map to an existing file is skipped entirely: no
                ' tab, no container and no change to intMaxTopTabs, so later tabs keep consecutive
                ' numbers.
                If System.IO.File.Exists(Server.MapPath(objControlSettings.ControlPath)) = True Then
                    'Create custom control
                    objControl = CType(Page.LoadControl(objControlSettings.ControlPath), versaControls.ModuleControl)
                    'Set the properties
                    objControl.ModuleConfiguration = objControlSettings
                    'Set the tab id
                    intMaxTopTabs = intMaxTopTabs + 1 'Add 1 to the tab counter for each additional tab ever created on any specific page
                    ' Worked example: the first loaded control raises intMaxTopTabs to 6, so
                    ' intTabCounter becomes 6 + 4 = 10. Its spacer lands at index 9 and its tab at
                    ' index 10, and a second control uses 11 and 12.
                    intTabCounter = (intMaxTopTabs + (intMaxTopTabs - 2))
                    intTabID = CInt(objDataReader("TabID")) 'Custom Tab ID, not the actual database row identifier
                    'NOTE: The following properties of a custom control are set upon initialization for this specific page:
                    'CustomTabID
                    'ParentID
                    'ParentTypeID
                    'OrganizationID
                    'ContactID
                    'ConnectionString
                    'Region
                    For Each objInfo As System.Reflection.PropertyInfo In objControl.[GetType]().GetProperties()
                        ' Each public property is matched by its exact, case-sensitive name;
                        ' properties outside this list keep whatever the control set. Any
                        ' exception from SetValue, such as a type mismatch or a property with no
                        ' setter, is caught and ignored, so that property stays unset.
                        Try
                            If String.Compare(objInfo.Name, "ContactID") = 0 Then
                                If hdnContactID.Value <> "" Then
                                    ' ContactID and OrganizationID are only pushed when
                                    ' hdnContactID or hdnOrganizationID is non-empty, so a control
                                    ' on a new record keeps its own value for them.
                                    objInfo.SetValue(objControl, guidContactID, Nothing)
                                End If
                            ElseIf String.Compare(objInfo.Name, "OrganizationID") = 0 Then
                                If hdnOrganizationID.Value <> "" Then
                                    objInfo.SetValue(objControl, guidOrganizationID, Nothing)
                                End If
                            ElseIf String.Compare(objInfo.Name, "ParentID") = 0 Then
                                ' ParentID also receives the organization ID. It is paired with
                                ' ParentTypeID 1, the same parent type this page uses for
                                ' organization addresses and notes.
                                If hdnOrganizationID.Value <> "" Then
                                    objInfo.SetValue(objControl, guidOrganizationID, Nothing)
                                End If
                            ElseIf String.Compare(objInfo.Name, "ParentTypeID") = 0 Then
                                ' The value is a boxed Integer, so the control's property must be
                                ' of type Integer for SetValue to succeed.
                                objInfo.SetValue(objControl, 1, Nothing)
                            ElseIf String.Compare(objInfo.Name, "CustomTabID") = 0 Then
                                objInfo.SetValue(objControl, intTabID, Nothing)
                            ElseIf String.Compare(objInfo.Name, "ConnectionString") = 0 Then
                                objInfo.SetValue(objControl, strConnect, Nothing)
                            ElseIf String.Compare(objInfo.Name, "Region") = 0 Then
                                objInfo.SetValue(objControl, oGlobalSettings.Region, Nothing)
                            End If
                        Catch
                        End Try
                    Next

                    'Setup the new tabs for this specified control
                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells.Add(New HtmlTableCell)
                    ' The spacer cell just added sits at intTabCounter-1. That only matches
                    ' Cells.Count-1 while the row length follows the 2n-2 rule described above.
                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter - 1).Attributes.Add("class", "mditabspacer")
                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter - 1).NoWrap = True
                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter - 1).Width = "1"
                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter - 1).InnerHtml = "<div class=""mditabdivspacer""></div>"
                    ' On a new record the spacer and tab are still built, which keeps the cell
                    ' indexes consistent, but they are not rendered.
                    If hdnOrganizationID.Value = "" Then
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter - 1).Visible = False
                    End If

                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells.Add(New HtmlTableCell)
                    ' The tab number appears here in several places and once in the container ID
                    ' below, e.g. tabs1_6, CmdOnTabChange(1,6), top_tab_over(this, 6) and
                    ' Layer1_6, so the client script can pair each tab with its content layer.
                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter).ID = "tabs1_" & intMaxTopTabs
                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter).Attributes.Add("class", "mditaboff")
                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter).Attributes.Add("onclick", "CmdOnTabChange(1," & intMaxTopTabs & ");")
                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter).Attributes.Add("onmouseover", "top_tab_over(this, " & intMaxTopTabs & ");")
                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter).Attributes.Add("onmouseout", "top_tab_out(this, " & intMaxTopTabs & ");")
                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter).Align = "left"
                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter).NoWrap = True
                    ' The title attribute gets the HTML-decoded tab name, while the cell's inner
                    ' HTML receives the stored TabName exactly as read.
                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter).Attributes.Add("title", Server.HtmlDecode(CStr(objDataReader("TabName"))))
                    tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter).InnerHtml = CStr(objDataReader("TabName"))
                    If hdnOrganizationID.Value = "" Then
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter).Visible = False
                    End If

                    'Dynamically creates a PlaceHolder for this specific control
                    Dim objGenericControlChild As New HtmlGenericControl
                    ' Wraps the control in its own element, so the tab script can address it by
                    ' the Layer1_ ID built from the same number as the tab cell.
                    objGenericControlChild.ID = "Layer1_" & intMaxTopTabs
                    objGenericControlChild.Attributes.Add("style", " LEFT: 0px; POSITION: relative; TOP: 0px;")
                    objGenericControlChild.Controls.Add(objControl)
                    ' Adding the container during Init puts the control in the tree before view
                    ' state loads, so its state and posted values carry across postbacks.
                    ContentsLayer1.Controls.Add(objGenericControlChild)
                End If
                intCounter = intCounter + 1
            Loop
            objDataReader.Close()
        End If

        'Add spacer and non-clickable tab
        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells.Add(New HtmlTableCell)
        ' The filler cell always goes one past the last tab (index 9 with no custom tabs, index 11
        ' after one) and takes the remaining width.
        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter + 1).Attributes.Add("class", "mditabnone")
        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter + 1).Align = "left"
        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter + 1).VAlign = "top"
        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter + 1).Width = "100%"
        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intTabCounter + 1).InnerHtml = "&nbsp;"

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Created first because GetOrganization formats the maintenance date through it and
        ' SaveOrganization parses the posted date with it.
        objDateFormatTools = New DateFormatTools(strConnect)
        'Check the security profile access
        objSecurityCheck.ConnectionString = strConnect
        ' Response.Redirect with a single argument ends the response, so nothing after a redirect
        ' in this method runs.
        If objSecurityCheck.RunCheck = False Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            objSecurityProfile.ConnectionString = strConnect
            ' Assumes Session("HD_USER") holds a UserDetails; without one, reading UserID throws a
            ' NullReferenceException. The profile's UserID must be set before CheckSecurityProfile
            ' and CheckPostedRecordAccess query it.
            objSecurityProfile.UserID = CType(Session("HD_USER"), UserDetails).UserID
            hdnUserID.Value = objSecurityProfile.UserID
        End If

        'Display the correct wording if a custom string was entered in place of 'Organization'
        hshSystemLabels = oGlobalSettings.SysLabels
        ' Default title. It is replaced by the organization name when one is present, and " -
        ' READONLY" is appended near the end of Page_Load when the page is read-only.
        strPageTitle = CStr(hshSystemLabels("SysLabel101")) & " Details"

        'Set the region for the global custom methods script.
        objDateFormatTools.Region = oGlobalSettings.Region

        'Add legacy or custom scripting.
        If oGlobalSettings.EnableCustomScripts = True Then
            'Add custom global script file
            Dim objLiteral As New LiteralControl
            ' Requires a server-side head element, since Page.Header is Nothing without one.
            objLiteral.Text = "<script type=""text/javascript"" src=""../../scripts/custom_manage_organization.js""></script>"
            Page.Header.Controls.Add(objLiteral)
        End If

        ' First request: load the record, check access and take the lock. Postback: check access,
        ' save and reload. Both paths then rebuild the dropdowns and finish with BuildMenu and
        ' DataBind.
        If Page.IsPostBack = False Then
            If Request.QueryString("OrganizationID") <> "" Then
                hdnOrganizationID.Value = Request.QueryString("OrganizationID")
                guidOrganizationID = New System.Guid(hdnOrganizationID.Value)
                'Get the organization contact information
                If GetOrganization() = True Then
                    'Get the organization logo along with other details
                    GetOrganizationLogo()
                    ' Called only after GetOrganization, because it reads the group owner list
                    ' that GetOrganization stores in hdnGroupOwnerIDList. The two calls after it
                    ' fill the business address fields and the account IDs that the Setup_ lists
                    ' use.
                    GetGroupOwner()
                    Get_BusinessAddress()
                    Get_AccountInfo()
                Else
                    ' An organization ID that loads nothing is treated as a new record from here
                    ' on.
                    hdnOrganizationID.Value = ""
                End If
            Else
                hdnOrganizationID.Value = ""
            End If

            ' Covers both new records and existing ones with no stored owner: the default profile
            ' becomes the owner list, so the security check and the owner label both have a value.
            If hdnGroupOwnerIDList.Value = "" Or hdnGroupOwnerIDList.Value = "0" Then
                'No group owner is assigned, assign the default
                hdnGroupOwnerIDList.Value = intDefaultSecurityProfileID
                GetGroupOwner()
            End If
            ' Must run after the owner list is settled, since existing records are checked against
            ' hdnGroupOwnerIDList. It may redirect or set the page read-only.
            CheckSecurityProfile()

            Get_CategoryClassifications()
            ' Runs after the security check, so a user who gets redirected never takes the lock. A
            ' lock held by another user sets hdnReadonly to 1.
            CheckRecordLocked()

            If oGlobalSettings.UserAccessAudit = True Then
                'Record when the user accessed this record.
                Dim strObjectData As String = String.Empty
                ' The audit text is a set of vbCr-separated lines built from
                ' objOrganizationDetails as loaded above.
                strObjectData = "velveRex " & oGlobalSettings.SysLabels("SysLabel101") & " Viewing" & vbCr & "OrganizationID: " & objOrganizationDetails.OrganizationID.ToString & vbCr & "Name 1: " & objOrganizationDetails.Name1 & vbCr & "Name 2: " & objOrganizationDetails.Name2 & vbCr & "Primary Contact: " & objOrganizationDetails.PrimaryContact & vbCr
                objSecurityCheck.SetUserAccessAudit(objSecurityCheck.UserID, -1, 10, 0, 0, strObjectData)
            End If


        Else
            ' On postback the organization and contact IDs come back from the hdn values written
            ' on the previous request. Assigning Nothing to a Guid gives Guid.Empty.
            Dim blnNewOrganization As Boolean = True
            guidOrganizationID = Nothing
            'No additional tabs on new records.
            If hdnOrganizationID.Value <> "" Then
                blnNewOrganization = False
                guidOrganizationID = New System.Guid(hdnOrganizationID.Value)
            End If

            guidContactID = Nothing
            If hdnContactID.Value <> "" Then
                guidContactID = New System.Guid(hdnContactID.Value)
            End If

            ' Access is checked against the owner list stored for the record, not the posted
            ' hdnGroupOwnerIDList, before anything is saved.
            CheckPostedRecordAccess()

            ' hdnReadonly must hold a number on every post, since CInt of an empty string throws.
            ' SaveOrganization has to run first: for a new record it creates the organization and
            ' puts its ID in guidOrganizationID and hdnOrganizationID, which every later save
            ' uses. Each save reads SelectedIndex from the dropdowns before the Setup_ methods
            ' below clear and refill them.
            If CInt(hdnReadonly.Value) <> 1 Then
                'Saves the information from the Organization tab
                SaveOrganization()

                ' Uses guidOrganizationID, so for a new record it depends on SaveOrganization
                ' having run first.
                Save_CategoryClassifications()

                'Saves the information from the Business Address tab
                Save_BusinessAddress()

                'Saves the information from the Logo Tab
                SaveOrganizationLogo()

                'Saves the information from the Account Information tab
                Save_AccountInfo()

                If oGlobalSettings.UserAccessAudit = True Then
                    'Record when the user accessed this record.
                    Dim strObjectData As String = String.Empty
                    strObjectData = "velveRex " & oGlobalSettings.SysLabels("SysLabel101") & " Saved" & vbCr & "OrganizationID: " & objOrganizationDetails.OrganizationID.ToString & vbCr & "Name 1: " & objOrganizationDetails.Name1 & vbCr & "Name 2: " & objOrganizationDetails.Name2 & vbCr & "Primary Contact: " & objOrganizationDetails.PrimaryContact & vbCr
                    objSecurityCheck.SetUserAccessAudit(objSecurityCheck.UserID, -1, 10, 0, 0, strObjectData)
                End If

                ' The delete runs after SaveOrganizationLogo, so if a file is uploaded and the
                ' delete flag is 1 in the same post, the new logo is written and then cleared. The
                ' reload calls that follow refresh the classification script, owner name, account
                ' IDs and logo from the database.
                If IsNumeric(hdnDLogo.Value) Then
                    If CInt(hdnDLogo.Value) = 1 Then
                        'Delete the Organization logo
                        DeleteOrganizationLogo()
                        hdnDLogo.Value = ""
                    End If
                End If
                'Gets the category classifications after processing
                Get_CategoryClassifications()
                'Gets the Group Owners after processing
                GetGroupOwner()
                'Gets the account information
                Get_AccountInfo()
                'Gets the organization logo after processing
                GetOrganizationLogo()
            End If

            ' The close flag releases this user's lock, and it is honoured even when the page is
            ' read-only.
            If IsNumeric(hdnClose.Value) Then
                If CInt(hdnClose.Value) = 1 Then
                    UnlockRecord()
                End If
            End If

            ' Redirect ends the request, so a new record never reaches the dropdown setup below.
            ' The GET request then takes the first-load path with the new ID, which also builds
            ' the custom tabs and takes the lock.
            If blnNewOrganization = True Then
                'Go to ManageOrganization (a GET, which a reload does not post again) so the additional tabs will appear once an record has been saved and a OrganizationID has been assigned.
                Response.Redirect("ManageOrganization.aspx?OrganizationID=" & hdnOrganizationID.Value)
            End If
        End If

        'Setup the drop down menus
        Setup_ClassificationLevels()
        ' These run after any load or save because each reads the lookup ID fields or
        ' strSelectedState/strSelectedCountry to pick its selection. They also clear the lists the
        ' save methods have just read.
        Setup_LeadSource()
        Setup_OrganizationType()
        Setup_Industry()
        Setup_PrimaryCategory() 'Category 1 of 2
        Setup_SecondaryCategory() 'Category 2 of 2
        Setup_ContactMethods()
        Setup_Countries()
        Setup_States()
        Setup_Rating()
        Setup_TaxCodes()
        Setup_CreditTerms()
        Setup_Discount()
        Setup_AccountStatus()

        'Gets the number of records assigned to this organization within the other tabs, appends an * if a record exists.
        If hdnOrganizationID.Value <> "" Then
            'Display the number of records stored within the other tabs, appends an * if a record exists.
            RecordCount()
        End If

        'Change the title bar if the organization name is updated
        If txtOrganization.Value <> "" Then
            ' A non-empty organization name overrides the label-based title.
            strPageTitle = txtOrganization.Value
        End If
        ' Released here; nothing later in the request may use these objects.
        objSecurityCheck = Nothing
        objSecurityProfile = Nothing
        objDateFormatTools = Nothing

        'Marks the page title if the record is open in readonly mode.
        If CInt(hdnReadonly.Value) = 1 Then
            ' Second CInt of hdnReadonly, so the same numeric requirement applies.
            strPageTitle = strPageTitle & " - READONLY"
        End If

        ' DataBind runs last so binding expressions see the final title, counts and group owner,
        ' and gvDocuments binds the data set RecordCount assigned to it.
        BuildMenu()
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Loads the menu control and hands it the menu XML as a string. The file comes from a menus
    ''' folder beside the current page's physical file: for ...\crm\ManageOrganization.aspx it loads
    ''' ...\crm\menus\general_Menu.xml.
    ''' </summary>
    Public Sub BuildMenu()
        Dim ctlVCRMMenu As UserControl
        ctlVCRMMenu = CType(LoadControl("~/Controls/versaMenu/VersaMenuControl.ascx"), UserControl)
        ctlVCRMMenu.ID = "VCRMM1"

        Dim strPhysicalPath As String = Request.PhysicalPath
        Dim objXmlDoc As New System.Xml.XmlDocument
        objXmlDoc.Load(Left(strPhysicalPath, InStrRev(strPhysicalPath, "\")) & "menus\general_Menu.xml")


        Dim itemNodes As XmlNodeList

        itemNodes = objXmlDoc.GetElementsByTagName("MenuItem")

        ' The control receives the serialized document through its xmlDoc property and is added
        ' under plc1 on every request.
        CType(ctlVCRMMenu, VersaMenuControl).xmlDoc = objXmlDoc.OuterXml
        ctlVCRMMenu.Visible = True
        plc1.Controls.Add(ctlVCRMMenu)
    End Sub

    ''' <summary>
    ''' Takes the edit lock for the current user or, when another user holds it, switches the page
    ''' to read-only. Records without an ID are skipped.
    ''' </summary>
    Public Sub CheckRecordLocked()
        'Verify if the record being viewed is locked by another user.  If so, then force readonly mode.  If not, mark it as locked.
        If hdnOrganizationID.Value <> "" Then
            ' A lock is any non-null, non-zero RecordLockedBy.
            strSQL = "Select RecordLockedBy From tbl_VCRMOrganization  WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0) AND (OrganizationID = @OrganizationID)"
            Dim strUpdateSQL As String
            Dim objSqlCommand As New SqlDatabase(strConnect)
            Dim objDataSet As New DataSet
            Dim dbCommandWrapper As DbCommand = objSqlCommand.GetSqlStringCommand(strSQL)
            objSqlCommand.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)

            objDataSet = objSqlCommand.ExecuteDataSet(dbCommandWrapper)
            If objDataSet.Tables(0).Rows.Count > 0 Then
                ' Worked example: RecordLockedBy 7 with current user 7 leaves the page editable,
                ' while RecordLockedBy 12 makes it read-only. A lock already held by this user is
                ' left as is.
                If CInt(objDataSet.Tables(0).Rows(0).Item("RecordLockedBy")) <> CType(Session("HD_USER"), UserDetails).UserID Then
                    hdnReadonly.Value = "1"
                End If
            Else
                ' No lock exists, so this user claims it. The integer UserID is concatenated into
                ' the statement, while the organization ID stays a parameter.
                strUpdateSQL = "Update tbl_VCRMOrganization Set RecordLockedBy = " & CType(Session("HD_USER"), UserDetails).UserID & " WHERE OrganizationID = @OrganizationID"
                dbCommandWrapper = objSqlCommand.GetSqlStringCommand(strUpdateSQL)
                objSqlCommand.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
                objSqlCommand.ExecuteNonQuery(dbCommandWrapper)
            End If
            objDataSet.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Clears the lock only when the current user holds it; if another user's ID is stored, the
    ''' update matches no row.
    ''' </summary>
    Public Sub UnlockRecord()
        'Unlocks a record by setting the RecordLockedBy to zero, making the record available to edit by other users.
        If hdnOrganizationID.Value <> "" Then
            Dim objSqlCommand As New SqlDatabase(strConnect)
            strSQL = "UPDATE tbl_VCRMOrganization SET RecordLockedBy = 0 WHERE OrganizationID = @OrganizationID AND RecordLockedBy = " & CType(Session("HD_USER"), UserDetails).UserID
            Dim dbCommandWrapper As DbCommand = objSqlCommand.GetSqlStringCommand(strSQL)
            objSqlCommand.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
            objSqlCommand.ExecuteNonQuery(dbCommandWrapper)
        End If
    End Sub

    ''' <summary>
    ''' Each section below only checks whether at least one matching row exists, so a count field is
    ''' either "*" or left unset, never a number. One SqlDatabase and one command variable are
    ''' reused, with a fresh command built per query. The method ends by loading the document list
    ''' for gvDocuments.
    ''' </summary>
    Public Sub RecordCount()
        'Count for the number of records linked to this Organization in each tab
        'Addresses, Contacts, Correspondence, Notes, Calls, Assets, Contracts, Documents

        'Addresses
        strSQL = "Select AddressID From tbl_VCRMAddresses  Where ParentID = @OrganizationID And ParentTypeID = 1 And AddressNumber > 1"
        Dim objSqlConnection As New SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        Dim dbCommandWrapper As DbCommand
        dbCommandWrapper = objSqlConnection.GetSqlStringCommand(strSQL)
        objSqlConnection.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        objDataReader = objSqlConnection.ExecuteReader(dbCommandWrapper)
        If objDataReader.Read() Then
            strAddressCount = "*"
        End If
        objDataReader.Close()
        'Contacts
        strSQL = "SELECT tbl_VCRMContact.ContactID FROM tbl_VCRMContact INNER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID " & _
        " INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.AddressID = tbl_VCRMContactOrganization.AddressID " & _
        " Where OrganizationID = @OrganizationID And AddressNumber = 1"
        ' Contacts count when their tbl_VCRMContactOrganization link points at an address with
        ' AddressNumber 1.
        dbCommandWrapper = objSqlConnection.GetSqlStringCommand(strSQL)
        objSqlConnection.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        objDataReader = objSqlConnection.ExecuteReader(dbCommandWrapper)
        If objDataReader.Read() Then
            strContactCount = "*"
        End If
        objDataReader.Close()
        'Correspondence
        Dim objAddressDetails As New AddressDetails
        ' Loads the organization's mailing address so its three e-mail addresses can widen the
        ' correspondence match. New System.Guid requires hdnOrganizationID to hold a valid GUID
        ' here.
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = New System.Guid(hdnOrganizationID.Value)
        objAddressDetails.ParentTypeID = 1
        objAddressDetails.IsMailingAddress = True
        objAddressDetails.Get_AddressDetails()
        ' Worked example: with only EmailAddress1 set to x@y, the WHERE becomes (OrganizationID =
        ' @OrganizationID) followed by four OR LIKE '%x@y%' clauses, one each on MailFrom, MailTo,
        ' MailCc and MailBcc. Blank addresses add nothing.
        strSQL = "Select CorrespondenceID From tbl_VCRMCorrespondence WHERE (OrganizationID = @OrganizationID)" & _
        EmailLikeClause("MailFrom", objAddressDetails.EmailAddress1) & EmailLikeClause("MailFrom", objAddressDetails.EmailAddress2) & EmailLikeClause("MailFrom", objAddressDetails.EmailAddress3) & _
        EmailLikeClause("MailTo", objAddressDetails.EmailAddress1) & EmailLikeClause("MailTo", objAddressDetails.EmailAddress2) & EmailLikeClause("MailTo", objAddressDetails.EmailAddress3) & _
        EmailLikeClause("MailCc", objAddressDetails.EmailAddress1) & EmailLikeClause("MailCc", objAddressDetails.EmailAddress2) & EmailLikeClause("MailCc", objAddressDetails.EmailAddress3) & _
        EmailLikeClause("MailBcc", objAddressDetails.EmailAddress1) & EmailLikeClause("MailBcc", objAddressDetails.EmailAddress2) & EmailLikeClause("MailBcc", objAddressDetails.EmailAddress3)
        dbCommandWrapper = objSqlConnection.GetSqlStringCommand(strSQL)
        objSqlConnection.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        objDataReader = objSqlConnection.ExecuteReader(dbCommandWrapper)
        If objDataReader.Read() Then
            strCorrespondenceCount = "*"
        End If
        objDataReader.Close()
        objAddressDetails = Nothing
        'Notes
        strSQL = "Select NoteID From tbl_VCRMNotes  Where ParentID = @OrganizationID And ParentTypeID = 1"
        dbCommandWrapper = objSqlConnection.GetSqlStringCommand(strSQL)
        objSqlConnection.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        objDataReader = objSqlConnection.ExecuteReader(dbCommandWrapper)
        If objDataReader.Read() Then
            strNotesCount = "*"
        End If
        objDataReader.Close()
        'Calls
        strSQL = "Select CallID From tbl_Calls  Where CompanyIDGUID = @OrganizationID"
        dbCommandWrapper = objSqlConnection.GetSqlStringCommand(strSQL)
        objSqlConnection.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        objDataReader = objSqlConnection.ExecuteReader(dbCommandWrapper)
        If objDataReader.Read() Then
            strCaseCount = "*"
        End If
        objDataReader.Close()
        'Assets
        strSQL = "Select AssetID From tbl_VersaAssets  Where CompanyIDGUID = @OrganizationID"
        dbCommandWrapper = objSqlConnection.GetSqlStringCommand(strSQL)
        objSqlConnection.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        objDataReader = objSqlConnection.ExecuteReader(dbCommandWrapper)
        If objDataReader.Read() Then
            strAssetCount = "*"
        End If
        objDataReader.Close()
        'Contracts
        strSQL = "Select ContractID From tbl_VCRMContracts  Where OrganizationID = @OrganizationID"
        dbCommandWrapper = objSqlConnection.GetSqlStringCommand(strSQL)
        objSqlConnection.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        objDataReader = objSqlConnection.ExecuteReader(dbCommandWrapper)
        If objDataReader.Read() Then
            strContractCount = "*"
        End If
        objDataReader.Close()
        'Documents
        strSQL = "SELECT DocumentID FROM tbl_VCRMDocuments  Where OrganizationID = @OrganizationID"
        dbCommandWrapper = objSqlConnection.GetSqlStringCommand(strSQL)
        objSqlConnection.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        objDataReader = objSqlConnection.ExecuteReader(dbCommandWrapper)
        If objDataReader.Read() Then
            strDocumentCount = "*"
        End If
        objDataReader.Close()
        'The documents, listed on their tab with the folder each is in.
        dbCommandWrapper = objSqlConnection.GetSqlStringCommand("SELECT d.DocumentID, d.TypeID, d.Title, d.Filename, f.Title AS Folder FROM tbl_VCRMDocuments d " &
            "LEFT OUTER JOIN tbl_VCRMDocuments f ON f.DocumentID = d.ParentID WHERE d.OrganizationID = @OrganizationID ORDER BY ISNULL(f.Title, d.Title), d.TypeID, d.Title")
        ' Each document joins to its parent row, which serves as the folder. Sorting by
        ' ISNULL(f.Title, d.Title) gives a top-level folder and the documents inside it the same
        ' key, so they sit together, ordered next by TypeID and then title: a folder Billing and
        ' its child Invoice both sort under Billing.
        objSqlConnection.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        ' Only the data source is set here; Page.DataBind at the end of Page_Load does the
        ' binding.
        gvDocuments.DataSource = objSqlConnection.ExecuteDataSet(dbCommandWrapper)
    End Sub

    ''' <summary>
    ''' Returns an OR LIKE fragment that matches the address anywhere in the column, with single
    ''' quotes doubled so a'b becomes a''b inside the literal. An empty or Nothing address returns
    ''' an empty string, since Nothing compares equal to "" in Visual Basic.
    ''' </summary>
    Private Function EmailLikeClause(ByVal strColumn As String, ByVal strEmail As String) As String
        'Builds an OR LIKE condition for the column, or nothing when the address is blank
        If strEmail = "" Then Return ""
        Return " OR (" & strColumn & " LIKE '%" & Replace(strEmail, "'", "''") & "%')"
    End Function

    ''' <summary>
    ''' Access check for the first request and for new records on postback. Existing records need
    ''' membership in the owner list plus view rights, and view without edit makes the page
    ''' read-only. New records need a security group the user belongs to plus edit rights; otherwise
    ''' the user goes to the denied page with errorid 1002.
    ''' </summary>
    Sub CheckSecurityProfile()
        'If an organization ID is available then the record can be edited
        If hdnOrganizationID.Value <> "" Then
            'Existing organization.  If the profile of the user attempting to view this record is a member of the record group owner or the "Everyone" group then load it.  If not, redirect to access denied page.
            If objSecurityProfile.UserInSecurityGroup(hdnGroupOwnerIDList.Value) = False Then
                Response.Redirect("crm_denied.aspx")
            Else
                If objSecurityProfile.CanViewRecords = True Then
                    'User can view this record, but can they edit this record?
                    If objSecurityProfile.CanEditRecords = False Then
                        'User cannot edit this record
                        hdnReadonly.Value = "1"
                    End If
                Else
                    'User cannot view this record
                    Response.Redirect("crm_denied.aspx")
                End If
            End If
        Else
            'If no OrganizationID is available, then this is a new record, thus if the user can create records then load it.  If not, redirect to access denied page.
            Dim strUserProfileIDList As String = ""
            ' An empty list means the user has no group at all and cannot create a record.
            strUserProfileIDList = objSecurityProfile.UserHasSecurityGroup
            If strUserProfileIDList = "" Then
                Response.Redirect("crm_denied.aspx?errorid=1002")
            Else
                If objSecurityProfile.UserInSecurityGroup(strUserProfileIDList) = False Then
                    Response.Redirect("crm_denied.aspx?errorid=1002")
                Else
                    'User can create a record, but can they edit this record?
                    If objSecurityProfile.CanEditRecords = False Then
                        'User cannot edit this record
                        Response.Redirect("crm_denied.aspx?errorid=1002")
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Postback counterpart of CheckSecurityProfile for existing records. The owner list is read
    ''' from storage for parent type 1 and this organization, an empty or "0" list falls back to the
    ''' default profile, and the same view and edit rules then apply.
    ''' </summary>
    Private Sub CheckPostedRecordAccess()
        'Applies the record access rules on postback using the group owners stored for the record
        If hdnOrganizationID.Value <> "" Then
            Dim strOwnerIDList As String = CStr(objSecurityProfile.GetCRMRecordSecurityProfiles(1, guidOrganizationID))
            ' Example: a record with no stored owners gives "", so the check runs against
            ' intDefaultSecurityProfileID instead.
            If strOwnerIDList = "" Or strOwnerIDList = "0" Then
                strOwnerIDList = CStr(intDefaultSecurityProfileID)
            End If
            If objSecurityProfile.UserInSecurityGroup(strOwnerIDList) = False OrElse objSecurityProfile.CanViewRecords = False Then
                Response.Redirect("crm_denied.aspx")
            ElseIf objSecurityProfile.CanEditRecords = False Then
                hdnReadonly.Value = "1"
            End If
        Else
            CheckSecurityProfile()
        End If
    End Sub

    ''' <summary>
    ''' Fills the rating list and preselects intRatingID. The loop index matches the item just
    ''' added, and the placeholder is inserted at position 0 only afterwards. Because selection
    ''' belongs to the item itself, it survives that shift.
    ''' </summary>
    Sub Setup_Rating()
        'Populates the Organization Rating
        selRating.Items.Clear()
        strSQL = "Select * From tbl_VCRMRating"
        Dim objSqlConnection As New SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        objDataReader = objSqlConnection.ExecuteReader(CommandType.Text, strSQL)

        Dim intCounter As Integer = 0
        Do While objDataReader.Read
            selRating.Items.Add(New ListItem(CStr(objDataReader("Rating")), CStr(objDataReader("RatingID"))))
            If CInt(objDataReader("RatingID")) = intRatingID Then
                selRating.Items(intCounter).Selected = True
            End If
            intCounter = intCounter + 1
        Loop
        objDataReader.Close()
        objDataReader = Nothing
        ' The placeholder carries value 0, which SaveOrganization stores when no rating is chosen.
        selRating.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    ''' <summary>
    ''' No item is preselected in this list.
    ''' </summary>
    Sub Setup_PrimaryCategory()
        'Populates the first category drop down list
        selCategory1.Items.Clear()
        strSQL = "Select * From tbl_VCRMOrganizationPrimaryCategory  Order By PrimaryCategory"
        Dim objSqlConnection As New SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        objDataReader = objSqlConnection.ExecuteReader(CommandType.Text, strSQL)

        Do While objDataReader.Read
            selCategory1.Items.Add(New ListItem(CStr(objDataReader("PrimaryCategory")), CStr(objDataReader("PrimaryCategoryID"))))
        Loop
        objDataReader.Close()
        objDataReader = Nothing
        selCategory1.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    ''' <summary>
    ''' Holds only the placeholder; no query fills it on the server.
    ''' </summary>
    Sub Setup_SecondaryCategory()
        'Populates the second category drop down list
        selCategory2.Items.Clear()
        selCategory2.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    ''' <summary>
    ''' Unlike the other lookups, this list gets no placeholder, so when intContactMethodID matches
    ''' nothing, the first method in the table is what posts back.
    ''' </summary>
    Sub Setup_ContactMethods()
        'Populates the preferred contact method
        selPreferred.Items.Clear()
        strSQL = "Select * From tbl_VCRMContactMethods"
        Dim objSqlConnection As New SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        objDataReader = objSqlConnection.ExecuteReader(CommandType.Text, strSQL)

        Dim intCounter As Integer = 0
        Do While objDataReader.Read
            selPreferred.Items.Add(New ListItem(CStr(objDataReader("ContactMethod")), CStr(objDataReader("ContactMethodID"))))
            If CInt(objDataReader("ContactMethodID")) = intContactMethodID Then
                selPreferred.Items(intCounter).Selected = True
            End If
            intCounter = intCounter + 1
        Loop
        objDataReader.Close()
        objDataReader = Nothing
    End Sub

    ''' <summary>
    ''' Copies the stored organization into the form and into the lookup ID fields, and returns the
    ''' result of Get_OrganizationDetails(1). The fields are copied whether that result is True or
    ''' False.
    ''' </summary>
    Function GetOrganization() As Boolean
        'Retrieve the organization information
        objOrganizationDetails.ConnectionString = strConnect
        objOrganizationDetails.OrganizationID = guidOrganizationID
        Dim blnReturnVal As Boolean = objOrganizationDetails.Get_OrganizationDetails(1)

        'Gets the account information from the Organization Tab
        txtOrganization.Value = objOrganizationDetails.Name1
        txtOrganization1.Value = objOrganizationDetails.Name2
        txtNotes.Text = objOrganizationDetails.Description
        ' Date.MinValue formats as 0001-01-01 and is the value SaveOrganization stores for a blank
        ' date, so it shows as an empty field.
        If Format(objOrganizationDetails.ScheduledMaintenance, "yyyy-MM-dd") <> "0001-01-01" Then
            txtDate.Value = objDateFormatTools.DisplayFormat(objOrganizationDetails.ScheduledMaintenance, True)
        End If
        txtInstructions.Text = objOrganizationDetails.ScheduledMaintenanceNotes

        'Set the Primary contact, if it exists.
        If objOrganizationDetails.PrimaryContactID.Equals(Guid.Empty) = False Then
            ' hdnContactID carries the primary contact to the next postback, where it becomes
            ' guidContactID and keeps SaveOrganization from calling Create_NewContact.
            hdnContactID.Value = objOrganizationDetails.PrimaryContactID.ToString
        End If
        hdnContactName.Value = objOrganizationDetails.PrimaryContact
        ' An assigned account manager is shown in italics; an ID of 0 or less means none.
        If objOrganizationDetails.AccountManagerID > 0 Then
            txtAccountManager.Attributes.Add("style", "font-style: italic; width: 220px;")
        End If
        hdnAccountManagerID.Value = objOrganizationDetails.AccountManagerID
        txtAccountManager.Value = objOrganizationDetails.AccountManagerName

        intLeadSourceID = objOrganizationDetails.LeadSourceID
        intOrganizationTypeID = objOrganizationDetails.OrganizationTypeID
        intIndustryID = objOrganizationDetails.IndustryID
        intContactMethodID = objOrganizationDetails.ContactMethodID
        intRatingID = objOrganizationDetails.RatingID

        ' Each flag drives a pair of radio buttons: one is checked for do-not, the other for
        ' allowed.
        If objOrganizationDetails.DoNotEMail = True Then
            radNEmail.Checked = True
        Else
            radAEmail.Checked = True
        End If

        If objOrganizationDetails.DoNotMail = True Then
            radNMail.Checked = True
        Else
            radAMail.Checked = True
        End If
        If objOrganizationDetails.DoNotPhone = True Then
            radNPhone.Checked = True
        Else
            radAPhone.Checked = True
        End If
        If objOrganizationDetails.DoNotFax = True Then
            radNFax.Checked = True
        Else
            radAFax.Checked = True
        End If

        ' Stored owner list for parent type 1. GetGroupOwner splits it on commas and uses the
        ' first entry.
        hdnGroupOwnerIDList.Value = objSecurityProfile.GetCRMRecordSecurityProfiles(1, guidOrganizationID)

        Return blnReturnVal
    End Function

    ''' <summary>
    ''' Writes the form to objOrganizationDetails, saves it, then adopts the saved ID. With no
    ''' primary contact it hands off to Create_NewContact, which calls back into this method.
    ''' Otherwise it links an existing contact's first organization slot to this record when that
    ''' slot is empty. It ends by storing the posted group owner list.
    ''' </summary>
    Sub SaveOrganization()
        'Save the information
        objOrganizationDetails.ConnectionString = strConnect
        ' Guid.Empty here for a new record. The ID is read back from objOrganizationDetails after
        ' Set_OrganizationDetails and used from then on.
        objOrganizationDetails.OrganizationID = guidOrganizationID
        objOrganizationDetails.Name1 = txtOrganization.Value
        objOrganizationDetails.Name2 = txtOrganization1.Value
        objOrganizationDetails.Description = txtNotes.Text

        'The initial contact for this Organization record has been added, set the 
        'primary contact ID to the newly created contact ID
        'Update the Organization by setting the Primary Contact ID.
        If guidContactID.Equals(Guid.Empty) = False Then
            objOrganizationDetails.PrimaryContactID = guidContactID
            hdnContactID.Value = guidContactID.ToString
        End If

        If IsNumeric(hdnAccountManagerID.Value) Then
            objOrganizationDetails.AccountManagerID = CInt(hdnAccountManagerID.Value)
        End If

        If txtDate.Value <> "" Then
            ' The posted date goes through CorrectFormat before CDate. A blank field stores
            ' Date.MinValue, which GetOrganization shows as empty.
            objOrganizationDetails.ScheduledMaintenance = CDate(objDateFormatTools.CorrectFormat(txtDate.Value, True))
        Else
            objOrganizationDetails.ScheduledMaintenance = Date.MinValue
        End If
        objOrganizationDetails.ScheduledMaintenanceNotes = txtInstructions.Text

        ' Each value comes from SelectedIndex of the current list, read before the Setup_ methods
        ' rebuild them; the placeholder yields 0.
        objOrganizationDetails.LeadSourceID = CInt(selLeadSource.Items(selLeadSource.SelectedIndex).Value)
        objOrganizationDetails.OrganizationTypeID = CInt(selOrganizationType.Items(selOrganizationType.SelectedIndex).Value)
        objOrganizationDetails.IndustryID = CInt(selIndustry.Items(selIndustry.SelectedIndex).Value)
        objOrganizationDetails.ContactMethodID = CInt(selPreferred.Items(selPreferred.SelectedIndex).Value)
        objOrganizationDetails.RatingID = CInt(selRating.Items(selRating.SelectedIndex).Value)
        objOrganizationDetails.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
        objOrganizationDetails.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID

        ' Only True is ever assigned here. A cleared option leaves the flag at whatever value
        ' objOrganizationDetails, created fresh for this request, starts with.
        If radNEmail.Checked = True Then
            objOrganizationDetails.DoNotEMail = True
        End If
        If radNMail.Checked = True Then
            objOrganizationDetails.DoNotMail = True
        End If
        If radNFax.Checked = True Then
            objOrganizationDetails.DoNotFax = True
        End If
        If radNPhone.Checked = True Then
            objOrganizationDetails.DoNotPhone = True
        End If

        'Save the information
        objOrganizationDetails.Set_OrganizationDetails()

        ' From here on the saved ID drives everything: hdnOrganizationID for the next request and
        ' guidOrganizationID for the later saves. The lookup IDs are refreshed so the Setup_ lists
        ' preselect what was saved.
        hdnOrganizationID.Value = objOrganizationDetails.OrganizationID.ToString
        guidOrganizationID = New System.Guid(hdnOrganizationID.Value)
        intLeadSourceID = objOrganizationDetails.LeadSourceID
        intOrganizationTypeID = objOrganizationDetails.OrganizationTypeID
        intIndustryID = objOrganizationDetails.IndustryID
        intContactMethodID = objOrganizationDetails.ContactMethodID
        intRatingID = objOrganizationDetails.RatingID

        ' Worked example: a new organization with contact name "A B" arrives with guidContactID
        ' empty. Create_NewContact creates the contact, sets guidContactID and calls
        ' SaveOrganization again, and that second pass takes the Else branch and links the
        ' contact. With an empty contact name nothing is created and no second pass happens.
        If guidContactID.Equals(Guid.Empty) = True Then
            'No primary contact exists yet, create one from the contact name.
            Create_NewContact()
        Else
            'Existing contact record.  Make sure only the primary is set, ignore others.
            Dim strSQL As String
            Dim sqlCreateHR As SqlDataReader

            'If the Organization for the Primary Contact does not exist, set it based upon the primary contact record.  The OrganizationName
            'never existed.  This is handled within Create_NewContact().
            strSQL = "Select OrganizationID From tbl_VCRMContactOrganization WHERE ContactID = @ContactID And OrganizationNumber = 1"
            Dim objSqlDatabase As New SqlDatabase(strConnect)
            Dim dbCommandWrapper As DbCommand = objSqlDatabase.GetSqlStringCommand(strSQL)
            objSqlDatabase.AddInParameter(dbCommandWrapper, "ContactID", SqlDbType.VarChar, hdnContactID.Value)
            sqlCreateHR = CType(objSqlDatabase.ExecuteReader(dbCommandWrapper), SqlDataReader)
            If sqlCreateHR.Read = True Then
                'Check to make sure the OrganizationID did not load in the invision contact info as the primary contact. 
                'If so, clear the OrganizationID.
                If IsDBNull(sqlCreateHR("OrganizationID")) Then
                    strSQL = "Update tbl_VCRMContactOrganization Set OrganizationID = @OrganizationID, Name1 = '', IsPrimaryOrganization = 1 Where ContactID = @ContactID And OrganizationNumber = 1"
                    dbCommandWrapper = objSqlDatabase.GetSqlStringCommand(strSQL)
                    objSqlDatabase.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
                    objSqlDatabase.AddInParameter(dbCommandWrapper, "ContactID", SqlDbType.VarChar, hdnContactID.Value)
                    objSqlDatabase.ExecuteNonQuery(dbCommandWrapper)
                End If
            End If
            sqlCreateHR.Close()
            sqlCreateHR = Nothing
        End If

        ' Runs on each pass, so after a Create_NewContact round trip the owner list is written
        ' twice with the same value.
        objSecurityProfile.SetCRMRecordSecurityProfile(1, guidOrganizationID, hdnGroupOwnerIDList.Value)
    End Sub

    ''' <summary>
    ''' Builds a contact from hdnContactName, gives it an address copied from the business address
    ''' fields, and links it to this organization as its first organization. It then re-enters
    ''' SaveOrganization to record it as the primary contact.
    ''' </summary>
    Public Sub Create_NewContact()

        'Introduced difficulty with invision.  When using "first last" it creates a record, however this app used to automatically create
        'a primary contact based upon the first and last name of the org.  However, until a mutual agreement is decided for this 
        'modification in the apps they will remain as separate records.
        If hdnContactName.Value <> "" Then
            ' Splits on single spaces, so doubled spaces produce empty parts that count toward
            ' UBound.
            Dim strContactName() As String = Split(hdnContactName.Value, " ", -1, CompareMethod.Binary)
            Dim objContactDetails As New ContactDetails
            objContactDetails.ConnectionString = strConnect
            ' Worked example: "A B C D" has UBound 3 and gives first A, middle "B C" and last D.
            ' Five or more parts match no case and leave every name part unset.
            Select Case UBound(strContactName)
                Case 0
                    objContactDetails.FirstName = strContactName(0)
                Case 1
                    objContactDetails.FirstName = strContactName(0)
                    objContactDetails.LastName = strContactName(1)
                Case 2
                    objContactDetails.FirstName = strContactName(0)
                    objContactDetails.MiddleName = strContactName(1)
                    objContactDetails.LastName = strContactName(2)
                Case 3
                    objContactDetails.FirstName = strContactName(0)
                    objContactDetails.MiddleName = strContactName(1) & " " & strContactName(2)
                    objContactDetails.LastName = strContactName(3)
            End Select
            objContactDetails.ContactTypeID = 1

            objContactDetails.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
            objContactDetails.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID
            objContactDetails.Set_ContactDetails()
            ' The new contact's ID is what makes the recursive SaveOrganization call take its Else
            ' branch.
            guidContactID = objContactDetails.ContactID

            Dim objAddressDetails As New AddressDetails
            objAddressDetails.ConnectionString = strConnect
            objAddressDetails.ParentID = guidContactID
            ' Parent type 2 attaches the address to the contact, in contrast to type 1 for the
            ' organization.
            objAddressDetails.ParentTypeID = 2
            objAddressDetails.AddressNumber = 1
            objAddressDetails.AddressTypeID = 1
            objAddressDetails.Address1 = txtStreet1.Value
            objAddressDetails.Address2 = txtStreet2.Value
            objAddressDetails.Address3 = txtStreet3.Value
            objAddressDetails.City = txtCity.Value
            ' The state comes from the raw posted form value rather than the selStates control,
            ' the same as in Save_BusinessAddress.
            objAddressDetails.StateID = CInt(Request.Form("selStates"))
            objAddressDetails.Zip = txtPCode.Value
            objAddressDetails.CountryID = CInt(selCountries.Items(selCountries.SelectedIndex).Value)
            objAddressDetails.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
            objAddressDetails.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID
            objAddressDetails.AddressName = txtOrganization.Value 'Name the address Primary.
            objAddressDetails.IsMailingAddress = True
            objAddressDetails.Set_AddressDetails()

            Dim objContactOrgBusiness As New BusinessDetails
            objContactOrgBusiness.ConnectionString = strConnect
            objContactOrgBusiness.ContactID = guidContactID
            ' OrganizationNumber 1 is the first organization slot, which SaveOrganization later
            ' checks for this contact; the link also ties in the address just saved.
            objContactOrgBusiness.OrganizationNumber = 1
            objContactOrgBusiness.OrganizationID = guidOrganizationID
            objContactOrgBusiness.AddressID = objAddressDetails.AddressID
            objContactOrgBusiness.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
            objContactOrgBusiness.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID
            objContactOrgBusiness.SetContactOrganization()

            'Loop back and make sure the other organization information from this record of the organization table
            'is synchronized with the new contact organization record.
            SaveOrganization()
        End If
    End Sub

    ''' <summary>
    ''' Loads address number 1 of parent type 1 for this organization into the form. Storing StateID
    ''' and CountryID as strings switches Setup_States and Setup_Countries to matching by ID.
    ''' </summary>
    Sub Get_BusinessAddress()
        '*** Begin Get_BusinessAddress Process ***
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidOrganizationID
        objAddressDetails.ParentTypeID = 1
        objAddressDetails.AddressNumber = 1
        objAddressDetails.Get_AddressDetails()
        txtStreet1.Value = objAddressDetails.Address1
        txtStreet2.Value = objAddressDetails.Address2
        txtStreet3.Value = objAddressDetails.Address3
        txtCity.Value = objAddressDetails.City
        strSelectedState = CStr(objAddressDetails.StateID)
        txtPCode.Value = objAddressDetails.Zip
        strSelectedCountry = CStr(objAddressDetails.CountryID)
        txtPhone1.Value = objAddressDetails.Telephone1
        txtPhone2.Value = objAddressDetails.Telephone2
        txtPhone3.Value = objAddressDetails.Telephone3
        txtFax1.Value = objAddressDetails.Fax1
        txtFax2.Value = objAddressDetails.Fax2
        txtEmail1.Value = objAddressDetails.EmailAddress1
        txtEmail2.Value = objAddressDetails.EmailAddress2
        txtWebURL.Value = objAddressDetails.WebSiteURL
        txtFTP.Value = objAddressDetails.FTPSiteURL
        chkMailingAddress.Checked = objAddressDetails.IsMailingAddress
        chkPrivate.Checked = objAddressDetails.IsPrivate
        '*** End Get_BusinessAddress Process ***
    End Sub

    ''' <summary>
    ''' Writes the form to address number 1 of the organization. It then updates the state and
    ''' country selection strings from the posted values, so the rebuilt lists keep the choice, and
    ''' pushes the address out to linked contacts.
    ''' </summary>
    Sub Save_BusinessAddress()

        '*** Begin Save_BusinessAddress Process ***
        'The following are contained in tbl_VCRMAddresses
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidOrganizationID
        objAddressDetails.ParentTypeID = 1 'Belong to an Organization
        objAddressDetails.AddressNumber = 1 'Primary Address
        objAddressDetails.AddressTypeID = 1 'Address type is office
        objAddressDetails.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
        objAddressDetails.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID
        objAddressDetails.IsMailingAddress = chkMailingAddress.Checked
        objAddressDetails.IsPrivate = chkPrivate.Checked
        objAddressDetails.AddressName = txtOrganization.Value 'Name the address primary, same as the organization name.
        objAddressDetails.Address1 = txtStreet1.Value
        objAddressDetails.Address2 = txtStreet2.Value
        objAddressDetails.Address3 = txtStreet3.Value
        objAddressDetails.City = txtCity.Value
        ' Raw posted value: CInt of an empty string throws, while a missing field (Nothing)
        ' converts to 0.
        objAddressDetails.StateID = CInt(Request.Form("selStates"))
        objAddressDetails.Zip = txtPCode.Value
        objAddressDetails.CountryID = CInt(selCountries.Items(selCountries.SelectedIndex).Value)
        objAddressDetails.Telephone1 = txtPhone1.Value
        objAddressDetails.Telephone2 = txtPhone2.Value
        objAddressDetails.Telephone3 = txtPhone3.Value
        objAddressDetails.Fax1 = txtFax1.Value
        objAddressDetails.Fax2 = txtFax2.Value
        objAddressDetails.EmailAddress1 = txtEmail1.Value
        objAddressDetails.EmailAddress2 = txtEmail2.Value
        objAddressDetails.WebSiteURL = txtWebURL.Value
        objAddressDetails.FTPSiteURL = txtFTP.Value
        objAddressDetails.Set_AddressDetails()
        guidAddressID = objAddressDetails.AddressID
        ' Kept as ID strings, so Setup_States and Setup_Countries match by ID on this response.
        strSelectedState = Request.Form("selStates")
        strSelectedCountry = selCountries.Items(selCountries.SelectedIndex).Value

        'Propagate the address to the business contacts of this organization
        UpdateContactBusinessAddress()
        '*** End Save_BusinessAddress Process ***
    End Sub

    ''' <summary>
    ''' Runs the stored procedure with the organization ID as a uniqueidentifier, and does nothing
    ''' while the record has no ID.
    ''' </summary>
    Sub UpdateContactBusinessAddress()
        Dim objSqlCommand As New SqlDatabase(strConnect)
        Dim dbCommandWrapper As DbCommand

        '*** Propagate updated information to business contacts ***
        If hdnOrganizationID.Value <> "" Then
            dbCommandWrapper = objSqlCommand.GetStoredProcCommand("sp_UpdateContactOrganizationAddress")
            objSqlCommand.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.UniqueIdentifier, New System.Guid(hdnOrganizationID.Value))
            objSqlCommand.ExecuteNonQuery(dbCommandWrapper)
        End If
    End Sub

    ''' <summary>
    ''' Reads the account settings into the lookup fields used by Setup_TaxCodes, Setup_CreditTerms,
    ''' Setup_AccountStatus and Setup_Discount, and formats the credit limit for display.
    ''' </summary>
    Sub Get_AccountInfo()
        'Gets the account information
        If hdnOrganizationID.Value <> "" Then
            Dim objAcctDetail As New AccountDetails
            objAcctDetail.ConnectionString = strConnect
            objAcctDetail.OrganizationID = New System.Guid(hdnOrganizationID.Value)
            objAcctDetail.Get_AccountInfo()
            intTaxCodeID = objAcctDetail.TaxCodeID
            intCreditTermID = objAcctDetail.CreditTermID
            intAccountStatusID = objAcctDetail.AccountStatusID
            intDiscount = objAcctDetail.Discount
            ' A second argument of -1 uses the regional default number of decimals.
            ' Save_AccountInfo strips "$" and parses the text back, so "$1,250.00" becomes 1250.
            txtCreditLimit.Value = FormatCurrency(objAcctDetail.CreditLimit, -1)
            txtBusinessNo.Value = objAcctDetail.BusinessNumber
            objAcctDetail = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Builds the account settings from the form and saves them only when the record has an ID,
    ''' which for a new record SaveOrganization has just supplied.
    ''' </summary>
    Sub Save_AccountInfo()
        'Save the account information
        Dim objAcctDetail As New AccountDetails
        objAcctDetail.ConnectionString = strConnect
        objAcctDetail.BusinessNumber = txtBusinessNo.Value
        objAcctDetail.AccountStatusID = CInt(selAccountStatus.Items(selAccountStatus.SelectedIndex).Value)
        objAcctDetail.CreditTermID = CInt(selCreditTerms.Items(selCreditTerms.SelectedIndex).Value)
        ' A blank credit limit stores 0. Otherwise NumberStyles.Currency accepts thousands
        ' separators and the culture's currency symbol, and text that still fails to parse throws
        ' a FormatException.
        If Trim(txtCreditLimit.Value) = "" Then
            objAcctDetail.CreditLimit = 0
        Else
            objAcctDetail.CreditLimit = Double.Parse(Replace(txtCreditLimit.Value, "$", ""), System.Globalization.NumberStyles.Currency)
        End If
        objAcctDetail.Discount = CInt(selDiscount.Items(selDiscount.SelectedIndex).Value)

        objAcctDetail.TaxCodeID = CInt(selTaxCode.Items(selTaxCode.SelectedIndex).Value)
        If hdnOrganizationID.Value <> "" Then
            objAcctDetail.OrganizationID = New System.Guid(hdnOrganizationID.Value)
            objAcctDetail.Set_AccountInfo()
        End If
        objAcctDetail = Nothing
    End Sub


    ''' <summary>
    ''' Removes every classification row for this organization; Save_CategoryClassifications calls
    ''' it before re-inserting the posted set.
    ''' </summary>
    Sub Delete_CategoryClassifications()
        'Deletes all classification records for this Organization
        strSQL = "Delete From tbl_VCRMOrganizationCategory  Where OrganizationID = @OrganizationID"
        Dim objSqlCommand As New SqlDatabase(strConnect)
        Dim dbCommandWrapper As DbCommand = objSqlCommand.GetSqlStringCommand(strSQL)
        objSqlCommand.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        objSqlCommand.ExecuteNonQuery(dbCommandWrapper)

    End Sub

    ''' <summary>
    ''' hdnCategoryList holds primary,secondary pairs separated by semicolons, and each pair's
    ''' position sets its LevelID. Worked example: "3,7;5" deletes the old rows and inserts level 1
    ''' as (3,7) and level 2 as (5,0). An empty list leaves the stored rows untouched, and an empty
    ''' segment such as a trailing ";" makes CInt throw.
    ''' </summary>
    Sub Save_CategoryClassifications()
        'Replace all existing records with the new list of selected classifications

        ' Get the list of selected classifications selected
        If hdnCategoryList.Value <> "" Then
            Delete_CategoryClassifications()

            Dim aryList() As String = Split(hdnCategoryList.Value, ";")
            Dim intPrimaryCategoryID, intSecondaryCategoryID, intCounter As Integer
            Dim strSQLFields, strSQLValues As String

            Dim objSQLDatabase As New SqlDatabase(strConnect)

            strSQLFields = "(LevelID, OrganizationID, PrimaryCategoryID, SecondaryCategoryID)"
            strSQLValues = "(@LevelID, @OrganizationID, @PrimaryCategoryID, @SecondaryCategoryID)"
            strSQL = "Insert Into tbl_VCRMOrganizationCategory " & strSQLFields & " Values " & strSQLValues
            Dim objDBCommand As DbCommand
            Dim aryCategories() As String
            For intCounter = 0 To UBound(aryList)
                aryCategories = Split(aryList(intCounter), ",")
                intPrimaryCategoryID = CInt(aryCategories(0))
                If UBound(aryCategories) > 0 Then
                    intSecondaryCategoryID = CInt(aryCategories(1))
                Else
                    intSecondaryCategoryID = 0
                End If

                objDBCommand = objSQLDatabase.GetSqlStringCommand(strSQL)
                objSQLDatabase.AddInParameter(objDBCommand, "LevelID", SqlDbType.Int, intCounter + 1)
                ' Uses guidOrganizationID, not hdnOrganizationID, so SaveOrganization must have
                ' set it for a new record.
                objSQLDatabase.AddInParameter(objDBCommand, "OrganizationID", SqlDbType.UniqueIdentifier, guidOrganizationID)
                objSQLDatabase.AddInParameter(objDBCommand, "PrimaryCategoryID", SqlDbType.Int, intPrimaryCategoryID)
                objSQLDatabase.AddInParameter(objDBCommand, "SecondaryCategoryID", SqlDbType.Int, intSecondaryCategoryID)
                objSQLDatabase.ExecuteNonQuery(objDBCommand)
                objDBCommand.Dispose()
                objDBCommand = Nothing
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes a script fragment into ltrLevelArray. It declares aryClassificationLevels and fills
    ''' one 'primary,secondary' string per stored row, indexed from 0 in the order the reader
    ''' returns them; NULL IDs become 0.
    ''' </summary>
    Sub Get_CategoryClassifications()
        'Populates the array of category classifications

        Dim intCounter As Integer = 0
        Dim intPrimaryCategoryID, intSecondaryCategoryID As Integer

        If hdnOrganizationID.Value <> "" Then

            strSQL = "Select * From tbl_VCRMOrganizationCategory  Where OrganizationID = @OrganizationID"
            Dim objSqlConnection As New SqlDatabase(strConnect)
            Dim objDataReader As SqlDataReader
            Dim dbCommandWrapper As DbCommand = objSqlConnection.GetSqlStringCommand(strSQL)
            objSqlConnection.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
            objDataReader = objSqlConnection.ExecuteReader(dbCommandWrapper)
            ' The first row is read separately so the declaration is written once, before any
            ' entries. Worked example: with intMaxClassificationLevel 3 and rows (3,7) and
            ' (5,NULL), the output is new Array(2), then [0] = '3,7' and [1] = '5,0'.
            If objDataReader.Read Then
                ltrLevelArray.Text = "var aryClassificationLevels = new Array(" & intMaxClassificationLevel - 1 & ");" & vbCrLf
                If IsDBNull(objDataReader("PrimaryCategoryID")) = False Then
                    intPrimaryCategoryID = CInt(objDataReader("PrimaryCategoryID"))
                Else
                    intPrimaryCategoryID = 0
                End If

                If IsDBNull(objDataReader("SecondaryCategoryID")) = False Then
                    intSecondaryCategoryID = CInt(objDataReader("SecondaryCategoryID"))
                Else
                    intSecondaryCategoryID = 0
                End If
                ltrLevelArray.Text = ltrLevelArray.Text & "aryClassificationLevels[" & intCounter & "] = '" & intPrimaryCategoryID & "," & intSecondaryCategoryID & "';" & vbCrLf

                Do While objDataReader.Read
                    intCounter = intCounter + 1
                    If IsDBNull(objDataReader("PrimaryCategoryID")) = False Then
                        intPrimaryCategoryID = CInt(objDataReader("PrimaryCategoryID"))
                    Else
                        intPrimaryCategoryID = 0
                    End If

                    If IsDBNull(objDataReader("SecondaryCategoryID")) = False Then
                        intSecondaryCategoryID = CInt(objDataReader("SecondaryCategoryID"))
                    Else
                        intSecondaryCategoryID = 0
                    End If
                    ltrLevelArray.Text = ltrLevelArray.Text & "aryClassificationLevels[" & intCounter & "] = '" & intPrimaryCategoryID & "," & intSecondaryCategoryID & "';" & vbCrLf
                Loop
            Else
                ' No stored rows: only the declaration is written.
                ltrLevelArray.Text = "var aryClassificationLevels = new Array(" & intMaxClassificationLevel - 1 & ");"
            End If
            objDataReader.Close()
            objDataReader = Nothing
        Else
            ltrLevelArray.Text = "var aryClassificationLevels = new Array(" & intMaxClassificationLevel - 1 & ");"
        End If
    End Sub

    ''' <summary>
    ''' Returns True when at least one stored row for this organization has exactly this primary and
    ''' secondary pair.
    ''' </summary>
    Function CategorySetExists(ByVal PrimaryID As Integer, ByVal SecondaryID As Integer) As Boolean
        'Return true if the classification set already exists, false if it does not
        Dim blnReturnVal As Boolean = False
        strSQL = "Select LevelID From tbl_VCRMOrganizationCategory  Where OrganizationID = @OrganizationID And PrimaryCategoryID = @PrimaryCategoryID And SecondaryCategoryID = @SecondaryCategoryID"
        Dim objSqlConnection As New SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        Dim dbCommandWrapper As DbCommand = objSqlConnection.GetSqlStringCommand(strSQL)
        objSqlConnection.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        objSqlConnection.AddInParameter(dbCommandWrapper, "PrimaryCategoryID", SqlDbType.Int, PrimaryID)
        objSqlConnection.AddInParameter(dbCommandWrapper, "SecondaryCategoryID", SqlDbType.Int, SecondaryID)
        objDataReader = objSqlConnection.ExecuteReader(dbCommandWrapper)
        If objDataReader.Read = True Then
            blnReturnVal = True
        End If
        objDataReader.Close()

        Return blnReturnVal
    End Function


    Sub Setup_ClassificationLevels()
        'Populates the classifications
        selClassification.Items.Clear()
        Dim intLevel As Integer
        ' Items run from Level 1 to Level N with values 1 to N; an N of 0 or less leaves the list
        ' empty.
        For intLevel = 1 To intMaxClassificationLevel
            selClassification.Items.Add(New ListItem("Level " & intLevel, intLevel))
        Next
    End Sub


    Sub Setup_States()
        'Populates the state
        Dim intCounter As Integer = 0
        selStates.Items.Clear()
        Dim objSqlConnection As New SqlDatabase(strConnect)
        Dim dbCommandWrapper As DbCommand
        ' A numeric country is converted with CInt and concatenated as a number. A name goes in as
        ' a parameter, where & "" turns Nothing into an empty string.
        If IsNumeric(strSelectedCountry) Then
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
            " Where tbl_VCRMCountries.CountryID = " & CInt(strSelectedCountry) & " Order By StateName"
            dbCommandWrapper = objSqlConnection.GetSqlStringCommand(strSQL)
        Else
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
            " Where tbl_VCRMCountries.CountryName = @CountryName Order By StateName"
            dbCommandWrapper = objSqlConnection.GetSqlStringCommand(strSQL)
            objSqlConnection.AddInParameter(dbCommandWrapper, "CountryName", SqlDbType.NVarChar, strSelectedCountry & "")
        End If
        Dim objDataReader As SqlDataReader
        objDataReader = objSqlConnection.ExecuteReader(dbCommandWrapper)
        Do While objDataReader.Read
            selStates.Items.Add(New ListItem(CType(objDataReader("StateName"), String), CType(objDataReader("StateID"), String)))
            ' Selection follows the same ID-or-name rule as the country: the default settings give
            ' names, while loaded or saved addresses give IDs.
            If IsNumeric(strSelectedState) Then
                If CInt(objDataReader("StateID")) = CInt(strSelectedState) Then
                    selStates.Items(intCounter).Selected = True
                End If
            Else
                If CStr(objDataReader("StateName")) = strSelectedState Then
                    selStates.Items(intCounter).Selected = True
                End If
            End If
            intCounter = intCounter + 1
        Loop
        objDataReader.Close()
        objDataReader = Nothing
        ' Placeholder value 0 is what Request.Form("selStates") posts when no state is chosen.
        selStates.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    Sub Setup_Countries()
        'Populates the country
        selCountries.Items.Clear()
        strSQL = "Select * From tbl_VCRMCountries Order By CountryName"
        Dim objSqlConnection As New SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        objDataReader = objSqlConnection.ExecuteReader(CommandType.Text, strSQL)
        Dim intCounter As Integer = 0
        Do While objDataReader.Read
            selCountries.Items.Add(New ListItem(CStr(objDataReader("CountryName")), CStr(objDataReader("CountryID"))))
            If IsNumeric(strSelectedCountry) Then
                If CInt(strSelectedCountry) = CInt(objDataReader("CountryID")) Then
                    selCountries.Items(intCounter).Selected = True
                End If
            Else
                ' Only the database name is trimmed before the comparison; strSelectedCountry is
                ' compared as it stands.
                If strSelectedCountry = Trim(CStr(objDataReader("CountryName"))) Then
                    selCountries.Items(intCounter).Selected = True
                End If
            End If
            intCounter = intCounter + 1
        Loop
        objDataReader.Close()
        objDataReader = Nothing
        selCountries.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    Sub Setup_LeadSource()
        'Populates the Lead Source
        selLeadSource.Items.Clear()
        strSQL = "Select * From tbl_VCRMLeadSource Order By LeadSource"
        Dim objSqlConnection As New SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        objDataReader = objSqlConnection.ExecuteReader(CommandType.Text, strSQL)

        Dim intCounter As Integer = 0
        Do While objDataReader.Read
            selLeadSource.Items.Add(New ListItem(CStr(objDataReader("LeadSource")), CStr(objDataReader("LeadSourceID"))))
            If intLeadSourceID = CInt(objDataReader("LeadSourceID")) Then
                selLeadSource.Items(intCounter).Selected = True
            End If

            intCounter = intCounter + 1
        Loop
        objDataReader.Close()
        objDataReader = Nothing
        selLeadSource.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    Sub Setup_Industry()
        'Populates the Industry
        selIndustry.Items.Clear()
        strSQL = "Select * From tbl_VCRMIndustry Order By Industry"
        Dim objSqlConnection As New SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        objDataReader = objSqlConnection.ExecuteReader(CommandType.Text, strSQL)

        Dim intCounter As Integer = 0
        Do While objDataReader.Read
            selIndustry.Items.Add(New ListItem(CStr(objDataReader("Industry")), CStr(objDataReader("IndustryID"))))
            If intIndustryID = CInt(objDataReader("IndustryID")) Then
                selIndustry.Items(intCounter).Selected = True
            End If
            intCounter = intCounter + 1
        Loop
        objDataReader.Close()
        objDataReader = Nothing
        selIndustry.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    Sub Setup_OrganizationType()
        'Populates the Organization Type
        selOrganizationType.Items.Clear()
        strSQL = "Select * From tbl_VCRMOrganizationType ORDER BY OrganizationType"
        Dim objSqlConnection As New SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        objDataReader = objSqlConnection.ExecuteReader(CommandType.Text, strSQL)

        Dim intCounter As Integer = 0
        Do While objDataReader.Read
            selOrganizationType.Items.Add(New ListItem(CStr(objDataReader("OrganizationType")), CStr(objDataReader("OrganizationTypeID"))))
            If intOrganizationTypeID = CInt(objDataReader("OrganizationTypeID")) Then
                selOrganizationType.Items(intCounter).Selected = True
            End If
            intCounter = intCounter + 1
        Loop
        objDataReader.Close()
        objDataReader = Nothing
        selOrganizationType.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    Sub Setup_TaxCodes()
        'Populates the tax codes
        selTaxCode.Items.Clear()
        strSQL = "Select * From tbl_VCRMTaxCodes  Order By TaxCode"
        Dim objSqlConnection As New SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        objDataReader = objSqlConnection.ExecuteReader(CommandType.Text, strSQL)

        Dim intCounter As Integer = 0
        Do While objDataReader.Read
            selTaxCode.Items.Add(New ListItem(CStr(objDataReader("TaxCode")), CStr(objDataReader("TaxCodeID"))))
            If intTaxCodeID = CInt(objDataReader("TaxCodeID")) Then
                selTaxCode.Items(intCounter).Selected = True
            End If
            intCounter = intCounter + 1
        Loop
        objDataReader.Close()
        objDataReader = Nothing
        selTaxCode.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    Sub Setup_CreditTerms()
        'Populates the credit terms
        selCreditTerms.Items.Clear()
        strSQL = "Select * From tbl_VCRMCreditTerms  Order By CreditTerms"
        Dim objSqlConnection As New SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        objDataReader = objSqlConnection.ExecuteReader(CommandType.Text, strSQL)

        Dim intCounter As Integer = 0
        Do While objDataReader.Read
            selCreditTerms.Items.Add(New ListItem(CStr(objDataReader("CreditTerms")), CStr(objDataReader("CreditTermID"))))
            If intCreditTermID = CInt(objDataReader("CreditTermID")) Then
                selCreditTerms.Items(intCounter).Selected = True
            End If
            intCounter = intCounter + 1
        Loop
        objDataReader.Close()
        objDataReader = Nothing
        selCreditTerms.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    ''' <summary>
    ''' Offers 21 entries, 0% to 100% in steps of 5, with no placeholder; an intDiscount of 0
    ''' selects 0%.
    ''' </summary>
    Sub Setup_Discount()
        'Sets up the discounts
        selDiscount.Items.Clear()
        Dim intPercent As Integer = 0
        Dim intCounter As Integer = 0
        Do While intPercent <= 100
            selDiscount.Items.Add(New ListItem(CStr(intPercent) & "%", CStr(intPercent)))
            If intDiscount = intPercent Then
                selDiscount.Items(intCounter).Selected = True
            End If
            intPercent = intPercent + 5
            intCounter = intCounter + 1
        Loop
    End Sub

    Sub Setup_AccountStatus()
        'Populates the account status
        selAccountStatus.Items.Clear()
        strSQL = "Select * From tbl_VCRMAccountStatus  Order By AccountStatus"
        Dim objSqlConnection As New SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        objDataReader = objSqlConnection.ExecuteReader(CommandType.Text, strSQL)

        Dim intCounter As Integer = 0
        Do While objDataReader.Read
            selAccountStatus.Items.Add(New ListItem(CStr(objDataReader("AccountStatus")), CStr(objDataReader("AccountStatusID"))))
            If intAccountStatusID = CInt(objDataReader("AccountStatusID")) Then
                selAccountStatus.Items(intCounter).Selected = True
            End If
            intCounter = intCounter + 1
        Loop
        objDataReader.Close()
        objDataReader = Nothing
        selAccountStatus.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    ''' <summary>
    ''' Looks up the display name of the first owner in the comma-separated list only, so "4,9"
    ''' shows profile 4's name. An empty list leaves strGroupOwner unchanged.
    ''' </summary>
    Sub GetGroupOwner()
        'Gets the group owner of the organization
        If hdnGroupOwnerIDList.Value <> "" Then
            Dim aryGroupOwnerList() As String = Split(hdnGroupOwnerIDList.Value, ",", -1, CompareMethod.Binary)
            Dim objCRMSecurityProfile As New CRMSecurityProfile
            objCRMSecurityProfile.ConnectionString = strConnect
            objCRMSecurityProfile.SecProfileID = aryGroupOwnerList(0)
            objCRMSecurityProfile.Get_Profile()
            strGroupOwner = objCRMSecurityProfile.ProfileName
            objCRMSecurityProfile = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Clears all five logo columns for the record in one update; the row itself stays.
    ''' </summary>
    Public Sub DeleteOrganizationLogo()
        'Delete the Organization Logo
        strSQL = "UPDATE tbl_VCRMOrganization SET LogoFilename = NULL, LogoSize = NULL, LogoWidth = NULL, LogoHeight = NULL, LogoImage = NULL WHERE OrganizationID = @OrganizationID"
        Dim objSqlCommand As New SqlDatabase(strConnect)
        Dim dbCommandWrapper As DbCommand = objSqlCommand.GetSqlStringCommand(strSQL)
        objSqlCommand.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        objSqlCommand.ExecuteNonQuery(dbCommandWrapper)
    End Sub

    ''' <summary>
    ''' Points imgLogo at the logo page, asking for width 170, when a filename is stored, or at the
    ''' default building image when the column is NULL. If no row matches, Src is left as it was.
    ''' </summary>
    Public Sub GetOrganizationLogo()
        'Retrieves the Organization logo

        strSQL = "Select LogoFilename From tbl_VCRMOrganization WHERE OrganizationID = @OrganizationID"
        Dim objSqlConnection As New SqlDatabase(strConnect)
        Dim objDataReader As SqlDataReader
        Dim dbCommandWrapper As DbCommand = objSqlConnection.GetSqlStringCommand(strSQL)
        objSqlConnection.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
        objDataReader = CType(objSqlConnection.ExecuteReader(dbCommandWrapper), SqlDataReader)
        If objDataReader.Read = True Then
            If IsDBNull(objDataReader("LogoFilename")) = False Then
                imgLogo.Src = "GetOrganizationLogo.aspx?OrganizationID=" & hdnOrganizationID.Value & "&iWidth=170"
            Else
                imgLogo.Src = "../../images/building.jpg"
            End If
        End If
        objDataReader.Close()
        objDataReader = Nothing


    End Sub

    ''' <summary>
    ''' Handles every uploaded file in the request, but considers only the listed image content
    ''' types as posted with the file. Each accepted file overwrites the same logo columns, so with
    ''' several uploads the last one processed wins.
    ''' </summary>
    Public Sub SaveOrganizationLogo()
        'Save the selected logo
        Dim objForm As HttpFileCollection
        objForm = Request.Files
        Dim UploadedFile As HttpPostedFile
        Dim length As Integer
        Dim intPos, intLen, intImageWidth, intImageHeight As Integer
        Dim fileName, contentType As String
        Dim fileStream As System.IO.Stream
        Dim byImageContent() As Byte
        Dim intCounter As Integer
        For intCounter = 0 To objForm.Count - 1
            UploadedFile = objForm(intCounter)
            contentType = UploadedFile.ContentType
            Select Case contentType
                Case "image/gif", "image/pjpeg", "image/jpeg", "image/png", "image/x-png"
                    length = UploadedFile.ContentLength
                    ' Sized to ContentLength. A zero-length upload gives an empty array; decoding
                    ' it then fails and the file is skipped.
                    ReDim byImageContent(length - 1)
                    fileName = UploadedFile.FileName
                    intLen = Len(fileName)
                    intPos = InStrRev(fileName, "\")
                    ' Keeps only the part after the last backslash, so a client path such as
                    ' dir\logo.png is stored as logo.png, and a bare name is kept whole.
                    fileName = Mid(fileName, intPos + 1, intLen - intPos)
                    fileStream = UploadedFile.InputStream
                    fileStream.Read(byImageContent, 0, length)

                    Try
                        ' Rewinds after the byte copy so the image decoder reads the file from the
                        ' start; the decode only supplies the width and height.
                        fileStream.Position = 0
                        Using objTexture As System.Drawing.Image = System.Drawing.Image.FromStream(fileStream)

                            intImageWidth = objTexture.Width
                            intImageHeight = objTexture.Height
                        End Using

                    Catch objException As Exception
                        ' A file that does not decode as an image writes the exception message
                        ' into the response and is skipped without touching the stored logo.
                        Response.Write(objException.Message)
                        Continue For
                    End Try

                    Dim dbCommandWrapper As DbCommand
                    strSQL = "UPDATE tbl_VCRMOrganization SET LogoFilename = " & _
                    "@LogoFilename, LogoSize = @LogoSize, LogoWidth = @LogoWidth, LogoHeight = @LogoHeight, LogoImage = @LogoImage " & _
                    "WHERE OrganizationID = @OrganizationID"
                    Dim objSqlCommand As New SqlDatabase(strConnect)
                    dbCommandWrapper = objSqlCommand.GetSqlStringCommand(strSQL)
                    objSqlCommand.AddInParameter(dbCommandWrapper, "LogoFilename", SqlDbType.NVarChar, fileName)
                    objSqlCommand.AddInParameter(dbCommandWrapper, "LogoWidth", SqlDbType.Int, intImageWidth)
                    objSqlCommand.AddInParameter(dbCommandWrapper, "LogoHeight", SqlDbType.Int, intImageHeight)
                    objSqlCommand.AddInParameter(dbCommandWrapper, "LogoSize", SqlDbType.Int, length)
                    objSqlCommand.AddInParameter(dbCommandWrapper, "LogoImage", SqlDbType.VarBinary, byImageContent)
                    ' The bytes, name, size and decoded dimensions are saved together for this
                    ' organization.
                    objSqlCommand.AddInParameter(dbCommandWrapper, "OrganizationID", SqlDbType.VarChar, hdnOrganizationID.Value)
                    objSqlCommand.ExecuteNonQuery(dbCommandWrapper)
            End Select
        Next
    End Sub
End Class
