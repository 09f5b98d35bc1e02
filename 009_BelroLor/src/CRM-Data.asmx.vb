' Exposes ASMX web methods over the CRM contact tables and returns most results as XmlDocument
' objects built from concatenated strings, shaped as a NewDataSet root holding Table rows, or a
' NotFound placeholder when nothing matches. The connection string and search page size come from
' GlobalSettings when each instance is created. strSQL is a single instance field that every
' method overwrites before building its command. GetPrimaryContactListByID parses a delimited list
' and calls GetContactByOrganizationID for each entry, which returns a bare Table fragment so the
' results can be joined. The count, delete-archived and unlock methods act only after
' SecurityCheck.RunCheck and IsAdministrator both return True.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
Public Class contact_service
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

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

#End Region

    ''' <summary>
    ''' Settings object read once per instance; the two fields below are copied from it at
    ''' construction, so later changes to the settings are not seen by an existing instance.
    ''' </summary>
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Used only as the TOP row limit in GetContactByOrganizationID.
    ''' </summary>
    Private intSearchSize As Integer = oGlobalSettings.SearchPageSize
    Private strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Shared scratch field for query text; each method assigns it fully before use, so no method
    ''' relies on a value left by another.
    ''' </summary>
    Private strSQL As String

    ''' <summary>
    ''' Expects entries separated by ";" with a trailing ";", each shaped as
    ''' text[ContactID,OrganizationID] or text[ContactID]. Example: "x[1,2];y;" yields aList
    ''' {"x[1,2]","y",""}; "x[1,2]" becomes a lookup of contact 1 in organization 2, and "y" becomes
    ''' an UnknownUser row.
    ''' </summary>
    <WebMethod()> _
   Public Function GetPrimaryContactListByID(ByVal ListContactIDs As String) As XmlDocument

        Dim oDoc As New XmlDocument
        Dim strBuild As String = "<NewDataSet><NotFound /></NewDataSet>"
        Dim aList() As String = Split(ListContactIDs, ";")
        ' A list with no ";" at all leaves the NotFound document in place.
        If UBound(aList) > 0 Then
            strBuild = "<NewDataSet>"
            Dim i As Integer
            ' Stops one short of the last segment, which is the empty text after the trailing ";";
            ' a final entry without a trailing ";" is therefore dropped.
            For i = 0 To UBound(aList) - 1
                Dim aData() As String = Split(aList(i), "[")
                If UBound(aData) > 0 Then
                    ' Only the text after the first "[" is used; the part before it is discarded
                    ' for bracketed entries.
                    Dim aTemp() As String = Split(aData(1), ",")
                    If UBound(aTemp) > 0 Then
                        ' The closing "]" is stripped from the last piece. When the lookup finds
                        ' nothing, its fallback string is a complete NewDataSet element, which
                        ' then sits nested inside this one.
                        strBuild += GetContactByOrganizationID(aTemp(0), Replace(aTemp(1), "]", ""))
                    Else
                        strBuild += GetContactByOrganizationID(Replace(aTemp(0), "]", ""), "")
                    End If
                Else
                    ' Entries without "[" become a row with every contact field empty and the
                    ' escaped raw text in UnknownUser, keeping one Table per entry.
                    strBuild += "<Table><ContactID/>" & _
                     "<FirstName/><MiddleName/><LastName/>" & _
                         "<AddressID/><OrganizationID/>" & _
                         "<OrganizationName/>" & _
                        "<UnknownUser>" & System.Security.SecurityElement.Escape(aData(0)) & "</UnknownUser></Table>"
                End If
            Next
            strBuild += "</NewDataSet>"

        End If
        ' LoadXml throws if any appended fragment is not well-formed XML.
        oDoc.LoadXml(strBuild)
        Return oDoc

    End Function

    ''' <summary>
    ''' Looks up each ";"-separated name through ContactDetails and emits one Table per name, either
    ''' filled from the match or carrying the name in UnknownUser.
    ''' </summary>
    <WebMethod()> _
    Public Function GetPrimaryContactList(ByVal FullName As String) As XmlDocument

        Dim oDoc As New XmlDocument
        Dim strBuild As String = "<NewDataSet><NotFound /></NewDataSet>"

        ' Apostrophes are doubled before the lookup, so the UnknownUser text also carries the
        ' doubled form.
        FullName = Replace(FullName, "'", "''")
        ' "; " is collapsed to ";" first so names after a separator lose their leading space.
        ' Unlike the ByID variant, every segment is processed, including an empty one after a
        ' trailing ";".
        Dim aList() As String = Split(Replace(FullName, "; ", ";"), ";")
        Dim intUpper As Integer = UBound(aList)
        ' Replaces the NotFound default, so this method always returns a NewDataSet wrapper, even
        ' when no name resolves.
        strBuild = "<NewDataSet>"
        Dim i As Integer
        For i = 0 To intUpper
            Dim oContactDetails As New AlreRen.belroLor.Library.ContactDetails
            If oContactDetails.GetContactDetailsByName(aList(i)) = True Then
                ' Values are wrapped in CDATA rather than escaped, so markup characters in names
                ' pass through as text.
                strBuild += "<Table><ContactID><![CDATA[" & oContactDetails.ContactID.ToString & "]]></ContactID>" & _
                 "<FirstName><![CDATA[" & oContactDetails.FirstName & "]]></FirstName><MiddleName><![CDATA[" & oContactDetails.MiddleName & "]]></MiddleName><LastName><![CDATA[" & oContactDetails.LastName & "]]></LastName>" & _
                     "<AddressID><![CDATA[" & oContactDetails.AddressID.ToString & "]]></AddressID><OrganizationID><![CDATA[" & oContactDetails.OrganizationID.ToString & "]]></OrganizationID>" & _
                     "<OrganizationName><![CDATA[" & oContactDetails.OrganizationName & "]]></OrganizationName>" & _
                    "<UnknownUser/></Table>"
            Else
                strBuild += "<Table><ContactID /><FirstName /><MiddleName /><LastName /><AddressID /><OrganizationID /><OrganizationName /><UnknownUser><![CDATA[" & aList(i) & "]]></UnknownUser></Table>"
            End If

        Next
        strBuild += "</NewDataSet>"
        oDoc.LoadXml(strBuild)
        Return oDoc

    End Function

    ''' <summary>
    ''' Returns the first row only; ContactID is echoed from the argument, not read from the row.
    ''' </summary>
    <WebMethod()> _
    Public Function GetContactByID(ByVal strContactID As String) As XmlDocument

        Dim oDoc As New XmlDocument
        Dim strBuild As String = "<NewDataSet><NotFound /></NewDataSet>"

        strSQL = "Select ContactID, RTRIM(FirstName) As FirstName, RTRIM(MiddleName) As MiddleName, " & _
            "RTRIM(LastName) As LastName, ToBeDeleted From tbl_VCRMContact Where ContactID = @ContactID"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbCommand, "ContactID", SqlDbType.NVarChar, strContactID)

        Dim ds As DataSet = db.ExecuteDataSet(dbCommand)

        If ds.Tables(0).Rows.Count > 0 Then
            ' CBool writes True or False as text; a NULL ToBeDeleted makes CBool throw.
            strBuild = "<NewDataSet><Table><ContactID>" & strContactID & "</ContactID>" & _
             "<FirstName><![CDATA[" & ds.Tables(0).Rows(0).Item("FirstName").ToString & "]]></FirstName><MiddleName><![CDATA[" & ds.Tables(0).Rows(0).Item("MiddleName").ToString & "]]></MiddleName><LastName><![CDATA[" & ds.Tables(0).Rows(0).Item("LastName").ToString & "]]></LastName><ToBeDeleted>" & CBool(ds.Tables(0).Rows(0).Item("ToBeDeleted")) & "</ToBeDeleted></Table></NewDataSet>"
        End If

        oDoc.LoadXml(strBuild)
        Return oDoc

    End Function

    ''' <summary>
    ''' Prefix-matches the argument against four name shapes: first middle last (organization),
    ''' first middle last, first last (organization), and first last. A NULL middle name or
    ''' organization makes its concatenation NULL under SQL Server's default rules, so the shorter
    ''' shapes are what let such contacts match; "Jane Do" matches "Jane Doe" through the first-last
    ''' shape.
    ''' </summary>
    <WebMethod()> _
    Public Function GetContactByName(ByVal strFullName As String) As XmlDocument

        Dim oDoc As New XmlDocument
        Dim strBuild As String = "<NewDataSet><NotFound /></NewDataSet>"

        ' The IsMailingAddress = 1 test in WHERE drops contacts with no mailing address row
        ' despite the LEFT OUTER JOIN. A contact linked to several organizations yields one row
        ' per organization.
        strSQL = "Select DISTINCT tbl_VCRMContact.ContactID, FirstName, MiddleName, LastName, " & _
            "tbl_VCRMAddresses.AddressID, tbl_VCRMOrganization.OrganizationID, " & _
            "tbl_VCRMOrganization.Name1 As OrganizationName, tbl_VCRMContact.ToBeDeleted " & _
            "FROM tbl_VCRMContact LEFT OUTER JOIN " & _
            "tbl_VCRMAddresses ON tbl_VCRMContact.ContactID = tbl_VCRMAddresses.ParentID " & _
            "LEFT OUTER JOIN tbl_VCRMContactOrganization ON " & _
            "tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID " & _
            "LEFT OUTER JOIN tbl_VCRMOrganization ON " & _
            "tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID " & _
            "WHERE (tbl_VCRMAddresses.IsMailingAddress = 1)  AND " & _
            "((CONVERT(nvarchar(4000), FirstName + ' ' + MiddleName + ' ' + LastName + ' (' + " & _
            "tbl_VCRMOrganization.Name1 + ')') LIKE @FullName + '%') OR " & _
            "(CONVERT(nvarchar(4000), FirstName + ' ' + MiddleName + ' ' + LastName) LIKE @FullName + '%') OR " & _
            "(CONVERT(nvarchar(4000), FirstName + ' ' + LastName + ' (' + " & _
            "tbl_VCRMOrganization.Name1 + ')') LIKE @FullName + '%') OR " & _
            "(CONVERT(nvarchar(4000), FirstName + ' ' + LastName) LIKE @FullName + '%'))"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbCommand, "FullName", SqlDbType.NVarChar, strFullName)

        Dim ds As DataSet = db.ExecuteDataSet(dbCommand)

        If ds.Tables(0).Rows.Count > 0 Then
            strBuild = "<NewDataSet>"
            Dim i As Integer
            For i = 0 To ds.Tables(0).Rows.Count - 1
                ' Names go through SecurityElement.Escape, but OrganizationName only has "&"
                ' replaced, so "<" in an organization name breaks LoadXml.
                strBuild += "<Table><ContactID>" & ds.Tables(0).Rows(i).Item("ContactID").ToString & "</ContactID>" & _
                 "<FirstName>" & System.Security.SecurityElement.Escape(ds.Tables(0).Rows(i).Item("FirstName").ToString) & "</FirstName><MiddleName>" & System.Security.SecurityElement.Escape(ds.Tables(0).Rows(i).Item("MiddleName").ToString) & "</MiddleName><LastName>" & System.Security.SecurityElement.Escape(ds.Tables(0).Rows(i).Item("LastName").ToString) & "</LastName>" & _
                     "<AddressID>" & ds.Tables(0).Rows(i).Item("AddressID").ToString & "</AddressID><OrganizationID>" & ds.Tables(0).Rows(i).Item("OrganizationID").ToString & "</OrganizationID>" & _
                     "<OrganizationName>" & Replace(ds.Tables(0).Rows(i).Item("OrganizationName").ToString, "&", "&amp;") & "</OrganizationName>" & _
                    "<ToBeDeleted>" & CBool(ds.Tables(0).Rows(i).Item("ToBeDeleted")) & "</ToBeDeleted></Table>"
            Next
            strBuild += "</NewDataSet>"
        End If

        oDoc.LoadXml(strBuild)
        Return oDoc
    End Function

    ''' <summary>
    ''' Returns a string fragment, not a document, so GetPrimaryContactListByID can concatenate
    ''' results. Only the first of up to intSearchSize rows is used.
    ''' </summary>
    <WebMethod()> _
    Public Function GetContactByOrganizationID(ByVal ContactID As String, ByVal OrganizationID As String) As String
        Dim oDoc As New XmlDocument
        Dim strBuild As String = "<NewDataSet><NotFound /></NewDataSet>"


        strSQL = "SELECT Top " & intSearchSize & " tbl_VCRMContact.ContactID, " & _
            "tbl_VCRMContact.FirstName, tbl_VCRMContact.MiddleName, " & _
            "tbl_VCRMContact.LastName, tbl_VCRMAddresses.AddressID, " & _
            "tbl_VCRMOrganization.OrganizationID, tbl_VCRMOrganization.Name1 AS OrganizationName " & _
            "FROM tbl_VCRMContact INNER JOIN tbl_VCRMContactOrganization ON " & _
            "tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID " & _
            "LEFT OUTER JOIN tbl_VCRMOrganization ON " & _
            "tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID " & _
            "LEFT OUTER JOIN tbl_VCRMAddresses ON " & _
            "tbl_VCRMAddresses.ParentID = tbl_VCRMContact.ContactID  " & _
            "Where tbl_VCRMContact.ContactID = @ContactID "
        ' An empty OrganizationID matches the contact in any organization; the parameter is still
        ' added and is simply unused by the query.
        If OrganizationID <> "" Then
            strSQL += " And tbl_VCRMOrganization.OrganizationID = @OrganizationID"
        End If


        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbCommand, "ContactID", SqlDbType.NVarChar, ContactID)
        db.AddInParameter(dbCommand, "OrganizationID", SqlDbType.NVarChar, OrganizationID)

        Dim ds As DataSet = db.ExecuteDataSet(dbCommand)

        If ds.Tables(0).Rows.Count > 0 Then
            strBuild = "<Table><ContactID>" & ds.Tables(0).Rows(0).Item("ContactID").ToString & "</ContactID>" & _
             "<FirstName>" & System.Security.SecurityElement.Escape(ds.Tables(0).Rows(0).Item("FirstName").ToString) & "</FirstName><MiddleName>" & System.Security.SecurityElement.Escape(ds.Tables(0).Rows(0).Item("MiddleName").ToString) & "</MiddleName><LastName>" & System.Security.SecurityElement.Escape(ds.Tables(0).Rows(0).Item("LastName").ToString) & "</LastName>" & _
                 "<AddressID>" & ds.Tables(0).Rows(0).Item("AddressID").ToString & "</AddressID><OrganizationID>" & ds.Tables(0).Rows(0).Item("OrganizationID").ToString & "</OrganizationID>" & _
                 "<OrganizationName>" & Replace(ds.Tables(0).Rows(0).Item("OrganizationName").ToString, "&", "&amp;") & "</OrganizationName><UnknownUser/></Table>"
        End If

        Return strBuild
    End Function

    ''' <summary>
    ''' Email takes precedence: when it is given, the name arguments are ignored and only the first
    ''' address of contact-type parents (ParentTypeID 2) is compared. All four parameters are always
    ''' added, whichever query is chosen.
    ''' </summary>
    <WebMethod()> _
    Public Function ContactAlreadyExists(ByVal FirstName As String, ByVal MiddleName As String, ByVal LastName As String, ByVal Email As String) As XmlDocument

        Dim oDoc As New XmlDocument

        Dim strBuild As String = "<NewDataSet><NotFound /></NewDataSet>"

        If Email <> "" Then
            strSQL = "Select ContactID From tbl_VCRMContact " & _
                "INNER JOIN tbl_VCRMAddresses ON " & _
                "tbl_VCRMAddresses.ParentID = tbl_VCRMContact.ContactID AND " & _
                "tbl_VCRMAddresses.ParentTypeID = 2 " & _
                "WHERE EmailAddress1 = @Email AND AddressNumber = 1"
        Else

            strSQL = "Select ContactID From tbl_VCRMContact  Where FirstName = @FirstName And LastName = @LastName"
            ' Middle name narrows the match only when supplied, so an empty middle name matches
            ' contacts with any middle name.
            If MiddleName <> "" Then
                strSQL += " And MiddleName = @MiddleName"
            End If
        End If
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbCommand, "FirstName", SqlDbType.NVarChar, FirstName)
        db.AddInParameter(dbCommand, "MiddleName", SqlDbType.NVarChar, MiddleName)
        db.AddInParameter(dbCommand, "LastName", SqlDbType.NVarChar, LastName)
        db.AddInParameter(dbCommand, "Email", SqlDbType.NVarChar, Email)

        Dim ds As DataSet = db.ExecuteDataSet(dbCommand)

        If ds.Tables(0).Rows.Count > 0 Then
            ' GetXml yields a NewDataSet root with one Table/ContactID element per match.
            strBuild = ds.GetXml
        End If

        oDoc.LoadXml(strBuild)
        Return oDoc
    End Function

    ''' <summary>
    ''' Returns 0 unless both security checks pass or when no row is read.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
     Public Function CountArchivedContacts() As Integer
        Dim intNumRecords As Integer
        Dim oSC As New SecurityCheck
        oSC.ConnectionString = strConnect
        If oSC.RunCheck() = True Then
            If oSC.IsAdministrator() = True Then
                ' Counts contacts flagged ToBeDeleted = 1, the same flag the lookup methods
                ' report.
                strSQL = "Select Count(CAST(ContactID As Varchar(50))) As RecNum From tbl_VCRMContact " &
                  " Where ToBeDeleted = 1"
                Dim db As Database = New SqlDatabase(strConnect)
                Dim dr As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
                If dr.Read Then
                    intNumRecords = dr("RecNum")
                End If
                dr.Close()
                dr = Nothing
            End If
        End If
        oSC.Dispose()
        oSC = Nothing
        Return intNumRecords
    End Function

    ''' <summary>
    ''' Runs the stored procedure by name with no parameters and returns the affected-row count it
    ''' reports, or 0 when a security check fails.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function DeleteArchivedContacts() As Integer
        Dim intRes As Integer = 0
        Dim oSC As New SecurityCheck
        oSC.ConnectionString = strConnect
        If oSC.RunCheck() = True Then
            If oSC.IsAdministrator() = True Then
                Dim db As Database = New SqlDatabase(strConnect)
                intRes = db.ExecuteNonQuery("sp_DeleteArchivedContacts")
            End If
        End If
        oSC.Dispose()
        oSC = Nothing
        Return intRes
    End Function

    ''' <summary>
    ''' For each ";"-separated ContactID, links it to the organization through the stored procedure
    ''' only when no link row exists yet. Returns True if any insert reported affected rows, so a
    ''' list whose contacts are all already linked returns False. Each entry must be GUID text or
    ''' New Guid throws.
    ''' </summary>
    <WebMethod()> _
    Public Function AddNewContactOrganization(ByVal ContactIDList As String, ByVal OrganizationID As String, ByVal UserID As Integer) As Boolean
        Dim blnRes As Boolean = False

        Dim aData() As String = ContactIDList.Split(";")
        For i As Integer = 0 To aData.Length - 1
            strSQL = "Select ContactID, OrganizationID From tbl_VCRMContactOrganization " &
                " Where ContactID = @ContactID And OrganizationID = @OrganizationID"

            Dim db As New SqlDatabase(strConnect)
            Dim oSelectCommand As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(oSelectCommand, "ContactID", SqlDbType.NVarChar, aData(i))
            db.AddInParameter(oSelectCommand, "OrganizationID", SqlDbType.NVarChar, OrganizationID)
            Dim dr As SqlDataReader = CType(db.ExecuteReader(oSelectCommand), SqlDataReader)
            If dr.Read = False Then
                Dim oCommand As DbCommand = db.GetStoredProcCommand("sp_AddContactToOrganization")
                db.AddInParameter(oCommand, "ContactID", SqlDbType.UniqueIdentifier, New Guid(aData(i)))
                db.AddInParameter(oCommand, "OrganizationID", SqlDbType.UniqueIdentifier, New Guid(OrganizationID))
                db.AddInParameter(oCommand, "SessionUserID", SqlDbType.Int, UserID)
                Dim ires As Integer = db.ExecuteNonQuery(oCommand)
                If ires <> 0 Then
                    blnRes = True
                End If
            End If
            ' The reader is closed only after the insert, so it stays open while the stored
            ' procedure runs.
            dr.Close()
        Next


        Return blnRes

    End Function

    ''' <summary>
    ''' Clears RecordLockedBy on every contact row, with no WHERE clause, only for administrators.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
 Public Sub UnlockAllContacts()
        Dim oSC As New SecurityCheck
        oSC.ConnectionString = strConnect
        If oSC.RunCheck() = True Then
            If oSC.IsAdministrator() = True Then
                strSQL = "Update tbl_VCRMContact SET RecordLockedBy = 0 "
                Dim db As Database = New SqlDatabase(strConnect)
                db.ExecuteNonQuery(CommandType.Text, strSQL)
            End If
        End If
        oSC.Dispose()
        oSC = Nothing
    End Sub

    ''' <summary>
    ''' Inserts one search-log row for a contact-type parent. ParentID must be GUID text or New Guid
    ''' throws.
    ''' </summary>
    <WebMethod()> _
    Public Sub RecordSearchDateTime(ByVal ParentID As String, Keywords As String)

        Dim dbCommand As DbCommand
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        Dim strFields As String = "(ParentID, ParentTypeID, SearchKeywords, SearchDate)"
        Dim strValues As String = "(@ParentID, @ParentTypeID, @SearchKeywords, @SearchDate)"
        strSQL = "INSERT INTO tbl_VCRMSearchDates " & strFields & " Values " & strValues
        dbCommand = db.GetSqlStringCommand(strSQL)

        db.AddInParameter(dbCommand, "ParentID", SqlDbType.UniqueIdentifier, New Guid(ParentID))
        ' Uses the same parent type value, 2, that ContactAlreadyExists uses for contact
        ' addresses.
        db.AddInParameter(dbCommand, "ParentTypeID", SqlDbType.Int, 2)
        db.AddInParameter(dbCommand, "SearchKeywords", SqlDbType.NVarChar, Keywords)
        ' The current server time is formatted without fractional seconds and then converted back
        ' into the DateTime parameter.
        db.AddInParameter(dbCommand, "SearchDate", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
        db.ExecuteNonQuery(dbCommand)

    End Sub

End Class
