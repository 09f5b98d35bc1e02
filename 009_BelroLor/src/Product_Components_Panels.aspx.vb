Imports System.Web

Public Class VersaAsset_SMS_PC_Software_Product_Components_Panels
    Inherits System.Web.UI.Page
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'Placeholder declaration required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intProductID As Integer = Nothing

        If Not Page.IsPostBack Then

            If IsNumeric(Request.QueryString("productid")) Then
                Try
                    intProductID = CInt(Request.QueryString("productid"))
                Catch ex As OverflowException
                    intProductID = 0
                End Try
            Else
                intProductID = 0
            End If

            txtProductID.Value = intProductID.ToString

        End If

    End Sub

End Class
