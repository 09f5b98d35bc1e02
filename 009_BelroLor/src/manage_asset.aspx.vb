' Shows one asset in an edit form on the first request and, on postback, copies the form back into
' an AssetDetails object, saves it and closes the window. Page_Load first checks the module
' license and the user's asset rights, then either fills the form or calls UpdateAsset. To fill
' the form it loads the asset, builds each dropdown through a Set_ method that queries a lookup
' table and preselects the stored ID, and writes the IDs into hidden fields. The postback save
' reads those hidden fields back, so it depends on the first request having written them. The
' fields that UpdateAsset uses are prepared in Page_Load, which therefore has to run before it.
Imports System.Data
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class manage_asset
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared scratch field that each Set_ lookup method overwrites with its own query, so it only
    ''' ever holds the last query that ran.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' Read from application configuration when the page object is built. The date tools and the
    ''' lookup queries use it, while oAsset and oSecurityCheck get oGlobalSettings.ConnectionString
    ''' in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Both IDs stay 0 until Page_Load copies them from global settings. The site ID feeds the
    ''' replication value in UpdateAsset, and the region ID drives date display and the client-side
    ''' date checks.
    ''' </summary>
    Dim intSiteID As Integer = 0
    Dim intRegionID As Integer = 0

    ''' <summary>
    ''' Created in Page_Load rather than here, so UpdateAsset only works after Page_Load has set it
    ''' up and assigned its region.
    ''' </summary>
    Dim oDateFormat As DateFormatTools
    ''' <summary>
    ''' A fresh instance on every request. It is loaded by GetAssetDetails on the first request and
    ''' filled from the form before saving on postback.
    ''' </summary>
    Dim oAsset As New AssetDetails
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim oSecurityCheck As New SecurityCheck

#Region " Web Form Designer Generated Code "

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    ''' <summary>
    ''' Only calls the empty designer method.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request. It enforces the license and permission checks and then branches on
    ''' IsPostBack into either filling the form or saving it.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oAsset.ConnectionString = oGlobalSettings.ConnectionString

        Dim intAssetID As Integer
        Dim blnAssetIsEnabled As Boolean = False
        ' The module counts as enabled only when the key check passes and CheckModule(5) also
        ' returns True. Otherwise the request is redirected, and Response.Redirect with one
        ' argument ends the response, so the code below does not run.
        Dim objAppLicence As New AlreRen.belroLor.Library.ApplicationLicense
        objAppLicence.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If objAppLicence.CheckLicenseKey("") Then
            blnAssetIsEnabled = objAppLicence.CheckModule(5)
        End If
        objAppLicence = Nothing

        If Not blnAssetIsEnabled Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=" & 5)
        End If

        'Get current userid & security class setting as manager
        btnOK.Disabled = True
        ' The OK button starts disabled and is enabled only for an administrator or a user with
        ' CanManageAssets. The postback branch repeats the same test before saving, so the
        ' disabled button is not the only guard.
        If oSecurityCheck.RunCheck Then
            If oSecurityCheck.IsAdministrator Or oSecurityCheck.UserDetails.CanManageAssets Then
                btnOK.Disabled = False
            End If
        End If

        'Establish new objects 

        oDateFormat = New DateFormatTools(strConnect)

        ' Stays 0 when the query string has no numeric assetid or the asset fails to load. That 0
        ' then goes into the hidden ID field and the call frame URL.
        intAssetID = 0

        LiteralTitle.Text = "Manage Asset"


        oDateFormat.Region = intRegionID
        ' Binds the whole page on every request, before the form fields are filled in below.
        Page.DataBind()

        If Not Page.IsPostBack Then 'Load data the first time

            'Extract ID value from query string
            If IsNumeric(Request.QueryString("assetid")) Then
                ' IsNumeric accepts decimals and CInt rounds them, so "12.6" loads asset 13.
                intAssetID = CInt(Request.QueryString("assetid"))
                oAsset.AssetID = intAssetID
                ' If the load fails, only the ID is reset. The Set_ calls and the field copies
                ' below still read whatever values oAsset holds.
                If Not oAsset.GetAssetDetails() Then
                    intAssetID = 0
                End If
            End If

            ' Each dropdown is rebuilt from its lookup table and preselects the asset's stored ID
            ' when that ID is nonzero.
            Set_AssetType(oAsset.AssetTypeID)
            Set_AssetManufacturer(oAsset.AssetManufacturerID)
            Set_AssetStatus(oAsset.AssetStatusID)
            Set_AssetWarrantyType(oAsset.WarrantyTypeID)
            Set_ContactTitle(oAsset.Title)

            txtAssetDisplayID.Text = oAsset.AssetDisplayID
            txtComputerName.Text = oAsset.ComputerName
            txtSerialNumber.Text = oAsset.SerialNumber
            txtModel.Text = oAsset.Model
            txtAssetTag.Text = oAsset.AssetTag
            txtAssetLocation.Text = oAsset.AssetLocation
            txtConfiguration.Text = oAsset.Configuration
            cboxComputer.Checked = oAsset.IsComputer

            ' A time-only literal carries the date January 1 of year 1, which equals an unassigned
            ' Date. Unset dates therefore show as blank rather than as year 1, and the same test
            ' is repeated for every date below.
            If oAsset.PurchaseDate = #12:00:00 AM# Then
                txtPurchaseDate.Text = ""
            Else
                txtPurchaseDate.Text = oDateFormat.DisplayShortFormat(oAsset.PurchaseDate, True)
            End If
            If oAsset.SaleDate = #12:00:00 AM# Then
                txtSaleDate.Text = ""
            Else
                txtSaleDate.Text = oDateFormat.DisplayShortFormat(oAsset.SaleDate, True)
            End If

            ' The format groups thousands and keeps two decimals, for example 1234.5 becomes
            ' "1,234.50" and 0 becomes "0.00". UpdateAsset's IsNumeric and CDbl read that text
            ' back as 1234.5.
            txtPurchasePrice.Text = Format(oAsset.PurchasePrice, "##,##0.00")
            txtSalePrice.Text = Format(oAsset.SalePrice, "##,##0.00")
            txtPurchaseInvoice.Text = oAsset.PurchaseInvoice
            txtSaleInvoice.Text = oAsset.SaleInvoice
            txtCurrentValue.Text = Format(oAsset.CurrentValue, "##,##0.00")
            txtTotalServiceCost.Text = Format(oAsset.TotalServiceCost, "##,##0.00")
            txtTotalDepreciation.Text = Format(oAsset.TotalDepreciation, "##,##0.00")

            If oAsset.WarrantyStartDate = #12:00:00 AM# Then
                txtWarrantyStart.Text = ""
            Else
                txtWarrantyStart.Text = oDateFormat.DisplayShortFormat(oAsset.WarrantyStartDate, True)
            End If
            If oAsset.WarrantyExpiryDate = #12:00:00 AM# Then
                txtWarrantyExpiry.Text = ""
            Else
                txtWarrantyExpiry.Text = oDateFormat.DisplayShortFormat(oAsset.WarrantyExpiryDate, True)
            End If
            cboxWarranty.Checked = oAsset.IsUnderWarranty
            txtWarrantyDetails.Text = oAsset.WarrantyDetails

            txtLeasedFrom.Text = oAsset.LeasedFrom
            txtLeaseSchedule.Text = oAsset.LeaseSchedule
            If oAsset.LeaseStartDate = #12:00:00 AM# Then
                txtLeaseStartDate.Text = ""
            Else
                txtLeaseStartDate.Text = oDateFormat.DisplayShortFormat(oAsset.LeaseStartDate, True)
            End If
            If oAsset.LeaseExpiryDate = #12:00:00 AM# Then
                txtLeaseExpiryDate.Text = ""
            Else
                txtLeaseExpiryDate.Text = oDateFormat.DisplayShortFormat(oAsset.LeaseExpiryDate, True)
            End If

            ' These hidden fields carry the IDs into the postback. UpdateAsset parses several of
            ' them with CInt, so they must hold numeric text.
            txtAssetID.Value = intAssetID.ToString
            txtAssetPID.Value = oAsset.AssetPID.ToString
            txtCompanyID.Value = oAsset.CompanyID
            txtContactID.Value = oAsset.ContactID
            txtCompanyIDGUID.Value = oAsset.CompanyIDGUID
            txtContactIDGUID.Value = oAsset.ContactIDGUID
            txtSupplierID.Value = oAsset.SupplierID
            txtSoldToID.Value = oAsset.SolToID

            txtFirst.Text = oAsset.FirstName
            txtMiddle.Text = oAsset.MiddleName
            txtLast.Text = oAsset.Surname
            txtKnownAs.Text = oAsset.KnownAs
            txtCompany.Text = oAsset.Company
            txtPosition.Text = oAsset.Position
            txtDivision.Text = oAsset.Division
            txtDepartment.Text = oAsset.Department
            txtLocation.Text = oAsset.Location
            txtPhone.Text = oAsset.Phone
            txtFax.Text = oAsset.Fax
            txtMobile.Text = oAsset.Mobile
            txtEmail.Text = oAsset.Email

            txtNotes.Text = oAsset.Notes

            ' Each date box validates on blur using the region's format. The trailing 0 is passed
            ' through unchanged.
            txtPurchaseDate.Attributes.Add("onblur", "return ValidateDate(this, " & intRegionID.ToString & ", 0)")
            txtSaleDate.Attributes.Add("onblur", "return ValidateDate(this, " & intRegionID.ToString & ", 0)")
            txtWarrantyStart.Attributes.Add("onblur", "return ValidateDate(this, " & intRegionID.ToString & ", 0)")
            txtWarrantyExpiry.Attributes.Add("onblur", "return ValidateDate(this, " & intRegionID.ToString & ", 0)")
            txtLeaseStartDate.Attributes.Add("onblur", "return ValidateDate(this, " & intRegionID.ToString & ", 0)")
            txtLeaseExpiryDate.Attributes.Add("onblur", "return ValidateDate(this, " & intRegionID.ToString & ", 0)")
            ' Restricts keystrokes in the money fields to what Check_Nums1 allows.
            txtPurchasePrice.Attributes.Add("onkeypress", "return Check_Nums1(event);")
            txtSalePrice.Attributes.Add("onkeypress", "return Check_Nums1(event);")
            txtCurrentValue.Attributes.Add("onkeypress", "return Check_Nums1(event);")
            txtTotalServiceCost.Attributes.Add("onkeypress", "return Check_Nums1(event);")
            txtTotalDepreciation.Attributes.Add("onkeypress", "return Check_Nums1(event);")

            ' The embedded frame lists calls for this asset ID, which is 0 when no asset was
            ' loaded.
            CallFrame.Attributes.Add("SRC", "call_assets.aspx?assetid=" & intAssetID.ToString())

            'Set custom label values
            lblCustLabel1.Text = oGlobalSettings.SysLabels("SysLabel28")
            ' Label captions come from the global SysLabels collection by key.
            lblCustLabel2.Text = oGlobalSettings.SysLabels("SysLabel29")
            lblCustLabel3.Text = oGlobalSettings.SysLabels("SysLabel30")


        Else

            'Extract ID value from hidden textbox 
            If oSecurityCheck.RunCheck() Then
                ' The save only runs when the same permission test passes again and the hidden
                ' asset ID is numeric.
                If oSecurityCheck.IsAdministrator Or oSecurityCheck.UserDetails.CanManageAssets Then
                    If IsNumeric(txtAssetID.Value) Then
                        UpdateAsset()
                    End If
                End If
            End If

            ' Reached on every postback, whether or not the save ran.
            Dim ocUtils As New ClientUtils
            ocUtils.CloseThisWindow(Me)

        End If

    End Sub

    ''' <summary>
    ''' Copies every form field into oAsset and persists it with one SetAssetDetails call. It relies
    ''' on oDateFormat and intSiteID having been set up by Page_Load earlier in the same request.
    ''' </summary>
    Sub UpdateAsset()

        oAsset.SiteID = intSiteID
        ' The ^ operator yields a power of two for the site, so site 3 gives 8 and site 0 gives 1.
        oAsset.SysReplication = 2 ^ intSiteID

        ' CInt on the hidden and list values assumes numeric text. The first request writes the
        ' hidden IDs, and every list entry, including the "{ Select Below }" entry (value "0"),
        ' has a numeric value.
        oAsset.AssetID = CInt(txtAssetID.Value)
        oAsset.AssetPID = CInt(txtAssetPID.Value)
        oAsset.AssetDisplayID = txtAssetDisplayID.Text
        oAsset.AssetManufacturerID = CInt(lstManufacturer.Value)
        oAsset.AssetStatusID = CInt(lstAssetStatus.Value)
        oAsset.AssetTypeID = CInt(lstAssetType.Value)
        oAsset.Supplier = lstSupplier.Value
        oAsset.SupplierID = CInt(txtSupplierID.Value)
        oAsset.SoldTo = lstSoldTo.Value
        oAsset.SolToID = CInt(txtSoldToID.Value)

        oAsset.IsComputer = cboxComputer.Checked
        oAsset.ComputerName = txtComputerName.Text
        oAsset.SerialNumber = txtSerialNumber.Text
        oAsset.Model = txtModel.Text
        oAsset.AssetTag = txtAssetTag.Text
        oAsset.AssetLocation = txtAssetLocation.Text
        oAsset.Configuration = txtConfiguration.Text

        ' The entered text is first converted by CorrectFormat from the region's display format.
        ' Text that is empty or still not a valid date leaves the property unassigned instead of
        ' raising an error.
        If IsDate(oDateFormat.CorrectFormat(txtPurchaseDate.Text, True)) Then oAsset.PurchaseDate = CDate(oDateFormat.CorrectFormat(txtPurchaseDate.Text, True))
        If IsDate(oDateFormat.CorrectFormat(txtSaleDate.Text, True)) Then oAsset.SaleDate = CDate(oDateFormat.CorrectFormat(txtSaleDate.Text, True))

        ' Empty or non-numeric text is stored as 0.0, and the same rule applies to the other money
        ' fields below.
        If IsNumeric(txtPurchasePrice.Text) Then
            oAsset.PurchasePrice = CDbl(txtPurchasePrice.Text)
        Else
            oAsset.PurchasePrice = 0.0
        End If
        If IsNumeric(txtSalePrice.Text) Then
            oAsset.SalePrice = CDbl(txtSalePrice.Text)
        Else
            oAsset.SalePrice = 0.0
        End If
        oAsset.PurchaseInvoice = txtPurchaseInvoice.Text
        oAsset.SaleInvoice = txtSaleInvoice.Text

        If IsNumeric(txtCurrentValue.Text) Then
            oAsset.CurrentValue = CDbl(txtCurrentValue.Text)
        Else
            oAsset.CurrentValue = 0.0
        End If
        If IsNumeric(txtTotalServiceCost.Text) Then
            oAsset.TotalServiceCost = CDbl(txtTotalServiceCost.Text)
        Else
            oAsset.TotalServiceCost = 0.0
        End If
        If IsNumeric(txtTotalDepreciation.Text) Then
            oAsset.TotalDepreciation = CDbl(txtTotalDepreciation.Text)
        Else
            oAsset.TotalDepreciation = 0.0
        End If

        ' An unselected list gives WarrantyTypeID 0 because the placeholder's value is "0".
        oAsset.WarrantyTypeID = CInt(lstWarrantyType.Value)
        oAsset.IsUnderWarranty = cboxWarranty.Checked
        If IsDate(oDateFormat.CorrectFormat(txtWarrantyStart.Text, True)) Then oAsset.WarrantyStartDate = CDate(oDateFormat.CorrectFormat(txtWarrantyStart.Text, True))
        If IsDate(oDateFormat.CorrectFormat(txtWarrantyExpiry.Text, True)) Then oAsset.WarrantyExpiryDate = CDate(oDateFormat.CorrectFormat(txtWarrantyExpiry.Text, True))
        oAsset.WarrantyDetails = txtWarrantyDetails.Text

        If IsDate(oDateFormat.CorrectFormat(txtLeaseStartDate.Text, True)) Then oAsset.LeaseStartDate = CDate(oDateFormat.CorrectFormat(txtLeaseStartDate.Text, True))
        If IsDate(oDateFormat.CorrectFormat(txtLeaseExpiryDate.Text, True)) Then oAsset.LeaseExpiryDate = CDate(oDateFormat.CorrectFormat(txtLeaseExpiryDate.Text, True))
        oAsset.LeasedFrom = txtLeasedFrom.Text
        oAsset.LeaseSchedule = txtLeaseSchedule.Text

        ' The placeholder's value is "", so leaving the title unselected stores an empty title.
        oAsset.Title = lstTitle.SelectedItem.Value
        oAsset.Company = txtCompany.Text
        ' Company and contact links come only from the hidden fields, not from the visible company
        ' text.
        oAsset.CompanyID = CInt(txtCompanyID.Value)
        oAsset.ContactID = CInt(txtContactID.Value)
        oAsset.CompanyIDGUID = txtCompanyIDGUID.Value
        oAsset.ContactIDGUID = txtContactIDGUID.Value

        oAsset.FirstName = txtFirst.Text
        oAsset.MiddleName = txtMiddle.Text
        oAsset.Surname = txtLast.Text
        oAsset.KnownAs = txtKnownAs.Text
        oAsset.Position = txtPosition.Text
        oAsset.Division = txtDivision.Text
        oAsset.Department = txtDepartment.Text
        oAsset.Location = txtLocation.Text
        oAsset.Phone = txtPhone.Text
        oAsset.Fax = txtFax.Text
        oAsset.Mobile = txtMobile.Text
        oAsset.Email = txtEmail.Text
        oAsset.Notes = txtNotes.Text

        ' Called once, after every property has been assigned from the form.
        oAsset.SetAssetDetails()

    End Sub

    ''' <summary>
    ''' Fills the asset type dropdown from tbl_AssetTypes in alphabetical order and selects
    ''' intListValue if it exists. For example, if value 4 is the third row, it ends up at index 3
    ''' after the placeholder is inserted.
    ''' </summary>
    Sub Set_AssetType(ByVal intListValue As Integer)

        Dim oData As New SqlDatabase(strConnect)
        Dim intPosition As Integer
        Dim oDataSet As New DataSet

        strSQL = "SELECT AssetTypeID, AssetType From tbl_AssetTypes ORDER BY AssetType"
        oDataSet = oData.ExecuteDataSet(CommandType.Text, strSQL)

        lstAssetType.DataSource = oDataSet.Tables(0).DefaultView
        lstAssetType.DataValueField = "AssetTypeID"
        lstAssetType.DataTextField = "AssetType"
        lstAssetType.DataBind()

        ' The placeholder is inserted after DataBind because binding replaces the item list.
        ' Inserting it at index 0 shifts every bound row down by one.
        lstAssetType.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            ' FindByValue returns Nothing when the ID is not listed, and IndexOf then gives -1, so
            ' an unknown ID leaves the placeholder selected.
            intPosition = lstAssetType.Items.IndexOf(lstAssetType.Items.FindByValue(intListValue.ToString))
            If intPosition <> -1 Then
                lstAssetType.SelectedIndex = intPosition
            End If
        End If

        ' The dataset is released once the list holds its own items.
        oDataSet.Dispose()
        oDataSet = Nothing

    End Sub

    ''' <summary>
    ''' Same pattern as Set_AssetType, using the manufacturer lookup table and lstManufacturer.
    ''' </summary>
    Sub Set_AssetManufacturer(ByVal intListValue As Integer)

        Dim oData As New SqlDatabase(strConnect)
        Dim intPosition As Integer
        Dim oDataSet As New DataSet

        strSQL = "SELECT AssetManufacturerID, AssetManufacturer From tbl_AssetManufacturer ORDER BY AssetManufacturer"
        oDataSet = oData.ExecuteDataSet(CommandType.Text, strSQL)

        lstManufacturer.DataSource = oDataSet.Tables(0).DefaultView
        lstManufacturer.DataValueField = "AssetManufacturerID"
        lstManufacturer.DataTextField = "AssetManufacturer"
        lstManufacturer.DataBind()

        lstManufacturer.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            intPosition = lstManufacturer.Items.IndexOf(lstManufacturer.Items.FindByValue(intListValue.ToString))
            If intPosition <> -1 Then
                lstManufacturer.SelectedIndex = intPosition
            End If
        End If

        oDataSet.Dispose()
        oDataSet = Nothing

    End Sub

    ''' <summary>
    ''' Same pattern as Set_AssetType, using the status lookup table and lstAssetStatus.
    ''' </summary>
    Sub Set_AssetStatus(ByVal intListValue As Integer)

        Dim oData As New SqlDatabase(strConnect)
        Dim intPosition As Integer
        Dim oDataSet As New DataSet

        strSQL = "SELECT AssetStatusID, AssetStatus From tbl_AssetStatus ORDER BY AssetStatus"
        oDataSet = oData.ExecuteDataSet(CommandType.Text, strSQL)

        lstAssetStatus.DataSource = oDataSet.Tables(0).DefaultView
        lstAssetStatus.DataValueField = "AssetStatusID"
        lstAssetStatus.DataTextField = "AssetStatus"
        lstAssetStatus.DataBind()

        lstAssetStatus.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            intPosition = lstAssetStatus.Items.IndexOf(lstAssetStatus.Items.FindByValue(intListValue.ToString))
            If intPosition <> -1 Then
                lstAssetStatus.SelectedIndex = intPosition
            End If
        End If

        oDataSet.Dispose()
        oDataSet = Nothing

    End Sub

    ''' <summary>
    ''' Same pattern as Set_AssetType, using the warranty type lookup table and lstWarrantyType.
    ''' </summary>
    Sub Set_AssetWarrantyType(ByVal intListValue As Integer)

        Dim oData As New SqlDatabase(strConnect)
        Dim intPosition As Integer
        Dim oDataSet As New DataSet

        strSQL = "SELECT WarrantyTypeID, WarrantyType From tbl_AssetWarrantyTypes ORDER BY WarrantyType"
        oDataSet = oData.ExecuteDataSet(CommandType.Text, strSQL)

        lstWarrantyType.DataSource = oDataSet.Tables(0).DefaultView
        lstWarrantyType.DataValueField = "WarrantyTypeID"
        lstWarrantyType.DataTextField = "WarrantyType"
        lstWarrantyType.DataBind()

        lstWarrantyType.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then
            intPosition = lstWarrantyType.Items.IndexOf(lstWarrantyType.Items.FindByValue(intListValue.ToString))
            If intPosition <> -1 Then
                lstWarrantyType.SelectedIndex = intPosition
            End If
        End If

        oDataSet.Dispose()
        oDataSet = Nothing

    End Sub

    ''' <summary>
    ''' Builds a fixed title list with a placeholder whose value is "" and selects the stored title.
    ''' Items are added rather than replaced, so the list would repeat if this ran twice in one
    ''' request, and Page_Load calls it only on the first request.
    ''' </summary>
    Sub Set_ContactTitle(ByVal strUserTitle As String)

        lstTitle.Items.Add(New ListItem("{ Select Below }", ""))
        lstTitle.Items.Add(New ListItem("Dr", "Dr"))
        lstTitle.Items.Add(New ListItem("Miss", "Miss"))
        lstTitle.Items.Add(New ListItem("Mr", "Mr"))
        lstTitle.Items.Add(New ListItem("Mrs", "Mrs"))
        lstTitle.Items.Add(New ListItem("Ms", "Ms"))
        lstTitle.Items.Add(New ListItem("Prof", "Prof"))

        lstTitle.DataBind()
        If strUserTitle <> "" Then
            ' The match is by display text, which equals the value for every entry here. A title
            ' outside the list, such as "Sir", leaves the placeholder selected.
            Dim intPosition As Integer = lstTitle.Items.IndexOf(lstTitle.Items.FindByText(strUserTitle))
            If intPosition <> -1 Then
                lstTitle.SelectedIndex = intPosition
            End If
        End If

    End Sub


End Class
