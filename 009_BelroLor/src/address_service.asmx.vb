' Exposes address lookups as ASMX web methods. Each method builds a SQL query for the requested
' parent type and runs it through the Enterprise Library SqlDatabase wrapper, using the connection
' string read when the instance is constructed, then returns the result as an XmlDocument. Every
' method starts from a NewDataSet document holding a NotFound element and swaps in the DataSet's
' XML only when the first table has rows, so callers test for NotFound rather than for an empty
' document. All methods share the strSQL field and overwrite it before executing.
' LookupEmailAddress builds its XML by hand, passing text through CDataSafe or HtmlEncode so
' LoadXml can parse it.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Web.Security

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
 Public Class address_service
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Each service instance gets its own settings object, and strConnect takes its CRMDSN value as
    ''' the instance is constructed, so every query made by that instance uses the same database.
    ''' </summary>
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Query text shared by every web method; each method assigns it before building a command, and
    ''' it starts as Nothing.
    ''' </summary>
    Dim strSQL As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' Releases the designer container only on explicit disposal, then always lets the base
    ''' WebService finish its own cleanup.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <WebMethod()> _
    Public Function GetAddressDetails(ByVal ParentID As String, ByVal ParentType As Integer, ByVal AddressNum As Integer) As XmlDocument
        Dim xmlDoc As New XmlDocument
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        'Get the affiliated business name
        If ParentType = NameType.Organization Then
            ' The join only matches address rows whose ParentTypeID is 1, and the Where clause
            ' also requires ParentType, so a row returns only when both agree. ParentType and
            ' AddressNum are integers placed straight into the text, while ParentID travels as a
            ' parameter.
            strSQL = "Select A.*, O.Name1 As CompanyName From tbl_VCRMAddresses A INNER JOIN tbl_VCRMOrganization O ON O.OrganizationID = A.ParentID AND A.ParentTypeID = 1 Where ParentID = @ParentID And ParentTypeID = " & ParentType & " And AddressNumber = " & AddressNum
        ElseIf ParentType = NameType.Person Then
            ' Same lookup for people: the join requires ParentTypeID 2 and adds the contact's
            ' first, middle and last names instead of a company name.
            strSQL = "Select A.*, C.FirstName, C.MiddleName, C.LastName From tbl_VCRMAddresses A INNER JOIN tbl_VCRMContact C ON C.ContactID = A.ParentID AND A.ParentTypeID = 2 Where ParentID = @ParentID And ParentTypeID = " & ParentType & " And AddressNumber = " & AddressNum
        Else
            ' Any other parent type returns the NotFound document without opening a connection.
            xmlDoc.LoadXml(strXML)
            Return xmlDoc
        End If

        Dim oSQLDB As Database = New SqlDatabase(strConnect)
        Dim oCommand As DbCommand = oSQLDB.GetSqlStringCommand(strSQL)
        ' Concatenating with "" turns a Nothing ParentID into an empty string, so the parameter
        ' always carries a value.
        oSQLDB.AddInParameter(oCommand, "@ParentID", DbType.String, ParentID & "")
        Dim dsInfo As DataSet
        dsInfo = oSQLDB.ExecuteDataSet(oCommand)

        ' GetXml yields a NewDataSet root with one Table element per row, the same root as the
        ' NotFound fallback; a zero-row result keeps the fallback.
        If dsInfo.Tables(0).Rows.Count > 0 Then strXML = dsInfo.GetXml()

        xmlDoc.LoadXml(strXML)
        Return xmlDoc
    End Function

    <WebMethod()> _
    Public Function GetOrgAddressID(ByVal AddressID As String) As XmlDocument
        Dim xmlDoc As New XmlDocument
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        ' The CASE picks the first available label in order: organization name,
        ' contact-organization name, a non-empty AddressName, and finally the address type text.
        ' For example, an address with no matching organization rows and AddressName '' is
        ' labelled with its AddressType. DISTINCT collapses duplicate rows when a join matches
        ' several records.
        strSQL = "SELECT DISTINCT tbl_VCRMAddresses.AddressID, " & _
                "(CASE " & _
                "WHEN tbl_VCRMOrganization.Name1 IS NOT NULL THEN tbl_VCRMOrganization.Name1 " & _
                "WHEN tbl_VCRMContactOrganization.Name1 IS NOT NULL THEN tbl_VCRMContactOrganization.Name1 " & _
                "WHEN tbl_VCRMAddresses.AddressName <> '' THEN tbl_VCRMAddresses.AddressName " & _
                "ELSE tbl_VCRMAddressTypes.AddressType END) AS AddressName " & _
                "FROM tbl_VCRMAddresses " & _
                "LEFT OUTER JOIN tbl_VCRMOrganization " & _
                "ON tbl_VCRMAddresses.ParentID = tbl_VCRMOrganization.OrganizationID " & _
                "INNER JOIN tbl_VCRMAddressTypes " & _
                "ON tbl_VCRMAddressTypes.AddressTypeID = tbl_VCRMAddresses.AddressTypeID " & _
                "LEFT OUTER JOIN tbl_VCRMContact " & _
                "ON tbl_VCRMAddresses.ParentID = tbl_VCRMContact.ContactID " & _
                "LEFT OUTER JOIN tbl_VCRMContactOrganization " & _
                "ON tbl_VCRMAddresses.ParentID = tbl_VCRMContactOrganization.OrganizationID " & _
                " Where tbl_VCRMAddresses.AddressID = @AddressID"

        Dim oSQLDB As Database = New SqlDatabase(strConnect)
        Dim oCommand As DbCommand = oSQLDB.GetSqlStringCommand(strSQL)
        ' AddressID goes in as a string parameter, and a Nothing value becomes an empty string.
        oSQLDB.AddInParameter(oCommand, "@AddressID", DbType.String, AddressID & "")
        Dim dsInfo As DataSet
        dsInfo = oSQLDB.ExecuteDataSet(oCommand)

        If dsInfo.Tables(0).Rows.Count > 0 Then strXML = dsInfo.GetXml()
        xmlDoc.LoadXml(strXML)

        Return xmlDoc
    End Function

    <WebMethod()> _
    Public Function GetPrimaryAddressID(ByVal ParentID As String, ByVal ParentTypeID As Integer) As XmlDocument
        Dim xmlDoc As New XmlDocument
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        If ParentTypeID = NameType.Organization Then
            ' For organizations, returns one row per mailing address the organization owns, with
            ' its ID, Name1 and AddressID.
            strSQL = "SELECT tbl_VCRMOrganization.OrganizationID, tbl_VCRMOrganization.Name1, tbl_VCRMAddresses.AddressID FROM tbl_VCRMOrganization INNER JOIN tbl_VCRMAddresses ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMAddresses.ParentID WHERE (tbl_VCRMAddresses.ParentTypeID = 1) AND (tbl_VCRMAddresses.IsMailingAddress = 1) AND tbl_VCRMAddresses.ParentID = @ParentID"
        ElseIf ParentTypeID = NameType.Person Then
            ' For people, starts at the contact, follows the contact-organization links to the
            ' organization and to the linked address, and keeps mailing addresses with
            ' ParentTypeID 2 whose parent is the given ID.
            strSQL = "SELECT tbl_VCRMOrganization.OrganizationID, tbl_VCRMOrganization.Name1, tbl_VCRMContactOrganization.AddressID FROM tbl_VCRMContact INNER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID INNER JOIN tbl_VCRMOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID INNER JOIN tbl_VCRMAddresses ON tbl_VCRMContactOrganization.AddressID = tbl_VCRMAddresses.AddressID WHERE (tbl_VCRMAddresses.ParentTypeID = 2) AND (tbl_VCRMAddresses.IsMailingAddress = 1)  AND (tbl_VCRMAddresses.ParentID = @ParentID)"
        End If

        ' If ParentTypeID matches neither branch, strSQL keeps its earlier value. On a fresh
        ' instance that is Nothing, which VB's <> treats as equal to "", so the query is skipped
        ' and NotFound is returned.
        If strSQL <> "" Then
            Dim oSQLDB As Database = New SqlDatabase(strConnect)
            Dim oCommand As DbCommand = oSQLDB.GetSqlStringCommand(strSQL)
            oSQLDB.AddInParameter(oCommand, "@ParentID", DbType.String, ParentID & "")
            Dim dsInfo As DataSet
            dsInfo = oSQLDB.ExecuteDataSet(oCommand)

            If dsInfo.Tables(0).Rows.Count > 0 Then strXML = dsInfo.GetXml()
        End If

        xmlDoc.LoadXml(strXML)

        Return xmlDoc
    End Function

    <WebMethod()> _
    Public Function LookupContactOrgAddress(ByVal OrganizationName As String, ByVal ParentID As String, ByVal ParentTypeID As Integer) As XmlDocument
        Dim xmlDoc As New XmlDocument
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        ' Organization parents filter the contact-organization links by OrganizationID; every
        ' other ParentTypeID, not only Person, filters by ContactID. Names match by prefix on
        ' Name1 or Name2, so "Ab" finds "Abc Ltd" but not "Xyz Ab".
        If ParentTypeID = NameType.Organization Then
            strSQL = "Select tbl_VCRMAddresses.AddressID, tbl_VCRMOrganization.Name1 " & _
                     "From tbl_VCRMContactOrganization " & _
                     "INNER JOIN tbl_VCRMOrganization " & _
                     "ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID " & _
                     "INNER JOIN dbo.tbl_VCRMAddresses ON dbo.tbl_VCRMContactOrganization.AddressID = dbo.tbl_VCRMAddresses.AddressID " & _
                     "Where tbl_VCRMContactOrganization.OrganizationID = @ParentID " & _
                     "AND (tbl_VCRMOrganization.Name1 LIKE @OrganizationName + '%' OR tbl_VCRMOrganization.Name2 LIKE @OrganizationName + '%')"
        Else
            strSQL = "Select tbl_VCRMAddresses.AddressID, tbl_VCRMOrganization.Name1 " & _
                     "From tbl_VCRMContactOrganization " & _
                     "INNER JOIN tbl_VCRMOrganization " & _
                     "ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID " & _
                     "INNER JOIN dbo.tbl_VCRMAddresses ON dbo.tbl_VCRMContactOrganization.AddressID = dbo.tbl_VCRMAddresses.AddressID " & _
                     "Where tbl_VCRMContactOrganization.ContactID = @ParentID " & _
                     "AND (tbl_VCRMOrganization.Name1 LIKE @OrganizationName + '%' OR tbl_VCRMOrganization.Name2 LIKE @OrganizationName + '%')"
        End If

        Dim oSQLDB As Database = New SqlDatabase(strConnect)
        Dim oCommand As DbCommand = oSQLDB.GetSqlStringCommand(strSQL)
        oSQLDB.AddInParameter(oCommand, "@ParentID", DbType.String, ParentID & "")
        ' An empty OrganizationName makes the pattern just '%', which matches every linked
        ' organization for that parent.
        oSQLDB.AddInParameter(oCommand, "@OrganizationName", DbType.String, OrganizationName & "")
        Dim dsInfo As DataSet
        dsInfo = oSQLDB.ExecuteDataSet(oCommand)

        If dsInfo.Tables(0).Rows.Count > 0 Then strXML = dsInfo.GetXml()
        xmlDoc.LoadXml(strXML)

        Return xmlDoc
    End Function

    <WebMethod()> _
     Public Function LookupExactContactOrgAddress(ByVal OrganizationName As String, ByVal ParentID As String, ByVal ParentTypeID As Integer) As XmlDocument
        Dim xmlDoc As New XmlDocument
        Dim strXML As String = "<NewDataSet><NotFound /></NewDataSet>"

        ' Same joins and branch choice as the prefix lookup, but Name1 or Name2 must equal the
        ' given name, so case and trailing-space handling follow the column's collation.
        If ParentTypeID = NameType.Organization Then
            strSQL = "Select tbl_VCRMAddresses.AddressID, tbl_VCRMOrganization.Name1 " &
                     "From tbl_VCRMContactOrganization " &
                     "INNER JOIN tbl_VCRMOrganization " &
                     "ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID " &
                     "INNER JOIN dbo.tbl_VCRMAddresses ON dbo.tbl_VCRMContactOrganization.AddressID = dbo.tbl_VCRMAddresses.AddressID " &
                     "Where tbl_VCRMContactOrganization.OrganizationID = @ParentID " &
                     "AND (tbl_VCRMOrganization.Name1 = @OrganizationName OR tbl_VCRMOrganization.Name2 = @OrganizationName)"
        Else
            strSQL = "Select tbl_VCRMAddresses.AddressID, tbl_VCRMOrganization.Name1 " &
                     "From tbl_VCRMContactOrganization " &
                     "INNER JOIN tbl_VCRMOrganization " &
                     "ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID " &
                     "INNER JOIN dbo.tbl_VCRMAddresses ON dbo.tbl_VCRMContactOrganization.AddressID = dbo.tbl_VCRMAddresses.AddressID " &
                     "Where tbl_VCRMContactOrganization.ContactID = @ParentID " &
                     "AND (tbl_VCRMOrganization.Name1 = @OrganizationName OR tbl_VCRMOrganization.Name2 = @OrganizationName)"
        End If

        Dim oSQLDB As Database = New SqlDatabase(strConnect)
        Dim oCommand As DbCommand = oSQLDB.GetSqlStringCommand(strSQL)
        oSQLDB.AddInParameter(oCommand, "@ParentID", DbType.String, ParentID & "")
        oSQLDB.AddInParameter(oCommand, "@OrganizationName", DbType.String, OrganizationName & "")
        Dim dsInfo As DataSet
        dsInfo = oSQLDB.ExecuteDataSet(oCommand)

        If dsInfo.Tables(0).Rows.Count > 0 Then strXML = dsInfo.GetXml()
        xmlDoc.LoadXml(strXML)

        Return xmlDoc
    End Function

    <WebMethod()> _
    Public Function LookupEmailAddress(ByVal EmailAddress As String) As XmlDocument
        Dim xmlDoc As New XmlDocument
        ' Concatenating with "" guards against a Nothing argument before the keyword is encoded
        ' into the fallback.
        Dim strKeyword As String = EmailAddress & ""
        ' The fallback echoes the search text, HtmlEncoded so characters such as < or & cannot
        ' break LoadXml.
        Dim strXML As String = "<NewDataSet><NotFound /><SearchData>" & HttpUtility.HtmlEncode(strKeyword) & "</SearchData></NewDataSet>"

        ' @Keyword is selected back as SearchData on every row. The name tests run separately
        ' because, under SQL Server's default null handling, one NULL part such as MiddleName
        ' makes the whole concatenated name NULL and fails LIKE. Rows also need a non-empty
        ' EmailAddress1 even when the match comes from a name.
        strSQL = "SELECT DISTINCT @Keyword As SearchData, " &
                 "tbl_VCRMContact.FirstName, " &
                 "tbl_VCRMContact.MiddleName, " &
                 "tbl_VCRMContact.LastName, " &
                 "(CASE WHEN tbl_VCRMOrganization.Name1 IS NOT NULL Then tbl_VCRMOrganization.Name1 " &
                 "WHEN tbl_VCRMContactOrganization.Name1 IS NOT NULL THEN tbl_VCRMContactOrganization.Name1 END) As OrganizationName, " &
                 "EmailAddress1, EmailAddress2, EmailAddress3 " &
                 "FROM tbl_VCRMContactOrganization " &
                 "INNER JOIN tbl_VCRMAddresses " &
                 "ON tbl_VCRMAddresses.AddressID = tbl_VCRMContactOrganization.AddressID " &
                 "LEFT OUTER JOIN tbl_VCRMContact " &
                 "ON tbl_VCRMContact.ContactID = tbl_VCRMAddresses.ParentID " &
                 "LEFT OUTER JOIN tbl_VCRMOrganization " &
                 "ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMAddresses.ParentID " &
                 "WHERE (tbl_VCRMAddresses.EmailAddress1 <> '') " &
                 "AND (tbl_VCRMAddresses.EmailAddress1 LIKE '%' + @Keyword + '%' " &
                 "OR tbl_VCRMAddresses.EmailAddress2 LIKE '%' + @Keyword + '%' " &
                 "OR tbl_VCRMAddresses.EmailAddress3 LIKE '%' + @Keyword + '%' " &
                 "OR tbl_VCRMContact.FirstName + ' ' + tbl_VCRMContact.MiddleName + ' ' + tbl_VCRMContact.LastName LIKE '%' + @Keyword + '%' " &
                 "OR tbl_VCRMContact.FirstName + ' ' + tbl_VCRMContact.LastName LIKE '%' + @Keyword + '%'" &
                 "OR tbl_VCRMContact.FirstName LIKE '%' + @Keyword + '%' " &
                 "OR tbl_VCRMContact.LastName LIKE '%' + @Keyword + '%')"

        Dim oSQLDB As Database = New SqlDatabase(strConnect)
        Dim oCommand As DbCommand = oSQLDB.GetSqlStringCommand(strSQL)
        ' An empty EmailAddress turns every pattern into '%%', so every linked address with a
        ' non-empty EmailAddress1 matches.
        oSQLDB.AddInParameter(oCommand, "@Keyword", DbType.String, EmailAddress & "")
        Dim dsInfo As DataSet
        dsInfo = oSQLDB.ExecuteDataSet(oCommand)

        Dim intCount As Integer = 0
        Dim strFirstName As String = ""
        Dim strMiddleName As String = ""
        Dim strLastName As String = ""
        Dim strOrganizationName As String = ""
        Dim strEmail1 As String = ""
        Dim strEmail2 As String = ""
        Dim strEmail3 As String = ""

        If dsInfo.Tables(0).Rows.Count > 0 Then
            ' Clears the fallback so the rows built below become the whole document body.
            strXML = ""

            Dim oUtils As New utils1

            ' Builds one Table element per row, mirroring the shape GetXml would produce for these
            ' columns.
            For intCount = 0 To dsInfo.Tables(0).Rows.Count - 1
                ' ToString turns DBNull into an empty string, for example the contact name columns
                ' when the address parent is an organization.
                strKeyword = dsInfo.Tables(0).Rows(intCount).Item("SearchData").ToString()
                strFirstName = dsInfo.Tables(0).Rows(intCount).Item("FirstName").ToString()
                strMiddleName = dsInfo.Tables(0).Rows(intCount).Item("MiddleName").ToString()
                strLastName = dsInfo.Tables(0).Rows(intCount).Item("LastName").ToString()
                strOrganizationName = dsInfo.Tables(0).Rows(intCount).Item("OrganizationName").ToString()
                strEmail1 = dsInfo.Tables(0).Rows(intCount).Item("EmailAddress1").ToString()
                strEmail2 = dsInfo.Tables(0).Rows(intCount).Item("EmailAddress2").ToString()
                strEmail3 = dsInfo.Tables(0).Rows(intCount).Item("EmailAddress3").ToString()
                ' Free-text fields go into CDATA sections through CDataSafe, while email fields
                ' are HtmlEncoded, so "a&b" becomes "a&amp;b" and still parses.
                strXML = strXML & "<Table><SearchData><![CDATA[" & CDataSafe(strKeyword) & "]]></SearchData><FirstName><![CDATA[" & CDataSafe(strFirstName) & "]]></FirstName><MiddleName><![CDATA[" & CDataSafe(strMiddleName) & "]]></MiddleName><LastName><![CDATA[" & CDataSafe(strLastName) & "]]></LastName><OrganizationName><![CDATA[" & CDataSafe(strOrganizationName) & "]]></OrganizationName><EmailAddress1>" & HttpUtility.HtmlEncode(strEmail1) & "</EmailAddress1><EmailAddress2>" & HttpUtility.HtmlEncode(strEmail2) & "</EmailAddress2><EmailAddress3>" & HttpUtility.HtmlEncode(strEmail3) & "</EmailAddress3></Table>"
            Next
            ' Wraps the rows in the same NewDataSet root that other callers expect.
            strXML = "<NewDataSet>" & strXML & "</NewDataSet>"
        End If
        xmlDoc.LoadXml(strXML)
        Return xmlDoc

    End Function

    ''' <summary>
    ''' Splits any "]]&gt;" across two CDATA sections so the text cannot end its section early. For
    ''' example, "a]]&gt;b" becomes "a]]]]&gt;&lt;![CDATA[&gt;b", which a parser reads back as "a]]"
    ''' followed by "&gt;b", giving "a]]&gt;b". A Nothing value returns an empty string.
    ''' </summary>
    Private Function CDataSafe(ByVal Value As String) As String
        Return Replace(Value & "", "]]>", "]]]]><![CDATA[>")
    End Function

End Class
