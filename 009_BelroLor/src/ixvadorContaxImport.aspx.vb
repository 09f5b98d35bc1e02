' Uploads an Excel workbook, previews one of its sheets, lets the user pair each sheet column with
' a destination field, then passes the data to ContactsImport. Control is driven by hidden fields
' set in the browser: hdnPreview=1 uploads and loads the file, and hdnDoImport=1 reloads the saved
' file and runs the import. The GUID in hdnUpdateGUID names the upload subfolder, so the file
' saved by the preview postback can be found again by the import postback. LoadExcel fills dsExcel
' and then calls Mappings, which fills oContactsFieldNamesDataSet; the grid row handlers and
' MSExcelImport read these, so that order must hold. Outcomes and errors reach the browser through
' hdnSysMsg.
#Region "$Header: $"
Imports System.Data.OleDb
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports AlreRen.belroLor.Library
#End Region

Partial Public Class ixvadorContaxImport
    Inherits System.Web.UI.Page

    Private strImportMessage As String = String.Empty
    ''' <summary>
    ''' Holds the sheet read by LoadExcel as Tables(0); Mappings and MSExcelImport both read that
    ''' table, so it is only meaningful after a successful load in the same request.
    ''' </summary>
    Private dsExcel As New DataSet
    ''' <summary>
    ''' Mappings adds the destination field table, with FieldName as the label and DBFieldName as
    ''' the value; MappingRowDataBound binds every dropdown to its Tables(0), and the same set goes
    ''' to ContactsImport.
    ''' </summary>
    Private oContactsFieldNamesDataSet As New DataSet
    Private oMappingsDataSet As New DataSet
    Private oGlobalSettings As New GlobalSettings

    Private _strConnectionString As String = ""
    Private _strMSExcelSheetName As String = "Sheet1"
    Private _strDebugLogFileName As String = "ixvadorContaxImport_Log.txt"
    Private _strMSExcelFilename As String = String.Empty
    ''' <summary>
    ''' Indexed by sheet column position (RowNum) from 0 to 200; MappingRowDataBound preselects the
    ''' dropdown item whose text matches the entry, and an entry left as Nothing selects no item.
    ''' </summary>
    Private aryMappingDestination(200) As String
    Private strUploadDirectory As String = String.Empty

#Region "Form Events"

#Region "Page_Load"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '// Initialize variables.
        _strConnectionString = oGlobalSettings.CRMDSN
        ' The log sits in the configured temp folder; the same full path is later handed to
        ' ContactsImport.
        _strDebugLogFileName = oGlobalSettings.TempFolder & "\" & _strDebugLogFileName
        '// Set the current doc GUID so that we know where exactly to restore the excel file.
        If Not Me.Page.IsPostBack Then
            ' A fresh GUID on first load gives this upload its own subfolder, and the hidden field
            ' carries it to later postbacks.
            hdnUpdateGUID.Value = System.Guid.NewGuid.ToString()
            '// Specify where to upload the file
            strUploadDirectory = Server.MapPath("upload\" & hdnUpdateGUID.Value)
            ' The lists are filled only on first load and rely on view state to keep their items
            ' on postbacks.
            SetImportAs()
            SetLookupVia()
        Else
            '// Specify where to upload the file
            Dim guidUpdate As System.Guid
            ' Reparsing means the folder name is always a formatted GUID; a posted value that is
            ' not a GUID is replaced by a new one, which points at an empty folder.
            If Not System.Guid.TryParse(hdnUpdateGUID.Value, guidUpdate) Then
                hdnUpdateGUID.Value = System.Guid.NewGuid.ToString()
            Else
                hdnUpdateGUID.Value = guidUpdate.ToString()
            End If
            strUploadDirectory = Server.MapPath("upload\" & hdnUpdateGUID.Value)
            ' A non-numeric or empty flag skips the preview, so an ordinary postback does not
            ' re-upload.
            If IsNumeric(hdnPreview.Value) Then
                If CInt(hdnPreview.Value) = 1 Then
                    '// Doing a preview.
                    _strMSExcelFilename = UploadExcel()
                    If _strMSExcelFilename <> "" Then
                        LoadExcel(_strMSExcelFilename)
                    End If
                End If
            End If
            '// Test if perform import
            If IsNumeric(hdnDoImport.Value) Then
                ' Only the file name part of the posted path is kept and rejoined to this
                ' request's upload folder; names holding ';' or '"' are refused because LoadExcel
                ' places the path inside a connection string with a quoted Extended Properties
                ' value.
                If CInt(hdnDoImport.Value) = 1 AndAlso Path.GetFileName(hdnExcelFilename.Value).IndexOfAny(New Char() {";"c, """"c}) = -1 Then
                    _strMSExcelFilename = Path.Combine(strUploadDirectory, Path.GetFileName(hdnExcelFilename.Value))
                    MSExcelImport()
                End If
            End If
        End If
        ' Both flags are cleared before DataBind renders them, so the next postback repeats
        ' neither the preview nor the import unless the browser sets them again.
        hdnDoImport.Value = ""
        hdnPreview.Value = ""
        '// Displays Maping Files
        DisplayMappingFiles()
        '// Databind the whole page.
        Me.Page.DataBind()
    End Sub

#End Region

#End Region
#Region "Upload Excel File"

    ''' <summary>
    ''' Saves the first posted file and returns its full server path, or "" when no file was posted
    ''' or its extension is not .xls or .xlsx; the path is also put in hdnExcelFilename for the
    ''' later import postback.
    ''' </summary>
    Function UploadExcel() As String
        '// The if statement is used to verify
        Dim strFileName As String = String.Empty
        If Request.Files.Count > 0 Then
            Dim file As HttpPostedFile = Request.Files(0)
            '// Initialize file properies.
            strFileName = file.FileName
            '// Extract only filename and ignore the path.
            Dim intL As Integer = Len(strFileName)
            ' Strips a client-side Windows path: for "C:\data\list.xlsx" the length is 17 and the
            ' last backslash is at 8, so Mid from 9 for 9 characters gives "list.xlsx";
            ' Path.GetFileName then removes any remaining separators.
            Dim intStart As Integer = InStrRev(strFileName, "\")
            strFileName = Mid(strFileName, intStart + 1, intL - intStart)
            strFileName = Path.GetFileName(strFileName)
            ' Lowercasing lets ".XLSX" pass the check below.
            Dim strExtension As String = Path.GetExtension(strFileName).ToLower()
            If strExtension <> ".xls" AndAlso strExtension <> ".xlsx" Then
                hdnSysMsg.Value = "Only Excel files (.xls, .xlsx) can be uploaded."
                hdnExcelFilename.Value = ""
                Return ""
            End If
            If Not (System.IO.Directory.Exists(strUploadDirectory)) Then

                '// Create a directory because it does not exist.
                System.IO.Directory.CreateDirectory(strUploadDirectory)
            End If
            strFileName = strUploadDirectory & "\" & strFileName
            '// Save the excel file.
            file.SaveAs(strFileName)
        Else
            strFileName = ""
        End If
        ' On an unsupported extension the method returns early, so this only records a saved path
        ' or "".
        hdnExcelFilename.Value = strFileName
        Return strFileName
    End Function

    ''' <summary>
    ''' Reads the whole sheet named in txtSheetName into dsExcel through the ACE OleDb provider; any
    ''' failure, including one rethrown from Mappings, is reported in hdnSysMsg instead of being
    ''' thrown.
    ''' </summary>
    Sub LoadExcel(strExcelFile As String)

        Try
            '// Variable Declarations
            Dim dbExcel As OleDbConnection
            '// The string passes OleDbConnectionStringBuilder first: where OleDb is not implemented (Mono) that throws
            '// before a connection is half made, whose finalizer would throw again and end the site's process.
            If strExcelFile.Substring(strExcelFile.LastIndexOf(".")).ToLower = ".xlsx" Then
                '// This is the connection string for when an Excel file is open.
                dbExcel = New OleDbConnection(New OleDbConnectionStringBuilder("Provider=Microsoft.ACE.OLEDB.12.0; Data Source= " & strExcelFile & ";Extended Properties=""Excel 12.0 Xml;HDR=YES;IMEX=1;""").ConnectionString)
            Else
                '// This is the connection string for when an Excel file is open.
                dbExcel = New OleDbConnection(New OleDbConnectionStringBuilder("Provider=Microsoft.ACE.OLEDB.12.0; Data Source= " & strExcelFile & ";Extended Properties=""Excel 8.0;HDR=YES;IMEX=1;""").ConnectionString)
            End If
            _strMSExcelSheetName = txtSheetName.Value
            Dim strSQL As String = String.Empty
            ' "]" is removed so the name cannot close the bracketed identifier, and "$" marks a
            ' worksheet: "Sheet1" becomes SELECT * FROM [Sheet1$]; with HDR=YES the first row
            ' supplies the column names.
            strSQL = "SELECT * FROM [" & _strMSExcelSheetName.Replace("]", "") & "$]"
            Dim adpExcel = New OleDbDataAdapter(strSQL, dbExcel)
            ' Clearing first keeps a repeat load from appending rows to those already held.
            dsExcel.Clear()
            adpExcel.Fill(dsExcel)
            Dim intCount As Integer
            intCount = dsExcel.Tables(0).Rows.Count
            dbExcel.Close()

            '// Databind the datagrid to display Excel Import preview.
            If intCount > 0 Then
                '// Display.
                gvExcelSheet.DataSource = dsExcel.Tables(0)
                ' Mappings is called only when the sheet has at least one row, so an empty sheet
                ' shows no mapping grid and leaves btnImport as it was.
                gvExcelSheet.DataBind()
                '// Load Mappings.
                Mappings()
                btnImport.Disabled = False
            End If

        Catch objException As Exception
            '// Display error message.
            hdnSysMsg.Value = "An error has occurred during loading of Excel file.\n\n" & _
                    "Source: " & objException.Source & "\n" & _
                    "Message: " & objException.Message
        End Try

    End Sub

    ''' <summary>
    ''' Header cells get the grid style; each data row gets a click handler with an empty name,
    ''' unlike the mapping file rows.
    ''' </summary>
    Protected Sub ExcelRowDataBound(ByVal sender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvExcelSheet.RowDataBound
        If objArgs.Row.RowType = DataControlRowType.Header Then
            Dim intIndex As Integer = 0
            '// Applies style to <th></th> tags. 
            For intIndex = 0 To (objArgs.Row.Cells.Count - 1)
                objArgs.Row.Cells(intIndex).CssClass = "datagridHeader"
            Next intIndex
        Else
            If objArgs.Row.RowType = DataControlRowType.DataRow Then
                '// Append the row with a click handler.
                objArgs.Row.Attributes("onclick") = "CmdRecordClick(this, '');"

            End If
        End If
    End Sub

#End Region
#Region "List Box Methods"

    ''' <summary>
    ''' Fills a list from a SQL query on the CRM connection, optionally puts a "{ Select Below }"
    ''' item with value "0" first, and selects the item whose value equals intListValue when that is
    ''' not zero and is found.
    ''' </summary>
    Function Set_ListBox(ByVal oListControl As ListBox, ByVal strQuery As String, ByVal strValueField As String, ByVal strTextField As String, ByVal blnSelectBelow As Boolean, ByVal intListValue As Integer) As Boolean

        Dim intIndex As Integer = 0
        '// DB Connection to the DSN Path Specified found in Webconfig
        Dim objDB As New SqlDatabase(_strConnectionString)
        Dim objDs As New DataSet

        objDs = objDB.ExecuteDataSet(CommandType.Text, strQuery)

        '// Bind the dataset to the list control.
        oListControl.DataSource = objDs.Tables(0).DefaultView
        oListControl.DataValueField = strValueField
        oListControl.DataTextField = strTextField
        oListControl.DataBind()
        If blnSelectBelow = True Then
            '// Beginning of the list box just put a select below one.
            oListControl.Items.Insert(0, New ListItem("{ Select Below }", "0"))
        End If
        ' Zero means "no preselection", which also keeps the placeholder value "0" from being
        ' sought.
        If intListValue <> 0 Then
            intIndex = oListControl.Items.IndexOf(oListControl.Items.FindByValue(intListValue.ToString()))
            If intIndex <> -1 Then
                '// Bind the list selected index.
                oListControl.SelectedIndex = intIndex
            End If
        End If
        objDs.Dispose()
        objDs = Nothing
        Return True
    End Function

    ''' <summary>
    ''' The item order is relied on: Mappings and MSExcelImport test SelectedIndex 1, 2 and 3, with
    ''' the placeholder at 0.
    ''' </summary>
    Function SetImportAs() As Boolean

        '// Insert Options into the List box.
        lstImportAs.Items.Add(New ListItem("{ Select Below }", 0))
        lstImportAs.Items.Add(New ListItem("belroLor Contacts", 1))
        lstImportAs.Items.Add(New ListItem("velveRex Contacts", 2))
        lstImportAs.Items.Add(New ListItem("velveRex Organisations", 3))
        lstImportAs.SelectedIndex = 0
        lstImportAs.Enabled = True
        Return True
    End Function

    ''' <summary>
    ''' SelectedIndex is passed unchanged to ContactsImport, so the position of each option carries
    ''' its meaning and the order must stay as it is.
    ''' </summary>
    Function SetLookupVia() As Boolean

        lstLookupVia.Items.Clear()
        lstLookupVia.Items.Add(New ListItem("Auto Detect", 0))
        lstLookupVia.Items.Add(New ListItem("Username", 1))
        lstLookupVia.Items.Add(New ListItem("Email", 2))
        lstLookupVia.Items.Add(New ListItem("EmployeeID", 3))
        lstLookupVia.Items.Add(New ListItem("First Name and Last Name", 4))
        lstLookupVia.Items.Add(New ListItem("First Name, Middle Name and Last Name", 5))
        lstLookupVia.SelectedIndex = 0
        Return True

    End Function


#End Region
#Region "Mapping Methods"

    ''' <summary>
    ''' Builds the destination field list from an XML mapping file chosen by the import type, then a
    ''' Mappings table with one row per sheet column, and binds gvMapping; dsExcel must already be
    ''' loaded.
    ''' </summary>
    Function Mappings() As Boolean
        Dim strColumns As String = String.Empty
        Dim dtTable As New Data.DataTable
        Dim strAryHeader(4) As String
        Dim i As Integer = 0

        '// Initializations.
        strAryHeader(0) = "Source"
        strAryHeader(1) = "Destination"
        ' RowNum holds the column position that MappingRowDataBound uses as an index into
        ' aryMappingDestination; only the first three headers become columns, since the loop stops
        ' at 2.
        strAryHeader(2) = "RowNum"
        strAryHeader(3) = "N/A"

        '// Set column headers.
        For i = 0 To 2
            Dim oColSource As New DataColumn()
            oColSource.DataType = System.Type.GetType("System.String")
            oColSource.ColumnName = strAryHeader(i)
            oColSource.ReadOnly = False
            dtTable.Columns.Add(oColSource)
        Next i

        '// Contacts Field Names.
        Dim aryMapFields(1, 200) As String
        ' Slot 0 is the "<ignore>" option, so every dropdown offers it first; XML fields fill from
        ' slot 1 onward.
        aryMapFields(0, 0) = "<ignore>"
        aryMapFields(1, 0) = "<ignore>"

        '// Load Contacts Field Names
        Dim xmlFileName As String = ""

        ' Index 0, the placeholder, falls to Case Else and uses the velveRex contact mapping.
        Select Case lstImportAs.SelectedIndex
            Case 1
                xmlFileName = "belroLorContactMapping.xml"
            Case 2
                xmlFileName = "velveRexContactMapping.xml"
            Case 3
                xmlFileName = "velveRexOrganizationMapping.xml"
            Case Else
                xmlFileName = "velveRexContactMapping.xml"
        End Select

        Try
            Dim doc As New System.Xml.XmlDocument
            ' The file is read from the page's own folder; each Column child of a DataMappings
            ' element fills one slot, with its "default" attribute as the value and "label" as the
            ' text, and j advances per Column even if both attributes are missing.
            doc.Load(Server.MapPath("") & "\" & xmlFileName)
            Dim docNodesToProcess As System.Xml.XmlNodeList = doc.GetElementsByTagName("DataMappings")
            Dim docNodeToProcess As System.Xml.XmlNode
            Dim docChildNodes As System.Xml.XmlNodeList
            Dim docFieldNodes As System.Xml.XmlNodeList
            Dim docAttributes As System.Xml.XmlAttributeCollection
            Dim docAttribute As System.Xml.XmlAttribute
            Dim j As Integer = 1
            For Each docNodeToProcess In docNodesToProcess
                docChildNodes = docNodeToProcess.ChildNodes
                For Each docNodeChild As System.Xml.XmlNode In docChildNodes
                    docFieldNodes = docNodeChild.ChildNodes()
                    docAttributes = docNodeChild.Attributes()
                    If String.Compare(docNodeChild.Name, "Column") = 0 Then
                        For Each docAttribute In docAttributes
                            If String.Compare(docAttribute.Name, "default") = 0 Then
                                aryMapFields(0, j) = docAttribute.Value
                            End If
                            If String.Compare(docAttribute.Name, "label") = 0 Then
                                aryMapFields(1, j) = docAttribute.Value
                            End If
                        Next
                        j += 1
                    End If
                Next
            Next
        Catch objException As Exception
            ' Rethrown so LoadExcel's handler reports the failure in hdnSysMsg.
            Throw
        End Try

        '// Set Destination fields.
        Dim dtDestination As DataTable
        Dim dcColDestination As DataColumn
        dtDestination = New DataTable()

        '// Set Destination columns.
        dcColDestination = New DataColumn()
        dcColDestination.DataType = System.Type.GetType("System.String")
        dcColDestination.ColumnName = "FieldName"
        dcColDestination.ReadOnly = False
        dtDestination.Columns.Add(dcColDestination)

        dcColDestination = New DataColumn()
        dcColDestination.DataType = System.Type.GetType("System.String")
        dcColDestination.ColumnName = "DBFieldName"
        dcColDestination.ReadOnly = False
        dtDestination.Columns.Add(dcColDestination)

        For i = 0 To 200
            ' Slots without a label are skipped: a Column with label "Email" and default
            ' "EmailAddress" gives the option text "Email" with value "EmailAddress", while one
            ' lacking a label gives no option.
            If aryMapFields(1, i) <> "" Then
                Dim drNew As DataRow = dtDestination.NewRow()
                drNew(0) = aryMapFields(1, i)
                drNew(1) = aryMapFields(0, i)
                dtDestination.Rows.Add(drNew)
            End If
        Next i
        oContactsFieldNamesDataSet.Tables.Add(dtDestination)

        '// Set source columns.
        Dim dtSource As DataTable
        dtSource = New DataTable()
        ' The loop walks the loaded sheet's columns in order, so row N of the Mappings table
        ' describes sheet column N.
        dtSource = dsExcel.Tables(0)

        '// Populate Mapping Destination.
        For intCount As Integer = 0 To dtSource.DataSet.Tables(0).Columns.Count - 1
            Dim drowNew As DataRow
            drowNew = dtTable.NewRow
            drowNew(0) = dtSource.DataSet.Tables(0).Columns(intCount).ColumnName
            Dim lstDestination As New DropDownList
            ' MappingRowDataBound reads only Source and RowNum and builds its own dropdown from
            ' the grid template, so this cell does not set the control that is shown.
            drowNew(1) = lstDestination
            lstDestination.Dispose()
            lstDestination = Nothing
            drowNew(2) = intCount.ToString
            dtTable.Rows.Add(drowNew)
        Next intCount

        '// Export to dataset.
        oMappingsDataSet.Tables.Add(dtTable)
        oMappingsDataSet.Tables(0).TableName = "Mappings"
        '// Set the datasource for the datagrid for DESKTOP.
        gvMapping.DataSource = oMappingsDataSet.Tables(0)
        ' Binding raises MappingRowDataBound for every row, which needs oContactsFieldNamesDataSet
        ' filled above.
        gvMapping.DataBind()
        Return True

    End Function

    ''' <summary>
    ''' For each mapping row, puts the sheet column name in the hidden hdnSource field and binds the
    ''' row's dropdown to the destination fields, preselecting by label.
    ''' </summary>
    Protected Sub MappingRowDataBound(ByVal sender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvMapping.RowDataBound
        If objArgs.Row.RowType = DataControlRowType.DataRow Then
            '// Bind the dropdown list box.
            Dim drTemp As DataRowView = CType(objArgs.Row.DataItem, DataRowView)
            Dim intIndex As Integer = 0

            intIndex = CType(drTemp("RowNum"), Integer)
            Dim hdnInput As HtmlInputHidden
            hdnInput = CType(objArgs.Row.FindControl("hdnSource"), HtmlInputHidden)
            If Not IsDBNull(drTemp("Source")) Then
                hdnInput.Value = CType(drTemp("Source"), String)
            Else
                hdnInput.Value = ""
            End If

            Dim lstDestination As DropDownList
            lstDestination = CType(objArgs.Row.FindControl("lstDestination"), DropDownList)
            lstDestination.DataValueField = "DBFieldName"
            lstDestination.DataTextField = "FieldName"
            lstDestination.DataSource = oContactsFieldNamesDataSet.Tables(0).DefaultView
            lstDestination.DataBind()
            '// Sets the selected index on the dropdown list box.
            Dim intLoop As Integer = 0
            For intLoop = 0 To lstDestination.Items.Count - 1
                ' The comparison ignores case and uses the visible label, not the DBFieldName
                ' value; only the first match is selected.
                If String.Compare(lstDestination.Items.Item(intLoop).Text, aryMappingDestination(intIndex), True) = 0 Then
                    lstDestination.Items.Item(intLoop).Selected = True
                    Exit For
                End If
            Next intLoop
            lstDestination.Dispose()
            lstDestination = Nothing
            hdnInput.Dispose()
            hdnInput = Nothing
        End If

    End Sub

#End Region
#Region "MappingFiles Methods"

    ''' <summary>
    ''' Lists every *.mp file in the mappings folder with its creation and last write times; it runs
    ''' on every request, so the grid reflects files saved since the last postback.
    ''' </summary>
    Sub DisplayMappingFiles()

        Dim aryMapHeader(2) As String
        Dim i As Integer = 0

        aryMapHeader(0) = "Filename"
        aryMapHeader(1) = "DateEntered"
        aryMapHeader(2) = "LastUpdated"

        '// Set Destination fields.
        Dim dtMappings As DataTable
        Dim dcColMapping As DataColumn
        dtMappings = New DataTable()

        For i = 0 To 2
            '// Set Destination columns.
            dcColMapping = New DataColumn()
            dcColMapping.DataType = System.Type.GetType("System.String")
            dcColMapping.ColumnName = aryMapHeader(i)
            dcColMapping.ReadOnly = False
            dtMappings.Columns.Add(dcColMapping)
        Next i

        '// Get the route to the files.
        Dim dirMappings As New DirectoryInfo(Server.MapPath(("mappings")))
        Dim arrFileInfo() As FileInfo
        '// Get only *.mp files.
        arrFileInfo = dirMappings.GetFiles("*.mp")
        For Each fileMapping As FileInfo In arrFileInfo
            '// Create a new data row.
            Dim drNew As DataRow
            drNew = dtMappings.NewRow()
            drNew(0) = fileMapping.Name
            ' The times go into string columns, so the grid shows them as text.
            drNew(1) = fileMapping.CreationTime
            drNew(2) = fileMapping.LastWriteTime
            '// Add the new dr into the table.
            dtMappings.Rows.Add(drNew)
        Next fileMapping

        '// Bind the table into the datagrid.
        gvMappingFiles.DataSource = dtMappings
        gvMappingFiles.DataBind()

    End Sub

    Protected Sub MappingFilesRowDataBound(ByVal sender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvMappingFiles.RowDataBound
        If objArgs.Row.RowType = DataControlRowType.DataRow Then
            '// Read the mapping file name.
            Dim drTemp As DataRowView = CType(objArgs.Row.DataItem, DataRowView)
            Dim strTemp As String = String.Empty
            If Not IsDBNull(drTemp("Filename")) Then
                strTemp = CType(drTemp("Filename"), String)
            End If

            '// Append the row with click handlers for the mapping file.
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this, '" & Replace(strTemp, "'", "\'") & "');"
            ' Single quotes are escaped so the name stays inside the script string: "O'Neil.mp"
            ' becomes 'O\'Neil.mp'.
            objArgs.Row.Attributes("ondblclick") = "CmdRecordDblClick(this, '" & Replace(strTemp, "'", "\'") & "');"

        End If
    End Sub

#End Region
#Region "Import Methods"

    ''' <summary>
    ''' A new request starts with empty data sets, so the saved workbook is reloaded first, which
    ''' also rebuilds the destination fields through Mappings; the import type index then chooses
    ''' the ContactsImport method.
    ''' </summary>
    Sub MSExcelImport()
        Try
            '// Initializing.
            Logging.EventSourceName = "belroLor"
            ' The log file is set up before the import, so ContactsImport gets a file at the path
            ' it is handed.
            Logging.CreateLogFile(_strDebugLogFileName, 0)
            '// Open Excel file.
            LoadExcel(_strMSExcelFilename)

            '// Perform Import.
            Dim strAryColumnMappings() As String = Split(hdnMappingFields.Value, ",")
            ' hdnMappingFields is split on commas and passed in order with the sheet data, the
            ' destination fields, the test-only and unmanaged-contact flags and the lookup index.
            Dim oContactsImport As New ContactsImport(cboxTestOnly.Checked, _strConnectionString, _strDebugLogFileName, dsExcel, strAryColumnMappings, oContactsFieldNamesDataSet, chkUnmanagedContacts.Checked, lstLookupVia.SelectedIndex)
            If lstImportAs.SelectedIndex = 1 Then
                oContactsImport.ImportSRSContacts()
            ElseIf lstImportAs.SelectedIndex = 2 Then
                oContactsImport.ImportCRMContacts()
            ElseIf lstImportAs.SelectedIndex = 3 Then
                ' With the placeholder selected none of the three methods runs, yet the message
                ' below still reads "Import Complete!".
                oContactsImport.ImportCRMOrganizations()
            End If
            ' Display system message.
            hdnSysMsg.Value = "Import Complete!"
        Catch objException As Exception
            '// Display error message.
            hdnSysMsg.Value = "An error has occurred during importing.\n\n" & _
                    "Source: " & objException.Source & "\n" & _
                    "Message: " & objException.Message
        End Try

    End Sub

#End Region

End Class
