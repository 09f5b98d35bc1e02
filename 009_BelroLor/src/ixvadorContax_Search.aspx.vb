' Drives a contact search page. On every load it reads the CRM module from the global settings to
' choose which add buttons show. On the first request it loads settings.xml, copies the
' query-string options into hidden fields and binds the page. Get_Settings turns the SearchField
' entries for the current module into a JSON string in hdnSearchFields and selects the starting
' entries of the search-mode and using lists. Page_Load must set intCRMModule before calling
' Get_Settings, because Get_Settings matches module attributes against it.
Imports AlreRen.belroLor.Library

Public Class ixvadorContax_Search
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Both values are list indexes read from the Settings element's searchmode and searchusing
    ''' attributes. A non-numeric attribute makes the implicit conversion throw into the Catch in
    ''' Get_Settings.
    ''' </summary>
    Private intSearchMode As Integer = 0
    Private intSearchUsing As Integer = 0
    Private strAppName As String = ""
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Public intMaxSearchFields As Integer = 20
    Public strEmailTextField As String = ""
    Public strEmailCheckField As String = ""

    Private intCRMModule As Integer = 0
    ''' <summary>
    ''' Rows 1 to 20 hold one search field each, with column 1 for its label and column 2 for its
    ''' table. Row 0 and column 0 stay unused, so a 21st field in the matching module raises an
    ''' out-of-range exception that the Catch logs.
    ''' </summary>
    Dim strSearchAreas(20, 2) As String
    Dim hshSystemLabels As New Hashtable

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intMode As Integer = 0
        Dim intRec As Integer = 0
        Dim strEmailLookup As String

        ' Any value other than 1 or 2 leaves btnAdd hidden and btnAddCompany untouched.
        intCRMModule = oGlobalSettings.CRMModule

        hshSystemLabels = oGlobalSettings.SysLabels

        'Determine whether to display Pop Buttons..
        btnAdd.Visible = False

        If intCRMModule = 1 Then
            'Person
            btnAdd.Visible = True
            btnAddCompany.Visible = False
        End If

        If intCRMModule = 2 Then
            'Company and Person
            btnAdd.Visible = True
            btnAddCompany.Visible = True
            ' If the SysLabel101 key is missing, the Hashtable returns Nothing, which concatenates
            ' as an empty string, leaving the caption as just "New ".
            btnAddCompany.Value = "New " & hshSystemLabels("SysLabel101")
        End If

        If Not Page.IsPostBack Then
            'Get the stuff for the controls
            Get_Settings()


            ' When mode or rec is absent or non-numeric, it falls back to 0 before being copied
            ' into txtMode and txtRec.
            If IsNumeric(Request.QueryString("mode")) Then
                intMode = CInt(Request.QueryString("mode"))
            Else
                intMode = 0
            End If

            If IsNumeric(Request.QueryString("hideClose")) Then
                If CInt(Request.QueryString("hideClose")) = 1 Then btnClose.Visible = False
            End If
            If IsNumeric(Request.QueryString("dboard")) Then
                ' hide close button when being called from dashboard
                If CInt(Request.QueryString("dboard")) = 1 Then btnClose.Visible = False
            End If

            'Get the lookup request.
            strEmailLookup = Trim(Request.QueryString("reqemail"))
            ' When reqemail is absent, Trim turns Nothing into an empty string, so the hidden
            ' field never holds Nothing.
            hdnEmailLookup.Value = strEmailLookup

            If IsNumeric(Request.QueryString("rec")) Then
                intRec = CInt(Request.QueryString("rec"))
            Else
                intRec = 0
            End If

            txtMode.Value = intMode.ToString
            txtRec.Value = intRec.ToString
            hdnCRMModule.Value = intCRMModule.ToString()

            ' Binding runs after Get_Settings and the hidden fields are filled, so binding
            ' expressions see the email field names and query-string values.
            Page.DataBind()

        End If

        Get_ProductInfo()

    End Sub

    Sub Get_ProductInfo()

    End Sub

    Sub Get_Settings()

        Dim intCount As Integer = 1
        Dim blnEnabled As Boolean = False
        Dim xmlE As New Xml.XmlDocument
        Dim intNumColumns As Integer = 2
        ' Any exception jumps to the Catch, so every later step, including the list
        ' selections, is skipped and the error is written to the trace log.
        Try

            Dim strAppPath As String = Request.PhysicalApplicationPath
            Dim strSettingsPath As String = strAppPath & "settings.xml"

            ' The root settings.xml takes priority; the copy in the module folder is used only
            ' when the root file does not exist.
            If Not IO.File.Exists(strSettingsPath) Then
                strSettingsPath = strAppPath & "modules/ixvadorContax/settings.xml"
            End If

            ' With no resolver, Load does not fetch external DTDs or entities that the file
            ' references.
            xmlE.XmlResolver = Nothing
            xmlE.Load(strSettingsPath)

            Dim xmlSettingsList As Xml.XmlNodeList = xmlE.GetElementsByTagName("Settings")

            For Each xmlSettingsNode As Xml.XmlNode In xmlSettingsList

                Dim xmlAttrib As Xml.XmlAttribute = Nothing
                Dim xmlAttrColl As Xml.XmlAttributeCollection = xmlSettingsNode.Attributes

                For Each xmlAttrib In xmlAttrColl

                    If String.Compare(xmlAttrib.Name, "title", True) = 0 Then
                        strAppName = xmlAttrib.Value
                    End If
                    If String.Compare(xmlAttrib.Name, "searchmode", True) = 0 Then
                        intSearchMode = xmlAttrib.Value
                    End If
                    If String.Compare(xmlAttrib.Name, "searchusing", True) = 0 Then
                        intSearchUsing = xmlAttrib.Value
                    End If

                Next

            Next

            Dim xmlNode As Xml.XmlNode = Nothing

            Dim xmlNodeList As Xml.XmlNodeList = xmlE.GetElementsByTagName("SearchFields")

            For Each xmlNode In xmlNodeList

                Dim xmlAttrib As Xml.XmlAttribute = Nothing

                Dim xmlAttrColl As Xml.XmlAttributeCollection = xmlNode.Attributes

                For Each xmlAttrib In xmlAttrColl
                    If String.Compare(xmlAttrib.Name, "columns", True) = 0 Then
                        ' Every SearchFields element visited can set columns, including
                        ' non-matching ones earlier in the file; the matching element overrides
                        ' that value only if it has its own columns attribute.
                        If IsNumeric(xmlAttrib.Value) Then intNumColumns = xmlAttrib.Value
                    End If
                    If String.Compare(xmlAttrib.Name, "module", True) = 0 Then
                        If IsNumeric(xmlAttrib.Value) Then
                            If CInt(xmlAttrib.Value) = intCRMModule Then

                                'Sort out the fields for this module
                                Dim xNodes As Xml.XmlNode = Nothing

                                Dim xNodeList As Xml.XmlNodeList = xmlNode.ChildNodes

                                For Each xNodes In xNodeList
                                    If String.Compare(xNodes.Name, "SearchField", True) = 0 Then
                                        ' The inner text is converted to Boolean, so "True" and
                                        ' "False" work and any other text throws into the Catch.
                                        blnEnabled = xNodes.InnerText

                                        Dim xAttrib As Xml.XmlAttribute = Nothing
                                        Dim xAttrColl As Xml.XmlAttributeCollection = xNodes.Attributes

                                        For Each xAttrib In xAttrColl
                                            If String.Compare(xAttrib.Name, "label", True) = 0 Then
                                                strSearchAreas(intCount, 1) = xAttrib.Value
                                            End If
                                            If String.Compare(xAttrib.Name, "table", True) = 0 Then
                                                strSearchAreas(intCount, 2) = xAttrib.Value
                                            End If
                                        Next

                                        If hdnSearchFields.Value = "" Then
                                        Else
                                            hdnSearchFields.Value = hdnSearchFields.Value & ","
                                        End If
                                        ' For example, fields Name (text True) and Email (table
                                        ' Contact_Email, text False) become {"NumColumns":"2",
                                        ' "SearchFields":[{"index":"1", "label":"Name",
                                        ' "status":"True"},{"index":"2", "label":"Email",
                                        ' "status":"False"}]} once the final wrap below is
                                        ' applied.
                                        hdnSearchFields.Value = hdnSearchFields.Value & "{""index"":""" & intCount.ToString & """, ""label"":""" & strSearchAreas(intCount, 1) & """, ""status"":""" & blnEnabled & """}"
                                        ' The table test is case-insensitive and matches
                                        ' substrings, and each later match overwrites the earlier
                                        ' one, so the last email-like field wins; for
                                        ' Contact_Email at index 2 this gives cboxArea2 and
                                        ' txtArea2.
                                        If InStr(LCase(strSearchAreas(intCount, 2)), "email") > 0 Then
                                            strEmailCheckField = "cboxArea" & intCount.ToString
                                            strEmailTextField = "txtArea" & intCount.ToString
                                        End If

                                        intCount = intCount + 1

                                    End If
                                Next

                            End If
                        Else
                            ' A non-numeric module attribute leaves the method at once, skipping
                            ' the JSON wrap and both list selections below.
                            Exit Sub
                        End If
                    End If
                Next

                If hdnSearchFields.Value = "" Then
                Else
                    ' The search stops at the first SearchFields element that produced a field; a
                    ' matching element with no SearchField children does not stop it.
                    Exit For
                End If
            Next

            ' This runs even when no element matched, giving an empty SearchFields array with the
            ' last columns value seen or the default of 2.
            hdnSearchFields.Value = "{""NumColumns"":""" & intNumColumns & """, ""SearchFields"":[" & hdnSearchFields.Value & "]}"

            ' If either index falls outside its list's range, the setter throws and the Catch logs
            ' the error.
            lstSearchMode.SelectedIndex = intSearchMode
            lstUsing.SelectedIndex = intSearchUsing
        Catch ex As Exception
            ' The error is only logged, so the page still renders with whatever settings were
            ' applied before the failure.
            System.Diagnostics.Trace.TraceError("Get_Settings: " & ex.ToString())
        End Try

    End Sub

End Class
