' Backs a connection panel that prefills SQL Server settings from appSettings, lets the user
' choose Windows or username/password authentication, and builds and tests a connection string.
' Load copies the stored values into the text boxes. The Connect button, or Enter in any text box,
' validates the input, stores the string here and in frmMain.gstrConnectionString, then calls
' TestConnection. When the remember box is ticked, SaveConnectionSettings then rewrites the
' executable's .config file, whether or not the test passed.
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Server
Imports System.Linq
Imports System.Data.OleDb
Imports System.Xml
Imports System.Configuration

Public Class CustomConnection

    ''' <summary>
    ''' Built by btnConnect_Click and read by TestConnection, so it stays empty until a Connect
    ''' click passes validation.
    ''' </summary>
    Dim strConnectionString As String = ""

    Private Sub UsrCtrlConnection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strDatabase As String
        Dim strPassword As String
        Dim strServerName As String = System.Configuration.ConfigurationManager.AppSettings("DBServerName")
        strDatabase = System.Configuration.ConfigurationManager.AppSettings("DatabaseName")
        Dim strUsername As String = System.Configuration.ConfigurationManager.AppSettings("DBUsername")
        strPassword = System.Configuration.ConfigurationManager.AppSettings("DBPassword")
        txtServerName.Text = strServerName
        txtDatabase.Text = strDatabase
        ' A stored username selects username/password mode. The password is filled separately
        ' below, so a password with no username leaves both radio buttons as this code found them.
        If strUsername <> "" Then
            radUserpass.Checked = True
            txtUsername.Text = strUsername
            txtUsername.Enabled = True
            txtPassword.Enabled = True
        End If
        If strPassword <> "" Then
            txtPassword.Text = strPassword
        End If
        ' Windows authentication is chosen only when both stored credentials are empty.
        If strUsername = "" And strPassword = "" Then
            radWinNT.Checked = True
            txtUsername.Enabled = False
            txtPassword.Enabled = False
        End If

    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        Dim strDatabase As String
        Dim strServername As String = txtServerName.Text
        Dim strUsername As String = txtUsername.Text
        Dim strPassword As String = txtPassword.Text
        strDatabase = txtDatabase.Text
        Dim strError As String = ""

        If strServername = "" Then
            strError = "Please enter server name before connecting."
        End If

        ' The checks run in order and each one overwrites strError, so when both fields are empty
        ' only the database message is shown.
        If strDatabase = "" Then
            strError = "Please enter the database you wish to connect to."
        End If

        If strError = "" Then
            If radWinNT.Checked = True Then
                ' Parentheses are stripped from the server name, so "(local)" becomes "local".
                ' Windows mode uses SSPI and ignores the username and password boxes.
                strConnectionString = "Server=" & Replace(Replace(strServername, ")", ""), "(", "") & "; Database=" & strDatabase & "; Integrated Security=SSPI;"
            Else
                strConnectionString = "Server=" & Replace(Replace(strServername, ")", ""), "(", "") & "; Database=" & strDatabase & "; uid=" & strUsername & "; pwd=" & strPassword
            End If
            ' The main form receives the new string before the test, so it holds that value even
            ' when TestConnection fails.
            frmMain.gstrConnectionString = strConnectionString
            TestConnection(strDatabase)
            If chkRemConnection.Checked = True Then
                SaveConnectionSettings()
            End If
        Else
            MsgBox(strError)
        End If
    End Sub

    ''' <summary>
    ''' Counts the connection as good when it opens and a query against INFORMATION_SCHEMA.COLUMNS
    ''' for the catalog executes; an empty result still counts as success. The outcome is written to
    ''' frmMain.blnConnectSuccess and shown in a message box.
    ''' </summary>
    Public Sub TestConnection(ByVal strDatabase As String)
        Dim sql_conn As SqlConnection = Nothing
        Try
            sql_conn = New SqlConnection(strConnectionString)
            Dim sql_cmd As SqlCommand = sql_conn.CreateCommand
            sql_cmd.CommandText = "SELECT TOP 1 * from INFORMATION_SCHEMA.COLUMNS WHERE TABLE_CATALOG = @catalog"
            sql_cmd.Parameters.AddWithValue("@catalog", strDatabase)

            sql_conn.Open()

            Dim reader As SqlDataReader = sql_cmd.ExecuteReader()

            reader.Close()
            reader = Nothing
            sql_cmd.Dispose()
            sql_cmd = Nothing
            sql_conn.Close()
            sql_conn.Dispose()
            sql_conn = Nothing
            frmMain.blnConnectSuccess = True
            MsgBox("Connection succeeded!")
        Catch ex As Exception
            ' Any failure while constructing, opening or executing lands here. The connection is
            ' disposed if it was created, and the exception message is shown.
            If sql_conn IsNot Nothing Then
                sql_conn.Dispose()
            End If
            frmMain.blnConnectSuccess = False
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the running executable's .config file as XML and walks the children of the first
    ''' appSettings element. It sets the value attribute of DBServerName, DBUsername and
    ''' DatabaseName from the form, then saves the file. Other keys, including DBPassword, keep
    ''' their stored values.
    ''' </summary>
    Sub SaveConnectionSettings()
        Dim xmlDoc As New System.Xml.XmlDocument()
        xmlDoc.Load(Application.StartupPath + "/" & My.Application.Info.AssemblyName & ".exe.config")
        Dim appSettings As XmlElement = CType(xmlDoc.GetElementsByTagName("appSettings").Item(0), XmlElement)
        Dim collAppSettingsValues As XmlNode
        Dim blnSavedIntoConfig As Boolean
        Dim strConfigKey As String
        Dim tmpXMLAttributeCollection As XmlAttributeCollection
        Dim tmpXMLAttribute As XmlAttribute
        Dim tmpXMLAttributeValue As XmlAttribute = Nothing
        blnSavedIntoConfig = False
        For Each collAppSettingsValues In appSettings
            strConfigKey = ""
            tmpXMLAttributeValue = Nothing
            tmpXMLAttributeCollection = collAppSettingsValues.Attributes
            Try
                ' Skips nodes whose names contain "#", such as comments and whitespace text,
                ' because they have no key attribute.
                If InStr(collAppSettingsValues.Name, "#", CompareMethod.Text) = 0 Then
                    For Each tmpXMLAttribute In tmpXMLAttributeCollection
                        If String.Compare(tmpXMLAttribute.Name, "key") = 0 Then
                            strConfigKey = tmpXMLAttribute.InnerXml.ToString()
                        End If
                        If String.Compare(tmpXMLAttribute.Name, "value") = 0 Then
                            tmpXMLAttributeValue = tmpXMLAttribute
                        End If
                    Next

                    Select Case strConfigKey
                        Case "DBServerName"
                            tmpXMLAttributeValue.Value = txtServerName.Text
                        Case "DBUsername"
                            ' In Windows mode the stored username is cleared, so a later Load
                            ' selects Windows authentication if the password is also empty.
                            If radWinNT.Checked = True Then
                                tmpXMLAttributeValue.Value = ""
                            Else
                                tmpXMLAttributeValue.Value = txtUsername.Text
                            End If
                        Case "DatabaseName"
                            tmpXMLAttributeValue.Value = txtDatabase.Text
                    End Select
                End If
            Catch err As Exception
                ' If a matched key has no value attribute, tmpXMLAttributeValue is Nothing and the
                ' assignment throws. The key is shown upper-cased and the loop stops, but entries
                ' already updated are still saved below.
                MsgBox(UCase(strConfigKey) & ": " & err.Message)
                Exit For
            End Try
        Next
        xmlDoc.Save(Application.StartupPath + "/" & My.Application.Info.AssemblyName & ".exe.config")
    End Sub

    ''' <summary>
    ''' Both radio handlers fire on each switch. Each acts only when its own button becomes checked,
    ''' so the credential boxes are toggled once.
    ''' </summary>
    Private Sub radWinNT_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radWinNT.CheckedChanged
        If radWinNT.Checked = True Then
            txtUsername.Enabled = False
            txtPassword.Enabled = False
        End If
    End Sub

    Private Sub radUserpass_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radUserpass.CheckedChanged
        If radUserpass.Checked = True Then
            txtUsername.Enabled = True
            txtPassword.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Enter in any field acts as the Connect button.
    ''' </summary>
    Private Sub txtServerName_EnterKey(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtServerName.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnConnect.PerformClick()
        End If
    End Sub

    Private Sub txtPassword_EnterKey(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnConnect.PerformClick()
        End If
    End Sub

    Private Sub txtDatabase_EnterKey(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDatabase.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnConnect.PerformClick()
        End If
    End Sub

    Private Sub txtUsername_EnterKey(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUsername.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnConnect.PerformClick()
        End If
    End Sub

End Class
