' Runs as a Windows service that, on each timer tick, turns due call schedules into new calls,
' activates dormant calls and tasks once their entry time has passed, and records a heartbeat time
' in tbl_ServiceState. The constructor resolves the connection string, global settings, culture
' and log file. OnStart sizes the timer, and Timer1_Elapsed runs Process_ScheduledCalls,
' Process_DormantCalls and Process_DormantTasks in that order under the blnProcessing flag.
' Process_ScheduledCalls computes each schedule's next date with the Calculate_*_NextDate helpers
' and calls Log_Call, which copies a call template into a new call, writes audit entries and
' attaches the template's forms, assets, sheets and tasks. Tasks whose logged time lies in the
' future are stored with status 9 through ChangeTaskLoggedDate and later moved to status 3 by
' Process_DormantTasks.
Imports System.Threading
Imports System.Globalization
Imports System.Data.Common
Imports System.ServiceProcess
Imports System.Timers
Imports System.IO
Imports System.Xml
Imports System.Reflection
Imports Microsoft.Win32
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' State is filled in two stages. The constructor reads configuration, global settings and culture.
''' OnStart copies the numeric settings, with defaults, into the int fields used during processing.
''' The processing methods then read those fields on every timer pass, so the constructor and
''' OnStart must have run before any pass.
''' </summary>
Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Scratch SQL text shared by several methods. Process_ScheduledCalls builds both of its
    ''' DbCommand objects from it before it calls Log_Call, so later overwrites by
    ''' Get_CallTemplateTasks, Get_RecordTemplateForms and AddFormToRecord do not change those
    ''' commands.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Resolved once in the constructor from the XML file, then the DSN app setting, then the
    ''' registry. If it is still empty, Timer1_Elapsed skips all processing on every pass.
    ''' </summary>
    Dim strConnect As String = String.Empty
    ''' <summary>
    ''' Set in OnStart, 0 when the setting is not numeric. It is written into new calls, tasks and
    ''' audit entries, and CopyActionAttachments uses it as the exponent of the replication bit
    ''' mask.
    ''' </summary>
    Dim intSiteID As Integer = 0
    ''' <summary>
    ''' Set in OnStart, 1 when the setting is not numeric. It is passed to mail text parsing, sheet
    ''' creation and date display formatting. MinsToTime also reads it to choose the 12-hour clock.
    ''' </summary>
    Dim intRegionID As Integer = 0
    Dim strTempFolder As String = String.Empty
    Dim strRegistryKeyName As String = String.Empty
    Dim strCustomServiceName As String = String.Empty
    ''' <summary>
    ''' Optional path to an XML file with a connectionStrings section. A bare file name is resolved
    ''' against the executable's folder by GetXMLConnectionString.
    ''' </summary>
    Dim strConnectionStringXML As String = String.Empty
    Dim strCulture As String = String.Empty
    ''' <summary>
    ''' Holds the exception text when ChangeCulture cannot apply the configured culture. It stays
    ''' empty on success or when no culture is configured, and it is written to the startup log.
    ''' </summary>
    Dim strCultureError As String = String.Empty
    ''' <summary>
    ''' Date pattern that the constructor hands to DBTools.DBDateFormat. It defaults to yyyy/MM/dd
    ''' HH:mm:ss when the app setting is missing or blank.
    ''' </summary>
    Dim strAppDBDateFormat As String = String.Empty
    ''' <summary>
    ''' Full path of the debug log in the temp folder. The constructor rotates it at startup, and
    ''' Logging.Check_LogFile checks its size against intMaxFileSize on each pass.
    ''' </summary>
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
    ''' <summary>
    ''' Size limit passed to Logging.Check_LogFile on each pass. OnStart sets it to 4096 when the
    ''' setting is not numeric or is zero or negative.
    ''' </summary>
    Dim intMaxFileSize As Integer = 0
    ''' <summary>
    ''' These detail objects are reused by every pass. Timer1_Elapsed assigns their ConnectionString
    ''' before processing, so Log_Call and the notification code depend on being reached through
    ''' that handler.
    ''' </summary>
    Dim oCallTemplateDetails As New CallTemplateDetails
    Dim oCallDetails As New CallDetails
    Dim oActionDetails As New ActionDetails
    Dim oTaskActionDetails As New TaskActionDetails
    Dim oMailUtil As New MailUtil
    Dim oQueueDetails As New QueueDetails
    Dim oSystemTools As New SystemTools
    ''' <summary>
    ''' Re-entrancy flag for Timer1_Elapsed. A tick that arrives while a pass is still running sees
    ''' True and does nothing.
    ''' </summary>
    Dim blnProcessing As Boolean = False

#Region " Component Designer generated code "

    ''' <summary>
    ''' Order matters here. The connection string must be known before the global settings load, the
    ''' temp folder comes from those settings, and the log file can only be rotated and created
    ''' after the temp folder is known.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Component Designer.
        InitializeComponent()

        ' AppSettingsReader.GetValue throws when a key is absent from the configuration file.
        ' Reads that are not wrapped in Try therefore need their key present.
        Dim reader = New System.Configuration.AppSettingsReader()

        ' Get the Registry Key Name to check for any custom settings
        strRegistryKeyName = reader.GetValue("RegistryKeyName", GetType(System.String))
        ' This read is outside any Try, so the RegistryKeyName key must exist in the configuration
        ' file or construction fails. An empty or whitespace value falls back to the built-in key
        ' path under HKEY_LOCAL_MACHINE.
        If strRegistryKeyName.Trim = "" Then
            strRegistryKeyName = "SOFTWARE\AlreRen\BelroLor"
        End If

        ' A missing CustomServiceName key is swallowed. A blank value keeps the name set in
        ' InitializeComponent. The name matters later because Timer1_Elapsed finds the installed
        ' service to stop by comparing against ServiceName.
        Try
            ' Set the service name to any custom (white label this) name
            strCustomServiceName = reader.GetValue("CustomServiceName", GetType(System.String))
            If strCustomServiceName.Trim <> "" Then
                ServiceName = strCustomServiceName
            End If
        Catch ex As System.Exception
        End Try

        ' A missing key leaves the path empty, and the XML step is skipped.
        Try
            ' Get path to the optional Connection String XML configuration file
            strConnectionStringXML = reader.GetValue("ConnectionStringXML", GetType(System.String))
        Catch ex As System.Exception
        End Try

        ' If we successfully retrieved a valid XML connection string config file path
        If strConnectionStringXML <> "" Then
            ' Get the connection string from the file, with path set in previous (current) step
            strConnect = GetXMLConnectionString(strConnectionStringXML)
        End If

        ' If we have not successfully retrieved the connection string yet, use the DSN setting from this services (pre 3.1.0 solution) 
        If strConnect = "" Then
            ' This fallback is not wrapped in Try. When the XML step yields nothing, the DSN key
            ' must exist in the configuration file, even if its value is blank.
            strConnect = reader.GetValue("DSN", GetType(System.String))
        End If

        ' If we have still failed to determined the connection string, use the one set in the HKLM regsistry configuration (default) path
        If strConnect = "" Then
            ' Last fallback: the DSN value under the registry key. If the key is missing,
            ' OpenSubKey returns Nothing and the resulting exception is caught, which leaves
            ' strConnect empty and disables processing in Timer1_Elapsed.
            Try
                Dim rkVSRS As RegistryKey = Registry.LocalMachine.OpenSubKey(strRegistryKeyName, False)
                strConnect = rkVSRS.GetValue("DSN")
                rkVSRS.Close()
            Catch ex As System.Exception
            End Try
        End If

        ' Retrieve the Global Settings
        oGlobalSettings.ConnectionString = strConnect
        ' Loads the shared global settings from the database with the resolved connection string.
        ' OnStart later reads refresh time, site, region, log size and service values from this
        ' object.
        oGlobalSettings.LoadGlobalSettings()

        strTempFolder = oGlobalSettings.TempFolder
        ' A trailing backslash is appended so file names can be concatenated directly onto the
        ' folder. An empty TempFolder leaves the log file name relative to the process's current
        ' directory.
        If Len(strTempFolder) <> 0 Then
            If Mid(strTempFolder, Len(strTempFolder), 1) <> "\" Then
                strTempFolder = strTempFolder & "\"
                IO.Directory.CreateDirectory(strTempFolder)
            End If
        End If

        ' Get a reference to the debug log file
        strDebugLogFileName = strTempFolder & "belroLorSchedulerLog.txt"

        ' Remove any existing backup copy of the log file
        If IO.File.Exists(strDebugLogFileName) Then
            ' One previous log is kept as .bak. The old .bak is deleted first because File.Move
            ' fails when the target exists. Cutting the last four characters turns
            ' BelroLorScheduler.txt into BelroLorScheduler.bak.
            If IO.File.Exists(Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak") Then
                IO.File.Delete(Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak")
            End If

            ' Backup the last log
            IO.File.Move(strDebugLogFileName, Left(strDebugLogFileName, Len(strDebugLogFileName) - 4) & ".bak")
        End If

        ' Get the culture for this instance of the service
        strCulture = ""
        Try
            ' A missing Culture key raises an exception, which is treated the same as a blank
            ' value: no culture change is made.
            strCulture = CStr(reader.GetValue("Culture", GetType(System.String))).Trim
        Catch ex As System.Exception
            strCulture = ""
        End Try

        ' Set the culture for this instance of the service
        ChangeCulture(strCulture)

        ' See if we need to get a custom DB date format
        strAppDBDateFormat = ""
        Try
            ' Same pattern as Culture: a missing or blank DBDateFormat key means the default
            ' pattern set just below is used.
            strAppDBDateFormat = CStr(reader.GetValue("DBDateFormat", GetType(System.String))).Trim
        Catch ex As System.Exception
            strAppDBDateFormat = ""
        End Try

        ' Set the default db date format if we do not have a custom format
        If strAppDBDateFormat = "" Then
            strAppDBDateFormat = "yyyy/MM/dd HH:mm:ss"
        End If

        ' Stored on the shared DBTools setting once at startup, before the timer is enabled, so
        ' every database write in the process sees the same pattern.
        DBTools.DBDateFormat = strAppDBDateFormat

        ' The log file is created only after the rotation above has moved any previous log aside.
        ' The first entries record the assembly version and any culture error text.
        Call Logging.CreateLogFile(strDebugLogFileName)
        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> ---- belroLorScheduler Version " & Version & " Starting ----")
        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Setting Culture " & strCultureError)

        reader = Nothing

    End Sub


    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Standard component disposal: the designer container is released only on an explicit dispose,
    ''' then the base ServiceBase cleanup runs.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()>
    Shared Sub Main()
        ' Process entry point. ServiceBase.Run hands the instances to the service control manager
        ' and blocks until they stop, so OnStart and OnStop are called by that manager and not
        ' from here.
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one user Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on thread-pool threads. That is why the handler sets
    ''' the culture itself and guards against overlap with blnProcessing. The designer sets a 60000
    ''' ms interval, which OnStart replaces.
    ''' </summary>
    Friend WithEvents Timer1 As System.Timers.Timer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Timer1 = New System.Timers.Timer()
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Timer1
        '
        Me.Timer1.Interval = 60000.0R
        '
        'Service1
        '
        Me.ServiceName = "BelroLorScheduler"
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    ''' <summary>
    ''' Shared across every instance in the process and filled by LoadGlobalSettings in the
    ''' constructor. All later reads of settings, system labels and call and task tag text go
    ''' through this object.
    ''' </summary>
    Private Shared oGlobalSettings As New GlobalSettings

#Region "Assembly Information Properties"

    ''' <summary>
    ''' Gets the assembly name.
    ''' </summary>
    ''' <value></value>
    ''' <returns>Assembly name.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AsmName() As String
        Get
            Return _
                System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Gets the fully qualified assembly name
    ''' </summary>
    ''' <value></value>
    ''' <returns>Fully qualified assembly name.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AsmFQName() As String
        Get
            Return _
                System.Reflection.Assembly.GetExecutingAssembly.GetName.FullName.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Gets the code base. In simple terms, this indicates the path to the assembly from which the class was loaded from.
    ''' For example, if the assembly was downloaded from a web site, the code base would be a URL scheme.
    ''' </summary>
    ''' <value></value>
    ''' <returns>Assembly full qualified name.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CodeBase() As String
        Get
            Return _
                System.Reflection.Assembly.GetExecutingAssembly.CodeBase
        End Get
    End Property

    Public ReadOnly Property Copyright() As String
        Get
            ' Index 0 is read without a length check, so the assembly must carry an
            ' AssemblyCopyright attribute. Company, Description, Product and Title below follow
            ' the same pattern and the same requirement.
            Dim t As Type = _
                 GetType(System.Reflection.AssemblyCopyrightAttribute)
            Dim o() As Object = _
                System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(t, False)
            Dim a As AssemblyCopyrightAttribute = _
                CType(o(0), System.Reflection.AssemblyCopyrightAttribute)
            Return a.Copyright
        End Get
    End Property

    Public ReadOnly Property Company() As String
        Get
            Dim t As Type = _
                GetType(System.Reflection.AssemblyCompanyAttribute)
            Dim o() As Object = _
                System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(t, False)
            Dim a As AssemblyCompanyAttribute = _
                CType(o(0), System.Reflection.AssemblyCompanyAttribute)
            Return a.Company
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Dim t As Type = _
                GetType(System.Reflection.AssemblyDescriptionAttribute)
            Dim o() As Object = _
                System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(t, False)
            Dim a As AssemblyDescriptionAttribute = _
                CType(o(0), System.Reflection.AssemblyDescriptionAttribute)
            Return a.Description
        End Get
    End Property

    Public ReadOnly Property Product() As String
        Get
            Dim t As Type = _
                GetType(System.Reflection.AssemblyProductAttribute)
            Dim o() As Object = _
                System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(t, False)
            Dim a As AssemblyProductAttribute = _
                 CType(o(0), System.Reflection.AssemblyProductAttribute)
            Return a.Product
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Dim t As Type = _
                GetType(System.Reflection.AssemblyTitleAttribute)
            Dim o() As Object = _
                System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(t, False)
            Dim a As AssemblyTitleAttribute = _
                 CType(o(0), System.Reflection.AssemblyTitleAttribute)
            Return a.Title
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            ' Version returns the four-part assembly version string. It is written into the
            ' startup line of the debug log.
            Return _
                System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString()
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Converts the loaded global settings into validated working values and starts the timer. Each
    ''' numeric setting is checked with IsNumeric and gets a default when the check fails, so a bad
    ''' setting never stops the service from starting.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        Dim intRefresh As Integer = 0

        ' Determine the refresh (scan) time for the service
        If IsNumeric(oGlobalSettings.ServiceRefresh) Then
            ' Example: a ServiceRefresh of 30 gives a 30-second scan. A non-numeric value falls
            ' back to 60 seconds.
            intRefresh = oGlobalSettings.ServiceRefresh
        Else
            intRefresh = 60
        End If
        ' Floor of 5 seconds. A setting of 2 becomes 5, which the multiplication below turns into
        ' 5000 ms.
        If intRefresh < 5 Then
            intRefresh = 5
        End If

        ' Determine the SiteID, if its present and settomg valid numeric, use it... if not, default to the master Site, if its not present and set tp a valid numeric, use it
        If IsNumeric(oGlobalSettings.SiteID) Then
            ' A non-numeric SiteID falls back to 0, which then appears in new records and gives a
            ' replication mask of 2^0 = 1 in CopyActionAttachments.
            intSiteID = oGlobalSettings.SiteID
        Else
            intSiteID = 0
        End If

        ' Determine the regionID, if its present and settomg valid numeric, use it... if not, default toEnglish - United States
        If IsNumeric(oGlobalSettings.Region) Then
            intRegionID = oGlobalSettings.Region
        Else
            intRegionID = 1
        End If

        ' Determine the max log file size (once every 24hours)
        If IsNumeric(oGlobalSettings.MaxLogFileSize) Then
            ' Zero or negative values are treated like a missing setting and replaced by 4096.
            intMaxFileSize = oGlobalSettings.MaxLogFileSize
            If intMaxFileSize <= 0 Then
                intMaxFileSize = 4096
            End If
        Else
            intMaxFileSize = 4096
        End If

        ' Retrieve the proxy server settings
        strProxyURL = oGlobalSettings.ProxyURL
        strProxyPort = oGlobalSettings.ProxyPort
        strProxyUserName = oGlobalSettings.ProxyUsername
        strProxyPassword = oGlobalSettings.ProxyPassword
        strProxyDomain = oGlobalSettings.ProxyDomain

        ' Retrieve the util service settings
        strSysServiceURL = oGlobalSettings.SysServiceURL
        strSysServiceUserName = oGlobalSettings.SysServiceUserName
        strSysServicePassword = oGlobalSettings.SysServicePassword
        strSysServiceDomain = oGlobalSettings.SysServiceDomain
        If IsNumeric(oGlobalSettings.SysServiceTimeout) Then
            ' Kept in milliseconds. Values come straight from the setting, with 5000 used only
            ' when the setting is not numeric.
            intSysServiceTimeout = oGlobalSettings.SysServiceTimeout
        Else
            intSysServiceTimeout = 5000 ' 5 seconds
        End If

        ' Convert the Global interval (seconds) setting to an actual system required milliseconds value
        intRefresh = intRefresh * 1000

        ' The interval is in milliseconds. With the default of 60 seconds the timer fires every
        ' 60000 ms. Enabling the timer only after all fields are set means the first pass sees
        ' complete values.
        Timer1.Interval = intRefresh
        Timer1.Enabled = True

        ' Cleared so that a restart after an aborted pass does not leave processing blocked.
        blnProcessing = False

    End Sub

    ''' <summary>
    ''' Disabling the timer stops further ticks, but a pass already running inside Timer1_Elapsed is
    ''' not interrupted by this method.
    ''' </summary>
    Protected Overrides Sub OnStop()
        Timer1.Enabled = False

        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> ---- belroLorScheduler Stopping ----")

        blnProcessing = False

    End Sub

    ''' <summary>
    ''' One scan pass. It rotates the log if it is too large, assigns the connection string to the
    ''' shared detail objects, then runs scheduled calls before dormant calls and dormant tasks.
    ''' Process_ScheduledCalls has no Try of its own, so its exceptions, including those from
    ''' Log_Call outside the inner Try blocks, end up in the Catch here.
    ''' </summary>
    Private Sub Timer1_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed

        ' Set the culture for this thread
        ChangeCulture(strCulture)

        Try

            ' This is primarily to test that connecting back to the MS SQL Server is ok (the DSN is correct) and that we can connect to the server
            ' this is needed since sometimes after restarting the host servers running this service, the service experiences a delay in connecting 
            ' to the SQL Server DSN (MDAC Bug, of sorts).

            If Not blnProcessing Then

                ' Set before any work and cleared only after all three processing methods return,
                ' so a slow pass absorbs the ticks that fire meanwhile.
                blnProcessing = True

                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking size of log file")
                ' Runs before any database work, so the log can be trimmed or rotated even when
                ' the connection string is empty.
                Call Logging.Check_LogFile(strDebugLogFileName, intMaxFileSize)

                If strConnect <> "" Then

                    ' These objects are shared with Log_Call and CreateTaskNotification, which do
                    ' not set their connection strings themselves. This assignment must come
                    ' before the processing calls.
                    oQueueDetails.ConnectionString = strConnect
                    oCallDetails.ConnectionString = strConnect
                    oCallTemplateDetails.ConnectionString = strConnect
                    oMailUtil.ConnectionString = strConnect
                    oActionDetails.ConnectionString = strConnect
                    oTaskActionDetails.ConnectionString = strConnect

                    ' Scheduled calls run first, so tasks that Log_Call creates with status 9 are
                    ' already saved when Process_DormantTasks scans. Those with an entry time
                    ' already reached can be activated in the same pass.
                    Call Process_ScheduledCalls()
                    Call Process_DormantCalls()
                    Call Process_DormantTasks()

                End If

                blnProcessing = False

            End If

        Catch ex As Exception
            ' The timer is disabled first so no new pass starts while the service stops itself.
            ' The flag is not cleared here, which keeps a tick already queued from running again.
            Timer1.Enabled = False
            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Service Stopping - Unhandled Critical Error")
            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & ex.Source & " - " & ex.Message & Chr(13) & Chr(10) & ex.StackTrace)

            Try
                Dim i As Integer = 0
                Dim ctls As ServiceProcess.ServiceController() = Nothing

                ' The match is the installed service's name against ServiceName. Errors while
                ' stopping are ignored; the timer stays disabled either way.
                ctls = ServiceController.GetServices()
                For i = 0 To ctls.Length - 1
                    If ctls(i).ServiceName.ToUpper = Me.ServiceName.ToUpper Then
                        ctls(i).Stop()
                    End If
                Next
                ctls = Nothing
            Catch ex_sc As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Finds calls with status 8 whose DateEntered has been reached, moves each to status 1 and
    ''' writes an audit entry with the two status titles. Errors stop the loop and are logged. The
    ''' heartbeat update after the Try still runs.
    ''' </summary>
    Public Sub Process_DormantCalls()
        Dim iRec As Integer = 0
        Dim strNowFormatted As String = String.Empty
        Dim strNote As String = String.Empty
        Dim intCallID As Integer = 0
        Dim i As Integer = 0
        Dim intLogResult As Integer = 0
        Dim intActionType As Integer = 0
        Dim ds1 As New DataSet

        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking For Dormant Calls")

        ' Current time in ISO-like form for the SQL text. DATEDIFF in minutes from now to
        ' DateEntered that is zero or negative selects rows entered at or before the current
        ' minute.
        strNowFormatted = Format(Now, "yyyy-MM-dd HH:mm:ss")

        Try
            strSQL = "SELECT CallID FROM tbl_Calls WHERE ((DateDiff([Minute], '" & strNowFormatted & "', DateEntered) <= 0) AND CallStatusID = 8) ORDER BY CallID"

            Dim oDB As New SqlDatabase(strConnect)

            ds1 = oDB.ExecuteDataSet(CommandType.Text, strSQL)

            ' The first result table is renamed so the rest of the method can address it as
            ' DormantCalls.
            ds1.Tables(0).TableName = "DormantCalls"

            iRec = ds1.Tables("DormantCalls").Rows.Count

            For i = 0 To iRec - 1
                ' A null CallID becomes 0, and the check below skips such rows.
                If IsDBNull(ds1.Tables("DormantCalls").Rows(i).Item("CallID")) = False Then
                    intCallID = ds1.Tables("DormantCalls").Rows(i).Item("CallID")
                Else
                    intCallID = 0
                End If

                If intCallID <> 0 Then

                    Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Processing Call (Call Id: " & intCallID.ToString & ")")

                    ' This local declaration shadows the class field of the same name.
                    ' Dormant-call processing therefore never disturbs the shared object that
                    ' Log_Call fills.
                    Dim oCallDetails As New CallDetails
                    oCallDetails.ConnectionString = strConnect

                    oCallDetails.CallID = intCallID
                    If oCallDetails.GetCallDetails = True Then

                        ' The status change is saved first. The audit entry is written only if
                        ' SetCallDetails reports success, so a failed save leaves no audit line.
                        oCallDetails.CallStatusID = 1
                        If oCallDetails.SetCallDetails = True Then
                            ' The note text comes from system label SysLabel1 and the titles that
                            ' Get_CallStatus reads for ids 8 and 1. An empty title appears as
                            ' empty text.
                            strNote = oGlobalSettings.SysLabels("SysLabel1") & " Status changed from " & Get_CallStatus(8) & " to " & Get_CallStatus(1)
                            intActionType = 17
                            ' Audit entry with action type 17, the configured site, and empty
                            ' strings for the optional text fields. The returned value is kept but
                            ' not checked.
                            intLogResult = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionType, 1, strNote, "", "", "", "", "", "", "", 0, 0, 1, 1)

                        End If
                    End If
                    oCallDetails = Nothing

                End If
            Next i

            ' Clears, disposes and releases the DataSet and database object. This runs only when
            ' no exception occurred.
            ds1.Clear()
            ds1.Dispose()
            ds1 = Nothing

            oDB = Nothing

        Catch ex As Exception
            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed When Processing Dormant Calls: " & ex.Source & " - " & ex.Message)
        End Try

        ' Records service id 3 in the heartbeat row. It runs after the Try, so the stamp is
        ' updated even when processing failed.
        Call UpdateDTStamp(3)

    End Sub

    ''' <summary>
    ''' Finds tasks with status 9 whose DateEntered has been reached, moves each to status 3 with an
    ''' audit entry, and sends a deferred notification where the task asks for one.
    ''' ChangeTaskLoggedDate, called from Log_Call, is what puts future-dated tasks into status 9
    ''' with their NotificationWhenLogged flag.
    ''' </summary>
    Public Sub Process_DormantTasks()
        Dim iRec As Integer = 0
        Dim strNowFormated As String = String.Empty
        Dim strNote As String = String.Empty
        Dim intActionID As Integer = 0
        Dim i As Integer = 0
        Dim intLogResult As Integer = 0
        Dim intActionType As Integer = 0
        Dim ds1 As New DataSet
        Dim blnNotificationWhenLogged As Boolean = False

        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking For Dormant Tasks")

        strNowFormated = Format(Now, "yyyy-MM-dd HH:mm:ss")

        Try
            ' Same time test as the dormant calls query, but on tbl_Actions.
            ' NotificationWhenLogged is fetched alongside the id because the notification decision
            ' is made per row.
            strSQL = "SELECT TaskID, NotificationWhenLogged FROM tbl_Actions WHERE ((DateDiff([Minute], '" & strNowFormated & "', DateEntered) <= 0) AND ActionStatusID = 9) ORDER BY TaskID"

            Dim oDB As New SqlDatabase(strConnect)

            ds1 = oDB.ExecuteDataSet(CommandType.Text, strSQL)

            ds1.Tables(0).TableName = "DormantTasks"

            iRec = ds1.Tables("DormantTasks").Rows.Count

            For i = 0 To iRec - 1
                If IsDBNull(ds1.Tables("DormantTasks").Rows(i).Item("TaskID")) = False Then
                    intActionID = ds1.Tables("DormantTasks").Rows(i).Item("TaskID")
                Else
                    intActionID = 0
                End If

                If IsDBNull(ds1.Tables("DormantTasks").Rows(i).Item("NotificationWhenLogged")) = False Then
                    ' A null flag counts as False, so no notification is sent for that row.
                    blnNotificationWhenLogged = ds1.Tables("DormantTasks").Rows(i).Item("NotificationWhenLogged")
                Else
                    blnNotificationWhenLogged = False
                End If

                If intActionID <> 0 Then

                    Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Processing Task (Task Id: " & intActionID.ToString & ")")

                    Dim oTaskDetails As New TaskDetails
                    oTaskDetails.ConnectionString = strConnect

                    oTaskDetails.TaskID = intActionID
                    If oTaskDetails.GetTaskDetails = True Then

                        ' Status 3 replaces 9. On a failed save only a log line is written, and
                        ' the notification step below still runs.
                        oTaskDetails.ActionStatusID = 3
                        If oTaskDetails.SetTaskDetails = True Then
                            strNote = oGlobalSettings.SysLabels("SysLabel32") & " Status changed from " & Get_TaskStatus(9) & " to " & Get_TaskStatus(3)
                            intActionType = 55
                            ' Audit entry with action type 55 against both the task id and its
                            ' parent record id.
                            intLogResult = oTaskActionDetails.Update_AuditLog(oTaskDetails.TaskID, oTaskDetails.RecordID, 1, intSiteID, intActionType, 1, strNote, "", "", "", "", "", "", "", 0, 0, 1, 1)
                        Else
                            ' Failed to update Task Details
                            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to update Task status")
                        End If

                        ' Create a task notification if required
                        If blnNotificationWhenLogged = True Then
                            ' A positive audit id from CreateTaskNotification means the
                            ' notification entry exists. Clearing the flag then stops it from
                            ' being repeated, for example after ChangeTaskLoggedDate sets the task
                            ' back to status 9.
                            If CreateTaskNotification(oTaskDetails, 1, False) > 0 Then

                                ' The Task Notification Notify When Active field should now be turned off as its been used already
                                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Task notification created")

                                ' The result is ignored. If clearing fails, the flag stays set in
                                ' the database.
                                ClearTaskNotificationWhenLogged(oTaskDetails.TaskID)

                            Else

                                ' Failed to create Task notification
                                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to create Task notification")

                            End If
                        End If

                    End If
                    oTaskDetails = Nothing

                End If
            Next i

            ds1.Clear()
            ds1.Dispose()
            ds1 = Nothing

            oDB = Nothing

        Catch ex As Exception
            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed When Processing Dormant Tasks: " & ex.Source & " - " & ex.Message)
        End Try

        ' Uses the same service id 3 as the other two processing methods, so the stamp is written
        ' three times per pass.
        Call UpdateDTStamp(3)

    End Sub

    ''' <summary>
    ''' Loads active schedules that are due, computes each schedule's next date by frequency,
    ''' applies the end rule, logs a call from the schedule's template, and writes ScheduleStatus,
    ''' NextDate and RepeatCount back in one batch. There is no Try here, so failures propagate to
    ''' Timer1_Elapsed, which stops the service.
    ''' </summary>
    Public Sub Process_ScheduledCalls()
        Dim iRec As Integer = 0
        Dim x As Integer = 0
        Dim intTemplateID As Integer = 0
        Dim intRowsUpdated As Integer
        Dim intScheduleID As Integer = 0
        Dim iEvery As Integer = 0
        Dim intDayNum As Integer = 0
        Dim dtNextDate As DateTime
        Dim dtEndDate As DateTime
        Dim dtThisNextDate As DateTime
        Dim intEndDateStatus As Integer = 0
        Dim intDayOfWeek As Integer = 0
        Dim intWeekOfMonth As Integer = 0
        Dim intRepeat As Integer = 0
        Dim intRepCount As Integer = 0
        Dim ds1 As DataSet
        Dim strNowFormatted As String = String.Empty
        Dim oDB As SqlDatabase
        Dim blnWeekdays As Boolean = False
        Dim blnScheduleterminated As Boolean = False
        Dim blnActiveStatus As Boolean = False
        Dim blnApplyRepeatCount As Boolean = False
        Dim blnWeekDayStatus(7) As Boolean
        Dim obj As DbCommand
        Dim obj1 As DbCommand

        ds1 = New DataSet

        strNowFormatted = Format(Now, "yyyy-MM-dd HH:mm:ss")

        ' DATEDIFF in minutes from now to NextDate that is zero or negative selects active
        ' schedules whose next run time is at or before the current minute.
        strSQL = "SELECT ScheduleID, ScheduleName, TemplateID, DateEntered, ScheduleStatus, StartDate, EndDate, EndDateStatus, NextDate, Repeat, RepeatStatus, RepeatCount, Frequency, Every, Weekdays, Mon, Tue, Wed, Thu, Fri, Sat, Sun, DayNum, WeekOfMonth, DayOfWeek FROM tbl_CallSchedules WHERE ((DateDiff([Minute], '" & strNowFormatted & "', NextDate) <= 0) AND ScheduleStatus = 1) ORDER BY ScheduleID"

        oDB = New SqlDatabase(strConnect)
        obj = oDB.GetSqlStringCommand(strSQL)

        ' LoadDataSet fills ScheduledCalls with rows marked Unchanged. The edits made below mark
        ' them Modified, which is what UpdateDataSet later turns into UPDATE statements.
        ds1.AcceptChanges()
        oDB.LoadDataSet(obj, ds1, "ScheduledCalls")

        ' The update command is built now, while strSQL still holds this text, because Log_Call
        ' reaches methods that overwrite strSQL.
        strSQL = "UPDATE tbl_CallSchedules SET ScheduleStatus = @ScheduleStatus, NextDate = @NextDate, RepeatCount = @RepeatCount WHERE ScheduleID = @ScheduleID"
        obj1 = oDB.GetSqlStringCommand(strSQL)
        ' Each parameter is bound to a DataSet column with the Current row version, so
        ' UpdateDataSet fills it from each edited row's new values.
        oDB.AddInParameter(obj1, "@ScheduleStatus", DbType.Boolean, "ScheduleStatus", DataRowVersion.Current)
        oDB.AddInParameter(obj1, "@NextDate", DbType.DateTime, "NextDate", DataRowVersion.Current)
        oDB.AddInParameter(obj1, "@RepeatCount", DbType.Int32, "RepeatCount", DataRowVersion.Current)
        oDB.AddInParameter(obj1, "@ScheduleID", DbType.Int32, "ScheduleID", DataRowVersion.Current)

        iRec = ds1.Tables("ScheduledCalls").Rows.Count
        For x = 0 To iRec - 1

            ' Per-row defaults: the schedule stays active, the repeat count is not applied, and
            ' the call is logged unless the end-date rule below clears blnScheduleterminated.
            blnActiveStatus = True
            blnApplyRepeatCount = False
            blnScheduleterminated = True
            intScheduleID = 0
            intRepeat = 0
            intRepCount = 0

            If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("ScheduleID")) = False Then
                ' ScheduleID is only logged. The template comes from
                ' TemplateID further down.
                intScheduleID = ds1.Tables("ScheduledCalls").Rows(x).Item("ScheduleID")
            End If

            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Schedule ID: " & intScheduleID.ToString)

            ' NextDate of the occurrence being run now. Each Calculate_*_NextDate helper advances
            ' from this value, not from the current time.
            If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("NextDate")) = False Then
                dtThisNextDate = ds1.Tables("ScheduledCalls").Rows(x).Item("NextDate")
            End If

            ' Calculate the next date
            If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("Frequency")) = False Then

                ' Frequency 1 is daily, 2 weekly and 3 monthly. Any other value leaves dtNextDate
                ' unchanged but still runs the end-date rule.
                Select Case CInt(ds1.Tables("ScheduledCalls").Rows(x).Item("Frequency"))

                    Case 1 ' Daily

                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("Every")) = False Then
                            iEvery = ds1.Tables("ScheduledCalls").Rows(x).Item("Every")
                        Else
                            iEvery = 0
                        End If

                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("Weekdays")) = False Then
                            blnWeekdays = ds1.Tables("ScheduledCalls").Rows(x).Item("Weekdays")
                        Else
                            blnWeekdays = False
                        End If

                        ' Every daily run counts toward the repeat limit, so blnApplyRepeatCount
                        ' is set unconditionally here.
                        dtNextDate = Calculate_Daily_NextDate(dtThisNextDate, iEvery, blnWeekdays)
                        blnApplyRepeatCount = True

                    Case 2 ' Weekly

                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("Every")) = False Then
                            iEvery = ds1.Tables("ScheduledCalls").Rows(x).Item("Every")
                        Else
                            iEvery = 0
                        End If

                        ' The flags are cleared before each weekly row, so days enabled on an
                        ' earlier schedule do not carry over. Indexes 1 to 7 follow the Visual
                        ' Basic weekday constants, Sunday to Saturday.
                        blnWeekDayStatus(vbSunday) = False
                        blnWeekDayStatus(vbMonday) = False
                        blnWeekDayStatus(vbTuesday) = False
                        blnWeekDayStatus(vbWednesday) = False
                        blnWeekDayStatus(vbThursday) = False
                        blnWeekDayStatus(vbFriday) = False
                        blnWeekDayStatus(vbSaturday) = False

                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("Sun")) = False Then
                            blnWeekDayStatus(vbSunday) = ds1.Tables("ScheduledCalls").Rows(x).Item("Sun")
                        End If
                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("Mon")) = False Then
                            blnWeekDayStatus(vbMonday) = ds1.Tables("ScheduledCalls").Rows(x).Item("Mon")
                        End If
                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("Tue")) = False Then
                            blnWeekDayStatus(vbTuesday) = ds1.Tables("ScheduledCalls").Rows(x).Item("Tue")
                        End If
                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("Wed")) = False Then
                            blnWeekDayStatus(vbWednesday) = ds1.Tables("ScheduledCalls").Rows(x).Item("Wed")
                        End If
                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("Thu")) = False Then
                            blnWeekDayStatus(vbThursday) = ds1.Tables("ScheduledCalls").Rows(x).Item("Thu")
                        End If
                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("Fri")) = False Then
                            blnWeekDayStatus(vbFriday) = ds1.Tables("ScheduledCalls").Rows(x).Item("Fri")
                        End If
                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("Sat")) = False Then
                            blnWeekDayStatus(vbSaturday) = ds1.Tables("ScheduledCalls").Rows(x).Item("Sat")
                        End If

                        ' Preloading the stored count means that a weekly schedule not at its last
                        ' enabled day writes back the unchanged RepeatCount.
                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("RepeatCount")) = False Then
                            intRepCount = ds1.Tables("ScheduledCalls").Rows(x).Item("RepeatCount")
                        End If

                        ' dtNextDate and blnApplyRepeatCount come back through ByRef. The count
                        ' flag is set only when the week wraps around.
                        Call Calculate_Weekly_NextDate(dtThisNextDate, dtNextDate, iEvery, blnWeekDayStatus, blnApplyRepeatCount)

                    Case 3 ' Monthly

                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("Every")) = False Then
                            iEvery = ds1.Tables("ScheduledCalls").Rows(x).Item("Every")
                        Else
                            iEvery = 0
                        End If
                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("DayNum")) = False Then
                            intDayNum = ds1.Tables("ScheduledCalls").Rows(x).Item("DayNum")
                        Else
                            intDayNum = 0
                        End If
                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("WeekOfMonth")) = False Then
                            intWeekOfMonth = ds1.Tables("ScheduledCalls").Rows(x).Item("WeekOfMonth")
                        Else
                            intWeekOfMonth = 0
                        End If
                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("DayOfWeek")) = False Then
                            intDayOfWeek = ds1.Tables("ScheduledCalls").Rows(x).Item("DayOfWeek")
                        Else
                            intDayOfWeek = 0
                        End If

                        ' The monthly helper returns its date through ByRef dtNextDate and always
                        ' sets blnApplyRepeatCount.
                        Call Calculate_Monthly_NextDate(dtThisNextDate, dtNextDate, intWeekOfMonth, intDayOfWeek, iEvery, intDayNum, blnApplyRepeatCount)

                End Select

                If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("EndDateStatus")) = False Then
                    intEndDateStatus = ds1.Tables("ScheduledCalls").Rows(x).Item("EndDateStatus")
                End If

                ' EndDateStatus 1 has no end, 2 stops after a number of repeats, and 3 stops at a
                ' date.
                Select Case intEndDateStatus
                    Case 1 ' No End Date
                        ' nothing to do here

                    Case 2 ' Repeat

                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("Repeat")) = False Then
                            intRepeat = ds1.Tables("ScheduledCalls").Rows(x).Item("Repeat")
                        End If

                        ' Example: Repeat 5 and a stored RepeatCount of 4 give 5, so
                        ' ScheduleStatus is written False. The call for this occurrence is still
                        ' logged because blnScheduleterminated stays True.
                        If blnApplyRepeatCount = True Then

                            If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("RepeatCount")) = False Then
                                intRepCount = ds1.Tables("ScheduledCalls").Rows(x).Item("RepeatCount")
                                intRepCount = intRepCount + 1
                            End If

                            If intRepeat = intRepCount Then
                                blnActiveStatus = False
                            End If
                        End If

                    ' The end date is compared with the newly computed next date, not with the
                    ' occurrence being run now.
                    Case 3 ' On specific date/time
                        dtEndDate = Nothing

                        If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("EndDate")) = False Then
                            dtEndDate = ds1.Tables("ScheduledCalls").Rows(x).Item("EndDate")
                        End If

                        If IsNothing(dtEndDate) = False And IsNothing(dtNextDate) = False Then
                            ' DateDiff here is the end date minus the next date in minutes. A next
                            ' date in the same minute as the end gives 0: the schedule goes
                            ' inactive and this occurrence is still logged. A next date after the
                            ' end gives a negative value: NextDate is put back to the current
                            ' occurrence and no call is logged.
                            If DateDiff(DateInterval.Minute, dtNextDate, dtEndDate) <= 0 Then
                                blnActiveStatus = False
                                If DateDiff(DateInterval.Minute, dtNextDate, dtEndDate) < 0 Then
                                    dtNextDate = dtThisNextDate
                                    blnScheduleterminated = False
                                End If
                            End If
                        End If
                End Select
            End If

            ' The status and count are written for every row, whatever its frequency. RepeatCount
            ' is 0 unless the weekly preload or the Repeat rule set it.
            ds1.Tables("ScheduledCalls").Rows(x).Item("ScheduleStatus") = blnActiveStatus
            ds1.Tables("ScheduledCalls").Rows(x).Item("RepeatCount") = intRepCount

            ' When a next date exists, it is stored and the template's call is logged. The Boolean
            ' returned by Log_Call is not used, so a failed call does not hold back the schedule's
            ' new NextDate.
            If IsNothing(dtNextDate) = False Then
                ds1.Tables("ScheduledCalls").Rows(x).Item("NextDate") = dtNextDate

                ' if the schedule is active, get the templateID
                If blnScheduleterminated = True Then
                    ' A null TemplateID skips logging while the schedule row is still updated.
                    If IsDBNull(ds1.Tables("ScheduledCalls").Rows(x).Item("TemplateID")) = False Then
                        intTemplateID = ds1.Tables("ScheduledCalls").Rows(x).Item("TemplateID")
                        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Template ID: " & intTemplateID.ToString)
                        Call Log_Call(intTemplateID)
                    End If
                End If
            End If
        Next x

        intRowsUpdated = 0
        ' Sends one UPDATE per modified row through obj1, with no insert or delete commands. With
        ' UpdateBehavior.Standard, the batch stops at the first failing row.
        intRowsUpdated = oDB.UpdateDataSet(ds1, "ScheduledCalls", Nothing, obj1, Nothing, UpdateBehavior.Standard)

        ds1.Clear()
        ds1 = Nothing
        obj1.Dispose()
        obj1 = Nothing
        obj.Dispose()
        obj = Nothing

        ' Heartbeat for service id 3. It is written only if the batch update above did not throw.
        Call UpdateDTStamp(3)

        oDB = Nothing

    End Sub

    ''' <summary>
    ''' Returns the next run of a daily schedule. A non-zero intEvery adds that many days and
    ''' ignores the weekdays flag. Otherwise, with weekdays set, it steps forward to the next Monday
    ''' to Friday. With neither, it returns the default DateTime.
    ''' </summary>
    Public Function Calculate_Daily_NextDate(ByVal datCurrentNextDate As Date, ByVal intEvery As Integer, ByVal blnWeekdays As Boolean) As DateTime
        Dim dtTempdate As Date
        Dim iDayofweek As Integer = 0
        Dim blnRightDay As Boolean = False

        If intEvery = 0 And blnWeekdays = False Then
            ' Nothing assigned to a DateTime result is the type's default value, not a null.
            ' Callers comparing against Nothing therefore test against that default.
            Calculate_Daily_NextDate = Nothing
        Else
            If intEvery <> 0 Then
                ' Example: intEvery 3 moves the current next date three days ahead and keeps its
                ' time of day.
                dtTempdate = DateAdd(DateInterval.Day, intEvery, datCurrentNextDate)
                Calculate_Daily_NextDate = dtTempdate
            Else
                blnRightDay = False
                dtTempdate = datCurrentNextDate
                ' Starts one day after the current date and stops at the first day whose Weekday
                ' value is 2 to 6. A Friday or Saturday lands on Monday, and a Monday lands on
                ' Tuesday.
                While blnRightDay = False
                    dtTempdate = DateAdd(DateInterval.Day, 1, dtTempdate)
                    iDayofweek = Weekday(dtTempdate, FirstDayOfWeek.Sunday)
                    If iDayofweek >= 2 And iDayofweek <= 6 Then
                        blnRightDay = True
                    End If
                End While
                Calculate_Daily_NextDate = dtTempdate
            End If
        End If

    End Function

    ''' <summary>
    ''' Moves a weekly schedule to its next enabled weekday. blnWeekDayStatus is indexed 1 to 7,
    ''' Sunday to Saturday. Within a week it steps forward to the next enabled day. From the last
    ''' enabled day it jumps back to the week's first enabled day and adds intEvery weeks, and only
    ''' that wrap sets blnApplyRepeatCount.
    ''' </summary>
    Public Sub Calculate_Weekly_NextDate(ByVal datCurrentNextDate As Date, ByRef datNextDate As Date, ByVal intEvery As Integer, ByVal blnWeekDayStatus As Array, ByRef blnApplyRepeatCount as Boolean)
        Dim dtTempDate As DateTime
        Dim iStartDay As Integer = 0
        Dim iLastEnabledDay As Integer = 0
        Dim iFirstHigherEnabledDay As Integer = 0
        Dim iOffset As Integer = 0
        Dim iFirstLowerEnabledDay As Integer = 0
        Dim j As Integer = 0

        iLastEnabledDay = 0
        iFirstLowerEnabledDay = 0
        iFirstHigherEnabledDay = 0
        iOffset = 0

        ' Weekday with Sunday as the first day gives 1 for Sunday through 7 for Saturday, matching
        ' the array indexes.
        iStartDay = Weekday(datCurrentNextDate, FirstDayOfWeek.Sunday)
        j = 1
        ' A single scan over days 1 to 7 finds the first enabled day, the first enabled day after
        ' the start day, and the last enabled day. With no day enabled all three stay 0.
        Do
            If blnWeekDayStatus(j) = True Then
                If iFirstLowerEnabledDay = 0 Then
                    iFirstLowerEnabledDay = j
                End If
                If j > iStartDay And iFirstHigherEnabledDay = 0 Then
                    iFirstHigherEnabledDay = j
                End If
                iLastEnabledDay = j
            End If

            j = j + 1
        Loop While j <= 7

        ' Example: Monday, Wednesday and Friday enabled, every 2 weeks, current day Friday (6).
        ' The first enabled day is 2, so the offset is -4, which gives that week's Monday, and
        ' then 2 weeks are added.
        If iStartDay = iLastEnabledDay Then

            blnApplyRepeatCount = True
            iOffset = iStartDay - iFirstLowerEnabledDay

            If iOffset <> 0 Then
                iOffset = -1 * iOffset
            End If
            dtTempDate = DateAdd(DateInterval.Day, iOffset, datCurrentNextDate)
            datNextDate = DateAdd(DateInterval.WeekOfYear, intEvery, dtTempDate)
        Else

            ' Example: current day Wednesday (4) with Friday enabled gives +2 days. If no enabled
            ' day follows, the offset goes to the first enabled day of the next week, for example
            ' from Saturday (7) to Monday (2) is 2 - 7 + 7 = 2. With no day enabled the offset is
            ' 7 minus the start day, landing on the next Sunday.
            If iFirstHigherEnabledDay = 0 Then
                iOffset = iFirstLowerEnabledDay - iStartDay + 7
            Else
                iOffset = iFirstHigherEnabledDay - iStartDay
            End If
            datNextDate = DateAdd(DateInterval.Day, iOffset, datCurrentNextDate)
        End If
    End Sub

    ''' <summary>
    ''' Computes a monthly next date. A non-zero intDayNum means a fixed day of the month. Otherwise
    ''' intWeekOfMonth and intDayOfWeek pick the nth or last matching day. Dates are rebuilt from
    ''' year, month and day strings, so parsing depends on the thread culture that ChangeCulture
    ''' set.
    ''' </summary>
    Public Sub Calculate_Monthly_NextDate(ByVal datCurrentNextDate As Date, ByRef datNextDate As Date, ByVal intWeekOfMonth As Integer, ByVal intDayOfWeek As Integer, ByVal intEvery As Integer, ByVal intDayNum As Integer, ByRef blnApplyRepeatCount as Boolean)

        Dim iEndDayOfCurrentMonth As Integer = 0
        Dim iDayOfWeek As Integer = 0
        Dim iOffset As Integer = 0
        Dim strDateArray(3) As String
        Dim strTime As String = String.Empty
        Dim dtTempdate As Date
        Dim blnEndDateFound As Boolean = False

        blnEndDateFound = False

        dtTempdate = datCurrentNextDate
        ' The fixed-day rule stays in the current month when today's day is still before
        ' intDayNum. Otherwise it moves intEvery months ahead.
        If intDayNum <> 0 Then ' dealing with a specific month day

            strDateArray(1) = Year(dtTempdate)
            strDateArray(2) = Month(dtTempdate)
            strDateArray(3) = Day(dtTempdate)

            strTime = dtTempdate.ToLongTimeString

            ' The first day of the month is built as year/month/01 text and converted implicitly
            ' to a Date. Starting from day 1 keeps DateAdd by months from clamping an end-of-month
            ' day.
            dtTempdate = strDateArray(1) & "/" & strDateArray(2) & "/01"

            ' Example: current day 20, DayNum 15 and Every 2 move two months ahead. Current day 10
            ' with DayNum 15 stays in this month.
            If CInt(strDateArray(3)) >= intDayNum Then
                dtTempdate = DateAdd(DateInterval.Month, intEvery, dtTempdate)
            End If

            strDateArray(1) = Year(dtTempdate)
            strDateArray(2) = Month(dtTempdate)

            iEndDayOfCurrentMonth = DateTime.DaysInMonth(Year(dtTempdate), Month(dtTempdate))
            ' Clamps to the month's length. Example: DayNum 31 in a 30-day month gives day 30. The
            ' change affects only this ByVal copy, so the next call starts again from 31.
            If intDayNum > iEndDayofcurrentMonth Then
                intDayNum = iEndDayofcurrentMonth
            End If

            ' Appends the time taken from the current next date, so the schedule keeps its time of
            ' day across months.
            dtTempdate = strDateArray(1) & "/" & strDateArray(2) & "/" & intDayNum.ToString & " " & strTime

            datNextDate = dtTempdate
            blnApplyRepeatCount = True
        Else
            ' Each iteration rebuilds the candidate in the month of dtTempdate and exits once it
            ' falls after the current next date. Otherwise it moves intEvery months and repeats.
            While True
                blnEndDateFound = False
                strDateArray(1) = Year(dtTempdate)
                strDateArray(2) = Month(dtTempdate)
                strDateArray(3) = Day(dtTempdate)

                strTime = dtTempdate.ToLongTimeString

                dtTempdate = strDateArray(1) & "/" & strDateArray(2) & "/01"

                iEndDayOfCurrentMonth = DateTime.DaysInMonth(Year(dtTempdate), Month(dtTempdate))

                ' With either selector 0, the loop exits at once and the result is the first of
                ' the current month at midnight, as built just above.
                If intDayOfWeek = 0 Or intWeekOfMonth = 0 Then
                    Exit While
                Else
                    Select Case intDayOfWeek
                        ' Day rule: week 5 means the last calendar day of the month. Otherwise
                        ' intWeekOfMonth is used directly as the day number, so week 3 gives day
                        ' 3.
                        Case -1 ' Day
                            If intWeekOfMonth = 5 Then
                                dtTempdate = strDateArray(1) & "/" & strDateArray(2) & "/" & iEndDayOfCurrentMonth.ToString & " " & strTime
                            Else
                                dtTempdate = strDateArray(1) & "/" & strDateArray(2) & "/" & intWeekOfMonth.ToString & " " & strTime
                            End If
                        ' Weekday rule: counts Monday to Friday days forward from the 1st until
                        ' the nth is reached. For example, if the 1st is a Saturday, the first
                        ' weekday is the 3rd. Week 5 or more scans back from the month's last day
                        ' to the last weekday.
                        Case -2 ' WeekDay
                            If intWeekOfMonth < 5 Then
                                dtTempdate = strDateArray(1) & "/" & strDateArray(2) & "/01 " & strTime

                                iOffset = 0
                                While blnEndDateFound = False

                                    iDayOfWeek = Weekday(dtTempdate, FirstDayOfWeek.Sunday)

                                    If iDayOfWeek >= 2 And iDayOfWeek <= 6 Then
                                        iOffset = iOffset + 1
                                        If iOffset = intWeekOfMonth Then
                                            blnEndDateFound = True
                                        End If
                                    End If

                                    If blnEndDateFound = False Then
                                        dtTempdate = DateAdd(DateInterval.Day, 1, dtTempdate)
                                    End If
                                End While
                            Else
                                dtTempdate = strDateArray(1) & "/" & strDateArray(2) & "/" & iEndDayOfCurrentMonth.ToString & " " & strTime
                                While blnEndDateFound = False

                                    iDayOfWeek = Weekday(dtTempdate, FirstDayOfWeek.Sunday)

                                    If iDayOfWeek >= 2 And iDayOfWeek <= 6 Then
                                        blnEndDateFound = True
                                    End If

                                    If blnEndDateFound = False Then
                                        dtTempdate = DateAdd(DateInterval.Day, -1, dtTempdate)
                                    End If
                                End While
                            End If
                        ' Weekend rule: the same counting, but only Saturdays and Sundays (Weekday
                        ' 7 and 1) count, and week 5 or more takes the last weekend day of the
                        ' month.
                        Case -3 ' WeekendDay
                            If intWeekOfMonth < 5 Then

                                dtTempdate = strDateArray(1) & "/" & strDateArray(2) & "/01 " & strTime
                                iOffset = 0
                                While blnEndDateFound = False

                                    iDayOfWeek = Weekday(dtTempdate, FirstDayOfWeek.Sunday)

                                    If iDayOfWeek = 1 Or iDayOfWeek = 7 Then
                                        iOffset = iOffset + 1
                                        If iOffset = intWeekOfMonth Then
                                            blnEndDateFound = True
                                        End If
                                    End If

                                    If blnEndDateFound = False Then
                                        dtTempdate = DateAdd(DateInterval.Day, 1, dtTempdate)
                                    End If
                                End While
                            Else

                                dtTempdate = strDateArray(1) & "/" & strDateArray(2) & "/" & iEndDayOfCurrentMonth.ToString & " " & strTime
                                While blnEndDateFound = False

                                    iDayOfWeek = Weekday(dtTempdate, FirstDayOfWeek.Sunday)

                                    If iDayOfWeek = 1 Or iDayOfWeek = 7 Then
                                        blnEndDateFound = True
                                    End If

                                    If blnEndDateFound = False Then
                                        dtTempdate = DateAdd(DateInterval.Day, -1, dtTempdate)
                                    End If
                                End While
                            End If
                        ' Any other value is a Weekday number, 1 for Sunday to 7 for Saturday.
                        ' Example: DayOfWeek 3 with week 2 counts Tuesdays from the 1st and stops
                        ' at the second one. Week 5 or more scans back from the month end for the
                        ' last Tuesday.
                        Case Else
                            If intWeekOfMonth < 5 Then
                                dtTempdate = strDateArray(1) & "/" & strDateArray(2) & "/01 " & strTime
                                iOffset = 0
                                While blnEndDateFound = False

                                    iDayOfWeek = Weekday(dtTempdate, FirstDayOfWeek.Sunday)

                                    If iDayOfWeek = intDayOfWeek Then
                                        iOffset = iOffset + 1
                                        If iOffset = intWeekOfMonth Then
                                            blnEndDateFound = True
                                        End If
                                    End If

                                    If blnEndDateFound = False Then
                                        dtTempdate = DateAdd(DateInterval.Day, 1, dtTempdate)
                                    End If
                                End While
                            Else

                                dtTempdate = strDateArray(1) & "/" & strDateArray(2) & "/" & iEndDayOfCurrentMonth.ToString & " " & strTime
                                While blnEndDateFound = False

                                    iDayOfWeek = Weekday(dtTempdate, FirstDayOfWeek.Sunday)

                                    If iDayOfWeek = intDayOfWeek Then
                                        blnEndDateFound = True
                                    End If

                                    If blnEndDateFound = False Then
                                        dtTempdate = DateAdd(DateInterval.Day, -1, dtTempdate)
                                    End If
                                End While
                            End If
                    End Select

                    ' Only a candidate on a later day than the current next date is accepted. If
                    ' the current next date already is this month's second Tuesday, the difference
                    ' is 0, so intEvery months are added and that month's second Tuesday is
                    ' computed.
                    If DateDiff(DateInterval.Day, datCurrentNextDate, dtTempdate) > 0 Then
                        Exit While
                    Else
                        dtTempdate = DateAdd(DateInterval.Month, intEvery, dtTempdate)
                    End If
                End If
            End While

            datNextDate = dtTempdate
            blnApplyRepeatCount = True
        End If

    End Sub

    ''' <summary>
    ''' Creates one call from call template intTemplateID and returns True once the call record is
    ''' saved. Then, in order, it writes the logged, open confirmation and optional assignment audit
    ''' entries, and attaches the template's forms, assets and sheets. Last it creates the
    ''' template's tasks with their escalations, attachments, assets, sheets and forms. It relies on
    ''' Timer1_Elapsed having set the shared objects' connection strings.
    ''' </summary>
    Public Function Log_Call(ByVal intTemplateID As Integer) As Boolean
        Dim blnCallLogged As Boolean = False
        Dim dtNextDate As DateTime
        Dim i As Integer = 0
        Dim intCallID As Integer = 0
        Dim intResult As Integer = 0
        Dim intActionType As Integer = 0
        Dim intPriority As Integer = 0
        Dim intQueue As Integer = 0
        Dim intIsNotification As Integer = 0
        Dim strNote As String = String.Empty
        Dim strOpenMessage As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strFromAddress As String = String.Empty

        blnCallLogged = False

        ' Read active Template
        oCallTemplateDetails.TemplateID = intTemplateID
        ' If the template cannot be read, nothing is created and False is returned.
        If oCallTemplateDetails.GetCallTemplateDetails Then

            oSystemTools.ConnectionString = strConnect
            ' The new call id comes from SystemTools before the record is saved. The same id is
            ' used for the call, the audit entries and every attached form, asset, sheet and task.
            intCallID = oSystemTools.Get_NewCall(oGlobalSettings.UseMasterCounters)
            intQueue = oCallTemplateDetails.QueueID
            intPriority = oCallTemplateDetails.PriorityID
            oQueueDetails.QueueID = intQueue
            ' The queue is loaded for its confirmation settings, mail subjects and messages,
            ' signature and sender address used below.
            oQueueDetails.GetQueueDetails()

            ' The due date is computed from the queue's working hours and the template priority,
            ' starting from the current time.
            dtNextDate = Get_DueDate(intQueue, intPriority, Now())
            ' copy details from Template to Call master
            oCallDetails.CallID = intCallID
            oCallDetails.SiteID = intSiteID
            oCallDetails.CallStatus = oCallTemplateDetails.CallStatus
            oCallDetails.CallStatusID = oCallTemplateDetails.CallStatusID
            oCallDetails.CallType = oCallTemplateDetails.CallType
            oCallDetails.CallTypeID = oCallTemplateDetails.CallTypeID
            oCallDetails.CompanyName = oCallTemplateDetails.CompanyName
            oCallDetails.CompanyID = oCallTemplateDetails.CompanyID
            oCallDetails.ContactID = oCallTemplateDetails.ContactID
            oCallDetails.CompanyIDGUID = oCallTemplateDetails.CompanyIDGUID
            oCallDetails.ContactIDGUID = oCallTemplateDetails.ContactIDGUID
            oCallDetails.Computer = oCallTemplateDetails.Computer
            ' Tasks below compute their logged and due dates from this DateEntered and from the
            ' DueDate set a few lines down, both read back from this object.
            oCallDetails.DateEntered = Now()
            oCallDetails.Department = oCallTemplateDetails.Department
            oCallDetails.Description = oCallTemplateDetails.Description
            oCallDetails.Division = oCallTemplateDetails.Division
            oCallDetails.DueDate = dtNextDate
            oCallDetails.EstSolDate = Nothing
            oCallDetails.Email = oCallTemplateDetails.Email
            oCallDetails.FirstName = oCallTemplateDetails.FirstName
            oCallDetails.HDUserFirstName = oCallTemplateDetails.HDUserFirstName
            oCallDetails.HDUserFullName = oCallTemplateDetails.HDUserFullName
            oCallDetails.HDUserID = oCallTemplateDetails.HDUserID
            oCallDetails.HDUserLastName = oCallTemplateDetails.HDUserLastName
            oCallDetails.Key1 = oCallTemplateDetails.Key1
            oCallDetails.Key1Text = oCallTemplateDetails.Key1Text
            oCallDetails.Key2 = oCallTemplateDetails.Key2
            oCallDetails.Key3 = oCallTemplateDetails.Key3
            oCallDetails.Key3Text = oCallTemplateDetails.Key3Text
            oCallDetails.LastName = oCallTemplateDetails.LastName
            oCallDetails.Location = oCallTemplateDetails.Location
            oCallDetails.Phone = oCallTemplateDetails.Phone
            oCallDetails.UrgencyID = oCallTemplateDetails.UrgencyID
            oCallDetails.Urgency = oCallTemplateDetails.Urgency
            oCallDetails.RiskID = oCallTemplateDetails.RiskID
            oCallDetails.Risk = oCallTemplateDetails.Risk
            oCallDetails.PriorityID = oCallTemplateDetails.PriorityID
            oCallDetails.Problem = oCallTemplateDetails.Problem
            oCallDetails.QueueID = oCallTemplateDetails.QueueID
            oCallDetails.QueueName = oCallTemplateDetails.QueueName
            oCallDetails.ReceivedBy = oCallTemplateDetails.ReceivedBy
            oCallDetails.ReceivedByID = oCallTemplateDetails.ReceivedByID
            oCallDetails.ProductTypeID = oCallTemplateDetails.ProductTypeID
            oCallDetails.ProductType = oCallTemplateDetails.ProductType
            oCallDetails.ProductID = oCallTemplateDetails.ProductID
            oCallDetails.Product = oCallTemplateDetails.Product
            oCallDetails.ImpactID = oCallTemplateDetails.ImpactID
            oCallDetails.Impact = oCallTemplateDetails.Impact
            oCallDetails.ServiceAreaID = oCallTemplateDetails.ServiceAreaID
            oCallDetails.ServiceArea = oCallTemplateDetails.ServiceArea
            oCallDetails.SymptomCodeID = oCallTemplateDetails.SymptomCodeID
            oCallDetails.SymptomCode = oCallTemplateDetails.SymptomCode
            oCallDetails.CauseCodeID = oCallTemplateDetails.CauseCodeID
            oCallDetails.CauseCode = oCallTemplateDetails.CauseCode
            oCallDetails.ReqCompanyName = oCallTemplateDetails.ReqCompanyName
            oCallDetails.ReqCompanyID = oCallTemplateDetails.ReqCompanyID
            oCallDetails.ReqContactID = oCallTemplateDetails.ReqContactID
            oCallDetails.ReqCompanyIDGUID = oCallTemplateDetails.ReqCompanyIDGUID
            oCallDetails.ReqContactIDGUID = oCallTemplateDetails.ReqContactIDGUID
            oCallDetails.ReqComputer = oCallTemplateDetails.ReqComputer
            oCallDetails.ReqDepartment = oCallTemplateDetails.ReqDepartment
            oCallDetails.ReqDivision = oCallTemplateDetails.ReqDivision
            oCallDetails.ReqEmail = oCallTemplateDetails.ReqEmail
            oCallDetails.ReqFirstName = oCallTemplateDetails.ReqFirstName
            oCallDetails.ReqLastName = oCallTemplateDetails.ReqLastName
            oCallDetails.ReqLocation = oCallTemplateDetails.ReqLocation
            oCallDetails.ReqPhone = oCallTemplateDetails.ReqPhone
            oCallDetails.ReqUsername = oCallTemplateDetails.ReqUsername
            oCallDetails.SkillGroupID = oCallTemplateDetails.SkillGroupID
            oCallDetails.SkillGroupName = oCallTemplateDetails.SkillGroupName
            oCallDetails.Solution = oCallTemplateDetails.Solution
            oCallDetails.SolutionType = oCallTemplateDetails.SolutionType
            oCallDetails.SolutionTypeID = oCallTemplateDetails.SolutionTypeID
            oCallDetails.UserFirstName = oCallTemplateDetails.UserFirstName
            oCallDetails.UserFullName = oCallTemplateDetails.UserFullName
            oCallDetails.UserID = oCallTemplateDetails.UserID
            oCallDetails.UserLastName = oCallTemplateDetails.UserLastName
            oCallDetails.Username = oCallTemplateDetails.Username
            oCallDetails.ClosedOnCall = False
            oCallDetails.CloseNotificationOnLog = False
            ' Whether an open confirmation is sent follows the queue setting for automatically
            ' logged calls, not the template.
            oCallDetails.OpenNotificationOnLog = oQueueDetails.OpenConfirmationOnAutoLog
            oCallDetails.Notification = -1
            oCallDetails.EmailNotification = False
            oCallDetails.CallLocked = 0

            ' Only a successful save sets the return value. Every later step runs inside this
            ' branch, so a failed save produces no audit entries or attachments.
            If oCallDetails.SetCallDetails = True Then
                blnCallLogged = True
                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Call logged: Ticket # " & oCallDetails.CallID.ToString)

                ' Write action entry to audit trail
                strNote = "" & oGlobalSettings.SysLabels("SysLabel2") & ": " & oCallDetails.CallID.ToString() & Chr(13) & Chr(10) & "Logged By: " & oCallDetails.HDUserFullName & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel3") & ": " & oCallDetails.Problem & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel4") & ": " & oCallDetails.CallType & Chr(13) & Chr(10) & "Received By: " & oCallDetails.ReceivedBy & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel5") & ": " & oCallDetails.Description & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel6") & ": " & oCallDetails.SolutionType & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel7") & ": " & oCallDetails.Solution & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel8") & ": " & oCallDetails.QueueName & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel9") & ": " & oCallDetails.SkillGroupName & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel10") & ": " & oCallDetails.UserFullName & Chr(13) & Chr(10) & "Urgency: " & oCallDetails.Urgency & Chr(13) & Chr(10) & "Risk: " & oCallDetails.Risk & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel11") & ": " & oCallDetails.PriorityID.ToString() & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel12") & ": " & oCallDetails.Key1Text & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel13") & ": " & oCallDetails.Key2Text & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel14") & ": " & oCallDetails.Key3Text & Chr(13) & Chr(10) & "Due Date: " & Format((oCallDetails.DueDate), "dd-MM-yyyy HH:mm:ss") & Chr(13) & Chr(10) & "Est Soln Date: " & Chr(13) & Chr(10) & "Product Type: " & oCallDetails.ProductType & Chr(13) & Chr(10) & "Product: " & oCallDetails.Product & Chr(13) & Chr(10) & "Impact: " & oCallDetails.Impact & Chr(13) & Chr(10) & "Service Area: " & oCallDetails.ServiceArea & Chr(13) & Chr(10) & "Symptom Code: " & oCallDetails.SymptomCode & Chr(13) & Chr(10) & "Cause Code: " & oCallDetails.CauseCode & Chr(13) & Chr(10) & "Primary Requestor " & Chr(13) & Chr(10) & "Company: " & oCallDetails.CompanyName & Chr(13) & Chr(10) & "First Name: " & oCallDetails.FirstName & Chr(13) & Chr(10) & "Last Name: " & oCallDetails.LastName & Chr(13) & Chr(10) & "Email: " & oCallDetails.Email & Chr(13) & Chr(10) & "Phone: " & oCallDetails.Phone & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel15") & ": " & oCallDetails.Division & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel16") & ": " & oCallDetails.Department & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel17") & ": " & oCallDetails.Location & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel18") & ": " & oCallDetails.Computer & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel19") & ": " & oCallDetails.Username & Chr(13) & Chr(10) & "Secondary Requestor " & Chr(13) & Chr(10) & "Company: " & oCallDetails.ReqCompanyName & Chr(13) & Chr(10) & "First Name: " & oCallDetails.ReqFirstName & Chr(13) & Chr(10) & "Last Name: " & oCallDetails.ReqLastName & Chr(13) & Chr(10) & "Email: " & oCallDetails.ReqEmail & Chr(13) & Chr(10) & "Phone: " & oCallDetails.ReqPhone & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel15") & ": " & oCallDetails.ReqDivision & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel16") & ": " & oCallDetails.ReqDepartment & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel17") & ": " & oCallDetails.ReqLocation & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel18") & ": " & oCallDetails.ReqComputer & Chr(13) & Chr(10) & oGlobalSettings.SysLabels("SysLabel19") & ": " & oCallDetails.ReqUsername & Chr(13) & Chr(10)

                ' Audit action type 20 carries the full field summary built above. The Problem
                ' text is also passed as a separate field of the entry.
                intResult = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, 20, 1, strNote, "", "", "", "", oCallDetails.Problem, "", "", 0, 0, 1, 1)

                ' The sender is the queue's primary address, or empty when the queue has none.
                If oQueueDetails.PrimaryAddress <> "" Then
                    strFromAddress = oQueueDetails.PrimaryAddress
                Else
                    strFromAddress = ""
                End If

                ' An empty queue subject stays empty. Otherwise the call tag prefix, the call id
                ' and the tag suffix are appended after a space.
                If oQueueDetails.OpenSubject <> "" Then
                    strSubject = oQueueDetails.OpenSubject & " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix
                Else
                    strSubject = ""
                End If

                strOpenMessage = oQueueDetails.OpenMessage

                ' The queue signature is appended directly to the message with no separator added.
                If oQueueDetails.QueueSignature <> "" Then
                    strOpenMessage = strOpenMessage & oQueueDetails.QueueSignature
                End If


                ' Template text is passed through ParseMailText only when MailUtil can load the
                ' new call. Otherwise the subject and message are stored unparsed.
                If oMailUtil.GetCallDetails(intCallID) Then
                    strSubject = oMailUtil.ParseMailText(strSubject, intRegionID)
                    strOpenMessage = oMailUtil.ParseMailText(strOpenMessage, intRegionID)
                End If

                intActionType = 21 ' Call Open Confirmation Notification
                strNote = oGlobalSettings.SysLabels("SysLabel1") & " open confirmation"

                ' Set notification status
                If oQueueDetails.OpenConfirmationOnAutoLog Then
                    ' Marks the open confirmation entry as a notification only when the queue
                    ' requests confirmations for automatically logged calls. Otherwise the entry
                    ' is stored as a plain audit record.
                    intIsNotification = 1
                Else
                    intIsNotification = 0
                End If

                ' Audit entry with action type 21, carrying the parsed subject and message.
                intResult = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionType, 1, strNote, "", "", "", "", strSubject, strOpenMessage, "", 0, 0, intIsNotification, 1)

                ' A non-zero UserID means the template assigns the call to a user, which triggers
                ' an assignment alert using the queue's CAA subject and message.
                If oCallDetails.UserID <> 0 Then

                    If oQueueDetails.CAASubject <> "" Then
                        strSubject = oQueueDetails.CAASubject & " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix
                    Else
                        strSubject = ""
                    End If

                    strOpenMessage = oQueueDetails.CAAMessage

                    If oQueueDetails.QueueSignature <> "" Then
                        strOpenMessage = strOpenMessage & oQueueDetails.QueueSignature
                    End If


                    If oMailUtil.GetCallDetails(intCallID) Then
                        strSubject = oMailUtil.ParseMailText(strSubject, intRegionID)
                        strOpenMessage = oMailUtil.ParseMailText(strOpenMessage, intRegionID)
                    End If

                    intActionType = 25 ' Assignment Alert
                    strNote = oGlobalSettings.SysLabels("SysLabel1") & " assignment alert"
                    ' The assignment alert is always flagged as a notification, unlike the open
                    ' confirmation, which follows the queue setting.
                    intIsNotification = 1

                    intResult = oActionDetails.Update_AuditLog(intCallID, 0, intSiteID, intActionType, 1, strNote, "", "", "", "", strSubject, strOpenMessage, "", 0, 0, intIsNotification, 1)
                End If

                ' Check for any template made forms / assets and add to Call Log here
                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking For Form Templates")
                Dim ds4 As New DataSet
                Dim iFormID As Integer = 0

                ' Get the record templates forms
                iFormID = 0
                ' Record type 1 is used for the ticket and 2 for tasks throughout this function.
                ds4 = Get_RecordTemplateForms(intTemplateID, 1)

                ' A DataSet with no tables means the query failed inside Get_RecordTemplateForms.
                ' Form rows with a null FormID are skipped.
                If ds4.Tables.Count <> 0 Then

                    For i = 0 To ds4.Tables(0).Rows.Count - 1

                        iFormID = 0

                        If IsDBNull(ds4.Tables(0).Rows(i).Item("FormID")) = False Then
                            iFormID = ds4.Tables(0).Rows(i).Item("FormID")
                            ' Copy form to the new record
                            AddFormToRecord(intCallID, 1, iFormID)
                        End If

                    Next i

                End If

                ds4.Dispose()
                ds4 = Nothing

                ' Check for any template made asset and add to Call Log here
                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking For Call Template Assets")

                Dim dsAssets As New DataSet
                Dim k As Integer = 0
                Dim iAssetID As Integer = 0
                Dim oAssetDetails As VersaAssetDetails

                ' Get the record template assets
                dsAssets = Get_RecordTemplateAssets(intTemplateID, 1)

                ' Assets are added one by one. Each add has its own Try, so a missing asset is
                ' logged and the rest continue.
                If dsAssets.Tables.Count <> 0 Then
                    Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> No. Of Call Assets: " & dsAssets.Tables(0).Rows.Count.ToString)

                    iAssetID = 0
                    k = 0
                    oAssetDetails = New VersaAssetDetails
                    oAssetDetails.ConnectionString = strConnect
                    For k = 0 To dsAssets.Tables(0).Rows.Count - 1
                        If IsDBNull(dsAssets.Tables(0).Rows(k).Item("AssetID")) = False Then
                            iAssetID = dsAssets.Tables(0).Rows(k).Item("AssetID")

                            ' Catch here incase Asset is deleted before the call is logged

                            Try
                                ' Record type 1 attaches the asset to the new call under the
                                ' configured site.
                                oAssetDetails.AddAssetToRecord(intCallID, 1, iAssetID, intSiteID)
                            Catch exasset As Exception
                                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to add Asset to Call: " & exasset.Source & " - " & exasset.Message)
                            End Try
                        End If
                    Next k

                    oAssetDetails = Nothing
                Else
                    Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> No Call Assets")
                End If

                dsAssets.Dispose()
                dsAssets = Nothing

                ' Call Template Sheets
                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking For Call Template Sheets")

                Dim dsSheets As New DataSet
                Dim [iS] As Integer = 0
                Dim iSheetID As Integer = 0
                Dim iInstanceID As Integer = 0
                Dim oSheetTemplateDetails As versaSheetTemplateDetails
                Dim oSheetDetails As versaSheetDetails

                ' Get the record template sheets
                dsSheets = Get_RecordTemplateSheets(intTemplateID, 1)

                ' Sheets are attached only when both SheetTemplateID and InstanceID are non-zero.
                ' Each attach sits in its own Try so one failure does not block the others.
                If dsSheets.Tables.Count <> 0 Then
                    Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> No. Of Call Sheets: " & dsSheets.Tables(0).Rows.Count.ToString)

                    iSheetID = 0
                    iInstanceID = 0
                    [iS] = 0
                    oSheetTemplateDetails = New versaSheetTemplateDetails
                    oSheetTemplateDetails.ConnectionString = strConnect
                    For [iS] = 0 To dsSheets.Tables(0).Rows.Count - 1
                        iSheetID = 0
                        iInstanceID = 0
                        If IsDBNull(dsSheets.Tables(0).Rows([iS]).Item("SheetTemplateID")) = False Then
                            iSheetID = dsSheets.Tables(0).Rows([iS]).Item("SheetTemplateID")
                        End If
                        If IsDBNull(dsSheets.Tables(0).Rows([iS]).Item("InstanceID")) = False Then
                            iInstanceID = dsSheets.Tables(0).Rows([iS]).Item("InstanceID")
                        End If

                        If iSheetID <> 0 And iInstanceID <> 0 Then

                            ' Catch here incase Sheet is deleted before the call is logged
                            Try

                                oSheetDetails = new versaSheetDetails
                                oSheetDetails.ConnectionString = strConnect
                                
                                ' A new sheet is created for the call from the sheet template,
                                ' with the region passed for formatting.
                                oSheetDetails.Add_Sheet(intCallID, 1, iSheetID, 0, 1, intRegionID)

                                oSheetDetails = nothing

                            Catch exassheet As Exception
                                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to add Sheet to Call: " & exassheet.Source & " - " & exassheet.Message)
                            End Try
                        End If
                    Next [iS]

                    oSheetTemplateDetails = Nothing
                Else
                    Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> No Call Sheets")
                End If

                dsSheets.Dispose()
                dsSheets = Nothing

                'Get the call template defined Tasks.
                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking For Task Templates")
                Dim ds2 As New DataSet
                Dim intActionTemplateID As Integer = 0
                Dim LoggedRelativeTo As Integer = 0
                Dim LoggedRelativeToValue As Integer = 0
                Dim intTaskRelativeTo As Integer = 0
                Dim intTaskRelativeToValue As Integer = 0
                Dim blnTaskNotificationWhenLogged As Boolean = False
                Dim blnMakeInactive As Boolean = False
                Dim blnTaskLogged As Boolean = False
                Dim dtTaskLoggedDate As DateTime = Nothing
                Dim dtTaskDueDate As DateTime = Nothing

                ' Get the record template Tasks
                ds2 = Get_CallTemplateTasks(intTemplateID)

                ' Each task template row is handled inside its own Try, so a failure on one task
                ' is logged and the loop moves on to the next.
                If ds2.Tables.Count <> 0 Then

                    For i = 0 To ds2.Tables(0).Rows.Count - 1

                        ' Per-row variables are reset because they are declared outside the loop.
                        ' Otherwise values from the previous task template would leak into this
                        ' one.
                        blnTaskLogged = False
                        blnMakeInactive = False
                        dtTaskLoggedDate = Nothing
                        dtTaskDueDate = Nothing

                        intActionTemplateID = 0
                        LoggedRelativeTo = 0
                        LoggedRelativeToValue = 0
                        blnTaskNotificationWhenLogged = False
                        intTaskRelativeTo = 0
                        intTaskRelativeToValue = 0

                        Try

                            If IsDBNull(ds2.Tables(0).Rows(i).Item("ActionTemplateID")) = False Then

                                ' Load the Task Template Details
                                intActionTemplateID = ds2.Tables(0).Rows(i).Item("ActionTemplateID")

                                If IsDBNull(ds2.Tables(0).Rows(i).Item("LoggedRelativeToID")) = False Then
                                    LoggedRelativeTo = ds2.Tables(0).Rows(i).Item("LoggedRelativeToID")
                                End If
                                If IsDBNull(ds2.Tables(0).Rows(i).Item("LoggedRelativeToValue")) = False Then
                                    LoggedRelativeToValue = ds2.Tables(0).Rows(i).Item("LoggedRelativeToValue")
                                End If
                                If IsDBNull(ds2.Tables(0).Rows(i).Item("NotificationWhenLogged")) = False Then
                                    blnTaskNotificationWhenLogged = ds2.Tables(0).Rows(i).Item("NotificationWhenLogged")
                                End If
                                If IsDBNull(ds2.Tables(0).Rows(i).Item("RelativeToID")) = False Then
                                    intTaskRelativeTo = ds2.Tables(0).Rows(i).Item("RelativeToID")
                                End If
                                If IsDBNull(ds2.Tables(0).Rows(i).Item("RelativeToValue")) = False Then
                                    intTaskRelativeToValue = ds2.Tables(0).Rows(i).Item("RelativeToValue")
                                End If

                                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> LoggedRelativeToID: " & LoggedRelativeTo.ToString)
                                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> LoggedRelativeToValue: " & LoggedRelativeToValue.ToString)
                                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> RelativeToID: " & intTaskRelativeTo.ToString)
                                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> RelativeToValue: " & intTaskRelativeToValue.ToString)

                                ' Calculate the logged date
                                Select Case LoggedRelativeTo
                                    ' LoggedRelativeToID 1 offsets from the call's entry time and
                                    ' 2 from its due date, in seconds. Example: 1 with 3600 gives
                                    ' one hour after entry. Any other id leaves the date at its
                                    ' default, and the task is then not created.
                                    Case 1 'Call Date
                                        dtTaskLoggedDate = DateAdd(DateInterval.Second, LoggedRelativeToValue, oCallDetails.DateEntered)
                                    Case 2 'Due Date
                                        dtTaskLoggedDate = DateAdd(DateInterval.Second, LoggedRelativeToValue, oCallDetails.DueDate)
                                End Select

                                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> TaskLoggedDate: " & Format(dtTaskLoggedDate, "dd/MM/yyyy HH:mm:ss"))

                                ' Calculate the Task due date
                                Select Case intTaskRelativeTo
                                    ' RelativeToID 3 offsets the due date from the task's own
                                    ' logged date, and only when that date was set. Example: 3
                                    ' with 86400 gives one day after the task is logged.
                                    Case 1 'Call Date
                                        dtTaskDueDate = DateAdd(DateInterval.Second, intTaskRelativeToValue, oCallDetails.DateEntered)
                                    Case 2 'Due Date
                                        dtTaskDueDate = DateAdd(DateInterval.Second, intTaskRelativeToValue, oCallDetails.DueDate)
                                    Case 3 ' Another Action (dependency)
                                        If dtTaskLoggedDate <> Nothing Then
                                            dtTaskDueDate = DateAdd(DateInterval.Second, intTaskRelativeToValue, dtTaskLoggedDate)
                                        End If
                                End Select

                                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> TaskDueDate: " & Format(dtTaskDueDate, "dd/MM/yyyy HH:mm:ss"))

                                ' Both dates must have moved off the DateTime default. Otherwise
                                ' the task is skipped and both values are written to the log.
                                If dtTaskLoggedDate <> Nothing And dtTaskDueDate <> Nothing Then

                                    ' Read active Task Template
                                    Dim oActionTemplateDetails As New ActionTemplateDetails
                                    oActionTemplateDetails.ConnectionString = strConnect
                                    oActionTemplateDetails.TemplateID = intActionTemplateID
                                    ' A task template that cannot be loaded is logged and skipped,
                                    ' with no task id taken.
                                    If oActionTemplateDetails.GetActionTemplateDetails Then

                                        ' Write Task details to new record here
                                        Dim i_NewTaskID As Integer = 0

                                        ' The task id is allocated before any task data is
                                        ' written.
                                        i_NewTaskID = oSystemTools.Get_NewTask(oGlobalSettings.UseMasterCounters)

                                        Dim oTaskDetails As New TaskDetails
                                        oTaskDetails.ConnectionString = strConnect
                                        oTaskDetails.RecordID = intCallID
                                        oTaskDetails.RecordTypeID = 1
                                        oTaskDetails.TaskID = i_NewTaskID
                                        oTaskDetails.ActionCustom1ID = oActionTemplateDetails.ActionCustom1ID
                                        oTaskDetails.ActionCustom2ID = oActionTemplateDetails.ActionCustom2ID
                                        oTaskDetails.ActionCustom3ID = oActionTemplateDetails.ActionCustom3ID
                                        oTaskDetails.ActionDescription = oActionTemplateDetails.ActionDescription
                                        ' A logged date later than the call's entry time makes the
                                        ' task inactive with status 9. Example: 3600 seconds after
                                        ' entry gives a negative difference, so status 9 is used
                                        ' and ChangeTaskLoggedDate stores the future time.
                                        ' Process_DormantTasks activates it once that time passes.
                                        If DateDiff(DateInterval.Second, dtTaskLoggedDate, oCallDetails.DateEntered) < 0 Then
                                            blnMakeInactive = True
                                            oTaskDetails.ActionStatusID = 9
                                        Else
                                            blnMakeInactive = False
                                            oTaskDetails.ActionStatusID = oActionTemplateDetails.ActionStatusID
                                        End If
                                        oTaskDetails.ActionTitle = oActionTemplateDetails.ActionTitle
                                        oTaskDetails.ActionTypeID = oActionTemplateDetails.ActionTypeID
                                        oTaskDetails.AssignedToCompanyID = oActionTemplateDetails.AssignedToCompanyID
                                        oTaskDetails.AssignedToCompanyIDGUID = oActionTemplateDetails.AssignedToCompanyIDGUID
                                        oTaskDetails.AssignedToContactID = oActionTemplateDetails.AssignedToContactID
                                        oTaskDetails.AssignedToContactIDGUID = oActionTemplateDetails.AssignedToContactIDGUID
                                        oTaskDetails.AssignedToCompanyName = oActionTemplateDetails.AssignedToCompanyName
                                        oTaskDetails.AssignedToFirstName = oActionTemplateDetails.AssignedToFirstName
                                        oTaskDetails.AssignedToLastName = oActionTemplateDetails.AssignedToLastName
                                        oTaskDetails.AssignedToEmail = oActionTemplateDetails.AssignedToEmail
                                        oTaskDetails.AssignedToDivision = oActionTemplateDetails.AssignedToDivision
                                        oTaskDetails.AssignedToDepartment = oActionTemplateDetails.AssignedToDepartment
                                        oTaskDetails.AssignedToLocation = oActionTemplateDetails.AssignedToLocation
                                        oTaskDetails.AssignedToComputer = oActionTemplateDetails.AssignedToComputer
                                        oTaskDetails.AssignedToPhone = oActionTemplateDetails.AssignedToPhone
                                        oTaskDetails.AssignedToUsername = oActionTemplateDetails.AssignedToUsername
                                        oTaskDetails.DateEntered = Now()
                                        oTaskDetails.DueDate = dtTaskDueDate
                                        ' New tasks are recorded as entered by helpdesk user 1.
                                        ' The same user id is passed to ChangeTaskLoggedDate and
                                        ' CreateTaskNotification below.
                                        oTaskDetails.HDUserID = 1
                                        oTaskDetails.Notes = oActionTemplateDetails.Notes
                                        oTaskDetails.PercentComplete = oActionTemplateDetails.PercentComplete
                                        oTaskDetails.Resolution = oActionTemplateDetails.Resolution
                                        oTaskDetails.RiskID = oActionTemplateDetails.RiskID
                                        oTaskDetails.SiteID = intSiteID


                                        Dim strE_SQL As String = String.Empty
                                        Dim iTrig1Rel As Integer = 0
                                        Dim iTrig2Rel As Integer = 0
                                        Dim iTrig3Rel As Integer = 0
                                        Dim iTrig4Rel As Integer = 0
                                        Dim iTrig5Rel As Integer = 0
                                        Dim iTrig1Time As Integer = 0
                                        Dim iTrig2Time As Integer = 0
                                        Dim iTrig3Time As Integer = 0
                                        Dim iTrig4Time As Integer = 0
                                        Dim iTrig5Time As Integer = 0
                                        Dim strRecip1 As String = String.Empty
                                        Dim strRecip2 As String = String.Empty
                                        Dim strRecip3 As String = String.Empty
                                        Dim strRecip4 As String = String.Empty
                                        Dim strRecip5 As String = String.Empty

                                        ' Reads at most the first escalation row for the task
                                        ' template. With no row, all five triggers stay at
                                        ' relative type 0 and time 0, which
                                        ' CalculateEscalationDate turns into default dates.
                                        Dim MyDB As New SqlDatabase(strConnect)
                                        strE_SQL = "SELECT Trigger1RelativeTo, Trigger1RelativeTime, Recipients1, " & _
                                                   "Trigger2RelativeTo, Trigger2RelativeTime, Recipients2, " & _
                                                   "Trigger3RelativeTo, Trigger3RelativeTime, Recipients3, " & _
                                                   "Trigger4RelativeTo, Trigger4RelativeTime, Recipients4, " & _
                                                   "Trigger5RelativeTo, Trigger5RelativeTime, Recipients5 " & _
                                                   "FROM tbl_ActionTemplatesEscalations WHERE TemplateID = " & intActionTemplateID.ToString

                                        Dim RdrE As SqlClient.SqlDataReader = MyDB.ExecuteReader(CommandType.Text, strE_SQL)

                                        If RdrE.Read() Then
                                            If IsDBNull(RdrE("Trigger1RelativeTo")) = False Then
                                                iTrig1Rel = RdrE("Trigger1RelativeTo")
                                            Else
                                                iTrig1Rel = 0
                                            End If
                                            If IsDBNull(RdrE("Trigger1RelativeTime")) = False Then
                                                iTrig1Time = RdrE("Trigger1RelativeTime")
                                            Else
                                                iTrig1Time = 0
                                            End If
                                            If IsDBNull(RdrE("Recipients1")) = False Then
                                                strRecip1 = RdrE("Recipients1")
                                            Else
                                                strRecip1 = ""
                                            End If

                                            If IsDBNull(RdrE("Trigger2RelativeTo")) = False Then
                                                iTrig2Rel = RdrE("Trigger2RelativeTo")
                                            Else
                                                iTrig2Rel = 0
                                            End If
                                            If IsDBNull(RdrE("Trigger2RelativeTime")) = False Then
                                                iTrig2Time = RdrE("Trigger2RelativeTime")
                                            Else
                                                iTrig2Time = 0
                                            End If
                                            If IsDBNull(RdrE("Recipients2")) = False Then
                                                strRecip2 = RdrE("Recipients2")
                                            Else
                                                strRecip2 = ""
                                            End If

                                            If IsDBNull(RdrE("Trigger3RelativeTo")) = False Then
                                                iTrig3Rel = RdrE("Trigger3RelativeTo")
                                            Else
                                                iTrig3Rel = 0
                                            End If
                                            If IsDBNull(RdrE("Trigger3RelativeTime")) = False Then
                                                iTrig3Time = RdrE("Trigger3RelativeTime")
                                            Else
                                                iTrig3Time = 0
                                            End If
                                            If IsDBNull(RdrE("Recipients3")) = False Then
                                                strRecip3 = RdrE("Recipients3")
                                            Else
                                                strRecip3 = ""
                                            End If

                                            If IsDBNull(RdrE("Trigger4RelativeTo")) = False Then
                                                iTrig4Rel = RdrE("Trigger4RelativeTo")
                                            Else
                                                iTrig4Rel = 0
                                            End If
                                            If IsDBNull(RdrE("Trigger4RelativeTime")) = False Then
                                                iTrig4Time = RdrE("Trigger4RelativeTime")
                                            Else
                                                iTrig4Time = 0
                                            End If
                                            If IsDBNull(RdrE("Recipients4")) = False Then
                                                strRecip4 = RdrE("Recipients4")
                                            Else
                                                strRecip4 = ""
                                            End If

                                            If IsDBNull(RdrE("Trigger5RelativeTo")) = False Then
                                                iTrig5Rel = RdrE("Trigger5RelativeTo")
                                            Else
                                                iTrig5Rel = 0
                                            End If
                                            If IsDBNull(RdrE("Trigger5RelativeTime")) = False Then
                                                iTrig5Time = RdrE("Trigger5RelativeTime")
                                            Else
                                                iTrig5Time = 0
                                            End If
                                            If IsDBNull(RdrE("Recipients5")) = False Then
                                                strRecip5 = RdrE("Recipients5")
                                            Else
                                                strRecip5 = ""
                                            End If
                                            
                                        End If

                                        RdrE.Close()
                                        RdrE = Nothing
                                        MyDB = Nothing

                                        Dim dt1 As DateTime = Nothing
                                        Dim dt2 As DateTime = Nothing
                                        Dim dt3 As DateTime = Nothing
                                        Dim dt4 as DateTime = Nothing
                                        Dim dt5 As DateTime = Nothing
 
                                        ' Each trigger date is offset in seconds from the task's
                                        ' logged date (type 3) or due date (type 4). Example: type
                                        ' 4 with -1800 gives half an hour before the task is due.
                                        dt1 = CalculateEscalationDate(iTrig1Rel, iTrig1Time, dtTaskLoggedDate, dtTaskDueDate)
                                        dt2 = CalculateEscalationDate(iTrig2Rel, iTrig2Time, dtTaskLoggedDate, dtTaskDueDate)
                                        dt3 = CalculateEscalationDate(iTrig3Rel, iTrig3Time, dtTaskLoggedDate, dtTaskDueDate)
                                        dt4 = CalculateEscalationDate(iTrig4Rel, iTrig4Time, dtTaskLoggedDate, dtTaskDueDate)
                                        dt5 = CalculateEscalationDate(iTrig5Rel, iTrig5Time, dtTaskLoggedDate, dtTaskDueDate)

                                        otaskDetails.Trigger1 = dt1
                                        otaskDetails.Trigger2 = dt2
                                        otaskDetails.Trigger3 = dt3
                                        otaskDetails.Trigger4 = dt4
                                        otaskDetails.Trigger5 = dt5

                                        otaskDetails.Recipients1 = strRecip1
                                        otaskDetails.Recipients2 = strRecip2
                                        otaskDetails.Recipients3 = strRecip3
                                        otaskDetails.Recipients4 = strRecip4
                                        otaskDetails.Recipients5 = strRecip5

                                        ' Now write the Task data to the database
                                        oTaskDetails.SetTaskDetails()
                                        ' The escalations are saved after the task row exists.
                                        ' Neither return value is checked, so a failed save is not
                                        ' logged here.
                                        oTaskDetails.SetTaskEscalations()

                                        'Add the Action Attachments (copied from the Action Template) to the new Action here
                                        intResult = oTaskDetails.IsActionAttachmentsLog(i_NewTaskID, intCallID, 1)

                                        ' For inactive tasks, the notification decision is
                                        ' deferred. The flag is stored with the future logged
                                        ' date, and Process_DormantTasks sends the notification on
                                        ' activation.
                                        If blnMakeInactive Then
                                            ' Create a task notification if required
                                            ChangeTaskLoggedDate(oTaskDetails, dtTaskLoggedDate, blnTaskNotificationWhenLogged, 1)
                                        End If

                                        ' Tasks that are active at once notify immediately when
                                        ' the template asks for it. A positive audit id from
                                        ' CreateTaskNotification counts as success.
                                        If Not blnMakeInactive And blnTaskNotificationWhenLogged Then
                                            If CreateTaskNotification(oTaskDetails, 1, False) > 0 Then
                                                ' Task notification created
                                                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Task notification created")
                                            Else
                                                ' Failed to create Task notification
                                                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to create Task notification")
                                            End If
                                        End If

                                        ' Check for any template made forms / assets and add to new Task Log here

                                        ' Task Template Assets
                                        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking For Task Template Assets")

                                        Dim dsTAssets As New DataSet
                                        ' Record type 2 selects the task template's assets. They
                                        ' are attached to the new task id, each in its own Try.
                                        dsTAssets = Get_RecordTemplateAssets(intActionTemplateID, 2)
                                        
                                        If dsTAssets.Tables.Count <> 0 Then
                                            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> No. Of Task Assets: " & dsTAssets.Tables(0).Rows.Count.ToString)
                                            Dim intAssetID As Integer =  0
                                            Dim mk As Integer = 0
                                            Dim oTAssetDetails As VersaAssetDetails
                                            oTAssetDetails = New VersaAssetDetails
                                            oTAssetDetails.ConnectionString = strConnect
                                            For mk = 0 To dsTAssets.Tables(0).Rows.Count - 1
                                                If IsDBNull(dsTAssets.Tables(0).Rows(mk).Item("AssetID")) = False Then
                                                    intAssetID = dsTAssets.Tables(0).Rows(mk).Item("AssetID")
                                                    ' Catch here incase Asset is deleted before the call is logged
                                                    Try
                                                        oTAssetDetails.AddAssetToRecord(otaskDetails.TaskID, 2, intAssetID, intSiteID)
                                                    Catch exassetT As Exception
                                                        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to add Asset to Task: " & exassetT.Source & " - " & exassetT.Message)
                                                    End Try
                                                End If
                                            Next mk
                                            oTAssetDetails = Nothing
                                        Else
                                            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> No Task Assets")
                                        End If

                                        dsTAssets.Dispose()
                                        dsTAssets = Nothing

                                        ' Task Template Sheets
                                        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking For Task Template Sheets")

                                        Dim dsTSheets As New DataSet
                                        ' Task sheets follow the same non-zero id rule as call
                                        ' sheets, attached with record type 2 to the new task.
                                        dsTSheets = Get_RecordTemplateSheets(intActionTemplateID, 2)

                                        If dsTSheets.Tables.Count <> 0 Then
                                            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> No. Of Task Sheets: " & dsTSheets.Tables(0).Rows.Count.ToString)
                                            Dim itS As Integer = 0
                                            Dim intTSheetID As Integer = 0
                                            Dim intTInstanceID As Integer = 0
                                            Dim oTSheetTemplateDetails As versaSheetTemplateDetails
                                            oTSheetTemplateDetails = New versaSheetTemplateDetails
                                            oTSheetTemplateDetails.ConnectionString = strConnect

                                            For itS = 0 To dsTSheets.Tables(0).Rows.Count - 1
                                                intTSheetID = 0
                                                intTInstanceID = 0
                                                If IsDBNull(dsTSheets.Tables(0).Rows(itS).Item("SheetTemplateID")) = False Then
                                                    intTSheetID = dsTSheets.Tables(0).Rows(itS).Item("SheetTemplateID")
                                                End If
                                                If IsDBNull(dsTSheets.Tables(0).Rows(itS).Item("InstanceID")) = False Then
                                                    intTInstanceID = dsTSheets.Tables(0).Rows(itS).Item("InstanceID")
                                                End If

                                                If intTSheetID <> 0 And intTInstanceID <> 0 Then

                                                    ' Catch here incase Sheet is deleted before the call is logged
                                                    Try

                                                        oSheetDetails = new versaSheetDetails
                                                        oSheetDetails.ConnectionString = strConnect

                                                        oSheetDetails.Add_Sheet(otaskDetails.TaskID, 2, intTSheetID, 0, 1, intRegionID)

                                                        oSheetDetails = nothing
                                                    Catch extssheet As Exception
                                                        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to add Sheet to Task: " & extssheet.Source & " - " & extssheet.Message)
                                                    End Try
                                                End If
                                            Next itS
                                            oTSheetTemplateDetails = Nothing
                                        Else
                                            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> No Task Sheets")
                                        End If

                                        dsTSheets.Dispose()
                                        dsTSheets = Nothing

                                        ' Task Template Forms
                                        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking For Task Template Forms")
                                        Dim dsTForms As New DataSet
                                        ' Task forms are copied with record type 2 onto the new
                                        ' task id.
                                        dsTForms = Get_RecordTemplateForms(intActionTemplateID, 2)

                                        If dsTForms.Tables.Count <> 0 Then
                                            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> No. Of Task Forms: " & dsTForms.Tables(0).Rows.Count.ToString)
                                            Dim iFormTID As Integer = 0
                                            Dim yt As Integer = 0
                                            For yt = 0 To dsTForms.Tables(0).Rows.Count - 1
                                                iFormTID = 0
                                                If IsDBNull(dsTForms.Tables(0).Rows(yt).Item("FormID")) = False Then
                                                    iFormTID = dsTForms.Tables(0).Rows(yt).Item("FormID")
                                                    ' Copy form to the new record
                                                    AddFormToRecord(i_NewTaskID, 2, iFormTID)
                                                End If
                                            Next yt
                                        Else
                                            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> No Task Forms")
                                        End If

                                        dsTForms.Dispose()
                                        dsTForms = Nothing

                                        oTaskDetails = Nothing

                                    Else
                                        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Invalid Task Template (TemplateId = " & intActionTemplateID.ToString & ")")
                                    End If
                                Else
                                    Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Unable to create Task, invalid Logged and / or Due date")
                                    Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Task Logged date: " & Format(dtTaskLoggedDate, "dd-MM-yyyy HH:mm:ss") & " Task Due date: " & Format(dtTaskDueDate, "dd-MM-yyyy HH:mm:ss"))
                                End If
                            End If

                        Catch ex As Exception
                            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to add Task to Call: " & ex.Source & " - " & ex.Message)
                        End Try

                    Next i

                End If ' End of If ds2
                ds2.Dispose()
                ds2 = Nothing

            End If

        End If

        ' False only when the template could not be read or the call could not be saved. Failures
        ' in later steps are logged and do not change the result.
        Return blnCallLogged

    End Function

    ''' <summary>
    ''' Returns a due date for a call logged at datCallDate from the queue's working window and the
    ''' priority's minute allowance. Absolute allowances add plain minutes, moved to the next
    ''' weekday if needed. Working-time allowances count only minutes inside the window, day by day.
    ''' When the queue or allowance is not configured, the current time is returned.
    ''' </summary>
    Public Function Get_DueDate(ByVal intQueueID As Integer, ByVal intPriority As Integer, ByVal datCallDate As Date) As DateTime
        Dim strSQL2 As String
        Dim intNumMins As Integer = 0
        Dim intStartTimeMins As Integer = 0
        Dim intEndTimeMins As Integer = 0
        Dim intWindowMins As Integer = 0
        Dim iDayofweek As Integer = 0
        Dim intCallHour As Integer = 0
        Dim intCallMin As Integer = 0
        Dim intCallMins As Integer = 0
        Dim intDueMins As Integer = 0
        Dim blnWeekdaysOnly As Boolean = False
        Dim strDueDate As String = String.Empty
        Dim blnDueMinsLeft As Boolean = False
        Dim iCount As Integer = 0

        ' -1 marks a value that is missing or null, and all four must be present for any
        ' calculation to run.
        Dim iQueueStartHour As Integer = -1
        Dim iQueueStartMin As Integer = -1
        Dim iQueueEndHour As Integer = -1
        Dim iQueueEndMin As Integer = -1

        Dim dueDate As DateTime = Now

        Dim blnQueueWeekday As Boolean = False

        Dim intTotalMins As Integer = -1
        Dim blnAbsoluteMins As Boolean = False

        strSQL2 = "SELECT StartHour, StartMin, EndHour, EndMin, OnlyWeekdays FROM tbl_Queues WHERE QueueID = " & intQueueID.ToString

        Dim db As New SqlDatabase(strConnect)
        Dim objQueueInfoReader As SqlClient.SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL2)

        ' Only the first row for the queue is read. An unknown queue leaves the sentinels in
        ' place.
        If objQueueInfoReader.Read() Then

            If IsDBNull(objQueueInfoReader("StartHour")) = False Then
                iQueueStartHour = objQueueInfoReader("StartHour")
            End If

            If IsDBNull(objQueueInfoReader("StartMin")) = False Then
                iQueueStartMin = objQueueInfoReader("StartMin")
            End If

            If IsDBNull(objQueueInfoReader("EndHour")) = False Then
                iQueueEndHour = objQueueInfoReader("EndHour")
            End If

            If IsDBNull(objQueueInfoReader("EndMin")) = False Then
                iQueueEndMin = objQueueInfoReader("EndMin")
            End If

            If IsDBNull(objQueueInfoReader("OnlyWeekdays")) = False Then
                blnQueueWeekday = objQueueInfoReader("OnlyWeekdays")
            End If
        End If
        objQueueInfoReader.Close()

        ' Without a complete working window, strDueDate stays empty and the method returns the
        ' current time set at the start.
        If iQueueStartHour <> -1 And iQueueStartMin <> -1 And iQueueEndHour <> -1 And iQueueEndMin <> -1 Then

            ' The allowance is looked up by both priority and queue. With no row, intTotalMins
            ' stays -1 and again the current time is returned.
            strSQL2 = "SELECT NumMins, AbsoluteMins FROM tbl_QueueDueDates WHERE PriorityID = " & intPriority.ToString & " AND QueueID = " & intQueueID.ToString

            objQueueInfoReader = db.ExecuteReader(CommandType.Text, strSQL2)

            If objQueueInfoReader.Read() Then

                If IsDBNull(objQueueInfoReader("NumMins")) = False Then
                    intTotalMins = objQueueInfoReader("NumMins")
                End If

                If IsDBNull(objQueueInfoReader("AbsoluteMins")) = False Then
                    blnAbsoluteMins = objQueueInfoReader("AbsoluteMins")
                End If
            End If
            objQueueInfoReader.Close()

            ' A NumMins of 0 passes this check but skips the working-time branch below, so the
            ' current time is returned in that mode.
            If intTotalMins <> -1 Then

                intNumMins = intTotalMins 'in case of absolute calculation

                If blnAbsoluteMins = False Then

                    ' Example: a window from 09:00 to 17:00 gives start 540, end 1020 and a window
                    ' of 480 minutes.
                    intStartTimeMins = iQueueStartHour * 60 + iQueueStartMin
                    intEndTimeMins = iQueueEndHour * 60 + iQueueEndMin
                    intWindowMins = intEndTimeMins - intStartTimeMins
                    iDayofweek = Weekday(datCallDate, FirstDayOfWeek.Sunday)
                    iCount = iDayofweek

                    If intNumMins > 0 Then

                        intDueMins = 0

                        ' Monday to Friday (2 to 6, with Sunday as day 1) contribute minutes on the
                        ' call day, and Saturday and Sunday too unless the queue works only on
                        ' weekdays. Otherwise a call on Saturday or Sunday leaves intDueMins at 0.
                        If Not blnQueueWeekday Or (iDayofweek >= 2 And iDayofweek <= 6) Then
                            blnWeekdaysOnly = False

                            intCallHour = Hour(datCallDate)
                            intCallMin = Minute(datCallDate)
                            intCallMins = 0
                            ' Afternoon hours are split into 720 plus the remaining hours. This
                            ' gives the same minutes past midnight, for example 16:00 becomes 720
                            ' + 240 = 960.
                            If intCallHour > 12 Then
                                intCallHour = intCallHour - 12
                                intCallMins = 720
                            End If
                            intCallMins = intCallMins + (intCallHour * 60) + intCallMin 'Time Call Logged in minutes past midnight

                            ' Working window calculations - Queue defined queue working window as opposed to Global defined window
                            If intCallMins >= intStartTimeMins And intCallMins <= intEndTimeMins Then
                                ' generate difference between end of window and time call was logged
                                intDueMins = intEndTimeMins - intCallMins
                            End If
                            ' A call before the window opens gets the whole day's window, and its
                            ' effective start moves to the window start. Example: 07:00 (420) with
                            ' start 540 gives 480 minutes, counted from 540.
                            If intCallMins < intStartTimeMins Then
                                intDueMins = intEndTimeMins - intStartTimeMins
                                intCallMins = intStartTimeMins
                            End If
                        End If

                        ' What remains is the allowance not covered on the call day. A call after
                        ' the window closes keeps its full allowance for the following days.
                        intNumMins = intNumMins - intDueMins

                        ' Example: window 540 to 1020, call at 10:00 (600), 120 minutes. The day
                        ' offers 420, leaving -300, so the due time is 600 + 120 = 720, shown by
                        ' MinsToTime as 12:00:00 PM on the call date.
                        If intNumMins <= 0 Then
                            ' if number of minutes remaining to be applied are less than the work minutes left on the current day,
                            ' apply due minutes remaining and keep same day

                            intDueMins = intCallMins + intTotalMins 'apply due minutes remaining
                            strDueDate = Year(datCallDate) & "-" & Month(datCallDate).ToString("00") & "-" & Day(datCallDate).ToString("00") & " " & MinsToTime(intDueMins)
                        End If

                        ' if due mins remaining are more than the available mins left on the current day, increment the day until conditions are met.
                        If intNumMins > 0 And intWindowMins > 0 Then

                            ' Each weekday after the call day takes one working window off the
                            ' remainder. Saturday and Sunday only advance iCount when the queue works
                            ' only on weekdays. When the remainder drops to zero or below, one window is added back, so
                            ' intNumMins becomes the minutes into that final day. Example: window
                            ' 540-1020, a call on Friday at 16:00 (960), NumMins 120. Friday uses
                            ' 60 minutes, leaving 60. Saturday and Sunday are skipped. Monday
                            ' gives 60 - 480 = -420, restored to 60, with iCount 3. The due time
                            ' is Monday at 540 + 60 = 600, i.e. 10:00.
                            blnDueMinsLeft = False
                            iCount = 0

                            Do Until blnDueMinsLeft = True

                                iDayofweek = iDayofweek + 1
                                iCount = iCount + 1

                                If iDayofweek = 8 Then
                                    iDayofweek = 1
                                End If
                                If Not blnQueueWeekday Or (iDayofweek >= 2 And iDayofweek <= 6) Then

                                    intNumMins = intNumMins - intWindowMins 'set the mins remaining after subtracting the working window minutes

                                    If intNumMins <= 0 Then
                                        intNumMins = intNumMins + intWindowMins
                                        blnDueMinsLeft = True
                                    End If
                                End If
                            Loop

                            intDueMins = intStartTimeMins + intNumMins 'apply remaining due minutes
                            ' iCount is the number of days stepped past the call date, so the due
                            ' date is that many days later at window start plus the remaining
                            ' minutes.
                            dueDate = DateAdd("d", iCount, datCallDate)
                            strDueDate = Year(dueDate) & "-" & Month(dueDate).ToString("00") & "-" & Day(dueDate).ToString("00") & " " & MinsToTime(intDueMins)
                        End If
                    End If
                Else
                    ' Absolute mode adds the minutes straight to the call time. Example: 90
                    ' minutes from Saturday 11:00 gives Saturday 12:30, which a weekday-only queue
                    ' moves to Monday 12:30.
                    dueDate = DateAdd(DateInterval.Minute, intNumMins, datCallDate)
                    If blnQueueWeekday Then
                        blnDueMinsLeft = False
                        Do Until blnDueMinsLeft = True
                            iDayofweek = Weekday(dueDate, FirstDayOfWeek.Sunday)
                            If iDayofweek >= 2 And iDayofweek <= 6 Then
                                blnDueMinsLeft = True
                            Else
                                dueDate = DateAdd("d", 1, dueDate)
                            End If
                        Loop
                    End If

                    strDueDate = Format(dueDate, "yyyy-MM-dd HH:mm:ss")
                End If
            End If
        End If

        objQueueInfoReader = Nothing
        db = Nothing

        ' strDueDate is converted using the current thread culture. Text that does not parse
        ' leaves dueDate at its last value.
        If IsDate(strDueDate) Then
            dueDate = strDueDate
        End If

        Return dueDate

    End Function

    ''' <summary>
    ''' Relative type 3 offsets from the task's logged date and 4 from its due date, both in
    ''' seconds. Example: 3 with 7200 gives two hours after logging. Other types, including the 0
    ''' used when no escalation row exists, return the default DateTime.
    ''' </summary>
    Public Function CalculateEscalationDate(ByVal intRelativeTo As Integer, ByVal intRelativeToValue As Integer, ByVal datTaskLoggedDate As DateTime, ByVal datTaskDueDate As DateTime) As DateTime
        ' This function calculates an Actions escalation date based on the options saved for the action
        Dim datCalculatedDate As DateTime = Nothing

        Select Case intRelativeTo
            Case 3 ' Task Date
                datCalculatedDate = DateAdd(DateInterval.Second, intRelativeToValue, datTaskLoggedDate)
            Case 4 ' Task Due Date
                datCalculatedDate = DateAdd(DateInterval.Second, intRelativeToValue, datTaskDueDate)
        End Select

        Return datCalculatedDate

    End Function

    ''' <summary>
    ''' Turns minutes past midnight into hh:mm:00 AM/PM text for the date strings built in
    ''' Get_DueDate. Example: 1020 gives hour 17, then 05:00:00 PM. 600 gives 10:00:00 AM. Hour 12
    ''' stays 12 with PM.
    ''' </summary>
    Public Function MinsToTime(ByVal intNumMins As Integer) As String
        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Converting number of minutes past midnight to actual time")
        Dim intHour As Integer = 0
        Dim intMin As Integer = 0
        Dim intAMPMHour As Integer = 0
        Dim strAMPM As String = ""
        Dim strTime As String = ""

        intHour = 0
        intMin = 0
        intAMPMHour = 0

        intHour = Int(intNumMins / 60)

        intMin = intNumMins - (intHour * 60)

        ' intRegionID is set to 1 or a configured value in OnStart. Any non-negative region takes
        ' the 12-hour path.
        If intRegionID >= 0 Then
            'If Region is 12hour clock region then convert to 12hr format
            If intHour >= 12 Then
                strAMPM = "PM"
                If intHour > 12 Then
                    intHour = intHour - 12
                End If
            Else
                strAMPM = "AM"
            End If
        End If


        strTime = intHour.ToString("00") & ":" & intMin.ToString("00") & ":00 " & strAMPM

        Return strTime

    End Function

    ''' <summary>
    ''' Returns the title for a call status id, or an empty string when there is no row, the title
    ''' is null or the query fails. Used only to build audit note text.
    ''' </summary>
    Public Function Get_CallStatus(ByVal intCallStatusID As Integer) As String
        Dim strSQL2 As String = String.Empty
        Dim strResponse As String = String.Empty

        strSQL2 = "SELECT CallStatusTitle FROM tbl_CallStatus WHERE CallStatusID = " & intCallStatusID.ToString
        Try

            Dim db2 As New SqlDatabase(strConnect)
            Dim callDetailsReader As SqlClient.SqlDataReader = db2.ExecuteReader(CommandType.Text, strSQL2)

            If callDetailsReader.Read() Then
                If IsDBNull(callDetailsReader("CallStatusTitle")) = False Then
                    strResponse = callDetailsReader("CallStatusTitle")
                End If
            End If

            callDetailsReader.Close()
            callDetailsReader = Nothing
            db2 = Nothing
        Catch ex As Exception
            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to determine Call Status: " & ex.Source & " - " & ex.Message)
        End Try

        Return strResponse

    End Function

    ''' <summary>
    ''' Same lookup as Get_CallStatus, against the task status table. The ByRef parameter is not
    ''' modified.
    ''' </summary>
    Public Function Get_TaskStatus(ByRef intActionStatusID As Integer) As String
        Dim strSQL2 As String = String.Empty
        Dim strResponse As String = String.Empty

        strSQL2 = "SELECT ActionStatus FROM tbl_ActionStatus WHERE ActionStatusID = " & intActionStatusID.ToString
        Try

            Dim db2 As New SqlDatabase(strConnect)
            Dim callDetailsReader As SqlClient.SqlDataReader = db2.ExecuteReader(CommandType.Text, strSQL2)

            If callDetailsReader.Read() Then
                If IsDBNull(callDetailsReader("ActionStatus")) = False Then
                    strResponse = callDetailsReader("ActionStatus")
                End If
            End If

            callDetailsReader.Close()
            callDetailsReader = Nothing
            db2 = Nothing
        Catch ex As Exception
            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to determine Task Status: " & ex.Source & " - " & ex.Message)
        End Try

        Return strResponse

    End Function

    ''' <summary>
    ''' Writes the current time, formatted by DBTools, into the heartbeat column for the given
    ''' service in row 1 of tbl_ServiceState. Ids 1 to 4 select the column. Any other id runs no SQL
    ''' and returns 0. Otherwise it returns the number of rows updated, or 0 on error.
    ''' </summary>
    Public Function UpdateDTStamp(ByVal intServiceID As Integer) As Integer
        Dim strSQL5 As String = String.Empty
        Dim i As Integer = 0

        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> About To update Date / Time Stamp For Service ID: " & intServiceID.ToString)

        ' Update the service State Date / time stamp
        i = 0
        Try
            Select Case intServiceID
                Case 1
                    strSQL5 = "UPDATE tbl_ServiceState SET DalvaRia = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
                Case 2
                    strSQL5 = "UPDATE tbl_ServiceState SET ObnoTia = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
                Case 3
                    strSQL5 = "UPDATE tbl_ServiceState SET BelroLorScheduler = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
                Case 4
                    strSQL5 = "UPDATE tbl_ServiceState SET BelroLorReplication = '" & DBTools.DBDateWriteFormat(Now) & "' WHERE RecID = 1"
            End Select

            If strSQL5 <> "" Then
                Dim MyDB As New SqlDatabase(strConnect)
                i = MyDB.ExecuteNonQuery(CommandType.Text, strSQL5)
                MyDB = Nothing
                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Date/Time Stamp Updated")
            End If
        Catch ex As Exception
            ' Failed to update Service Date/Time Stamp
            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to update Service Date/Time Stamp")
        End Try

        Return i

    End Function

    ''' <summary>
    ''' Returns the sheet template and instance pairs attached to a record template of the given
    ''' type (1 for calls, 2 for tasks). On error it returns an empty DataSet with no tables, which
    ''' callers detect through Tables.Count.
    ''' </summary>
    Private Function Get_RecordTemplateSheets(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer) As DataSet
        Dim db As SqlDatabase
        Dim strSQL2 As String = String.Empty

        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Build A List Of Sheets For The Record Template")

        db = New SqlDatabase(strConnect)
        Dim ds_TemplateSheets As New DataSet

        strSQL2 = "SELECT dbo.tbl_RecordTemplatesSheets.SheetTemplateID, dbo.tbl_RecordTemplatesSheets.InstanceID " & _
                    "FROM dbo.tbl_RecordTemplatesSheets " & _
                    "WHERE dbo.tbl_RecordTemplatesSheets.TemplateID = " & intTemplateID.ToString & " " & _
                    "AND dbo.tbl_RecordTemplatesSheets.RecordTypeID = " & intRecordTypeID.ToString & " " & _
                    "ORDER BY SheetTemplateID, InstanceID"

        Try
            ds_TemplateSheets.DataSetName = "RecordTemplateSheets"
            ' ExecuteDataSet returns a new DataSet, so the name set on the line above is not
            ' carried onto the returned object.
            ds_TemplateSheets = db.ExecuteDataSet(CommandType.Text, strSQL2)
        Catch ex As Exception
            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Record Template Sheets DataSet: " & ex.Source & " - " & ex.Message)
        Finally
        End Try

        db = Nothing

        Return ds_TemplateSheets

    End Function

    ''' <summary>
    ''' Same contract as Get_RecordTemplateSheets, returning AssetID rows ordered by id, or a
    ''' DataSet with no tables on error.
    ''' </summary>
    Private Function Get_RecordTemplateAssets(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer) As DataSet
        Dim db As SqlDatabase
        Dim strSQL2 As String = String.Empty

        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Build A List Of Assets For The Record Template")

        db = New SqlDatabase(strConnect)
        Dim ds_TemplateAssets As New DataSet

        strSQL2 = "SELECT dbo.tbl_RecordTemplatesAssets.AssetID " & _
                    "FROM dbo.tbl_RecordTemplatesAssets " & _
                    "WHERE dbo.tbl_RecordTemplatesAssets.TemplateID = " & intTemplateID.ToString & " " & _
                    "AND dbo.tbl_RecordTemplatesAssets.RecordTypeID = " & intRecordTypeID.ToString & " " & _
                    "ORDER BY AssetID"

        Try
            ds_TemplateAssets.DataSetName = "RecordTemplateAssets"
            ds_TemplateAssets = db.ExecuteDataSet(CommandType.Text, strSQL2)
        Catch ex As Exception
            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Record Template Assets DataSet: " & ex.Source & " - " & ex.Message)
        Finally
        End Try

        db = Nothing

        Return ds_TemplateAssets

    End Function

    ''' <summary>
    ''' Returns the task templates linked to a call template, joined to their names and titles and
    ''' ordered by title then instance. On error the result has no tables, so Log_Call creates no
    ''' tasks.
    ''' </summary>
    Public Function Get_CallTemplateTasks(ByVal intTemplateID As Integer) As DataSet
        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Build A List Of Tasks For The Call Template")

        Dim ds_TemplateTasks As New DataSet

        strSQL = "SELECT dbo.tbl_RecordTemplatesActions.TemplateID, " & _
                    "dbo.tbl_RecordTemplatesActions.ActionTemplateID, " & _
                    "dbo.tbl_RecordTemplatesActions.InstanceID, " & _
                    "dbo.tbl_RecordTemplatesActions.LoggedRelativeToID, " & _
                    "dbo.tbl_RecordTemplatesActions.LoggedRelativeToValue, " & _
                    "dbo.tbl_RecordTemplatesActions.NotificationWhenLogged, " & _
                    "dbo.tbl_RecordTemplatesActions.RelativeToID, " & _
                    "dbo.tbl_RecordTemplatesActions.RelativeToValue, " & _
                    "dbo.tbl_ActionTemplates.TemplateName, " & _
                    "dbo.tbl_ActionTemplates.ActionTitle " & _
                    "FROM dbo.tbl_RecordTemplatesActions INNER JOIN dbo.tbl_ActionTemplates " & _
                    "ON dbo.tbl_RecordTemplatesActions.ActionTemplateID = dbo.tbl_ActionTemplates.TemplateID " & _
                    "WHERE dbo.tbl_RecordTemplatesActions.TemplateID = " & intTemplateID.ToString & " " & _
                    "ORDER BY ActionTitle, InstanceID"

        Try
            Dim mydb As New SqlDatabase(strConnect)
            ds_TemplateTasks = mydb.ExecuteDataSet(CommandType.Text, strSQL)
            ' Renaming happens inside the Try. A query that returns no table makes this line
            ' throw, and the error is logged like a failed query.
            ds_TemplateTasks.Tables(0).TableName = "ActionTemplates"
            mydb = Nothing

        Catch ex As Exception
            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Call Template Tasks DataSet: " & ex.Source & " - " & ex.Message)
        End Try

        Return ds_TemplateTasks

    End Function

    ''' <summary>
    ''' Returns form links for a record template of the given type, ordered by form name and then
    ''' instance id descending. Uses the shared strSQL field.
    ''' </summary>
    Public Function Get_RecordTemplateForms(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer) As DataSet
        Dim ds_TemplateForms As New DataSet
        
        Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Build A List Of Forms For The Record Template")

        strSQL = "SELECT dbo.tbl_RecordTemplatesForms.TemplateID, dbo.tbl_RecordTemplatesForms.RecordTypeID, dbo.tbl_RecordTemplatesForms.FormID, dbo.tbl_RecordTemplatesForms.InstanceID, dbo.tbl_VFCTForms.FormName " & _
            "FROM dbo.tbl_RecordTemplatesForms INNER JOIN dbo.tbl_VFCTForms ON dbo.tbl_RecordTemplatesForms.FormID = dbo.tbl_VFCTForms.FormID " & _
            "WHERE(dbo.tbl_RecordTemplatesForms.RecordTypeID = " & intRecordTypeID.ToString & " AND dbo.tbl_RecordTemplatesForms.TemplateID = " & intTemplateID.ToString & ") " & _
            "ORDER BY dbo.tbl_VFCTForms.FormName, dbo.tbl_RecordTemplatesForms.InstanceID DESC"

        Try
            Dim mydb As New SqlDatabase(strConnect)
            ds_TemplateForms = mydb.ExecuteDataSet(CommandType.Text, strSQL)
            ds_TemplateForms.Tables(0).TableName = "RecordForms"
            mydb = Nothing

        Catch ex As Exception
            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to load Record Template Forms DataSet: " & ex.Source & " - " & ex.Message)
        End Try

        Return ds_TemplateForms

    End Function

    ''' <summary>
    ''' Attaches a form to a record in the forms database. It takes the form's next instance id,
    ''' then inserts the record-to-form link and a form status row whose ResponseID is the record
    ''' id. Returns True if the two inserts together affected any row. Errors are logged and return
    ''' False.
    ''' </summary>
    Public Function AddFormToRecord(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intFormID As Integer) As Boolean
        Dim blnResponse As Boolean = False
        Dim iresult As Integer = 0

        Try
            Dim iNextInstance As Integer = 0
            Dim ofd As New FormDetails
            Dim omydb As SqlDatabase

            ' The forms tables are reached through FCTDSN, a connection string separate from
            ' strConnect.
            ofd.ConnectionString = oGlobalSettings.FCTDSN
            iNextInstance = ofd.GetNextInstanceID(intFormID)

            ofd = Nothing

            strSQL = "INSERT INTO tbl_RecordForms (RecordID, RecordTypeID, FormID, InstanceID) " & _
                "VALUES (" & intRecordID.ToString & ", " & intRecordTypeID.ToString & ", " & intFormID.ToString & ", " & iNextInstance.ToString & ")"

            omydb = New SqlDatabase(oGlobalSettings.FCTDSN)

            iresult = omydb.ExecuteNonQuery(CommandType.Text, strSQL)

            strSQL = "INSERT INTO tbl_VFCTFormStatus (FormID, ResponseID, DateEntered, LastUpdated, InstanceID) " & _
                "VALUES (" & intFormID.ToString & ", " & intRecordID & ", '" & DBTools.DBDateWriteFormat(Now) & "', '" & DBTools.DBDateWriteFormat(Now) & "', " & iNextInstance.ToString & ")"

            ' Row counts are added together, so one successful insert is enough for a True result.
            iresult += omydb.ExecuteNonQuery(CommandType.Text, strSQL)


            If iresult > 0 Then
                blnResponse = True
            Else
                blnResponse = False
            End If

            omydb = Nothing

        Catch ex As Exception
            Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Failed to add Form to Record: " & intRecordID.ToString & " RecordTypeID: " & intRecordTypeID.ToString & " " & ex.Source & " - " & ex.Message)
            blnResponse = False
        End Try

        Return blnResponse

    End Function

    ''' <summary>
    ''' Writes an action notification audit entry (type 74) for a task and queues it for sending. It
    ''' returns the new audit id, and callers treat a value above 0 as success. Subject and message
    ''' come from the parent call's queue. They are parsed first for task fields, then for call
    ''' fields. The audit write uses the shared oTaskActionDetails, so Timer1_Elapsed must have set
    ''' its connection string.
    ''' </summary>
    Public Function CreateTaskNotification(ByVal oTaskDetails1 As TaskDetails, ByVal intHDUserID As Integer, ByVal blnIncludeAttachments As Boolean) As Integer
        Dim oCallDetailsE As New CallDetails
        Dim oQueueE As New QueueDetails
        Dim oActionDetailsE As New TaskActionDetails
        Dim oUtils1 As New utils1
        Dim oMailUtilE As New MailUtil
        Dim strSubject As String = String.Empty
        Dim strNote As String = String.Empty
        Dim strMessage As String = String.Empty
        Dim strEmailAddress As String = String.Empty
        Dim iResult As Integer = 0
        Dim iActionAttachmentsLog As Integer = 0
        Dim strGUID As String = String.Empty

        oCallDetailsE.ConnectionString = strConnect
        oQueueE.ConnectionString = strConnect
        oActionDetailsE.ConnectionString = strConnect
        oUtils1.ConnectionString = strConnect
        oMailUtilE.ConnectionString = strConnect

        ' The parent call is found through the task's RecordID, and its queue supplies the
        ' notification texts.
        oCallDetailsE.CallID = oTaskDetails1.RecordID
        oCallDetailsE.GetCallDetails()
        oQueueE.QueueID = oCallDetailsE.QueueID

        oQueueE.GetQueueDetails()

        strNote = "Action Notification "
        strEmailAddress = oTaskDetails1.AssignedToEmail

        strMessage = oQueueE.ANMessage
        ' The subject holds both the call tag and the task tag, each wrapped in its configured
        ' prefix and suffix.
        strSubject = oQueueE.ANSubject & " " & oGlobalSettings.CallTagPrefix & oTaskDetails1.RecordID.ToString & oGlobalSettings.CallTagSuffix & " " & oGlobalSettings.TaskTagPrefix & oTaskDetails1.TaskID.ToString & oGlobalSettings.TaskTagSuffix

        ' Task placeholders are parsed with the shared oMailUtil. Call placeholders are parsed
        ' next with the local instance, only when it can load the parent call.
        strSubject = oMailUtil.ParseActionMailText(oTaskDetails1, strSubject, intRegionID, 0)
        strMessage = oMailUtil.ParseActionMailText(oTaskDetails1, strMessage, intRegionID, 0)

        If oMailUtilE.GetCallDetails(oTaskDetails1.RecordID) Then
            strSubject = oMailUtilE.ParseMailText(strSubject, intRegionID)
            strMessage = oMailUtilE.ParseMailText(strMessage, intRegionID)
        End If

        'Write note to audit trail
        iResult = oTaskActionDetails.Update_AuditLog(oTaskDetails1.TaskID, oTaskDetails1.RecordID, 1, intSiteID, 74, intHDUserID, strNote, "", strEmailAddress, "", "", strSubject, strMessage, "", 0, 0, 0, 1)

        ' Copy all the Action Attachments to the newly created Audit Log entries if required.
        If blnIncludeAttachments Then
            ' When attachments are wanted, the task's attachment log entry is found, a fresh GUID
            ' is generated, and its attachments are copied onto the new audit entry.
            iActionAttachmentsLog = oTaskDetails1.IsActionAttachmentsLog(oTaskDetails1.TaskID, oTaskDetails1.RecordID, 1)
            strGUID = oUtils1.GUIDGen
            Call CopyActionAttachments(oTaskDetails1.RecordID, iActionAttachmentsLog, iResult, strGUID)
        End If

        ' Marks the new audit entry for sending under the configured site.
        oActionDetailsE.MarkForResend(iResult, intSiteID)

        oCallDetailsE = Nothing
        oQueueE = Nothing
        oActionDetailsE = Nothing
        oUtils1 = Nothing
        oMailUtilE = Nothing

        Return iResult
    End Function

    ''' <summary>
    ''' Copies each attachment of one audit entry onto another entry of the same call through
    ''' sp_CopyAttachment. The source call id is passed as the target too. Returns the number of
    ''' non-null SeqNum rows processed, whatever the procedure's RetVal output.
    ''' </summary>
    Public Function CopyActionAttachments(ByVal _intSourceCallID As Integer, ByVal intSourceActionCount As Integer, ByVal intTargetActionCount As Integer, ByVal _strTargetUpdateGUID As String) As Integer
        Dim myDB As SqlDatabase
        Dim ds As DataSet
        Dim iRec As Integer = 0
        Dim i As Integer = 0
        Dim cnt As Integer = 0
        Dim intSQLResult As Integer = 0
        Dim RetVal As Integer = 0
        Dim strSQL As String = String.Empty
        Dim SourceSeqNum As Integer = 0
        Dim obj As DbCommand

        myDB = New SqlDatabase(strConnect)

        ' Attachments are selected by audit action count alone, newest sequence number first.
        strSQL = "SELECT SeqNum FROM tbl_CallAuditAttach WHERE ActionCount = " & intSourceActionCount.ToString & " ORDER BY SeqNum DESC"
        ds = New DataSet
        ds = myDB.ExecuteDataSet(CommandType.Text, strSQL)

        For i = 0 To ds.Tables(0).Rows.Count - 1
            If IsDBNull(ds.Tables(0).Rows(i).Item("SeqNum")) = False Then

                cnt = cnt + 1

                SourceSeqNum = ds.Tables(0).Rows(i).Item("SeqNum")

                obj = myDB.GetStoredProcCommand("sp_CopyAttachment")

                myDB.AddInParameter(obj, "SourceCallID", SqlDbType.Int, _intSourceCallID)
                myDB.AddInParameter(obj, "SourceActionCount", SqlDbType.Int, intSourceActionCount)
                myDB.AddInParameter(obj, "SourceSeqNum", SqlDbType.Int, SourceSeqNum)
                myDB.AddInParameter(obj, "TargetCallID", SqlDbType.Int, _intSourceCallID)
                myDB.AddInParameter(obj, "TargetActionCount", SqlDbType.Int, intTargetActionCount)
                myDB.AddInParameter(obj, "TargetUpdateGUID", SqlDbType.NVarChar, _strTargetUpdateGUID)
                ' The replication value is a bit mask for the site. Example: SiteID 3 gives 2^3 =
                ' 8, and SiteID 0 gives 1.
                myDB.AddInParameter(obj, "TargetSysReplication", SqlDbType.Int, CInt(2 ^ intSiteID))
                myDB.AddOutParameter(obj, "RetVal", SqlDbType.Int, 4)

                intSQLResult = myDB.ExecuteNonQuery(obj)
                ' RetVal is read after execution, and a fresh command is created for each
                ' attachment.
                RetVal = CInt(myDB.GetParameterValue(obj, "RetVal"))
                obj.Dispose()
                obj = Nothing
            End If
        Next i

        ds.Dispose()
        ds = Nothing

        myDB = Nothing

        Return cnt

    End Function

    ''' <summary>
    ''' Writes a future logged date and the notification flag onto a task. When the date differs
    ''' from the in-memory one, it adds a type 91 audit entry. It also forces status 9 with a type
    ''' 55 audit entry when the task was not already in that status. Nothing further happens unless
    ''' the first update touched a row.
    ''' </summary>
    Public Function ChangeTaskLoggedDate(ByVal oTaskDetails As TaskDetails, ByVal datLoggedDate As DateTime, ByVal blnTaskNotificationWhenLogged As Boolean, ByVal intHDUSerID As Integer) As Boolean
        Dim strSQL As String = String.Empty
        Dim strNote As String = String.Empty
        Dim myDB As SqlDatabase
        Dim intSQLResult As Integer = 0
        Dim oDTF As DateFormatTools
        Dim oActionDetails As TaskActionDetails

        intSQLResult = 0
        oActionDetails = New TaskActionDetails
        oDTF = New DateFormatTools
        oDTF.Region = intRegionID
        oActionDetails.ConnectionString = strConnect

        myDB = New SqlDatabase(strConnect)

        ' The date is written with a fixed yyyy/MM/dd HH:mm:ss pattern, not through DBTools, and
        ' the flag goes through DBBoolean as 1 or 0.
        strSQL = "UPDATE tbl_Actions SET DateEntered = " & "'" & Format(datLoggedDate, "yyyy/MM/dd HH:mm:ss") & "', NotificationWhenLogged = " & DBBoolean(blnTaskNotificationWhenLogged) & " WHERE TaskID = " & oTaskDetails.TaskID.ToString
        intSQLResult = myDB.ExecuteNonQuery(CommandType.Text, strSQL)

        If intSQLResult > 0 Then
            ' From Log_Call, the in-memory DateEntered is the creation time, so this note records
            ' the move from now to the future logged date.
            If oTaskDetails.DateEntered <> datLoggedDate Then
                strNote = "Date Logged changed from " & oDTF.DisplayFormat(oTaskDetails.DateEntered) & " to " & oDTF.DisplayFormat(datLoggedDate)
                oActionDetails.Update_AuditLog(oTaskDetails.TaskID, oTaskDetails.RecordID, 1, intSiteID, 91, intHDUSerID, strNote, "", "", "", "", "", "", "", 0, 0, 1, 1)
            End If

            ' Log_Call already sets status 9 before saving, so this branch runs only for callers
            ' passing a task in another status.
            If oTaskDetails.ActionStatusID <> 9 Then
                strSQL = "UPDATE tbl_Actions SET ActionStatusID = 9 WHERE TaskID = " & oTaskDetails.TaskID.ToString
                intSQLResult = myDB.ExecuteNonQuery(CommandType.Text, strSQL)
                If intSQLResult > 0 Then
                    strNote = CStr(oGlobalSettings.SysLabels("SysLabel32")) & " Status changed from " & oTaskDetails.ActionStatus & " to " & Get_TaskStatus(9)
                    oActionDetails.Update_AuditLog(oTaskDetails.TaskID, oTaskDetails.RecordID, 1, intSiteID, 55, intHDUSerID, strNote, "", "", "", "", "", "", "", 0, 0, 1, 1)
                End If
            End If
        End If

        oActionDetails = Nothing
        oDTF = Nothing
        myDB = Nothing

    End Function

    ''' <summary>
    ''' Turns off the deferred notification flag after Process_DormantTasks has sent it. Returns
    ''' True when any row was updated.
    ''' </summary>
    Public Function ClearTaskNotificationWhenLogged(ByVal intTaskID As Integer) As Boolean
        Dim blnResponse As Boolean = False
        Dim myDB As SqlDatabase
        Dim intSQLResult As Integer = 0
        Dim strSQL As String = String.Empty
        Dim strNote As String = String.Empty

        intSQLResult = 0

        myDB = New SqlDatabase(strConnect)

        strSQL = "UPDATE tbl_Actions SET NotificationWhenLogged = 0 WHERE TaskID = " & intTaskID.ToString
        intSQLResult = myDB.ExecuteNonQuery(CommandType.Text, strSQL)

        If intSQLResult > 0 Then
            blnResponse = True
        End If

        myDB = Nothing

        Return blnResponse

    End Function

    ''' <summary>
    ''' Maps a Boolean to the 1 or 0 literal embedded in SQL text.
    ''' </summary>
    Private Function DBBoolean(ByVal blnIn As Boolean) As String
        Dim strResponse As String = String.Empty

        If blnIn Then
            strResponse = "1"
        Else
            strResponse = "0"
        End If

        Return strResponse

    End Function

    ''' <summary>
    ''' Applies a culture name to the current thread's formatting and UI culture. A blank name
    ''' changes nothing. An invalid name is caught and its text kept in strCultureError. The return
    ''' value is True in every case. Timer1_Elapsed calls it on each tick because timer ticks run on
    ''' pool threads.
    ''' </summary>
    Public Function ChangeCulture(ByVal strCulture As String) As Boolean

        If strCulture = "" Then
        Else

            strCultureError = "" ' successful default 

            Try
                ' Passing False ignores the user's regional overrides, so dates format and parse
                ' the same under any service account.
                Thread.CurrentThread.CurrentCulture = New CultureInfo(strCulture, False)
                Thread.CurrentThread.CurrentUICulture = New CultureInfo(strCulture, False)

            Catch ex As Exception
                strCultureError = ex.Source & " - " & ex.Message & " - " & ex.StackTrace

            End Try

        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns the connectionString attribute of the entry named sqlserverconnectionstring in the
    ''' file's first connectionStrings element. Any failure, such as a missing file or missing
    ''' element, is swallowed and yields an empty string. The constructor then falls back to the DSN
    ''' setting.
    ''' </summary>
    Public Function GetXMLConnectionString(ByVal strCSXMLFile As String) As String
        Dim strConnectionString As String = String.Empty

        ' The connectionStrings XML file should be in the same directory as this executable
        If (InStr(strCSXMLFile, "\", vbTextCompare) = 0) Then
            ' A bare file name is taken from the executable's folder, with a backslash added when
            ' the base path lacks one.
            Dim tmpPath As String = AppDomain.CurrentDomain.BaseDirectory
            If Len(tmpPath) <> 0 Then
                If Not Mid(tmpPath, Len(tmpPath), 1) = "\" Then
                    tmpPath = tmpPath & "\"
                End If
            End If
            strCSXMLFile = tmpPath & strCSXMLFile
        End If

        Dim xmlDoc As XmlDocument = New XmlDocument
        ' With no resolver, external DTDs or entities referenced by the file are not fetched while
        ' loading.
        xmlDoc.XmlResolver = Nothing

        Try
            xmlDoc.Load(strCSXMLFile)

            ' If no connectionStrings element exists, the node is Nothing and reading ChildNodes
            ' throws, which the Catch turns into an empty result.
            Dim xmlNode As XmlNode = xmlDoc.GetElementsByTagName("connectionStrings").[Item](0)
            Dim xmlChildren As XmlNodeList = xmlNode.ChildNodes
            Dim xmlAtts As XmlAttributeCollection
            Dim xmlChild As XmlNode
            Dim xmlAttr As XmlAttribute
            Dim x_Name As String = String.Empty
            Dim x_ConnectionString As String = String.Empty

            For Each xmlChild In xmlChildren
                x_Name = String.Empty
                x_ConnectionString = String.Empty
                xmlAtts = xmlChild.Attributes
                If xmlAtts IsNot Nothing Then
                    For Each xmlAttr In xmlAtts
                        ' process the name attribute
                        If String.Compare(xmlAttr.Name, "name") = 0 Then
                            ' The name is read as InnerXml, so escaped characters stay in their
                            ' markup form. The connection string is read through Value, which
                            ' gives the unescaped text.
                            x_Name = xmlAttr.InnerXml.ToString()

                        End If

                        ' Attribute names are compared case-sensitively, while the entry name
                        ' below is compared after lowercasing.
                        If String.Compare(xmlAttr.Name, "connectionString") = 0 Then
                            x_ConnectionString = xmlAttr.Value

                        End If

                    Next
                End If

                ' The Named DSN that's used by all BelroLor Services will be "sqlserverconnectionstring"
                If x_Name.ToLower = "sqlserverconnectionstring" Then
                    ' There is no early exit, so if several entries carry this name, the last one
                    ' wins.
                    strConnectionString = x_ConnectionString
                End If

            Next

        Catch ex As Exception
            ' Do nothing

        End Try

        ' Clean-up our reference to the XmlDocument
        xmlDoc = Nothing

        ' An empty result tells the constructor to try the DSN app setting next.
        Return strConnectionString

    End Function

End Class
