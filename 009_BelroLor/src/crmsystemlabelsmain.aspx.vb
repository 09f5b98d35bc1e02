Imports System
Imports System.ComponentModel
Imports System.Web

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports AlreRen.belroLor.Library


Public Class CRMSystemLabelsMain
    Inherits System.Web.UI.Page


#Region "  Vars  "

    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim objSecurityCheck As New SecurityCheck

#End Region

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

#Region "  Page_Load  "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '===========================================================
        ' Check security
        '===========================================================
        objSecurityCheck.ConnectionString = strConnect

        If objSecurityCheck.RunCheck = False Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        End If

        objSecurityCheck = Nothing

        Page.DataBind()

    End Sub

#End Region

End Class
