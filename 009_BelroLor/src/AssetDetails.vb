' Holds one row of the tbl_Assets table, an asset record with its linked contact details, and
' moves it to and from SQL Server through the Enterprise Library SqlDatabase wrapper. A caller
' sets ConnectionString and AssetID first. GetAssetDetails then copies that row into the private
' fields, and SetAssetDetails writes the fields back, choosing INSERT or UPDATE by whether the row
' already exists. Both methods build their SQL as plain text, quoting strings by doubling single
' quotes, so the fields are the only state passed between the calls. Database NULLs become 0,
' empty strings, False or the default DateTime on read, and a default DateTime is written back as
' NULL.
Imports System.Data.SqlClient

Public Class AssetDetails

    ''' <summary>
    ''' Connection string handed to a new SqlDatabase in each of GetAssetDetails and
    ''' SetAssetDetails, so it must be set before either is called.
    ''' </summary>
    Private strConnectionString As String
    ''' <summary>
    ''' Not written by the INSERT branch of SetAssetDetails and not read back after it, so after a
    ''' new asset is inserted this still holds the value that was looked up and not found.
    ''' </summary>
    Private intAssetID As Integer
    ''' <summary>
    ''' Read as 0 when the AssetPID column is NULL and written back as a bare number by both save
    ''' paths.
    ''' </summary>
    Private intAssetPID As integer
    Private intAssetTypeID As Integer
    Private intAssetManufacturerID As Integer
    Private intAssetStatusID As Integer
    Private intSupplierID As Integer
    Private intWarrantyTypeID As Integer
    Private intSoldToID As Integer
    ''' <summary>
    ''' Written to the SiteID column only by the INSERT branch of SetAssetDetails; the UPDATE branch
    ''' does not set SiteID.
    ''' </summary>
    Private intSiteID As Integer
    ''' <summary>
    ''' Written to the SysReplication column by both the INSERT and the UPDATE branch.
    ''' </summary>
    Private intSysReplication As Integer
    ''' <summary>
    ''' String fields like this are read as an empty string when NULL and written as N'...' literals
    ''' by both save paths, so a NULL column comes back as an empty string after a read and a save.
    ''' </summary>
    Private strAssetDisplayID As String
    Private strAssetTag As String
    Private strSerialNumber As String
    Private strModel As String
    Private strConfiguration As String
    Private strComputerName As String
    Private strPurchaseInvoice As String
    Private strSupplier As String
    Private strSaleInvoice As String
    Private strSoldTo As String
    ''' <summary>
    ''' Maps to the tbl_Assets Location column, which belongs to the asset; the contact's BLocation
    ''' column is held separately in strLocation.
    ''' </summary>
    Private strAssetLocation As String
    Private strNotes As String
    Private strWarrantyDetails As String
    Private strLeasedFrom As String
    Private strLeaseSchedule As String
    ''' <summary>
    ''' The date fields use the default DateTime (Nothing) to mean a database NULL: GetAssetDetails
    ''' stores Nothing for a NULL column, and SetAssetDetails writes NULL when a field still equals
    ''' Nothing.
    ''' </summary>
    Private datDateEntered As DateTime
    Private datLastUpdated As DateTime
    Private datPurchaseDate As DateTime
    Private datSaleDate As DateTime
    Private datWarrantyStartDate As DateTime
    Private datWarrantyExpiryDate As DateTime
    Private datLeaseStartDate As DateTime
    Private datLeaseExpiryDate As DateTime
    ''' <summary>
    ''' Read as 0 when NULL, and written into the SQL unquoted as the Decimal's ToString text.
    ''' </summary>
    Private decPurchasePrice As Decimal
    Private decSalePrice As Decimal
    Private decCurrentValue As Decimal
    Private decTotalServiceCost As Decimal
    Private decTotalDepreciation As Decimal
    ''' <summary>
    ''' Read from the columns as Booleans, False when NULL, and written as the literals 1 or 0.
    ''' </summary>
    Private blnIsComputer As Boolean
    Private blnIsUnderWarranty As Boolean
    Private blnIsBeingServiced As Boolean
    ''' <summary>
    ''' The fields from here down hold the contact linked to the asset; the B-prefixed columns
    ''' (BDivision, BPhone and so on) and JobTitle load into the unprefixed fields and strPosition.
    ''' </summary>
    Private intCompanyID As Integer
    Private intContactID As Integer
    Private strCompanyIDGUID As String
    Private strContactIDGUID As String
    Private strTitle As String
    ''' <summary>
    ''' Rebuilt by GetAssetDetails from the title and name parts; SetAssetDetails never writes it,
    ''' so a value set through FullName lasts only until the next successful read.
    ''' </summary>
    Private strFullName As String
    Private strFirstName As String
    Private strMiddleName As String
    Private strSurname As String
    Private strKnownAs As String
    Private strCompany As String
    Private strPosition As String
    Private strDepartment As String
    Private strDivision As String
    Private strLocation As String
    Private strPhone As String
    Private strFax As String
    Private strMobile As String
    Private strEmail As String

#Region "accessors"

    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get
        Set(value As String)
            strConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Set this before GetAssetDetails to choose the row to load, or before SetAssetDetails to
    ''' choose the row to update; a value with no matching row makes SetAssetDetails insert a new
    ''' row instead.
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

    Public Property AssetTypeID() As Integer
        Get
            Return intAssetTypeID
        End Get
        Set(ByVal Value As Integer)
            intAssetTypeID = Value
        End Set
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

    ''' <summary>
    ''' Exposes intSoldToID, which is loaded from and saved to the SoldToID column.
    ''' </summary>
    Public Property SolToID() As Integer
        Get
            Return intSoldToID
        End Get
        Set(ByVal Value As Integer)
            intSoldToID = Value
        End Set
    End Property

    Public Property SiteID As Integer
        Get
            Return intSiteID
        End Get
        Set(value As Integer)
            intSiteID = value
        End Set
    End Property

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
    ''' Location of the asset itself, from the Location column; the contact's location is the
    ''' separate Location property further down.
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

    ''' <summary>
    ''' This class stores the value as it is set and does not compute it from the prices, dates or
    ''' service data.
    ''' </summary>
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
    ''' The database gets the current time for DateEntered when a row is inserted; SetAssetDetails
    ''' does not write this property, and the UPDATE branch leaves DateEntered unchanged.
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
    ''' SetAssetDetails puts the current time into the LastUpdated column in its SQL only; this
    ''' property keeps its old value until GetAssetDetails runs again.
    ''' </summary>
    Public Property LastUpdated() As DateTime
        Get
            Return datLastUpdated
        End Get
        Set(ByVal Value As DateTime)
            datLastUpdated = Value
        End Set
    End Property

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

    ''' <summary>
    ''' Stored as set; this class does not compare it with WarrantyStartDate or WarrantyExpiryDate.
    ''' </summary>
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
        Set(value As Integer)
            intCompanyID = value
        End Set
    End Property

    Public Property ContactID() As Integer
        Get
            Return intContactID
        End Get
        Set(value As Integer)
            intContactID = value
        End Set
    End Property

    ''' <summary>
    ''' Held as text and saved by both paths inside a plain single-quoted literal, not an N'...'
    ''' literal like the other strings.
    ''' </summary>
    Public Property CompanyIDGUID() As String
        Get
            Return strCompanyIDGUID
        End Get
        Set(value As String)
            strCompanyIDGUID = value
        End Set
    End Property

    Public Property ContactIDGUID() As String
        Get
            Return strContactIDGUID
        End Get
        Set(value As String)
            strContactIDGUID = value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return strEmail
        End Get
        Set(value As String)
            strEmail = value
        End Set
    End Property

    Public Property Fax() As String
        Get
            Return strFax
        End Get
        Set(value As String)
            strFax = value
        End Set
    End Property

    Public Property Mobile() As String
        Get
            Return strMobile
        End Get
        Set(value As String)
            strMobile = value
        End Set
    End Property

    Public Property Phone() As String
        Get
            Return strPhone
        End Get
        Set(value As String)
            strPhone = value
        End Set
    End Property

    ''' <summary>
    ''' One of the four parts that GetAssetDetails joins into FullName.
    ''' </summary>
    Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(value As String)
            strTitle = value
        End Set
    End Property

    Public Property FullName() As String
        Get
            Return strFullName
        End Get
        Set(value As String)
            strFullName = value
        End Set
    End Property

    Public Property FirstName() As String
        Get
            Return strFirstName
        End Get
        Set(value As String)
            strFirstName = value
        End Set
    End Property

    Public Property MiddleName() As String
        Get
            Return strMiddleName
        End Get
        Set(value As String)
            strMiddleName = value
        End Set
    End Property

    Public Property Surname() As String
        Get
            Return strSurname
        End Get
        Set(value As String)
            strSurname = value
        End Set
    End Property

    ''' <summary>
    ''' Loaded and saved with the other name parts, but not included in FullName.
    ''' </summary>
    Public Property KnownAs() As String
        Get
            Return strKnownAs
        End Get
        Set(value As String)
            strKnownAs = value
        End Set
    End Property

    Public Property Company() As String
        Get
            Return strCompany
        End Get
        Set(value As String)
            strCompany = value
        End Set
    End Property

    ''' <summary>
    ''' Loaded from and saved to the JobTitle column.
    ''' </summary>
    Public Property Position() As String
        Get
            Return strPosition
        End Get
        Set(value As String)
            strPosition = value
        End Set
    End Property

    Public Property Division() As String
        Get
            Return strDivision
        End Get
        Set(value As String)
            strDivision = value
        End Set
    End Property

    Public Property Department() As String
        Get
            Return strDepartment
        End Get
        Set(value As String)
            strDepartment = value
        End Set
    End Property

    ''' <summary>
    ''' The contact's location, loaded from and saved to the BLocation column.
    ''' </summary>
    Public Property Location() As String
        Get
            Return strLocation
        End Get
        Set(value As String)
            strLocation = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Loads the tbl_Assets row whose AssetID equals the AssetID property into the fields and
    ''' returns True; when no row matches it returns False and every field keeps its earlier value.
    ''' Each column is tested for DBNull before assignment, because copying DBNull into a typed
    ''' field would throw. Exceptions from the connection, the query or a type conversion go to the
    ''' caller.
    ''' </summary>
    Public Function GetAssetDetails() As Boolean

        ' A new SqlDatabase is built from strConnectionString on every call; no connection object
        ' is kept between calls.
        Dim dbData As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnectionString)
        Dim blnSuccess As Boolean = False
        Dim strSQL As String
        Dim rsData As SqlDataReader

        ' The column list must contain every name read below through rsData(...), because reading
        ' a name that is not in the result throws. AssetID is concatenated as its integer text, so
        ' an AssetID of 42 gives WHERE AssetID = 42.
        strSQL = "SELECT AssetPID, DateEntered, LastUpdated, AssetDisplayID, AssetTag, AssetTypeID, AssetManufacturerID, AssetStatusID, " & _
              "SerialNumber, Model, Location, Configuration, IsComputer, ComputerName, PurchaseDate, PurchasePrice, PurchaseInvoice, " & _
              "Supplier, SupplierID, SaleDate, SalePrice, SaleInvoice, SoldTo, SoldToID, CurrentValue, TotalServiceCost, TotalDepreciation, Notes, " & _
              "IsUnderWarranty, WarrantyStartDate, WarrantyExpiryDate, WarrantyDetails, WarrantyTypeID, IsBeingServiced, " & _
              "LeasedFrom, LeaseSchedule, LeaseStartDate, LeaseExpiryDate, " & _
              "CompanyID, ContactID, CompanyIDGUID, ContactIDGUID, " & _
              "Title, FirstName, MiddleName, Surname, KnownAs, JobTitle, Company, BDivision, BDepartment, BLocation, BPhone, BFax, BMobile, BEmail, " & _
              "SiteID, SysReplication " & _
              "FROM tbl_Assets " & _
              "WHERE AssetID = " & intAssetID.ToString

        ' ExecuteReader returns an open SqlDataReader, which is read once below and then closed at
        ' the end of the method.
        rsData = dbData.ExecuteReader(CommandType.Text, strSQL)

        ' Only the first row is read; if more than one row had this AssetID, the others would be
        ' ignored.
        If rsData.Read = True Then

            blnSuccess = True

            ' Each block follows the same pattern: test for DBNull, copy the Object value into the
            ' typed field, otherwise assign that type's empty value.
            If Not IsDBNull(rsData("AssetPID")) Then
                intAssetPID = rsData("AssetPID")
            Else
                intAssetPID = 0
            End If

            ' Assigning Nothing to a DateTime gives DateTime.MinValue, which SetAssetDetails
            ' compares against to write NULL; a stored MinValue date would therefore also be saved
            ' back as NULL.
            If Not IsDBNull(rsData("DateEntered")) Then
                datDateEntered = rsData("DateEntered")
            Else
                datDateEntered = Nothing
            End If

            If Not IsDBNull(rsData("LastUpdated")) Then
                datLastUpdated = rsData("LastUpdated")
            Else
                datLastUpdated = Nothing
            End If

            If Not IsDBNull(rsData("PurchaseDate")) Then
                datPurchaseDate = rsData("PurchaseDate")
            Else
                datPurchaseDate = Nothing
            End If

            If Not IsDBNull(rsData("SaleDate")) Then
                datSaleDate = rsData("SaleDate")
            Else
                datSaleDate = Nothing
            End If

            If Not IsDBNull(rsData("WarrantyStartDate")) Then
                datWarrantyStartDate = rsData("WarrantyStartDate")
            Else
                datWarrantyStartDate = Nothing
            End If

            If Not IsDBNull(rsData("WarrantyExpiryDate")) Then
                datWarrantyExpiryDate = rsData("WarrantyExpiryDate")
            Else
                datWarrantyExpiryDate = Nothing
            End If

            If Not IsDBNull(rsData("LeaseStartDate")) Then
                datLeaseStartDate = rsData("LeaseStartDate")
            Else
                datLeaseStartDate = Nothing
            End If

            If Not IsDBNull(rsData("LeaseExpiryDate")) Then
                datLeaseExpiryDate = rsData("LeaseExpiryDate")
            Else
                datLeaseExpiryDate = Nothing
            End If

            ' ID columns default to 0 when NULL, and SetAssetDetails writes 0 back as the number
            ' 0, not NULL.
            If Not IsDBNull(rsData("AssetTypeID")) Then
                intAssetTypeID = rsData("AssetTypeID")
            Else
                intAssetTypeID = 0
            End If

            If Not IsDBNull(rsData("AssetManufacturerID")) Then
                intAssetManufacturerID = rsData("AssetManufacturerID")
            Else
                intAssetManufacturerID = 0
            End If

            If Not IsDBNull(rsData("AssetStatusID")) Then
                intAssetStatusID = rsData("AssetStatusID")
            Else
                intAssetStatusID = 0
            End If

            If Not IsDBNull(rsData("SupplierID")) Then
                intSupplierID = rsData("SupplierID")
            Else
                intSupplierID = 0
            End If

            ' SoldToID fills the field that is exposed through the SolToID property.
            If Not IsDBNull(rsData("SoldToID")) Then
                intSoldToID = rsData("SoldToID")
            Else
                intSoldToID = 0
            End If

            If Not IsDBNull(rsData("WarrantyTypeID")) Then
                intWarrantyTypeID = rsData("WarrantyTypeID")
            Else
                intWarrantyTypeID = 0
            End If

            ' After a successful read each string field holds a string, never Nothing, which is
            ' what the FullName checks and the save paths then work with.
            If Not IsDBNull(rsData("AssetDisplayID")) Then
                strAssetDisplayID = rsData("AssetDisplayID")
            Else
                strAssetDisplayID = ""
            End If

            If Not IsDBNull(rsData("AssetTag")) Then
                strAssetTag = rsData("AssetTag")
            Else
                strAssetTag = ""
            End If

            If Not IsDBNull(rsData("SerialNumber")) Then
                strSerialNumber = rsData("SerialNumber")
            Else
                strSerialNumber = ""
            End If

            If Not IsDBNull(rsData("Model")) Then
                strModel = rsData("Model")
            Else
                strModel = ""
            End If

            ' The asset's Location column goes to strAssetLocation (AssetLocation), not to
            ' strLocation.
            If Not IsDBNull(rsData("Location")) Then
                strAssetLocation = rsData("Location")
            Else
                strAssetLocation = ""
            End If

            If Not IsDBNull(rsData("Configuration")) Then
                strConfiguration = rsData("Configuration")
            Else
                strConfiguration = ""
            End If

            If Not IsDBNull(rsData("ComputerName")) Then
                strComputerName = rsData("ComputerName")
            Else
                strComputerName = ""
            End If

            If Not IsDBNull(rsData("Supplier")) Then
                strSupplier = rsData("Supplier")
            Else
                strSupplier = ""
            End If

            If Not IsDBNull(rsData("PurchaseInvoice")) Then
                strPurchaseInvoice = rsData("PurchaseInvoice")
            Else
                strPurchaseInvoice = ""
            End If

            If Not IsDBNull(rsData("SaleInvoice")) Then
                strSaleInvoice = rsData("SaleInvoice")
            Else
                strSaleInvoice = ""
            End If

            If Not IsDBNull(rsData("SoldTo")) Then
                strSoldTo = rsData("SoldTo")
            Else
                strSoldTo = ""
            End If

            If Not IsDBNull(rsData("Notes")) Then
                strNotes = rsData("Notes")
            Else
                strNotes = ""
            End If

            If Not IsDBNull(rsData("WarrantyDetails")) Then
                strWarrantyDetails = rsData("WarrantyDetails")
            Else
                strWarrantyDetails = ""
            End If

            If Not IsDBNull(rsData("LeasedFrom")) Then
                strLeasedFrom = rsData("LeasedFrom")
            Else
                strLeasedFrom = ""
            End If

            If Not IsDBNull(rsData("LeaseSchedule")) Then
                strLeaseSchedule = rsData("LeaseSchedule")
            Else
                strLeaseSchedule = ""
            End If

            ' Decimals default to 0.00 when NULL; SetAssetDetails then writes 0, so a NULL price
            ' becomes 0 after a read and a save.
            If Not IsDBNull(rsData("PurchasePrice")) Then
                decPurchasePrice = rsData("PurchasePrice")
            Else
                decPurchasePrice = 0.00
            End If

            If Not IsDBNull(rsData("SalePrice")) Then
                decSalePrice = rsData("SalePrice")
            Else
                decSalePrice = 0.00
            End If

            If Not IsDBNull(rsData("CurrentValue")) Then
                decCurrentValue = rsData("CurrentValue")
            Else
                decCurrentValue = 0.00
            End If

            If Not IsDBNull(rsData("TotalServiceCost")) Then
                decTotalServiceCost = rsData("TotalServiceCost")
            Else
                decTotalServiceCost = 0.00
            End If

            If Not IsDBNull(rsData("TotalDepreciation")) Then
                decTotalDepreciation = rsData("TotalDepreciation")
            Else
                decTotalDepreciation = 0.00
            End If

            If Not IsDBNull(rsData("IsComputer")) Then
                blnIsComputer = rsData("IsComputer")
            Else
                blnIsComputer = False
            End If

            If Not IsDBNull(rsData("IsUnderWarranty")) Then
                blnIsUnderWarranty = rsData("IsUnderWarranty")
            Else
                blnIsUnderWarranty = False
            End If

            If Not IsDBNull(rsData("IsBeingServiced")) Then
                blnIsBeingServiced = rsData("IsBeingServiced")
            Else
                blnIsBeingServiced = False
            End If

            ' From here on the contact columns use explicit CType conversions; the null handling
            ' is the same as in the blocks above.
            If Not IsDBNull(rsData("CompanyID")) Then
                intCompanyID = CType(rsData("CompanyID"), Integer)
            Else
                intCompanyID = 0
            End If
            If Not IsDBNull(rsData("ContactID")) Then
                intContactID = CType(rsData("ContactID"), Integer)
            Else
                intContactID = 0
            End If
            If Not IsDBNull(rsData("CompanyIDGUID")) Then
                strCompanyIDGUID = CType(rsData("CompanyIDGUID"), String)
            Else
                strCompanyIDGUID = ""
            End If
            If Not IsDBNull(rsData("ContactIDGUID")) Then
                strContactIDGUID = CType(rsData("ContactIDGUID"), String)
            Else
                strContactIDGUID = ""
            End If
            If Not IsDBNull(rsData("Title")) Then
                strTitle = CType(rsData("Title"), String)
            Else
                strTitle = ""
            End If
            If Not IsDBNull(rsData("FirstName")) Then
                strFirstName = CType(rsData("FirstName"), String)
            Else
                strFirstName = ""
            End If
            If Not IsDBNull(rsData("MiddleName")) Then
                strMiddleName = CType(rsData("MiddleName"), String)
            Else
                strMiddleName = ""
            End If
            If Not IsDBNull(rsData("Surname")) Then
                strSurname = CType(rsData("Surname"), String)
            Else
                strSurname = ""
            End If
            If Not IsDBNull(rsData("KnownAs")) Then
                strKnownAs = CType(rsData("KnownAs"), String)
            Else
                strKnownAs = ""
            End If

            'Derive FullName
            strFullName = ""

            ' Joins Title, FirstName, MiddleName and Surname with single spaces, skipping empty
            ' parts, so there is no leading, trailing or double space. For example Title "Dr",
            ' FirstName "", MiddleName "J", Surname "Doe": the title gives "Dr", the first name is
            ' skipped, then "Dr J", then "Dr J Doe".
            If strTitle <> "" Then
                strFullName = strTitle
            End If
            ' Each later part checks whether strFullName is still empty, so the first non-empty
            ' part is added without a leading space.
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

            If Not IsDBNull(rsData("Company")) Then
                strCompany = CType(rsData("Company"), String)
            Else
                strCompany = ""
            End If
            ' The JobTitle column fills strPosition, which is exposed as Position.
            If Not IsDBNull(rsData("JobTitle")) Then
                strPosition = CType(rsData("JobTitle"), String)
            Else
                strPosition = ""
            End If
            ' The B-prefixed columns go into the unprefixed fields behind Division, Department,
            ' Location, Phone, Fax, Mobile and Email.
            If Not IsDBNull(rsData("BDivision")) Then
                strDivision = CType(rsData("BDivision"), String)
            Else
                strDivision = ""
            End If
            If Not IsDBNull(rsData("BDepartment")) Then
                strDepartment = CType(rsData("BDepartment"), String)
            Else
                strDepartment = ""
            End If
            If Not IsDBNull(rsData("BLocation")) Then
                strLocation = CType(rsData("BLocation"), String)
            Else
                strLocation = ""
            End If
            If Not IsDBNull(rsData("BPhone")) Then
                strPhone = CType(rsData("BPhone"), String)
            Else
                strPhone = ""
            End If
            If Not IsDBNull(rsData("BFax")) Then
                strFax = CType(rsData("BFax"), String)
            Else
                strFax = ""
            End If
            If Not IsDBNull(rsData("BMobile")) Then
                strMobile = CType(rsData("BMobile"), String)
            Else
                strMobile = ""
            End If
            If Not IsDBNull(rsData("BEmail")) Then
                strEmail = CType(rsData("BEmail"), String)
            Else
                strEmail = ""
            End If
        End If
        ' The reader is closed whether or not a row was found.
        rsData.Close()
        rsData = Nothing
        ' True only when the Read above found a row.
        Return blnSuccess

    End Function

    ''' <summary>
    ''' Saves the fields to tbl_Assets. It first checks whether a row with AssetID exists, then runs
    ''' either an UPDATE of that row or an INSERT of a new one. The return value is the result of
    ''' that check, so True means an existing row was updated and False means a new row was
    ''' inserted; an error during the write throws instead. Each string is embedded as a literal
    ''' with its single quotes doubled, and dates equal to Nothing become NULL.
    ''' </summary>
    Public Function SetAssetDetails() As Boolean

        Dim strSQLA As String
        Dim strSQLB As String
        Dim strSQL As String
        Dim blnSuccess As Boolean = False
        Dim dbData As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnectionString)

        ' Existence check on the key only; it reads no values, and its result decides the branch
        ' below and is also the return value.
        strSQL = "SELECT AssetID FROM tbl_Assets WHERE AssetID = " & intAssetID.ToString
        Dim rsData As SqlDataReader = dbData.ExecuteReader(CommandType.Text, strSQL)
        ' For example, AssetID 42 with a stored row 42 leads to UPDATE ... WHERE AssetID = 42,
        ' while AssetID 0 with no row 0 leads to an INSERT.
        If rsData.Read = True Then
            blnSuccess = True
        End If
        rsData.Close()

        ' No row was found, so an INSERT is built; the Else branch builds an UPDATE for the same
        ' AssetID.
        If blnSuccess = False Then
            ' Column list for the INSERT. The values in strSQLB are appended in exactly this
            ' order, so any column added or moved here must be added or moved at the same position
            ' there. AssetID is not in the list.
            strSQLA = "(AssetPID, SiteID, DateEntered, LastUpdated, AssetDisplayID, AssetTag, AssetTypeID, AssetManufacturerID, AssetStatusID, SerialNumber, Model, Location, " & _
                        "Configuration, Notes, IsComputer, ComputerName, PurchaseDate, PurchasePrice, PurchaseInvoice, " & _
                        "Supplier, SupplierID, SaleDate, SalePrice, SaleInvoice, SoldTo, SoldToID, " & _
                        "CurrentValue, TotalServiceCost, TotalDepreciation, IsUnderWarranty, " & _
                        "WarrantyStartDate, WarrantyExpiryDate, WarrantyTypeID, WarrantyDetails, " & _
                        "LeasedFrom, LeaseSchedule, LeaseStartDate, LeaseExpiryDate, " & _
                        "CompanyID, ContactID, CompanyIDGUID, ContactIDGUID, " & _
                        "Title, FirstName, MiddleName, Surname, KnownAs, JobTitle, Company, BDivision, BDepartment, BLocation, BPhone, BFax, BMobile, BEmail, " & _
                        "IsBeingServiced, SysReplication)"

            ' DateEntered and LastUpdated both get the current local time from Format(Now,
            ' "yyyy/MM/dd HH:mm:ss"). Each string value is wrapped as N'...' after Replace doubles
            ' any embedded single quote, so Bay 3's shelf becomes N'Bay 3''s shelf'.
            strSQLB = "(" & intAssetPID.ToString & ", " & intSiteID.ToString & ", '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', " & _
                    "N'" & Replace(strAssetDisplayID, "'", "''") & "', " & _
                    "N'" & Replace(strAssetTag, "'", "''") & "', " & _
                    intAssetTypeID.ToString & ", " & _
                    intAssetManufacturerID.ToString & ", " & _
                    intAssetStatusID.ToString & ", " & _
                    "N'" & Replace(strSerialNumber, "'", "''") & "', " & _
                    "N'" & Replace(strModel, "'", "''") & "', " & _
                    "N'" & Replace(strAssetLocation, "'", "''") & "', " & _
                    "N'" & Replace(strConfiguration, "'", "''") & "', " & _
                    "N'" & Replace(strNotes, "'", "''") & "', "

            ' Boolean columns are written as the literals 1 or 0.
            If blnIsComputer = True Then
                strSQLB += "1, "
            Else
                strSQLB += "0, "
            End If

            strSQLB += "N'" & Replace(strComputerName, "'", "''") & "', "

            ' A date still at Nothing (DateTime.MinValue) is written as NULL; any other date is
            ' quoted in the same yyyy/MM/dd HH:mm:ss form. The other date columns below follow the
            ' same rule.
            If datPurchaseDate = Nothing Then
                strSQLB += "NULL, "
            Else
                strSQLB += "'" & Format(datPurchaseDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If

            ' Decimals and integers go in unquoted as their ToString text; a SupplierID of 7, for
            ' example, adds 7 followed by a comma.
            strSQLB = strSQLB & decPurchasePrice.ToString & ", " & _
                       "N'" & Replace(strPurchaseInvoice, "'", "''") & "', " & _
                       "N'" & Replace(strSupplier, "'", "''") & "', " & _
                        intSupplierID.ToString & ", "


            If datSaleDate = Nothing Then
                strSQLB += "NULL, "
            Else
                strSQLB += "'" & Format(datSaleDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If

            strSQLB = strSQLB & decSalePrice.ToString & ", " & _
                        "N'" & Replace(strSaleInvoice, "'", "''") & "', " & _
                        "N'" & Replace(strSoldTo, "'", "''") & "', " & _
                        intSoldToID.ToString & ", " & _
                        decCurrentValue.ToString & ", " & _
                        decTotalServiceCost.ToString & ", " & _
                        decTotalDepreciation.ToString & ", "

            If blnIsUnderWarranty = True Then
                strSQLB += "1, "
            Else
                strSQLB += "0, "
            End If

            ' The warranty dates come before WarrantyTypeID here, which matches their order in
            ' strSQLA.
            If datWarrantyStartDate = Nothing Then
                strSQLB += "NULL, "
            Else
                strSQLB += "'" & Format(datWarrantyStartDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If

            If datWarrantyExpiryDate = Nothing Then
                strSQLB += "NULL, "
            Else
                strSQLB += "'" & Format(datWarrantyExpiryDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If

            ' WarrantyTypeID goes in as a bare number, followed by the warranty and lease text
            ' fields in column-list order.
            strSQLB = strSQLB & intWarrantyTypeID.ToString & ", " & _
                        "N'" & Replace(strWarrantyDetails, "'", "''") & "', " & _
                        "N'" & Replace(strLeasedFrom, "'", "''") & "', " & _
                        "N'" & Replace(strLeaseSchedule, "'", "''") & "', "

            If datLeaseStartDate = Nothing Then
                strSQLB += "NULL, "
            Else
                strSQLB += "'" & Format(datLeaseStartDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If

            If datLeaseExpiryDate = Nothing Then
                strSQLB += "NULL, "
            Else
                strSQLB += "'" & Format(datLeaseExpiryDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If

            ' The contact values follow strSQLA's order: the IDs unquoted, the two GUID strings as
            ' plain '...' literals, then the name and business fields as N'...'. strPosition fills
            ' JobTitle, strLocation fills BLocation, and strFullName is not written.
            strSQLB = strSQLB & intCompanyID.ToString & ", " & _
                                intContactID.ToString & ", " & _
                                "'" & Replace(strCompanyIDGUID, "'", "''") & "', " & _
                                "'" & Replace(strContactIDGUID, "'", "''") & "', " & _
                                "N'" & Replace(strTitle, "'", "''") & "', " & _
                                "N'" & Replace(strFirstName, "'", "''") & "', " & _
                                "N'" & Replace(strMiddleName, "'", "''") & "', " & _
                                "N'" & Replace(strSurname, "'", "''") & "', " & _
                                "N'" & Replace(strKnownAs, "'", "''") & "', " & _
                                "N'" & Replace(strPosition, "'", "''") & "', " & _
                                "N'" & Replace(strCompany, "'", "''") & "', " & _
                                "N'" & Replace(strDivision, "'", "''") & "', " & _
                                "N'" & Replace(strDepartment, "'", "''") & "', " & _
                                "N'" & Replace(strLocation, "'", "''") & "', " & _
                                "N'" & Replace(strPhone, "'", "''") & "', " & _
                                "N'" & Replace(strFax, "'", "''") & "', " & _
                                "N'" & Replace(strMobile, "'", "''") & "', " & _
                                "N'" & Replace(strEmail, "'", "''") & "', "

            If blnIsBeingServiced = True Then
                strSQLB += "1, "
            Else
                strSQLB += "0, "
            End If

            ' SysReplication closes the value list and must stay last to match the end of strSQLA.
            strSQLB += intSysReplication.ToString & ")"

            ' Combined into INSERT INTO tbl_Assets (columns) VALUES (values).
            strSQL = "INSERT INTO tbl_Assets " & strSQLA & " VALUES " & strSQLB
        Else
            ' UPDATE path: every column the INSERT writes is overwritten from the fields except
            ' DateEntered and SiteID, and LastUpdated is set to the current local time. The name =
            ' value pairs mean column order does not matter here, unlike the INSERT.
            strSQL = "UPDATE tbl_Assets Set " & _
                        "AssetPID = " & intAssetPID.ToString & ", " & _
                        "LastUpdated = '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', " & _
                        "AssetDisplayID = N'" & Replace(strAssetDisplayID, "'", "''") & "', " & _
                        "AssetTag = N'" & Replace(strAssetTag, "'", "''") & "', " & _
                        "AssetTypeID = " & intAssetTypeID.ToString & ", " & _
                        "AssetManufacturerID = " & intAssetManufacturerID.ToString & ", " & _
                        "AssetStatusID = " & intAssetStatusID.ToString & ", " & _
                        "SerialNumber = N'" & Replace(strSerialNumber, "'", "''") & "', " & _
                        "Model = N'" & Replace(strModel, "'", "''") & "', " & _
                        "Location = N'" & Replace(strAssetLocation, "'", "''") & "', " & _
                        "Configuration = N'" & Replace(strConfiguration, "'", "''") & "', " & _
                        "Notes = N'" & Replace(strNotes, "'", "''") & "', "

            If blnIsComputer = True Then
                strSQL += "IsComputer = 1, "
            Else
                strSQL += "IsComputer = 0, "
            End If

            strSQL += "ComputerName = '" & Replace(strComputerName, "'", "''") & "', "

            ' Uses the same NULL rule for dates as the INSERT branch.
            If datPurchaseDate = Nothing Then
                strSQL = strSQL & "PurchaseDate = NULL, "
            Else
                strSQL = strSQL & "PurchaseDate = '" & Format(datPurchaseDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If

            strSQL = strSQL & "PurchasePrice = " & decPurchasePrice.ToString & ", " & _
                    "PurchaseInvoice = N'" & Replace(strPurchaseInvoice, "'", "''") & "', " & _
                    "Supplier = N'" & Replace(strSupplier, "'", "''") & "', " & _
                    "SupplierID = " & intSupplierID.ToString & ", "

            If datSaleDate = Nothing Then
                strSQL = strSQL & "SaleDate = NULL, "
            Else
                strSQL = strSQL & "SaleDate = '" & Format(datSaleDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If

            strSQL = strSQL & "SalePrice = " & decSalePrice.ToString & ", " & _
                    "SaleInvoice = N'" & Replace(strSaleInvoice, "'", "''") & "', " & _
                    "SoldTo = N'" & Replace(strSoldTo, "'", "''") & "', " & _
                    "SoldToID = " & intSoldToID.ToString & ", " & _
                    "CurrentValue = " & decCurrentValue.ToString & ", " & _
                    "TotalServiceCost = " & decTotalServiceCost.ToString & ", " & _
                    "TotalDepreciation = " & decTotalDepreciation.ToString & ", "

            If blnIsUnderWarranty = True Then
                strSQL += "IsUnderWarranty = 1, "
            Else
                strSQL += "IsUnderWarranty = 0, "
            End If

            If datWarrantyStartDate = Nothing Then
                strSQL = strSQL & "WarrantyStartDate = NULL, "
            Else
                strSQL = strSQL & "WarrantyStartDate = '" & Format(datWarrantyStartDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            If datWarrantyExpiryDate = Nothing Then
                strSQL = strSQL & "WarrantyExpiryDate = NULL, "
            Else
                strSQL = strSQL & "WarrantyExpiryDate = '" & Format(datWarrantyExpiryDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If

            ' The lease dates are placed before WarrantyTypeID here, unlike the INSERT; with name
            ' = value pairs this order has no effect.
            If datLeaseStartDate = Nothing Then
                strSQL = strSQL & "LeaseStartDate = NULL, "
            Else
                strSQL = strSQL & "LeaseStartDate = '" & Format(datLeaseStartDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If
            If datLeaseExpiryDate = Nothing Then
                strSQL = strSQL & "LeaseExpiryDate = NULL, "
            Else
                strSQL = strSQL & "LeaseExpiryDate = '" & Format(datLeaseExpiryDate, "yyyy/MM/dd HH:mm:ss") & "', "
            End If

            ' The contact fields are mapped to the same columns as in the INSERT: strPosition to
            ' JobTitle and the business fields to the B-prefixed columns.
            strSQL = strSQL & "WarrantyTypeID = " & intWarrantyTypeID.ToString & ", " & _
                            "WarrantyDetails = N'" & Replace(strWarrantyDetails, "'", "''") & "', " & _
                            "LeasedFrom = N'" & Replace(strLeasedFrom, "'", "''") & "', " & _
                            "LeaseSchedule = N'" & Replace(strLeaseSchedule, "'", "''") & "', " & _
                            "CompanyID = " & intCompanyID.ToString & ", " & _
                            "ContactID = " & intContactID.ToString & ", " & _
                            "CompanyIDGUID = '" & Replace(strCompanyIDGUID, "'", "''") & "', " & _
                            "ContactIDGUID = '" & Replace(strContactIDGUID, "'", "''") & "', " & _
                            "Title = N'" & Replace(strTitle, "'", "''") & "', " & _
                            "FirstName = N'" & Replace(strFirstName, "'", "''") & "', " & _
                            "MiddleName = N'" & Replace(strMiddleName, "'", "''") & "', " & _
                            "Surname = N'" & Replace(strSurname, "'", "''") & "', " & _
                            "KnownAs = N'" & Replace(strKnownAs, "'", "''") & "', " & _
                            "JobTitle = N'" & Replace(strPosition, "'", "''") & "', " & _
                            "Company = N'" & Replace(strCompany, "'", "''") & "', " & _
                            "BDivision = N'" & Replace(strDivision, "'", "''") & "', " & _
                            "BDepartment = N'" & Replace(strDepartment, "'", "''") & "', " & _
                            "BLocation = N'" & Replace(strLocation, "'", "''") & "', " & _
                            "BPhone = N'" & Replace(strPhone, "'", "''") & "', " & _
                            "BFax = N'" & Replace(strFax, "'", "''") & "', " & _
                            "BMobile = N'" & Replace(strMobile, "'", "''") & "', " & _
                            "BEmail = N'" & Replace(strEmail, "'", "''") & "', "

            If blnIsBeingServiced = True Then
                strSQL += "IsBeingServiced = 1, "
            Else
                strSQL += "IsBeingServiced = 0, "
            End If

            ' SysReplication is the last assignment and has no trailing comma, so any column added
            ' after it must bring its own comma. The WHERE clause limits the update to rows with
            ' this AssetID.
            strSQL = strSQL & "SysReplication = " & intSysReplication.ToString & _
                                    " WHERE AssetID = " & intAssetID.ToString
        End If

        ' Runs whichever statement was built; the count of affected rows is not used.
        dbData.ExecuteNonQuery(CommandType.Text, strSQL)
        dbData = Nothing
        Return blnSuccess

    End Function

End Class
