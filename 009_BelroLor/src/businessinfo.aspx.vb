Imports AlreRen.belroLor.Library

Public Class BusinessInfo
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

    Dim oGlobalSettings As New GlobalSettings()
    Public hshSystemLabels As New Hashtable()

    ''' <summary>
    ''' Labels are loaded before Page.DataBind because binding expressions in the markup read
    ''' hshSystemLabels, which is public so the markup can reach it.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        hshSystemLabels = oGlobalSettings.SysLabels
        Page.DataBind()
    End Sub

End Class
