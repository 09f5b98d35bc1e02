' Runs as a Windows service that configures itself from app settings, the registry and a
' database-backed GlobalSettings object, then drives its work from a periodic timer. Main hands
' one instance to ServiceBase.Run, so the constructor does all the early reading: it resolves the
' connection string, loads the shared GlobalSettings, prepares the temp folder, rotates the log
' and sets culture and the database date format. OnStart reads the rest of the settings into
' instance fields, sets the timer interval and passes the connection string to every helper
' object. OnStop turns the timer off. All log output goes to strDebugLogFileName, which the
' constructor fixes before OnStart runs.
#Region " Imports "
Imports System
Imports System.IO
Imports System.ServiceProcess
Imports System.Data
Imports Microsoft.Win32
Imports System.Configuration
Imports Microsoft.VisualBasic

Imports parse = Quiksoft.EasyMail.Parse
Imports pop3 = Quiksoft.EasyMail.POP3
Imports imap4 = Quiksoft.EasyMail.IMAP4
Imports ssl = Quiksoft.EasyMail.SSL

Imports Db = Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Imports AlreRen.belroLor.Library
#End Region

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class dalvaRia
    Inherits System.ServiceProcess.ServiceBase

#Region " Component Designer generated code "

    ''' <summary>
    ''' Resolves the connection string from three sources in priority order: the ConnectionStringXML
    ''' app setting passed through GetXMLConnectionString, then the DSN app setting, then the DSN
    ''' value under the registry key. The log file is created only near the end, so setup messages
    ''' such as the culture and connection-string errors are held in fields and written after
    ''' CreateLogFile.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
        ' AppSettingsReader.GetValue throws when a key is absent. RegistryKeyName is read outside
        ' any Try, so the config must define it. DSN is also unguarded, but it is only read when
        ' the XML route gives no connection string.
        Dim Settings As _
        System.Configuration.AppSettingsReader = _
        New System.Configuration.AppSettingsReader()


        strRegistryKeyName = CType( _
        Settings.GetValue("RegistryKeyName", _
          GetType(String)), String)
        ' A blank or all-space value falls back to the built-in registry path under HKLM.
        If strRegistryKeyName.Trim = "" Then strRegistryKeyName = "SOFTWARE\AlreRen\BelroLor"
        Try
            ' This runs after InitializeComponent so that a non-blank CustomServiceName replaces
            ' the "DalvaRia" name set there. A missing key is ignored.
            strCustomServiceName = CType( _
            Settings.GetValue("CustomServiceName", _
              GetType(String)), String)
            If strCustomServiceName.Trim() <> "" Then
                ServiceName = strCustomServiceName
            End If
        Catch ex As Exception

        End Try


        ' ConnectionStringXML is optional; if it is missing, the field keeps its String.Empty
        ' initializer and the XML route is skipped.
        Try
            strConnectionStringXML = CType( _
           Settings.GetValue("ConnectionStringXML", _
             GetType(String)), String)
        Catch ex As Exception

        End Try

        ' If strConnectionStringError is non-empty when the constructor ends, it is written to the
        ' log, because no log file exists yet at this point.
        If strConnectionStringXML <> "" Then
            strConnect = GetXMLConnectionString(strConnectionStringXML)
        End If

        ' Reached only when the XML route produced an empty string.
        If strConnect = "" Then
            strConnect = Settings.GetValue("DSN", _
                             GetType(String))
        End If

        If strConnect = "" Then
            Try
                ' If the subkey does not exist, OpenSubKey returns Nothing and the GetValue call
                ' throws. The Catch then leaves strConnect empty and construction continues.
                Dim ConfigKey As RegistryKey = Registry.LocalMachine.OpenSubKey( _
                strRegistryKeyName, False)
                strConnect = ConfigKey.GetValue("DSN")
                ConfigKey.Close()
            Catch ex As Exception
                'continue processing
            End Try
        End If

        ' LoadGlobalSettings runs even when every source gave an empty string. Every later
        ' oGlobalSettings read here and in OnStart depends on this load.
        oGlobalSettings.ConnectionString = strConnect
        oGlobalSettings.LoadGlobalSettings()

        blnContactLookup = oGlobalSettings.ContactLookup
        strContactLookupDSN = oGlobalSettings.ContactLookupDSN
        strContactLookupQuery = oGlobalSettings.ContactLookupQuery
        strDomainLookupQuery = oGlobalSettings.DomainLookupQuery

        blnEmailEmbeddedObjects = oGlobalSettings.EmailEmbeddedObjects
        blnCheckEmailXML = oGlobalSettings.CheckEmailXML
        ' Example: "C:\Temp" becomes "C:\Temp\". An empty TempFolder is left empty, so the log
        ' name becomes the bare "DalvaRiaLog.txt", resolved against the process's current
        ' directory.
        strTempFolder = oGlobalSettings.TempFolder
        ' A non-zero length counts as True. CreateDirectory does nothing if the folder already
        ' exists.
        If Len(strTempFolder) Then
            If Mid(strTempFolder, Len(strTempFolder), 1) <> "\" Then
                strTempFolder = strTempFolder & "\"
            End If
            IO.Directory.CreateDirectory(strTempFolder)
        End If
        ' The log file name depends on the normalized folder, which is why this line comes after
        ' the trailing-backslash step.
        strDebugLogFileName = strTempFolder & "DalvaRiaLog.txt"

        ' Keeps exactly one previous log. Left(..., Len - 4) strips ".txt", so
        ' "C:\Temp\DalvaRiaLog.txt" becomes "C:\Temp\DalvaRiaLog.bak". The old .bak is
        ' deleted first because File.Move throws when the target exists.
        If IO.File.Exists(strDebugLogFileName) Then
            If System.IO.File.Exists(Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak") Then
                System.IO.File.Delete(Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak")
            End If
            System.IO.File.Move(strDebugLogFileName, Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak")
        End If
        intMaxDownloadRetries = oGlobalSettings.MaxDownloadRetries

        blnEnableDefaultTags = oGlobalSettings.EnableDefaultTags

        intAttMode = oGlobalSettings.AttMode

        ' Culture is optional. A missing key or a failed read passes an empty string to
        ' ChangeCulture.
        strCulture = ""
        Try
            strCulture = CType(Settings.GetValue("Culture", GetType(String)), String)
            strCulture = strCulture.Trim
        Catch ex As Exception
            strCulture = ""
        End Try
        ChangeCulture(strCulture)

        ' If DBDateFormat is missing or blank, "yyyy/MM/dd HH:mm:ss" is used. The result is stored
        ' in the library's shared DBTools.DBDateFormat rather than in this instance.
        strAppDBDateFormat = ""
        Try
            strAppDBDateFormat = CType(Settings.GetValue("DBDateFormat", GetType(String)), String)
            strAppDBDateFormat = strAppDBDateFormat.Trim
        Catch ex As Exception
            strAppDBDateFormat = ""
        End Try
        If strAppDBDateFormat = "" Then
            strAppDBDateFormat = "yyyy/MM/dd HH:mm:ss"
        End If
        AlreRen.belroLor.Library.DBTools.DBDateFormat = strAppDBDateFormat

        blnRouteCcAsTo = oGlobalSettings.RouteCcAsTo

        strCustomCallTagPrefix = oGlobalSettings.CustomCallTagPrefix
        strCustomCallTagSuffix = oGlobalSettings.CustomCallTagSuffix
        strCustomTaskTagPrefix = oGlobalSettings.CustomTaskTagPrefix
        strCustomTaskTagSuffix = oGlobalSettings.CustomTaskTagSuffix

        ' This default applies only when the database setting comes back empty.
        strDefaultInvalidSubject = oGlobalSettings.DefaultInvalidSubject
        If strDefaultInvalidSubject = "" Then
            strDefaultInvalidSubject = "belroLor - Invalid Subject Field"
        End If

        ' OnStart reads these values: protocol 1 is reported as POP3 and 2 as IMAP when the
        ' profile or temp folder is missing.
        intMailProtocol = oGlobalSettings.MailboxProtocol
        intMailAuthMode = oGlobalSettings.MailboxAuthMode

        Settings = Nothing
        ' The critical-error state starts cleared for each new instance; these two fields are not
        ' set again in this constructor or in OnStart or OnStop.
        blnCriticalError = False
        strCriticalError = ""
        ' Runs after the .bak rotation, so the start banner opens a fresh file. The banner
        ' includes the Version property, which is read from the assembly.
        Logging.CreateLogFile(strDebugLogFileName)
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> ---- dalvaRia (" & ServiceName & ") Version " & Version & " Starting ----")
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Setting Culture " & strCultureError)
        If strConnectionStringError <> "" Then Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error in GetXMLConnectionString: " & strConnectionStringError)

    End Sub

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base Dispose runs even if disposing the component
        ' container throws.
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <System.Diagnostics.DebuggerNonUserCode()> _
    <MTAThread()> _
    Shared Sub Main()
        ' ServiceBase.Run registers the services with the Service Control Manager and blocks until
        ' they stop. The constructor of the instance built below therefore runs before Run is
        ' called.
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New dalvaRia()}

        ' A failure in the constructor is raised while the array is being built, so Run is never
        ' reached.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on thread-pool threads. InitializeComponent enables it
    ''' with a 60000 ms interval, so it is running before OnStart replaces the interval.
    ''' </summary>
    Friend WithEvents Timer1 As System.Timers.Timer
    ''' <summary>
    ''' This field is Shared, so it is created when the type is first used and holds a single
    ''' GlobalSettings object. The constructor loads it and OnStart reads from it.
    ''' </summary>
    Private Shared oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings = New AlreRen.belroLor.Library.GlobalSettings()

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Timer1 = New System.Timers.Timer()
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 60000.0R
        '
        'dalvaRia
        '
        Me.ServiceName = "DalvaRia"
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()


    End Sub

#Region " Version Info "
    ''' <summary>
    ''' These properties read assembly metadata through reflection on each call; nothing is cached.
    ''' </summary>
    Public ReadOnly Property AsmName() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Name.ToString()
        End Get
    End Property
    Public ReadOnly Property AsmFQName() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().FullName.ToString()
        End Get
    End Property
    Public ReadOnly Property CodeBase() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly().CodeBase
        End Get
    End Property
    ''' <summary>
    ''' This getter and the Company, Description, Product and Title getters below index AttArray(0)
    ''' without checking the array. The assembly must therefore carry each attribute, or the getter
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property Copyright() As String
        Get
            Dim AttType As Type = GetType(System.Reflection.AssemblyCopyrightAttribute)
            Dim AttArray() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(AttType, False)
            Dim Att As System.Reflection.AssemblyCopyrightAttribute = CType(AttArray(0), System.Reflection.AssemblyCopyrightAttribute)
            Return Att.Copyright
        End Get
    End Property
    Public ReadOnly Property Company() As String
        Get
            Dim AttType As Type = GetType(System.Reflection.AssemblyCompanyAttribute)
            Dim AttArray() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(AttType, False)
            Dim Att As System.Reflection.AssemblyCompanyAttribute = CType(AttArray(0), System.Reflection.AssemblyCompanyAttribute)
            Return Att.Company
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Dim AttType As Type = GetType(System.Reflection.AssemblyDescriptionAttribute)
            Dim AttArray() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(AttType, False)
            Dim Att As System.Reflection.AssemblyDescriptionAttribute = CType(AttArray(0), System.Reflection.AssemblyDescriptionAttribute)
            Return Att.Description
        End Get
    End Property
    Public ReadOnly Property Product() As String
        Get
            Dim AttType As Type = GetType(System.Reflection.AssemblyProductAttribute)
            Dim AttArray() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(AttType, False)
            Dim Att As System.Reflection.AssemblyProductAttribute = CType(AttArray(0), System.Reflection.AssemblyProductAttribute)
            Return Att.Product
        End Get
    End Property
    Public ReadOnly Property Title() As String
        Get
            Dim AttType As Type = GetType(System.Reflection.AssemblyTitleAttribute)
            Dim AttArray() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(AttType, False)
            Dim Att As System.Reflection.AssemblyTitleAttribute = CType(AttArray(0), System.Reflection.AssemblyTitleAttribute)
            Return Att.Title
        End Get
    End Property
    ''' <summary>
    ''' The constructor's start banner includes this four-part version string.
    ''' </summary>
    Public ReadOnly Property Version() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString()
        End Get
    End Property
#End Region

#End Region

#Region " External Utilities "
    ''' <summary>
    ''' VB runs these field initializers after MyBase.New and before the rest of the constructor
    ''' body. All helper objects therefore exist by the time OnStart gives them the connection
    ''' string.
    ''' </summary>
    Dim Utils As New Utils1
    Dim oCallDetails As New CallDetails
    Dim oProblemDetails As New ProblemDetails
    Dim oChangeRequestDetails As New ChangeRequestDetails
    Dim oMailUtil As New MailUtil
    Dim oActionDetails As New ActionDetails
    Dim oProblemActionDetails As New ProblemActionDetails
    Dim oChangeRequestActionDetails As New ChangeRequestActionDetails
    ''' <summary>
    ''' There are two separate TaskDetails instances, and OnStart gives each one the connection
    ''' string independently.
    ''' </summary>
    Dim oTaskDetails1 As New TaskDetails
    Dim oTaskDetails2 As New TaskDetails
    Dim oSystemTools As New SystemTools
#End Region

#Region " Declarations "
    Dim strSQL As String = String.Empty
    Dim strConnect As String = String.Empty
    Dim intMailProtocol As Integer = 0
    Dim strMailServer As String = String.Empty
    Dim strMailServerProfile As String = String.Empty
    Dim strMailServerPassword As String = String.Empty
    Dim intMailServerPort As Integer = 0
    Dim intMailServerTimeout As Integer = 0
    ''' <summary>
    ''' Defaults to True, but OnStart always replaces it with the MailboxSSL setting.
    ''' </summary>
    Dim blnMailServerSSL As Boolean = True
    Dim intMailAuthMode As Integer = 0
    Dim strTempFolder As String = String.Empty
    Dim strErrorEmail As String = String.Empty
    Dim intSiteID As Integer = 0
    Dim intRegionID As Integer = 0
    Dim intDefaultQueueID As Integer = 0
    Dim intApplyDefaultQueue As Integer = 0
    Dim intProcessMailBody As Integer = 0
    Dim intMailboxQueueID As Integer = 0
    Dim intMultiMailbox As Integer = 0
    Dim objQDataSet As New DataSet
    Dim objGroupDataSet As New DataSet
    Dim objRBDataSet As New DataSet
    Dim objCTDataSet As New DataSet
    Dim objMailAccountsDataSet As New DataSet
    ''' <summary>
    ''' Set to False in both OnStart and OnStop, so every start begins with the flag cleared.
    ''' </summary>
    Dim blnProcessing As Boolean = False
    Dim blnUpdateDueDateOnEmailUpdate As Boolean = False
    Dim blnReOpenClosed As Boolean = False
    Dim blnAppendAction As Boolean = False
    Dim blnEmailEmbeddedObjects As Boolean = False
    Dim blnCheckEmailXML As Boolean = False
    Dim blnApplyCustomRoutingRules As Boolean = False
    Dim blnEnableDefaultTags As Boolean = False
    Dim blnRouteCcAsTo As Boolean = False
    Dim intAttMode As Integer = 0
    Dim intMaxDownloadRetries As Integer = 0
    ''' <summary>
    ''' No code shown here sets or reads this counter; intMaxDownloadRetries, loaded in the
    ''' constructor, is its related limit.
    ''' </summary>
    Dim intDownloadRetries As Integer = 0
    Dim strRegistryKeyName As String = String.Empty
    Dim strCustomServiceName As String = String.Empty
    Dim strConnectionStringXML As String = String.Empty
    Dim strCulture As String = String.Empty
    Dim strCultureError As String = String.Empty
    Dim strConnectionStringError As String = String.Empty
    Dim strAppDBDateFormat As String = String.Empty
    Dim strDebugLogFileName As String = String.Empty
    Dim strProxyURL As String = String.Empty
    Dim strProxyPort As String = String.Empty
    Dim strProxyUserName As String = String.Empty
    Dim strProxyPassword As String = String.Empty
    Dim strProxyDomain As String = String.Empty
    Dim strSysServiceURL As String = String.Empty
    Dim strSysServiceUserName As String = String.Empty
    Dim strSysServicePassword As String = String.Empty
    Dim strSysServiceDomain As String = String.Empty
    Dim intSysServiceTimeout As Integer = 0
    Dim intMaxFileSize As Integer = 0
    Dim strRedirectTag As String = String.Empty
    Dim intRedirectQueue As Integer = 0
    Dim blnContactLookup As Boolean = False
    Dim strContactLookupDSN As String = String.Empty
    Dim strContactLookupQuery As String = String.Empty
    Dim strDomainLookupQuery As String = String.Empty
    Dim strDefaultInvalidSubject As String = String.Empty
    Dim blnCriticalError As Boolean = False
    Dim strCriticalError As String = String.Empty
    Dim strCustomCallTagPrefix As String = String.Empty
    Dim strCustomCallTagSuffix As String = String.Empty
    Dim strCustomTaskTagPrefix As String = String.Empty
    Dim strCustomTaskTagSuffix As String = String.Empty
#End Region

#Region " Service Start / Stop "
    ''' <summary>
    ''' The refresh value is in seconds. A non-numeric value becomes 60, anything below 5 is raised
    ''' to 5, and the result is multiplied by 1000 for the timer. Examples: "2" gives 5000 ms, "abc"
    ''' gives 60000 ms and "30" gives 30000 ms.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        Dim intRefresh As Integer = 0
        If IsNumeric(oGlobalSettings.ServiceRefresh) Then
            intRefresh = oGlobalSettings.ServiceRefresh
        Else
            intRefresh = 60
        End If
        If intRefresh < 5 Then
            intRefresh = 5
        End If
        intRefresh = intRefresh * 1000
        Timer1.Interval = intRefresh
        Timer1.Enabled = True
        blnProcessing = False

        ' Each of the four EasyMail namespaces (POP3, IMAP4, Parse, SSL) has its own License.Key,
        ' so each one is set.
        Logging.WriteToLogFile(strDebugLogFileName, ">> Setting EasyMail License Keys")
        pop3.License.Key = "EASYMAIL-LICENSE-KEY"
        imap4.License.Key = "EASYMAIL-LICENSE-KEY"
        parse.License.Key = "EASYMAIL-LICENSE-KEY"
        ssl.License.Key = "EASYMAIL-SSL-LICENSE-KEY"

        ' Mailbox settings are read only at start, so changes in the database need a service
        ' restart to take effect.
        strMailServer = oGlobalSettings.MailServer
        strMailServerProfile = oGlobalSettings.MailboxProfile
        strMailServerPassword = oGlobalSettings.MailboxPassword
        intMailServerPort = oGlobalSettings.MailboxPort
        blnMailServerSSL = oGlobalSettings.MailboxSSL
        intMailServerTimeout = oGlobalSettings.MailServerTimeout
        ' A negative timeout is clamped to 0; positive values are passed through unchanged.
        If intMailServerTimeout < 0 Then
            intMailServerTimeout = 0
        End If

        ' Boolean settings such as MultiMailbox and ApplyDefaultQueue are stored as 0 or 1
        ' integers.
        intMultiMailbox = 0
        If oGlobalSettings.MultiMailbox Then
            intMultiMailbox = 1
        End If

        ' A non-numeric SiteID or Region falls back to 1; a numeric value of any size is accepted
        ' as it is.
        If IsNumeric(oGlobalSettings.SiteID) Then
            intSiteID = oGlobalSettings.SiteID
        Else
            intSiteID = 1
        End If

        If IsNumeric(oGlobalSettings.Region) Then
            intRegionID = oGlobalSettings.Region
        Else
            intRegionID = 1
        End If

        strProxyURL = oGlobalSettings.ProxyURL
        strProxyPort = oGlobalSettings.ProxyPort
        strProxyUserName = oGlobalSettings.ProxyUsername
        strProxyPassword = oGlobalSettings.ProxyPassword
        strProxyDomain = oGlobalSettings.ProxyDomain

        strSysServiceURL = oGlobalSettings.SysServiceURL
        strSysServiceUserName = oGlobalSettings.SysServiceUserName
        strSysServicePassword = oGlobalSettings.SysServicePassword
        strSysServiceDomain = oGlobalSettings.SysServiceDomain
        ' A non-numeric SysServiceTimeout falls back to 5000.
        If IsNumeric(oGlobalSettings.SysServiceTimeout) Then
            intSysServiceTimeout = oGlobalSettings.SysServiceTimeout
        Else
            intSysServiceTimeout = 5000
        End If

        ' This repeats the constructor's trailing-backslash normalization but does not create the
        ' folder; the constructor has already done that.
        strTempFolder = oGlobalSettings.TempFolder
        If Len(strTempFolder) Then
            If Mid(strTempFolder, Len(strTempFolder), 1) <> "\" Then
                strTempFolder = strTempFolder & "\"
            End If
        End If

        strErrorEmail = oGlobalSettings.ErrorEmail

        ' A non-numeric DefaultQueue or ProcessMailBody falls back to 0.
        If IsNumeric(oGlobalSettings.DefaultQueue) Then
            intDefaultQueueID = oGlobalSettings.DefaultQueue
        Else
            intDefaultQueueID = 0
        End If

        If IsNumeric(oGlobalSettings.ProcessMailBody) Then
            intProcessMailBody = oGlobalSettings.ProcessMailBody
        Else
            intProcessMailBody = 0
        End If

        intApplyDefaultQueue = 0
        If oGlobalSettings.ApplyDefaultQueue Then
            intApplyDefaultQueue = 1
        End If

        blnUpdateDueDateOnEmailUpdate = False
        If oGlobalSettings.UpdateDueDateOnEmailUpdate Then
            blnUpdateDueDateOnEmailUpdate = True
        End If

        blnReOpenClosed = False
        If oGlobalSettings.ReOpenClosed Then
            blnReOpenClosed = True
        End If

        blnApplyCustomRoutingRules = False
        If oGlobalSettings.ApplyCustomRoutingRules Then
            blnApplyCustomRoutingRules = True
        End If

        ' Both a non-numeric value and one that is zero or negative give 4096.
        If IsNumeric(oGlobalSettings.MaxLogFileSize) Then
            intMaxFileSize = oGlobalSettings.MaxLogFileSize
            If intMaxFileSize <= 0 Then
                intMaxFileSize = 4096
            End If
        Else
            intMaxFileSize = 4096
        End If

        blnAppendAction = False
        If oGlobalSettings.AppendTask Then
            blnAppendAction = True
        End If

        strRedirectTag = oGlobalSettings.RedirectTag
        ' A non-numeric RedirectQueue becomes -1, which sets it apart from any numeric queue
        ' value.
        If IsNumeric(oGlobalSettings.RedirectQueue) Then
            intRedirectQueue = oGlobalSettings.RedirectQueue
        Else
            intRedirectQueue = -1
        End If

        ' The helpers receive a connection string only when one was resolved. With an empty
        ' strConnect, none of them are assigned one and no missing-profile warning is logged.
        If strConnect <> "" Then
            Logging.WriteToLogFile(strDebugLogFileName, ">> Setting database connection string")
            oCallDetails.ConnectionString = strConnect
            oProblemDetails.ConnectionString = strConnect
            oChangeRequestDetails.ConnectionString = strConnect
            oMailUtil.ConnectionString = strConnect
            oTaskDetails1.ConnectionString = strConnect
            oTaskDetails2.ConnectionString = strConnect
            oActionDetails.ConnectionString = strConnect
            oProblemActionDetails.ConnectionString = strConnect
            oChangeRequestActionDetails.ConnectionString = strConnect

            ' The warning is written only for protocol 1 or 2. Any other intMailProtocol value
            ' logs nothing, even when the profile or temp folder is empty.
            If strMailServerProfile = "" Or strTempFolder = "" Then
                Select Case intMailProtocol
                    Case 1
                        Logging.WriteToLogFile(strDebugLogFileName, ">> POP3 profile and/or Tempfolder not defined")
                    Case 2
                        Logging.WriteToLogFile(strDebugLogFileName, ">> IMAP profile and/or Tempfolder not defined")
                End Select
            End If
        End If

        Logging.WriteToLogFile(strDebugLogFileName, ">> dalvaRia (" & ServiceName & ") service has started")
    End Sub

    ''' <summary>
    ''' The timer is disabled first so that no new Elapsed events are scheduled before the stop is
    ''' logged.
    ''' </summary>
    Protected Overrides Sub OnStop()
        Timer1.Enabled = False
        Logging.WriteToLogFile(strDebugLogFileName, ">> ---- dalvaRia (" & ServiceName & ") Stopping ----")
        blnProcessing = False
    End Sub
#End Region

End Class
