' Saves and redisplays the custom field values of one contact. Page_Load saves first: on a
' postback that has a contact, SaveControlData reads each field's posted value and writes it, and
' then LoadControlData rebuilds the fields from the stored data. LoadControlData puts a label cell
' and an input cell in the layout table for each field, with TabBodyNumCols fields to a row. List,
' radio and check box fields get their options from LookupTableExists, or from the
' semicolon-separated FieldChoices when the lookup gives no rows. The IDs and radio group names
' built on load are the keys SaveControlData reads from Request.Form, so the two methods must
' change together.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

''' <summary>
''' Builds the custom fields of one contact tab (CustomTabID, as ManageContact sets it) into tblCustomContact1,
''' reading the tab and field setup of manage-custom-tab (tbl_CustomControls, tbl_CustomControlFields) and
''' the saved values from tbl_CustomControlData.
''' </summary>
Public Class CustomContact1
    Inherits ModuleControl
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private designerPlaceholderDeclaration As System.Object
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Copied into objDateFormat.Region at the start of each Page_Load.
    ''' </summary>
    Private _intRegion As Integer
    Public Property Region() As Integer
        Get
            Return _intRegion
        End Get
        Set(ByVal Value As Integer)
            _intRegion = Value
        End Set
    End Property
    ''' <summary>
    ''' Used by every query in the control, so it must be set before the Load event runs.
    ''' </summary>
    Private _strConnectionString As String = ""
    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property
    Private _intParentTypeID As Integer = 0
    ''' <summary>
    ''' Unless the host sets CustomTabID, both loading and saving work on tab 1.
    ''' </summary>
    Private _intCustomTabID As Integer = 1
    Public Property CustomTabID() As Integer
        Get
            Return _intCustomTabID
        End Get
        Set(ByVal Value As Integer)
            _intCustomTabID = Value
        End Set
    End Property
    ''' <summary>
    ''' With Guid.Empty a postback saves nothing, and the load query looks for stored data under the
    ''' empty GUID.
    ''' </summary>
    Private _guidContactID As Guid = Guid.Empty
    Public Property ContactID() As Guid
        Get
            Return _guidContactID
        End Get
        Set(ByVal Value As Guid)
            _guidContactID = Value
        End Set
    End Property
    Private _guidOrganizationID As Guid = Guid.Empty
    Public Property OrganizationID() As Guid
        Get
            Return _guidOrganizationID
        End Get
        Set(ByVal Value As Guid)
            _guidOrganizationID = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared by LoadControlData, SaveControlData and IsUpdate, and each of them overwrites it
    ''' before use; LookupTableExists declares its own local copy.
    ''' </summary>
    Dim strSQL As String = ""
    Dim objDateFormat As New DateFormat
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        objDateFormat.Region = _intRegion

        ' Dynamically built controls are not kept between requests, so LoadControlData runs on
        ' every request, first visit and postback alike. Saving comes first so the rebuilt
        ' controls read back whatever the save wrote. They are built after the DataBind, which on
        ' Mono empties an HtmlSelect's items.
        If Page.IsPostBack Then
            ' A postback with no contact yet has no ParentID to key the saved rows on, so saving
            ' is skipped.
            If Not _guidContactID.Equals(Guid.Empty) Then
                SaveControlData()
            End If
        End If
        Page.DataBind()
        LoadControlData()

    End Sub
    ''' <summary>
    ''' Fills HtmlControl with the rows of a lookup table and returns True when the table has at
    ''' least one row. The call must pass an HtmlSelect for ControlID 3, and an HtmlTable for 4 or
    ''' 5. A row whose trimmed value matches CustomControlData, ignoring case, is pre-selected or
    ''' pre-ticked.
    ''' </summary>
    Public Function LookupTableExists(ByRef HtmlControl As Object, ByVal ControlID As Integer, ByVal CustomControlData As String, ByVal TableName As String, ByVal FieldID As String, ByVal FieldName As String) As Boolean
        LookupTableExists = False
        Dim strSQL As String = ""
        ' If any of the three names is empty, no query runs and the result stays False, which
        ' sends the caller to the FieldChoices options.
        If Not TableName = "" And Not FieldID = "" And Not FieldName = "" Then
            ' For example, TableName "Fuel", FieldID "FuelID" and FieldName "FuelName" give
            ' "SELECT FuelID As FieldValue, FuelName As FieldName FROM Fuel ORDER BY
            ' Fuel.FuelName", so options appear in name order.
            strSQL = "SELECT " & FieldID & " As FieldValue, " & FieldName & " As FieldName FROM " & TableName & " ORDER BY " & TableName & "." & FieldName
            Dim dtrLookupRecords As SqlDataReader
            Dim intOptionIndex As Integer
            Dim objDatabase As New SqlDatabase(_strConnectionString)

            dtrLookupRecords = objDatabase.ExecuteReader(CommandType.Text, strSQL)
            ' Counts the items added to the list so far, so Items(intOptionIndex) is the item just
            ' added. This holds only because the caller passes an empty HtmlSelect.
            intOptionIndex = 0
            Do While dtrLookupRecords.Read
                LookupTableExists = True
                ' For any other ControlID the rows are read and nothing is added, but the result
                ' is still True.
                Select Case ControlID
                    Case 3 ' dropdown list
                        HtmlControl.Items.Add(New ListItem(dtrLookupRecords("FieldName"), dtrLookupRecords("FieldValue")))
                        If Not CustomControlData = "" Then
                            ' Only the lookup value is trimmed, so a saved "diesel" matches a
                            ' lookup value of " Diesel ", but a saved " diesel" does not.
                            If String.Compare(CustomControlData, Trim(dtrLookupRecords("FieldValue")), True) = 0 Then
                                HtmlControl.Items(intOptionIndex).Selected = True
                            End If
                        End If
                        intOptionIndex = intOptionIndex + 1
                    Case 4 ' radio button
                        Dim rboOption As New HtmlInputRadioButton
                        ' Every option of one lookup table shares the group name "rad" plus the
                        ' table name, so the browser posts only the chosen one. SaveControlData
                        ' reads the field back under that same key.
                        rboOption.Name = "rad" & TableName
                        rboOption.ID = "rad" & TableName & "_" & dtrLookupRecords("FieldValue")
                        rboOption.Value = dtrLookupRecords("FieldValue")
                        If Not CustomControlData = "" Then
                            If String.Compare(CustomControlData, Trim(dtrLookupRecords("FieldValue")), True) = 0 Then
                                rboOption.Checked = True
                            End If
                        End If
                        HtmlControl.Rows.Add(New HtmlTableRow)
                        HtmlControl.Rows(HtmlControl.Rows.Count - 1).Cells.Add(New HtmlTableCell)
                        HtmlControl.Rows(HtmlControl.Rows.Count - 1).Cells(0).Align = "left"
                        HtmlControl.Rows(HtmlControl.Rows.Count - 1).Cells(0).VAlign = "middle"
                        HtmlControl.Rows(HtmlControl.Rows.Count - 1).Cells(0).NoWrap = True
                        HtmlControl.Rows(HtmlControl.Rows.Count - 1).Cells(0).Controls.Add(rboOption)
                        Dim labelRadioButton As New HtmlGenericControl
                        labelRadioButton.TagName = "label"
                        labelRadioButton.Attributes("class") = "style1"
                        ' The option table is already in the page when it is filled, so this
                        ' ClientID carries the user control's naming prefix and matches the id the
                        ' radio button renders with.
                        labelRadioButton.Attributes("for") = rboOption.ClientID
                        labelRadioButton.InnerHtml = dtrLookupRecords("FieldName")
                        HtmlControl.Rows(HtmlControl.Rows.Count - 1).Cells(0).Controls.Add(labelRadioButton)
                    Case 5 ' check box
                        Dim chkLookupOption As New HtmlInputCheckBox
                        ' Each box's ID ends in its lookup value. SaveControlData finds ticked
                        ' boxes by the "chk" plus table-name prefix and stores the posted Value,
                        ' which is that same lookup value.
                        chkLookupOption.ID = "chk" & TableName & "_" & dtrLookupRecords("FieldValue")
                        chkLookupOption.Value = dtrLookupRecords("FieldValue")
                        If Not CustomControlData = "" Then
                            If String.Compare(CustomControlData, Trim(dtrLookupRecords("FieldValue")), True) = 0 Then
                                chkLookupOption.Checked = True
                            End If
                        End If
                        HtmlControl.Rows.Add(New HtmlTableRow)
                        HtmlControl.Rows(HtmlControl.Rows.Count - 1).Cells.Add(New HtmlTableCell)
                        HtmlControl.Rows(HtmlControl.Rows.Count - 1).Cells(0).Align = "left"
                        HtmlControl.Rows(HtmlControl.Rows.Count - 1).Cells(0).VAlign = "middle"
                        HtmlControl.Rows(HtmlControl.Rows.Count - 1).Cells(0).NoWrap = True
                        HtmlControl.Rows(HtmlControl.Rows.Count - 1).Cells(0).Controls.Add(chkLookupOption)
                        Dim labelCheckbox As New HtmlGenericControl
                        labelCheckbox.TagName = "label"
                        labelCheckbox.Attributes("class") = "style1"
                        labelCheckbox.Attributes("for") = chkLookupOption.ClientID
                        labelCheckbox.InnerHtml = dtrLookupRecords("FieldName")
                        HtmlControl.Rows(HtmlControl.Rows.Count - 1).Cells(0).Controls.Add(labelCheckbox)
                End Select
            Loop
            ' The placeholder is inserted after the loop, so the item already marked Selected
            ' moves to the next index and stays selected. If the user leaves the placeholder
            ' chosen, the value "0" is what gets posted and saved.
            If LookupTableExists And ControlID = 3 Then
                HtmlControl.Items.Insert(0, New ListItem("{ Select Below }", "0"))
            End If
            dtrLookupRecords.Close()
            dtrLookupRecords = Nothing
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the field table from the database on every request. Each field takes two cells: its
    ''' label and its input.
    ''' </summary>
    Public Sub LoadControlData()
        ' The LEFT OUTER JOIN keeps fields that have no saved value for this contact, giving them
        ' a null CustomData. Only active fields on active tab CustomTabID of parent type 2 are listed, in
        ' FieldSeqOrder.
        strSQL = "SELECT tbl_CustomControlFields.*, tbl_CustomControls.TabBodyName, tbl_CustomControls.TabBodyNumCols, tbl_CustomControlData.CustomData" _
        & " FROM tbl_CustomControlFields INNER JOIN tbl_CustomControls ON" _
        & " tbl_CustomControls.TabID = tbl_CustomControlFields.CustomTabID AND tbl_CustomControls.ParentTypeID = 2 AND tbl_CustomControlFields.ParentTypeID = 2 LEFT OUTER JOIN" _
        & " tbl_CustomControlData ON tbl_CustomControlData.CustomFieldID = tbl_CustomControlFields.FieldID AND tbl_CustomControlData.ParentID = '" & _guidContactID.ToString() & "'" _
        & " WHERE tbl_CustomControls.Status = 1 AND tbl_CustomControlFields.FieldStatus = 1 AND tbl_CustomControls.TabID = " & _intCustomTabID.ToString() _
        & " ORDER BY tbl_CustomControlFields.FieldSeqOrder"

        ' The reader stays open for the whole loop, and LookupTableExists opens its own reader for
        ' each lookup field while this one is still in use.
        Dim objDatabase As New SqlDatabase(_strConnectionString)
        Dim dtrControlFields As SqlDataReader
        dtrControlFields = objDatabase.ExecuteReader(CommandType.Text, strSQL)
        ' Counts the cells used in the current layout row. It steps by 2 per field, so it is also
        ' the index of the next label cell.
        Dim intFieldsProcessed As Integer = 0
        ' Every row comes from the same tab, so TabBodyNumCols is the same on each row. A null
        ' value leaves the previous value, or 1, in place.
        Dim TotalNumCols As Integer = 1 ' number of group of columns
        Dim intControlFieldType As Integer = 0
        Dim blnTableLookup As Boolean = 0
        Dim CustomControlData As String = ""
        Do While dtrControlFields.Read
            ' These are reset on every row, so a null column never carries over a value from the
            ' field before it.
            CustomControlData = ""
            intControlFieldType = 0
            blnTableLookup = False
            If Not IsDBNull(dtrControlFields("TabBodyNumCols")) Then
                TotalNumCols = dtrControlFields("TabBodyNumCols")
            End If
            CustomControlData = ""
            If Not IsDBNull(dtrControlFields("CustomData")) Then
                CustomControlData = dtrControlFields("CustomData")
            End If
            ' Starts a new layout row once TotalNumCols fields fill the current one. With 2
            ' columns, fields come in at counts 0, 2 and 4, giving 0 Mod 2 = 0 (new row), 1 Mod 2
            ' = 1 (same row) and 2 Mod 2 = 0 (new row).
            If (intFieldsProcessed / 2) Mod TotalNumCols = 0 Then
                intFieldsProcessed = 0
                tblCustomContact1.Rows.Add(New HtmlTableRow)
            End If
            If Not IsDBNull(dtrControlFields("FieldType")) Then
                intControlFieldType = dtrControlFields("FieldType")
            End If
            If Not IsDBNull(dtrControlFields("TableLookup")) Then
                blnTableLookup = dtrControlFields("TableLookup")
            End If
            Dim lblControlLabel As New Label
            lblControlLabel.CssClass = "style1"
            lblControlLabel.Text = dtrControlFields("FieldLabel")
            ' Each field must add exactly two cells to the row, so that intFieldsProcessed and
            ' intFieldsProcessed + 1 point at its label and input cells.
            tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells.Add(New HtmlTableCell)
            tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed).Align = "left"
            tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed).VAlign = "top"
            tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed).NoWrap = True
            tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed).Width = "120"
            tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed).Controls.Add(lblControlLabel)

            ' Declared as Object and late bound, so that one variable can hold the input, text
            ' area, select or table that the field type picks.
            Dim objCustomControl As Object
            Select Case intControlFieldType
                Case 1 ' text box
                    objCustomControl = New HtmlInputText
                    ' The "txt" plus FieldName ID is the key SaveControlData reads for types 1 and
                    ' 2, so renaming a field changes where its posted value is found.
                    objCustomControl.id = "txt" & dtrControlFields("FieldName")
                    If Not IsDBNull(dtrControlFields("FieldCssStyle")) Then
                        objCustomControl.Attributes("style") = dtrControlFields("FieldCssStyle")
                    End If
                    ' An empty stored value leaves the box blank, and so does a field with no
                    ' stored row, since its null CustomData became "" above.
                    If Not CustomControlData = "" Then
                        objCustomControl.Value = CustomControlData
                    End If
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells.Add(New HtmlTableCell)
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Align = "left"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).VAlign = "top"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).NoWrap = True
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Width = "200"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Controls.Add(objCustomControl)
                Case 2 ' text area
                    objCustomControl = New HtmlTextArea
                    objCustomControl.id = "txt" & dtrControlFields("FieldName")
                    If Not IsDBNull(dtrControlFields("FieldCssStyle")) Then
                        objCustomControl.Attributes("style") = dtrControlFields("FieldCssStyle")
                    End If
                    If Not CustomControlData = "" Then
                        objCustomControl.Value = CustomControlData
                    End If
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells.Add(New HtmlTableCell)
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Align = "left"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).VAlign = "top"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).NoWrap = True
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Width = "200"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Controls.Add(objCustomControl)
                Case 3 ' dropdown list
                    objCustomControl = New HtmlSelect
                    ' SaveControlData reads the list's selected value under this "lst" plus
                    ' FieldName key.
                    objCustomControl.id = "lst" & dtrControlFields("FieldName")
                    If Not IsDBNull(dtrControlFields("FieldCssStyle")) Then
                        objCustomControl.Attributes("style") = dtrControlFields("FieldCssStyle")
                    End If
                    ' The list is filled only when TableLookup is set. The FieldChoices options
                    ' are used only when that lookup adds no rows.
                    If blnTableLookup Then
                        Dim boolLookupExist As Boolean = LookupTableExists(objCustomControl, 3, CustomControlData, dtrControlFields("LookupTable"), dtrControlFields("LookupFieldID"), dtrControlFields("LookupFieldName"))
                        If Not boolLookupExist Then
                            Dim strSplType() As String
                            strSplType = Split(dtrControlFields("FieldChoices"), ";")
                            Dim intOptionIndex As Integer = 0
                            For intOptionIndex = 0 To UBound(strSplType)
                                objCustomControl.Items.Add(New ListItem(Trim(strSplType(intOptionIndex)), Trim(strSplType(intOptionIndex))))
                                If Not CustomControlData = "" Then
                                    If String.Compare(CustomControlData, Trim(strSplType(intOptionIndex)), True) = 0 Then
                                        ' Items(intOptionIndex) is the choice just added, because
                                        ' the failed lookup left the list empty. The Selected flag
                                        ' stays with its item when the placeholder is inserted at
                                        ' index 0 below.
                                        objCustomControl.Items(intOptionIndex).Selected = True
                                    End If
                                End If
                            Next
                            ' For example, FieldChoices "Red; Blue" gives the items "{ Select
                            ' Below }", "Red" and "Blue", with the values "0", "Red" and "Blue".
                            objCustomControl.Items.Insert(0, New ListItem("{ Select Below }", "0"))
                        End If
                    End If
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells.Add(New HtmlTableCell)
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Align = "left"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).VAlign = "top"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).NoWrap = True
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Width = "200"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Controls.Add(objCustomControl)
                Case 4 ' radio button
                    objCustomControl = New HtmlTable
                    objCustomControl.ID = "tbl" & dtrControlFields("FieldName")
                    objCustomControl.Border = "0"
                    objCustomControl.CellSpacing = "0"
                    objCustomControl.CellPadding = "3"
                    objCustomControl.Attributes("style") = "padding-left: 0; padding-top: 0;"
                    ' The option table is placed in its cell before it is filled, so the IDs of
                    ' the options built inside it carry the page's naming prefix when their
                    ' ClientIDs are read for the labels.
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells.Add(New HtmlTableCell)
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Align = "left"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).VAlign = "top"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).NoWrap = True
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Width = "200"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Controls.Add(objCustomControl)
                    If blnTableLookup Then
                        Dim boolLookupExist As Boolean = LookupTableExists(objCustomControl, 4, CustomControlData, dtrControlFields("LookupTable"), dtrControlFields("LookupFieldID"), dtrControlFields("LookupFieldName"))
                        If Not boolLookupExist Then
                            Dim strSplType() As String
                            strSplType = Split(dtrControlFields("FieldChoices"), ";")
                            Dim intOptionIndex As Integer = 0
                            For intOptionIndex = 0 To UBound(strSplType)
                                Dim rboOption As New HtmlInputRadioButton
                                ' The group name uses LookupTable even for typed choices, because
                                ' SaveControlData reads every radio field under "rad" plus
                                ' LookupTable.
                                rboOption.Name = "rad" & dtrControlFields("LookupTable")
                                ' Spaces in the choice become underscores in the ID, which also
                                ' carries the field name, so "Diesel Only" in field Fuel gives
                                ' "radFuel_Diesel_Only".
                                rboOption.ID = "rad" & dtrControlFields("FieldName") & "_" & Replace(Trim(strSplType(intOptionIndex)), " ", "_")
                                rboOption.Value = Trim(strSplType(intOptionIndex))
                                If Not CustomControlData = "" Then
                                    If String.Compare(CustomControlData, Trim(strSplType(intOptionIndex)), True) = 0 Then
                                        rboOption.Checked = True
                                    End If
                                End If
                                objCustomControl.Rows.Add(New HtmlTableRow)
                                objCustomControl.Rows(objCustomControl.Rows.Count - 1).Cells.Add(New HtmlTableCell)
                                objCustomControl.Rows(objCustomControl.Rows.Count - 1).Cells(0).Align = "left"
                                objCustomControl.Rows(objCustomControl.Rows.Count - 1).Cells(0).VAlign = "middle"
                                objCustomControl.Rows(objCustomControl.Rows.Count - 1).Cells(0).NoWrap = True
                                objCustomControl.Rows(objCustomControl.Rows.Count - 1).Cells(0).Controls.Add(rboOption)

                                Dim labelRadioButton As New HtmlGenericControl
                                labelRadioButton.TagName = "label"
                                labelRadioButton.Attributes("class") = "style1"
                                ' This ClientID is read after the radio button sits in the page's
                                ' control tree, so the label's for attribute matches the radio
                                ' button's rendered id.
                                labelRadioButton.Attributes("for") = rboOption.ClientID
                                labelRadioButton.InnerHtml = Trim(strSplType(intOptionIndex))
                                objCustomControl.Rows(objCustomControl.Rows.Count - 1).Cells(0).Controls.Add(labelRadioButton)
                            Next
                        End If
                    End If
                Case 5 ' check box
                    objCustomControl = New HtmlTable
                    objCustomControl.ID = "tbl" & dtrControlFields("FieldName")
                    objCustomControl.Border = "0"
                    objCustomControl.CellSpacing = "0"
                    objCustomControl.CellPadding = "3"
                    objCustomControl.Attributes("style") = "padding-left: 0; padding-top: 0;"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells.Add(New HtmlTableCell)
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Align = "left"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).VAlign = "top"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).NoWrap = True
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Width = "200"
                    tblCustomContact1.Rows(tblCustomContact1.Rows.Count - 1).Cells(intFieldsProcessed + 1).Controls.Add(objCustomControl)
                    If blnTableLookup Then
                        Dim boolLookupExist As Boolean = LookupTableExists(objCustomControl, 5, CustomControlData, dtrControlFields("LookupTable"), dtrControlFields("LookupFieldID"), dtrControlFields("LookupFieldName"))
                        If Not boolLookupExist Then
                            Dim strSplType() As String
                            strSplType = Split(dtrControlFields("FieldChoices"), ";")
                            Dim intOptionIndex As Integer = 0
                            For intOptionIndex = 0 To UBound(strSplType)
                                Dim chkLookupOption As New HtmlInputCheckBox
                                ' No Value is set here, so SaveControlData cannot use the posted
                                ' value. It checks whether this exact ID was posted, rebuilding it
                                ' the same way with spaces turned into underscores, and stores the
                                ' choice text.
                                chkLookupOption.ID = "chk" & dtrControlFields("FieldName") & "_" & Replace(Trim(strSplType(intOptionIndex)), " ", "_")
                                If Not CustomControlData = "" Then
                                    If String.Compare(CustomControlData, Trim(strSplType(intOptionIndex)), True) = 0 Then
                                        chkLookupOption.Checked = True
                                    End If
                                End If
                                objCustomControl.Rows.Add(New HtmlTableRow)
                                objCustomControl.Rows(objCustomControl.Rows.Count - 1).Cells.Add(New HtmlTableCell)
                                objCustomControl.Rows(objCustomControl.Rows.Count - 1).Cells(0).Align = "left"
                                objCustomControl.Rows(objCustomControl.Rows.Count - 1).Cells(0).VAlign = "middle"
                                objCustomControl.Rows(objCustomControl.Rows.Count - 1).Cells(0).NoWrap = True
                                objCustomControl.Rows(objCustomControl.Rows.Count - 1).Cells(0).Controls.Add(chkLookupOption)

                                Dim labelCheckbox As New HtmlGenericControl
                                labelCheckbox.TagName = "label"
                                labelCheckbox.Attributes("class") = "style1"
                                labelCheckbox.Attributes("for") = chkLookupOption.ClientID
                                labelCheckbox.InnerHtml = Trim(strSplType(intOptionIndex))
                                objCustomControl.Rows(objCustomControl.Rows.Count - 1).Cells(0).Controls.Add(labelCheckbox)
                            Next
                        End If
                    End If
            End Select


            ' This step runs for every field, whatever its type, and keeps the count at the next
            ' pair of cells.
            intFieldsProcessed = intFieldsProcessed + 2
        Loop
        ' The reader is closed only after the loop has finished.
        dtrControlFields.Close()
    End Sub
    ''' <summary>
    ''' Saves the value posted for each field of the tab (its text box, text area, list, chosen radio
    ''' button or ticked check box, named as LoadControlData names them) in tbl_CustomControlData: the contact's row of the field
    ''' is updated, or added when it has none.
    ''' </summary>
    Public Sub SaveControlData()
        ' The same SqlDatabase object runs the field query and every UPDATE and INSERT below.
        Dim objDatabaseTrans As New SqlDatabase(_strConnectionString)
        Dim objDBCommandWrapper As System.Data.Common.DbCommand
        ' This lists the active fields of the tab, the same ones LoadControlData builds, so that
        ' each posted key can be matched to its field.
        Dim dstFields As DataSet = objDatabaseTrans.ExecuteDataSet(CommandType.Text, "SELECT FieldID, FieldName, FieldType, LookupTable, FieldChoices FROM tbl_CustomControlFields" _
            & " WHERE ParentTypeID = 2 AND CustomTabID = " & _intCustomTabID.ToString() & " AND FieldStatus = 1")
        For Each drField As DataRow In dstFields.Tables(0).Rows
            Dim strKey As String = ""
            Dim strValue As String = Nothing
            ' A field type outside 1 to 5 leaves strKey empty and strValue Nothing, so the field
            ' is skipped further down.
            Select Case CInt(drField("FieldType"))
                Case 1, 2 : strKey = "txt" & drField("FieldName")
                Case 3 : strKey = "lst" & drField("FieldName")
                ' A radio group posts under its group name, not under a control ID, so the key
                ' here is the Name that both load paths give it.
                Case 4 : strKey = "rad" & drField("LookupTable")
                Case 5 : strValue = "" ' a box is posted only when ticked: the ticked typed choice or list row's id, or none
                    ' Each ticked choice overwrites strValue, so only one value is stored. With
                    ' "A; B" both ticked, "B" is saved.
                    For Each strChoice As String In Split(drField("FieldChoices").ToString(), ";")
                        If Request.Form(UniqueID & IdSeparator & "chk" & drField("FieldName") & "_" & Replace(Trim(strChoice), " ", "_")) IsNot Nothing Then strValue = Trim(strChoice)
                    Next
                    ' Any ticked lookup box overwrites the typed-choice result with its posted
                    ' lookup value. As in the loop above, the last match in form order wins.
                    For Each strName As String In Request.Form.AllKeys
                        If InStr(strName, UniqueID & IdSeparator & "chk" & drField("LookupTable") & "_") = 1 Then strValue = Request.Form(strName)
                    Next
            End Select
            ' The If operator falls back to the bare key only when the key with the control's
            ' prefix is missing. A posted empty text box gives "", which is then saved and clears
            ' the stored value.
            If strKey <> "" Then strValue = If(Request.Form(UniqueID & IdSeparator & strKey), Request.Form(strKey)) ' Mono names a radio group by its bare Name
            ' Nothing means the field was not posted, such as a radio group with no choice made,
            ' so its stored value is left unchanged. A check box field never reaches this skip,
            ' because it starts from "".
            If strValue Is Nothing Then Continue For
            ' The UPDATE runs first and matches the row on tab, field and contact. The INSERT runs
            ' only when no row matched, so a field is inserted on its first save and updated after
            ' that.
            strSQL = "UPDATE tbl_CustomControlData SET CustomData = @CustomData WHERE ParentTypeID = 2 AND CustomTabID = @CustomTabID" _
                     & " AND CustomFieldID = @CustomFieldID AND ParentID = @ParentID"
            ' The same four parameters are bound to whichever statement runs. Both statements name
            ' them with @, and AddInParameter is given the names without it.
            For Each strStatement As String In {strSQL, "INSERT INTO tbl_CustomControlData (ParentTypeID, CustomTabID, CustomFieldID, ParentID, CustomData)" _
                     & " VALUES (2, @CustomTabID, @CustomFieldID, @ParentID, @CustomData)"}
                objDBCommandWrapper = objDatabaseTrans.GetSqlStringCommand(strStatement)
                objDatabaseTrans.AddInParameter(objDBCommandWrapper, "CustomData", SqlDbType.NVarChar, strValue)
                objDatabaseTrans.AddInParameter(objDBCommandWrapper, "CustomTabID", SqlDbType.Int, _intCustomTabID)
                objDatabaseTrans.AddInParameter(objDBCommandWrapper, "CustomFieldID", SqlDbType.Int, CInt(drField("FieldID")))
                objDatabaseTrans.AddInParameter(objDBCommandWrapper, "ParentID", SqlDbType.UniqueIdentifier, _guidContactID)
                ' On a later save the UPDATE affects at least one row and the INSERT is skipped.
                ' On a first save the UPDATE affects none, so the loop goes on to the INSERT.
                If objDatabaseTrans.ExecuteNonQuery(objDBCommandWrapper) > 0 Then Exit For
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns True when tbl_CustomControlData has any row for the contact, whatever its tab or
    ''' field.
    ''' </summary>
    Function IsUpdate() As Boolean
        IsUpdate = False
        strSQL = "SELECT ParentID FROM tbl_CustomControlData WHERE ParentID = '" & _guidContactID.ToString & "'"

        Dim objDatabase As New SqlDatabase(_strConnectionString)
        Dim dtrInfo As SqlDataReader

        dtrInfo = objDatabase.ExecuteReader(CommandType.Text, strSQL)
        If dtrInfo.Read Then
            IsUpdate = True
        End If
        dtrInfo.Close()
        dtrInfo = Nothing
    End Function

End Class
