Public Class routingrulemain
    Inherits System.Web.UI.Page
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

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
        'Put user code to initialize the page here
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        If Not Page.IsPostBack Then
            'first time through, hide buttons if they aren't an admin
            If oSecurityCheck.RunCheck() And Not CBool(oSecurityCheck.IsAdministrator()) Then
                btnUp.Visible = False
                btnDown.Visible = False
            End If
            If IsNumeric(Request.QueryString("dmode")) Then
                If CInt(Request.QueryString("dmode")) = 1 Then
                    cellButtons.Visible = False
                    cellIFRAME.ColSpan = 2
                End If
            End If
        End If
        Page.DataBind()
    End Sub

End Class
