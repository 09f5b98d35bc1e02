' Looks up organization records and returns them to callers as XML documents, and gives
' administrators bulk maintenance over the organization table. Each web method builds its own
' SqlDatabase from the CRMDSN connection string and writes its query into the shared strSQL field
' before running it. Lookups that find nothing return a document whose NewDataSet root holds a
' single NotFound element, so callers must test for that element rather than for an empty
' document. The archive, delete and unlock methods act only when SecurityCheck.RunCheck passes and
' the user is an administrator; otherwise they do nothing and return 0.
Imports System.Xml
Imports System.Web.Services
Imports System.ComponentModel
Imports System.Web.Mail
Imports System.Web.UI
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> Public Class organization_service
    Inherits System.Web.Services.WebService

    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings() 'Settings from Web.config
    ''' <summary>
    ''' Concatenated into the TOP clause of each name search, so it caps how many rows a search
    ''' returns, e.g. a page size of 20 yields "SELECT TOP 20 ...".
    ''' </summary>
    Private intSearchSize As Integer = oGlobalSettings.SearchPageSize
    Dim strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Every method overwrites this before use, so it carries no meaning from one call to the next.
    ''' </summary>
    Dim strSQL As String

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    ''' <summary>
    ''' Returns only the first matching row, with the names wrapped in CDATA and ToBeDeleted written
    ''' through CBool as "True" or "False".
    ''' </summary>
    <WebMethod()> Public Function GetOrganizationByID(ByVal OrganizationID As String) As XmlDocument
        Dim oXML As New XmlDocument
        Dim rsXML As DataSet
        Dim oDB As New SqlDatabase(strConnect)
        Dim oCmd As System.Data.Common.DbCommand
        Dim strXml As String = "<NewDataSet><NotFound /></NewDataSet>"

        strSQL = "Select OrganizationID, Name1, Name2, ToBeDeleted From tbl_VCRMOrganization Where OrganizationID = @OrganizationID"
        oCmd = oDB.GetSqlStringCommand(strSQL)
        ' A Nothing argument is bound as an empty string rather than as a null parameter value.
        oDB.AddInParameter(oCmd, "OrganizationID", SqlDbType.NVarChar, If(OrganizationID, String.Empty))
        rsXML = oDB.ExecuteDataSet(oCmd)
        If rsXML.Tables(0).Rows.Count > 0 Then
            ' Ampersands are replaced even inside CDATA, where no escaping is needed, so a stored
            ' name "A & B" reaches the caller as the text "A &amp; B".
            strXml = "<NewDataSet>" & _
                    "<Table>" & _
                         "<OrganizationID>" & rsXML.Tables(0).Rows(0).Item("OrganizationID").ToString & "</OrganizationID>" & _
                         "<Name1><![CDATA[" & Replace(rsXML.Tables(0).Rows(0).Item("Name1").ToString, "&", "&amp;") & "]]></Name1>" & _
                         "<Name2><![CDATA[" & Replace(rsXML.Tables(0).Rows(0).Item("Name2").ToString, "&", "&amp;") & "]]></Name2>" & _
                         "<ToBeDeleted>" & CBool(rsXML.Tables(0).Rows(0).Item("ToBeDeleted")) & "</ToBeDeleted>" & _
                    "</Table>" & _
                    "</NewDataSet>"
        End If
        rsXML = Nothing
        oXML.LoadXml(strXml)
        Return oXML
    End Function

    ''' <summary>
    ''' With ParentTypeID 2 it searches the organizations linked to the contact in ParentID by name
    ''' prefix; any other value returns the organization whose own ID equals ParentID. In both cases
    ''' rows marked ToBeDeleted are skipped.
    ''' </summary>
    <WebMethod()> Public Function GetRepresentingOrgByName(ByVal OrganizationName As String, ByVal ParentID As String, ByVal ParentTypeID As Integer) As Xml.XmlDocument
        Dim oXML As New XmlDocument
        Dim rsXML As DataSet
        Dim strXml As String = "<NewDataSet><NotFound /></NewDataSet>"
        Dim oDB As New SqlDatabase(strConnect)
        Dim oCmd As System.Data.Common.DbCommand

        ' The search text is escaped before it is bound, so "A & B" is compared as "A &amp; B" and
        ' matches only names stored in that escaped form.
        OrganizationName = Replace(OrganizationName, "&", "&amp;")

        If ParentTypeID = 2 Then
            strSQL = "SELECT  Distinct TOP " & intSearchSize & " tbl_VCRMOrganization.Name1, tbl_VCRMContactOrganization.OrganizationID " & _
                    "FROM tbl_VCRMContactOrganization INNER JOIN tbl_VCRMOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID " & _
                    "Where tbl_VCRMContactOrganization.OrganizationID IS NOT NULL AND (tbl_VCRMOrganization.Name1 LIKE @OrganizationName + '%' OR tbl_VCRMOrganization.Name2 LIKE @OrganizationName + '%') " & _
                     "And ContactID = @ParentID And ToBeDeleted = 0"
        Else
            strSQL = "SELECT TOP " & intSearchSize & " Name1, OrganizationID From tbl_VCRMOrganization Where OrganizationID = @ParentID And ToBeDeleted = 0"
        End If
        ' Appended after either branch; both queries select from tbl_VCRMOrganization, so the
        ' qualified column resolves in each.
        strSQL &= " Order By tbl_VCRMOrganization.Name1"

        oCmd = oDB.GetSqlStringCommand(strSQL)
        ' Both parameters are bound whichever branch was chosen; the non-contact query simply
        ' never references @OrganizationName.
        oDB.AddInParameter(oCmd, "ParentID", SqlDbType.NVarChar, If(ParentID, String.Empty))
        oDB.AddInParameter(oCmd, "OrganizationName", SqlDbType.NVarChar, If(OrganizationName, String.Empty))
        rsXML = oDB.ExecuteDataSet(oCmd)
        ' Only the first row of the ordered result is returned, even though the query can fetch up
        ' to intSearchSize rows.
        If rsXML.Tables(0).Rows.Count > 0 Then
            strXml = "<NewDataSet>" & _
                    "<Table>" & _
                         "<Name1><![CDATA[" & Replace(rsXML.Tables(0).Rows(0).Item("Name1").ToString, "&", "&amp;") & "]]></Name1>" & _
                         "<OrganizationID>" & rsXML.Tables(0).Rows(0).Item("OrganizationID").ToString & "</OrganizationID>" & _
                    "</Table>" & _
                    "</NewDataSet>"
        End If
        rsXML = Nothing
        oXML.LoadXml(strXml)

        Return oXML
    End Function

    ''' <summary>
    ''' Unlike GetRepresentingOrgByName, this search returns every matching row, and it includes
    ''' organizations marked ToBeDeleted along with that flag.
    ''' </summary>
    <WebMethod()> Public Function GetOrganizationByName(ByVal OrganizationName As String, ByVal ContactID As String) As XmlDocument
        Dim oXML As New XmlDocument
        Dim rsXML As DataSet
        Dim strXml As String = "<NewDataSet><NotFound /></NewDataSet>"
        Dim oDB As New SqlDatabase(strConnect)
        Dim oCmd As System.Data.Common.DbCommand

        OrganizationName = Replace(OrganizationName, "&", "&amp;")

        ' In VB, Nothing compares equal to "", so a missing ContactID also falls through to the
        ' search across all organizations.
        If ContactID <> "" Then
            strSQL = "SELECT  Distinct TOP " & intSearchSize & " tbl_VCRMOrganization.Name1, tbl_VCRMContactOrganization.OrganizationID, tbl_VCRMOrganization.ToBeDeleted " & _
                    "FROM tbl_VCRMContactOrganization INNER JOIN tbl_VCRMOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID " & _
                    "Where (tbl_VCRMContactOrganization.OrganizationID IS NOT NULL) AND (tbl_VCRMOrganization.Name1 LIKE @OrganizationName + '%' OR tbl_VCRMOrganization.Name2 LIKE @OrganizationName + '%') " & _
                     "And (ContactID = @ContactID)"
        Else
            strSQL = "SELECT TOP " & intSearchSize & " Name1, OrganizationID, ToBeDeleted From tbl_VCRMOrganization Where (Name1 LIKE @OrganizationName + '%' OR Name2 LIKE @OrganizationName + '%')"
        End If
        strSQL &= " Order By tbl_VCRMOrganization.Name1"

        oCmd = oDB.GetSqlStringCommand(strSQL)
        oDB.AddInParameter(oCmd, "ContactID", SqlDbType.NVarChar, If(ContactID, String.Empty))
        oDB.AddInParameter(oCmd, "OrganizationName", SqlDbType.NVarChar, If(OrganizationName, String.Empty))
        rsXML = oDB.ExecuteDataSet(oCmd)
        If rsXML.Tables(0).Rows.Count > 0 Then
            strXml = "<NewDataSet>"
            ' Builds one Table element per row in the ORDER BY sequence; the document therefore
            ' holds at most intSearchSize organizations.
            For j = 0 To rsXML.Tables(0).Rows.Count - 1
                strXml &= "<Table>" & _
                                 "<OrganizationID>" & rsXML.Tables(0).Rows(j).Item("OrganizationID").ToString & "</OrganizationID>" & _
                                 "<Name1><![CDATA[" & Replace(rsXML.Tables(0).Rows(j).Item("Name1").ToString, "&", "&amp;") & "]]></Name1>" & _
                                 "<ToBeDeleted>" & CBool(rsXML.Tables(0).Rows(j).Item("ToBeDeleted")) & "</ToBeDeleted>" & _
                            "</Table>"
            Next
            strXml &= "</NewDataSet>"
        End If
        rsXML = Nothing
        oXML.LoadXml(strXml)

        Return oXML
    End Function

    ''' <summary>
    ''' Exact match on Name1 after the same ampersand escaping as the searches, so the check agrees
    ''' with how those searches compare names.
    ''' </summary>
    <WebMethod()> Public Function OrgAlreadyExists(ByVal OrganizationName As String) As Xml.XmlDocument
        Dim oXML As New XmlDocument
        Dim rsXML As DataSet
        Dim oDB As New SqlDatabase(strConnect)
        Dim strXml As String = "<NewDataSet><NotFound /></NewDataSet>"

        Dim oCmd As System.Data.Common.DbCommand

        OrganizationName = Replace(OrganizationName, "&", "&amp;")

        strSQL = "Select OrganizationID From tbl_VCRMOrganization  Where Name1 = @OrganizationName"
        oCmd = oDB.GetSqlStringCommand(strSQL)
        oDB.AddInParameter(oCmd, "OrganizationName", SqlDbType.NVarChar, If(OrganizationName, String.Empty))
        rsXML = oDB.ExecuteDataSet(oCmd)
        If rsXML.Tables(0).Rows.Count > 0 Then
            ' Uses the DataSet's own XML, whose default root is NewDataSet, so found and not-found
            ' documents share the same root element.
            strXml = rsXML.GetXml
        End If
        oXML.LoadXml(strXml)

        Return oXML
    End Function

    <WebMethod(EnableSession:=True)> Public Function CountArchivedOrganizations() As Integer
        Dim numberOfOrgs As Integer
        Dim rsXML As SqlClient.SqlDataReader
        Dim oDB As New SqlDatabase(strConnect)
        Dim oSecurity As New SecurityCheck()
        Dim bolSecured As Boolean = False

        oSecurity.ConnectionString = strConnect

        'Check the users security        
        bolSecured = oSecurity.RunCheck()

        'Get the number of archived orgs
        If bolSecured Then
            If (oSecurity.IsAdministrator) Then
                ' Counts only rows flagged ToBeDeleted = 1, which are the rows
                ' GetOrganizationByName reports as ToBeDeleted True.
                strSQL = "Select Count(CAST(OrganizationID As Varchar(50))) As RecNum From tbl_VCRMOrganization Where ToBeDeleted = 1"
                rsXML = oDB.ExecuteReader(CommandType.Text, strSQL)
                If rsXML.Read Then
                    numberOfOrgs = rsXML.Item("RecNum")
                End If
                rsXML.Close()
                rsXML = Nothing
            End If
        End If

        oSecurity.Dispose()
        oSecurity = Nothing
        ' Stays at the Integer default of 0 when the security check fails or the user is not an
        ' administrator.
        Return numberOfOrgs
    End Function

    <WebMethod(EnableSession:=True)> Public Function DeleteArchivedOrganizations() As Integer
        Dim intNumDeleted As Integer
        Dim oDB As New SqlDatabase(strConnect)
        Dim oSecurity As New SecurityCheck()
        Dim bolSecured As Boolean = False

        oSecurity.ConnectionString = strConnect

        'Check the users security        
        bolSecured = oSecurity.RunCheck()

        'Delete the archived orgs
        If bolSecured Then
            If oSecurity.IsAdministrator Then
                ' Runs the named stored procedure and returns the row count it reports; a
                ' non-administrator gets 0 with nothing executed.
                intNumDeleted = oDB.ExecuteNonQuery("sp_DeleteArchivedOrganizations")
            End If
        End If

        oSecurity.Dispose()
        oSecurity = Nothing
        Return intNumDeleted
    End Function

    <WebMethod(EnableSession:=True)> Public Sub UnlockAllOrganizations()
        Dim oDB As New SqlDatabase(strConnect)
        Dim oSecurity As New SecurityCheck()
        Dim bolSecured As Boolean = False

        oSecurity.ConnectionString = strConnect

        'Check the users security        
        bolSecured = oSecurity.RunCheck()

        'Unlock all orgs
        If bolSecured Then
            If oSecurity.IsAdministrator Then
                ' Has no WHERE clause, so every organization's lock is cleared. Zero is the same
                ' value SystemLogout writes when it releases a single user's locks.
                strSQL = "Update tbl_VCRMOrganization SET RecordLockedBy = 0 "
                oDB.ExecuteNonQuery(CommandType.Text, strSQL)
            End If
        End If

        oSecurity.Dispose()
        oSecurity = Nothing
    End Sub

    ''' <summary>
    ''' Writes one search-history row; ParentTypeID is always recorded as 1 here.
    ''' </summary>
    <WebMethod()> Public Sub RecordSearchDateTime(ByVal ParentID As String, ByVal Keywords As String)
        Dim oDB As New SqlDatabase(strConnect)
        Dim oCmd As System.Data.Common.DbCommand

        strSQL = "INSERT INTO tbl_VCRMSearchDates " & _
            "(" & _
            "ParentID, " & _
            "ParentTypeID, " & _
            "SearchKeywords, " & _
            "SearchDate" & _
            ")" & _
        " Values " & _
            "(" & _
            "@ParentID, " & _
            "@ParentTypeID, " & _
            "@SearchKeywords, " & _
            "@SearchDate" & _
            ")"

        oCmd = oDB.GetSqlStringCommand(strSQL)

        ' ParentID must be a GUID string: New Guid throws on a malformed value or on Nothing, and
        ' no insert happens.
        oDB.AddInParameter(oCmd, "ParentID", SqlDbType.UniqueIdentifier, New Guid(ParentID))
        oDB.AddInParameter(oCmd, "ParentTypeID", SqlDbType.Int, 1)
        oDB.AddInParameter(oCmd, "SearchKeywords", SqlDbType.NVarChar, Keywords)
        ' The current server time is formatted to whole seconds, so fractional seconds are dropped
        ' before the value is stored.
        oDB.AddInParameter(oCmd, "SearchDate", SqlDbType.DateTime, Format(Now, "yyyy/MM/dd HH:mm:ss"))
        oDB.ExecuteNonQuery(oCmd)
    End Sub
End Class
