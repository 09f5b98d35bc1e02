' Holds one contact's name, company, organisation levels, address, email, phone, fax and web
' details in plain properties, and fills them from the vew_VCRMCompanyAndContactDetails view. A
' caller sets ConnectionString, GUIDContactID and either GUIDCompanyID or CompanyNumber, then
' calls Get_ContactDetails, which picks the organisation filter, reads the first matching row and
' copies each column into the backing fields. The values are then read back through the
' properties; when no row matches, the fields keep what they held before and the call returns
' False.
Option Explicit On
Imports AlreRen.belroLor.Library
Imports System.Math
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports jalleVan
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql


Public Class VCRMContacts
    ''' <summary>
    ''' Must be set before Get_ContactDetails, which builds its SqlDatabase from it.
    ''' </summary>
    Private strConnectionString As String
    ''' <summary>
    ''' Used as the organisation filter only when strGUIDCompanyID is empty.
    ''' </summary>
    Private intCompanyNumber As Integer
    ''' <summary>
    ''' When non-empty, switches the lookup to filter by OrganizationID instead of
    ''' OrganizationNumber.
    ''' </summary>
    Private strGUIDCompanyID As String
    ''' <summary>
    ''' strGUIDContactID filters ContactID in both lookup modes.
    ''' </summary>
    Private strGUIDContactID, strSalutation As String
    ''' <summary>
    ''' strSurname is filled from the LastName column and strCompanyName from OrgName; strKnownAs
    ''' falls back to strFirstName when its column is null or empty.
    ''' </summary>
    Private strFirstName, strMiddleName, strSurname, strKnownAs, strCompanyName As String
    Private strJobTitle, strEmployeeID As String
    ''' <summary>
    ''' Each level is copied from the view column of the same name.
    ''' </summary>
    Private strOrganizationLevel1, strOrganizationLevel2, strOrganizationLevel3, strOrganizationLevel4 As String
    Private strAddressName As String
    ''' <summary>
    ''' strState and strCountry come from the StateName and CountryName columns.
    ''' </summary>
    Private strAddress1, strAddress2, strAddress3, strCity, strState, strCountry, strZip As String
    Private strEmailAddress1, strEmailAddress2, strEmailAddress3 As String
    Private strTelephone1, strTelephone2, strTelephone3, strFax1, strFax2, strWebSiteURL As String

#Region " Properties"

    ''' <summary>
    ''' Read by Get_ContactDetails when it creates the database object; nothing is checked when it
    ''' is set.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return Me.strConnectionString
        End Get
        Set(ByVal Value As String)
            Me.strConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Takes effect only while GUIDCompanyID is empty, which selects lookup by organisation number.
    ''' </summary>
    Public Property CompanyNumber() As Integer
        Get
            Return Me.intCompanyNumber
        End Get
        Set(ByVal Value As Integer)
            Me.intCompanyNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Any non-empty value switches the lookup to OrganizationID, and CompanyNumber is then
    ''' ignored.
    ''' </summary>
    Public Property GUIDCompanyID() As String
        Get
            Return Me.strGUIDCompanyID
        End Get
        Set(ByVal Value As String)
            Me.strGUIDCompanyID = Value
        End Set
    End Property

    Public Property GUIDContactID() As String
        Get
            Return Me.strGUIDContactID
        End Get
        Set(ByVal Value As String)
            Me.strGUIDContactID = Value
        End Set
    End Property

    Public Property Salutation() As String
        Get
            Return Me.strSalutation
        End Get
        Set(ByVal Value As String)
            Me.strSalutation = Value
        End Set
    End Property

    Public Property FirstName() As String
        Get
            Return Me.strFirstName
        End Get
        Set(ByVal Value As String)
            Me.strFirstName = Value
        End Set
    End Property

    Public Property MiddleName() As String
        Get
            Return Me.strMiddleName
        End Get
        Set(ByVal Value As String)
            Me.strMiddleName = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled from the view's LastName column.
    ''' </summary>
    Public Property Surname() As String
        Get
            Return Me.strSurname
        End Get
        Set(ByVal Value As String)
            Me.strSurname = Value
        End Set
    End Property

    ''' <summary>
    ''' After a successful lookup this is empty only when FirstName is also empty, because of the
    ''' fallback in Get_ContactDetails.
    ''' </summary>
    Public Property KnownAs() As String
        Get
            Return Me.strKnownAs
        End Get
        Set(ByVal Value As String)
            Me.strKnownAs = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled from the view's OrgName column.
    ''' </summary>
    Public Property CompanyName() As String
        Get
            Return Me.strCompanyName
        End Get
        Set(ByVal Value As String)
            Me.strCompanyName = Value
        End Set
    End Property

    Public Property JobTitle() As String
        Get
            Return Me.strJobTitle
        End Get
        Set(ByVal Value As String)
            Me.strJobTitle = Value
        End Set
    End Property

    Public Property EmployeeID() As String
        Get
            Return Me.strEmployeeID
        End Get
        Set(ByVal Value As String)
            Me.strEmployeeID = Value
        End Set
    End Property

    Public Property OrganizationLevel1() As String
        Get
            Return Me.strOrganizationLevel1
        End Get
        Set(ByVal Value As String)
            Me.strOrganizationLevel1 = Value
        End Set
    End Property

    Public Property OrganizationLevel2() As String
        Get
            Return Me.strOrganizationLevel2
        End Get
        Set(ByVal Value As String)
            Me.strOrganizationLevel2 = Value
        End Set
    End Property

    Public Property OrganizationLevel3() As String
        Get
            Return Me.strOrganizationLevel3
        End Get
        Set(ByVal Value As String)
            Me.strOrganizationLevel3 = Value
        End Set
    End Property

    Public Property OrganizationLevel4() As String
        Get
            Return Me.strOrganizationLevel4
        End Get
        Set(ByVal Value As String)
            Me.strOrganizationLevel4 = Value
        End Set
    End Property

    Public Property AddressName() As String
        Get
            Return Me.strAddressName
        End Get
        Set(ByVal Value As String)
            Me.strAddressName = Value
        End Set
    End Property

    Public Property Address1() As String
        Get
            Return Me.strAddress1
        End Get
        Set(ByVal Value As String)
            Me.strAddress1 = Value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Return Me.strAddress2
        End Get
        Set(ByVal Value As String)
            Me.strAddress2 = Value
        End Set
    End Property

    Public Property Address3() As String
        Get
            Return Me.strAddress3
        End Get
        Set(ByVal Value As String)
            Me.strAddress3 = Value
        End Set
    End Property

    Public Property City() As String
        Get
            Return Me.strCity
        End Get
        Set(ByVal Value As String)
            Me.strCity = Value
        End Set
    End Property

    Public Property State() As String
        Get
            Return Me.strState
        End Get
        Set(ByVal Value As String)
            Me.strState = Value
        End Set
    End Property

    Public Property Country() As String
        Get
            Return Me.strCountry
        End Get
        Set(ByVal Value As String)
            Me.strCountry = Value
        End Set
    End Property

    Public Property Zip() As String
        Get
            Return Me.strZip
        End Get
        Set(ByVal Value As String)
            Me.strZip = Value
        End Set
    End Property

    Public Property EmailAddress1() As String
        Get
            Return Me.strEmailAddress1
        End Get
        Set(ByVal Value As String)
            Me.strEmailAddress1 = Value
        End Set
    End Property

    Public Property EmailAddress2() As String
        Get
            Return Me.strEmailAddress2
        End Get
        Set(ByVal Value As String)
            Me.strEmailAddress2 = Value
        End Set
    End Property

    Public Property EmailAddress3() As String
        Get
            Return Me.strEmailAddress3
        End Get
        Set(ByVal Value As String)
            Me.strEmailAddress3 = Value
        End Set
    End Property

    Public Property Telephone1() As String
        Get
            Return Me.strTelephone1
        End Get
        Set(ByVal Value As String)
            Me.strTelephone1 = Value
        End Set
    End Property

    Public Property Telephone2() As String
        Get
            Return Me.strTelephone2
        End Get
        Set(ByVal Value As String)
            Me.strTelephone2 = Value
        End Set
    End Property

    Public Property Telephone3() As String
        Get
            Return Me.strTelephone3
        End Get
        Set(ByVal Value As String)
            Me.strTelephone3 = Value
        End Set
    End Property

    Public Property Fax1() As String
        Get
            Return Me.strFax1
        End Get
        Set(ByVal Value As String)
            Me.strFax1 = Value
        End Set
    End Property

    Public Property Fax2() As String
        Get
            Return Me.strFax2
        End Get
        Set(ByVal Value As String)
            Me.strFax2 = Value
        End Set
    End Property

    Public Property WebSiteURL() As String
        Get
            Return Me.strWebSiteURL
        End Get
        Set(ByVal Value As String)
            Me.strWebSiteURL = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Runs one query against the view and copies the first row into the fields, returning True
    ''' only when a row was read. The result starts as False and is switched to True inside the read
    ''' branch, so a missing contact leaves every field as it was.
    ''' </summary>
    Public Function Get_ContactDetails() As Boolean

        Dim sdpSQL As SqlDatabase
        Dim Reader As SqlClient.SqlDataReader
        Dim strSQL As String
        Dim cmdSQL As System.Data.Common.DbCommand


        sdpSQL = New SqlDatabase(Me.strConnectionString)
        Get_ContactDetails = False
        strSQL = "SELECT Salutation, FirstName, MiddleName, LastName, KnownAs, OrgName, JobTitle, EmployeeID, OrganizationLevel1, " & _
        "OrganizationLevel2, OrganizationLevel3, OrganizationLevel4, AddressName, Address1, Address2, Address2, Address3, " & _
        "City, StateName, CountryName, Zip, EmailAddress1, EmailAddress2, EmailAddress3, Telephone1, Telephone2, Telephone3, " & _
        "Fax1, Fax2, WebSiteURL FROM vew_VCRMCompanyAndContactDetails WHERE "

        ' Nothing compares equal to "" in Visual Basic, so an unset GUIDCompanyID also takes this
        ' branch. Example: CompanyNumber 42 appends "OrganizationNumber = 42 AND ContactID =
        ' @ContactID"; the number is written into the text as an Integer, while the GUID in the
        ' other branch goes in as a parameter.
        If strGUIDCompanyID = "" Then
            strSQL &= "OrganizationNumber = " & Me.intCompanyNumber.ToString & " AND ContactID = @ContactID"
            cmdSQL = sdpSQL.GetSqlStringCommand(strSQL)
        Else
            strSQL &= "OrganizationID = @OrganizationID AND ContactID = @ContactID"
            cmdSQL = sdpSQL.GetSqlStringCommand(strSQL)
            ' OrganizationID is bound as a string parameter rather than concatenated into the
            ' text.
            sdpSQL.AddInParameter(cmdSQL, "@OrganizationID", DbType.String, Me.strGUIDCompanyID)
        End If
        ' Added after the branch because both WHERE clauses reference @ContactID.
        sdpSQL.AddInParameter(cmdSQL, "@ContactID", DbType.String, Me.strGUIDContactID)

        Reader = CType(sdpSQL.ExecuteReader(cmdSQL), SqlClient.SqlDataReader)

        ' Only the first row is read; any further rows matching the same filter are ignored.
        If Reader.Read Then
            Get_ContactDetails = True
            ' Prefixing "" forces a string: with Option Strict off, concatenating "" with DBNull
            ' yields "", so null columns become empty strings instead of throwing.
            Me.strSalutation = "" & Reader.Item("Salutation")
            Me.strFirstName = "" & Reader.Item("FirstName")
            Me.strMiddleName = "" & Reader.Item("MiddleName")
            Me.strSurname = "" & Reader.Item("LastName")
            Me.strKnownAs = "" & Reader.Item("KnownAs")
            ' Example: KnownAs null and FirstName "Sam" gives KnownAs "Sam".
            If Me.strKnownAs = "" Then Me.strKnownAs = Me.strFirstName
            Me.strCompanyName = "" & Reader.Item("OrgName")
            Me.strJobTitle = "" & Reader.Item("JobTitle")
            Me.strEmployeeID = "" & Reader.Item("EmployeeID")
            Me.strOrganizationLevel1 = "" & Reader.Item("OrganizationLevel1")
            Me.strOrganizationLevel2 = "" & Reader.Item("OrganizationLevel2")
            Me.strOrganizationLevel3 = "" & Reader.Item("OrganizationLevel3")
            Me.strOrganizationLevel4 = "" & Reader.Item("OrganizationLevel4")
            Me.strAddressName = "" & Reader.Item("AddressName")
            Me.strAddress1 = "" & Reader.Item("Address1")
            Me.strAddress2 = "" & Reader.Item("Address2")
            Me.strAddress3 = "" & Reader.Item("Address3")
            Me.strCity = "" & Reader.Item("City")
            Me.strState = "" & Reader.Item("StateName")
            Me.strZip = "" & Reader.Item("Zip")
            Me.strCountry = "" & Reader.Item("CountryName")
            Me.strEmailAddress1 = "" & Reader.Item("EmailAddress1")
            Me.strEmailAddress2 = "" & Reader.Item("EmailAddress2")
            Me.strEmailAddress3 = "" & Reader.Item("EmailAddress3")
            Me.strTelephone1 = "" & Reader.Item("Telephone1")
            Me.strTelephone2 = "" & Reader.Item("Telephone2")
            Me.strTelephone3 = "" & Reader.Item("Telephone3")
            Me.strFax1 = "" & Reader.Item("Fax1")
            Me.strFax2 = "" & Reader.Item("Fax2")
            Me.strWebSiteURL = "" & Reader.Item("WebSiteURL")
        End If

        ' Reached on both the found and not-found paths, so the reader is closed before returning.
        Reader.Close()
        Reader = Nothing
        sdpSQL = Nothing

    End Function


End Class
