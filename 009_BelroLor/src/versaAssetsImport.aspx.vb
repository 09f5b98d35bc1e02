' Imports a spreadsheet of assets into the asset tables over several postbacks of one page. The
' first request creates a GUID folder name. A preview postback saves the uploaded .xls or .xlsx
' file under upload\<GUID> and reads the chosen worksheet through the ACE OLE DB provider into
' dsExcel. It then fills the sheet grid, a column-to-field mapping grid and the import option
' lists. An import postback reloads the saved file and reads the column-to-field list posted in
' hdnMappingFields; it can match each row to an existing asset by AssetID or SerialNumber, copies
' each mapped cell into a VersaAssetDetails object through SetPropertyValue, and saves it.
' Name-to-ID helpers resolve manufacturer, status, sold-to, supplier and warranty names, and three
' of them insert names they cannot find unless the run is test-only.
Imports System.Web.UI
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports AlreRen.belroLor.Library
Imports System.Collections.Generic
Imports versaChatLibrary
Imports System.Web
Imports System.IO

Public Class versaAssetsImport
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Import error text; MSExcelImport copies it into hdnSysMsg before it leaves early.
    ''' </summary>
    Private strImportMessage As String = String.Empty
    ''' <summary>
    ''' Worksheet rows filled by LoadExcel. Mappings and MSExcelImport need LoadExcel to have filled
    ''' it earlier in the same request, while SetUsing copes with it being empty.
    ''' </summary>
    Private dsExcel As New DataSet
    ''' <summary>
    ''' Destination field names loaded by Mappings and bound into each mapping row's drop-down by
    ''' MappingRowDataBound, so it has to be filled before gvMapping binds.
    ''' </summary>
    Private oAssetFieldNamesDataSet As New DataSet
    ''' <summary>
    ''' Supplies the database DSN and the temp folder that Page_Load reads.
    ''' </summary>
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Set from GlobalSettings at the start of every Page_Load, before any method here opens a
    ''' database connection.
    ''' </summary>
    Private _strConnectionString As String = ""
    ''' <summary>
    ''' Overwritten from txtSheetName each time LoadExcel runs, so the default only holds until
    ''' then.
    ''' </summary>
    Private _strMSExcelSheetName As String = "Sheet1"
    ''' <summary>
    ''' Bare file name. Page_Load prefixes the temp folder once per request; this works because each
    ''' new page instance starts again with the bare name.
    ''' </summary>
    Private _strDebugLogFileName As String = "versaAssetsImport_Log.txt"
    Private _strMSExcelFilename As String = String.Empty
    ''' <summary>
    ''' Indexed by each mapping row's RowNum (0 to 200 here). MappingRowDataBound preselects the
    ''' drop-down item whose text matches the entry at that index.
    ''' </summary>
    Private aryMappingDestination(200) As String
    ''' <summary>
    ''' The folder upload\&lt;GUID&gt; for this page, set in Page_Load from hdnUpdateGUID and used
    ''' by UploadExcel as the save location.
    ''' </summary>
    Private strUploadDirectory As String = String.Empty

    ''' <summary>
    ''' Every request sets the connection string and log path first. On a first visit the only extra
    ''' step is creating the GUID, while postbacks act on the hdnPreview and hdnDoImport flags. If
    ''' both flags are 1 in one postback, the preview runs first and the import second.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set DB connection #
        _strConnectionString = oGlobalSettings.VersaAssetsDSN
        _strDebugLogFileName = oGlobalSettings.TempFolder & "\" & _strDebugLogFileName

        If Not Page.IsPostBack Then
            ' The GUID is kept in a hidden field so every later postback from this page resolves
            ' the same upload folder; a fresh visit gets a new, empty folder.
            hdnUpdateGUID.Value = System.Guid.NewGuid().ToString()
            strUploadDirectory = System.Web.HttpContext.Current.Server.MapPath("upload\" & hdnUpdateGUID.Value)
        Else
            strUploadDirectory = System.Web.HttpContext.Current.Server.MapPath("upload\" & hdnUpdateGUID.Value)

            ' IsNumeric is checked before CInt, so an empty or non-numeric flag is ignored instead
            ' of throwing.
            If IsNumeric(hdnPreview.Value) Then
                If CInt(hdnPreview.Value) = 1 Then
                    ' UploadExcel returns an empty string when no file was posted or the file was
                    ' refused, and in that case nothing is loaded.
                    _strMSExcelFilename = UploadExcel()
                    If _strMSExcelFilename <> "" Then
                        ' Page reload Actions
                        LoadExcel(_strMSExcelFilename)
                    End If

                End If
            End If

            If IsNumeric(hdnDoImport.Value) Then
                If CInt(hdnDoImport.Value) = 1 Then
                    ' The import uses the path that the preview postback saved in hdnExcelFilename
                    ' rather than a new upload.
                    _strMSExcelFilename = hdnExcelFilename.Value
                    MSExcelImport()
                End If
            End If
        End If
        'clear automatic property
        hdnDoImport.Value = ""
        ' Both flags are emptied on every request, so a later postback only acts if the page posts
        ' them as 1 again.
        hdnPreview.Value = ""

        ' Runs on every request so the list shows the files present in the mappings folder now.
        Call DisplayMappingFiles()

        ' Evaluates the data-binding expressions of the whole page, including any grid given a
        ' DataSource earlier in this request.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Saves only the first posted file and returns its full server path, or an empty string. The
    ''' same value goes into hdnExcelFilename so the import postback can find the file.
    ''' </summary>
    Public Function UploadExcel() As String
        Dim strFileNameOnly As String
        Dim intLen As Integer
        Dim intStartPos As Integer
        Dim strFullName As String = String.Empty

        If Request.Files.Count > 0 Then
            Dim file As HttpPostedFile = Request.Files(0)
            strFullName = file.FileName
            intLen = Len(strFullName)
            ' Keeps what follows the last backslash. For C:\data\assets.xlsx, InStrRev gives 8 and
            ' Mid takes 11 characters from position 9, leaving assets.xlsx; with no backslash,
            ' InStrRev gives 0 and Mid keeps the whole name. Path.GetFileName then drops any
            ' remaining directory part.
            intStartPos = InStrRev(strFullName, "\")
            strFileNameOnly = Path.GetFileName(Mid(strFullName, intStartPos + 1, intLen - intStartPos))

            strFullName = Me.strUploadDirectory & "\" & strFileNameOnly
            ' The file is saved only if the combined path resolves inside the upload folder and
            ' ends in .xls or .xlsx in any letter case; anything else yields an empty path and
            ' writes nothing.
            If IsWithinUploadFolder(strFullName) AndAlso (Path.GetExtension(strFullName).ToLower() = ".xls" OrElse Path.GetExtension(strFullName).ToLower() = ".xlsx") Then
                ' The GUID folder is created on the first upload, since Page_Load only computes
                ' its path.
                If Not Directory.Exists(Me.strUploadDirectory) Then
                    Directory.CreateDirectory(Me.strUploadDirectory)
                End If

                file.SaveAs(strFullName)
            Else
                strFullName = ""
            End If
        Else
            strFullName = ""
        End If

        hdnExcelFilename.Value = strFullName

        Return strFullName
    End Function

    ''' <summary>
    ''' Resolves both paths with Path.GetFullPath, which collapses '..' segments, then tests the
    ''' candidate as a case-insensitive prefix of the upload root. Null or empty input, or any
    ''' exception while resolving, gives False.
    ''' </summary>
    Private Function IsWithinUploadFolder(ByVal strPath As String) As Boolean
        If String.IsNullOrEmpty(strPath) Then
            Return False
        End If
        Try
            Dim strRoot As String = Path.GetFullPath(System.Web.HttpContext.Current.Server.MapPath("upload"))
            If Not strRoot.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                strRoot = strRoot & Path.DirectorySeparatorChar
            End If
            Return Path.GetFullPath(strPath).StartsWith(strRoot, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

#Region "MSExcel Importing"
    ''' <summary>
    ''' Reads the named worksheet of strExcelFile into dsExcel and, when the sheet has at least one
    ''' data row, rebuilds the sheet grid and the mapping grid. Passing initialise as False keeps
    ''' the option lists and the user's selections as posted, which is what MSExcelImport does. Any
    ''' failure is reported in hdnSysMsg rather than thrown.
    ''' </summary>
    Public Sub LoadExcel(ByVal strExcelFile As String, Optional initialise As Boolean = True)
        Dim oExcelOLEDBConnection As System.Data.OleDb.OleDbConnection

        Try

            ' Decide which OLEDB connection method on file extension
            Dim oConnectionBuilder As New System.Data.OleDb.OleDbConnectionStringBuilder()
            oConnectionBuilder.Provider = "Microsoft.ACE.OLEDB.12.0"
            oConnectionBuilder.DataSource = strExcelFile
            ' The extension picks the driver format: .xlsx in any case uses Excel 12.0 Xml, and
            ' every other extension uses Excel 8.0. A path with no dot makes Substring throw,
            ' which ends in the Catch below. HDR=YES takes the first sheet row as column names,
            ' and IMEX=1 reads mixed-type columns as text.
            If strExcelFile.Substring(strExcelFile.LastIndexOf(".")).ToLower = ".xlsx" Then
                oConnectionBuilder("Extended Properties") = "Excel 12.0 Xml;HDR=YES;IMEX=1;"
            Else
                oConnectionBuilder("Extended Properties") = "Excel 8.0;HDR=YES;IMEX=1;"
            End If
            oExcelOLEDBConnection = New System.Data.OleDb.OleDbConnection(oConnectionBuilder.ConnectionString)

            Me._strMSExcelSheetName = txtSheetName.Value

            Dim strExcelQuery As String = String.Empty
            ' Stripping ']' keeps the name from closing the bracketed identifier, and the '$'
            ' suffix addresses a worksheet: a sheet name of Sheet1 gives SELECT * FROM [Sheet1$].
            strExcelQuery = "SELECT * FROM [" & Replace(Me._strMSExcelSheetName, "]", "") & "$]"

            Dim oDataAdapter As New System.Data.OleDb.OleDbDataAdapter(strExcelQuery, oExcelOLEDBConnection)

            ' Clear drops rows left from an earlier load in this request, so Fill does not append
            ' to them.
            dsExcel.Clear()
            oDataAdapter.Fill(dsExcel)
            Dim intRows As Integer = dsExcel.Tables(0).Rows.Count
            oExcelOLEDBConnection.Close()

            ' An empty sheet leaves the grids and lists unchanged and does not enable btnImport.
            If intRows > 0 Then
                gvExcelSheet.DataSource = dsExcel.Tables(0)
                gvExcelSheet.DataBind()

                ' The mapping grid is rebuilt on every load, including the reload during import,
                ' so it still shows after that postback.
                Mappings()

                If initialise = True Then
                    SetImportAs()
                    SetLookupVia()
                    SetUsing()
                End If

                btnImport.Disabled = False
            End If
        Catch er As Exception
            ' The \n pairs are ordinary characters in a VB string and reach hdnSysMsg unconverted.
            hdnSysMsg.Value = "An error has occurred during loading of Excel file." & "\n\nSource: " & er.Source & "\nMessage: " & er.Message
        End Try
    End Sub

    ''' <summary>
    ''' Styles the header cells, and makes each data row call the client function CmdRecordClick
    ''' with an empty second argument when clicked.
    ''' </summary>
    Protected Sub ExcelRowDataBound(ByVal sender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvExcelSheet.RowDataBound
        Dim intCtr As Integer = 0

        If objArgs.Row.RowType = DataControlRowType.Header Then

            For intCtr = 0 To objArgs.Row.Cells.Count - 1
                objArgs.Row.Cells(intCtr).CssClass = "datagridHeader"
            Next

        ElseIf objArgs.Row.RowType = DataControlRowType.DataRow Then
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this, '');"
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Runs strQuery as plain SQL text, binds the first result table to the list box, and can put a
    ''' '{ Select Below }' item with value 0 at the top. It then selects the item whose value
    ''' matches intListValue; a value of 0, or one not in the list, leaves the selection as bound.
    ''' The result is always True.
    ''' </summary>
    Public Function Set_ListBox(ByVal oListControl As WebControls.ListBox, ByVal strQuery As String, ByVal strValueField As String, ByVal strTextField As String, ByVal blnSelectBelow As Boolean, ByVal intListValue As Integer) As Boolean
        Dim x As Integer = 0
        Dim SQLDb As New SqlDatabase(_strConnectionString)
        Dim oDataSet As DataSet = New DataSet

        oDataSet = SQLDb.ExecuteDataSet(CommandType.Text, strQuery)

        oListControl.DataSource = oDataSet.Tables(0).DefaultView
        oListControl.DataValueField = strValueField ' "AssetTypeID"
        oListControl.DataTextField = strTextField  ' "AssetType"
        oListControl.DataBind()
        If blnSelectBelow Then
            ' The extra item is inserted after DataBind because binding replaces the item
            ' collection.
            oListControl.Items.Insert(0, New ListItem("{ Select Below }", "0"))
        End If

        If Not 0 = intListValue Then
            ' FindByValue returns Nothing when no item matches, and IndexOf then gives -1, which
            ' the next check skips.
            x = oListControl.Items.IndexOf(oListControl.Items.FindByValue(intListValue.ToString))
            If Not -1 = x Then
                oListControl.SelectedIndex = x
            End If
        End If
        oDataSet.Dispose()
        oDataSet = Nothing
        Return True
    End Function
    ''' <summary>
    ''' "Auto Detect" has value 0, which MSExcelImport reads as auto-detect mode. Types with a null
    ''' or zero ID are left out. The list is cleared before the items are added.
    ''' </summary>
    Public Function SetImportAs() As Boolean
        Dim dReader As SqlClient.SqlDataReader
        Dim SQLDb As New SqlDatabase(_strConnectionString)
        Dim strSQL As String = String.Empty

        Dim intAssetTypeID As Integer = 0
        Dim strAssetType As String = String.Empty
        Dim intCtr As Integer = 0

        strSQL = "SELECT AssetTypeID, AssetType FROM tbl_VersaAssetTypes ORDER BY AssetType"
        dReader = SQLDb.ExecuteReader(CommandType.Text, strSQL)
        Me.lstImportAs.Items.Clear()
        ' A ListItem value is a string, so the Integer 0 becomes "0"; MSExcelImport turns it back
        ' into a number with IsNumeric and CInt.
        Me.lstImportAs.Items.Add(New WebControls.ListItem("Auto Detect", 0))

        While dReader.Read
            If Not IsDBNull(dReader("AssetTypeID")) Then
                intAssetTypeID = dReader("AssetTypeID")
            Else
                intAssetTypeID = 0
            End If

            ' A null AssetType still produces an item, with blank text, as long as its ID is
            ' non-zero.
            If Not IsDBNull(dReader("AssetType")) Then
                strAssetType = dReader("AssetType")
            Else
                strAssetType = ""
            End If

            If 0 <> intAssetTypeID Then
                intCtr = intCtr + 1
                Me.lstImportAs.Items.Add(New WebControls.ListItem(strAssetType, intAssetTypeID))
            End If
        End While

        dReader.Close()
        dReader = Nothing

        ' Auto Detect, at index 0, is preselected after every rebuild.
        Me.lstImportAs.SelectedIndex = 0
        Me.lstImportAs.Enabled = True

        Return True
    End Function
    ''' <summary>
    ''' Values 1 and 2 are the lookup types handled by GetAssetID and GetLookupIndex, and their
    ''' texts match the destination names GetLookupIndex searches for. Value 0 makes every row a new
    ''' asset.
    ''' </summary>
    Public Function SetLookupVia() As Boolean

        Me.lstLookupVia.Items.Clear()
        Me.lstLookupVia.Items.Add(New WebControls.ListItem("No Lookup - Assume New Asset", 0))
        Me.lstLookupVia.Items.Add(New WebControls.ListItem("AssetID", 1))
        Me.lstLookupVia.Items.Add(New WebControls.ListItem("SerialNumber", 2))
        Me.lstLookupVia.SelectedIndex = 0

        Return True
    End Function
    ''' <summary>
    ''' Lists the worksheet's column names after a fixed first item, so item k+1 is sheet column k.
    ''' MSExcelImport relies on this offset: choosing the second column gives SelectedIndex 2, and
    ''' subtracting 1 gives column 1, while the first item gives -1 and an error.
    ''' </summary>
    Public Function SetUsing() As Boolean
        Dim x As Integer = 0
        Dim dtSheetColumn As DataTable = New DataTable
        ' Setup Spreadsheet column list
        Me.lstUsing.Items.Clear()
        Me.lstUsing.Items.Insert(0, "{ Select Below }")

        ' With no loaded table, only the first item remains.
        If dsExcel.Tables.Count > 0 Then
            dtSheetColumn = dsExcel.Tables(0)
            For x = 0 To dtSheetColumn.DataSet.Tables(0).Columns.Count - 1
                Me.lstUsing.Items.Insert(x + 1, dtSheetColumn.DataSet.Tables(0).Columns(x).ColumnName)
            Next
        End If

        Me.lstUsing.SelectedIndex = 0

        Return True
    End Function
    ''' <summary>
    ''' Builds one mapping row per worksheet column and binds the rows to gvMapping.
    ''' MappingRowDataBound then fills each row's drop-down with the field names loaded here. The
    ''' method needs dsExcel.Tables(0) to exist, which LoadExcel ensures before calling it, and it
    ''' always returns True.
    ''' </summary>
    Public Function Mappings() As Boolean
        Dim strSQL As String = String.Empty
        Dim dsFields As New DataSet

        Dim dtSheetColumn As New DataTable
        Dim dtMappings As New DataTable
        Dim arySchemaColumns(4) As String   ' Create the Column Schema array
        Dim intColumnCtr As Integer = 0

        arySchemaColumns(0) = "Source"
        arySchemaColumns(1) = "Destination"
        arySchemaColumns(2) = "RowNum"
        arySchemaColumns(3) = "N/A"

        ' Create the DataTable
        intColumnCtr = 0
        ' Only the first three names become columns, all typed as String.
        For intColumnCtr = 0 To 2
            Dim dColumn As DataColumn = New DataColumn
            dColumn = New DataColumn
            dColumn.DataType = Type.GetType("System.String")
            dColumn.ColumnName = arySchemaColumns(intColumnCtr)
            dColumn.ReadOnly = False
            dtMappings.Columns.Add(dColumn)
        Next

        ' Get a list of Field names
        Dim SQLDb As New SqlDatabase(_strConnectionString)

        ' The destination choices are the column names of tbl_VersaAssets plus a literal [ignore]
        ' entry. ORDER BY applies to the whole UNION, so [ignore] sorts among the real names, and
        ' UNION removes any duplicates.
        strSQL = "SELECT '[ignore]' AS COLUMN_NAME UNION SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'tbl_VersaAssets' ORDER BY COLUMN_NAME"
        ' Stored on the page because MappingRowDataBound reads it while gvMapping binds below.
        Me.oAssetFieldNamesDataSet = SQLDb.ExecuteDataSet(CommandType.Text, strSQL)

        ' Populate the DataTable with Spreadsheet column names, and define their Mapped Fields.
        dtSheetColumn = New DataTable
        dtSheetColumn = dsExcel.Tables(0)

        For intColumnCtr = 0 To dtSheetColumn.DataSet.Tables(0).Columns.Count - 1

            Dim dRow As DataRow = dtMappings.NewRow()
            ' Source is the header text that HDR=YES took from the sheet's first row.
            dRow(0) = dtSheetColumn.DataSet.Tables(0).Columns(intColumnCtr).ColumnName
            Dim lstNewMapped As New DropDownList
            ' MappingRowDataBound never reads this column; it builds the drop-down from
            ' oAssetFieldNamesDataSet instead.
            dRow(1) = lstNewMapped
            lstNewMapped.Dispose()
            lstNewMapped = Nothing
            ' RowNum keeps the column's zero-based position as text, and MappingRowDataBound reads
            ' it back as the index into aryMappingDestination.
            dRow(2) = intColumnCtr.ToString
            dtMappings.Rows.Add(dRow)
        Next

        dsFields.Tables.Add(dtMappings)
        dsFields.Tables(0).TableName = "Mappings"

        Me.gvMapping.DataSource = dsFields.Tables(0)
        Me.gvMapping.DataBind()

        SQLDb = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Finds the existing asset for sheet row i from the cell in column intLookupIndex: type 1
    ''' reads the cell as an AssetID, and type 2 reads it as a serial number. A match counts only if
    ''' GetAssetDetails loads it into oVersaAssetDetails. A failed load, a blank or unusable cell,
    ''' or any other lookup type returns 0, which the caller treats as a new asset.
    ''' </summary>
    Public Function GetAssetID(ByRef oVersaAssetDetails As AlreRen.belroLor.Library.VersaAssetDetails, ByVal oExcelDataSet As System.Data.DataSet, ByVal i As Integer, ByVal intLookupType As Integer, ByVal intLookupIndex As Integer) As Integer
        Dim intAssetID As Integer = 0
        Dim strSerialNumber As String
        Dim oLookupValue As Object
        oLookupValue = oExcelDataSet.Tables(0).Rows(i).Item(intLookupIndex)

        Select Case intLookupType
            Case 1
                ' Look for AssetID
                If IsNumeric(oLookupValue) Then
                    ' CInt rounds a fractional cell, so 42.7 looks up asset 43.
                    intAssetID = CInt(oLookupValue)
                    ' AssetID is set before loading even if the load then fails; MSExcelImport
                    ' overwrites it afterwards with the returned value.
                    oVersaAssetDetails.AssetID = intAssetID
                    If oVersaAssetDetails.GetAssetDetails = False Then
                        intAssetID = 0
                    End If
                End If
            Case 2
                ' Look for SerialNumber
                If Not IsDBNull(oLookupValue) Then
                    strSerialNumber = CStr(oLookupValue)
                    If strSerialNumber <> "" Then
                        intAssetID = GetAssetIDBySerialNumber(strSerialNumber)
                        If intAssetID <> 0 Then
                            oVersaAssetDetails.AssetID = intAssetID
                            If oVersaAssetDetails.GetAssetDetails = False Then
                                intAssetID = 0
                            End If
                        End If

                    End If
                End If
        End Select
        Return intAssetID
    End Function
    ''' <summary>
    ''' Returns the AssetID of a row whose SerialNumber equals the parameter under the database's
    ''' comparison rules. It returns 0 when no row matches or the AssetID is null. TOP 1 without
    ''' ORDER BY means duplicate serial numbers give an unspecified one of them.
    ''' </summary>
    Public Function GetAssetIDBySerialNumber(ByVal strSerialNumber As String) As Integer
        Dim intAssetID As Integer = 0
        Dim dReader As SqlClient.SqlDataReader
        Dim SQLDb As New SqlDatabase(_strConnectionString)
        Dim strSQL As String = String.Empty

        strSQL = "SELECT TOP 1 AssetID FROM tbl_VersaAssets WHERE SerialNumber = @SerialNumber"
        Dim oCommand As DbCommand = SQLDb.GetSqlStringCommand(strSQL)
        ' If(x, String.Empty) sends an empty string instead of Nothing; every name lookup below
        ' uses the same pattern.
        SQLDb.AddInParameter(oCommand, "@SerialNumber", DbType.String, If(strSerialNumber, String.Empty))
        dReader = SQLDb.ExecuteReader(oCommand)

        If dReader.Read Then
            If Not IsDBNull(dReader("AssetID")) Then
                intAssetID = dReader("AssetID")
            End If
        End If

        dReader.Close()
        dReader = Nothing

        Return intAssetID
    End Function
    ''' <summary>
    ''' Returns the position in the posted mapping list of the field the lookup type searches on
    ''' (AssetID for 1, SerialNumber for 2), compared case-insensitively. It returns -1 for any
    ''' other type, or when the field is not mapped. Because mapping entries line up with sheet
    ''' columns, the position is also the column to read. For example, entries N/A - 1,
    ''' serialnumber, Model with type 2 give 1.
    ''' </summary>
    Public Function GetLookupIndex(ByVal aryMapDestination() As String, ByVal intLookupType As Integer) As Integer
        Dim aryCtr As Integer = 0
        Dim index As Integer = 0
        Dim strFieldName As String = String.Empty

        index = -1
        Select Case intLookupType
            Case 1
                strFieldName = "AssetID"
            Case 2
                strFieldName = "SerialNumber"
            Case Else
                Return index
        End Select

        ' The first match wins if the field is mapped to more than one column.
        For aryCtr = 0 To aryMapDestination.Length - 1
            If aryMapDestination(aryCtr).ToUpper = strFieldName.ToUpper Then
                index = aryCtr
                Exit For
            End If
        Next

        Return index
    End Function
    ''' <summary>
    ''' Copies one sheet cell onto the VersaAssetDetails property named by a destination field and
    ''' returns an empty string. If a conversion or lookup throws, it returns "Field: name | Error:
    ''' source - message" instead. A null cell sets a default: empty text, 0 for numbers and IDs,
    ''' Date.MinValue for dates, False for flags, and 1 for Quantity and AssetStatusID. Names with
    ''' no Case, such as [ignore], change nothing.
    ''' </summary>
    Public Function SetPropertyValue(ByVal strPropertyName As String, ByVal objValue As Object, ByRef oVersaAssetDetails As AlreRen.belroLor.Library.VersaAssetDetails) As String
        Dim strReturn As String = String.Empty
        Dim intTemp As Integer = 0
        strReturn = ""

        Try
            ' Several field names map onto differently named properties: BEmail to Email, JobTitle
            ' to Position, Location to AssetLocation, BLocation to Location, and LeasedExpiryDate
            ' to LeaseExpiryDate. Mobile and BMobile both set Mobile.
            Select Case strPropertyName
                Case "AssetDisplayID"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.AssetDisplayID = CStr(objValue)
                    Else
                        oVersaAssetDetails.AssetDisplayID = ""
                    End If
                Case "AssetID"
                    If Not IsDBNull(objValue) Then
                        ' CInt throws on text such as ABC, and the Catch turns that into the
                        ' returned message.
                        oVersaAssetDetails.AssetID = CInt(objValue)
                    Else
                        oVersaAssetDetails.AssetID = 0
                    End If
                Case "AssetManufacturerID"
                    If Not IsDBNull(objValue) Then
                        ' Text is treated as a manufacturer name and resolved to an ID, which may
                        ' insert a new manufacturer row unless the run is test-only; a number is
                        ' used as the ID directly.
                        If Not IsNumeric(objValue) Then
                            ' Create if doesn't exist
                            oVersaAssetDetails.AssetManufacturerID = GetAssetManufacturerID(CStr(objValue))
                        Else
                            oVersaAssetDetails.AssetManufacturerID = CInt(objValue)
                        End If
                    Else
                        oVersaAssetDetails.AssetManufacturerID = 0
                    End If
                Case "AssetPID"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.AssetPID = CInt(objValue)
                    Else
                        oVersaAssetDetails.AssetPID = 0
                    End If
                Case "AssetStatusID"
                    If Not IsDBNull(objValue) Then
                        ' A status name is looked up without inserting. An unknown name (-1) falls
                        ' back to status 1, the same value used for an empty cell.
                        If Not IsNumeric(objValue) Then
                            intTemp = GetAssetStatusID(CStr(objValue))
                            If intTemp = -1 Then
                                intTemp = 1
                            End If

                            oVersaAssetDetails.AssetStatusID = intTemp
                        Else
                            oVersaAssetDetails.AssetStatusID = CInt(objValue)
                        End If
                    Else
                        oVersaAssetDetails.AssetStatusID = 1
                    End If
                Case "AssetTag"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.AssetTag = CStr(objValue)
                    Else
                        oVersaAssetDetails.AssetTag = ""
                    End If
                Case "AssetTypeID"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.AssetTypeID = CInt(objValue)
                    Else
                        oVersaAssetDetails.AssetTypeID = 0
                    End If
                Case "BEmail"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Email = CStr(objValue)
                    Else
                        oVersaAssetDetails.Email = ""
                    End If
                Case "BExtension"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Extension = CStr(objValue)
                    Else
                        oVersaAssetDetails.Extension = ""
                    End If
                Case "BFax"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Fax = CStr(objValue)
                    Else
                        oVersaAssetDetails.Fax = ""
                    End If
                Case "BLocation"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Location = CStr(objValue)
                    Else
                        oVersaAssetDetails.Location = ""
                    End If
                Case "BMobile"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Mobile = CStr(objValue)
                    Else
                        oVersaAssetDetails.Mobile = ""
                    End If
                Case "BOrg1"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Org1 = CStr(objValue)
                    Else
                        oVersaAssetDetails.Org1 = ""
                    End If
                Case "BOrg2"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Org2 = CStr(objValue)
                    Else
                        oVersaAssetDetails.Org2 = ""
                    End If
                Case "BOrg3"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Org3 = CStr(objValue)
                    Else
                        oVersaAssetDetails.Org3 = ""
                    End If
                Case "BOrg4"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Org4 = CStr(objValue)
                    Else
                        oVersaAssetDetails.Org4 = ""
                    End If
                Case "BPhone"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Phone = CStr(objValue)
                    Else
                        oVersaAssetDetails.Phone = ""
                    End If
                Case "Company"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Company = CStr(objValue)
                    Else
                        oVersaAssetDetails.Company = ""
                    End If
                Case "CompanyID"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.CompanyID = CInt(objValue)
                    Else
                        oVersaAssetDetails.CompanyID = 0
                    End If
                Case "ComputerName"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.ComputerName = CStr(objValue)
                    Else
                        oVersaAssetDetails.ComputerName = ""
                    End If
                Case "Configuration"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Configuration = CStr(objValue)
                    Else
                        oVersaAssetDetails.Configuration = ""
                    End If
                Case "ContactID"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.ContactID = CInt(objValue)
                    Else
                        oVersaAssetDetails.ContactID = 0
                    End If
                Case "CurrentValue"
                    If Not IsDBNull(objValue) Then
                        ' Converting through Double first accepts numeric text, so a cell of 12.50
                        ' sets 12.5; text that is not a number throws into the Catch.
                        oVersaAssetDetails.CurrentValue = CDec(CDbl(objValue))
                    Else
                        oVersaAssetDetails.CurrentValue = 0
                    End If
                Case "FirstName"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.FirstName = CStr(objValue)
                    Else
                        oVersaAssetDetails.FirstName = ""
                    End If
                Case "IsBeingServiced"
                    If Not IsDBNull(objValue) Then
                        ' Flags accept TRUE in any letter case or the number 1. Any other text or
                        ' number, such as FALSE, 0, 2 or -1, sets False.
                        If Not IsNumeric(objValue) Then
                            If CStr(objValue).ToUpper = "TRUE" Then
                                oVersaAssetDetails.IsBeingServiced = True
                            Else
                                oVersaAssetDetails.IsBeingServiced = False
                            End If
                        Else
                            ' Convert numeric value TO BOOLEAN
                            intTemp = CInt(objValue)
                            If intTemp = 1 Then
                                oVersaAssetDetails.IsBeingServiced = True
                            Else
                                oVersaAssetDetails.IsBeingServiced = False
                            End If
                        End If
                    Else
                        oVersaAssetDetails.IsBeingServiced = False
                    End If
                Case "IsComputer"
                    If Not IsDBNull(objValue) Then
                        If Not IsNumeric(objValue) Then
                            If CStr(objValue).ToUpper = "TRUE" Then
                                oVersaAssetDetails.IsComputer = True
                            Else
                                oVersaAssetDetails.IsComputer = False
                            End If
                        Else
                            ' Convert numeric value TO BOOLEAN
                            intTemp = CInt(objValue)
                            If intTemp = 1 Then
                                oVersaAssetDetails.IsComputer = True
                            Else
                                oVersaAssetDetails.IsComputer = False
                            End If
                        End If
                    Else
                        oVersaAssetDetails.IsComputer = False
                    End If
                Case "IsUnderWarranty"
                    If Not IsDBNull(objValue) Then
                        If Not IsNumeric(objValue) Then
                            If CStr(objValue).ToUpper = "TRUE" Then
                                oVersaAssetDetails.IsUnderWarranty = True
                            Else
                                oVersaAssetDetails.IsUnderWarranty = False
                            End If
                        Else
                            ' Convert numeric value TO BOOLEAN
                            intTemp = CInt(objValue)
                            If intTemp = 1 Then
                                oVersaAssetDetails.IsUnderWarranty = True
                            Else
                                oVersaAssetDetails.IsUnderWarranty = False
                            End If
                        End If
                    Else
                        oVersaAssetDetails.IsUnderWarranty = False
                    End If
                Case "JobTitle"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Position = CStr(objValue)
                    Else
                        oVersaAssetDetails.Position = ""
                    End If
                Case "KnownAs"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.KnownAs = CStr(objValue)
                    Else
                        oVersaAssetDetails.KnownAs = ""
                    End If
                Case "LeasedFrom"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.LeasedFrom = CStr(objValue)
                    Else
                        oVersaAssetDetails.LeasedFrom = ""
                    End If
                Case "LeasedExpiryDate"
                    If Not IsDBNull(objValue) Then
                        ' CDate throws for text that is not a date, which becomes the returned
                        ' message.
                        oVersaAssetDetails.LeaseExpiryDate = CDate(objValue)
                    Else
                        oVersaAssetDetails.LeaseExpiryDate = Date.MinValue
                    End If
                Case "LeaseSchedule"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.LeaseSchedule = CStr(objValue)
                    Else
                        oVersaAssetDetails.LeaseSchedule = ""
                    End If
                Case "LeaseStartDate"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.LeaseStartDate = CDate(objValue)
                    Else
                        oVersaAssetDetails.LeaseStartDate = Date.MinValue
                    End If
                Case "Location"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.AssetLocation = CStr(objValue)
                    Else
                        oVersaAssetDetails.AssetLocation = ""
                    End If
                Case "MiddleName"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.MiddleName = CStr(objValue)
                    Else
                        oVersaAssetDetails.MiddleName = ""
                    End If
                Case "Mobile"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Mobile = CStr(objValue)
                    Else
                        oVersaAssetDetails.Mobile = ""
                    End If
                Case "Model"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Model = CStr(objValue)
                    Else
                        oVersaAssetDetails.Model = ""
                    End If
                Case "Notes"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Notes = CStr(objValue)
                    Else
                        oVersaAssetDetails.Notes = ""
                    End If
                Case "PurchaseDate"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.PurchaseDate = CDate(objValue)
                    Else
                        oVersaAssetDetails.PurchaseDate = Date.MinValue
                    End If
                Case "PurchaseInvoice"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.PurchaseInvoice = CStr(objValue)
                    Else
                        oVersaAssetDetails.PurchaseInvoice = ""
                    End If
                Case "PurchasePrice"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.PurchasePrice = CDec(CDbl(objValue))
                    Else
                        oVersaAssetDetails.PurchasePrice = 0
                    End If
                Case "Quantity"
                    If Not IsDBNull(objValue) Then
                        ' A non-numeric quantity falls back to 1 instead of failing.
                        If Not IsNumeric(objValue) Then
                            oVersaAssetDetails.Quantity = 1
                        Else
                            oVersaAssetDetails.Quantity = CInt(objValue)
                        End If
                    Else
                        oVersaAssetDetails.Quantity = 1
                    End If
                Case "SaleDate"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.SaleDate = CDate(objValue)
                    Else
                        oVersaAssetDetails.SaleDate = Date.MinValue
                    End If
                Case "SaleInvoice"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.SaleInvoice = CStr(objValue)
                    Else
                        oVersaAssetDetails.SaleInvoice = ""
                    End If
                Case "SalePrice"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.SalePrice = CDec(CDbl(objValue))
                    Else
                        oVersaAssetDetails.SalePrice = 0
                    End If
                Case "SerialNumber"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.SerialNumber = CStr(objValue)
                    Else
                        oVersaAssetDetails.SerialNumber = ""
                    End If
                Case "SoldTo"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.SoldTo = CStr(objValue)
                    Else
                        oVersaAssetDetails.SoldTo = ""
                    End If
                Case "SoldToID"
                    If Not IsDBNull(objValue) Then
                        ' As with manufacturers, a sold-to name may create a new row unless the
                        ' run is test-only.
                        If Not IsNumeric(objValue) Then
                            intTemp = GetAssetSoldToID(CStr(objValue))
                            oVersaAssetDetails.SoldToID = intTemp
                        Else
                            oVersaAssetDetails.SoldToID = CInt(objValue)
                        End If
                    Else
                        oVersaAssetDetails.SoldToID = 0
                    End If
                Case "Supplier"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Supplier = CStr(objValue)
                    Else
                        oVersaAssetDetails.Supplier = ""
                    End If
                Case "SupplierID"
                    If Not IsDBNull(objValue) Then
                        ' Supplier names resolve through GetAssetSupplierID, which inserts a name
                        ' it cannot find unless the run is test-only.
                        If Not IsNumeric(objValue) Then
                            intTemp = GetAssetSupplierID(CStr(objValue))
                            oVersaAssetDetails.SupplierID = intTemp
                        Else
                            oVersaAssetDetails.SupplierID = CInt(objValue)
                        End If
                    Else
                        oVersaAssetDetails.SupplierID = 0
                    End If
                Case "Surname"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Surname = CStr(objValue)
                    Else
                        oVersaAssetDetails.Surname = ""
                    End If
                Case "Title"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.Title = CStr(objValue)
                    Else
                        oVersaAssetDetails.Title = ""
                    End If
                Case "TotalDepreciation"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.TotalDepreciation = CDec(CDbl(objValue))
                    Else
                        oVersaAssetDetails.TotalDepreciation = 0
                    End If
                Case "TotalServiceCost"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.TotalServiceCost = CDec(CDbl(objValue))
                    Else
                        oVersaAssetDetails.TotalServiceCost = 0
                    End If
                Case "WarrantyDetails"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.WarrantyDetails = CStr(objValue)
                    Else
                        oVersaAssetDetails.WarrantyDetails = ""
                    End If
                Case "WarrantyExpiryDate"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.WarrantyExpiryDate = CDate(objValue)
                    Else
                        oVersaAssetDetails.WarrantyExpiryDate = Date.MinValue
                    End If
                Case "WarrantyStartDate"
                    If Not IsDBNull(objValue) Then
                        oVersaAssetDetails.WarrantyStartDate = CDate(objValue)
                    Else
                        oVersaAssetDetails.WarrantyStartDate = Date.MinValue
                    End If
                Case "WarrantyTypeID"
                    If Not IsDBNull(objValue) Then
                        ' Warranty names are only looked up; an unknown name sets 0.
                        If Not IsNumeric(objValue) Then
                            ' determine id from name
                            intTemp = GetAssetWarrantyID(CStr(objValue))
                            oVersaAssetDetails.WarrantyTypeID = intTemp
                        Else
                            oVersaAssetDetails.WarrantyTypeID = CInt(objValue)
                        End If
                    Else
                        oVersaAssetDetails.WarrantyTypeID = 0
                    End If
            End Select
        Catch er As Exception
            ' Only the first failing conversion in this call is reported, and the caller goes on
            ' applying the remaining columns.
            strReturn = "Field: " & strPropertyName & " | Error: " & er.Source & " - " & er.Message
        End Try
        Return strReturn
    End Function
    ''' <summary>
    ''' For each data row of gvMapping, copies the column name into the row's hdnSource hidden field
    ''' and fills its lstDestination drop-down with the field names from oAssetFieldNamesDataSet. It
    ''' selects the first item whose text equals aryMappingDestination at this row's RowNum,
    ''' ignoring case.
    ''' </summary>
    Protected Sub MappingRowDataBound(ByVal sender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvMapping.RowDataBound
        ' Do this for data rows
        If objArgs.Row.RowType = DataControlRowType.DataRow Then
            Dim rowView As DataRowView = objArgs.Row.DataItem
            Dim intRowNum As Integer = 0

            ' RowNum is stored as text and converted here; it must lie within 0 to 200, the bounds
            ' of aryMappingDestination.
            intRowNum = rowView("RowNum")
            Dim hStringRowSource As System.Web.UI.HtmlControls.HtmlInputHidden = objArgs.Row.FindControl("hdnSource")

            If Not IsDBNull(rowView("Source")) Then
                hStringRowSource.Value = rowView("Source")
            Else
                hStringRowSource.Value = ""
            End If

            Dim ddlSelectDestination As DropDownList = objArgs.Row.FindControl("lstDestination")
            ddlSelectDestination.DataValueField = "COLUMN_NAME"
            ddlSelectDestination.DataTextField = "COLUMN_NAME"
            ddlSelectDestination.DataSource = Me.oAssetFieldNamesDataSet.Tables(0).DefaultView
            ddlSelectDestination.DataBind()

            Dim intCtr As Integer = 0
            For intCtr = 0 To ddlSelectDestination.Items.Count - 1
                If String.Compare(ddlSelectDestination.Items(intCtr).Text, Me.aryMappingDestination(intRowNum), True) = 0 Then
                    ddlSelectDestination.Items(intCtr).Selected = True
                    Exit For
                End If
            Next

            ddlSelectDestination.Dispose()
            ddlSelectDestination = Nothing
            hStringRowSource.Dispose()
            hStringRowSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Lists the .mp files in the mappings folder with their name, creation time and last write
    ''' time, and binds them to gvMappingFiles. The columns are String, so the times are stored as
    ''' text in the server's current culture format. The folder must exist, because GetFiles throws
    ''' otherwise and nothing here catches it.
    ''' </summary>
    Public Sub DisplayMappingFiles()
        ' Display Mapping Files
        Dim strColumns(2) As String   ' Create the Column Schema array
        Dim intColumnCtr As Integer = 0
        Dim dtMappings As New DataTable
        Dim dInfo As IO.DirectoryInfo
        Dim fInfo As IO.FileInfo
        Dim aryFiles() As IO.FileInfo

        ' Create the Column Schema array
        strColumns(0) = "Filename"
        strColumns(1) = "DateEntered"
        strColumns(2) = "LastUpdated"

        ' Create the DataTable
        intColumnCtr = 0
        For intColumnCtr = 0 To 2
            Dim dColumn As DataColumn = New DataColumn
            dColumn = New DataColumn
            dColumn.DataType = Type.GetType("System.String")
            dColumn.ColumnName = strColumns(intColumnCtr)
            dColumn.ReadOnly = False
            dtMappings.Columns.Add(dColumn)
        Next

        ' Populate the DataTable with the saved mapping files.
        dInfo = New IO.DirectoryInfo(System.Web.HttpContext.Current.Server.MapPath("mappings"))
        aryFiles = dInfo.GetFiles("*.mp")

        For Each fInfo In aryFiles
            Dim dRow As DataRow = dtMappings.NewRow()
            dRow(0) = CStr(fInfo.Name)
            dRow(1) = CDate(fInfo.CreationTime)
            dRow(2) = CDate(fInfo.LastWriteTime)
            dtMappings.Rows.Add(dRow)
        Next

        ' Assign DataTable to the Grid for display
        gvMappingFiles.DataSource = dtMappings
        gvMappingFiles.DataBind()
    End Sub
    ''' <summary>
    ''' Connects each file row to the client functions CmdRecordClick and CmdRecordDblClick, passing
    ''' its file name in a single-quoted script string.
    ''' </summary>
    Protected Sub MappingFilesRowDataBound(ByVal sender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvMappingFiles.RowDataBound
        If objArgs.Row.RowType = DataControlRowType.DataRow Then
            Dim rowView As DataRowView = objArgs.Row.DataItem
            Dim strMapFilename As String = String.Empty

            If Not IsDBNull(rowView("Filename")) Then
                strMapFilename = CStr(rowView("Filename"))
            End If

            ' Escaping single quotes keeps the name inside the script string: Bob's.mp becomes
            ' 'Bob\'s.mp'.
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this, '" + Replace(strMapFilename, "'", "\'") + "');"
            objArgs.Row.Attributes("ondblclick") = "CmdRecordDblClick(this, '" + Replace(strMapFilename, "'", "\'") + "');"
        End If
    End Sub
    ''' <summary>
    ''' Returns the ID of the manufacturer with this name, creating the row when none matches and
    ''' Test Only is not ticked. In a test-only run, an unknown name returns 0. GetAssetSoldToID and
    ''' GetAssetSupplierID follow the same pattern on their own tables.
    ''' </summary>
    Public Function GetAssetManufacturerID(ByVal strAssetManufacturer As String) As Integer
        Dim intAssetManufacturerID As Integer = 0
        Dim dReader As SqlClient.SqlDataReader
        Dim SQLDb As New SqlDatabase(_strConnectionString)
        Dim strSQL As String = String.Empty

        strSQL = "SELECT AssetManufacturerID FROM tbl_VersaAssetManufacturer WHERE AssetManufacturer = @AssetManufacturer"
        Dim oCommand As DbCommand = SQLDb.GetSqlStringCommand(strSQL)
        SQLDb.AddInParameter(oCommand, "@AssetManufacturer", DbType.String, If(strAssetManufacturer, String.Empty))
        dReader = SQLDb.ExecuteReader(oCommand)

        If dReader.Read Then
            intAssetManufacturerID = CInt(dReader("AssetManufacturerID"))
        End If

        dReader.Close()

        If intAssetManufacturerID = 0 AndAlso Not cboxTestOnly.Checked Then
            ' Create new Manufacturer name
            strSQL = "INSERT INTO tbl_VersaAssetManufacturer (AssetManufacturer) VALUES (@AssetManufacturer); SELECT AssetManufacturerID FROM tbl_VersaAssetManufacturer WHERE (AssetManufacturerID = @@IDENTITY)"
            ' The insert and the read of the new ID go in one command, so @@IDENTITY is read on
            ' the same connection straight after the insert.
            oCommand = SQLDb.GetSqlStringCommand(strSQL)
            SQLDb.AddInParameter(oCommand, "@AssetManufacturer", DbType.String, If(strAssetManufacturer, String.Empty))
            dReader = SQLDb.ExecuteReader(oCommand)

            If dReader.Read Then
                intAssetManufacturerID = CInt(dReader("AssetManufacturerID"))
            End If

            dReader.Close()
        End If

        dReader = Nothing
        SQLDb = Nothing
        Return intAssetManufacturerID
    End Function
    ''' <summary>
    ''' Never inserts a status; SetPropertyValue replaces a not-found result with status 1.
    ''' </summary>
    Public Function GetAssetStatusID(ByVal strAssetStatus As String) As Integer
        ' Returns -1 if Asset Status not found
        Dim intAssetStatusID As Integer = 0
        Dim dReader As SqlClient.SqlDataReader
        Dim SQLDb As New SqlDatabase(_strConnectionString)
        Dim strSQL As String = String.Empty

        strSQL = "SELECT AssetStatusID FROM tbl_VersaAssetStatus WHERE AssetStatus = @AssetStatus"
        Dim oCommand As DbCommand = SQLDb.GetSqlStringCommand(strSQL)
        SQLDb.AddInParameter(oCommand, "@AssetStatus", DbType.String, If(strAssetStatus, String.Empty))

        dReader = SQLDb.ExecuteReader(oCommand)

        If dReader.Read Then
            intAssetStatusID = CInt(dReader("AssetStatusID"))
        Else
            intAssetStatusID = -1
        End If

        dReader.Close()
        dReader = Nothing
        Return intAssetStatusID
    End Function
    ''' <summary>
    ''' Resolves a sold-to name like GetAssetManufacturerID, inserting it when it is new and the run
    ''' is not test-only.
    ''' </summary>
    Public Function GetAssetSoldToID(ByVal strSoldTo As String) As Integer
        Dim intSoldToID As Integer = 0
        Dim dReader As SqlClient.SqlDataReader
        Dim SQLDb As New SqlDatabase(_strConnectionString)
        Dim strSQL As String = String.Empty

        strSQL = "SELECT SoldToID FROM tbl_VersaAssetSoldTo WHERE SoldTo = @SoldTo"
        Dim oCommand As DbCommand = SQLDb.GetSqlStringCommand(strSQL)
        SQLDb.AddInParameter(oCommand, "@SoldTo", DbType.String, If(strSoldTo, String.Empty))

        dReader = SQLDb.ExecuteReader(oCommand)

        If dReader.Read Then
            intSoldToID = dReader("SoldToID")
        End If

        dReader.Close()
        If intSoldToID = 0 AndAlso Not cboxTestOnly.Checked Then
            ' Create New Sold To name
            strSQL = "INSERT INTO tbl_VersaAssetSoldTo (SoldTo) VALUES (@SoldTo); SELECT SoldToID FROM tbl_VersaAssetSoldTo WHERE (SoldToID = @@IDENTITY)"
            oCommand = SQLDb.GetSqlStringCommand(strSQL)
            SQLDb.AddInParameter(oCommand, "@SoldTo", DbType.String, If(strSoldTo, String.Empty))
            dReader = SQLDb.ExecuteReader(oCommand)

            If dReader.Read Then
                intSoldToID = CInt(dReader("SoldToID"))
            End If

            dReader.Close()
        End If

        dReader = Nothing
        SQLDb = Nothing
        Return intSoldToID
    End Function
    ''' <summary>
    ''' Resolves a supplier name like GetAssetManufacturerID, inserting it when it is new and the
    ''' run is not test-only.
    ''' </summary>
    Public Function GetAssetSupplierID(ByVal strSupplier As String) As Integer
        Dim intSupplierID As Integer = 0
        Dim dReader As SqlClient.SqlDataReader
        Dim SQLDb As New SqlDatabase(_strConnectionString)
        Dim strSQL As String = String.Empty

        strSQL = "SELECT SupplierID FROM tbl_VersaAssetSupplier WHERE Supplier = @Supplier"
        Dim oCommand As DbCommand = SQLDb.GetSqlStringCommand(strSQL)
        SQLDb.AddInParameter(oCommand, "@Supplier", DbType.String, If(strSupplier, String.Empty))

        dReader = SQLDb.ExecuteReader(oCommand)

        If dReader.Read Then
            intSupplierID = CInt(dReader("SupplierID"))
        End If

        dReader.Close()

        If intSupplierID = 0 AndAlso Not cboxTestOnly.Checked Then
            ' Create a new Supplier Name
            strSQL = "INSERT INTO tbl_VersaAssetSupplier (Supplier) VALUES (@Supplier); SELECT SupplierID FROM tbl_VersaAssetSupplier WHERE (SupplierID = @@IDENTITY)"
            oCommand = SQLDb.GetSqlStringCommand(strSQL)
            SQLDb.AddInParameter(oCommand, "@Supplier", DbType.String, If(strSupplier, String.Empty))
            dReader = SQLDb.ExecuteReader(oCommand)

            If dReader.Read Then
                intSupplierID = CInt(dReader("SupplierID"))
            End If

            dReader.Close()
        End If

        dReader = Nothing
        SQLDb = Nothing
        Return intSupplierID
    End Function
    ''' <summary>
    ''' The parameter is ByRef because ExecuteDataSet returns a new DataSet that replaces the
    ''' caller's; with ByVal, the caller would keep the empty set it passed in.
    ''' </summary>
    Public Sub GetAssetTypes(ByRef dsAssetTypes As DataSet)
        ' Get list of current Asset Types
        Dim strSQL As String = String.Empty
        Dim SQLDb As New SqlDatabase(_strConnectionString)

        strSQL = "SELECT AssetTypeID, AssetType FROM tbl_VersaAssetTypes ORDER BY AssetType"
        dsAssetTypes.Clear()
        dsAssetTypes = SQLDb.ExecuteDataSet(CommandType.Text, strSQL)

        SQLDb = Nothing
    End Sub
    ''' <summary>
    ''' Only looks up: an unknown warranty type returns 0 and no row is created, whatever the Test
    ''' Only setting.
    ''' </summary>
    Public Function GetAssetWarrantyID(ByVal strWarrantyType As String) As Integer
        Dim intWarrantyTypeID As Integer = 0
        Dim dReader As SqlClient.SqlDataReader
        Dim SQLDb As New SqlDatabase(_strConnectionString)
        Dim strSQL As String = String.Empty

        strSQL = "SELECT WarrantyTypeID FROM tbl_VersaAssetWarrantyTypes WHERE WarrantyType = @WarrantyType"
        Dim oCommand As DbCommand = SQLDb.GetSqlStringCommand(strSQL)
        SQLDb.AddInParameter(oCommand, "@WarrantyType", DbType.String, If(strWarrantyType, String.Empty))
        dReader = SQLDb.ExecuteReader(oCommand)

        If dReader.Read Then
            intWarrantyTypeID = dReader("WarrantyTypeID")
        End If

        dReader.Close()
        dReader = Nothing
        Return intWarrantyTypeID
    End Function
    ''' <summary>
    ''' Imports every data row of the saved workbook after three checks, each of which stops with a
    ''' message in hdnSysMsg. An Auto Detect import needs a Using column, a chosen lookup must be
    ''' among the mapped fields, and the file must lie inside the upload folder. Each row becomes a
    ''' new asset or an update of one found by lookup, and nothing is saved when Test Only is
    ''' ticked. Row outcomes are gathered into one log text written after the loop, so an exception
    ''' mid-run skips the log and shows only the error.
    ''' </summary>
    Public Sub MSExcelImport()
        ' Do MS Excel import to versaAssets
        Dim ds As New DataSet
        Dim strDestinationField As String = String.Empty
        Dim objSourceValue As Object
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim intLookupType As Integer = 0
        Dim intLookupIndex As Integer = 0
        Dim intAssetID As Integer = 0
        Dim intAssetTypeID As Integer = 0
        Dim intAssetTypeIndex As Integer = 0
        Dim strAssetType As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim strPropertyValUpdated As String = String.Empty
        Dim strRowResult As String = String.Empty
        Dim strDebugLog As String = String.Empty
        Dim blnIsNewAsset As Boolean
        Dim blnDoWrite As Boolean
        Dim blnAssetTypeAutoDetect As Boolean

        Try
            Dim dsTypes As New DataSet
            Dim oVersaAssetsManagerSystemTools As New VersaAssetsManagerSystemTools
            oVersaAssetsManagerSystemTools.ConnectionString = Me._strConnectionString

            ' Start Logging
            Logging.EventSourceName = "belroLor"
            Logging.CreateLogFile(Me._strDebugLogFileName, 0)  ' trigger created of file

            If IsNumeric(Me.lstImportAs.SelectedItem.Value) Then
                intAssetTypeID = CInt(Me.lstImportAs.SelectedItem.Value)
            End If

            ' Import As value 0 is Auto Detect: each new row's type comes from the text in the
            ' Using column, matched against the asset type names loaded below.
            If intAssetTypeID = 0 Then
                blnAssetTypeAutoDetect = True
                strAssetType = Me.lstUsing.SelectedItem.Text
                intAssetTypeIndex = Me.lstUsing.SelectedIndex
                intAssetTypeIndex = intAssetTypeIndex - 1
                ' -1 here indicates drop down list contains empty first item
                If intAssetTypeIndex < 0 Then
                    strImportMessage = "Import Error: You must select a value from the Using list. "
                    hdnSysMsg.Value = strImportMessage
                    Exit Sub
                End If

                dsTypes.Clear()
                Call GetAssetTypes(dsTypes)
            End If

            ' Entry j of the comma-separated mapping list is the destination field for sheet
            ' column j, and N/A - 1 marks a column that is not mapped. The list must have no more
            ' entries than the sheet has columns, because each entry reads the cell at the same
            ' position.
            Dim aryMapFields() As String = Split(hdnMappingFields.Value, ",")
            intLookupType = CInt(lstLookupVia.SelectedItem.Value)

            If Not intLookupType = 0 Then
                ' Match up lookup with aryMapFields
                intLookupIndex = GetLookupIndex(aryMapFields, intLookupType)

                ' GetLookupIndex returns -1 when the lookup field has no mapped column.
                If intLookupIndex = -1 Then
                    strImportMessage = "Import Error: Lookup Via was not found within Field Mapping."
                    hdnSysMsg.Value = strImportMessage
                    Exit Sub
                End If
            End If

            ' The path comes from a posted hidden field, so it is checked again here. Semicolons
            ' and double quotes are refused because both are delimiters in OLE DB connection
            ' strings.
            If Not IsWithinUploadFolder(_strMSExcelFilename) OrElse _strMSExcelFilename.IndexOfAny(New Char() {";"c, """"c}) <> -1 Then
                strImportMessage = "Import Error: The Excel file could not be found."
                hdnSysMsg.Value = strImportMessage
                Exit Sub
            End If

            ' Do first pass, determine if diff required for Mapping and Record rendering
            LoadExcel(_strMSExcelFilename, False)
            ds = Me.dsExcel

            For i = 0 To ds.Tables(0).Rows.Count - 1
                Dim oVersaAssetDetails As New VersaAssetDetails
                oVersaAssetDetails.ConnectionString = _strConnectionString      ' Set connection string for DB access

                ' The type ID is reset for each row so a type detected for the previous row does
                ' not carry over to a row whose type cell is blank or unknown.
                If blnAssetTypeAutoDetect Then
                    intAssetTypeID = 0
                End If

                oVersaAssetDetails.AssetTypeID = intAssetTypeID
                blnIsNewAsset = True

                ' With a lookup, a row is an update only when GetAssetID confirms an existing
                ' asset; otherwise it is new.
                If intLookupType > 0 Then
                    intAssetID = GetAssetID(oVersaAssetDetails, ds, i, intLookupType, intLookupIndex)

                    If Not intAssetID = 0 Then
                        blnIsNewAsset = False
                    End If
                End If

                ' Auto detection applies only to new assets; existing ones keep whatever type ID
                ' their details object holds after the lookup.
                If (blnIsNewAsset And blnAssetTypeAutoDetect And intAssetTypeIndex >= 0) Then
                    strAssetType = String.Empty

                    If Not IsDBNull(ds.Tables(0).Rows(i).Item(intAssetTypeIndex)) Then
                        strAssetType = CStr(ds.Tables(0).Rows(i).Item(intAssetTypeIndex))
                    End If
                    ' A blank type cell or an empty type table skips matching and leaves the type
                    ' ID at 0.
                    If Not strAssetType = "" And dsTypes.Tables(0).Rows.Count > 0 Then
                        ' find the SQL record that matches this
                        strSQL = String.Empty
                        ' The name is trimmed and its single quotes doubled to form a
                        ' DataTable.Select filter literal. Select compares text case-insensitively
                        ' by default, so a cell of ' laptop ' matches a type named Laptop.
                        strSQL = "AssetType = '" & Replace(strAssetType.Trim, "'", "''") & "'"

                        Dim oDataRow As DataRow
                        Dim oDataRows As DataRow() = dsTypes.Tables(0).Select(strSQL)
                        If Not (oDataRows.Length = 0) Then
                            oDataRow = oDataRows.GetValue(0)
                            If Not IsDBNull(oDataRow.Item(0)) Then
                                ' Item(0) is AssetTypeID, the first column returned by
                                ' GetAssetTypes, and the first matching row is used.
                                intAssetTypeID = oDataRow.Item(0)
                            Else
                                intAssetTypeID = 0
                            End If
                        End If
                        oDataRow = Nothing
                        oDataRows = Nothing
                    End If

                    oVersaAssetDetails.AssetTypeID = intAssetTypeID        ' Set Auto Detected Asset Type
                End If

                ' New assets get an ID from Get_NewVersaAsset before any fields are applied, with
                ' status 1 and quantity 1 as starting values that mapped columns can override. A
                ' test-only run requests no ID, so the row keeps the ID from the lookup, which is
                ' 0.
                If blnIsNewAsset And Not cboxTestOnly.Checked Then
                    ' Create new Asset
                    intAssetID = oVersaAssetsManagerSystemTools.Get_NewVersaAsset()
                    oVersaAssetDetails.AssetStatusID = 1
                    oVersaAssetDetails.Quantity = 1
                End If

                ' Set after the lookup and creation so the details object carries the ID chosen
                ' for this row before the mapped fields are applied.
                oVersaAssetDetails.AssetID = intAssetID
                strRowResult = ""

                ' Loop through each field and apply it's mapped Source Value
                For j = 0 To aryMapFields.Length - 1
                    strDestinationField = aryMapFields(j)
                    objSourceValue = ds.Tables(0).Rows(i).Item(j)

                    ' Mapped to Something
                    If Not strDestinationField = "N/A - 1" Then ' Update Value in versaAssets
                        ' Fields are applied left to right, so when two columns feed the same
                        ' property (for example "Mobile" and "BMobile") the later column wins. A
                        ' mapped AssetID column also replaces the ID chosen above. Name lookups
                        ' inside this call insert missing manufacturer, sold-to and supplier rows
                        ' only when the run is not test-only.
                        strPropertyValUpdated = SetPropertyValue(strDestinationField, objSourceValue, oVersaAssetDetails)
                        If Not strPropertyValUpdated = "" Then
                            ' Each failed field adds ', ' plus its message, so the text starts
                            ' with a comma, for example ', Field: PurchaseDate | Error: ...'.
                            strRowResult = strRowResult & ", " & strPropertyValUpdated
                        End If
                    End If
                Next

                blnDoWrite = False
                ' Existing assets are always eligible; new ones are eligible only when Exclude New
                ' Assets is clear.
                If blnIsNewAsset Then
                    ' Only write New Assets if option clear
                    If Not Me.cboxExcludeNewAssets.Checked Then
                        blnDoWrite = True
                    End If
                Else
                    blnDoWrite = True
                End If

                If blnIsNewAsset And blnAssetTypeAutoDetect And intAssetTypeID = 0 Then
                    ' Add to messsage if Asset Type not recognised or set
                    If Not strRowResult = "" Then
                        strRowResult = strRowResult & ", "
                    End If
                    strRowResult = strRowResult & "Unable to determine Asset Type (" & strAssetType & ") to import!"
                End If

                If blnDoWrite Then
                    ' Nothing is saved in a test-only run or when the type ID is 0. Such rows
                    ' still reach the log, with only their messages and no Row prefix.
                    If Not Me.cboxTestOnly.Checked AndAlso Not oVersaAssetDetails.AssetTypeID = 0 Then
                        If oVersaAssetDetails.SetAssetDetails Then         ' Insert or Update the details
                            If strRowResult = "" Then
                                ' Row numbers count data rows from 0, so Row 0 is the sheet's
                                ' second line, after the header row.
                                strRowResult = "Row " & CStr(i) & ": Success (Asset # " & intAssetID.ToString & ") "
                            Else
                                strRowResult = "Row " & CStr(i) & ": Warning (Asset # " & intAssetID.ToString & ") - " & strRowResult
                            End If
                        Else
                            strRowResult = "Row " & CStr(i) & ": Failed (Asset # " & intAssetID.ToString & ") - " & strRowResult
                        End If
                    End If
                    ' The log line holds the asset ID, the display ID, the new-asset flag and the
                    ' row result; rows not chosen for writing produce no line.
                    strDebugLog = strDebugLog & "New Asset (" & intAssetID.ToString & ") " & oVersaAssetDetails.AssetDisplayID & ": " & blnIsNewAsset.ToString & ": " & strRowResult & vbCrLf
                End If
                oVersaAssetDetails = Nothing
            Next

            Logging.WriteToLogFile(Me._strDebugLogFileName, Now() & ">> " & vbCrLf & strDebugLog)
            ds.Dispose()
            ds = Nothing

            ' Set browser system alert
            oVersaAssetsManagerSystemTools = Nothing
            ' Shown even when some rows failed or were skipped, because row outcomes appear only
            ' in the log.
            hdnSysMsg.Value = "Import Completed!"
        Catch er As Exception
            hdnSysMsg.Value = "An error has occurred during importing." & "\n\nSource: " & er.Source & "\nMessage: " & er.Message
        End Try
    End Sub
End Class
