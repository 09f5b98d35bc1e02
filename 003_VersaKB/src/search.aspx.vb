Public Class search
    Inherits System.Web.UI.Page
    Private strKBTitle As String

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns Nothing until Page_Load has run, so read it only after Load.
    ''' </summary>
    Public Property KBTitle() As String
        Get
            Return strKBTitle
        End Get
        Set(ByVal Value As String)
            strKBTitle = Value
        End Set
    End Property

        'NOTE: The following placeholder declaration is required by the Web Form Designer.
        'Do not delete or move it.
        Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs on every request, postbacks included, and overwrites any value set earlier; a
        ' missing "KBTitle" key leaves the title as Nothing.
        strKBTitle = Configuration.ConfigurationManager.AppSettings("KBTitle")

    End Sub
End Class
