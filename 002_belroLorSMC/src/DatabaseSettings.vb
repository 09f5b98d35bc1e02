' This user control lets an operator check and rewrite the connection-string entries in five
' application config files. The constructor fills in default paths for the five files. Each browse
' button lets the operator pick a file and then checks it with GetConfigDSNValue. The Apply button
' asks for confirmation and then runs UpdateConfigFile. That method calls ModifyConfigFile for
' each file and key. ModifyConfigFile first confirms the key exists, makes a timestamped backup,
' writes the shared strConnectionString into the matching entry and saves the file. Every outcome
' is written through RecordDSNLog, so strConnectionString must be set before Apply is pressed.
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32

''' <summary>
''' Checks, backs up and rewrites the database connection entries in the belroLor config files,
''' logging each step in txtDSNLog.
''' </summary>
Public Class DatabaseSettings
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Dim keyView32 As RegistryKey = Nothing
        ' Reads the Identifier value of the first processor under HKLM. If that text contains
        ' "x86", the plain Program Files root is used for the defaults; any other identifier
        ' selects the Program Files (x86) root.
        keyView32 = Registry.LocalMachine.OpenSubKey("Hardware\Description\System\CentralProcessor\0")
        If keyView32.GetValue("Identifier").ToString.Contains("x86") Then
            txtWebConfig.Text = "C:\Program Files\AlreRen\belroLor\belroLor\Web.Config"
            txtWSConfig.Text = "C:\Program Files\AlreRen\belroLor\belroLorWebServices\Web.Config"
            txtAWSConfig.Text = "C:\Program Files\AlreRen\belroLor\obdeZo\Web.Config"
            txtCATConfig.Text = "C:\Program Files\AlreRen\belroLor\versaCAT\Web.Config"
            txtWinServiceDSN.Text = "C:\Program Files\AlreRen\belroLor\belroLorWindowsServices\belroLorDSN.xml"
        Else
            txtWebConfig.Text = "C:\Program Files (x86)\AlreRen\belroLor\belroLor\Web.Config"
            txtWSConfig.Text = "C:\Program Files (x86)\AlreRen\belroLor\belroLorWebServices\Web.Config"
            txtAWSConfig.Text = "C:\Program Files (x86)\AlreRen\belroLor\obdeZo\Web.Config"
            txtCATConfig.Text = "C:\Program Files (x86)\AlreRen\belroLor\versaCAT\Web.Config"
            txtWinServiceDSN.Text = "C:\Program Files (x86)\AlreRen\belroLor\belroLorWindowsServices\belroLorDSN.xml"
        End If
        ' Closes the registry key only after both branches have used its value.
        keyView32.Close()
    End Sub

    ''' <summary>
    ''' Being Shared, one value is seen by every instance of the control; ModifyConfigFile writes
    ''' this text into each matched entry, and it stays empty unless assigned elsewhere.
    ''' </summary>
    Public Shared strConnectionString As String = ""

    ''' <summary>
    ''' Returns True when any element inside any connectionStrings block has a name attribute equal
    ''' to keyName (ordinal, case-sensitive) before its connectionString attribute. It logs once per
    ''' match, or once for no match, or "File not found". For example, &lt;add name="DSN"
    ''' connectionString="x"/&gt; with keyName "DSN" gives True and the line "DSN value found".
    ''' </summary>
    Public Function GetConfigDSNValue(ByVal configFile As String, ByVal keyName As String) As Boolean

        Dim bFound As Boolean = False

        Dim keyVal As String

        Dim configInfo As New FileInfo(configFile)
        If configInfo.Exists Then
            Dim xmlDoc As New XmlDocument()
            ' Clearing the resolver stops Load from fetching external DTDs or entities named in
            ' the file.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(configFile)
            Dim nodeList As XmlNodeList = xmlDoc.GetElementsByTagName("connectionStrings")
            For Each ConfigRecord As XmlNode In nodeList
                Dim attribItems As XmlNodeList = ConfigRecord.ChildNodes
                For Each node As XmlNode In attribItems
                    Dim attributes As XmlAttributeCollection = node.Attributes
                    ' Child nodes whose names contain "#" (such as #text, #comment, #whitespace)
                    ' are skipped, so only element children are checked.
                    If InStr(node.Name, "#", CompareMethod.Text) = 0 Then
                        For Each attribute As XmlAttribute In attributes
                            If String.Compare(attribute.Name, "name") = 0 Then
                                ' The name is remembered across attributes, so the name attribute
                                ' must come before connectionString for the match to use this
                                ' element's own name.
                                keyVal = attribute.Value
                            End If
                            If String.Compare(attribute.Name, "connectionString") = 0 Then
                                If String.Compare(keyVal, keyName) = 0 Then
                                    bFound = True

                                    RecordDSNLog(keyName & " value found")

                                End If
                                ' Leaves the attribute loop at the connectionString attribute, so
                                ' any attributes after it in the element are not read.
                                Exit For
                            End If
                        Next
                    End If
                Next
            Next ConfigRecord

            If Not bFound Then

                RecordDSNLog("Cannot find '" & keyName & "' value in config file")

            End If
        Else

            RecordDSNLog("File not found")

        End If
        configInfo = Nothing

        Return bFound
    End Function

    ''' <summary>
    ''' Copies configFile into a Backup folder under Console.strBasePath, creating the folder if
    ''' needed. The copy is named configName_timestamp_originalFileName. A missing source file is
    ''' silently ignored, with no copy and no log entry.
    ''' </summary>
    Public Sub BackupConfigFile(ByVal configFile As String, ByVal configName As String)
        ' First make sure file exist
        If File.Exists(configFile) Then
            Dim configInfo As New FileInfo(configFile)
            Dim strNow As DateTime = Now
            ' The 12-hour format keeps the AM/PM marker; stripping "/", spaces and ":" turns a
            ' time of 03:45:10 PM into "034510PM" after the date digits.
            Dim strTimeDate As String = Format(strNow, "yyyy/MM/dd hh:mm:ss tt")
            strTimeDate = Replace(strTimeDate, "/", "")
            strTimeDate = Replace(strTimeDate, " ", "")
            strTimeDate = Replace(strTimeDate, ":", "")

            If Not System.IO.Directory.Exists(Console.strBasePath & "\Backup") Then
                ' Create a directory
                System.IO.Directory.CreateDirectory(Console.strBasePath & "\Backup")
            End If
            ' Copy the config file to the backup directory
            Dim fOut As StreamWriter = Nothing
            Dim fIn As StreamReader = Nothing
            Try
                ' StreamWriter creates the file or overwrites it, so two backups of the same file
                ' within the same second end up as one.
                fOut = New StreamWriter(Console.strBasePath & "\Backup\" & configName & "_" & strTimeDate & "_" & configInfo.Name)
                fIn = New StreamReader(configFile)

                ' Peek returns -1 at end of stream. Each line is rewritten with WriteLine, so the
                ' copy ends every line, including the last, with the platform newline.
                Do While fIn.Peek <> -1
                    fOut.WriteLine(fIn.ReadLine)
                Loop
            Finally
                ' Close the input, output streams
                If fIn IsNot Nothing Then fIn.Close()
                ' Both streams are closed in Finally, so the source file is released even if a
                ' read or write throws.
                If fOut IsNot Nothing Then fOut.Close()
            End Try
            fIn = Nothing
            fOut = Nothing

            RecordDSNLog("A backup of '" & configName & "' config file has been created as '" & configName & "_" & strTimeDate & "_" & configInfo.Name & "'.")
            configInfo = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Returns False without touching the file when it is missing or GetConfigDSNValue finds no
    ''' keyName. Otherwise it backs up the file (only when appName is non-empty) and reloads it. It
    ''' then sets the connectionString of the first element in the first connectionStrings block
    ''' whose name equals keyName, saves, and returns True.
    ''' </summary>
    Public Function ModifyConfigFile(ByVal configFile As String, ByVal keyName As String, ByVal appName As String) As Boolean
        Dim keyVal As String
        Dim attributeValue As XmlAttribute

        If File.Exists(configFile) Then
            If GetConfigDSNValue(configFile, keyName) Then
                If appName <> "" Then
                    BackupConfigFile(configFile, appName)
                End If

                Dim xmlDoc As New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(configFile)
                ' Only the first connectionStrings block is edited, although GetConfigDSNValue
                ' searches all of them.
                Dim nodeList As XmlElement = xmlDoc.GetElementsByTagName("connectionStrings").Item(0)
                For Each ConfigRecord As XmlNode In nodeList
                    Dim attribItems As XmlAttributeCollection = ConfigRecord.Attributes
                    Try
                        If InStr(ConfigRecord.Name, "#", CompareMethod.Text) = 0 Then
                            For Each attribute As XmlAttribute In attribItems
                                If String.Compare(attribute.Name, "name") = 0 Then
                                    ' InnerXml is the attribute text as it appears in the file, so
                                    ' escaped characters are compared in their escaped form.
                                    keyVal = attribute.InnerXml.ToString
                                End If
                                If String.Compare(attribute.Name, "connectionString") = 0 Then
                                    attributeValue = attribute
                                End If
                            Next
                            If String.Compare(keyVal, keyName) = 0 Then
                                ' Only line feeds are removed: "a;" & vbCrLf & "b" becomes "a;" &
                                ' Chr(13) & "b".
                                Dim strNewConnectionString As String = Replace(strConnectionString, Chr(10), "")
                                ' Every branch stores the stripped string unchanged, so numeric
                                ' and empty values are written as they are.
                                If Not IsNumeric(strNewConnectionString) Then
                                    If strNewConnectionString <> "" Then
                                        attributeValue.Value = strNewConnectionString
                                    Else
                                        attributeValue.Value = ""
                                    End If
                                Else
                                    attributeValue.Value = strNewConnectionString
                                End If

                                ' Stops at the first matching entry; later duplicates of the same
                                ' name keep their old value.
                                Exit For
                            End If
                        End If
                    Catch ex As Exception
                        ' An error logs the key in upper case with its message and returns False
                        ' without saving the document.
                        RecordDSNLog(UCase(keyVal) & ": " & ex.Message)
                        Return False
                    End Try

                Next ConfigRecord
                ' Saving overwrites the original file, and it happens only after the loop finishes
                ' without an exception.
                xmlDoc.Save(configFile)
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Each file is handled on its own, so a failure in one does not stop the others. Success adds
    ''' a log line followed by a blank line.
    ''' </summary>
    Public Sub UpdateConfigFile()

        ' Let's modify Web.Config file against the list of key names to be modified
        If ModifyConfigFile(txtWebConfig.Text, "SqlServerConnectionString", "belroLor") Then
            RecordDSNLog("belroLor Web.Config successfully updated." & Chr(13) & Chr(10))
        End If

        If ModifyConfigFile(txtWSConfig.Text, "SqlServerConnectionString", "belroLorWebServices") Then
            RecordDSNLog("belroLorWebServices Web.Config successfully updated." & Chr(13) & Chr(10))
        End If

        If ModifyConfigFile(txtAWSConfig.Text, "ConnectionString", "obdeZo") Then
            RecordDSNLog("obdeZo Web.Config successfully updated." & Chr(13) & Chr(10))
        End If

        ' The three extra keys in the same file are tried only when "DSN" succeeded. They pass an
        ' empty appName so the file is backed up only once. Their results are not checked, so the
        ' success line depends only on "DSN".
        If ModifyConfigFile(txtCATConfig.Text, "DSN", "versaCAT") Then
            ModifyConfigFile(txtCATConfig.Text, "ClientValidationDSN", "")
            ModifyConfigFile(txtCATConfig.Text, "KBDSN", "")
            ModifyConfigFile(txtCATConfig.Text, "CustomFilterDSN", "")
            RecordDSNLog("versaCAT Web.Config successfully updated." & Chr(13) & Chr(10))
        End If

        If ModifyConfigFile(txtWinServiceDSN.Text, "SqlServerConnectionString", "belroLorWindowsService") Then
            RecordDSNLog("belroLorWindows Services belroLorDSN.xml successfully updated." & Chr(13) & Chr(10))
        End If
    End Sub

    ''' <summary>
    ''' Prefixes each message with the local short date, short time and two tabs, and ends it with a
    ''' newline.
    ''' </summary>
    Public Sub RecordDSNLog(ByVal strMessage As String)
        Dim strNow As DateTime = New DateTime
        strNow = Now()

        txtDSNLog.AppendText(strNow.ToShortDateString & " " & strNow.ToShortTimeString() & vbTab & vbTab & _
                           strMessage & vbNewLine)

        ' Scrolling to the caret keeps the newest entry visible. Refresh repaints at once, so
        ' entries appear while the update runs on the UI thread.
        txtDSNLog.ScrollToCaret()
        txtDSNLog.Refresh()

    End Sub

    Private Sub btnWebApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWebApply.Click
        Dim strMessage As String = "All current user sessions of belroLor will be broken." & Chr(13) & Chr(10) & _
                                   "All users will need to restart the application." & Chr(13) & Chr(10) & _
                                   "Are you sure you want to apply changes to the config files?"

        ' Only a Yes answer runs the update; No leaves every file untouched.
        If MsgBox(strMessage, MsgBoxStyle.YesNo, "DSN Settings") = MsgBoxResult.Yes Then
            UpdateConfigFile()
        End If
    End Sub

    ''' <summary>
    ''' Each click builds a new dialog, starting in the folder of the current path when the box is
    ''' not blank.
    ''' </summary>
    Private Sub btnConfigBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfigBrowse.Click
        OpenFileDialog1 = New OpenFileDialog()

        If Trim(txtWebConfig.Text) <> "" Then
            OpenFileDialog1.InitialDirectory = New FileInfo(txtWebConfig.Text).DirectoryName
        End If
        OpenFileDialog1.Filter = "Configuration files (*.config)|*.config"
        OpenFileDialog1.ShowDialog()

        ' On cancel, FileName stays empty, so the box keeps its old path and the check below still
        ' runs against it.
        If OpenFileDialog1.FileName <> "" Then
            txtWebConfig.Text = OpenFileDialog1.FileName
        End If
        OpenFileDialog1.Dispose()
        OpenFileDialog1 = Nothing

        If txtWebConfig.Text <> "" Then
            ' Checks the chosen file for the same key that UpdateConfigFile later rewrites, so the
            ' log shows in advance whether Apply can succeed.
            GetConfigDSNValue(txtWebConfig.Text, "SqlServerConnectionString")
        End If
    End Sub

    Private Sub btnWSConfigBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWSConfigBrowse.Click
        OpenFileDialog1 = New OpenFileDialog()

        ' The start folder is taken from the current box text with no blank check first.
        OpenFileDialog1.InitialDirectory = New FileInfo(txtWSConfig.Text).DirectoryName
        OpenFileDialog1.Filter = "Configuration files (*.config)|*.config"
        OpenFileDialog1.ShowDialog()

        If OpenFileDialog1.FileName <> "" Then
            txtWSConfig.Text = OpenFileDialog1.FileName
        End If
        OpenFileDialog1.Dispose()
        OpenFileDialog1 = Nothing

        If txtWSConfig.Text <> "" Then
            GetConfigDSNValue(txtWSConfig.Text, "SqlServerConnectionString")
        End If
    End Sub

    Private Sub btnAWSConfigBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAWSConfigBrowse.Click
        OpenFileDialog1 = New OpenFileDialog()

        OpenFileDialog1.InitialDirectory = New FileInfo(txtAWSConfig.Text).DirectoryName
        OpenFileDialog1.Filter = "Configuration files (*.config)|*.config"
        OpenFileDialog1.ShowDialog()

        If OpenFileDialog1.FileName <> "" Then
            txtAWSConfig.Text = OpenFileDialog1.FileName
        End If
        OpenFileDialog1.Dispose()
        OpenFileDialog1 = Nothing

        If txtAWSConfig.Text <> "" Then
            ' This file is checked for "ConnectionString", the key UpdateConfigFile uses for it.
            GetConfigDSNValue(txtAWSConfig.Text, "ConnectionString")
        End If
    End Sub

    Private Sub btnCATConfigBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCATConfigBrowse.Click
        OpenFileDialog1 = New OpenFileDialog()

        OpenFileDialog1.InitialDirectory = New FileInfo(txtCATConfig.Text).DirectoryName
        OpenFileDialog1.Filter = "Configuration files (*.config)|*.config"
        OpenFileDialog1.ShowDialog()

        If OpenFileDialog1.FileName <> "" Then
            txtCATConfig.Text = OpenFileDialog1.FileName
        End If
        OpenFileDialog1.Dispose()
        OpenFileDialog1 = Nothing

        If txtCATConfig.Text <> "" Then
            ' All four keys later rewritten in this file are checked, each logging its own result.
            GetConfigDSNValue(txtCATConfig.Text, "DSN")
            GetConfigDSNValue(txtCATConfig.Text, "ClientValidationDSN")
            GetConfigDSNValue(txtCATConfig.Text, "KBDSN")
            GetConfigDSNValue(txtCATConfig.Text, "CustomFilterDSN")
        End If
    End Sub

    Private Sub btnWinServiceBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWinServiceBrowse.Click
        OpenFileDialog1 = New OpenFileDialog()

        OpenFileDialog1.InitialDirectory = New FileInfo(txtWinServiceDSN.Text).DirectoryName
        ' The service file is XML rather than .config, so the filter lists *.xml.
        OpenFileDialog1.Filter = "Configuration files (*.xml)|*.xml"
        OpenFileDialog1.ShowDialog()

        If OpenFileDialog1.FileName <> "" Then
            txtWinServiceDSN.Text = OpenFileDialog1.FileName
        End If
        OpenFileDialog1.Dispose()
        OpenFileDialog1 = Nothing

        If txtWinServiceDSN.Text <> "" Then
            GetConfigDSNValue(txtWinServiceDSN.Text, "SqlServerConnectionString")
        End If

    End Sub

End Class
