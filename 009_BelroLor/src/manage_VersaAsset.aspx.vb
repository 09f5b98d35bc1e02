' Serves the edit form for a single asset record: on the first request it reads the asset ID or a
' new asset type from the query string, loads the shared asset details object and fills the form,
' and on a postback it copies the form back into that object and saves it. Each asset type maps to
' a module type, which decides which user control is loaded into divAssetModule, how its
' type-specific details are shown and whether they are saved afterwards. Page_Init must create
' that control on every request, keyed by the module type carried in the hidden txtModuleTypeID
' field, before Page_Load reads or writes its fields. Page fields such as intAssetID,
' intNewAssetTypeID and the details object carry state from Init to Load and into UpdateAsset
' within one request, while hidden fields carry the asset ID, temporary attachment ID and contact
' IDs across postbacks.
Imports System.ComponentModel
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library


Public Class manage_VersaAsset
    Inherits System.Web.UI.Page

#Region "Global Variables"
    ''' <summary>
    ''' Scratch SQL text reused by every query-building method, so its value only means something
    ''' right after the method that set it.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Asset database connection string taken from the global settings in Page_Init and handed to
    ''' every helper and details object that reads or writes the asset tables.
    ''' </summary>
    Dim strConnect As String = String.Empty

    ''' <summary>
    ''' Site number, used both as the record's SiteID and as the exponent of its replication bit in
    ''' UpdateAsset.
    ''' </summary>
    Dim intSiteID As Integer = 0
    ''' <summary>
    ''' Region code passed to the date formatter and embedded in the client-side ValidateDate call
    ''' of each date box.
    ''' </summary>
    Dim intRegionID As Integer = 0
    ''' <summary>
    ''' The warranty notification flag and template ID are only copied into hidden fields in
    ''' Page_Load; nothing else on the server side of this page reads them.
    ''' </summary>
    Dim intWarrantyNotification As Integer = 0
    Dim intWarrantyNotificationTemplateID As Integer = 0
    ''' <summary>
    ''' Current asset ID for this request; 0 means the record does not exist yet, and UpdateAsset
    ''' replaces 0 with a newly issued ID.
    ''' </summary>
    Dim intAssetID As Integer
    Dim intAssetTypeID As Integer
    ''' <summary>
    ''' Asset type requested for a new asset, read from the query string in Page_Init and used by
    ''' Page_Load when no existing record loads.
    ''' </summary>
    Dim intNewAssetTypeID As Integer
    ''' <summary>
    ''' ID under which attachments of an unsaved asset are stored until the first save moves them to
    ''' the real asset ID.
    ''' </summary>
    Dim intTempAttachmentID As Integer

    ''' <summary>
    ''' Region-aware date formatter, created in Page_Init because it needs the connection string.
    ''' </summary>
    Dim oDateFormat As DateFormatTools
    ''' <summary>
    ''' Shared details object: loaded in Page_Init and again in Page_Load on a first request, filled
    ''' from the form in UpdateAsset on a postback, and read for the hidden fields at the end of
    ''' Page_Load.
    ''' </summary>
    Dim oVersaAssetDetails As New AlreRen.belroLor.Library.VersaAssetDetails
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim oSystemTools As New AlreRen.belroLor.Library.SystemTools
    Dim oSystemWebTools As New SystemWebTools
    ''' <summary>
    ''' Security check shared by the permission tests in Page_Load and by UpdateAsset, which passes
    ''' its UserID to the audit log.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
#End Region


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    ''' <summary>
    ''' Runs before view state and posted values are applied, which is why the module user control
    ''' is created here: a dynamically added control has to exist again on every postback for its
    ''' posted values to be restored. The module type comes from the loaded asset, from the asset
    ''' type in the query string for a new asset, or from the hidden field on a postback; 0 means no
    ''' module control.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        ' Global settings supply the connection string and the region, site and warranty
        ' notification values copied into the fields used later in Page_Load and UpdateAsset.
        strConnect = oGlobalSettings.VersaAssetsDSN
        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        intWarrantyNotification = oGlobalSettings.WarrantyNotification
        intWarrantyNotificationTemplateID = oGlobalSettings.WarrantyNotificationTemplateID

        Dim intAssetModuleID As Integer = 0

        ' Every helper must receive the connection string before any of its queries run, so these
        ' assignments come before the query-string handling below.
        oSystemTools.ConnectionString = strConnect
        oSystemWebTools.ConnectionString = strConnect
        oVersaAssetDetails.ConnectionString = strConnect

        ' The formatter's region is set later in Page_Load, before any date is shown or parsed.
        oDateFormat = New DateFormatTools(strConnect)

        If Not Page.IsPostBack Then
            ' An asset ID of 0 in the query string signals a new asset, whose module type is
            ' looked up from the assettypeid parameter instead; a non-numeric or absent assetid
            ' leaves the module type at 0.
            If IsNumeric(Request.QueryString("assetid")) Then
                intAssetID = CInt(Request.QueryString("assetid"))
                If intAssetID <> 0 Then
                    oVersaAssetDetails.AssetID = intAssetID
                    ' If the record cannot be loaded the ID drops back to 0 and the module type
                    ' stays 0, so no module control is added.
                    If Not oVersaAssetDetails.GetAssetDetails() Then
                        intAssetID = 0
                    Else
                        ' For a loaded asset the module type comes from its own details record
                        ' rather than from a separate asset type lookup.
                        intAssetModuleID = oVersaAssetDetails.ModuleTypeID
                    End If
                Else
                    If IsNumeric(Request.QueryString("assettypeid")) Then
                        intNewAssetTypeID = CInt(Request.QueryString("assettypeid"))
                        ' Example: assetid=0&assettypeid=12 looks up the ModuleTypeID stored for
                        ' asset type 12; if that row is missing or its column is null, the result
                        ' is 0.
                        intAssetModuleID = Get_ModuleTypeID(intNewAssetTypeID)
                    End If
                End If
            End If
        Else
            ' On a postback the module type comes back from the hidden field written below, so the
            ' same control is rebuilt as on the first request; anything non-numeric gives 0.
            If IsNumeric(Request.Form("txtModuleTypeID")) Then
                intAssetModuleID = CInt(Request.Form("txtModuleTypeID"))
            Else
                intAssetModuleID = 0
            End If
        End If

        'Add asset module control to page
        AddAssetModuleControl(intAssetModuleID)
        ' Writing the module type into the hidden field is what lets the next postback and
        ' UpdateAsset know which control and which save routine apply.
        txtModuleTypeID.Value = intAssetModuleID.ToString

        'Set details into asset module control
        Select Case intAssetModuleID
            Case 1 'VersaAsset_SMS_PC
                Dim oVersaAssetSpecificDetails As New VersaAsset_SMS_PC_Details
                oVersaAssetSpecificDetails.ConnectionString = strConnect
                oVersaAssetSpecificDetails.MachineID = oVersaAssetDetails.SMSID
                oVersaAssetSpecificDetails.Get_Details()
                Display_VersaAsset_SMS_PC_Details(oVersaAssetSpecificDetails)
            Case 2 'VersaAsset_General
                Dim oVersaAssetSpecificDetails As New VersaAsset_General_Details
                oVersaAssetSpecificDetails.ConnectionString = strConnect
                oVersaAssetSpecificDetails.AssetID = oVersaAssetDetails.AssetID
                oVersaAssetSpecificDetails.Get_Details()
                Display_VersaAsset_General_Details(oVersaAssetSpecificDetails)
            Case 3 'VersaAsset_Mobile_Phone
                Dim oVersaAssetSpecificDetails As New VersaAsset_Mobile_Phone_Details
                oVersaAssetSpecificDetails.ConnectionString = strConnect
                oVersaAssetSpecificDetails.AssetID = oVersaAssetDetails.AssetID
                oVersaAssetSpecificDetails.Get_Details()
                Display_VersaAsset_Mobile_Phone_Details(oVersaAssetSpecificDetails)
            Case 4 'VersaAsset_SNMP_Printer
                Dim oVersaAssetSpecificDetails As New VersaAsset_SNMP_Printer_Details
                oVersaAssetSpecificDetails.ConnectionString = strConnect
                oVersaAssetSpecificDetails.AssetID = oVersaAssetDetails.AssetID
                oVersaAssetSpecificDetails.Get_Details()
                Display_VersaAsset_SNMP_Printer_Details(oVersaAssetSpecificDetails)
            Case 5 'VersaAsset_SMS_Software
                Dim oVersaAssetSpecificDetails As New VersaAsset_SMS_Software_Details
                oVersaAssetSpecificDetails.ConnectionString = strConnect
                oVersaAssetSpecificDetails.AssetID = oVersaAssetDetails.AssetID
                oVersaAssetSpecificDetails.ProductID = oVersaAssetDetails.SMSID
                oVersaAssetSpecificDetails.Get_Details()
                Display_VersaAsset_SMS_Software_Details(oVersaAssetSpecificDetails)
            Case 6 'VersaAsset_SMS_Software_Group
                Dim oVersaAssetSpecificDetails As New VersaAsset_SMS_Software_Group_Details
                oVersaAssetSpecificDetails.ConnectionString = strConnect
                oVersaAssetSpecificDetails.AssetID = oVersaAssetDetails.AssetID
                oVersaAssetSpecificDetails.ProductID = oVersaAssetDetails.SMSID
                oVersaAssetSpecificDetails.Get_Details()
                Display_VersaAsset_SMS_Software_Group_Details(oVersaAssetSpecificDetails)
            Case 7
                Dim oVersaAssetSpecificDetails As New VersaAsset_Agent_PC_Details
                oVersaAssetSpecificDetails.ConnectionString = strConnect
                oVersaAssetSpecificDetails.AssetID = oVersaAssetDetails.AssetID
                oVersaAssetSpecificDetails.Get_Details()
                Display_VersaAsset_Agent_PC_Details(oVersaAssetSpecificDetails)
            Case 8
                Dim oVersaAssetSpecificDetails As New VersaAsset_Agent_Software_Details
                oVersaAssetSpecificDetails.ConnectionString = strConnect
                oVersaAssetSpecificDetails.AssetID = oVersaAssetDetails.AssetID
                oVersaAssetSpecificDetails.Get_Details()
                Display_VersaAsset_Agent_Software_Details(oVersaAssetSpecificDetails)
            Case Else
                ' Module type 0, or any value outside 1 to 8, has no control loaded, so nothing
                ' type-specific is displayed and Init ends here.
                Exit Sub
        End Select

    End Sub

#End Region

    ''' <summary>
    ''' Order matters here: licence check and redirect first, then the state of the OK button, then
    ''' the hidden settings and data binding, and only then either the form fill on a first request
    ''' or the save on a postback.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intSaveMode As Integer = 0
        ' Clone mode is decided only on a first request; on a postback it stays False, so the
        ' contact IDs written at the end come from the details object.
        Dim blnCloneMode As Boolean = False


#Region "License Check - Start Module"

        ' The security check uses the general settings connection string rather than the asset
        ' database string.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        ' Check the module is licensed
        Dim blnLicenseOK As Boolean = False
        Dim objLicense As New ApplicationLicense
        objLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' Module 5 must be enabled under a valid licence key; otherwise the user is redirected to
        ' the licence restriction page with the same module number, and Response.Redirect ends the
        ' response so the rest of the page does not run.
        If objLicense.CheckLicenseKey("") = True Then
            blnLicenseOK = objLicense.CheckModule(5)
        End If
        objLicense = Nothing

        If blnLicenseOK = False Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=5")
        End If

#End Region

        ' The OK button starts disabled and is enabled only when the security check passes and the
        ' user has the asset management right; the postback branch below applies the same test
        ' before saving.
        btnOK.Disabled = True
        If oSecurityCheck.RunCheck = True Then
            If oSecurityCheck.UserDetails.CanManageAssets = True Then
                btnOK.Disabled = False
            End If
        End If

        ' Clears the ID Init may have set; it is recomputed from the query string on a first
        ' request or by UpdateAsset on a postback, and the value left at the end is what goes back
        ' into the hidden asset ID field.
        intAssetID = 0

        ' Hidden fields hand the region and warranty notification settings to the page; the region
        ' is also set on the date formatter before any date below is formatted or parsed.
        oDateFormat.Region = intRegionID
        hdnRegionID.Value = intRegionID.ToString
        hdnRegionID.DataBind()
        hdnWarrantyNotification.Value = intWarrantyNotification.ToString
        hdnWarrantyNotification.DataBind()
        hdnWarrantyNotificationTemplateID.Value = intWarrantyNotificationTemplateID.ToString
        hdnWarrantyNotificationTemplateID.DataBind()

        Page.DataBind()

        If Not Page.IsPostBack Then

            'Check whether in clone mode
            If IsNumeric(Request.QueryString("mode")) Then
                If CInt(Request.QueryString("mode")) = 1 Then
                    blnCloneMode = True
                End If
            End If

            'Load the details for the asset
            If IsNumeric(Request.QueryString("assetid")) Then
                ' The ID is read again from the query string because it was reset above, and the
                ' asset details are loaded a second time here after Init's load.
                intAssetID = CInt(Request.QueryString("assetid"))
                oVersaAssetDetails.AssetID = intAssetID
                intAssetTypeID = oVersaAssetDetails.AssetTypeID
                ' If the record cannot be loaded the page falls back to a new asset of the type
                ' given in the query string (intNewAssetTypeID from Init, 0 when none was given),
                ' and the notification button is disabled since there is no saved record to notify
                ' about.
                If Not oVersaAssetDetails.GetAssetDetails() Then
                    intAssetID = 0
                    intAssetTypeID = intNewAssetTypeID
                    'Disable notification button
                    btnNotification.Disabled = True
                Else
                    ' Cloning keeps all loaded values in the details object but zeroes the ID, so
                    ' the form posts back as a new record.
                    If blnCloneMode = True Then
                        intAssetID = 0
                        'Disable notification button
                        btnNotification.Disabled = True
                    End If
                End If
            End If

            'If this is a new asset we need to get a temp asset attachment ID
            If intAssetID = 0 Then
                ' This local SystemTools shadows the page field and uses the application
                ' configuration connection string instead of the asset one.
                Dim oSystemTools As New AlreRen.belroLor.Library.SystemTools
                oSystemTools.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
                intTempAttachmentID = oSystemTools.Get_TempAttachmentCount
                oSystemTools = Nothing
                txtTempAttID.Value = intTempAttachmentID.ToString
            End If

            'Set the screen title
            If intAssetID <> 0 Then
                LiteralTitle.Text = "Manage Asset [ Asset # " & intAssetID.ToString & " ]"
            Else
                LiteralTitle.Text = "New Asset"
                If blnCloneMode = True Then
                    LiteralTitle.Text = "New Asset - Clone"
                End If
            End If

            ' Each list is filled from its lookup table with the loaded value preselected; for a
            ' new asset the details object was not loaded, so whatever values it holds are used
            ' for the preselection.
            Set_AssetType(intAssetTypeID)
            lstAssetType.Disabled = True 'No longer allow asset type to be changed on existing asset because each asset type has different fields reqd
            Set_AssetManufacturer(oVersaAssetDetails.AssetManufacturerID)
            Set_AssetStatus(oVersaAssetDetails.AssetStatusID)
            Set_AssetWarrantyType(oVersaAssetDetails.WarrantyTypeID)
            Set_Quantity(oVersaAssetDetails.Quantity)
            Set_AssetSupplier(oVersaAssetDetails.SupplierID)
            Set_AssetSoldTo(oVersaAssetDetails.SoldToID)
            Set_ContactTitle(oVersaAssetDetails.Title)

            'Asset
            txtAssetDisplayID.Text = oVersaAssetDetails.AssetDisplayID
            txtSerialNumber.Text = oVersaAssetDetails.SerialNumber
            txtModel.Text = oVersaAssetDetails.Model
            txtAssetTag.Text = oVersaAssetDetails.AssetTag
            txtComputerName.Text = oVersaAssetDetails.ComputerName
            chkIsComputer.Checked = oVersaAssetDetails.IsComputer

            txtAssetLocation.Text = oVersaAssetDetails.AssetLocation
            txtConfiguration.Text = oVersaAssetDetails.Configuration

            ' The VB literal #12:00:00 AM# is the default Date value, midnight on 1 January of
            ' year 1, which marks a date that was never set, so it is shown as an empty box
            ' instead; the same test guards every date below.
            If oVersaAssetDetails.PurchaseDate = #12:00:00 AM# Then
                txtPurchaseDate.Text = ""
            Else
                txtPurchaseDate.Text = oDateFormat.DisplayShortFormat(oVersaAssetDetails.PurchaseDate, True)
            End If

            If oVersaAssetDetails.SaleDate = #12:00:00 AM# Then
                txtSaleDate.Text = ""
            Else
                txtSaleDate.Text = oDateFormat.DisplayShortFormat(oVersaAssetDetails.SaleDate, True)
            End If

            ' Money values use the pattern ##,##0.00, so 1234.5 shows as 1,234.50 and 0 shows as
            ' 0.00, with group and decimal separators taken from the current culture.
            txtPurchasePrice.Text = Format(oVersaAssetDetails.PurchasePrice, "##,##0.00")
            txtSalePrice.Text = Format(oVersaAssetDetails.SalePrice, "##,##0.00")

            txtPurchaseInvoice.Text = oVersaAssetDetails.PurchaseInvoice
            txtSaleInvoice.Text = oVersaAssetDetails.SaleInvoice

            txtCurrentValue.Text = Format(oVersaAssetDetails.CurrentValue, "##,##0.00")
            txtTotalServiceCost.Text = Format(oVersaAssetDetails.TotalServiceCost, "##,##0.00")
            txtTotalDepreciation.Text = Format(oVersaAssetDetails.TotalDepreciation, "##,##0.00")

            If oVersaAssetDetails.WarrantyStartDate = #12:00:00 AM# Then
                txtWarrantyStart.Text = ""
            Else
                txtWarrantyStart.Text = oDateFormat.DisplayShortFormat(oVersaAssetDetails.WarrantyStartDate, True)
            End If

            If oVersaAssetDetails.WarrantyExpiryDate = #12:00:00 AM# Then
                txtWarrantyExpiry.Text = ""
            Else
                txtWarrantyExpiry.Text = oDateFormat.DisplayShortFormat(oVersaAssetDetails.WarrantyExpiryDate, True)
            End If

            cboxWarranty.Checked = oVersaAssetDetails.IsUnderWarranty
            txtWarrantyDetails.Text = oVersaAssetDetails.WarrantyDetails

            txtLeasedFrom.Text = oVersaAssetDetails.LeasedFrom
            txtLeaseSchedule.Text = oVersaAssetDetails.LeaseSchedule

            If oVersaAssetDetails.LeaseStartDate = #12:00:00 AM# Then
                txtLeaseStartDate.Text = ""
            Else
                txtLeaseStartDate.Text = oDateFormat.DisplayShortFormat(oVersaAssetDetails.LeaseStartDate, True)
            End If

            If oVersaAssetDetails.LeaseExpiryDate = #12:00:00 AM# Then
                txtLeaseExpiryDate.Text = ""
            Else
                txtLeaseExpiryDate.Text = oDateFormat.DisplayShortFormat(oVersaAssetDetails.LeaseExpiryDate, True)
            End If

            ' In clone mode the contact fields stay empty and, further down, the contact and
            ' company IDs are written as 0, so the clone is not tied to the original's contact.
            If blnCloneMode = False Then
                'Contact
                txtFirst.Text = oVersaAssetDetails.FirstName
                txtMiddle.Text = oVersaAssetDetails.MiddleName
                txtLast.Text = oVersaAssetDetails.Surname
                txtKnownAs.Text = oVersaAssetDetails.KnownAs
                txtCompany.Text = oVersaAssetDetails.Company
                txtPosition.Text = oVersaAssetDetails.Position
                txtDivision.Text = oVersaAssetDetails.Org1
                txtDepartment.Text = oVersaAssetDetails.Org2
                txtLocation.Text = oVersaAssetDetails.Location
                txtPhone.Text = oVersaAssetDetails.Phone
                txtExtension.Text = oVersaAssetDetails.Extension
                txtFax.Text = oVersaAssetDetails.Fax
                txtMobile.Text = oVersaAssetDetails.Mobile
                txtEmail.Text = oVersaAssetDetails.Email
            End If

            txtNotes.Text = oVersaAssetDetails.Notes

            'Attributes
            'The CalendarExtender is not suitable here because it will not handle the different date formats to validate the entry before it checks for a match
            txtPurchaseDate.Attributes.Add("onblur", "return ValidateDate(this, " & intRegionID.ToString & ", 0)")
            txtSaleDate.Attributes.Add("onblur", "return ValidateDate(this, " & intRegionID.ToString & ", 0)")
            txtWarrantyStart.Attributes.Add("onblur", "return ValidateDate(this, " & intRegionID.ToString & ", 0)")
            txtWarrantyExpiry.Attributes.Add("onblur", "return ValidateDate(this, " & intRegionID.ToString & ", 0)")
            txtLeaseStartDate.Attributes.Add("onblur", "return ValidateDate(this, " & intRegionID.ToString & ", 0)")
            txtLeaseExpiryDate.Attributes.Add("onblur", "return ValidateDate(this, " & intRegionID.ToString & ", 0)")

            'Numeric only allowed
            txtPurchasePrice.Attributes.Add("onkeypress", "return Check_Nums1(event);")
            txtSalePrice.Attributes.Add("onkeypress", "return Check_Nums1(event);")
            txtCurrentValue.Attributes.Add("onkeypress", "return Check_Nums1(event);")
            txtTotalServiceCost.Attributes.Add("onkeypress", "return Check_Nums1(event);")
            txtTotalDepreciation.Attributes.Add("onkeypress", "return Check_Nums1(event);")

            ' Three labels take their text from customisable system labels looked up by key in the
            ' global settings.
            lblCustLabel1.Text = oGlobalSettings.SysLabels("SysLabel28")
            lblCustLabel2.Text = oGlobalSettings.SysLabels("SysLabel29")
            lblCustLabel3.Text = oGlobalSettings.SysLabels("SysLabel30")

        Else
            ' The save mode arrives with the post; an empty or non-numeric value leaves it at 0.
            If IsNumeric(hdnSaveMode.Value) Then
                intSaveMode = CInt(hdnSaveMode.Value)
            End If

            ' The save repeats the permission test rather than relying on the disabled OK button,
            ' and the title then shows the ID UpdateAsset settled on, which for a new record is
            ' the freshly issued one.
            If oSecurityCheck.RunCheck = True Then
                If oSecurityCheck.UserDetails.CanManageAssets = True Then
                    'Update tables with contents of page
                    UpdateAsset()
                    LiteralTitle.Text = "Manage Asset [ Asset # " & intAssetID.ToString & " ]"
                End If
            End If

            'Close the window if save mode set
            If intSaveMode = 2 Then
                Dim oClientUtils As New ClientUtils
                oClientUtils.CloseThisWindow(Me)
            Else
                hdnSaveMode.Value = ""
            End If

        End If

        ' These hidden fields carry the record's identity into the next postback; after the first
        ' save of a new asset intAssetID holds the new ID, so the following post updates that
        ' record instead of creating another.
        txtAssetID.Value = intAssetID.ToString
        txtAssetPID.Value = oVersaAssetDetails.AssetPID.ToString
        txtSMSID.Value = oVersaAssetDetails.SMSID.ToString

        ' A clone posts back with zero contact and company IDs and empty GUIDs, matching the
        ' contact fields left blank above.
        If blnCloneMode = False Then
            txtCompanyID.Value = oVersaAssetDetails.CompanyID.ToString
            txtContactID.Value = oVersaAssetDetails.ContactID.ToString
            txtCompanyIDGUID.Value = oVersaAssetDetails.CompanyIDGUID
            txtContactIDGUID.Value = oVersaAssetDetails.ContactIDGUID
        Else
            txtCompanyID.Value = "0"
            txtContactID.Value = "0"
            txtCompanyIDGUID.Value = ""
            txtContactIDGUID.Value = ""
        End If


    End Sub

    ''' <summary>
    ''' Copies every form field into the shared details object, writes audit entries for an existing
    ''' record, saves the record, then saves the type-specific details and, for a new record, moves
    ''' its temporary attachments. Returns False only when the hidden asset ID is not numeric; once
    ''' saving starts it returns True whatever the type-specific save reported.
    ''' </summary>
    Public Function UpdateAsset() As Boolean

        Dim blnNewRecord As Boolean = False
        Dim strHoldOutputString As String = ""
        Dim intModuleTypeID As Integer = 0

        ' The module type comes from the same hidden field Init used to build the control, so the
        ' save routine chosen below matches the control on the page.
        If IsNumeric(txtModuleTypeID.Value) Then
            intModuleTypeID = CInt(txtModuleTypeID.Value)
        Else
            intModuleTypeID = 0
        End If

        oVersaAssetDetails.SiteID = intSiteID
        ' Each site owns one bit of the replication mask: site 0 gives 1 and site 3 gives 8.
        ' Math.Pow returns a Double, and CInt throws an overflow for site 31 or above because 2^31
        ' no longer fits an Integer.
        oVersaAssetDetails.SysReplication = CInt(Math.Pow(2, intSiteID))

        ' 0 means a new record, so a fresh asset ID is obtained from SystemTools before any field
        ' is written; a non-numeric hidden ID ends the save with nothing changed.
        If IsNumeric(txtAssetID.Value) Then
            intAssetID = CInt(txtAssetID.Value)
            If intAssetID = 0 Then
                blnNewRecord = True
                intAssetID = oSystemTools.Get_NewVersaAsset
            Else
                blnNewRecord = False
            End If
        Else
            Return False
        End If

        oVersaAssetDetails.AssetID = intAssetID
        ' The parent ID and the list values below are converted with CInt directly, so these
        ' controls must post back integers, as Page_Load and the list fillers arrange.
        oVersaAssetDetails.AssetPID = CInt(txtAssetPID.Value)

        'Asset
        oVersaAssetDetails.AssetDisplayID = txtAssetDisplayID.Text
        oVersaAssetDetails.AssetManufacturerID = CInt(lstManufacturer.Value)
        oVersaAssetDetails.AssetStatusID = CInt(lstAssetStatus.Value)
        oVersaAssetDetails.AssetTypeID = CInt(lstAssetType.Value)
        ' The quantity list's placeholder has an empty value, which is not numeric and is saved as
        ' 0.
        If IsNumeric(lstQuantity.Value) Then
            oVersaAssetDetails.Quantity = CInt(lstQuantity.Value)
        Else
            oVersaAssetDetails.Quantity = 0
        End If
        ' A supplier value of 0 means none selected and clears both name and ID; otherwise the
        ' visible item text is stored alongside the ID, so the record keeps the supplier name as
        ' it read in the list at save time. Sold-to follows the same rule.
        If CInt(lstSupplier.SelectedValue) = 0 Then
            oVersaAssetDetails.Supplier = ""
            oVersaAssetDetails.SupplierID = 0
        Else
            oVersaAssetDetails.Supplier = lstSupplier.SelectedItem.Text
            oVersaAssetDetails.SupplierID = CInt(lstSupplier.SelectedValue)
        End If

        If CInt(lstSoldTo.SelectedValue) = 0 Then
            oVersaAssetDetails.SoldTo = ""
            oVersaAssetDetails.SoldToID = 0
        Else
            oVersaAssetDetails.SoldTo = lstSoldTo.SelectedItem.Text
            oVersaAssetDetails.SoldToID = CInt(lstSoldTo.SelectedValue)
        End If

        oVersaAssetDetails.SerialNumber = txtSerialNumber.Text
        oVersaAssetDetails.Model = txtModel.Text
        oVersaAssetDetails.AssetTag = txtAssetTag.Text
        oVersaAssetDetails.ComputerName = txtComputerName.Text
        oVersaAssetDetails.IsComputer = chkIsComputer.Checked
        oVersaAssetDetails.AssetLocation = txtAssetLocation.Text
        oVersaAssetDetails.Configuration = txtConfiguration.Text

        ' Dates are first normalised by the formatter for the region, then parsed; text that does
        ' not become a valid date, including an empty box, leaves the property unassigned rather
        ' than clearing it.
        strHoldOutputString = oDateFormat.CorrectFormat(Trim(txtPurchaseDate.Text), True)
        If IsDate(strHoldOutputString) Then oVersaAssetDetails.PurchaseDate = CDate(strHoldOutputString)

        strHoldOutputString = oDateFormat.CorrectFormat(Trim(txtSaleDate.Text), True)
        If IsDate(strHoldOutputString) Then oVersaAssetDetails.SaleDate = CDate(strHoldOutputString)

        ' Empty or non-numeric amounts are saved as 0; the same rule holds for every money field
        ' below.
        If IsNumeric(txtPurchasePrice.Text) Then
            oVersaAssetDetails.PurchasePrice = CDec(txtPurchasePrice.Text)
        Else
            oVersaAssetDetails.PurchasePrice = 0
        End If

        If IsNumeric(txtSalePrice.Text) Then
            oVersaAssetDetails.SalePrice = CDec(txtSalePrice.Text)
        Else
            oVersaAssetDetails.SalePrice = 0
        End If

        oVersaAssetDetails.PurchaseInvoice = txtPurchaseInvoice.Text
        oVersaAssetDetails.SaleInvoice = txtSaleInvoice.Text

        If IsNumeric(txtCurrentValue.Text) Then
            oVersaAssetDetails.CurrentValue = CDec(txtCurrentValue.Text)
        Else
            oVersaAssetDetails.CurrentValue = 0
        End If
        If IsNumeric(txtTotalServiceCost.Text) Then
            oVersaAssetDetails.TotalServiceCost = CDec(txtTotalServiceCost.Text)
        Else
            oVersaAssetDetails.TotalServiceCost = 0
        End If
        If IsNumeric(txtTotalDepreciation.Text) Then
            oVersaAssetDetails.TotalDepreciation = CDec(txtTotalDepreciation.Text)
        Else
            oVersaAssetDetails.TotalDepreciation = 0
        End If
        oVersaAssetDetails.WarrantyTypeID = CInt(lstWarrantyType.Value)
        oVersaAssetDetails.IsUnderWarranty = cboxWarranty.Checked

        strHoldOutputString = oDateFormat.CorrectFormat(Trim(txtWarrantyStart.Text), True)
        If IsDate(strHoldOutputString) Then oVersaAssetDetails.WarrantyStartDate = CDate(strHoldOutputString)

        strHoldOutputString = oDateFormat.CorrectFormat(Trim(txtWarrantyExpiry.Text), True)
        If IsDate(strHoldOutputString) Then oVersaAssetDetails.WarrantyExpiryDate = CDate(strHoldOutputString)

        oVersaAssetDetails.WarrantyDetails = txtWarrantyDetails.Text

        strHoldOutputString = oDateFormat.CorrectFormat(Trim(txtLeaseStartDate.Text), True)
        If IsDate(strHoldOutputString) Then oVersaAssetDetails.LeaseStartDate = CDate(strHoldOutputString)

        strHoldOutputString = oDateFormat.CorrectFormat(Trim(txtLeaseExpiryDate.Text), True)
        If IsDate(strHoldOutputString) Then oVersaAssetDetails.LeaseExpiryDate = CDate(strHoldOutputString)

        oVersaAssetDetails.LeasedFrom = txtLeasedFrom.Text
        oVersaAssetDetails.LeaseSchedule = txtLeaseSchedule.Text

        'Contact
        oVersaAssetDetails.Title = lstTitle.SelectedItem.Value
        oVersaAssetDetails.Company = txtCompany.Text
        ' The contact and company IDs and GUIDs come from hidden fields written by Page_Load,
        ' which are zeroed and emptied in clone mode.
        oVersaAssetDetails.CompanyID = CInt(txtCompanyID.Value)
        oVersaAssetDetails.ContactID = CInt(txtContactID.Value)
        oVersaAssetDetails.CompanyIDGUID = txtCompanyIDGUID.Value
        oVersaAssetDetails.ContactIDGUID = txtContactIDGUID.Value
        oVersaAssetDetails.FirstName = txtFirst.Text
        oVersaAssetDetails.MiddleName = txtMiddle.Text
        oVersaAssetDetails.Surname = txtLast.Text
        oVersaAssetDetails.KnownAs = txtKnownAs.Text
        oVersaAssetDetails.Position = txtPosition.Text
        oVersaAssetDetails.Org1 = txtDivision.Text
        oVersaAssetDetails.Org2 = txtDepartment.Text
        oVersaAssetDetails.Location = txtLocation.Text
        oVersaAssetDetails.Phone = txtPhone.Text
        oVersaAssetDetails.Extension = txtExtension.Text
        oVersaAssetDetails.Fax = txtFax.Text
        oVersaAssetDetails.Mobile = txtMobile.Text
        oVersaAssetDetails.Email = txtEmail.Text

        oVersaAssetDetails.Notes = txtNotes.Text

        'populate Audit Log here
        'get Existing Asset details
        If Not blnNewRecord Then
            Dim assetedComponents As New AlreRen.belroLor.Library.VersaAssetDetails
            assetedComponents.ConnectionString = strConnect
            assetedComponents.AssetID = intAssetID
            If assetedComponents.GetAssetDetails Then
                Dim auditLog As New AlreRen.belroLor.Library.VersaAsset_AuditLog
                auditLog.ConnectionString = strConnect
                ' The site ID, the current user's ID from the security check and the global
                ' settings are passed along with the old and new objects.
                oVersaAssetDetails.GenerateAuditLogs(assetedComponents, oVersaAssetDetails, auditLog, intSiteID, oSecurityCheck.UserID, oGlobalSettings)
                auditLog = Nothing
            End If
            assetedComponents = Nothing
        End If

        'set Asset details
        oVersaAssetDetails.SetAssetDetails()


        ' Type-specific details are saved only after the main record, under its asset ID, which
        ' for a new record is the ID issued above. Module types 4 and 7, like unknown ones, fall
        ' to Case Else and have nothing saved here, and the value each update routine returns is
        ' not checked.
        Select Case intModuleTypeID
            Case 2
                Update_VersaAsset_General_Details(oVersaAssetDetails.AssetID)
            Case 3
                Update_VersaAsset_Mobile_Phone_Details(oVersaAssetDetails.AssetID)
            Case 5
                Update_VersaAsset_SMS_Software_Details(oVersaAssetDetails.AssetID)
            Case 6
                Update_VersaAsset_SMS_Software_Group_Details(oVersaAssetDetails.AssetID)
            Case 8
                Update_VersaAsset_Agent_Software_Details(oVersaAssetDetails.AssetID)
            Case 1
                'Do nothing - done by SMS
            Case Else
                'Unknown type
        End Select

        ' Attachments added before the first save were stored under the temporary ID from
        ' txtTempAttID; this update moves them to the real ID. Example: temporary ID 57 and new
        ' asset 1203 turn every attachment row with AssetID 57 into AssetID 1203. An existing
        ' record skips this, and a non-numeric temporary ID leaves attachments where they are.
        If blnNewRecord = True Then
            'Only want to do this for a new asset record
            If IsNumeric(txtTempAttID.Value) Then
                intTempAttachmentID = CInt(txtTempAttID.Value)
                'Update attachment records which have assetID of 0 to the one just created
                Dim myData As New SqlDatabase(strConnect)
                strSQL = "UPDATE tbl_VersaAssetAttachments" _
                & " SET AssetID = " & intAssetID.ToString _
                & " WHERE AssetID = " & intTempAttachmentID.ToString
                ' Both IDs are integers formatted into the statement text, which runs through the
                ' Enterprise Library SqlDatabase on the asset connection.
                myData.ExecuteNonQuery(CommandType.Text, strSQL)
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Each lookup filler builds a query of ID and name ordered by name and hands it to
    ''' SystemWebTools together with the control, the two column names and the value to preselect;
    ''' all of them return True.
    ''' </summary>
    Public Function Set_AssetType(ByVal intListValue As Integer) As Boolean

        strSQL = "SELECT AssetTypeID, AssetType" _
        & " From tbl_VersaAssetTypes" _
        & " ORDER BY AssetType"

        oSystemWebTools.Set_HTMLListBox(lstAssetType, strSQL, "AssetTypeID", "AssetType", True, intListValue)

        Return True

    End Function

    ''' <summary>
    ''' Several Display methods disable this list afterwards, so the preselected manufacturer can no
    ''' longer be changed for those module types.
    ''' </summary>
    Public Function Set_AssetManufacturer(ByVal intListValue As Integer) As Boolean

        strSQL = "SELECT AssetManufacturerID, AssetManufacturer" _
        & " From tbl_VersaAssetManufacturer" _
        & " ORDER BY AssetManufacturer"

        oSystemWebTools.Set_HTMLListBox(lstManufacturer, strSQL, "AssetManufacturerID", "AssetManufacturer", True, intListValue)

        Return True

    End Function

    Public Function Set_AssetStatus(ByVal intListValue As Integer) As Boolean

        strSQL = "SELECT AssetStatusID, AssetStatus" _
        & " From tbl_VersaAssetStatus" _
        & " ORDER BY AssetStatus"

        oSystemWebTools.Set_HTMLListBox(lstAssetStatus, strSQL, "AssetStatusID", "AssetStatus", True, intListValue)

        Return True

    End Function

    Public Function Set_AssetWarrantyType(ByVal intListValue As Integer) As Boolean

        strSQL = "SELECT WarrantyTypeID, WarrantyType" _
        & " From tbl_VersaAssetWarrantyTypes" _
        & " ORDER BY WarrantyType"

        oSystemWebTools.Set_HTMLListBox(lstWarrantyType, strSQL, "WarrantyTypeID", "WarrantyType", True, intListValue)

        Return True

    End Function

    ''' <summary>
    ''' Supplier and sold-to are server DropDownList controls filled through a different helper, and
    ''' UpdateAsset reads them through SelectedValue and SelectedItem.Text.
    ''' </summary>
    Public Function Set_AssetSupplier(ByVal intListValue As Integer) As Boolean

        strSQL = "SELECT SupplierID, Supplier" _
        & " From tbl_VersaAssetSupplier" _
        & " ORDER BY Supplier"

        oSystemWebTools.Set_DropDownListBox(lstSupplier, strSQL, "SupplierID", "Supplier", True, intListValue)

        Return True

    End Function

    Public Function Set_AssetSoldTo(ByVal intListValue As Integer) As Boolean

        strSQL = "SELECT SoldToID, SoldTo" _
        & " From tbl_VersaAssetSoldTo" _
        & " ORDER BY SoldTo"

        oSystemWebTools.Set_DropDownListBox(lstSoldTo, strSQL, "SoldToID", "SoldTo", True, intListValue)

        Return True

    End Function

    ''' <summary>
    ''' Adds a fixed list with an empty-valued placeholder first, then selects the stored title by
    ''' matching item text; a title not in the list, or an empty one, leaves the placeholder
    ''' selected, and UpdateAsset then saves an empty title.
    ''' </summary>
    Public Function Set_ContactTitle(ByVal strUserTitle As String) As Boolean

        'Populate the title list
        lstTitle.Items.Add(New ListItem("{ Select Below }", ""))
        lstTitle.Items.Add(New ListItem("Dr", "Dr"))
        lstTitle.Items.Add(New ListItem("Miss", "Miss"))
        lstTitle.Items.Add(New ListItem("Mr", "Mr"))
        lstTitle.Items.Add(New ListItem("Mrs", "Mrs"))
        lstTitle.Items.Add(New ListItem("Ms", "Ms"))
        lstTitle.Items.Add(New ListItem("Prof", "Prof"))
        lstTitle.DataBind()
        If strUserTitle <> "" Then
            ' FindByText returns Nothing when no item matches, and IndexOf of Nothing is -1, so
            ' the check below keeps the placeholder.
            Dim i As Integer = lstTitle.Items.IndexOf(lstTitle.Items.FindByText(strUserTitle))
            If i <> -1 Then
                lstTitle.SelectedIndex = i
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Offers a placeholder plus 1 to 500 and selects the stored quantity by value. A stored 0, or
    ''' any quantity outside 1 to 500, matches nothing, so the placeholder stays selected and the
    ''' next save writes 0.
    ''' </summary>
    Public Function Set_Quantity(ByVal intListValue As Integer) As Boolean

        lstQuantity.Items.Add(New ListItem("{ Select Below }", ""))
        Dim i As Integer
        For i = 1 To 500
            lstQuantity.Items.Add(New ListItem(i.ToString, i.ToString))
        Next

        lstQuantity.DataBind()

        If intListValue <> 0 Then
            i = lstQuantity.Items.IndexOf(lstQuantity.Items.FindByValue(intListValue.ToString))
            If i <> -1 Then
                lstQuantity.SelectedIndex = i
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Maps module types 1 to 8 to their user control files and adds the control to divAssetModule
    ''' under the fixed ID ucAssetModule, which every Display and Update method uses to find it
    ''' again. Using the same ID on every request is what lets posted values and view state reach
    ''' the rebuilt control.
    ''' </summary>
    Public Function AddAssetModuleControl(ByVal intModuleTypeID As Integer) As Boolean

        Dim strControlPath As String

        Select Case intModuleTypeID
            Case 1
                strControlPath = "controls\VersaAsset_SMS_PC.ascx"
            Case 2
                strControlPath = "controls\VersaAsset_General.ascx"
            Case 3
                strControlPath = "controls\VersaAsset_Mobile_Phone.ascx"
            Case 4
                strControlPath = "controls\VersaAsset_SNMP_Printer.ascx"
            Case 5
                strControlPath = "controls\VersaAsset_SMS_Software.ascx"
            Case 6
                strControlPath = "controls\VersaAsset_SMS_Software_Group.ascx"
            Case 7
                strControlPath = "controls\VersaAsset_Agent_PC.ascx"
            Case 8
                strControlPath = "controls\VersaAsset_Agent_Software.ascx"
            Case Else
                strControlPath = ""
        End Select

        ' An asset type with no module (Case Else) adds no control.
        If strControlPath <> "" Then
            Dim oControl As UserControl = CType(LoadControl(strControlPath), UserControl)
            oControl.ID = "ucAssetModule"
            Me.divAssetModule.Controls.Add(oControl)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Fills the SMS PC control: its text fields are made read-only and four grids are bound to
    ''' processor, network, disk and video data. The page's display ID, serial number, model, type
    ''' and manufacturer are locked too, and txtSMSID receives the machine ID used for the lookup.
    ''' UpdateAsset saves nothing for this module.
    ''' </summary>
    Public Function Display_VersaAsset_SMS_PC_Details(ByVal oVersaAssetSpecificDetails As VersaAsset_SMS_PC_Details) As Boolean

        Dim oTextBox As New TextBox
        Dim oDataGrid As New DataGrid
        Dim oUserControl As UserControl
        ' The child control IDs looked up below must exist in the control file loaded by
        ' AddAssetModuleControl, since a missing one yields Nothing and the next property access
        ' fails.
        oUserControl = CType(Me.divAssetModule.FindControl("ucAssetModule"), UserControl)

        'VersaAsset_SMS_PC
        oTextBox = CType(oUserControl.FindControl("txtComputerNumber"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.ComputerNumber
        oTextBox.ReadOnly = True
        oTextBox = CType(oUserControl.FindControl("txtPhysicalMemory"), TextBox)
        ' FormatNumber with two decimals shows 2048 as 2,048.00 under a culture that groups digits
        ' with commas.
        oTextBox.Text = FormatNumber(oVersaAssetSpecificDetails.PhysicalMemory, 2)
        oTextBox.ReadOnly = True
        oTextBox = CType(oUserControl.FindControl("txtSoundCard"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.SoundCard
        oTextBox.ReadOnly = True
        oTextBox = CType(oUserControl.FindControl("txtLastLoggedOnUsername"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.LastLoggedOnUsername
        oTextBox.ReadOnly = True

        'Populate processor grid
        oDataGrid = CType(oUserControl.FindControl("dgProcessors"), DataGrid)
        oDataGrid.DataSource = oVersaAssetSpecificDetails.ProcessorDetails
        oDataGrid.DataBind()

        'Populate network grid
        oDataGrid = CType(oUserControl.FindControl("dgNetwork"), DataGrid)
        oDataGrid.DataSource = oVersaAssetSpecificDetails.NetworkDetails
        oDataGrid.DataBind()

        'Populate disk grid
        oDataGrid = CType(oUserControl.FindControl("dgDisk"), DataGrid)
        oDataGrid.DataSource = oVersaAssetSpecificDetails.DiskDetails
        oDataGrid.DataBind()

        'Populate video grid
        oDataGrid = CType(oUserControl.FindControl("dgVideo"), DataGrid)
        oDataGrid.DataSource = oVersaAssetSpecificDetails.VideoDetails
        oDataGrid.DataBind()

        oTextBox.Dispose()
        oTextBox = Nothing
        oDataGrid.Dispose()

        txtAssetDisplayID.ReadOnly = True
        txtSerialNumber.ReadOnly = True
        txtModel.ReadOnly = True
        lstAssetType.Disabled = True
        lstManufacturer.Disabled = True

        txtSMSID.Value = oVersaAssetSpecificDetails.MachineID.ToString

        Return True

    End Function

    ''' <summary>
    ''' Same read-only pattern as the SMS PC view, with more system fields and six grids including
    ''' antivirus and logical disks; UpdateAsset has no save routine for module type 7, so
    ''' everything shown here stays as loaded.
    ''' </summary>
    Public Function Display_VersaAsset_Agent_PC_Details(ByVal oVersaAssetSpecificDetails As VersaAsset_Agent_PC_Details) As Boolean

        Dim strHoldOutputString As String = String.Empty
        Dim oTextBox As New TextBox
        Dim oDataGrid As New DataGrid
        Dim oUserControl As UserControl
        oUserControl = CType(Me.divAssetModule.FindControl("ucAssetModule"), UserControl)

        'VersaAsset_Agent_PC
        oTextBox = CType(oUserControl.FindControl("txtComputerNumber"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.ComputerNumber
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtComputerType"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.ChassisType
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtOSDescription"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.OSDescription
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtBiosVersion"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.BiosVersion
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtSystemType"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.SystemType
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtSystemRoles"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.SystemRoles
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtNumProcessors"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.NumberOfProcessors.ToString
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtOperatingSystem"), TextBox)
        strHoldOutputString = oVersaAssetSpecificDetails.OSName
        ' Only the part of the OS name before the first pipe is shown: for "abc|def", InStr gives
        ' 4 and Mid takes 3 characters, giving "abc"; a name without a pipe is shown whole.
        If InStr(strHoldOutputString, "|", CompareMethod.Text) > 0 Then
            strHoldOutputString = Mid(oVersaAssetSpecificDetails.OSName, 1, InStr(strHoldOutputString, "|", CompareMethod.Text) - 1)
        End If
        oTextBox.Text = strHoldOutputString
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtPhysicalMemory"), TextBox)
        oTextBox.Text = FormatNumber(oVersaAssetSpecificDetails.PhysicalMemory, 2)
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtSoundCard"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.SoundCard
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtLastLoggedOnUsername"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.LastLoggedOnUsername
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtDomain"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.Domain
        oTextBox.ReadOnly = True

        'Populate antivirus grid
        oDataGrid = CType(oUserControl.FindControl("dgAntiVirus"), DataGrid)
        oDataGrid.DataSource = oVersaAssetSpecificDetails.AntiVirusDetails
        oDataGrid.DataBind()

        'Populate processor grid
        oDataGrid = CType(oUserControl.FindControl("dgProcessors"), DataGrid)
        oDataGrid.DataSource = oVersaAssetSpecificDetails.ProcessorDetails
        oDataGrid.DataBind()

        'Populate network grid
        oDataGrid = CType(oUserControl.FindControl("dgNetwork"), DataGrid)
        oDataGrid.DataSource = oVersaAssetSpecificDetails.NetworkDetails
        oDataGrid.DataBind()

        'Populate disk grid
        oDataGrid = CType(oUserControl.FindControl("dgDisk"), DataGrid)
        oDataGrid.DataSource = oVersaAssetSpecificDetails.DiskDetails
        oDataGrid.DataBind()

        'Populate logical disk grid
        oDataGrid = CType(oUserControl.FindControl("dgLDisk"), DataGrid)
        oDataGrid.DataSource = oVersaAssetSpecificDetails.LogicalDiskDetails
        oDataGrid.DataBind()

        'Populate video grid
        oDataGrid = CType(oUserControl.FindControl("dgVideo"), DataGrid)
        oDataGrid.DataSource = oVersaAssetSpecificDetails.VideoDetails
        oDataGrid.DataBind()

        oUserControl = Nothing
        oTextBox.Dispose()
        oDataGrid.Dispose()
        oDataGrid = Nothing

        txtAssetDisplayID.ReadOnly = True
        txtSerialNumber.ReadOnly = True
        txtModel.ReadOnly = True
        lstAssetType.Disabled = True
        lstManufacturer.Disabled = True

        Return True

    End Function

    ''' <summary>
    ''' The single free-text field is left editable because Update_VersaAsset_General_Details writes
    ''' it back.
    ''' </summary>
    Public Function Display_VersaAsset_General_Details(ByVal oVersaAssetSpecificDetails As VersaAsset_General_Details) As Boolean

        Dim oTextBox As New TextBox
        Dim oUserControl As UserControl
        oUserControl = CType(Me.divAssetModule.FindControl("ucAssetModule"), UserControl)

        oTextBox = CType(oUserControl.FindControl("txtAssetDetails"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.AssetDetails

        Return True

    End Function

    ''' <summary>
    ''' All four fields stay editable; Update_VersaAsset_Mobile_Phone_Details reads the same four
    ''' controls by the same IDs.
    ''' </summary>
    Public Function Display_VersaAsset_Mobile_Phone_Details(ByVal oVersaAssetSpecificDetails As VersaAsset_Mobile_Phone_Details) As Boolean

        Dim oTextBox As New TextBox
        Dim oUserControl As UserControl
        oUserControl = CType(Me.divAssetModule.FindControl("ucAssetModule"), UserControl)

        oTextBox = CType(oUserControl.FindControl("txtMobileNumber"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.MobileNumber

        oTextBox = CType(oUserControl.FindControl("txtAccountNumber"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.AccountNumber

        oTextBox = CType(oUserControl.FindControl("txtIMEI"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.IMEI

        oTextBox = CType(oUserControl.FindControl("txtAccessories"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.Accessories

        Return True

    End Function

    ''' <summary>
    ''' Device fields are read-only and the display ID, model, type and manufacturer are locked, but
    ''' unlike the PC views the serial number stays editable. Module type 4 has no save routine in
    ''' UpdateAsset.
    ''' </summary>
    Public Function Display_VersaAsset_SNMP_Printer_Details(ByVal oVersaAssetSpecificDetails As VersaAsset_SNMP_Printer_Details) As Boolean

        Dim oTextBox As New TextBox
        Dim oUserControl As UserControl
        oUserControl = CType(Me.divAssetModule.FindControl("ucAssetModule"), UserControl)

        oTextBox = CType(oUserControl.FindControl("txtDeviceName"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.DeviceName
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtDeviceSpeed"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.DeviceSpeed
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtIPAddress"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.IPAddress
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtTotalPageCount"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.TotalPageCount.ToString
        oTextBox.ReadOnly = True

        txtAssetDisplayID.ReadOnly = True
        txtModel.ReadOnly = True
        lstAssetType.Disabled = True
        lstManufacturer.Disabled = True

        Return True

    End Function

    ''' <summary>
    ''' Product name, version and detected licence count are read-only; storage, licence and media
    ''' fields stay editable for Update_VersaAsset_Agent_Software_Details, which skips the product
    ''' fields.
    ''' </summary>
    Public Function Display_VersaAsset_Agent_Software_Details(ByVal oVersaAssetSpecificDetails As VersaAsset_Agent_Software_Details) As Boolean

        Dim i As Integer = 0
        Dim oTextBox As New TextBox
        Dim oCheckBox As New CheckBox
        Dim oDropDownList As New DropDownList
        Dim oUserControl As UserControl
        oUserControl = CType(Me.divAssetModule.FindControl("ucAssetModule"), UserControl)

        oTextBox = CType(oUserControl.FindControl("txtProductName"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.ProductName
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtProductVersion"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.ProductVersion
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtStorageName"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.StorageName

        oTextBox = CType(oUserControl.FindControl("txtStorageLocation"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.StorageLocation

        oTextBox = CType(oUserControl.FindControl("txtLicenses"), TextBox)
        ' The licence count is shown as text and parsed back in the update routine, where
        ' non-numeric text becomes 0.
        oTextBox.Text = oVersaAssetSpecificDetails.Licenses.ToString

        oTextBox = CType(oUserControl.FindControl("txtLicensesDetected"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.LicensesDetected.ToString
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtLicenseType"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.LicenseType

        oTextBox = CType(oUserControl.FindControl("txtLicenseFiles"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.LicenseFiles

        oTextBox = CType(oUserControl.FindControl("txtLicenseKeys"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.LicenseKeys

        oCheckBox = CType(oUserControl.FindControl("cboxCheckLicenses"), CheckBox)
        oCheckBox.Checked = oVersaAssetSpecificDetails.CheckLicenses

        ' Media quantity offers a placeholder plus 1 to 50; a stored 0, or a value over 50, leaves
        ' the placeholder selected, which the update routine saves as 0.
        oDropDownList = CType(oUserControl.FindControl("lstMediaQuantity"), DropDownList)
        oDropDownList.Items.Add(New ListItem("{ Select Below }", ""))
        For i = 1 To 50
            oDropDownList.Items.Add(New ListItem(i.ToString, i.ToString))
        Next
        oDropDownList.DataBind()
        If oVersaAssetSpecificDetails.MediaQuantity <> 0 Then
            i = oDropDownList.Items.IndexOf(oDropDownList.Items.FindByValue(oVersaAssetSpecificDetails.MediaQuantity.ToString))
            If i <> -1 Then
                oDropDownList.SelectedIndex = i
            End If
        End If

        txtAssetDisplayID.ReadOnly = True
        txtModel.ReadOnly = True
        lstAssetType.Disabled = True
        lstManufacturer.Disabled = True

        Return True

    End Function

    ''' <summary>
    ''' Mirrors the agent software view control by control, so both update routines read the same
    ''' field IDs.
    ''' </summary>
    Public Function Display_VersaAsset_SMS_Software_Details(ByVal oVersaAssetSpecificDetails As VersaAsset_SMS_Software_Details) As Boolean

        Dim i As Integer = 0
        Dim oTextBox As New TextBox
        Dim oCheckBox As New CheckBox
        Dim oDropDownList As New DropDownList
        Dim oUserControl As UserControl
        oUserControl = CType(Me.divAssetModule.FindControl("ucAssetModule"), UserControl)

        oTextBox = CType(oUserControl.FindControl("txtProductName"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.ProductName
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtProductVersion"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.ProductVersion
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtStorageName"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.StorageName

        oTextBox = CType(oUserControl.FindControl("txtStorageLocation"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.StorageLocation

        oTextBox = CType(oUserControl.FindControl("txtLicenses"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.Licenses.ToString

        oTextBox = CType(oUserControl.FindControl("txtLicensesDetected"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.LicensesDetected.ToString
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtLicenseType"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.LicenseType

        oTextBox = CType(oUserControl.FindControl("txtLicenseFiles"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.LicenseFiles

        oTextBox = CType(oUserControl.FindControl("txtLicenseKeys"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.LicenseKeys

        oCheckBox = CType(oUserControl.FindControl("cboxCheckLicenses"), CheckBox)
        oCheckBox.Checked = oVersaAssetSpecificDetails.CheckLicenses

        oDropDownList = CType(oUserControl.FindControl("lstMediaQuantity"), DropDownList)
        oDropDownList.Items.Add(New ListItem("{ Select Below }", ""))
        For i = 1 To 50
            oDropDownList.Items.Add(New ListItem(i.ToString, i.ToString))
        Next
        oDropDownList.DataBind()
        If oVersaAssetSpecificDetails.MediaQuantity <> 0 Then
            i = oDropDownList.Items.IndexOf(oDropDownList.Items.FindByValue(oVersaAssetSpecificDetails.MediaQuantity.ToString))
            If i <> -1 Then
                oDropDownList.SelectedIndex = i
            End If
        End If

        txtAssetDisplayID.ReadOnly = True
        txtModel.ReadOnly = True
        lstAssetType.Disabled = True
        lstManufacturer.Disabled = True

        Return True

    End Function

    ''' <summary>
    ''' Unlike the two single-product views, product name and version stay editable here because the
    ''' group update routine saves them; there is no licence files box.
    ''' </summary>
    Public Function Display_VersaAsset_SMS_Software_Group_Details(ByVal oVersaAssetSpecificDetails As VersaAsset_SMS_Software_Group_Details) As Boolean

        Dim oTextBox As New TextBox
        Dim oCheckBox As New CheckBox
        Dim oDropDownList As New DropDownList
        Dim oUserControl As UserControl
        oUserControl = CType(Me.divAssetModule.FindControl("ucAssetModule"), UserControl)

        oTextBox = CType(oUserControl.FindControl("txtProductName"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.ProductName

        oTextBox = CType(oUserControl.FindControl("txtProductVersion"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.ProductVersion

        oTextBox = CType(oUserControl.FindControl("txtStorageName"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.StorageName

        oTextBox = CType(oUserControl.FindControl("txtStorageLocation"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.StorageLocation

        oTextBox = CType(oUserControl.FindControl("txtLicenses"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.Licenses.ToString

        oTextBox = CType(oUserControl.FindControl("txtLicensesDetected"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.LicensesDetected.ToString
        oTextBox.ReadOnly = True

        oTextBox = CType(oUserControl.FindControl("txtLicenseType"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.LicenseType

        oTextBox = CType(oUserControl.FindControl("txtLicenseKeys"), TextBox)
        oTextBox.Text = oVersaAssetSpecificDetails.LicenseKeys

        oCheckBox = CType(oUserControl.FindControl("cboxCheckLicenses"), CheckBox)
        oCheckBox.Checked = oVersaAssetSpecificDetails.CheckLicenses

        Dim i As Integer
        oDropDownList = CType(oUserControl.FindControl("lstMediaQuantity"), DropDownList)
        oDropDownList.Items.Add(New ListItem("{ Select Below }", ""))
        For i = 1 To 50
            oDropDownList.Items.Add(New ListItem(i.ToString, i.ToString))
        Next
        oDropDownList.DataBind()
        If oVersaAssetSpecificDetails.MediaQuantity <> 0 Then
            i = oDropDownList.Items.IndexOf(oDropDownList.Items.FindByValue(oVersaAssetSpecificDetails.MediaQuantity.ToString))
            If i <> -1 Then
                oDropDownList.SelectedIndex = i
            End If
        End If

        ' Only the type list is locked, so display ID, model and manufacturer stay editable for
        ' software groups.
        lstAssetType.Disabled = True

        Return True

    End Function

    ''' <summary>
    ''' Each Update routine creates a fresh details object for the given asset ID, copies the values
    ''' from the module control found by its fixed ID, and returns whatever Set_Details reports.
    ''' </summary>
    Public Function Update_VersaAsset_General_Details(ByVal intAssetID As Integer) As Boolean

        Dim bOK As Boolean
        Dim oTextBox As New TextBox
        Dim oVersaAssetSpecificDetails As New VersaAsset_General_Details

        oVersaAssetSpecificDetails.ConnectionString = strConnect
        oVersaAssetSpecificDetails.AssetID = intAssetID

        Dim oUserControl As UserControl
        oUserControl = CType(Me.divAssetModule.FindControl("ucAssetModule"), UserControl)

        'VersaAsset_General
        oTextBox = CType(oUserControl.FindControl("txtAssetDetails"), TextBox)
        oVersaAssetSpecificDetails.AssetDetails = oTextBox.Text

        bOK = oVersaAssetSpecificDetails.Set_Details
        oTextBox.Dispose()
        oTextBox = Nothing

        Return bOK

    End Function

    ''' <summary>
    ''' The four control IDs match those Display_VersaAsset_Mobile_Phone_Details filled.
    ''' </summary>
    Public Function Update_VersaAsset_Mobile_Phone_Details(ByVal intAssetID As Integer) As Boolean

        Dim bOK As Boolean
        Dim oTextBox As New TextBox
        Dim oVersaAssetSpecificDetails As New VersaAsset_Mobile_Phone_Details

        oVersaAssetSpecificDetails.ConnectionString = strConnect
        oVersaAssetSpecificDetails.AssetID = intAssetID

        Dim oUserControl As UserControl
        oUserControl = CType(Me.divAssetModule.FindControl("ucAssetModule"), UserControl)

        oTextBox = CType(oUserControl.FindControl("txtMobileNumber"), TextBox)
        oVersaAssetSpecificDetails.MobileNumber = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtAccountNumber"), TextBox)
        oVersaAssetSpecificDetails.AccountNumber = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtIMEI"), TextBox)
        oVersaAssetSpecificDetails.IMEI = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtAccessories"), TextBox)
        oVersaAssetSpecificDetails.Accessories = oTextBox.Text

        bOK = oVersaAssetSpecificDetails.Set_Details
        oTextBox.Dispose()
        oTextBox = Nothing

        Return bOK

    End Function

    ''' <summary>
    ''' Licences and media quantity fall back to 0 when their text or selected value is not numeric,
    ''' for example a blank licence box or the placeholder entry in the media list.
    ''' </summary>
    Public Function Update_VersaAsset_Agent_Software_Details(ByVal intAssetID As Integer) As Boolean

        Dim bOK As Boolean
        Dim oTextBox As New TextBox
        Dim oCheckBox As New CheckBox
        Dim oDropDownList As New DropDownList
        Dim oVersaAssetSpecificDetails As New VersaAsset_Agent_Software_Details

        oVersaAssetSpecificDetails.ConnectionString = strConnect
        oVersaAssetSpecificDetails.AssetID = intAssetID

        Dim oUserControl As UserControl
        oUserControl = CType(Me.divAssetModule.FindControl("ucAssetModule"), UserControl)

        'VersaAsset_Agent_Software
        'Do not update the prductname productversion fields as they are managed by the agent and replace 
        '   any changes which the user might make
        oTextBox = CType(oUserControl.FindControl("txtStorageName"), TextBox)
        oVersaAssetSpecificDetails.StorageName = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtStorageLocation"), TextBox)
        oVersaAssetSpecificDetails.StorageLocation = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtLicenses"), TextBox)
        If IsNumeric(oTextBox.Text) Then
            oVersaAssetSpecificDetails.Licenses = CInt(oTextBox.Text)
        Else
            oVersaAssetSpecificDetails.Licenses = 0
        End If

        oTextBox = CType(oUserControl.FindControl("txtLicenseType"), TextBox)
        oVersaAssetSpecificDetails.LicenseType = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtLicenseFiles"), TextBox)
        oVersaAssetSpecificDetails.LicenseFiles = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtLicenseKeys"), TextBox)
        oVersaAssetSpecificDetails.LicenseKeys = oTextBox.Text

        oCheckBox = CType(oUserControl.FindControl("cboxCheckLicenses"), CheckBox)
        oVersaAssetSpecificDetails.CheckLicenses = oCheckBox.Checked

        oDropDownList = CType(oUserControl.FindControl("lstMediaQuantity"), DropDownList)
        If IsNumeric(oDropDownList.SelectedItem.Value) Then
            oVersaAssetSpecificDetails.MediaQuantity = CInt(oDropDownList.SelectedItem.Value)
        Else
            oVersaAssetSpecificDetails.MediaQuantity = 0
        End If

        bOK = oVersaAssetSpecificDetails.Set_Details
        oTextBox.Dispose()
        oTextBox = Nothing
        oDropDownList.Dispose()
        oDropDownList = Nothing
        oVersaAssetSpecificDetails = Nothing

        Return bOK

    End Function

    ''' <summary>
    ''' Writes the same fields as the agent software routine, but into the SMS software details
    ''' object.
    ''' </summary>
    Public Function Update_VersaAsset_SMS_Software_Details(ByVal intAssetID As Integer) As Boolean

        Dim bOK As Boolean
        Dim oTextBox As New TextBox
        Dim oCheckBox As New CheckBox
        Dim oDropDownList As New DropDownList
        Dim oVersaAssetSpecificDetails As New VersaAsset_SMS_Software_Details

        oVersaAssetSpecificDetails.ConnectionString = strConnect
        oVersaAssetSpecificDetails.AssetID = intAssetID

        Dim oUserControl As UserControl
        oUserControl = CType(Me.divAssetModule.FindControl("ucAssetModule"), UserControl)

        'VersaAsset_SMS_Software
        'Do not update the prductname productversion fields as they are managed by the agent and replace 
        '   any changes which the user might make
        oTextBox = CType(oUserControl.FindControl("txtStorageName"), TextBox)
        oVersaAssetSpecificDetails.StorageName = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtStorageLocation"), TextBox)
        oVersaAssetSpecificDetails.StorageLocation = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtLicenses"), TextBox)
        If IsNumeric(oTextBox.Text) Then
            oVersaAssetSpecificDetails.Licenses = CInt(oTextBox.Text)
        Else
            oVersaAssetSpecificDetails.Licenses = 0
        End If

        oTextBox = CType(oUserControl.FindControl("txtLicenseType"), TextBox)
        oVersaAssetSpecificDetails.LicenseType = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtLicenseFiles"), TextBox)
        oVersaAssetSpecificDetails.LicenseFiles = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtLicenseKeys"), TextBox)
        oVersaAssetSpecificDetails.LicenseKeys = oTextBox.Text

        oCheckBox = CType(oUserControl.FindControl("cboxCheckLicenses"), CheckBox)
        oVersaAssetSpecificDetails.CheckLicenses = oCheckBox.Checked

        oDropDownList = CType(oUserControl.FindControl("lstMediaQuantity"), DropDownList)
        If IsNumeric(oDropDownList.SelectedItem.Value) Then
            oVersaAssetSpecificDetails.MediaQuantity = CInt(oDropDownList.SelectedItem.Value)
        Else
            oVersaAssetSpecificDetails.MediaQuantity = 0
        End If

        bOK = oVersaAssetSpecificDetails.Set_Details
        oTextBox.Dispose()
        oTextBox = Nothing
        oDropDownList.Dispose()
        oDropDownList = Nothing
        oVersaAssetSpecificDetails = Nothing

        Return bOK

    End Function

    ''' <summary>
    ''' Unlike the other two software routines this one also saves product name and version,
    ''' matching the editable boxes in its display method; it has no licence files field to read.
    ''' </summary>
    Public Function Update_VersaAsset_SMS_Software_Group_Details(ByVal intAssetID As Integer) As Boolean

        Dim bOK As Boolean
        Dim oTextBox As New TextBox
        Dim oCheckBox As New CheckBox
        Dim oDropDownList As New DropDownList
        Dim oVersaAssetSpecificDetails As New VersaAsset_SMS_Software_Group_Details

        oVersaAssetSpecificDetails.ConnectionString = strConnect
        oVersaAssetSpecificDetails.AssetID = intAssetID

        Dim oUserControl As UserControl
        oUserControl = CType(Me.divAssetModule.FindControl("ucAssetModule"), UserControl)

        'VersaAsset_SMS_Software_Group_Details
        oTextBox = CType(oUserControl.FindControl("txtProductName"), TextBox)
        oVersaAssetSpecificDetails.ProductName = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtProductVersion"), TextBox)
        oVersaAssetSpecificDetails.ProductVersion = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtStorageName"), TextBox)
        oVersaAssetSpecificDetails.StorageName = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtStorageLocation"), TextBox)
        oVersaAssetSpecificDetails.StorageLocation = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtLicenses"), TextBox)
        If IsNumeric(oTextBox.Text) Then
            oVersaAssetSpecificDetails.Licenses = CInt(oTextBox.Text)
        Else
            oVersaAssetSpecificDetails.Licenses = 0
        End If

        oTextBox = CType(oUserControl.FindControl("txtLicenseType"), TextBox)
        oVersaAssetSpecificDetails.LicenseType = oTextBox.Text

        oTextBox = CType(oUserControl.FindControl("txtLicenseKeys"), TextBox)
        oVersaAssetSpecificDetails.LicenseKeys = oTextBox.Text

        oCheckBox = CType(oUserControl.FindControl("cboxCheckLicenses"), CheckBox)
        oVersaAssetSpecificDetails.CheckLicenses = oCheckBox.Checked

        oDropDownList = CType(oUserControl.FindControl("lstMediaQuantity"), DropDownList)
        If IsNumeric(oDropDownList.SelectedItem.Value) Then
            oVersaAssetSpecificDetails.MediaQuantity = CInt(oDropDownList.SelectedItem.Value)
        Else
            oVersaAssetSpecificDetails.MediaQuantity = 0
        End If

        bOK = oVersaAssetSpecificDetails.Set_Details
        oTextBox.Dispose()
        oTextBox = Nothing
        oDropDownList.Dispose()
        oDropDownList = Nothing
        oVersaAssetSpecificDetails = Nothing

        Return bOK

    End Function

    ''' <summary>
    ''' Reads the module type of one asset type row; no row, or a null column, gives 0, which
    ''' Page_Init treats as no module control. Only the first row is read, and the reader is closed
    ''' before returning.
    ''' </summary>
    Public Function Get_ModuleTypeID(ByVal intAssetTypeID As Integer) As Integer

        Dim intMyModuleTypeID As Integer = 0

        intMyModuleTypeID = 0
        Dim myData As New SqlDatabase(strConnect)
        strSQL = "SELECT ModuleTypeID FROM tbl_VersaAssetTypes" _
        & " WHERE AssetTypeID = " & intAssetTypeID.ToString

        ' The statement runs through the Enterprise Library SqlDatabase, and its reader is cast to
        ' SqlDataReader for the column access below.
        Dim myReader As SqlDataReader = CType(myData.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        If myReader.Read Then
            ' A null ModuleTypeID keeps the 0 set above.
            If Not IsDBNull(myReader("ModuleTypeID")) Then
                intMyModuleTypeID = CInt(myReader("ModuleTypeID"))
            End If
        End If
        myReader.Close()
        myReader = Nothing

        Return intMyModuleTypeID

    End Function

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    End Sub

End Class
