' Provides a user control for editing application settings, where an XML file in the program's
' base folder describes each setting (name, label, data type, display type, default values, notes
' and an optional lookup query) and the table tbl_ApplicationSettings holds the live values. On
' load the XML is parsed into two DataTables: one describes how each setting is shown and the
' other holds the values to write back. A tree node and a hidden editor group box are also
' generated for each setting. ReloadSettings then reads the active database rows and pushes each
' value into the value table and its editor through UpdateDataTable, turning the tree nodes of
' found keys black. Selecting a tree node copies the visible editor's value back into the tables
' and swaps the shown group box, and Apply updates or inserts every row and then reloads. The two
' tables must keep the same row order, because several methods index one with a row number taken
' from the other.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.IO

Public Class ApplicationSettings
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Describes each editable setting as read from the XML, in 13 columns from ID to
    ''' SelectBelowText, which later code reads by position. ReadXML fills it, and
    ''' GenerateCustomControls, UpdateDataTable and ModifyApplicationSettings read it. Row i matches
    ''' row i of objResultTable.
    ''' </summary>
    Private objDataTable As New DataTable("AppSettings")
    ''' <summary>
    ''' Holds the values to save, one row per setting in the same order as objDataTable. Columns 2
    ''' to 5 carry up to four data values, which ModifyApplicationSettings writes to Value1 to
    ''' Value4.
    ''' </summary>
    Private objResultTable As New DataTable("Results")
    ''' <summary>
    ''' Comma-terminated list of connection setting names whose stored server, database, user or
    ''' password differ from the console's current connection, for example "A,B,". ReloadSettings
    ''' builds it, SetConnectionValue adjusts it and SetDSNToCurrent consumes it.
    ''' </summary>
    Private strDSNList As String = ""

#Region "Initalization Functions"
    Private Sub ApplicationSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Without a connection string nothing is loaded, so the control stays empty and
            ' blnSettingsLoaded is left unchanged.
            If Console.strConnectionString <> "" Then
                ' The value table, tree and editors are built from the XML before LoadSettings
                ' runs. ReloadSettings then clears the tree and panel and rebuilds them before
                ' filling in database values.
                SetupResultTable()
                GetReleaseDate()
                ReadXML()
                LoadSettings()
                Console.blnSettingsLoaded = True
            End If
        Catch ex As Exception
            ' The message shows the stack trace first and then the exception text.
            MsgBox("Source: " & ex.StackTrace & vbCrLf & "Message: " & ex.Message)
            ' Any failure while building the control closes whichever form is currently active,
            ' once the message is dismissed.
            Form.ActiveForm.Close()
        End Try
    End Sub

    'Gets the Release Notes from the Xml and displays them onscreen
    Public Sub GetReleaseDate()
        'Create the xml document containg the file data
        Dim objXMLDoc As New Xml.XmlDocument
        ' Only children of ConfigurationData named ReleaseDate or ReleaseNotes affect the label.
        ' Each ReleaseDate replaces the label text, and each ReleaseNotes puts a line break in
        ' front of the current text and appends the notes. The date must therefore come before the
        ' notes in the file, or it overwrites them.
        objXMLDoc.Load(Console.strBasePath & "\ApplicationSettings.xml")

        'get Release Notes From Xml
        Dim objXMLNodeList As Xml.XmlNodeList = objXMLDoc.GetElementsByTagName("ConfigurationData")
        Dim XmlNode As Xml.XmlNode
        For Each XmlNode In objXMLNodeList
            Dim objXMLSubNodeList As Xml.XmlNodeList = XmlNode.ChildNodes
            Dim SubNode As Xml.XmlNode
            For Each SubNode In objXMLSubNodeList
                If String.Compare(SubNode.Name, "ReleaseDate") = 0 Then
                    ' FormatDateTime converts the inner text to a Date first, so text that cannot
                    ' be read as a date raises an error that ends the Load handler.
                    lblReleaseNotes.Text = "Release Date: " & FormatDateTime(SubNode.InnerText, DateFormat.LongDate)
                End If
                If String.Compare(SubNode.Name, "ReleaseNotes") = 0 Then
                    ' With several ReleaseNotes elements, each one adds another leading line break
                    ' and appends its text after the previous notes.
                    lblReleaseNotes.Text = vbCrLf & lblReleaseNotes.Text & SubNode.InnerText
                End If
            Next
        Next
    End Sub

    'Sets up result table storing output of DB queries. Gets called initally to hydrate the table.
    Public Sub SetupResultTable()
        ' Rebuilds objResultTable from the XML with one row per non-readonly child element of
        ' ApplicationSettings. ID, name and datatype come from the element's attributes, and the
        ' data1 to data4 attributes of its first value child go into columns 2 to 5. ReadXML walks
        ' the same nodes with the same skip rules, which keeps the two tables row-aligned.
        Dim objXMLDoc As New Xml.XmlDocument
        objXMLDoc.Load(Console.strBasePath & "\ApplicationSettings.xml")

        ' Columns and rows are cleared so the method can run on every reload without duplicating
        ' columns or rows.
        objResultTable.Columns.Clear()
        objResultTable.Columns.Add(New DataColumn("ID", GetType(String)))
        objResultTable.Columns.Add(New DataColumn("Name", GetType(String)))
        objResultTable.Columns.Add(New DataColumn("DataValue1", GetType(String)))
        objResultTable.Columns.Add(New DataColumn("DataValue2", GetType(String)))
        objResultTable.Columns.Add(New DataColumn("DataValue3", GetType(String)))
        objResultTable.Columns.Add(New DataColumn("DataValue4", GetType(String)))
        ' DataType is an Integer column, so the datatype attribute text must convert to a number
        ' when the row is filled.
        objResultTable.Columns.Add(New DataColumn("DataType", GetType(Integer)))
        objResultTable.Rows.Clear()

        Dim objDataRow As DataRow = Nothing
        ' Every ApplicationSettings element in the document is walked, so settings from several
        ' such elements are appended in document order.
        Dim objXMLNodeList As Xml.XmlNodeList = objXMLDoc.GetElementsByTagName("ApplicationSettings")
        Dim XmlNode As Xml.XmlNode
        For Each XmlNode In objXMLNodeList
            Dim objXMLSubNodeList As Xml.XmlNodeList = XmlNode.ChildNodes
            Dim SubNode As Xml.XmlNode
            For Each SubNode In objXMLSubNodeList
                Dim objValueXMLSubNodeList As Xml.XmlNodeList = SubNode.ChildNodes
                Dim objValueXMLAttributeCollection As Xml.XmlAttributeCollection = SubNode.Attributes
                Dim XmlNodeID As Integer = 0
                Dim XmlAttributeName As String = String.Empty
                Dim XmlAttributeDataType As String = String.Empty
                Dim XmlAttributeReadonly As Boolean = False
                ' Node names containing "#" are the XML DOM names for text, whitespace, comment
                ' and similar nodes, so only elements get past this check.
                If InStr(SubNode.Name, "#", CompareMethod.Text) = 0 Then
                    Dim ValueXmlAttribute As Xml.XmlAttribute
                    For Each ValueXmlAttribute In objValueXMLAttributeCollection
                        If String.Compare(ValueXmlAttribute.Name, "id") = 0 Then
                            ' The id attribute text is converted to Integer here, so a non-numeric
                            ' id raises an error.
                            XmlNodeID = ValueXmlAttribute.Value
                        End If
                        If String.Compare(ValueXmlAttribute.Name, "name") = 0 Then
                            XmlAttributeName = ValueXmlAttribute.Value
                        End If
                        If String.Compare(ValueXmlAttribute.Name, "datatype") = 0 Then
                            XmlAttributeDataType = ValueXmlAttribute.Value
                        End If
                        If String.Compare(ValueXmlAttribute.Name, "readonly") = 0 Then
                            ' The attribute text is converted to Boolean, so it must read as True
                            ' or False. A missing attribute leaves the setting editable.
                            XmlAttributeReadonly = ValueXmlAttribute.Value
                        End If
                    Next

                    If Not XmlAttributeReadonly Then
                        objDataRow = objResultTable.NewRow()
                        objDataRow.Item(0) = XmlNodeID
                        objDataRow.Item(1) = XmlAttributeName
                        objDataRow.Item(6) = XmlAttributeDataType

                        Dim SubValueNode As Xml.XmlNode
                        For Each SubValueNode In objValueXMLSubNodeList
                            Dim objValueSubXMLAttributeCollection As Xml.XmlAttributeCollection = SubValueNode.Attributes
                            If InStr(SubValueNode.Name, "#", CompareMethod.Text) = 0 Then
                                ' The element name is compared without regard to case, so "Value"
                                ' and "value" both count.
                                If String.Compare(SubValueNode.Name, "value", True) = 0 Then
                                    Dim ValueSubXmlAttribute As Xml.XmlAttribute
                                    For Each ValueSubXmlAttribute In objValueSubXMLAttributeCollection
                                        If String.Compare(ValueSubXmlAttribute.Name, "data1") = 0 Then
                                            objDataRow.Item(2) = ValueSubXmlAttribute.Value
                                        End If
                                        If String.Compare(ValueSubXmlAttribute.Name, "data2") = 0 Then
                                            objDataRow.Item(3) = ValueSubXmlAttribute.Value
                                        End If
                                        If String.Compare(ValueSubXmlAttribute.Name, "data3") = 0 Then
                                            objDataRow.Item(4) = ValueSubXmlAttribute.Value
                                        End If
                                        If String.Compare(ValueSubXmlAttribute.Name, "data4") = 0 Then
                                            objDataRow.Item(5) = ValueSubXmlAttribute.Value
                                        End If
                                    Next
                                    ' Only the first value child supplies saved values. Later
                                    ' value children matter only to ReadXML, which turns them into
                                    ' list choices.
                                    Exit For
                                End If
                            End If
                        Next
                        ' A setting with no value child still gets a row, with its data columns
                        ' left DBNull, and ModifyApplicationSettings turns those into empty
                        ' strings.
                        objResultTable.Rows.Add(objDataRow)
                    End If
                End If
            Next
        Next
    End Sub

    'Reads the ApplicationSetings.xml file and populates the datatable with the appropriate data
    Public Sub ReadXML()
        ' Rebuilds objDataTable and the tree from the XML and then generates the editors. For each
        ' non-readonly setting element it collects five attributes: id, name, label, datatype and
        ' displaytype. It also collects the notes text, an optional sqlquery with its select-below
        ' attributes, and every value child. It then adds a tree node under the root and a row to
        ' the table.
        Dim objTreeNode As TreeNode

        'Create the xml document containg the file data
        Dim objXMLDoc As New Xml.XmlDocument
        objXMLDoc.Load(Console.strBasePath & "\ApplicationSettings.xml")

        'Add the columns to the datatable
        objDataTable.Columns.Clear()
        objDataTable.Columns.Add(New DataColumn("ID", GetType(String)))
        objDataTable.Columns.Add(New DataColumn("Name", GetType(String)))
        objDataTable.Columns.Add(New DataColumn("Property", GetType(String)))
        objDataTable.Columns.Add(New DataColumn("DataValue", GetType(String)))
        objDataTable.Columns.Add(New DataColumn("DisplayValue", GetType(String)))
        objDataTable.Columns.Add(New DataColumn("DataType", GetType(Integer)))
        objDataTable.Columns.Add(New DataColumn("DisplayType", GetType(String)))
        objDataTable.Columns.Add(New DataColumn("Notes", GetType(String)))
        objDataTable.Columns.Add(New DataColumn("Readonly", GetType(String)))
        objDataTable.Columns.Add(New DataColumn("SQLQuery", GetType(String)))
        objDataTable.Columns.Add(New DataColumn("SelectBelow", GetType(String)))
        objDataTable.Columns.Add(New DataColumn("SelectBelowValue", GetType(String)))
        objDataTable.Columns.Add(New DataColumn("SelectBelowText", GetType(String)))
        objDataTable.Rows.Clear()

        Dim objDataRow As DataRow = Nothing
        Dim objXMLNodeList As Xml.XmlNodeList = objXMLDoc.GetElementsByTagName("ApplicationSettings")
        Dim XmlNode As Xml.XmlNode
        For Each XmlNode In objXMLNodeList
            Dim objXMLSubNodeList As Xml.XmlNodeList = XmlNode.ChildNodes
            Dim SubNode As Xml.XmlNode
            For Each SubNode In objXMLSubNodeList
                Dim objValueXMLSubNodeList As Xml.XmlNodeList = SubNode.ChildNodes
                Dim objValueXMLAttributeCollection As Xml.XmlAttributeCollection = SubNode.Attributes
                Dim XmlNodeID As Integer = 0
                Dim XmlAttributeName As String = String.Empty
                Dim XmlAttributeLabel As String = String.Empty
                Dim XmlAttributeDataType As String = String.Empty
                Dim XmlAttributeDisplayType As String = String.Empty
                Dim XmlAttributeReadonly As Boolean = False
                ' Uses the same element filter and readonly rule as SetupResultTable, so rows line
                ' up by index between the two tables.
                If InStr(SubNode.Name, "#", CompareMethod.Text) = 0 Then
                    Dim ValueXmlAttribute As Xml.XmlAttribute
                    For Each ValueXmlAttribute In objValueXMLAttributeCollection
                        If String.Compare(ValueXmlAttribute.Name, "id") = 0 Then
                            XmlNodeID = ValueXmlAttribute.Value
                        End If
                        If String.Compare(ValueXmlAttribute.Name, "name") = 0 Then
                            XmlAttributeName = ValueXmlAttribute.Value
                        End If
                        If String.Compare(ValueXmlAttribute.Name, "label") = 0 Then
                            XmlAttributeLabel = ValueXmlAttribute.Value
                        End If
                        If String.Compare(ValueXmlAttribute.Name, "datatype") = 0 Then
                            XmlAttributeDataType = ValueXmlAttribute.Value
                        End If
                        If String.Compare(ValueXmlAttribute.Name, "displaytype") = 0 Then
                            XmlAttributeDisplayType = ValueXmlAttribute.Value
                        End If
                        If String.Compare(ValueXmlAttribute.Name, "readonly") = 0 Then
                            XmlAttributeReadonly = ValueXmlAttribute.Value
                        End If
                    Next
                    If Not XmlAttributeReadonly Then
                        objDataRow = objDataTable.NewRow()
                        objDataRow.Item(0) = XmlNodeID
                        objDataRow.Item(1) = XmlAttributeName
                        objDataRow.Item(2) = XmlAttributeLabel
                        objDataRow.Item(5) = XmlAttributeDataType
                        objDataRow.Item(6) = XmlAttributeDisplayType

                        Dim strValue As String = ""
                        Dim strDataValue As String = ""
                        Dim strDisplayValue As String = ""
                        Dim strNotes As String = ""
                        Dim strSQLQuery As String = ""
                        Dim blnEmptySelectBelow As Boolean = False
                        ' Defaults for the placeholder item shown above a query-driven list when
                        ' selectbelow is set. Attributes replace them only when they are not
                        ' empty.
                        Dim strSelectBelowValue As String = "0"
                        Dim strSelectBelowText As String = "{Select Below}"

                        Dim SubValueNode As Xml.XmlNode
                        For Each SubValueNode In objValueXMLSubNodeList
                            Dim objValueSubXMLAttributeCollection As Xml.XmlAttributeCollection = SubValueNode.Attributes
                            If InStr(SubValueNode.Name, "#", CompareMethod.Text) = 0 Then
                                If String.Compare(SubValueNode.Name, "notes", True) = 0 Then
                                    strNotes = SubValueNode.InnerText
                                End If
                                If String.Compare(SubValueNode.Name, "sqlquery", True) = 0 Then
                                    strSQLQuery = SubValueNode.InnerText
                                    Dim ValueSubXmlAttribute As Xml.XmlAttribute
                                    For Each ValueSubXmlAttribute In objValueSubXMLAttributeCollection
                                        If String.Compare(ValueSubXmlAttribute.Name, "selectbelow", True) = 0 Then
                                            If ValueSubXmlAttribute.Value <> "" Then
                                                ' The selectbelow text goes through CBool, so it
                                                ' must read as a Boolean. An empty attribute keeps
                                                ' the placeholder off.
                                                blnEmptySelectBelow = CBool(ValueSubXmlAttribute.Value)
                                            End If
                                        End If
                                        If String.Compare(ValueSubXmlAttribute.Name, "selectbelowvalue", True) = 0 Then
                                            If ValueSubXmlAttribute.Value <> "" Then
                                                strSelectBelowValue = ValueSubXmlAttribute.Value
                                            End If
                                        End If
                                        If String.Compare(ValueSubXmlAttribute.Name, "selectbelowtext", True) = 0 Then
                                            If ValueSubXmlAttribute.Value <> "" Then
                                                strSelectBelowText = ValueSubXmlAttribute.Value
                                            End If
                                        End If
                                    Next
                                End If
                                If String.Compare(SubValueNode.Name, "value", True) = 0 Then
                                    Dim ValueSubXmlAttribute As Xml.XmlAttribute
                                    For Each ValueSubXmlAttribute In objValueSubXMLAttributeCollection
                                        ' Column 5 was set from the datatype attribute above.
                                        ' Connection types 5 and 6 join the data attributes with
                                        ' ";" and ignore labels.
                                        If CInt(objDataRow.Item(5)) = 5 Or CInt(objDataRow.Item(5)) = 6 Then
                                            If String.Compare(ValueSubXmlAttribute.Name, "data1") = 0 Then
                                                strValue = ValueSubXmlAttribute.Value
                                                ' Each data attribute present adds its value and a
                                                ' ";" in the order the attributes appear. For
                                                ' example, data1="srv" data2="db" data3="sa"
                                                ' data4="pw" gives "srv;db;sa;pw;".
                                                strDataValue = strDataValue & strValue & ";"
                                            End If
                                            If String.Compare(ValueSubXmlAttribute.Name, "data2") = 0 Then
                                                strValue = ValueSubXmlAttribute.Value
                                                strDataValue = strDataValue & strValue & ";"
                                            End If
                                            If String.Compare(ValueSubXmlAttribute.Name, "data3") = 0 Then
                                                strValue = ValueSubXmlAttribute.Value
                                                strDataValue = strDataValue & strValue & ";"
                                            End If
                                            If String.Compare(ValueSubXmlAttribute.Name, "data4") = 0 Then
                                                strValue = ValueSubXmlAttribute.Value
                                                strDataValue = strDataValue & strValue & ";"
                                            End If
                                        Else
                                            If String.Compare(ValueSubXmlAttribute.Name, "data1") = 0 Then
                                                strValue = ValueSubXmlAttribute.Value
                                                ' For all other types, each value child adds its
                                                ' data1 and a line feed, giving one entry per
                                                ' choice. For example, children (data1="0",
                                                ' label="No") and (data1="1", label="Yes") give
                                                ' DataValue "0", LF, "1", LF and DisplayValue "No",
                                                ' LF, "Yes", LF.
                                                strDataValue = strDataValue & strValue & vbLf
                                            End If
                                            If String.Compare(ValueSubXmlAttribute.Name, "label") = 0 Then
                                                If ValueSubXmlAttribute.Value = "" Then
                                                    ' An empty label falls back to the most recent data1
                                                    ' value, which only lines up when data1 comes before
                                                    ' label among the element's attributes.
                                                    strDisplayValue = strDisplayValue & strValue & vbLf
                                                Else
                                                    strDisplayValue = strDisplayValue & ValueSubXmlAttribute.Value & vbLf
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        objDataRow.Item(3) = strDataValue
                        objDataRow.Item(4) = strDisplayValue
                        objDataRow.Item(7) = strNotes
                        objDataRow.Item(8) = XmlAttributeReadonly
                        objDataRow.Item(9) = strSQLQuery
                        objDataRow.Item(10) = blnEmptySelectBelow
                        objDataRow.Item(11) = strSelectBelowValue
                        objDataRow.Item(12) = strSelectBelowText


                        ' Each row gets a child node of the first root node, with image 1, so the
                        ' tree must already contain a root node.
                        objTreeNode = New TreeNode
                        objTreeNode.ImageIndex = 1
                        objTreeNode.SelectedImageIndex = 1
                        ' The node text is the setting name, which TreeView1_AfterSelect uses to
                        ' find the matching group box.
                        objTreeNode.Text = objDataRow.Item(1)
                        TreeView1.Nodes(0).Nodes.Add(objTreeNode)
                        objDataTable.Rows.Add(objDataRow)
                    End If
                End If
            Next
        Next
        ' Editors are generated only after every row exists, one group box per row in table order.
        GenerateCustomControls()
    End Sub

    'Generates the controls in the panel, based on control type.
    Public Sub GenerateCustomControls()
        ' Builds one hidden GroupBox per objDataTable row and adds it to Panel9. Each holds a
        ' one-column TableLayoutPanel with the notes label at index 0 and the editor at index 1.
        ' ShowControl, SetComboValue, SetTextBoxValue and SetConnectionValue find a setting by the
        ' name "GroupBox_" plus the setting name and reach its editor through
        ' Controls(0).Controls(1), so that structure and naming must be kept.
        Dim blnReadonly As Boolean
        Dim objGroupBox As GroupBox
        Dim intDataType As Integer
        Dim ID As Integer
        Dim objControl As Object = Nothing
        Dim blnEmptySelectBelow As Boolean = False
        Dim objLabel As Label
        Dim objTextbox As TextBox
        Dim strName, strLabel, strValue, strDisplay, strDisplayType, strNotes, strQuery As String
        Dim strSelectBelowValue As String = "0"
        Dim strSelectBelowText As String = "{Select Below}"

        For i = 0 To objDataTable.Rows.Count - 1
            ID = objDataTable.Rows(i).Item(0)
            strName = objDataTable.Rows(i).Item(1)
            strLabel = objDataTable.Rows(i).Item(2)
            strValue = objDataTable.Rows(i).Item(3)
            strDisplay = objDataTable.Rows(i).Item(4)
            intDataType = objDataTable.Rows(i).Item(5)
            strDisplayType = objDataTable.Rows(i).Item(6)
            strNotes = objDataTable.Rows(i).Item(7)
            blnReadonly = objDataTable.Rows(i).Item(8)
            strQuery = objDataTable.Rows(i).Item(9)
            blnEmptySelectBelow = objDataTable.Rows(i).Item(10)
            strSelectBelowValue = objDataTable.Rows(i).Item(11)
            strSelectBelowText = objDataTable.Rows(i).Item(12)

            objLabel = New Label
            objLabel.Dock = DockStyle.Top
            objLabel.Location = New Point(0, 0)
            objLabel.AutoSize = True
            ' The notes text becomes a label docked above the editor.
            objLabel.Text = Trim(strNotes.Normalize)

            ' The editor depends on the data type: 1 is a text box or fixed list, 2 is multi-line
            ' or password text, 3 and 4 are fixed lists, 5 and 6 are connection editors, and 7 is
            ' a list filled from a database query.
            Select Case intDataType
                Case 1
                    ' Stored values end with a line feed, so n choices split into n+1 parts, and
                    ' more than two parts means at least two choices. For example, "8080", LF,
                    ' "3128", LF splits into three parts and becomes a two-item list, while a
                    ' single value becomes a text box.
                    If Split(strValue, vbLf).Length > 2 Then
                        Dim arrValue() As String = Split(strValue, vbLf)
                        Dim arrDisplayValue() As String = Split(strDisplay, vbLf)
                        objControl = New ComboBox
                        CType(objControl, ComboBox).DropDownStyle = ComboBoxStyle.DropDownList
                        CType(objControl, ComboBox).Name = "Combo_" & strName
                        CType(objControl, ComboBox).Dock = DockStyle.Top
                        ' The loop stops at Length - 2 to skip the empty part after the final line
                        ' feed. The display array must have at least as many entries as the value
                        ' array.
                        For x As Integer = 0 To arrValue.Length - 2
                            CType(objControl, ComboBox).Items.Add(New DataValueType(arrValue(x), arrDisplayValue(x)))
                        Next
                        If blnReadonly Then
                            CType(objControl, ComboBox).Enabled = False
                        End If
                        ' The first choice is selected until UpdateDataTable selects the stored
                        ' one.
                        CType(objControl, ComboBox).SelectedIndex = 0
                    Else
                        objControl = New TextBox
                        CType(objControl, TextBox).Dock = DockStyle.Top
                        ' The single value loses its trailing line feed before it is shown.
                        CType(objControl, TextBox).Text = Replace(strValue, vbLf, "")
                        CType(objControl, TextBox).Width = 100
                        If blnReadonly Then
                            CType(objControl, TextBox).ReadOnly = True
                        End If
                    End If

                Case 3, 4
                    Dim arrValue() As String = Split(strValue, vbLf)
                    Dim arrDisplayValue() As String = Split(strDisplay, vbLf)
                    objControl = New ComboBox
                    CType(objControl, ComboBox).DropDownStyle = ComboBoxStyle.DropDownList
                    CType(objControl, ComboBox).Name = "Combo_" & strName
                    CType(objControl, ComboBox).Dock = DockStyle.Top
                    ' With more than one choice, every non-empty part is added. With one choice,
                    ' the line feeds are removed and the item is added only if the value is not
                    ' empty.
                    If arrValue.Length > 2 Then
                        For x As Integer = 0 To arrValue.Length - 1
                            If arrValue(x) <> "" Then
                                CType(objControl, ComboBox).Items.Add(New DataValueType(arrValue(x), arrDisplayValue(x)))
                            End If
                        Next
                    Else
                        strValue = Replace(strValue, vbLf, "")
                        strDisplay = Replace(strDisplay, vbLf, "")
                        If strValue <> "" Then
                            CType(objControl, ComboBox).Items.Add(New DataValueType(strValue, strDisplay))
                        End If
                    End If
                    If blnReadonly Then
                        CType(objControl, ComboBox).Enabled = False
                    End If
                    ' Setting index 0 on an empty list raises an error, so types 3 and 4 need at
                    ' least one value in the XML.
                    CType(objControl, ComboBox).SelectedIndex = 0

                Case 2
                    objControl = New TextBox
                    CType(objControl, TextBox).Dock = DockStyle.Top
                    CType(objControl, TextBox).Multiline = True
                    CType(objControl, TextBox).Text = Replace(strValue, vbLf, "")
                    ' The text box starts at 400 by 100 pixels and wraps words. Docking at the top
                    ' still stretches its width to the layout.
                    CType(objControl, TextBox).Size = New Size(400, 100)
                    CType(objControl, TextBox).ScrollBars = ScrollBars.None
                    CType(objControl, TextBox).AutoSize = True
                    CType(objControl, TextBox).WordWrap = True
                    ' A Password display type masks the characters and turns the box back into a
                    ' single line.
                    If String.Compare(strDisplayType, "Password") = 0 Then
                        CType(objControl, TextBox).UseSystemPasswordChar = True
                        CType(objControl, TextBox).Multiline = False
                    End If
                    If blnReadonly Then
                        CType(objControl, TextBox).ReadOnly = True
                    End If

                Case 5
                    ' The stored value must have at least four ";"-separated fields (server,
                    ' database, user, password), or indexing arrValue raises an error.
                    Dim arrValue() As String = Split(strValue, ";")
                    Dim strServerData1 As String = arrValue(0)
                    Dim strServerData2 As String = arrValue(1)
                    Dim strServerData3 As String = arrValue(2)
                    Dim strServerData4 As String = arrValue(3)
                    objControl = New CustomConnection
                    CType(objControl, CustomConnection).Dock = DockStyle.Top
                    CType(objControl, CustomConnection).DockPadding.All = 3
                    CType(objControl, CustomConnection).ServerName = strServerData1
                    CType(objControl, CustomConnection).Database = strServerData2
                    CType(objControl, CustomConnection).Username = strServerData3
                    CType(objControl, CustomConnection).Password = strServerData4
                    If blnReadonly Then
                        CType(objControl, CustomConnection).Enabled = False
                    End If

                ' Type 6 builds the same connection editor from the same four fields as type 5.
                Case 6
                    Dim arrValue() As String = Split(strValue, ";")
                    Dim strServerData1 As String = arrValue(0)
                    Dim strServerData2 As String = arrValue(1)
                    Dim strServerData3 As String = arrValue(2)
                    Dim strServerData4 As String = arrValue(3)
                    objControl = New CustomConnection
                    CType(objControl, CustomConnection).Dock = DockStyle.Top
                    CType(objControl, CustomConnection).DockPadding.All = 3
                    CType(objControl, CustomConnection).ServerName = strServerData1
                    CType(objControl, CustomConnection).Database = strServerData2
                    CType(objControl, CustomConnection).Username = strServerData3
                    CType(objControl, CustomConnection).Password = strServerData4
                    If blnReadonly Then
                        CType(objControl, CustomConnection).Enabled = False
                    End If

                Case 7
                    Dim ListValue As String = ""
                    Dim ListText As String = ""
                    objControl = New ComboBox
                    CType(objControl, ComboBox).DropDownStyle = ComboBoxStyle.DropDownList
                    CType(objControl, ComboBox).Name = "Combo_" & strName
                    CType(objControl, ComboBox).Dock = DockStyle.Top
                    ' Runs the row's SQL query now. ListValue and ListText come back holding the
                    ' KeyValue and KeyText columns, each row ending in a line feed.
                    GetListFromDB(strQuery, ListValue, ListText)
                    If blnEmptySelectBelow Then
                        ' The optional placeholder is inserted first, so query rows start at index
                        ' 1, and UpdateDataTable adds one to a found position for the same reason.
                        CType(objControl, ComboBox).Items.Insert(0, New DataValueType(strSelectBelowValue, strSelectBelowText))
                    End If
                    Dim arrValue() As String = ListValue.Split(vbLf)
                    Dim arrDisplayValue() As String = ListText.Split(vbLf)
                    ' UBound minus one skips the empty part after the last line feed. A query with
                    ' no rows adds nothing.
                    For x As Integer = 0 To UBound(arrValue) - 1
                        CType(objControl, ComboBox).Items.Add(New DataValueType(arrValue(x), arrDisplayValue(x)))
                    Next
                    If blnReadonly Then
                        CType(objControl, ComboBox).Enabled = False
                    End If
                    Try
                        ' On an empty list index 0 is invalid; the error is ignored and nothing is
                        ' selected.
                        CType(objControl, ComboBox).SelectedIndex = 0
                    Catch ex As Exception
                    End Try

            End Select

            Dim objTableLayoutPanel As New TableLayoutPanel
            objTableLayoutPanel.Name = "Table_" & strName
            objTableLayoutPanel.Dock = DockStyle.Fill
            objTableLayoutPanel.Location = New Point(0, 0)
            objTableLayoutPanel.AutoSizeMode = AutoSizeMode.GrowAndShrink
            objTableLayoutPanel.AutoSize = True
            objTableLayoutPanel.ColumnCount = 1
            objTableLayoutPanel.RowCount = 2
            objTableLayoutPanel.Padding = New Padding(10)
            objTableLayoutPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            objTableLayoutPanel.Controls.Add(objLabel, 0, 0)
            ' The editor must sit at index 1 of the layout, because the lookup methods reach it
            ' there.
            objTableLayoutPanel.Controls.Add(objControl, 0, 1)

            objGroupBox = New GroupBox
            objGroupBox.Name = "GroupBox_" & strName
            objGroupBox.Dock = DockStyle.Fill
            objGroupBox.Text = strLabel
            objGroupBox.Location = New Point(0, 0)
            objGroupBox.Controls.Add(objTableLayoutPanel)
            ' Every group box starts hidden, and ShowControl makes one visible at a time.
            objGroupBox.Visible = False
            Panel9.Controls.Add(objGroupBox)
        Next
    End Sub

#End Region

    'Displays the particular control from the group box panel based on what item is selected in the treeview.
    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        ' Node texts are setting names, so selecting a child node shows the group box of the same
        ' name. Selecting the root node "Application Settings" shows GroupBox_Application.
        Dim strText As String = e.Node.Text
        For i = 0 To objDataTable.Rows.Count - 1
            If String.Compare(CStr(objDataTable.Rows(i).Item(1)), strText) = 0 Then
                ShowControl(strText)
                Exit For
            End If
        Next
        If String.Compare(e.Node.Text, "Application Settings") = 0 Then
            ShowControl("Application")
        End If
    End Sub

    'Traverses all the controls in the Panel9 - Version Settings, and displays the appropriate
    'control based on the row treewview item selected. Upadates the datatable with all data onscreen,
    'creating a temp copy of the most recent changes onscreen. Returns true if a control was shown
    Public Function ShowControl(ByVal ControlName As String) As Boolean
        ' Walks every control in Panel9 once. For each visible group box other than
        ' GroupBox_Application, it reads the editor and passes its value to UpdateDataTable
        ' without a reload, so edits survive switching between settings. It then shows the group
        ' box named "GroupBox_" plus ControlName and hides all others. It returns True only when
        ' that group box was hidden before the call.
        ShowControl = False
        Dim strName As String
        For i = 0 To Panel9.Controls.Count - 1
            strName = Replace(Panel9.Controls(i).Name, "GroupBox_", "")
            'Temp copy code - writes temporary data to datatable
            If Panel9.Controls(i).Visible And String.Compare(Panel9.Controls(i).Name, "GroupBox_Application") <> 0 Then
                Dim objTableLayout As New TableLayoutPanel
                objTableLayout = Panel9.Controls(i).Controls(0)
                ' The editor kind is identified by its full type name. CustomConnection is matched
                ' by its namespace-qualified name, so renaming that class or namespace stops its
                ' values being captured.
                If String.Compare(objTableLayout.Controls(1).GetType.ToString, "System.Windows.Forms.TextBox") = 0 Then
                    Dim objTextbox As New TextBox
                    objTextbox = CType(objTableLayout.Controls(1), TextBox)
                    UpdateDataTable(strName, objTextbox.Text, False)
                ElseIf String.Compare(objTableLayout.Controls(1).GetType.ToString, "System.Windows.Forms.ComboBox") = 0 Then
                    Dim objCombo As New ComboBox
                    objCombo = CType(objTableLayout.Controls(1), ComboBox)
                    Dim objDataValueType As New DataValueType
                    objDataValueType = CType(objCombo.SelectedItem, DataValueType)
                    ' If nothing is selected in the list, the stored value is left unchanged.
                    If objDataValueType IsNot Nothing Then
                        UpdateDataTable(strName, objDataValueType.DataValue, False)
                    End If
                ElseIf String.Compare(objTableLayout.Controls(1).GetType.ToString, "belroLor_SMC.CustomConnection") = 0 Then
                    Dim objCustomConnection As New CustomConnection
                    objCustomConnection = CType(objTableLayout.Controls(1), CustomConnection)
                    ' Builds "server;database;user;password;" in the same layout ReloadSettings
                    ' produces. When Windows authentication is checked, user and password become
                    ' SSPI.
                    Dim strConn As String = objCustomConnection.txtServer.Text & ";" & objCustomConnection.txtDatabase.Text & ";" & objCustomConnection.txtUsername.Text & ";" & objCustomConnection.txtPassword.Text & ";"
                    If objCustomConnection.chkWinNT.Checked Then
                        strConn = objCustomConnection.txtServer.Text & ";" & objCustomConnection.txtDatabase.Text & ";" & "SSPI" & ";" & "SSPI" & ";"
                    End If
                    UpdateDataTable(strName, strConn, False)
                End If
            End If
            'End temp copy code

            If String.Compare(Panel9.Controls(i).Name, "GroupBox_" & ControlName) = 0 Then
                ' A box that is already visible stays visible, and the function returns False for
                ' it.
                If Not Panel9.Controls(i).Visible Then
                    Panel9.Controls(i).Visible = True
                    ShowControl = True
                End If
            Else
                ' Hiding comes after capture within the same iteration, so the previously visible
                ' box is read before it is hidden.
                Panel9.Controls(i).Visible = False
            End If
        Next
    End Function

#Region "DB Loading and Updating"
    'Reloads the data from the DB into the datatable and UI
    Public Sub ReloadSettings()
        ' Rebuilds everything from the XML and then fills in database values. The tree children
        ' are cleared and every Panel9 control after index 0 is removed before SetupResultTable
        ' and ReadXML recreate them.
        TreeView1.Nodes(0).Nodes.Clear()
        For iCount = 1 To Panel9.Controls.Count - 1
            ' Removing index 1 repeatedly, Count - 1 times, leaves only the first control in the
            ' panel.
            Panel9.Controls.RemoveAt(1)
        Next
        SetupResultTable()
        ReadXML()

        Try
            Dim strName As String
            Dim intTypeID As Integer
            Dim strValue As String
            ' Marks every node red first, so only keys found in the database turn black through
            ' UpdateDataTable.
            InitialiseTreeNode()
            ' The mismatch list is rebuilt from scratch on every reload.
            strDSNList = ""
            Dim objDataSet As New DataSet
            Dim strSQL As String = "Select * From tbl_ApplicationSettings Where Status = 1"
            Dim objSQL As New SqlDatabase(Console.strConnectionString)
            ' Only rows with Status = 1 are loaded.
            objDataSet = objSQL.ExecuteDataSet(CommandType.Text, strSQL)
            Dim AddToList As Boolean = False
            For iCount = 0 To objDataSet.Tables(0).Rows.Count - 1
                AddToList = False
                strValue = ""
                strName = CStr(objDataSet.Tables(0).Rows(iCount).Item("Name"))
                intTypeID = objDataSet.Tables(0).Rows(iCount).Item("TypeID")


                ' 5 - ConnectionType
                ' 6 - ConnectionTypeWithLogin
                If intTypeID = 5 Or intTypeID = 6 Then
                    If Not (IsDBNull(objDataSet.Tables(0).Rows(iCount).Item("Value1"))) Then
                        strValue = CStr(objDataSet.Tables(0).Rows(iCount).Item("Value1")) & ";"
                        ' The upper-cased name is looked up as a substring of the fixed
                        ' comma-separated list of connection names. If any stored part differs
                        ' from the console's current server, database, user or password, the name
                        ' is appended to strDSNList once, guarded by AddToList.
                        If InStr("CRMDSN,FCTDSN,VERSAASSETSDSN,BELROLORDSN,VERSASURVEYDSN,CONTACTLOOKUPDSN", UCase(strName)) > 0 Then
                            If Not AddToList Then
                                If String.Compare(CStr(objDataSet.Tables(0).Rows(iCount).Item("Value1")), Console.strServerName) <> 0 Then
                                    AddToList = True
                                    strDSNList = strDSNList & strName & ","
                                End If
                            End If
                        End If
                    End If
                    If Not (IsDBNull(objDataSet.Tables(0).Rows(iCount).Item("Value2"))) Then
                        strValue = strValue & CStr(objDataSet.Tables(0).Rows(iCount).Item("Value2")) & ";"
                        If InStr("CRMDSN,FCTDSN,VERSAASSETSDSN,BELROLORDSN,VERSASURVEYDSN,CONTACTLOOKUPDSN", UCase(strName)) > 0 Then
                            If Not AddToList Then
                                If String.Compare(CStr(objDataSet.Tables(0).Rows(iCount).Item("Value2")), Console.strDatabase) <> 0 Then
                                    AddToList = True
                                    strDSNList = strDSNList & strName & ","
                                End If
                            End If
                        End If
                    Else
                        ' The empty field keeps the database position, so later fields still land
                        ' in the third and fourth slots.
                        strValue = strValue & ";"
                    End If
                    If Not (IsDBNull(objDataSet.Tables(0).Rows(iCount).Item("Value3"))) Then
                        strValue = strValue & CStr(objDataSet.Tables(0).Rows(iCount).Item("Value3")) & ";"
                        If InStr("CRMDSN,FCTDSN,VERSAASSETSDSN,BELROLORDSN,VERSASURVEYDSN,CONTACTLOOKUPDSN", UCase(strName)) > 0 Then
                            If Not AddToList Then
                                If String.Compare(CStr(objDataSet.Tables(0).Rows(iCount).Item("Value3")), Console.strUsername) <> 0 Then
                                    AddToList = True
                                    strDSNList = strDSNList & strName & ","
                                End If
                            End If
                        End If
                    Else
                        ' A missing user is written as SSPI, matching the Windows authentication
                        ' form used in SetConnectionValue.
                        strValue = strValue & "SSPI" & ";"
                    End If
                    If Not (IsDBNull(objDataSet.Tables(0).Rows(iCount).Item("Value4"))) Then
                        strValue = strValue & CStr(objDataSet.Tables(0).Rows(iCount).Item("Value4")) & ";"
                        If InStr("CRMDSN,FCTDSN,VERSAASSETSDSN,BELROLORDSN,VERSASURVEYDSN,CONTACTLOOKUPDSN", UCase(strName)) > 0 Then
                            If Not AddToList Then
                                If String.Compare(CStr(objDataSet.Tables(0).Rows(iCount).Item("Value4")), Console.strPassword) <> 0 Then
                                    AddToList = True
                                    strDSNList = strDSNList & strName & ","
                                End If
                            End If
                        End If
                    Else
                        strValue = strValue & "SSPI" & ";"
                    End If
                Else
                    ' Other types keep only Value1. A NULL Value1 leaves an empty string.
                    If Not (IsDBNull(objDataSet.Tables(0).Rows(iCount).Item("Value1"))) Then
                        strValue = CStr(objDataSet.Tables(0).Rows(iCount).Item("Value1"))
                    End If
                End If

                'temp, write the value of the key to keyvalues.txt
                Dim strFileName As String = Console.strBasePath & "\DBKeyValues.txt"
                ' DBKeyValues.txt is recreated on the first database row and appended to for each
                ' row after it. If the query returns no rows, the file is left as it was.
                If iCount = 0 Then
                    If File.Exists(strFileName) Then
                        File.Delete(strFileName)
                    End If
                    Dim objFileStream As New FileStream(strFileName, FileMode.CreateNew)
                    objFileStream.Close()
                End If

                'Passwords are not written to the file
                Dim strLogValue As String = strValue
                If intTypeID = 5 Or intTypeID = 6 Then
                    ' The fourth field is masked, so "srv;db;sa;pw;" is logged as
                    ' "srv;db;sa;****;".
                    Dim arrLogValue() As String = Split(strValue, ";")
                    If arrLogValue.Length > 3 Then
                        arrLogValue(3) = "****"
                    End If
                    strLogValue = Join(arrLogValue, ";")
                End If
                For Each objLogRow As DataRow In objDataTable.Rows
                    ' Any setting whose XML display type is Password is masked entirely, matched
                    ' by name without regard to case.
                    If String.Compare(UCase(CStr(objLogRow.Item(1))), UCase(strName)) = 0 And String.Compare(CStr(objLogRow.Item(6)), "Password") = 0 Then
                        strLogValue = "****"
                    End If
                Next

                ' The file is opened and closed for each row, and each line is written as "name:
                ' value". The line after this write passes the unmasked value to UpdateDataTable
                ' with reload on.
                Dim objStreamWriter As New StreamWriter(strFileName, True)
                objStreamWriter.WriteLine(strName & ": " & strLogValue)
                objStreamWriter.Close()
                objStreamWriter.Dispose()
                objStreamWriter = Nothing

                'Once complete, update datatable based on result
                UpdateDataTable(strName, strValue, True)
            Next

            objDataSet.Dispose()
            objDataSet = Nothing
            objSQL = Nothing
            ' Apply is enabled only after the database part of a reload finishes without error.
            btnApply.Enabled = True
            TreeView1.Nodes(0).Expand()
        Catch ex As Exception
            MsgBox("Source: " & ex.StackTrace & vbCrLf & "Message: " & ex.Message)
        End Try

        ' This runs even after a failure, so the root node is expanded either way.
        TreeView1.Nodes(0).Expand()
        TreeView1.Nodes(0).Checked = True
    End Sub

    'Sets up the treeview and loads up the datatable from the DB and sets up the data control
    Private Sub LoadSettings()
        ' ReloadSettings catches its own database errors. This message therefore appears only for
        ' errors raised while clearing or rebuilding from the XML, and in that case the tree stays
        ' disabled.
        Try
            ReloadSettings()
            TreeView1.Enabled = True
        Catch ex As Exception
            MsgBox("Settings cannot be retrieved! You are currently not connected to the belroLor database.")
        End Try
    End Sub
#End Region

    'Initalises the treenode to store the fact if the connection to the DB succeeded or not. 
    Public Sub InitialiseTreeNode()
        ' Resets every child of the root node to red with image 0. Only settings found in the
        ' database are later marked black with image 1.
        For i = 0 To TreeView1.Nodes(0).Nodes.Count - 1
            TreeView1.Nodes(0).Nodes(i).ForeColor = Color.Red
            TreeView1.Nodes(0).Nodes(i).ImageIndex = 0
            TreeView1.Nodes(0).Nodes(i).SelectedImageIndex = 0
        Next
    End Sub

    'Based on control type, sets the values with the limited information from the DB
    Public Sub SetComboValue(ByVal strProperty As String, ByVal selIndex As String)
        ' once the index is higher than the loaded number of items in the combo box,
        ' we can't set the selected index. 
        Dim objComboBox As ComboBox
        ' Finds the group box named "GroupBox_" plus strProperty and sets the selection of the
        ' combo box at Controls(0).Controls(1). The string index is converted to Integer on
        ' assignment.
        For controlIndex = 0 To Panel9.Controls.Count - 1
            If String.Compare(Panel9.Controls(controlIndex).Name, "GroupBox_" & strProperty) = 0 Then
                objComboBox = Panel9.Controls(controlIndex).Controls(0).Controls(1)
                Try
                    ' An index past the loaded items raises an error that is ignored, leaving the
                    ' current selection in place.
                    objComboBox.SelectedIndex = selIndex
                Catch ex As Exception

                End Try
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes strValue into the text box editor of the named setting, whose editor at
    ''' Controls(0).Controls(1) must be a TextBox. A setting name with no group box does nothing.
    ''' </summary>
    Public Sub SetTextBoxValue(ByVal strProperty As String, ByVal strValue As String)
        Dim objTextbox As TextBox
        For i = 0 To Panel9.Controls.Count - 1
            If String.Compare(Panel9.Controls(i).Name, "GroupBox_" & strProperty) = 0 Then
                objTextbox = Panel9.Controls(i).Controls(0).Controls(1)
                objTextbox.Text = strValue
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the named connection editor's four fields and keeps strDSNList in step. A listed
    ''' connection name is removed when its value now equals the console's connection and added when
    ''' it differs.
    ''' </summary>
    Public Sub SetConnectionValue(ByVal strProperty As String, ByVal strServer As String, ByVal strDatabase As String, ByVal strUsername As String, ByVal strPassword As String)
        'Different logic for DSN details
        Dim strText As String = ""
        Dim strStoredconnection As String = ""
        If Console.radWinNT.Checked Then
            ' The console's connection is written in the same "server;database;user;password"
            ' form, with SSPI for both credentials under Windows authentication.
            strStoredconnection = Console.strServerName & ";" & Console.strDatabase & ";SSPI;SSPI"
        Else
            strStoredconnection = Console.strServerName & ";" & Console.strDatabase & ";" & Console.strUsername & ";" & Console.strPassword
        End If
        Dim objCustomConnection As CustomConnection
        For controlIndex = 0 To Panel9.Controls.Count - 1
            If String.Compare(Panel9.Controls(controlIndex).Name, "GroupBox_" & strProperty) = 0 Then
                objCustomConnection = CType(Panel9.Controls(controlIndex).Controls(0).Controls(1), CustomConnection)
                objCustomConnection.ServerName = strServer
                objCustomConnection.Database = strDatabase
                objCustomConnection.Username = strUsername
                objCustomConnection.Password = strPassword

                'Store in strDSNList and set the enabled status if the value doesn't match
                If InStr("CRMDSN,FCTDSN,VERSAASSETSDSN,BELROLORDSN,VERSASURVEYDSN,CONTACTLOOKUPDSN", UCase(strProperty)) > 0 Then
                    ' An empty user or password is treated as Windows authentication, so "srv",
                    ' "db", "", "" is compared as "srv;db;SSPI;SSPI".
                    If strUsername <> "" And strPassword <> "" Then
                        strText = strServer & ";" & strDatabase & ";" & strUsername & ";" & strPassword
                    Else
                        strText = strServer & ";" & strDatabase & ";" & "SSPI" & ";" & "SSPI"
                    End If

                    If String.Compare(strStoredconnection, strText) = 0 Then
                        ' Removal matches the name followed by its trailing comma.
                        strDSNList = Replace(strDSNList, strProperty & ",", "")
                    Else
                        ' The substring check stops a name from being added twice.
                        If InStr(strDSNList, strProperty) = 0 Then
                            strDSNList = strDSNList & strProperty & ","
                        End If
                    End If
                End If
                Exit For
            End If
        Next
    End Sub

    'Updates the datatable and control after the SQL query is run to get db data.
    'If the control property is enpty, then the record gets appended to the Unknown DB Keys text file
    Public Sub UpdateDataTable(ByVal Key As String, ByVal Value As String, ByVal blnReload As Boolean)
        ' Applies one key and value to the setting whose name matches Key without regard to case.
        ' It stores the value in the objResultTable row that shares the index with objDataTable
        ' and sets the editor to match. A key with no setting is logged to UnknownDBKeys.txt, and
        ' with blnReload the matching tree node is marked black. ReloadSettings calls it for
        ' database values, and ShowControl and SetDSNToCurrent call it for edits.
        Dim blnFound As Boolean = False
        Dim strName, strValue, strQuery, strSelectBelowValue As String
        Dim intPosition, intDataType As Integer
        Dim blnEmptySelect As Boolean
        For i = 0 To objDataTable.Rows.Count - 1
            strName = objDataTable.Rows(i).Item(1)
            strValue = objDataTable.Rows(i).Item(3)
            intDataType = objDataTable.Rows(i).Item(5)
            strQuery = objDataTable.Rows(i).Item(9)
            ' Column 10 holds "True" or "False" text written by ReadXML.
            blnEmptySelect = CBool(CStr(objDataTable.Rows(i).Item(10)))
            strSelectBelowValue = objDataTable.Rows(i).Item(11)
            If String.Compare(UCase(strName), UCase(Key)) = 0 Then
                blnFound = True

                'Check if the combo box is SQL generated
                If Trim(strQuery) <> "" Then
                    strValue = ""
                    Dim strArr() As String
                    GetListFromDB(strQuery, strValue, "")
                    strArr = strValue.Split(vbLf)
                    intPosition = 0
                    Dim blnFoundSelection As Boolean = False
                    ' The loop stops before the empty part after the last line feed. For example,
                    ' with keys "A", LF, "B", LF and Value "B", the match is at position 1, which
                    ' becomes 2 when a placeholder sits at index 0.
                    While intPosition < UBound(strArr)
                        If strArr(intPosition) = Value Then
                            blnFoundSelection = True
                            objResultTable.Rows(i).Item(2) = Value
                            If blnEmptySelect Then
                                intPosition = intPosition + 1
                            End If
                            SetComboValue(strName, intPosition)
                            Exit While
                        End If
                        intPosition = intPosition + 1
                    End While
                    If Not blnFoundSelection Then
                        ' A value not in the list stores the placeholder value ("0" unless the XML
                        ' sets another) and selects the first item.
                        objResultTable.Rows(i).Item(2) = strSelectBelowValue
                        SetComboValue(strName, 0)
                    End If
                Else
                    Select Case intDataType
                        Case 1
                            'If the value is a numeric, we must be dealing with either the ProxyPort for the low occurring
                            If Split(strValue, vbLf).Length > 2 Then
                                Dim strArr() As String = Split(strValue, vbLf)
                                For intPosition = 0 To UBound(strArr) - 1
                                    If IsNumeric(strArr(intPosition)) And IsNumeric(Value) Then
                                        If CInt(strArr(intPosition)) = CInt(Value) Then
                                            objResultTable.Rows(i).Item(2) = Value
                                            SetComboValue(strName, intPosition)
                                            Exit For
                                        End If
                                    End If
                                Next
                            Else
                                ' For a single-value type 1 setting, a numeric value is taken as
                                ' given, and anything else falls back to the XML default without
                                ' its line feed.
                                If IsNumeric(Value) Then
                                    objResultTable.Rows(i).Item(2) = Value
                                    SetTextBoxValue(strName, Value)
                                Else
                                    objResultTable.Rows(i).Item(2) = Replace(strValue, vbLf, "")
                                    SetTextBoxValue(strName, Replace(strValue, vbLf, ""))
                                End If

                            End If

                        Case 2
                            objResultTable.Rows(i).Item(2) = Value
                            SetTextBoxValue(strName, Value)
                        Case 3
                            Dim strArr() As String = Split(strValue, vbLf)
                            For intPosition = 0 To UBound(strArr) - 1
                                ' Both the choice and Value go through CBool, so they must be
                                ' Boolean-convertible text. For example, choices "False", LF,
                                ' "True", LF with Value "True" select index 1.
                                If CBool(strArr(intPosition)) = CBool(Value) Then
                                    objResultTable.Rows(i).Item(2) = Value
                                    SetComboValue(strName, intPosition)
                                    Exit For
                                End If
                            Next
                        Case 4
                            Dim strArr() As String = Split(strValue, vbLf)
                            For intPosition = 0 To UBound(strArr) - 1
                                If CBool(strArr(intPosition)) = CBool(Value) Then
                                    objResultTable.Rows(i).Item(2) = Value
                                    SetComboValue(strName, intPosition)
                                    Exit For
                                End If
                            Next

                            'DB_Details Connections - format is as follows;
                            'serverName; dbName; user; pass
                            'if NT log on then user and pass are SSPI
                            'if SQL log on then user and pass go into connection string

                        Case 5
                            ' Value is split on ";", and its first four parts go to columns 2 to 5
                            ' and to the connection editor. Fewer than four fields raises an
                            ' error, and "srv;db;SSPI;SSPI;" splits into five parts, the last
                            ' empty and unused.
                            Dim arrValue() As String = Value.Split(";")
                            objResultTable.Rows(i).Item(2) = arrValue(0)
                            objResultTable.Rows(i).Item(3) = arrValue(1)
                            objResultTable.Rows(i).Item(4) = arrValue(2)
                            objResultTable.Rows(i).Item(5) = arrValue(3)
                            SetConnectionValue(strName, arrValue(0), arrValue(1), arrValue(2), arrValue(3))
                        Case 6
                            Dim arrValue() As String = Value.Split(";")
                            objResultTable.Rows(i).Item(2) = arrValue(0)
                            objResultTable.Rows(i).Item(3) = arrValue(1)
                            objResultTable.Rows(i).Item(4) = arrValue(2)
                            objResultTable.Rows(i).Item(5) = arrValue(3)
                            ' Type 6 is stored and shown exactly like type 5.
                            SetConnectionValue(strName, arrValue(0), arrValue(1), arrValue(2), arrValue(3))

                        Case 7
                            Dim ListValue As String = ""
                            GetListFromDB(strQuery, ListValue, "")
                            Dim arrValue() As String = ListValue.Split(vbLf)
                            intPosition = 0
                            Dim blnFoundSelection As Boolean = False
                            While intPosition < UBound(arrValue)
                                If arrValue(intPosition) = Value Then
                                    blnFoundSelection = True
                                    objResultTable.Rows(i).Item(2) = Value
                                    If blnEmptySelect Then
                                        intPosition = intPosition + 1
                                    End If
                                    SetComboValue(strName, intPosition)
                                    Exit While
                                End If
                                intPosition = intPosition + 1
                            End While
                            ' Without a match, the placeholder value is stored and the first item
                            ' is selected, as in the query branch.
                            If Not blnFoundSelection Then
                                objResultTable.Rows(i).Item(2) = strSelectBelowValue
                                SetComboValue(strName, 0)
                            End If

                    End Select
                End If
                Exit For
            End If
        Next

        'The report control is not generated, therefor query the DB column and store the name and value 
        'in a text file (UnknownDBKeys.txt). This will allow the property to be controlled on the datbase / managment console, 
        'rather than the deployment team.

        Dim strKeyValue As String = ""
        Dim strFileName As String = Console.strBasePath & "\UnknownDBKeys.txt"
        ' An unmatched key is appended as "time key: value".
        If Not blnFound Then
            If File.Exists(strFileName) Then
                Dim fi As New FileInfo(strFileName)
                ' Length is in bytes, so the file is emptied once it passes 4096 KB (4 MiB),
                ' before the new line is appended.
                If fi.Length / 1024 > 4096 Then
                    'delete and recreate
                    File.Delete(strFileName)
                    Dim objFileStream As New FileStream(strFileName, FileMode.CreateNew)
                    objFileStream.Close()
                End If
            Else
                Dim objFileStream As New FileStream(strFileName, FileMode.CreateNew)
                objFileStream.Close()
            End If
            Dim objStreamWriter As StreamWriter
            objStreamWriter = File.AppendText(strFileName)
            objStreamWriter.WriteLine(CType(Now, String) & " " & Key & ": " & Value)
            objStreamWriter.Close()
            objStreamWriter = Nothing
        End If

        ' Only reload calls recolour nodes. Edits made on screen leave the tree as it is.
        If blnReload Then
            'Sets the tree view nodes to display the results of the query - red for not found property, black for found property.
            For iNode = 0 To TreeView1.Nodes(0).Nodes.Count - 1
                If String.Compare(UCase(TreeView1.Nodes(0).Nodes(iNode).Text), UCase(Key)) = 0 Then
                    TreeView1.Nodes(0).Nodes(iNode).ForeColor = Color.Black
                    TreeView1.Nodes(0).Nodes(iNode).ImageIndex = 1
                    TreeView1.Nodes(0).Nodes(iNode).SelectedImageIndex = 1
                    Exit For
                End If
            Next
        End If

    End Sub

    'Writes the settings held in the result table to the Application Settings table
    Public Function ModifyApplicationSettings() As Boolean
        ' Writes every objResultTable row to tbl_ApplicationSettings. For each row it reloads the
        ' active settings and updates every row whose name matches without regard to case. When
        ' none matches, it inserts a new active row using the XML id. Each statement's text is
        ' appended to SMC_Log.txt. SQL errors are shown and the loop continues, and the function
        ' returns True once it finishes.
        ModifyApplicationSettings = False
        Dim intVal, intRow, iControlType, NewID, intAffected As Integer
        Dim objSQL As New SqlDatabase(Console.strConnectionString)
        Dim strSQLQuery As String
        Dim objCommand As DbCommand

        For intRow = 0 To objResultTable.Rows.Count - 1
            Dim blnFound As Boolean = False

            'Get Field Values
            NewID = objResultTable.Rows(intRow).Item(0)

            Dim strName, strvalue1, strvalue2, strvalue3, strvalue4 As String
            strName = objResultTable.Rows(intRow).Item(1)
            If Not IsDBNull(objResultTable.Rows(intRow).Item(2)) Then
                strvalue1 = objResultTable.Rows(intRow).Item(2)
            Else
                strvalue1 = ""
            End If
            If Not IsDBNull(objResultTable.Rows(intRow).Item(3)) Then
                strvalue2 = objResultTable.Rows(intRow).Item(3)
            Else
                strvalue2 = ""
            End If
            If Not IsDBNull(objResultTable.Rows(intRow).Item(4)) Then
                strvalue3 = objResultTable.Rows(intRow).Item(4)
            Else
                strvalue3 = ""
            End If
            If Not IsDBNull(objResultTable.Rows(intRow).Item(5)) Then
                strvalue4 = objResultTable.Rows(intRow).Item(5)
            Else
                strvalue4 = ""
            End If
            ' The data type is read from objDataTable at the same index, which relies on both
            ' tables being built in the same order.
            iControlType = objDataTable.Rows(intRow).Item(5)

            ' Check if the record you are updating / inserting exists in the database

            Dim objDataSet As New DataSet
            ' The query is re-run for every row, so a row inserted for an earlier setting is seen.
            objDataSet = objSQL.ExecuteDataSet(CommandType.Text, "Select * From tbl_ApplicationSettings Where Status = 1")

            Dim strLogName As String
            Dim rowID As Integer
            For intVal = 0 To objDataSet.Tables(0).Rows.Count - 1
                rowID = objDataSet.Tables(0).Rows(intVal).Item("ID")
                strLogName = CType(objDataSet.Tables(0).Rows(intVal).Item("Name"), String)

                ' Names are compared upper-cased, so "ProxyPort" updates a stored "PROXYPORT".
                If String.Compare(UCase(strName), UCase(strLogName)) = 0 Then
                    blnFound = True
                    ' 5 - ConnectionType
                    ' 6 - ConnectionTypeWithLogin
                    If iControlType = 5 Or iControlType = 6 Then
                        ' Connection settings with no user and no password are saved with SSPI in
                        ' both fields, matching how ReloadSettings reads missing credentials.
                        If strvalue3 = "" And strvalue4 = "" Then
                            strvalue3 = "SSPI"
                            strvalue4 = "SSPI"
                        End If
                        ' TypeID and ID are placed directly into the statement text, while the
                        ' four values are passed as parameters.
                        strSQLQuery = "UPDATE tbl_ApplicationSettings SET TypeID = " & iControlType & ", Value1 = @Value1, Value2 = @Value2, Value3 = @Value3, Value4 = @Value4 Where ID = " & rowID
                        objCommand = objSQL.GetSqlStringCommand(strSQLQuery)
                        objSQL.AddInParameter(objCommand, "@Value1", DbType.String, strvalue1)
                        objSQL.AddInParameter(objCommand, "@Value2", DbType.String, strvalue2)
                        objSQL.AddInParameter(objCommand, "@Value3", DbType.String, strvalue3)
                        objSQL.AddInParameter(objCommand, "@Value4", DbType.String, strvalue4)
                    Else
                        ' Other types store Value1 only, with line feeds removed.
                        strvalue1 = Replace(strvalue1, vbLf, "")
                        If Not IsNumeric(strvalue1) Then
                            If strvalue1 <> "" Then
                                strvalue1 = strvalue1
                            Else
                                strvalue1 = ""
                            End If
                        Else
                            strvalue1 = strvalue1
                        End If
                        strSQLQuery = "UPDATE tbl_ApplicationSettings SET TypeID = " & iControlType & ", Value1 = @Value1 Where ID = " & rowID
                        objCommand = objSQL.GetSqlStringCommand(strSQLQuery)
                        objSQL.AddInParameter(objCommand, "@Value1", DbType.String, strvalue1)
                    End If
                    Try
                        ' A failed statement shows the message, and processing moves on to the
                        ' next setting.
                        intAffected = objSQL.ExecuteNonQuery(objCommand)
                    Catch ex As Exception
                        MsgBox("SQL Exception: " & ex.Message & vbCrLf & "Query: " & strSQLQuery)
                    End Try
                End If
            Next

            If Not blnFound Then
                ' It's a new application setting... :-)

                If iControlType = 5 Or iControlType = 6 Then
                    Dim strFields, strValues As String
                    strFields = "(ID, Name, TypeID, Value1, Value2, Value3, Value4, Status)"
                    ' The new row takes its ID from the XML id attribute and Status 1, so the next
                    ' load picks it up.
                    strValues = "(" & CType(NewID, String) & ", @Name, " & iControlType & ", @Value1, @Value2, @Value3, @Value4, 1)"
                    strSQLQuery = "INSERT INTO tbl_ApplicationSettings " & strFields & " Values " & strValues
                    objCommand = objSQL.GetSqlStringCommand(strSQLQuery)
                    objSQL.AddInParameter(objCommand, "@Name", DbType.String, strName)
                    objSQL.AddInParameter(objCommand, "@Value1", DbType.String, strvalue1)
                    objSQL.AddInParameter(objCommand, "@Value2", DbType.String, strvalue2)
                    objSQL.AddInParameter(objCommand, "@Value3", DbType.String, strvalue3)
                    objSQL.AddInParameter(objCommand, "@Value4", DbType.String, strvalue4)
                Else
                    ' Only the text before the first line feed is inserted.
                    Dim arrValue() As String = Split(strvalue1, vbLf)
                    Dim strFields, strValues As String
                    strFields = "(ID, Name, TypeID, Value1, Status)"
                    strValues = "(" & CType(NewID, String) & ", @Name, " & iControlType & ", @Value1, 1)"
                    strSQLQuery = "INSERT INTO tbl_ApplicationSettings " & strFields & " Values " & strValues
                    objCommand = objSQL.GetSqlStringCommand(strSQLQuery)
                    objSQL.AddInParameter(objCommand, "@Name", DbType.String, strName)
                    objSQL.AddInParameter(objCommand, "@Value1", DbType.String, arrValue(0))
                End If
                Try
                    intAffected = objSQL.ExecuteNonQuery(objCommand)
                Catch ex As Exception
                    MsgBox("SQL Exception: " & ex.Message & vbCrLf & "Query: " & strSQLQuery)
                End Try
            End If


            'Write logging to a textfile
            Dim strFileName As String = Console.strBasePath & "\SMC_Log.txt"

            ' SMC_Log.txt is recreated for the first row, so it holds only the latest apply.
            If intRow = 0 Then
                If File.Exists(strFileName) Then
                    File.Delete(strFileName)
                End If
                Dim objFileStream As New FileStream(strFileName, FileMode.CreateNew)
                objFileStream.Close()
            End If

            Dim objStreamWriter As New StreamWriter(strFileName, True)
            ' Logs the last statement built for the row, showing parameter names rather than their
            ' values.
            objStreamWriter.WriteLine(CType(Now, String) & ": " & strSQLQuery)
            objStreamWriter.Close()
            objStreamWriter.Dispose()
            objStreamWriter = Nothing
        Next

        objSQL = Nothing
        ' Returns True whether or not any statement failed.
        Return True
    End Function

    'Retrieves the next ID in the Application Settings table
    Public Function GetNextApplicationID() As Integer
        Dim objDataReader As SqlClient.SqlDataReader
        Dim objSQL As New SqlDatabase(Console.strConnectionString)
        Dim strSQL As String = "Select MAX(ID) As MaxID From tbl_ApplicationSettings"

        objDataReader = objSQL.ExecuteReader(CommandType.Text, strSQL)
        If objDataReader.Read Then
            ' Returns one more than the highest stored ID, so a maximum of 41 gives 42.
            GetNextApplicationID = CInt(objDataReader.Item("MaxID")) + 1
        End If
        objDataReader.Close()
        objDataReader = Nothing
        objSQL = Nothing
    End Function


    ''' <summary>
    ''' Offers to point every connection named in strDSNList at the console's current connection.
    ''' The list is split before its trailing comma is removed, so "A,B," gives three elements with
    ''' an empty last one, UBound 2 and the plural wording. "A," gives UBound 1 and the singular
    ''' wording.
    ''' </summary>
    Private Sub SetDSNToCurrent()
        Dim arrElements() As String = Split(strDSNList, ",")
        Dim msgRes As MsgBoxResult = Nothing
        If strDSNList <> "" Then
            ' Trims the trailing comma for the message, and it is put back at the end.
            strDSNList = Mid(strDSNList, 1, strDSNList.Length - 1)
        End If


        'Confirm what will be updated
        If InStr(1, strDSNList, "CRMDSN") > 0 Or InStr(1, strDSNList, "FCTDSN") > 0 Or _
           InStr(1, strDSNList, "BelroLorDSN") > 0 Or InStr(1, strDSNList, "VersaAssetsDSN") > 0 Or InStr(1, strDSNList, "ContactLookupDSN") > 0 Then
            If UBound(arrElements) > 1 Then
                msgRes = MsgBox("The following connection strings; " & Replace(strDSNList, ",", ", ") & " are different to the belroLor connection string. Do you want to set them to be the same as the belroLor connection string?", vbYesNo, "Connection String Confirmation")
            Else
                msgRes = MsgBox("The connection string; " & Replace(strDSNList, ",", ", ") & " is different to the belroLor connection string. Do you want to set it to be the same as the belroLor connection string?", vbYesNo, "Connection String Confirmation")
            End If

            If msgRes = MsgBoxResult.Yes Then
                'Proceed with update
                Dim i As Integer
                Dim strText As String = ""
                'Different logic for Windows and Native login
                If Console.radWinNT.Checked Then
                    ' Uses the same "server;database;user;password" form that UpdateDataTable
                    ' expects for connection types, with SSPI under Windows authentication.
                    strText = Console.strServerName & ";" & Console.strDatabase & ";" & "SSPI" & ";" & "SSPI"
                Else
                    strText = Console.strServerName & ";" & Console.strDatabase & ";" & Console.strUsername & ";" & Console.strPassword
                End If

                i = 0
                For i = 0 To arrElements.Length - 1
                    ' Skips the empty element left by the trailing comma.
                    If arrElements(i) <> "" Then
                        ' No reload is passed, so the tree is untouched. UpdateDataTable still
                        ' refills each editor and updates strDSNList through SetConnectionValue.
                        UpdateDataTable(Trim(arrElements(i)), strText, False)
                    End If
                Next
            End If
        End If

        ' The comma is restored so later additions and removals in SetConnectionValue still find
        ' names followed by a comma.
        If strDSNList <> "" Then
            strDSNList = strDSNList & ","
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, ShowControl("Application") copies the visible editor's value into the
    ''' tables and hides it. SetDSNToCurrent may then align connection settings,
    ''' ModifyApplicationSettings writes all rows, and ReloadSettings reads them back.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Dim msgRes As MsgBoxResult = MsgBox("Are you sure you want to apply changes?", vbYesNo, "Application Settings")
        If msgRes = MsgBoxResult.Yes Then
            ' Save any settings qued in the Temp Control table to the actual Application Settings table
            ShowControl("Application")
            SetDSNToCurrent()
            ' ModifyApplicationSettings returns True once its loop ends, so the success message
            ' and reload follow each completed write.
            If ModifyApplicationSettings() Then
                MsgBox("Application settings updated successfully .", MsgBoxStyle.OkOnly)
                ReloadSettings()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs strSQLQuery and appends each row's KeyValue and KeyText, each followed by a line feed,
    ''' to the ByRef strings, so the query must return columns with those names. Existing text is
    ''' kept, which is why callers start from empty strings, and an empty query leaves both strings
    ''' unchanged.
    ''' </summary>
    Public Sub GetListFromDB(ByVal strSQLQuery As String, ByRef strSelectValue As String, ByRef strSelectText As String)
        If strSQLQuery <> "" Then
            Dim objSQL As New SqlDatabase(Console.strConnectionString)
            Dim objDataReader As SqlClient.SqlDataReader
            objDataReader = objSQL.ExecuteReader(CommandType.Text, strSQLQuery)
            Try
                Do While objDataReader.Read
                    strSelectValue = strSelectValue & CType(objDataReader.Item("KeyValue"), String) & vbLf
                    strSelectText = strSelectText & CType(objDataReader.Item("KeyText"), String) & vbLf
                Loop
            Finally
                ' The reader is closed even if reading a row fails.
                objDataReader.Close()
            End Try
            objDataReader = Nothing
            objSQL = Nothing
        End If
    End Sub
End Class
