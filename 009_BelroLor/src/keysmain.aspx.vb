Partial Public Class keysmain
    Inherits System.Web.UI.Page

    Private _intKeyLevel as Integer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        If Not (Page.IsPostBack) Then

            ' A missing keylevel converts to 0, and a non-numeric one throws here.
            Dim intKeyLevel as Integer = Request.QueryString("keylevel")
            If IsNumeric(intKeyLevel) Then
                Me.KeyLevel = intKeyLevel
            End If

            ' Any level other than 1 to 3 leaves Label1 with its markup text.
            Select Case intKeyLevel
                Case 1
                    Label1.Text = "Primary Keys"
                Case 2
                    Label1.Text = "Secondary Keys"
                Case 3
                    Label1.Text = "Tertiary Keys"
            End Select

            Page.DataBind

        End If

    End Sub

    ''' <summary>
    ''' Field-backed, so the value is lost on postback and reads 0.
    ''' </summary>
    Public Property KeyLevel() As Integer
        Get
            Return _intKeyLevel
        End Get
        Set(value As Integer)
            _intKeyLevel = value
        End Set
    End Property
End Class
