' Sets the page layout on the first request. The Apply button is hidden by default; when dmode=1,
' the button cell is hidden, the iframe cell spans two columns and Apply is shown instead.
' Page.DataBind runs on every request, so markup binding expressions are evaluated on postbacks
' too.
#Region " Imports and Options "

Imports System.Web.Security
Imports System.Configuration.ConfigurationSettings
Imports AlreRen.belroLor.Library
#End Region

Public Class CorrespondenceTemplateMain
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents cellIFRAME As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents cellButtons As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents btnAdd As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnEdit As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnRemove As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnRefresh As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnApply As System.Web.UI.HtmlControls.HtmlInputButton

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
        If Page.IsPostBack = False Then
            btnApply.Visible = False

            ' A missing, non-numeric or other numeric dmode keeps the default layout, with the
            ' button cell shown and Apply hidden.
            If IsNumeric(Request.QueryString("dmode")) = True Then
                If CInt(Request.QueryString("dmode")) = 1 Then

                    cellButtons.Visible = False
                    cellIFRAME.ColSpan = 2
                    btnApply.Visible = True

                End If
            End If
        End If

        Page.DataBind()

    End Sub

End Class
