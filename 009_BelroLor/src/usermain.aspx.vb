Imports AlreRen.belroLor.Library

Public Class usermain
    Inherits System.Web.UI.Page

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings()

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Not Page.IsPostBack Then
            If oGlobalSettings.CRMModule <> 2 Then
                btnVCRMSecurity.Disabled = True
            End If

            btnApply.Visible = False

            If IsNumeric(Request.QueryString("dmode")) Then
                If CType(Request.QueryString("dmode"), Integer) = 1 Then
                    cellButtons.Visible = False
                    cellIFRAME.ColSpan = 2
                    btnApply.Visible = True
                End If
            End If
        End If
        Page.DataBind()

    End Sub

End Class
