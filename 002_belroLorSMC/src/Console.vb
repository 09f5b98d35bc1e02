' Drives a Windows Forms setup console that connects to SQL Server, creates or upgrades the
' application database from script files, hosts the settings screens in tabs and launches a
' Windows service installer. The link labels set the shared intActionID (1 new database, 2
' configure, 3 mail components, 4 upgrade) and choose which tab pages are visible. Button1 builds
' strConnectionString, and TestConnection checks it against the rights that action needs. Running
' scripts is a chain in which each step starts on a new thread, immediately re-invokes itself on
' the UI thread, and starts the next step when ExecuteSQLScriptFile reported no failure:
' ReplaceScriptDBName, then the create, structure, data and dictionary scripts, then
' SetPermissions for a new database. The final step raises eventScriptComplete, whose handler
' reconnects to the new database through InitialiseNewConnectionString.
Imports AlreRen.belroLor.Library
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Threading
Imports System.IO
Imports System.Configuration
Imports Microsoft.Win32
Imports System.Data


Partial Public Class Console
    Inherits System.Windows.Forms.Form

    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)

    Dim objDataTable As New DataTable("AppSettings")
    ''' <summary>
    ''' Holds the most recently started worker thread; each step of the script chain and the service
    ''' installer assign a new thread here, so it only ever refers to the latest one.
    ''' </summary>
    Dim objThread As Thread
    ''' <summary>
    ''' Selected workflow, set by the link handlers: 1 creates a new database, 2 configures the
    ''' application, 3 installs mail components, 4 upgrades. TestConnection, the script chain and
    ''' DisplayAvailableTabs all branch on it, and InitialiseNewConnectionString resets it to 2.
    ''' </summary>
    Public Shared intActionID As Integer
    Dim strErrorMessage As String

    Public Delegate Sub ScriptCompleteDelegate()
    ''' <summary>
    ''' Button1_Click hands it the connection string just tested and then asks it to load its
    ''' settings.
    ''' </summary>
    Public Shared oGlobalSettings As New GlobalSettings()
    ''' <summary>
    ''' Empty means there is no tested connection. TestConnection clears it on failure, the link
    ''' handlers and every script step check it, and ExecuteDBCreateScript retargets it from master
    ''' to the new database.
    ''' </summary>
    Public Shared strConnectionString As String = ""
    ''' <summary>
    ''' Set to 'SQL' or 'WinNT' by the two authentication radio handlers.
    ''' </summary>
    Public Shared strAuthenticationType As String = "WinNT"
    Public Shared strBasePath As String = Application.StartupPath
    ''' <summary>
    ''' Lazy-load flags for the application and database tabs. TestConnection resets blnDSNLoaded
    ''' after each successful connect, so the database tab is rebuilt for the new connection string.
    ''' </summary>
    Public Shared blnSettingsLoaded As Boolean = False
    Public Shared blnDSNLoaded As Boolean = False

    ''' <summary>
    ''' Default server name; Button1_Click overwrites it from the form before each connect.
    ''' </summary>
    Public Shared strServerName As String = "(local)"
    ''' <summary>
    ''' Name of the database created by the last completed script run. While it is set, the install
    ''' and upgrade links prefill it instead of master.
    ''' </summary>
    Public Shared strBelroLorDatabase As String = ""
    ''' <summary>
    ''' Last values typed into the connection form, copied by Button1_Click. With Windows
    ''' authentication, strUsername is replaced by the current domain and user name.
    ''' </summary>
    Public Shared strDatabase As String = ""
    Public Shared strUsername As String = ""
    Public Shared strPassword As String = ""

    Private oSQLProcess As Process
    Private strCurrentOutputFile As String = ""
    ''' <summary>
    ''' Every tab page in designer order, captured once at load. DisplayAvailableTabs re-adds pages
    ''' by their index in this list, so index 0 is the connection page.
    ''' </summary>
    Private aryOriginalTabs As New ArrayList
    ''' <summary>
    ''' True while DisplayAvailableTabs removes and re-adds pages, so the selection handler skips
    ''' its lazy loading.
    ''' </summary>
    Private blnPopulatingTabs As Boolean = False
    ''' <summary>
    ''' Encodes and decodes the password kept in appSettings.
    ''' </summary>
    Private oMyEncryptDecrypt As New MyEncryption

    ''' <summary>
    ''' eventScriptComplete is raised by SetPermissions or
    ''' ExecuteDictionaryScript, and the handler reaches the form through Invoke. Invoke returns
    ''' once ScriptComplete returns.
    ''' </summary>
    Private Sub OnScriptComplete()
        ' Invoke runs ScriptComplete on the UI thread
        Me.Invoke(New ScriptCompleteDelegate(AddressOf ScriptComplete))

    End Sub

    ''' <summary>
    ''' Runs on the UI thread at the end of a successful chain. InitialiseNewConnectionString
    ''' reconnects with action 2, which already reshapes the tabs inside TestConnection. The
    ''' DisplayAvailableTabs call after it then replaces that layout with all four pages and selects
    ''' the second.
    ''' </summary>
    Public Sub ScriptComplete()
        Me.Focus()
        DatabaseUpdateSuccess()
        InitialiseNewConnectionString()
        DisplayAvailableTabs("0,1,2,3", 0)
        TabControl1.SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' Raised by SetPermissions after a new-database run and by ExecuteDictionaryScript after an
    ''' upgrade. btnExecuteScripts_Click attaches OnScriptComplete to it.
    ''' </summary>
    Public Event eventScriptComplete()


    Public Sub DatabaseUpdateSuccess()
        MsgBox("Congratulations! You have successfully updated the database for belroLor. Click 'OK' to continue configuring the application.", MsgBoxStyle.OkOnly)
    End Sub

    Private Sub Console_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Load up app info
        LoadInformationScreen()
        LoadAboutUsInfo()

        ' Load the tab pages into the Array Collection
        For intCounter As Integer = 0 To TabControl1.TabCount - 1
            ' The snapshot must be taken before any call to DisplayAvailableTabs, which removes
            ' pages and re-adds them only from this list.
            aryOriginalTabs.Add(TabControl1.TabPages(intCounter))
        Next


        'Check if its 32bit
        Dim strProcessorIdentifier As String = Registry.LocalMachine.OpenSubKey("Hardware\Description\System\CentralProcessor\0").GetValue("Identifier").ToString
        ' The first processor's registry Identifier decides the default folders: an identifier
        ' containing 'x86' gets the plain Program Files paths, and anything else gets the Program
        ' Files (x86) paths.
        If strProcessorIdentifier.Contains("x86") Then
            txtWinsInstaller.Text = "C:\Program Files\AlreRen\BelroLor\BelroLorWindowsServices\"
            txtXMLScript.Text = "C:\Program Files\AlreRen\BelroLor\Setup\SQLScripts"
        Else
            txtWinsInstaller.Text = "C:\Program Files (x86)\AlreRen\BelroLor\BelroLorWindowsServices\"
            txtXMLScript.Text = "C:\Program Files (x86)\AlreRen\BelroLor\Setup\SQLScripts"
        End If


    End Sub

    ''' <summary>
    ''' Hosts the library's splash control, docked to fill the intro panel.
    ''' </summary>
    Public Sub LoadInformationScreen()
        'Load up the splash screen into the information panel
        Dim Splash As AlreRen.belroLor.Library.SplashControl
        Splash = New AlreRen.belroLor.Library.SplashControl
        Splash.Dock = DockStyle.Fill
        Splash.BorderStyle = BorderStyle.FixedSingle
        IntroPanel.Controls.Add(Splash)

    End Sub

    Public Sub LoadAboutUsInfo()
        Dim objProject As New AlreRen.belroLor.Library.ProjectInfo
        StatusBarPanel1.Text = "  " + objProject.Copyright
    End Sub

    ''' <summary>
    ''' Builds strConnectionString from the form and tests it. When both server and database are
    ''' empty, only the database message shows, because the second check overwrites the first.
    ''' Parentheses are stripped from the server name, so '(local)' becomes 'local'.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        'Establish connection to SQL server
        strServerName = txtServerName.Text
        strUsername = txtUsername.Text
        strPassword = txtPassword.Text
        strDatabase = txtDatabase.Text

        Dim strErrorMessage As String = ""
        If strServerName = "" Then
            strErrorMessage = "Please enter server name before connecting"
        End If


        If strDatabase = "" Then
            strErrorMessage = "Please enter the database you wish to connect."
        End If

        If strErrorMessage = "" Then
            If radWinNT.Checked = True Then
                strConnectionString = "Server=" + Replace(Replace(strServerName, ")", ""), "(", "") + "; Database=" + strDatabase + "; Integrated Security=SSPI;"
                strUsername = System.Environment.UserDomainName + "\" + System.Environment.UserName
            Else
                strConnectionString = "Server=" + Replace(Replace(strServerName, ")", ""), "(", "") + "; Database=" + strDatabase + "; uid=" + strUsername + "; pwd=" + strPassword + ";"
            End If

            ' TestConnection empties strConnectionString when the check fails, so after a failure
            ' the global settings receive an empty connection string.
            TestConnection(strDatabase, strUsername)

            oGlobalSettings.ConnectionString = strConnectionString
            oGlobalSettings.LoadGlobalSettings()
        Else
            MsgBox(strErrorMessage, MsgBoxStyle.OkOnly)
        End If

    End Sub

    ''' <summary>
    ''' Checks the connection for the current action and then shapes the UI. Actions 1 and 4 need
    ''' server-level create rights, while the other actions only need the named database to answer a
    ''' catalog query. The login looked up is the shared strUsername, not the Username argument, and
    ''' the strDatabase argument hides the shared field of the same name. An exception only shows
    ''' its message, leaving strConnectionString as built.
    ''' </summary>
    Public Sub TestConnection(ByVal strDatabase As String, Optional ByVal Username As String = "")
        'Test settings and return results

        Dim blnAccessFlag As Boolean = False
        Dim intSQLVersion As Integer = 0
        Dim dbDataReader As SqlDataReader = Nothing
        Dim strQuery As String

        Try

            Dim db As SqlDatabase = New SqlDatabase(strConnectionString)

            If intActionID = 1 Or intActionID = 4 Then

                strQuery = "SELECT " + " SERVERPROPERTY('productversion') As SQLVersion"
                dbDataReader = db.ExecuteReader(CommandType.Text, strQuery)

                If dbDataReader.Read Then
                    ' The major version is taken from productversion. For '8.00.2039' the first
                    ' dot is at position 2, Mid takes '8.' and CInt gives 8; '10.50.1600' gives
                    ' 10. If no row comes back the value stays 0, which selects the sys view.
                    intSQLVersion = CInt(Mid(CStr(dbDataReader("SQLVersion")), 1, InStr(CStr(dbDataReader("SQLVersion")), ".", CompareMethod.Text)))
                End If

                dbDataReader.Close()

                ' Check if SQL version is 8
                If intSQLVersion = 8 Then
                    ' Version 8 exposes syslogins under dbo; later versions expose it under sys.
                    strQuery = "SELECT * FROM [master].[dbo].[syslogins] WHERE loginname = @LoginName"
                Else
                    strQuery = "SELECT * FROM [master].[sys].[syslogins] WHERE loginname = @LoginName"
                End If

                ' The login name is bound as a parameter rather than joined into the query text.
                Dim dbLoginCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(strQuery)
                db.AddInParameter(dbLoginCommand, "@LoginName", DbType.String, strUsername)
                dbDataReader = CType(db.ExecuteReader(dbLoginCommand), SqlDataReader)

                ' Access requires hasaccess plus at least one of sysadmin, serveradmin or
                ' dbcreator. If no login row matches, the flag stays False.
                If dbDataReader.Read Then
                    'Check if the user has the correct access level
                    If CBool(dbDataReader("hasaccess")) AndAlso (CBool(dbDataReader("sysadmin")) Or CBool(dbDataReader("serveradmin")) Or CBool(dbDataReader("dbcreator"))) Then
                        blnAccessFlag = True
                    End If
                End If

                dbDataReader.Close()
                dbDataReader = Nothing

            Else

                ' A row only comes back when the connected database is the named one and has at
                ' least one table or view column visible to the login, so an empty database fails
                ' this check.
                strQuery = "SELECT TOP 1 * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_CATALOG = @DatabaseName"
                Dim dbCatalogCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(strQuery)
                db.AddInParameter(dbCatalogCommand, "@DatabaseName", DbType.String, strDatabase)
                dbDataReader = CType(db.ExecuteReader(dbCatalogCommand), SqlDataReader)

                If dbDataReader.Read Then
                    blnAccessFlag = True
                End If

                dbDataReader.Close()
                dbDataReader = Nothing

            End If

            ' On failure the connection string is emptied, so the link handlers and script steps
            ' treat the user as not connected.
            If blnAccessFlag = False Then

                If intActionID = 1 Or intActionID = 4 Then
                    'Clear connection string as user did not have access right to database
                    strConnectionString = ""
                    MsgBox("User '" & strUsername & "' does not have the access rights to 'CREATE' / 'ALTER' database.")
                Else
                    strConnectionString = ""
                    MsgBox("Error connecting to belroLor database.", MsgBoxStyle.OkOnly)
                End If

            Else
                ' On success the connection string is shown, and the database tab is forced to
                ' rebuild on its next visit.
                txtConnString.Text = strConnectionString
                blnDSNLoaded = False

                'Connection success
                RecordConnectionLog("Connection succeeded!")

                ' Only the configure action saves settings, and only when the remember box is
                ' ticked.
                If intActionID = 2 Then
                    If chkRemConnect.Checked = True Then
                        SaveConnectionSettings()
                        RecordConnectionLog("SQL connection saved and remembered!")
                    End If
                End If

                ' Create and upgrade reveal the script panel. Create also locks the connection
                ' panel until InitialiseNewConnectionString re-enables it after the chain.
                If intActionID = 1 Then
                    ScriptPanel.Visible = True
                    Label16.Text = "Create new database for belroLor"
                    Label16.Refresh()
                    Label28.Text = "Locate database creation script (dbcreate.xml)"
                    Label28.Refresh()
                    ConnectPanel.Enabled = False
                ElseIf intActionID = 4 Then
                    ScriptPanel.Visible = True
                    Label16.Text = "Update database for belroLor"
                    Label16.Refresh()
                    Label28.Text = "Locate database upgrade script (dbupgrade.xml)"
                    Label28.Refresh()
                Else
                    ' Configure shows the connection, application and database pages with the
                    ' first one selected. Mail install shows the connection page and original page
                    ' 1, and selects page 1.
                    If intActionID = 2 Then
                        'user is configuring the application
                        DisplayAvailableTabs("0,2,3", 0)
                        ScriptPanel.Visible = False
                    ElseIf intActionID = 3 Then
                        'user is installing mail components
                        DisplayAvailableTabs("0,1", 1)
                        ScriptPanel.Visible = False
                    End If
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Fills the connection boxes from appSettings, skipping empty values so anything already typed
    ''' survives. A stored username switches the form to SQL authentication. The stored password
    ''' goes through ExtendedSimpleEncryptDecrypt with 21 and 2, matching SaveConnectionSettings,
    ''' which writes it with 21 and 1.
    ''' </summary>
    Public Sub LoadConnectionSettings()
        Dim strTempServer As String
        Dim strTempDatabase As String
        Dim strTempUsername As String
        Dim strTempPassword As String

        strTempServer = ConfigurationManager.AppSettings("Server")
        strTempDatabase = ConfigurationManager.AppSettings("Database")
        strTempUsername = ConfigurationManager.AppSettings("Username")
        strTempPassword = ConfigurationManager.AppSettings("Password")

        If strTempServer <> "" Then
            txtServerName.Text = strTempServer
        End If

        If strTempDatabase <> "" Then
            txtDatabase.Text = strTempDatabase
        End If

        If strTempUsername <> "" Then
            radUserpass.Checked = True
            txtUsername.Text = strTempUsername
        End If

        If strTempPassword <> "" Then
            txtPassword.Text = oMyEncryptDecrypt.ExtendedSimpleEncryptDecrypt(strTempPassword, 21, 2)
        End If

    End Sub


    ''' <summary>
    ''' Rewrites the values of existing appSettings keys in belroLor-SMC.exe.config beside the
    ''' executable. It adds no keys, so Server, Username, Password and Database must already be
    ''' present in the file.
    ''' </summary>
    Public Sub SaveConnectionSettings()

        Dim strConfigKey As String
        Dim TempXMLAttribute As System.Xml.XmlAttribute
        Dim TempValueAttribute As System.Xml.XmlAttribute = Nothing
        Dim TempXMLNode As System.Xml.XmlNode
        Dim xmlConfig As New Xml.XmlDocument
        Dim xmlElements As Xml.XmlElement
        Dim aeConfigAttributes As Xml.XmlAttributeCollection
        Dim blnAtAppSection As Boolean

        xmlConfig.Load(Application.StartupPath & "/belroLor-SMC.exe.config")
        ' Only the first appSettings element is edited.
        xmlElements = xmlConfig.GetElementsByTagName("appSettings").Item(0)

        blnAtAppSection = False

        'Get node values
        For Each TempXMLNode In xmlElements
            strConfigKey = ""

            aeConfigAttributes = TempXMLNode.Attributes()
            Try
                ' Child nodes whose name contains '#', such as comments and whitespace, are
                ' skipped. For the rest, the key attribute picks which form value is written into
                ' the value attribute.
                If InStr(TempXMLNode.Name, "#", CompareMethod.Text) = 0 Then
                    For Each TempXMLAttribute In aeConfigAttributes
                        If String.Compare(TempXMLAttribute.Name, "key") = 0 Then
                            strConfigKey = TempXMLAttribute.InnerXml.ToString
                        End If
                        If String.Compare(TempXMLAttribute.Name, "value") = 0 Then
                            ' Store the config setting for modification
                            TempValueAttribute = TempXMLAttribute
                        End If
                    Next

                    ' Store the config value
                    Select Case strConfigKey
                        Case "Server"
                            TempValueAttribute.Value = txtServerName.Text
                        Case "Username"
                            ' With Windows authentication both username and password are blanked,
                            ' so LoadConnectionSettings does not switch the form to SQL
                            ' authentication later.
                            If radWinNT.Checked = True Then
                                TempValueAttribute.Value = ""
                            Else
                                TempValueAttribute.Value = txtUsername.Text
                            End If
                        Case "Password"
                            If radWinNT.Checked = True Then
                                TempValueAttribute.Value = ""
                            Else
                                TempValueAttribute.Value = oMyEncryptDecrypt.ExtendedSimpleEncryptDecrypt(txtPassword.Text, 21, 1)
                            End If
                        Case "Database"
                            TempValueAttribute.Value = txtDatabase.Text
                    End Select
                End If
            Catch exError As Exception
                ' A failure names the key and stops the loop, but the file is still saved below
                ' with any values already changed.
                MsgBox(UCase(strConfigKey) + ": " + exError.Message)
                Exit For
            End Try
        Next

        ' Saved back to the same path it was read from.
        xmlConfig.Save(Application.StartupPath & "/belroLor-SMC.exe.config")
    End Sub

    ''' <summary>
    ''' Keeps strAuthenticationType in step with the radio and enables the credential boxes.
    ''' Button1_Click reads the radios directly, not this field.
    ''' </summary>
    Private Sub radUserpass_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radUserpass.CheckedChanged
        If radUserpass.Checked Then
            strAuthenticationType = "SQL"
            txtUsername.Enabled = True
            txtPassword.Enabled = True
            txtUsername.BackColor = System.Drawing.SystemColors.Window
            txtPassword.BackColor = System.Drawing.SystemColors.Window
        End If
    End Sub

    ''' <summary>
    ''' Greys out the credential boxes for Windows authentication and records 'WinNT'.
    ''' </summary>
    Private Sub radWinNT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radWinNT.CheckedChanged
        If radWinNT.Checked Then
            strAuthenticationType = "WinNT"
            txtUsername.Enabled = False
            txtPassword.Enabled = False
            txtUsername.BackColor = System.Drawing.SystemColors.ControlLight
            txtPassword.BackColor = System.Drawing.SystemColors.ControlLight
        End If
    End Sub

    ''' <summary>
    ''' Builds the settings controls lazily on the first visit to each tab. The database control is
    ''' rebuilt whenever blnDSNLoaded was reset, and its shared connection string is refreshed on
    ''' every visit, even without a rebuild. Nothing runs while DisplayAvailableTabs is rearranging
    ''' pages.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Dim AppSettings As ApplicationSettings
        Dim DbSettings As DatabaseSettings

        If Not blnPopulatingTabs Then
            If TabControl1.SelectedTab.Name = "TabDatabase" Then

                DbSettings = New DatabaseSettings

                If Not blnDSNLoaded Then
                    TabDatabase.Controls.Clear()
                    DbSettings.Dock = DockStyle.Fill
                    TabDatabase.Controls.Add(DbSettings)
                    blnDSNLoaded = True
                End If

                DatabaseSettings.strConnectionString = strConnectionString

            ElseIf TabControl1.SelectedTab.Name = "TabApplication" Then

                If Not blnSettingsLoaded Then
                    TabApplication.Controls.Clear()
                    AppSettings = New ApplicationSettings
                    AppSettings.Dock = DockStyle.Fill
                    TabApplication.Controls.Add(AppSettings)
                    blnSettingsLoaded = True
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets the form to Windows authentication and drops the current connection, so the link
    ''' handlers treat the user as not connected.
    ''' </summary>
    Public Sub ClearConnection()
        txtServerName.Text = "(localhost)"
        txtUsername.Text = ""
        txtPassword.Text = ""
        radWinNT.Checked = True
        txtDatabase.Text = ""
        strConnectionString = ""
        txtConnString.Text = ""
    End Sub

    Public Sub RecordConnectionLog(ByVal strMessage As String)
        ' The script threads log here too: the text box is written on the form's own thread
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String)(AddressOf RecordConnectionLog), strMessage)
            Exit Sub
        End If
        ' Each entry is the short date, the short time, a tab and the message.
        Dim objDateTime As New DateTime
        objDateTime = Now
        txtConnectLog.AppendText(objDateTime.ToShortDateString & " " & objDateTime.ToShortTimeString & vbTab & strMessage & vbNewLine)
        txtConnectLog.ScrollToCaret()
        txtConnectLog.Refresh()
    End Sub

    ''' <summary>
    ''' Replaces the visible pages with the listed entries of aryOriginalTabs, in the listed order,
    ''' and selects the page at list position SelectedTabID. For example, '0,2,3' with 2 shows
    ''' original pages 0, 2 and 3 and selects page 3.
    ''' </summary>
    Public Sub DisplayAvailableTabs(ByVal TabValues As String, ByVal SelectedTabID As Integer)

        Dim i, j As Integer

        ' Set flag to indicate controls are being manipulated
        blnPopulatingTabs = True

        ' Remove the tab pages from the control
        For i = 0 To TabControl1.TabCount - 1
            ' Always removing index 0, TabCount times, empties the control however many pages it
            ' held.
            TabControl1.TabPages.RemoveAt(0)
        Next

        ' For the configure action the suppression flag is dropped before pages are re-added, so
        ' selection changes made while adding reach the tab handler's lazy loading. The link
        ' handlers call this before assigning intActionID, so for them the value tested here is
        ' the previous action.
        If intActionID = 2 Then
            blnPopulatingTabs = False
        End If

        Dim aryTemp() As String

        aryTemp = Split(TabValues, ",")

        ' Add the tab pages in the order defined in the arguments
        For i = 0 To UBound(aryTemp)

            ' Each piece goes through CInt, so ' 2' with a space still works, but an empty piece
            ' from a trailing comma throws, as does an index beyond aryOriginalTabs.
            TabControl1.TabPages.Add(CType(aryOriginalTabs.Item(CInt(aryTemp(i))), TabPage))

            ' SelectedTabID is a position in TabValues, not an original page index.
            If SelectedTabID = i Then
                TabControl1.SelectedTab = CType(aryOriginalTabs.Item(CInt(aryTemp(i))), TabPage)
            End If
        Next
        blnPopulatingTabs = False

    End Sub


    ''' <summary>
    ''' Restores the default image on each workflow link and hides the remember checkbox; only the
    ''' configure link shows it again.
    ''' </summary>
    Public Sub ResetLinkIcons()
        'Reset all the icons with arrows
        lblNewInstall.Image = ImageList1.Images(2)
        lblInstallMail.Image = ImageList1.Images(1)
        lblConfig.Image = ImageList1.Images(0)
        lblUpgrade.Image = ImageList1.Images(2)

        'Reset flags and checkbox after selection has changed
        chkRemConnect.Visible = False
        chkRemConnect.Checked = False
    End Sub

    ''' <summary>
    ''' Configure workflow. Without a connection only the connection page shows. With one, the
    ''' connection, application and database pages show, and the last is selected (list position 2
    ''' is original page 3).
    ''' </summary>
    Private Sub lblConfig_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblConfig.LinkClicked

        If strConnectionString = "" Then
            ' Show connection tab
            DisplayAvailableTabs("0", 0)
        Else
            ' Show all tabs except for web services
            DisplayAvailableTabs("0,2,3", 2)
        End If

        intActionID = 2

        If strConnectionString = "" Then
            txtDatabase.Text = ""
        End If

        ' Configure lets the user type any database, unlike install and upgrade, which lock the
        ' box.
        txtDatabase.BackColor = System.Drawing.SystemColors.Window
        txtDatabase.ReadOnly = False

        ScriptPanel.Visible = False

        Panel12.Visible = False
        Panel2.Visible = True

        'reset everythings to unclick state
        ResetLinkIcons()

        ' The active link gets the arrow image from the images folder beside the executable;
        ' Image.FromFile throws if that file is absent.
        lblConfig.Image = Image.FromFile(Application.StartupPath & "/images/arrow.jpg")
        chkRemConnect.Visible = True
        ' Saved settings are loaded last, so they override the database box emptied above.
        LoadConnectionSettings()

    End Sub

    ''' <summary>
    ''' Mail component workflow. It shows the connection page and original page 1, selecting page 1,
    ''' and restores the database name from the last connection attempt.
    ''' </summary>
    Private Sub lblInstallMail_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblInstallMail.LinkClicked

        ' Show connection and web services tab only
        DisplayAvailableTabs("0,1", 1)

        intActionID = 3

        txtDatabase.Text = strDatabase
        txtDatabase.ReadOnly = False
        txtDatabase.BackColor = System.Drawing.SystemColors.Window

        'show connection page
        ScriptPanel.Visible = False
        Panel12.Visible = False
        Panel2.Visible = True

        'reset everythings to unclick state
        ResetLinkIcons()
        lblInstallMail.Image = Image.FromFile(Application.StartupPath & "/images/arrow.jpg")

    End Sub


    ''' <summary>
    ''' New-database workflow. The database box is fixed to master by default and made read-only, so
    ''' TestConnection checks server-level create rights. After a completed run, the box holds the
    ''' new database instead.
    ''' </summary>
    Private Sub lblNewInstall_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblNewInstall.LinkClicked

        'Check if we have already established the dbcreate connection string

        If strConnectionString = "" Then
            'Clear all tabs except the connection tab
            DisplayAvailableTabs("0", 0)
        Else
            'Display script tab
            ScriptPanel.Visible = True
            Label16.Text = "Create new database for belroLor"
            Label16.Refresh()
            Label28.Text = "Locate database creation script (dbcreate.xml)"
            Label28.Refresh()

            'Check whether the connection string still points to the master database
            If InStr(strConnectionString, "master;", CompareMethod.Text) Then
                DisplayAvailableTabs("0", 0)
            Else
                DisplayAvailableTabs("0,1,2,3", 0)
            End If
        End If

        intActionID = 1

        ' strBelroLorDatabase is set only by InitialiseNewConnectionString after a completed
        ' script run.
        If strBelroLorDatabase <> "" Then
            txtDatabase.Text = strBelroLorDatabase
        Else
            txtDatabase.Text = "master"
        End If
        txtDatabase.ReadOnly = True
        txtDatabase.BackColor = System.Drawing.SystemColors.ControlLight

        'show connection page
        Panel12.Visible = False
        Panel2.Visible = True

        'reset everythings to unclick state
        ResetLinkIcons()

        'set the clicked 'lnk' to display the arrow icon to represent currently active
        lblNewInstall.Image = Image.FromFile(Application.StartupPath & "/images/arrow.jpg")

    End Sub

    ''' <summary>
    ''' Upgrade workflow. It matches the new-database link except for the labels and action 4, which
    ''' btnExecuteScripts_Click runs without the database-exists prompt.
    ''' </summary>
    Private Sub lblUpgrade_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblUpgrade.LinkClicked

        If strConnectionString = "" Then
            'Clear all tabs except the connection tab
            DisplayAvailableTabs("0", 0)
        Else
            'Display script tab
            ScriptPanel.Visible = True
            Label16.Text = "Update database for belroLor"
            Label16.Refresh()
            Label28.Text = "Locate database update script (dbupdate.xml)"
            Label28.Refresh()

            'Check whether the connection string still points to the master database
            If InStr(strConnectionString, "master;", CompareMethod.Text) Then
                DisplayAvailableTabs("0", 0)
            Else
                DisplayAvailableTabs("0,1,2,3", 0)
            End If
        End If

        intActionID = 4

        If strBelroLorDatabase <> "" Then
            txtDatabase.Text = strBelroLorDatabase
        Else
            txtDatabase.Text = "master"
        End If

        txtDatabase.ReadOnly = True
        txtDatabase.BackColor = System.Drawing.SystemColors.ControlLight

        'show connection page
        Panel12.Visible = False
        Panel2.Visible = True

        'reset everythings to unclick state
        ResetLinkIcons()

        'set the clicked 'lnk' to display the arrow icon to represent currently active
        lblUpgrade.Image = Image.FromFile(Application.StartupPath & "/images/arrow.jpg")


    End Sub

    ''' <summary>
    ''' Picks the XML manifest and resolves its three script names. When FileName comes back empty
    ''' the box keeps its current text; if that is a folder path, FileInfo.Exists reports false and
    ''' execution stays disabled.
    ''' </summary>
    Private Sub btnBrowserXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowserXML.Click

        'opens dialog and saves a xml file path selection
        OpenFileDialog1.InitialDirectory = txtXMLScript.Text
        OpenFileDialog1.Filter = "Configuration files (*.xml)|*.xml"
        OpenFileDialog1.ShowDialog()
        If OpenFileDialog1.FileName <> "" Then
            txtXMLScript.Text = OpenFileDialog1.FileName
        End If
        OpenFileDialog1.Dispose()

        If txtXMLScript.Text <> "" Then

            Dim SQLScriptsNodeList As System.Xml.XmlNodeList
            Dim SQLScriptNode As System.Xml.XmlNode
            Dim SQLXMLScript As System.IO.FileInfo
            Dim SQLScriptsNodes As System.Xml.XmlNodeList
            Dim SQLNode As System.Xml.XmlNode

            Dim xmlXMLDoc As Xml.XmlDocument

            ' declare variables
            Dim strDBCreateScript, strStructScript, strDataScript As String
            Dim strFileDirectory As String

            strDBCreateScript = String.Empty
            strStructScript = String.Empty
            strDataScript = String.Empty
            strFileDirectory = String.Empty

            ' check for the existence of the file
            SQLXMLScript = New System.IO.FileInfo(txtXMLScript.Text)

            ' Finding the manifest enables execution and shows the database name panel before the
            ' individual scripts are checked.
            If SQLXMLScript.Exists Then

                RecordConnectionLog("XML DB Script Found.")

                btnExecuteScripts.Enabled = True
                pnlDBName.Visible = True

                ' load config file into XmlDocument
                xmlXMLDoc = New Xml.XmlDocument
                xmlXMLDoc.Load(txtXMLScript.Text)

                ' The expected layout is SetupScripts elements whose children have names
                ' containing DBCreateScript, StructScript or DataScript, in any case. Each holds a
                ' file name relative to the manifest's folder, and later matches overwrite earlier
                ' ones.
                SQLScriptsNodeList = xmlXMLDoc.GetElementsByTagName("SetupScripts")
                For Each SQLScriptNode In SQLScriptsNodeList
                    SQLScriptsNodes = SQLScriptNode.ChildNodes
                    For Each SQLNode In SQLScriptsNodes
                        If InStr(SQLNode.Name, "DBCreateScript", CompareMethod.Text) <> 0 Then
                            strDBCreateScript = SQLNode.InnerText
                        ElseIf InStr(SQLNode.Name, "StructScript", CompareMethod.Text) <> 0 Then
                            strStructScript = SQLNode.InnerText
                        ElseIf InStr(SQLNode.Name, "DataScript", CompareMethod.Text) <> 0 Then
                            strDataScript = SQLNode.InnerText
                        End If
                    Next
                Next

                strFileDirectory = SQLXMLScript.DirectoryName

                Dim SQLFile As System.IO.FileInfo

                'Check for the existence of DBCreate Script
                SQLFile = New System.IO.FileInfo(strFileDirectory & "\" & strDBCreateScript)

                If SQLFile.Exists Then
                    txtDBCreateScript.Text = strDBCreateScript
                    RecordConnectionLog("Database create script found")
                    pnlDBName.Visible = True
                Else
                    txtDBCreateScript.Text = ""
                    RecordConnectionLog("Database create script not found")
                End If

                SQLFile = Nothing

                'Check for the existence of structure script
                SQLFile = New System.IO.FileInfo(strFileDirectory & "\" & strStructScript)

                If SQLFile.Exists Then
                    txtStructScript.Text = strStructScript
                    RecordConnectionLog("Database structure script found")
                    pnlDBName.Visible = True
                Else
                    txtStructScript.Text = ""
                    RecordConnectionLog("Database structure script not found")
                End If

                SQLFile = Nothing

                'Check for the existence of data script
                SQLFile = New System.IO.FileInfo(strFileDirectory & "\" & strDataScript)

                If SQLFile.Exists Then
                    txtDataScript.Text = strDataScript
                    RecordConnectionLog("Database data script found")
                Else
                    txtDataScript.Text = ""
                    RecordConnectionLog("Database data script not found")
                End If

                SQLFile = Nothing

            Else

                ' Without a manifest the structure and data names are cleared, while the create
                ' script box keeps its previous value.
                btnExecuteScripts.Enabled = False

                txtStructScript.Text = ""
                txtDataScript.Text = ""

            End If

        Else

            btnExecuteScripts.Enabled = False

            txtStructScript.Text = ""
            txtDataScript.Text = ""

        End If

    End Sub

    ''' <summary>
    ''' Despite its name, this drops nothing. It looks the typed name up in sysdatabases over the
    ''' current connection and returns True only if the user confirms, warning that an existing
    ''' database will be dropped. Query errors are logged and return False, so the create chain does
    ''' not start.
    ''' </summary>
    Function RemoveDatabase() As Boolean

        Dim blnHasAccess As Boolean = False

        Try

            ' Load connection string
            Dim db As SqlDatabase = New SqlDatabase(strConnectionString)

            Dim dbCheckConnRead As SqlDataReader

            Dim dbCheckCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand("Select * from dbo.sysdatabases where name = @DatabaseName")
            db.AddInParameter(dbCheckCommand, "@DatabaseName", DbType.String, txtScriptDBName.Text)
            dbCheckConnRead = CType(db.ExecuteReader(dbCheckCommand), SqlDataReader)

            If dbCheckConnRead.Read Then
                ' Yes sets the result in both branches; No leaves it False.
                If MsgBox("A database of the name '" + txtScriptDBName.Text + "' already exists on the server specified, continue to install will drop this database." + vbNewLine + "Do you still wish to continue?", MsgBoxStyle.YesNo, "Database Exists") = MsgBoxResult.Yes Then
                    blnHasAccess = True
                End If
            Else
                If MsgBox("You are about to create a new database named '" + txtScriptDBName.Text + "'." + vbNewLine + "Do you still wish to continue?", MsgBoxStyle.YesNo, "Create Database") = MsgBoxResult.Yes Then
                    blnHasAccess = True
                End If
            End If

            dbCheckConnRead.Close()
            dbCheckConnRead = Nothing

        Catch exError As Exception
            RecordConnectionLog(exError.Message)
        End Try
        Return blnHasAccess
    End Function


    ''' <summary>
    ''' Second step of the chain, started by ReplaceScriptDBName on a worker thread and re-run on
    ''' the UI thread. It runs the filled-in create script, then restores the script from its .bak
    ''' whenever a connection exists, whether or not the run succeeded. An empty create box or a
    ''' missing connection leaves blnSQLResult False, so the chain moves on to the structure step.
    ''' </summary>
    Public Sub ExecuteDBCreateScript()
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf ExecuteDBCreateScript))
            Return
        End If
        'Prepare Output Files to log script results
        Dim blnSQLResult As Boolean = False

        Dim strShellCommand As String
        Dim strErrorMessage As String = String.Empty

        If txtDBCreateScript.Text <> "" Then

            Dim strScriptFullPath As String
            Dim strScriptFilePath As String
            Dim strDBCreateScriptFullPath As String
            Dim strScriptOutputFilename As String = ""

            Dim strServerName As String
            Dim strUserName As String
            Dim strPassword As String

            strServerName = txtServerName.Text
            strUserName = txtUsername.Text
            strPassword = txtPassword.Text

            ' check for the existence of the file
            Dim SQLFile As System.IO.FileInfo
            SQLFile = New System.IO.FileInfo(txtXMLScript.Text)

            ' Get the file directory
            strScriptFilePath = SQLFile.DirectoryName

            strDBCreateScriptFullPath = strScriptFilePath & "\" & txtDBCreateScript.Text

            ' Execution stays disabled while the chain runs; each failure branch re-enables it.
            Me.btnExecuteScripts.Enabled = False

            If strConnectionString <> "" Then
                RecordConnectionLog("Creating new database")
                blnSQLResult = ExecuteSQLScriptFile(strDBCreateScriptFullPath, strErrorMessage)
                If blnSQLResult = False Then
                    ' Runs only after the create script succeeded. Swaps master for the new name
                    ' so later steps run inside the new database: "Database=master" becomes
                    ' "Database=BelroLor". The match is case-sensitive and only applies when the
                    ' connection was made to master.
                    strConnectionString = Replace(strConnectionString, "Database=master", "Database=" & txtScriptDBName.Text)
                    RecordConnectionLog("belroLor Connection String initialised successfully!")
                End If

                ' clean up operation, delete the updated script file
                Dim strScriptNewFileName As String
                ' Replace runs over the whole path here but over the bare file name in
                ' ReplaceScriptDBName. The two agree while the folder path holds no lowercase
                ' 'sql'; for example, ...\SQLScripts\dbcreate.sql maps to
                ' ...\SQLScripts\dbcreate.bak.
                strScriptNewFileName = Replace(strDBCreateScriptFullPath, "sql", "bak")

                ' The filled-in script is deleted and the template copied back from the .bak, so
                ' the next run finds the placeholders again.
                File.Delete(strDBCreateScriptFullPath)

                ' Change it back to sql file so we dont get messed up
                File.Copy(strScriptNewFileName, strDBCreateScriptFullPath)

                ' Delete the original bak file copied over 
                File.Delete(strScriptNewFileName)
            End If

        End If

        If blnSQLResult = False Then
            'execute the non-UI thread
            objThread = New Thread(AddressOf ExecuteStructScript)

            'set name of the thread
            objThread.Name = "Non-UI SQL Thread"
            'start the thread
            objThread.Start()
        Else
            Me.btnExecuteScripts.Enabled = True
            Me.ImageProgress.Visible = False
            Me.pnlDBName.Visible = True

            ' strErrorMessage is filled only when a batch throws. An empty message means the file
            ' was missing or unreadable, and that case gets the administrator hint.
            If strErrorMessage = "" Then
                MsgBox("Please ensure you run this application as an Administrator", MsgBoxStyle.OkOnly)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Third step. It runs the structure script against the retargeted connection string and, on
    ''' success or when there is nothing to run, starts the data step.
    ''' </summary>
    Public Sub ExecuteStructScript()
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf ExecuteStructScript))
            Return
        End If
        'Prepare Output Files to log script results
        Dim blnSQLResult As Boolean = False
        Dim strErrorMessage As String = String.Empty

        If txtStructScript.Text <> "" Then

            Dim strScriptFullPath As String
            Dim strScriptFilePath As String
            Dim strScriptOutputFilename As String = ""

            ' check for the existence of the file
            Dim SQLFile As System.IO.FileInfo
            SQLFile = New System.IO.FileInfo(txtXMLScript.Text)

            ' Get the file directory
            strScriptFilePath = SQLFile.DirectoryName

            strScriptFullPath = strScriptFilePath & "\" & txtStructScript.Text

            Me.btnExecuteScripts.Enabled = False

            If strConnectionString <> "" Then
                RecordConnectionLog("Creating database structure")
                blnSQLResult = ExecuteSQLScriptFile(strScriptFullPath, strErrorMessage)
            End If
        End If

        If blnSQLResult = False Then
            'execute the non-UI thread
            objThread = New Thread(AddressOf ExecuteDataScript)

            'set name of the thread
            objThread.Name = "Non-UI SQL Thread"
            'start the thread
            objThread.Start()
        Else
            Me.btnExecuteScripts.Enabled = True
            Me.ImageProgress.Visible = False
            Me.pnlDBName.Visible = True

            If strErrorMessage = "" Then
                MsgBox("Please ensure you run this application as an Administrator", MsgBoxStyle.OkOnly)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Fourth step. It runs the data script the same way and then starts the dictionary step.
    ''' </summary>
    Public Sub ExecuteDataScript()
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf ExecuteDataScript))
            Return
        End If
        'Prepare Output Files to log script results
        Dim blnSQLResult As Boolean = False
        Dim strErrorMessage As String = String.Empty

        If txtDataScript.Text <> "" Then

            Dim strScriptFullPath As String
            Dim strScriptFilePath As String
            Dim strScriptOutputFilename As String = ""

            ' check for the existence of the file
            Dim SQLFile As System.IO.FileInfo
            SQLFile = New System.IO.FileInfo(txtXMLScript.Text)

            ' Get the file directory
            strScriptFilePath = SQLFile.DirectoryName

            strScriptFullPath = strScriptFilePath & "\" & txtDataScript.Text
            If strConnectionString <> "" Then

                RecordConnectionLog("Populating initial data against database '" & txtScriptDBName.Text & "'")
                blnSQLResult = ExecuteSQLScriptFile(strScriptFullPath, strErrorMessage)
            End If

        End If

        If blnSQLResult = False Then
            'execute the non-UI thread
            objThread = New Thread(AddressOf ExecuteDictionaryScript)

            'set name of the thread
            objThread.Name = "Non-UI SQL Thread"
            'start the thread
            objThread.Start()

        Else
            Me.btnExecuteScripts.Enabled = True
            Me.ImageProgress.Visible = False
            Me.pnlDBName.Visible = True

            If strErrorMessage = "" Then
                MsgBox("Please ensure you run this application as an Administrator", MsgBoxStyle.OkOnly)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fifth step. It is gated on the data script box but always runs the fixed dictionary file
    ''' from the manifest's folder. On success, a new-database run continues to SetPermissions, an
    ''' upgrade raises eventScriptComplete at once, and other actions stop here.
    ''' </summary>
    Public Sub ExecuteDictionaryScript()
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf ExecuteDictionaryScript))
            Return
        End If
        'Prepare Output Files to log script results
        Dim blnSQLResult As Boolean = False
        Dim strErrorMessage As String = String.Empty

        If txtDataScript.Text <> "" Then

            Dim strScriptFullPath As String
            Dim strScriptFilePath As String
            Dim strScriptOutputFilename As String = ""

            ' check for the existence of the file
            Dim SQLFile As System.IO.FileInfo
            SQLFile = New System.IO.FileInfo(txtXMLScript.Text)

            ' Get the file directory
            strScriptFilePath = SQLFile.DirectoryName

            strScriptFullPath = strScriptFilePath & "\" & "belroLor_Dictionary.sql"
            If strConnectionString <> "" Then

                ' Points the connection box at the new database, so a later connect targets it.
                txtDatabase.Text = txtScriptDBName.Text

                RecordConnectionLog("Populating dictionary data against database '" & txtScriptDBName.Text & "'")
                blnSQLResult = ExecuteSQLScriptFile(strScriptFullPath, strErrorMessage)

            End If

        End If

        If blnSQLResult = False Then

            'stop animation
            Me.ImageProgress.Visible = False
            Me.btnExecuteScripts.Enabled = True

            If intActionID = 1 Then

                'execute the non-UI thread
                objThread = New Thread(AddressOf SetPermissions)

                'set name of the thread
                objThread.Name = "Non-UI SQL Thread"
                'start the thread
                objThread.Start()

            ElseIf intActionID = 4 Then

                ' Raised on the UI thread, so the Invoke inside OnScriptComplete runs
                ' ScriptComplete before this returns.
                RaiseEvent eventScriptComplete()

            End If

        Else
            Me.btnExecuteScripts.Enabled = True
            Me.ImageProgress.Visible = False
            Me.pnlDBName.Visible = True

            If strErrorMessage = "" Then
                MsgBox("Please ensure you run this application as an Administrator", MsgBoxStyle.OkOnly)
            End If
        End If
    End Sub

    ''' <summary>
    ''' First step of the script chain, started on a worker thread and run on the UI thread. Copies the create script to a .bak,
    ''' then fills its placeholders in place: &lt;BELROLOR_DBNAME&gt; with the typed name,
    ''' &lt;TRUSTEDACCOUNT&gt; by Windows version, and &lt;AUTHTYPE&gt; with WINNT or SQL.
    ''' ExecuteDBCreateScript restores the file from the .bak afterwards.
    ''' </summary>
    Public Sub ReplaceScriptDBName()
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf ReplaceScriptDBName))
            Return
        End If

        Dim blnCreateFail As Boolean = False

        Try

            Dim intOSMajor As Integer, intOSMinor As Integer

            ' Get operating Version to determine which trusted account to use
            Dim osVersionInfo As OperatingSystem = Environment.OSVersion
            intOSMajor = osVersionInfo.Version.Major
            intOSMinor = osVersionInfo.Version.Minor

            ' Get the local computer name
            Dim strServerName As String = UCase(SystemInformation.ComputerName)

            Dim strScriptFilePath As String
            Dim strDBCreateScript As String
            Dim SQLFile As System.IO.FileInfo
            Dim SQLFileStream As System.IO.StreamReader
            Dim SQLStreamWriter As System.IO.StreamWriter
            Dim strScriptContent As String = String.Empty


            RecordConnectionLog("Replace script with specified database name of '" & txtScriptDBName.Text & "'")

            ' check for the existence of the file
            SQLFile = New System.IO.FileInfo(txtXMLScript.Text)

            ' Get the file directory
            strScriptFilePath = SQLFile.DirectoryName

            strDBCreateScript = txtDBCreateScript.Text

            ' If the create script is missing, nothing is rewritten and blnCreateFail stays False,
            ' so the chain still starts ExecuteDBCreateScript.
            If File.Exists(strScriptFilePath & "\" + strDBCreateScript) Then

                ' File.Copy without overwrite throws if the target exists, so a stale .bak is
                ' deleted first.
                If File.Exists(strScriptFilePath & "\" + Replace(strDBCreateScript, "sql", "bak")) Then
                    File.Delete(strScriptFilePath & "\" + Replace(strDBCreateScript, "sql", "bak"))
                End If

                ' Copy new sql file for database creation
                File.Copy(strScriptFilePath & "\" + strDBCreateScript, strScriptFilePath & "\" + Replace(strDBCreateScript, "sql", "bak"))

                RecordConnectionLog("Reading db create script file '" & strDBCreateScript & "'")

                ' Reading file content
                SQLFileStream = File.OpenText(strScriptFilePath & "\" + strDBCreateScript)
                ' The replacements below are case-sensitive, so only the exact upper-case
                ' placeholders change, every occurrence of each.
                strScriptContent = SQLFileStream.ReadToEnd()

                ' Replace specified database name
                strScriptContent = strScriptContent.Replace("<BELROLOR_DBNAME>", txtScriptDBName.Text)

                ' Replace account on trusted connection
                ' Windows XP = 5.1, Windows 2003 = 5.2, Windows Vista = 6.0
                If intOSMajor = 5 Then
                    ' Versions 5.0 and 5.1 map to the local ASPNET account, e.g. 'WEB01\ASPNET' on
                    ' computer web01. Version 5.2 and every 6.x map to NETWORK SERVICE. Any other
                    ' version leaves the placeholder in the script.
                    Select Case intOSMinor
                        Case 0 ' Windows 2000
                            strScriptContent = Replace(strScriptContent, "<TRUSTEDACCOUNT>", strServerName & "\ASPNET")
                        Case 1 ' Windows XP
                            strScriptContent = Replace(strScriptContent, "<TRUSTEDACCOUNT>", strServerName & "\ASPNET")
                        Case 2 ' Windows 2003 or 2004
                            strScriptContent = Replace(strScriptContent, "<TRUSTEDACCOUNT>", "NT AUTHORITY\NETWORK SERVICE")
                    End Select
                ElseIf intOSMajor = 6 Then ' Windows 2008 or Windows Vista
                    strScriptContent = Replace(strScriptContent, "<TRUSTEDACCOUNT>", "NT AUTHORITY\NETWORK SERVICE")
                End If

                ' The authentication placeholder follows the radio at run time, not
                ' strAuthenticationType.
                If radWinNT.Checked Then
                    strScriptContent = Replace(strScriptContent, "<AUTHTYPE>", "WINNT")
                Else
                    strScriptContent = Replace(strScriptContent, "<AUTHTYPE>", "SQL")
                End If

                SQLFileStream.Close()
                SQLFileStream = Nothing

                ' Write script with new database name
                SQLStreamWriter = File.CreateText(strScriptFilePath & "\" + strDBCreateScript)
                SQLStreamWriter.Write(strScriptContent)
                SQLStreamWriter.Close()
                SQLStreamWriter = Nothing

                SQLFile = Nothing

                RecordConnectionLog("Update new script back into file '" & strDBCreateScript & "'")

            End If
        Catch ex As Exception
            blnCreateFail = True
            RecordConnectionLog(ex.Source & vbNewLine & vbTab & vbTab & vbTab & vbTab & ex.Message)
        End Try

        ' On success the next step starts on a new thread. After any exception the panel is
        ' restored and the chain stops.
        If blnCreateFail = False Then
            Me.btnExecuteScripts.Enabled = False
            Me.pnlDBName.Visible = False
            Me.ImageProgress.Visible = True

            Me.objThread = New Threading.Thread(AddressOf ExecuteDBCreateScript)

            'set name of the thread
            Me.objThread.Name = "Non-UI SQL Thread"
            'start the thread
            Me.objThread.Start()
        Else
            Me.btnExecuteScripts.Enabled = True
            Me.pnlDBName.Visible = True
            Me.ImageProgress.Visible = False

            MsgBox("Please ensure you run this application as an Administrator", MsgBoxStyle.OkOnly)

        End If

    End Sub

    ''' <summary>
    ''' Starts the chain at ReplaceScriptDBName. New installs first need confirmation from
    ''' RemoveDatabase, upgrades go straight in, and other actions do nothing. Removing the handler
    ''' before adding it keeps exactly one OnScriptComplete subscription across repeated clicks. The
    ''' worker's first act is to Invoke onto this UI thread, which waits until this handler returns,
    ''' so the subscription is in place before any step runs.
    ''' </summary>
    Private Sub btnExecuteScripts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExecuteScripts.Click

        If txtScriptDBName.Text = "" Then
            MsgBox("Please enter database name you wish to create for belroLor before continuing", MsgBoxStyle.OkOnly)

        ElseIf intActionID = 1 Then

            ' Check if the database already exists
            If RemoveDatabase() = True Then
                Me.btnExecuteScripts.Enabled = False
                Me.pnlDBName.Visible = False
                Me.ImageProgress.Visible = True

                Me.objThread = New Threading.Thread(AddressOf ReplaceScriptDBName)

                'set name of the thread
                Me.objThread.Name = "Non-UI SQL Thread"
                'start the thread
                Me.objThread.Start()

                'Subscribe to complete event
                RemoveHandler eventScriptComplete, AddressOf OnScriptComplete
                AddHandler eventScriptComplete, AddressOf OnScriptComplete

            End If

        ElseIf intActionID = 4 Then

            Me.btnExecuteScripts.Enabled = False
            Me.pnlDBName.Visible = False
            Me.ImageProgress.Visible = True

            Me.objThread = New Threading.Thread(AddressOf ReplaceScriptDBName)

            'set name of the thread
            Me.objThread.Name = "Non-UI SQL Thread"
            'start the thread
            Me.objThread.Start()

            'Subscribe to complete event
            RemoveHandler eventScriptComplete, AddressOf OnScriptComplete
            AddHandler eventScriptComplete, AddressOf OnScriptComplete

        End If


    End Sub


    ''' <summary>
    ''' Returns True on failure. It reads an output file in the manifest's folder, skips the first
    ''' line and judges only the last. The run fails when that line is exactly 'Check previous
    ''' errors.' or contains 'Msg' in any case. An empty or one-line file passes; a missing file or
    ''' a read error fails.
    ''' </summary>
    Function ReadSQLOutputFile(ByVal outputfilename As String) As Boolean
        ' returns True if read fail
        Dim SQLFile As System.IO.FileInfo

        SQLFile = New System.IO.FileInfo(txtXMLScript.Text)

        ' Get the file directory
        Dim strScriptFilePath As String = SQLFile.DirectoryName

        Dim strScriptErrorFullPath As String = strScriptFilePath + "\" + outputfilename

        Dim blnCreateFail As Boolean = False

        Try
            If File.Exists(strScriptErrorFullPath) Then

                ' Read output result from sql execution
                Dim strmOutputFile As New StreamReader(File.OpenRead(strScriptErrorFullPath))

                Dim strScriptVersion As String = ""
                Dim strScriptContent As String = ""

                ' This first line is read only to skip it.
                strScriptVersion = strmOutputFile.ReadLine()

                ' Obtain the last line of the output file
                While strmOutputFile.Peek <> -1
                    strScriptContent = strmOutputFile.ReadLine()
                End While

                strmOutputFile.Close()
                strmOutputFile = Nothing

                If String.Compare(strScriptContent, "Check previous errors.") = 0 Or InStr(strScriptContent, "Msg", CompareMethod.Text) <> 0 Then

                    ' Set flag read fail
                    blnCreateFail = True

                    RecordConnectionLog("Error executing script. Check '" + outputfilename + "' for details.")

                    ' disable animate process
                    Me.ImageProgress.Visible = False
                    Me.btnExecuteScripts.Enabled = False

                Else

                    RecordConnectionLog("Script executed successfully!")

                End If
            Else
                blnCreateFail = True
                RecordConnectionLog("Cannot find output file. Please make sure you have write permission to the belroLor installation folder.")

                ' disable animate process
                Me.ImageProgress.Visible = False
                Me.btnExecuteScripts.Enabled = False
            End If

        Catch ex As Exception
            blnCreateFail = True
        End Try

        Return blnCreateFail

    End Function

    ''' <summary>
    ''' Returns True on failure. Runs the script as batches through Enterprise Library's SqlDatabase
    ''' on the shared connection string, splitting where 'GO' is directly followed by a carriage
    ''' return. For example, 'CREATE TABLE T (A int)\r\nGO\r\nINSERT ...' yields 'CREATE TABLE T (A
    ''' int)\r\n' and '\nINSERT ...'. A script with bare line-feed endings therefore runs as one
    ''' batch, and any '~' in the text also splits it.
    ''' </summary>
    Function ExecuteSQLScriptFile(ByVal scriptFilename As String, ByRef strSQLError As String) As Boolean
        ' returns True if read fail
        Dim blnSQLFail As Boolean = False

        Try
            If File.Exists(scriptFilename) Then

                ' Read the script file content
                Dim strmScriptFile As New StreamReader(File.OpenRead(scriptFilename))

                Dim strSQLOutput As String = ""
                Dim strSQLContent As String = ""
                Dim strSQLArray() As String
                Dim intSQLCounter As Integer = 0
                Dim intSQLExecutionCounter As Integer

                strSQLContent = strmScriptFile.ReadToEnd()

                strmScriptFile.Close()
                strmScriptFile.Dispose()
                strmScriptFile = Nothing

                strSQLContent = Replace(strSQLContent, "GO" & vbCr, "~")

                strSQLArray = strSQLContent.Split("~".ToCharArray)

                Dim db As SqlDatabase = New SqlDatabase(strConnectionString)

                ' SQL queries will be separated by "GO" statements
                intSQLExecutionCounter = 0

                ' Empty pieces are skipped. The first failing batch stops the run, sets
                ' strSQLError and logs the batch text, while batches already run stay applied.
                For intSQLCounter = 0 To UBound(strSQLArray)
                    Try
                        If strSQLArray(intSQLCounter) <> "" Then
                            intSQLExecutionCounter = db.ExecuteNonQuery(CommandType.Text, strSQLArray(intSQLCounter))
                        End If
                    Catch ex As Exception
                        blnSQLFail = True
                        strSQLError = "Error executing SQL script: " + ex.Message
                        RecordConnectionLog("Error executing SQL script: " + ex.Message + vbNewLine + "SQL Query: " + strSQLArray(intSQLCounter))
                        Exit For
                    End Try
                Next

                If Not blnSQLFail Then
                    RecordConnectionLog("Successfully executed SQL script file.")
                End If
            Else
                blnSQLFail = True
                RecordConnectionLog("Cannot find SQL script file.")
            End If
        Catch ex As Exception
            ' Errors outside a batch, such as reading the file or building the SqlDatabase, fail
            ' without a log entry and leave strSQLError empty.
            blnSQLFail = True
        End Try

        Return blnSQLFail
    End Function

    ''' <summary>
    ''' Last step for a new database. With Windows authentication it fills &lt;TRUSTEDACCOUNT&gt; in
    ''' GrantPermissions_ForLocal.sql by OS version, as ReplaceScriptDBName does. With SQL
    ''' authentication it fills the database name, login and password in
    ''' GrantPermissions_ForRemote.sql. Each branch copies the script to .bak, rewrites it, runs it
    ''' and restores it from the .bak, and completion is raised only when nothing failed.
    ''' </summary>
    Public Sub SetPermissions()
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf SetPermissions))
            Return
        End If
        'Global Variables

        Dim intOSMajor As Integer, intOSMinor As Integer

        ' Get operating Version to determine which trusted account to use
        Dim osVersionInfo As OperatingSystem = Environment.OSVersion
        intOSMajor = osVersionInfo.Version.Major
        intOSMinor = osVersionInfo.Version.Minor

        Dim strServerName As String = UCase(SystemInformation.ComputerName)

        Dim strScriptFilePath As String
        Dim strDBCreateScriptWinNT As String
        Dim strDBCreateScriptUserPass As String
        Dim strLogin As String
        Dim strPassword As String
        Dim strRemoteServer As String
        Dim SQLFile As System.IO.FileInfo

        strLogin = txtUsername.Text
        strPassword = txtPassword.Text
        strRemoteServer = txtServerName.Text

        If InStr(strRemoteServer, "localhost") Then
            strRemoteServer = ""
        End If

        ' check for the existence of the file
        SQLFile = New System.IO.FileInfo(txtXMLScript.Text)

        ' Get the file directory
        strScriptFilePath = SQLFile.DirectoryName

        strDBCreateScriptWinNT = "GrantPermissions_ForLocal.sql"
        strDBCreateScriptUserPass = "GrantPermissions_ForRemote.sql"

        Dim strSQLOutputFilename As String = ""
        Dim blnSQLFail As Boolean = False
        Dim strCurrentScriptFilename As String = String.Empty
        Dim strCurrentScriptFullPath As String = String.Empty
        Dim strScriptContent As String = ""
        Dim strSQLError As String = ""

        If radWinNT.Checked = True Then

            ' select sql statements for local server, change config file accordingly
            strCurrentScriptFullPath = strScriptFilePath & "\" + strDBCreateScriptWinNT

            ' Execute Script File
            If File.Exists(strCurrentScriptFullPath) Then


                RecordConnectionLog("Setup database permissions for local account")

                ' Overwrite is allowed here. The SQL-account branch below copies without it, so
                ' that branch requires that no .bak is left over.
                File.Copy(strCurrentScriptFullPath, strScriptFilePath & "\" + Replace(strDBCreateScriptWinNT, "sql", "bak"), True)

                ' Reading file content
                Dim strReadExistingScript As StreamReader = File.OpenText(strCurrentScriptFullPath)
                strScriptContent = strReadExistingScript.ReadToEnd()

                strReadExistingScript.Close()
                strReadExistingScript.Dispose()
                strReadExistingScript = Nothing

                ' Replace account on trusted connection
                ' Windows XP = 5.1, Windows 2003 = 5.2, Windows Vista = 6.0
                If intOSMajor = 5 Then
                    Select Case intOSMinor
                        Case 0 ' Windows 2000
                            strScriptContent = Replace(strScriptContent, "<TRUSTEDACCOUNT>", strServerName & "\ASPNET")
                        Case 1 ' Windows XP
                            strScriptContent = Replace(strScriptContent, "<TRUSTEDACCOUNT>", strServerName & "\ASPNET")
                        Case 2 ' Windows 2003 or 2004
                            strScriptContent = Replace(strScriptContent, "<TRUSTEDACCOUNT>", "NT AUTHORITY\NETWORK SERVICE")
                    End Select
                ElseIf intOSMajor = 6 Then ' Windows 2008 or Windows Vista
                    strScriptContent = Replace(strScriptContent, "<TRUSTEDACCOUNT>", "NT AUTHORITY\NETWORK SERVICE")
                End If

                ' A placeholder still present means the OS version matched no case. The script is
                ' then not run, and completion is not raised.
                If InStr(strScriptContent, "<TRUSTEDACCOUNT>") <> 0 Then

                    blnSQLFail = True
                    RecordConnectionLog("Current operating system is not supported")

                Else

                    RecordConnectionLog("Update new script back into file '" & strDBCreateScriptWinNT & "'")

                    Dim strWriteScript As StreamWriter = File.CreateText(strCurrentScriptFullPath)

                    strWriteScript.Write(strScriptContent)
                    strWriteScript.Close()
                    strWriteScript = Nothing

                    SQLFile = Nothing

                    If strConnectionString <> "" Then

                        blnSQLFail = ExecuteSQLScriptFile(strCurrentScriptFullPath, strSQLError)

                        If blnSQLFail = False Then
                            RecordConnectionLog("Database permission setup successfully!")
                        Else
                            ' An empty error means the failure came from outside the batches, such
                            ' as a missing or unreadable file.
                            If strSQLError = "" Then
                                MsgBox("Error setting database permission. Please consult your DBA for assistant.", MsgBoxStyle.OkOnly)
                            Else
                                MsgBox("Error setting database permission. " & vbNewLine & strSQLError, MsgBoxStyle.OkOnly)
                            End If
                        End If
                    End If

                    ' clean up operation, delete the updated script file
                    Dim strScriptNewFileName As String
                    strScriptNewFileName = Replace(strDBCreateScriptWinNT, "sql", "bak")

                    File.Delete(strCurrentScriptFullPath)

                    ' Change it back to sql file so we dont get messed up
                    File.Copy(strScriptFilePath & "\" + strScriptNewFileName, strCurrentScriptFullPath)

                    ' Delete the original bak file copied over 
                    File.Delete(strScriptFilePath & "\" + strScriptNewFileName)

                End If

            Else
                blnSQLFail = True
                RecordConnectionLog("Could not locate script file '" + strScriptFilePath + "\" + strDBCreateScriptWinNT + "'")
            End If

        ElseIf radUserpass.Checked = True Then

            ' select sql statements for remote server, change config file accordingly
            strCurrentScriptFullPath = strScriptFilePath & "\" + strDBCreateScriptUserPass

            ' Execute Script File
            If File.Exists(strCurrentScriptFullPath) Then

                RecordConnectionLog("Setup database permissions for SQL account")

                File.Copy(strCurrentScriptFullPath, strScriptFilePath & "\" + Replace(strDBCreateScriptUserPass, "sql", "bak"))

                Dim strReadExistingScript As StreamReader = File.OpenText(strCurrentScriptFullPath)
                Dim strWriteScript As StreamWriter

                ' The placeholders take the typed database name plus the login and password from
                ' the connection form.
                strScriptContent = strReadExistingScript.ReadToEnd()

                ' replace database name
                strScriptContent = Replace(strScriptContent, "<BELROLOR_DBNAME>", txtScriptDBName.Text)

                ' replace login name
                strScriptContent = Replace(strScriptContent, "<LOGINNAME>", strLogin)

                ' replace login password
                strScriptContent = Replace(strScriptContent, "<LOGINPASSWORD>", strPassword)

                strReadExistingScript.Close()
                strReadExistingScript = Nothing

                strWriteScript = File.CreateText(strCurrentScriptFullPath)

                strWriteScript.Write(strScriptContent)

                strWriteScript.Close()

                If strConnectionString <> "" Then

                    blnSQLFail = ExecuteSQLScriptFile(strCurrentScriptFullPath, strSQLError)

                    ' Unlike the Windows branch, the failure message here does not include
                    ' strSQLError.
                    If blnSQLFail = False Then
                        RecordConnectionLog("Database permission setup successfully!")
                    Else
                        MsgBox("An error has occurred with setting up the SQL account for '" + txtScriptDBName.Text + "' database. Please check your SQL server and ensure the SQL account has access to the database or consult your DBA for assistant.", MsgBoxStyle.OkOnly)
                    End If

                End If

                ' clean up operation, delete the updated script file
                Dim strScriptNewFileName As String
                strScriptNewFileName = Replace(strDBCreateScriptUserPass, "sql", "bak")

                File.Delete(strCurrentScriptFullPath)

                ' Change it back to sql file so we dont get messed up
                File.Copy(strScriptFilePath & "\" + strScriptNewFileName, strCurrentScriptFullPath)

                ' Delete the original bak file copied over 
                File.Delete(strScriptFilePath & "\" + strScriptNewFileName)

            Else
                blnSQLFail = True
                RecordConnectionLog("Could not locate script file '" + strScriptFilePath + "\" + strDBCreateScriptUserPass + "'")
            End If

        End If

        ' Notify completion when all permissions were set
        If blnSQLFail = False Then
            ' Transfer to parent control for updating
            RaiseEvent eventScriptComplete()
        End If
    End Sub

    ''' <summary>
    ''' Called from ScriptComplete after a successful run. It records the new database name for the
    ''' install and upgrade links, drops the old connection and switches to the configure action. It
    ''' then clicks Button1, which rebuilds the connection string from the form (now naming the new
    ''' database) and runs TestConnection's database-level check.
    ''' </summary>
    Public Sub InitialiseNewConnectionString()
        ' Enable the connection panel again
        ConnectPanel.Enabled = True
        strBelroLorDatabase = txtScriptDBName.Text

        ' Initialize connection string
        strConnectionString = ""

        txtDatabase.Enabled = True
        txtDatabase.Text = txtScriptDBName.Text

        ' Initialzie actionID
        intActionID = 2

        ' call the sub to establish connection
        Button1.PerformClick()

    End Sub

    ''' <summary>
    ''' Chooses the service installer script, filtering on *x86.cmd or *x64.cmd by the same registry
    ''' test as Console_Load. An empty FileName empties the box and disables Run.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim strProcessorIdentifier As String

        'locate the file path and send text directory to the textbox
        OpenFileDialog2.InitialDirectory = txtWinsInstaller.Text

        'Check if its 32bit
        strProcessorIdentifier = Registry.LocalMachine.OpenSubKey("Hardware\Description\System\CentralProcessor\0").GetValue("Identifier").ToString
        If strProcessorIdentifier.Contains("x86") Then
            OpenFileDialog2.Filter = "Configuration files (*x86.cmd)|*x86.cmd"
        Else
            OpenFileDialog2.Filter = "Configuration files (*x64.cmd)|*x64.cmd"
        End If

        OpenFileDialog2.ShowDialog()
        txtWinsInstaller.Text = OpenFileDialog2.FileName
        OpenFileDialog2.Dispose()

        If txtWinsInstaller.Text <> "" Then
            btnRun.Enabled = True
        Else
            btnRun.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Returns True on failure. It looks for installsrs_output.txt beside the installer and fails
    ''' when the text lacks 'successfully' in any case. A missing output file is not counted as a
    ''' failure.
    ''' </summary>
    Function ReadWinServiceOutputFile() As Boolean
        ' returns True if read fail
        Dim SQLFile As System.IO.FileInfo
        Dim strOutputFilename As String

        SQLFile = New System.IO.FileInfo(txtWinsInstaller.Text)

        ' Get the file directory
        strOutputFilename = SQLFile.DirectoryName & "\installsrs_output.txt"

        Dim blnSQLOutputExecuteError As Boolean = False

        Try
            If File.Exists(strOutputFilename) Then

                ' Read output result from the installer execution
                Dim strmOutputFile As New StreamReader(File.OpenRead(strOutputFilename))

                Dim strSQLOutput As String = ""

                strSQLOutput = strmOutputFile.ReadToEnd()

                strmOutputFile.Close()
                strmOutputFile = Nothing

                If InStr(strSQLOutput, "successfully", CompareMethod.Text) = 0 Then

                    blnSQLOutputExecuteError = True

                    RecordWinServicesLog("An error occurred while executing windows services script. Check '" + strOutputFilename + "' for details")
                End If
            End If

        Catch ex As Exception
            blnSQLOutputExecuteError = True
            RecordWinServicesLog(ex.Source + ": " + ex.Message)
        End Try

        Return blnSQLOutputExecuteError

    End Function

    ''' <summary>
    ''' Hides Run and disables browsing while RunInstaller works on a worker thread; RunInstaller
    ''' restores both when it ends.
    ''' </summary>
    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click

        RecordWinServicesLog("Installing belroLor Windows Services...")

        Button2.Enabled = False
        btnRun.Visible = False
        pbWinInstallProgress.Visible = True

        'execute the non-UI thread
        objThread = New Threading.Thread(AddressOf RunInstaller)

        'set name of the thread
        objThread.Name = "Non-UI Thread"

        'start the thread
        objThread.Start()

    End Sub

    ''' <summary>
    ''' Starts the chosen installer with a hidden window, waits for it on the worker thread, then
    ''' judges the result with ReadWinServiceOutputFile. The buttons are restored on both the normal
    ''' path and the exception path.
    ''' </summary>
    Public Sub RunInstaller()
        Dim SQLFile As New System.IO.FileInfo(txtWinsInstaller.Text)
        Dim Startinfo_replication As ProcessStartInfo

        Try

            Startinfo_replication = New ProcessStartInfo(txtWinsInstaller.Text)

            ' Dont display window and direct output to a text file
            Startinfo_replication.Arguments = " > " & "belrolor_winservices_installer_output.txt"
            Startinfo_replication.WindowStyle = ProcessWindowStyle.Hidden

            ' start the process
            oSQLProcess = System.Diagnostics.Process.Start(Startinfo_replication)

            ' wait until the installer has finished
            oSQLProcess.WaitForExit()

            ' close all the running processes
            oSQLProcess.Close()
            oSQLProcess.Dispose()
            oSQLProcess = Nothing
            Startinfo_replication = Nothing

            If ReadWinServiceOutputFile() = False Then
                MsgBox("belroLor Windows Services Installed Successfully!", MsgBoxStyle.OkOnly)
                RecordWinServicesLog("belroLor Windows Services Installed Successfully!")
            Else
                MsgBox("An error occurred while installing belroLor Windows Services.", MsgBoxStyle.OkOnly)
            End If

            Button2.Enabled = True
            btnRun.Visible = True
            pbWinInstallProgress.Visible = False

        Catch ex As Exception
            RecordWinServicesLog(ex.Message)
            Button2.Enabled = True
            btnRun.Visible = True
            pbWinInstallProgress.Visible = False
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same entry format as RecordConnectionLog, written to the services log box.
    ''' </summary>
    Public Sub RecordWinServicesLog(ByVal strMessage As String)
        Dim objDateTime As New DateTime
        objDateTime = Now
        txtServicesLog.AppendText(objDateTime.ToShortDateString & " " & objDateTime.ToShortTimeString & vbTab & strMessage & vbNewLine)
        txtServicesLog.ScrollToCaret()
        txtServicesLog.Refresh()
    End Sub

    ''' <summary>
    ''' Toggles whether the tested connection string is shown.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked

        If txtConnString.Visible Then
            txtConnString.Visible = False
        Else
            txtConnString.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Pressing Enter in any of the four connection boxes acts like clicking Button1.
    ''' </summary>
    Private Sub txtServerName_EnterKey(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtServerName.KeyDown
        If e.KeyCode = Keys.Enter Then
            Button1.PerformClick()
        End If
    End Sub

    Private Sub txtUsername_EnterKey(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUsername.KeyDown
        If e.KeyCode = Keys.Enter Then
            Button1.PerformClick()
        End If
    End Sub

    Private Sub txtPassword_EnterKey(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyDown
        If e.KeyCode = Keys.Enter Then
            Button1.PerformClick()
        End If
    End Sub

    Private Sub txtDatabase_EnterKey(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDatabase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Button1.PerformClick()
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Application.Exit()
    End Sub

    Private Sub AboutBelroLorSMCToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutBelroLorSMCToolStripMenuItem.Click
        ' Shown modally with this form as its owner.
        Dim objAbout As New About
        objAbout.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Opens the online help page with the system's default handler.
    ''' </summary>
    Private Sub OnlineHelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlineHelpToolStripMenuItem.Click
        System.Diagnostics.Process.Start("http://www.alreren.com/support/belrolor/v5/online_help/belroLor_start.htm")
    End Sub

    Private Sub StatusBar1_PanelClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.StatusBarPanelClickEventArgs) Handles StatusBar1.PanelClick
        System.Diagnostics.Process.Start("http://www.alreren.com")
    End Sub
End Class
