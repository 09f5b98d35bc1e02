Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library

Public Class IxvadorAssetmain
    Inherits System.Web.UI.Page

    Private strSQL As String
    Private strConnect As String = ""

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
        ' *** Get Connection String ***
        strConnect = oGlobalSettings.IxvadorAssetsDSN

        If Not Page.IsPostBack Then
            btnApply.Visible = False
            ' Browse, Add, Update
            If IsNumeric(Request.QueryString("dmode")) Then
                ' This runs only on first load. dmode 1 (add) and 2 (update) hide the button cell
                ' and widen the frame cell to two columns; only add shows Apply. 0, other numbers
                ' or a missing value keep the browse layout.
                Select Case CInt(Request.QueryString("dmode"))
                    Case 0 : ' browse
                    Case 1 : ' add
                        cellButtons.Visible = False
                        cellIFRAME.ColSpan = 2
                        btnApply.Visible = True
                    Case 2 : ' update
                        cellButtons.Visible = False
                        cellIFRAME.ColSpan = 2
                        btnApply.Visible = False
                End Select
            End If
        End If


        ' *** Databind ***
        Page.DataBind()

        ' *** Load Asset Status List ***
        If Not Page.IsPostBack Then Call Set_AssetStatus(0)

    End Sub

    ''' <summary>
    ''' Fills the status list on first load, after Page.DataBind. A nonzero
    ''' intListValue selects the matching item; an unknown value leaves the selection unchanged.
    ''' </summary>
    Public Function Set_AssetStatus(ByVal intListValue As Integer) As Boolean
        Dim intIndex As Integer
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim ds As New DataSet


        ' *** Populate AssetStatus List ***
        strSQL = "SELECT AssetStatusID, AssetStatus " & _
                 "From tbl_IxvadorAssetStatus " & _
                 "ORDER BY AssetStatus"
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstAssetStatus.DataSource = ds.Tables(0).DefaultView
        lstAssetStatus.DataValueField = "AssetStatusID"
        lstAssetStatus.DataTextField = "AssetStatus"
        lstAssetStatus.DataBind()
        ' This is inserted after DataBind, which would otherwise replace the list items. Value "0"
        ' is the no-status entry.
        lstAssetStatus.Items.Insert(0, New ListItem("{ Not Applicable }", "0"))

        ' Note: we are converting the value to string or we get a Value type mismatch error


        If Not intListValue = 0 Then
            ' FindByValue compares strings and returns Nothing when no item matches, which IndexOf
            ' turns into -1.
            intIndex = lstAssetStatus.Items.IndexOf(lstAssetStatus.Items.FindByValue(intListValue.ToString))
            If Not intIndex = -1 Then lstAssetStatus.SelectedIndex = intIndex
        End If

        ds.Dispose()
        ds = Nothing

        Return True

    End Function

End Class
