' Adds chart series for the reporting dashboard and prepares the SQL that feeds it. When the chart
' engine is 3, AddSeries appends JSON text to two caller-held strings. Otherwise it configures a
' DataVisualization Series. In both cases it reads point data from the page's arrChartXData and
' arrChartYData lists, and per-series settings from xmlChartSettings through GetColour,
' GetBoolean, GetFont and GetValue. The JSON strings are passed ByRef and extended on each call,
' and the first call opens the array, so a multi-series chart comes from calling AddSeries once
' per series with the same two strings. QueryCheck flags query text containing data-changing
' keywords, GetQueryParameters runs a parameters query into a DataSet, and ReplaceQueryParameters
' copies one row of such a DataSet into the [QPARAMn] tokens of a string.
Imports Microsoft.VisualBasic
Imports System.Linq
Imports System.Web.Mvc
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI
Imports AlreRen.belroLor.Library
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.OleDb
Imports Microsoft.Exchange.WebServices.Data
Imports System.Web.Services.Protocols
Imports System.Data
Imports System.Management
Imports System.Xml
Imports System.Data.SqlClient
Imports Ionic.Zip


Partial Class reporting_dashboard
    Inherits System.Web.UI.Page

#Region "Variables and Objects"

#End Region


#Region "Methods"

#Region "Series Methods"

    ''' <summary>
    ''' Adds one Y column as a series. For engine 3, oSeries is not touched: JSON is appended to
    ''' strChartSeriesData, and to strChartSeriesStyles when a colour is set, so both must carry the
    ''' text from earlier calls. intSeriesID selects a 1-based entry in arrChartYData, and
    ''' intYColumn is a 1-based column index. Every loop reads the first intNumChartData items of
    ''' the shared X and Y lists, so each list needs at least that many.
    ''' </summary>
    Public Sub AddSeries(intChartEngine As Integer,
                         intSeriesID As Integer,
                         ByRef oSeries As Series,
                         strChartType As String,
                         ByRef strChartSeriesData As String,
                         ByRef strChartSeriesStyles As String,
                         blnCustomColumns As Boolean,
                         objResultsDataSet As DataSet,
                         intYColumn As Integer,
                         intNumRows As Integer,
                         intNumChartData As Integer,
                         intSeriesColourID As Integer,
                         ColumnsNodes As XmlNodeList)


        Dim intChartDataItem As Integer = 0

        ' Only the value 3 takes the JSON path. Every other value builds a DataVisualization
        ' series.
        If intChartEngine = 3 Then
            'ChartJS
            Select Case strChartType.ToUpper
                ' Bar and column share one layout. The first series opens the outer array with
                ' "[", later ones are joined with ", ", and the array is never closed here. For a
                ' column named Sales with Jan=5 and Feb=7, the first call appends
                ' [{"legendEntry":"true", "label":"Sales", "data":{"x":["Jan", "Feb"], "y":[5,
                ' 7]}}.
                Case "COLUMN", "BAR" 'Cartesian
                    ' Without custom columns the label is the dataset's column name, otherwise
                    ' GetColumnName supplies it from ColumnsNodes. The name is JavaScript-string
                    ' encoded so quotes or backslashes stay inside the JSON string.
                    If blnCustomColumns = False Then
                        strChartSeriesData &= If(strChartSeriesData <> "", ", ", "[") &
                            "{""legendEntry"":""true"", ""label"":""" & System.Web.HttpUtility.JavaScriptStringEncode(objResultsDataSet.Tables(0).Columns(intYColumn - 1).ColumnName) & """"
                    Else
                        strChartSeriesData &= If(strChartSeriesData <> "", ", ", "[") &
                            "{""legendEntry"":""true"", ""label"":""" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(GetColumnName(intYColumn, intNumRows, ColumnsNodes))) & """"
                    End If

                    ' A colour ID of 0 or less adds no style entry. The colour is read from
                    ' SeriesN under /Chart/SeriesProperties, where N is the colour ID rather than
                    ' the series ID, and it is used for both fill and stroke.
                    If intSeriesColourID > 0 Then
                        strChartSeriesStyles &= If(strChartSeriesStyles <> "", ", ", "[") &
                            "{""fill"":""" & ColorTranslator.ToHtml(GetColour(xmlChartSettings, "/Chart/SeriesProperties/Series" & intSeriesColourID.ToString, "ChartColor")) & """, " &
                            """opacity"":""1.0"", " &
                            """stroke-width"":""0.1"", " &
                            """stroke"":""" & ColorTranslator.ToHtml(GetColour(xmlChartSettings, "/Chart/SeriesProperties/Series" & intSeriesColourID.ToString, "ChartColor")) & """" & "}"
                    End If

                    'get the labels
                    intChartDataItem = 0
                    ' The first label opens "data" and the "x" array, the last one closes the
                    ' array, and the others are joined with ", ". With one point the first branch
                    ' closes the array itself, because index 0 is tested before the last-item
                    ' branch.
                    Do Until intChartDataItem > intNumChartData - 1
                        If intChartDataItem = 0 Then
                            strChartSeriesData &= ", ""data"":{""x"":[""" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(arrChartXData(intChartDataItem))) & Chr(34) & If(intNumChartData = 1, "]", "")
                        ElseIf intChartDataItem = intNumChartData - 1 Then
                            strChartSeriesData &= ", """ & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(arrChartXData(intChartDataItem))) & Chr(34) & "]"
                        Else
                            strChartSeriesData &= ", """ & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(arrChartXData(intChartDataItem))) & Chr(34)
                        End If
                        intChartDataItem += 1
                    Loop

                    'get the data
                    intChartDataItem = 0
                    ' The Y loop follows the same first, middle and last pattern. Index
                    ' intSeriesID - 1 picks this series' list, so series IDs start at 1.
                    Do Until intChartDataItem > intNumChartData - 1
                        If intChartDataItem = 0 Then
                            ' Y values are concatenated as they are, not encoded or quoted, so
                            ' they appear as bare JSON values. The closing "]}}" ends the y array,
                            ' the data object and the series object.
                            strChartSeriesData &= ", ""y"":[" & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem) & If(intNumChartData = 1, "]}}", "")
                        ElseIf intChartDataItem = intNumChartData - 1 Then
                            strChartSeriesData &= ", " & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem) & "]}}"
                        Else
                            strChartSeriesData &= ", " & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem)
                        End If
                        intChartDataItem += 1
                    Loop

                ' Pie and donut output skips the "[" and ", " joining used by the Cartesian cases.
                ' Each call appends one complete {"Series":[{...}]} object, and the colour goes
                ' into that series as "chartcolor" instead of into strChartSeriesStyles.
                Case "PIE", "DONUT"
                    If blnCustomColumns = False Then
                        ' In this layout the series name goes into "xaxis" and "yaxis" is left
                        ' empty.
                        strChartSeriesData &= "{""Series"":[{""yaxis"":"""", ""xaxis"":""" & System.Web.HttpUtility.JavaScriptStringEncode(objResultsDataSet.Tables(0).Columns(intYColumn - 1).ColumnName) & """"
                    Else
                        strChartSeriesData &= "{""Series"":[{""yaxis"":"""", ""xaxis"":""" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(GetColumnName(intYColumn, intNumRows, ColumnsNodes))) & """"
                    End If

                    If intSeriesColourID > 0 Then
                        strChartSeriesData &= ", ""chartcolor"":""" & ColorTranslator.ToHtml(GetColour(xmlChartSettings, "/Chart/SeriesProperties/Series" & intSeriesColourID.ToString, "ChartColor")) & """"
                    End If

                    'get the data
                    intChartDataItem = 0
                    ' Each point becomes a label and data pair. For Jan=5 and Feb=7 this appends
                    ' "data":[{"label":"Jan", "data":5}, {"label":"Feb", "data":7}]}]}. The tail
                    ' closes the points array, the series object, the Series array and the outer
                    ' object.
                    Do Until intChartDataItem > intNumChartData - 1
                        If intChartDataItem = 0 Then
                            strChartSeriesData &= ", ""data"":[{""label"":""" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(arrChartXData(intChartDataItem))) & Chr(34) & ", " & Chr(34) & "data" & Chr(34) & ":" & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem) & "}" & If(intNumChartData = 1, "]}]}", "")
                        ElseIf intChartDataItem = intNumChartData - 1 Then
                            strChartSeriesData &= ", {""label"":""" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(arrChartXData(intChartDataItem))) & Chr(34) & ", " & Chr(34) & "data" & Chr(34) & ":" & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem) & "}]}]}"
                        Else
                            strChartSeriesData &= ", {""label"":""" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(arrChartXData(intChartDataItem))) & Chr(34) & ", " & Chr(34) & "data" & Chr(34) & ":" & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem) & "}"
                        End If
                        intChartDataItem += 1
                    Loop

                ' Line and scatter match bar and column, except that the y array closes only the
                ' data object with "]}". That leaves the series object open for the markers entry
                ' appended after the loops.
                Case "LINE", "SCATTER" 'Cartesian
                    If blnCustomColumns = False Then
                        strChartSeriesData &= If(strChartSeriesData <> "", ", ", "[") &
                            "{""legendEntry"":""true"", ""label"":""" & System.Web.HttpUtility.JavaScriptStringEncode(objResultsDataSet.Tables(0).Columns(intYColumn - 1).ColumnName) & """"
                    Else
                        strChartSeriesData &= If(strChartSeriesData <> "", ", ", "[") &
                            "{""legendEntry"":""true"", ""label"":""" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(GetColumnName(intYColumn, intNumRows, ColumnsNodes))) & """"
                    End If

                    If intSeriesColourID > 0 Then
                        strChartSeriesStyles &= If(strChartSeriesStyles <> "", ", ", "[") &
                            "{""fill"":""" & ColorTranslator.ToHtml(GetColour(xmlChartSettings, "/Chart/SeriesProperties/Series" & intSeriesColourID.ToString, "ChartColor")) & """, " &
                            """opacity"":""1.0"", " &
                            """stroke-width"":""0.1"", " &
                            """stroke"":""" & ColorTranslator.ToHtml(GetColour(xmlChartSettings, "/Chart/SeriesProperties/Series" & intSeriesColourID.ToString, "ChartColor")) & """" & "}"
                    End If

                    'get the labels
                    intChartDataItem = 0
                    Do Until intChartDataItem > intNumChartData - 1
                        If intChartDataItem = 0 Then
                            strChartSeriesData &= ", ""data"":{""x"":[""" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(arrChartXData(intChartDataItem))) & Chr(34) & If(intNumChartData = 1, "]", "")
                        ElseIf intChartDataItem = intNumChartData - 1 Then
                            strChartSeriesData &= ", """ & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(arrChartXData(intChartDataItem))) & Chr(34) & "]"
                        Else
                            strChartSeriesData &= ", """ & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(arrChartXData(intChartDataItem))) & Chr(34)
                        End If
                        intChartDataItem += 1
                    Loop

                    'get the data
                    intChartDataItem = 0
                    Do Until intChartDataItem > intNumChartData - 1
                        If intChartDataItem = 0 Then
                            strChartSeriesData &= ", ""y"":[" & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem) & If(intNumChartData = 1, "]}", "")
                        ElseIf intChartDataItem = intNumChartData - 1 Then
                            strChartSeriesData &= ", " & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem) & "]}"
                        Else
                            strChartSeriesData &= ", " & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem)
                        End If
                        intChartDataItem += 1
                    Loop

                    ' This closing brace ends the series object that the y loop left open.
                    strChartSeriesData &= ", ""markers"":{""visible"":""true""}}"

                ' Area uses the line layout plus a "fitType" of "spline" in the opening object.
                Case "AREA" 'Cartesian
                    If blnCustomColumns = False Then
                        strChartSeriesData &= If(strChartSeriesData <> "", ", ", "[") &
                            "{""legendEntry"":""true"", ""fitType"":""spline"", ""label"":""" & System.Web.HttpUtility.JavaScriptStringEncode(objResultsDataSet.Tables(0).Columns(intYColumn - 1).ColumnName) & """"
                    Else
                        strChartSeriesData &= If(strChartSeriesData <> "", ", ", "[") &
                            "{""legendEntry"":""true"", ""fitType"":""spline"", ""label"":""" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(GetColumnName(intYColumn, intNumRows, ColumnsNodes))) & """"
                    End If

                    If intSeriesColourID > 0 Then
                        strChartSeriesStyles &= If(strChartSeriesStyles <> "", ", ", "[") &
                            "{""fill"":""" & ColorTranslator.ToHtml(GetColour(xmlChartSettings, "/Chart/SeriesProperties/Series" & intSeriesColourID.ToString, "ChartColor")) & """, " &
                            """opacity"":""1.0"", " &
                            """stroke-width"":""0.1"", " &
                            """stroke"":""" & ColorTranslator.ToHtml(GetColour(xmlChartSettings, "/Chart/SeriesProperties/Series" & intSeriesColourID.ToString, "ChartColor")) & """" & "}"
                    End If

                    'get the labels
                    intChartDataItem = 0
                    Do Until intChartDataItem > intNumChartData - 1
                        If intChartDataItem = 0 Then
                            strChartSeriesData &= ", ""data"":{""x"":[""" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(arrChartXData(intChartDataItem))) & Chr(34) & If(intNumChartData = 1, "]", "")
                        ElseIf intChartDataItem = intNumChartData - 1 Then
                            strChartSeriesData &= ", """ & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(arrChartXData(intChartDataItem))) & Chr(34) & "]"
                        Else
                            strChartSeriesData &= ", """ & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(arrChartXData(intChartDataItem))) & Chr(34)
                        End If
                        intChartDataItem += 1
                    Loop

                    'get the data
                    intChartDataItem = 0
                    Do Until intChartDataItem > intNumChartData - 1
                        If intChartDataItem = 0 Then
                            strChartSeriesData &= ", ""y"":[" & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem) & If(intNumChartData = 1, "]}", "")
                        ElseIf intChartDataItem = intNumChartData - 1 Then
                            strChartSeriesData &= ", " & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem) & "]}"
                        Else
                            strChartSeriesData &= ", " & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem)
                        End If
                        intChartDataItem += 1
                    Loop

                    strChartSeriesData &= ", ""markers"":{""visible"":""true""}}"

                ' A sparkline has no X labels. Its "data" is a flat array of this series' Y
                ' values, for example "data":[5, 7], and the series object is closed after the
                ' loop.
                Case "SPARKLINE" 'row

                    If blnCustomColumns = False Then
                        strChartSeriesData &= If(strChartSeriesData <> "", ", ", "[") &
                            "{""legendEntry"":""true"", ""label"":""" & System.Web.HttpUtility.JavaScriptStringEncode(objResultsDataSet.Tables(0).Columns(intYColumn - 1).ColumnName) & """"
                    Else
                        strChartSeriesData &= If(strChartSeriesData <> "", ", ", "[") &
                            "{""legendEntry"":""true"", ""label"":""" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(GetColumnName(intYColumn, intNumRows, ColumnsNodes))) & """"
                    End If

                    If intSeriesColourID > 0 Then
                        strChartSeriesStyles &= If(strChartSeriesStyles <> "", ", ", "[") &
                            "{""fill"":""" & ColorTranslator.ToHtml(GetColour(xmlChartSettings, "/Chart/SeriesProperties/Series" & intSeriesColourID.ToString, "ChartColor")) & """, " &
                            """opacity"":""1.0"", " &
                            """stroke-width"":""0.1"", " &
                            """stroke"":""" & ColorTranslator.ToHtml(GetColour(xmlChartSettings, "/Chart/SeriesProperties/Series" & intSeriesColourID.ToString, "ChartColor")) & """" & "}"
                    End If

                    'get the labels
                    intChartDataItem = 0
                    Do Until intChartDataItem > intNumChartData - 1
                        If intChartDataItem = 0 Then
                            strChartSeriesData &= ", ""data"":[" & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem) & If(intNumChartData = 1, "]", "")
                        ElseIf intChartDataItem = intNumChartData - 1 Then
                            strChartSeriesData &= ", " & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem) & "]"
                        Else
                            strChartSeriesData &= ", " & CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem)
                        End If
                        intChartDataItem += 1
                    Loop

                    strChartSeriesData &= "}"

            End Select

        Else
            'System.Web.UI.DataVisualization.Charting (Microsoft)
            oSeries.Name = "Series_" & intSeriesID.ToString

            ' Label visibility, font and label colour come from SeriesN, where N is the series ID.
            ' Missing settings give False, Arial 10 bold and white, which are the fallbacks of
            ' GetBoolean, GetFont and GetColour.
            oSeries.IsValueShownAsLabel = GetBoolean(xmlChartSettings, "/Chart/SeriesProperties/Series" & intSeriesID.ToString, "IsValueShownAsLabel")

            oSeries.Font = GetFont(xmlChartSettings, "/Chart/SeriesProperties/Series" & intSeriesID.ToString, "Font")
            oSeries.LabelForeColor = GetColour(xmlChartSettings, "/Chart/SeriesProperties/Series" & intSeriesID.ToString, "LabelForeColor")

            ' Only bar, column, pie, line and funnel are mapped. Every other name, including
            ' DONUT, AREA, SCATTER and SPARKLINE, is drawn as a bar.
            Select Case strChartType.ToUpper
                Case "BAR"
                    oSeries.ChartType = DataVisualization.Charting.SeriesChartType.Bar
                Case "COLUMN"
                    oSeries.ChartType = DataVisualization.Charting.SeriesChartType.Column
                Case "PIE"
                    oSeries.ChartType = DataVisualization.Charting.SeriesChartType.Pie
                Case "LINE"
                    oSeries.ChartType = DataVisualization.Charting.SeriesChartType.Line
                Case "FUNNEL"
                    oSeries.ChartType = DataVisualization.Charting.SeriesChartType.Funnel
                    ' Funnel custom properties come from the first FunnelProperties element
                    ' anywhere in the settings, because the name has no "/". Type 0 returns the
                    ' attribute text as it is, or an empty string when the attribute is missing.
                    oSeries("FunnelStyle") = GetValue(xmlChartSettings, "FunnelProperties", "FunnelStyle", 0)
                    oSeries("FunnelLabelStyle") = GetValue(xmlChartSettings, "FunnelProperties", "FunnelLabelStyle", 0)
                    oSeries("FunnelOutsideLabelPlacement") = GetValue(xmlChartSettings, "FunnelProperties", "FunnelOutsideLabelPlacement", 0)
                    oSeries("FunnelPointGap") = GetValue(xmlChartSettings, "FunnelProperties", "FunnelPointGap", 0)
                    oSeries("FunnelMinPointHeight") = GetValue(xmlChartSettings, "FunnelProperties", "FunnelMinPointHeight", 0)
                    oSeries("Funnel3DRotationAngle") = GetValue(xmlChartSettings, "FunnelProperties", "Funnel3DRotationAngle", 0)
                    oSeries("Funnel3DDrawingStyle") = GetValue(xmlChartSettings, "FunnelProperties", "Funnel3DDrawingStyle", 0)
                Case Else
                    oSeries.ChartType = DataVisualization.Charting.SeriesChartType.Bar
            End Select

            ' This replaces the "Series_N" name set above. The final name is the column name, or
            ' the GetColumnName result when custom columns are used.
            If blnCustomColumns = False Then
                oSeries.Name = objResultsDataSet.Tables(0).Columns(intYColumn - 1).ColumnName
            Else
                oSeries.Name = GetColumnName(intYColumn, intNumRows, ColumnsNodes)
            End If

            ' As in the JSON path, the colour comes from the colour ID, not the series ID. With no
            ' ID the series keeps its default colour.
            If intSeriesColourID > 0 Then
                oSeries.Color = GetColour(xmlChartSettings, "/Chart/SeriesProperties/Series" & intSeriesColourID.ToString, "ChartColor")
            End If

            oSeries.XAxisType = DataVisualization.Charting.AxisType.Primary


            'Addes the real data. The X Values are on every series, but the additional rows are for the different series.
            intChartDataItem = 0
            ' Every series takes its X values from the same arrChartXData list and pairs them by
            ' index with its own Y list. Point i of each series therefore shares X value i.
            Do Until intChartDataItem > intNumChartData - 1
                oSeries.Points.AddXY(arrChartXData(intChartDataItem), CType(arrChartYData(intSeriesID - 1), ArrayList).Item(intChartDataItem))
                intChartDataItem += 1
            Loop

        End If

    End Sub

    Public Sub AddJSONSeries(intSeriesID As Integer,
                         blnCustomColumns As Boolean,
                         objResultsDataSet As DataSet,
                         intYColumn As Integer,
                         intNumRows As Integer,
                         intNumChartData As Integer)

    End Sub

#End Region

#Region "Query Methods"

    ''' <summary>
    ''' Returns True when the query is blacklisted, so True means the query was flagged and False
    ''' means it passed. Each keyword is matched case-insensitively anywhere in the text and must be
    ''' followed by a space.
    ''' </summary>
    Public Function QueryCheck(ByVal strQuery As String) As Boolean

        Dim blnQueryBlacklisted As Boolean = False 'Validates if an instruction is blacklisted without implementing a whitelist at the user interface level.

        'First Check
        'Check for the most dangerous SQL manipulation methods.
        strQuery = System.Text.RegularExpressions.Regex.Replace(If(strQuery, ""), "\s", " ")
        ' Whitespace was first turned into spaces, so a keyword followed by a tab or a line break
        ' is still found. The test is a substring search, so text such as "LastUpdate " also sets
        ' the flag. A Nothing query is checked as an empty string and returns False.
        If InStr(strQuery, "DELETE ", CompareMethod.Text) Then blnQueryBlacklisted = True
        If InStr(strQuery, "UPDATE ", CompareMethod.Text) Then blnQueryBlacklisted = True
        If InStr(strQuery, "INSERT ", CompareMethod.Text) Then blnQueryBlacklisted = True
        If InStr(strQuery, "APPEND ", CompareMethod.Text) Then blnQueryBlacklisted = True
        If InStr(strQuery, "ALTER ", CompareMethod.Text) Then blnQueryBlacklisted = True
        If InStr(strQuery, "CREATE ", CompareMethod.Text) Then blnQueryBlacklisted = True
        If InStr(strQuery, "DROP ", CompareMethod.Text) Then blnQueryBlacklisted = True
        If InStr(strQuery, "TRUNCATE ", CompareMethod.Text) Then blnQueryBlacklisted = True
        If InStr(strQuery, "EXEC ", CompareMethod.Text) Then blnQueryBlacklisted = True
        If InStr(strQuery, "EXECUTE ", CompareMethod.Text) Then blnQueryBlacklisted = True

        'There is still work to do if someone manages to insert a query using a parameter. 
        'Further work on restricting queries to SELECT only can be implemente later, 
        'to avoid limiting the functionality of the product.

        'Return whether the query can be used at this time.
        Return blnQueryBlacklisted
    End Function

    ''' <summary>
    ''' Runs strParametersQuery as a plain SQL text command against the strConnect database and
    ''' returns its result tables in a DataSet. The command timeout comes from
    ''' oGlobalSettings.SQLCommandTimeout.
    ''' </summary>
    Public Function GetQueryParameters(ByVal strParametersQuery As String) As DataSet

        Dim objDatabase As SqlDatabase
        Dim objCommand As System.Data.Common.DbCommand
        Dim objQueryParameters As DataSet

        'Set up the ADO.NET objects required for returning the data.
        objDatabase = New SqlDatabase(strConnect)
        ' This empty DataSet is replaced by the one ExecuteDataSet returns.
        objQueryParameters = New DataSet
        objCommand = objDatabase.GetSqlStringCommand(strParametersQuery)
        objCommand.CommandTimeout = oGlobalSettings.SQLCommandTimeout

        'Execute the command. 
        objQueryParameters = objDatabase.ExecuteDataSet(objCommand)
        objCommand.Dispose()

        Return objQueryParameters

    End Function


    ''' <summary>
    ''' Column i of row intQueryItem fills the token [QPARAMi+1], so the first column replaces
    ''' [QPARAM1]. The row index is zero-based and must exist in Tables(0), or reading the row
    ''' throws. When blnAvailableParametersQuery is False, the source string is returned unchanged.
    ''' </summary>
    Public Function ReplaceQueryParameters(ByVal blnAvailableParametersQuery As Boolean, ByVal objQueryParameters As DataSet, ByVal intQueryItem As Integer, ByVal strSourceString As String, Optional ByVal blnSQL As Boolean = False) As String
        'This function replaces all instances of [QPARAM#] with the value returned by a parameters query, and assigns this to the chart query.
        'In a query (blnSQL) the value's quotes are doubled, as [FREETEXT1]'s are, so it stays inside the query's quoted text.

        Dim intParam As Integer = 0
        Dim strParam As String = String.Empty
        Dim strParamValue As String = String.Empty

        'Assign the initial source string.
        strParamValue = strSourceString

        'Check if the query parameters have been defined. If so, update them.
        If blnAvailableParametersQuery = True Then
            'Replace each parameter with the value returned from the results.
            For intParam = 0 To objQueryParameters.Tables(0).Columns.Count - 1
                'If the parameter value is not DB null, then assign it to the value.
                If Not IsDBNull(objQueryParameters.Tables(0).Rows(intQueryItem).Item(intParam)) Then
                    ' The closing bracket is part of the token, so [QPARAM1] never matches inside
                    ' [QPARAM10]. A DBNull column is skipped, and its token stays in the text.
                    strParam = "[QPARAM" & (intParam + 1).ToString & "]"
                    strParamValue = objQueryParameters.Tables(0).Rows(intQueryItem).Item(intParam)
                    ' For example, O'Neil becomes O''Neil, so a value placed between single quotes
                    ' in a query does not end the quoted text early.
                    If blnSQL Then strParamValue = Replace(strParamValue, "'", "''")
                    ' Text comparison makes the token case-insensitive, so [qparam2] is replaced
                    ' too, and the default count replaces every occurrence. For a row ("North",
                    ' 5), "WHERE Region='[QPARAM1]' AND Id=[QPARAM2]" becomes "WHERE
                    ' Region='North' AND Id=5".
                    strSourceString = Replace(strSourceString, strParam, strParamValue, 1, , CompareMethod.Text)
                End If
            Next
        End If

        'Return the value.
        Return strSourceString

    End Function

#End Region

#End Region

End Class
