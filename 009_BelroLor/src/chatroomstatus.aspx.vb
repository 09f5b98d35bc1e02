Imports AlreRen.belroLor.Library

''' <summary>
''' The chat status of main.aspx's status bar (modules/versaChat/chatroomstatus.aspx, in ifmChatStatus): whether the
''' signed-in user is signed in to chat (tbl_ChatAvailableUsers, ChatRoom's sign-in), which the page's script writes
''' into the status bar's versaChat link.
''' </summary>
Public Class chatroomstatus
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnChatStatus As System.Web.UI.HtmlControls.HtmlInputHidden

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("../../denied.aspx")
        End If
        Dim oChatAvailableUser As New versaChatLibrary.ChatAvailableUsers(strConnect)
        If oChatAvailableUser.IsUserRegistered(oSecurityCheck.UserID) Then
            hdnChatStatus.Value = "Online"
        Else
            hdnChatStatus.Value = "Offline"
        End If
    End Sub

End Class
