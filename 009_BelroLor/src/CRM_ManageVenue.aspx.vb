' Page where a CRM administrator views, creates or edits one venue and its single address.
' Page_Load first shuts out callers who lack access. On the first request it fills the form from
' the stored venue, its owner group and its address. On a postback it checks record security again
' and, unless the user is read-only, saves the venue and then its address. Hidden fields carry the
' venue ID, owner group list, read-only flag and save mode between requests. Every request that is
' not redirected rebuilds the country and state lists from the chosen values, adds the menu and
' data-binds the page.
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor
Imports AlreRen.belroLor.DateFormatTools
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class ManageVenue
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnReadonly As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSave As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnVenueID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnAddressID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTabID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnGroupOwnerIDList As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents plc1 As Global.System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents ContentsLayer1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtVenueName1 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtVenueName2 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtLocation1 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtLocation2 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtLocation3 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtLocation4 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtStreet1 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPhone1 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtStreet2 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPhone2 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtStreet3 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPhone3 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCity As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFax1 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selCountries As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtFax2 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selStates As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtEmail1 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPCode As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtEmail2 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtWebURL As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFTP As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtInstructions As Global.System.Web.UI.WebControls.TextBox

    ''' <summary>
    ''' Instance field initializers run in textual order, so oGlobalSettings must stay declared
    ''' above the fields that read region, default profile, DSN and default state and country from
    ''' it.
    ''' </summary>
    Dim oGlobalSettings As GlobalSettings = New GlobalSettings
    Private intRegion As Integer = oGlobalSettings.Region
    Private intDefaultSecurityProfileID As Integer = oGlobalSettings.DefaultCRMSecurityProfileID
    Private strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String
    Dim objVenueDetails As New VenueDetails
    Dim objAddressDetails As New AddressDetails
    Dim objUserDetails As New UserDetails
    ''' <summary>
    ''' These start as the configured default names. Get_VenueAddress or the posted selections
    ''' overwrite them, and Setup_States and Setup_Countries then read them as either a numeric ID
    ''' or a name.
    ''' </summary>
    Private strSelectedState As String = oGlobalSettings.DefaultStateName
    Private strSelectedCountry As String = oGlobalSettings.DefaultCountryName

    ''' <summary>
    ''' Stays "New" unless GetVenueInformation finds the venue. It is set during Load, before
    ''' Me.Page.DataBind runs.
    ''' </summary>
    Public _strPageTitle As String = "Manage Venue - New"
    Public strGroupOwner As String
    ''' <summary>
    ''' Set to 1 by CheckSecurityProfile, which must run before the save test in Page_Load so that
    ''' read-only users do not save.
    ''' </summary>
    Public intReadonly As Integer
    Public hshSystemLabels As New Hashtable

    Private objSecurityCheck As New SecurityCheck
    Private objSecurityProfile As New CRMSecurityProfile

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        'Check to determine whether ot not Events is enabled
        If AppConfiguration.EnableCRMEvents = False Then
            '--- No Events - Denied Access
            Response.Redirect("crm_denied.aspx?errorid=1003")
        End If

        ' Only logged-in administrators continue. Their UserDetails supply the user ID stamped on
        ' saved records and the ID used for profile checks.
        objSecurityCheck.ConnectionString = strConnect
        If objSecurityCheck.RunCheck = False Then
            'handling methods for autologin failure or not logged in.
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            'Check for CRM Administration Access Level 
            If objSecurityCheck.IsAdministrator Then
                objUserDetails = objSecurityCheck.UserDetails
                objSecurityProfile.ConnectionString = strConnect
                objSecurityProfile.UserID = objUserDetails.UserID
            Else
                Response.Redirect("crm_denied.aspx")
            End If
        End If

        ' The labels are loaded before data binding so that the page's bound expressions can use
        ' them.
        hshSystemLabels = oGlobalSettings.SysLabels

        ' On the first request, a VenueID in the query string loads an existing venue. A value
        ' that is not a GUID makes New Guid throw in GetVenueInformation.
        If Not Page.IsPostBack Then
            If Request.QueryString("VenueID") <> "" Then
                hdnVenueID.Value = Request.QueryString("VenueID")
                ' GetVenueInformation fills hdnGroupOwnerIDList, which GetGroupOwner then reads.
                ' Get_VenueAddress sets the selected state and country before the lists are built
                ' below.
                Call GetVenueInformation()
                Call GetGroupOwner()
                Call Get_VenueAddress()
            End If

            ' A new venue, or one with no stored owner group, falls back to the default profile.
            ' For example, "" becomes that profile's ID and GetGroupOwner resolves its name.
            If hdnGroupOwnerIDList.Value = "" Or hdnGroupOwnerIDList.Value = "0" Then
                hdnGroupOwnerIDList.Value = intDefaultSecurityProfileID
                GetGroupOwner()
            End If

            ' On first load the check reads the owner list now held in the hidden field.
            Call CheckSecurityProfile()

        Else 'Save
            ' The postback check runs before saving. It re-reads ownership and may set
            ' intReadonly.
            Call CheckSecurityProfile()

            ' The lists are rebuilt below, so they keep the state and country that were posted.
            strSelectedState = selStates.Value
            strSelectedCountry = selCountries.Value

            ' SaveVenueInformation writes the venue ID back to hdnVenueID, which Save_VenueAddress
            ' needs for ParentID. Reversing these calls would fail for a new venue whose hidden ID
            ' is still empty.
            If intReadonly <> 1 Then
                Call SaveVenueInformation()
                Call GetGroupOwner()
                Call Save_VenueAddress()
            End If

            ' A save mode of 2 sends the browser to close.htm after the save step, even when
            ' nothing was saved because the user is read-only. Any other value redisplays the
            ' page.
            If IsNumeric(hdnSave.Value) Then
                If CInt(hdnSave.Value) = 2 Then
                    Response.Redirect("close.htm")
                End If
            End If
        End If

        ' Both lists are rebuilt on each request and reselect strSelectedCountry and
        ' strSelectedState, so a redisplayed form keeps the loaded or posted choices.
        Call Setup_Countries()
        Call Setup_States()

        Call BuildMenu()

        Me.Page.DataBind()
    End Sub

    Sub BuildMenu()
        ' create top menu
        Dim VelveRexMenu As UserControl = LoadControl("~/Controls/versaMenu/VersaMenuControl.ascx")
        VelveRexMenu.ID = "VCRMM1"

        Dim currentPage As String = Request.PhysicalPath
        ' Create XML DOM object.
        Dim objXMLDoc As New XmlDocument
        ' The menu file is found next to the page on disk. For example,
        ' C:\site\CRM_ManageVenue.aspx gives C:\site\menus\general_Menu.xml.
        objXMLDoc.Load(Left(currentPage, InStrRev(currentPage, "\")) & "menus\" & "general_Menu.xml")

        Dim objNodeList As XmlNodeList = objXMLDoc.GetElementsByTagName("MenuItem")
        CType(VelveRexMenu, AlreRen.versaMenuDN2.versaMenuControl).xmlDoc = objXMLDoc.OuterXml
        VelveRexMenu.Visible = True
        plc1.Controls.Add(VelveRexMenu)
    End Sub

    ''' <summary>
    ''' Decides access from the venue's owner groups. Users who can view but not edit become
    ''' read-only, and everyone else who fails the checks is redirected.
    ''' </summary>
    Sub CheckSecurityProfile()
        If hdnVenueID.Value <> "" Then 'EXISTING VENUE
            Dim strOwnerGroups As String = hdnGroupOwnerIDList.Value
            ' On postback the owner groups are read again from storage for record type 5 instead
            ' of from the posted hidden field. A result of "" or "0" means the default profile.
            If Page.IsPostBack Then
                strOwnerGroups = objSecurityProfile.GetCRMRecordSecurityProfiles(5, New Guid(hdnVenueID.Value))
                If strOwnerGroups = "" Or strOwnerGroups = "0" Then
                    strOwnerGroups = intDefaultSecurityProfileID
                End If
            End If
            If Not objSecurityProfile.UserInSecurityGroup(strOwnerGroups) Then
                '--- User FAILED Password Test and is not in a valid CRM Security Group -- Denied Access
                Response.Redirect("crm_denied.aspx?errorid=1002")
            Else
                ' Read-only applies only when viewing is allowed and editing is not. Users who can
                ' neither view nor edit are denied.
                If objSecurityProfile.CanViewRecords = True And objSecurityProfile.CanEditRecords = False Then
                    hdnReadonly.Value = 1
                    intReadonly = 1
                ElseIf Not objSecurityProfile.CanViewRecords Then
                    Response.Redirect("crm_denied.aspx?errorid=1002")
                End If
            End If
        Else 'NEW VENUE
            Dim intDefaultGroup As String = ""

            ' A new venue needs the user to have some security group, and that group must allow
            ' editing. An empty result denies access.
            intDefaultGroup = objSecurityProfile.UserHasSecurityGroup()

            If intDefaultGroup = "" Then
                '--- User has no Security Profiles, should not be able to add new records.
                Response.Redirect("crm_denied.aspx?errorid=1002")
            End If

            If Not objSecurityProfile.UserInSecurityGroup(intDefaultGroup) Then
                '--- User FAILED Password Test and is not in a valid CRM Security Group -- Denied Access
                Response.Redirect("crm_denied.aspx?errorid=1002")
            Else
                If Not objSecurityProfile.CanEditRecords Then
                    '--- User is allowed to see records but not modify any information - Denied Password Access
                    Response.Redirect("crm_denied.aspx?errorid=1002")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads the venue by the ID in hdnVenueID and copies it into the form. If the venue is not
    ''' found, the title stays "New" and the fields stay empty.
    ''' </summary>
    Sub GetVenueInformation()
        Dim objDateTools As New DateFormatTools(strConnect)
        objDateTools.Region = intRegion

        objVenueDetails.ConnectionString = strConnect
        objVenueDetails.VenueID = New Guid(hdnVenueID.Value)

        If objVenueDetails.GetVenueDetails() Then
            _strPageTitle = "Manage Venue - " & objVenueDetails.Name1

            txtVenueName1.Value = objVenueDetails.Name1
            txtVenueName2.Value = objVenueDetails.Name2
            txtLocation1.Value = objVenueDetails.Location1
            txtLocation2.Value = objVenueDetails.Location2
            txtLocation3.Value = objVenueDetails.Location3
            txtLocation4.Value = objVenueDetails.Location4
            hdnAddressID.Value = objVenueDetails.AddressID.ToString
            ' The default DateTime value 0001-01-01 counts as no scheduled maintenance, so the
            ' date box is left blank instead of showing that date.
            If Format(objVenueDetails.ScheduledMaintenance, "yyyy-MM-dd") <> "0001-01-01" Then
                txtDate.Value = objDateTools.DisplayFormat(objVenueDetails.ScheduledMaintenance, True)
            End If
            txtInstructions.Text = objVenueDetails.MaintenanceNotes
            ' Reads the owner groups stored for record type 5 and keeps them in the hidden field
            ' for CheckSecurityProfile and GetGroupOwner.
            hdnGroupOwnerIDList.Value = objSecurityProfile.GetCRMRecordSecurityProfiles(5, objVenueDetails.VenueID)

        Else
            _strPageTitle = "Manage Venue - New"
        End If
    End Sub

    ''' <summary>
    ''' Copies the form into objVenueDetails and saves it. An empty hdnVenueID leaves the object's
    ''' VenueID untouched, which is the new-venue case.
    ''' </summary>
    Sub SaveVenueInformation()
        Dim objDateTools As New DateFormatTools(strConnect)
        objDateTools.Region = intRegion

        objVenueDetails.ConnectionString = strConnect
        If hdnVenueID.Value <> "" Then
            objVenueDetails.VenueID = New Guid(hdnVenueID.Value)
        End If

        ' Both creator and updater are set to the current user on every save.
        objVenueDetails.CreatedBy = objUserDetails.UserID
        objVenueDetails.LastUpdatedBy = objUserDetails.UserID
        objVenueDetails.Location1 = txtLocation1.Value
        objVenueDetails.Location2 = txtLocation2.Value
        objVenueDetails.Location3 = txtLocation3.Value
        objVenueDetails.Location4 = txtLocation4.Value
        objVenueDetails.MaintenanceNotes = txtInstructions.Text
        objVenueDetails.Name1 = txtVenueName1.Value
        objVenueDetails.Name2 = txtVenueName2.Value
        ' An empty date box leaves ScheduledMaintenance as the object holds it. A filled box is
        ' converted using the region's date format.
        If txtDate.Value <> "" Then
            objVenueDetails.ScheduledMaintenance = objDateTools.CorrectFormat(txtDate.Value, True)
        End If

        objVenueDetails.SetVenueDetails()
        ' Stores the posted owner group list against record type 5 for this venue ID.
        objSecurityProfile.SetCRMRecordSecurityProfile(5, objVenueDetails.VenueID, hdnGroupOwnerIDList.Value)
        ' Whatever VenueID holds after the save goes back into the hidden field. Save_VenueAddress
        ' and later postbacks then treat the venue as existing.
        hdnVenueID.Value = objVenueDetails.VenueID.ToString
    End Sub

    ''' <summary>
    ''' Reads address number 1 of parent type 3 for this venue.
    ''' </summary>
    Sub Get_VenueAddress()
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = New Guid(hdnVenueID.Value)
        objAddressDetails.ParentTypeID = 3
        objAddressDetails.AddressNumber = 1
        objAddressDetails.Get_AddressDetails()

        txtStreet1.Value = objAddressDetails.Address1
        txtStreet2.Value = objAddressDetails.Address2
        txtStreet3.Value = objAddressDetails.Address3
        txtCity.Value = objAddressDetails.City
        ' State and country go into the selection variables, not the dropdowns, because the lists
        ' are rebuilt afterwards and reselect from these values.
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
        txtWebURL.Value = objAddressDetails.WebSiteURL
        txtFTP.Value = objAddressDetails.FTPSiteURL
    End Sub

    Sub Save_VenueAddress()
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = New Guid(hdnVenueID.Value)
        objAddressDetails.ParentTypeID = 3 'Venue
        objAddressDetails.AddressNumber = 1
        objAddressDetails.AddressTypeID = 1
        objAddressDetails.CreatedBy = objUserDetails.UserID
        objAddressDetails.LastUpdatedBy = objUserDetails.UserID
        ' The address is named after the venue's first name line.
        objAddressDetails.AddressName = txtVenueName1.Value
        objAddressDetails.Address1 = txtStreet1.Value
        objAddressDetails.Address2 = txtStreet2.Value
        objAddressDetails.Address3 = txtStreet3.Value
        objAddressDetails.City = txtCity.Value
        ' The value is read by SelectedIndex. With the "{Select Below}" entry at index 0, storing
        ' "0" means no state or country was chosen.
        objAddressDetails.StateID = selStates.Items(selStates.SelectedIndex).Value
        objAddressDetails.Zip = txtPCode.Value

        objAddressDetails.CountryID = selCountries.Items(selCountries.SelectedIndex).Value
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
    End Sub

    ''' <summary>
    ''' Fills the state list for the selected country. A numeric country filters by CountryID, and
    ''' any other value filters by CountryName.
    ''' </summary>
    Sub Setup_States()
        Dim intCounter As Integer = 0

        selStates.Items.Clear()
        If IsNumeric(strSelectedCountry) Then
            ' CInt makes the concatenated value an integer. A non-numeric country goes through the
            ' @CountryName parameter instead.
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                " Where tbl_VCRMCountries.CountryID = " & CInt(strSelectedCountry) & " Order By StateName"
        Else
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                " Where tbl_VCRMCountries.CountryName = @CountryName Order By StateName"
        End If
        Dim db As Database = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        If Not IsNumeric(strSelectedCountry) Then
            ' If(strSelectedCountry, "") turns Nothing into an empty string before binding the
            ' name.
            db.AddInParameter(cmd, "@CountryName", DbType.String, If(strSelectedCountry, ""))
        End If
        Dim dr As SqlClient.SqlDataReader
        dr = db.ExecuteReader(cmd)
        Do While dr.Read()
            ' A row is selected when its StateID equals a numeric strSelectedState, or its
            ' StateName equals a non-numeric one.
            selStates.Items.Add(New ListItem(dr("StateName"), dr("StateID")))
            If IsNumeric(strSelectedState) Then
                ' intCounter matches the index of the item just added, because the placeholder is
                ' inserted only after the loop.
                If CInt(dr("StateID")) = CInt(strSelectedState) Then selStates.Items(intCounter).Selected = True
            Else
                If CStr(dr("StateName")) = strSelectedState Then selStates.Items(intCounter).Selected = True
            End If
            intCounter = intCounter + 1
        Loop
        dr.Close()
        dr = Nothing
        ' Inserting at index 0 shifts every state down one place. The Selected flags move with
        ' their items.
        selStates.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub
    ''' <summary>
    ''' Fills the country list the same way. A match is by CountryID for a numeric selection, or by
    ''' CountryName with the stored name trimmed.
    ''' </summary>
    Sub Setup_Countries()
        Dim dr As SqlClient.SqlDataReader

        selCountries.Items.Clear()
        strSQL = "Select * From tbl_VCRMCountries Order By CountryName"
        dr = CType(New SqlDatabase(strConnect), Database).ExecuteReader(CommandType.Text, strSQL)
        Dim counter As Integer = 0
        Do While dr.Read()
            selCountries.Items.Add(New ListItem(dr("CountryName"), dr("CountryID")))
            If IsNumeric(strSelectedCountry) Then
                ' CInt on a non-integer CountryID value would throw here, because each row is
                ' converted.
                If CInt(strSelectedCountry) = CInt(dr("CountryID")) Then selCountries.Items(counter).Selected = True
            Else
                If strSelectedCountry = Trim(dr("CountryName")) Then selCountries.Items(counter).Selected = True
            End If
            counter = counter + 1
        Loop
        dr.Close()
        dr = Nothing
        ' The placeholder carries value "0", which Save_VenueAddress stores when no country is
        ' picked.
        selCountries.Items.Insert(0, New ListItem("{Select Below}", "0"))
    End Sub

    ''' <summary>
    ''' Shows the owner by taking only the first ID in the comma list. For example, "7,12" displays
    ''' profile 7's name. An empty list leaves strGroupOwner as it was.
    ''' </summary>
    Sub GetGroupOwner()
        If hdnGroupOwnerIDList.Value <> "" Then
            Dim arrID() As String = Split(hdnGroupOwnerIDList.Value, ",")
            Dim objGroupOwner As CRMSecurityProfile = New CRMSecurityProfile
            objGroupOwner.ConnectionString = strConnect
            objGroupOwner.SecProfileID = arrID(0)
            objGroupOwner.Get_Profile()
            strGroupOwner = objGroupOwner.ProfileName
            objGroupOwner = Nothing
        End If
    End Sub

End Class
