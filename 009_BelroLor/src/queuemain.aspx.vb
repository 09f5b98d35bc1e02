Partial Public Class queuemain
    Inherits System.Web.UI.Page

    Public Sub New()
        MyBase.New()
    End Sub

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            ' The title is set only on first load; on postbacks the Literal keeps its text through
            ' view state.
            LiteralTitle.Text = "System " & CStr(oGlobalSettings.SysLabels("SysLabel22"))
        End If
        ' Runs on every request so binding expressions in the markup are evaluated on postbacks
        ' too.
        Page.DataBind()
    End Sub

End Class
