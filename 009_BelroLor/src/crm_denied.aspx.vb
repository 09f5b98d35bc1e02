' Shows the access-denied page. It picks its title and message from the numeric ErrorID query
' value, and fills a mailto link with the administrator address from GlobalSettings. Other pages
' redirect here with 1001 when the security check fails, and with no value when the user is not an
' administrator.
Imports System
Imports System.ComponentModel
Imports System.Web

Imports AlreRen.belroLor.Library


Public Class crm_denied
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Public so that binding expressions in the page can read it after Page.DataBind. It keeps
    ''' this default when ErrorID is missing, non-numeric or not one of the listed cases.
    ''' </summary>
    Public strTitle As String = "Permission Denied"
    Public strMessage As String = "You do not have permission to view the page you have requested."
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strAdminEmail As String = oGlobalSettings.SysAdminEmail

        If Page.IsPostBack = False Then

            ' ASP.NET query-string lookups ignore case, so the lowercase "errorid" sent by the
            ' other pages still matches here.
            If IsNumeric(Request.QueryString("ErrorID")) = True Then
                Select Case CInt(Request.QueryString("ErrorID"))
                    Case 1001
                        strTitle = "Session Expired!"
                        strMessage = "Please login again."

                    Case 1002
                        strTitle = "Permission Denied!"
                        strMessage = "Your velveRex security profile does not allow to view this section!" _
                        & "<br /><br />" _
                        & "If you believe this should not be the case, please contact your local Administrator."

                End Select
            End If

            hlkAdminEmail.NavigateUrl = "mailto:" & strAdminEmail
            hlkAdminEmail.Text = strAdminEmail

        End If

        Page.DataBind()
    End Sub

End Class
