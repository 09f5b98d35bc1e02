' Loads one quote's header, line items, totals, addresses and settings from SQL Server into
' string-typed properties that a page or report can read. Each public function builds its own
' SqlDatabase from the configured connection string and runs one query parameterised by the quote
' ID. The scalar functions copy the non-null columns of the first returned row into the backing
' fields, and DisplayQuote exposes every item row as a DataView. The functions share state only
' through these properties, so call order matters: GetGlossaryItem adds whatever Tax holds into
' Total, so SetTax must run first for tax to be counted. Every function returns True once it
' finishes, and database or conversion failures surface as exceptions.
Imports System.DateTime
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.Common
Imports ixvadorCaptcha
Imports System.Configuration
Imports System.Data
Imports AlreRen.belroLor.Library

Public Class QuoteSummaryClass

#Region "Properties"
    ''' <summary>
    ''' Stored as Int32 but exposed as String, so each set converts implicitly: a non-numeric string
    ''' throws InvalidCastException, and a fractional value such as "2.5" is rounded to a whole
    ''' number.
    ''' </summary>
    Private _Quantity As Int32
    Public Property Quantity() As String
        Get
            Return _Quantity
        End Get
        Set(ByVal value As String)
            _Quantity = value
        End Set
    End Property

    Private _Code As String
    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(ByVal value As String)
            _Code = value
        End Set
    End Property

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    ''' <summary>
    ''' The money fields below are Decimal behind String properties, so reads format and writes
    ''' parse with the current culture, and a value that does not parse throws on assignment.
    ''' </summary>
    Private _UnitPrice As Decimal
    Public Property UnitPrice() As String
        Get
            Return _UnitPrice
        End Get
        Set(ByVal value As String)
            _UnitPrice = value
        End Set
    End Property

    Private _LineTotal As Decimal
    Public Property LineTotal() As String
        Get
            Return _LineTotal
        End Get
        Set(ByVal value As String)
            _LineTotal = value
        End Set
    End Property

    Private _SubTotal As Decimal
    Public Property SubTotal() As String
        Get
            Return _SubTotal
        End Get
        Set(ByVal value As String)
            _SubTotal = value
        End Set
    End Property

    Private _Tax As Decimal
    Public Property Tax() As String
        Get
            Return _Tax
        End Get
        Set(ByVal value As String)
            _Tax = value
        End Set
    End Property

    Private _Total As Decimal
    Public Property Total() As String
        Get
            Return _Total
        End Get
        Set(ByVal value As String)
            _Total = value
        End Set
    End Property

    Private _Shipping As Decimal
    Public Property Shipping() As String
        Get
            Return _Shipping
        End Get
        Set(ByVal value As String)
            _Shipping = value
        End Set
    End Property

    ''' <summary>
    ''' Filled from the database server's GetDate() by SetAddress or SetFromAddress, not from the
    ''' web server clock; whichever of the two runs last sets it.
    ''' </summary>
    Private _Date As DateTime
    Public Property CurrentDate() As DateTime
        Get
            Return _Date
        End Get
        Set(ByVal value As DateTime)
            _Date = value
        End Set
    End Property

    Private _QuoteID As String
    Public Property QuoteID() As String
        Get
            Return _QuoteID
        End Get
        Set(ByVal value As String)
            _QuoteID = value
        End Set
    End Property

    Private _AddressName As String
    Public Property AddressName() As String
        Get
            Return _AddressName
        End Get
        Set(ByVal value As String)
            _AddressName = value
        End Set
    End Property

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _CurrencyCode As String
    Public Property CurrencyCode() As String
        Get
            Return _CurrencyCode
        End Get
        Set(ByVal value As String)
            _CurrencyCode = value
        End Set
    End Property

    Private _ValidFor As String
    Public Property ValidFor() As String
        Get
            Return _ValidFor
        End Get
        Set(ByVal value As String)
            _ValidFor = value
        End Set
    End Property

    Private _OrganisationNumber As String
    Public Property OrganisationNumber() As String
        Get
            Return _OrganisationNumber
        End Get
        Set(ByVal value As String)
            _OrganisationNumber = value
        End Set
    End Property

    Private _Phone As String
    Public Property Phone() As String
        Get
            Return _Phone
        End Get
        Set(ByVal value As String)
            _Phone = value
        End Set
    End Property

    Private _Email As String
    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(ByVal value As String)
            _Email = value
        End Set
    End Property

    Private _Address As String
    Public Property Address() As String
        Get
            Return _Address
        End Get
        Set(ByVal value As String)
            _Address = value
        End Set
    End Property

    Private _Address2 As String
    Public Property Address2() As String
        Get
            Return _Address2
        End Get
        Set(ByVal value As String)
            _Address2 = value
        End Set
    End Property

    Private _Country As String
    Public Property Country() As String
        Get
            Return _Country
        End Get
        Set(ByVal value As String)
            _Country = value
        End Set
    End Property

    Private _City As String
    Public Property City() As String
        Get
            Return _City
        End Get
        Set(ByVal value As String)
            _City = value
        End Set
    End Property

    Private _State As String
    Public Property State() As String
        Get
            Return _State
        End Get
        Set(ByVal value As String)
            _State = value
        End Set
    End Property

    Private _Zip As String
    Public Property Zip() As String
        Get
            Return _Zip
        End Get
        Set(ByVal value As String)
            _Zip = value
        End Set
    End Property

    Private _FromAddressName As String
    Public Property FromAddressName() As String
        Get
            Return _FromAddressName
        End Get
        Set(ByVal value As String)
            _FromAddressName = value
        End Set
    End Property

    Private _FromName As String
    Public Property FromName() As String
        Get
            Return _FromName
        End Get
        Set(ByVal value As String)
            _FromName = value
        End Set
    End Property

    Private _FromAddress As String
    Public Property FromAddress() As String
        Get
            Return _FromAddress
        End Get
        Set(ByVal value As String)
            _FromAddress = value
        End Set
    End Property

    Private _FromAddress2 As String
    Public Property FromAddress2() As String
        Get
            Return _FromAddress2
        End Get
        Set(ByVal value As String)
            _FromAddress2 = value
        End Set
    End Property

    Private _FromCountry As String
    Public Property FromCountry() As String
        Get
            Return _FromCountry
        End Get
        Set(ByVal value As String)
            _FromCountry = value
        End Set
    End Property

    Private _FromCity As String
    Public Property FromCity() As String
        Get
            Return _FromCity
        End Get
        Set(ByVal value As String)
            _FromCity = value
        End Set
    End Property

    Private _FromState As String
    Public Property FromState() As String
        Get
            Return _FromState
        End Get
        Set(ByVal value As String)
            _FromState = value
        End Set
    End Property

    Private _FromZip As String
    Public Property FromZip() As String
        Get
            Return _FromZip
        End Get
        Set(ByVal value As String)
            _FromZip = value
        End Set
    End Property

    ''' <summary>
    ''' Set by DisplayQuote to the default view of the item rows it loads, and Nothing until then.
    ''' </summary>
    Private _MyDataView As DataView
    Public Property MyDataView() As DataView
        Get
            Return _MyDataView
        End Get
        Set(ByVal value As DataView)
            _MyDataView = value
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Reads only the first row of the item/quote join, and no ORDER BY decides which item that is.
    ''' QuoteTotal and Shipping are quote-level columns repeated on every joined row. If the quote
    ''' has no items, no row is returned and every field keeps its previous value (zero on a fresh
    ''' instance).
    ''' </summary>
    Public Function GetGlossaryItem(ByVal quoteID As String) As Boolean
        Dim strSql As String = String.Empty

        ' Each function reads the connection string again and builds its own Database object, so
        ' no connection is shared between calls.
        Dim connectionInfo As String = AppConfiguration.ConnectionStringSettings.ConnectionString

        strSql = "SELECT QuoteItemID, tbl_VCRMQuoteItems.QuoteID, Quantity, Code, Description, UnitCost, PriceModifier, tbl_VCRMQuoteItems.TaxRate, UnitPrice, tbl_VCRMQuotes.QuoteTotal, tbl_VCRMQuotes.Shipping " & _
        "FROM tbl_VCRMQuoteItems INNER JOIN tbl_VCRMQuotes ON tbl_VCRMQuoteItems.QuoteID = tbl_VCRMQuotes.QuoteID " & _
        "WHERE tbl_VCRMQuoteItems.QuoteID = @QuoteID"

        Dim db As Database = New SqlDatabase(connectionInfo)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSql)
        db.AddInParameter(cmd, "@QuoteID", DbType.String, quoteID)
        ' The reader stays open until Close, and the Finally closes it even when an assignment
        ' inside the block throws a conversion error.
        Dim dr As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)
        Try
            If dr.Read() Then
                ' Each column value is assigned through a String property, so it is converted to
                ' text and then back into the numeric backing field.
                If Not IsDBNull(dr("Quantity")) Then Quantity = dr("Quantity")
                If Not IsDBNull(dr("Code")) Then Code = dr("Code")
                If Not IsDBNull(dr("Description")) Then Description = dr("Description")
                If Not IsDBNull(dr("UnitPrice")) Then UnitPrice = dr("UnitPrice")
                If Not IsDBNull(dr("QuoteTotal")) Then Total = dr("QuoteTotal")
                If Not IsDBNull(dr("Shipping")) Then Shipping = dr("Shipping")
            End If
        Finally
            dr.Close()
        End Try
        ' Just below, Quantity and UnitPrice are multiplied as numbers, not text: Quantity 3 and
        ' UnitPrice 12.50 give LineTotal 37.5.
        dr = Nothing
        'end results

        LineTotal = Quantity * UnitPrice
        ' Tax is whatever SetTax last stored, or 0 if it was never called. With QuoteTotal 100,
        ' Shipping 10 and Tax 25, Total becomes "135". Without SetTax, the same values give "110".
        Total = CDbl(Total) + CDbl(Shipping) + CDbl(Tax)

        Return True
    End Function

    ''' <summary>
    ''' Stores the sum of UnitPrice × Quantity over all of the quote's items in SubTotal. For
    ''' example, items 2 × 10 and 1 × 5 give 25. SUM always returns one row, holding NULL when the
    ''' quote has no items, and the null check then leaves SubTotal unchanged.
    ''' </summary>
    Public Function SetSubTotal(ByVal quoteID As String) As Boolean
        Dim strSql As String = String.Empty

        Dim connectionInfo As String = AppConfiguration.ConnectionStringSettings.ConnectionString

        strSql = "SELECT SUM(UnitPrice * Quantity) As [SubTotal] " &
        "FROM tbl_VCRMQuoteItems " &
        "WHERE QuoteID=@QuoteID"

        Dim db As Database = New SqlDatabase(connectionInfo)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSql)
        db.AddInParameter(cmd, "@QuoteID", DbType.String, quoteID)
        Dim dr As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)
        Try
            If dr.Read() Then
                If Not IsDBNull(dr("SubTotal")) Then SubTotal = dr("SubTotal")
            End If
        Finally
            dr.Close()
        End Try
        dr = Nothing

        Return True
    End Function

    Public Function SetTax(ByVal quoteID As String) As Boolean
        Dim strSql As String = String.Empty

        Dim connectionInfo As String = AppConfiguration.ConnectionStringSettings.ConnectionString

        ' TaxRate is treated as a percentage per item. An item of 2 × 10 at TaxRate 25 contributes
        ' 20 / 100 × 25 = 5, and the query returns the sum of these amounts over all items.
        strSql = "SELECT SUM((UnitPrice * Quantity) / 100 * TaxRate)  As [Tax] " &
        "FROM tbl_VCRMQuoteItems " &
        "WHERE QuoteID=@QuoteID"

        Dim db As Database = New SqlDatabase(connectionInfo)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSql)
        db.AddInParameter(cmd, "@QuoteID", DbType.String, quoteID)
        Dim dr As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)
        Try
            If dr.Read() Then
                ' When the quote has no items, SUM yields NULL and Tax keeps its previous value,
                ' so GetGlossaryItem then adds nothing or a stale amount.
                If Not IsDBNull(dr("Tax")) Then Tax = dr("Tax")
            End If
        Finally
            dr.Close()
        End Try
        dr = Nothing

        Return True
    End Function


    ''' <summary>
    ''' Fills the recipient address fields from the quote's address row with AddressCategory 2.
    ''' SetFromAddress runs the same query for category 1 into the From fields. Only the first
    ''' matching row is used.
    ''' </summary>
    Public Function SetAddress(ByVal quoteID As String) As Boolean
        Dim strSql As String = String.Empty

        Dim connectionInfo As String = AppConfiguration.ConnectionStringSettings.ConnectionString

        strSql = "SELECT GetDate() As [Date], tbl_VCRMQuotes.QuoteID, AddressName, tbl_VCRMQuoteAddresses.Name, Address, Address2, City, StateName, CountryName, Zip " &
                 "FROM tbl_VCRMQuotes INNER JOIN tbl_VCRMQuoteAddresses ON tbl_VCRMQuotes.QuoteID = tbl_VCRMQuoteAddresses.QuoteID " &
                 "WHERE AddressCategory = 2 AND tbl_VCRMQuotes.QuoteID=@QuoteID"
        Dim db As Database = New SqlDatabase(connectionInfo)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSql)
        db.AddInParameter(cmd, "@QuoteID", DbType.String, quoteID)
        Dim dr As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)
        Try
            If dr.Read() Then
                ' Overwrites any date set earlier by SetFromAddress, and the reverse holds when
                ' that function runs later.
                If Not IsDBNull(dr("Date")) Then CurrentDate = dr("Date")
                ' Me is required here because the quoteID parameter has the same name as the
                ' property, ignoring case, and an unqualified name would assign to the parameter.
                If Not IsDBNull(dr("QuoteID")) Then Me.QuoteID = (dr("QuoteID"))
                If Not IsDBNull(dr("AddressName")) Then AddressName = (dr("AddressName"))
                If Not IsDBNull(dr("Name")) Then Name = (dr("Name"))
                If Not IsDBNull(dr("Address")) Then Address = (dr("Address"))
                If Not IsDBNull(dr("Address2")) Then Address2 = (dr("Address2"))
                If Not IsDBNull(dr("CountryName")) Then Country = (dr("CountryName"))
                If Not IsDBNull(dr("City")) Then City = (dr("City"))
                If Not IsDBNull(dr("StateName")) Then State = (dr("StateName"))
                If Not IsDBNull(dr("Zip")) Then Zip = (dr("Zip"))
            End If
        Finally
            dr.Close()
        End Try
        dr = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Mirrors SetAddress but filters on AddressCategory 1 and writes only the From properties,
    ''' apart from CurrentDate and QuoteID, which both functions share.
    ''' </summary>
    Public Function SetFromAddress(ByVal quoteID As String) As Boolean
        Dim strSql As String = String.Empty

        Dim connectionInfo As String = AppConfiguration.ConnectionStringSettings.ConnectionString

        strSql = "SELECT GetDate() As [Date], tbl_VCRMQuotes.QuoteID, AddressName, tbl_VCRMQuoteAddresses.Name, Address, Address2, City, StateName, CountryName, Zip " &
                   "FROM tbl_VCRMQuotes INNER JOIN tbl_VCRMQuoteAddresses ON tbl_VCRMQuotes.QuoteID = tbl_VCRMQuoteAddresses.QuoteID " &
                   "WHERE AddressCategory = 1 AND tbl_VCRMQuotes.QuoteID=@QuoteID"
        Dim db As Database = New SqlDatabase(connectionInfo)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSql)
        db.AddInParameter(cmd, "@QuoteID", DbType.String, quoteID)
        Dim dr As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)
        Try
            If dr.Read() Then
                If Not IsDBNull(dr("Date")) Then CurrentDate = dr("Date")
                If Not IsDBNull(dr("QuoteID")) Then Me.QuoteID = (dr("QuoteID"))
                If Not IsDBNull(dr("AddressName")) Then FromAddressName = (dr("AddressName"))
                If Not IsDBNull(dr("Name")) Then FromName = (dr("Name"))
                If Not IsDBNull(dr("Address")) Then FromAddress = (dr("Address"))
                If Not IsDBNull(dr("Address2")) Then FromAddress2 = (dr("Address2"))
                If Not IsDBNull(dr("CountryName")) Then FromCountry = (dr("CountryName"))
                If Not IsDBNull(dr("City")) Then FromCity = (dr("City"))
                If Not IsDBNull(dr("StateName")) Then FromState = (dr("StateName"))
                If Not IsDBNull(dr("Zip")) Then FromZip = (dr("Zip"))
            End If
        Finally
            dr.Close()
        End Try
        dr = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Joins the quote's settings row to its currency row through CurrencyID = CurrencyCodeID. If
    ''' either row is missing, the inner join returns nothing and all five properties keep their
    ''' previous values, which are Nothing on a fresh instance.
    ''' </summary>
    Public Function SetExtraFields(ByVal quoteID As String) As Boolean
        Dim strSql As String = String.Empty

        Dim connectionInfo As String = AppConfiguration.ConnectionStringSettings.ConnectionString

        strSql = "SELECT CurrencyCode, ValidFor, OrganisationNumber, Phone, Email FROM tbl_VCRMQuoteSettings INNER JOIN tbl_VCRMQuoteCurrency ON tbl_VCRMQuoteSettings.CurrencyID = tbl_VCRMQuoteCurrency.CurrencyCodeID WHERE QuoteID = @QuoteID"


        Dim db As Database = New SqlDatabase(connectionInfo)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSql)
        db.AddInParameter(cmd, "@QuoteID", DbType.String, quoteID)
        Dim dr As SqlDataReader = CType(db.ExecuteReader(cmd), SqlDataReader)
        Try
            If dr.Read() Then
                If Not IsDBNull(dr("CurrencyCode")) Then CurrencyCode = (dr("CurrencyCode"))
                If Not IsDBNull(dr("ValidFor")) Then ValidFor = (dr("ValidFor"))
                If Not IsDBNull(dr("OrganisationNumber")) Then OrganisationNumber = (dr("OrganisationNumber"))
                If Not IsDBNull(dr("Phone")) Then Phone = (dr("Phone"))
                If Not IsDBNull(dr("Email")) Then Email = (dr("Email"))
            End If
        Finally
            dr.Close()
        End Try
        dr = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Unlike the other functions, loads every item row for the quote into a DataSet rather than
    ''' reading one row. An empty result still yields a table, so MyDataView becomes an empty view
    ''' rather than Nothing.
    ''' </summary>
    Public Function DisplayQuote(ByVal quoteID As String) As Boolean
        Dim strSql As String = String.Empty

        Dim connectionInfo As String = AppConfiguration.ConnectionStringSettings.ConnectionString

        strSql = "SELECT QuoteItemID, QuoteID, Quantity, Code, Description, UnitCost, PriceModifier, TaxRate, UnitPrice " &
        "FROM tbl_VCRMQuoteItems " &
        "WHERE QuoteID = @QuoteID"

        Dim db As Database = New SqlDatabase(connectionInfo)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSql)
        db.AddInParameter(cmd, "@QuoteID", DbType.String, quoteID)
        Dim ds As DataSet = New DataSet()
        ds = CType(db.ExecuteDataSet(cmd), DataSet)

        Dim objView As DataView = New DataView
        objView = ds.Tables(0).DefaultView

        ' The view holds a reference to the loaded table, so its rows stay available to binders
        ' after this function returns.
        Me.MyDataView = objView

        ds.Dispose()
        Return True
    End Function

End Class
