' Searches application users and performs logout with all of its clean-up. GetUserData picks a
' match pattern from its mode argument and returns the matches as an XML document rooted at
' UserData. SystemLogout first passes SecurityCheck and then takes the user ID from the
' UserDetails stored in Session("HD_USER"). With that ID it removes the user from chat, marks the
' user logged out, writes optional audit and table log entries, and clears that user's locks on
' five tables. The session is abandoned whether or not the check passed.
Imports System.Xml
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Mail
Imports System.ComponentModel
Imports System.Web.UI
Imports AlreRen.belroLor.Library
Imports System.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.WindowsAzure.Storage

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class user_service
    Inherits System.Web.Services.WebService

    Dim oGlobalSettings As New GlobalSettings()
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String
    ''' <summary>
    ''' Concatenated into each TOP clause, so it limits how many users a single search returns.
    ''' </summary>
    Dim intSearchSize As Integer = oGlobalSettings.SearchPageSize

    <WebMethod()> _
    Public Function GetUserData(ByVal SearchString As String, ByVal mode As Integer) As XmlDocument
        Dim oXML As New XmlDocument
        Dim strXml As String = ""

        Select Case mode
            Case 1
                ' Every mode wraps the search text in wildcards on both sides, so any substring
                ' matches; in mode 4, for example, "Smith, J" matches "Smith, John".
                strSQL = "SELECT TOP " & intSearchSize & " UserID, FirstName, LastName From tbl_Users WHERE FirstName LIKE '%' + @SearchString + '%' ORDER BY FirstName, LastName"
            Case 2
                strSQL = "SELECT TOP " & intSearchSize & " UserID, FirstName, LastName From tbl_Users WHERE LastName LIKE '%' + @SearchString + '%' ORDER BY FirstName, LastName"
            Case 3
                strSQL = "SELECT TOP " & intSearchSize & " UserID, FirstName, LastName From tbl_Users WHERE FirstName + ' ' + LastName LIKE '%' + @SearchString + '%' ORDER BY FirstName, LastName"
            Case 4
                strSQL = "SELECT TOP " & intSearchSize & " UserID, FirstName, LastName From tbl_Users WHERE LastName + ', ' + FirstName LIKE '%' + @SearchString + '%' ORDER BY LastName, FirstName"
        End Select

        ' A mode outside 1 to 4 leaves strSQL as Nothing, which VB treats as equal to "", so the
        ' method returns an XmlDocument with no root element.
        If strSQL <> "" Then
            'Open the database connection
            Dim oDB As New SqlDatabase(strConnect)
            Dim rsXML As New DataSet
            Dim oCmd As System.Data.Common.DbCommand = oDB.GetSqlStringCommand(strSQL)

            oDB.AddInParameter(oCmd, "SearchString", SqlDbType.NVarChar, If(SearchString, String.Empty))

            'Create xml document
            rsXML = oDB.ExecuteDataSet(oCmd)
            ' Renames the root element from the default NewDataSet to UserData.
            rsXML.DataSetName = "UserData"
            strXml = rsXML.GetXml
            oXML.LoadXml(strXml)
        End If

        Return oXML
    End Function

    <WebMethod(EnableSession:=True)> Public Function SystemLogout() As Integer
        Dim rowsAffected As Integer = 0
        Dim oDB As SqlDatabase
        Dim oSecurity As New SecurityCheck()
        Dim blnSecure As Boolean = False

        oSecurity.ConnectionString = strConnect

        'Check the users security        
        blnSecure = oSecurity.RunCheck()

        If blnSecure = True Then
            Dim chatConnectionString As String = String.Empty
            Dim chatAzureStorageConnectionString As String = String.Empty
            Dim chatLogTable As String = String.Empty

            'Get the logging settings
            chatAzureStorageConnectionString = oGlobalSettings.AzureStorageConnectionString
            chatLogTable = AppConfiguration.LogTable

            'Get the chat database connection string
            Try
                ' When the named connection string is absent, Item returns Nothing and reading
                ' ConnectionString throws, so the catch falls back to the AppConfiguration
                ' setting.
                chatConnectionString = ConfigurationManager.ConnectionStrings.Item("versaChatConnectionString").ConnectionString
            Catch
                chatConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
            End Try

            'Remove the users from the chat system
            Dim oChat As New versaChatLibrary.ChatAvailableUsers(chatConnectionString)
            ' From here on, Session("HD_USER") must hold a UserDetails; every later step takes the
            ' user ID or name from it.
            oChat.LogoutSystemUser(CType(Session("HD_USER"), UserDetails).UserID)

            'Create query string
            strSQL = "UPDATE tbl_Users SET LoggedIn = 0, LastLogon = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "' " & _
                " WHERE UserID = " & CType(Session("HD_USER"), UserDetails).UserID

            'Create connection to database and update the user
            oDB = New SqlDatabase(strConnect)
            ' Stamps LastLogon with the logout time, whole seconds only, and clears the LoggedIn
            ' flag that CountActiveSessions counts.
            rowsAffected = oDB.ExecuteNonQuery(CommandType.Text, strSQL)

            If oGlobalSettings.UserAccessAudit = True Then
                'Log access in access audit table
                With New SecurityCheck()
                    .ConnectionString = strConnect
                    .SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, -1, 101, 0, 0, CType(Session("HD_USER"), UserDetails).Username & " successfully logged out.")
                End With
            End If
            ' The table log entry is written only when both the storage connection string and the
            ' table name are non-empty.
            If chatAzureStorageConnectionString <> "" And chatLogTable <> "" Then
                'Log in azure table
                Dim logMessage As String = CType(Session("HD_USER"), UserDetails).Username & " successfully logged out."
                TableLogging.WriteToTable(chatAzureStorageConnectionString, chatLogTable, logMessage)
            End If

            'Release locked calls
            strSQL = "UPDATE tbl_Calls SET CallLocked = 0 WHERE CallLocked = " & CType(Session("HD_USER"), UserDetails).UserID().ToString
            ' Each release sets the lock column back to 0 for rows that hold this user's ID.
            rowsAffected = oDB.ExecuteNonQuery(CommandType.Text, strSQL)

            'Release locked Problems
            strSQL = "UPDATE tbl_Problems SET ProblemLocked = 0 WHERE ProblemLocked = " & CType(Session("HD_USER"), UserDetails).UserID().ToString
            rowsAffected = oDB.ExecuteNonQuery(CommandType.Text, strSQL)

            'Release locked change requests
            strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = 0 WHERE ChangeRequestLocked = " & CType(Session("HD_USER"), UserDetails).UserID().ToString
            rowsAffected = oDB.ExecuteNonQuery(CommandType.Text, strSQL)

            'Release locked contacts
            strSQL = "UPDATE tbl_VCRMContact SET RecordLockedBy = 0 WHERE RecordLockedBy = " & CType(Session("HD_USER"), UserDetails).UserID().ToString
            rowsAffected = oDB.ExecuteNonQuery(CommandType.Text, strSQL)

            'Release locked organizations
            strSQL = "UPDATE tbl_VCRMOrganization SET RecordLockedBy = 0 WHERE RecordLockedBy = " & CType(Session("HD_USER"), UserDetails).UserID().ToString
            ' rowsAffected is overwritten by each update, so the value returned is the
            ' organization-unlock count, or 0 when the security check fails.
            rowsAffected = oDB.ExecuteNonQuery(CommandType.Text, strSQL)

        End If

        oSecurity.Dispose()
        oSecurity = Nothing

        ' Runs even when the security check fails, so any call to this method ends the current
        ' session.
        Session.Abandon()
        Return rowsAffected
    End Function

End Class
