' Hosts the security profile management page. Any user who passes RunCheck can load it, but only
' administrators get the Add, Remove and OK buttons enabled. On postback, an administrator whose
' form set hdnDelete to 1 deletes the profile whose ID is in hdnSPID. Every postback then emits a
' script that calls the client function cmdRefresh. Users who fail RunCheck are sent to the denied
' page with error 1001.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports AlreRen.belroLor.Library


Public Class CRMSecProfileMain
    Inherits System.Web.UI.Page

#Region "  Vars  "

    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String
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

        Dim blnIsAdministrator As Boolean = False

        ' The buttons start disabled, so they stay that way for anyone not confirmed as an
        ' administrator.
        btnAdd.Disabled = True
        btnRemove.Disabled = True
        btnOK.Disabled = True

        '===========================================================
        ' Check security
        '===========================================================
        objSecurityCheck.ConnectionString = strConnect

        If objSecurityCheck.RunCheck = True Then
            If objSecurityCheck.IsAdministrator = True Then
                blnIsAdministrator = True
                btnAdd.Disabled = False
                btnRemove.Disabled = False
                btnOK.Disabled = False
            End If
        Else
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        End If

        If Page.IsPostBack = True Then

            ' A deletion needs both a confirmed administrator and hdnDelete equal to 1. A
            ' non-numeric hdnDelete skips it.
            If blnIsAdministrator = True AndAlso IsNumeric(hdnDelete.Value) = True Then
                If CInt(hdnDelete.Value) = 1 Then
                    Delete_SecurityProfile()
                End If
            End If

            ' This script is added on every postback, after any deletion, so cmdRefresh runs when
            ' the response loads in the browser.
            Dim lblScript As New LiteralControl
            lblScript.Text = "<script>cmdRefresh();</script>"
            Page.Controls.Add(lblScript)
        End If

        objSecurityCheck = Nothing

        Page.DataBind()

    End Sub

#End Region

#Region "  Delete_SecurityProfile  "

    ''' <summary>
    ''' This method makes no permission check of its own; Page_Load calls it only for
    ''' administrators. A non-numeric hdnSPID, or an ID with no matching row, deletes nothing.
    ''' </summary>
    Public Sub Delete_SecurityProfile()

        If IsNumeric(hdnSPID.Value) = True Then
            strSQL = "Delete From tbl_VCRMSecurityProfiles  " & _
                     "Where SecProfileID = @SecProfileID"
            Dim objDB As Database = New SqlDatabase(strConnect)
            Dim cmdDelete As DbCommand = objDB.GetSqlStringCommand(strSQL)
            objDB.AddInParameter(cmdDelete, "@SecProfileID", DbType.Decimal, CDec(hdnSPID.Value))
            objDB.ExecuteNonQuery(cmdDelete)
        End If

    End Sub

#End Region

End Class
