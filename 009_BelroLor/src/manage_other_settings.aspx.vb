' Lets an administrator view and edit the rows of tbl_Other_Settings, using the Property
' definitions in OtherSettings.xml as the list of settings to show. Page_Load first checks that
' the user is an administrator. On postback, it snapshots the table into dsTempAppSettings and
' calls ApplySettings to write the changed or new grid rows. It then re-reads the table into
' dsAppSettings. LoadSettings builds one row per XML Property, fills in stored values through
' GetSettingProperty, and binds the result to gvGlobalSettings. ApplySettings must read the posted
' grid rows before LoadSettings rebinds the grid, and it uses GetPropertyValueByID to get the old
' values for the audit text.
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library
Imports System.Xml
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class manage_other_settings
    Inherits System.Web.UI.Page
    Public oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Field initializers run in declaration order, so oGlobalSettings must be declared above this
    ''' line for ConnectionString to be read from a created object.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.ConnectionString
    ''' <summary>
    ''' Holds the stored settings read after any save; GetSettingProperty matches XML properties
    ''' against it by Name.
    ''' </summary>
    Dim dsAppSettings As New DataSet
    ''' <summary>
    ''' Holds the settings as they were before ApplySettings wrote anything; it is filled only on
    ''' postback, and GetPropertyValueByID reads it for the "changed from" audit text.
    ''' </summary>
    Dim dsTempAppSettings As New DataSet
    ''' <summary>
    ''' Set from the security check and passed to SetUserAccessAudit as the user who made the
    ''' changes.
    ''' </summary>
    Dim intReqUserID As Integer = 0
    Dim objSecurityCheck As New SecurityCheck
    Dim intTypeID As Integer = 1
    Dim intInstanceID As Integer = 0

    Public gConnectTitles As String = String.Empty
    ''' <summary>
    ''' Set to "1" by CheckRowDataBound when at least one bound row has no stored record; otherwise
    ''' it stays empty.
    ''' </summary>
    Public gNewProperty As String = String.Empty

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        objSecurityCheck.ConnectionString = strConnect
        ' Response.Redirect with only a URL ends the response, so a failed check or a
        ' non-administrator never reaches the loading and saving code below.
        If objSecurityCheck.RunCheck Then
            intReqUserID = objSecurityCheck.UserID

            If Not objSecurityCheck.IsAdministrator Then
                objSecurityCheck = Nothing
                HttpContext.Current.Response.Redirect("../../denied.aspx")
            End If
        Else
            objSecurityCheck = Nothing
            HttpContext.Current.Response.Redirect("../../denied.aspx")
        End If

        Dim strSql As String = String.Empty
        Dim objDataTransaction As New SqlDatabase(strConnect)

        ' The snapshot must be read before ApplySettings runs, because the audit text compares the
        ' posted values against these pre-save values.
        If Page.IsPostBack Then
            strSql = "SELECT * FROM tbl_Other_Settings"
            dsTempAppSettings = objDataTransaction.ExecuteDataSet(CommandType.Text, strSql)
            ApplySettings()
        End If

        ' The table is read again after any save, so the grid and hidden fields show what is now
        ' stored rather than the snapshot.
        strSql = "SELECT * FROM tbl_Other_Settings"
        dsAppSettings = objDataTransaction.ExecuteDataSet(CommandType.Text, strSql)

        InitialiseSettings()
        LoadSettings()

        ' Both data sets are only needed by GetSettingProperty and GetPropertyValueByID, which
        ' have finished by this point.
        dsAppSettings.Dispose()
        dsTempAppSettings.Dispose()

        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Builds the heading shown in ltrContentSummary from every ConfigurationData element. Each
    ''' child named HeaderNotes or ReleaseNotes (case-insensitive) is appended as HTML after
    ''' XMLToHTML unescapes its inner XML; other children are ignored.
    ''' </summary>
    Sub InitialiseSettings()
        Dim strXMLPath As String = String.Empty
        Dim strSummary As String = String.Empty

        strXMLPath = "~/modules/GlobalSettings/OtherSettings.xml"
        strSummary = "<p class=""heading3"">belroLor - Other Settings</p>"

        Dim doc As XmlDocument = New XmlDocument
        doc.Load(Server.MapPath(strXMLPath))
        Dim objConfigNodes As XmlNodeList = doc.GetElementsByTagName("ConfigurationData")

        ltrContentSummary.Text = strSummary

        For Each objXMLNode As XmlNode In objConfigNodes
            For i = 0 To objXMLNode.ChildNodes.Count - 1
                If String.Compare(objXMLNode.ChildNodes(i).Name, "HeaderNotes", True) = 0 Then
                    ltrContentSummary.Text &= "<p class=""heading4"">" & XMLToHTML(objXMLNode.ChildNodes(i).InnerXml) & "</p>"
                End If
                If String.Compare(objXMLNode.ChildNodes(i).Name, "ReleaseNotes", True) = 0 Then
                    ltrContentSummary.Text &= "<p class=""bold1""><u>Release Notes</u></p><span class=""style1"">" & XMLToHTML(objXMLNode.ChildNodes(i).InnerXml) & "</span>"
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds the grid's data from the Property elements in document order. Attributes give ID,
    ''' name, label and types. Child nodes give a description and a pipe-delimited choice list,
    ''' taken either from static value elements or from an SQL query. GetSettingProperty then merges
    ''' in the stored values before read-only rows are filtered out.
    ''' </summary>
    Sub LoadSettings()
        Dim strXMLPath As String = String.Empty
        Dim strSql As String = String.Empty

        strXMLPath = "~/modules/GlobalSettings/OtherSettings.xml"

        Dim doc As XmlDocument = New XmlDocument
        doc.Load(Server.MapPath(strXMLPath))
        Dim dt As DataTable = New DataTable

        ' Columns added by name alone are String columns, so values assigned below, such as CInt
        ' or CBool results, are stored as their text, for example "True".
        dt.Columns.Add("ID")
        dt.Columns.Add("Name")
        dt.Columns.Add("Label")
        dt.Columns.Add("DataTypeID")
        dt.Columns.Add("DisplayType")
        dt.Columns.Add("IsReadonly")
        dt.Columns.Add("GroupID")
        dt.Columns.Add("Description")
        dt.Columns.Add("ChoiceID")
        dt.Columns.Add("ChoiceText")
        dt.Columns.Add("Value1")
        dt.Columns.Add("Value2")
        dt.Columns.Add("Value3")
        dt.Columns.Add("Value4")
        dt.Columns.Add("ConnectionString")
        dt.Columns.Add("NewProperty")

        Dim objSettings As XmlNodeList = doc.GetElementsByTagName("Property")

        For Each objSetting As XmlNode In objSettings
            Dim objNodeAttributes As XmlAttributeCollection = objSetting.Attributes
            Dim objAttribute As XmlAttribute

            Dim dr As DataRow = dt.NewRow
            ' The row is added before it is filled, so every Property element becomes a row,
            ' including read-only ones, which are only hidden later by the view filter.
            dt.Rows.Add(dr)
            ' Defaults to new; GetSettingProperty sets it to False when a stored row with the same
            ' Name exists.
            dr.Item("NewProperty") = True

            ' Attribute names are lowercased, so their case does not matter; unknown attributes
            ' are ignored, and non-numeric id or datatype values, or non-boolean readonly values,
            ' make CInt or CBool throw.
            For Each objAttribute In objNodeAttributes
                Select Case objAttribute.Name.ToLower
                    Case "id"
                        dr.Item("ID") = CInt(objAttribute.Value)
                    Case "name"
                        dr.Item("Name") = XMLToHTML(objAttribute.Value)
                    Case "label"
                        dr.Item("Label") = XMLToHTML(objAttribute.Value)
                    Case "datatype"
                        dr.Item("DataTypeID") = CInt(objAttribute.Value)
                    Case "displaytype"
                        dr.Item("DisplayType") = objAttribute.Value
                    Case "readonly"
                        dr.Item("IsReadonly") = CBool(objAttribute.Value)
                End Select
            Next

            ' Only properties with child nodes get a choice list. The description is read only if
            ' the first child is named notes, and the second child is always read for the
            ' select-below attributes, so such properties need at least two children.
            If objSetting.ChildNodes.Count > 0 Then
                dr.Item("ChoiceID") = ""
                dr.Item("ChoiceText") = ""

                If String.Compare(objSetting.ChildNodes(0).Name, "notes", True) = 0 Then
                    dr.Item("Description") = XMLToHTML(objSetting.ChildNodes(0).InnerXml)
                End If

                Dim bSelect As Boolean = False
                Dim strSActionValue As String = String.Empty
                Dim strSActionText As String = String.Empty
                objNodeAttributes = objSetting.ChildNodes(1).Attributes

                For Each objAttribute In objNodeAttributes
                    If String.Compare(objAttribute.Name, "selectbelow", True) = 0 Then
                        bSelect = CBool(objAttribute.Value)
                    End If
                    If String.Compare(objAttribute.Name, "selectbelowvalue", True) = 0 Then
                        strSActionValue = objAttribute.Value
                    End If
                    If String.Compare(objAttribute.Name, "selectbelowtext", True) = 0 Then
                        If objAttribute.Value = "" Then
                            ' An empty selectbelowtext falls back to this placeholder text; if the
                            ' attribute is absent, the text stays empty.
                            strSActionText = "{ Select Below }"
                        Else
                            strSActionText = objAttribute.Value
                        End If
                    End If
                Next

                ' The select-below entry goes first. For example, selectbelow="true",
                ' selectbelowvalue="0" and selectbelowtext="" give ChoiceID "0|" and ChoiceText "{
                ' Select Below }|", and the entries below are appended after it.
                If bSelect Then
                    dr.Item("ChoiceID") = strSActionValue & "|"
                    dr.Item("ChoiceText") = strSActionText & "|"
                End If
                ' When the second child is sqlquery, its inner XML is run as the query, and each
                ' result row must have KeyValue and KeyText columns. Nulls in each column are
                ' skipped separately, so the two lists stay in step only when neither column is
                ' null.
                If String.Compare(objSetting.ChildNodes(1).Name, "sqlquery", True) = 0 Then
                    Dim strSqlChoice As String = String.Empty
                    strSqlChoice = objSetting.ChildNodes(1).InnerXml
                    Dim objDr As SqlDataReader = CType(New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSqlChoice), SqlDataReader)

                    Do While objDr.Read
                        If Not IsDBNull(objDr.Item("KeyValue")) Then dr.Item("ChoiceID") = CStr(dr.Item("ChoiceID")) & CStr(objDr.Item("KeyValue")) & "|"
                        If Not IsDBNull(objDr.Item("KeyText")) Then dr.Item("ChoiceText") = CStr(dr.Item("ChoiceText")) & CStr(objDr.Item("KeyText")) & "|"
                    Loop

                    objDr.Close()
                    objDr = Nothing
                Else
                    ' Otherwise, every child named value adds its data1 attribute to ChoiceID and
                    ' its label to ChoiceText. These attribute names are matched case-sensitively.
                    ' For example, two value elements with data1 "1"/label "One" and data1
                    ' "2"/label "Two" give "1|2|" and "One|Two|".
                    For i = 0 To objSetting.ChildNodes.Count - 1
                        If String.Compare(objSetting.ChildNodes(i).Name, "value", True) = 0 Then
                            objNodeAttributes = objSetting.ChildNodes(i).Attributes

                            For Each objAttribute In objNodeAttributes
                                If objAttribute.Name = "data1" AndAlso Not IsDBNull(objAttribute.Value) Then
                                    dr.Item("ChoiceID") = CStr(dr.Item("ChoiceID")) & objAttribute.Value & "|"
                                End If
                                If objAttribute.Name = "label" AndAlso Not IsDBNull(objAttribute.Value) Then
                                    dr.Item("ChoiceText") = CStr(dr.Item("ChoiceText")) & objAttribute.InnerXml & "|"
                                End If
                            Next
                        End If
                    Next
                End If

                Dim k As Integer = 0
                ' Each token from [SYSLABEL1] to [SYSLABEL200] is replaced everywhere, ignoring
                ' case, with the matching SysLabels entry. Empty lists are skipped.
                For k = 1 To 200
                    If CStr(dr.Item("ChoiceID")) <> "" Then dr.Item("ChoiceID") = Replace(CStr(dr.Item("ChoiceID")), "[SYSLABEL" & k.ToString & "]", CStr(oGlobalSettings.SysLabels("SysLabel" & k.ToString)), 1, -1, CompareMethod.Text)
                    If CStr(dr.Item("ChoiceText")) <> "" Then dr.Item("ChoiceText") = Replace(CStr(dr.Item("ChoiceText")), "[SYSLABEL" & k.ToString & "]", CStr(oGlobalSettings.SysLabels("SysLabel" & k.ToString)), 1, -1, CompareMethod.Text)
                Next
            End If

            GetSettingProperty(dr)
        Next

        ' Only rows without a readonly flag, or with it false, are shown, ordered by Name.
        dt.DefaultView.RowFilter = "(IsReadonly IS NULL OR IsReadonly = False)"
        dt.DefaultView.Sort = "Name"
        gvGlobalSettings.DataSource = dt.DefaultView
        gvGlobalSettings.DataBind()
        DataBind()
    End Sub

    ''' <summary>
    ''' Scans dsAppSettings for a row whose Name equals the row's Name. A match marks the property
    ''' as stored and copies its values in a form that depends on TypeID. With no match, the value
    ''' columns stay null and NewProperty stays True. Every call also sets hdnConnect.
    ''' </summary>
    Public Sub GetSettingProperty(ByRef dr As DataRow)
        Dim strCS As String = String.Empty
        Dim objUtils As New utils1

        objUtils.ConnectionString = strConnect

        For Each drSetting As DataRow In dsAppSettings.Tables(0).Rows
            If drSetting("Name") = dr.Item("Name") Then
                dr.Item("NewProperty") = False
                ' TypeID 1 is stored as an integer, 2 and 7 as text, 3 as "0"/"1", and 6 as four
                ' trimmed connection parts; any other TypeID leaves the values unset.
                Select Case CInt(drSetting("TypeID"))
                    Case 1
                        If Not IsDBNull(drSetting("Value1")) Then
                            ' Null or empty values become 0; any other value must convert with
                            ' CInt or the page throws.
                            If drSetting("Value1") = "" Then
                                dr.Item("Value1") = 0
                            Else
                                dr.Item("Value1") = CInt(drSetting("Value1"))
                            End If
                        Else
                            dr.Item("Value1") = 0
                        End If
                        ' The MailboxProtocol row sets the hidden field to its stored value. Any
                        ' other type-1 row sets it to "1" only while it is still empty, so it
                        ' never overwrites a value that was already set.
                        If drSetting("Name") = "MailboxProtocol" Then
                            hdnMailboxProtocol.Value = CStr(dr.Item("Value1"))
                        ElseIf hdnMailboxProtocol.Value = "" Then
                            hdnMailboxProtocol.Value = "1"
                        End If
                    Case 2
                        If Not IsDBNull(drSetting("Value1")) Then
                            dr.Item("Value1") = CStr(drSetting("Value1"))
                        Else
                            dr.Item("Value1") = ""
                        End If
                    Case 3
                        If Not IsDBNull(drSetting("Value1")) Then
                            ' For example, "True" becomes "1" and "False" or "" becomes "0"; any
                            ' other text is passed through unchanged.
                            If CStr(drSetting("Value1")) = "" Or CStr(drSetting("Value1")) = "False" Then
                                dr.Item("Value1") = "0"
                            ElseIf CStr(drSetting("Value1")) = "True" Then
                                dr.Item("Value1") = "1"
                            Else
                                dr.Item("Value1") = drSetting("Value1")
                            End If
                        Else
                            dr.Item("Value1") = "0"
                        End If
                    Case 6
                        If Not IsDBNull(drSetting("Value1")) Then
                            dr.Item("Value1") = Trim(CStr(drSetting("Value1")))
                        Else
                            dr.Item("Value1") = ""
                        End If
                        If Not IsDBNull(drSetting("Value2")) Then
                            dr.Item("Value2") = Trim(CStr(drSetting("Value2")))
                        Else
                            dr.Item("Value2") = ""
                        End If
                        If Not IsDBNull(drSetting("Value3")) Then
                            dr.Item("Value3") = Trim(CStr(drSetting("Value3")))
                        Else
                            dr.Item("Value3") = ""
                        End If
                        If Not IsDBNull(drSetting("Value4")) Then
                            dr.Item("Value4") = Trim(CStr(drSetting("Value4")))
                        Else
                            dr.Item("Value4") = ""
                        End If
                        ' When parts 3 and 4 are both "SSPI", the connection string uses
                        ' integrated security. Otherwise uid and pwd are built in, and part 4 is
                        ' replaced by the output of EncryptString before it is bound to the grid.
                        If dr.Item("Value3") = "SSPI" And dr.Item("Value4") = "SSPI" Then
                            strCS = "server=" & dr.Item("Value1") & ";database=" & dr.Item("Value2") & ";Integrated Security=SSPI;"
                        Else
                            strCS = "server=" & dr.Item("Value1") & ";database=" & dr.Item("Value2") & ";uid=" & dr.Item("Value3") & ";pwd=" & dr.Item("Value4") & ";"
                            dr.Item("Value4") = objUtils.EncryptString(CStr(dr.Item("Value4")), "")
                        End If
                        ' strConnect has "; " collapsed to ";" and any copy of strCS removed, then
                        ' strCS is placed in front. For example, strCS
                        ' "server=A;database=B;Integrated Security=SSPI;" and strConnect
                        ' "server=A; database=B; Integrated Security=SSPI;" give just strCS before
                        ' encryption.
                        dr.Item("ConnectionString") = objUtils.EncryptString(strCS & Replace(Replace(strConnect, "; ", ";"), strCS, ""), "")
                    Case 7
                        If Not IsDBNull(drSetting("Value1")) Then
                            dr.Item("Value1") = CStr(drSetting("Value1"))
                        Else
                            dr.Item("Value1") = ""
                        End If
                End Select
            End If
        Next

        ' Set on every call from strConnect alone, so each call writes the same value.
        ' ApplySettings later treats a posted value of "1" as a request to take the connection
        ' parts from strConnect.
        hdnConnect.Value = objUtils.EncryptString(Replace(strConnect, "; ", ";"), "")

        objUtils = Nothing
    End Sub

    ''' <summary>
    ''' Saves each grid row whose changed flag is "1" or that has no stored record yet. It gathers
    ''' Value1 to Value4 from the row's hidden fields and doubles single quotes. It then updates the
    ''' existing record, or deletes and reinserts it by ID. A line for each save goes into an
    ''' activity text, which is written to the audit log when auditing is enabled.
    ''' </summary>
    Sub ApplySettings()
        Dim strSql As String = String.Empty
        Dim strActivity As String = String.Empty
        Dim objDataTransaction As New SqlDatabase(strConnect)

        For Each dgItem As GridViewRow In gvGlobalSettings.Rows
            Dim hdnPropertyID As HtmlInputHidden = DirectCast(dgItem.FindControl("hdnPropertyID"), HtmlInputHidden)
            Dim hdnPropertyDataType As HtmlInputHidden = DirectCast(dgItem.FindControl("hdnPropertyDataType"), HtmlInputHidden)
            Dim hdnPropertyValue1 As HtmlInputHidden = DirectCast(dgItem.FindControl("hdnPropertyValue1"), HtmlInputHidden)
            Dim hdnPropertyValue2 As HtmlInputHidden = DirectCast(dgItem.FindControl("hdnPropertyValue2"), HtmlInputHidden)
            Dim hdnPropertyValue3 As HtmlInputHidden = DirectCast(dgItem.FindControl("hdnPropertyValue3"), HtmlInputHidden)
            Dim hdnPropertyValue4 As HtmlInputHidden = DirectCast(dgItem.FindControl("hdnPropertyValue4"), HtmlInputHidden)
            Dim hdnPropertyName As HtmlInputHidden = DirectCast(dgItem.FindControl("hdnPropertyName"), HtmlInputHidden)
            Dim hdnPropertyChanged As HtmlInputHidden = DirectCast(dgItem.FindControl("hdnPropertyChanged"), HtmlInputHidden)
            Dim hdnNewProperty As HtmlInputHidden = DirectCast(dgItem.FindControl("hdnNewProperty"), HtmlInputHidden)

            ' Or evaluates both sides, so CBool always runs and throws if hdnNewProperty does not
            ' hold boolean text.
            If hdnPropertyChanged.Value = "1" Or CBool(hdnNewProperty.Value) Then
                ' Index 0 is unused, so indexes 1 to 4 match the columns Value1 to Value4.
                Dim strValue(4) As String
                strValue(1) = hdnPropertyValue1.Value
                strValue(2) = hdnPropertyValue2.Value
                strValue(3) = hdnPropertyValue3.Value
                strValue(4) = hdnPropertyValue4.Value

                ' The parts are taken from strConnect by position. For example, "Server=S;
                ' Database=D; User ID=u; Password=p" gives S, D, u and p. This needs at least
                ' three segments, and a fourth when a user name is found. Integrated security
                ' gives the "SSPI" pair that GetSettingProperty checks for.
                If hdnConnect.Value = "1" And hdnPropertyDataType.Value = "6" Then
                    Dim c() As String = Split(strConnect, ";")
                    strValue(1) = Trim(c(0))
                    strValue(1) = Replace(strValue(1), "Server=", "")
                    strValue(1) = Replace(strValue(1), "server=", "")
                    strValue(2) = Trim(c(1))
                    strValue(2) = Replace(strValue(2), "Database=", "")
                    strValue(2) = Replace(strValue(2), "database=", "")
                    If InStr(Trim(c(2)), "uid=", CompareMethod.Text) > 0 Then
                        strValue(3) = Replace(Trim(c(2)), "uid=", "")
                        If InStr(Trim(c(3)), "pwd=", CompareMethod.Text) > 0 Then
                            strValue(4) = Replace(Trim(c(3)), "pwd=", "")
                        End If
                    End If
                    If InStr(Trim(c(2)), "User ID=", CompareMethod.Text) > 0 Then
                        strValue(3) = Replace(Trim(c(2)), "User ID=", "")
                        If InStr(Trim(c(3)), "Password=", CompareMethod.Text) > 0 Then
                            strValue(4) = Replace(Trim(c(3)), "Password=", "")
                        End If
                    End If
                    If InStr(Trim(c(2)), "Integrated Security=", CompareMethod.Text) > 0 Then
                        strValue(3) = "SSPI"
                        strValue(4) = "SSPI"
                    End If
                End If

                ' Single quotes are doubled because the values are placed inside N'...' literals
                ' in the SQL below.
                For x = 1 To 4
                    strValue(x) = Replace(strValue(x), "'", "''")
                Next

                ' For type 6, all four parts are updated, and the audit line masks the fourth;
                ' other types update Value1 only.
                If Not CBool(hdnNewProperty.Value) Then
                    Select Case CInt(hdnPropertyDataType.Value)
                        Case 6
                            strSql = "UPDATE tbl_Other_Settings SET Value1 = N'" & strValue(1) & "', Value2 = N'" & strValue(2) & "', Value3 = N'" & strValue(3) & "', Value4 = N'" & strValue(4) & "' WHERE ID = " & CInt(hdnPropertyID.Value).ToString
                            ' Each old value is read from the pre-save snapshot, so the text shows
                            ' what was stored before this postback.
                            strActivity &= hdnPropertyName.Value & " has changed from " & GetPropertyValueByID(CInt(hdnPropertyID.Value))(1) & " to " & strValue(1) & ", " & GetPropertyValueByID(CInt(hdnPropertyID.Value))(2) & " to " & strValue(2) & ", " & GetPropertyValueByID(CInt(hdnPropertyID.Value))(3) & " to " & strValue(3) & ", ******** to ********" & vbCrLf
                        Case Else
                            strSql = "UPDATE tbl_Other_Settings SET Value1 = N'" & strValue(1) & "' WHERE ID = " & CInt(hdnPropertyID.Value).ToString
                            strActivity &= hdnPropertyName.Value & " has changed from " & GetPropertyValueByID(CInt(hdnPropertyID.Value))(1) & " to " & strValue(1) & vbCrLf
                    End Select
                Else
                    ' The delete runs at once, so inserting the new record cannot duplicate an
                    ' existing ID. The insert itself is executed after the If block.
                    strSql = "DELETE FROM tbl_Other_Settings WHERE ID = " & CInt(hdnPropertyID.Value).ToString
                    objDataTransaction.ExecuteNonQuery(CommandType.Text, strSql)

                    ' A new record gets an empty Description, a null GroupID and Status 1.
                    strSql = "INSERT INTO tbl_Other_Settings (ID, Name, Description, TypeID, GroupID, Value1, Value2, Value3, Value4, Status) VALUES (" & _
                    CInt(hdnPropertyID.Value).ToString & ", N'" & _
                    Replace(hdnPropertyName.Value, "'", "''") & "', N'', " & _
                    CInt(hdnPropertyDataType.Value).ToString & ", " & _
                    "NULL" & ", N'" & _
                    strValue(1) & "', N'" & _
                    strValue(2) & "', N'" & _
                    strValue(3) & "', N'" & _
                    strValue(4) & "', " & _
                    "1)"

                    strActivity &= "New Property " & hdnPropertyName.Value & " has been added to tbl_Other_Settings" & vbCrLf
                End If

                objDataTransaction.ExecuteNonQuery(CommandType.Text, strSql)

            End If
        Next

        ' Auditing is controlled by the global setting; the single quotes in the activity text are
        ' doubled before it is passed on.
        If oGlobalSettings.UserAccessAudit Then
            strActivity = Replace(strActivity, "'", "''")
            objSecurityCheck.SetUserAccessAudit(intReqUserID, 0, 100, 0, 0, strActivity)
        End If

        objDataTransaction = Nothing
    End Sub

    ''' <summary>
    ''' Returns a five-element array whose indexes 1 to 4 hold Value1 to Value4 of the first
    ''' snapshot row with this ID, with nulls turned into "". If no row matches, the entries stay
    ''' Nothing, and concatenating them adds nothing. The snapshot exists only on postback, which is
    ''' the only time ApplySettings calls this.
    ''' </summary>
    Public Function GetPropertyValueByID(ByVal PropertyID As Integer) As String()
        Dim entries(4) As String

        For Each drSetting As DataRow In dsTempAppSettings.Tables(0).Rows
            If CInt(drSetting("ID")) = PropertyID Then
                If Not IsDBNull(drSetting("Value1")) Then
                    entries(1) = CStr(drSetting("Value1"))
                Else
                    entries(1) = ""
                End If
                If Not IsDBNull(drSetting("Value2")) Then
                    entries(2) = CStr(drSetting("Value2"))
                Else
                    entries(2) = ""
                End If
                If Not IsDBNull(drSetting("Value3")) Then
                    entries(3) = CStr(drSetting("Value3"))
                Else
                    entries(3) = ""
                End If
                If Not IsDBNull(drSetting("Value4")) Then
                    entries(4) = CStr(drSetting("Value4"))
                Else
                    entries(4) = ""
                End If
                Exit For
            End If
        Next

        Return entries
    End Function

    ''' <summary>
    ''' Runs for each data row during gvGlobalSettings.DataBind, after the row's template has been
    ''' bound, so hdnNewProperty already holds the row's NewProperty text.
    ''' </summary>
    Protected Sub CheckRowDataBound(ByVal sender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvGlobalSettings.RowDataBound
        If objArgs.Row.RowType = DataControlRowType.DataRow Then
            Dim drv As DataRowView = DirectCast(objArgs.Row.DataItem, DataRowView)
            Dim hdnNewProperty As HtmlInputHidden = DirectCast(objArgs.Row.FindControl("hdnNewProperty"), HtmlInputHidden)
            Dim hdnPropertyChanged As HtmlInputHidden = DirectCast(objArgs.Row.FindControl("hdnPropertyChanged"), HtmlInputHidden)
            Dim PropertyName As HtmlGenericControl = DirectCast(objArgs.Row.FindControl("divPropertyName"), HtmlGenericControl)
            Dim imgNew As Image = DirectCast(objArgs.Row.FindControl("imgNew"), Image)

            objArgs.Row.Attributes("onclick") = "CmdSelectProperty(this); CmdRecordClick(this);"

            imgNew.Visible = CBool(hdnNewProperty.Value)
            ' A new property is flagged as changed and shown with an image and bold name, so the
            ' next postback saves it even if nothing was edited.
            If CBool(hdnNewProperty.Value) Then
                gNewProperty = "1"
                hdnPropertyChanged.Value = "1"
                PropertyName.Attributes.Add("class", "bold1")
            End If
        End If
    End Sub

    ''' <summary>
    ''' CompareMethod.Text makes the entity matching ignore case, so "&amp;LT;" is also turned into
    ''' "&lt;".
    ''' </summary>
    Function XMLToHTML(ByVal strXML As String) As String
        ' &amp; is replaced last, so only one level of escaping is undone: "&amp;lt;" becomes
        ' "&lt;", not "<".
        Return Replace(Replace(Replace(strXML, "&lt;", "<", 1, -1, CompareMethod.Text), "&gt;", ">", 1, -1, CompareMethod.Text), "&amp;", "&", 1, -1, CompareMethod.Text)
    End Function
End Class
