Imports AlreRen.BelroLor.Library
Public Class crm_document_context
    Inherits System.Web.UI.Page
    Private oGlobalSettings As New GlobalSettings()
    Private strConnect As String = oGlobalSettings.CRMDSN
    Dim objSecurityCheck As New SecurityCheck

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intUserID As Integer
        ' Put user code to initialize the page here

        objSecurityCheck.ConnectionString = strConnect
        If objSecurityCheck.RunCheck = True Then
            Dim oUser As UserDetails = Session("HD_USER")
            intUserID = oUser.UserID
        End If

        Me.Page.DataBind()

    End Sub

End Class
