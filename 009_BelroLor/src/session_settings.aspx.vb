Public Class session_settings
    Inherits System.Web.UI.Page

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

        If Not Page.IsPostBack Then
            If Not IsNothing(Session("HD_User")) Then
                If IsNumeric(CType(Session("HD_User"), AlreRen.belroLor.Library.UserDetails).UserID) Then
                    cboxTS.Checked = CType(Session("HD_User"), AlreRen.belroLor.Library.UserDetails).TerminalServices
                End If
            Else
                Dim cu As New ClientUtils
                cu.CloseThisWindow(Me)
            End If

            Me.Page.DataBind()
        Else
            If Not IsNothing(Session("HD_User")) Then
                If IsNumeric(CType(Session("HD_User"), AlreRen.belroLor.Library.UserDetails).UserID) Then
                    CType(Session("HD_User"), AlreRen.belroLor.Library.UserDetails).TerminalServices = cboxTS.Checked
                End If
            End If
            Dim cu As New ClientUtils
            cu.CloseThisWindow(Me)
        End If

    End Sub

End Class
