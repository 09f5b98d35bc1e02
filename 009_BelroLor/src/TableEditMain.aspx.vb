' Fills the table-picker dropdown with active entries from tbl_SystemTables and wires a
' browser-side change handler to it. Page_Load gives the security checker its connection string on
' every request, but binds the page and the list only on the first one, so selections survive
' postbacks through view state. Set_AvailableLists binds RecID as the value and DisplayName as the
' text, puts a placeholder entry first, and then preselects the entry whose value matches the
' given id.
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class TableEditMain
    Inherits System.Web.UI.Page

    Dim strSQL As String
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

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

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        ' Binding only on the first request keeps the dropdown's posted selection from being reset
        ' by a rebind.
        If Not Page.IsPostBack Then
            Page.DataBind()
            Call Set_AvailableLists(0)
            ' The browser calls cmdChangeTable() whenever the selected table changes.
            lstAvailableTables.Attributes.Add("onchange", "cmdChangeTable();")
        End If

    End Sub

    Public Function Set_AvailableLists(intListVal As Integer) As Boolean

        Dim objDB As New SqlDatabase(strConnect)
        Dim intLoop As Integer
        Dim objData As DataSet

        objData = New DataSet

        strSQL = "SELECT RecID, DisplayName FROM tbl_SystemTables WHERE Status = 1 ORDER BY DisplayName"
        objData = objDB.ExecuteDataSet(CommandType.Text, strSQL)

        lstAvailableTables.DataSource = objData.Tables(0).DefaultView
        lstAvailableTables.DataValueField = "RecID"
        lstAvailableTables.DataTextField = "DisplayName"
        lstAvailableTables.DataBind()
        ' The placeholder is inserted after DataBind because binding would otherwise clear it; its
        ' value "0" is the same value that means no preselection.
        lstAvailableTables.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        objData.Dispose()
        objData = Nothing

        ' Set_AvailableLists(5) selects the item whose value is "5"; if none matches, FindByValue
        ' gives Nothing, IndexOf returns -1 and the placeholder stays selected.
        If Not intListVal = 0 Then
            intLoop = lstAvailableTables.Items.IndexOf(lstAvailableTables.Items.FindByValue(intListVal.ToString))
            If Not intLoop = -1 Then
                lstAvailableTables.SelectedIndex = intLoop
            End If
        End If

        Return True

    End Function


End Class
