' Lets the signed-in user change their password. The first request shows the username taken from
' the security check. Every postback runs UpdatePassword, which checks the typed current password
' against the stored one, rejects an unchanged password, and writes the new one together with a
' freshly generated per-user code. Depending on the encryption setting, the stored password is
' decrypted with the old code and the new one encrypted with the new code, and success is passed
' to the client through the hdnUpdated hidden field.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web.UI
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library
Imports SpellChecker

Partial Class change_password
    Inherits System.Web.UI.Page

    Dim strConnect As String = String.Empty
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim oUserDetails As New AlreRen.belroLor.Library.UserDetails
    ''' <summary>
    ''' Stays -1 unless the security check passes, so a failed check leaves the UPDATE filtering on
    ''' UserID -1.
    ''' </summary>
    Dim intUserID As Integer = -1
    ''' <summary>
    ''' Encryption mode from GlobalSettings: 1 treats both username and password as encrypted, 2
    ''' only the password, and any other value neither, as the branches below show.
    ''' </summary>
    Dim intUNPWDEncryption As Integer = 0
    Dim oUtils As New utils1

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strConnect = oGlobalSettings.ConnectionString
        ' Set before the utility's decrypt and encrypt calls later in this request.
        oUtils.ConnectionString = strConnect
        intUNPWDEncryption = oGlobalSettings.UNPWDEncryption

        Dim scheck As New SecurityCheck
        scheck.ConnectionString = strConnect
        ' When the check fails, oUserDetails stays the empty instance created with the field.
        If scheck.RunCheck = True Then
            oUserDetails = scheck.UserDetails
            intUserID = scheck.UserID
        End If

        If Page.IsPostBack = False Then

            ' Only mode 1 treats the username as encrypted, and it is decrypted with an empty key
            ' rather than the user's code.
            If intUNPWDEncryption = 1 Then
                lblUsername.Text = oUtils.DecryptString(oUserDetails.Username, "")
            Else
                lblUsername.Text = oUserDetails.Username
            End If

        Else
            ' Every postback is treated as a password change request, and the previous message is
            ' cleared first so only this attempt's result shows.
            lblError.Text = ""
            UpdatePassword()
        End If

        Page.DataBind()
    End Sub

    Sub UpdatePassword()
        Dim strUsername As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim strCode As String = String.Empty
        Dim strCurrent As String = String.Empty
        Dim strNew As String = String.Empty

        strUsername = lblUsername.Text
        strCurrent = txtCurrent.Value
        strPassword = oUserDetails.Password
        strCode = oUserDetails.UserCode

        ' Decrypts with the old UserCode before strCode is overwritten below; reordering these
        ' steps would decrypt with the new code.
        If intUNPWDEncryption = 1 Or intUNPWDEncryption = 2 Then
            strPassword = oUtils.DecryptString(strPassword, strCode)
        End If

        ' The new code is the GUID text uppercased with hyphens removed, keeping the first 8 of
        ' its 32 hex characters, so 3F2504E0-4F89-... gives 3F2504E0. It is regenerated on each
        ' attempt but saved only by a successful UPDATE.
        strCode = Mid(Replace(Guid.NewGuid.ToString().ToUpper, "-", ""), 1, 8)

        If strCurrent = strPassword Then
            strNew = txtNew.Value
            ' Compared as plain text before encryption, because encrypting with the new code would
            ' make the two values differ anyway.
            If strNew = strCurrent Then
                lblError.Text = "New password cannot be the same as current"
                Exit Sub
            End If
            If intUNPWDEncryption = 1 Or intUNPWDEncryption = 2 Then
                ' Encrypted with the new code, which is stored in the same UPDATE so later
                ' decryption uses the matching code.
                strNew = oUtils.EncryptString(strNew, strCode)
            End If

            Dim db As Database
            db = New SqlDatabase(strConnect)

            Dim strUpdate As String = String.Empty
            ' Also clears MustChangePassword and stamps PasswordLastUpdated with the database
            ' server's clock.
            strUpdate = "UPDATE tbl_Users SET MustChangePassword = 0, UserCode = @UserCode, Password = @Password, PasswordLastUpdated = GETDATE() WHERE UserID = @UserID"

            Dim cmdUpdate As DbCommand = db.GetSqlStringCommand(strUpdate)
            db.AddInParameter(cmdUpdate, "@UserCode", DbType.String, strCode)
            db.AddInParameter(cmdUpdate, "@Password", DbType.String, strNew)
            db.AddInParameter(cmdUpdate, "@UserID", DbType.Int32, intUserID)

            ' hdnUpdated is set only when a row changed; zero rows leaves it unset and leaves
            ' lblError empty.
            If db.ExecuteNonQuery(cmdUpdate) > 0 Then
                hdnUpdated.Value = "1"
                Exit Sub
            End If

        Else
            lblError.Text = "Invalid Current Password!"
            Exit Sub
        End If

    End Sub

End Class
