' Uploads an Excel workbook, previews one of its sheets, lets the user map each sheet column to a
' keyset field, and then imports each row as a queue keyset. On a postback, a preview flag runs
' UploadExcel and then LoadExcel, which binds the sheet and builds the mapping grid through
' Mappings. An import flag re-reads the saved workbook in MSExcelImport, which converts each
' mapped cell with SetPropertyValue, and that turns names into IDs through GetQueueIDByName and
' GetKeyIDByName. Hidden fields carry state between requests: the upload folder GUID, the saved
' workbook path, the comma-separated mapping list and the message for the client. Every request
' also lists the saved mapping files and data-binds the page.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library
Imports System.IO
Imports System.Data.Common
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class KeysetImport
    Inherits System.Web.UI.Page

    Dim strImportMessage As String = String.Empty
    ''' <summary>
    ''' Filled by LoadExcel and then read by Mappings and MSExcelImport within the same request, so
    ''' its Tables(0) always holds the sheet read most recently.
    ''' </summary>
    Dim dsExcel As New DataSet
    ''' <summary>
    ''' Mappings adds the destination-field table here as Tables(0), and MappingRowDataBound binds
    ''' every dropdown to that table, so it has to be added before gvMapping is bound.
    ''' </summary>
    Dim oMappingDataSet As New DataSet
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim _strConnectionString As String = ""
    ''' <summary>
    ''' Only a default; LoadExcel replaces it with txtSheetName on each call.
    ''' </summary>
    Dim _strMSExcelSheetName As String = "Sheet1"
    ''' <summary>
    ''' Page_Load prefixes this with the temp folder on every request, because fields start again
    ''' from these initial values each time.
    ''' </summary>
    Dim _strDebugLogFileName As String = "KeysetImport_Log.txt"
    Dim _strMSExcelFilename As String = String.Empty
    ''' <summary>
    ''' Indexed by sheet column position (RowNum) in MappingRowDataBound, so the index must stay
    ''' within 0 to 200.
    ''' </summary>
    Dim aryMappingDestination(200) As String
    ''' <summary>
    ''' Rebuilt from hdnUpdateGUID in Page_Load before UploadExcel or IsUploadedFile run, and both
    ''' of them depend on it.
    ''' </summary>
    Dim strUploadDirectory As String = String.Empty
    ''' <summary>
    ''' When True, GetKeyIDByName only logs its inserts and returns 0, and the flag is passed on to
    ''' SetQueyeKeysetDetails.
    ''' </summary>
    Dim blnDebug As Boolean = False

    ''' <summary>
    ''' The order matters: the upload folder has to be set before any upload or path check, preview
    ''' runs before import, and the flags are cleared before the page is bound.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _strConnectionString = oGlobalSettings.VersaAssetsDSN
        _strDebugLogFileName = oGlobalSettings.TempFolder & "\" & _strDebugLogFileName

        If (Not Page.IsPostBack) Then
            Logging.EventSourceName = "belroLor"
            Logging.CreateLogFile(_strDebugLogFileName, 0)

            Logging.WriteToLogFile(_strDebugLogFileName, Now & " >> " & "Keyset Importing...")

            ' The GUID names a per-session folder under upload\, and keeping it in hdnUpdateGUID
            ' ties later postbacks to that same folder.
            hdnUpdateGUID.Value = System.Guid.NewGuid.ToString
            strUploadDirectory = Server.MapPath("upload\" & hdnUpdateGUID.Value)

            Logging.WriteToLogFile(_strDebugLogFileName, Now & " >> " & "Setup new session and upload directory """ & strUploadDirectory & """")
        Else
            Dim gUpload As System.Guid
            ' A missing or non-GUID hidden value is replaced with a fresh GUID, so the folder name
            ' is always a GUID string.
            If Not System.Guid.TryParse(hdnUpdateGUID.Value, gUpload) Then hdnUpdateGUID.Value = System.Guid.NewGuid.ToString
            strUploadDirectory = Server.MapPath("upload\" & hdnUpdateGUID.Value)

            If (IsNumeric(hdnPreview.Value) AndAlso CType(hdnPreview.Value, Integer) = 1) Then
                _strMSExcelFilename = UploadExcel()

                Logging.WriteToLogFile(_strDebugLogFileName, Now & " >> " & "Upload Excel File: " & _strMSExcelFilename)

                ' UploadExcel returns an empty string when nothing was saved, and then LoadExcel
                ' is skipped.
                If (_strMSExcelFilename <> "") Then
                    Logging.WriteToLogFile(_strDebugLogFileName, Now & " >> " & "Load Excel Sheet: " & _strMSExcelSheetName)

                    LoadExcel(_strMSExcelFilename)
                End If
            End If

            ' The import runs only when hdnExcelFilename passes IsUploadedFile, that is, when it
            ' names an .xls or .xlsx file directly inside this request's upload folder.
            If (IsNumeric(hdnDoImport.Value) AndAlso CType(hdnDoImport.Value, Integer) = 1 AndAlso IsUploadedFile(hdnExcelFilename.Value)) Then
                _strMSExcelFilename = hdnExcelFilename.Value
                Logging.WriteToLogFile(_strDebugLogFileName, Now & " >> " & "Start Importing...")

                MSExcelImport()
            End If
        End If

        ' Clearing the flags means a later postback from another control repeats neither the
        ' preview nor the import unless the client sets them again.
        hdnDoImport.Value = ""
        hdnPreview.Value = ""

        DisplayMappingFiles()

        Page.DataBind()
    End Sub
    ''' <summary>
    ''' Only the first posted file is used. The function returns the saved full path, or an empty
    ''' string when there was no file or the name was refused.
    ''' </summary>
    Function UploadExcel() As String
        Dim strFilename As String = String.Empty
        Dim intLastDot, intFilenameLeft As Integer

        If Request.Files.Count > 0 Then
            Dim file As HttpPostedFile = Request.Files(0)

            strFilename = file.FileName() ' "C:\temp\myfile.csv"
            ' Example: for "C:\temp\myfile.csv", Len gives 18 and InStrRev gives 8, so Mid(…, 9,
            ' 10) leaves "myfile.csv". With no backslash, InStrRev gives 0 and the whole name is
            ' kept.
            intLastDot = Len(strFilename)
            intFilenameLeft = InStrRev(strFilename, "\")
            strFilename = Mid(strFilename, intFilenameLeft + 1, intLastDot - intFilenameLeft)

            ' The folder is created before the name is checked, so a refused name still leaves an
            ' empty folder behind.
            If Not System.IO.Directory.Exists(strUploadDirectory) Then
                System.IO.Directory.CreateDirectory(strUploadDirectory)
            End If

            strFilename = strUploadDirectory & "\" & strFilename

            ' A file is written only if its name passes IsUploadedFile. A .csv like the one in the
            ' example fails the extension check, and the result is an empty string.
            If IsUploadedFile(strFilename) Then
                file.SaveAs(strFilename)
            Else
                strFilename = ""
            End If
        Else
            strFilename = ""
        End If

        ' Stored in the page so that the later import postback can find the file again.
        hdnExcelFilename.Value = strFilename

        Return strFilename
    End Function
    ''' <summary>
    ''' Accepts only strUploadDirectory plus "\" plus a bare name with no \ / : ; or quote
    ''' characters, ending in .xls or .xlsx, compared without regard to case. For example,
    ''' folder\Book.XLSX passes, while folder\sub\book.xls and Nothing both fail.
    ''' </summary>
    Private Function IsUploadedFile(ByVal strFile As String) As Boolean
        Dim strPrefix As String = strUploadDirectory & "\"
        If (strFile Is Nothing OrElse Not strFile.StartsWith(strPrefix, StringComparison.OrdinalIgnoreCase)) Then Return False
        Dim strName As String = strFile.Substring(strPrefix.Length)
        If (strName.IndexOfAny(New Char() {"\"c, "/"c, ":"c, ";"c, """"c}) <> -1) Then Return False
        Return strName.EndsWith(".xls", StringComparison.OrdinalIgnoreCase) OrElse strName.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Reads the chosen sheet into dsExcel. When the sheet has rows, it also shows the rows, builds
    ''' the mapping grid and enables the import button. Any exception is reported through hdnSysMsg
    ''' and is not rethrown.
    ''' </summary>
    Sub LoadExcel(ByVal strExcelFile As String, Optional ByVal initialise As Boolean = True)
        Dim da As System.Data.OleDb.OleDbConnection

        Dim strSql As String = String.Empty
        Dim intRowCount As Integer

        ' The driver settings follow the extension: Excel 12.0 Xml for .xlsx and Excel 8.0
        ' otherwise. HDR=YES takes column names from the first row, and IMEX=1 reads mixed-type
        ' columns as text. A path with no dot makes Substring(-1) throw, and the Catch reports it.
        Try
            ' The string passes OleDbConnectionStringBuilder first: where OleDb is not implemented (Mono) that throws
            ' before a connection is half made, whose finalizer would throw again and end the site's process.
            If (strExcelFile.Substring(strExcelFile.LastIndexOf(".")).ToLower = ".xlsx") Then
                da = New System.Data.OleDb.OleDbConnection(New System.Data.OleDb.OleDbConnectionStringBuilder("Provider=Microsoft.ACE.OLEDB.12.0; Data Source= " & strExcelFile & ";Extended Properties=""Excel 12.0 Xml;HDR=YES;IMEX=1;""").ConnectionString)
            Else
                da = New System.Data.OleDb.OleDbConnection(New System.Data.OleDb.OleDbConnectionStringBuilder("Provider=Microsoft.ACE.OLEDB.12.0; Data Source= " & strExcelFile & ";Extended Properties=""Excel 8.0;HDR=YES;IMEX=1;""").ConnectionString)
            End If

            ' Read on every call, so the import uses whatever sheet name is posted with the import
            ' request.
            _strMSExcelSheetName = txtSheetName.Value

            strSql = String.Empty
            ' Removing "]" keeps the name inside the brackets, and the "$" suffix addresses a
            ' worksheet; for example, "Sheet1" becomes SELECT * FROM [Sheet1$].
            strSql = "SELECT * FROM [" & Replace(_strMSExcelSheetName, "]", "") & "$]"
            Dim excelDA As New System.Data.OleDb.OleDbDataAdapter(strSql, da)

            ' Clearing first stops a second fill in the same request from appending rows to the
            ' existing table.
            dsExcel.Clear()
            excelDA.Fill(dsExcel)

            intRowCount = dsExcel.Tables(0).Rows.Count

            da.Close()

            ' For an empty sheet, neither grid is rebound and the import button is left as it was.
            If (intRowCount > 0) Then
                gvExcelSheet.DataSource = dsExcel.Tables(0)
                gvExcelSheet.DataBind()

                Mappings()

                btnImport.Disabled = False
            End If
        Catch ex As Exception
            ' VB does not expand \n, so the message holds literal backslash-n pairs for the client
            ' side to handle.
            hdnSysMsg.Value = "An error has occurred during loading of Excel file.\n\nSource: " & _
                ex.Source & "\nMessage: " & ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Header cells get the grid header style. Each data row gets a click handler that passes an
    ''' empty second argument, unlike the mapping-file rows.
    ''' </summary>
    Protected Sub ExcelRowDataBound(sender As Object, objArgs As GridViewRowEventArgs) Handles gvExcelSheet.RowDataBound
        If (objArgs.Row.RowType = DataControlRowType.Header) Then
            Dim i As Integer = 0
            Dim intFieldCount As Integer = objArgs.Row.Cells.Count - 1

            For i = 0 To intFieldCount
                objArgs.Row.Cells(i).CssClass = "datagridHeader"
            Next
        ElseIf (objArgs.Row.RowType = DataControlRowType.DataRow) Then
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this, '');"
        End If
    End Sub
    ''' <summary>
    ''' Runs strQuery as raw text and binds the first result table to the list. It can prepend a "{
    ''' Select Below }" item with value "0" and then selects the item whose value matches
    ''' intListValue, where 0 means no selection. The placeholder goes in before the search, so the
    ''' index found already allows for it.
    ''' </summary>
    Function Set_ListBox(oListControl As System.Web.UI.WebControls.ListBox, strQuery As String, strValueField As String, strTextField As String, blnSelectBelow As Boolean, intListValue As Integer) As Boolean
        Dim i As Integer = 0
        Dim oDatabase As Database = New SqlDatabase(_strConnectionString)
        Dim dsData As New DataSet

        dsData = oDatabase.ExecuteDataSet(CommandType.Text, strQuery)

        oListControl.DataSource = dsData.Tables(0).DefaultView
        oListControl.DataValueField = strValueField
        oListControl.DataTextField = strTextField
        oListControl.DataBind()

        If (blnSelectBelow = True) Then
            oListControl.Items.Insert(0, New System.Web.UI.WebControls.ListItem("{ Select Below }", "0"))
        End If

        If (intListValue <> 0) Then
            i = oListControl.Items.IndexOf(oListControl.Items.FindByValue(intListValue.ToString))

            If (i <> -1) Then
                oListControl.SelectedIndex = i
            End If
        End If

        dsData.Dispose()
        dsData = Nothing

        Return True
    End Function
    ''' <summary>
    ''' Builds two tables. The first holds the fixed destination choices offered in each dropdown,
    ''' and the second holds one row per sheet column, giving its name and position, and is bound to
    ''' gvMapping. Requires dsExcel to have been filled.
    ''' </summary>
    Function Mappings() As Boolean
        Dim strSql As String = String.Empty
        Dim dsData As New DataSet
        Dim dtNAValues As New System.Data.DataTable()
        Dim oDataColumn As DataColumn
        Dim strNAColumnName As String() = New String(4) {}
        Dim i As Integer = 0

        strNAColumnName(0) = "Source"
        strNAColumnName(1) = "Destination"
        strNAColumnName(2) = "RowNum"
        strNAColumnName(3) = "N/A"

        ' Only Source, Destination and RowNum become columns.
        For i = 0 To 2
            oDataColumn = New DataColumn
            oDataColumn.DataType = System.Type.[GetType]("System.String")
            oDataColumn.ColumnName = strNAColumnName(i)
            oDataColumn.ReadOnly = False

            dtNAValues.Columns.Add(oDataColumn)
        Next
        ' Row 0 holds the text shown in each dropdown, and row 1 holds the field name that
        ' SetPropertyValue switches on. "<ignore>" comes first, so it is the default selection.
        Dim strFields(1, 7) As String

        strFields(0, 0) = "<ignore>"
        strFields(1, 0) = "<ignore>"
        strFields(0, 1) = oGlobalSettings.SysLabels("SysLabel8")
        strFields(1, 1) = "QueueID"
        strFields(0, 2) = oGlobalSettings.SysLabels("SysLabel12")
        strFields(1, 2) = "PrimaryKeyID"
        strFields(0, 3) = oGlobalSettings.SysLabels("SysLabel13")
        strFields(1, 3) = "SecondaryKeyID"
        strFields(0, 4) = oGlobalSettings.SysLabels("SysLabel14")
        strFields(1, 4) = "TertiaryKeyID"
        strFields(0, 5) = oGlobalSettings.SysLabels("SysLabel11")
        strFields(1, 5) = "PriorityID"
        strFields(0, 6) = "Template"
        strFields(1, 6) = "TemplateID"
        strFields(0, 7) = "Message"
        strFields(1, 7) = "Message"

        Dim dtFields As New System.Data.DataTable()
        Dim oDataRow As DataRow

        oDataColumn = New DataColumn
        oDataColumn.DataType = System.Type.[GetType]("System.String")
        oDataColumn.ColumnName = "FieldName"
        oDataColumn.ReadOnly = False

        dtFields.Columns.Add(oDataColumn)

        oDataColumn = New DataColumn
        oDataColumn.DataType = System.Type.[GetType]("System.String")
        oDataColumn.ColumnName = "DBFieldName"
        oDataColumn.ReadOnly = False

        dtFields.Columns.Add(oDataColumn)

        For i = 0 To 7
            oDataRow = dtFields.NewRow

            oDataRow(0) = strFields(0, i)
            oDataRow(1) = strFields(1, i)

            dtFields.Rows.Add(oDataRow)
        Next

        ' This table must be Tables(0) of oMappingDataSet, because MappingRowDataBound binds each
        ' dropdown to Tables(0).
        oMappingDataSet.Tables.Add(dtFields)

        Dim dtData As New DataTable
        dtData = dsExcel.Tables(0)
        ' k is the last column index, so a sheet with no columns yields an empty mapping grid.
        Dim k As Integer = dtData.DataSet.Tables(0).Columns.Count - 1

        For i = 0 To k
            Dim dtRow As DataRow = dtNAValues.NewRow()
            dtRow(0) = dtData.DataSet.Tables(0).Columns(i).ColumnName

            Dim ddlFields As New DropDownList
            dtRow(1) = ddlFields
            ddlFields.Dispose()
            ddlFields = Nothing

            ' The column position is kept as a string. MappingRowDataBound turns it back into an
            ' integer, and MSExcelImport pairs mapping entry n with sheet column n, so this order
            ' must match the sheet.
            dtRow(2) = i.ToString

            dtNAValues.Rows.Add(dtRow)
        Next

        dsData.Tables.Add(dtNAValues)
        dsData.Tables(0).TableName = "Mappings"

        gvMapping.DataSource = dsData.Tables(0)
        gvMapping.DataBind()

        Return True
    End Function
    ''' <summary>
    ''' Writes one cell into the named property and returns an empty string on success, or the error
    ''' text on failure. Numbers are used as they are, text is looked up, and DBNull gets a default.
    ''' An unknown name matches no Case and changes nothing. Converting text such as "2.5" to
    ''' Integer rounds to even, giving 2, and a value outside Integer range throws, which comes back
    ''' as an error string.
    ''' </summary>
    Function SetPropertyValue(ByVal strPropertyName As String, ByVal objValue As Object, ByRef oQueueKeySetDetails As QueueKeySetDetails) As String
        Dim strError As String = String.Empty

        strError = ""

        Try
            Select strPropertyName
                Case "QueueID"
                    If (Not IsDBNull(objValue)) Then
                        If (Not IsNumeric(objValue)) Then
                            ' A queue name that is not found gives 0, which becomes -1.
                            ' MSExcelImport skips rows whose QueueID is -1, and an empty cell
                            ' leads to the same result.
                            oQueueKeySetDetails.QueueID = GetQueueIDByName(CType(objValue, String))
                            If (oQueueKeySetDetails.QueueID = 0) Then oQueueKeySetDetails.QueueID = -1
                        Else
                            oQueueKeySetDetails.QueueID = CType(objValue, Integer)
                        End If
                    Else
                        oQueueKeySetDetails.QueueID = -1
                    End If

                Case "PrimaryKeyID"
                    If (Not IsDBNull(objValue)) Then
                        If (Not IsNumeric(objValue)) Then
                            ' Non-numeric key text goes through GetKeyIDByName, which adds the key
                            ' when it does not exist yet, so importing can create new keys.
                            oQueueKeySetDetails.PrimaryKeyID = GetKeyIDByName(1, CType(objValue, String))
                        Else
                            oQueueKeySetDetails.PrimaryKeyID = CType(objValue, Integer)
                        End If
                    Else
                        oQueueKeySetDetails.PrimaryKeyID = 0
                    End If

                Case "SecondaryKeyID"
                    If (Not IsDBNull(objValue)) Then
                        If (Not IsNumeric(objValue)) Then
                            oQueueKeySetDetails.SecondaryKeyID = GetKeyIDByName(2, CType(objValue, String))
                        Else
                            oQueueKeySetDetails.SecondaryKeyID = CType(objValue, Integer)
                        End If
                    Else
                        oQueueKeySetDetails.SecondaryKeyID = 0
                    End If

                Case "TertiaryKeyID"
                    If (Not IsDBNull(objValue)) Then
                        If (Not IsNumeric(objValue)) Then
                            oQueueKeySetDetails.TertiaryKeyID = GetKeyIDByName(3, CType(objValue, String))
                        Else
                            oQueueKeySetDetails.TertiaryKeyID = CType(objValue, Integer)
                        End If
                    Else
                        oQueueKeySetDetails.TertiaryKeyID = 0
                    End If

                Case "PriorityID"
                    If (Not IsDBNull(objValue)) Then
                        If (Not IsNumeric(objValue)) Then
                            ' Priority and template accept only numbers, and text becomes 0
                            ' without any lookup.
                            oQueueKeySetDetails.PriorityID = 0
                        Else
                            oQueueKeySetDetails.PriorityID = CType(objValue, Integer)
                        End If
                    Else
                        oQueueKeySetDetails.PriorityID = 0
                    End If

                Case "TemplateID"
                    If (Not IsDBNull(objValue)) Then
                        If (Not IsNumeric(objValue)) Then
                            oQueueKeySetDetails.TemplateID = 0
                        Else
                            oQueueKeySetDetails.TemplateID = CType(objValue, Integer)
                        End If
                    Else
                        oQueueKeySetDetails.TemplateID = 0
                    End If

                Case "Message"
                    If (Not IsDBNull(objValue)) Then
                        oQueueKeySetDetails.Message = CType(objValue, String)
                    Else
                        oQueueKeySetDetails.Message = ""
                    End If
            End Select
        Catch ex As Exception
            strError = "Field: " & strPropertyName & " | Error: " & ex.Source & " - " & ex.Message
        End Try

        Return strError
    End Function
    ''' <summary>
    ''' For each sheet-column row, this puts the column name in a hidden field and binds the
    ''' destination dropdown to the field table from Mappings. It then preselects the first item
    ''' whose text matches aryMappingDestination(RowNum), ignoring case. With no match, the first
    ''' item, "&lt;ignore&gt;", stays selected.
    ''' </summary>
    Protected Sub MappingRowDataBound(sender As Object, objArgs As GridViewRowEventArgs) Handles gvMapping.RowDataBound
        If (objArgs.Row.RowType = DataControlRowType.DataRow) Then
            Dim oDataRow As DataRowView = CType(objArgs.Row.DataItem, DataRowView)
            Dim intIndex As Integer = 0

            intIndex = CType(oDataRow.Item("RowNum"), Integer)

            Dim hdnSource As HtmlControls.HtmlInputHidden = CType(objArgs.Row.FindControl("hdnSource"), HtmlControls.HtmlInputHidden)

            If Not (IsDBNull(oDataRow.Item("Source"))) Then
                hdnSource.Value = CStr(oDataRow.Item("Source"))
            Else
                hdnSource.Value = ""
            End If

            Dim lstDestination As WebControls.DropDownList = CType(objArgs.Row.FindControl("lstDestination"), WebControls.DropDownList)

            lstDestination.DataValueField = "DBFieldName"
            lstDestination.DataTextField = "FieldName"
            lstDestination.DataSource = oMappingDataSet.Tables(0).DefaultView
            lstDestination.DataBind()

            Dim i As Integer = 0
            Dim intItemCount As Integer = lstDestination.Items.Count - 1

            For i = 0 To intItemCount
                If (String.Compare(lstDestination.Items(i).Text, aryMappingDestination(intIndex), True) = 0) Then
                    lstDestination.Items(i).Selected = True

                    Exit For
                End If
            Next

            lstDestination.Dispose()
            lstDestination = Nothing

            hdnSource.Dispose()
            hdnSource = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Lists every *.mp file in the mappings folder together with its creation and last-write
    ''' times. The times go into string columns, so they are formatted by the current culture.
    ''' GetFiles throws if the folder does not exist, and nothing here catches that.
    ''' </summary>
    Sub DisplayMappingFiles()
        Dim strColumnName As String() = New String(2) {}
        Dim oDataTable As New DataTable()
        Dim oDataColumn As DataColumn
        Dim oDataRow As DataRow
        Dim i As Integer = 0

        strColumnName(0) = "Filename"
        strColumnName(1) = "DateEntered"
        strColumnName(2) = "LastUpdated"

        For i = 0 To 2
            oDataColumn = New DataColumn

            oDataColumn = New DataColumn
            oDataColumn.DataType = System.Type.[GetType]("System.String")
            oDataColumn.ColumnName = strColumnName(i)
            oDataColumn.ReadOnly = False

            oDataTable.Columns.Add(oDataColumn)
        Next

        Dim strPath As String = Server.MapPath("mappings")
        Dim oDirectory As New IO.DirectoryInfo(strPath)
        Dim oFiles() As FileInfo = oDirectory.GetFiles("*.mp")
        Dim oFile As FileInfo

        For Each oFile In oFiles
            oDataRow = oDataTable.NewRow()
            oDataRow(0) = oFile.Name
            oDataRow(1) = oFile.CreationTime
            oDataRow(2) = oFile.LastWriteTime

            oDataTable.Rows.Add(oDataRow)
        Next

        gvMappingFiles.DataSource = oDataTable
        gvMappingFiles.DataBind()
    End Sub
    ''' <summary>
    ''' Each mapping-file row passes its file name to client click and double-click handlers.
    ''' </summary>
    Protected Sub MappingFilesRowDataBound(sender As Object, objArgs As GridViewRowEventArgs) Handles gvMappingFiles.RowDataBound
        If (objArgs.Row.RowType = DataControlRowType.DataRow) Then
            Dim oDataRow As DataRowView = CType(objArgs.Row.DataItem, DataRowView)

            Dim strFilename As String = String.Empty

            If Not (IsDBNull(oDataRow.Item("Filename"))) Then
                strFilename = CStr(oDataRow.Item("Filename"))
            End If

            ' Single quotes are escaped with a backslash to keep the name a valid script string;
            ' for example, O'Neil.mp becomes 'O\'Neil.mp'.
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this, '" & Replace(strFilename, "'", "\'") & "');"
            objArgs.Row.Attributes("ondblclick") = "CmdRecordDblClick(this, '" & Replace(strFilename, "'", "\'") & "');"
        End If
    End Sub
    ''' <summary>
    ''' Parameterised exact-name lookup that returns the first matching QueueID, or 0 when no row
    ''' matches. A Nothing name is sent as an empty string.
    ''' </summary>
    Function GetQueueIDByName(ByVal strQueueName As String) As Integer
        Dim strSql As String = String.Empty
        Dim intQueueID As Integer

        Dim oDatabase As Database = New SqlDatabase(_strConnectionString)

        strSql = "SELECT QueueID FROM tbl_Queues WHERE QueueName = @QueueName"

        Dim oCommand As DbCommand = oDatabase.GetSqlStringCommand(strSql)
        oDatabase.AddInParameter(oCommand, "@QueueName", DbType.String, If(strQueueName, String.Empty))

        Dim objReader As SqlClient.SqlDataReader

        objReader = CType(oDatabase.ExecuteReader(oCommand), SqlClient.SqlDataReader)

        If (objReader.Read) Then
            intQueueID = CType(objReader("QueueID"), Integer)
        End If

        objReader.Close()
        objReader = Nothing

        Return intQueueID
    End Function
    ''' <summary>
    ''' Levels 1 to 3 choose the primary, secondary or tertiary key table, and any other level
    ''' returns 0 without querying. If the lookup returns 0, the key is inserted and its new ID is
    ''' read back, so an existing key stored with ID 0 is handled as missing.
    ''' </summary>
    Function GetKeyIDByName(ByVal Level As Integer, ByVal strKeyName As String) As Integer
        Dim intKeyID As Integer = 0
        Dim strSql As String = String.Empty

        Dim oDatabase As Database = New SqlDatabase(_strConnectionString)

        Select Case Level
            Case 1
                strSql = "SELECT PrimaryKeyID As KeyID FROM tbl_PrimaryKeys WHERE PrimaryKey = @KeyName"
            Case 2
                strSql = "SELECT SecondaryKeyID As KeyID FROM tbl_SecondaryKeys WHERE SecondaryKey = @KeyName"
            Case 3
                strSql = "SELECT TertiaryKeyID As KeyID FROM tbl_TertiaryKeys WHERE TertiaryKey = @KeyName"
            Case Else
                strSql = ""
        End Select

        If Not (strSql = "") Then
            Dim objReader As SqlClient.SqlDataReader
            Dim oCommand As DbCommand = oDatabase.GetSqlStringCommand(strSql)
            oDatabase.AddInParameter(oCommand, "@KeyName", DbType.String, If(strKeyName, String.Empty))

            objReader = CType(oDatabase.ExecuteReader(oCommand), SqlClient.SqlDataReader)

            If (objReader.Read) Then
                intKeyID = CType(objReader("KeyID"), Integer)
            End If

            objReader.Close()

            ' The "Added New" line is logged before the insert runs, and in debug mode as well.
            If (intKeyID = 0) Then
                Select Case Level
                    Case 1
                        ' One batch inserts the key and then selects the row whose ID equals
                        ' @@IDENTITY, the last identity value generated on that connection.
                        strSql = "INSERT INTO tbl_PrimaryKeys (PrimaryKey) VALUES (@KeyName); SELECT PrimaryKeyID As KeyID FROM tbl_PrimaryKeys WHERE (PrimaryKeyID = @@IDENTITY)"

                        Logging.WriteToLogFile(_strDebugLogFileName, Now & " >> " & "Added New " & oGlobalSettings.SysLabels("SysLabel12"))
                    Case 2
                        strSql = "INSERT INTO tbl_SecondaryKeys (SecondaryKey) VALUES (@KeyName); SELECT SecondaryKeyID As KeyID FROM tbl_SecondaryKeys WHERE (SecondaryKeyID = @@IDENTITY)"

                        Logging.WriteToLogFile(_strDebugLogFileName, Now & " >> " & "Added New " & oGlobalSettings.SysLabels("SysLabel13"))
                    Case 3
                        strSql = "INSERT INTO tbl_TertiaryKeys (TertiaryKey) VALUES (@KeyName); SELECT TertiaryKeyID As KeyID FROM tbl_TertiaryKeys WHERE (TertiaryKeyID = @@IDENTITY)"

                        Logging.WriteToLogFile(_strDebugLogFileName, Now & " >> " & "Added New " & oGlobalSettings.SysLabels("SysLabel14"))
                    Case Else
                        strSql = ""
                End Select

                If Not (strSql = "") Then
                    If Not (blnDebug) Then
                        oCommand = oDatabase.GetSqlStringCommand(strSql)
                        oDatabase.AddInParameter(oCommand, "@KeyName", DbType.String, If(strKeyName, String.Empty))

                        objReader = CType(oDatabase.ExecuteReader(oCommand), SqlClient.SqlDataReader)

                        If (objReader.Read) Then
                            intKeyID = CType(objReader("KeyID"), Integer)
                        End If

                        objReader.Close()
                    Else
                        Logging.WriteToLogFile(_strDebugLogFileName, Now & " >> " & strSql & " (@KeyName = " & strKeyName & ")")
                    End If
                End If
            End If

            objReader = Nothing
        End If

        oDatabase = Nothing

        Return intKeyID
    End Function
    ''' <summary>
    ''' Re-reads the saved workbook, then builds a keyset object for each data row from the mapped
    ''' columns. A row is skipped when any conversion fails or its QueueID is -1. Otherwise the
    ''' keyset is added unless GetQueueKeysetDetails reports that it already exists.
    ''' </summary>
    Sub MSExcelImport()
        Dim dsData As New DataSet
        Dim strFieldMappings As String()
        Dim strFieldName As String = String.Empty
        Dim oData As Object
        Dim intRow, intCol As Integer
        Dim intMappingCount As Integer = 0
        Dim strSql As String = String.Empty
        Dim strQueueKeySet As String = String.Empty
        Dim strError As String = String.Empty
        Dim strNewKeysetInfo As String = String.Empty
        Dim blnRowErrors As Boolean = False

        Try
            ' Entry n of the comma-separated list names the field for sheet column n. If the list
            ' has more entries than the sheet has columns, Item(intCol) throws, and the Catch ends
            ' the import after the earlier rows have been processed.
            strFieldMappings = Split(hdnMappingFields.Value, ",")

            LoadExcel(_strMSExcelFilename, False)
            dsData = dsExcel

            For intRow = 0 To dsData.Tables(0).Rows.Count - 1
                Dim oQueueKeySetDetails As New QueueKeySetDetails With {.ConnectionString = _strConnectionString}

                strQueueKeySet = ""

                ' Every mapped column is converted even after an earlier error, and key lookups
                ' can insert new keys as they go. New keys can therefore be added for rows that
                ' are skipped in the end.
                For intCol = 0 To strFieldMappings.Length - 1
                    strFieldName = strFieldMappings(intCol)
                    oData = dsData.Tables(0).Rows(intRow).Item(intCol)

                    If (strFieldName <> "<ignore>") Then
                        strError = SetPropertyValue(strFieldName, oData, oQueueKeySetDetails)

                        If (strError <> "") Then
                            ' Errors are appended after a leading ", ", so the log reads, for
                            ' example, "Row 3 skipped, Field: QueueID | Error: …".
                            strQueueKeySet &= ", " & strError
                        End If
                    End If
                Next

                If (strQueueKeySet <> "") Then
                    ' The row number counts data rows from 1, because HDR=YES consumes the header
                    ' row.
                    Logging.WriteToLogFile(_strDebugLogFileName, Now & " >> " & "Row " & (intRow + 1).ToString & " skipped" & strQueueKeySet)
                    blnRowErrors = True
                ElseIf (oQueueKeySetDetails.QueueID <> -1) Then
                    If (oQueueKeySetDetails.GetQueueKeysetDetails() = False) Then
                        oQueueKeySetDetails.SetQueyeKeysetDetails(_strDebugLogFileName, blnDebug)

                        strNewKeysetInfo = "New Keyset Added! QueueID: " & oQueueKeySetDetails.QueueID.ToString & " PrimaryKeyID: " & oQueueKeySetDetails.PrimaryKeyID.ToString & " SecondaryKeyID: " & oQueueKeySetDetails.SecondaryKeyID.ToString & " TertiaryKeyID: " & oQueueKeySetDetails.TertiaryKeyID.ToString

                        Logging.WriteToLogFile(_strDebugLogFileName, Now & " >> " & strNewKeysetInfo)
                    Else
                        strNewKeysetInfo = "Keyset Already Exists! QueueID: " & oQueueKeySetDetails.QueueID.ToString & " PrimaryKeyID: " & oQueueKeySetDetails.PrimaryKeyID.ToString & " SecondaryKeyID: " & oQueueKeySetDetails.SecondaryKeyID.ToString & " TertiaryKeyID: " & oQueueKeySetDetails.TertiaryKeyID.ToString

                        Logging.WriteToLogFile(_strDebugLogFileName, Now & " >> " & strNewKeysetInfo)
                    End If
                End If

                oQueueKeySetDetails = Nothing
            Next

            Logging.WriteToLogFile(_strDebugLogFileName, Now & " >> " & "Import Complete!")

            dsData.Dispose()
            dsData = Nothing

            ' The message only says that some rows were skipped, and the log file has the details.
            hdnSysMsg.Value = If(blnRowErrors, "Import Completed! Some rows were skipped, see the log file.", "Import Completed!")
        Catch ex As Exception
            hdnSysMsg.Value = "An error has occurred during importing.\n\nSource: " & _
                ex.Source & "\nMessage: " & ex.Message
        End Try
    End Sub
End Class
