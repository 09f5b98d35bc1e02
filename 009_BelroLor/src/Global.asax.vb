' Starts the web application and handles per-session side effects. At start-up the MVC, Web API,
' filter, route and bundle registrations run. Global settings are then loaded from the configured
' database, and a single spell checker is built and placed in Application state for all requests
' to share. Each new session takes its thread culture from the browser's first preferred language.
' When a session holding a logged-in user ends, that user is removed from chat and marked logged
' out, the logout is optionally audited and logged, and every record lock held under the user's ID
' is released.
Imports System.Web.Http
Imports System.Web.Mvc
Imports System.Web.Routing
Imports AlreRen.belroLor.Library
Imports System.Configuration
Imports versaChatLibrary
Imports System.Web.Optimization

Public Class MvcApplication
    Inherits System.Web.HttpApplication

    ''' <summary>
    ''' ASP.NET runs Application_Start on only one HttpApplication instance, so this field is set
    ''' only on that instance and stays Nothing on the others. The copy that all requests share is
    ''' the one stored in Application("sc").
    ''' </summary>
    Public sc As Sid.SpellChecker.SpellChk
    Public oGlobalSettings As New GlobalSettings
    Protected Sub Application_Start()
        AreaRegistration.RegisterAllAreas()
        GlobalConfiguration.Configure(AddressOf WebApiConfig.Register)
        FilterConfig.RegisterGlobalFilters(GlobalFilters.Filters)
        RouteConfig.RegisterRoutes(RouteTable.Routes)
        BundleConfig.RegisterBundles(BundleTable.Bundles)

        ' The connection string is set before the Try, so it stays in place even when loading
        ' settings or the spell checker fails.
        oGlobalSettings.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' Any failure in here is logged. The site still starts, but Application("sc") may be
        ' unset.
        Try
            ' Initialise license keys
            ' Needs the connection string set first. LexiconFile below comes from these settings.
            oGlobalSettings.LoadGlobalSettings()
            ' Email application license keys
            Quiksoft.EasyMail.Parse.License.Key = "YOUR-EASYMAIL-LICENSE-KEY"
            MailBee.Global.LicenseKey = "YOUR-MAILBEE-LICENSE-KEY"
            ' Load spell checker lexicon
            Dim sLexFile As String = oGlobalSettings.LexiconFile
            ' The checker is fully built and loaded from the database before it is published, so
            ' other requests never find a half-loaded instance in Application state.
            sc = New Sid.SpellChecker.SpellChk(sLexFile)
            sc.loadLexiconFromDatabase(oGlobalSettings.ConnectionString)
            ' Single instance of Spell checker class, stored in Application state.
            Application.Lock()
            Application("sc") = sc
            Application.UnLock()

        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
    End Sub

    Public Sub Session_Start(sender As Object, e As EventArgs)
        ' On Session Start 
        Try
            ' UserLanguages is Nothing when the browser sends no Accept-Language header. The
            ' resulting exception goes to the Catch, as does a tag that CultureInfo rejects, and
            ' in both cases the thread culture is left unchanged.
            If Request.UserLanguages.Length > 0 Then
                ' CreateSpecificCulture turns a neutral tag such as "fr" into a specific culture,
                ' so dates and numbers can be formatted. The UI culture takes the tag as sent.
                System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture(Request.UserLanguages(0))
                System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(Request.UserLanguages(0))
            End If
        Catch ex As Exception
            ' User was using a custom OS language for regional settings
        End Try
    End Sub
    ''' <summary>
    ''' Fires only for in-process session state, with no Request available, so everything it uses
    ''' comes from Session, configuration and this instance's settings.
    ''' </summary>
    Public Sub Session_End(sender As Object, e As EventArgs)
        ' On Session End 
        Dim strSQL, strConnect As Object
        Dim strChatConnectionString As String = String.Empty
        Dim strAzureStorageConnectionString As String = String.Empty
        Dim strLogTable As String = String.Empty
        ' Remove user from online chat now user has logged out or timed out
        If Not IsNothing(Session("HD_USER")) Then
            strAzureStorageConnectionString = oGlobalSettings.AzureStorageConnectionString
            strLogTable = AppConfiguration.LogTable
            strConnect = AppConfiguration.ConnectionStringSettings.ConnectionString
            Try
                ' If the named connection string is absent, the indexer returns Nothing and
                ' reading ConnectionString throws, so the Catch falls back to the main database.
                strChatConnectionString = System.Configuration.ConfigurationManager.ConnectionStrings("versaChatConnectionString").ConnectionString
            Catch ex As Exception
                ' May not have Chat running.
                strChatConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
            End Try
            Dim remove As New ChatAvailableUsers(strChatConnectionString)
            remove.LogoutSystemUser(CType(Session("HD_USER"), UserDetails).UserID)
            Try
                ' Clears the stored authentication token and the logged-in flag, and stamps
                ' LastLogon with the server's current local time.
                strSQL = "UPDATE tbl_Users SET AuthenticationToken = N'', LoggedIn = 0, LastLogon = '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "'  WHERE UserID = " & CType(Session("HD_USER"), UserDetails).UserID
                Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
                db.ExecuteNonQuery(CommandType.Text, strSQL)
                ' Show user access is terminated for any reasons
                If oGlobalSettings.UserAccessAudit Then
                    Dim oSecurityCheck As New SecurityCheck
                    oSecurityCheck.ConnectionString = strConnect
                    oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, -1, 101, 0, 0, CType(Session("HD_USER"), UserDetails).Username + " successfully logged out.")
                End If
                ' A table log entry is written only when both the storage connection string and
                ' the log table name are non-empty.
                If strAzureStorageConnectionString <> "" And strLogTable <> "" Then
                    TableLogging.WriteToTable(strAzureStorageConnectionString, strLogTable, CType(Session("HD_USER"), UserDetails).Username + " successfully logged out.")
                End If
                ' To unlock records if user did not logout 
                strSQL = "UPDATE tbl_Calls SET CallLocked = 0 WHERE CallLocked = " & CType(Session("HD_USER"), UserDetails).UserID.ToString
                db.ExecuteNonQuery(CommandType.Text, strSQL)
                strSQL = "UPDATE tbl_Problems SET ProblemLocked = 0 WHERE ProblemLocked = " & CType(Session("HD_USER"), UserDetails).UserID.ToString
                db.ExecuteNonQuery(CommandType.Text, strSQL)
                strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = 0 WHERE ChangeRequestLocked = " & CType(Session("HD_USER"), UserDetails).UserID.ToString
                db.ExecuteNonQuery(CommandType.Text, strSQL)
                strSQL = "UPDATE tbl_VCRMContact SET RecordLockedBy = 0 WHERE RecordLockedBy = " & CType(Session("HD_USER"), UserDetails).UserID.ToString
                db.ExecuteNonQuery(CommandType.Text, strSQL)
                strSQL = "UPDATE tbl_VCRMOrganization SET RecordLockedBy = 0 WHERE RecordLockedBy = " & CType(Session("HD_USER"), UserDetails).UserID.ToString
                db.ExecuteNonQuery(CommandType.Text, strSQL)
            Catch ex As Exception
                ' A failure in any statement skips the remaining steps, and updates that already
                ' ran are not rolled back.
                System.Diagnostics.Trace.TraceError(ex.ToString())
            End Try
        End If
    End Sub
End Class
