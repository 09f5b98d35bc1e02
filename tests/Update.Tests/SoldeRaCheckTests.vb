' Runs soldeRaCheck.exe as a separate Mono process in a throwaway folder, pointed by its own
' config at a FileSite serving a site folder. The constructor copies both programs into the app
' folder, writes a marked old soldeRa.exe.config plus a config naming the installer URL, version
' file, executable and remote config, then starts the server. Each test publishes a version, an
' executable and a config with Publish, runs RunCheck, and inspects the app folder and the
' server's request log. Dispose stops the server and removes the work folder.
Imports System.Reflection

''' <summary>
''' soldeRaCheck (001) run as the launcher runs it, in a folder holding soldeRa.exe, against an installer site
''' served from a local folder.
''' </summary>
Public Class SoldeRaCheckTests
    Implements IDisposable

    ''' <summary>
    ''' One fixed port for the class; xUnit runs the tests of one class one after another, and each
    ''' Dispose closes the listener before the next constructor opens it again.
    ''' </summary>
    Private Const Site As String = "http://127.0.0.1:18720/"
    ''' <summary>
    ''' A new GUID-named folder for each test instance, so tests never see each other's app or site
    ''' files.
    ''' </summary>
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "soldeRaCheck-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly appDir As String = Path.Combine(work, "app")
    Private ReadOnly siteDir As String = Path.Combine(work, "site")
    Private ReadOnly binDir As String = Path.GetDirectoryName(GetType(SoldeRaCheckTests).Assembly.Location)
    Private ReadOnly server As FileSite

    Public Sub New()
        Directory.CreateDirectory(appDir)
        Directory.CreateDirectory(Path.Combine(siteDir, "installer"))
        File.Copy(Path.Combine(binDir, "soldeRaCheck.exe"), Path.Combine(appDir, "soldeRaCheck.exe"))
        File.Copy(Path.Combine(binDir, "soldeRa.exe"), Path.Combine(appDir, "soldeRa.exe"))
        ' The old marker comment lets the tests tell whether the config was replaced.
        File.WriteAllText(Path.Combine(appDir, "soldeRa.exe.config"), "<configuration><!-- old --></configuration>")
        File.WriteAllText(Path.Combine(appDir, "soldeRaCheck.exe.config"),
            "<configuration><appSettings>" &
            "<add key=""InstallerSite"" value=""" & Site & "installer/"" />" &
            "<add key=""VersionFile"" value=""version.txt"" />" &
            "<add key=""ExecutableFile"" value=""soldeRa.exe"" />" &
            "<add key=""RemoteConfigFile"" value=""soldeRa.exe.config.xml"" />" &
            "</appSettings></configuration>")
        server = New FileSite(Site, siteDir)
    End Sub

    Private Sub Publish(ByVal version As String, ByVal executable As Byte(), ByVal config As String)
        File.WriteAllText(Path.Combine(siteDir, "installer", "version.txt"), version)
        File.WriteAllBytes(Path.Combine(siteDir, "installer", "soldeRa.exe"), executable)
        File.WriteAllText(Path.Combine(siteDir, "installer", "soldeRa.exe.config.xml"), config)
    End Sub

    Private Function RunCheck() As String
        Dim start As New ProcessStartInfo("mono", "soldeRaCheck.exe")
        start.WorkingDirectory = appDir
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        Using run As Process = Process.Start(start)
            ' Standard output is read to the end before waiting, so a full pipe cannot stall the
            ' child while the test waits for it to exit.
            Dim output As String = run.StandardOutput.ReadToEnd()
            ' A check still running after 60 seconds fails the test rather than hanging the run.
            Assert.True(run.WaitForExit(60000), "soldeRaCheck did not finish")
            Return output
        End Using
    End Function

    <Fact>
    Public Sub SameVersionPublishedLeavesExecutableAndConfig()
        Dim local As Byte() = File.ReadAllBytes(Path.Combine(appDir, "soldeRa.exe"))
        ' Publishes the local executable's own assembly version but with different bytes and
        ' config, so any download would show as a changed file or as a request in the log.
        Dim version As String = AssemblyName.GetAssemblyName(Path.Combine(appDir, "soldeRa.exe")).Version.ToString
        Publish(version, New Byte() {1, 2, 3}, "<configuration><!-- new --></configuration>")

        RunCheck()

        Assert.Equal(local, File.ReadAllBytes(Path.Combine(appDir, "soldeRa.exe")))
        Assert.Equal("<configuration><!-- old --></configuration>", File.ReadAllText(Path.Combine(appDir, "soldeRa.exe.config")))
        Assert.DoesNotContain("installer/soldeRa.exe", server.Requests)
    End Sub

    <Fact>
    Public Sub OtherVersionPublishedReplacesExecutableAndConfig()
        ' The bytes of PatchService.exe serve only as an executable that differs from the local
        ' one, published under another version.
        Dim published As Byte() = File.ReadAllBytes(Path.Combine(binDir, "PatchService.exe"))
        Publish("1.0.0.1", published, "<configuration><!-- new --></configuration>")

        RunCheck()

        Assert.Equal(published, File.ReadAllBytes(Path.Combine(appDir, "soldeRa.exe")))
        Assert.Equal("<configuration><!-- new --></configuration>", File.ReadAllText(Path.Combine(appDir, "soldeRa.exe.config")))
        ' Only the config's content moves into place; the downloaded .config.xml must not remain
        ' in the app folder.
        Assert.False(File.Exists(Path.Combine(appDir, "soldeRa.exe.config.xml")))
    End Sub

    <Fact>
    Public Sub SameVersionPublishedWithLineBreakLeavesExecutable()
        Dim local As Byte() = File.ReadAllBytes(Path.Combine(appDir, "soldeRa.exe"))
        Dim version As String = AssemblyName.GetAssemblyName(Path.Combine(appDir, "soldeRa.exe")).Version.ToString
        ' The published version plus CRLF must still count as the same version, so neither the
        ' executable is fetched nor the file replaced.
        Publish(version & vbCrLf, New Byte() {1, 2, 3}, "<configuration><!-- new --></configuration>")

        RunCheck()

        Assert.Equal(local, File.ReadAllBytes(Path.Combine(appDir, "soldeRa.exe")))
        Assert.DoesNotContain("installer/soldeRa.exe", server.Requests)
    End Sub

    <Fact>
    Public Sub LargeExecutablePublishedIsWrittenWhole()
        ' 300,000 bytes (indices 0 to 299999) from a Random seeded with 1, so the content is the
        ' same each run and any truncated or partial write shows as a mismatch.
        Dim published(299999) As Byte
        Dim random As New Random(1)
        random.NextBytes(published)
        Publish("1.0.0.1", published, "<configuration><!-- new --></configuration>")

        RunCheck()

        Assert.Equal(published, File.ReadAllBytes(Path.Combine(appDir, "soldeRa.exe")))
    End Sub

    <Fact>
    Public Sub UnreachableVersionFileIsReportedAndNothingReplaced()
        'no version.txt on the site: the request's error is printed instead of a version
        Dim local As Byte() = File.ReadAllBytes(Path.Combine(appDir, "soldeRa.exe"))

        ' Publish is never called, so FileSite answers 404 for version.txt; that status must reach
        ' the output and both local files stay old.
        Dim output As String = RunCheck()

        Assert.Contains("404", output)
        Assert.Equal(local, File.ReadAllBytes(Path.Combine(appDir, "soldeRa.exe")))
        Assert.Equal("<configuration><!-- old --></configuration>", File.ReadAllText(Path.Combine(appDir, "soldeRa.exe.config")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Dispose()
        Try
            ' An IOException while deleting is swallowed, so a file still held open does not turn
            ' cleanup into a test failure.
            Directory.Delete(work, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
