' A Windows service that finds a database connection string, loads shared global settings through
' it and then calls Process on a timer. The constructor picks the connection string in order of
' precedence: an XML file named in the config file, then the DSN app setting, then the DSN value
' under a registry key. It also prepares the temp folder, rotates and creates the debug log and
' sets culture and date format. OnStart copies the global settings into fields, filling defaults
' where values are missing or not numeric, and sets the timer interval. Each tick runs Process
' unless a run is already in progress, and an unhandled error makes the service try to stop
' itself.
Imports System.Reflection
Imports System.Configuration
Imports System
Imports System.Collections
Imports System.Security.Cryptography
Imports Microsoft.Win32

Imports SSL.Net
Imports SMTP.Net
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.utils1

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class obnoTia

    Inherits System.ServiceProcess.ServiceBase

#Region " Component Designer generated code "

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base Dispose sits in the Finally block, so it runs even if disposing the component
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
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' The array holds a single instance of this service, and ServiceBase.Run blocks until the
        ' service control manager stops it.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New obnoTia}
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'Timer1
        '
        Me.Timer1 = New System.Timers.Timer()
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 60000.0R
        '
        'obnoTia
        '
        Me.ServiceName = "Service1"
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub
    ''' <summary>
    ''' WithEvents lets the Handles clause on Timer1_Elapsed receive the Elapsed event. The timer is
    ''' enabled at construction with a 60 second interval, and OnStart replaces that interval.
    ''' </summary>
    Friend WithEvents Timer1 As System.Timers.Timer

#End Region

    Private strSQL As String = ""

    Private objDataSet As New DataSet
    Private objWDataSet As New DataSet

    ''' <summary>
    ''' When this stays empty, each tick skips Process entirely.
    ''' </summary>
    Private strConnect As String = ""
    Private intMailFormat As Integer = 0
    Private intSiteID As Integer = 0
    Private intRegionID As Integer = 0

    Private intCodeBase As Integer = 0

    ''' <summary>
    ''' Holds the total number of send attempts, not the retries. A setting of 2 gives 3, and 0, a
    ''' negative value or a non-numeric setting gives 1.
    ''' </summary>
    Private intNumSMTPRetries As Integer = 0

    Private strLoggingBCCAddress As String = ""

    Private strErrorEmail As String = ""
    ''' <summary>
    ''' OnStart fills only indexes 1 and 2, and either one falls back to "localhost" when its
    ''' setting is empty.
    ''' </summary>
    Private strSMTPServers(2) As String
    Private intSMTPPort As Integer = 0
    Private intSMTPAuthenticationMode As Integer = 0
    Private strSMTPAccount As String = ""
    Private strSMTPPassword As String = ""

    Private strTempFolder As String = ""

    Private blnOwnerIsCallWatcher As Boolean = False
    Private blnEmailResolveAndClose As Boolean = False
    Private blnNotifyOwnerOnEmailUpdateFromRequestor As Boolean
    Private blnCallEscalation As Boolean = False
    Private blnCallActionEscalation As Boolean = False

    Private blnExtendedLogging As Boolean = False
    Private blnCheckBodyForHTML As Boolean = False
    ''' <summary>
    ''' Guards against a second call to Process while one is still running on another timer thread.
    ''' </summary>
    Private blnProcessing As Boolean = False
    Private blnSMTPLog As Boolean = False

    Private blnBranding As Boolean = False

    ''' <summary>
    ''' Shared, so every instance reads the same settings object. The constructor sets its
    ''' connection string before loading it.
    ''' </summary>
    Private Shared oGlobalSettings As New GlobalSettings

    Private strProxyURL As String = ""
    Private strProxyPort As String = ""
    Private strProxyUserName As String = ""
    Private strProxyPassword As String = ""
    Private strProxyDomain As String = ""

    Private strSysServiceURL As String = ""
    Private strSysServiceUserName As String = ""
    Private strSysServicePassword As String = ""
    Private strSysServiceDomain As String = ""
    Private intSysServiceTimeout As Integer = 0

    Private strRegistryKeyName As String = ""
    Private strCustomServiceName As String = ""
    Private strConnectionStringXML As String = ""

    Private strCulture As String = ""
    Private strCultureError As String = ""
    Private strConnectionStringError As String = ""
    Private strAppDBDateFormat As String = ""

    Private strDebugLogFileName As String = ""
    Private strSMTPLogFileName As String = ""
    Private intSMTPSSLTLS As Integer = 0
    Private blnSMTPStartTLS As Boolean = False

    Private intFAXSMTPSSLTLS As Integer = 0
    Private blnFAXSMTPStartTLS As Boolean = False

    Private strSMTPDateHeaderFormat As String = ""
    Private strSMTPDateHeaderTimeZone As String = ""

    Private strFaxSMTPServer As String = ""
    Private intFaxSMTPPort As Integer = 0
    Private strFaxSMTPAccount As String = ""
    Private strFaxSMTPPassword As String = ""
    Private strFaxAddressPrefix As String = ""
    Private strFaxAddressSuffix As String = ""
    Private strFaxSMTPFrom As String = ""
    Private intFaxSMTPAuthentication As Integer = 0
    Private intFaxFormat As Integer = 0
    Private intFaxEncoding As Integer = 0
    Private intFaxCodeBase As Integer = 0

    Private blnFaxSendAsAttachment As Boolean = False

    Private hshWatcherActions As New Hashtable
    ''' <summary>
    ''' OnStart sets this to 4096 when the setting is missing, not numeric or not positive.
    ''' </summary>
    Private intMaxFileSize As Integer = 0
    Private intEmailRequestors As Integer = 0

    Private oUtils1 As New utils1
    Private oMailOutUtils As New MailOutUtils

#Region "Assembly Static Properties"
    Public ReadOnly Property AsmName() As String
        Get
            ' Each of these properties reads metadata from the assembly that contains this
            ' service.
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.ToString
        End Get
    End Property
    Public ReadOnly Property AsmFQName() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.FullName.ToString
        End Get
    End Property
    ''' <summary>
    ''' Assembly.CodeBase gives the location as a URL-style string, not as a plain file path.
    ''' </summary>
    Public ReadOnly Property CodeBase() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.CodeBase
        End Get
    End Property
    Public ReadOnly Property Copyright() As String
        Get
            'Copyright
            Dim objCopyright As Reflection.AssemblyCopyrightAttribute
            ' The assembly must carry this attribute, because element 0 of the array is read
            ' without checking its length. The same holds for Company, Description, Product and
            ' Title.
            Dim oAttributes() As Object
            Dim t As System.Type

            'Create a System.Type object from the attribute class.
            t = GetType(Reflection.AssemblyCopyrightAttribute)

            'Get an array of custom attributes of the attribute type just 
            'created from your assembly. 
            oAttributes = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(t, False)
            'Set the Copyright property to the Copyright 
            'attribute of your assembly.
            objCopyright = CType(oAttributes(0), Reflection.AssemblyCopyrightAttribute)
            Return objCopyright.Copyright

        End Get
    End Property
    Public ReadOnly Property Company() As String
        Get
            'Company
            Dim objCompany As Reflection.AssemblyCompanyAttribute
            Dim oAttributes() As Object
            Dim t As System.Type

            t = GetType(Reflection.AssemblyCompanyAttribute)
            oAttributes = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(t, False)
            objCompany = CType(oAttributes(0), Reflection.AssemblyCompanyAttribute)
            Return objCompany.Company
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            'Description
            Dim objDescription As Reflection.AssemblyDescriptionAttribute
            Dim oAttributes() As Object
            Dim t As System.Type

            t = GetType(Reflection.AssemblyDescriptionAttribute)
            oAttributes = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(t, False)
            objDescription = CType(oAttributes(0), Reflection.AssemblyDescriptionAttribute)
            Return objDescription.Description
        End Get
    End Property
    Public ReadOnly Property Product() As String
        Get
            'Product
            Dim objProduct As Reflection.AssemblyProductAttribute
            Dim oAttributes() As Object
            Dim t As System.Type

            t = GetType(Reflection.AssemblyProductAttribute)
            oAttributes = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(t, False)
            objProduct = CType(oAttributes(0), Reflection.AssemblyProductAttribute)
            Return objProduct.Product
        End Get
    End Property
    Public ReadOnly Property Title() As String
        Get
            'Title
            Dim t As System.Type = GetType(Reflection.AssemblyTitleAttribute)
            Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(t, False)
            Dim objAssemblyTitle As Reflection.AssemblyTitleAttribute = CType(attributes(0), Reflection.AssemblyTitleAttribute)
            Return objAssemblyTitle.Title
        End Get
    End Property
    Public ReadOnly Property Version() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        End Get
    End Property
#End Region

    ''' <summary>
    ''' InitializeComponent runs first so the timer exists before any settings are read. The
    ''' connection string must be known before the global settings can be loaded.
    ''' </summary>
    Sub New()
        InitializeComponent()

        Dim AppSettings As AppSettingsReader = New AppSettingsReader
        ' This read sits outside any Try, so the RegistryKeyName entry has to be present in the
        ' config file. An empty value falls back to the default key.
        strRegistryKeyName = CType(AppSettings.GetValue("RegistryKeyName", GetType(String)), String)

        If strRegistryKeyName.Trim = "" Then strRegistryKeyName = "SOFTWARE\AlreRen\BelroLor"

        Try
            ' CustomServiceName is optional. A missing entry is swallowed, and a blank value keeps
            ' the name set by the designer.
            strCustomServiceName = CType(AppSettings.GetValue("CustomServiceName", GetType(String)), String)

            If strCustomServiceName.Trim <> "" Then Me.ServiceName = strCustomServiceName

        Catch ex As Exception

        End Try

        Try
            strConnectionStringXML = CType(AppSettings.GetValue("ConnectionStringXML", GetType(String)), String)
        Catch ex As Exception

        End Try

        ' The XML file takes precedence. The DSN app setting is read only when that file yields
        ' nothing.
        If strConnectionStringXML <> "" Then
            strConnect = GetXMLConnectionString(strConnectionStringXML)
        End If

        If strConnect = "" Then
            ' This read is not wrapped in a Try, so the DSN entry must exist whenever the XML
            ' route gives no connection string.
            strConnect = CType(AppSettings.GetValue("DSN", GetType(String)), String)
        End If

        If strConnect = "" Then
            Try
                Dim objRegistryKey As RegistryKey
                ' If the key or value is missing, the failure is swallowed and strConnect stays
                ' empty. The timer then never calls Process.
                objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegistryKeyName, False)
                strConnect = CType(objRegistryKey.GetValue("DSN"), String)
                objRegistryKey.Close()
            Catch ex As Exception

            End Try
        End If

        ' LoadGlobalSettings depends on the connection string, so the assignment must come first.
        ' Every setting read afterwards comes from that load.
        oGlobalSettings.ConnectionString = strConnect
        oGlobalSettings.LoadGlobalSettings()

        strTempFolder = oGlobalSettings.TempFolder

        If Len(strTempFolder) <> 0 Then
            ' Later code builds paths by direct concatenation, so the folder must end with a
            ' backslash. The directory is created when it does not yet exist.
            If Mid(strTempFolder, Len(strTempFolder), 1) <> "\" Then
                strTempFolder = strTempFolder & "\"
            End If
            System.IO.Directory.CreateDirectory(strTempFolder)
        End If

        ' With an empty TempFolder the file name has no folder part and resolves against the
        ' process's current directory.
        strDebugLogFileName = strTempFolder & "ObnoTiaLog.txt"

        ' Only one earlier log is kept. Left(..., Len - 4) drops ".txt", so ObnoTiaLog.txt
        ' is moved to ObnoTiaLog.bak.
        If System.IO.File.Exists(strDebugLogFileName) Then
            If System.IO.File.Exists(Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak") Then
                System.IO.File.Delete(Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak")
            End If

            System.IO.File.Move(strDebugLogFileName, Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak")
        End If

        strCulture = ""
        Try
            ' The Culture value is trimmed. A missing entry leaves it empty, and ChangeCulture is
            ' still called with that empty string.
            strCulture = CType(AppSettings.GetValue("Culture", GetType(String)), String).Trim
        Catch ex As Exception
            strCulture = ""
        End Try

        ' Elapsed events arrive on thread-pool threads, so the same culture is applied again at
        ' the start of every tick.
        Call ChangeCulture(strCulture)

        strAppDBDateFormat = ""
        Try
            strAppDBDateFormat = CType(AppSettings.GetValue("DBDateFormat", GetType(String)), String).Trim
        Catch ex As Exception
            strAppDBDateFormat = ""
        End Try

        ' With no DBDateFormat setting, a moment such as 5 March at 14:07:09 is formatted as
        ' 2024/03/05 14:07:09 style text for the database.
        If strAppDBDateFormat = "" Then strAppDBDateFormat = "yyyy/MM/dd HH:mm:ss"
        DBTools.DBDateFormat = strAppDBDateFormat

        blnExtendedLogging = False
        Try
            ' Only a numeric value equal to 1 enables extended logging. For example "01" converts
            ' to 1 and enables it, while "yes" fails IsNumeric and leaves it off.
            If IsNumeric(AppSettings.GetValue("ExtendedLogging", GetType(String))) = True Then
                If CType(AppSettings.GetValue("ExtendedLogging", GetType(String)), Integer) = 1 Then
                    blnExtendedLogging = True
                End If
            End If
        Catch ex As Exception
            blnExtendedLogging = False
        End Try

        blnCheckBodyForHTML = False
        Try
            ' The upper-cased copy is not trimmed but the second copy is, so " true " stays off
            ' while " 1 " turns the check on.
            Dim strTemp As String = CType(AppSettings.GetValue("CheckBodyForHTML", GetType(String)), String).ToUpper
            Dim strTemp2 As String = CType(AppSettings.GetValue("CheckBodyForHTML", GetType(String)), String).Trim

            If strTemp = "TRUE" Or strTemp2 = "1" Then blnCheckBodyForHTML = True
        Catch ex As Exception
            blnCheckBodyForHTML = False
        End Try

        intSMTPSSLTLS = oGlobalSettings.SMTPSSLTLS
        blnSMTPStartTLS = oGlobalSettings.SMTPStartTLS

        ' AppSettings is dropped here, so all config-file reads must come before this point.
        AppSettings = Nothing

        ' The log is created after the rotation above, so each start writes to a fresh file.
        Call Logging.CreateLogFile(strDebugLogFileName)

        oMailOutUtils.LogFile = strDebugLogFileName

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> ---- obnoTia Version " & Me.Version & " Starting ----")
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Setting Culture " & strCultureError)
        ' strCultureError and strConnectionStringError are written to the log only after the log
        ' file exists, even though they were set earlier.
        If strConnectionStringError <> "" Then Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error in GetXMLConnectionString: " & strConnectionStringError)

    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)

        Dim intTemp As Integer = 0

        ' ServiceRefresh is in seconds. A value of 3 is raised to 5 and becomes 5000 ms, and a
        ' non-numeric value gives 60000 ms.
        If IsNumeric(oGlobalSettings.ServiceRefresh) Then
            intTemp = oGlobalSettings.ServiceRefresh
        Else
            intTemp = 60 '-- Default
        End If

        If intTemp < 5 Then intTemp = 5
        intTemp = intTemp * 1000

        If IsNumeric(oGlobalSettings.MailFormat) Then
            intMailFormat = oGlobalSettings.MailFormat
        Else
            intMailFormat = 0
        End If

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

        blnBranding = True

        ' Branding is turned off only by a numeric CodeBase of zero or more. A negative value
        ' keeps it on, and so does a non-numeric one, which also sets intCodeBase to 0.
        If IsNumeric(oGlobalSettings.CodeBase) Then
            intCodeBase = oGlobalSettings.CodeBase
            If intCodeBase >= 0 Then blnBranding = False
        Else
            intCodeBase = 0
        End If

        strLoggingBCCAddress = oGlobalSettings.BccAddress

        strErrorEmail = oGlobalSettings.ErrorEmail

        strSMTPServers(1) = oGlobalSettings.SMTPServer
        If strSMTPServers(1) = "" Then strSMTPServers(1) = "localhost"

        strSMTPServers(2) = oGlobalSettings.SMTPServer2
        If strSMTPServers(2) = "" Then strSMTPServers(2) = "localhost"

        ' Port 25 is used unless the SMTPPort setting is numeric.
        intSMTPPort = 25
        If IsNumeric(oGlobalSettings.SMTPPort) Then intSMTPPort = oGlobalSettings.SMTPPort

        intNumSMTPRetries = 0
        If IsNumeric(oGlobalSettings.SMTPRetries) = True Then intNumSMTPRetries = oGlobalSettings.SMTPRetries
        If intNumSMTPRetries <= 0 Then intNumSMTPRetries = 1 Else intNumSMTPRetries = intNumSMTPRetries + 1

        ' Authentication mode 0 is used when the setting is not numeric.
        If IsNumeric(oGlobalSettings.SMTPAuthentication) Then intSMTPAuthenticationMode = oGlobalSettings.SMTPAuthentication Else intSMTPAuthenticationMode = 0
        strSMTPAccount = oGlobalSettings.SMTPAccount
        strSMTPPassword = oGlobalSettings.SMTPPassword

        blnOwnerIsCallWatcher = False
        If oGlobalSettings.OwnerIsCallWatcher = True Then blnOwnerIsCallWatcher = True

        blnNotifyOwnerOnEmailUpdateFromRequestor = False
        If oGlobalSettings.NotifyOwnerOnEmailUpdateFromRequestor = True Then
            blnNotifyOwnerOnEmailUpdateFromRequestor = True
        End If

        blnEmailResolveAndClose = False
        If oGlobalSettings.EmailResolveAndClose = True Then blnEmailResolveAndClose = True

        blnCallEscalation = False
        If oGlobalSettings.CallEscalation = True Then blnCallEscalation = True

        blnCallActionEscalation = False
        If oGlobalSettings.TaskEscalation = True Then blnCallActionEscalation = True

        intEmailRequestors = 1
        ' Values from -3 to 3 are kept as they are. For example 5 or -4 fall back to 1, and so
        ' does a non-numeric setting.
        If IsNumeric(oGlobalSettings.EmailRequestors) Then
            intEmailRequestors = oGlobalSettings.EmailRequestors
            If System.Math.Abs(intEmailRequestors) > 3 Then intEmailRequestors = 1
        End If

        ' The folder is read again and given a trailing backslash here, but it is only created in
        ' the constructor.
        strTempFolder = oGlobalSettings.TempFolder
        If strTempFolder <> "" Then
            If Mid(strTempFolder, Len(strTempFolder), 1) <> "\" Then
                strTempFolder = strTempFolder & "\"
            End If
        End If

        If IsNumeric(oGlobalSettings.MaxLogFileSize) = True Then
            intMaxFileSize = oGlobalSettings.MaxLogFileSize
            If intMaxFileSize <= 0 Then
                intMaxFileSize = 4096
            End If
        Else
            intMaxFileSize = 4096
        End If

        strSMTPLogFileName = ""
        blnSMTPLog = False
        ' The SMTP log path is built from the normalized temp folder, so it is empty when SMTP
        ' logging is off.
        If oGlobalSettings.SMTPLog = True Then
            blnSMTPLog = True
            strSMTPLogFileName = strTempFolder & "ObnoTiaSMTPLog.txt"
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
        ' A non-numeric timeout falls back to 5000.
        If IsNumeric(oGlobalSettings.SysServiceTimeout) Then intSysServiceTimeout = oGlobalSettings.SysServiceTimeout Else intSysServiceTimeout = 5000

        strFaxSMTPServer = oGlobalSettings.FaxSMTPServer
        strFaxSMTPAccount = oGlobalSettings.FaxSMTPAccount
        strFaxSMTPPassword = oGlobalSettings.FaxSMTPPassword

        ' Fax numbers and flags are copied without numeric checks, unlike the main SMTP settings
        ' above.
        intFaxSMTPPort = oGlobalSettings.FaxSMTPPort
        intFaxCodeBase = oGlobalSettings.FaxCodeBase
        intFaxSMTPAuthentication = oGlobalSettings.FaxSMTPAuthentication

        intFaxFormat = oGlobalSettings.FaxFormat
        intFaxEncoding = oGlobalSettings.FaxEncoding

        strFaxAddressPrefix = oGlobalSettings.FaxAddressPrefix
        strFaxAddressSuffix = oGlobalSettings.FaxAddressSuffix
        strFaxSMTPFrom = oGlobalSettings.FaxSMTPFrom

        blnFaxSendAsAttachment = oGlobalSettings.FaxSendAsAttachment

        strSMTPDateHeaderFormat = oGlobalSettings.SMTPDateHeaderFormat
        strSMTPDateHeaderTimeZone = oGlobalSettings.SMTPDateHeaderTimeZone
        intFAXSMTPSSLTLS = oGlobalSettings.FaxSMTPSSLTLS
        blnFAXSMTPStartTLS = oGlobalSettings.FaxSMTPStartTLS

        If blnBranding = True Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Branding Enabled")
        Else
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Branding Disabled")
        End If

        ' Clears the guard so the first tick after a restart can run Process.
        blnProcessing = False

        ' Setting Interval on the timer, which is already enabled, restarts its countdown with the
        ' configured refresh period.
        Timer1.Interval = intTemp
        Timer1.Enabled = True

    End Sub

    Protected Overrides Sub OnStop()
        ' Disabling the timer stops further ticks, but a Process call already in progress keeps
        ' running until it finishes.
        Timer1.Enabled = False
        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> ---- obnoTia Stopping ----")
    End Sub

    Private Sub Timer1_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        ' Elapsed runs on a thread-pool thread, so the culture chosen in the constructor has to be
        ' applied again on this thread.
        ChangeCulture(strCulture)

        Try
            If strConnect <> "" Then
                ' Ticks that arrive while Process is running are dropped rather than queued.
                If blnProcessing = False Then
                    blnProcessing = True
                    Process()
                    ' If Process throws, this line is skipped and the flag stays True. It is
                    ' cleared again only when stopping the service fails.
                    blnProcessing = False
                End If
            End If
        Catch ex As Exception
            ' The timer is disabled first so no further ticks start while the service shuts itself
            ' down.
            Timer1.Enabled = False
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Service Stopping - Unhandled Critical Error")
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & ex.Source & " - " & ex.Message & vbCrLf & ex.StackTrace)
            Dim svcctl() As ServiceProcess.ServiceController
            Dim i As Integer = 0
            Dim objException As Exception
            Try
                ' The service stops itself through the service control manager, looking up its own
                ' entry among all installed services.
                svcctl = ServiceProcess.ServiceController.GetServices()
                i = 0
                For i = 0 To svcctl.Length - 1
                    ' The installed service's name is compared case-insensitively with
                    ' ServiceName.
                    If svcctl(i).ServiceName.ToUpper = ServiceName.ToUpper Then
                        svcctl(i).Stop()
                    End If
                Next
                svcctl = Nothing
            Catch exStop As Exception
                objException = exStop
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Service could not be stopped")
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & exStop.Source & " - " & exStop.Message & vbCrLf & exStop.StackTrace)
                ' When the stop fails, clearing the flag and re-enabling the timer lets processing
                ' resume on the next tick.
                blnProcessing = False
                Timer1.Enabled = True
            End Try
        End Try

    End Sub

End Class
