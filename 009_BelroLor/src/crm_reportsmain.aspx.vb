Public Class crm_reportsmain
    Inherits System.Web.UI.Page

    ' The signed-in user's API token, which crm_report_list asks of a delete.
    Public gSecurityToken As String = String.Empty


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' *** Variables
        Dim intDMode As Integer

        ' *** Check if page has been posted back
        If Page.IsPostBack = False Then

            ' Hide Apply Button
            btnApply.Visible = False

            ' *** Get Dev Mode
            If IsNumeric(Request.QueryString("dmode")) Then
                intDMode = CType(Request.QueryString("dmode"), Integer)

                If intDMode = 1 Then
                    cellButtons.Visible = False
                    cellIFRAME.ColSpan = 2

                    ' Show Apply Button
                    btnApply.Visible = True
                End If
            End If

            ' *** Set the Dev Mode for javascript checks
            txtDMode.Value = intDMode.ToString
        End If             ' *** Page IsPostback

        Dim objSecurityCheck As New SecurityCheck With {.ConnectionString = New AlreRen.belroLor.Library.GlobalSettings().CRMDSN}
        If objSecurityCheck.RunCheck() Then gSecurityToken = objSecurityCheck.UserDetails.AuthenticationToken

        Page.DataBind()
    End Sub

End Class
