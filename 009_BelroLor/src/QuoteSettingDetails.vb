' Holds the per-quote presentation and contact settings and copies them to and from
' tbl_VCRMQuoteSettings, keyed by QuoteID alone. To read, a caller sets ConnectionString and
' QuoteID and calls GetQuoteSettingDetails, which loads the matching row into the private fields.
' To write, the caller fills the properties and calls SetQuoteSettingDetails, which first asks
' IsUpdateRecord whether a row already exists for the quote. It then runs a parameterised UPDATE
' or an INSERT, keeping one settings row per quote instead of deleting and re-adding. Every method
' opens its own SqlDatabase from the stored connection string, and all of them overwrite the
' shared strSQL field.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Configuration
Imports System.Web.HTTPContext

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class QuoteSettingDetails
#Region "Private Variables"
    Private _strConnectionString As String = String.Empty
    Private _intQuoteID As Integer = 0
    Private _strCustomiseHeader As String = String.Empty
    Private _strCustomiseFooter As String = String.Empty
    ''' <summary>
    ''' No initializer, so it starts as False, which matches the value a NULL column is read as.
    ''' </summary>
    Private _blnHideAddress As Boolean
    Private _blnConvertToInvoice As Boolean
    Private _intCurrencyID As Integer = 0
    ''' <summary>
    ''' Exposed as OrganizationNumber but read and written through the OrganisationNumber column,
    ''' spelled with an s.
    ''' </summary>
    Private _intOrganizationNumber As Integer = 0
    Private _strValidFor As String = String.Empty
    Private _strPhone As String = String.Empty
    Private _strEmail As String = String.Empty
    Private _blnDefaultsEnabled As Boolean = False

    ''' <summary>
    ''' Scratch text for the current statement. IsUpdateRecord overwrites it before
    ''' SetQuoteSettingDetails builds its own command, so the field only reflects the last SQL
    ''' built.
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
    ''' Customise Header
    ''' </summary>
    Public Property CustomiseHeader() As String
        Get
            Return _strCustomiseHeader
        End Get
        Set(ByVal value As String)
            _strCustomiseHeader = value
        End Set
    End Property

    ''' <summary>
    ''' Customise Footer
    ''' </summary>
    Public Property CustomiseFooter() As String
        Get
            Return _strCustomiseFooter
        End Get
        Set(ByVal value As String)
            _strCustomiseFooter = value
        End Set
    End Property

    ''' <summary>
    ''' Hide Address
    ''' </summary>
    Public Property HideAddress() As Boolean
        Get
            Return _blnHideAddress
        End Get
        Set(ByVal value As Boolean)
            _blnHideAddress = value
        End Set
    End Property

    ''' <summary>
    ''' Convert To Invoice
    ''' </summary>
    Public Property ConvertToInvoice() As Boolean
        Get
            Return _blnConvertToInvoice
        End Get
        Set(ByVal value As Boolean)
            _blnConvertToInvoice = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults Enabled
    ''' </summary>
    Public Property DefaultsEnabled() As Boolean
        Get
            Return _blnDefaultsEnabled
        End Get
        Set(ByVal value As Boolean)
            _blnDefaultsEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Currency ID
    ''' </summary>
    Public Property CurrencyID() As Integer
        Get
            Return _intCurrencyID
        End Get
        Set(ByVal value As Integer)
            _intCurrencyID = value
        End Set
    End Property

    ''' <summary>
    ''' Organization Number
    ''' </summary>
    Public Property OrganizationNumber() As Integer
        Get
            Return _intOrganizationNumber
        End Get
        Set(ByVal value As Integer)
            _intOrganizationNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Phone
    ''' </summary>
    Public Property Phone() As String
        Get
            Return _strPhone
        End Get
        Set(ByVal value As String)
            _strPhone = value
        End Set
    End Property

    ''' <summary>
    ''' Email
    ''' </summary>
    Public Property Email() As String
        Get
            Return _strEmail
        End Get
        Set(ByVal value As String)
            _strEmail = value
        End Set
    End Property

#End Region

#Region "Functions & Methods"

    ''' <summary>
    ''' Read Quote Setting Details from the Database
    ''' </summary>
    Public Function GetQuoteSettingDetails() As Boolean
        ' Returns False when QuoteID is not positive or no settings row exists. In both cases the
        ' fields are left unchanged.
        Dim blnResult As Boolean = False
        ' A QuoteID of 0 or below skips the database entirely, so a new, unsaved quote never
        ' triggers a query.
        If _intQuoteID > 0 Then
            strSQL = "SELECT tbl_VCRMQuoteSettings.* FROM tbl_VCRMQuoteSettings WHERE tbl_VCRMQuoteSettings.QuoteID = " & _intQuoteID.ToString
            Dim db As Database = New Sql.SqlDatabase(_strConnectionString)
            Dim dbr As SqlDataReader = DirectCast(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
            ' Only the first row is used, on the assumption that SetQuoteSettingDetails keeps one
            ' row per QuoteID.
            If dbr.Read() Then
                blnResult = True
                '-- Customise Header
                If Not IsDBNull(dbr("CustomiseHeader")) Then
                    _strCustomiseHeader = CStr(dbr("CustomiseHeader"))
                Else
                    _strCustomiseHeader = ""
                End If
                '-- Customise Footer
                If Not IsDBNull(dbr("CustomiseFooter")) Then
                    _strCustomiseFooter = CStr(dbr("CustomiseFooter"))
                Else
                    _strCustomiseFooter = ""
                End If
                '-- Hide Address
                If Not IsDBNull(dbr("HideAddress")) Then
                    _blnHideAddress = CBool(dbr("HideAddress"))
                Else
                    _blnHideAddress = False
                End If
                '-- Convert To Invoice
                If Not IsDBNull(dbr("ConvertToInvoice")) Then
                    _blnConvertToInvoice = CBool(dbr("ConvertToInvoice"))
                Else
                    _blnConvertToInvoice = False
                End If
                '-- Defaults Enabled
                If Not IsDBNull(dbr("DefaultsEnabled")) Then
                    _blnDefaultsEnabled = CBool(dbr("DefaultsEnabled"))
                Else
                    _blnDefaultsEnabled = False
                End If
                '-- Currency ID
                If Not IsDBNull(dbr("CurrencyID")) Then
                    ' A null currency is read as 0, the same value the field starts with, so "no
                    ' currency" and "never loaded" look alike.
                    _intCurrencyID = CInt(dbr("CurrencyID"))
                Else
                    _intCurrencyID = 0
                End If
                '-- Organization Number
                If Not IsDBNull(dbr("OrganisationNumber")) Then
                    ' The column name must keep the OrganisationNumber spelling even though the
                    ' property uses a z.
                    _intOrganizationNumber = CInt(dbr("OrganisationNumber"))
                Else
                    _intOrganizationNumber = 0
                End If
                '-- Phone
                If Not IsDBNull(dbr("Phone")) Then
                    _strPhone = CStr(dbr("Phone"))
                Else
                    _strPhone = ""
                End If
                '-- Email
                If Not IsDBNull(dbr("Email")) Then
                    _strEmail = CStr(dbr("Email"))
                Else
                    _strEmail = ""
                End If
            End If
            ' The reader is closed whether or not a row was found, before the result is returned.
            dbr.Close()
            dbr = Nothing
        End If
        Return blnResult
    End Function

    ''' <summary>
    ''' Chooses between UPDATE and INSERT by calling IsUpdateRecord with the current QuoteID.
    ''' QuoteID is not checked for being positive, so a QuoteID of 0 is looked up and saved like any
    ''' other value.
    ''' </summary>
    Public Sub SetQuoteSettingDetails()
        Dim cmdTMP As DbCommand
        Dim strFields As String = String.Empty
        Dim strValues As String = String.Empty

        '-- Create SQL String
        Dim db As New SqlDatabase(_strConnectionString)
        'Check Update or Insert Quote Setting Record
        If IsUpdateRecord(_intQuoteID) Then
            ' QuoteID goes into the WHERE clause as text, not as a parameter, so every row with
            ' this QuoteID is updated. The other values are bound by name, so the order of the
            ' AddInParameter calls below does not have to match the order in the SET list.
            strSQL = "UPDATE tbl_VCRMQuoteSettings SET CustomiseHeader = @CustomiseHeader, CustomiseFooter = @CustomiseFooter, HideAddress = @HideAddress, " & _
                     "ConvertToInvoice = @ConvertToInvoice, CurrencyID = @CurrencyID, OrganisationNumber = @OrganisationNumber, Phone = @Phone, Email = @Email, DefaultsEnabled = @DefaultsEnabled " & _
                     "WHERE QuoteID = " & _intQuoteID.ToString
            ' The insert and update branches both build the same parameter set, except that
            ' QuoteID is a parameter only when inserting.
            cmdTMP = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmdTMP, "CustomiseHeader", SqlDbType.NVarChar, _strCustomiseHeader)
            db.AddInParameter(cmdTMP, "CustomiseFooter", SqlDbType.NVarChar, _strCustomiseFooter)
            db.AddInParameter(cmdTMP, "HideAddress", SqlDbType.Bit, _blnHideAddress)
            db.AddInParameter(cmdTMP, "ConvertToInvoice", SqlDbType.Bit, _blnConvertToInvoice)
            db.AddInParameter(cmdTMP, "DefaultsEnabled", SqlDbType.Bit, _blnDefaultsEnabled)
            db.AddInParameter(cmdTMP, "CurrencyID", SqlDbType.Int, _intCurrencyID)
            db.AddInParameter(cmdTMP, "OrganisationNumber", SqlDbType.Int, _intOrganizationNumber)
            db.AddInParameter(cmdTMP, "Phone", SqlDbType.NVarChar, _strPhone)
            db.AddInParameter(cmdTMP, "Email", SqlDbType.NVarChar, _strEmail)
        Else
            ' On insert, QuoteID is written explicitly as a column value, which ties the new
            ' settings row to the quote it belongs to.
            strFields = "(QuoteID, CustomiseHeader, CustomiseFooter, HideAddress, ConvertToInvoice, DefaultsEnabled, CurrencyID, OrganisationNumber, Phone, Email)"
            strValues = "(@QuoteID, @CustomiseHeader, @CustomiseFooter, @HideAddress, @ConvertToInvoice, @DefaultsEnabled, @CurrencyID, @OrganisationNumber, @Phone, @Email)"
            strSQL = "INSERT INTO tbl_VCRMQuoteSettings " & strFields & " VALUES " & strValues
            cmdTMP = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmdTMP, "QuoteID", SqlDbType.Int, _intQuoteID)
            db.AddInParameter(cmdTMP, "CustomiseHeader", SqlDbType.NVarChar, _strCustomiseHeader)
            db.AddInParameter(cmdTMP, "CustomiseFooter", SqlDbType.NVarChar, _strCustomiseFooter)
            db.AddInParameter(cmdTMP, "HideAddress", SqlDbType.Bit, _blnHideAddress)
            db.AddInParameter(cmdTMP, "ConvertToInvoice", SqlDbType.Bit, _blnConvertToInvoice)
            db.AddInParameter(cmdTMP, "DefaultsEnabled", SqlDbType.Bit, _blnDefaultsEnabled)
            db.AddInParameter(cmdTMP, "CurrencyID", SqlDbType.Int, _intCurrencyID)
            db.AddInParameter(cmdTMP, "OrganisationNumber", SqlDbType.Int, _intOrganizationNumber)
            db.AddInParameter(cmdTMP, "Phone", SqlDbType.NVarChar, _strPhone)
            db.AddInParameter(cmdTMP, "Email", SqlDbType.NVarChar, _strEmail)
        End If
        ' Runs whichever command was built above, in a single call. No result is read back, so
        ' callers learn of failure only through an exception.
        db.ExecuteNonQuery(cmdTMP)
    End Sub

    ''' <summary>
    ''' Takes the quote ID as an argument rather than using the QuoteID field, so it can check any
    ''' quote. It still needs ConnectionString to be set first. Returns True when at least one
    ''' settings row exists for that ID.
    ''' </summary>
    Public Function IsUpdateRecord(ByVal intQuoteID As Integer) As Boolean
        Dim blnResult As Boolean = False
        ' Overwrites strSQL. Callers that read strSQL after SetQuoteSettingDetails see only the
        ' final statement, never this query.
        strSQL = "SELECT QuoteID FROM tbl_VCRMQuoteSettings WHERE QuoteID = " & intQuoteID.ToString
        Dim db As Database = New Sql.SqlDatabase(_strConnectionString)
        Dim dbr As SqlDataReader = DirectCast(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        ' One successful Read is enough to prove the row exists, so the column value itself is
        ' never inspected.
        If dbr.Read() Then
            blnResult = True
        End If
        dbr.Close()
        Return blnResult
    End Function

#End Region
End Class
