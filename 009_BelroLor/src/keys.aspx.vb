' Lists the entries of one of three key tables in the dgKeys grid, and can delete one entry first;
' the keylevel query value picks the table. On the first request only, Page_Load calls
' Delete_SystemKey when del is 1, keyid is numeric and the security check passes for an
' administrator. It then calls Set_SystemKeys, so the list is read after any deletion. CheckKey
' has the DataGridItemEventArgs signature and, for each row, fills the label and builds a client
' onclick call from the KeyID and KeyName columns that every query in Set_SystemKeys aliases.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class key_list
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Protected WithEvents dgKeys As System.Web.UI.WebControls.DataGrid

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private strSQL As String
	Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
	Private oSecurityCheck As New SecurityCheck
	Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim intKeyLevel As Integer
		Dim intKeyID As Integer

		'set the database connection string
		oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

		' The query value is converted implicitly to Integer. Levels 1, 2 and 3 select the
		' primary, secondary and tertiary tables in both data methods.
		intKeyLevel = Request.QueryString("keylevel")

		If Not Page.IsPostBack Then
			If IsNumeric(Request.QueryString("del")) Then
				If CInt(Request.QueryString("del")) = 1 Then
					If IsNumeric(Request.QueryString("keyid")) Then
						If oSecurityCheck.RunCheck() Then
							If oSecurityCheck.IsAdministrator() Then
								intKeyID = CInt(Request.QueryString("keyid"))
								Call Delete_SystemKey(intKeyLevel, intKeyID)
							End If
						End If
					End If
				End If
			End If

			' Runs after any deletion, so the re-read list no longer holds the removed row.
			' Postbacks skip both the delete and the reload.
			Call Set_SystemKeys(intKeyLevel)
		End If
	End Sub

	Public Function Delete_SystemKey(ByVal intKeyLevel As Integer, ByVal intKeyID As Integer) As Boolean
		Dim objDatabase As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
		Dim strSQL As String = ""

		objDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

		' Each level maps to its own table and ID column. The ID is an Integer appended as its
		' decimal text: level 2 with ID 15 gives DELETE FROM tbl_SecondaryKeys WHERE
		' SecondaryKeyID = 15.
		Select Case intKeyLevel
			Case 1
				strSQL = "DELETE FROM tbl_PrimaryKeys WHERE PrimaryKeyID = " & intKeyID.ToString
			Case 2
				strSQL = "DELETE FROM tbl_SecondaryKeys WHERE SecondaryKeyID = " & intKeyID.ToString
			Case 3
				strSQL = "DELETE FROM tbl_TertiaryKeys WHERE TertiaryKeyID = " & intKeyID.ToString
		End Select

		objDatabase.ExecuteNonQuery(System.Data.CommandType.Text, strSQL)

		objDatabase = Nothing

		' Returns True without looking at the affected-row count. Page_Load ignores the result.
		Return True
	End Function

	Public Function Set_SystemKeys(ByVal intKeyLevel As Integer) As Boolean

		Select Case intKeyLevel
			Case 1
				' Each query aliases its columns to KeyID and KeyName, and CheckKey reads them by
				' those names. A new level must keep the same aliases.
				strSQL = "Select PrimaryKeyID AS KeyID, PrimaryKey AS KeyName From tbl_PrimaryKeys Order By PrimaryKey"
			Case 2
				strSQL = "Select SecondaryKeyID AS KeyID, SecondaryKey AS KeyName From tbl_SecondaryKeys Order By SecondaryKey"
			Case 3
				strSQL = "Select TertiaryKeyID AS KeyID, TertiaryKey AS KeyName From tbl_TertiaryKeys Order By TertiaryKey"
		End Select

		Dim objDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
		Dim objSQL As New DataSet

		objSQL = objDatabase.ExecuteDataSet(System.Data.CommandType.Text, strSQL)

		dgKeys.GridLines = WebControls.GridLines.None
		dgKeys.DataSource = objSQL.Tables(0).DefaultView
		dgKeys.DataBind()

		objSQL.Dispose()
		objSQL = Nothing

		Return True
	End Function

	Public Sub CheckKey(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
		Dim objDataRow As DataRowView
		Dim lblKeyName As Label
		Dim intKeyID As Integer
		Dim strKeyName As String
		Dim strKeyNameSafe As String

		' Header, footer and other item types carry no data row, so only data rows get a label and
		' a click handler.
		If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
			objDataRow = objArgs.Item.DataItem
			lblKeyName = objArgs.Item.FindControl("lblKeyName")

			intKeyID = 0
			strKeyName = ""

			If Not IsDBNull(objDataRow("KeyID")) Then
				intKeyID = CInt(objDataRow("KeyID"))
			End If

			If Not IsDBNull(objDataRow("KeyName")) Then
				strKeyName = objDataRow("KeyName")
			Else
				strKeyName = ""
			End If

			' Escapes the name for a single-quoted JavaScript string. Backslashes go first so the
			' backslashes added by the later replacements are not doubled again. Quotes, CR, LF
			' and the two Unicode line and paragraph separators follow. Example: O'Neil\A becomes
			' O\'Neil\\A.
			strKeyNameSafe = Replace(Replace(Replace(Replace(Replace(Replace(strKeyName, "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n"), ChrW(&H2028), "\u2028"), ChrW(&H2029), "\u2029")

			' The label gets the HTML-encoded raw name, while the onclick attribute gets the
			' JavaScript-escaped copy; each encoding suits its own output context.
			lblKeyName.Text = Server.HtmlEncode(strKeyName)

			objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intKeyID.ToString & "', '" & strKeyNameSafe & "');"
		End If
	End Sub

End Class
