' Shows the audit history of one asset in a grid. On the first request, Page_Load runs the
' security check and reads the numeric assetid query value. It then calls Show_AuditLog, which
' binds the matching log rows, newest first, to dgAuditLog. While that binding runs, CheckAuditLog
' is called for each row: it adds client click handlers and formats the action date using
' intRegion. Page_Load must therefore set intRegion before Show_AuditLog binds. Postbacks skip the
' query and leave the grid as it was.
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data

Imports System.Drawing
Imports System.Web.UI.WebControls

Public Class VersaAsset_AuditLogs
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set on every load from the global settings and read later by Show_AuditLog when it opens the
    ''' database.
    ''' </summary>
    Private strConnect As String = ""
    ''' <summary>
    ''' Read by CheckAuditLog while the grid binds, so it has to be assigned before any binding
    ''' starts.
    ''' </summary>
    Private intRegion As Integer = 0
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        strConnect = oGlobalSettings.VersaAssetsDSN
        intRegion = oGlobalSettings.Region

        Dim strAction As String
        Dim strSQL As String
        Dim intCount As Integer = 0
        Dim intParentID As Integer = 0
        Dim intID As Integer = 0
        Dim blnOK As Boolean = False
        Dim i As Integer

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' A failed check redirects to the denied page; Response.Redirect ends the response by
        ' default, so the code below does not run.
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("../../denied.aspx")
        End If

        If Not Page.IsPostBack Then

            blnOK = False
            ' A query such as assetid=42 shows the log for asset 42. A missing or non-numeric
            ' value transfers to the denied page instead.
            If IsNumeric(Trim(Request.QueryString("assetid"))) Then
                intParentID = CInt(Request.QueryString("assetid"))
                blnOK = True
            End If

            If blnOK Then
                Me.Show_AuditLog(intParentID)
            Else
                'bad query string, redirect to catalog page.
                Server.Transfer("../../denied.aspx")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Always returns True. The LEFT OUTER JOINs keep log rows whose LoggedByID or ActionID has no
    ''' match, with null name columns, so entries are never dropped for a missing user or action.
    ''' </summary>
    Function Show_AuditLog(ByVal intAssetID As Integer) As Boolean

        Dim oDB As New SqlDatabase(strConnect)
        Dim strSQL As String
        Dim ds As New DataSet

        strSQL = "SELECT dbo.tbl_VersaAssetAuditLog.AssetActionCount, dbo.tbl_VersaAssetAuditLog.AssetID, dbo.tbl_VersaAssetAuditLog.ActionDate, " & _
                            "dbo.tbl_VersaAssetAuditLog.ActionID, dbo.tbl_VersaAssetActions.ActionName, dbo.tbl_Users.FirstName AS ABFN, dbo.tbl_Users.LastName AS ABLN " & _
                            "FROM dbo.tbl_VersaAssetAuditLog LEFT OUTER JOIN " & _
                            "dbo.tbl_Users ON dbo.tbl_VersaAssetAuditLog.LoggedByID = dbo.tbl_Users.UserID LEFT OUTER JOIN " & _
                            "dbo.tbl_VersaAssetActions ON dbo.tbl_VersaAssetAuditLog.ActionID = dbo.tbl_VersaAssetActions.ActionID " & _
                            "WHERE AssetID=" & intAssetID.ToString & " Order By ActionDate DESC"

        ' Only the first result table is used; the query produces just one.
        ds = oDB.ExecuteDataSet(CommandType.Text, strSQL)
        Me.dgAuditLog.DataSource = ds.Tables(0).DefaultView
        ' Binding raises CheckAuditLog once for each row, so the date format is chosen here and
        ' not in SQL.
        Me.dgAuditLog.DataBind()
        ' The grid has already built its items by this point, so the dataset is no longer needed.
        ds.Dispose()
        ds = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Per-row handler for the audit grid. It attaches client script calls keyed by
    ''' AssetActionCount and fills the lblActionDate and lblDetails template labels.
    ''' </summary>
    Sub CheckAuditLog(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        '//Index into the cells collection using the column name or the
        '//column index. Remember the name can be set from the designer or
        '//in code, either programmatically by setting the HeaderText or
        '//explicitly setting the Columns().Name property.
        Dim rowView As Data.DataRowView
        Dim lblActionDate As Label
        Dim lblDetails As Label
        Dim strMonth As String
        Dim strDay As String
        Dim dtmDate As Date
        Dim dtmFullDate As Date
        Dim strFullDate As String
        Dim intVersaAssetActionID As Integer

        ' Header, footer and pager items have no data row, so only normal and alternating rows are
        ' processed.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            rowView = objArgs.Item.DataItem

            ' AssetActionCount is placed inside a quoted argument to the page's client-side click
            ' functions.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("AssetActionCount") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("AssetActionCount") & "');"

            lblActionDate = CType(objArgs.Item.FindControl("lblActionDate"), System.Web.UI.WebControls.Label)

            ' A null ActionDate leaves the label as it was, so the row shows no date.
            If Not IsDBNull(rowView.Item("ActionDate")) Then
                dtmFullDate = CDate(rowView.Item("ActionDate"))

                ' Negative regions use a 24-hour clock and positive ones use 12-hour with AM/PM.
                ' For 14:07:09, regions -1 and -2 show "14:07:09", while 1, 2 and any other value
                ' show "2:07:09 PM".
                Select Case intRegion
                    Case -1      'US
                        strFullDate = Format(dtmFullDate, "MM/dd/yyyy HH:mm:ss")
                    Case -2     'Australia
                        strFullDate = Format(dtmFullDate, "dd/MM/yyyy HH:mm:ss")
                    Case 1      'US
                        ' Month comes before day only for regions -1 and 1; every other region
                        ' puts the day first.
                        strFullDate = Format(dtmFullDate, "MM/dd/yyyy h:mm:ss tt")
                    Case 2     'Australia
                        strFullDate = Format(dtmFullDate, "dd/MM/yyyy h:mm:ss tt")
                    ' Any unlisted region, including the default 0, gets the same day-first
                    ' 12-hour format as region 2.
                    Case Else
                        strFullDate = Format(dtmFullDate, "dd/MM/yyyy h:mm:ss tt")
                End Select

                lblActionDate.Text = strFullDate
            End If

            lblDetails = CType(objArgs.Item.FindControl("lblDetails"), System.Web.UI.WebControls.Label)

            If Not IsDBNull(rowView.Item("ActionID")) Then
                intVersaAssetActionID = CInt(rowView.Item("ActionID"))
            End If

            ' Every row gets the same fixed details text, whatever its ActionID.
            lblDetails.Text = "<i>See Details</i>"

        End If

    End Sub

End Class
