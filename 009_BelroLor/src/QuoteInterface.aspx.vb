' Edits a quote's header: its name, status, currency, from and to addresses, and print settings.
' On first load it takes the quote ID from the query string, binds the lookup lists, and then
' fills fields from stored quote addresses, the contact's type 1 CRM address, the quote's settings
' and the default settings row; hidden fields carry the CRM and default values for the page to
' use. On postback the ID comes back from hdnQuoteID, and the hdnSave and hdnSaveClose flags
' trigger SaveQuote and then close the window. Lists must be bound before the Set methods pick
' selections, because a selection can only name an item that already exists.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library


Partial Public Class QuoteInterface

    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared scratch SQL text. LoadAddressType, SetAddresses, SetCRMAddress and LoadHiddenDefault
    ''' each overwrite it before they run it.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read when the page object is built, so every query and helper object in one request uses the
    ''' same connection string.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' 0 means a quote with no row yet. It is set from the query string on first load and from
    ''' hdnQuoteID on postback, and SaveQuote replaces it with the inserted ID.
    ''' </summary>
    Private gQuoteID As Integer = 0
    Public oUserDetails As UserDetails = New UserDetails

    ''' <summary>
    ''' Every request runs the security check first. The contact is then taken from the query
    ''' string, and the page either fills itself or handles the save flags.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Security Check - If failed, redirect to access denied page.
        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect
        ' With the single-argument Redirect overload, the response ends here, so a failed check
        ' runs none of the code below.
        If Not oSecurityCheck.RunCheck Then Response.Redirect("../../crm_denied.aspx")

        Dim strContactID As String = String.Empty
        Dim gContactIDGUID As Guid

        strContactID = Request.QueryString("ContactIDGUID")
        ' The Guid constructor throws on a missing or malformed value. The catch turns that into
        ' Guid.Empty, so, for example, ContactIDGUID=abc skips the contact setup instead of
        ' failing the page.
        Try
            gContactIDGUID = New Guid(strContactID)
        Catch ex As Exception
            gContactIDGUID = Guid.Empty
        End Try

        If Not gContactIDGUID = Guid.Empty Then
            Me.oUserDetails.ConnectionString = strConnect
            ' The user ID is copied only when the session holds a UserDetails whose UserID is
            ' numeric.
            If Not IsNothing(Session("HD_USER")) AndAlso IsNumeric(CType(Session("HD_USER"), UserDetails).UserID) Then
                Me.oUserDetails.UserID = CType(Session("HD_User"), UserDetails).UserID
            End If
            ' The contact is kept in a hidden field, so SetCRMAddress and SaveQuote read it from
            ' there on this and later postbacks.
            Me.hdnContactIDGUID.Value = gContactIDGUID.ToString
        End If

        If Not IsPostBack Then

            ' A missing QuoteID converts to 0, which means a new quote. A non-numeric value throws
            ' an InvalidCastException.
            gQuoteID = CType(Request.QueryString("QuoteID"), Integer)

            ' Stored so that postbacks can recover the ID without the query string.
            hdnQuoteID.Value = gQuoteID.ToString

            ' This order matters: status, currency, type and country lists are filled before
            ' SetStatus, SetAddresses and CustomSettings select values among their items.
            LoadStatus()
            LoadCurrency()
            LoadAddressType()
            LoadCountryList()
            SetAddresses()
            SetCRMAddress()
            CustomSettings()

            LoadHiddenDefault()

        Else
            gQuoteID = CType(hdnQuoteID.Value, Integer)

            ' A save runs when either flag is set. hdnSave is cleared so that a later postback
            ' does not save again unless the page sets the flag anew.
            If hdnSave.Value = "1" OrElse hdnSaveClose.Value = "True" Then
                hdnSave.Value = ""
                SaveQuote()
            End If

            If hdnSaveClose.Value = "True" Then
                ' The flag is reset before closing, so a postback from the same form would not
                ' close the window a second time.
                hdnSaveClose.Value = "False"
                Dim oClientUtils As New ClientUtils
                oClientUtils.CloseThisWindow(Me)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Binds the status list, with QuoteStatusID as each value and the title as its text, and then
    ''' lets SetStatus pick the quote's stored status.
    ''' </summary>
    Sub LoadStatus()
        Dim PrimaryKeyValue = gQuoteID
        Dim sSQL As String = String.Empty

        sSQL = "SELECT QuoteStatusID, QuoteStatusTitle FROM tbl_VCRMQuoteStatus"

        Dim oDR As SqlDataReader

        oDR = New SqlDatabase(strConnect).ExecuteReader(System.Data.CommandType.Text, sSQL)

        ddlStatus.DataTextField = "QuoteStatusTitle"
        ddlStatus.DataValueField = "QuoteStatusID"
        ddlStatus.DataSource = oDR
        ddlStatus.DataBind()
        oDR.Close()
        oDR = Nothing

        ' gQuoteID is an Integer, so SetStatus runs on each first load. With 0, no saved quote is
        ' expected to match, and the name and status keep their defaults.
        If IsNumeric(PrimaryKeyValue) Then
            SetStatus()
        End If
    End Sub
    Public Sub SetStatus()
        Dim PrimaryKeyValue = gQuoteID
        Dim sSQL As String = String.Empty

        ' Reads the quote's name and status. If no row is returned, both controls stay unchanged.
        sSQL = "SELECT Name, QuoteStatusID FROM tbl_VCRMQuotes WHERE QuoteID=" & PrimaryKeyValue

        Dim oDR As SqlDataReader

        oDR = New SqlDatabase(strConnect).ExecuteReader(System.Data.CommandType.Text, sSQL)

        If oDR.Read Then
            If Not IsDBNull(oDR("QuoteStatusID")) Then
                ' Setting SelectedValue to a status ID that is not among the bound items raises an
                ' ArgumentOutOfRangeException.
                Me.ddlStatus.SelectedValue = CType(oDR("QuoteStatusID"), String)
            End If
            If Not IsDBNull(oDR("Name")) Then
                Me.txtName.Text = CType(oDR("Name"), String)
            End If
        End If
        oDR.Close()
        oDR = Nothing
    End Sub
    ''' <summary>
    ''' Binds the currency list with CurrencyCodeID as each value. CustomSettings later selects the
    ''' quote's currency in it.
    ''' </summary>
    Sub LoadCurrency()

        Dim sSQL As String = String.Empty

        sSQL = "SELECT CurrencyCodeID, CurrencyCode FROM tbl_VCRMQuoteCurrency"

        Dim oDR As SqlDataReader

        oDR = New SqlDatabase(strConnect).ExecuteReader(System.Data.CommandType.Text, sSQL)
        ddlCurrency.DataTextField = "CurrencyCode"
        ddlCurrency.DataValueField = "CurrencyCodeID"
        ddlCurrency.DataSource = oDR
        ddlCurrency.DataBind()
        oDR.Close()
        oDR = Nothing
    End Sub
    Sub LoadAddressType()

        ' A DataSet is used instead of a reader because one result feeds two drop-downs, and a
        ' reader can be read only once.
        Dim DS As DataSet = New DataSet()

        strSQL = "SELECT AddressTypeID, AddressType FROM tbl_VCRMAddressTypes"
        Dim oDB2 = New SqlDatabase(strConnect)

        DS = oDB2.ExecuteDataSet(CommandType.Text, strSQL)

        'Fill From AddressType
        ddlAddressType.DataTextField = "AddressType"
        ddlAddressType.DataValueField = "AddressTypeID"
        ddlAddressType.DataSource = DS.Tables(0).DefaultView
        ddlAddressType.DataBind()

        ' The placeholder with value "0" is inserted after binding, so an address with no chosen
        ' type saves AddressTypeID 0 through Val in SaveAddress.
        ddlAddressType.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        ddlFromAddressType.DataTextField = "AddressType"
        ddlFromAddressType.DataValueField = "AddressTypeID"
        ddlFromAddressType.DataSource = DS.Tables(0).DefaultView
        ddlFromAddressType.DataBind()

        ddlFromAddressType.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        DS = Nothing

    End Sub
    ''' <summary>
    ''' Fills the country lists for the to address and the from address from one DataSet, for the
    ''' same single-read reason.
    ''' </summary>
    Sub LoadCountryList()

        Dim DS As DataSet = New DataSet()
        Dim sSQL As String = String.Empty

        sSQL = "SELECT CountryID, CountryName FROM tbl_VCRMCountries"
        Dim oDB2 = New SqlDatabase(strConnect)

        DS = oDB2.ExecuteDataSet(CommandType.Text, sSQL)

        selCountries.DataTextField = "CountryName"
        selCountries.DataValueField = "CountryID"
        selCountries.DataSource = DS.Tables(0).DefaultView
        selCountries.DataBind()

        ' SaveAddress treats index 0, this placeholder, as no country and stores an empty name.
        selCountries.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        selFromCountries.DataTextField = "CountryName"
        selFromCountries.DataValueField = "CountryID"
        selFromCountries.DataSource = DS.Tables(0).DefaultView
        selFromCountries.DataBind()

        selFromCountries.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        DS = Nothing

    End Sub
    ''' <summary>
    ''' Reads every stored address row of the quote. AddressCategory 1 fills the from fields, 2
    ''' fills the to fields and 3 fills the default hidden fields, and any other category is
    ''' ignored. When two rows share a category, the later one read wins.
    ''' </summary>
    Sub SetAddresses()

        strSQL = "SELECT * FROM tbl_VCRMQuoteAddresses WHERE QuoteID=" & gQuoteID.ToString

        Dim oDR As SqlDataReader

        oDR = New SqlDatabase(strConnect).ExecuteReader(System.Data.CommandType.Text, strSQL)

        Try
            While oDR.Read
                Select Case CType(oDR("AddressCategory"), Integer)
                    Case 1 'FROM Address

                        If Not IsDBNull(oDR("AddressTypeID")) Then
                            Me.ddlFromAddressType.SelectedValue = CType(oDR("AddressTypeID"), String)
                        End If

                        If Not IsDBNull(oDR("AddressName")) Then
                            Me.txtFromAddressName.Text = CType(oDR("AddressName"), String)
                        End If

                        If Not IsDBNull(oDR("Name")) Then
                            Me.txtFromName.Text = CType(oDR("Name"), String)
                        End If

                        If Not IsDBNull(oDR("Address1")) Then
                            Me.txtFromAddress.Text = CType(oDR("Address1"), String)
                        End If

                        If Not IsDBNull(oDR("Address2")) Then
                            Me.txtFromAddress2.Text = CType(oDR("Address2"), String)
                        End If

                        If Not IsDBNull(oDR("City")) Then
                            Me.txtFromCity.Text = CType(oDR("City"), String)
                        End If

                        If Not IsDBNull(oDR("CountryName")) Then
                            ' Countries are matched by their display text because the address rows
                            ' store the name, not the ID. An empty or unknown name leaves the
                            ' placeholder selected.
                            If CType(oDR("CountryName"), String) <> "" AndAlso Me.selFromCountries.Items.FindByText(CType(oDR("CountryName"), String)) IsNot Nothing Then
                                Me.selFromCountries.Items.FindByText(CType(oDR("CountryName"), String)).Selected = True
                            End If
                        End If
                        If Not IsDBNull(oDR("StateName")) Then
                            ' The state name is kept as plain text in a hidden field, since no
                            ' state list is bound on this page.
                            hdnFromStateName.Value = CType(oDR("StateName"), String)
                        End If

                        If Not IsDBNull(oDR("Zip")) Then
                            txtFromZip.Text = CType(oDR("Zip"), String)
                        End If

                    Case 2

                        If Not IsDBNull(oDR("AddressTypeID")) Then
                            Me.ddlAddressType.SelectedValue = CType(oDR("AddressTypeID"), String)
                        End If

                        If Not IsDBNull(oDR("AddressName")) Then
                            Me.txtAddressName.Text = CType(oDR("AddressName"), String)
                        End If

                        If Not IsDBNull(oDR("Name")) Then
                            Me.txtCRMName.Text = CType(oDR("Name"), String)
                        End If

                        If Not IsDBNull(oDR("Address1")) Then
                            Me.txtAddress.Text = CType(oDR("Address1"), String)
                        End If

                        If Not IsDBNull(oDR("Address2")) Then
                            Me.txtAddress2.Text = CType(oDR("Address2"), String)
                        End If

                        If Not IsDBNull(oDR("City")) Then
                            Me.txtCity.Text = CType(oDR("City"), String)
                        End If

                        If Not IsDBNull(oDR("CountryName")) Then
                            If CType(oDR("CountryName"), String) <> "" AndAlso Me.selCountries.Items.FindByText(CType(oDR("CountryName"), String)) IsNot Nothing Then
                                Me.selCountries.Items.FindByText(CType(oDR("CountryName"), String)).Selected = True
                            End If
                        End If

                        If Not IsDBNull(oDR("StateName")) Then
                            hdnSetState.Value = CType(oDR("StateName"), String)
                        End If

                        If Not IsDBNull(oDR("Zip")) Then
                            txtZip.Text = CType(oDR("Zip"), String)
                        End If


                    Case 3
                        ' Category 3 goes only into hidden fields, and it reads the AddressType
                        ' text column instead of AddressTypeID.
                        If Not IsDBNull(oDR("AddressName")) Then
                            hdnDefaultAddressName.Value = CType(oDR("AddressName"), String)
                        End If

                        If Not IsDBNull(oDR("Name")) Then
                            hdnDefaultName.Value = CType(oDR("Name"), String)
                        End If

                        If Not IsDBNull(oDR("AddressType")) Then
                            hdnDefaultAddressType.Value = CType(oDR("AddressType"), String)
                        End If

                        If Not IsDBNull(oDR("Address1")) Then
                            hdnDefaultAddress.Value = CType(oDR("Address1"), String)
                        End If

                        If Not IsDBNull(oDR("Address2")) Then
                            hdnDefaultAddress2.Value = CType(oDR("Address2"), String)
                        End If

                        If Not IsDBNull(oDR("City")) Then
                            hdnDefaultCity.Value = CType(oDR("City"), String)
                        End If

                        If Not IsDBNull(oDR("CountryName")) Then
                            hdnDefaultCountry.Value = CType(oDR("CountryName"), String)
                        End If

                        If Not IsDBNull(oDR("StateName")) Then
                            hdnDefaultState.Value = CType(oDR("StateName"), String)
                        End If

                        If Not IsDBNull(oDR("Zip")) Then
                            hdnDefaultZip.Value = CType(oDR("Zip"), String)
                        End If

                End Select
            End While
        Finally
            ' Finally closes the reader even if a cast inside the loop throws.
            oDR.Close()
        End Try
        oDR = Nothing
    End Sub
    Sub SetCRMAddress()
        ' Picks one of the contact's addresses with AddressTypeID 1, joined to its type, country
        ' and state names. TOP (1) has no ORDER BY, so when the contact has several such
        ' addresses, which one is returned is not fixed. The left joins let a missing country or
        ' state come back as NULL. Under SQL Server's default null concatenation, a NULL first or
        ' last name makes Name NULL.
        strSQL = "SELECT TOP (1) AddressName, FirstName + ' ' + LastName AS [Name], a.AddressTypeID, tbl_VCRMAddressTypes.AddressType, Address1, Address2, City, a.CountryID, tbl_VCRMCountries.CountryName, a.StateID, " &
                 "tbl_VCRMStateProvince.StateName AS [StateName], Zip " &
                 "FROM tbl_VCRMAddresses AS a INNER JOIN tbl_VCRMContact ON a.ParentID = tbl_VCRMContact.ContactID INNER JOIN " &
                 "tbl_VCRMAddressTypes ON a.AddressTypeID = tbl_VCRMAddressTypes.AddressTypeID LEFT OUTER JOIN " &
                 "tbl_VCRMCountries ON a.CountryID = tbl_VCRMCountries.CountryID LEFT OUTER JOIN " &
                 "tbl_VCRMStateProvince ON a.StateID = tbl_VCRMStateProvince.StateID " &
                 "WHERE a.AddressTypeID = 1 AND ParentID = @ParentID"


        Dim oDR As SqlDataReader

        Dim oDB As New SqlDatabase(strConnect)
        Dim oCmd As System.Data.Common.DbCommand = oDB.GetSqlStringCommand(strSQL)
        ' The contact GUID text from hdnContactIDGUID is passed as a parameter rather than built
        ' into the SQL string.
        oDB.AddInParameter(oCmd, "@ParentID", DbType.String, hdnContactIDGUID.Value.ToString)

        oDR = oDB.ExecuteReader(oCmd)

        ' When the contact has no type 1 address, the hidden fields are left as they were.
        If oDR.Read Then

            If Not IsDBNull(oDR("AddressName")) Then
                hdnAddressName.Value = CType(oDR("AddressName"), String)
            Else
                ' Each Else branch blanks its field, so a NULL column never leaves an earlier
                ' value in place.
                hdnAddressName.Value = ""
            End If

            If Not IsDBNull(oDR("Name")) Then
                hdnCRMName.Value = CType(oDR("Name"), String)
            Else
                hdnCRMName.Value = ""
            End If

            If Not IsDBNull(oDR("AddressType")) Then
                hdnAddressType.Value = CType(oDR("AddressType"), String)
            Else
                hdnAddressType.Value = ""
            End If

            If Not IsDBNull(oDR("Address1")) Then
                hdnAddress.Value = CType(oDR("Address1"), String)
            Else
                hdnAddress.Value = ""
            End If

            If Not IsDBNull(oDR("Address2")) Then
                hdnAddress2.Value = CType(oDR("Address2"), String)
            Else
                hdnAddress2.Value = ""
            End If

            If Not IsDBNull(oDR("City")) Then
                hdnCity.Value = CType(oDR("City"), String)
            Else
                hdnCity.Value = ""
            End If

            If Not IsDBNull(oDR("CountryName")) Then
                hdnCountry.Value = CType(oDR("CountryName"), String)
            Else
                hdnCountry.Value = ""
            End If

            If Not IsDBNull(oDR("StateName")) Then
                hdnState.Value = CType(oDR("StateName"), String)
            Else
                hdnState.Value = ""
            End If

            If Not IsDBNull(oDR("Zip")) Then
                hdnZip.Value = CType(oDR("Zip"), String)
            Else
                hdnZip.Value = ""
            End If

        End If
        oDR.Close()
        oDR = Nothing

    End Sub
    ''' <summary>
    ''' For a new quote (ID 0), only the header and footer boxes are cleared, and the other controls
    ''' keep their markup defaults. For a saved quote, its settings are loaded, and if
    ''' GetQuoteSettingDetails returns False, nothing changes.
    ''' </summary>
    Sub CustomSettings()
        Dim PrimaryKeyValue = gQuoteID

        If PrimaryKeyValue = 0 Then
            'if defaults are required
            Me.chkCustomiseHeader.Checked = False
            Me.chkCustomiseFooter.Checked = False
        Else
            ' A saved quote shows its own settings (QuoteSettingDetails).
            Dim oSettings As New QuoteSettingDetails
            oSettings.ConnectionString = strConnect
            oSettings.QuoteID = PrimaryKeyValue
            If oSettings.GetQuoteSettingDetails() Then
                ' The header and footer flags are stored as the strings "1" and "0", matching what
                ' SaveQuote writes. The other flags are Booleans.
                chkCustomiseHeader.Checked = (oSettings.CustomiseHeader = "1")
                chkCustomiseFooter.Checked = (oSettings.CustomiseFooter = "1")
                chkHideAddress.Checked = oSettings.HideAddress
                chkConvertInvoice.Checked = oSettings.ConvertToInvoice
                chkDefaultAddFields.Checked = oSettings.DefaultsEnabled
                ' The currency is selected only if its ID is among the bound items, which avoids
                ' the exception that SelectedValue raises for an unknown value.
                If ddlCurrency.Items.FindByValue(oSettings.CurrencyID.ToString) IsNot Nothing Then ddlCurrency.SelectedValue = oSettings.CurrencyID.ToString
                txtOrganisationNumber.Value = oSettings.OrganizationNumber.ToString
                txtPhone.Value = oSettings.Phone
                txtEmail.Value = oSettings.Email
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the quote's header: its row in tbl_VCRMQuotes (a new one for the contact while the quote has
    ''' no ID), its from (category 1) and to (category 2) addresses, and its settings through
    ''' QuoteSettingDetails. A header image chosen with "Own header image" ticked is kept as the quote's
    ''' image (TypeID 3, footer 4), as ixvadorQuoteImageHandler serves it.
    ''' </summary>
    Sub SaveQuote()
        Dim db As New SqlDatabase(strConnect)
        Dim oCmd As System.Data.Common.DbCommand
        ' With ID 0 the quote row is inserted, and SCOPE_IDENTITY returns the new ID from the same
        ' batch. The update path selects @QuoteID, so both paths give a one-row, one-column result
        ' for the read below.
        If gQuoteID = 0 Then
            oCmd = db.GetSqlStringCommand("INSERT INTO tbl_VCRMQuotes (Name, QuoteStatusID, ContactID, LastUpdated) VALUES (@Name, @QuoteStatusID, @ContactID, GETDATE()); SELECT CAST(SCOPE_IDENTITY() AS int)")
            ' An empty hidden field stores a NULL ContactID. Otherwise the text was written by
            ' Guid.ToString in Page_Load and parses back.
            db.AddInParameter(oCmd, "ContactID", DbType.Guid, If(hdnContactIDGUID.Value = "", CObj(DBNull.Value), New Guid(hdnContactIDGUID.Value)))
        Else
            oCmd = db.GetSqlStringCommand("UPDATE tbl_VCRMQuotes SET Name = @Name, QuoteStatusID = @QuoteStatusID, LastUpdated = GETDATE() WHERE QuoteID = @QuoteID; SELECT @QuoteID")
            db.AddInParameter(oCmd, "QuoteID", DbType.Int32, gQuoteID)
        End If
        db.AddInParameter(oCmd, "Name", DbType.String, txtName.Text)
        ' Val returns 0 for empty or non-numeric text. For example, Val("3") gives 3 and Val("")
        ' gives 0, so an unbound list still saves.
        db.AddInParameter(oCmd, "QuoteStatusID", DbType.Int32, CInt(Val(ddlStatus.SelectedValue)))
        gQuoteID = CInt(db.ExecuteDataSet(oCmd).Tables(0).Rows(0)(0))
        ' Writing the new ID back to hdnQuoteID makes the next save an UPDATE instead of a second
        ' INSERT.
        hdnQuoteID.Value = gQuoteID.ToString

        ' The from and to rows are deleted and then re-inserted, while category 3 default rows are
        ' left untouched. The delete must run first, or each save would add duplicate address
        ' rows.
        oCmd = db.GetSqlStringCommand("DELETE FROM tbl_VCRMQuoteAddresses WHERE QuoteID = @QuoteID AND AddressCategory IN (1, 2)")
        db.AddInParameter(oCmd, "QuoteID", DbType.Int32, gQuoteID)
        db.ExecuteNonQuery(oCmd)
        SaveAddress(db, 1, ddlFromAddressType, txtFromAddressName, txtFromName, txtFromAddress, txtFromAddress2, txtFromCity, selFromCountries, hdnFromStateName.Value, txtFromZip)
        SaveAddress(db, 2, ddlAddressType, txtAddressName, txtCRMName, txtAddress, txtAddress2, txtCity, selCountries, hdnStateName.Value, txtZip)

        ' The settings are saved after the quote row, so they carry the real ID even for a new
        ' quote.
        Dim oSettings As New QuoteSettingDetails
        oSettings.ConnectionString = strConnect
        oSettings.QuoteID = gQuoteID
        oSettings.CustomiseHeader = If(chkCustomiseHeader.Checked, "1", "0")
        oSettings.CustomiseFooter = If(chkCustomiseFooter.Checked, "1", "0")
        oSettings.HideAddress = chkHideAddress.Checked
        oSettings.ConvertToInvoice = chkConvertInvoice.Checked
        oSettings.DefaultsEnabled = chkDefaultAddFields.Checked
        oSettings.CurrencyID = CInt(Val(ddlCurrency.SelectedValue))
        oSettings.OrganizationNumber = CInt(Val(txtOrganisationNumber.Value))
        oSettings.Phone = txtPhone.Value
        oSettings.Email = txtEmail.Value
        oSettings.SetQuoteSettingDetails()

        ' The images are saved last. Each is skipped when its box is unchecked or no file was
        ' posted.
        SaveImage(db, 3, chkCustomiseHeader.Checked, txtHeaderFileName.PostedFile)
        SaveImage(db, 4, chkCustomiseFooter.Checked, txtFooterFileName.PostedFile)
    End Sub

    ''' <summary>
    ''' Inserts one address row for the given category from one set of controls. SaveQuote calls it
    ''' once for the from address and once for the to address.
    ''' </summary>
    Sub SaveAddress(ByVal db As SqlDatabase, ByVal intCategory As Integer, ByVal ddlType As DropDownList, ByVal txtAddressName As TextBox, ByVal txtName As TextBox,
                    ByVal txtAddress1 As TextBox, ByVal txtAddress2 As TextBox, ByVal txtCity As TextBox, ByVal selCountry As HtmlControls.HtmlSelect, ByVal strState As String, ByVal txtZip As TextBox)
        ' Address1 is what this page reads back, Address what the summary prints.
        Dim oCmd = db.GetSqlStringCommand("INSERT INTO tbl_VCRMQuoteAddresses (QuoteID, AddressCategory, AddressTypeID, AddressName, Name, Address, Address1, Address2, City, CountryName, StateName, Zip) " &
                                          "VALUES (@QuoteID, @AddressCategory, @AddressTypeID, @AddressName, @Name, @Address, @Address, @Address2, @City, @CountryName, @StateName, @Zip)")
        db.AddInParameter(oCmd, "QuoteID", DbType.Int32, gQuoteID)
        db.AddInParameter(oCmd, "AddressCategory", DbType.Int32, intCategory)
        ' The placeholder value "0" becomes AddressTypeID 0.
        db.AddInParameter(oCmd, "AddressTypeID", DbType.Int32, CInt(Val(ddlType.SelectedValue)))
        db.AddInParameter(oCmd, "AddressName", DbType.String, txtAddressName.Text)
        db.AddInParameter(oCmd, "Name", DbType.String, txtName.Text)
        db.AddInParameter(oCmd, "Address", DbType.String, txtAddress1.Text)
        db.AddInParameter(oCmd, "Address2", DbType.String, txtAddress2.Text)
        db.AddInParameter(oCmd, "City", DbType.String, txtCity.Text)
        ' The item text is stored, not its value, because SetAddresses matches countries with
        ' FindByText. Index 0, the placeholder, stores an empty name.
        db.AddInParameter(oCmd, "CountryName", DbType.String, If(selCountry.SelectedIndex > 0, selCountry.Items(selCountry.SelectedIndex).Text, ""))
        db.AddInParameter(oCmd, "StateName", DbType.String, strState)
        db.AddInParameter(oCmd, "Zip", DbType.String, txtZip.Text)
        db.ExecuteNonQuery(oCmd)
    End Sub

    ''' <summary>
    ''' Replaces the quote's attachment of the given TypeID with the uploaded file. It does nothing
    ''' when the box is unchecked or no file, or an empty one, was sent.
    ''' </summary>
    Sub SaveImage(ByVal db As SqlDatabase, ByVal intTypeID As Integer, ByVal blnCustomised As Boolean, ByVal oFile As HttpPostedFile)
        If Not blnCustomised OrElse oFile Is Nothing OrElse oFile.ContentLength = 0 Then Exit Sub
        ' A VB array bound is the last index, so a 2048-byte upload gives FileData(2047), which
        ' holds 2048 bytes.
        Dim FileData(oFile.ContentLength - 1) As Byte
        oFile.InputStream.Read(FileData, 0, oFile.ContentLength)
        ' The DELETE and INSERT run as one batch, so each save replaces any earlier attachment of
        ' this quote and type. EnableStatus is fixed at 1.
        Dim oCmd = db.GetSqlStringCommand("DELETE FROM tbl_VCRMQuoteAttachments WHERE QuoteID = @QuoteID AND TypeID = @TypeID; " &
                                          "INSERT INTO tbl_VCRMQuoteAttachments (QuoteID, TypeID, EnableStatus, ContentType, FileName, FileSize, FileObject) VALUES (@QuoteID, @TypeID, 1, @ContentType, @FileName, @FileSize, @FileObject)")
        db.AddInParameter(oCmd, "QuoteID", DbType.Int32, gQuoteID)
        db.AddInParameter(oCmd, "TypeID", DbType.Int32, intTypeID)
        db.AddInParameter(oCmd, "ContentType", DbType.String, oFile.ContentType)
        ' Backslashes are turned into slashes before GetFileName, so a client path such as
        ' C:\img\logo.png is stored as logo.png.
        db.AddInParameter(oCmd, "FileName", DbType.String, IO.Path.GetFileName(oFile.FileName.Replace("\", "/")))
        db.AddInParameter(oCmd, "FileSize", DbType.Int32, oFile.ContentLength)
        db.AddInParameter(oCmd, "FileObject", DbType.Binary, FileData)
        db.ExecuteNonQuery(oCmd)
    End Sub
    ''' <summary>
    ''' The settings row with QuoteID 0 holds the defaults. If several such rows exist, the last one
    ''' read wins, and if none exist, the hidden fields stay empty.
    ''' </summary>
    Sub LoadHiddenDefault()
        'Set Default Fields

        strSQL = "SELECT * FROM tbl_VCRMQuoteSettings WHERE QuoteID = 0"

        Dim oDR As SqlDataReader

        oDR = New SqlDatabase(strConnect).ExecuteReader(System.Data.CommandType.Text, strSQL)

        While oDR.Read
            hdnDefaultCurrencyID.Value = CType(oDR("CurrencyID"), String)
            hdnDefaultOrganisationNumber.Value = CType(oDR("OrganisationNumber"), String)
            hdnDefaultPhone.Value = CType(oDR("Phone"), String)
            hdnDefaultEmail.Value = CType(oDR("Email"), String)

        End While
        oDR.Close()
        oDR = Nothing
    End Sub


End Class
