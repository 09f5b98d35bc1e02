Imports AlreRen.belroLor.Library
Imports System.Web

Public Class document_context
    Inherits System.Web.UI.Page
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intUserID As Integer

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        If oSecurityCheck.RunCheck = True Then
            intUserID = oSecurityCheck.UserID
        End If

        If oSecurityCheck.UserDetails.CanManageLibrary = False Then
            CM_item_2.Attributes.Add("Class", "ContextMenuItemDisabled")
            CM_item_2.Attributes.Remove("onmouseover")
            CM_item_2.Attributes.Remove("onmouseout")
            CM_item_2.Attributes.Remove("onclick")
        End If

        Page.DataBind()
    End Sub


End Class
