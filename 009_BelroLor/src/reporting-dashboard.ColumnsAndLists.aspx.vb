' Styles a dashboard HTML table from XML column definitions and fills the report's filter lists
' from database lookups. SetColumns matches the n-th column node to cell index n in every row. Row
' 0 is the header and rows 1 to intNumRows hold data. The list loaders each open a SqlDatabase on
' strConnect, run one query with the shared command timeout and bind the rows into one lstParam
' control. Most then prepend an "{ Any }" item worth 0 and preselect intListValue when a matching
' value exists. Set_SkillGroups and Set_Users can take the queue from lstParam1's selection, so
' Set_Queues must have bound lstParam1 first in that case.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.VisualBasic
Imports BelroLor.search
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.ModGeneral
Imports System.Web.UI

Partial Public Class reporting_dashboard
	Inherits System.Web.UI.Page

	''' <summary>
	''' Nothing is changed unless blnCustomColumns is true. The table needs at least intNumRows+1
	''' rows, each with as many cells as there are column nodes, or the Item lookups throw.
	''' </summary>
	Public Sub SetColumns(ByVal intNumRows As Integer, ByVal intNumColumns As Integer, ByVal blnTotalsRow As Boolean, ByVal blnCustomColumns As Boolean, ByVal ColumnsNodes As XmlNodeList, ByRef objCustomHTMLTable As HtmlControls.HtmlTable)
		' ##### Parameters:
		' intNumRows: Number of data rows to process
		' intNumColumns: Number of data Columns to process
		' blnTotalsRow: if true then there is a totals row
		' ColumnsNodes: XmlNodeLis with column definitions
		' objCustomHTMLTable: reference to the dashboard HTML table
		' ######

		Dim intRowCounter As Integer = 0
		' Advanced once per column node, so the position of a node in ColumnsNodes picks the cell
		' index it styles.
		Dim intColumnCounter As Integer = 0
		' Reset for each column and filled from the charttype attribute; the threshold logic below
		' reads it.
		Dim strChartType As String = String.Empty

		If blnCustomColumns Then

			For Each Column As XmlNode In ColumnsNodes
				strChartType = ""

				' An empty node leaves the header cell as it is; otherwise the node text replaces
				' the header label in row 0.
				If Column.InnerText <> "" Then
					objCustomHTMLTable.Rows.Item(0).Cells.Item(intColumnCounter).InnerText = Column.InnerText
				End If
				' Attributes are handled in their XML order, and prefix, suffix, href and
				' charttype each rewrite the cell HTML, so order matters. For example, a prefix
				' listed before href ends up inside the link, while a passing charttype listed
				' after href replaces the whole cell and drops the link.
				For Each Attrib As XmlAttribute In Column.Attributes
					With Attrib
						If String.Compare(Attrib.Name, "id") <> 0 Then
							' do nothing
						End If

						If String.Compare(Attrib.Name, "visible") = 0 Then
							If Attrib.InnerXml.ToUpper = "FALSE" Then
								' Visibility, width, alignment and nowrap run from row 0, so they
								' cover the header as well as the data rows.
								For intRowCounter = 0 To intNumRows
									objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).Visible = False
								Next
							End If
						End If

						If String.Compare(Attrib.Name, "width") = 0 Then
							' Only numeric widths are applied. The charttype percent branch later
							' reads this width back as the maximum bar length.
							If IsNumeric(Attrib.InnerXml) Then
								For intRowCounter = 0 To intNumRows
									objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).Width = Attrib.InnerXml.ToString
								Next
							End If
						End If

						If String.Compare(Attrib.Name, "align") = 0 Then
							' The value is checked case-insensitively but applied exactly as
							' written in the XML.
							If Attrib.InnerXml.ToUpper = "LEFT" Or Attrib.InnerXml.ToUpper = "RIGHT" Or Attrib.InnerXml.ToUpper = "CENTER" Then
								For intRowCounter = 0 To intNumRows
									objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).Align = Attrib.InnerXml.ToString
								Next
							End If
						End If

						If String.Compare(Attrib.Name, "nowrap") = 0 Then
							' Either "nowrap" or "true", in any case, turns wrapping off.
							If Attrib.InnerXml.ToUpper = "NOWRAP" Or Attrib.InnerXml.ToUpper = "TRUE" Then
								For intRowCounter = 0 To intNumRows
									objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).NoWrap = True
								Next
							End If
						End If

						' DEPRECATED: replace by using href="[DATA1]"
						If String.Compare(Attrib.Name, "prefix") = 0 Then
							' The ToUpper call only tests for a non-empty value. Prefix and suffix
							' touch data rows 1 to intNumRows and never the header.
							If Attrib.InnerXml.ToUpper <> "" Then
								If intNumRows > 0 Then
									For intRowCounter = 1 To intNumRows
										objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml = Attrib.InnerXml.ToString & objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml
									Next
								End If
							End If
						End If
						' DEPRECATED: replace by using href="[DATA1]"
						If String.Compare(Attrib.Name, "suffix") = 0 Then
							If Attrib.InnerXml.ToUpper <> "" Then
								If intNumRows > 0 Then
									For intRowCounter = 1 To intNumRows
										objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml = objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml & Attrib.InnerXml.ToString
									Next
								End If
							End If
						End If

						If String.Compare(Attrib.Name, "href") = 0 Then
							Dim strURL As String = String.Empty

							' The href template is prepared once per column and then applied to
							' each data row.
							If Attrib.InnerXml.ToUpper <> "" Then
								If intNumRows > 0 Then
									strURL = Attrib.InnerXml.ToString
									' Replace Params
									strURL = Replace(strURL, "[STARTDATE1]", strStartDate1, 1, -1, CompareMethod.Text)
									strURL = Replace(strURL, "[ENDDATE1]", strEndDate1, 1, -1, CompareMethod.Text)

									Dim intDataColumnCounter As Integer = 0

									For intRowCounter = 1 To intNumRows
										' make the whole cell, including prefix and suffix, a hyperlink
										If InStr(strURL, "javascript:", CompareMethod.Text) > 0 Then
											objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml = "<a href=""" & strURL & """>" & objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml & "</a>"
										Else
											objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml = "<a href=""" & strURL & """ target=""_blank"">" & objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml & "</a>"
										End If
										' substitute the params
										For intDataColumnCounter = 1 To intNumColumns
											objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml = Replace(objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml, "[DATA" & intDataColumnCounter.ToString & "]", objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intDataColumnCounter - 1).InnerHtml, 1, -1, CompareMethod.Text)
										Next
									Next

								End If
							End If

						End If


						' For each data row, every thresholdN attribute (N from 1 to 10) is tested
						' in XML attribute order, and each passing one rewrites the cell, so the
						' last passing one wins. For example, with threshold1="0,green",
						' threshold2="80,red" and value 90, the cell ends red; with value 50 only
						' threshold1 passes, so it ends green.
						If String.Compare(Attrib.Name, "charttype") = 0 Then
							Dim intThresholdCounter As Integer
							Dim strThresholdColor As String = ""
							Dim strThresholdFrom As String = ""
							Dim blnPassThreshold As Boolean = False
							Dim arrThresholds As Array
							Dim strDataValue As String

							strChartType = Attrib.InnerText
							strDataValue = String.Empty

							If intNumRows > 0 Then
								For intRowCounter = 1 To intNumRows

									' The value is read once per row, before any threshold
									' rewrites the cell.
									strDataValue = oUtils1.HTMLToPlainText(objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerText)

									For Each attribThreshold As XmlAttribute In Column.Attributes
										' Plain numbers take this branch. Values such as "45%"
										' fall through to the percent branch instead.
										If IsNumeric(strDataValue) Then
											For intThresholdCounter = 1 To 10
												blnPassThreshold = False
												If String.Compare(attribThreshold.Name, "threshold" & intThresholdCounter.ToString) = 0 Then
													If attribThreshold.InnerXml.ToUpper <> "" Then
														arrThresholds = Split(attribThreshold.InnerXml.ToString, ",")
														If arrThresholds.Length = 2 Then
															' A threshold without exactly one comma leaves
															' strThresholdFrom and strThresholdColor as an
															' earlier threshold attribute set them.
															strThresholdFrom = arrThresholds(0).ToString.Trim
															strThresholdColor = arrThresholds(1).ToString.Trim
														End If

														If IsNumeric(strThresholdFrom) Then
															If CSng(strDataValue) >= CSng(strThresholdFrom) Then
																blnPassThreshold = True
															End If
														End If

													End If

													If blnPassThreshold Then
														Select Case strChartType.ToUpper
															Case "BAR"
																' The number itself becomes the pixel size. For
																' example, 75 gives a 75px-wide bar labelled 75;
																' COLUMN uses height instead of width, and any other
																' chart type only colours the cell background.
																objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml = "<div class=""datagridCellBarChart"" style=""width: " & strDataValue & "px; background-color: " & strThresholdColor & ";"">" & strDataValue & "</div>"
															Case "COLUMN"
																objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml = "<div class=""datagridCellColumnChart"" style=""height: " & strDataValue & "px; background-color: " & strThresholdColor & ";"">" & strDataValue & "</div>"
															Case "LINE"
																objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml = "<div class=""datagridCellLineChart"" style=""width: " & strDataValue & "px; background-color: " & strThresholdColor & ";"">" & strDataValue & "</div>"
															Case Else
																objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).BgColor = strThresholdColor

														End Select

													End If

												End If
											Next
										Else
											' Needs a "%" in the text and a chart type. The text
											' left after removing "%" must convert with CDbl or
											' the call throws; for example, "45%" becomes 45.
											If strDataValue.IndexOf("%") <> -1 And strChartType <> "" Then
												Dim intMaxWidth As Integer
												Dim sngDataValue As Double = 0
												Dim sngThresholdValue As Double = 0

												sngDataValue = CDbl(Replace(strDataValue, "%", ""))

												For intThresholdCounter = 1 To 10
													blnPassThreshold = False
													If String.Compare(attribThreshold.Name, "threshold" & intThresholdCounter.ToString) = 0 Then
														If attribThreshold.InnerXml.ToUpper <> "" Then
															arrThresholds = Split(attribThreshold.InnerXml.ToString, ",")
															If arrThresholds.Length = 2 Then
																strThresholdFrom = arrThresholds(0).ToString.Trim
																' The threshold may be written with or without "%".
																' A threshold that isn't numeric counts as 0, so it
																' passes for any value of 0 or more.
																sngThresholdValue = CDbl(If(IsNumeric(Replace(strThresholdFrom, "%", "")), Replace(strThresholdFrom, "%", ""), 0.0))
																strThresholdColor = arrThresholds(1).ToString.Trim
															End If

															If sngDataValue >= sngThresholdValue Then
																blnPassThreshold = True
															End If

														End If

														If blnPassThreshold Then
															' The cell width is converted to an integer, so a
															' numeric width attribute must come before charttype
															' in the XML. For example, width 200 and value 45%
															' give a 90px bar (200 × 0.45). COLUMN always scales
															' against 50px, so 45% gives a height of 22.5px.
															' Other chart types leave percent cells unchanged.
															intMaxWidth = objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).Width
															Select Case strChartType.ToUpper
																Case "BAR"
																	objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml = "<div class=""datagridCellBarChart"" style=""width: " & (intMaxWidth * (sngDataValue / 100)).ToString & "px; background-color: " & strThresholdColor & ";"">" & strDataValue & "</div>"
																Case "COLUMN"
																	objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml = "<div class=""datagridCellColumnChart"" style=""height: " & (50 * (sngDataValue / 100)).ToString & "px; background-color: " & strThresholdColor & ";"">" & strDataValue & "</div>"
																Case "LINE"
																	objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml = "<div class=""datagridCellLineChart"" style=""width: " & (intMaxWidth * (sngDataValue / 100)).ToString & "px; background-color: " & strThresholdColor & ";"">" & strDataValue & "</div>"
																Case Else

															End Select

														End If

													End If
												Next

											End If
										End If
									Next
								Next
							End If
						End If

					End With
				Next


				' A second pass runs after every other attribute has been applied, so target works
				' whether it is listed before or after href. Every "_blank" in a cell that already
				' has target="_blank" is replaced, case-insensitively.
				For Each Attrib As XmlAttribute In Column.Attributes
					With Attrib
						If String.Compare(Attrib.Name, "target") = 0 Then
							If Attrib.InnerXml.ToUpper <> "" Then
								If intNumRows > 0 Then
									For intRowCounter = 1 To intNumRows
										If InStr(objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml, "target=""_blank""", CompareMethod.Text) > 0 Then
											objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml = Replace(objCustomHTMLTable.Rows.Item(intRowCounter).Cells.Item(intColumnCounter).InnerHtml, "_blank", Attrib.InnerXml.ToString, 1, -1, CompareMethod.Text)
										End If
									Next
								End If
							End If
						End If
					End With
				Next

				intColumnCounter = intColumnCounter + 1
			Next

		End If

	End Sub

	''' <summary>
	''' Fills lstParam1 with the queues of intUserID whose QueueStatus is 1, sorted by name and
	''' valued by QID. There is no "{ Any }" item here. The function returns True whenever it
	''' completes.
	''' </summary>
	Public Function Set_Queues(ByVal intUserID As Integer, ByVal intListValue As Integer) As Boolean
		Dim intListLoc As Integer = 0
		Dim objDatasource As New SqlDatabase(strConnect)
		' intUserID is an Integer, so only its digits go into the SQL text.
		strSQL = "SELECT tbl_QueueUsers.UserID, tbl_QueueUsers.QueueID AS QID, tbl_Queues.QueueName, tbl_Queues.QueueStatus FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID WHERE UserID = " & intUserID.ToString & " AND QueueStatus = 1 ORDER BY tbl_Queues.QueueName"
		Dim objCMD As DbCommand = objDatasource.GetSqlStringCommand(strSQL)
		objCMD.CommandTimeout = oGlobalSettings.SQLCommandTimeout
		Dim DS As New DataSet

		DS = objDatasource.ExecuteDataSet(objCMD)

		lstParam1.DataSource = DS.Tables(0).DefaultView
		lstParam1.DataValueField = "QID"
		lstParam1.DataTextField = "QueueName"
		lstParam1.DataBind()

		' An intListValue of 0 means no preselection. A value that isn't in the list also leaves
		' the default selection.
		If lstParam1.Items.Count > 0 Then
			If intListValue <> 0 Then
				intListLoc = lstParam1.Items.IndexOf(lstParam1.Items.FindByValue(intListValue.ToString))
				If intListLoc <> -1 Then
					lstParam1.SelectedIndex = intListLoc
				End If
			End If
		End If

		' hdnQueueID gets the first queue by name, not the selected one, and "0" when the user has
		' no active queue.
		If DS.Tables(0).Rows.Count > 0 AndAlso Not IsDBNull(DS.Tables(0).Rows(0)("QID")) Then
			hdnQueueID.Value = DS.Tables(0).Rows(0)("QID")
		Else
			hdnQueueID.Value = "0"
		End If

		' Disposal follows DataBind because binding has already copied the rows into list items.
		DS.Dispose()
		DS = Nothing
		objCMD.Dispose()

		Return True
	End Function

	''' <summary>
	''' Lists the groups linked to one queue in lstParam2. Both SQL branches are the same; only the
	''' source of the queue ID differs.
	''' </summary>
	Public Function Set_SkillGroups(ByVal intListValue As Integer) As Boolean
		Dim intListLoc As Integer = 0
		Dim objDatasource As New SqlDatabase(strConnect)
		Dim strQueueID As String = String.Empty
		' With strParam(1) empty, the queue comes from lstParam1's current selection, so lstParam1
		' must hold a selected item.
		If strParam(1) = "" Then
			strSQL = "SELECT tbl_Groups.GroupID, GroupName From tbl_Groups INNER JOIN tbl_QueueGroups ON tbl_QueueGroups.GroupID = tbl_Groups.GroupID WHERE QueueID = @QueueID Order By GroupName"
			strQueueID = lstParam1.Items(lstParam1.SelectedIndex).Value
		Else
			strSQL = "SELECT tbl_Groups.GroupID, GroupName From tbl_Groups INNER JOIN tbl_QueueGroups ON tbl_QueueGroups.GroupID = tbl_Groups.GroupID WHERE QueueID = @QueueID Order By GroupName"
			strQueueID = strParam(1)
		End If

		Dim DS As New DataSet
		Dim objCMD As DbCommand = objDatasource.GetSqlStringCommand(strSQL)
		objCMD.CommandTimeout = oGlobalSettings.SQLCommandTimeout
		objDatasource.AddInParameter(objCMD, "@QueueID", DbType.String, strQueueID)
		DS = objDatasource.ExecuteDataSet(objCMD)
		lstParam2.DataSource = DS.Tables(0).DefaultView
		lstParam2.DataValueField = "GroupID"
		lstParam2.DataTextField = "GroupName"
		lstParam2.DataBind()
		' Inserted after DataBind so that binding cannot remove it. At index 0 it is the default
		' choice, and its value 0 means no group filter.
		lstParam2.Items.Insert(0, New System.Web.UI.WebControls.ListItem("{ Any }", "0"))
		If intListValue <> 0 Then
			intListLoc = lstParam2.Items.IndexOf(lstParam2.Items.FindByValue(intListValue.ToString))
			If intListLoc <> -1 Then
				lstParam2.SelectedIndex = intListLoc
			End If
		End If

		DS.Dispose()
		DS = Nothing
		objCMD.Dispose()

		Return True


	End Function

	''' <summary>
	''' Fills lstParam3 with users. When strParam(2) holds a group, the query is limited to that
	''' group within queue strParam(1); otherwise it takes all users of the queue selected in
	''' lstParam1.
	''' </summary>
	Public Function Set_Users(ByVal intListValue As Integer) As Boolean
		Dim intListLoc As Integer = 0
		Dim intUserID As Integer = 0
		Dim strFirstName As String = String.Empty
		Dim strLastName As String = String.Empty
		Dim strUserName As String = String.Empty

		Dim objDatasource As New SqlDatabase(strConnect)
		Dim strQueueID As String = String.Empty
		Dim strGroupID As String = String.Empty

		If strParam(2) <> "" Then
			strSQL = "SELECT tbl_Users.UserID, tbl_Users.FirstName, tbl_Users.LastName FROM tbl_Users INNER JOIN tbl_QueueGroupUsers ON tbl_QueueGroupUsers.UserID = tbl_Users.UserID  WHERE tbl_QueueGroupUsers.QueueID = @QueueID AND tbl_QueueGroupUsers.GroupID = @GroupID ORDER BY tbl_Users.LastName"
			strQueueID = strParam(1)
			strGroupID = strParam(2)
		Else
			strSQL = "SELECT tbl_Users.UserID, tbl_Users.FirstName, tbl_Users.LastName FROM tbl_Users INNER JOIN tbl_QueueUsers ON tbl_QueueUsers.UserID = tbl_Users.UserID  WHERE tbl_QueueUsers.QueueID = @QueueID ORDER BY tbl_Users.LastName"
			strQueueID = lstParam1.Items(lstParam1.SelectedIndex).Value
		End If

		Dim objCMD As DbCommand = objDatasource.GetSqlStringCommand(strSQL)
		objCMD.CommandTimeout = oGlobalSettings.SQLCommandTimeout
		objDatasource.AddInParameter(objCMD, "@QueueID", DbType.String, strQueueID)
		If strParam(2) <> "" Then
			objDatasource.AddInParameter(objCMD, "@GroupID", DbType.String, strGroupID)
		End If
		' Items are built row by row from the reader, not by data binding. They are added to
		' whatever lstParam3 already holds.
		Dim dtrUsers As SqlDataReader = objDatasource.ExecuteReader(objCMD)
		While dtrUsers.Read
			' Get UserID
			If IsNumeric(dtrUsers.Item("UserID")) Then
				' A UserID that isn't numeric is stored as 0, the same value as the "{ Any }" item
				' inserted below.
				intUserID = dtrUsers.Item("UserID")
			Else
				intUserID = 0
			End If

			strUserName = ""

			' Get FirstName
			If Not IsDBNull(dtrUsers.Item("FirstName")) Then
				strFirstName = dtrUsers.Item("FirstName")
			Else
				strFirstName = ""
			End If

			' Get LastName
			If Not IsDBNull(dtrUsers.Item("LastName")) Then
				strLastName = dtrUsers.Item("LastName")
			Else
				strLastName = ""
			End If

			' Missing names become empty strings, so a user with no first name shows as " Smith",
			' with a leading space.
			strUserName = strFirstName & " " & strLastName
			lstParam3.Items.Add(New System.Web.UI.WebControls.ListItem(strUserName, intUserID.ToString))
		End While

		' The reader is closed before the list work continues, and before any further query could
		' use the connection.
		dtrUsers.Close()
		dtrUsers = Nothing
		objCMD.Dispose()
		objDatasource = Nothing

		lstParam3.DataBind()
		lstParam3.Items.Insert(0, New WebControls.ListItem("{ Any }", "0"))

		If intListValue <> 0 Then
			intListLoc = lstParam3.Items.IndexOf(lstParam3.Items.FindByValue(intListValue.ToString))
			If intListLoc <> -1 Then
				lstParam3.SelectedIndex = intListLoc
			End If
		End If

		Return True
	End Function

	''' <summary>
	''' Loads call statuses into lstParam5, ordered by ID. The problem-status and change-request
	''' loaders bind the same control, so whichever runs last decides its contents.
	''' </summary>
	Public Function Set_CallStatus(ByVal intListValue As Integer) As Boolean
		'Get all call status's from db and load into list
		Dim intListLoc As Integer = 0
		Dim objDatasource As New SqlDatabase(strConnect)
		strSQL = "Select CallStatusID, CallStatusTitle From tbl_CallStatus Order By CallStatusID"
		Dim DS As New DataSet
		Dim objCMD As DbCommand = objDatasource.GetSqlStringCommand(strSQL)
		objCMD.CommandTimeout = oGlobalSettings.SQLCommandTimeout
		DS = objDatasource.ExecuteDataSet(objCMD)
		lstParam5.DataSource = DS.Tables(0).DefaultView
		lstParam5.DataValueField = "CallStatusID"
		lstParam5.DataTextField = "CallStatusTitle"
		lstParam5.DataBind()
		' Inserting "Current" first and then "{ Any }", both at index 0, gives the order Any,
		' Current and then the database rows. An intListValue of 100 selects "Current". If the
		' table also has ID 100, FindByValue returns the first match, which is "Current".
		lstParam5.Items.Insert(0, New System.Web.UI.WebControls.ListItem("Current", "100"))
		lstParam5.Items.Insert(0, New System.Web.UI.WebControls.ListItem("{ Any }", "0"))
		If intListValue <> 0 Then
			intListLoc = lstParam5.Items.IndexOf(lstParam5.Items.FindByValue(intListValue.ToString))
			If intListLoc <> -1 Then
				lstParam5.SelectedIndex = intListLoc
			End If
		End If

		DS.Dispose()
		DS = Nothing
		objCMD.Dispose()

		Return True
	End Function

	''' <summary>
	''' Same layout as Set_CallStatus, with Any (0) and Current (100) ahead of the problem statuses
	''' in lstParam5.
	''' </summary>
	Public Function Set_ProblemStatus(ByVal intListValue As Integer) As Boolean
		'Get all problem status's from db and load into list
		Dim intListLoc As Integer = 0
		Dim objDatasource As New SqlDatabase(strConnect)
		strSQL = "Select ProblemStatusID, ProblemStatusTitle From tbl_ProblemStatus Order By ProblemStatusID"
		Dim DS As New DataSet
		Dim objCMD As DbCommand = objDatasource.GetSqlStringCommand(strSQL)
		objCMD.CommandTimeout = oGlobalSettings.SQLCommandTimeout
		DS = objDatasource.ExecuteDataSet(objCMD)
		lstParam5.DataSource = DS.Tables(0).DefaultView
		lstParam5.DataValueField = "ProblemStatusID"
		lstParam5.DataTextField = "ProblemStatusTitle"
		lstParam5.DataBind()
		lstParam5.Items.Insert(0, New System.Web.UI.WebControls.ListItem("Current", "100"))
		lstParam5.Items.Insert(0, New System.Web.UI.WebControls.ListItem("{ Any }", "0"))
		If intListValue <> 0 Then
			intListLoc = lstParam5.Items.IndexOf(lstParam5.Items.FindByValue(intListValue.ToString))
			If intListLoc <> -1 Then
				lstParam5.SelectedIndex = intListLoc
			End If
		End If

		DS.Dispose()
		DS = Nothing
		objCMD.Dispose()

		Return True
	End Function

	''' <summary>
	''' Same layout as Set_CallStatus, applied to change-request statuses in lstParam5.
	''' </summary>
	Public Function Set_ChangeRequestStatus(ByVal intListValue As Integer) As Boolean
		'Get all change request status's from db and load into list
		Dim intListLoc As Integer = 0
		Dim objDatasource As New SqlDatabase(strConnect)
		strSQL = "Select ChangeRequestStatusID, ChangeRequestStatusTitle From tbl_ChangeRequestStatus Order By ChangeRequestStatusID"
		Dim DS As New DataSet
		Dim objCMD As DbCommand = objDatasource.GetSqlStringCommand(strSQL)
		objCMD.CommandTimeout = oGlobalSettings.SQLCommandTimeout
		DS = objDatasource.ExecuteDataSet(objCMD)
		lstParam5.DataSource = DS.Tables(0).DefaultView
		lstParam5.DataValueField = "ChangeRequestStatusID"
		lstParam5.DataTextField = "ChangeRequestStatusTitle"
		lstParam5.DataBind()
		lstParam5.Items.Insert(0, New System.Web.UI.WebControls.ListItem("Current", "100"))
		lstParam5.Items.Insert(0, New System.Web.UI.WebControls.ListItem("{ Any }", "0"))
		If intListValue <> 0 Then
			intListLoc = lstParam5.Items.IndexOf(lstParam5.Items.FindByValue(intListValue.ToString))
			If intListLoc <> -1 Then
				lstParam5.SelectedIndex = intListLoc
			End If
		End If

		DS.Dispose()
		DS = Nothing
		objCMD.Dispose()

		Return True
	End Function

	''' <summary>
	''' Fills lstParam11 with priorities, ordered by ID, behind an "{ Any }" item worth 0.
	''' </summary>
	Public Function Set_Priority(ByVal intListValue As Integer) As Boolean
		Dim intListLoc As Integer = 0
		Dim objDatasource As New SqlDatabase(strConnect)
		strSQL = "SELECT PriorityID, PriorityDesc From tbl_Priority Order By PriorityID"
		Dim DS As New DataSet
		Dim objCMD As DbCommand = objDatasource.GetSqlStringCommand(strSQL)
		objCMD.CommandTimeout = oGlobalSettings.SQLCommandTimeout
		DS = objDatasource.ExecuteDataSet(objCMD)
		lstParam11.DataSource = DS.Tables(0).DefaultView
		lstParam11.DataValueField = "PriorityID"
		lstParam11.DataTextField = "PriorityDesc"
		lstParam11.DataBind()
		lstParam11.Items.Insert(0, New WebControls.ListItem("{ Any }", "0"))
		If intListValue <> 0 Then
			intListLoc = lstParam11.Items.IndexOf(lstParam11.Items.FindByValue(intListValue.ToString))
			If intListLoc <> -1 Then
				lstParam11.SelectedIndex = intListLoc
			End If
		End If

		DS.Dispose()
		DS = Nothing
		objCMD.Dispose()

		Return True
	End Function


	''' <summary>
	''' Fills lstParam4 with call types, ordered by title, behind an "{ Any }" item worth 0.
	''' </summary>
	Public Function Set_CallTypes(ByVal intListValue As Integer) As Boolean
		Dim intListLoc As Integer = 0
		Dim objDatasource As New SqlDatabase(strConnect)
		strSQL = "SELECT CallTypeID, CallTypeTitle From tbl_CallType Order By CallTypeTitle"
		Dim DS As New DataSet
		Dim objCMD As DbCommand = objDatasource.GetSqlStringCommand(strSQL)
		objCMD.CommandTimeout = oGlobalSettings.SQLCommandTimeout
		DS = objDatasource.ExecuteDataSet(objCMD)
		lstParam4.DataSource = DS.Tables(0).DefaultView
		lstParam4.DataValueField = "CallTypeID"
		lstParam4.DataTextField = "CallTypeTitle"
		lstParam4.DataBind()
		lstParam4.Items.Insert(0, New WebControls.ListItem("{ Any }", "0"))
		If intListValue <> 0 Then
			intListLoc = lstParam4.Items.IndexOf(lstParam4.Items.FindByValue(intListValue.ToString))
			If intListLoc <> -1 Then
				lstParam4.SelectedIndex = intListLoc
			End If
		End If

		DS.Dispose()
		DS = Nothing
		objCMD.Dispose()

		Return True
	End Function


End Class
