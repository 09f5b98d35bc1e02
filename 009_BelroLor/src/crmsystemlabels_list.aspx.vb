' Lists the system labels with their default and custom text in an editable DataGrid, for any user
' who passes RunCheck; no administrator test is made. BindDataGrid reloads every label ordered by
' LabelID. It runs on the first load and again after each edit, cancel or update, so the grid
' reflects the current EditItemIndex and the stored values. DoItemUpdate writes only the
' CustomLabel of the edited row, located through the grid's DataKeys, and then leaves edit mode.
' Bound_Labels attaches a client click handler to the ordinary rows.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports AlreRen.belroLor.Library


Public Class CRMSystemLabels_List
    Inherits System.Web.UI.Page

#Region "  Vars  "

    Dim strSQL As String

    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = oGlobalSettings.CRMDSN

    Dim objSecurityCheck As New SecurityCheck

#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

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

        If Page.IsPostBack = False Then
            ' Postbacks do not rebind here. Instead, the edit, cancel and update handlers rebind
            ' after changing EditItemIndex.
            BindDataGrid()
        End If

        objSecurityCheck = Nothing

    End Sub

#End Region

#Region "  BindDataGrid  "

    Sub BindDataGrid()

        Dim objDB As New SqlDatabase(strConnect)
        Dim dsData As New DataSet()

        strSQL = "Select LabelID, SystemLabel, DefaultLabel, CustomLabel FROM tbl_VCRMSystemLabels ORDER BY LabelID"
        dsData = objDB.ExecuteDataSet(CommandType.Text, strSQL)

        ' The grid binds to the first table, which is the only one the single SELECT returns.
        dgSystemLabels.DataSource = dsData.Tables(0).DefaultView
        dgSystemLabels.DataBind()

        dsData.Dispose()
        dsData = Nothing

    End Sub

#End Region

#Region "  Item Edit  "

    Sub DoItemEdit(ByVal objSource As Object, ByVal objArgs As DataGridCommandEventArgs)
        ' Setting EditItemIndex before rebinding makes the clicked row render in edit mode. For
        ' example, clicking the fourth row gives ItemIndex 3.
        dgSystemLabels.EditItemIndex = objArgs.Item.ItemIndex
        BindDataGrid()
    End Sub

#End Region

#Region "  Item Cancel  "

    Sub DoItemCancel(ByVal objSource As Object, ByVal objArgs As DataGridCommandEventArgs)
        ' A value of -1 means no row is in edit mode.
        dgSystemLabels.EditItemIndex = -1
        BindDataGrid()
    End Sub

#End Region

#Region "  Item Update  "

    Sub DoItemUpdate(ByVal objSource As Object, ByVal objArgs As DataGridCommandEventArgs)

        Dim strSQL As String

        ' The TextBox is taken from the edited row. Its text is saved exactly as typed, so an
        ' empty box stores an empty string.
        Dim txtCustomLabel As TextBox = CType(objArgs.Item.FindControl("txtCustomLabel"), TextBox)

        '-------------------------------------------------------
        ' Update Labels
        '-------------------------------------------------------
        Dim objDB As New SqlDatabase(strConnect)

        strSQL = "UPDATE tbl_VCRMSystemLabels " _
        & "SET CustomLabel = @CustomLabel " _
        & "WHERE LabelID = @LabelID"
        Dim cmdUpdate As DbCommand = objDB.GetSqlStringCommand(strSQL)
        objDB.AddInParameter(cmdUpdate, "@CustomLabel", DbType.String, txtCustomLabel.Text)
        ' The DataKeys entry for the edited row's index picks which LabelID is updated, and it is
        ' sent as an Int32.
        objDB.AddInParameter(cmdUpdate, "@LabelID", DbType.Int32, dgSystemLabels.DataKeys(objArgs.Item.ItemIndex))
        objDB.ExecuteNonQuery(cmdUpdate)

        ' Leaving edit mode before rebinding shows the updated row as a normal row with its new
        ' value.
        dgSystemLabels.EditItemIndex = -1

        BindDataGrid()

    End Sub

#End Region

#Region "  Bound_Labels  "

    Public Sub Bound_Labels(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs) Handles dgSystemLabels.ItemDataBound
        ' Only Item and AlternatingItem rows get the handler, so the header, the footer and the
        ' row in edit mode have no onclick.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drvView As DataRowView = objArgs.Item.DataItem
            objArgs.Item.Attributes.Item("onclick") = "CmdRecordClick(this);"
        End If
    End Sub

#End Region

End Class
