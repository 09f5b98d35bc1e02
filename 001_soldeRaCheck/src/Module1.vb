Imports System.Reflection
Imports System.Configuration
Imports System.Net
Imports System.IO
Imports System.Text

Module Module1

    Dim InstallerSite As String
    Dim VersionFile As String
    Dim ExecutableFile As String
    Dim RemoteConfigFile As String
    Dim ConfigFile As String
    Dim CurrentDirectory As String

    Sub Main()
        'Updates the executable and its configuration file when the web site holds a different version
        InitializeGlobals()
        Dim ErrorMessage As String = String.Empty

        If NewInstallerExists(ErrorMessage) = True Then
            'get portion of the installer
            UpdateInstaller(ExecutableFile)
            'get portions of config file
            UpdateInstaller(RemoteConfigFile)

            If File.Exists(Environment.CurrentDirectory & "/" & ConfigFile) = True Then
                File.Delete(Environment.CurrentDirectory & "/" & ConfigFile)
            End If
            My.Computer.FileSystem.RenameFile(RemoteConfigFile, ConfigFile)
        Else
            If ErrorMessage <> "" Then
                Console.WriteLine(ErrorMessage)
            End If
        End If
    End Sub

    Private Sub InitializeGlobals()
        'need to set up the URL for the installer's information, and the file names used for the update requests
        'the web site that holds the installer
        InstallerSite = ConfigurationManager.AppSettings("InstallerSite")
        'what is the file on the web site that holds the installer version information?
        VersionFile = ConfigurationManager.AppSettings("VersionFile")
        'What is the executable file to be updated
        ExecutableFile = ConfigurationManager.AppSettings("ExecutableFile")
        'What is the configuration file to be updated, it has a different extension on the web site
        RemoteConfigFile = ConfigurationManager.AppSettings("RemoteConfigFile")
        'the local config file name is the remote one without its trailing 4-character extension
        ConfigFile = Left(RemoteConfigFile, RemoteConfigFile.Length - 4)
        CurrentDirectory = Environment.CurrentDirectory & "/"
    End Sub

    Private Function NewInstallerExists(Optional ByRef strErrorMsg As String = "") As Boolean
        'returns true if the installer's version differs from the local version... if
        'the version request returned an error, it is passed back in the error message
        Dim strInstalledversion As String
        Dim strLaunchVersion As String
        Dim isNewer As Boolean = False

        'what is the locally installed version of the executable
        strInstalledversion = AssemblyName.GetAssemblyName(CurrentDirectory & ExecutableFile).Version.ToString

        'what is the installer's current version
        strLaunchVersion = GetLatestInstallerVersion()

        'is the installer's current version different from the local version?
        If String.Compare(strInstalledversion, strLaunchVersion) = 0 Then
            isNewer = False
        ElseIf strLaunchVersion.Length > 15 Then
            'must be an error message
            strErrorMsg = strLaunchVersion
            isNewer = False
        Else
            isNewer = True
        End If

        Return isNewer
    End Function

    Private Function GetLatestInstallerVersion() As String
        'get the latest version of the installer from the web site
        Dim fullInstaller As String = String.Empty

        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create(InstallerSite & VersionFile), HttpWebRequest)
            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                Using s As Stream = response.GetResponseStream()

                    Dim buffer As [Byte]()
                    buffer = New [Byte](10) {}
                    '
                    ' Checking to see how many bytes are copied in every iteration of the Read call.

                    Dim bytesToRead As Integer = buffer.Length
                    Dim bytesAlreadyRead As Integer = 0
                    Dim bytesInOneRead As Integer

                    While bytesToRead > 0
                        bytesInOneRead = s.Read(buffer, bytesAlreadyRead, bytesToRead)

                        If bytesInOneRead = 0 Then
                            Exit While
                        End If

                        bytesAlreadyRead += bytesInOneRead
                        bytesToRead -= bytesInOneRead
                    End While

                    fullInstaller = (New [String](Encoding.ASCII.GetChars(buffer, 0, bytesAlreadyRead)) & New StreamReader(s, Encoding.ASCII).ReadToEnd()).Trim()
                End Using
            End Using

        Catch ex As Exception
            fullInstaller = ex.Message ' return an error
        End Try
        Return fullInstaller
    End Function

    Private Sub UpdateInstaller(ByVal file As String)
        'update the installer with the new capabilities
        Dim request As HttpWebRequest = CType(WebRequest.Create(InstallerSite & file), HttpWebRequest)
        Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
            Using networkStream As Stream = response.GetResponseStream()

                ' We are getting the data from the networkStream in blocks of up to 200001 bytes.
                Dim buffer As [Byte]()
                buffer = New [Byte](200000) {}
                '
                ' Checking to see how many bytes are copied in every iteration of the Read call.
                Dim bytesToRead As Integer
                Dim bytesAlreadyRead As Integer
                Dim bytesInOneRead As Integer
                bytesToRead = buffer.Length
                bytesAlreadyRead = 0
                While bytesToRead > 0
                    bytesInOneRead = networkStream.Read(buffer, bytesAlreadyRead, bytesToRead)

                    If bytesInOneRead = 0 Then
                        Exit While
                    End If

                    bytesAlreadyRead += bytesInOneRead
                    bytesToRead = bytesToRead - bytesInOneRead
                End While

                'Write the updated file in the local process directory
                Using localfile As New FileStream(CurrentDirectory & file, FileMode.Create)
                    localfile.Write(buffer, 0, bytesAlreadyRead)
                    bytesInOneRead = networkStream.Read(buffer, 0, buffer.Length)
                    While bytesInOneRead > 0
                        localfile.Write(buffer, 0, bytesInOneRead)
                        bytesInOneRead = networkStream.Read(buffer, 0, buffer.Length)
                    End While

                    networkStream.Close()
                    localfile.Close()
                End Using
            End Using
        End Using
    End Sub
End Module
