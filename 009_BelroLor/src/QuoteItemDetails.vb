' Holds one quote line item in memory and copies it to and from the tbl_VCRMQuoteItems table. To
' read, a caller sets ConnectionString, QuoteID and ItemID and then calls GetQuoteItemDetails,
' which fills the private fields that the properties expose. To write, the caller fills the
' properties and calls SetQuoteItemDetails, which deletes any row for the QuoteID/ItemID pair,
' inserts a new row, and stores the new row's identity back into ItemID. Each method opens its own
' SqlDatabase from the stored connection string, and both reuse the strSQL field for their
' statement text.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Web.HTTPContext

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class QuoteItemDetails
#Region "Private Variables"
    Private _strConnectionString As String = String.Empty
    Private _intQuoteID As Integer = 0
    ''' <summary>
    ''' Matched against the QuoteItemID column, not a column named ItemID. SetQuoteItemDetails
    ''' replaces this value with the identity of the row it inserts.
    ''' </summary>
    Private _intItemID As Integer = 0
    Private _dblQuantity As Double = 0.0
    Private _strItemCode As String = String.Empty
    Private _strItemDescription As String = String.Empty
    Private _dblUnitCost As Double = 0.0
    Private _dblPriceModifier As Double = 0.0
    Private _dblTaxRate As Double = 0.0
    Private _dblUnitPrice As Double = 0.0
    ''' <summary>
    ''' Scratch text for the statement being built. Each method overwrites it, so it only ever holds
    ''' the most recent SQL.
    ''' </summary>
    Private strSQL As String = String.Empty
#End Region

#Region "Declarations & Accessors"

    ''' <summary>
    ''' Database Connection String
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal value As String)
            _strConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Quote ID (Key Field)
    ''' </summary>
    Public Property QuoteID() As Integer
        Get
            Return _intQuoteID
        End Get
        Set(ByVal value As Integer)
            _intQuoteID = value
        End Set
    End Property

    ''' <summary>
    ''' Item ID (Key Field)
    ''' </summary>
    Public Property ItemID() As Integer
        Get
            Return _intItemID
        End Get
        Set(ByVal value As Integer)
            _intItemID = value
        End Set
    End Property

    ''' <summary>
    ''' Item Quantity
    ''' </summary>
    Public Property Quantity() As Double
        Get
            Return _dblQuantity
        End Get
        Set(ByVal value As Double)
            _dblQuantity = value
        End Set
    End Property

    ''' <summary>
    ''' Item Code
    ''' </summary>
    Public Property ItemCode() As String
        Get
            Return _strItemCode
        End Get
        Set(ByVal value As String)
            _strItemCode = value
        End Set
    End Property

    ''' <summary>
    ''' Item Description
    ''' </summary>
    Public Property ItemDescription() As String
        Get
            Return _strItemDescription
        End Get
        Set(ByVal value As String)
            _strItemDescription = value
        End Set
    End Property

    ''' <summary>
    ''' Item Cost 
    ''' </summary>
    Public Property UnitCost() As Double
        Get
            Return _dblUnitCost
        End Get
        Set(ByVal value As Double)
            _dblUnitCost = value
        End Set
    End Property

    ''' <summary>
    ''' Item Price Modifier
    ''' </summary>
    Public Property PriceModifier() As Double
        Get
            Return _dblPriceModifier
        End Get
        Set(ByVal value As Double)
            _dblPriceModifier = value
        End Set
    End Property

    ''' <summary>
    ''' Item Tax Rate
    ''' </summary>
    Public Property TaxRate() As Double
        Get
            Return _dblTaxRate
        End Get
        Set(ByVal value As Double)
            _dblTaxRate = value
        End Set
    End Property

    ''' <summary>
    ''' Item Unit Price
    ''' </summary>
    Public Property UnitPrice() As Double
        Get
            Return _dblUnitPrice
        End Get
        Set(ByVal value As Double)
            _dblUnitPrice = value
        End Set
    End Property
#End Region

#Region "Functions & Methods"

    ''' <summary>
    ''' Read Quote Item Details from the Database
    ''' </summary>
    Public Function GetQuoteItemDetails() As Boolean
        ' Stays False when either key is not positive or no row matches, so callers can tell "not
        ' loaded" from "loaded".
        Dim blnResult As Boolean = False
        ' Example: QuoteID 5 with ItemID 0 runs no query, returns False and leaves every field as
        ' it was.
        If _intQuoteID > 0 And _intItemID > 0 Then
            ' The inner join on tbl_VCRMQuotes means an item row whose QuoteID has no matching
            ' quote row is reported as not found.
            strSQL = "SELECT tbl_VCRMQuoteItems.* FROM tbl_VCRMQuoteItems INNER JOIN tbl_VCRMQuotes ON tbl_VCRMQuotes.QuoteID = tbl_VCRMQuoteItems.QuoteID" & _
                     " WHERE tbl_VCRMQuoteItems.QuoteID = " & _intQuoteID.ToString & " AND tbl_VCRMQuoteItems.QuoteItemID = " & _intItemID
            Dim db As Database = New Sql.SqlDatabase(_strConnectionString)
            ' The cast relies on SqlDatabase returning a SqlDataReader, which is what its
            ' ExecuteReader produces.
            Dim dbr As SqlDataReader = DirectCast(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
            ' Only the first row is read, because the QuoteID/QuoteItemID pair is expected to
            ' identify a single item.
            If dbr.Read() Then
                blnResult = True
                '-- Quantity
                If Not IsDBNull(dbr("Quantity")) Then
                    ' Each column is checked for DBNull before conversion, since CDbl or CStr on
                    ' DBNull throws. A null is stored as 0.0 or an empty string, so after loading
                    ' it cannot be told apart from a real zero or blank.
                    _dblQuantity = CDbl(dbr("Quantity"))
                Else
                    _dblQuantity = 0.0
                End If
                '-- Code
                If Not IsDBNull(dbr("Code")) Then
                    _strItemCode = CStr(dbr("Code"))
                Else
                    _strItemCode = ""
                End If
                '-- Description
                If Not IsDBNull(dbr("Description")) Then
                    _strItemDescription = CStr(dbr("Description"))
                Else
                    _strItemDescription = ""
                End If
                '-- Unit Cost
                If Not IsDBNull(dbr("UnitCost")) Then
                    _dblUnitCost = CDbl(dbr("UnitCost"))
                Else
                    _dblUnitCost = 0.0
                End If
                '-- Price Modifier
                If Not IsDBNull(dbr("PriceModifier")) Then
                    _dblPriceModifier = CDbl(dbr("PriceModifier"))
                Else
                    _dblPriceModifier = 0.0
                End If
                '-- Tax Rate
                If Not IsDBNull(dbr("TaxRate")) Then
                    _dblTaxRate = CDbl(dbr("TaxRate"))
                Else
                    _dblTaxRate = 0.0
                End If
                '-- Unit Price
                If Not IsDBNull(dbr("UnitPrice")) Then
                    _dblUnitPrice = CDbl(dbr("UnitPrice"))
                Else
                    _dblUnitPrice = 0.0
                End If
            End If
            ' The reader is closed before returning. If no row matched, the fields keep whatever
            ' values they held before the call.
            dbr.Close()
            dbr = Nothing
        End If
        Return blnResult
    End Function

    ''' <summary>
    ''' Saves by replacing the row rather than updating it. Example: with ItemID 12, row 12 is
    ''' deleted and a new row is inserted, so ItemID becomes whatever identity the database assigns.
    ''' With ItemID 0 the delete matches nothing and this acts as a plain insert.
    ''' </summary>
    Public Sub SetQuoteItemDetails()
        Dim cmdTMP As DbCommand
        Dim strFields As String = String.Empty
        Dim strValues As String = String.Empty

        '-- Always remove previous one
        strSQL = "DELETE FROM tbl_VCRMQuoteItems WHERE QuoteID = " & _intQuoteID.ToString & " AND QuoteItemID = " & _intItemID.ToString
        Dim db As New SqlDatabase(_strConnectionString)
        ' The delete and the insert run as two separate commands, so if the insert throws, the
        ' delete has already taken effect.
        db.ExecuteNonQuery(CommandType.Text, strSQL)

        '-- Create SQL String
        strFields = "(QuoteID, Quantity, Code, Description, UnitCost, PriceModifier, TaxRate, UnitPrice)"
        strValues = "(@QuoteID, @Quantity, @Code, @Description, @UnitCost, @PriceModifier, @TaxRate, @UnitPrice)"
        ' The trailing SELECT returns SCOPE_IDENTITY(), the identity value generated by this
        ' INSERT, as an int in a one-row, one-column result set.
        strSQL = "INSERT INTO tbl_VCRMQuoteItems " & strFields & " VALUES " & strValues & "; SELECT CAST(SCOPE_IDENTITY() AS int)"
        cmdTMP = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdTMP, "QuoteID", SqlDbType.Int, _intQuoteID)
        ' Double values are sent as Decimal or Money. Money keeps four decimal places, so a unit
        ' cost of 1.23456 is stored as 1.2346.
        db.AddInParameter(cmdTMP, "Quantity", SqlDbType.Decimal, _dblQuantity)
        db.AddInParameter(cmdTMP, "Code", SqlDbType.NVarChar, _strItemCode)
        db.AddInParameter(cmdTMP, "Description", SqlDbType.NVarChar, _strItemDescription)
        db.AddInParameter(cmdTMP, "UnitCost", SqlDbType.Money, _dblUnitCost)
        db.AddInParameter(cmdTMP, "PriceModifier", SqlDbType.Decimal, _dblPriceModifier)
        db.AddInParameter(cmdTMP, "TaxRate", SqlDbType.Decimal, _dblTaxRate)
        db.AddInParameter(cmdTMP, "UnitPrice", SqlDbType.Money, _dblUnitPrice)
        ' Reads the first cell of the first table, which is the identity returned by the SELECT
        ' above, and makes it the object's ItemID.
        _intItemID = CInt(db.ExecuteDataSet(cmdTMP).Tables(0).Rows(0)(0))
    End Sub

#End Region
End Class
