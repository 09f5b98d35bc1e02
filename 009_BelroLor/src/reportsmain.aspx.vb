Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient

''' <summary>
''' Shell page that shows the report list in an iframe; the dmode query value picks the layout and
''' is handed on to the framed list.
''' </summary>
Public Class reportsmain
    Inherits System.Web.UI.Page

    ' The signed-in user's API token, which report_list asks of a delete.
    Public gSecurityToken As String = String.Empty

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Not Page.IsPostBack Then

            Dim intDMode As Integer
            btnApply.Visible = False
            ' A missing or non-numeric dmode leaves intDMode at 0, and any value other than 1 or 2
            ' also keeps the default layout with the button cell shown.
            If IsNumeric(Request.QueryString.Item("dmode")) Then
                intDMode = CInt(Request.QueryString.Item("dmode"))
                If intDMode = 1 Then
                    cellButtons.Visible = False
                    ' ColSpan 2 lets the frame take the width the hidden button cell leaves.
                    cellIFRAME.ColSpan = 2
                    btnApply.Visible = True
                ElseIf intDMode = 2 Then
                    cellButtons.Visible = False
                    cellIFRAME.ColSpan = 2
                    btnApply.Visible = False
                End If
            End If
            ' This block runs only on first load, so the mode is kept in a hidden field to survive
            ' postbacks.
            txtDMode.Value = intDMode.ToString
            SysReportFrame.Attributes.Add("SRC", "report_list.aspx?dmode=" & intDMode.ToString)

        End If

        Dim oSecurityCheck As New SecurityCheck With {.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString}
        If oSecurityCheck.RunCheck Then gSecurityToken = oSecurityCheck.UserDetails.AuthenticationToken

        ' Binding runs on every request, including postbacks.
        Page.DataBind()

    End Sub

End Class
