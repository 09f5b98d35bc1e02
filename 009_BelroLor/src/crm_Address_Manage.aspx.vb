' The page adds or edits one address belonging to an organization (parent type 1) or a contact
' (parent type 2). On first load it copies ParentID, ParentTypeID, AddressNum and AddressType from
' the query string into hidden fields, confirms the parent row exists, and loads the stored
' address when both numbers are present. On postback it rebuilds the parent GUID from the hidden
' field and saves only when hdnSave holds a number. SecurityChecking and CheckRecordLocked can
' each set hdnReadonly to "1", which blocks the save and marks the title. The dropdowns are filled
' last from the selected type, state and country fields, so loading or saving must set those
' first.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports AlreRen.belroLor.Library


Partial Public Class ManageAddress
    Inherits System.Web.UI.Page

    Dim oGlobalSettings As New GlobalSettings
    Public hshSystemLabels As New Hashtable
    Dim guidAddressID As Guid
    Dim guidParentID As Guid
    ''' <summary>
    ''' Starts as the default state name, not an ID; Setup_States matches by ID when the value is
    ''' numeric and by name otherwise, so this text only selects a state for a new address.
    ''' </summary>
    Dim strSelectedState As String = oGlobalSettings.DefaultStateName
    Dim strSelectedCountry As String = oGlobalSettings.DefaultCountryName
    Dim intSelectedAddressType As Integer

    Dim strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Shared query text that each method overwrites before use; CheckRecordLocked declares its own
    ''' local copy instead.
    ''' </summary>
    Dim strSQL As String

    Dim objSecurityCheck As New SecurityCheck
    Dim objSecurityProfile As New CRMSecurityProfile
    ''' <summary>
    ''' Shared by Get_AddressDetails and Save_AddressDetails, each of which sets the parent, type
    ''' and number keys before calling the object.
    ''' </summary>
    Dim objAddressDetails As New AddressDetails

    Dim objDateFormatTools As DateFormatTools

    ''' <summary>
    ''' Rendered through Page.DataBind at the end of Page_Load; it switches to edit mode after a
    ''' load or save, and gets " - READONLY" appended when hdnReadonly is 1.
    ''' </summary>
    Public strPageTitle As String = "Add New Address"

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim blnFound As Boolean = False
        ' Built per request from the connection string for date parsing and display, and released
        ' before data binding.
        objDateFormatTools = New DateFormatTools(strConnect)

        '//========== Get the System labels
        hshSystemLabels = oGlobalSettings.SysLabels

        objSecurityCheck.ConnectionString = strConnect
        ' Response.Redirect with a URL alone ends the response, so nothing after a failed check
        ' runs; the same holds for every redirect below.
        If Not (objSecurityCheck.RunCheck) Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            objSecurityProfile.ConnectionString = strConnect

            ' Session("HD_USER") must hold a UserDetails; its UserID drives the group and
            ' permission checks in SecurityChecking.
            objSecurityProfile.UserID = CType(Session("HD_USER"), UserDetails).UserID
        End If

        If Me.Page.IsPostBack = False Then
            ' The parent ID must be valid GUID text, because New Guid throws on anything else.
            If Request.QueryString("ParentID") <> "" Then
                hdnParentID.Value = Request.QueryString("ParentID")
                guidParentID = New Guid(hdnParentID.Value)

                If IsNumeric(Request.QueryString("ParentTypeID")) = True Then
                    hdnParentTypeID.Value = Request.QueryString("ParentTypeID")

                    '//==============================================
                    '//========== Check if the Organization/Contact is valid

                    If CheckValidContactOrg() = True Then
                        ' blnFound is set only when the parent type is numeric and the parent row
                        ' exists; otherwise the request ends at crm_denied.aspx further down.
                        blnFound = True

                        ' A number above zero later makes SecurityChecking treat this as an
                        ' existing address.
                        If IsNumeric(Request.QueryString("AddressNum")) Then
                            hdnAddressNumber.Value = Request.QueryString("AddressNum")


                            ' Only when AddressType is numeric as well is the stored address
                            ' loaded; AddressNum alone keeps the number but fills no fields.
                            If IsNumeric(Request.QueryString("AddressType")) Then
                                Dim intAddressType As Integer = Request.QueryString("AddressType")
                                Get_AddressDetails(intAddressType)
                                strPageTitle = "Edit Existing Address"
                            End If
                        End If
                    End If
                End If
            End If

            ' On first load these run after Get_AddressDetails, so chkPrivate already reflects the
            ' stored record; neither check ever resets hdnReadonly to anything but "1".
            SecurityChecking()
            CheckRecordLocked()
        Else

            ' guidParentID is a page field that is lost between requests, so it is rebuilt from
            ' the hidden field that carried it across the postback.
            If hdnParentID.Value <> "" Then
                guidParentID = New Guid(hdnParentID.Value)
            End If

            ' A numeric hdnSave marks a save postback; any other postback leaves blnFound False
            ' and is redirected to crm_denied.aspx.
            If IsNumeric(hdnSave.Value) Then
                ' The checks rerun against the posted chkPrivate value, so marking an address
                ' private can make it read-only before the save is attempted.
                SecurityChecking()
                CheckRecordLocked()
                If CInt(hdnReadonly.Value) <> 1 Then
                    Save_AddressDetails()
                End If

                ' After a save the record exists, so the title shows edit mode even when the save
                ' was skipped for read-only.
                strPageTitle = "Edit Existing Address"
                blnFound = True
            End If
        End If


        If blnFound = True Then
            ' Rebuilt on every allowed request from intSelectedAddressType, strSelectedState and
            ' strSelectedCountry, which now hold IDs after a load or save, or the defaults for a
            ' new address.
            Setup_AddressTypes()
            Setup_Countries()
            Setup_States()

            If CInt(hdnReadonly.Value) = 1 Then
                strPageTitle = strPageTitle & " - READONLY"
            End If
        Else
            Response.Redirect("crm_denied.aspx")
        End If


        ' Labels depend on hdnParentTypeID, which is set on first load and posted back afterwards.
        DefineSystemLabel()
        BuildMenu()

        objSecurityProfile = Nothing
        objSecurityCheck = Nothing
        objDateFormatTools = Nothing

        ' Evaluates the page's binding expressions, including strPageTitle, after all changes to
        ' it.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Loads the menu user control and hands it the XML from menus\general_Menu.xml beside the
    ''' page; for a page at C:\site\crm_Address_Manage.aspx, cutting at the last backslash gives
    ''' C:\site\, so the file read is C:\site\menus\general_Menu.xml.
    ''' </summary>
    Sub BuildMenu()

        Dim vCtrl As UserControl
        vCtrl = Me.LoadControl("~/Controls/ixvadorMenu/IxvadorMenuControl.ascx")
        vCtrl.ID = "VCRMM1"

        Dim strPhysicalPath As String
        Dim xmlDoc As System.Xml.XmlDocument

        strPhysicalPath = Request.PhysicalPath
        xmlDoc = New System.Xml.XmlDocument
        xmlDoc.Load(Left(strPhysicalPath, InStrRev(strPhysicalPath, "\")) & "menus\general_Menu.xml")

        Dim itemNodes As System.Xml.XmlNodeList
        itemNodes = xmlDoc.GetElementsByTagName("MenuItem")

        Dim objMenuControl As AlreRen.versaMenuDN2.versaMenuControl
        objMenuControl = CType(vCtrl, AlreRen.versaMenuDN2.versaMenuControl)
        ' The control receives the XML as text, not as the loaded document.
        objMenuControl.xmlDoc = xmlDoc.OuterXml

        vCtrl.Visible = True
        Me.plc1.Controls.Add(vCtrl)

    End Sub

    ''' <summary>
    ''' Returns True only when the parent organization (type 1) or contact (type 2) row has
    ''' CreatedBy equal to the session user; an empty parent ID or any other type returns False
    ''' without a query.
    ''' </summary>
    Function UserCreated() As Boolean
        Dim blnUserCreated As Boolean = False

        strSQL = ""
        If hdnParentID.Value <> "" Then
            If CInt(hdnParentTypeID.Value) = 1 Then
                strSQL = "Select CreatedBy From tbl_VCRMOrganization Where OrganizationID = @ParentID And CreatedBy = " & CType(Session("HD_USER"), UserDetails).UserID
            Else
                If CInt(hdnParentTypeID.Value) = 2 Then
                    strSQL = "Select CreatedBy From tbl_VCRMContact Where ContactID = @ParentID And CreatedBy = " & CType(Session("HD_USER"), UserDetails).UserID
                End If
            End If
            If strSQL <> "" Then
                Dim dbSQL As Database = New SqlDatabase(strConnect)
                Dim drTempReader As SqlDataReader
                Dim cmdSQL As DbCommand = dbSQL.GetSqlStringCommand(strSQL)
                dbSQL.AddInParameter(cmdSQL, "@ParentID", DbType.String, hdnParentID.Value)

                drTempReader = dbSQL.ExecuteReader(cmdSQL)
                If drTempReader.Read() Then
                    blnUserCreated = True
                End If

                drTempReader.Close()
            End If
        End If
        Return blnUserCreated
    End Function

    ''' <summary>
    ''' For an existing address (number above zero) the user must belong to one of the parent's
    ''' security groups and be able to view records, and view private ones if the address is
    ''' private; missing edit rights only make the page read-only. For a new address the user must
    ''' have a security group, be in it and be able to edit, or is redirected with error 1002.
    ''' </summary>
    Sub SecurityChecking()
        Dim strSecurityCheck As String 'Used for the Security Group(UserHasSecurityGroup())

        '//========== Get Group id(s) of an existing Contact/Organization
        hdnGroupOwnerIDList.Value = objSecurityProfile.GetCRMRecordSecurityProfiles(hdnParentTypeID.Value, guidParentID)

        If CInt(hdnAddressNumber.Value) > 0 Then
            If Not (objSecurityProfile.UserInSecurityGroup(hdnGroupOwnerIDList.Value)) Then
                Response.Redirect("crm_denied.aspx")
            Else
                If Not objSecurityProfile.CanViewRecords Then
                    Response.Redirect("crm_denied.aspx")
                Else
                    If Not objSecurityProfile.CanViewPrivate And chkPrivate.Checked = True Then
                        Response.Redirect("crm_denied.aspx")
                    Else
                        ' Read-only when the user lacks general edit rights, or when the address
                        ' is private and the user lacks private edit rights.
                        If Not objSecurityProfile.CanEditRecords Or (chkPrivate.Checked = True And Not objSecurityProfile.CanEditPrivate) Then
                            '//========== If the user cannot edit this record then get the record as ReadOnly
                            hdnReadonly.Value = "1"
                        End If
                    End If
                End If
            End If
        Else
            strSecurityCheck = ""
            strSecurityCheck = objSecurityProfile.UserHasSecurityGroup()
            If strSecurityCheck = "" Then
                Response.Redirect("crm_denied.aspx?errorid=1002")
            Else
                If Not objSecurityProfile.UserInSecurityGroup(strSecurityCheck) Then
                    Response.Redirect("crm_denied.aspx?errorid=1002")
                Else
                    If Not objSecurityProfile.CanEditRecords Then
                        Response.Redirect("crm_denied.aspx?errorid=1002")
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when one row exists for the parent ID in the organization table (type 1) or the
    ''' contact table (type 2); the ID is passed as a string parameter.
    ''' </summary>
    Function CheckValidContactOrg() As Boolean
        Dim blnFound As Boolean = False

        Select Case CInt(hdnParentTypeID.Value)
            Case 1
                strSQL = "Select Top 1 * From tbl_VCRMOrganization Where OrganizationID = @ParentID"
            Case 2
                strSQL = "Select Top 1 * From tbl_VCRMContact Where ContactID = @ParentID"
        End Select

        Dim dbSQL As Database = New SqlDatabase(strConnect)
        Dim drTempReader As SqlDataReader
        Dim cmdSQL As DbCommand = dbSQL.GetSqlStringCommand(strSQL)
        dbSQL.AddInParameter(cmdSQL, "@ParentID", DbType.String, hdnParentID.Value)

        drTempReader = dbSQL.ExecuteReader(cmdSQL)
        If drTempReader.Read() Then
            blnFound = True
        End If
        drTempReader.Close()

        '------- Return value
        Return blnFound
    End Function

    ''' <summary>
    ''' Phone, fax, email and URL captions use separate label sets for organizations (type 1) and
    ''' for every other type. Each key must exist in hshSystemLabels, since a missing key returns
    ''' Nothing and ToString then throws.
    ''' </summary>
    Sub DefineSystemLabel()
        '//==============================================
        '//========== Get System Labels
        '//========== If ParentTypeID = 1 then it's organization

        If CInt(hdnParentTypeID.Value) = 1 Then
            lblPhone1.Text = hshSystemLabels.Item("SysLabel121").ToString
            lblPhone2.Text = hshSystemLabels.Item("SysLabel122").ToString
            lblPhone3.Text = hshSystemLabels.Item("SysLabel123").ToString
            lblFax1.Text = hshSystemLabels.Item("SysLabel124").ToString
            lblFax2.Text = hshSystemLabels.Item("SysLabel125").ToString
            lblEmail1.Text = hshSystemLabels.Item("SysLabel126").ToString
            lblEmail2.Text = hshSystemLabels.Item("SysLabel127").ToString
            lblEmail3.Text = hshSystemLabels.Item("SysLabel148").ToString
            lblWebSiteURL.Text = hshSystemLabels.Item("SysLabel128").ToString
            lblFTPSiteURL.Text = hshSystemLabels.Item("SysLabel129").ToString
        Else
            lblPhone1.Text = hshSystemLabels.Item("SysLabel130").ToString
            lblPhone2.Text = hshSystemLabels.Item("SysLabel131").ToString
            lblPhone3.Text = hshSystemLabels.Item("SysLabel132").ToString
            lblFax1.Text = hshSystemLabels.Item("SysLabel133").ToString
            lblFax2.Text = hshSystemLabels.Item("SysLabel134").ToString
            lblEmail1.Text = hshSystemLabels.Item("SysLabel135").ToString
            lblEmail2.Text = hshSystemLabels.Item("SysLabel136").ToString
            lblEmail3.Text = hshSystemLabels.Item("SysLabel149").ToString
            lblWebSiteURL.Text = hshSystemLabels.Item("SysLabel137").ToString
            lblFTPSiteURL.Text = hshSystemLabels.Item("SysLabel138").ToString
        End If
    End Sub

    ''' <summary>
    ''' Copies every form field into objAddressDetails, stores it through Set_AddressDetails, then
    ''' reads the keys back so the dropdowns reselect the saved values and later postbacks target
    ''' the same record.
    ''' </summary>
    Sub Save_AddressDetails()

        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidParentID
        objAddressDetails.ParentTypeID = CInt(hdnParentTypeID.Value)
        objAddressDetails.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
        objAddressDetails.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID
        objAddressDetails.AddressName = txtAddressName.Value
        objAddressDetails.AddressNumber = CInt(hdnAddressNumber.Value)
        ' Index 0 is the "{Select Below}" item with value 0, so an unchosen dropdown stores 0.
        objAddressDetails.AddressTypeID = CInt(selAddressType.Items(selAddressType.SelectedIndex).Value)
        objAddressDetails.IsMailingAddress = chkMailingAddress.Checked
        objAddressDetails.IsPrivate = chkPrivate.Checked
        objAddressDetails.Address1 = txtStreet1.Value
        objAddressDetails.Address2 = txtStreet2.Value
        objAddressDetails.Address3 = txtStreet3.Value
        objAddressDetails.City = txtCity.Value
        objAddressDetails.StateID = CInt(selStates.Items(selStates.SelectedIndex).Value)
        objAddressDetails.Zip = txtPCode.Value
        objAddressDetails.CountryID = CInt(selCountries.Items(selCountries.SelectedIndex).Value)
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

        ' An empty date field stores Nothing, which for a Date is its default value, 0001-01-01.
        If txtDate.Value <> "" Then
            objAddressDetails.ScheduledMaintenance = CType(objDateFormatTools.CorrectFormat(txtDate.Value, True), Date)
        Else
            objAddressDetails.ScheduledMaintenance = Nothing
        End If

        objAddressDetails.MaintenanceNotes = txtInstructions.Text

        objAddressDetails.Set_AddressDetails()

        guidAddressID = objAddressDetails.AddressID
        intSelectedAddressType = objAddressDetails.AddressTypeID
        ' State and country now hold numeric IDs as text, so Setup_States and Setup_Countries
        ' match by ID rather than by name.
        strSelectedState = objAddressDetails.StateID
        strSelectedCountry = objAddressDetails.CountryID
        ' The hidden number takes whatever number Set_AddressDetails leaves on the object, and
        ' that number is what the next save posts back.
        hdnAddressNumber.Value = objAddressDetails.AddressNumber
    End Sub

    ''' <summary>
    ''' Looks the address up by parent, parent type, address number and the given address type, then
    ''' copies the result into the form and into the selected-value fields that the dropdown setup
    ''' uses.
    ''' </summary>
    Sub Get_AddressDetails(ByVal AddressType As Integer)
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidParentID
        objAddressDetails.ParentTypeID = CInt(hdnParentTypeID.Value)
        objAddressDetails.AddressNumber = CInt(hdnAddressNumber.Value)
        objAddressDetails.AddressTypeID = AddressType

        objAddressDetails.Get_AddressDetails()

        txtAddressName.Value = objAddressDetails.AddressName
        intSelectedAddressType = objAddressDetails.AddressTypeID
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

        ' 0001-01-01 is the Date default and means no maintenance date, so the date field stays
        ' empty.
        If Format(objAddressDetails.ScheduledMaintenance, "yyyy-MM-dd") <> "0001-01-01" Then
            txtDate.Value = objDateFormatTools.DisplayFormat(objAddressDetails.ScheduledMaintenance, True)
        End If

        txtInstructions.Text = objAddressDetails.MaintenanceNotes
        chkMailingAddress.Checked = objAddressDetails.IsMailingAddress
        chkPrivate.Checked = objAddressDetails.IsPrivate
    End Sub

    ''' <summary>
    ''' Pos counts rows as they are added, before the placeholder exists, so Items(Pos) is the row
    ''' just added; if the third row matches, Items(2) is selected and ends at index 3 once the
    ''' placeholder is inserted.
    ''' </summary>
    Sub Setup_AddressTypes()
        Dim Pos As Integer = 0
        selAddressType.Items.Clear()

        '//========== Fill Address Types dropdown
        strSQL = "Select * From tbl_VCRMAddressTypes "

        Dim dbSQL As Database = New SqlDatabase(strConnect)
        Dim drTempReader As SqlDataReader

        drTempReader = dbSQL.ExecuteReader(CommandType.Text, strSQL)
        While drTempReader.Read
            selAddressType.Items.Add(New WebControls.ListItem(drTempReader("AddressType"), drTempReader("AddressTypeID")))

            If CInt(drTempReader("AddressTypeID")) = intSelectedAddressType Then
                selAddressType.Items(Pos).Selected = True
            End If

            Pos = Pos + 1
        End While
        drTempReader.Close()
        drTempReader = Nothing

        ' Inserted after the loop so it never shifts the indexes used for selection.
        selAddressType.Items.Insert(0, New WebControls.ListItem("{Select Below}", "0"))
    End Sub

    Sub Setup_States()
        Dim iCounter As Integer = 0

        selStates.Items.Clear()

        If IsNumeric(strSelectedCountry) Then
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                     " Where tbl_VCRMCountries.CountryID = " & CInt(strSelectedCountry) & " Order By StateName"
        Else
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                     " Where tbl_VCRMCountries.CountryName = @CountryName Order By StateName"
        End If

        Dim dbSQL As Database = New SqlDatabase(strConnect)
        Dim drTempReader As SqlDataReader
        Dim cmdSQL As DbCommand = dbSQL.GetSqlStringCommand(strSQL)
        ' The parameter is added in both cases; with the ID filter the query text simply does not
        ' use it.
        dbSQL.AddInParameter(cmdSQL, "@CountryName", DbType.String, strSelectedCountry)

        drTempReader = dbSQL.ExecuteReader(cmdSQL)
        While drTempReader.Read
            selStates.Items.Add(New WebControls.ListItem(drTempReader("StateName"), drTempReader("StateID")))

            ' Matches by state ID when the selection is numeric, for example "5" after a load, and
            ' by exact state name otherwise, for example the default state name for a new address.
            If IsNumeric(strSelectedState) Then
                If CInt(drTempReader("StateID")) = CInt(strSelectedState) Then
                    selStates.Items(iCounter).Selected = True
                End If
            Else
                If CStr(drTempReader("StateName")) = strSelectedState Then
                    selStates.Items(iCounter).Selected = True
                End If
            End If
            iCounter += 1
        End While
        drTempReader.Close()
        drTempReader = Nothing

        selStates.Items.Insert(0, New WebControls.ListItem("{Select Below}", "0"))
    End Sub

    ''' <summary>
    ''' Lists countries by name and selects the one matching strSelectedCountry, by ID when it is
    ''' numeric or by trimmed country name otherwise, then puts the placeholder first.
    ''' </summary>
    Sub Setup_Countries()
        selCountries.Items.Clear()

        strSQL = "Select * From tbl_VCRMCountries Order By CountryName"

        Dim dbSQL As Database = New SqlDatabase(strConnect)
        Dim drTempReader As SqlDataReader

        drTempReader = dbSQL.ExecuteReader(CommandType.Text, strSQL)
        Dim iCounter As Integer = 0
        While drTempReader.Read
            selCountries.Items.Add(New WebControls.ListItem(drTempReader("CountryName"), drTempReader("CountryID")))
            If IsNumeric(strSelectedCountry) Then
                If CInt(strSelectedCountry) = CInt(drTempReader("CountryID")) Then
                    selCountries.Items(iCounter).Selected = True
                End If
            Else
                If strSelectedCountry = Trim(drTempReader("CountryName")) Then
                    selCountries.Items(iCounter).Selected = True
                End If
            End If
            iCounter = iCounter + 1
        End While
        drTempReader.Close()
        drTempReader = Nothing

        selCountries.Items.Insert(0, New WebControls.ListItem("{Select Below}", "0"))
    End Sub

    ''' <summary>
    ''' Makes the page read-only when the parent row is locked by a different user; an unlocked row,
    ''' a row locked by the current user or a parent type other than "1" or "2" leaves hdnReadonly
    ''' unchanged.
    ''' </summary>
    Sub CheckRecordLocked()
        Dim strSQL As String = String.Empty

        If hdnParentTypeID.Value = "1" Then
            ' The query returns a row only when RecordLockedBy is set and nonzero, so an empty
            ' result means unlocked.
            strSQL = "Select RecordLockedBy From tbl_VCRMOrganization " & _
                      " WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0) AND (OrganizationID = @ParentID)"
        End If

        If hdnParentTypeID.Value = "2" Then
            strSQL = "Select RecordLockedBy From tbl_VCRMContact " & _
                      " WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0) AND (ContactID = @ParentID)"
        End If

        If strSQL <> "" Then
            Dim dbSQL As SqlDatabase = New SqlDatabase(strConnect)
            Dim dsSQL As DataSet = New DataSet
            Dim cmdSQL As DbCommand = dbSQL.GetSqlStringCommand(strSQL)
            dbSQL.AddInParameter(cmdSQL, "@ParentID", DbType.String, hdnParentID.Value)

            dsSQL = dbSQL.ExecuteDataSet(cmdSQL)

            If dsSQL.Tables(0).Rows.Count > 0 Then
                If CInt(dsSQL.Tables(0).Rows(0).Item("RecordLockedBy")) <> CType(Session("HD_USER"), UserDetails).UserID Then
                    hdnReadonly.Value = "1"
                End If
            End If

            dsSQL.Dispose()
        End If
    End Sub

End Class
