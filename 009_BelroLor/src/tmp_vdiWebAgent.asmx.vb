' Web service that returns XML in four ways: an XML file from under the application folder, the
' result of a SQL query stored in such a file, a reshaped label/value result of a file query, or
' an administrator's own query. File names always pass through resolveDataFile, which keeps them
' inside the application root. getQueryData and getSQLData send their SQL through executeQuery's
' keyword filter before filling a DataSet. getSRSData applies its own shorter filter, substitutes
' a queue id, and rewrites the first two result columns as label/value entries. A definition file
' may supply its own connection string, which replaces the instance's strConnect field.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Configuration
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.Util
Imports System.Web.Security.AntiXss

<System.Web.Services.WebServiceAttribute(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBindingAttribute(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class ChartData
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Resolved once per service instance; resolveDataFile treats it as the root that every data
    ''' file must stay under.
    ''' </summary>
    Dim strAppPath As String = Server.MapPath("~/")
    ''' <summary>
    ''' Default connection; getSQLData and getSRSData overwrite this field when the definition file
    ''' names another.
    ''' </summary>
    Dim strConnect As String = ConfigurationManager.ConnectionStrings("SqlServerConnectionString").ConnectionString

    <WebMethod()> _
    Public Function getData(ByVal DataFile As String) As XmlDocument
        Dim xmlDoc As New XmlDocument
        DataFile = resolveDataFile(DataFile)
        xmlDoc.Load(DataFile)
        Return xmlDoc
    End Function

    <WebMethod(EnableSession:=True)> _
    Public Function getQueryData(strQuery As String) As XmlDocument
        '*--- the query is the caller's own SQL: only a logged in administrator may run it
        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect
        ' OrElse calls IsAdministrator only after RunCheck succeeds; a denial is returned as an
        ' error document, not an exception.
        If oSecurityCheck.RunCheck() = False OrElse oSecurityCheck.IsAdministrator() = False Then
            Dim xmlDenied As New XmlDocument
            xmlDenied.LoadXml("<?xml version=""1.0"" encoding=""utf-8"" ?><error>Access denied</error>")
            Return xmlDenied
        End If
        Return executeQuery(strQuery, strConnect)
    End Function

    ''' <summary>
    ''' Collapses ".." segments with GetFullPath and then requires the root prefix. With root
    ''' "...\site\", the name "..\x.xml" resolves outside it and throws ArgumentException. The
    ''' trailing separator stops a sibling folder such as "...\site2" from matching.
    ''' </summary>
    Private Function resolveDataFile(ByVal DataFile As String) As String
        Dim strRoot As String = System.IO.Path.GetFullPath(strAppPath)
        If Not strRoot.EndsWith(System.IO.Path.DirectorySeparatorChar) Then strRoot &= System.IO.Path.DirectorySeparatorChar
        Dim strFull As String = System.IO.Path.GetFullPath(strAppPath & "\" & DataFile)
        If Not strFull.StartsWith(strRoot, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("Invalid data file")
        End If
        Return strFull
    End Function

    <WebMethod()> _
    Public Function getSQLData(ByVal DataFile As String) As XmlDocument
        Dim xmlDoc As New XmlDocument
        Dim strSQL As String
        Dim strConnectFile As String
        DataFile = resolveDataFile(DataFile)
        xmlDoc.Load(DataFile)

        ' Only the first SQLQuery element is used; a file without one fails here with a null
        ' reference.
        strSQL = xmlDoc.GetElementsByTagName("SQLQuery").Item(0).InnerText

        '*--- check to see if it contains a connectionstring
        strConnectFile = ""
        ' A missing element or value attribute is swallowed, leaving the name empty so the default
        ' connection stays.
        Try
            strConnectFile = xmlDoc.GetElementsByTagName("connectionString").Item(0).Attributes.GetNamedItem("value").InnerText
        Catch ex As Exception

        End Try
        If Not strConnectFile = "" Then
            strConnect = strConnectFile
        End If
        Return executeQuery(strSQL, strConnect)
    End Function

    ''' <summary>
    ''' The keyword test is a case-insensitive substring match anywhere in the text. "SELECT
    ''' DateUpdated FROM t" contains "UPDATE" and is refused. Or-ing the InStr positions is nonzero
    ''' whenever any keyword is found.
    ''' </summary>
    Public Function executeQuery(ByVal sqlQuery As String, ByVal connectionString As String) As XmlDocument

        Dim xmlDoc As New XmlDocument
        If InStr(sqlQuery, "UPDATE", CompareMethod.Text) Or _
            InStr(sqlQuery, "DELETE", CompareMethod.Text) Or _
            InStr(sqlQuery, "ALTER", CompareMethod.Text) Or _
            InStr(sqlQuery, "INSERT", CompareMethod.Text) Or _
            InStr(sqlQuery, "DROP", CompareMethod.Text) Or _
            InStr(sqlQuery, "TRUNCATE", CompareMethod.Text) Or _
            InStr(sqlQuery, "EXEC", CompareMethod.Text) Or _
            InStr(sqlQuery, "MERGE", CompareMethod.Text) _
            Then
            Dim strError As String = "<error>UPDATE, DELETE, ALTER, INSERT, DROP, TRUNCATE, EXEC, MERGE not allowed in query</error>"
            strError = "<?xml version=""1.0"" encoding=""utf-8"" ?>" & strError
            xmlDoc.LoadXml(strError)
            Return xmlDoc
        End If

        Dim ds As New DataSet
        Dim db As New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(sqlQuery)
        ' Rows land in a table named "data", and GetXml serializes the whole DataSet, so an empty
        ' result still produces a root element.
        db.LoadDataSet(cmd, ds, "data")
        xmlDoc.LoadXml(ds.GetXml)

        Return xmlDoc

    End Function

    ''' <summary>
    ''' Loads the definition file like getSQLData, then returns the first two columns of each row as
    ''' label/value attributes.
    ''' </summary>
    <WebMethod()> _
    Public Function getSRSData(ByVal DataFile As String, ByVal intQueueID As Integer) As XmlDocument
        Dim xmlDoc As New XmlDocument
        Dim strSQL As String
        Dim strConnectFile As String
        DataFile = resolveDataFile(DataFile)
        xmlDoc.Load(DataFile)

        strSQL = xmlDoc.GetElementsByTagName("SQLQuery").Item(0).InnerText

        Dim xmlDoc2 As XmlDocument = New XmlDocument
        '*--- check to see if it contains a connectionstring
        strConnectFile = ""
        Try
            strConnectFile = xmlDoc.GetElementsByTagName("connectionString").Item(0).Attributes.GetNamedItem("value").InnerText
        Catch ex As Exception

        End Try

        '*--- ensure query isnt running an update, delete etc
        Dim strError As String
        ' Checks only three keywords. The test runs before [intQueueID] is substituted, but the
        ' substituted text is an integer and holds only digits and a sign.
        If InStr(strSQL, "UPDATE", CompareMethod.Text) Or _
            InStr(strSQL, "DELETE", CompareMethod.Text) Or _
            InStr(strSQL, "ALTER", CompareMethod.Text) _
            Then
            strError = "<error>UPDATE, DELETE, ALTER not allowed in query</error>"
            strError = "<?xml version=""1.0"" encoding=""utf-8"" ?>" & strError
            xmlDoc2.LoadXml(strError)
            Return xmlDoc2
        End If

        '*--- replace any text fields before running SQL
        strSQL = Replace(strSQL, "[intQueueID]", CStr(intQueueID))

        Dim ds As New DataSet
        Dim xmlData As String = ""

        If Not strConnectFile = "" Then
            ' The file's connection string is applied only after the keyword check passes.
            strConnect = strConnectFile
        End If

        Dim db As New SqlDatabase(strConnect)

        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.LoadDataSet(cmd, ds, "data")

        ' Column 0 becomes the label and column 1 the value, with & escaped in both. A row ("A&B",
        ' 5) gives <entry><data label="A&amp;B" value="5" /></entry>. The query needs at least two
        ' columns.
        If ds.Tables(0).Rows.Count > 0 Then
            Dim i As Integer
            Dim sDataLabel As String
            Dim sDataValue As String
            For i = 0 To ds.Tables(0).Rows.Count - 1
                sDataLabel = Replace(ds.Tables(0).Rows(i).Item(0), "&", "&amp;")
                sDataValue = Replace(ds.Tables(0).Rows(i).Item(1), "&", "&amp;")
                xmlData &= "<entry><data label=""" & sDataLabel & """ value=""" & sDataValue & """ /></entry>"
            Next
            xmlData = "<?xml version=""1.0"" encoding=""utf-8"" ?><datafile>" & xmlData & "</datafile>"
        Else
            ' With no rows, the plain DataSet XML is returned instead of a datafile root.
            xmlData = ds.GetXml
        End If
        xmlDoc2.LoadXml(xmlData)

        Return xmlDoc2
    End Function

End Class
