' Serves a page where a signed-in client edits their own profile: name fields, job title, a
' business address and a home address, with an optional password change. Page_Load first decides
' whether access is allowed, using the security check, an app setting and the user's own flag. It
' then resolves the user's ContactID from the Username stored in the session. On the first request
' the Get_ and Setup_ methods fill the form. On a postback UpdateContactDetails writes the form
' back and the browser is sent to close.htm. The page-level objContactDetails and
' objBusinessDetails are reused by both the loading path and the saving path.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.Exceptions
Imports System.Web.HttpContext

Partial Public Class managevelveRexProfile
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Replaced in Page_Load with GlobalSettings.SysLabels before Page.DataBind is called.
    ''' </summary>
    Public hshSystemLabels As New Hashtable
    Dim oVelveRexGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Shared by Get_ContactDetails and UpdateContactDetails, which both set ConnectionString and
    ''' ContactID and reload the contact before using it.
    ''' </summary>
    Dim objContactDetails As New ContactDetails
    Dim objBusinessDetails As New BusinessDetails
    ''' <summary>
    ''' Ends up true only when the CanManageProfile app setting is numeric and equals 1 and the
    ''' session user's CanManageProfile flag is also true. In every other case the request is sent
    ''' to denied.aspx.
    ''' </summary>
    Private blnCanManageProfile As Boolean = False
    Public oClientSecurityCheck As New ClientSecurityCheck

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim blnValidClient As Boolean = False
        Dim blnChangePassword As Boolean = False
        ' Defaults to True but is overwritten from the session user whenever the security check
        ' passes. When the check fails, the one-argument Response.Redirect ends the request before
        ' this value is used.
        Dim canManageProfile As Boolean = True

        'Make Sure Logged on Client is OK and has proper permissions
        If (oClientSecurityCheck.RunCheck) Then
            blnValidClient = True
            ' SYSTEM_USER in the session must hold a ClientDetails. It is read only after RunCheck
            ' succeeds.
            canManageProfile = CType(Session("SYSTEM_USER"), ClientDetails).CanManageProfile
        End If

        'Redirect
        If blnValidClient = False Then
            Response.Redirect("../../logon1.aspx")
        End If

        'Check if can manage profile is enabled
        blnCanManageProfile = False
        ' A missing or non-numeric setting leaves the feature off. For example "1" enables it,
        ' while "0" or "yes" keep it disabled.
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("CanManageProfile")) Then
            If CInt(System.Configuration.ConfigurationManager.AppSettings("CanManageProfile")) = 1 Then
                blnCanManageProfile = True
            End If
        End If

        'Apply Permission
        If blnCanManageProfile = True Then
            ' The per-user flag can only narrow the app setting. It never grants access when the
            ' setting is off.
            If canManageProfile = False Then
                blnCanManageProfile = False
            End If
        End If

        'Redirect
        If blnCanManageProfile = False Then
            Response.Redirect("../../denied.aspx")
        End If

        hshSystemLabels = oVelveRexGlobalSettings.SysLabels  'Set up Hashtable of labels

        Dim strUsername As String = String.Empty
        Dim strConnString As String = String.Empty
        Dim strSQL As String = String.Empty
        ' The ContactID is looked up by the username held in the session, and that username is
        ' passed as the @Username parameter.
        strUsername = CType(Session("SYSTEM_USER"), ClientDetails).Username
        strConnString = ConfigurationManager.ConnectionStrings("ClientValidationDSN").ConnectionString
        strSQL = "SELECT dbo.tbl_VCRMContact.ContactID " & _
                "FROM dbo.tbl_VCRMContact WHERE (dbo.tbl_VCRMContact.Username = @Username) "
        Dim db As Database = New SqlDatabase(strConnString)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@Username", DbType.String, strUsername)
        Dim dr As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)

        ' Stays Guid.Empty when no row matches, and a NULL ContactID also gives Guid.Empty. The
        ' loaders or the update then run against that empty ID.
        Dim guidContactID As Guid
        Dim i As Integer = 0
        While dr.Read
            If Not IsDBNull(dr("ContactID")) Then
                guidContactID = CType(dr("ContactID"), Guid)
            Else
                guidContactID = Guid.Empty
            End If
            ' The loop stops once a second row has been read. One matching row leaves i at 1 and
            ' the page continues. Two or more matches leave i at 2 and lead to denied.aspx, so
            ' only a unique username gets through.
            i += 1
            If i > 1 Then Exit While
        End While
        dr.Close()
        dr = Nothing
        db = Nothing
        If i > 1 Then
            Response.Redirect("../../denied.aspx")
        End If

        ' The first request fills the form from the database. A postback saves the submitted form
        ' and redirects, so the form is never refilled on the same request.
        If Not Page.IsPostBack Then
            Get_ContactDetails(guidContactID, strConnString)
            GetOrganizationName(guidContactID, strConnString)
            Get_ContactOrganizationInfo(guidContactID, strConnString)
            Get_BusinessAddress(guidContactID, strConnString)
            Get_HomeAddress(guidContactID, strConnString)
        Else
            'Check Password
            If IsNumeric(pwdupdate.Value) Then
                If CType(pwdupdate.Value, Integer) = 1 Then
                    blnChangePassword = True
                End If
            End If

            'Upd Contact Details
            UpdateContactDetails(guidContactID, blnChangePassword, strConnString)

            'Redirect back to main
            Response.Redirect("../../close.htm")
        End If
        ' Reached only on the first request, because the postback branch always ends with a
        ' redirect.
        Page.DataBind()

    End Sub
    ''' <summary>
    ''' Returns False and writes nothing when the contact cannot be loaded. Otherwise it saves the
    ''' contact, the job title, the business address and the home address, in that order, and
    ''' returns True. Each object is loaded before the form values are assigned, so any property not
    ''' taken from the form keeps the value just loaded when its Set_ method runs.
    ''' </summary>
    Function UpdateContactDetails(ByVal guidContactID As System.Guid, ByVal ChangePassword As Boolean, ByVal CRMDSN As String) As Boolean
        Dim Save As Boolean = True

        'Update Contact Details
        objContactDetails.ConnectionString = CRMDSN
        objContactDetails.ContactID = guidContactID
        If objContactDetails.Get_ContactDetails = True Then
            objContactDetails.LastUpdatedBy = 1
            objContactDetails.Salutation = txtSalutation.Value
            objContactDetails.FirstName = txtFirstName.Value
            objContactDetails.MiddleName = txtMiddleName.Value
            objContactDetails.LastName = txtLastName.Value
            objContactDetails.KnownAs = txtKnownAs.Value
            objContactDetails.Postnominals = txtPostnominals.Value
            ' A new encrypted password is assigned only when the change flag is set. Otherwise
            ' Password keeps the value loaded by Get_ContactDetails.
            If ChangePassword = True Then
                'Encrypt Password
                Dim crmpass As CRMutils1 = New CRMutils1
                objContactDetails.Password = crmpass.EncryptString(txtNewPassword.Text)
                crmpass = Nothing
            End If
            objContactDetails.Set_ContactDetails()

            'Update Contact Organization Info
            objBusinessDetails.ConnectionString = CRMDSN
            objBusinessDetails.ContactID = guidContactID
            ' Organization number 1 is also the one Get_ContactOrganizationInfo reads, so the job
            ' title written here is the one the form showed.
            objBusinessDetails.OrganizationNumber = 1
            objBusinessDetails.GetContactOrganization()
            objBusinessDetails.LastUpdatedBy = 1
            objBusinessDetails.JobTitle = txtJobTitle.Value
            objBusinessDetails.SetContactOrganization()

            'Update Business Address
            Dim objAddress As New AddressDetails
            objAddress.ConnectionString = CRMDSN
            objAddress.ParentID = guidContactID
            objAddress.ParentTypeID = 2
            ' ParentID, ParentTypeID, AddressNumber and AddressTypeID are set to the same values
            ' Get_BusinessAddress uses, and AddressID is cleared before the load.
            objAddress.AddressID = System.Guid.Empty
            objAddress.AddressNumber = 1
            objAddress.AddressTypeID = 1
            objAddress.Get_AddressDetails()

            objAddress.LastUpdatedBy = 1
            objAddress.Address1 = txtBStreet1.Value
            objAddress.Address2 = txtBStreet2.Value
            objAddress.Address3 = txtBStreet3.Value
            objAddress.City = txtBCity.Value
            ' The state is read straight from the posted form field rather than from a control
            ' property. A non-numeric posted value makes CInt throw, and the "{Select Below}"
            ' option posts 0.
            objAddress.StateID = CInt(Request.Form.Item("selBStates"))
            objAddress.Zip = txtBPCode.Value
            ' Takes the value of the selected country option. The placeholder inserted by
            ' Setup_Countries carries the value 0.
            objAddress.CountryID = CInt(selBCountries.Items(selBCountries.SelectedIndex).Value)
            objAddress.Telephone1 = txtBPhone1.Value
            objAddress.Telephone2 = txtBPhone2.Value
            objAddress.Telephone3 = txtBPhone3.Value
            objAddress.Fax1 = txtBFax1.Value
            objAddress.Fax2 = txtBFax2.Value
            objAddress.EmailAddress1 = txtBEmail1.Value
            objAddress.EmailAddress2 = txtBEmail2.Value
            objAddress.WebSiteURL = txtBWebURL.Value
            objAddress.FTPSiteURL = txtBFTP.Value
            objAddress.Set_AddressDetails()

            'Update Home Address
            objAddress.ConnectionString = CRMDSN
            objAddress.ParentID = guidContactID
            objAddress.ParentTypeID = 2
            objAddress.AddressID = System.Guid.Empty
            objAddress.AddressNumber = 2
            objAddress.AddressTypeID = 2
            objAddress.Get_AddressDetails()

            objAddress.LastUpdatedBy = 1
            objAddress.Address1 = txtHStreet1.Value
            objAddress.Address2 = txtHStreet2.Value
            objAddress.Address3 = txtHStreet3.Value
            objAddress.City = txtHCity.Value
            ' Like the business state, this is read from the raw posted field, so a non-numeric
            ' value makes CInt throw.
            objAddress.StateID = CInt(Request.Form.Item("selHStates"))
            objAddress.Zip = txtHPCode.Value
            objAddress.CountryID = CInt(selHCountries.Items(selHCountries.SelectedIndex).Value)
            objAddress.Telephone1 = txtHPhone1.Value
            objAddress.Telephone2 = txtHPhone2.Value
            objAddress.Telephone3 = txtHPhone3.Value
            objAddress.Fax1 = txtHFax1.Value
            objAddress.Fax2 = txtHFax2.Value
            objAddress.EmailAddress1 = txtHEmail1.Value
            objAddress.EmailAddress2 = txtHEmail2.Value
            objAddress.WebSiteURL = txtHWebURL.Value
            objAddress.FTPSiteURL = txtHFTP.Value
            objAddress.Set_AddressDetails()
            objAddress = Nothing
        Else
            Save = False
        End If

        Return Save
    End Function
    ''' <summary>
    ''' Loads the contact into the shared objContactDetails and copies its fields into the form. The
    ''' fields are copied even when the load reports failure, and the return value tells whether
    ''' data was found.
    ''' </summary>
    Function Get_ContactDetails(ByVal guidContactID As System.Guid, ByVal CRMDSN As String) As Boolean
        Dim GotData As Boolean = False
        objContactDetails.ConnectionString = CRMDSN
        objContactDetails.ContactID = guidContactID
        GotData = objContactDetails.Get_ContactDetails()
        txtUsername.Text = objContactDetails.Username
        ' The password box always gets this fixed text, never the stored password.
        txtPassword.Text = "dummypassword"
        txtSalutation.Value = objContactDetails.Salutation
        txtFirstName.Value = objContactDetails.FirstName
        txtMiddleName.Value = objContactDetails.MiddleName
        txtLastName.Value = objContactDetails.LastName
        txtKnownAs.Value = objContactDetails.KnownAs
        txtPostnominals.Value = objContactDetails.Postnominals

        Return GotData
    End Function
    ''' <summary>
    ''' Shows the contact's primary organization. When the contact-organization row has no
    ''' OrganizationID, the name stored on that row is used; otherwise the name of the joined
    ''' organization is used.
    ''' </summary>
    Sub GetOrganizationName(ByVal guidContactID As System.Guid, ByVal CRMDSN As String)
        Dim SqlCmd As String = String.Empty
        SqlCmd = "SELECT " & _
                        "(" & _
                            "CASE " & _
                            "WHEN tbl_vcrmcontactorganization.organizationid IS NULL THEN " & _
                                "tbl_vcrmcontactorganization.name1 " & _
                            "ELSE " & _
                                "tbl_vcrmorganization.name1 " & _
                            "END" & _
                        ") AS Organization " & _
                "FROM dbo.tbl_vcrmcontactorganization LEFT OUTER JOIN " & _
                        "dbo.tbl_VCRMOrganization ON " & _
                        "dbo.tbl_VCRMContactOrganization.OrganizationID = dbo.tbl_VCRMOrganization.OrganizationID " & _
                "WHERE(dbo.tbl_VCRMContactOrganization.IsPrimaryOrganization = 1) and tbl_vcrmcontactorganization.contactid = '" & guidContactID.ToString & "'"

        Dim db As Database = New SqlDatabase(CRMDSN)
        Dim dr As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, SqlCmd), SqlDataReader)
        ' Only the first row is read. With no primary organization the company box is left as it
        ' was.
        If dr.Read Then
            'Display Organization
            txtCompany.Value = CType(dr("Organization"), String)
        End If
        dr.Close()
        dr = Nothing
        db = Nothing

    End Sub
    ''' <summary>
    ''' Reads organization number 1 for the contact, the same record UpdateContactDetails later
    ''' writes the job title to.
    ''' </summary>
    Sub Get_ContactOrganizationInfo(ByVal guidContactID As System.Guid, ByVal CRMDSN As String)

        objBusinessDetails.ConnectionString = CRMDSN
        objBusinessDetails.ContactID = guidContactID
        objBusinessDetails.OrganizationNumber = 1
        objBusinessDetails.GetContactOrganization()

        'Display JobTitle
        txtJobTitle.Value = objBusinessDetails.JobTitle

    End Sub
    ''' <summary>
    ''' Loads the business address into the form. The state and country IDs are turned into strings
    ''' so Setup_Countries and Setup_States can preselect options. For example a CountryID of 5
    ''' becomes "5", which is numeric, so both lists match by ID rather than by name.
    ''' </summary>
    Sub Get_BusinessAddress(ByVal guidContactID As System.Guid, ByVal CRMDSN As String)
        Dim oAddress As New AddressDetails
        Dim State As [String] = String.Empty
        Dim Country As [String] = String.Empty
        oAddress.ConnectionString = CRMDSN
        oAddress.ParentID = guidContactID
        oAddress.ParentTypeID = 2
        oAddress.AddressNumber = 1
        oAddress.AddressTypeID = 1
        oAddress.Get_AddressDetails()
        txtBStreet1.Value = oAddress.Address1
        txtBStreet2.Value = oAddress.Address2
        txtBStreet3.Value = oAddress.Address3
        txtBCity.Value = oAddress.City
        State = CStr(oAddress.StateID)
        txtBPCode.Value = oAddress.Zip
        Country = CStr(oAddress.CountryID)
        txtBPhone1.Value = oAddress.Telephone1
        txtBPhone2.Value = oAddress.Telephone2
        txtBPhone3.Value = oAddress.Telephone3
        txtBFax1.Value = oAddress.Fax1
        txtBFax2.Value = oAddress.Fax2
        txtBEmail1.Value = oAddress.EmailAddress1
        txtBEmail2.Value = oAddress.EmailAddress2
        txtBWebURL.Value = oAddress.WebSiteURL
        txtBFTP.Value = oAddress.FTPSiteURL
        ' Country is passed to both calls, so the states list is filtered by the same country that
        ' the country list preselects.
        Setup_Countries(CRMDSN, 1, Country)
        Setup_States(CRMDSN, 1, Country, State)

    End Sub
    ''' <summary>
    ''' Works the same way as Get_BusinessAddress, but uses AddressNumber 2 and AddressTypeID 2,
    ''' fills the home fields and builds the Mode 2 lists.
    ''' </summary>
    Sub Get_HomeAddress(ByVal guidContactID As System.Guid, ByVal CRMDSN As String)
        Dim oAddress As New AddressDetails
        Dim State As [String] = String.Empty
        Dim Country As [String] = String.Empty
        oAddress.ConnectionString = CRMDSN
        oAddress.ParentID = guidContactID
        oAddress.ParentTypeID = 2
        oAddress.AddressNumber = 2
        oAddress.AddressTypeID = 2
        oAddress.Get_AddressDetails()
        txtHStreet1.Value = oAddress.Address1
        txtHStreet2.Value = oAddress.Address2
        txtHStreet3.Value = oAddress.Address3
        txtHCity.Value = oAddress.City
        State = CStr(oAddress.StateID)
        txtHPCode.Value = oAddress.Zip
        Country = CStr(oAddress.CountryID)
        txtHPhone1.Value = oAddress.Telephone1
        txtHPhone2.Value = oAddress.Telephone2
        txtHPhone3.Value = oAddress.Telephone3
        txtHFax1.Value = oAddress.Fax1
        txtHFax2.Value = oAddress.Fax2
        txtHEmail1.Value = oAddress.EmailAddress1
        txtHEmail2.Value = oAddress.EmailAddress2
        txtHWebURL.Value = oAddress.WebSiteURL
        txtHFTP.Value = oAddress.FTPSiteURL

        Setup_Countries(CRMDSN, 2, Country)
        Setup_States(CRMDSN, 2, Country, State)
    End Sub
    ''' <summary>
    ''' Rebuilds one states list: Mode 1 picks the business list and Mode 2 the home list, and any
    ''' other Mode does nothing. A numeric SelectedCountry filters the query by CountryID; otherwise
    ''' it filters by country name. The row whose StateID (when SelectedState is numeric) or
    ''' StateName matches is selected.
    ''' </summary>
    Sub Setup_States(ByVal CRMDSN As String, ByVal Mode As Integer, ByVal SelectedCountry As String, ByVal SelectedState As String)
        Dim soCRM As SqlDatabase
        Dim drCRM As SqlDataReader
        Dim cmdCRM As DbCommand
        Dim SqlCmd As String = String.Empty
        Dim i As Integer = 0
        Select Case Mode
            Case 1 'Business Address States
                'Load States List
                selBStates.Items.Clear()
                If IsNumeric(SelectedCountry) Then
                    ' CStr(CInt(...)) turns the country into a whole number before it is joined
                    ' into the query text. For example "12" stays 12.
                    SqlCmd = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID  Where tbl_VCRMStateProvince.CountryID = " & CStr(CInt(SelectedCountry)) & " Order By StateName"
                Else
                    SqlCmd = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID  Where tbl_VCRMCountries.CountryName = @CountryName Order By StateName"
                End If

                soCRM = New SqlDatabase(CRMDSN)
                cmdCRM = soCRM.GetSqlStringCommand(SqlCmd)
                ' @CountryName is added in both cases. The query built for a numeric country
                ' simply does not refer to it.
                soCRM.AddInParameter(cmdCRM, "@CountryName", DbType.String, SelectedCountry)
                drCRM = CType(soCRM.ExecuteReader(cmdCRM), SqlDataReader)
                ' i follows the index of the item just added, which works because the list was
                ' cleared and the placeholder is only inserted after the loop.
                i = 0
                While drCRM.Read()
                    selBStates.Items.Add(New ListItem(CType(drCRM("StateName"), String), CType(drCRM("StateID"), String)))
                    If IsNumeric(SelectedState) Then
                        If CType(drCRM("StateID"), Integer) = CType(SelectedState, Integer) Then
                            selBStates.Items(i).Selected = True
                        End If
                    Else
                        If CType(drCRM("StateName"), String) = SelectedState Then
                            selBStates.Items(i).Selected = True
                        End If
                    End If
                    i += 1
                End While
                drCRM.Close()
                drCRM = Nothing
                soCRM = Nothing

                ' Inserted at index 0 after the loop, which shifts every state down by one. Its
                ' value 0 is what UpdateContactDetails reads when no state is chosen.
                selBStates.Items.Insert(0, New ListItem("{Select Below}", "0"))

            Case 2 'Home Address States
                'Load States List
                selHStates.Items.Clear()
                ' Same choice as the business case: numeric SelectedCountry means filtering by ID,
                ' anything else means filtering by name through the parameter.
                If IsNumeric(SelectedCountry) Then
                    SqlCmd = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID  Where tbl_VCRMStateProvince.CountryID = " & CStr(CInt(SelectedCountry)) & " Order By StateName"
                Else
                    SqlCmd = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID  Where tbl_VCRMCountries.CountryName = @CountryName Order By StateName"
                End If

                soCRM = New SqlDatabase(CRMDSN)
                cmdCRM = soCRM.GetSqlStringCommand(SqlCmd)
                soCRM.AddInParameter(cmdCRM, "@CountryName", DbType.String, SelectedCountry)
                drCRM = CType(soCRM.ExecuteReader(cmdCRM), SqlDataReader)
                i = 0
                While drCRM.Read()
                    selHStates.Items.Add(New ListItem(CType(drCRM("StateName"), String), CType(drCRM("StateID"), String)))
                    If IsNumeric(SelectedState) Then
                        If CType(drCRM("StateID"), Integer) = CType(SelectedState, Integer) Then
                            selHStates.Items(i).Selected = True
                        End If
                    Else
                        If CType(drCRM("StateName"), String) = SelectedState Then
                            selHStates.Items(i).Selected = True
                        End If
                    End If
                    i += 1
                End While
                drCRM.Close()
                drCRM = Nothing
                soCRM = Nothing

                ' Same placeholder as the business list, added after the rows so the loop indexes
                ' stay aligned.
                selHStates.Items.Insert(0, New ListItem("{Select Below}", "0"))
        End Select
    End Sub
    ''' <summary>
    ''' Fills the business (Mode 1) or home (Mode 2) country list with every country ordered by
    ''' name, and selects the country matching SelectedCountry. The match is by ID when
    ''' SelectedCountry is numeric and by name otherwise; any other Mode leaves both lists
    ''' untouched.
    ''' </summary>
    Sub Setup_Countries(ByVal CRMDSN As String, ByVal Mode As Integer, ByVal SelectedCountry As String)
        Dim soCRM As SqlDatabase
        Dim drCRM As SqlDataReader
        Dim SqlCmd As String = String.Empty
        Dim i As Integer = 0
        Select Case Mode
            Case 1 'Business Address Countries
                selBCountries.Items.Clear()
                'Load Countries List
                SqlCmd = "SELECT * FROM tbl_VCRMCountries ORDER BY CountryName"
                soCRM = New SqlDatabase(CRMDSN)
                drCRM = CType(soCRM.ExecuteReader(CommandType.Text, SqlCmd), SqlDataReader)
                i = 0
                While drCRM.Read()
                    selBCountries.Items.Add(New ListItem(CType(drCRM("CountryName"), String), CType(drCRM("CountryID"), String)))
                    If IsNumeric(SelectedCountry) Then
                        ' A stored CountryID of 0 matches no row unless a country has ID 0, so in
                        ' that case no country option is selected.
                        If CType(SelectedCountry, Integer) = CType(drCRM("CountryID"), Integer) Then
                            selBCountries.Items(i).Selected = True
                        End If
                    Else
                        ' Only the database name is trimmed. SelectedCountry is compared exactly
                        ' as given, so spaces at either end of it prevent a match.
                        If SelectedCountry = Trim(CType(drCRM("CountryName"), String)) Then
                            selBCountries.Items(i).Selected = True
                        End If
                    End If
                    i += 1
                End While
                drCRM.Close()
                drCRM = Nothing
                soCRM = Nothing

                ' The placeholder is added after the loop, so selecting Items(i) during the loop
                ' pointed at the row just read.
                selBCountries.Items.Insert(0, New ListItem("{Select Below}", "0"))

            Case 2 'Home Address Countries
                selHCountries.Items.Clear()
                'Load Countries List
                SqlCmd = "SELECT * FROM tbl_VCRMCountries ORDER BY CountryName"
                soCRM = New SqlDatabase(CRMDSN)
                drCRM = CType(soCRM.ExecuteReader(CommandType.Text, SqlCmd), SqlDataReader)
                i = 0
                While drCRM.Read()
                    selHCountries.Items.Add(New ListItem(CType(drCRM("CountryName"), String), CType(drCRM("CountryID"), String)))
                    If IsNumeric(SelectedCountry) Then
                        If CType(SelectedCountry, Integer) = CType(drCRM("CountryID"), Integer) Then
                            selHCountries.Items(i).Selected = True
                        End If
                    Else
                        ' As in the business case, only the name read from the database is trimmed
                        ' before comparing.
                        If SelectedCountry = Trim(CType(drCRM("CountryName"), String)) Then
                            selHCountries.Items(i).Selected = True
                        End If
                    End If
                    i += 1
                End While
                drCRM.Close()
                drCRM = Nothing
                soCRM = Nothing

                ' Gives the home country list the same leading "{Select Below}" entry with value
                ' 0.
                selHCountries.Items.Insert(0, New ListItem("{Select Below}", "0"))
        End Select
    End Sub

End Class
