#Region " Imports "
Imports System.ComponentModel
Imports Quiksoft

Imports System.ServiceProcess
Imports System.Text
Imports System.Reflection
Imports System.IO
Imports System.Threading
Imports System.Globalization
Imports Microsoft.Win32
Imports System.Xml
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Data.Common

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports AlreRen.belroLor.Library

#End Region

Public Class briteLio
    Inherits System.ServiceProcess.ServiceBase

#Region " Private Declarations "
    Private strConnect As String = String.Empty
    Private strTempFolder As String = String.Empty
    Private strDebugLogFileName As String = String.Empty
    Private intRefreshRate As Integer = 0
    Private intMaxFileSize As Integer = 0
    Private intSiteID As Integer = 0
    Private intMailFormat As Integer = 0
    Private intRegionID As Integer = 0
    Private strCustomServiceName As String = String.Empty
    Private strConnectionStringXML As String = String.Empty
    Private strRegistryKeyName As String = String.Empty
    Private strCulture As String = String.Empty
    Private strCultureError As String = String.Empty
    Private strConnectionStringError As String = String.Empty
    Private strAppDBDateFormat As String = String.Empty
    ''' <summary>
    ''' Re-entrancy guard for Timer1_Elapsed, reset at the end of each tick and in OnStop.
    ''' </summary>
    Private blnProcessing As Boolean = False
    Private blnRecordActionEscalation As Boolean = False
    Private blnSMTPLog As Boolean = False
    ''' <summary>
    ''' Set by failed database work during a tick and checked at the start of the next tick to stop
    ''' the service.
    ''' </summary>
    Private blnCriticalError As Boolean = False
    Private strCriticalError As String = String.Empty
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Shared, so one settings object serves every instance in the process, even though it is
    ''' reached through Me.
    ''' </summary>
    Private Shared oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Private strDefaultMailFrom As String = String.Empty
    ''' <summary>
    ''' Upper bound 2 gives three slots, 0 to 2. Only slot 1 is filled, in the constructor, and the
    ''' whole array is handed to SendEmailObject.
    ''' </summary>
    Private strSMTPServers(2) As String
    Private intSMTPPort As Integer = 0
    Private intNumSMTPRetries As Integer = 0
    Private intSMTPAuthenticationMode As Integer = 0
    Private strSMTPAccount As String = String.Empty
    Private strSMTPPassword As String = String.Empty
    Private strLoggingBCCAddress As String = String.Empty
    Private strErrorEmail As String = String.Empty
    Private strSMTPLogFileName As String = String.Empty
    Private intSMTPSSLTLS As Integer = 0
    Private blnSMTPStartTLS As Boolean = False
    Private strSMTPDateHeaderFormat As String = String.Empty
    Private strSMTPDateHeaderTimeZone As String = String.Empty

#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        ' Use the registry key name from the app settings if it is present
        ' otherwise use the default value
        Me.strRegistryKeyName = ConfigurationManager.AppSettings("RegistryKeyName")
        If Me.strRegistryKeyName Is Nothing OrElse Me.strRegistryKeyName.Trim() = "" Then
            Me.strRegistryKeyName = "SOFTWARE\AlreRen\BelroLor"
        End If

        ' This runs after InitializeComponent has set the default name, so a non-empty
        ' CustomServiceName overrides it. Log lines and Shutdown use whichever name ends up in
        ' ServiceName.
        Try
            Me.strCustomServiceName = ConfigurationManager.AppSettings("CustomServiceName")
            If Me.strCustomServiceName.Trim() <> "" Then
                ''Use the CustomServiceName setting as the service name
                Me.ServiceName = Me.strCustomServiceName
            End If
        Catch ex As Exception
            ''Don't report the error - we'll just use the default service name already in MyBase.ServiceName
        End Try

        Try
            Me.strConnectionStringXML = ConfigurationManager.AppSettings("ConnectionStringXML")
        Catch ex As Exception
        End Try

        ' Read the connection string from the XML file if one is configured
        If Me.strConnectionStringXML <> "" Then
            ' Connection string order is the XML file named by ConnectionStringXML, then the
            ' CRMDSN entry in the config file, then the CRMDSN registry value under HKLM.
            Me.strConnect = Me.GetXMLConnectionString(Me.strConnectionStringXML)
        End If

        If Me.strConnect = "" AndAlso ConfigurationManager.ConnectionStrings("CRMDSN") IsNot Nothing Then
            Me.strConnect = ConfigurationManager.ConnectionStrings("CRMDSN").ConnectionString
        End If


        'Fallback to Registry Settings
        If Me.strConnect = "" Then
            Try
                Dim RegKey As RegistryKey = Registry.LocalMachine.OpenSubKey(Me.strRegistryKeyName, False)
                Me.strConnect = CStr(RegKey.GetValue("CRMDSN"))
                RegKey.Close()
            Catch ex As Exception

            End Try
        End If

        If Not Me.blnCriticalError Then
            Try
                Me.oGlobalSettings.ConnectionString = Me.strConnect
                Me.oGlobalSettings.LoadGlobalSettings()
            Catch ex As Exception
                Me.blnCriticalError = True
                Me.strCriticalError = "Error Loading belroLor Global Settings." & vbNewLine & vbNewLine & ex.Source & vbNewLine & ex.Message
            End Try
        End If

        'Get the temp folder from the global settings
        '------------------------------------------------------------------
        Me.strTempFolder = Me.oGlobalSettings.TempFolder
        If Len(Me.strTempFolder) <> 0 Then
            If Mid(Me.strTempFolder, Len(Me.strTempFolder), 1) <> "\" Then
                Me.strTempFolder += "\"
            End If
            System.IO.Directory.CreateDirectory(Me.strTempFolder)
        End If
        ' strTempFolder ends in "\" when set, so C:\Temp gives C:\Temp\briteLioLog.txt.
        ' When TempFolder is empty, the bare file name is relative to the working directory.
        Me.strDebugLogFileName = Me.strTempFolder & "briteLioLog.txt"

        'Archive logfile if it's there at start up 
        If System.IO.File.Exists(Me.strDebugLogFileName) Then
            ' Stripping ".txt" (4 characters) builds the backup name, so briteLioLog.txt
            ' becomes briteLioLog.bak. An existing backup is deleted first because
            ' File.Move throws when the destination exists.
            If System.IO.File.Exists(Microsoft.VisualBasic.Strings.Left(Me.strDebugLogFileName, Microsoft.VisualBasic.Len(Me.strDebugLogFileName) - 4) & ".bak") Then
                System.IO.File.Delete(Left(Me.strDebugLogFileName, Len(Me.strDebugLogFileName) - 4) & ".bak")
            End If
            System.IO.File.Move(Me.strDebugLogFileName, Left(Me.strDebugLogFileName, Len(Me.strDebugLogFileName) - 4) & ".bak")
        End If

        'Define and set the current thread culture
        strCulture = ""
        strCultureError = ""
        Try
            ' A missing Culture key makes Trim throw. The catch leaves the culture unchanged and
            ' keeps the message, which is written to the log at start-up.
            strCulture = ConfigurationManager.AppSettings("Culture").Trim()
        Catch cultureError As Exception
            strCulture = ""
            strCultureError = cultureError.Message & vbNewLine & cultureError.Source & vbNewLine
        End Try
        ChangeCulture(strCulture)

        'Get the application based database date format
        strAppDBDateFormat = ""
        Try
            strAppDBDateFormat = ConfigurationManager.AppSettings("DBDateFormat").Trim()
        Catch ex As Exception
            strAppDBDateFormat = ""
        End Try
        If strAppDBDateFormat = "" Then

            ' Used when DBDateFormat is missing or blank, and handed to DBTools for the whole
            ' library.
            strAppDBDateFormat = "yyyy/MM/dd HH:mm:ss"
        End If
        AlreRen.belroLor.Library.DBTools.DBDateFormat = strAppDBDateFormat

        'Create logfile
        AlreRen.belroLor.Library.Logging.CreateLogFile(strDebugLogFileName)
        AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> ---- briteLio Version " & Version & " Starting ----")
        AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Setting Culture " & strCultureError)
        If strConnectionStringError <> "" Then AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error in GetXMLConnectionString: " & strConnectionStringError)

        'Initialise refresh rate ( default to 60 seconds )
        'get refresh rate if it exist - otherwise use 60
        If IsNumeric(oGlobalSettings.ServiceRefresh) Then
            intRefreshRate = oGlobalSettings.ServiceRefresh
        Else
            intRefreshRate = 60

        End If
        ' we won't let the refresh rate go less than 5 secs.
        If (intRefreshRate < 5) Then
            ' Floor of 5 seconds. After the multiplication below, 5 becomes 5000 ms and the
            ' default 60 becomes 60000 ms.
            intRefreshRate = 5
        End If

        'refresh rate is measured in milliseconds, so 1000 milliseconds make 1 second
        intRefreshRate = intRefreshRate * 1000

        'Get mail format back
        If IsNumeric(oGlobalSettings.MailFormat) Then
            intMailFormat = oGlobalSettings.MailFormat
        Else
            intMailFormat = 0
        End If

        'Get the region ID back
        If IsNumeric(oGlobalSettings.Region) Then
            intRegionID = oGlobalSettings.Region
        Else
            intRegionID = 1
        End If

        'Get the default mail from address
        Me.strDefaultMailFrom = ConfigurationManager.AppSettings("DefaultMailFrom")

        Me.strLoggingBCCAddress = Me.oGlobalSettings.BccAddress

        'Get default error log email
        Me.strErrorEmail = Me.oGlobalSettings.ErrorEmail

        'Collect the smtp server
        Me.strSMTPServers(1) = Me.oGlobalSettings.CRMMailServer
        If Me.strSMTPServers(1) = "" Then
            strSMTPServers(1) = "localhost"
        End If

        'Get and set the smtp port
        Me.intSMTPPort = 25
        ' The port stays 25 unless CRMSMTPServerPort is numeric.
        If IsNumeric(Me.oGlobalSettings.CRMSMTPServerPort) Then
            Me.intSMTPPort = Me.oGlobalSettings.CRMSMTPServerPort
        End If

        'How many attempts should we make
        Me.intNumSMTPRetries = 0
        If IsNumeric(Me.oGlobalSettings.CRMSMTPRetries) Then
            Me.intNumSMTPRetries = Me.oGlobalSettings.CRMSMTPRetries
        End If

        ' The setting counts retries and the stored value counts attempts. Missing, 0 or negative
        ' gives 1 attempt; 3 gives 4 attempts.
        If Me.intNumSMTPRetries <= 0 Then
            Me.intNumSMTPRetries = 1
        Else
            Me.intNumSMTPRetries = Me.intNumSMTPRetries + 1
        End If

        Me.intSMTPAuthenticationMode = Me.oGlobalSettings.CRMSMTPServerAuthentication
        Me.strSMTPAccount = Me.oGlobalSettings.CRMSMTPAccount
        Me.strSMTPPassword = Me.oGlobalSettings.CRMSMTPPassword
        Me.intSMTPSSLTLS = Me.oGlobalSettings.CRMSMTPSSLTLS
        Me.blnSMTPStartTLS = Me.oGlobalSettings.CRMSMTPServerSSL
        Me.strSMTPDateHeaderFormat = Me.oGlobalSettings.SMTPDateHeaderFormat
        Me.strSMTPDateHeaderTimeZone = Me.oGlobalSettings.SMTPDateHeaderTimeZone

        Me.strTempFolder = Me.oGlobalSettings.TempFolder
        If Me.strTempFolder <> "" Then
            If Mid(Me.strTempFolder, Len(Me.strTempFolder), 1) <> "\" Then
                Me.strTempFolder += "\"
            End If
        End If

        ' 4096 is used when MaxLogFileSize is not numeric, zero or negative; Check_LogFile
        ' interprets the number.
        If IsNumeric(Me.oGlobalSettings.MaxLogFileSize) Then
            intMaxFileSize = Me.oGlobalSettings.MaxLogFileSize
            If intMaxFileSize <= 0 Then
                intMaxFileSize = 4096
            End If
        Else
            intMaxFileSize = 4096
        End If

        'Determine paths to use
        Me.strSMTPLogFileName = ""

        'determine if we should be doing a Log of smtp
        Me.blnSMTPLog = False
        ' The SMTP session log file name is only set when SMTPLog is on; otherwise SendEmailObject
        ' gets an empty name.
        If Me.oGlobalSettings.SMTPLog Then
            Me.blnSMTPLog = True
            Me.strSMTPLogFileName = Me.strTempFolder & "BriteLioSMTPLog.txt"
        End If

        blnProcessing = False
    End Sub

#End Region

#Region " Dispose Method "

    'UserService overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region " Main Method "

    ' The main entry point for the process
    <MTAThread()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New briteLio}

        ' Run blocks until every service in the array has stopped.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

#End Region

#Region " Component Designer generated code "

    ' Required by the Component Designer
    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    Friend WithEvents Timer1 As System.Timers.Timer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Timer1 = New System.Timers.Timer
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 5000
        '
        'briteLio
        '
        Me.ServiceName = "briteLio"
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CanStop = True

    End Sub

#End Region

#Region " Assembly Info Properties "

    Public ReadOnly Property AsmName() As String
        Get
            Return Reflection.Assembly.GetExecutingAssembly.GetName.Name.ToString
        End Get
    End Property

    Public ReadOnly Property AsmFQName() As String
        Get
            Return Reflection.Assembly.GetExecutingAssembly.GetName.FullName.ToString
        End Get
    End Property

    Public ReadOnly Property CodeBase() As String
        Get
            Return Reflection.Assembly.GetExecutingAssembly.CodeBase
        End Get
    End Property

    ''' <summary>
    ''' Indexes the first attribute found, so these properties throw if the assembly carries no such
    ''' attribute.
    ''' </summary>
    Public ReadOnly Property Copyright() As String
        Get
            Dim aattributes() As Object
            Dim copyrightattribute As System.Reflection.AssemblyCopyrightAttribute

            aattributes = Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyCopyrightAttribute), False)
            copyrightattribute = CType(aattributes(0), System.Reflection.AssemblyCopyrightAttribute)
            Return copyrightattribute.Copyright
        End Get
    End Property

    Public ReadOnly Property Company() As String
        Get
            Dim aattributes() As Object 'array of attributes
            Dim companyattribute As Reflection.AssemblyCompanyAttribute


            aattributes = Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyCompanyAttribute), False)
            companyattribute = CType(aattributes(0), System.Reflection.AssemblyCompanyAttribute)

            Return companyattribute.Company
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Dim aattributes() As Object ' array of attributes
            Dim descattribute As System.Reflection.AssemblyDescriptionAttribute ' attributes object to work with


            aattributes = Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)
            descattribute = CType(aattributes(0), System.Reflection.AssemblyDescriptionAttribute)
            Return descattribute.Description
        End Get
    End Property

    Public ReadOnly Property Product() As String
        Get
            Dim aattributes() As Object
            Dim productattribute As System.Reflection.AssemblyProductAttribute

            aattributes = Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyProductAttribute), False)
            productattribute = CType(aattributes(0), System.Reflection.AssemblyProductAttribute)

            Return productattribute.Product
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Dim aattributes() As Object
            Dim titleattribute As System.Reflection.AssemblyTitleAttribute

            aattributes = Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyTitleAttribute), False)
            titleattribute = CType(aattributes(0), System.Reflection.AssemblyTitleAttribute)
            Return titleattribute.Title
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        End Get
    End Property

#End Region

#Region "Service Start & Stop"

    ''' <summary>
    ''' Replaces the 5000 ms interval from InitializeComponent with the configured refresh rate in
    ''' milliseconds.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Add code here to start your service. This method should set things
        ' in motion so your service can do its work.

        ' Set the timer interval
        Timer1.Interval = intRefreshRate

        'Start the time
        Timer1.Enabled = True

        'necessary to build Operations Log
        blnProcessing = False

        Logging.WriteToLogFile(strDebugLogFileName, ">> Setting EasyMail License Keys")
        'Set component license keys
        Quiksoft.EasyMail.SSL.License.Key = "YOUR-EASYMAIL-SSL-LICENSE-KEY"

        'Get the temp folder from the global settings
        '------------------------------------------------------------------
        Me.strTempFolder = Me.oGlobalSettings.TempFolder
        If Len(Me.strTempFolder) <> 0 Then
            If Mid(Me.strTempFolder, Len(Me.strTempFolder), 1) <> "\" Then
                Me.strTempFolder += "\"
            End If
        End If


        'get the default error log email
        '------------------------------------------------------------------
        strErrorEmail = oGlobalSettings.ErrorEmail

        'get the max log size back
        '------------------------------------------------------------------
        If IsNumeric(Me.oGlobalSettings.MaxLogFileSize) Then
            intMaxFileSize = Me.oGlobalSettings.MaxLogFileSize
            If (intMaxFileSize <= 0) Then
                intMaxFileSize = 4096
            End If
        Else
            intMaxFileSize = 4096
        End If

        'finally write a message to the log advising of service start
        AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, ">> briteLio (" & Me.ServiceName & ") service has started")
    End Sub

    Protected Overrides Sub OnStop()
        ' Add code here to perform any tear-down necessary to stop your service.

        ' Stop the timer
        Timer1.Enabled = False
        AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, ">> ---- briteLio (" & Me.ServiceName & ") Stopping ----")
        blnProcessing = False
    End Sub

#End Region

#Region " Service Logic "

    Private Sub Timer1_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        ' Set culture for current thread
        ChangeCulture(strCulture)
        Try
            ' System.Timers.Timer raises Elapsed on thread-pool threads, so a tick can start while
            ' the previous one is still running. This flag makes the later tick do nothing.
            If Not blnProcessing Then
                blnProcessing = True
                ' A blnCriticalError set by failed database work during an earlier tick is seen
                ' here at the start of the next one, and the service stops instead of processing.
                If Me.blnCriticalError Then
                    AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> The service will shutdown as a result of the following error / condition:")
                    AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & Me.strCriticalError)
                    Me.Shutdown()
                Else
                    AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking size of log file")
                    AlreRen.belroLor.Library.Logging.Check_LogFile(strDebugLogFileName, intMaxFileSize)
                    AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> About to start processing")
                    ' Recreated on every tick so the per-item attachment folders can be made even
                    ' if the temp folder was removed while running.
                    Directory.CreateDirectory(strTempFolder)

                    CheckForProcessing()
                End If
                blnProcessing = False
            End If
        Catch ex As Exception

            Timer1.Enabled = False
            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Service Stopping - Unhandled Critical Error")
            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & ex.Source & " - " & ex.Message & vbNewLine & ex.StackTrace)
            Me.Shutdown()
        End Try
    End Sub

    Public Sub Shutdown()
        ' Errors from enumerating or stopping services are logged and the next tick is allowed to run.
        Try
            Dim cntsc As Integer = 0
            Dim scString As System.ServiceProcess.ServiceController()

            scString = System.ServiceProcess.ServiceController.GetServices()
            While cntsc < scString.Length
                ' Matches the installed service whose service name equals this ServiceName,
                ' ignoring case.
                If scString(cntsc).ServiceName.ToUpper() = Me.ServiceName.ToUpper() Then
                    scString(cntsc).Stop()
                End If
                cntsc = cntsc + 1
            End While

            scString = Nothing
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Service could not be stopped")
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & ex.Source & " - " & ex.Message & vbNewLine & ex.StackTrace)
            blnProcessing = False
            Timer1.Enabled = True
        End Try
    End Sub

    Public Sub CheckForProcessing()

        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking size of log file")
        Logging.Check_LogFile(strDebugLogFileName, intMaxFileSize)

        If Not blnCriticalError Then
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking Correspondence")
            ' CheckCorrespondence returns early after a load failure, and the heartbeat below is
            ' still written in that case.
            Me.CheckCorrespondence()

            'update date stamp
            UpdateDTStamp(2)

        Else

            ' Release the request so computer can shut down without waiting 
            ' for service to complete request. An exception message 
            ' has already been logged.
            blnProcessing = False

        End If
    End Sub

    Public Sub CheckCorrespondence()

        Dim ds As New DataSet
        Dim dsAttachments As New DataSet

        Dim intRows As Integer = 0
        Dim intRow As Integer = 0
        Dim intRowAttachments As Integer = 0
        Dim strCorrespondenceID As String = String.Empty
        Dim intActionID As Integer = 0
        Dim intNumAttachments As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim email As Quiksoft.EasyMail.SMTP.EmailMessage
        Dim blnSendSuccess As Boolean = True
        Dim blnSendMail As Boolean = True
        Dim strAttachFileSafeName As String = String.Empty
        Dim strAttachFileName As String = String.Empty
        Dim strAttachmentTempFolder As String = String.Empty
        Dim blnProcessAttachments As Boolean = False
        Dim strCorrespondenceSubject As String = String.Empty
        Dim strCorrespondenceBody As String = String.Empty
        Dim strCorrespondenceMailFrom As String = String.Empty
        Dim strCorrespondenceMailTo As String = String.Empty
        Dim strCorrespondenceMailCc As String = String.Empty
        Dim strCorrespondenceMailBcc As String = String.Empty
        Dim recipient As Quiksoft.EasyMail.SMTP.Recipient
        Dim MailOut As MailOutUtils = New MailOutUtils
        Dim Utils As utils1 = New utils1

        blnCriticalError = False
        MailOut.LogFile = strDebugLogFileName
        MailOut.SettingCodes = MailOutSettingCodes.CRM
        dsAttachments.Clear()
        Dim sql As String = ""
        ' Rows are processed oldest first by DateEntered. Only rows still flagged SendMail = 1
        ' with ActionID 1, 3 or 4 are loaded, and each is set to 0 once handled so it is not
        ' loaded again.
        sql = "SELECT CorrespondenceID, ActionID, Subject, Message, MailFrom, MailTo, MailCc, MailBcc, SendMail FROM tbl_VCRMCorrespondence WHERE SendMail = 1 AND ActionID IN (1,3,4) ORDER BY DateEntered"
        Try
            Dim SqlGetDataSet As New SqlDatabase(Me.strConnect)
            ds = SqlGetDataSet.ExecuteDataSet(CommandType.Text, sql)

            SqlGetDataSet = Nothing
        Catch ex As Exception
            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Correspondence: " & ex.Source & " - " & ex.Message)
            blnCriticalError = True
            Return
        End Try

        intRows = 0
        intRows = ds.Tables(0).Rows.Count
        AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Number Of Correspondence Items To Process: " & intRows.ToString)

        'set license key
        Quiksoft.EasyMail.SMTP.License.Key = "YOUR-EASYMAIL-SMTP-LICENSE-KEY"
        email = New Quiksoft.EasyMail.SMTP.EmailMessage
        recipient = New Quiksoft.EasyMail.SMTP.Recipient
        blnSendSuccess = True
        blnSendMail = True

        ' Any exception inside the loop ends the whole batch. Remaining rows keep SendMail = 1,
        ' and blnCriticalError makes the next tick stop the service.
        Try
            For intRow = 0 To intRows - 1

                ' One EmailMessage is reused for every row, so recipients, body parts and
                ' attachments must be cleared here or the previous item's would go out again.
                email.Reset()
                email.Recipients.Clear()
                email.BodyParts.Clear()
                blnProcessAttachments = False
                blnSendSuccess = True


                'get the correspondence id
                strCorrespondenceID = CType(ds.Tables(0).Rows(intRow)("CorrespondenceID"), Guid).ToString
                ' CorrespondenceID is read as a Guid, so the column must hold uniqueidentifier
                ' values. Its string form is what the attachment queries and the flag update bind
                ' as a parameter.
                intActionID = CInt(ds.Tables(0).Rows(intRow)("ActionID"))
                'get attachments for this correspondence
                dsAttachments = Me.GetAttachmentDetails(strCorrespondenceID)
                ' When GetAttachmentDetails failed, it returns a DataSet with no tables, and
                ' Tables(0) here throws into the outer catch.
                intNumAttachments = dsAttachments.Tables(0).Rows.Count

                ' Initialise the Attachments collection 
                email.Attachments.Clear() 'empty collection to start

                ' ActionID 3 and 4 rows are selected but skip both ActionID = 1 blocks. Nothing is
                ' sent for them, yet blnSendSuccess stays True and their SendMail flag is cleared
                ' below.
                If intActionID = 1 Then   'Send Email
                    If intNumAttachments <> 0 Then
                        blnProcessAttachments = True
                        ' Each item with attachments gets its own folder, named by a new GUID
                        ' under the temp folder, so files from different items cannot collide. The
                        ' folder is removed recursively once the item is done.
                        strAttachmentTempFolder = strTempFolder & System.Guid.NewGuid.ToString
                        Try
                            System.IO.Directory.CreateDirectory(strAttachmentTempFolder)
                        Catch ex As Exception
                            blnProcessAttachments = False
                            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Igonoring all attachments: " & ex.Message.ToString)
                        End Try
                        If blnProcessAttachments Then
                            For intRowAttachments = 0 To intNumAttachments - 1
                                ' Attachment rows with a NULL SeqNum are skipped.
                                If Not IsDBNull(dsAttachments.Tables(0).Rows(intRowAttachments)("SeqNum")) Then
                                    intSeqNum = CInt(dsAttachments.Tables(0).Rows(intRowAttachments)("SeqNum"))
                                    'get the attachment itself and add it to the email object
                                    'ensure that the code below is not executed if an error occurs in i.e. the file was deleted by a dodgy virus scanner
                                    GetAttachmentFromDB(strAttachmentTempFolder, strCorrespondenceID, intSeqNum, strAttachFileSafeName, strAttachFileName)
                                    ' Both names are "" when the attachment row was missing, empty
                                    ' or failed to load. Such attachments are left out rather than
                                    ' failing the item.
                                    If (strAttachFileSafeName <> "") And (strAttachFileName <> "") Then
                                        ' Add attachment to Attachments Collection
                                        email.Attachments.Add(strAttachFileSafeName, strAttachFileName)

                                    End If
                                End If
                            Next
                        End If


                    End If
                End If

                If intActionID = 1 Then   'Send Email

                    ' An item is only sent when subject, body and DefaultMailFrom are all
                    ' non-empty. Otherwise no mail goes out, but the SendMail flag is still
                    ' cleared.
                    If Not IsDBNull(ds.Tables(0).Rows(intRow)("Subject")) Then
                        strCorrespondenceSubject = CStr(ds.Tables(0).Rows(intRow)("Subject"))
                    Else
                        strCorrespondenceSubject = ""
                    End If

                    If Not IsDBNull(ds.Tables(0).Rows(intRow)("Message")) Then
                        strCorrespondenceBody = CStr(ds.Tables(0).Rows(intRow)("Message"))
                    Else
                        strCorrespondenceBody = ""
                    End If


                    'get the senders email address - first the person who is sending it - if not provided, then use the "master" email account as the sending address
                    If (strCorrespondenceSubject <> "") And (strCorrespondenceBody <> "") And (Me.strDefaultMailFrom <> "") Then
                        email.From.Email = MailOut.DecodeEmailAddress(Me.strDefaultMailFrom, False)
                        email.From.Name = Me.GetEmailFromName("", Me.strDefaultMailFrom)

                        ' The default sender is set first and replaced only when the row's
                        ' MailFrom is neither NULL nor empty.
                        If Not IsDBNull(ds.Tables(0).Rows(intRow)("MailFrom")) Then
                            strCorrespondenceMailFrom = CStr(ds.Tables(0).Rows(intRow)("MailFrom"))
                            If strCorrespondenceMailFrom <> "" Then
                                email.From.Email = MailOut.DecodeEmailAddress(strCorrespondenceMailFrom, False)
                                email.From.Name = Me.GetEmailFromName("", strCorrespondenceMailFrom)
                            End If
                        End If

                        If Not IsDBNull(ds.Tables(0).Rows(intRow)("MailTo")) Then
                            strCorrespondenceMailTo = CStr(ds.Tables(0).Rows(intRow)("MailTo"))
                        Else
                            strCorrespondenceMailTo = ""
                        End If

                        If Not IsDBNull(ds.Tables(0).Rows(intRow)("MailCc")) Then
                            strCorrespondenceMailCc = CStr(ds.Tables(0).Rows(intRow)("MailCc"))
                        Else
                            strCorrespondenceMailCc = ""
                        End If

                        If Not IsDBNull(ds.Tables(0).Rows(intRow)("MailBcc")) Then
                            strCorrespondenceMailBcc = CStr(ds.Tables(0).Rows(intRow)("MailBcc"))
                        Else
                            strCorrespondenceMailBcc = ""
                        End If

                        ''populate the email object with recipients
                        MailOut.AddRecipients(email, "", "", strLoggingBCCAddress)
                        ' The logging BCC address was added by the call above; this call adds the
                        ' item's own To, Cc and Bcc to the same message.
                        MailOut.AddRecipients(email, strCorrespondenceMailTo, strCorrespondenceMailCc, strCorrespondenceMailBcc)

                        'add subject
                        email.Subject = strCorrespondenceSubject

                        'need to determine if strMessage has any html characters
                        If Utils.HTMLCheck(strCorrespondenceBody) = False Then
                            ' Escaping runs before the line-break replacement so the inserted <br
                            ' /> tags are not escaped themselves. Only vbCr is replaced; the LF of
                            ' a CRLF pair stays and renders as whitespace in HTML.
                            strCorrespondenceBody = Replace(Utils.ConvertToSpecialChars(strCorrespondenceBody), vbCr, "<br />")
                        End If
                        email.BodyParts.Add(strCorrespondenceBody, Quiksoft.EasyMail.SMTP.BodyPartFormat.HTML)

                        ' intNumSMTPRetries here is the total number of attempts worked out in the
                        ' constructor.
                        blnSendSuccess = MailOut.SendEmailObject(email, strSMTPServers, intSMTPPort, intSMTPAuthenticationMode, strSMTPAccount, strSMTPPassword, intSMTPSSLTLS, blnSMTPStartTLS, blnSMTPLog, strSMTPLogFileName, strSMTPDateHeaderFormat, strSMTPDateHeaderTimeZone, intNumSMTPRetries, True)

                        If Not blnSendSuccess Then
                            'report the error
                            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Mail Delivery Error, CorrespondenceID: " & strCorrespondenceID & vbNewLine & MailOut.SendMailErrorMessage)
                            ' Set back to True so the item is still flagged as sent once the
                            ' failure is logged, and it is not loaded again on the next tick.
                            blnSendSuccess = True
                        End If


                    End If
                End If

                If intNumAttachments <> 0 Then
                    'delete the attachments from the temp folder
                    Try
                        ' Deletion errors are swallowed so a locked temp file does not end the
                        ' rest of the batch.
                        System.IO.Directory.Delete(strAttachmentTempFolder, True)
                    Catch ex As Exception
                        blnProcessAttachments = False
                    End Try
                End If

                ' Update SendMail flag AFTER sending the mail
                If blnSendSuccess Then Me.UpdateSendMailFlag(strCorrespondenceID)

            Next
        Catch ex As Exception
            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error Processing Correspondence: " & ex.Source & " - " & ex.Message)
            blnCriticalError = True
        End Try


        'clean up
        ds.Dispose()
        ds = Nothing
        dsAttachments.Dispose()
        dsAttachments = Nothing
        email = Nothing
    End Sub

    Public Function UpdateDTStamp(ByVal intServiceID As Integer) As Integer
        'define variable
        Dim sql As String = String.Empty
        Dim updates As Integer = 0

        AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> About To update Date / Time Stamp For Service ID: " & intServiceID.ToString)

        updates = 0
        ' Service ID 1 is the MailIn stamp and 2 the MailOut stamp. Any other value builds no SQL
        ' and returns 0 without touching the database.
        Select Case intServiceID
            Case 1 'the MailIn stamp
                ' The "/" and "tt" in Format follow the thread culture set by ChangeCulture.
                ' Because hh is the 12-hour clock, only the AM/PM designator separates morning
                ' from afternoon, as in 02:05:07 PM.
                sql = "UPDATE tbl_VCRMServiceState SET VelveRexMailIn = '" & Format(Now, "yyyy/MM/dd hh:mm:ss tt") & "' WHERE RecID = 1"
            Case 2 'the MailOut stamp
                sql = "UPDATE tbl_VCRMServiceState SET BriteLio = '" & Format(Now, "yyyy/MM/dd hh:mm:ss tt") & "' WHERE RecID = 1"
        End Select

        If sql <> "" Then
            Try
                Dim SQLSetRecord As New SqlDatabase(Me.strConnect)
                updates = SQLSetRecord.ExecuteNonQuery(System.Data.CommandType.Text, sql)
                SQLSetRecord = Nothing
            Catch ex As Exception
                AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to update Service Date/Time Stamp: " & ex.Source & " - " & ex.Message)
                blnCriticalError = True
            End Try
        End If

        Return updates

    End Function

    ''' <summary>
    ''' Only values that start with [CRMUSERNAME] are changed. With strOwnerFullName empty, the text
    ''' between the first "[" and "]" after the token is used. For example, "[CRMUSERNAME][Sales
    ''' Desk]" becomes " [Sales Desk]", trimmed to "[Sales Desk]", giving start 1, end 12, length 12
    ''' - 2 = 10 and the result "Sales Desk". No brackets gives "". Any other value is returned
    ''' unchanged.
    ''' </summary>
    Public Function GetEmailFromName(ByVal strOwnerFullName As String, ByVal strRecordTypeDisplayName As String) As String
        Dim intStart As Integer = 0
        Dim intEnd As Integer = 0
        Dim strFromName As String = strRecordTypeDisplayName

        Try
            If Microsoft.VisualBasic.Left(strRecordTypeDisplayName, 13) = "[CRMUSERNAME]" Then
                strRecordTypeDisplayName = Replace(strRecordTypeDisplayName, "[CRMUSERNAME]", " ")
                If Trim(strOwnerFullName) = "" Then
                    strRecordTypeDisplayName = Trim(strRecordTypeDisplayName)
                    intStart = InStr(strRecordTypeDisplayName, "[")
                    intEnd = InStr(intStart + 1, strRecordTypeDisplayName, "]")
                    If (intStart <> 0) And (intEnd <> 0) Then
                        ' Turns the "]" position into the length of the text between the brackets.
                        ' The "]" is only looked for after the "[", so the length is never negative.
                        intEnd = (intEnd) - (intStart + 1)
                        strFromName = Trim(Mid(strRecordTypeDisplayName, intStart + 1, intEnd))
                    Else
                        strFromName = ""
                    End If
                Else
                    strFromName = strOwnerFullName
                End If
            Else
                strFromName = strRecordTypeDisplayName
            End If
        Catch ex As Exception
            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> GetEmailFromName generated an error: " & ex.Source & " - " & ex.Message)
            blnCriticalError = True
        End Try
        Return strFromName

    End Function

    Public Function GetAttachmentDetails(ByVal strCorrespondenceID As String) As DataSet
        'define variables
        Dim ds As New DataSet
        Dim sql As String = String.Empty

        sql = "SELECT SeqNum FROM tbl_VCRMCorrespondenceAttachments WHERE CorrespondenceID = @CorrespondenceID"

        Try
            Dim SqlGetDataSet As New SqlDatabase(Me.strConnect)
            Dim cmd As DbCommand = SqlGetDataSet.GetSqlStringCommand(sql)
            SqlGetDataSet.AddInParameter(cmd, "@CorrespondenceID", DbType.String, strCorrespondenceID)
            ds = SqlGetDataSet.ExecuteDataSet(cmd)
            SqlGetDataSet = Nothing
        Catch ex As Exception
            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Attachment DataSet: " & ex.Source & " - " & ex.Message)
            blnCriticalError = True
        End Try
        Return ds

    End Function

    ''' <summary>
    ''' Returns True only when at least one row was updated. Failures are logged and set
    ''' blnCriticalError.
    ''' </summary>
    Public Function UpdateSendMailFlag(ByVal strCorrespondenceID As String) As Boolean

        Dim intRowsAffected As Integer = 0
        Dim blnSuccess As Boolean = False
        Dim sql As String = "UPDATE tbl_VCRMCorrespondence SET SendMail = 0 WHERE CorrespondenceID = @CorrespondenceID"

        Try
            Dim SqlSetRecord As New SqlDatabase(Me.strConnect)
            Dim cmd As DbCommand = SqlSetRecord.GetSqlStringCommand(sql)
            SqlSetRecord.AddInParameter(cmd, "@CorrespondenceID", DbType.String, strCorrespondenceID)
            intRowsAffected = SqlSetRecord.ExecuteNonQuery(cmd)
            SqlSetRecord = Nothing
        Catch ex As Exception
            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to set Send Mail flag for correspondence item: " & strCorrespondenceID & " " & ex.Source & " - " & ex.Message)
            blnCriticalError = True
        End Try

        If intRowsAffected > 0 Then blnSuccess = True
        Return blnSuccess
    End Function

    ''' <summary>
    ''' Writes the attachment's bytes to a file in strTempAttachFolder and returns its path in
    ''' strSafeFileName and the stored name in strFileName. Both are "" when no row matches.
    ''' </summary>
    Public Sub GetAttachmentFromDB(ByVal strTempAttachFolder As String, ByVal strCorrespondenceID As String, ByVal intSeqNum As Integer, ByRef strSafeFileName As String, ByRef strFileName As String)
        'declare variables
        Dim strExtension As String = String.Empty
        Dim sql As String = String.Empty
        Dim blockSize As Long 'this is going to be size of the data that is returned from our call to ExecuteReader
        Dim fs As System.IO.FileStream 'this is the file stream that we are going to instantiate
        Dim bw As System.IO.BinaryWriter 'this is going to be the file writer
        Dim byteArray As Byte()
        strExtension = ""
        strFileName = ""
        strSafeFileName = ""
        ' The FileSize > 0 filter means an empty attachment returns no row, leaving both names ""
        ' so the caller skips it.
        sql = "SELECT FileName, FileObject FROM tbl_VCRMCorrespondenceAttachments WHERE CorrespondenceID = @CorrespondenceID AND SeqNum = @SeqNum AND FileSize > 0"
        Try
            Dim SqlGetReader As New SqlDatabase(Me.strConnect)
            Dim cmd As DbCommand = SqlGetReader.GetSqlStringCommand(sql)
            SqlGetReader.AddInParameter(cmd, "@CorrespondenceID", DbType.String, strCorrespondenceID)
            SqlGetReader.AddInParameter(cmd, "@SeqNum", DbType.Int32, intSeqNum)
            Dim rdrData As SqlDataReader
            rdrData = CType(SqlGetReader.ExecuteReader(cmd), SqlDataReader)
            Try

                Do While rdrData.Read
                    strFileName = rdrData.GetString(0)
                    strExtension = ".tmp"
                    ' Each file is written as CRM_<CorrespondenceID>_<SeqNum>.tmp, so SeqNum 2 gives
                    ' CRM_<id>_2.tmp. The stored FileName is returned separately in strFileName.
                    strSafeFileName = "CRM_" & strCorrespondenceID & "_" & intSeqNum.ToString & strExtension

                    ' the safe file name becomes the full path to the file we are writing
                    strSafeFileName = strTempAttachFolder & "\" & strSafeFileName

                    fs = New System.IO.FileStream(strSafeFileName, FileMode.OpenOrCreate, FileAccess.Write) 'create a filestream instance for the file we are going to write to
                    Try

                        bw = New System.IO.BinaryWriter(fs) 'instantiate a binarywriter instance. use the filestream instance we created in the last line as the parameter

                        ' With a Nothing buffer, GetBytes reads no data and returns the full length of the
                        ' FileObject value, which sizes the array below.
                        blockSize = rdrData.GetBytes(rdrData.GetOrdinal("FileObject"), 0, Nothing, 0, 0) ' get the size of the current data
                        ' VB array bounds are upper bounds, so this allocates blockSize + 1 bytes while
                        ' only blockSize are read and written. For example, a 1000-byte file gives a
                        ' 1001-element array and a 1000-byte write.
                        byteArray = New Byte(CInt(blockSize)) {} 'instantiate an array of bytes to hold the data that we will get from the DataStream in the next line of code

                        rdrData.GetBytes(rdrData.GetOrdinal("FileObject"), 0, byteArray, 0, CInt(blockSize)) ' call GetBytes, passing the array to hold the data in datastream

                        bw.Write(byteArray, 0, CInt(blockSize)) ' write to file the number of bytes that we just read from the Datastream

                        bw.Flush() ' flush the buffer
                    Finally
                        If bw IsNot Nothing Then bw.Close() ' close the file
                        fs.Close() ' Once the file is written and closed, you can move on to the next record
                    End Try
                Loop
            Finally
                rdrData.Close()
            End Try
            rdrData = Nothing
            SqlGetReader = Nothing

        Catch ex As Exception
            ' Clearing both names on failure makes the caller leave this attachment out while the
            ' message itself is still sent.
            strFileName = ""
            strSafeFileName = ""
            AlreRen.belroLor.Library.Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to retrieve attachment from database: " & ex.Source & " - " & ex.Message)
        End Try
    End Sub

    Public Function ChangeCulture(ByVal strCulture As String) As Boolean
        If strCulture <> "" Then
            strCultureError = ""
            Try
                ' The False argument ignores user overrides of the culture settings. An empty name
                ' leaves the thread culture as it is, and the function returns True even when the
                ' name is rejected; the error only goes to strCultureError.
                Thread.CurrentThread.CurrentCulture = New CultureInfo(strCulture, False)
                Thread.CurrentThread.CurrentUICulture = New CultureInfo(strCulture, False)
            Catch ex As Exception
                strCultureError = ex.Source & " - " & ex.Message & " - " & ex.StackTrace
            End Try
        End If

        Return True
    End Function

    Public Function GetXMLConnectionString(ByVal strCSXMLFile As String) As String
        ' **************************************************************************************
        '
        '    Name: GetXMLConnectionString
        '    Type: Public Function
        ' Purpose: Retrieve the SQLServerConnectionString from an XML file
        '
        '  Inputs: strCSXMLFile
        ' Outputs: SQLServerConnectionString or Empty String
        '
        ' **************************************************************************************

        Dim strConnectionString As String = String.Empty

        ' Set the path to the full path - concatenate if def folder is missing
        If InStr(strCSXMLFile, "\", CompareMethod.Text) = 0 Then
            ' A bare file name with no "\" is resolved against the application base directory, so
            ' cs.xml becomes <base>\cs.xml.
            Dim fullPath As String = AppDomain.CurrentDomain.BaseDirectory

            If Len(fullPath) <> 0 Then
                If Mid(fullPath, Len(fullPath), 1) <> "\" Then
                    fullPath += "\"
                End If
            End If
            strCSXMLFile = fullPath + strCSXMLFile
        End If

        ' Create an XML Document object
        Dim xmlDoc As New XmlDocument
        ' With no resolver, external DTDs and entities referenced by the file are not fetched.
        xmlDoc.XmlResolver = Nothing

        Try
            ' Load XMLDocument
            xmlDoc.Load(strCSXMLFile)

            ' Only the first connectionStrings element is read. If it is missing, the next line
            ' throws and the catch returns "".
            Dim xmlConnectionStrings As XmlNode = xmlDoc.GetElementsByTagName("connectionStrings").Item(0)

            ' Create the node list
            Dim xmlNodeListDSNs As XmlNodeList = xmlConnectionStrings.ChildNodes

            ' Set up string variables
            Dim strCSName As String = String.Empty
            Dim strCS As String = String.Empty

            ' For every connection string (we should be able to select only the required one)
            For Each xnl As XmlNode In xmlNodeListDSNs
                strCSName = String.Empty
                strCS = String.Empty

                If xnl.Attributes IsNot Nothing Then
                    For Each xmlAtrrb As XmlAttribute In xnl.Attributes
                        If (0 = String.Compare(xmlAtrrb.Name, "name")) Then
                            strCSName = xmlAtrrb.InnerXml.ToString
                        End If
                        If (0 = String.Compare(xmlAtrrb.Name, "connectionString")) Then
                            strCS = xmlAtrrb.Value
                        End If
                    Next
                End If

                ' Extract the required connection string
                If strCSName.ToLower() = "sqlserverconnectionstring" Then
                    ' The name match ignores case, but attribute names must be exactly "name" and
                    ' "connectionString". When several entries match, the last one wins.
                    strConnectionString = strCS
                End If
            Next

        Catch ex As Exception
            ' The log is not open yet when New calls this, so New writes the error once it is.
            strConnectionStringError = ex.Source & " - " & ex.Message
        End Try

        ' Release the object reference
        xmlDoc = Nothing

        Return strConnectionString
    End Function

#End Region

End Class
