''' <summary>
''' What the console adds to soldeRa's CustomConnection (linked from 015_soldeRa): in Application Settings the
''' control edits a connection kept in a setting (server;database;user;password, with "SSPI" for Windows
''' sign-in), so the values are set and read through properties, and they win over the soldeRa settings the
''' control loads on its own.
''' </summary>
Partial Public Class CustomConnection
    Private strSetServerName As String
    Private strSetDatabase As String
    Private strSetUsername As String
    Private strSetPassword As String

    Public Property ServerName() As String
        Get
            Return txtServerName.Text
        End Get
        Set(ByVal value As String)
            strSetServerName = value
            ShowSetValues()
        End Set
    End Property

    Public Property Database() As String
        Get
            Return txtDatabase.Text
        End Get
        Set(ByVal value As String)
            strSetDatabase = value
            ShowSetValues()
        End Set
    End Property

    Public Property Username() As String
        Get
            Return txtUsername.Text
        End Get
        Set(ByVal value As String)
            strSetUsername = value
            ShowSetValues()
        End Set
    End Property

    Public Property Password() As String
        Get
            Return txtPassword.Text
        End Get
        Set(ByVal value As String)
            strSetPassword = value
            ShowSetValues()
        End Set
    End Property

    'the console's names for the server box and the Windows sign-in choice
    Public ReadOnly Property txtServer() As TextBox
        Get
            Return txtServerName
        End Get
    End Property

    Public ReadOnly Property chkWinNT() As RadioButton
        Get
            Return radWinNT
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        'the control's own Load fills in the soldeRa settings first
        MyBase.OnLoad(e)
        ShowSetValues()
    End Sub

    Private Sub ShowSetValues()
        If strSetServerName IsNot Nothing Then txtServerName.Text = strSetServerName
        If strSetDatabase IsNot Nothing Then txtDatabase.Text = strSetDatabase
        If strSetUsername IsNot Nothing Then
            If strSetUsername = "SSPI" Or strSetUsername = "" Then
                radWinNT.Checked = True
                txtUsername.Text = ""
                txtPassword.Text = ""
            Else
                radUserpass.Checked = True
                txtUsername.Text = strSetUsername
            End If
        End If
        If strSetPassword IsNot Nothing AndAlso radUserpass.Checked Then txtPassword.Text = strSetPassword
    End Sub

    ''' <summary>
    ''' Where the control publishes the connection it tests (soldeRa's main form in 015; here, the control's own).
    ''' </summary>
    Private Class frmMain
        Public Shared gstrConnectionString As String = ""
        Public Shared blnConnectSuccess As Boolean = False
    End Class
End Class
