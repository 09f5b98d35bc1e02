' Checks a web service for a newer release of a configured application and installs it. The check
' reads the current version from the database and asks the service for the next one. Applying
' downloads a zip, extracts it to a temp directory and reads an XML manifest that lists files and
' SQL scripts. It backs up the files it will replace, copies in the new ones, runs each script in
' its own transaction and writes the new version to the database. The shared state is the patch
' object, three manifest collections and the log writer; rollback reuses whatever the last apply
' left in them.
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Net
Imports System.Xml
Imports System.IO
Imports System.Text.RegularExpressions

Public Class frmMain
    ''' <summary>
    ''' Shared across all form instances; the tab handler treats an empty value as "not connected"
    ''' and copies it into patch.ConnectionString, which every database call here reads.
    ''' </summary>
    Public Shared gstrConnectionString As String = ""
    ''' <summary>
    ''' Gates the update check: while False the check only reports that a database server is needed.
    ''' </summary>
    Public Shared blnConnectSuccess As Boolean = False

    Private LogDirectory As String
    ''' <summary>
    ''' Opened by PrepareLogDirectory, written throughout ApplyUpdate and closed at its end; the
    ''' rollback handler reopens logFile in append mode.
    ''' </summary>
    Private logWriter As StreamWriter
    Private logFile As String = String.Empty
    ''' <summary>
    ''' Holds the paths, versions, connection string and release notes that every step reads; fields
    ''' stay set after an apply so that rollback can use them.
    ''' </summary>
    Private patch As New PatchDetails
    Private webService As ixvadorPatchWebService.PatchWebService

    ''' <summary>
    ''' Built in ApplyUpdate from application name and newer version, e.g. name "App" and version
    ''' "2.1" give "App_2.1.zip" and "App_2.1.xml".
    ''' </summary>
    Private ZipFileName As String
    Private XmlFileName As String

    ''' <summary>
    ''' FullFileNames and FileNames are parallel lists: entry i of FileNames is the last path
    ''' segment of entry i of FullFileNames, and UpdateFiles depends on that index alignment.
    ''' </summary>
    Dim FullFileNames As New Specialized.StringCollection
    Dim FileNames As New Specialized.StringCollection
    Dim SQLScripts As New Specialized.StringCollection

    Public Sub New()
        ' This call is required by the designer.
        MyBase.New()
        InitializeComponent()
        ' The disclaimer is shown modally, so the form finishes constructing only after it closes.
        Dim objForm As New Disclaimer
        objForm.ShowDialog()

        ' This configured name feeds the title bar, the zip/xml names, the download URL and the
        ' backup folder name.
        patch.ApplicationName = System.Configuration.ConfigurationManager.AppSettings("UpdateApplication")
        Me.Text = Me.Text & " for " & patch.ApplicationName
        webService = New ixvadorPatchWebService.PatchWebService

    End Sub

    Private Sub btnCheckUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckUpdate.Click
        ' The button caption doubles as the state flag: the first click checks, and once an update
        ' is found the next click applies it.
        If btnCheckUpdate.Text = "Check for Updates" Then
            txtStatus.Visible = True
            txtStatus.ForeColor = Color.Red
            txtStatus.BackColor = txtStatus.BackColor

            If (txtApplicationDirectory.Text.Length = 0) Then
                txtStatus.Text = txtStatus.Text & "Application directory needs to be specified." & Environment.NewLine
                Me.Refresh()
            ElseIf blnConnectSuccess = False Then
                txtStatus.Text = txtStatus.Text & "Database server needs to be specified." & Environment.NewLine
                Me.Refresh()
            Else
                txtStatus.ForeColor = Color.Black
                txtStatus.BackColor = txtStatus.BackColor
                txtStatus.Text = txtStatus.Text & "Checking server for updates, please wait..." & Environment.NewLine
                Me.Refresh()
                ' GetCurrentVersion uses patch.ConnectionString, which is filled from the shared
                ' string only in the tab handler, so a tab change must come first.
                patch.CurrentVersion = GetCurrentVersion()
                patch.NewerVersion = webService.NextSRSVersion(patch.CurrentVersion)
                ' The service answers "0" when nothing newer exists; any other string is taken as
                ' the version to download.
                If String.Compare(patch.NewerVersion, "0") = 0 Then
                    txtStatus.Text = txtStatus.Text & Environment.NewLine
                    txtStatus.Text = txtStatus.Text & "No updates available for this version." & Environment.NewLine
                    Me.Refresh()
                    btnCheckUpdate.Text = "Check for Updates"
                Else
                    txtStatus.Text = txtStatus.Text & Environment.NewLine
                    txtStatus.Text = txtStatus.Text & patch.ApplicationName & " version: " & patch.NewerVersion & " is available for update." & Environment.NewLine & "For more information please visit http://updates.example/releasenotes"
                    Me.Refresh()
                    btnCheckUpdate.Text = "Apply Update"
                End If
            End If
        Else
            ' The caption is reset only if ApplyUpdate returns normally; an exception skips this
            ' line.
            ApplyUpdate()
            btnCheckUpdate.Text = "Check for Updates"
        End If

    End Sub

    ''' <summary>
    ''' Runs the install in a fixed order: file names, then directories, then download, extract,
    ''' manifest, backup, copy, scripts, and last the version update.
    ''' </summary>
    Public Sub ApplyUpdate()
        ZipFileName = patch.ApplicationName & "_" & patch.NewerVersion & ".zip"
        XmlFileName = patch.ApplicationName & "_" & patch.NewerVersion & ".xml"

        patch.ApplicationDirectory = txtApplicationDirectory.Text.Trim

        ' PrepareBackupDirectory names its folder from CurrentVersion, so the check must have run
        ' first.
        PreparePatchDirectory()
        PrepareBackupDirectory()
        ' PrepareLogDirectory writes ZipFileName into the log header, and DownLoadPatchFile writes
        ' to the log, so this must follow the name assignment and precede the download.
        PrepareLogDirectory()

        Try
            If DownLoadPatchFile() Then
                txtStatus.Text = txtStatus.Text & Environment.NewLine
                txtStatus.Text = txtStatus.Text & "Extracting files ..." & Environment.NewLine
                logWriter.WriteLine("Extracting files.")
                Me.Refresh()
                ExtractFiles()
                ReadPatchXMLData()

                txtStatus.Text = txtStatus.Text & Environment.NewLine
                txtStatus.Text = txtStatus.Text & "Backing up files  ..." & Environment.NewLine
                logWriter.WriteLine("Backing up files.")
                Me.Refresh()
                ' The backup must run before UpdateFiles, or the originals would already be
                ' overwritten when copied.
                BackupFiles()
                UpdateFiles()

                txtStatus.Text = txtStatus.Text & Environment.NewLine
                txtStatus.Text = txtStatus.Text & "Updating SQL scripts  ..." & Environment.NewLine
                logWriter.WriteLine("Updating SQL scripts.")
                Me.Refresh()
                UpdateSQLScripts()

                txtStatus.Text = txtStatus.Text & Environment.NewLine
                txtStatus.Text = txtStatus.Text & "Installation is complete." & Environment.NewLine & "The original files are backed up at " & patch.BackupDirectory & "." & Environment.NewLine
                Me.Refresh()
                logWriter.WriteLine("Installation is complete." & Environment.NewLine & _
                                    "The original files are backed up at " & patch.BackupDirectory & ".")
                logWriter.WriteLine("========================= Installation end ===========================")
                logWriter.Close()
                logWriter.Dispose()
                logWriter = Nothing

                ' Reached only when every file copy and script succeeded; any exception above
                ' propagates out and leaves the stored version unchanged.
                UpdateCurrentVersion()

            End If
        Finally
            ' Closes the log when a failed download or an exception left it open; after a full
            ' success logWriter is already Nothing.
            If logWriter IsNot Nothing Then
                logWriter.Close()
                logWriter = Nothing
            End If
        End Try
    End Sub

    Private Sub GetConnectionString()
        patch.ConnectionString = gstrConnectionString
    End Sub

    ''' <summary>
    ''' The temp directory is recreated empty on every apply, defaulting to "Temp" under the process
    ''' current directory. That directory is whatever an earlier SetCurrentDirectory call left.
    ''' Attributes are cleared first because read-only files would make the recursive delete fail.
    ''' </summary>
    Private Sub PreparePatchDirectory()
        Dim dirInfo As DirectoryInfo

        patch.UpdateTempDirectory = System.Configuration.ConfigurationManager.AppSettings("UpdateTempDirectory")
        If (patch.UpdateTempDirectory = "") Then
            patch.UpdateTempDirectory = System.Environment.CurrentDirectory & "\Temp"
        End If

        If Directory.Exists(patch.UpdateTempDirectory) Then
            ClearAttributes(patch.UpdateTempDirectory)
            Directory.Delete(patch.UpdateTempDirectory, True)
        End If
        dirInfo = Directory.CreateDirectory(patch.UpdateTempDirectory)

    End Sub

    ''' <summary>
    ''' The backup folder is named from the version being replaced, e.g. application "App" at
    ''' "1.2.3" gives "&lt;backup root&gt;\App_1_2_3". An existing folder is kept, and its files are
    ''' overwritten later.
    ''' </summary>
    Private Sub PrepareBackupDirectory()
        Dim dirInfo As DirectoryInfo
        Dim updateDir As String = String.Empty

        patch.BackupDirectory = System.Configuration.ConfigurationManager.AppSettings("BackupDirectory")
        If (patch.BackupDirectory = "") Then
            patch.BackupDirectory = System.Environment.CurrentDirectory & "\Backup"
        End If

        'find the backup directory name based on current version
        updateDir = patch.ApplicationName & "_" & Replace(patch.CurrentVersion, ".", "_")
        patch.BackupDirectory = patch.BackupDirectory & "\" & updateDir

        If Directory.Exists(patch.BackupDirectory) Then
            ClearAttributes(patch.BackupDirectory)
        Else
            dirInfo = Directory.CreateDirectory(patch.BackupDirectory)
        End If
    End Sub

    ''' <summary>
    ''' The log name is the culture-formatted short date with "/" replaced, plus a new GUID, so
    ''' several runs on the same day get separate files.
    ''' </summary>
    Private Sub PrepareLogDirectory()
        LogDirectory = System.Configuration.ConfigurationManager.AppSettings("LogDirectory")
        If (LogDirectory = "") Then
            LogDirectory = System.Environment.CurrentDirectory & "\Logs"
        End If
        If Not Directory.Exists(LogDirectory) Then
            Dim dirInfo As DirectoryInfo
            dirInfo = Directory.CreateDirectory(LogDirectory)
        End If

        Dim logName As String
        logName = DateTime.Now.ToShortDateString
        logName = logName.Replace("/", "_")

        logFile = LogDirectory & "\" & logName & "_" & Guid.NewGuid.ToString & ".log"

        logWriter = File.CreateText(logFile)
        logWriter.WriteLine("====================== AlreRen Update Installation Log File ====================")
        logWriter.WriteLine("Update name: " & ZipFileName)
        logWriter.WriteLine("Installation date: " & logName)
        logWriter.WriteLine("Installation performed by: " & Environment.UserName)
        logWriter.WriteLine("========================= Installation start ===========================")

    End Sub

    ''' <summary>
    ''' Returns False when the request fails or the response exceeds the configured size; only a
    ''' True result lets ApplyUpdate continue. The URL is the configured site, then the application
    ''' name and "/", then the zip name.
    ''' </summary>
    Private Function DownLoadPatchFile() As Boolean
        Dim sitePath As String
        Dim tempPath As String
        Dim maxSizeMB As Integer

        sitePath = System.Configuration.ConfigurationManager.AppSettings("UpdateDownloadSite") & patch.ApplicationName & "/"
        ' The configured string is converted implicitly to Integer; a non-numeric value throws
        ' here.
        maxSizeMB = System.Configuration.ConfigurationManager.AppSettings("MaxFileSizeInMegaBytes")

        Dim downloadPath As String = sitePath & ZipFileName
        Dim destFile As String = patch.UpdateTempDirectory & "\" & ZipFileName

        DownLoadPatchFile = True
        Dim fileRequest As HttpWebRequest
        Dim fileResponse As HttpWebResponse = Nothing
        Dim outFile As FileStream
        Dim responseStream As Stream

        Dim buffer() As Byte
        Dim bufferSize As Integer
        Dim readByte As Integer

        Try
            txtStatus.Text = txtStatus.Text & "Preparing to downloading update file '" & ZipFileName & "'" & Environment.NewLine
            logWriter.WriteLine("Preparing to downloading update file '" & ZipFileName & "' from " & sitePath)
            Me.Refresh()
            fileRequest = DirectCast(WebRequest.Create(downloadPath), HttpWebRequest)
            fileResponse = DirectCast(fileRequest.GetResponse(), HttpWebResponse)
        Catch ex As Exception
            DownLoadPatchFile = False
            MessageBox.Show("Error downloading: " & ex.Message)
            txtStatus.Text = txtStatus.Text & "Error downloading update file." & Environment.NewLine
            logWriter.WriteLine("Error downloading: " & ex.Message)
            Me.Refresh()
        End Try

        If DownLoadPatchFile Then

            txtStatus.Text = txtStatus.Text & "Downloading update file '" & ZipFileName & "'" & Environment.NewLine
            logWriter.WriteLine("Downloading update file '" & ZipFileName & "'")
            Me.Refresh()

            responseStream = fileResponse.GetResponseStream()
            ' The buffer is one byte larger than the limit so an oversized response can be
            ' detected. For example, 10 MB gives 10,485,761 bytes; the read loop stops at end of
            ' stream or when the buffer is full.
            bufferSize = (maxSizeMB * 1048576) + 1
            ReDim buffer(bufferSize - 1)
            bufferSize = buffer.Length
            readByte = 0

            While bufferSize > 0
                Dim amountRead As Integer = responseStream.Read(buffer, readByte, bufferSize)
                If amountRead = 0 Then
                    Exit While
                End If
                readByte += amountRead
                bufferSize -= amountRead
            End While

            ' readByte can exceed the limit only by filling that extra byte, which means the
            ' response was larger than allowed.
            If readByte > maxSizeMB * 1048576 Then
                responseStream.Close()
                DownLoadPatchFile = False
                txtStatus.Text = txtStatus.Text & "Update file exceeds the maximum allowed size." & Environment.NewLine
                logWriter.WriteLine("Update file exceeds the maximum allowed size.")
                Me.Refresh()
                Exit Function
            End If

            ' Only the bytes actually read are written; the temp directory was just recreated, so
            ' no older file remains to be partly overwritten.
            outFile = New FileStream(destFile, FileMode.OpenOrCreate, FileAccess.Write)
            outFile.Write(buffer, 0, readByte)
            responseStream.Close()
            outFile.Close()

        End If
    End Function

    ''' <summary>
    ''' Every entry is checked before it is extracted; a rejected entry throws, and entries
    ''' extracted before it stay on disk.
    ''' </summary>
    Private Sub ExtractFiles()
        Using zipArchive As New Ionic.Zip.ZipFile(patch.UpdateTempDirectory & "\" & ZipFileName)
            For Each entry As Ionic.Zip.ZipEntry In zipArchive
                If Not IsInsideDirectory(patch.UpdateTempDirectory, entry.FileName) Then
                    Throw New InvalidDataException("Archive entry '" & entry.FileName & "' resolves outside the patch directory.")
                End If
                entry.Extract(patch.UpdateTempDirectory)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The base path is normalised to end in exactly one separator, so "C:\Temp" does not accept
    ''' "C:\Temp2\x". GetFullPath resolves ".." segments, so "..\x" under "C:\Temp" becomes "C:\x"
    ''' and is rejected. The comparison ignores case.
    ''' </summary>
    Private Shared Function IsInsideDirectory(ByVal baseDir As String, ByVal relativePath As String) As Boolean
        Dim basePath As String = Path.GetFullPath(baseDir).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim target As String = Path.GetFullPath(baseDir & "\" & relativePath)
        Return target.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub ReadPatchXMLData()
        txtStatus.Text = txtStatus.Text & Environment.NewLine
        txtStatus.Text = txtStatus.Text & "Reading patch information" & Environment.NewLine
        logWriter.WriteLine("Reading patch information")
        Me.Refresh()

        ' The current directory is set so the relative XmlFileName loads from the extracted files.
        ' UpdateGenDirectory is appended with no separator, so it must be empty or begin with a
        ' backslash.
        Directory.SetCurrentDirectory(patch.UpdateTempDirectory & patch.UpdateGenDirectory)
        Dim doc As New XmlDocument()
        doc.Load(XmlFileName)

        '************** record patch information 
        Dim pinfoNode As XmlElement = doc.GetElementsByTagName("PatchInformation").Item(0)
        Dim item As XmlNode = Nothing

        ' Only the ReleaseNotes child is kept; other children of PatchInformation are ignored.
        For Each item In pinfoNode
            If String.Compare(item.Name, "ReleaseNotes") = 0 Then
                patch.ReleaseNotes = item.InnerText
            End If
        Next
        item = Nothing
        pinfoNode = Nothing

        ' Cleared so that a second apply in the same session does not add to the previous
        ' manifest's lists.
        FullFileNames.Clear()
        FileNames.Clear()
        SQLScripts.Clear()

        '************** record the list of files in Full File Paths and Just File Names
        Dim nList As XmlNodeList = doc.GetElementsByTagName("File")
        Dim i As Integer
        Dim fullFile As String
        Dim sIndx As String

        ' Each File entry is checked twice: the full relative path against the application
        ' directory, and its last segment against the generation directory. Files are taken from
        ' the generation directory by last segment alone. For example, "bin\Lib.dll" is stored as
        ' "bin\Lib.dll" in FullFileNames and "Lib.dll" in FileNames.
        For i = 0 To nList.Count - 1
            fullFile = nList(i).InnerText
            If Not IsInsideDirectory(patch.ApplicationDirectory, fullFile) Then
                Throw New InvalidDataException("Patch file '" & fullFile & "' resolves outside the application directory.")
            End If
            sIndx = fullFile.LastIndexOf("\")
            If sIndx <> -1 Then
                If Not IsInsideDirectory(patch.UpdateTempDirectory & patch.UpdateGenDirectory, fullFile.Substring(sIndx + 1, (fullFile.Length - sIndx - 1))) Then
                    Throw New InvalidDataException("Patch file '" & fullFile & "' resolves outside the patch directory.")
                End If
            ElseIf Not IsInsideDirectory(patch.UpdateTempDirectory & patch.UpdateGenDirectory, fullFile) Then
                Throw New InvalidDataException("Patch file '" & fullFile & "' resolves outside the patch directory.")
            End If
            FullFileNames.Add(fullFile)
            sIndx = fullFile.LastIndexOf("\")
            If sIndx <> -1 Then
                FileNames.Add(fullFile.Substring(sIndx + 1, (fullFile.Length - sIndx - 1)))
            Else
                FileNames.Add(fullFile)
            End If

        Next

        nList = Nothing

        '************** Record the list of SQL scripts in a string collection
        Dim sList As XmlNodeList = doc.GetElementsByTagName("Script")
        ' Script names are relative to the generation directory, which UpdateSQLScripts makes
        ' current before opening them.
        For i = 0 To sList.Count - 1
            If Not IsInsideDirectory(patch.UpdateTempDirectory & patch.UpdateGenDirectory, sList(i).InnerText) Then
                Throw New InvalidDataException("Script '" & sList(i).InnerText & "' resolves outside the patch directory.")
            End If
            SQLScripts.Add(sList(i).InnerText)
        Next
        sList = Nothing
    End Sub

    ''' <summary>
    ''' Returns the CurrentVersion of the first row read, or Nothing if the table has no rows.
    ''' </summary>
    Private Function GetCurrentVersion() As String
        Dim sqlcon As New System.Data.SqlClient.SqlConnection(patch.ConnectionString)
        Dim sqlcmd As New System.Data.SqlClient.SqlCommand
        sqlcmd.Connection = sqlcon

        sqlcon.Open()
        sqlcmd.CommandText = "SELECT CurrentVersion FROM tbl_CurrentVersion"

        Dim sqlread As SqlDataReader = sqlcmd.ExecuteReader()
        If sqlread.Read() Then
            GetCurrentVersion = sqlread("CurrentVersion")
        End If
        sqlread.Close()
        sqlread = Nothing
        sqlcon.Close()
    End Function

    ''' <summary>
    ''' The UPDATE has no WHERE clause, so it sets every row of the table; If() turns a Nothing
    ''' version into an empty string before it is passed as a parameter.
    ''' </summary>
    Private Sub UpdateCurrentVersion()
        Dim sqlcon As New System.Data.SqlClient.SqlConnection(patch.ConnectionString)
        Dim sqlcmd As New System.Data.SqlClient.SqlCommand
        sqlcmd.Connection = sqlcon

        sqlcon.Open()
        sqlcmd.CommandText = "UPDATE tbl_CurrentVersion SET CurrentVersion = @CurrentVersion"
        sqlcmd.Parameters.AddWithValue("@CurrentVersion", If(patch.NewerVersion, String.Empty))
        sqlcmd.ExecuteNonQuery()
        sqlcon.Close()
    End Sub

    ''' <summary>
    ''' Only files that already exist are copied. Backups are keyed by file name alone, so two
    ''' manifest entries with the same name in different subfolders share one backup file.
    ''' </summary>
    Private Sub BackupFiles()
        Dim i As Integer

        ClearAttributes(patch.BackupDirectory)

        Directory.SetCurrentDirectory(patch.ApplicationDirectory)

        For i = 0 To FullFileNames.Count - 1
            If File.Exists(patch.ApplicationDirectory & "\" & FullFileNames(i)) Then
                File.Copy(patch.ApplicationDirectory & "\" & FullFileNames(i), patch.BackupDirectory & "\" & Path.GetFileName(FullFileNames(i)), True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The first loop creates every needed subfolder, relative to the application directory made
    ''' current below. The second copies each flat extracted file into place. For example,
    ''' "bin\Lib.dll" creates "bin", then copies "&lt;temp&gt;&lt;gen&gt;\Lib.dll" to
    ''' "&lt;app&gt;\bin\Lib.dll". Attributes are cleared first so that read-only targets can be
    ''' overwritten.
    ''' </summary>
    Private Sub UpdateFiles()
        Dim i As Integer
        Dim destDirectory As String
        Dim subDirectory As String

        txtStatus.Text = txtStatus.Text & Environment.NewLine
        txtStatus.Text = txtStatus.Text & "Updating the patch files..." & Environment.NewLine
        logWriter.WriteLine("Updating the following files...")
        Me.Refresh()

        ClearAttributes(patch.ApplicationDirectory)
        ClearAttributes(patch.BackupDirectory)

        Directory.SetCurrentDirectory(patch.ApplicationDirectory)

        For i = 0 To FullFileNames.Count - 1
            If FullFileNames(i).Contains("\") Then
                destDirectory = FullFileNames(i).Substring(0, FullFileNames(i).LastIndexOf("\"))
                If Not Directory.Exists(destDirectory) Then
                    Directory.CreateDirectory(destDirectory)
                End If
            End If
        Next

        For i = 0 To FullFileNames.Count - 1
            ' The path is logged without a separator between directory and relative name.
            logWriter.WriteLine(patch.ApplicationDirectory & FullFileNames(i))

            If FullFileNames(i).Contains("\") Then
                subDirectory = FullFileNames(i).Substring(0, FullFileNames(i).LastIndexOf("\"))
                File.Copy(patch.UpdateTempDirectory & patch.UpdateGenDirectory & "\" & FileNames(i), _
                          patch.ApplicationDirectory & "\" & subDirectory & "\" & Path.GetFileName(FullFileNames(i)), True)
            Else
                File.Copy(patch.UpdateTempDirectory & patch.UpdateGenDirectory & "\" & FileNames(i), _
                          patch.ApplicationDirectory & "\" & Path.GetFileName(FullFileNames(i)), True)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Runs each manifest script in order, one connection and one transaction per script. A failed
    ''' batch rolls back only that script; scripts already committed stay applied.
    ''' </summary>
    Private Sub UpdateSQLScripts()
        Dim Script As String
        Dim sqlcon As SqlConnection
        Dim sqlcmd As SqlCommand
        Dim sqlTrans As SqlTransaction
        Directory.SetCurrentDirectory(patch.UpdateTempDirectory & patch.UpdateGenDirectory)

        For Each sqlFile As String In SQLScripts
            Dim scriptStream As FileStream = New FileStream(sqlFile, FileMode.Open, FileAccess.Read)
            Dim sr As StreamReader = New StreamReader(scriptStream)
            sr.BaseStream.Seek(0, SeekOrigin.Begin)
            Script = sr.ReadToEnd()
            sr.Close()
            scriptStream.Close()

            'Split script on GO command
            Dim commandTexts As String() = New Regex("^GO\b", RegexOptions.Multiline).Split(Script)

            'Set up SQL transaction that will allow a complete rollback in the event of a failure during execution
            sqlcon = New SqlConnection(patch.ConnectionString)
            sqlcmd = New SqlCommand
            sqlcmd.Connection = sqlcon
            sqlcon.Open()
            sqlTrans = sqlcon.BeginTransaction()
            sqlcmd.Transaction = sqlTrans

            For i As Integer = 0 To commandTexts.Length - 1
                ' Only zero-length pieces are skipped; a piece holding only whitespace or line
                ' breaks is still sent to the server.
                If commandTexts(i).Length > 0 Then
                    Try
                        sqlcmd.CommandText = commandTexts(i)
                        sqlcmd.ExecuteNonQuery()
                    Catch ex As Exception
                        ' Rolls back and closes before rethrowing, so the exception reaches
                        ' ApplyUpdate, which then skips the version update.
                        sqlTrans.Rollback()
                        sqlcon.Close()
                        Throw
                    End Try
                End If
            Next

            sqlTrans.Commit()
            sqlcon.Close()
        Next
    End Sub

    ''' <summary>
    ''' Works depth-first through subfolders and sets each file to Normal, which removes read-only
    ''' and similar flags that would block deleting or overwriting. The folders' own attributes are
    ''' left unchanged, and a missing directory does nothing.
    ''' </summary>
    Public Shared Sub ClearAttributes(ByVal currentDir As String)
        If (Directory.Exists(currentDir)) Then
            Dim dirs As String() = Directory.GetDirectories(currentDir)
            Dim SubDir As String
            For Each SubDir In dirs
                ClearAttributes(SubDir)
            Next

            Dim files As String() = Directory.GetFiles(currentDir)
            Dim filePath As String
            For Each filePath In files
                File.SetAttributes(filePath, FileAttributes.Normal)
            Next
        End If
    End Sub

    Private Sub btnFolderBrowser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFolderBrowser.Click
        FolderBrowserDialog1.ShowDialog()
        ' The text box takes SelectedPath whether the dialog was confirmed or cancelled.
        txtApplicationDirectory.Text = FolderBrowserDialog1.SelectedPath
    End Sub

    ''' <summary>
    ''' Depends entirely on state from an earlier apply in this session: logFile, the manifest lists
    ''' and patch's directories and CurrentVersion.
    ''' </summary>
    Private Sub btnRollBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRollBack.Click
        logWriter = File.AppendText(logFile)

        txtStatus.Text = txtStatus.Text & Environment.NewLine
        txtStatus.Text = txtStatus.Text & "Restoring backup files..." & Environment.NewLine
        logWriter.WriteLine("Restoring the following backup files...")
        Me.Refresh()

        RollBackFiles()

        txtStatus.Text = txtStatus.Text & Environment.NewLine
        txtStatus.Text = txtStatus.Text & "Restoring database current version..." & Environment.NewLine
        logWriter.WriteLine("Restoring database current version...")

        RestoreCurrentVersion()

        txtStatus.Text = txtStatus.Text & Environment.NewLine
        txtStatus.Text = txtStatus.Text & "Restoring completed." & Environment.NewLine
        logWriter.WriteLine("Restoring completed.")

        logWriter.Close()
        logWriter.Dispose()
        logWriter = Nothing

    End Sub

    ''' <summary>
    ''' Copies each backup, matched by file name, to its full relative path under the application
    ''' directory; files the update added have no backup and remain.
    ''' </summary>
    Private Sub RollBackFiles()
        Dim i As Integer

        For i = 0 To FullFileNames.Count - 1
            logWriter.WriteLine(patch.ApplicationDirectory & FullFileNames(i))

            ' A file the patch added has no backup (BackupFiles copies only the files that were there)
            If File.Exists(patch.BackupDirectory & "\" & Path.GetFileName(FullFileNames(i))) Then
                File.Copy(patch.BackupDirectory & "\" & Path.GetFileName(FullFileNames(i)), patch.ApplicationDirectory & "\" & FullFileNames(i), True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes patch.CurrentVersion, the value read during the last check, back to every row,
    ''' undoing UpdateCurrentVersion.
    ''' </summary>
    Private Sub RestoreCurrentVersion()
        Dim sqlcon As New System.Data.SqlClient.SqlConnection(patch.ConnectionString)
        Dim sqlcmd As New System.Data.SqlClient.SqlCommand
        sqlcmd.Connection = sqlcon

        sqlcon.Open()
        sqlcmd.CommandText = "UPDATE tbl_CurrentVersion SET CurrentVersion = @CurrentVersion"
        sqlcmd.Parameters.AddWithValue("@CurrentVersion", If(patch.CurrentVersion, String.Empty))
        sqlcmd.ExecuteNonQuery()
        sqlcon.Close()
    End Sub

    Private Sub AboutIxvadorPatchToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutIxvadorPatchToolStripMenuItem.Click
        Dim objForm As New About
        objForm.ShowDialog()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Keeps the first tab selected until a connection string exists. Any other tab change loads
    ''' UpdateGenDirectory and copies the connection string into patch, and later steps need both.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        'Check if the connection has been established
        If gstrConnectionString = "" And TabControl1.SelectedIndex > 0 Then
            TabControl1.SelectedIndex = 0
            MsgBox("Please connect to SQL Server first.")
            Exit Sub
        Else
            patch.UpdateGenDirectory = System.Configuration.ConfigurationManager.AppSettings("UpdateGenDirectory")
            GetConnectionString()
        End If
    End Sub

    Private Sub OnlineHelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnlineHelpToolStripMenuItem.Click
        ' Opens the help page in the default browser through the shell.
        System.Diagnostics.Process.Start("http://help.example/online_help/start.htm")
    End Sub

End Class
