' Builds the server-side HTML tables that show dashboard report results: a main results table,
' nested sub-report tables, and optional totals rows and columns. Add_Report_Table renders the
' first DataTable of a DataSet and fills the page-level chart lists with an X series and up to ten
' Y series; it also resets the shared row counter intNumData and sets blnNoRecords when there are
' no rows. GetSubReport then walks that finished table, runs one parameterised query per row
' through BindSubReportValue, and inserts each non-empty result, built by Add_SubReport_Table, as
' a new row directly beneath its parent. SetTotals runs last on a completed table, reading cell
' text back to sum numbers, and asks DisplayColumnTotal which footer cells should show a sum.
' Get_AggregateQueries and GetColumnName read values out of the report XML for callers.
Imports Microsoft.VisualBasic
Imports AlreRen.belroLor.Library

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Xml

Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports MailBee
Imports MailBee.Mime
Imports MailBee.Global
Imports MailBee.SmtpMail

' This is a partial class
Partial Public Class reporting_dashboard
    Inherits System.Web.UI.Page

    ' used to store chart information

    '**************************************************************************************************************
    '**************************************************************************************************************
    Public Function Add_Report_Table(ByVal objResultsDataSet As DataSet, ByRef intNumRows As Integer, _
                                     ByVal intNumColumns As Integer, ByVal id As String, ByVal blnTabularData As Boolean, _
                                     ByVal TableAttributes As XmlAttributeCollection, _
                                     ByVal intXCol As Integer, ByVal aryYCols() As Integer, ByVal intChartWidth As Integer, _
                                     ByVal intChartHeight As Integer, ByVal intPiePerimeter As Integer) As HtmlTable
        ' Renders rows 1 to intNumRows of Tables(0), mapping one-based loop counters to zero-based
        ' DataSet indexes, so intNumRows and intNumColumns must not exceed the table's row and
        ' column counts. Row 0 of the returned table is always the heading row, which GetSubReport
        ' relies on when it starts reading data at index 1.
        Dim intCol, intRow As Integer
        Dim intChart As Integer = 0
        Dim objCustomHTMLTable As New HtmlTable
        Dim objCustomHTMLRow As HtmlTableRow
        Dim objCustomHTMLCell As HtmlTableCell
        Dim blnDisplayHeading As Boolean = True
        Dim strCellData As String = String.Empty
        Dim strTableWidth As String
        Dim objAttribute As XmlAttribute

        ' intNumData counts every data row rendered; Add_SubReport_Table keeps adding to it, so
        ' after sub-reports it holds main and sub-report rows together.
        intNumData = 0

        ' The chart lists are shared page state, so they are emptied here to keep one report's
        ' series from mixing with the previous one's.
        arrChartXData.Clear()
        arrChartYData.Clear()

        ' create array lists for chart data
        For intChart = 1 To 10
            ' Ten Y lists are created, indexed 0 to 9 to match the loop over aryYCols below, so
            ' aryYCols must hold at least ten entries.
            Dim arrChartDataList As New ArrayList
            arrChartYData.Add(arrChartDataList)
        Next

        ' Only a numeric width attribute replaces this default: width="600" is used as is, while
        ' width="80%" fails IsNumeric and leaves "100%".
        strTableWidth = "100%"

        ' parse xml node for attributes
        If blnDisplayHeading Then
            ' blnDisplayHeading is never changed in this method, so the heading row is always
            ' built; attributes are read only when blnTabularData is True and a collection was
            ' passed.
            If (blnTabularData And Not IsNothing(TableAttributes)) Then
                For Each objAttribute In TableAttributes
                    ' String.Compare with no options is case-sensitive, so an attribute spelled
                    ' "Width" is ignored.
                    If (String.Compare(objAttribute.Name, "width") = 0) Then
                        If IsNumeric(objAttribute.InnerXml.ToString) Then
                            strTableWidth = objAttribute.InnerXml.ToString
                        End If
                    End If
                Next
            End If

            ' The id suffix keeps several result tables on one page apart; GetSubReport later
            ' builds sub-report IDs from the TableID it is given.
            objCustomHTMLTable.ID = "tblResults_" & id
            objCustomHTMLTable.Border = 1
            objCustomHTMLTable.CellSpacing = 0
            objCustomHTMLTable.CellPadding = 2
            objCustomHTMLTable.Attributes.Add("class", "datagrid")
            objCustomHTMLTable.Attributes.Add("style", "border-collapse:collapse;")
            objCustomHTMLTable.Width = strTableWidth

            ' place column names in first row
            objCustomHTMLRow = New HtmlTableRow

            For intCol = 1 To intNumColumns
                objCustomHTMLCell = New HtmlTableCell
                objCustomHTMLCell.Align = "left"
                objCustomHTMLCell.VAlign = "top"
                objCustomHTMLCell.Attributes.Add("class", "datagridHeader")
                ' Heading text comes straight from the DataSet column names.
                objCustomHTMLCell.InnerHtml = objResultsDataSet.Tables(0).Columns(intCol - 1).ColumnName
                objCustomHTMLRow.Cells.Add(objCustomHTMLCell)
            Next

            objCustomHTMLTable.Rows.Add(objCustomHTMLRow)
        End If

        ' main report loop
        If intNumRows = 0 Then
            ' blnNoRecords is read by SetTotals, which then builds one spanning footer cell
            ' instead of per-column totals.
            blnNoRecords = True

            ' place blank items in table
            objCustomHTMLRow = New HtmlTableRow

            objCustomHTMLCell = New HtmlTableCell
            objCustomHTMLCell.Align = "left"
            objCustomHTMLCell.VAlign = "top"
            ' Spanning every column lets the message fill the row; GetSubReport skips this row
            ' because it has fewer cells than intNumColumns.
            objCustomHTMLCell.ColSpan = intNumColumns
            objCustomHTMLCell.InnerHtml = "<span class=""norecords"">No records to display</span>"
            objCustomHTMLRow.Cells.Add(objCustomHTMLCell)

            objCustomHTMLTable.Rows.Add(objCustomHTMLRow)
        End If

        ' place data in table
        For intRow = 1 To intNumRows
            strCellData = ""
            intNumData = intNumData + 1
            objCustomHTMLRow = New HtmlTableRow

            ' Every data row calls the client-side cmdSelect handler when clicked.
            objCustomHTMLRow.Attributes.Add("onclick", "cmdSelect(this);")

            ' Integer division detects odd rows: row 3 gives 3\2=1, 1*2=2, not 3, so it gets
            ' datagridRow; row 4 gives 4, so it gets datagridAltRow, and the first data row always
            ' uses datagridRow.
            If ((intRow \ 2) * 2 <> intRow) Then
                objCustomHTMLRow.Attributes.Add("class", "datagridRow")
            Else
                objCustomHTMLRow.Attributes.Add("class", "datagridAltRow")
            End If

            For intCol = 1 To intNumColumns
                objCustomHTMLCell = New HtmlTableCell
                objCustomHTMLCell.Align = "left"
                objCustomHTMLCell.VAlign = "top"

                ' Resetting per cell means a DBNull value leaves the cell empty and adds "" to any
                ' chart list rather than the previous cell's text, so each series keeps one entry
                ' per row.
                strCellData = ""
                If Not IsDBNull(objResultsDataSet.Tables(0).Rows(intRow - 1).Item(intCol - 1)) Then
                    ' Relies on implicit conversion of the cell object to String.
                    strCellData = objResultsDataSet.Tables(0).Rows(intRow - 1).Item(intCol - 1)
                    ' The result goes into InnerHtml, so any markup left in it renders as
                    ' HTML, save script tags, neutralised as the generic and CRM dashboards do.
                    strCellData = RemoveUnwantedTags(strCellData)

                    objCustomHTMLCell.InnerHtml = ClientUtils.CheckForScript(strCellData)
                End If

                objCustomHTMLRow.Cells.Add(objCustomHTMLCell)

                ' check if this column was selected to be an X axis parameter
                If intXCol <> -1 Then
                    If intCol = intXCol Then
                        ' intXCol is one-based and -1 disables the X series; the value stored is
                        ' the text after RemoveUnwantedTags but before CheckForScript.
                        arrChartXData.Add(strCellData)
                    End If
                End If

                ' check if this column was selected to be an Y axis parameter
                For intChart = 0 To 9
                    ' Each of the ten Y slots is one-based or -1 for unused, and several slots may
                    ' name the same column; values are appended in row order, so entry k of each Y
                    ' list lines up with entry k of the X list.
                    If aryYCols(intChart) <> -1 Then
                        If intCol = aryYCols(intChart) Then

                            Dim arrChartYDataList As ArrayList

                            arrChartYDataList = arrChartYData(intChart)
                            arrChartYDataList.Add(strCellData)

                        End If
                    End If
                Next
            Next

            objCustomHTMLTable.Rows.Add(objCustomHTMLRow)
        Next

        Return objCustomHTMLTable
    End Function
    '**************************************************************************************************************
    '**************************************************************************************************************
    Public Function Add_SubReport_Table(ByVal objResultsDataSet As DataSet, ByRef intNumRows As Integer, ByVal intNumColumns As Integer, _
                                        ByVal id As String, ByVal blnTabularData As Boolean, ByVal TableAttributes As XmlAttributeCollection, ByRef IndentWidth As Integer) As HtmlTable
        ' Builds one nested table for a sub-report in the same layout as the main table but with
        ' sub-report CSS classes, and hands its indent width back through the ByRef IndentWidth.
        Dim intCol, intRow As Integer
        Dim objCustomHTMLTable As New HtmlTable
        Dim objCustomHTMLRow As HtmlTableRow
        Dim objCustomHTMLCell As HtmlTableCell
        ' 24 is the indent returned through IndentWidth unless an indentwidth attribute overrides
        ' it.
        Dim intIndentWidth As Integer = 24
        Dim strTableWidth As String

        ' parse xml node for attributes
        Dim strCellData As String
        Dim strTableMsg As String
        Dim blnDisplayHeading As Boolean = True
        Dim objAttribute As XmlAttribute

        strTableWidth = "100%"

        ' parse xml node for attributes
        If (blnTabularData And Not IsNothing(TableAttributes)) Then
            For Each objAttribute In TableAttributes
                If (String.Compare(objAttribute.Name, "indentwidth") = 0) Then
                    ' CInt raises an exception for non-numeric text; when called from GetSubReport
                    ' this lands in its Catch and ends the sub-report pass with an error message.
                    intIndentWidth = CInt(objAttribute.InnerXml.ToString)
                End If

                If (String.Compare(objAttribute.Name, "width") = 0) Then
                    ' Unlike the main table, any width text is accepted here, so both "600" and
                    ' "80%" are used.
                    strTableWidth = objAttribute.InnerXml.ToString
                End If

                If (String.Compare(objAttribute.Name, "displayheading") = 0) Then
                    ' Only "false", in any letter case, hides the heading; any other value,
                    ' including an empty one, gives 1, which CBool turns into True.
                    blnDisplayHeading = CBool(If(objAttribute.InnerText.ToLower = "false", 0, 1))
                End If
            Next
        End If

        ' Called from GetSubReport, id is TableID & "_" & row index, e.g. "rpt_3", giving
        ' "tblSubResults_rpt_3".
        objCustomHTMLTable.ID = "tblSubResults_" & id
        objCustomHTMLTable.Border = 1
        objCustomHTMLTable.CellSpacing = 0
        objCustomHTMLTable.CellPadding = 2
        objCustomHTMLTable.Attributes.Add("class", "datagridSubReport")
        objCustomHTMLTable.Attributes.Add("style", "border-collapse:collapse;")
        objCustomHTMLTable.Width = strTableWidth

        ' setup table for display
        ' place column names in first row
        objCustomHTMLRow = New HtmlTableRow

        For intCol = 1 To intNumColumns
            objCustomHTMLCell = New HtmlTableCell
            objCustomHTMLCell.Align = "left"
            objCustomHTMLCell.VAlign = "top"
            objCustomHTMLCell.Attributes.Add("class", "datagridSubReportHeader")
            objCustomHTMLCell.InnerHtml = objResultsDataSet.Tables(0).Columns(intCol - 1).ColumnName
            objCustomHTMLRow.Cells.Add(objCustomHTMLCell)
        Next
        ' The heading row is always added and only hidden, so data rows stay at index 1 onward
        ' whatever displayheading says.
        objCustomHTMLRow.Visible = blnDisplayHeading
        objCustomHTMLTable.Rows.Add(objCustomHTMLRow)

        ' main report loop
        If intNumRows = 0 Then
            objCustomHTMLRow = New HtmlTableRow
            objCustomHTMLCell = New HtmlTableCell
            objCustomHTMLCell.Align = "left"
            objCustomHTMLCell.VAlign = "top"
            objCustomHTMLCell.ColSpan = intNumColumns
            objCustomHTMLCell.InnerHtml = "<span class=""norecords"">No records to display</span>"
            objCustomHTMLRow.Cells.Add(objCustomHTMLCell)
            objCustomHTMLTable.Rows.Add(objCustomHTMLRow)
        End If

        ' place data in table
        strTableMsg = String.Empty
        ' Sub-report rows add to intNumData but feed no chart lists.
        For intRow = 1 To intNumRows
            intNumData = intNumData + 1

            objCustomHTMLRow = New HtmlTableRow
            objCustomHTMLRow.Attributes.Add("onclick", "cmdSelect(this);")
            If ((intRow \ 2) * 2 <> intRow) Then
                objCustomHTMLRow.Attributes.Add("class", "datagridSubReportRow")
            Else
                objCustomHTMLRow.Attributes.Add("class", "datagridSubReportAltRow")
            End If

            For intCol = 1 To intNumColumns
                objCustomHTMLCell = New HtmlTableCell
                objCustomHTMLCell.Align = "left"
                objCustomHTMLCell.VAlign = "top"

                If Not IsDBNull(objResultsDataSet.Tables(0).Rows(intRow - 1).Item(intCol - 1)) Then
                    strCellData = objResultsDataSet.Tables(0).Rows(intRow - 1).Item(intCol - 1)
                    strCellData = RemoveUnwantedTags(strCellData)
                    objCustomHTMLCell.InnerHtml = ClientUtils.CheckForScript(strCellData)
                End If

                objCustomHTMLRow.Cells.Add(objCustomHTMLCell)
            Next

            objCustomHTMLTable.Rows.Add(objCustomHTMLRow)
        Next

        ' set indentation width
        IndentWidth = intIndentWidth

        Return objCustomHTMLTable
    End Function
    '**************************************************************************************************************
    '**************************************************************************************************************
    Public Function GetSubReport(ByVal intNumRows As Integer, ByVal intNumColumns As Integer, _
                                 ByVal SubReportNodes As XmlNodeList, ByRef objCustomHTMLTable As HtmlTable, _
                                 ByVal TableID As String, ByVal IndentWidth As Integer, ByRef SysMsg As String) As Boolean
        ' Adds a sub-report under each data row of a table built by Add_Report_Table, where row 0
        ' is the heading. It returns True unless an exception is caught, in which case it returns
        ' False and SysMsg carries an HTML error text.
        Dim objXmlNode As XmlNode
        Dim objReportData As DataSet
        Dim intRow, intQCol, intRCol As Integer
        Dim strQuery As String = String.Empty
        Dim strReportQuery As String = String.Empty
        Dim blnExpandDisplay As Boolean = False
        Dim objAttributes As XmlAttributeCollection = Nothing
        Dim blnDisplayHeading As Boolean = False
        Dim blnCustomColumns As Boolean = False
        Dim ColumnsNodes As XmlNodeList = Nothing
        Dim objCustomHTMLCell As HtmlTableCell

        ' Assigning to the function name sets the return value, which stays True unless the Catch
        ' below runs.
        GetSubReport = True

        ' take apart query xml
        For Each objXmlNode In SubReportNodes
            ' Child names are matched case-sensitively. The Table node's text decides
            ' blnDisplayHeading, which is passed to Add_SubReport_Table as blnTabularData, so
            ' unless it reads TRUE the Table node's attributes are ignored and the sub-report uses
            ' its defaults.
            If String.Compare(objXmlNode.Name, "Table") = 0 Then
                If objXmlNode.InnerText.ToUpper = "TRUE" Then
                    blnDisplayHeading = True
                End If

                objAttributes = objXmlNode.Attributes
            End If

            If String.Compare(objXmlNode.Name, "ExpandDisplay") = 0 Then
                If objXmlNode.InnerText.ToUpper = "TRUE" Then
                    blnExpandDisplay = True
                End If
            End If

            If String.Compare(objXmlNode.Name, "Query") = 0 Then
                strReportQuery = objXmlNode.InnerText
            End If

            If String.Compare(objXmlNode.Name, "Columns") = 0 Then
                ' These child nodes are passed to SetColumns for each sub-report table.
                ColumnsNodes = objXmlNode.ChildNodes
                blnCustomColumns = True
            End If
        Next

        ' get sub report for each row in report and add new row to main report
        If strReportQuery <> "" Then
            ' Without a non-empty Query node nothing runs and the function returns True with the
            ' table unchanged.
            Dim oDatabase As New SqlDatabase(strConnect)
            Dim oDbCommand As DbCommand

            objReportData = New DataSet
            objReportData.Clear()

            Try
                If intNumRows > 0 Then
                    intRow = 1
                    Do While intRow <= intNumRows
                        strQuery = ""
                        Dim arrSubReportValues As New ArrayList
                        ' Rows with fewer cells than intNumColumns are skipped; this covers the
                        ' single-cell "No records" row and, for tables with more than one column,
                        ' the single-cell rows inserted below.
                        If objCustomHTMLTable.Rows(intRow).Cells.Count >= intNumColumns Then
                            ' set up sub report query
                            strQuery = strReportQuery
                            For intRCol = 1 To intNumColumns
                                Try
                                    ' Token [DATAn] binds the content of cell index n, so cell 0,
                                    ' which is later replaced by the toggle image, is never bound.
                                    ' The value is the cell's InnerHtml, i.e. the text after
                                    ' RemoveUnwantedTags and CheckForScript rather than the raw
                                    ' data.
                                    Dim strValue As String = objCustomHTMLTable.Rows(intRow).Cells(intRCol).InnerHtml
                                    ' Any exception while reading a cell blanks strQuery, and
                                    ' binding into an empty string stays empty, so that row gets
                                    ' no sub-report.
                                    strQuery = BindSubReportValue(strQuery, "[DATA" & intRCol.ToString & "]", "@DATA" & intRCol.ToString)
                                    arrSubReportValues.Add(strValue)
                                Catch ex As Exception
                                    strQuery = ""
                                End Try
                            Next
                        End If

                        If strQuery <> "" Then
                            oDbCommand = oDatabase.GetSqlStringCommand(strQuery)
                            oDbCommand.CommandTimeout = oGlobalSettings.SQLCommandTimeout

                            For intQCol = 1 To arrSubReportValues.Count
                                ' Parameter k is @DATAk with value arrSubReportValues(k-1),
                                ' matching the names BindSubReportValue wrote into the query;
                                ' every value is sent as a string.
                                oDatabase.AddInParameter(oDbCommand, "@DATA" & intQCol.ToString, DbType.String, CStr(arrSubReportValues(intQCol - 1)))
                            Next

                            ' A fresh DataSet is returned for each row, so no results carry over
                            ' between rows.
                            objReportData = oDatabase.ExecuteDataSet(oDbCommand)
                            ' check if rows were returned
                            If objReportData.Tables(0).Rows.Count > 0 Then

                                ' build sub report table and insert into main report
                                Dim objCustomSRHTMLTable As New HtmlTable
                                Dim intSRNumCols, intSRNumRows As Integer
                                Dim strSRID As String = String.Empty
                                intSRNumCols = objReportData.Tables(0).Columns.Count
                                intSRNumRows = objReportData.Tables(0).Rows.Count
                                ' intRow is the row's current index in the growing table, not its
                                ' original number: once a sub-report row has been inserted under
                                ' row 1, the second original data row sits at index 3.
                                strSRID = TableID & "_" & intRow.ToString

                                ' IndentWidth is passed ByRef, so after the first sub-report it
                                ' holds that sub-report's indent (24 or the indentwidth
                                ' attribute), and the value is used for the div padding below.
                                objCustomSRHTMLTable = Add_SubReport_Table(objReportData, intSRNumRows, intSRNumCols, strSRID, blnDisplayHeading, objAttributes, IndentWidth)

                                ' set the columns
                                SetColumns(intSRNumRows, intSRNumCols, False, blnCustomColumns, ColumnsNodes, objCustomSRHTMLTable)

                                Dim objSRCustomHTMLRow As HtmlTableRow = New HtmlTableRow
                                objCustomHTMLCell = New HtmlTableCell()
                                objCustomHTMLCell.Align = "left"
                                objCustomHTMLCell.VAlign = "middle"
                                ' Spanning the parent's column count lets the nested table sit
                                ' under the whole parent row.
                                objCustomHTMLCell.ColSpan = intNumColumns

                                Dim objReportCell As New HtmlGenericControl()
                                objReportCell.TagName = "DIV"
                                ' The div ID wraps the sub-table ID, e.g.
                                ' "divSReport_tblSubResults_rpt_3".
                                objReportCell.ID = "divSReport_" & objCustomSRHTMLTable.ID

                                ' if indent width set, set the case to it in the div
                                If IndentWidth > 0 Then
                                    ' An indent of 40 gives "padding: 0 0 0 40px;", shifting the
                                    ' nested table right of the parent's columns.
                                    objReportCell.Attributes.Add("style", "position: relative; padding: 0 0 0 " & IndentWidth.ToString & "px;")
                                Else
                                    objReportCell.Attributes.Add("style", "position: relative; padding: 0 0 0 24px;")
                                End If

                                objReportCell.Controls.Add(objCustomSRHTMLTable)
                                objCustomHTMLCell.Controls.Add(objReportCell)

                                ' place it before the main table row
                                If blnExpandDisplay Then
                                    ' 5.0.2017.0312 - need to grab the parent element
                                    objCustomHTMLTable.Rows(intRow).Cells(0).Align = "center"
                                    ' The parent row's first cell loses its data and gets a toggle
                                    ' image whose cmdToggleSubReport call receives the page
                                    ' ClientID, its separator and the sub-table ID; the last
                                    ' argument is 0 when the sub-report starts expanded and 1 when
                                    ' it starts collapsed.
                                    objCustomHTMLTable.Rows(intRow).Cells(0).InnerHtml = "<img src=""images/bullet1t.png"" hspace=""3"" vspace=""0"" border=""0"" alt="""" title=""click to collapse"" onclick=""cmdToggleSubReport(this, '" & Me.ClientID & Me.ClientIDSeparator & objCustomSRHTMLTable.ID & "', 0);"" />"
                                Else
                                    ' 5.0.2017.0312 - need to grab the parent element
                                    objCustomHTMLTable.Rows(intRow).Cells(0).Align = "center"
                                    objCustomHTMLTable.Rows(intRow).Cells(0).InnerHtml = "<img src=""images/bullet1f.png"" hspace=""3"" vspace=""0"" border=""0"" alt="""" title=""click to expand"" onclick=""cmdToggleSubReport(this, '" & Me.ClientID & Me.ClientIDSeparator & objCustomSRHTMLTable.ID & "', 1);"" />"

                                    ' A collapsed sub-report starts hidden on the client until the
                                    ' toggle image is clicked.
                                    objCustomSRHTMLTable.Attributes.Add("style", "display: none;")
                                End If

                                ' Inserting at intRow + 1 puts the sub-report directly under its
                                ' parent row.
                                objCustomHTMLTable.Rows.Insert(intRow + 1, objSRCustomHTMLRow)
                                objCustomHTMLTable.Rows(intRow + 1).Cells.Add(objCustomHTMLCell)

                                ' increment counter so that the loop doesn't break
                                intNumRows = intNumRows + 1
                            End If
                        End If

                        ' Because intNumRows was also raised by one, the loop still reaches the
                        ' last original row: with 3 data rows and a sub-report after row 1, the
                        ' originals move to indexes 1, 3 and 4 and the limit becomes 4.
                        intRow = intRow + 1
                    Loop
                End If

            Catch ex As Exception
                ' Any exception stops the whole pass; sub-report rows inserted before the failure
                ' stay in the table.
                GetSubReport = False
                SysMsg = "An error occured while running the report.<br /><br />" & _
                         "Source: " & ex.Source & "<br />" & _
                         "Message: " & ex.Message & "<br />" & _
                         "Stack Track: " & ex.StackTrace & "<br />"
            End Try
        End If
    End Function
    '**************************************************************************************************************
    '**************************************************************************************************************
    Private Function BindSubReportValue(ByVal strQuery As String, ByVal strToken As String, ByVal strParameter As String) As String
        ' Replaces every case-insensitive occurrence of strToken with a parameter name in one
        ' left-to-right scan, tracking whether the scan is inside a single-quoted literal by
        ' toggling on each quote. Outside a literal "id = [DATA1]" becomes "id = @DATA1"; inside
        ' one, "LIKE '%[DATA1]%'" becomes "LIKE '%' + @DATA1 + '%'", closing and reopening the
        ' literal around a concatenation.
        Dim objBuilder As New System.Text.StringBuilder
        Dim blnInLiteral As Boolean = False
        Dim intPos As Integer = 0

        Do While intPos < strQuery.Length
            ' The length check keeps String.Compare in range near the end; because the token
            ' includes the closing bracket, "[DATA1]" does not match inside "[DATA10]".
            If intPos + strToken.Length <= strQuery.Length AndAlso _
               String.Compare(strQuery, intPos, strToken, 0, strToken.Length, StringComparison.OrdinalIgnoreCase) = 0 Then
                If blnInLiteral Then
                    objBuilder.Append("' + " & strParameter & " + '")
                Else
                    objBuilder.Append(strParameter)
                End If
                intPos = intPos + strToken.Length
            Else
                ' A doubled quote inside a literal toggles twice, so an escaped quote leaves the
                ' literal state as it was.
                If strQuery(intPos) = "'"c Then blnInLiteral = Not blnInLiteral
                objBuilder.Append(strQuery(intPos))
                intPos = intPos + 1
            End If
        Loop

        Return objBuilder.ToString
    End Function
    '**************************************************************************************************************
    '**************************************************************************************************************
    Public Function DisplayColumnTotal(ByVal intColumn As Integer, ByVal blnCustomColumns As Boolean, ByVal ColumnsNodes As XmlNodeList) As Boolean
        ' Returns True when a custom column node for this one-based column has total="TRUE", in
        ' any letter case; without custom columns it always returns False.
        Dim blnRetVal As Boolean = False
        Dim intColumnID As Integer = 0
        Dim objNode As XmlNode
        Dim objAttributes As XmlAttributeCollection
        Dim objAttrib As XmlAttribute

        If blnCustomColumns Then
            For Each objNode In ColumnsNodes
                objAttributes = objNode.Attributes
                For Each objAttrib In objAttributes
                    If String.Compare(objAttrib.Name, "id") = 0 Then
                        ' Attributes are read in document order and intColumnID carries over
                        ' between nodes, so the total test uses the id seen most recently: <Column
                        ' id="3" total="true"> marks column 3, while a node whose total comes
                        ' before its id is tested against the previous id.
                        If IsNumeric(objAttrib.InnerText) Then intColumnID = CInt(objAttrib.InnerText)
                    End If

                    If String.Compare(objAttrib.Name, "total") = 0 Then
                        If objAttrib.InnerText.ToUpper = "TRUE" Then
                            If intColumnID = intColumn Then blnRetVal = True
                        End If
                    End If
                Next
            Next
        Else
            blnRetVal = False
        End If

        Return blnRetVal
    End Function
    '**************************************************************************************************************
    '**************************************************************************************************************
    Public Function Get_AggregateQueries(ByVal AggregateQueryNodes As XmlNodeList) As Hashtable
        ' Maps consecutive Integer keys from 0 to each non-empty node text, so nodes "A", "", "B"
        ' give {0: "A", 1: "B"} and the keys stay gapless.
        Dim intQueryCount As Integer = 0
        Dim objXmlNode As XmlNode
        Dim objQueriesHashTable As New Hashtable

        objQueriesHashTable.Clear()
        intQueryCount = 0

        ' create hash table containing the aggregate queries
        For Each objXmlNode In AggregateQueryNodes
            If objXmlNode.InnerText <> "" Then
                objQueriesHashTable.Add(intQueryCount, objXmlNode.InnerText)
                intQueryCount = intQueryCount + 1
            End If
        Next

        Return objQueriesHashTable
    End Function
    '**************************************************************************************************************
    '**************************************************************************************************************
    Public Function GetColumnName(ByVal intColumnID As Integer, ByVal intNumRows As Integer, ByVal ColumnsNodes As XmlNodeList) As String
        ' Returns the text of the last column node whose id attribute equals intColumnID, or ""
        ' when none matches.
        Dim strColumnHeading As String = String.Empty
        Dim strColumnName As String = String.Empty
        Dim objColumnNode As XmlNode
        Dim AttribCollection As XmlAttributeCollection
        Dim objAttribute As XmlAttribute

        ' get the column heading for the totals columns
        For Each objColumnNode In ColumnsNodes
            If objColumnNode.InnerText <> "" Then
                ' A node with empty text keeps the previous node's name in strColumnName, so a
                ' match on such a node returns that earlier name.
                strColumnName = objColumnNode.InnerText
            End If

            AttribCollection = objColumnNode.Attributes

            For Each objAttribute In AttribCollection
                If String.Compare(objAttribute.Name, "id") = 0 Then
                    ' The comparison is on strings, so id="3" matches column 3 but id="03" does
                    ' not.
                    If objAttribute.InnerXml.ToUpper = intColumnID.ToString Then
                        strColumnHeading = strColumnName
                    End If
                End If
            Next
        Next

        Return strColumnHeading
    End Function
    '**************************************************************************************************************
    '**************************************************************************************************************
    Public Sub SetTotals(ByVal blnTotalsRow As Boolean, ByVal blnTotalsColumn As Boolean, ByVal strTotalsRowHeading As String, ByVal strTotalsColumnHeading As String, _
                         ByVal blnCustomColumns As Boolean, ByVal ColumnsNodes As XmlNodeList, ByRef objCustomHTMLTable As HtmlTable)
        ' Works on an already-built table, reading cell text back to add an optional totals column
        ' on the right and an optional totals row at the bottom; the table must have at least one
        ' row.
        Dim intNumColumns As Integer = 0
        Dim intNumRows As Integer = 0
        Dim dblColTotal As Double = 0
        Dim objCustomHTMLRow As HtmlTableRow
        Dim objCustomHTMLCell As HtmlTableCell
        Dim strCellData As String = String.Empty
        Dim intRow, intCol As Integer
        Dim intTotalsColumn As Integer = 0

        ' get number of original columns
        intNumRows = objCustomHTMLTable.Rows.Count
        ' The column count is taken from the last row, so every row is treated as having that
        ' row's cell count.
        intNumColumns = objCustomHTMLTable.Rows(intNumRows - 1).Cells.Count

        ' set column total
        If blnTotalsColumn Then
            ' For each row, visible numeric cells are summed across and the sum is appended as a
            ' new last cell; row 1 is the heading row and gets the column heading instead.
            For intRow = 1 To intNumRows
                dblColTotal = 0

                For intCol = 1 To intNumColumns
                    strCellData = ""

                    If intRow > 0 Then
                        If objCustomHTMLTable.Rows(intRow - 1).Cells(intCol - 1).Visible Then
                            ' intTotalsColumn records the first visible column seen, e.g. 2 when
                            ' SetColumns hid column 1; the totals row label goes there later, and
                            ' it stays 0 when there is no totals column.
                            If intTotalsColumn = 0 Then intTotalsColumn = intCol

                            strCellData = objCustomHTMLTable.Rows(intRow - 1).Cells(intCol - 1).InnerText
                            ' Text is reduced to plain text before IsNumeric, so only cells
                            ' holding a bare number count toward the sum.
                            strCellData = oUtils1.HTMLToPlainText(strCellData)

                            If IsNumeric(strCellData) Then dblColTotal = dblColTotal + CDbl(strCellData)
                        End If
                    End If
                Next

                objCustomHTMLCell = New HtmlTableCell
                objCustomHTMLCell.Attributes.Add("class", "datagridFooter")
                objCustomHTMLCell.Align = "left"
                objCustomHTMLCell.VAlign = "top"

                If intRow = 1 Then
                    If strTotalsColumnHeading <> "" Then
                        objCustomHTMLCell.InnerText = strTotalsColumnHeading
                    Else
                        objCustomHTMLCell.InnerText = "Total"
                    End If
                Else
                    ' The style 0 becomes the format string "0", so the row sum shows as a whole
                    ' number, e.g. 12.6 as 13.
                    objCustomHTMLCell.InnerText = Format(dblColTotal, 0).ToString
                End If

                ' Inserting at -1 adds the cell after all existing cells in the row.
                objCustomHTMLTable.Rows(intRow - 1).Cells.Insert(-1, objCustomHTMLCell)
            Next
        End If

        ' set row total
        If blnTotalsRow Then
            Dim blnHasDecimalPlace As Boolean

            objCustomHTMLRow = New HtmlTableRow

            ' With no records the footer is one blank cell spanning the widest row, e.g. 6 when
            ' the heading has 5 cells plus a totals column.
            If blnNoRecords Then
                Dim intCols As Integer = 1

                ' get largest number of columns from rows added above
                For intRow = 1 To intNumRows
                    If intCols < objCustomHTMLTable.Rows(intRow - 1).Cells.Count Then intCols = objCustomHTMLTable.Rows(intRow - 1).Cells.Count
                Next

                objCustomHTMLCell = New HtmlTableCell
                objCustomHTMLCell.Attributes.Add("class", "datagridFooter")
                objCustomHTMLCell.Align = "left"
                objCustomHTMLCell.VAlign = "top"
                ' ColSpan is set only above 1, since a single cell needs no span.
                If intCols > 1 Then objCustomHTMLCell.ColSpan = intCols
                objCustomHTMLCell.InnerHtml = "&nbsp;"

                objCustomHTMLRow.Cells.Add(objCustomHTMLCell)
            Else
                ' Each footer cell copies the heading cell's alignment and visibility, so columns
                ' hidden by SetColumns stay hidden in the footer.
                For intCol = 1 To intNumColumns
                    objCustomHTMLCell = New HtmlTableCell
                    objCustomHTMLCell.Attributes.Add("class", "datagridFooter")
                    objCustomHTMLCell.VAlign = "top"
                    objCustomHTMLCell.Align = objCustomHTMLTable.Rows(0).Cells(intCol - 1).Align
                    objCustomHTMLCell.Visible = objCustomHTMLTable.Rows(0).Cells(intCol - 1).Visible

                    dblColTotal = 0
                    ' Every row is scanned, including the heading row, whose non-numeric text is
                    ' skipped by IsNumeric.
                    For intRow = 1 To intNumRows
                        strCellData = objCustomHTMLTable.Rows(intRow - 1).Cells(intCol - 1).InnerText
                        strCellData = oUtils1.HTMLToPlainText(strCellData)

                        If IsNumeric(strCellData) Then
                            ' determine if number has a decimal place
                            If Not blnHasDecimalPlace Then If strCellData.IndexOf(".") <> -1 Then blnHasDecimalPlace = True

                            dblColTotal = dblColTotal + CDbl(strCellData)
                        End If
                    Next
                    '*********************************************************************************

                    '*********************************************************************************
                    If DisplayColumnTotal(intCol, blnCustomColumns, ColumnsNodes) Then
                        ' FormatNumber rounds to 2 or 0 decimals and formats the number using the
                        ' current regional settings.
                        If blnHasDecimalPlace Then
                            objCustomHTMLCell.InnerHtml = FormatNumber(dblColTotal, 2).ToString
                        Else
                            objCustomHTMLCell.InnerHtml = FormatNumber(dblColTotal, 0).ToString
                        End If
                    ElseIf Not blnCustomColumns Then
                        ' Without custom columns every column is totalled, but a total that rounds
                        ' to -1 under CInt, e.g. -1.2, is shown blank.
                        If CInt(dblColTotal) = -1 Then
                            objCustomHTMLCell.InnerHtml = "&nbsp;"
                        Else
                            If blnHasDecimalPlace Then
                                objCustomHTMLCell.InnerHtml = FormatNumber(dblColTotal, 2).ToString
                            Else
                                objCustomHTMLCell.InnerHtml = FormatNumber(dblColTotal, 0).ToString
                            End If
                        End If
                    Else
                        ' With custom columns, columns not marked total="TRUE" get a blank footer.
                        objCustomHTMLCell.InnerHtml = "&nbsp;"
                    End If

                    ' The label overwrites whatever total the first visible column got; when there
                    ' is no totals column intTotalsColumn is 0, no column matches, and no label is
                    ' written.
                    If intCol = intTotalsColumn Then
                        If strTotalsRowHeading <> "" Then
                            objCustomHTMLCell.InnerHtml = strTotalsRowHeading
                        Else
                            objCustomHTMLCell.InnerHtml = "Total"
                        End If
                    End If

                    objCustomHTMLRow.Cells.Add(objCustomHTMLCell)
                Next

                ' An extra blank cell under the totals column keeps the footer row as wide as the
                ' data rows.
                If blnTotalsColumn Then
                    objCustomHTMLCell = New HtmlTableCell
                    objCustomHTMLCell.Attributes.Add("class", "datagridFooter")
                    objCustomHTMLCell.Align = "right"
                    objCustomHTMLCell.VAlign = "top"
                    objCustomHTMLCell.InnerHtml = "&nbsp;"
                    objCustomHTMLRow.Cells.Add(objCustomHTMLCell)
                End If
            End If

            ' The totals row is always appended after every existing row, including any sub-report
            ' rows.
            objCustomHTMLTable.Rows.Add(objCustomHTMLRow)
        End If
    End Sub
End Class
