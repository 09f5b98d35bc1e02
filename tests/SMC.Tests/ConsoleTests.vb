' Installation creates one database by driving the console form through New Installation the way a
' user would, and ConsoleTests receives that single Installation through xUnit's IClassFixture, so
' every test in the class runs against the same database and the same Screen. Install works in a
' fixed order: registry value, script copy, drop of any earlier database, then the console
' screens, and it finishes only when a message starting with "Congratulations" appears. The Shared
' helpers Open, ClickLink, Connect, Find and WaitFor drive a window for both Install and the
' tests. Open has to come first for each window, because it resets the console's Shared fields,
' which outlive any one window. A change a test makes to the database stays for the tests after it
' unless that test undoes it.
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32

''' <summary>
''' Runs New Installation once through the console's own screens, as a user does: New Installation, connect as sa,
''' pick dbcreate.xml (the SQLScripts set beside the console), name the database, Create. The tests then look at
''' what it made and use the console on the new database.
''' </summary>
Public Class Installation
    Implements IDisposable

    ''' <summary>
    ''' Connects to master, where the earlier test database is dropped; Pooling=false makes each
    ''' Close end the server session instead of leaving it idle in a pool.
    ''' </summary>
    Public Const Master As String = "Server=127.0.0.1;Database=master;User ID=sa;Password=StandIn#1433;Pooling=false"
    ''' <summary>
    ''' Concatenated unquoted into SQL text here and in ConsoleTests.Database, so it must stay a
    ''' plain identifier with no quotes or brackets.
    ''' </summary>
    Public Const DatabaseName As String = "smctest"
    ''' <summary>
    ''' One Screen lasts as long as the fixture; its Messages keep growing across every window and
    ''' every test, which is why a test counts them before it acts.
    ''' </summary>
    Public ReadOnly Screen As New Screen
    ''' <summary>
    ''' A GUID in "N" format (32 hex digits, no hyphens) gives each fixture its own folder, which
    ''' Dispose removes again.
    ''' </summary>
    Public ReadOnly ScriptFolder As String = Path.Combine(Path.GetTempPath(), "smc-tests-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        ' A constructor that throws hands back no object for anyone to dispose, so the Screen and
        ' the copied scripts are released here before the original exception is rethrown.
        Try
            Install()
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Private Sub Install()
        'what Windows has and the console reads at start (scripts/smc-registry.sh does the same)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("Hardware\Description\System\CentralProcessor\0")
            ' The value is written only when it is absent, so a value already on the machine is
            ' kept.
            If key.GetValue("Identifier") Is Nothing Then key.SetValue("Identifier", "AMD64 Family 6")
        End Using
        'the scripts are rewritten while they run, so they run from a copy
        Directory.CreateDirectory(ScriptFolder)
        ' GetFiles does not recurse, so only files directly in SQLScripts are copied; the target
        ' folder is new, so File.Copy never meets an existing file.
        For Each script As String In Directory.GetFiles(Path.Combine(ConsoleTests.Folder, "SQLScripts"))
            File.Copy(script, Path.Combine(ScriptFolder, Path.GetFileName(script)))
        Next
        ' Removes the database a previous run left behind, so the scripts create it from empty.
        ConsoleTests.Execute(Master, "IF EXISTS (SELECT name FROM master.dbo.sysdatabases WHERE name = N'" & DatabaseName & "') DROP DATABASE [" & DatabaseName & "]")

        Dim console As belroLor_SMC.Console = ConsoleTests.Open(Screen)
        ConsoleTests.ClickLink(console, "lblNewInstall")
        ConsoleTests.Connect(console, "StandIn#1433")
        ' Connect stores its connection string in a Shared field that Open cleared to "", so an
        ' empty value here means no connection was made.
        Assert.NotEqual("", belroLor_SMC.Console.strConnectionString)
        ' The script path points into the copied folder, never into the one beside the test
        ' assembly.
        ConsoleTests.Find(Of TextBox)(console, "txtXMLScript").Text = Path.Combine(ScriptFolder, "dbcreate.xml")
        ConsoleTests.Find(Of Button)(console, "btnBrowserXML").PerformClick()
        ConsoleTests.Find(Of TextBox)(console, "txtScriptDBName").Text = DatabaseName
        ConsoleTests.Find(Of Button)(console, "btnExecuteScripts").PerformClick()
        ' Waits up to 60 seconds; the third lambda runs only on timeout and gathers the connect
        ' log, every message, the create script box and the connection string into the failure
        ' text.
        ConsoleTests.WaitFor(Function() Screen.Messages.Any(Function(m) m.StartsWith("Congratulations")), 60,
                             Function() ConsoleTests.Find(Of TextBox)(console, "txtConnectLog").Text & vbCrLf & "Messages: " & String.Join(" / ", Screen.Messages) &
                                 vbCrLf & "Create script: " & ConsoleTests.Find(Of TextBox)(console, "txtDBCreateScript").Text & ", connection: " & belroLor_SMC.Console.strConnectionString)
        ' Closing leaves the Shared fields as they are; the next Open resets them.
        console.Close()
    End Sub

    ''' <summary>
    ''' Also runs from the constructor when Install fails, so the folder may not exist yet; the
    ''' delete removes its contents too.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Screen.Dispose()
        If Directory.Exists(ScriptFolder) Then Directory.Delete(ScriptFolder, True)
    End Sub
End Class

''' <summary>
''' xUnit builds the Installation once for this class and passes it to the constructor of every
''' test.
''' </summary>
Public Class ConsoleTests
    Implements IClassFixture(Of Installation)

    ''' <summary>
    ''' The test assembly's folder: Install copies SQLScripts from it, Open makes it the console's
    ''' base path, and tests read DBKeyValues.txt and the Backup folder from it.
    ''' </summary>
    Public Shared ReadOnly Folder As String = Path.GetDirectoryName(GetType(ConsoleTests).Assembly.Location)
    Private ReadOnly installation As Installation

    Public Sub New(ByVal installation As Installation)
        Me.installation = installation
    End Sub

    Private Shared ReadOnly Property Database As String
        Get
            ' Same server and credentials as Installation.Master, and likewise unpooled, but on
            ' the created database.
            Return "Server=127.0.0.1;Database=" & Installation.DatabaseName & ";User ID=sa;Password=StandIn#1433;Pooling=false"
        End Get
    End Property

    ''' <summary>
    ''' Opens a fresh connection for each call and returns the first column of the first row, or
    ''' Nothing when there is no row; the connection is closed even when the command throws.
    ''' </summary>
    Public Shared Function Execute(ByVal connection As String, ByVal sql As String) As Object
        Using con As New SqlConnection(connection)
            con.Open()
            Using cmd As New SqlCommand(sql, con)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        ' Searches every nested control: First throws when no control has the name, the cast
        ' throws when it has another type, and with several matches the first one found wins.
        Return CType(parent.Controls.Find(name, True).First, T)
    End Function

    ''' <summary>Pumps the form's messages until the condition holds; fails with what the console logged.</summary>
    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Integer, ByVal log As Func(Of String))
        ' The condition is checked before each wait, so one that already holds returns at once
        ' without pumping.
        Dim until As DateTime = DateTime.Now.AddSeconds(seconds)
        While Not condition()
            ' Assert.True(False) throws, and that is what ends the loop on timeout.
            If DateTime.Now > until Then Assert.True(False, "Timed out. Log:" & vbCrLf & log())
            ' Work the form queued runs only while messages are pumped on this thread; without
            ' this the condition could never change.
            Application.DoEvents()
            ' A short sleep between checks keeps the loop from spinning.
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>A new console window, as the program starts it (nothing connected yet).</summary>
    Public Shared Function Open(ByVal screen As Screen) As belroLor_SMC.Console
        screen.AnswerDialogs()
        ' These Shared fields outlive any window, so they are reset here to how a new process has
        ' them; the check on strConnectionString in Install relies on this empty start.
        belroLor_SMC.Console.strConnectionString = ""
        belroLor_SMC.Console.strBasePath = Folder
        belroLor_SMC.Console.blnSettingsLoaded = False
        belroLor_SMC.Console.blnDSNLoaded = False
        Dim console As New belroLor_SMC.Console
        ' Show followed by one DoEvents lets the form's load handlers run before the window is
        ' handed back.
        console.Show()
        Application.DoEvents()
        Return console
    End Function

    Public Shared Sub ClickLink(ByVal console As Form, ByVal name As String)
        Dim link As LinkLabel = Find(Of LinkLabel)(console, name)
        Try
            ' LinkLabel has no public way to raise its click, so the protected OnLinkClicked is
            ' invoked through reflection with a link of Nothing; reflection wraps any exception
            ' from the handler in TargetInvocationException, and the filter lets only the
            ' missing-arrow case pass, so every other error still fails the test.
            GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(link, New Object() {New LinkLabelLinkClickedEventArgs(Nothing)})
        Catch ex As TargetInvocationException When TypeOf ex.InnerException Is FileNotFoundException AndAlso ex.InnerException.Message.EndsWith("images/arrow.jpg")
            'the last step, the link's arrow, is read from Application.StartupPath: under the test runner that is the
            'runner's folder, not the console's
        End Try
        ' Runs whatever the click queued.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Connect as sa. After its own check the button loads the global settings of the database named (master at New
    ''' Installation, which holds none; the refused connection after a wrong password), and the console goes on.
    ''' </summary>
    Public Shared Sub Connect(ByVal console As Form, ByVal password As String)
        ' The fields are filled before the click because the Click handler reads them;
        ' PerformClick runs it synchronously, and DoEvents then handles what it queued.
        Find(Of RadioButton)(console, "radUserpass").Checked = True
        Find(Of TextBox)(console, "txtServerName").Text = "127.0.0.1"
        Find(Of TextBox)(console, "txtUsername").Text = "sa"
        Find(Of TextBox)(console, "txtPassword").Text = password
        Find(Of Button)(console, "Button1").PerformClick()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub NewInstallationCreatesTheTables()
        For Each table As String In New String() {"tbl_ApplicationSettings", "tbl_CurrentVersion"}
            ' Each table must appear exactly once in INFORMATION_SCHEMA.TABLES of the new
            ' database.
            Assert.Equal(1, CInt(Execute(Database, "SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = '" & table & "'")))
        Next
        ' At least one settings row with Status = 1 must exist after the scripts have run.
        Assert.True(CInt(Execute(Database, "SELECT COUNT(*) FROM tbl_ApplicationSettings WHERE Status = 1")) > 0)
    End Sub

    <Fact>
    Public Sub EditedApplicationSettingIsSaved()
        Dim console As belroLor_SMC.Console = Open(installation.Screen)
        ClickLink(console, "lblConfig")
        ' Typed before Connect, because connecting loads the settings of whichever database is
        ' named here.
        Find(Of TextBox)(console, "txtDatabase").Text = Installation.DatabaseName
        Connect(console, "StandIn#1433")
        Dim tabs As TabControl = Find(Of TabControl)(console, "TabControl1")
        ' Single throws unless exactly one page has that name.
        tabs.SelectedTab = tabs.TabPages.Cast(Of TabPage).Single(Function(p) p.Name = "TabApplication")
        Application.DoEvents()

        Dim tree As TreeView = Find(Of TreeView)(console, "TreeView1")
        ' Looks only among the children of the first root node.
        tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "PageSize")
        ' Relies on the editor being the second control inside the control named Table_PageSize;
        ' another layout makes the index or the cast fail.
        Dim editor As TextBox = CType(Find(Of Control)(console, "Table_PageSize").Controls(1), TextBox)
        editor.Text = "35"
        ' Apply's Click handler runs before PerformClick returns, so the row is read straight
        ' afterwards with no wait.
        Find(Of Button)(console, "btnApply").PerformClick()

        ' The value stays 35 in the shared database after this test.
        Assert.Equal("35", Execute(Database, "SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = 'PageSize' AND Status = 1"))
        console.Close()
    End Sub

    <Fact>
    Public Sub PasswordSettingIsNotWrittenToTheKeyLog()
        ' Set before the window opens, so the console reads this value when the Application tab
        ' loads.
        Execute(Database, "UPDATE tbl_ApplicationSettings SET Value1 = N'Proxy-pass-1' WHERE Name = 'ProxyPassword' AND Status = 1")
        Try
            Dim console As belroLor_SMC.Console = Open(installation.Screen)
            ClickLink(console, "lblConfig")
            Find(Of TextBox)(console, "txtDatabase").Text = Installation.DatabaseName
            Connect(console, "StandIn#1433")
            Dim tabs As TabControl = Find(Of TabControl)(console, "TabControl1")
            tabs.SelectedTab = tabs.TabPages.Cast(Of TabPage).Single(Function(p) p.Name = "TabApplication")
            Application.DoEvents()
            ' The window is closed before the log file is read.
            console.Close()

            ' DBKeyValues.txt is read from Folder, the base path Open gave the console.
            Dim log As String = File.ReadAllText(Path.Combine(Folder, "DBKeyValues.txt"))
            ' The key's line must be present while its value is not.
            Assert.Contains("ProxyPassword: ", log)
            Assert.DoesNotContain("Proxy-pass-1", log)
        Finally
            ' Runs whatever the outcome, and leaves the value empty rather than restoring what it
            ' held before.
            Execute(Database, "UPDATE tbl_ApplicationSettings SET Value1 = N'' WHERE Name = 'ProxyPassword' AND Status = 1")
        End Try
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefusedAtConnect()
        Dim console As belroLor_SMC.Console = Open(installation.Screen)
        ClickLink(console, "lblConfig")
        Find(Of TextBox)(console, "txtDatabase").Text = Installation.DatabaseName
        ' Screen's messages accumulate across tests, so only the ones added after this count are
        ' examined.
        Dim before As Integer = installation.Screen.Messages.Count

        Connect(console, "wrong password")

        ' After the refused connection only one tab is present; after the right password there are
        ' three.
        Assert.Equal(1, Find(Of TabControl)(console, "TabControl1").TabCount)
        Assert.Contains(installation.Screen.Messages.Skip(before), Function(m) m.Contains("sa"))
        'the console goes on: the right password connects
        Connect(console, "StandIn#1433")
        Assert.Equal(3, Find(Of TabControl)(console, "TabControl1").TabCount)
        console.Close()
    End Sub

    <Fact>
    Public Sub ConfigFileAppliedTwice_KeepsTheBackupOfTheOriginal()
        ' A GUID in the name gives each run its own file in the temp folder.
        Dim strConfig As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".config")
        File.WriteAllText(strConfig, "<configuration><connectionStrings><add name=""SqlServerConnectionString"" connectionString=""Server=original"" /></connectionStrings></configuration>")
        Try
            ' Backups are looked for under Folder\Backup, so the base path is set first.
            belroLor_SMC.Console.strBasePath = Folder
            Dim settings As New belroLor_SMC.DatabaseSettings
            ' A Shared field, given a different value before each of the two calls.
            belroLor_SMC.DatabaseSettings.strConnectionString = "Server=first"
            Assert.True(settings.ModifyConfigFile(strConfig, "SqlServerConnectionString", "belroLor"))
            ' Keeps the two calls more than a second apart.
            Threading.Thread.Sleep(1100)
            belroLor_SMC.DatabaseSettings.strConnectionString = "Server=second"
            Assert.True(settings.ModifyConfigFile(strConfig, "SqlServerConnectionString", "belroLor"))
            settings.Dispose()

            ' Matches files in Backup whose names start with belroLor_ and end with the config
            ' file's name.
            Dim backups As String() = Directory.GetFiles(Path.Combine(Folder, "Backup"), "belroLor_*" & Path.GetFileName(strConfig))
            ' At least one backup must still hold the first content, from before either call.
            Assert.Contains(backups, Function(f) File.ReadAllText(f).Contains("Server=original"))
        Finally
            ' Only the temporary config is removed; the files in Backup stay.
            File.Delete(strConfig)
        End Try
    End Sub
End Class
