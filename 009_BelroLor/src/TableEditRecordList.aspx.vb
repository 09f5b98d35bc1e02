' Lists and edits the rows of a two-column lookup table, where the table, its key column, its
' value column and the add, delete and identity flags all come from one tbl_SystemTables row. The
' row id arrives as the systableid query value and is then carried in hdnSysTableID across
' postbacks. Page fields are rebuilt on each request, so LoadTableProperties runs every time
' before any grid handler uses them. The edit, cancel, update, delete and add handlers change
' EditItemIndex or run SQL, then call BindDataGrid to redraw. When no settings row was found,
' blnValidTable stays False and every query is skipped.
Imports System.Data.Common
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class TableEditRecordList
    Inherits System.Web.UI.Page

    Dim strSQL As String = ""
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intSysTableID As Integer = 0
    Dim strTableName As String = ""
    Dim strTableID As String = ""
    Dim strFieldName As String = ""
    Dim intLength As Integer = 0
    Dim blnIsIdentity As Boolean = False
    ''' <summary>
    ''' CanAdd and CanDelete default to True, so a null column in the settings row leaves both
    ''' actions allowed.
    ''' </summary>
    Dim blnCanAdd As Boolean = True
    Dim blnCanDelete As Boolean = True
    Dim blnValidTable As Boolean = False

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

        ' Non-numeric or missing ids leave 0 here, and if no settings row has RecID 0 the table is
        ' treated as invalid.
        intSysTableID = 0

        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("systableid")) Then
                intSysTableID = CInt(Request.QueryString("systableid"))
            End If

            'Store SystemTable ID in a FORM var...Bind for forms processing...
            hdnSysTableID.Value = intSysTableID.ToString

            'Load Table Properties
            Call LoadTableProperties()

            ' The grid is bound here only on the first request; on postbacks the command handlers
            ' rebind after they change the data or edit state.
            Call BindDataGrid()
        Else
            'Check for and/or get FORM Properties....
            If IsNumeric(hdnSysTableID.Value) Then
                intSysTableID = CInt(hdnSysTableID.Value)
            End If

            'Load Table Properties
            Call LoadTableProperties()

        End If

    End Sub

    Public Sub BindDataGrid()

        If blnValidTable Then

            Dim objDB As New SqlDatabase(strConnect)
            Dim objData As DataSet
            objData = New DataSet

            ' The aliases give the grid fixed column names; for example, TableName tbl_Color,
            ' TableID ColorID and FieldName ColorName produce "Select ColorID AS RecordID,
            ' ColorName AS RecordValue FROM tbl_Color ORDER BY ColorName".
            strSQL = "Select " & strTableID & " AS RecordID, " & strFieldName & " AS RecordValue FROM " & strTableName & " ORDER BY " & strFieldName
            objData = objDB.ExecuteDataSet(CommandType.Text, strSQL)

            Me.dgTableRecords.DataSource = objData.Tables(0).DefaultView

            If blnCanAdd = False Then
                Me.btnAdd.Enabled = False
            Else
                Me.btnAdd.Enabled = True
            End If

            If blnCanDelete = False Then
                ' The column at index 3 is hidden when deletion is off, so no delete link appears.
                Me.dgTableRecords.Columns(3).Visible = False
            Else
                Me.dgTableRecords.Columns(3).Visible = True
            End If

            Call Me.dgTableRecords.DataBind()

            objData.Dispose()
            objData = Nothing
            objDB = Nothing

        End If

    End Sub

    Public Sub DoItemEdit(ByVal objSource As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridCommandEventArgs)

        ' The clicked row switches into edit mode when the grid rebinds.
        Me.dgTableRecords.EditItemIndex = objArgs.Item.ItemIndex
        Call BindDataGrid()

    End Sub

    Public Sub DoItemCancel(ByVal objSource As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridCommandEventArgs)

        Me.dgTableRecords.EditItemIndex = -1
        Call BindDataGrid()

    End Sub

    Public Sub DoItemUpdate(ByVal objSource As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridCommandEventArgs)

        Dim strSQL As String = String.Empty
        Dim objDB As SqlDatabase
        Dim objCmd As DbCommand
        Dim objIpt As TextBox

        If blnValidTable Then
            'Get Changed RecKey info...
            objIpt = CType(objArgs.Item.FindControl("txtListItem"), TextBox)

            ' The row key comes from the grid's DataKeys at the edited row's index, while the new
            ' text is passed as the @ListItem parameter.
            strSQL = "UPDATE " & strTableName & " SET " & strFieldName & " = @ListItem WHERE " & strTableID & " = " & Me.dgTableRecords.DataKeys(objArgs.Item.ItemIndex)

            objDB = New SqlDatabase(strConnect)
            objCmd = objDB.GetSqlStringCommand(strSQL)
            objDB.AddInParameter(objCmd, "@ListItem", DbType.String, objIpt.Text)
            objDB.ExecuteNonQuery(objCmd)
        End If

        ' The grid leaves edit mode even when the table is invalid and no update ran.
        Me.dgTableRecords.EditItemIndex = -1
        Call BindDataGrid()

    End Sub

    Public Sub DoItemDelete(ByVal objSource As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridCommandEventArgs)

        Dim strSQL As String = String.Empty
        Dim objDB As SqlDatabase

        ' CanDelete is checked here again, on the server, in addition to hiding the delete column.
        If blnValidTable And blnCanDelete Then
            'Get Changed RecKey info...
            strSQL = "DELETE FROM " & strTableName & " WHERE " & strTableID & " = " & Me.dgTableRecords.DataKeys(objArgs.Item.ItemIndex)

            objDB = New SqlDatabase(strConnect)
            objDB.ExecuteNonQuery(CommandType.Text, strSQL)
        End If

        Me.dgTableRecords.EditItemIndex = -1
        Call BindDataGrid()

    End Sub

    Public Sub btnAdd_OnClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click

        Dim strSQL As String
        Dim objDB As SqlDatabase
        Dim objCmd As DbCommand

        If blnValidTable And blnCanAdd Then
            ' Empty input skips the insert, but the box is still cleared and the grid redrawn
            ' below.
            If Not Me.txtNewListItem.Value = "" Then
                strSQL = ""

                objDB = New SqlDatabase(strConnect)

                ' For identity keys only the value column is inserted and the database assigns the
                ' key. Otherwise the key is MAX+1; for example, existing keys 1, 2 and 7 give 8,
                ' and ISNULL turns an empty table into key 1.
                If blnIsIdentity Then
                    'value is identity, insert value
                    strSQL = "INSERT INTO " & strTableName & " (" & strFieldName & ") VALUES (@ListItem)"
                Else
                    'Not Identity Key, Insert Next Value
                    strSQL = "INSERT INTO " & strTableName & " (" & strTableID & ", " & strFieldName & ") VALUES ((SELECT ISNULL(MAX(" & strTableID & "), 0) + 1 FROM " & strTableName & "), @ListItem)"
                End If

                objCmd = objDB.GetSqlStringCommand(strSQL)
                objDB.AddInParameter(objCmd, "@ListItem", DbType.String, txtNewListItem.Value)
                Call objDB.ExecuteNonQuery(objCmd)

                objDB = Nothing
            End If
        End If

        Me.txtNewListItem.Value = ""
        Me.dgTableRecords.EditItemIndex = -1
        Call BindDataGrid()

    End Sub

    Public Sub LoadTableProperties()

        Dim objDB As SqlDatabase
        Dim objReader As SqlClient.SqlDataReader

        ' The reset means that when no row matches, the page counts as having no valid table, even
        ' though values from earlier assignments remain in the fields.
        blnValidTable = False
        objDB = New SqlDatabase(strConnect)
        strSQL = "SELECT TableName, TableID, FieldName, Length, IsIdentity, CanAdd, CanDelete FROM tbl_SystemTables WHERE RecID = " & intSysTableID.ToString

        objReader = CType(objDB.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        ' Only the first matching row is read. Null columns leave the field's current value, for
        ' example CanAdd stays True.
        If objReader.Read Then
            'Valid Object or Table...Get Database Properties....
            blnValidTable = True

            If Not IsDBNull(objReader("TableName")) Then
                strTableName = CType(objReader("TableName"), String)
            End If
            If Not IsDBNull(objReader("TableID")) Then
                strTableID = CType(objReader("TableID"), String)
            End If
            If Not IsDBNull(objReader("FieldName")) Then
                strFieldName = CType(objReader("FieldName"), String)
            End If
            If Not IsDBNull(objReader("Length")) Then
                intLength = CType(objReader("Length"), Integer)
            End If
            If Not IsDBNull(objReader("IsIdentity")) Then
                blnIsIdentity = CType(objReader("IsIdentity"), Boolean)
            End If
            If Not IsDBNull(objReader("CanAdd")) Then
                blnCanAdd = CType(objReader("CanAdd"), Boolean)
            End If
            If Not IsDBNull(objReader("CanDelete")) Then
                blnCanDelete = CType(objReader("CanDelete"), Boolean)
            End If
        End If

        ' Closing the reader releases its connection, because this method does not keep the
        ' SqlDatabase object.
        objReader.Close()
        objReader = Nothing

    End Sub

    Private Sub dgTableRecords_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgTableRecords.ItemCreated

        Dim btnDelete As LinkButton

        ' Header and footer rows are skipped; for every other row the delete link is looked up by
        ' its ID.
        If e.Item.ItemType <> ListItemType.Footer And e.Item.ItemType <> ListItemType.Header Then

            btnDelete = CType(e.Item.FindControl("btnDelete"), LinkButton)

        End If

    End Sub

End Class
