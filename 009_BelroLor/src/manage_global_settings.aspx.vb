' Lets an administrator view and edit either application-wide settings (intTypeID 1,
' tbl_ApplicationSettings) or the settings of one portal instance (tbl_PortalSettings filtered by
' InstanceID), after a security check that redirects anyone else. On a postback, Page_Load does
' one of two things: it copies the saved theme's files into the site folders when hdnReload is
' "1", or it snapshots the current rows into dsTempAppSettings and lets ApplySettings write every
' changed or new grid row back. On every request it then re-reads the rows into dsAppSettings.
' InitialiseSettings builds the header text and LoadSettings builds the grid, both from an XML
' definition file chosen by intTypeID; LoadSettings merges stored values into each row through
' GetSettingProperty. The type and instance survive postbacks only through the hidden fields
' hdnTypeID and hdnTabID.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports Microsoft.WindowsAzure
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table
Imports Microsoft.WindowsAzure.Storage.Queue
Imports Microsoft.WindowsAzure.Storage.Blob
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.IO
Imports System

Public Class manage_global_settings
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Source of the connection string and of ApplicationTheme, SysLabels, UNPWDEncryption and
    ''' UserAccessAudit, which are read throughout the page.
    ''' </summary>
    Public oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings = New AlreRen.belroLor.Library.GlobalSettings()
    Public oPortalGlobalSettings As PortalGlobalSettings = New PortalGlobalSettings()

    ''' <summary>
    ''' Field initialisers run when the page object is constructed, so this takes oGlobalSettings'
    ''' value before Page_Load normalises its separators.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.ConnectionString

    ''' <summary>
    ''' Holds the rows re-read after any save; LoadSettings and GetSettingProperty use it to fill
    ''' the grid, and Page_Load disposes it at the end.
    ''' </summary>
    Private dsAppSettings As DataSet = New DataSet()
    ''' <summary>
    ''' Holds the rows as they were before ApplySettings writes, so GetPropertyValueByID can put the
    ''' old values into the audit text.
    ''' </summary>
    Private dsTempAppSettings As DataSet = New DataSet()
    ''' <summary>
    ''' Set from the security check and passed to SetUserAccessAudit as the user who made the
    ''' changes.
    ''' </summary>
    Private intReqUserID As Integer = 0
    Private objSecurityCheck As SecurityCheck = New SecurityCheck()
    Private oUtils As AlreRen.belroLor.Library.utils1 = New AlreRen.belroLor.Library.utils1()

    ''' <summary>
    ''' 1 selects application settings; any other value selects portal settings for intInstanceID.
    ''' With these defaults, a first request without query values shows application settings.
    ''' </summary>
    Private intTypeID As Integer = 1
    Private intInstanceID As Integer = 0

    Public gConnectTitles As String = String.Empty
    Public gNewProperty As String = String.Empty

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Removes the space after each separator, case-insensitively, e.g. "Server=a; Database=b"
        ' becomes "Server=a;Database=b". ApplySettings splits strConnect on ";" and
        ' GetSettingProperty strips a rebuilt prefix from it, so both depend on this normalised
        ' form.
        strConnect = Replace(strConnect, "; ", ";", , , CompareMethod.Text)

        ' *** Check to see if the User is logged in, and see what their access level is
        objSecurityCheck.ConnectionString = strConnect

        ' Both a failed check and a non-administrator end at the denied page;
        ' Response.Redirect(url) ends the response, so the rest of the load does not run for them.
        If objSecurityCheck.RunCheck() Then
            intReqUserID = objSecurityCheck.UserID
            If objSecurityCheck.IsAdministrator = False Then
                objSecurityCheck = Nothing
                HttpContext.Current.Response.Redirect("../../denied.aspx")
            End If
        Else
            objSecurityCheck = Nothing
            HttpContext.Current.Response.Redirect("../../denied.aspx")
        End If

        oUtils.ConnectionString = strConnect

        Dim strSQL As String = String.Empty
        Dim dbErr As SqlDatabase = New SqlDatabase(strConnect)

        ' On the first request the query string decides the view, and only numeric values are
        ' taken; e.g. ?typeid=2&instanceid=5 shows portal settings for instance 5, while typeid=1
        ' forces instance 0.
        If Page.IsPostBack = False Then
            If IsNumeric(Request.QueryString("typeid")) Then
                intTypeID = Request.QueryString("typeid")
            End If
            If IsNumeric(Request.QueryString("instanceid")) Then
                intInstanceID = Request.QueryString("instanceid")
            End If

            If intTypeID = 1 Then
                intInstanceID = 0
            End If

            ' Postbacks skip the query-string branch, so type and instance are kept here and read
            ' back into the fields further down.
            hdnTabID.Value = intInstanceID
            hdnTypeID.Value = intTypeID
        Else
            ' A postback with hdnReload set to "1" applies the theme files instead of saving
            ' settings; the flag is cleared afterwards so the following postback saves again.
            If hdnReload.Value = "1" Then
                ' Re-reads the settings so that ApplicationTheme holds the value stored by the
                ' previous save.
                oGlobalSettings.LoadGlobalSettings()

                'Load application theme
                Try
                    ' Expects the theme under ~/ApplicationThemes/<theme>/ with optional css,
                    ' scripts, images and modules subfolders; an empty theme name skips all
                    ' copying.
                    If oGlobalSettings.ApplicationTheme <> "" Then
                        If Directory.Exists(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/css")) Then

                            'delete files contain in destination (~/css) folder
                            Dim diB As DirectoryInfo = New System.IO.DirectoryInfo(Server.MapPath("~/css"))
                            Dim fiB As FileInfo
                            For Each fiB In diB.GetFiles("*.css")
                                fiB.Delete()
                            Next

                            'copy css files from selected theme
                            Dim di As DirectoryInfo = New System.IO.DirectoryInfo(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/css"))
                            Dim diar1 As FileInfo() = di.GetFiles("*.css")
                            Dim dra As FileInfo
                            'list the names of all files in the specified directory
                            For Each dra In diar1
                                ' True overwrites a same-named file that is already in ~/css.
                                dra.CopyTo(Server.MapPath("~/css/" & dra.Name), True)
                            Next
                        End If

                        'copy js scripts from selected theme
                        If Directory.Exists(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/scripts")) Then
                            Dim diJ As DirectoryInfo = New System.IO.DirectoryInfo(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/scripts"))
                            Dim diarJ As FileInfo() = diJ.GetFiles("*.js")
                            Dim drJ As FileInfo
                            'list the names of all files in the specified directory
                            For Each drJ In diarJ
                                ' Only .js files are copied, flat, with no subfolders.
                                drJ.CopyTo(Server.MapPath("~/scripts/" & drJ.Name), True)
                            Next
                        End If

                        'recursively copy images from selected theme
                        If Directory.Exists(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/images")) Then
                            ' Merges the theme's image tree into ~/images, overwriting same-named
                            ' files and keeping any others.
                            DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/images"), Server.MapPath("~/images"), True)
                        End If

                        'recursively copy application subsystem styles from selected theme
                        If Directory.Exists(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules")) Then
                            ' Copies six named module folders; DirectoryCopy returns silently when
                            ' a source folder is missing, so a theme may include any subset of
                            ' them.
                            DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules/Dashboard"), Server.MapPath("~/modules/Dashboard"), True)
                            DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules/helpdesk_kb"), Server.MapPath("~/modules/helpdesk_kb"), True)
                            DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules/versaAssets"), Server.MapPath("~/modules/versaAssets"), True)
                            DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules/versaBoard"), Server.MapPath("~/modules/versaBoard"), True)
                            DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules/versaEdit"), Server.MapPath("~/modules/versaEdit"), True)
                            DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules/belroLorLite"), Server.MapPath("~/modules/belroLorLite"), True)
                        End If
                    End If
                Catch ex As Exception
                    ' do nothing
                End Try

                ' Any IO error in the copying stops the remaining steps and is swallowed, leaving
                ' files already deleted or copied as they are; either way the reload flag is
                ' cleared here.
                hdnReload.Value = ""
            Else
                ' The values come back from the hidden fields written on the first request.
                intTypeID = hdnTypeID.Value
                intInstanceID = hdnTabID.Value

                ' The current rows are read before ApplySettings runs so the audit can report old
                ' values. For a non-application type with instance 0, nothing is read or saved.
                If intTypeID = 1 Then
                    strSQL = "SELECT * FROM tbl_ApplicationSettings"
                    dsTempAppSettings = dbErr.ExecuteDataSet(CommandType.Text, strSQL)
                    ApplySettings()
                ElseIf intInstanceID > 0 Then
                    strSQL = "SELECT * FROM tbl_PortalSettings WHERE InstanceID = " & intInstanceID.ToString
                    dsTempAppSettings = dbErr.ExecuteDataSet(CommandType.Text, strSQL)
                    ApplySettings()
                End If
            End If
        End If

        ' Runs on every request and after any save, so the grid always shows the values just
        ' written.
        If intTypeID = 1 Then
            strSQL = "SELECT * FROM tbl_ApplicationSettings"
            dsAppSettings = dbErr.ExecuteDataSet(CommandType.Text, strSQL)
        ElseIf intInstanceID > 0 Then
            strSQL = "SELECT * FROM tbl_PortalSettings WHERE InstanceID = " & intInstanceID.ToString
            dsAppSettings = dbErr.ExecuteDataSet(CommandType.Text, strSQL)
        End If

        ' Get a description for each setting (including choices) - load the data from XML
        InitialiseSettings()

        ' Load the settings
        LoadSettings()

        ' Both datasets are needed only while the grid rows are built, which LoadSettings has
        ' finished at this point.
        dsAppSettings.Dispose()
        dsTempAppSettings.Dispose()

        ' Binds the rest of the page after LoadSettings has already bound the grid and the page
        ' itself.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Builds ltrContentSummary from a heading chosen by intTypeID, followed by the HeaderNotes and
    ''' ReleaseNotes children of each ConfigurationData element in document order. Their inner XML
    ''' goes through XMLToHTML so escaped markup in the notes renders as HTML. Child names are
    ''' matched case-insensitively, and other children are ignored.
    ''' </summary>
    Public Sub InitialiseSettings()
        Dim strXMLFile As String = String.Empty
        Dim strTemp As String = String.Empty
        Dim intValue As Integer = 0

        If intTypeID = 1 Then
            strXMLFile = "~/modules/GlobalSettings/GlobalSettings.xml"

            strTemp = "<p class=""heading3"">belroLor - Manage Global Settings</p>"
        Else
            strXMLFile = "~/modules/GlobalSettings/PortalGlobalSettings.xml"

            strTemp = "<p class=""heading3"">SRSConnect - Manage Global Settings</p>"
        End If

        Dim oDoc As XmlDocument = New XmlDocument()
        oDoc.Load(Server.MapPath(strXMLFile))
        Dim oNodes As XmlNodeList = oDoc.GetElementsByTagName("ConfigurationData")

        ltrContentSummary.Text = strTemp

        For Each oNode As XmlNode In oNodes
            intValue = 0
            For intValue = 0 To oNode.ChildNodes.Count - 1
                If String.Compare(oNode.ChildNodes(intValue).Name, "HeaderNotes", True) = 0 Then
                    ltrContentSummary.Text &= "<p class=""heading4"">" & XMLToHTML(oNode.ChildNodes(intValue).InnerXml) & "</p>"
                End If

                If String.Compare(oNode.ChildNodes(intValue).Name, "ReleaseNotes", True) = 0 Then
                    ltrContentSummary.Text &= "<p class=""bold1""><u>Release Notes</u></p><span class=""style1"">" & XMLToHTML(oNode.ChildNodes(intValue).InnerXml) & "</span>"
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds one grid row per Property element in the same XML file that InitialiseSettings uses.
    ''' Each row gets its attributes, notes and a pipe-delimited choice list, then the stored values
    ''' through GetSettingProperty. Read-only rows are hidden and the rest are sorted by Name before
    ''' the grid is bound.
    ''' </summary>
    Public Sub LoadSettings()
        Dim strXMLFile As String = String.Empty
        Dim strTemp As String = String.Empty
        Dim intValue As Integer = 0

        If intTypeID = 1 Then
            strXMLFile = "~/modules/GlobalSettings/GlobalSettings.xml"
        Else
            strXMLFile = "~/modules/GlobalSettings/PortalGlobalSettings.xml"
        End If

        Dim oDoc As XmlDocument = New XmlDocument()
        oDoc.Load(Server.MapPath(strXMLFile))
        ' Create new table
        Dim dt As DataTable = New DataTable()
        ' Columns added by name only are string columns, so numbers and booleans assigned below
        ' are stored as their text, e.g. True becomes "True".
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

        Dim oNodes As XmlNodeList = oDoc.GetElementsByTagName("Property")

        For Each oNode As XmlNode In oNodes
            Dim oAttributes As XmlAttributeCollection = oNode.Attributes
            Dim oAttribute As XmlAttribute

            ' The row is added first and filled in place; NewProperty stays True unless
            ' GetSettingProperty finds a stored row with the same Name.
            Dim dr As DataRow = dt.NewRow()
            dt.Rows.Add(dr)

            ' Set is new flag as true
            dr("NewProperty") = True
            ' Attribute names are lower-cased before matching, and unknown attributes are ignored;
            ' CInt and CBool throw on text that cannot be converted.
            For Each oAttribute In oAttributes
                Select Case oAttribute.Name.ToLower
                    Case "id"   ' Property ID
                        dr("ID") = CInt(oAttribute.Value)
                    Case "name"   ' Database field name
                        dr("Name") = XMLToHTML(oAttribute.Value)
                    Case "label"   ' Heading to display on the screen
                        dr("Label") = XMLToHTML(oAttribute.Value)
                    Case "datatype"   ' Data type - refer to the DataType table in the help
                        dr("DataTypeID") = CInt(oAttribute.Value)
                    Case "displaytype"   ' Display property within belroLor (editable/non-editable)
                        dr("DisplayType") = oAttribute.Value
                    Case "readonly"   ' Display property within belroLor (editable/non-editable)
                        dr("IsReadonly") = CBool(oAttribute.Value)
                End Select
            Next

            ' Properties with child elements get a choice list. The first child supplies the
            ' description only if it is named notes, and the attributes of the second child are
            ' always read for the select-below options, whatever that child is named.
            If oNode.ChildNodes.Count > 0 Then
                ' Initialise the choices
                dr("ChoiceID") = ""
                dr("ChoiceText") = ""

                If String.Compare(oNode.ChildNodes(0).Name, "notes", True) = 0 Then
                    dr("Description") = XMLToHTML(oNode.ChildNodes(0).InnerXml)
                End If

                Dim boolSelectBelow As Boolean = False
                Dim strSelBelowValue As String = String.Empty
                Dim strSelBelowText As String = String.Empty

                oAttributes = oNode.ChildNodes(1).Attributes

                For Each oAttribute In oAttributes
                    If String.Compare(oAttribute.Name, "selectbelow", True) = 0 Then
                        boolSelectBelow = CBool(oAttribute.Value)
                    End If
                    If String.Compare(oAttribute.Name, "selectbelowvalue", True) = 0 Then
                        strSelBelowValue = oAttribute.Value
                    End If
                    If String.Compare(oAttribute.Name, "selectbelowtext", True) = 0 Then
                        If oAttribute.Value = "" Then
                            strSelBelowText = "{ Select Below }"
                        Else
                            strSelBelowText = oAttribute.Value
                        End If
                    End If
                Next

                ' Example: selectbelow="true", selectbelowvalue="-1" and selectbelowtext="" put
                ' "-1|" and "{ Select Below }|" ahead of all other choices. Without a
                ' selectbelowtext attribute, the text entry is just "|".
                If boolSelectBelow Then
                    dr("ChoiceID") = strSelBelowValue & "|"
                    dr("ChoiceText") = strSelBelowText & "|"
                End If

                ' When the second child is sqlquery, its inner XML runs as SQL on the page's
                ' database and must return columns named KeyValue and KeyText; a null in either
                ' column skips the entry in that list only.
                If String.Compare(oNode.ChildNodes(1).Name, "sqlquery", True) = 0 Then
                    ' The choices are to be retrieved using a SQL query
                    Dim strSQL As String = String.Empty

                    strSQL = oNode.ChildNodes(1).InnerXml

                    Dim dbErr As SqlDatabase = New SqlDatabase(strConnect)

                    Dim dbReader As SqlDataReader = dbErr.ExecuteReader(CommandType.Text, strSQL)

                    Do While dbReader.Read
                        If IsDBNull(dbReader("KeyValue")) = False Then
                            dr("ChoiceID") = CStr(dr("ChoiceID")) & CStr(dbReader("KeyValue")) & "|"
                        End If
                        If IsDBNull(dbReader("KeyText")) = False Then
                            dr("ChoiceText") = CStr(dr("ChoiceText")) & CStr(dbReader("KeyText")) & "|"
                        End If
                    Loop

                    dbReader.Close()
                    dbReader = Nothing
                Else
                    ' Otherwise each child named value adds its data1 attribute to the IDs and its
                    ' label attribute to the texts. These attribute names are matched
                    ' case-sensitively, and the label is taken as inner XML rather than as its
                    ' value.
                    For intValue = 0 To oNode.ChildNodes.Count - 1
                        If String.Compare(oNode.ChildNodes(intValue).Name, "value", True) = 0 Then
                            oAttributes = oNode.ChildNodes(intValue).Attributes

                            For Each oAttribute In oAttributes
                                If (oAttribute.Name = "data1") AndAlso (IsDBNull(oAttribute.Value) = False) Then
                                    dr("ChoiceID") = CStr(dr("ChoiceID")) & oAttribute.Value & "|"
                                End If

                                If (oAttribute.Name = "label") AndAlso (IsDBNull(oAttribute.Value) = False) Then
                                    dr("ChoiceText") = CStr(dr("ChoiceText")) & oAttribute.InnerXml & "|"
                                End If
                            Next
                        End If
                    Next
                End If

                ' Replaces the sys labels
                intValue = 0

                ' Replaces the tokens [SYSLABEL1] to [SYSLABEL200] case-insensitively with the
                ' matching SysLabels entry; e.g. "[SysLabel3]|" becomes the text of SysLabel3
                ' followed by "|". Empty lists are skipped.
                For intValue = 1 To 200
                    If CStr(dr("ChoiceID")) <> "" Then
                        dr("ChoiceID") = Replace(dr("ChoiceID"), "[SYSLABEL" & intValue.ToString & "]", oGlobalSettings.SysLabels("SysLabel" & intValue.ToString), , , CompareMethod.Text)
                    End If
                    If CStr(dr("ChoiceText")) <> "" Then
                        dr("ChoiceText") = Replace(dr("ChoiceText"), "[SYSLABEL" & intValue.ToString & "]", oGlobalSettings.SysLabels("SysLabel" & intValue.ToString), , , CompareMethod.Text)
                    End If
                Next
            End If

            GetSettingProperty(dr)

        Next

        ' Rows with no readonly attribute have a null IsReadonly and are shown; only rows marked
        ' readonly true are hidden.
        dt.DefaultView.RowFilter = "(IsReadonly IS NULL OR IsReadonly = False)"
        dt.DefaultView.Sort = "Name"

        gvGlobalSettings.DataSource = dt.DefaultView
        gvGlobalSettings.DataBind()
        Me.DataBind()

        ' *** Encrypt the connection string
        hdnConnect.Value = oUtils.EncryptString(strConnect.ToLower, "")
    End Sub

    ''' <summary>
    ''' Scans every stored row whose Name equals the grid row's Name; a match marks the row as not
    ''' new and copies values according to the stored TypeID. The loop does not stop at the first
    ''' match, so a later duplicate name overwrites earlier values. Type IDs with no case here copy
    ''' nothing but still mark the row as existing.
    ''' </summary>
    Public Sub GetSettingProperty(ByRef dr As DataRow)
        Dim strSQL As String = String.Empty

        For Each drTemp As DataRow In dsAppSettings.Tables(0).Rows
            If drTemp("Name") = dr("Name") Then
                dr("NewProperty") = False
                Select Case CInt(drTemp("TypeID"))
                    ' Integer: a null or empty value becomes 0, and other text goes through CInt,
                    ' which throws on non-numeric text.
                    Case 1 ' integer
                        If Not IsDBNull(drTemp("Value1")) Then
                            If drTemp("Value1") = "" Then
                                dr("Value1") = 0
                            Else
                                dr("Value1") = CInt(drTemp("Value1"))
                            End If
                        Else
                            dr("Value1") = 0
                        End If

                        ' Exposes the stored mailbox protocol number to the page through its own
                        ' hidden field.
                        If drTemp("Name") = "MailboxProtocol" Then
                            hdnMailboxProtocol.Value = dr("Value1")
                        End If
                    Case 2 ' string
                        If Not IsDBNull(drTemp("Value1")) Then
                            dr("Value1") = CStr(drTemp("Value1"))
                        Else
                            dr("Value1") = ""
                        End If
                    ' Boolean values are shown as "0" or "1": null, "" and "False" give "0",
                    ' "True" gives "1", and any other text such as "1" is kept as it is.
                    Case 3 ' boolean
                        If Not IsDBNull(drTemp("Value1")) Then
                            If CStr(drTemp("Value1")) = "" Or CStr(drTemp("Value1")) = "False" Then
                                dr("Value1") = "0"
                            ElseIf CStr(drTemp("Value1")) = "True" Then
                                dr("Value1") = "1"
                            Else
                                dr("Value1") = drTemp("Value1")
                            End If
                        Else
                            dr("Value1") = "0"
                        End If
                    ' Connection-string settings keep server, database, user and password in
                    ' Value1 to Value4, trimmed, exactly as stored, which may be in encrypted
                    ' form.
                    Case 6 ' connection string
                        If Not IsDBNull(drTemp("Value1")) Then
                            dr("Value1") = Trim(CStr(drTemp("Value1")))
                        Else
                            dr("Value1") = ""
                        End If
                        If Not IsDBNull(drTemp("Value2")) Then
                            dr("Value2") = Trim(CStr(drTemp("Value2")))
                        Else
                            dr("Value2") = ""
                        End If
                        If Not IsDBNull(drTemp("Value3")) Then
                            dr("Value3") = Trim(CStr(drTemp("Value3")))
                        Else
                            dr("Value3") = ""
                        End If
                        If Not IsDBNull(drTemp("Value4")) Then
                            dr("Value4") = Trim(CStr(drTemp("Value4")))
                        Else
                            dr("Value4") = ""
                        End If

                        Dim strTEMPConnect As String

                        ' "SSPI" in both user and password means integrated security, so no
                        ' credentials go into the rebuilt string.
                        If (dr("Value3") = "SSPI") And (dr("Value4") = "SSPI") Then
                            strTEMPConnect = "Server=" & dr("Value1") & ";Database=" & dr("Value2") & ";Integrated Security=SSPI;"
                        Else
                            strTEMPConnect = "Server=" & dr("Value1") & ";Database=" & dr("Value2") & ";uid=" & dr("Value3") & ";pwd=" & dr("Value4") & ";"
                        End If

                        Dim objRegEx As Regex
                        ' The escaped, case-insensitive pattern removes the rebuilt prefix from
                        ' the page's own connection string and appends what remains. Example: with
                        ' strConnect "Server=a;Database=b;uid=u;pwd=p;Pooling=false" and rebuilt
                        ' "Server=a;Database=b;uid=u;pwd=p;", the result is the rebuilt string
                        ' plus "Pooling=false". If the pieces differ, the whole of strConnect is
                        ' appended.
                        objRegEx = New Regex(Regex.Escape(strTEMPConnect), RegexOptions.IgnoreCase)
                        strTEMPConnect = strTEMPConnect & objRegEx.Replace(strConnect, "")

                        ' Lower-cased and encrypted with an empty key before it goes to the grid.
                        dr("ConnectionString") = oUtils.EncryptString(strTEMPConnect.ToLower, "")
                    Case 7 ' text (multi-line)
                        If Not IsDBNull(drTemp("Value1")) Then
                            dr("Value1") = CStr(drTemp("Value1"))
                        Else
                            dr("Value1") = ""
                        End If
                    Case 8 ' existing word document
                        If Not IsDBNull(drTemp("Value1")) Then
                            dr("Value1") = CStr(drTemp("Value1"))
                        Else
                            dr("Value1") = ""
                        End If
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks the grid rows restored from the previous request and writes each row that is flagged
    ''' as changed or new. Existing settings are updated by ID, with InstanceID added for portal
    ''' settings. New ones are deleted by ID and then inserted, so any stray row with that ID is
    ''' replaced. Audit lines collect per row and are written once at the end, if auditing is on.
    ''' </summary>
    Public Sub ApplySettings()
        Dim strSQL As String = String.Empty
        Dim strAuditMessage As String = String.Empty

        Dim dbErr As SqlDatabase = New SqlDatabase(strConnect)

        For Each objRow As GridViewRow In gvGlobalSettings.Rows
            Dim hdnPropertyID As HtmlInputHidden = objRow.FindControl("hdnPropertyID")
            Dim hdnPropertyDataType As HtmlInputHidden = objRow.FindControl("hdnPropertyDataType")
            Dim hdnPropertyDisplayType As HtmlInputHidden = objRow.FindControl("hdnPropertyDisplayType")
            Dim hdnPropertyValue1 As HtmlInputHidden = objRow.FindControl("hdnPropertyValue1")
            Dim hdnPropertyValue2 As HtmlInputHidden = objRow.FindControl("hdnPropertyValue2")
            Dim hdnPropertyValue3 As HtmlInputHidden = objRow.FindControl("hdnPropertyValue3")
            Dim hdnPropertyValue4 As HtmlInputHidden = objRow.FindControl("hdnPropertyValue4")
            Dim hdnPropertyName As HtmlInputHidden = objRow.FindControl("hdnPropertyName")
            Dim hdnPropertyChanged As HtmlInputHidden = objRow.FindControl("hdnPropertyChanged")
            Dim hdnNewProperty As HtmlInputHidden = objRow.FindControl("hdnNewProperty")

            ' hdnNewProperty holds "True" or "False", which VB converts for the Boolean
            ' comparison. CheckRowDataBound already sets hdnPropertyChanged to "1" for new rows,
            ' so they are saved on the first postback.
            If (hdnPropertyChanged.Value = "1") Or (hdnNewProperty.Value = True) Then
                Dim strPropertyName As String = hdnPropertyName.Value
                Dim intPropertyDataType As Integer = CInt(hdnPropertyDataType.Value)
                ' Empty array with enough elements (5)
                Dim strValues(4) As String

                strValues(1) = hdnPropertyValue1.Value
                strValues(2) = hdnPropertyValue2.Value
                strValues(3) = hdnPropertyValue3.Value
                strValues(4) = hdnPropertyValue4.Value

                ' For connection-string settings, the values are taken from the page's connection
                ' string instead of the posted fields. Example: "Server=s;Database=d;uid=u;pwd=p"
                ' gives s, d, u, p; "User ID=" and "Password=" parts are handled the same way, and
                ' "Integrated Security=" gives SSPI for both credentials. This expects server,
                ' database, then credentials, in that order and with at least four parts.
                If (hdnConnect.Value = "1") And (hdnPropertyDataType.Value = "6") Then
                    Dim strConnectLine() As String
                    strConnectLine = Split(strConnect, ";")
                    strValues(1) = Trim(strConnectLine(0))
                    strValues(1) = Replace(strValues(1), "Server=", "")
                    strValues(1) = Replace(strValues(1), "server=", "")
                    strValues(2) = Trim(strConnectLine(1))
                    strValues(2) = Replace(strValues(2), "Database=", "")
                    strValues(2) = Replace(strValues(2), "database=", "")
                    If InStr(Trim(strConnectLine(2)), "uid=", CompareMethod.Text) > 0 Then
                        strValues(3) = Replace(Trim(strConnectLine(2)), "uid=", "")
                        If InStr(Trim(strConnectLine(3)), "pwd=", CompareMethod.Text) > 0 Then
                            strValues(4) = Replace(Trim(strConnectLine(3)), "pwd=", "")
                        End If
                    End If
                    If InStr(Trim(strConnectLine(2)), "User ID=", CompareMethod.Text) > 0 Then
                        strValues(3) = Replace(Trim(strConnectLine(2)), "User ID=", "")
                        If InStr(Trim(strConnectLine(3)), "Password=", CompareMethod.Text) > 0 Then
                            strValues(4) = Replace(Trim(strConnectLine(3)), "Password=", "")
                        End If
                    End If
                    If InStr(Trim(strConnectLine(2)), "Integrated Security=", CompareMethod.Text) > 0 Then
                        strValues(3) = "SSPI"
                        strValues(4) = "SSPI"
                    End If
                End If

                ' *** If password is a password field type and their password is set to not encrypted the encrypt the new password
                If (hdnPropertyDataType.Value = "2") And (hdnPropertyDisplayType.Value.ToLower = "password") AndAlso (oGlobalSettings.UNPWDEncryption = 1 Or oGlobalSettings.UNPWDEncryption = 2) Then
                    strValues(1) = oUtils.EncryptString(strValues(1), "")
                End If

                If CBool(hdnNewProperty.Value) = False Then
                    If intPropertyDataType = 6 Then
                        ' Credentials are encrypted according to the mode, unless either of them
                        ' is "SSPI": mode 1 encrypts user and password, and mode 2 encrypts the
                        ' password only.
                        If (strValues(3) <> "SSPI") And (strValues(4) <> "SSPI") Then
                            If oGlobalSettings.UNPWDEncryption = 1 Then
                                strValues(3) = oUtils.EncryptString(strValues(3), "")
                                strValues(4) = oUtils.EncryptString(strValues(4), "")
                            ElseIf oGlobalSettings.UNPWDEncryption = 2 Then
                                strValues(4) = oUtils.EncryptString(strValues(4), "")
                            End If
                        End If

                        If intTypeID = 1 Then
                            strSQL = "UPDATE tbl_ApplicationSettings SET Name = @Name, TypeID = @TypeID, Value1 = @Value1, Value2 = @Value2, Value3 = @Value3, Value4 = @Value4 WHERE ID = @ID"
                        Else
                            strSQL = "UPDATE tbl_PortalSettings SET Name = @Name, TypeID = @TypeID, Value1 = @Value1, Value2 = @Value2, Value3 = @Value3, Value4 = @Value4 WHERE ID = @ID AND InstanceID = @InstanceID"
                        End If

                        ' The old values come from dsTempAppSettings and the new ones are shown
                        ' after any encryption; the password is masked.
                        strAuditMessage = strAuditMessage & hdnPropertyName.Value & " has changed from " & GetPropertyValueByID(hdnPropertyID.Value)(1) & " to " & strValues(1) & ", " & GetPropertyValueByID(hdnPropertyID.Value)(2) & " to " & strValues(2) & ", " & GetPropertyValueByID(hdnPropertyID.Value)(3) & " to " & strValues(3) & ", password ******" & vbCrLf
                    Else
                        If intTypeID = 1 Then

                            ' When the encryption mode changes, every user in tbl_Users is
                            ' re-encoded before the setting row itself is updated. The subquery
                            ' therefore still returns the old mode, because the new value is
                            ' written only after this loop.
                            If strPropertyName = "UNPWDEncryption" Then
                                ' If the value of UNPWDEncryption changed, then make sure that the passwords remain valid
                                Dim oGlobUtils As AlreRen.belroLor.Library.utils1 = New AlreRen.belroLor.Library.utils1()
                                Dim strUsers As String = String.Empty
                                strUsers = "SELECT (SELECT TOP 1 Value1 FROM tbl_ApplicationSettings WHERE Name = N'UNPWDEncryption') As UNPWDEncryption, UserID, UserCode, Username, Password FROM tbl_Users"

                                Dim intOldEncrypt As Integer = 0
                                Dim intUserID As Integer = -1
                                Dim strUsername As String = String.Empty
                                Dim strPassword As String = String.Empty
                                Dim strUserCode As String = String.Empty

                                Dim dbReaders As SqlDataReader = dbErr.ExecuteReader(CommandType.Text, strUsers)

                                Do While dbReaders.Read
                                    If IsDBNull(dbReaders("UNPWDEncryption")) = False Then
                                        intOldEncrypt = CInt(dbReaders("UNPWDEncryption"))
                                    End If
                                    If IsDBNull(dbReaders("UserID")) = False Then
                                        intUserID = CInt(dbReaders("UserID"))
                                    End If
                                    If IsDBNull(dbReaders("UserCode")) = False Then
                                        strUserCode = CStr(dbReaders("UserCode"))
                                    Else
                                        ' A user without a UserCode gets one made from the first 8
                                        ' characters of a new upper-case GUID with its dashes
                                        ' removed. It is written back below and becomes that
                                        ' user's password key.
                                        strUserCode = Mid(Replace(Guid.NewGuid.ToString.ToUpper, "-", "", , , CompareMethod.Binary), 1, 8)
                                    End If
                                    If IsDBNull(dbReaders("Username")) = False Then
                                        strUsername = CStr(dbReaders("Username"))
                                    Else
                                        strUsername = ""
                                    End If
                                    If IsDBNull(dbReaders("Password")) = False Then
                                        strPassword = CStr(dbReaders("Password"))
                                    Else
                                        strPassword = ""
                                    End If
                                    ' Case 1 - changed to encrypt passwords
                                    If (CInt(strValues(1)) = 1) And (intOldEncrypt = 0) Then
                                        strUsername = oGlobUtils.EncryptString(strUsername, "")
                                        strPassword = oGlobUtils.EncryptString(strPassword, strUserCode)
                                        ' Case 2 - changed to UID encrypt, passwords were not encrypted
                                    ElseIf (CInt(strValues(1)) = 2) And (intOldEncrypt = 0) Then
                                        strPassword = oGlobUtils.EncryptString(strPassword, strUserCode)
                                        ' Case 3 - changed to no encryption but passwords were already encrypted
                                    ElseIf (CInt(strValues(1)) = 0) And (intOldEncrypt = 1) Then
                                        strUsername = oGlobUtils.DecryptString(strUsername, "")
                                        strPassword = oGlobUtils.DecryptString(strPassword, strUserCode)
                                        ' Case 4 - changed to UID encrypt but usernames were already encrypted
                                    ElseIf (CInt(strValues(1)) = 2) And (intOldEncrypt = 1) Then
                                        strUsername = oGlobUtils.DecryptString(strUsername, "")
                                        ' Case 5 - changed to no encryption but passwords were UID encrypted
                                    ElseIf (CInt(strValues(1)) = 0) And (intOldEncrypt = 2) Then
                                        strPassword = oGlobUtils.DecryptString(strPassword, strUserCode)
                                        ' Case 6 - changed to encrypt usernames, passwords stay UID encrypted
                                    ElseIf (CInt(strValues(1)) = 1) And (intOldEncrypt = 2) Then
                                        strUsername = oGlobUtils.EncryptString(strUsername, "")
                                    End If

                                    strSQL = "UPDATE tbl_Users SET UserCode = @UserCode, Username = @Username, Password = @Password WHERE UserID = @UserID"
                                    ' One parameterised update per user, run while the reader is
                                    ' still being read.
                                    Dim cmdUser As DbCommand = dbErr.GetSqlStringCommand(strSQL)
                                    dbErr.AddInParameter(cmdUser, "@UserCode", DbType.String, If(strUserCode, ""))
                                    dbErr.AddInParameter(cmdUser, "@Username", DbType.String, If(strUsername, ""))
                                    dbErr.AddInParameter(cmdUser, "@Password", DbType.String, If(strPassword, ""))
                                    dbErr.AddInParameter(cmdUser, "@UserID", DbType.Int32, intUserID)
                                    dbErr.ExecuteNonQuery(cmdUser)
                                Loop
                                dbReaders.Close()
                            End If

                            ' Settings that are not connection strings update only Name, TypeID
                            ' and Value1, so Value2 to Value4 keep their stored contents.
                            strSQL = "UPDATE tbl_ApplicationSettings SET Name = @Name, TypeID = @TypeID, Value1 = @Value1 WHERE ID = @ID"
                        Else
                            ' *** If password is a password field type and their password is set to not encrypted the encrypt the new password
                            If (hdnPropertyDataType.Value <> "2") AndAlso (hdnPropertyDisplayType.Value = "password") AndAlso (oGlobalSettings.UNPWDEncryption = 1 Or oGlobalSettings.UNPWDEncryption = 2) Then
                                strValues(1) = oUtils.EncryptString(strValues(1), "")
                            End If

                            strSQL = "UPDATE tbl_PortalSettings SET Name = @Name, TypeID = @TypeID, Value1 = @Value1 WHERE ID = @ID AND InstanceID = @InstanceID"
                        End If

                        ' Password settings are logged by name only, without old or new values.
                        If hdnPropertyDisplayType.Value.ToLower = "password" Then
                            strAuditMessage = strAuditMessage & hdnPropertyName.Value & " has changed" & vbCrLf
                        Else
                            strAuditMessage = strAuditMessage & hdnPropertyName.Value & " has changed from " & GetPropertyValueByID(hdnPropertyID.Value)(1) & " to " & strValues(1) & vbCrLf
                        End If

                        If strPropertyName = "UNPWDEncryption" Then
                            strAuditMessage = strAuditMessage & "User password in ""tbl_Users"" may have been updated according to encryption selection."
                        End If
                    End If
                Else
                    ' For new rows, integer and boolean settings whose value is not numeric are
                    ' stored as "0", e.g. "" becomes "0"; connection-string credentials are
                    ' encrypted by the same rules as for existing rows.
                    Select Case intPropertyDataType
                        Case 1
                            If IsNumeric(strValues(1)) = False Then
                                strValues(1) = "0"
                            End If
                        Case 3
                            If IsNumeric(strValues(1)) = False Then
                                strValues(1) = "0"
                            End If
                        Case 6
                            If (strValues(3) <> "SSPI") And (strValues(4) <> "SSPI") Then
                                If oGlobalSettings.UNPWDEncryption = 1 Then
                                    strValues(3) = oUtils.EncryptString(strValues(3), "")
                                    strValues(4) = oUtils.EncryptString(strValues(4), "")
                                ElseIf oGlobalSettings.UNPWDEncryption = 2 Then
                                    strValues(4) = oUtils.EncryptString(strValues(4), "")
                                End If
                            End If
                    End Select

                    If intTypeID = 1 Then
                        ' The delete by ID clears any row with that ID so the insert cannot
                        ' collide with it; CInt throws if the hidden ID is not numeric.
                        strSQL = "DELETE FROM tbl_ApplicationSettings WHERE ID = " & CInt(hdnPropertyID.Value).ToString
                        dbErr.ExecuteNonQuery(CommandType.Text, strSQL)

                        strSQL = "INSERT INTO tbl_ApplicationSettings (ID, Name, Description, TypeID, GroupID, Value1, Value2, Value3, Value4, Status) VALUES (@ID, @Name, N'', @TypeID, NULL, @Value1, @Value2, @Value3, @Value4, 1)"
                        strAuditMessage = strAuditMessage & "New Property " & hdnPropertyName.Value & " has been added to tbl_ApplicationSettings" & vbCrLf

                    Else
                        strSQL = "DELETE FROM tbl_PortalSettings WHERE InstanceID = " & intInstanceID.ToString & " AND ID = " & CInt(hdnPropertyID.Value).ToString
                        dbErr.ExecuteNonQuery(CommandType.Text, strSQL)
                        strSQL = "INSERT INTO tbl_PortalSettings (ID, Name, Description, TypeID, GroupID, InstanceID, Value1, Value2, Value3, Value4, Status) VALUES (@ID, @Name, N'', @TypeID, NULL, @InstanceID, @Value1, @Value2, @Value3, @Value4, 1)"
                        strAuditMessage = strAuditMessage & "New Property " & hdnPropertyName.Value & " has been added to tbl_PortalSettings" & vbCrLf
                    End If
                End If

                ' One command serves all four statement shapes. @InstanceID is always added even
                ' when the statement does not use it, and If(…, "") turns Nothing into an empty
                ' string.
                Dim cmdSetting As DbCommand = dbErr.GetSqlStringCommand(strSQL)
                dbErr.AddInParameter(cmdSetting, "@ID", DbType.Int32, CInt(hdnPropertyID.Value))
                dbErr.AddInParameter(cmdSetting, "@Name", DbType.String, If(strPropertyName, ""))
                dbErr.AddInParameter(cmdSetting, "@TypeID", DbType.Int32, intPropertyDataType)
                dbErr.AddInParameter(cmdSetting, "@InstanceID", DbType.Int32, intInstanceID)
                dbErr.AddInParameter(cmdSetting, "@Value1", DbType.String, If(strValues(1), ""))
                dbErr.AddInParameter(cmdSetting, "@Value2", DbType.String, If(strValues(2), ""))
                dbErr.AddInParameter(cmdSetting, "@Value3", DbType.String, If(strValues(3), ""))
                dbErr.AddInParameter(cmdSetting, "@Value4", DbType.String, If(strValues(4), ""))
                dbErr.ExecuteNonQuery(cmdSetting)
            End If
        Next

        ' *** Create a user access audit entry
        If oGlobalSettings.UserAccessAudit = True Then
            ' Single quotes are doubled in the whole audit text before it is passed to
            ' SetUserAccessAudit.
            strAuditMessage = Replace(strAuditMessage, "'", "''")
            objSecurityCheck.SetUserAccessAudit(intReqUserID, 0, 100, 0, 0, strAuditMessage)
        End If

        dbErr = Nothing
    End Sub



    ''' <summary>
    ''' Looks up a setting by ID in dsTempAppSettings, i.e. the values before this save. It returns
    ''' five elements, where 1 to 4 are Value1 to Value4 with null turned into "", and the first
    ''' matching row wins. With no match every element stays Nothing, which concatenates as empty
    ''' text in the audit message.
    ''' </summary>
    Public Function GetPropertyValueByID(ByVal PropertyID As Integer) As String()
        Dim strValues(4) As String

        For Each dr As DataRow In dsTempAppSettings.Tables(0).Rows
            If CInt(dr("ID")) = PropertyID Then
                If Not IsDBNull(dr("Value1")) Then
                    strValues(1) = dr("Value1")
                Else
                    strValues(1) = ""
                End If
                If Not IsDBNull(dr("Value2")) Then
                    strValues(2) = dr("Value2")
                Else
                    strValues(2) = ""
                End If
                If Not IsDBNull(dr("Value3")) Then
                    strValues(3) = dr("Value3")
                Else
                    strValues(3) = ""
                End If
                If Not IsDBNull(dr("Value4")) Then
                    strValues(4) = dr("Value4")
                Else
                    strValues(4) = ""
                End If
                Exit For
            End If
        Next

        Return strValues
    End Function

    ''' <summary>
    ''' Runs for each row while LoadSettings binds the grid and reads the values the row's hidden
    ''' fields hold at that point. Every data row gets the two client click handlers. The New image
    ''' is shown according to hdnNewProperty, converted from "True" or "False". A new row also sets
    ''' gNewProperty to "1", marks itself as changed so ApplySettings saves it, and shows its name
    ''' in bold.
    ''' </summary>
    Protected Sub CheckRowDataBound(ByVal sender As Object, ByVal objArgs As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvGlobalSettings.RowDataBound
        If (objArgs.Row.RowType = System.Web.UI.WebControls.DataControlRowType.DataRow) Then
            Dim dv As DataRowView = CType(objArgs.Row.DataItem, DataRowView)
            Dim hdnNewProperty As HtmlInputHidden = objArgs.Row.FindControl("hdnNewProperty")
            Dim hdnPropertyChanged As HtmlInputHidden = objArgs.Row.FindControl("hdnPropertyChanged")
            Dim divPropertyName As HtmlGenericControl = objArgs.Row.FindControl("divPropertyName")
            Dim imgNew As Image = objArgs.Row.FindControl("imgNew")

            objArgs.Row.Attributes("onclick") = "CmdSelectProperty(this); CmdRecordClick(this);"

            imgNew.Visible = hdnNewProperty.Value

            If hdnNewProperty.Value = True Then
                gNewProperty = "1"
                hdnPropertyChanged.Value = "1"
                divPropertyName.Attributes.Add("class", "bold1")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Un-escapes &amp;lt;, &amp;gt; and then &amp;amp;, case-insensitively, e.g.
    ''' "&amp;lt;b&amp;gt;x&amp;lt;/b&amp;gt;" becomes "&lt;b&gt;x&lt;/b&gt;". Because &amp;amp; is
    ''' handled last, "&amp;amp;lt;" becomes "&amp;lt;" and not "&lt;".
    ''' </summary>
    Public Function XMLToHTML(ByVal strXML As String) As String
        Return Replace(Replace(Replace(strXML, "&lt;", "<", , , CompareMethod.Text), "&gt;", ">", , , CompareMethod.Text), "&amp;", "&", , , CompareMethod.Text)
    End Function

    ''' <summary>
    ''' Copies a directory tree, merging it into the destination: a missing source returns without
    ''' creating anything, same-named files are overwritten, and destination files absent from the
    ''' source are kept. Subfolders are copied recursively only when copySubDirs is True.
    ''' </summary>
    Private Sub DirectoryCopy(ByVal sourceDirName As String, ByVal destDirName As String, ByVal copySubDirs As Boolean)
        Dim dir = New DirectoryInfo(sourceDirName)

        If Not dir.Exists Then
            Return
        End If

        Dim dirs = dir.GetDirectories()

        ' The destination is created, with any missing parents, before files are copied into it.
        If Not Directory.Exists(destDirName) Then
            Directory.CreateDirectory(destDirName)
        End If

        For Each file In dir.GetFiles()
            Dim tempPath = Path.Combine(destDirName, file.Name)
            file.CopyTo(tempPath, True)
        Next

        ' Each subfolder is copied into a same-named folder under the destination, passing the
        ' flag on so the whole tree is copied.
        If copySubDirs Then
            For Each subdir In dirs
                Dim tempPath = Path.Combine(destDirName, subdir.Name)
                DirectoryCopy(subdir.FullName, tempPath, copySubDirs)
            Next
        End If
    End Sub

End Class
