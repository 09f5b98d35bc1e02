Public Class VersaAsset_SMS_PC_Software_Inventory_Panels
    Inherits System.Web.UI.Page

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

    Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        If Not Page.IsPostBack Then
            'initial view request
            Dim intClientID As Integer
            If IsNumeric(Request.QueryString("clientid")) Then
                intClientID = CInt(Request.QueryString("clientid"))
            Else
                intClientID = 0
            End If

            txtClientID.Value = intClientID.ToString
        End If

    End Sub

End Class
