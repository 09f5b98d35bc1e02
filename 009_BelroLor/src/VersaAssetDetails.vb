' Loads, saves and audits one row of tbl_VersaAssets through a single mutable object whose private
' fields back a long list of plain properties. A caller sets ConnectionString and AssetID, then
' GetAssetDetails copies the row into the fields, including the assigned contact and a
' ModuleTypeID taken from the asset's type. The caller edits properties, and SetAssetDetails
' either inserts or updates the row, depending on whether that AssetID already exists.
' GenerateAuditLogs compares two loaded instances and writes one HTML audit entry per changed
' field or field group, using the name lookup functions at the end to turn IDs into readable
' names. Other methods link the asset to records or record templates, or change only its SMSID,
' and every data method builds its own SqlDatabase and SQL text from the fields.
Imports System.Web
Imports System.Data.SqlClient
Imports System.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

''' <summary>
''' An instance is meant to be loaded, edited and saved in that order. Reusing one instance for a
''' second asset carries over some values: GetAssetDetails assigns most string and date fields only
''' when the column has a value, so a NULL in the second row leaves the first asset's value in
''' place.
''' </summary>
Public Class VersaAssetDetails

#Region "Variables"

    ''' <summary>
    ''' Every data method builds a fresh SqlDatabase from this value, so it must be set before the
    ''' first call; nothing here checks it.
    ''' </summary>
    Private strConnectionString As String
    ''' <summary>
    ''' intAssetID is the key that every per-asset statement filters on, and the value an insert
    ''' writes, so it must be set before GetAssetDetails, SetAssetDetails or SetSMSID. The other two
    ''' are loaded from the row and written back as plain integers.
    ''' </summary>
    Private intAssetID, intAssetPID, intSMSID As Integer
    ''' <summary>
    ''' IDs that point at lookup tables. A NULL column loads as 0, and the name lookups below report
    ''' an ID with no matching row as Unassigned. intModuleTypeID is filled only from the asset type
    ''' during GetAssetDetails and has no setter.
    ''' </summary>
    Private intAssetTypeID, intModuleTypeID, intAssetManufacturerID, intAssetStatusID As Integer
    Private intSupplierID, intWarrantyTypeID, intSoldToID As Integer
    Private intQuantity, intSMSQuantity As Integer
    ''' <summary>
    ''' intSiteID is written only when SetAssetDetails inserts a new row; intSysReplication is
    ''' written on both insert and update.
    ''' </summary>
    Private intSiteID, intSysReplication As Integer
    ''' <summary>
    ''' Text columns. GetAssetDetails assigns them only when the column is not NULL, and
    ''' SetAssetDetails writes each one as an N-prefixed literal with its single quotes doubled.
    ''' </summary>
    Private strAssetDisplayID, strAssetTag, strSerialNumber, strModel, strConfiguration, strComputerName As String
    Private strPurchaseInvoice, strSupplier, strSaleInvoice, strSoldTo, strAssetLocation, strNotes As String
    Private strWarrantyDetails, strLeasedFrom, strLeaseSchedule As String
    ''' <summary>
    ''' Date.MinValue, the default in a fresh instance, stands for no date: SetAssetDetails writes
    ''' NULL for it, and GetAssetDetails leaves the field untouched when the column is NULL.
    ''' SetAssetDetails stamps the stored DateEntered and LastUpdated from the clock instead of
    ''' taking them from these fields.
    ''' </summary>
    Private datDateEntered, datLastUpdated, datPurchaseDate, datSaleDate As DateTime
    Private datWarrantyStartDate, datWarrantyExpiryDate, datLeaseStartDate, datLeaseExpiryDate As DateTime
    ''' <summary>
    ''' Money amounts. NULL loads as 0, and saving wraps each value in a server-side CONVERT to
    ''' money.
    ''' </summary>
    Private decPurchasePrice, decSalePrice, decCurrentValue, decTotalServiceCost, decTotalDepreciation As Decimal
    ''' <summary>
    ''' Saved as the bit literals 1 or 0; NULL loads as False.
    ''' </summary>
    Private blnIsComputer, blnIsUnderWarranty, blnIsBeingServiced As Boolean
    ''' <summary>
    ''' The assigned contact and company are stored on the asset row itself. The two GUID strings on
    ''' the next line load as empty text when NULL, unlike the other strings.
    ''' </summary>
    Private intCompanyID, intContactID As Integer
    ''' <summary>
    ''' strFullName has no column; GetAssetDetails builds it from the name parts. strPosition maps
    ''' to JobTitle, and strOrg1 to strOrg4 map to BOrg1 to BOrg4.
    ''' </summary>
    Private strCompanyIDGUID, strContactIDGUID, strTitle, strFullName, strFirstName, strMiddleName, strSurname, strKnownAs, strCompany, strPosition, strOrg1, strOrg2, strOrg3, strOrg4 As String
    ''' <summary>
    ''' These map to the B-prefixed columns, for example strLocation to BLocation, which is separate
    ''' from strAssetLocation and the Location column.
    ''' </summary>
    Private strLocation, strPhone, strExtension, strFax, strMobile, strEmail As String

#End Region

#Region "Methods"

    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get
        Set(ByVal Value As String)
            strConnectionString = Value
        End Set
    End Property
    ''' <summary>
    ''' Set this before loading or saving. Changing it after GetAssetDetails makes the next
    ''' SetAssetDetails write the loaded values to a different row, or insert a new row under the
    ''' new ID.
    ''' </summary>
    Public Property AssetID() As Integer
        Get
            Return intAssetID
        End Get
        Set(ByVal Value As Integer)
            intAssetID = Value
        End Set
    End Property
    Public Property AssetPID() As Integer
        Get
            Return intAssetPID
        End Get
        Set(ByVal Value As Integer)
            intAssetPID = Value
        End Set
    End Property
    ''' <summary>
    ''' When the row already exists, SetAssetDetails overwrites this field with the stored value
    ''' before updating. A new value therefore reaches an existing row only through SetSMSID.
    ''' </summary>
    Public Property SMSID() As Integer
        Get
            Return intSMSID
        End Get
        Set(ByVal Value As Integer)
            intSMSID = Value
        End Set
    End Property
    Public Property AssetTypeID() As Integer
        Get
            Return intAssetTypeID
        End Get
        Set(ByVal Value As Integer)
            intAssetTypeID = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only because it is derived from the asset type during GetAssetDetails. Changing
    ''' AssetTypeID does not refresh it until the next load.
    ''' </summary>
    Public ReadOnly Property ModuleTypeID() As Integer
        Get
            Return intModuleTypeID
        End Get
    End Property
    Public Property AssetManufacturerID() As Integer
        Get
            Return intAssetManufacturerID
        End Get
        Set(ByVal Value As Integer)
            intAssetManufacturerID = Value
        End Set
    End Property
    Public Property AssetStatusID() As Integer
        Get
            Return intAssetStatusID
        End Get
        Set(ByVal Value As Integer)
            intAssetStatusID = Value
        End Set
    End Property
    Public Property SupplierID() As Integer
        Get
            Return intSupplierID
        End Get
        Set(ByVal Value As Integer)
            intSupplierID = Value
        End Set
    End Property
    Public Property WarrantyTypeID() As Integer
        Get
            Return intWarrantyTypeID
        End Get
        Set(ByVal Value As Integer)
            intWarrantyTypeID = Value
        End Set
    End Property
    Public Property SoldToID() As Integer
        Get
            Return intSoldToID
        End Get
        Set(ByVal Value As Integer)
            intSoldToID = Value
        End Set
    End Property
    Public Property Quantity() As Integer
        Get
            Return intQuantity
        End Get
        Set(ByVal Value As Integer)
            intQuantity = Value
        End Set
    End Property
    Public Property SMSQuantity() As Integer
        Get
            Return intSMSQuantity
        End Get
        Set(ByVal Value As Integer)
            intSMSQuantity = Value
        End Set
    End Property
    ''' <summary>
    ''' Used only by the insert branch of SetAssetDetails. AddAssetToRecord and
    ''' RemoveAssetFromRecord take their own site argument instead.
    ''' </summary>
    Public Property SiteID() As Integer
        Get
            Return intSiteID
        End Get
        Set(ByVal Value As Integer)
            intSiteID = Value
        End Set
    End Property
    ''' <summary>
    ''' Written as given by SetAssetDetails on both insert and update. The record-link methods
    ''' compute their own value as a power of two from a site number.
    ''' </summary>
    Public Property SysReplication() As Integer
        Get
            Return intSysReplication
        End Get
        Set(ByVal Value As Integer)
            intSysReplication = Value
        End Set
    End Property

    Public Property AssetDisplayID() As String
        Get
            Return strAssetDisplayID
        End Get
        Set(ByVal Value As String)
            strAssetDisplayID = Value
        End Set
    End Property
    Public Property AssetTag() As String
        Get
            Return strAssetTag
        End Get
        Set(ByVal Value As String)
            strAssetTag = Value
        End Set
    End Property
    ''' <summary>
    ''' Backs the asset's own Location column, not the contact's BLocation, which is the Location
    ''' property further down.
    ''' </summary>
    Public Property AssetLocation() As String
        Get
            Return strAssetLocation
        End Get
        Set(ByVal Value As String)
            strAssetLocation = Value
        End Set
    End Property
    Public Property SerialNumber() As String
        Get
            Return strSerialNumber
        End Get
        Set(ByVal Value As String)
            strSerialNumber = Value
        End Set
    End Property
    Public Property Model() As String
        Get
            Return strModel
        End Get
        Set(ByVal Value As String)
            strModel = Value
        End Set
    End Property
    Public Property Configuration() As String
        Get
            Return strConfiguration
        End Get
        Set(ByVal Value As String)
            strConfiguration = Value
        End Set
    End Property
    Public Property ComputerName() As String
        Get
            Return strComputerName
        End Get
        Set(ByVal Value As String)
            strComputerName = Value
        End Set
    End Property
    Public Property Supplier() As String
        Get
            Return strSupplier
        End Get
        Set(ByVal Value As String)
            strSupplier = Value
        End Set
    End Property
    Public Property PurchaseInvoice() As String
        Get
            Return strPurchaseInvoice
        End Get
        Set(ByVal Value As String)
            strPurchaseInvoice = Value
        End Set
    End Property
    Public Property SaleInvoice() As String
        Get
            Return strSaleInvoice
        End Get
        Set(ByVal Value As String)
            strSaleInvoice = Value
        End Set
    End Property
    Public Property SoldTo() As String
        Get
            Return strSoldTo
        End Get
        Set(ByVal Value As String)
            strSoldTo = Value
        End Set
    End Property
    Public Property Notes() As String
        Get
            Return strNotes
        End Get
        Set(ByVal Value As String)
            strNotes = Value
        End Set
    End Property
    Public Property WarrantyDetails() As String
        Get
            Return strWarrantyDetails
        End Get
        Set(ByVal Value As String)
            strWarrantyDetails = Value
        End Set
    End Property
    Public Property LeasedFrom() As String
        Get
            Return strLeasedFrom
        End Get
        Set(ByVal Value As String)
            strLeasedFrom = Value
        End Set
    End Property
    Public Property LeaseSchedule() As String
        Get
            Return strLeaseSchedule
        End Get
        Set(ByVal Value As String)
            strLeaseSchedule = Value
        End Set
    End Property

    Public Property PurchasePrice() As Decimal
        Get
            Return decPurchasePrice
        End Get
        Set(ByVal Value As Decimal)
            decPurchasePrice = Value
        End Set
    End Property
    Public Property SalePrice() As Decimal
        Get
            Return decSalePrice
        End Get
        Set(ByVal Value As Decimal)
            decSalePrice = Value
        End Set
    End Property
    Public Property CurrentValue() As Decimal
        Get
            Return decCurrentValue
        End Get
        Set(ByVal Value As Decimal)
            decCurrentValue = Value
        End Set
    End Property
    Public Property TotalServiceCost() As Decimal
        Get
            Return decTotalServiceCost
        End Get
        Set(ByVal Value As Decimal)
            decTotalServiceCost = Value
        End Set
    End Property
    Public Property TotalDepreciation() As Decimal
        Get
            Return decTotalDepreciation
        End Get
        Set(ByVal Value As Decimal)
            decTotalDepreciation = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded from the row but never written from this property: an insert stamps the current time,
    ''' and an update leaves the column alone.
    ''' </summary>
    Public Property DateEntered() As DateTime
        Get
            Return datDateEntered
        End Get
        Set(ByVal Value As DateTime)
            datDateEntered = Value
        End Set
    End Property
    ''' <summary>
    ''' Every SetAssetDetails call refreshes the stored value from the clock rather than from this
    ''' property.
    ''' </summary>
    Public Property LastUpdated() As DateTime
        Get
            Return datLastUpdated
        End Get
        Set(ByVal Value As DateTime)
            datLastUpdated = Value
        End Set
    End Property
    ''' <summary>
    ''' Leave this at Date.MinValue to store NULL. The same holds for the sale, warranty and lease
    ''' dates that follow.
    ''' </summary>
    Public Property PurchaseDate() As DateTime
        Get
            Return datPurchaseDate
        End Get
        Set(ByVal Value As DateTime)
            datPurchaseDate = Value
        End Set
    End Property
    Public Property SaleDate() As DateTime
        Get
            Return datSaleDate
        End Get
        Set(ByVal Value As DateTime)
            datSaleDate = Value
        End Set
    End Property
    Public Property WarrantyStartDate() As DateTime
        Get
            Return datWarrantyStartDate
        End Get
        Set(ByVal Value As DateTime)
            datWarrantyStartDate = Value
        End Set
    End Property
    Public Property WarrantyExpiryDate() As DateTime
        Get
            Return datWarrantyExpiryDate
        End Get
        Set(ByVal Value As DateTime)
            datWarrantyExpiryDate = Value
        End Set
    End Property
    Public Property LeaseStartDate() As DateTime
        Get
            Return datLeaseStartDate
        End Get
        Set(ByVal Value As DateTime)
            datLeaseStartDate = Value
        End Set
    End Property
    Public Property LeaseExpiryDate() As DateTime
        Get
            Return datLeaseExpiryDate
        End Get
        Set(ByVal Value As DateTime)
            datLeaseExpiryDate = Value
        End Set
    End Property

    Public Property IsComputer() As Boolean
        Get
            Return blnIsComputer
        End Get
        Set(ByVal Value As Boolean)
            blnIsComputer = Value
        End Set
    End Property
    Public Property IsUnderWarranty() As Boolean
        Get
            Return blnIsUnderWarranty
        End Get
        Set(ByVal Value As Boolean)
            blnIsUnderWarranty = Value
        End Set
    End Property
    Public Property IsBeingServiced() As Boolean
        Get
            Return blnIsBeingServiced
        End Get
        Set(ByVal Value As Boolean)
            blnIsBeingServiced = Value
        End Set
    End Property

    Public Property CompanyID() As Integer
        Get
            Return intCompanyID
        End Get
        Set(ByVal Value As Integer)
            intCompanyID = Value
        End Set
    End Property
    Public Property ContactID() As Integer
        Get
            Return intContactID
        End Get
        Set(ByVal Value As Integer)
            intContactID = Value
        End Set
    End Property
    ''' <summary>
    ''' Written as a plain quoted literal without the N prefix, unlike most text fields;
    ''' ContactIDGUID is treated the same way.
    ''' </summary>
    Public Property CompanyIDGUID() As String
        Get
            Return strCompanyIDGUID
        End Get
        Set(ByVal Value As String)
            strCompanyIDGUID = Value
        End Set
    End Property
    Public Property ContactIDGUID() As String
        Get
            Return strContactIDGUID
        End Get
        Set(ByVal Value As String)
            strContactIDGUID = Value
        End Set
    End Property
    Public Property Email() As String
        Get
            Return strEmail
        End Get
        Set(ByVal Value As String)
            strEmail = Value
        End Set
    End Property
    Public Property Fax() As String
        Get
            Return strFax
        End Get
        Set(ByVal Value As String)
            strFax = Value
        End Set
    End Property
    Public Property Mobile() As String
        Get
            Return strMobile
        End Get
        Set(ByVal Value As String)
            strMobile = Value
        End Set
    End Property
    Public Property Phone() As String
        Get
            Return strPhone
        End Get
        Set(ByVal Value As String)
            strPhone = Value
        End Set
    End Property
    Public Property Extension() As String
        Get
            Return strExtension
        End Get
        Set(ByVal Value As String)
            strExtension = Value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(ByVal Value As String)
            strTitle = Value
        End Set
    End Property
    ''' <summary>
    ''' Not stored in the table. GetAssetDetails rebuilds it from Title, FirstName, MiddleName and
    ''' Surname, so setting it has no effect on what SetAssetDetails writes.
    ''' </summary>
    Public Property FullName() As String
        Get
            Return strFullName
        End Get
        Set(ByVal Value As String)
            strFullName = Value
        End Set
    End Property
    Public Property FirstName() As String
        Get
            Return strFirstName
        End Get
        Set(ByVal Value As String)
            strFirstName = Value
        End Set
    End Property
    Public Property MiddleName() As String
        Get
            Return strMiddleName
        End Get
        Set(ByVal Value As String)
            strMiddleName = Value
        End Set
    End Property
    Public Property Surname() As String
        Get
            Return strSurname
        End Get
        Set(ByVal Value As String)
            strSurname = Value
        End Set
    End Property
    Public Property KnownAs() As String
        Get
            Return strKnownAs
        End Get
        Set(ByVal Value As String)
            strKnownAs = Value
        End Set
    End Property
    Public Property Company() As String
        Get
            Return strCompany
        End Get
        Set(ByVal Value As String)
            strCompany = Value
        End Set
    End Property
    ''' <summary>
    ''' Maps to the JobTitle column on load and save.
    ''' </summary>
    Public Property Position() As String
        Get
            Return strPosition
        End Get
        Set(ByVal Value As String)
            strPosition = Value
        End Set
    End Property
    ''' <summary>
    ''' Maps to BOrg1. Its caption in audit entries comes from a system label rather than fixed
    ''' text, as do the captions for Org2 and Location.
    ''' </summary>
    Public Property Org1() As String
        Get
            Return strOrg1
        End Get
        Set(ByVal Value As String)
            strOrg1 = Value
        End Set
    End Property
    Public Property Org2() As String
        Get
            Return strOrg2
        End Get
        Set(ByVal Value As String)
            strOrg2 = Value
        End Set
    End Property
    Public Property Org3() As String
        Get
            Return strOrg3
        End Get
        Set(ByVal Value As String)
            strOrg3 = Value
        End Set
    End Property
    Public Property Org4() As String
        Get
            Return strOrg4
        End Get
        Set(ByVal Value As String)
            strOrg4 = Value
        End Set
    End Property
    ''' <summary>
    ''' The contact's location, held in column BLocation, distinct from AssetLocation.
    ''' </summary>
    Public Property Location() As String
        Get
            Return strLocation
        End Get
        Set(ByVal Value As String)
            strLocation = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True and fills the fields when a row with intAssetID exists; otherwise returns False
    ''' and leaves every field as it was. Integer IDs, money amounts, flags and the two GUID strings
    ''' fall back to 0, False or empty text on NULL. Dates and the other strings keep their previous
    ''' values on NULL, which in a fresh instance means Date.MinValue and Nothing.
    ''' </summary>
    Public Function GetAssetDetails() As Boolean
        Dim blnRecordExists As Boolean = False

        ' A fresh database object is created for each call, so no connection is held between
        ' calls.
        Dim oData As New SqlDatabase(strConnectionString)
        Dim oReader As SqlClient.SqlDataReader
        Dim strSQL As String

        ' The correlated subquery fetches ModuleTypeID from the asset's type row and yields NULL
        ' when AssetTypeID matches no type; SQL Server raises an error if it matches more than
        ' one. Column names here must match the names read below, because the reader is indexed by
        ' name. intAssetID is an Integer, so its text is a plain number.
        strSQL = "SELECT AssetPID, SMSID, DateEntered, LastUpdated, AssetDisplayID, AssetTag, AssetTypeID, AssetManufacturerID, " _
        & "AssetStatusID, Quantity, SMSQuantity, SerialNumber, Model, Location, Configuration, IsComputer, ComputerName, " _
        & "PurchaseDate, PurchasePrice, PurchaseInvoice, Supplier, SupplierID, SaleDate, SalePrice, SaleInvoice, SoldTo, SoldToID, CurrentValue, TotalServiceCost, TotalDepreciation, Notes, " _
        & "IsUnderWarranty, WarrantyStartDate, WarrantyExpiryDate, WarrantyDetails, WarrantyTypeID, IsBeingServiced, " _
        & "LeasedFrom, LeaseSchedule, LeaseStartDate, LeaseExpiryDate, " _
        & "CompanyID, ContactID, CompanyIDGUID, ContactIDGUID, Title, FirstName, MiddleName, Surname, KnownAs, JobTitle, Company, BOrg1, BOrg2, BOrg3, " _
        & "BOrg4, BLocation, BExtension, BPhone, BFax, BMobile, BEmail, " _
        & "SiteID, SysReplication, " _
        & "(select ModuleTypeID from tbl_VersaAssetTypes where AssetTypeID = tbl_VersaAssets.AssetTypeID) AS ModuleTypeID " _
        & "FROM tbl_VersaAssets WHERE AssetID = " & intAssetID.ToString
        ' At most one row is expected for an AssetID, and only the first row read is used.
        oReader = oData.ExecuteReader(CommandType.Text, strSQL)
        ' When Read finds no row, the whole copy block is skipped and the result stays False.
        If oReader.Read Then
            blnRecordExists = True

            ' Each column is tested with IsDBNull before CType, because casting DBNull to Integer,
            ' DateTime, Decimal or Boolean throws InvalidCastException.
            If Not IsDBNull(oReader("AssetPID")) Then
                intAssetPID = CType(oReader("AssetPID"), Integer)
            Else
                intAssetPID = 0
            End If
            If Not IsDBNull(oReader("SMSID")) Then
                intSMSID = CType(oReader("SMSID"), Integer)
            Else
                intSMSID = 0
            End If
            ' Dates have no Else branch, so a NULL date keeps the field's prior value.
            ' SetAssetDetails writes NULL again only if that value is Date.MinValue.
            If Not IsDBNull(oReader("DateEntered")) Then
                datDateEntered = CType(oReader("DateEntered"), DateTime)
            End If
            If Not IsDBNull(oReader("LastUpdated")) Then
                datLastUpdated = CType(oReader("LastUpdated"), DateTime)
            End If
            If Not IsDBNull(oReader("PurchaseDate")) Then
                datPurchaseDate = CType(oReader("PurchaseDate"), DateTime)
            End If
            If Not IsDBNull(oReader("SaleDate")) Then
                datSaleDate = CType(oReader("SaleDate"), DateTime)
            End If
            If Not IsDBNull(oReader("WarrantyStartDate")) Then
                datWarrantyStartDate = CType(oReader("WarrantyStartDate"), DateTime)
            End If
            If Not IsDBNull(oReader("WarrantyExpiryDate")) Then
                datWarrantyExpiryDate = CType(oReader("WarrantyExpiryDate"), DateTime)
            End If
            If Not IsDBNull(oReader("LeaseStartDate")) Then
                datLeaseStartDate = CType(oReader("LeaseStartDate"), DateTime)
            End If
            If Not IsDBNull(oReader("LeaseExpiryDate")) Then
                datLeaseExpiryDate = CType(oReader("LeaseExpiryDate"), DateTime)
            End If

            ' Integer IDs reset to 0 on NULL, so a reused instance does not keep another asset's
            ' IDs.
            If Not IsDBNull(oReader("AssetTypeID")) Then
                intAssetTypeID = CType(oReader("AssetTypeID"), Integer)
            Else
                intAssetTypeID = 0
            End If
            ' ModuleTypeID comes from the subquery alias, so an asset with no matching type row
            ' loads as 0.
            If Not IsDBNull(oReader("ModuleTypeID")) Then
                intModuleTypeID = CType(oReader("ModuleTypeID"), Integer)
            Else
                intModuleTypeID = 0
            End If
            If Not IsDBNull(oReader("AssetManufacturerID")) Then
                intAssetManufacturerID = CType(oReader("AssetManufacturerID"), Integer)
            Else
                intAssetManufacturerID = 0
            End If
            If Not IsDBNull(oReader("AssetStatusID")) Then
                intAssetStatusID = CType(oReader("AssetStatusID"), Integer)
            Else
                intAssetStatusID = 0
            End If
            ' Quantity and SMSQuantity also load as 0 when NULL, which the audit comparison then
            ' treats the same as a stored 0.
            If Not IsDBNull(oReader("Quantity")) Then
                intQuantity = CType(oReader("Quantity"), Integer)
            Else
                intQuantity = 0
            End If
            If Not IsDBNull(oReader("SMSQuantity")) Then
                intSMSQuantity = CType(oReader("SMSQuantity"), Integer)
            Else
                intSMSQuantity = 0
            End If
            If Not IsDBNull(oReader("SupplierID")) Then
                intSupplierID = CType(oReader("SupplierID"), Integer)
            Else
                intSupplierID = 0
            End If
            If Not IsDBNull(oReader("SoldToID")) Then
                intSoldToID = CType(oReader("SoldToID"), Integer)
            Else
                intSoldToID = 0
            End If
            If Not IsDBNull(oReader("WarrantyTypeID")) Then
                intWarrantyTypeID = CType(oReader("WarrantyTypeID"), Integer)
            Else
                intWarrantyTypeID = 0
            End If

            ' Strings lack an Else branch, so a NULL column leaves the field as Nothing in a fresh
            ' instance. VB string comparison treats Nothing like empty text, which keeps the
            ' full-name logic and the audit checks working.
            If Not IsDBNull(oReader("AssetDisplayID")) Then
                strAssetDisplayID = CType(oReader("AssetDisplayID"), String)
            End If
            If Not IsDBNull(oReader("AssetTag")) Then
                strAssetTag = CType(oReader("AssetTag"), String)
            End If
            If Not IsDBNull(oReader("SerialNumber")) Then
                strSerialNumber = CType(oReader("SerialNumber"), String)
            End If
            If Not IsDBNull(oReader("Model")) Then
                strModel = CType(oReader("Model"), String)
            End If
            If Not IsDBNull(oReader("Location")) Then
                ' The asset's own Location column goes into strAssetLocation, not strLocation.
                strAssetLocation = CType(oReader("Location"), String)
            End If
            If Not IsDBNull(oReader("Configuration")) Then
                strConfiguration = CType(oReader("Configuration"), String)
            End If
            If Not IsDBNull(oReader("ComputerName")) Then
                strComputerName = CType(oReader("ComputerName"), String)
            End If
            If Not IsDBNull(oReader("Supplier")) Then
                strSupplier = CType(oReader("Supplier"), String)
            End If
            If Not IsDBNull(oReader("PurchaseInvoice")) Then
                strPurchaseInvoice = CType(oReader("PurchaseInvoice"), String)
            End If
            If Not IsDBNull(oReader("SaleInvoice")) Then
                strSaleInvoice = CType(oReader("SaleInvoice"), String)
            End If
            If Not IsDBNull(oReader("SoldTo")) Then
                strSoldTo = CType(oReader("SoldTo"), String)
            End If
            If Not IsDBNull(oReader("Notes")) Then
                strNotes = CType(oReader("Notes"), String)
            End If
            If Not IsDBNull(oReader("WarrantyDetails")) Then
                strWarrantyDetails = CType(oReader("WarrantyDetails"), String)
            End If
            If Not IsDBNull(oReader("LeasedFrom")) Then
                strLeasedFrom = CType(oReader("LeasedFrom"), String)
            End If
            If Not IsDBNull(oReader("LeaseSchedule")) Then
                strLeaseSchedule = CType(oReader("LeaseSchedule"), String)
            End If

            ' NULL amounts load as zero, so the audit comparison treats a NULL and a stored 0 as
            ' equal.
            If Not IsDBNull(oReader("PurchasePrice")) Then
                decPurchasePrice = CType(oReader("PurchasePrice"), Decimal)
            Else
                decPurchasePrice = CType(0, Decimal)
            End If
            If Not IsDBNull(oReader("SalePrice")) Then
                decSalePrice = CType(oReader("SalePrice"), Decimal)
            Else
                decSalePrice = CType(0, Decimal)
            End If
            If Not IsDBNull(oReader("CurrentValue")) Then
                decCurrentValue = CType(oReader("CurrentValue"), Decimal)
            Else
                decCurrentValue = CType(0, Decimal)
            End If
            If Not IsDBNull(oReader("TotalServiceCost")) Then
                decTotalServiceCost = CType(oReader("TotalServiceCost"), Decimal)
            Else
                decTotalServiceCost = CType(0, Decimal)
            End If
            If Not IsDBNull(oReader("TotalDepreciation")) Then
                decTotalDepreciation = CType(oReader("TotalDepreciation"), Decimal)
            Else
                decTotalDepreciation = CType(0, Decimal)
            End If

            ' NULL flags load as False, which SetAssetDetails then stores as 0.
            If Not IsDBNull(oReader("IsComputer")) Then
                blnIsComputer = CType(oReader("IsComputer"), Boolean)
            Else
                blnIsComputer = False
            End If
            If Not IsDBNull(oReader("IsUnderWarranty")) Then
                blnIsUnderWarranty = CType(oReader("IsUnderWarranty"), Boolean)
            Else
                blnIsUnderWarranty = False
            End If
            If Not IsDBNull(oReader("IsBeingServiced")) Then
                blnIsBeingServiced = CType(oReader("IsBeingServiced"), Boolean)
            Else
                blnIsBeingServiced = False
            End If

            ' Company and contact IDs reset to 0 on NULL, like the other integer IDs.
            If Not IsDBNull(oReader("CompanyID")) Then
                intCompanyID = CType(oReader("CompanyID"), Integer)
            Else
                intCompanyID = 0
            End If
            If Not IsDBNull(oReader("ContactID")) Then
                intContactID = CType(oReader("ContactID"), Integer)
            Else
                intContactID = 0
            End If
            ' Among the text fields, only the two GUID columns reset to empty text on NULL.
            If Not IsDBNull(oReader("CompanyIDGUID")) Then
                strCompanyIDGUID = CType(oReader("CompanyIDGUID"), String)
            Else
                strCompanyIDGUID = ""
            End If
            If Not IsDBNull(oReader("ContactIDGUID")) Then
                strContactIDGUID = CType(oReader("ContactIDGUID"), String)
            Else
                strContactIDGUID = ""
            End If
            ' The name parts keep their prior values on NULL, so they feed the full-name build
            ' with whatever the field already held.
            If Not IsDBNull(oReader("Title")) Then
                strTitle = CType(oReader("Title"), String)
            End If
            If Not IsDBNull(oReader("FirstName")) Then
                strFirstName = CType(oReader("FirstName"), String)
            End If
            If Not IsDBNull(oReader("MiddleName")) Then
                strMiddleName = CType(oReader("MiddleName"), String)
            End If
            If Not IsDBNull(oReader("Surname")) Then
                strSurname = CType(oReader("Surname"), String)
            End If
            If Not IsDBNull(oReader("KnownAs")) Then
                strKnownAs = CType(oReader("KnownAs"), String)
            End If

            ' strFullName is cleared first so a previous load's name cannot leak in. Each
            ' non-empty part is appended with one space only when something already precedes it,
            ' so missing parts leave no leading or doubled spaces. For example, Title "Mr",
            ' FirstName Nothing, MiddleName "" and Surname "K" give "Mr K".
            strFullName = ""
            If strTitle <> "" Then
                strFullName = strTitle
            End If
            ' The same join step repeats for the first, middle and surname. A part that is Nothing
            ' compares equal to empty text and is skipped.
            If strFirstName <> "" Then
                If strFullName <> "" Then
                    strFullName = strFullName & " " & strFirstName
                Else
                    strFullName = strFirstName
                End If
            End If
            If strMiddleName <> "" Then
                If strFullName <> "" Then
                    strFullName = strFullName & " " & strMiddleName
                Else
                    strFullName = strMiddleName
                End If
            End If
            If strSurname <> "" Then
                If strFullName <> "" Then
                    strFullName = strFullName & " " & strSurname
                Else
                    strFullName = strSurname
                End If
            End If

            ' Company and the B-prefixed contact columns are independent of the name build, so
            ' their order here does not affect the result.
            If Not IsDBNull(oReader("Company")) Then
                strCompany = CType(oReader("Company"), String)
            End If
            ' JobTitle feeds the Position property.
            If Not IsDBNull(oReader("JobTitle")) Then
                strPosition = CType(oReader("JobTitle"), String)
            End If
            ' BOrg1 to BOrg4 fill Org1 to Org4 in order.
            If Not IsDBNull(oReader("BOrg1")) Then
                strOrg1 = CType(oReader("BOrg1"), String)
            End If
            If Not IsDBNull(oReader("BOrg2")) Then
                strOrg2 = CType(oReader("BOrg2"), String)
            End If
            If Not IsDBNull(oReader("BOrg3")) Then
                strOrg3 = CType(oReader("BOrg3"), String)
            End If
            If Not IsDBNull(oReader("BOrg4")) Then
                strOrg4 = CType(oReader("BOrg4"), String)
            End If
            ' BLocation feeds the contact Location property, not AssetLocation.
            If Not IsDBNull(oReader("BLocation")) Then
                strLocation = CType(oReader("BLocation"), String)
            End If
            If Not IsDBNull(oReader("BPhone")) Then
                strPhone = CType(oReader("BPhone"), String)
            End If
            If Not IsDBNull(oReader("BExtension")) Then
                strExtension = CType(oReader("BExtension"), String)
            End If
            If Not IsDBNull(oReader("BFax")) Then
                strFax = CType(oReader("BFax"), String)
            End If
            If Not IsDBNull(oReader("BMobile")) Then
                strMobile = CType(oReader("BMobile"), String)
            End If
            If Not IsDBNull(oReader("BEmail")) Then
                strEmail = CType(oReader("BEmail"), String)
            End If
        End If

        ' The reader is closed on both paths, whether or not a row was found, before the result is
        ' returned.
        oReader.Close()
        oReader = Nothing
        oData = Nothing

        Return blnRecordExists
    End Function
    ''' <summary>
    ''' Updates only the SMSID column of the row keyed by intAssetID. Returns True when at least one
    ''' row changed and False when no such row exists. The intSMSID field is not changed, so the
    ''' SMSID property keeps its old value until the next load or save reads it back.
    ''' </summary>
    Public Function SetSMSID(ByVal intNewSMSID As Integer) As Boolean
        Dim blnSuccess As Boolean
        Dim oData As New SqlDatabase(strConnectionString)
        Dim intAffectedRows As Integer
        Dim strSQL As String

        ' Both values are integers rendered as text, so the statement needs no quoting.
        strSQL = "UPDATE tbl_VersaAssets SET SMSID = " & intNewSMSID.ToString & " WHERE AssetID = " & intAssetID.ToString
        intAffectedRows = oData.ExecuteNonQuery(CommandType.Text, strSQL)
        oData = Nothing

        ' The affected-row count is the only success signal; a database error surfaces as an
        ' exception from ExecuteNonQuery, not as False.
        If intAffectedRows > 0 Then
            blnSuccess = True
        Else
            blnSuccess = False
        End If
        Return blnSuccess
    End Function
    ''' <summary>
    ''' Inserts or updates the row for intAssetID. A first query chooses between INSERT and UPDATE,
    ''' and then one statement writes every listed column from the fields. Returns True when that
    ''' statement affects a row. Load the object with GetAssetDetails, or set every property, before
    ''' calling, since unset fields overwrite stored values.
    ''' </summary>
    Public Function SetAssetDetails() As Boolean
        Dim blnSuccess As Boolean = False
        Dim oData As New SqlDatabase(strConnectionString)
        Dim intAffectedRows As Integer
        Dim strSQL, strFields, strValues As String
        Dim oReader As SqlClient.SqlDataReader

        ' This lookup tests whether the row exists. For an existing row it also reloads SMSID into
        ' the field, so the UPDATE writes back the stored SMSID rather than the property value.
        strSQL = "SELECT AssetID, SMSID FROM tbl_VersaAssets WHERE AssetID = " & intAssetID.ToString
        oReader = oData.ExecuteReader(CommandType.Text, strSQL)
        ' Here blnSuccess means only that the row exists; it is overwritten with the result of the
        ' write at the end.
        If oReader.Read Then
            blnSuccess = True

            ' A NULL SMSID becomes 0, which the UPDATE then stores as 0 rather than NULL.
            If Not IsDBNull(oReader("SMSID")) Then
                intSMSID = CType(oReader("SMSID"), Integer)
            Else
                intSMSID = 0
            End If
        End If

        ' The existence check and the SMSID capture are finished before the write statement is
        ' built.
        oReader.Close()
        oReader = Nothing

        ' With no row for intAssetID, a new row is inserted with AssetID supplied explicitly, so
        ' the caller chooses the key, not the database.
        If Not blnSuccess Then
            ' The column list and the value list below must stay in the same order. Adding a
            ' column means adding its value at the matching position in strValues.
            strFields = "(AssetID, AssetPID, SMSID, SiteID, DateEntered, LastUpdated, AssetDisplayID, AssetTag, AssetTypeID, AssetManufacturerID, " _
            & "AssetStatusID, Quantity, SMSQuantity, SerialNumber, Model, Location, Configuration, Notes, IsComputer, ComputerName, " _
            & "PurchaseDate, PurchasePrice, PurchaseInvoice, Supplier, SupplierID, SaleDate, SalePrice, SaleInvoice, SoldTo, SoldToID, " _
            & "CurrentValue, TotalServiceCost, TotalDepreciation, " _
            & "IsUnderWarranty, WarrantyStartDate, WarrantyExpiryDate, WarrantyTypeID, WarrantyDetails, " _
            & "LeasedFrom, LeaseSchedule, LeaseStartDate, LeaseExpiryDate, " _
            & "CompanyID, ContactID, CompanyIDGUID, ContactIDGUID, Title, FirstName, MiddleName, Surname, KnownAs, " _
            & "JobTitle, Company, BOrg1, BOrg2, BLocation, BPhone, BExtension, BFax, BMobile, BEmail, " _
            & "IsBeingServiced, SysReplication)"
            ' DateEntered and LastUpdated both receive the current time in yyyy/MM/dd HH:mm:ss
            ' form. Text is wrapped as N'...' with each single quote doubled, so an AssetTag of
            ' rack 'A' becomes N'rack ''A'''.
            strValues = "(" & intAssetID.ToString & ", " & intAssetPID.ToString & ", " & intSMSID.ToString & ", " & intSiteID.ToString & ", '" & Format(Now, "yyyy/MM/dd HH:mm:ss") _
            & "', '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', N'" & Replace(strAssetDisplayID, "'", "''") _
            & "', N'" & Replace(strAssetTag, "'", "''") & "', " & intAssetTypeID.ToString & ", " & intAssetManufacturerID.ToString & ", " & intAssetStatusID.ToString _
            & ", " & intQuantity.ToString & ", " & intSMSQuantity.ToString _
            & ", N'" & Replace(strSerialNumber, "'", "''") & "', N'" & Replace(strModel, "'", "''") & "', N'" & Replace(strAssetLocation, "'", "''") & "', N'" _
            & Replace(strConfiguration, "'", "''") & "', N'" & Replace(strNotes, "'", "''") & "', "
            ' Booleans become the bit literals 1 and 0.
            If blnIsComputer = True Then
                strValues = strValues & "1, "
            Else
                strValues = strValues & "0, "
            End If
            ' ComputerName follows IsComputer in both lists, so these two appends must stay in
            ' this order.
            strValues = strValues & "N'" & Replace(strComputerName, "'", "''") & "', "
            ' Date.MinValue stands for no date and becomes SQL NULL; any other date is written as
            ' quoted text in the same format as the timestamps.
            If datPurchaseDate = Date.MinValue Then
                strValues = strValues & "NULL, "
            Else
                strValues = strValues & "'" & Format(datPurchaseDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            ' Each amount goes through CONVERT(money, ...) on the server, using the text that the
            ' Decimal's ToString produces.
            strValues = strValues & "CONVERT(money, " & decPurchasePrice.ToString & "), N'" & Replace(strPurchaseInvoice, "'", "''") & "', N'" _
            & Replace(strSupplier, "'", "''") & "', " & intSupplierID.ToString & ", "
            ' The sale date follows the same MinValue-to-NULL rule.
            If datSaleDate = Date.MinValue Then
                strValues = strValues & "NULL, "
            Else
                strValues = strValues & "'" & Format(datSaleDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            ' SalePrice, CurrentValue, TotalServiceCost and TotalDepreciation are converted the
            ' same way as PurchasePrice.
            strValues = strValues & "CONVERT(money, " & decSalePrice.ToString & "), N'" & Replace(strSaleInvoice, "'", "''") & "', N'" & Replace(strSoldTo, "'", "''") & "', " & intSoldToID.ToString & ", " _
            & "CONVERT(money, " & decCurrentValue.ToString & "), CONVERT(money, " & decTotalServiceCost.ToString & "), CONVERT(money, " & decTotalDepreciation.ToString & "), "
            If blnIsUnderWarranty = True Then
                strValues = strValues & "1, "
            Else
                strValues = strValues & "0, "
            End If
            ' The warranty start and expiry dates each become NULL when left at Date.MinValue.
            If datWarrantyStartDate = Date.MinValue Then
                strValues = strValues & "NULL, "
            Else
                strValues = strValues & "'" & Format(datWarrantyStartDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            If datWarrantyExpiryDate = Date.MinValue Then
                strValues = strValues & "NULL, "
            Else
                strValues = strValues & "'" & Format(datWarrantyExpiryDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            ' WarrantyTypeID comes before WarrantyDetails here, matching the column list.
            strValues = strValues & intWarrantyTypeID.ToString & ", N'" & Replace(strWarrantyDetails, "'", "''") & "', N'" _
            & Replace(strLeasedFrom, "'", "''") & "', N'" & Replace(strLeaseSchedule, "'", "''") & "', "
            ' The lease dates follow the same NULL rule.
            If datLeaseStartDate = Date.MinValue Then
                strValues = strValues & "NULL, "
            Else
                strValues = strValues & "'" & Format(datLeaseStartDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            If datLeaseExpiryDate = Date.MinValue Then
                strValues = strValues & "NULL, "
            Else
                strValues = strValues & "'" & Format(datLeaseExpiryDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            ' CompanyIDGUID and ContactIDGUID are quoted without the N prefix, while the remaining
            ' contact fields are N-prefixed. strPosition fills JobTitle, and strLocation fills
            ' BLocation.
            strValues = strValues & intCompanyID.ToString & ", " & intContactID.ToString & ", '" & Replace(strCompanyIDGUID, "'", "''") & "', '" & Replace(strContactIDGUID, "'", "''") & "', N'" _
            & Replace(strTitle, "'", "''") & "', N'" & Replace(strFirstName, "'", "''") & "', N'" & Replace(strMiddleName, "'", "''") & "', N'" & Replace(strSurname, "'", "''") & "', N'" & Replace(strKnownAs, "'", "''") & "', N'" _
            & Replace(strPosition, "'", "''") & "', N'" & Replace(strCompany, "'", "''") & "', N'" & Replace(strOrg1, "'", "''") & "', N'" & Replace(strOrg2, "'", "''") & "', N'" & Replace(strLocation, "'", "''") & "', N'" _
            & Replace(strPhone, "'", "''") & "', N'" & Replace(strExtension, "'", "''") & "', N'" & Replace(strFax, "'", "''") & "', N'" & Replace(strMobile, "'", "''") & "', N'" & Replace(strEmail, "'", "''") & "', "
            ' IsBeingServiced and SysReplication are the last two columns, so their values close
            ' the list.
            If blnIsBeingServiced = True Then
                strValues = strValues & "1, "
            Else
                strValues = strValues & "0, "
            End If
            strValues = strValues & intSysReplication.ToString & ")"
            strSQL = "INSERT INTO tbl_VersaAssets " & strFields & " VALUES " & strValues
        Else
            ' For an existing row, AssetID, SiteID and DateEntered are not in the SET list, so
            ' they keep their stored values, and LastUpdated is stamped with the current time.
            ' SMSID here is the value just reloaded from the row.
            strSQL = "UPDATE tbl_VersaAssets Set AssetPID = " & intAssetPID.ToString & ", SMSID = " & intSMSID.ToString & ", LastUpdated = '" & Format(Now, "yyyy/MM/dd HH:mm:ss") _
            & "', AssetDisplayID = N'" & Replace(strAssetDisplayID, "'", "''") _
            & "', AssetTag = N'" & Replace(strAssetTag, "'", "''") & "', AssetTypeID = " & intAssetTypeID.ToString & ", AssetManufacturerID = " & intAssetManufacturerID.ToString & ", AssetStatusID = " & intAssetStatusID.ToString _
            & ", Quantity = " & intQuantity.ToString & ", SMSQuantity = " & intSMSQuantity.ToString _
            & ", SerialNumber = N'" & Replace(strSerialNumber, "'", "''") & "', Model = N'" & Replace(strModel, "'", "''") & "', Location = N'" & Replace(strAssetLocation, "'", "''") & "', Configuration = N'" & Replace(strConfiguration, "'", "''") _
            & "', Notes = N'" & Replace(strNotes, "'", "''") & "', "
            ' The flags use the same 1 or 0 literals as the insert branch.
            If blnIsComputer = True Then
                strSQL = strSQL & "IsComputer = 1, "
            Else
                strSQL = strSQL & "IsComputer = 0, "
            End If
            strSQL = strSQL & "ComputerName = N'" & Replace(strComputerName, "'", "''") & "', "
            ' Each date column gets the same MinValue-to-NULL rule as in the insert branch.
            If datPurchaseDate = Date.MinValue Then
                strSQL = strSQL & "PurchaseDate = NULL, "
            Else
                strSQL = strSQL & "PurchaseDate = '" & Format(datPurchaseDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            ' The money and invoice columns mirror the insert branch.
            strSQL = strSQL & "PurchasePrice = CONVERT(money, " & decPurchasePrice.ToString & "), PurchaseInvoice = N'" & Replace(strPurchaseInvoice, "'", "''") _
            & "', Supplier = N'" & Replace(strSupplier, "'", "''") & "', SupplierID = " & intSupplierID.ToString & ", "
            If datSaleDate = Date.MinValue Then
                strSQL = strSQL & "SaleDate = NULL, "
            Else
                strSQL = strSQL & "SaleDate = '" & Format(datSaleDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            strSQL = strSQL & "SalePrice = CONVERT(money, " & decSalePrice.ToString & "), SaleInvoice = N'" & Replace(strSaleInvoice, "'", "''") & "', SoldTo = N'" _
            & Replace(strSoldTo, "'", "''") & "', SoldToID = " & intSoldToID.ToString & ", " _
            & "CurrentValue = CONVERT(money, " & decCurrentValue.ToString & "), TotalServiceCost = CONVERT(money, " & decTotalServiceCost.ToString & "), TotalDepreciation = CONVERT(money, " & decTotalDepreciation.ToString & "), "
            ' The warranty flag is written before the four date columns.
            If blnIsUnderWarranty = True Then
                strSQL = strSQL & "IsUnderWarranty = 1, "
            Else
                strSQL = strSQL & "IsUnderWarranty = 0, "
            End If
            If datWarrantyStartDate = Date.MinValue Then
                strSQL = strSQL & "WarrantyStartDate = NULL, "
            Else
                strSQL = strSQL & "WarrantyStartDate = '" & Format(datWarrantyStartDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            If datWarrantyExpiryDate = Date.MinValue Then
                strSQL = strSQL & "WarrantyExpiryDate = NULL, "
            Else
                strSQL = strSQL & "WarrantyExpiryDate = '" & Format(datWarrantyExpiryDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            If datLeaseStartDate = Date.MinValue Then
                strSQL = strSQL & "LeaseStartDate = NULL, "
            Else
                strSQL = strSQL & "LeaseStartDate = '" & Format(datLeaseStartDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            If datLeaseExpiryDate = Date.MinValue Then
                strSQL = strSQL & "LeaseExpiryDate = NULL, "
            Else
                strSQL = strSQL & "LeaseExpiryDate = '" & Format(datLeaseExpiryDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            ' Company and contact columns are written in the same forms as in the insert branch:
            ' the GUIDs as plain quoted text, and names and contact details as N-prefixed text.
            strSQL = strSQL & "WarrantyTypeID = " & intWarrantyTypeID.ToString & ", WarrantyDetails = '" & Replace(strWarrantyDetails, "'", "''") _
            & "', LeasedFrom = N'" & Replace(strLeasedFrom, "'", "''") & "', LeaseSchedule = N'" & Replace(strLeaseSchedule, "'", "''") _
            & "', CompanyID = " & intCompanyID.ToString & ", ContactID = " & intContactID.ToString & ", CompanyIDGUID = '" & Replace(strCompanyIDGUID, "'", "''") _
            & "', ContactIDGUID = '" & Replace(strContactIDGUID, "'", "''") & "', Title = N'" _
            & Replace(strTitle, "'", "''") & "', FirstName = N'" & Replace(strFirstName, "'", "''") & "', MiddleName = N'" & Replace(strMiddleName, "'", "''") _
            & "', Surname = N'" & Replace(strSurname, "'", "''") & "', KnownAs = N'" & Replace(strKnownAs, "'", "''") _
            & "', JobTitle = N'" & Replace(strPosition, "'", "''") & "', Company = N'" & Replace(strCompany, "'", "''") _
            & "', BOrg1 = N'" & Replace(strOrg1, "'", "''") & "', BOrg2 = N'" & Replace(strOrg2, "'", "''") & "', BLocation = N'" & Replace(strLocation, "'", "''") _
            & "', BPhone = N'" & Replace(strPhone, "'", "''") & "', BExtension = N'" & Replace(strExtension, "'", "''") & "', BFax = N'" & Replace(strFax, "'", "''") _
            & "', BMobile = N'" & Replace(strMobile, "'", "''") & "', BEmail = N'" & Replace(strEmail, "'", "''") & "', "
            ' IsBeingServiced is written as 1 or 0.
            If blnIsBeingServiced = True Then
                strSQL = strSQL & "IsBeingServiced = 1, "
            Else
                strSQL = strSQL & "IsBeingServiced = 0, "
            End If
            ' The WHERE clause on intAssetID limits the update to this asset's row.
            strSQL = strSQL & "SysReplication = " & intSysReplication.ToString & " WHERE AssetID = " & intAssetID.ToString
        End If

        ' Runs whichever statement was built. Only the row count decides the return value.
        intAffectedRows = oData.ExecuteNonQuery(CommandType.Text, strSQL)
        oData = Nothing

        If intAffectedRows > 0 Then
            blnSuccess = True
        Else
            blnSuccess = False
        End If
        Return blnSuccess
    End Function
    ''' <summary>
    ''' Links an asset to a record of a given record type and returns the number of rows affected.
    ''' An existing link, including one marked Removed, is revived by setting Removed to 0 instead
    ''' of inserting a second row. The parameters intAssetID and intSiteID and the local
    ''' intSysReplication shadow the fields of the same names, so the instance's own values are
    ''' neither read nor changed.
    ''' </summary>
    Public Function AddAssetToRecord(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intAssetID As Integer, ByVal intSiteID As Integer) As Integer
        Dim blnDoAdd As Boolean
        Dim oData As SqlDatabase
        Dim intSysReplication As Integer = 0
        Dim intAffectedRows As Integer = 0
        Dim strSQL As String = String.Empty
        Dim oReader As SqlClient.SqlDataReader

        blnDoAdd = True

        oData = New SqlDatabase(strConnectionString)

        ' Any existing row for this record, record type and asset, removed or not, switches the
        ' method to the update branch.
        strSQL = "SELECT AssetID FROM tbl_RecordAssets WHERE RecordID = " & intRecordID.ToString & " AND RecordTypeID = " & intRecordTypeID.ToString & " AND AssetID = " & intAssetID.ToString
        oReader = oData.ExecuteReader(CommandType.Text, strSQL)
        If oReader.Read Then
            blnDoAdd = False
        End If
        oReader.Close()
        oReader = Nothing

        ' SysReplication is 2 raised to the site number, converted from Double: site 0 gives 1,
        ' and site 3 gives 8. From site 31 upward the result exceeds Integer.MaxValue, and CType
        ' throws OverflowException.
        intSysReplication = CType(2 ^ intSiteID, Integer)

        ' The insert stores the site and sets Removed to 0. The update leaves the stored SiteID
        ' alone and only clears Removed and refreshes SysReplication.
        If blnDoAdd Then
            strSQL = "INSERT INTO tbl_RecordAssets (RecordID, RecordTypeID, SiteID, AssetID, Removed, SysReplication) VALUES (" _
            & intRecordID.ToString & ", " & intRecordTypeID.ToString & ", " & intSiteID.ToString & ", " & intAssetID.ToString & ", 0, " & intSysReplication.ToString & ")"
        Else
            strSQL = "UPDATE tbl_RecordAssets SET Removed = 0, SysReplication = " & intSysReplication.ToString & " WHERE AssetID = " & intAssetID.ToString _
            & " AND RecordID = " & intRecordID.ToString & " AND RecordTypeID = " & intRecordTypeID.ToString
        End If

        ' Returns the raw row count from whichever statement ran.
        intAffectedRows = oData.ExecuteNonQuery(CommandType.Text, strSQL)
        oData = Nothing

        Return intAffectedRows
    End Function
    ''' <summary>
    ''' Marks the link as removed instead of deleting it, so AddAssetToRecord can later revive the
    ''' same row. Returns 0 when no link exists, because the UPDATE matches nothing, and inserts
    ''' nothing in that case.
    ''' </summary>
    Public Function RemoveAssetFromRecord(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intAssetID As Integer, ByVal intSiteID As Integer) As Integer
        Dim oData As SqlDatabase
        Dim intAffectedRows As Integer = 0
        Dim strSQL As String = String.Empty
        Dim intSysReplication As Integer = 0

        oData = New SqlDatabase(strConnectionString)

        ' Same power-of-two value as in AddAssetToRecord, with the same overflow limit above site
        ' 30.
        intSysReplication = CType(2 ^ intSiteID, Integer)

        strSQL = "UPDATE tbl_RecordAssets SET Removed = 1, SysReplication = " & intSysReplication.ToString & " WHERE AssetID = " & intAssetID.ToString _
        & " AND RecordID = " & intRecordID.ToString & " AND RecordTypeID = " & intRecordTypeID.ToString

        intAffectedRows = oData.ExecuteNonQuery(CommandType.Text, strSQL)
        oData = Nothing

        Return intAffectedRows
    End Function
    ''' <summary>
    ''' Deletes any existing link for this template, record type and asset, then inserts one, so
    ''' repeated calls leave a single row from this path. Only the insert's count is returned; the
    ''' delete's count is discarded.
    ''' </summary>
    Public Function AddAssetToRecordTemplate(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer, ByVal intAssetID As Integer) As Integer
        Dim blnDoAdd As Boolean
        Dim oData As SqlDatabase
        Dim intCurrentRow As Integer = 0
        Dim intAffectedRows As Integer = 0
        Dim strSQL As String = String.Empty

        blnDoAdd = True

        oData = New SqlDatabase(strConnectionString)

        ' Running the delete first is what prevents duplicates. Without it, every call would add
        ' another identical row.
        RemoveAssetFromRecordTemplate(intTemplateID, intRecordTypeID, intAssetID)

        strSQL = "INSERT INTO tbl_RecordTemplatesAssets (TemplateID, RecordTypeID, AssetID) VALUES (" _
        & intTemplateID.ToString & ", " & intRecordTypeID.ToString & ", " & intAssetID.ToString & ")"

        ' The insert's affected-row count, normally 1, is the return value.
        intAffectedRows = oData.ExecuteNonQuery(CommandType.Text, strSQL)
        oData = Nothing

        Return intAffectedRows
    End Function
    ''' <summary>
    ''' Hard-deletes every matching template link, unlike the Removed flag used by
    ''' RemoveAssetFromRecord. Returns how many rows were deleted, with 0 meaning there was none.
    ''' </summary>
    Public Function RemoveAssetFromRecordTemplate(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer, ByVal intAssetID As Integer) As Integer
        Dim blnDoAdd As Boolean
        Dim oData As SqlDatabase
        Dim intCurrentRow As Integer = 0
        Dim intAffectedRows As Integer = 0
        Dim strSQL As String = String.Empty

        blnDoAdd = True

        oData = New SqlDatabase(strConnectionString)

        strSQL = "DELETE FROM tbl_RecordTemplatesAssets WHERE TemplateID = " & intTemplateID.ToString & " AND RecordTypeID = " & intRecordTypeID.ToString & " AND AssetID = " & intAssetID.ToString
        intAffectedRows = oData.ExecuteNonQuery(CommandType.Text, strSQL)
        oData = Nothing

        Return intAffectedRows
    End Function
    ''' <summary>
    ''' Compares an old and a new snapshot of the same asset and writes one audit entry per changed
    ''' field or field group through Update_AuditLog. Each entry is keyed by the new object's
    ''' AssetID, the site, a fixed numeric code per check, and the logging user. The ID-to-name
    ''' lookups run on this instance's connection string, not on either snapshot's. Always returns
    ''' True.
    ''' </summary>
    Public Function GenerateAuditLogs(ByVal oVersaAssetDetailsOld As VersaAssetDetails, ByVal oVersaAssetDetailsNew As VersaAssetDetails, ByVal oVersaAssetAuditLog As VersaAsset_AuditLog, ByVal intSiteID As Integer, ByVal intLoggedByID As Integer, ByVal oGlobalSettings As GlobalSettings) As Boolean
        Dim intAddResult As Integer
        Dim strContent As String
        '#### Basic Details ####
        If oVersaAssetDetailsNew.AssetDisplayID <> oVersaAssetDetailsOld.AssetDisplayID Then
            ' VB string comparison treats Nothing and empty text as equal, so a field going from
            ' unset to empty logs nothing. Each single-field entry holds a label, the HTML-encoded
            ' old value and the HTML-encoded new value, separated by double line-break tags.
            strContent = "Asset Display ID changed from" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.AssetDisplayID) & "<br><br>" & "to" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.AssetDisplayID)
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 1, intLoggedByID, strContent)
        End If
        If oVersaAssetDetailsNew.AssetTag <> oVersaAssetDetailsOld.AssetTag Then
            ' The tag check follows the same pattern, under its own code.
            strContent = "Asset Tag changed from" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.AssetTag) & "<br><br>" & "to" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.AssetTag)
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 2, intLoggedByID, strContent)
        End If
        If oVersaAssetDetailsNew.AssetTypeID <> oVersaAssetDetailsOld.AssetTypeID Then
            ' ID changes are logged by name. An ID with no matching row, such as 0 when no type
            ' row has that ID, reads as Unassigned.
            strContent = "Asset Type changed from" & "<br><br>" & HttpUtility.HtmlEncode(GetAssetType(oVersaAssetDetailsOld.AssetTypeID)) & "<br><br>" & "to" & "<br><br>" & HttpUtility.HtmlEncode(GetAssetType(oVersaAssetDetailsNew.AssetTypeID))
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 3, intLoggedByID, strContent)
        End If
        If oVersaAssetDetailsNew.AssetManufacturerID <> oVersaAssetDetailsOld.AssetManufacturerID Then
            ' Manufacturer names are looked up the same way, for both the old and the new ID.
            strContent = "Asset Manufacturer changed from" & "<br><br>" & HttpUtility.HtmlEncode(GetAssetManufacturer(oVersaAssetDetailsOld.AssetManufacturerID)) & "<br><br>" & "to" & "<br><br>" & HttpUtility.HtmlEncode(GetAssetManufacturer(oVersaAssetDetailsNew.AssetManufacturerID))
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 4, intLoggedByID, strContent)
        End If
        If oVersaAssetDetailsNew.AssetStatusID <> oVersaAssetDetailsOld.AssetStatusID Then
            ' Status names come from the status lookup table.
            strContent = "Asset Status changed from" & "<br><br>" & HttpUtility.HtmlEncode(GetAssetStatus(oVersaAssetDetailsOld.AssetStatusID)) & "<br><br>" & "to" & "<br><br>" & HttpUtility.HtmlEncode(GetAssetStatus(oVersaAssetDetailsNew.AssetStatusID))
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 5, intLoggedByID, strContent)
        End If
        If oVersaAssetDetailsNew.Quantity <> oVersaAssetDetailsOld.Quantity Then
            ' Integers need no HTML encoding, so Quantity is written with ToString directly.
            strContent = "Asset Quantity changed from" & "<br><br>" & oVersaAssetDetailsOld.Quantity.ToString & "<br><br>" & "to" & "<br><br>" & oVersaAssetDetailsNew.Quantity.ToString
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 6, intLoggedByID, strContent)
        End If
        If oVersaAssetDetailsNew.SMSQuantity <> oVersaAssetDetailsOld.SMSQuantity Then
            strContent = "Asset SMS Quantity changed from" & "<br><br>" & oVersaAssetDetailsOld.SMSQuantity.ToString & "<br><br>" & "to" & "<br><br>" & oVersaAssetDetailsNew.SMSQuantity.ToString
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 7, intLoggedByID, strContent)
        End If
        If oVersaAssetDetailsNew.SerialNumber <> oVersaAssetDetailsOld.SerialNumber Then
            ' Serial number, model, location, configuration and notes each get their own entry
            ' with encoded text.
            strContent = "Asset Serial Number changed from" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.SerialNumber) & "<br><br>" & "to" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.SerialNumber)
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 8, intLoggedByID, strContent)
        End If
        If oVersaAssetDetailsNew.Model <> oVersaAssetDetailsOld.Model Then
            strContent = "Asset Model changed from" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Model) & "<br><br>" & "to" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Model)
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 9, intLoggedByID, strContent)
        End If
        If oVersaAssetDetailsNew.AssetLocation <> oVersaAssetDetailsOld.AssetLocation Then
            strContent = "Asset Location changed from" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.AssetLocation) & "<br><br>" & "to" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.AssetLocation)
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 10, intLoggedByID, strContent)
        End If
        If oVersaAssetDetailsNew.Configuration <> oVersaAssetDetailsOld.Configuration Then
            strContent = "Asset Configuration changed from" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Configuration) & "<br><br>" & "to" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Configuration)
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 11, intLoggedByID, strContent)
        End If
        If oVersaAssetDetailsNew.Notes <> oVersaAssetDetailsOld.Notes Then
            strContent = "Asset Notes changed from" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Notes) & "<br><br>" & "to" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Notes)
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 12, intLoggedByID, strContent)
        End If
        If oVersaAssetDetailsNew.ComputerName <> oVersaAssetDetailsOld.ComputerName Then
            strContent = "Asset Computer Name changed from" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.ComputerName) & "<br><br>" & "to" & "<br><br>" & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.ComputerName)
            ' Computer name changes are logged under code 14.
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 14, intLoggedByID, strContent)
        End If
        '#### Financial Details ####
        If oVersaAssetDetailsNew.PurchaseDate <> oVersaAssetDetailsOld.PurchaseDate _
        Or oVersaAssetDetailsNew.PurchasePrice <> oVersaAssetDetailsOld.PurchasePrice _
        Or oVersaAssetDetailsNew.SaleDate <> oVersaAssetDetailsOld.SaleDate _
        Or oVersaAssetDetailsNew.SalePrice <> oVersaAssetDetailsOld.SalePrice _
        Or oVersaAssetDetailsNew.SupplierID <> oVersaAssetDetailsOld.SupplierID _
        Or oVersaAssetDetailsNew.PurchaseInvoice <> oVersaAssetDetailsOld.PurchaseInvoice _
        Or oVersaAssetDetailsNew.SoldToID <> oVersaAssetDetailsOld.SoldToID _
        Or oVersaAssetDetailsNew.SaleInvoice <> oVersaAssetDetailsOld.SaleInvoice Then
            ' A change in any one of eight purchase and sale fields logs the whole group under one
            ' code, with the full old and new sets, so a reader sees each change in context. Dates
            ' use their default string form, so an unset date prints as Date.MinValue rather than
            ' blank.
            strContent = "Asset Purchase / Sale Details changed from" _
            & "<br><br>Purchase Date: " & oVersaAssetDetailsOld.PurchaseDate.ToString _
            & "<br>Purchase Price: " & oVersaAssetDetailsOld.PurchasePrice.ToString _
            & "<br>Supplier: " & HttpUtility.HtmlEncode(GetSupplier(oVersaAssetDetailsOld.SupplierID)) _
            & "<br>Purchase Invoice: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.PurchaseInvoice) _
            & "<br>Sale Date: " & oVersaAssetDetailsOld.SaleDate _
            & "<br>Sale Price: " & oVersaAssetDetailsOld.SalePrice.ToString _
            & "<br>Sold To: " & HttpUtility.HtmlEncode(GetSoldTo(oVersaAssetDetailsOld.SoldToID)) _
            & "<br>Invoice: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.SaleInvoice) _
            & "<br><br><br>to<br><br>Purchase Date: " & oVersaAssetDetailsNew.PurchaseDate.ToString _
            & "<br>Purchase Price: " & oVersaAssetDetailsNew.PurchasePrice.ToString _
            & "<br>Supplier: " & HttpUtility.HtmlEncode(GetSupplier(oVersaAssetDetailsNew.SupplierID)) _
            & "<br>Purchase Invoice: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.PurchaseInvoice) _
            & "<br>Sale Date: " & oVersaAssetDetailsNew.SaleDate _
            & "<br>Sale Price: " & oVersaAssetDetailsNew.SalePrice.ToString _
            & "<br>Sold To: " & HttpUtility.HtmlEncode(GetSoldTo(oVersaAssetDetailsNew.SoldToID)) _
            & "<br>Invoice: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.SaleInvoice)
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 15, intLoggedByID, strContent)
        End If
        If oVersaAssetDetailsNew.CurrentValue <> oVersaAssetDetailsOld.CurrentValue _
        Or oVersaAssetDetailsNew.TotalServiceCost <> oVersaAssetDetailsOld.TotalServiceCost _
        Or oVersaAssetDetailsNew.TotalDepreciation <> oVersaAssetDetailsOld.TotalDepreciation Then
            ' Current value, service cost and depreciation are compared as a group, and the
            ' Decimals are concatenated in their default string form.
            strContent = "Asset Financial Details changed from" & "<br><br>Current Value: " & oVersaAssetDetailsOld.CurrentValue & "<br>Total Service Cost: " & oVersaAssetDetailsOld.TotalServiceCost & "<br>Total Depreciation: " & oVersaAssetDetailsOld.TotalDepreciation _
            & "<br><br><br>to<br><br>Current Value: " & oVersaAssetDetailsNew.CurrentValue & "<br>Total Service Cost: " & oVersaAssetDetailsNew.TotalServiceCost & "<br>Total Depreciation: " & oVersaAssetDetailsNew.TotalDepreciation
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 16, intLoggedByID, strContent)
        End If
        If oVersaAssetDetailsNew.LeasedFrom <> oVersaAssetDetailsOld.LeasedFrom _
        Or oVersaAssetDetailsNew.LeaseSchedule <> oVersaAssetDetailsOld.LeaseSchedule _
        Or oVersaAssetDetailsNew.LeaseStartDate <> oVersaAssetDetailsOld.LeaseStartDate _
        Or oVersaAssetDetailsNew.LeaseExpiryDate <> oVersaAssetDetailsOld.LeaseExpiryDate Then
            ' The lease name and schedule are HTML-encoded, while the dates are concatenated
            ' directly in their default string form.
            strContent = "Asset Leasing Details changed from" _
            & "<br><br>Leased From: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.LeasedFrom) _
            & "<br>Schedule: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.LeaseSchedule) _
            & "<br>Start Date: " & oVersaAssetDetailsOld.LeaseStartDate _
            & "<br>Expiry Date: " & oVersaAssetDetailsOld.LeaseExpiryDate _
            & "<br><br><br>to<br><br>Leased From: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.LeasedFrom) _
            & "<br>Schedule: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.LeaseSchedule) _
            & "<br>Start Date: " & oVersaAssetDetailsNew.LeaseStartDate _
            & "<br>Expiry Date: " & oVersaAssetDetailsNew.LeaseExpiryDate
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 17, intLoggedByID, strContent)
        End If
        '#### Warranty Details ####
        If oVersaAssetDetailsNew.WarrantyTypeID <> oVersaAssetDetailsOld.WarrantyTypeID _
        Or oVersaAssetDetailsNew.IsUnderWarranty <> oVersaAssetDetailsOld.IsUnderWarranty _
        Or oVersaAssetDetailsNew.WarrantyStartDate <> oVersaAssetDetailsOld.WarrantyStartDate _
        Or oVersaAssetDetailsNew.WarrantyExpiryDate <> oVersaAssetDetailsOld.WarrantyExpiryDate _
        Or oVersaAssetDetailsNew.WarrantyDetails <> oVersaAssetDetailsOld.WarrantyDetails Then
            ' Five warranty fields form one group. IsUnderWarranty prints as VB's Boolean text,
            ' True or False.
            strContent = "Asset Warranty Details changed from" _
            & "<br><br>Warranty Type: " & HttpUtility.HtmlEncode(GetWarrantyType(oVersaAssetDetailsOld.WarrantyTypeID)) _
            & "<br>Under Warranty: " & oVersaAssetDetailsOld.IsUnderWarranty _
            & "<br>Start Date: " & oVersaAssetDetailsOld.WarrantyStartDate _
            & "<br>Expiry Date: " & oVersaAssetDetailsOld.WarrantyExpiryDate _
            & "<br>Warranty Details: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.WarrantyDetails) _
            & "<br><br><br>to<br><br>Under Warranty: " & oVersaAssetDetailsNew.IsUnderWarranty _
            & "<br>Start Date: " & oVersaAssetDetailsNew.WarrantyStartDate _
            & "<br>Expiry Date: " & oVersaAssetDetailsNew.WarrantyExpiryDate _
            & "<br>Warranty Details: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.WarrantyDetails)
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 18, intLoggedByID, strContent)
        End If
        '#### Assigned Details ####
        If oVersaAssetDetailsNew.ContactID <> oVersaAssetDetailsOld.ContactID _
        Or oVersaAssetDetailsNew.CompanyID <> oVersaAssetDetailsOld.CompanyID _
        Or oVersaAssetDetailsNew.Title <> oVersaAssetDetailsOld.Title _
        Or oVersaAssetDetailsNew.FirstName <> oVersaAssetDetailsOld.FirstName _
        Or oVersaAssetDetailsNew.Surname <> oVersaAssetDetailsOld.Surname _
        Or oVersaAssetDetailsNew.MiddleName <> oVersaAssetDetailsOld.MiddleName _
        Or oVersaAssetDetailsNew.KnownAs <> oVersaAssetDetailsOld.KnownAs _
        Or oVersaAssetDetailsNew.Company <> oVersaAssetDetailsOld.Company _
        Or oVersaAssetDetailsNew.Position <> oVersaAssetDetailsOld.Position _
        Or oVersaAssetDetailsNew.Org1 <> oVersaAssetDetailsOld.Org1 _
        Or oVersaAssetDetailsNew.Org2 <> oVersaAssetDetailsOld.Org2 _
        Or oVersaAssetDetailsNew.Location <> oVersaAssetDetailsOld.Location _
        Or oVersaAssetDetailsNew.Phone <> oVersaAssetDetailsOld.Phone _
        Or oVersaAssetDetailsNew.Fax <> oVersaAssetDetailsOld.Fax _
        Or oVersaAssetDetailsNew.Mobile <> oVersaAssetDetailsOld.Mobile _
        Or oVersaAssetDetailsNew.Extension <> oVersaAssetDetailsOld.Extension _
        Or oVersaAssetDetailsNew.Email <> oVersaAssetDetailsOld.Email Then
            ' Any of seventeen contact comparisons triggers one entry listing every contact field
            ' before and after. The captions for Org1, Org2 and Location come from
            ' oGlobalSettings.SysLabels entries, converted with CStr, so the wording follows the
            ' configured labels.
            strContent = "Asset Assigned To changed from" _
            & "<br><br>Title: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Title) _
            & "<br>First: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.FirstName) _
            & "<br>Middle: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.MiddleName) _
            & "<br>Last: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Surname) _
            & "<br>Known As: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.KnownAs) _
            & "<br>Company: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Company) _
            & "<br>Position: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Position) _
            & "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel28")) & ": " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Org1) _
            & "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel29")) & ": " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Org2) _
            & "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel30")) & ": " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Location) _
            & "<br>Phone: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Phone) _
            & "<br>Extension: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Extension) _
            & "<br>Fax: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Fax) _
            & "<br>Mobile: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Mobile) _
            & "<br>Email: " & HttpUtility.HtmlEncode(oVersaAssetDetailsOld.Email) _
            & "<br><br><br>to" _
            & "<br><br>Title: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Title) _
            & "<br>First: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.FirstName) _
            & "<br>Middle: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.MiddleName) _
            & "<br>Last: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Surname) _
            & "<br>Known As: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.KnownAs) _
            & "<br>Company: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Company) _
            & "<br>Position: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Position) _
            & "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel28")) & ": " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Org1) _
            & "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel29")) & ": " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Org2) _
            & "<br>" & CStr(oGlobalSettings.SysLabels("SysLabel30")) & ": " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Location) _
            & "<br>Phone: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Phone) _
            & "<br>Extension: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Extension) _
            & "<br>Fax: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Fax) _
            & "<br>Mobile: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Mobile) _
            & "<br>Email: " & HttpUtility.HtmlEncode(oVersaAssetDetailsNew.Email)
            ' The contact group is logged under code 19, after the warranty group's code 18.
            intAddResult = oVersaAssetAuditLog.Update_AuditLog(oVersaAssetDetailsNew.AssetID, intSiteID, 19, intLoggedByID, strContent)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the AssetType name for an ID. It gives "Unassigned" when no row matches and empty
    ''' text when the row exists but its name is NULL. The four lookups below follow the same
    ''' pattern against their own tables.
    ''' </summary>
    Public Function GetAssetType(ByVal intKeyID As Integer) As String
        Dim oData As SqlDatabase
        Dim oReader As SqlClient.SqlDataReader
        Dim strSQL, strName As String

        strName = "Unassigned"
        oData = New SqlDatabase(strConnectionString)
        strSQL = "SELECT AssetType FROM tbl_VersaAssetTypes WHERE AssetTypeID = " & intKeyID.ToString
        oReader = oData.ExecuteReader(CommandType.Text, strSQL)
        ' Only the first matching row is used.
        If oReader.Read Then
            If Not IsDBNull(oReader("AssetType")) Then
                strName = CType(oReader("AssetType"), String)
            Else
                strName = ""
            End If
        End If
        ' The reader is closed on both paths before the name is returned.
        oReader.Close()
        oReader = Nothing
        oData = Nothing
        Return strName
    End Function
    ''' <summary>
    ''' Manufacturer name lookup: "Unassigned" when no row matches, empty text when the name is
    ''' NULL.
    ''' </summary>
    Public Function GetAssetManufacturer(ByVal intKeyID As Integer) As String
        Dim oData As SqlDatabase
        Dim oReader As SqlClient.SqlDataReader
        Dim strSQL, strName As String

        strName = "Unassigned"
        oData = New SqlDatabase(strConnectionString)
        strSQL = "SELECT AssetManufacturer FROM tbl_VersaAssetManufacturer WHERE AssetManufacturerID = " & intKeyID.ToString
        oReader = oData.ExecuteReader(CommandType.Text, strSQL)
        If oReader.Read Then
            If Not IsDBNull(oReader("AssetManufacturer")) Then
                strName = CType(oReader("AssetManufacturer"), String)
            Else
                strName = ""
            End If
        End If
        oReader.Close()
        oReader = Nothing
        oData = Nothing
        Return strName
    End Function
    ''' <summary>
    ''' Status name lookup, used by the audit log to show status changes by name.
    ''' </summary>
    Public Function GetAssetStatus(ByVal intKeyID As Integer) As String
        Dim oData As SqlDatabase
        Dim oReader As SqlClient.SqlDataReader
        Dim strSQL, strName As String

        strName = "Unassigned"
        oData = New SqlDatabase(strConnectionString)
        strSQL = "SELECT AssetStatus FROM tbl_VersaAssetStatus WHERE AssetStatusID = " & intKeyID.ToString
        oReader = oData.ExecuteReader(CommandType.Text, strSQL)
        If oReader.Read Then
            If Not IsDBNull(oReader("AssetStatus")) Then
                strName = CType(oReader("AssetStatus"), String)
            Else
                strName = ""
            End If
        End If
        oReader.Close()
        oReader = Nothing
        oData = Nothing
        Return strName
    End Function
    ''' <summary>
    ''' Supplier name lookup, used for both the old and the new supplier in the purchase and sale
    ''' audit entry.
    ''' </summary>
    Public Function GetSupplier(ByVal intKeyID As Integer) As String
        Dim oData As SqlDatabase
        Dim oReader As SqlClient.SqlDataReader
        Dim strSQL, strName As String

        strName = "Unassigned"
        oData = New SqlDatabase(strConnectionString)
        strSQL = "SELECT Supplier FROM tbl_VersaAssetSupplier WHERE SupplierID = " & intKeyID.ToString
        oReader = oData.ExecuteReader(CommandType.Text, strSQL)
        If oReader.Read Then
            If Not IsDBNull(oReader("Supplier")) Then
                strName = CType(oReader("Supplier"), String)
            Else
                strName = ""
            End If
        End If
        oReader.Close()
        oReader = Nothing
        oData = Nothing
        Return strName
    End Function
    ''' <summary>
    ''' Sold-to name lookup, with the same "Unassigned" and empty-text outcomes.
    ''' </summary>
    Public Function GetSoldTo(ByVal intKeyID As Integer) As String
        Dim oData As SqlDatabase
        Dim oReader As SqlClient.SqlDataReader
        Dim strSQL, strName As String

        strName = "Unassigned"
        oData = New SqlDatabase(strConnectionString)
        strSQL = "SELECT SoldTo FROM tbl_VersaAssetSoldTo WHERE SoldToID = " & intKeyID.ToString
        oReader = oData.ExecuteReader(CommandType.Text, strSQL)
        If oReader.Read Then
            If Not IsDBNull(oReader("SoldTo")) Then
                strName = CType(oReader("SoldTo"), String)
            Else
                strName = ""
            End If
        End If
        oReader.Close()
        oReader = Nothing
        oData = Nothing
        Return strName
    End Function
    ''' <summary>
    ''' Warranty type name lookup, used in the warranty audit entry.
    ''' </summary>
    Public Function GetWarrantyType(ByVal intKeyID As Integer) As String
        Dim oData As SqlDatabase
        Dim oReader As SqlClient.SqlDataReader
        Dim strSQL, strName As String

        strName = "Unassigned"
        oData = New SqlDatabase(strConnectionString)
        strSQL = "SELECT WarrantyType FROM tbl_VersaAssetWarrantyTypes WHERE WarrantyTypeID = " & intKeyID.ToString
        oReader = oData.ExecuteReader(CommandType.Text, strSQL)
        If oReader.Read Then
            If Not IsDBNull(oReader("WarrantyType")) Then
                strName = CType(oReader("WarrantyType"), String)
            Else
                strName = ""
            End If
        End If
        oReader.Close()
        oReader = Nothing
        oData = Nothing
        Return strName
    End Function


#End Region

End Class
