' Drives soldeRa's main form inside the test process on the Screen fixture's display, clicking its
' buttons and reading its text boxes, against a freshly created database, a FileSite serving
' downloads and a PatchHost over the same downloads folder. Every test instance rebuilds the work
' folder with an old application, resets tbl_CurrentVersion to 1.0.0 and starts both servers;
' MakePatch writes the zip a test needs, Open and OpenAndConnect bring the form up, and Dispose
' restores the working directory and stops the servers. The launcher tests instead run Mono
' processes and find what they started through /proc.
Imports System.Windows.Forms
Imports Ionic.Zip

''' <summary>
''' soldeRa (015) driven through its own form as a user drives it: connect, Check for Updates, Apply Update,
''' Roll Back; against the SQL Server stand-in (scripts/db-up.sh), the patch web service stand-in and a download
''' site holding a patch zip the test makes. Folders and ports are the ones in this project's App.config.
''' </summary>
Public Class SoldeRaTests
    Implements IClassFixture(Of Screen), IDisposable

    ''' <summary>
    ''' Pooling=false makes every connection really close, so pooled connections left from an
    ''' earlier test cannot keep the database in use when the constructor drops it.
    ''' </summary>
    Private Const Master As String = "Server=127.0.0.1;Database=master;User ID=sa;Password=StandIn#1433;Pooling=false"
    Private Const Database As String = "solderatest"
    Private Const Work As String = "/tmp/soldeRa-tests"
    Private ReadOnly siteDir As String = Path.Combine(Work, "site")
    Private ReadOnly appDir As String = Path.Combine(Work, "app")
    Private ReadOnly screen As Screen
    Private ReadOnly site As FileSite
    Private ReadOnly patchService As PatchService.PatchHost
    ''' <summary>
    ''' Captured at construction so Dispose can put back the working directory if the program under
    ''' test changes it.
    ''' </summary>
    Private ReadOnly startDirectory As String = Environment.CurrentDirectory

    Public Sub New(ByVal screen As Screen)
        Me.screen = screen
        ' The whole work folder is deleted and rebuilt for every test, so each starts with the
        ' same old page and old library.
        If Directory.Exists(Work) Then Directory.Delete(Work, True)
        Directory.CreateDirectory(Path.Combine(siteDir, "downloads", "belroLor"))
        Directory.CreateDirectory(Path.Combine(appDir, "bin"))
        File.WriteAllText(Path.Combine(appDir, "default.aspx"), "old page")
        File.WriteAllText(Path.Combine(appDir, "bin", "belroLor.dll"), "old library")

        ' Connected to master, because the database being dropped cannot be the one in use; the
        ' new database gets one version row, 1.0.0, which the patch tests compare against and roll
        ' back to.
        Execute(Master, "IF EXISTS (SELECT name FROM master.dbo.sysdatabases WHERE name = N'" & Database & "') DROP DATABASE [" & Database & "]")
        Execute(Master, "CREATE DATABASE [" & Database & "]")
        Execute(DatabaseConnection, "CREATE TABLE tbl_CurrentVersion (CurrentVersion nvarchar(255) NULL)")
        Execute(DatabaseConnection, "INSERT INTO tbl_CurrentVersion (CurrentVersion) VALUES (N'1.0.0')")

        ' Both servers listen on fixed ports; PatchHost is given the same downloads folder that
        ' MakePatch writes into and the name of its subfolder.
        site = New FileSite("http://127.0.0.1:18710/", siteDir)
        patchService = New PatchService.PatchHost("http://127.0.0.1:18711/", Path.Combine(siteDir, "downloads"), "belroLor")
    End Sub

    Private ReadOnly Property DatabaseConnection As String
        Get
            Return "Server=127.0.0.1;Database=" & Database & ";User ID=sa;Password=StandIn#1433;Pooling=false"
        End Get
    End Property

    ''' <summary>
    ''' ExecuteScalar returns the first column of the first row, or Nothing for statements that
    ''' return no rows, so the same helper serves setup statements and single-value reads.
    ''' </summary>
    Private Shared Function Execute(ByVal connection As String, ByVal sql As String) As Object
        Using con As New SqlConnection(connection)
            con.Open()
            Using cmd As New SqlCommand(sql, con)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Writes belroLor_&lt;version&gt;.zip into the download folder: two files for the application folder, a script
    ''' that makes a table, and belroLor_&lt;version&gt;.xml naming them.
    ''' </summary>
    Private Sub MakePatch(ByVal version As String)
        Using zip As New ZipFile
            ' The manifest names bin\belroLor.dll with a backslash while the library entry sits at
            ' the zip root; the apply test expects it to end up in appDir/bin.
            zip.AddEntry("belroLor_" & version & ".xml",
                "<Patch><PatchInformation><ReleaseNotes>Test patch " & version & "</ReleaseNotes></PatchInformation>" &
                "<Files><File>default.aspx</File><File>bin\belroLor.dll</File></Files>" &
                "<Scripts><Script>belroLor_" & version & ".sql</Script></Scripts></Patch>")
            zip.AddEntry("default.aspx", "new page " & version)
            zip.AddEntry("belroLor.dll", "new library " & version)
            ' Two batches, each ended by a GO line; the CREATE TABLE fails when tbl_PatchTest
            ' already exists, which the failing-script test relies on.
            zip.AddEntry("belroLor_" & version & ".sql",
                "CREATE TABLE tbl_PatchTest (PatchVersion nvarchar(20) NULL)" & vbCrLf & "GO" & vbCrLf &
                "INSERT INTO tbl_PatchTest (PatchVersion) VALUES (N'" & version & "')" & vbCrLf & "GO" & vbCrLf)
            zip.Save(Path.Combine(siteDir, "downloads", "belroLor", "belroLor_" & version & ".zip"))
        End Using
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        ' Searches nested controls too; Single throws when the name matches none or several, so a
        ' renamed control fails plainly.
        Return CType(form.Controls.Find(name, True).Single, T)
    End Function

    ''' <summary>Opens the form, agreeing to the disclaimer; its connection tab loads the settings.</summary>
    Private Function Open() As Form
        ' Started before the form is shown, so the disclaimer that comes up with it gets agreed
        ' to.
        screen.AnswerDialogs()
        Dim main As New soldeRa.frmMain
        main.Show()
        ' Pumps messages up to 50 times, 20 ms apart (about one second), until the loaded settings
        ' fill txtDatabase; after that the form is returned anyway.
        For i As Integer = 1 To 50
            Application.DoEvents()
            If Find(Of TextBox)(main, "txtDatabase").Text <> "" Then Exit For
            Threading.Thread.Sleep(20)
        Next
        Return main
    End Function

    ''' <summary>Opens the form (agreeing to the disclaimer) and connects with the settings it loads.</summary>
    Private Function OpenAndConnect() As Form
        ' Calling AnswerDialogs again on the same thread does nothing, since it only makes a timer
        ' for a thread that has none yet.
        screen.AnswerDialogs()
        Dim main As Form = Open()
        Assert.Equal("127.0.0.1", Find(Of TextBox)(main, "txtServerName").Text)
        Find(Of Button)(main, "btnConnect").PerformClick()
        ' The recorded message box texts become the assert message, so a failed connection shows
        ' what the program reported.
        Assert.True(soldeRa.frmMain.blnConnectSuccess, String.Join("; ", screen.Messages))
        ' Tab 1 holds the update controls; the application folder is pointed at this test's app
        ' folder.
        Find(Of TabControl)(main, "TabControl1").SelectedIndex = 1
        Find(Of TextBox)(main, "txtApplicationDirectory").Text = appDir
        Return main
    End Function

    <Fact>
    Public Sub CheckApplyAndRollBackPatch()
        MakePatch("1.0.1")
        Dim main As Form = OpenAndConnect()
        Dim check As Button = Find(Of Button)(main, "btnCheckUpdate")
        Dim status As TextBox = Find(Of TextBox)(main, "txtStatus")

        ' The first click only checks and relabels the button; the second click on the same button
        ' applies the patch.
        check.PerformClick()
        Assert.Contains("Checking server for updates, please wait...", status.Text)
        Assert.Contains("version: 1.0.1 is available", status.Text)
        Assert.Equal("Apply Update", check.Text)

        check.PerformClick()
        Assert.Contains("Installation is complete.", status.Text)
        Assert.Equal("new page 1.0.1", File.ReadAllText(Path.Combine(appDir, "default.aspx")))
        Assert.Equal("new library 1.0.1", File.ReadAllText(Path.Combine(appDir, "bin", "belroLor.dll")))
        ' Before overwriting, the old files are copied under Backup into a folder named from
        ' version 1.0.0 with dots turned to underscores.
        Assert.Equal("old page", File.ReadAllText(Path.Combine(Work, "Backup", "belroLor_1_0_0", "default.aspx")))
        Assert.Equal("1.0.1", Execute(DatabaseConnection, "SELECT CurrentVersion FROM tbl_CurrentVersion"))
        Assert.Equal("1.0.1", Execute(DatabaseConnection, "SELECT PatchVersion FROM tbl_PatchTest"))

        ' Rolling back restores the files from that backup and sets the version row back to 1.0.0.
        Find(Of Button)(main, "btnRollBack").PerformClick()
        Assert.Contains("Restoring completed.", status.Text)
        Assert.Equal("old page", File.ReadAllText(Path.Combine(appDir, "default.aspx")))
        Assert.Equal("old library", File.ReadAllText(Path.Combine(appDir, "bin", "belroLor.dll")))
        Assert.Equal("1.0.0", Execute(DatabaseConnection, "SELECT CurrentVersion FROM tbl_CurrentVersion"))
        main.Close()
    End Sub

    <Fact>
    Public Sub FailingScriptLeavesTheVersionAndIsNotReportedComplete()
        MakePatch("1.0.1")
        ' Creating tbl_PatchTest beforehand makes the patch script's CREATE TABLE fail.
        Execute(DatabaseConnection, "CREATE TABLE tbl_PatchTest (PatchVersion nvarchar(20) NULL)")
        Dim main As Form = OpenAndConnect()
        Dim check As Button = Find(Of Button)(main, "btnCheckUpdate")
        check.PerformClick()

        ' The apply click must throw, the version must stay 1.0.0, and no completion message may
        ' appear.
        Assert.ThrowsAny(Of Exception)(Sub() check.PerformClick())
        Assert.DoesNotContain("Installation is complete.", Find(Of TextBox)(main, "txtStatus").Text)
        Assert.Equal("1.0.0", Execute(DatabaseConnection, "SELECT CurrentVersion FROM tbl_CurrentVersion"))
        main.Close()
    End Sub

    <Fact>
    Public Sub CheckWithNoNewerPatchShowsNone()
        ' 0.9.0 is older than the installed 1.0.0, so the check reports nothing new and the button
        ' keeps its label.
        MakePatch("0.9.0")
        Dim main As Form = OpenAndConnect()
        Dim check As Button = Find(Of Button)(main, "btnCheckUpdate")

        check.PerformClick()

        Assert.Contains("No updates available for this version.", Find(Of TextBox)(main, "txtStatus").Text)
        Assert.Equal("Check for Updates", check.Text)
        main.Close()
    End Sub

    <Fact>
    Public Sub WrongPasswordFailsToConnect()
        Dim main As Form = Open()
        ' Only the password differs from the settings the form loaded.
        Find(Of TextBox)(main, "txtPassword").Text = "wrong"
        Find(Of Button)(main, "btnConnect").PerformClick()

        Assert.False(soldeRa.frmMain.blnConnectSuccess)
        Find(Of TabControl)(main, "TabControl1").SelectedIndex = 1
        main.Close()
    End Sub

    ''' <summary>
    ''' soldeRa started as the program starts (its Sub Main, the application framework): Roll Back before any Apply
    ''' fails in its click handler, and the exception, handed on as Windows Forms hands on what a click through the
    ''' message loop leaves, brings up the error dialog; after Continue the program goes on.
    ''' </summary>
    <Fact>
    Public Sub RollBackBeforeApplyShowsTheErrorDialogAndGoesOn()
        screen.AnswerDialogs()
        Dim before As Integer = screen.Messages.Count
        Dim openAfterDialog As Boolean = False
        ' ExecuteAssembly below blocks in the program's message loop, so this timer on the same
        ' thread drives the form once it is visible; if it never shows within 60 seconds,
        ' Application.Exit ends the loop.
        Dim until As DateTime = DateTime.Now.AddSeconds(60)
        Dim driver As New Timer With {.Interval = 200}
        AddHandler driver.Tick,
            Sub()
                Dim main As Form = Application.OpenForms.OfType(Of soldeRa.frmMain).FirstOrDefault
                If main Is Nothing OrElse Not main.Visible Then
                    If DateTime.Now > until Then Application.Exit()
                    Exit Sub
                End If
                ' Stopped first, because the modal error dialog below pumps messages and would
                ' otherwise let the timer run this sequence again.
                driver.Stop()
                Find(Of Button)(main, "btnConnect").PerformClick()
                Find(Of TabControl)(main, "TabControl1").SelectedIndex = 1
                Try
                    Find(Of Button)(main, "btnRollBack").PerformClick()
                Catch ex As Exception
                    ' Handing the exception to OnThreadException brings up ThreadExceptionDialog,
                    ' which the Screen answers and records by type name.
                    Application.OnThreadException(ex)
                End Try
                ' Read after the dialog has returned: the main form must still be among the open
                ' forms.
                openAfterDialog = Application.OpenForms.Cast(Of Form).Contains(main)
                main.Close()
            End Sub
        driver.Start()

        AppDomain.CurrentDomain.ExecuteAssembly(GetType(soldeRa.frmMain).Assembly.Location)
        driver.Dispose()

        ' Skip(before) limits the check to messages recorded during this test.
        Assert.Contains("ThreadExceptionDialog", screen.Messages.Skip(before))
        Assert.True(openAfterDialog)
    End Sub

    ''' <summary>
    ''' The launcher (005) run from a folder holding 001 and 015, as the README runs it: it starts 015 by a Windows path
    ''' (the folder &amp; "\soldeRa.exe"), and 015 goes on started by its own path, where soldeRa.exe.config is read.
    ''' </summary>
    <Fact>
    Public Sub LauncherStartsSoldeRaByItsOwnPath()
        Dim binDir As String = Path.GetDirectoryName(GetType(SoldeRaTests).Assembly.Location)
        Dim folder As String = Path.Combine(Work, "launcher")
        Directory.CreateDirectory(folder)
        ' The launcher, both programs, their configs and DotNetZip.dll are copied into one folder.
        For Each name As String In New String() {"soldeRaStartup.exe", "soldeRaStartup.exe.config", "soldeRaCheck.exe", "soldeRaCheck.exe.config", "soldeRa.exe", "soldeRa.exe.config", "DotNetZip.dll"}
            File.Copy(Path.Combine(binDir, name), Path.Combine(folder, name))
        Next
        Dim start As New ProcessStartInfo("mono", "soldeRaStartup.exe") With {.WorkingDirectory = folder, .UseShellExecute = False}
        ' MONO_IOMAP=all has Mono map Windows-style paths, so the backslash path the launcher
        ' builds can still be started.
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using launcher As Process = Process.Start(start)
            ' The launcher must exit within 60 seconds; the program it starts keeps running and is
            ' looked for afterwards.
            Assert.True(launcher.WaitForExit(60000), "the launcher did not end")
        End Using

        Dim ownPath As Process() = {}
        Dim windowsPath As Process() = {}
        Try
            Dim until As DateTime = DateTime.Now.AddSeconds(30)
            ' Polls every half second for up to 30 seconds until the program runs under its slash
            ' path and nothing runs under the backslash path.
            Do
                Threading.Thread.Sleep(500)
                ownPath = Started(folder & "/soldeRa.exe")
                windowsPath = Started(folder & "\soldeRa.exe")
            Loop Until (ownPath.Length > 0 AndAlso windowsPath.Length = 0) OrElse DateTime.Now > until
            Assert.Single(ownPath)
            Assert.Empty(windowsPath)
        Finally
            ' Every process found is killed, whether the asserts pass or not, so no program stays
            ' open on the display.
            For Each program As Process In ownPath.Concat(windowsPath)
                program.Kill()
            Next
        End Try
    End Sub

    ''' <summary>
    ''' The launcher started by its path from another working folder, as a shortcut starts it: it still finds 001 and
    ''' 015 in its own folder.
    ''' </summary>
    <Fact>
    Public Sub LauncherStartedFromAnotherFolderStartsSoldeRa()
        Dim binDir As String = Path.GetDirectoryName(GetType(SoldeRaTests).Assembly.Location)
        Dim folder As String = Path.Combine(Work, "launcher")
        Directory.CreateDirectory(folder)
        For Each name As String In New String() {"soldeRaStartup.exe", "soldeRaStartup.exe.config", "soldeRaCheck.exe", "soldeRaCheck.exe.config", "soldeRa.exe", "soldeRa.exe.config", "DotNetZip.dll"}
            File.Copy(Path.Combine(binDir, name), Path.Combine(folder, name))
        Next
        ' The launcher is given by full path while the working directory is appDir, which holds
        ' none of the programs.
        Dim start As New ProcessStartInfo("mono", Path.Combine(folder, "soldeRaStartup.exe")) With {.WorkingDirectory = appDir, .UseShellExecute = False}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using launcher As Process = Process.Start(start)
            Assert.True(launcher.WaitForExit(60000), "the launcher did not end")
        End Using

        Dim ownPath As Process() = {}
        Try
            Dim until As DateTime = DateTime.Now.AddSeconds(30)
            Do
                Threading.Thread.Sleep(500)
                ownPath = Started(folder & "/soldeRa.exe")
            Loop Until ownPath.Length > 0 OrElse DateTime.Now > until
            Assert.Single(ownPath)
        Finally
            ' Processes under both path forms are killed, though only the slash form is asserted.
            For Each program As Process In ownPath.Concat(Started(folder & "\soldeRa.exe"))
                program.Kill()
            Next
        End Try
    End Sub

    ''' <summary>The running programs whose command line names the given executable.</summary>
    Private Shared Function Started(ByVal executable As String) As Process()
        ' Reads each process's /proc/<pid>/cmdline, whose arguments are separated by NUL
        ' characters, and matches an argument equal to the whole executable path; a process that
        ' exits between listing and reading raises an IOException and is skipped.
        Return Process.GetProcesses.Where(
            Function(p)
                Try
                    Return File.ReadAllText("/proc/" & p.Id & "/cmdline").Split(ChrW(0)).Contains(executable)
                Catch ex As IOException
                    Return False
                End Try
            End Function).ToArray
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The working directory is restored first, then the download site and the patch service
        ' are stopped so the next test can bind the same ports.
        Environment.CurrentDirectory = startDirectory
        site.Dispose()
        patchService.Stop()
    End Sub
End Class
