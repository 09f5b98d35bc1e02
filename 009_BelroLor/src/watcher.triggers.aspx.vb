' Lets a user who passes the security check switch watchers on or off for each system action, and
' stores the flag in the Watchers column of tbl_SystemActions. On a postback, the checkbox states
' from the grid that was shown last are written back first. The grid is then reloaded from the
' database, so it shows the saved values. As each row binds, Bind_Watchers sets that row's
' checkbox from the Watchers column.
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library
Public Class watcher_triggers
    Inherits System.Web.UI.Page

    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = String.Empty

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strConnect = oGlobalSettings.ConnectionString

        Dim SecurityCheck As New SecurityCheck With {.ConnectionString = strConnect}

        ' If the check fails, the user is redirected to denied.aspx before anything is read or
        ' written.
        If Not SecurityCheck.RunCheck Then
            Response.Redirect("denied.aspx")
        End If

        ' Saving has to come before LoadSystemActionTypes, because rebinding replaces the grid
        ' rows and would lose the checkbox states the user posted.
        If Page.IsPostBack Then
            UpdateWatcherTriggers()
        End If

        LoadSystemActionTypes()

        Page.DataBind()
    End Sub

    Public Sub UpdateWatcherTriggers()
        Dim strSQL As String = String.Empty
        Dim DB As New SqlDatabase(strConnect)
        Dim intWatcher As Integer = -1

        Dim chkWatcher As CheckBox
        Dim gvRow As GridViewRow
        For Each gvRow In gvWatcherType.Rows
            intWatcher = -1
            chkWatcher = DirectCast(gvRow.FindControl("chkWatcher"), CheckBox)
            ' The first cell holds the ActionID; a row whose first cell is not numeric, or is zero
            ' or less, keeps -1 and is skipped.
            If IsNumeric(gvRow.Cells(0).Text) Then
                intWatcher = CInt(gvRow.Cells(0).Text)
            End If

            If intWatcher > 0 Then
                ' A checked box writes 1 and an unchecked box writes 0; for example, a checked row
                ' with ActionID 7 gives "UPDATE tbl_SystemActions SET Watchers = 1 WHERE ActionID
                ' = 7".
                strSQL = "UPDATE tbl_SystemActions SET Watchers = " & If(chkWatcher.Checked, 1, 0) & " WHERE ActionID = " & intWatcher.ToString
                DB.ExecuteNonQuery(CommandType.Text, strSQL)
            End If
        Next

        DB = Nothing
    End Sub

    Public Sub LoadSystemActionTypes()
        Dim strSQL As String = String.Empty
        Dim DB As New SqlDatabase(strConnect)

        strSQL = "SELECT ActionID, ActionName, Watchers FROM tbl_SystemActions ORDER BY ActionName"

        Dim ds As New DataSet
        ds = DB.ExecuteDataSet(CommandType.Text, strSQL)
        gvWatcherType.DataSource = ds.Tables(0).DefaultView
        gvWatcherType.DataBind()
        ds.Dispose()
        ds = Nothing
    End Sub

    Public Sub Bind_Watchers(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvWatcherType.RowDataBound
        'fires once for every row in the GridView
        If objArgs.Row.RowType = DataControlRowType.DataRow Then
            Dim drv As DataRowView = DirectCast(objArgs.Row.DataItem, DataRowView)

            Dim chkWatcher As CheckBox
            chkWatcher = DirectCast(objArgs.Row.FindControl("chkWatcher"), CheckBox)

            ' NULL and any value other than 1 both leave the box unchecked, so a stored 2 is shown
            ' as off and becomes 0 on the next save.
            If Not IsDBNull(drv("Watchers")) Then
                If CInt(drv("Watchers")) = 1 Then
                    chkWatcher.Checked = True
                Else
                    chkWatcher.Checked = False
                End If
            Else
                chkWatcher.Checked = False
            End If
        End If
    End Sub
End Class
