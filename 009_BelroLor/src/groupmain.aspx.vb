Option Strict Off
Option Explicit On

Imports AlreRen.belroLor.Library

Public Class groupmain
    Inherits System.Web.UI.Page


    ' =============================================================================================================
    ' System   : belroLor Container Application
    ' Module   : Management
    ' Form     : groupmain.aspx
    ' Date     : 26/12/2007
    ' Purpose  : Frameset for Groups page.
    ' =============================================================================================================

    ' Declarations
    ' -------------

    Public oGlobalSettings As New GlobalSettings

               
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
        If Not Page.IsPostBack Then
            ' Set Page Label
            LiteralTitle.Text = "System " & oGlobalSettings.SysLabels.Item("SysLabel23")
        End If
        Page.DataBind()
    End Sub 

End Class
