' Builds the main shell page: it checks the license and the session user, passes global settings
' and user details to the client through hidden fields and literals, and assembles the main menu
' and queue list. Page_Load runs every step in a fixed order: license, user, theme redirect,
' toolbar buttons, a first DataBind, Get_Queues, role detection, menu, tiles, footer, chat,
' banner, a second DataBind, then Set_Queues. BuildMenu edits a menu XML file and hands it to the
' versaMenu user control, while BuildBootstrapMenu edits a theme-specific file and renders list
' HTML through the recursive ShowMenuTree. Both substitute system labels escaped by XMLSafe and
' expand a "[My Queues]" placeholder from the Get_Queues rows.
Option Explicit On

Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports AlreRen.belroLor.Library
Imports AlreRen.versaMenuDN2
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Xml

Public Class main
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Each of these read-only properties asks the assembly that contains this class for one piece
    ''' of identity data; nothing is cached, so every read repeats the reflection call.
    ''' </summary>
    Public ReadOnly Property AsmName() As String
        Get
            Dim asmCurrent As [Assembly] = [Assembly].GetExecutingAssembly()
            Return asmCurrent.GetName().Name.ToString()
        End Get
    End Property
    Public ReadOnly Property AsmFQName() As String
        Get
            Dim asmCurrent As [Assembly] = [Assembly].GetExecutingAssembly()
            Return asmCurrent.GetName().FullName.ToString()
        End Get
    End Property
    Public ReadOnly Property CodeBase() As String
        Get
            Dim asmCurrent As [Assembly] = [Assembly].GetExecutingAssembly()
            Return asmCurrent.CodeBase
        End Get
    End Property
    ''' <summary>
    ''' The attribute-based properties take element 0 of GetCustomAttributes without a length check,
    ''' so they require the assembly to carry that attribute; when it is absent the array is empty
    ''' and indexing it throws IndexOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property Copyright() As String
        Get
            Dim asmCurrent As [Assembly] = [Assembly].GetExecutingAssembly()
            Dim objCopyright() As Object = asmCurrent.GetCustomAttributes(GetType(AssemblyCopyrightAttribute), False)
            Return CType(objCopyright(0), AssemblyCopyrightAttribute).Copyright
        End Get
    End Property
    Public ReadOnly Property Company() As String
        Get
            Dim asmCurrent As [Assembly] = [Assembly].GetExecutingAssembly()
            Dim objCompany() As Object = asmCurrent.GetCustomAttributes(GetType(AssemblyCompanyAttribute), False)
            Return CType(objCompany(0), AssemblyCompanyAttribute).Company
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Dim asmCurrent As [Assembly] = [Assembly].GetExecutingAssembly()
            Dim objDescription() As Object = asmCurrent.GetCustomAttributes(GetType(AssemblyDescriptionAttribute), False)
            Return CType(objDescription(0), AssemblyDescriptionAttribute).Description
        End Get
    End Property
    Public ReadOnly Property Product() As String
        Get
            Dim asmCurrent As [Assembly] = [Assembly].GetExecutingAssembly()
            Dim objProduct() As Object = asmCurrent.GetCustomAttributes(GetType(AssemblyProductAttribute), False)
            Return CType(objProduct(0), AssemblyProductAttribute).Product
        End Get
    End Property
    Public ReadOnly Property Title() As String
        Get
            Dim asmCurrent As [Assembly] = [Assembly].GetExecutingAssembly()
            Dim objTitle() As Object = asmCurrent.GetCustomAttributes(GetType(AssemblyTitleAttribute), False)
            Return CType(objTitle(0), AssemblyTitleAttribute).Title
        End Get
    End Property
    ''' <summary>
    ''' Four-part version text, major.minor.build.revision; Page_Load compares only the major part
    ''' against the license version.
    ''' </summary>
    Public ReadOnly Property Version() As String
        Get
            Dim asmCurrent As [Assembly] = [Assembly].GetExecutingAssembly()
            Return asmCurrent.GetName().Version.ToString()
        End Get
    End Property

    Protected WithEvents ltPageTitle As System.Web.UI.WebControls.Literal
    Protected WithEvents cssOSStyle As System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents ltrDefaultTutorial As System.Web.UI.WebControls.Literal
    Protected WithEvents ltrShowTutorial As System.Web.UI.WebControls.Literal
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtUserID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDefaultQueueID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnPreviewPaneID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnReadingPaneID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnClock As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMyHome As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMyHomeNavigation As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMyHomeMain As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSearchModule As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnVersaAssets As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFormsModule As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnLogout As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnChgPwd As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSysMessage As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnCustomView As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSetTimezone As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents plcMenubar As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents divAssets As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tile1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tile2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tile3 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tile4 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tile5 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tile6 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tile7 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tiletab1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tiletab2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tiletab3 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tiletab7 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tiletab4 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tiletab5 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tiletab6 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lstQueue As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents divImgButton1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgButton1 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents divImgButton2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgButton2 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents divImgButton3 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgButton3 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents divFullscreen As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divNotifications As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divSettings As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgSettings As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents ltrCustomFooterMenu As System.Web.UI.WebControls.Literal
    Protected WithEvents lblUserFullName As System.Web.UI.WebControls.Label
    Protected WithEvents ifmAvailabilityStatus As System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents plcVersaChat As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents plcSystemCode As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents Literal1 As System.Web.UI.WebControls.Literal
    Protected WithEvents Literal2 As System.Web.UI.WebControls.Literal
    Protected WithEvents Literal3 As System.Web.UI.WebControls.Literal
    Protected WithEvents Literal4 As System.Web.UI.WebControls.Literal
    Protected WithEvents Literal5 As System.Web.UI.WebControls.Literal
    Protected WithEvents lblStatus1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblStatus2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblStatus3 As System.Web.UI.WebControls.Label
    Protected WithEvents lblStatus4 As System.Web.UI.WebControls.Label
    Protected WithEvents lblStatus5 As System.Web.UI.WebControls.Label
    Protected WithEvents lblStatus6 As System.Web.UI.WebControls.Label
    Protected WithEvents lblStatus8 As System.Web.UI.WebControls.Label

    'System Variables
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read once when the page object is constructed; every database call in this page and the
    ''' security, user and license objects all use this same string.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim strAppTitle As String = String.Empty
    Dim intSearchModule As Int32 = 0
    Dim strPreviewPane As String = String.Empty
    ''' <summary>
    ''' Chat appears only when this setting and oGlobalSettings.versaChat are both true.
    ''' </summary>
    Dim blnEnableChat As Boolean = AppConfiguration.EnableChat
    Dim blnEnableCustomViews As Boolean = False
    ''' <summary>
    ''' Theme from application configuration; Page_Load falls back to the global setting and then to
    ''' a fixed name when it is empty, and the resulting theme picks the menu XML file, the
    ''' dashboard pages and the main page variant.
    ''' </summary>
    Dim strApplicationTheme As String = AppConfiguration.ApplicationTheme
    ''' <summary>
    ''' Given strConnect in Page_Load before RunCheck is called.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Set near the end of Page_Load to Session.Timeout as text.
    ''' </summary>
    Public strSystemTimeout As String = ""
    ''' <summary>
    ''' Days left before the password must change; set only when the password is between 46 and 60
    ''' days old, otherwise it stays 0.
    ''' </summary>
    Public PwdExpiryDays As Integer = 0

    'Public Functions
    Public oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Loaded in Page_Load from the session user's ID; Set_Queues builds its SQL from its UserID.
    ''' </summary>
    Public oUserDetails As New UserDetails
    ''' <summary>
    ''' Count of visible custom footer items, assigned only after the footer loop completes; stays 0
    ''' when the footer XML is empty or the loop throws.
    ''' </summary>
    Public MaxFooterMenu As Int32

    ''' <summary>
    ''' Builds the classic menu: loads menus\main_Menu.xml beside the requested page, substitutes
    ''' system labels, expands the My Queues placeholder, drops My Home when disabled and drops CRM
    ''' or event entries according to module settings, then passes the edited XML as a string to a
    ''' versaMenu control added to plcMenubar. The ByRef parameters are only read, never reassigned.
    ''' </summary>
    Public Sub BuildMenu(ByRef strRole As String, ByRef blnMyHome As Boolean, ByRef objQueueDataSet As DataSet)

        ' Pass system labels into main menu XML file
        Dim oxmlMenu As UserControl = CType(LoadControl("~/Controls/versaMenu/VersaMenuControl.ascx"), UserControl)
        ' The role is handed to the control as it is; BuildMenu itself does no role filtering.
        CType(oxmlMenu, versaMenuControl).role = strRole
        oxmlMenu.ID = "VM1"
        ' Load the menu XML file
        Dim strPath As String = Request.PhysicalPath
        Dim xmlDoc As New XmlDocument
        ' For a request whose physical path is C:\site\main.aspx this loads
        ' C:\site\menus\main_Menu.xml; everything up to and including the last backslash is kept.
        xmlDoc.Load(Left(strPath, InStrRev(strPath, "\")) & "menus\main_Menu.xml")

        ' Replace system label syntax with variable values
        Dim intLabelNumber As Integer = 0
        Dim LabelName As String = String.Empty
        Dim LabelValue As String = String.Empty
        Dim strHTML As String = String.Empty

        ' The label pass works on the serialized text rather than the DOM, so placeholders in
        ' attribute values and in element text are replaced alike.
        strHTML = xmlDoc.OuterXml
        Dim SysCodeID As String = ""
        For Each SysCodeID In oGlobalSettings.SysLabels.Keys
            ' Key "SysLabel22" yields 22 and the placeholder "[SysLabel22]"; "SysLabel022" maps to
            ' the same placeholder. Stripping is case-sensitive, so a key whose remainder is not
            ' numeric makes CInt throw and aborts the page.
            intLabelNumber = CInt(Replace(SysCodeID, "SysLabel", "",,, CompareMethod.Binary))
            ' Values are escaped before insertion because the text is parsed again by LoadXml; a
            ' raw "<" or "&" in a label would make that parse fail.
            LabelValue = XMLSafe(CStr(oGlobalSettings.SysLabels.Item(SysCodeID)))
            LabelName = "[SysLabel" & intLabelNumber.ToString & "]"
            ' The closing bracket keeps "[SysLabel1]" from matching inside "[SysLabel10]"; the
            ' Text compare makes the match case-insensitive.
            strHTML = Replace(strHTML, LabelName, LabelValue,,, CompareMethod.Text)
        Next

        'Reload it with the system labels
        xmlDoc.LoadXml(strHTML)

        ' Identify MyQueues
        Dim blnIsMyQueue As Boolean = False

        ' GetElementsByTagName returns a live list, so the inserts and removals below show up in
        ' it; each loop that changes the tree exits right after the change instead of continuing
        ' to enumerate.
        Dim xmlNodes As XmlNodeList = xmlDoc.GetElementsByTagName("MenuItem")
        Dim xmlItemNode As XmlNode
        Dim xmlAttColl As XmlAttributeCollection
        Dim xmlAtt As XmlAttribute
        ' The flag follows the item's Text attribute, so only an item whose Text is exactly "[My
        ' Queues]" is expanded, and only the first such item.
        For Each xmlItemNode In xmlNodes
            xmlAttColl = xmlItemNode.Attributes
            For Each xmlAtt In xmlAttColl
                If xmlAtt.Name = "Text" Then
                    If xmlAtt.Value = "[My Queues]" Then
                        blnIsMyQueue = True
                    Else
                        blnIsMyQueue = False
                    End If
                End If
            Next

            If blnIsMyQueue = True Then
                Dim i As Integer = 0
                ' Remove the My Queues placeholder record
                Dim xmlNode1 As XmlNode = xmlItemNode.ParentNode  ' Select our parentNode
                ' Each row is inserted directly after the placeholder, ahead of the rows inserted
                ' before it, which reverses the row order. Get_Queues sorts names descending, so
                ' rows "Zeta", "Alpha" give placeholder, Alpha, Zeta: ascending in the menu. Rows
                ' with a null QID or QueueName are skipped.
                For intRow As Integer = 0 To objQueueDataSet.Tables(0).Rows.Count - 1
                    If Not IsDBNull(objQueueDataSet.Tables(0).Rows(intRow).Item("QID")) Then
                        If Not IsDBNull(objQueueDataSet.Tables(0).Rows(intRow).Item("QueueName")) Then
                            Dim newOption As XmlElement = xmlDoc.CreateElement("MenuItem")

                            newOption.SetAttribute("Text", CStr(objQueueDataSet.Tables(0).Rows(intRow).Item("QueueName")))

                            ' For QID 12 the handler becomes "vm_closeSubMenus('',
                            ' 0);cmdUpdateQueue('12');"; QID must convert to an integer.
                            newOption.SetAttribute("OnClick", "vm_closeSubMenus('', 0);" & "cmdUpdateQueue('" & CInt(objQueueDataSet.Tables(0).Rows(intRow).Item("QID")).ToString & "');")


                            xmlNode1.InsertAfter(newOption, xmlItemNode)
                            i += 1
                        End If
                    End If
                Next
                ' The placeholder is removed only after the loop because InsertAfter needs it as
                ' the anchor; with no rows it simply disappears.
                xmlNode1.RemoveChild(xmlItemNode)
                Exit For
            End If
        Next


        ' Remove MyHome if it is not enabled
        blnIsMyQueue = False
        ' My Home is matched by its literal Text after label substitution; only the first match is
        ' removed.
        If Not blnMyHome Then
            For Each xmlItemNode In xmlNodes
                xmlAttColl = xmlItemNode.Attributes
                For Each xmlAtt In xmlAttColl
                    If xmlAtt.Name = "Text" Then
                        If xmlAtt.Value = "My Home" Then
                            blnIsMyQueue = True
                        Else
                            blnIsMyQueue = False
                        End If
                    End If
                Next

                If blnIsMyQueue = True Then
                    ' Remove the MyHome menu item
                    xmlItemNode.ParentNode.RemoveChild(xmlItemNode)
                    Exit For
                End If
            Next
        End If


        ' Remove CRM related menu options if CRM isn't being used
        Dim strTreeViewID As String = String.Empty
        Dim i2 As Integer = 0

        ' Without the full CRM module, up to eight passes each remove the first remaining item
        ' whose Text is one of the CRM names, including the value of SysLabel101; a pass that
        ' finds nothing removes nothing. One item per pass is needed because the live list changes
        ' after each removal.
        If oGlobalSettings.CRMModule <> CRMModuleStatus.Full Then
            'remove all crm views
            'always remove the views  and the separator underline
            For i2 = 0 To 7
                ' The flag, reused from the queue loop, here marks a CRM item and is reset at the
                ' start of each pass.
                blnIsMyQueue = False
                ' identify the submenu text
                strTreeViewID = ""
                For Each xmlItemNode In xmlNodes
                    xmlAttColl = xmlItemNode.Attributes
                    For Each xmlAtt In xmlAttColl
                        If xmlAtt.Name = "Text" Then
                            ' The Role attribute is read only after Text has matched, so an item's
                            ' Role counts only when it comes after its Text attribute.
                            If xmlAtt.Value = "velveRex" Or xmlAtt.Value = "Event (CRM)" Or xmlAtt.Value = oGlobalSettings.SysLabels("SysLabel101") Or xmlAtt.Value = "Contact" Or xmlAtt.Value = "Distribution Group" Or xmlAtt.Value = "Correspondence" Then
                                blnIsMyQueue = True
                            End If
                        End If
                        If blnIsMyQueue Then
                            If xmlAtt.Name = "Role" Then
                                strTreeViewID = xmlAtt.Value
                                Exit For
                            End If
                        End If
                    Next
                    If blnIsMyQueue Then
                        Dim xmlNode1 As XmlNode = xmlItemNode.ParentNode
                        Dim xmlSeparatorNode As XmlNode = xmlItemNode.NextSibling
                        'remove the separator under-line unless we are menuID 0 that doesn't have one
                        If Not strTreeViewID = "" Then
                            xmlNode1.RemoveChild(xmlSeparatorNode)
                        End If
                        xmlNode1.RemoveChild(xmlItemNode)
                        Exit For
                    End If
                Next
            Next
        ElseIf AppConfiguration.EnableCRMEvents = False Then
            ' Report Designer menu option
            Dim strGroup As String = String.Empty

            ' With CRM but without CRM events, up to five passes remove "Event (CRM)", "Manage
            ' Event Venues" and "Events" items, one per pass.
            For i2 = 0 To 4
                blnIsMyQueue = False
                strTreeViewID = ""
                strGroup = ""
                For Each xmlItemNode In xmlNodes
                    xmlAttColl = xmlItemNode.Attributes
                    For Each xmlAtt In xmlAttColl
                        If xmlAtt.Name = "Text" Then
                            If xmlAtt.Value = "Event (CRM)" Or xmlAtt.Value = "Events" Or xmlAtt.Value = "Manage Event Venues" Then
                                strGroup = xmlAtt.Value
                                blnIsMyQueue = True
                            End If
                        End If

                        If blnIsMyQueue Then
                            ' "Manage Event Venues" is the only match whose following sibling is
                            ' removed along with it.
                            If strGroup = "Manage Event Venues" Then
                                ' identify the submenu text, remove the spacer
                                strTreeViewID = "Separator"
                                Exit For
                            End If
                        End If
                    Next

                    'need to check the parent
                    Dim xmlnodeparent As XmlNode = xmlItemNode.ParentNode

                    ' An "Events" item is only removed when the first attribute of its group's
                    ' parent is "velveRex"; "Events" items elsewhere are kept.
                    If xmlnodeparent.ParentNode.Attributes.Count > 0 Then
                        If xmlnodeparent.ParentNode.Attributes.Item(0).Value <> "velveRex" And strGroup = "Events" Then
                            blnIsMyQueue = False
                        End If
                    End If

                    If blnIsMyQueue = True Then
                        Dim xmlSeparatorNode As XmlNode = xmlItemNode.NextSibling

                        ' remove the separator under-line unless we are menuID 0 that doesn't have one
                        If Not strTreeViewID = "" Then
                            xmlnodeparent.RemoveChild(xmlSeparatorNode)
                        End If

                        ' remove the menu item
                        xmlnodeparent.RemoveChild(xmlItemNode)
                        Exit For
                    End If
                Next
            Next
        End If

        ' The edited document goes back to a string, which is what the versaMenu control takes;
        ' the control is made visible only now that its XML is complete.
        strHTML = xmlDoc.OuterXml
        CType(oxmlMenu, versaMenuControl).xmlDoc = strHTML
        oxmlMenu.Visible = True
        plcMenubar.Controls.Add(oxmlMenu)

    End Sub
    ''' <summary>
    ''' Builds the menu for a theme that has its own XML file: same label substitution and My Queues
    ''' expansion as BuildMenu, then role and module filtering done directly on the XML, then
    ''' rendering into a UL through ShowMenuTree, added to plcMenubar.
    ''' </summary>
    Public Sub BuildBootstrapMenu(ByRef strRole As String, ByRef blnMyHome As Boolean, ByRef objQueueDataSet As DataSet)

        ' Load the menu XML file
        Dim strPath As String = Request.PhysicalPath
        Dim xmlDoc As New XmlDocument
        ' Theme "Dark" loads menus\main_Menu_Dark.xml from the requested page's folder; Page_Load
        ' calls this only after finding such a file under ~/menus.
        xmlDoc.Load(Left(strPath, InStrRev(strPath, "\")) & "menus\main_Menu_" & strApplicationTheme & ".xml")

        ' Replace system label syntax with variable values
        Dim intLabelNumber As Integer = 0
        Dim LabelName As String = String.Empty
        Dim LabelValue As String = String.Empty
        Dim strHTML As String = String.Empty

        strHTML = xmlDoc.OuterXml
        Dim SysCodeID As String = ""
        For Each SysCodeID In oGlobalSettings.SysLabels.Keys
            intLabelNumber = CInt(Replace(SysCodeID, "SysLabel", "",,, CompareMethod.Binary))
            LabelValue = XMLSafe(CStr(oGlobalSettings.SysLabels.Item(SysCodeID)))
            LabelName = "[SysLabel" & intLabelNumber.ToString & "]"
            strHTML = Replace(strHTML, LabelName, LabelValue,,, CompareMethod.Text)
        Next

        'Reload it with the system labels
        xmlDoc.LoadXml(strHTML)

        ' Replace the MyQueues placeholder
        Dim blnIsMyQueue As Boolean = False
        Dim xmlNodes As XmlNodeList = xmlDoc.GetElementsByTagName("MenuItem")
        Dim xmlItemNode As XmlNode
        Dim xmlAttColl As XmlAttributeCollection
        Dim xmlAtt As XmlAttribute
        For Each xmlItemNode In xmlNodes
            xmlAttColl = xmlItemNode.Attributes
            For Each xmlAtt In xmlAttColl
                If xmlAtt.Name = "Text" Then
                    If xmlAtt.Value = "[My Queues]" Then
                        blnIsMyQueue = True
                    Else
                        blnIsMyQueue = False
                    End If
                End If
            Next

            If blnIsMyQueue = True Then
                Dim i As Integer = 0
                ' Remove the My Queues placeholder record
                Dim xmlNode1 As XmlNode = xmlItemNode.ParentNode  ' Select our parentNode
                For intRow As Integer = 0 To objQueueDataSet.Tables(0).Rows.Count - 1
                    If Not IsDBNull(objQueueDataSet.Tables(0).Rows(intRow).Item("QID")) Then
                        If Not IsDBNull(objQueueDataSet.Tables(0).Rows(intRow).Item("QueueName")) Then
                            Dim newOption As XmlElement = xmlDoc.CreateElement("MenuItem")
                            ' Queue names are HTML-encoded here because ShowMenuTree writes Text
                            ' straight into HTML markup; BuildMenu leaves them as they are.
                            newOption.SetAttribute("Text", Server.HtmlEncode(CStr(objQueueDataSet.Tables(0).Rows(intRow).Item("QueueName"))))
                            newOption.SetAttribute("OnClick", "vm_closeSubMenus('', 0);" & "cmdUpdateQueue('" & CInt(objQueueDataSet.Tables(0).Rows(intRow).Item("QID")).ToString & "');")

                            xmlNode1.InsertAfter(newOption, xmlItemNode)
                            i += 1
                        End If
                    End If
                Next
                xmlNode1.RemoveChild(xmlItemNode)
                Exit For
            End If
        Next

        ' The document is serialized and parsed again, giving a fresh tree before the XPath
        ' filtering.
        strHTML = xmlDoc.OuterXml

        'Reload it with the system labels
        xmlDoc.LoadXml(strHTML)

        ' Items of another role (Role="Admin" for administrators) are left out, as the versaMenu
        ' control of BuildMenu leaves them out: an empty Role shows to everyone.
        Dim lstOtherRole As New List(Of XmlNode)
        ' Only items with a non-empty Role attribute are examined; items without Role stay for
        ' every user. Role="Admin, Manager" matches strRole "admin" because entries are trimmed
        ' and compared in upper case, while with strRole "" an item with Role="Admin" is dropped.
        For Each xmlItemNode In xmlDoc.SelectNodes("//MenuItem[@Role!='']")
            Dim blnRoleMatch As Boolean = False
            For Each strItemRole As String In Split(xmlItemNode.Attributes("Role").Value, ",")
                If strItemRole.Trim().ToUpper() = strRole.ToUpper() Then blnRoleMatch = True
            Next
            If Not blnRoleMatch Then lstOtherRole.Add(xmlItemNode)
        Next
        ' As BuildMenu, the CRM entries go without the CRM module, the events entries without CRM events.
        Dim strLeftOut As String = String.Empty
        ' Without the full CRM module the velveRex and Distribution Group items go; with it but
        ' with CRM events off, Events and Manage Event Venues go. Unlike BuildMenu, no separator
        ' siblings are removed and every match is dropped rather than a fixed number.
        If oGlobalSettings.CRMModule <> CRMModuleStatus.Full Then
            strLeftOut = "//MenuItem[@Text='velveRex' or @Text='Distribution Group']"
        ElseIf AppConfiguration.EnableCRMEvents = False Then
            strLeftOut = "//MenuItem[@Text='Events' or @Text='Manage Event Venues']"
        End If
        If strLeftOut <> String.Empty Then
            For Each xmlItemNode In xmlDoc.SelectNodes(strLeftOut)
                lstOtherRole.Add(xmlItemNode)
            Next
        End If
        ' Removal waits until both selections are done so the tree is not changed while
        ' SelectNodes results are enumerated; removing a group item also removes everything nested
        ' in it.
        For Each xmlItemNode In lstOtherRole
            xmlItemNode.ParentNode.RemoveChild(xmlItemNode)
        Next

        ' Build the HTML based on the menu groups
        Dim i2 As Integer = 0
        Dim strParentID As String = String.Empty

        'Create a new div for the menu
        Dim newBSMenuGroup As HtmlGenericControl
        ' All menu HTML is accumulated in this one UL's InnerHtml by ShowMenuTree.
        newBSMenuGroup = New HtmlGenericControl
        newBSMenuGroup.TagName = "UL"
        newBSMenuGroup.Attributes.Add("class", "nav navbar-nav navbar-right")

        'Get our first MenuGroup
        Dim xmlMenuNode As XmlNode = xmlDoc.GetElementsByTagName("MenuGroup").Item(0)

        i2 = i2 + 1
        ' Rendering starts at the first MenuGroup element with level 1; the file must contain one,
        ' since Item(0) is Nothing otherwise and ShowMenuTree would fail on it.
        ShowMenuTree(xmlMenuNode, newBSMenuGroup, i2)

        plcMenubar.Controls.Add(newBSMenuGroup)

    End Sub
    ''' <summary>
    ''' Recursively walks the menu XML and appends HTML to menuList.InnerHtml. A node without
    ''' children becomes a link item when it has Text, or a divider when Separator="True" and there
    ''' is no Text. A node with children and Text opens a dropdown li whose nested ul copies the
    ''' node's Role into its role attribute. intLevel is ByRef and grows by one for each child
    ''' visited anywhere in the walk, so it counts nodes seen so far, not depth.
    ''' </summary>
    Public Sub ShowMenuTree(ByVal MenuNode As XmlNode, ByRef menuList As HtmlGenericControl, ByRef intLevel As Integer)
        Dim nodeAtt As XmlNode
        Dim xmlNAD As XmlNamedNodeMap

        Dim strName As String = String.Empty
        Dim strRole As String = String.Empty

        Dim blnChild As Boolean = False
        Dim blnSeparator As Boolean = False

        Dim onClick As String = String.Empty


        'Does the current node have any children?
        If Not MenuNode.HasChildNodes Then

            ' Get the attributes
            If MenuNode.NodeType = XmlNodeType.Element Then
                xmlNAD = MenuNode.Attributes
                ' Only elements carry attributes; text or comment leaves produce no output.
                For Each nodeAtt In xmlNAD
                    If nodeAtt.Name = "Separator" Then
                        If nodeAtt.InnerText = "True" Then
                            blnSeparator = True
                        End If
                    End If

                    If nodeAtt.Name = "Text" Then
                        blnChild = True
                        strName = nodeAtt.InnerText
                    End If

                    If nodeAtt.Name = "Role" Then
                        strRole = nodeAtt.InnerText
                    End If

                    If nodeAtt.Name = "OnClick" Then
                        onClick = nodeAtt.InnerText
                    End If

                Next
            End If

            If blnChild Then
                ' An item without an OnClick attribute gets the href "javascript:" with nothing
                ' after it.
                menuList.InnerHtml = menuList.InnerHtml & "<li><a href=""javascript:" & onClick & """>" & strName & "</a></li>"
            ElseIf blnSeparator Then
                menuList.InnerHtml = menuList.InnerHtml & "<li class=""divider""></li>"
            End If

        Else

            ' Get the attributes
            If MenuNode.NodeType = XmlNodeType.Element Then
                xmlNAD = MenuNode.Attributes
                For Each nodeAtt In xmlNAD
                    If nodeAtt.Name = "Text" Then
                        blnChild = True
                        strName = nodeAtt.InnerText
                    End If

                    If nodeAtt.Name = "Role" Then
                        strRole = nodeAtt.InnerText
                    End If

                Next
            End If

            If blnChild Then
                ' Because intLevel counts visited nodes, it exceeds 2 soon after the walk begins;
                ' each dropdown opened after that first closes the ul and li left open before it,
                ' so groups are emitted as siblings. Example: the root at 1, its first child group
                ' at 2 opens without closing, a later group at 5 closes the previous one first.
                If intLevel > 2 Then
                    menuList.InnerHtml = menuList.InnerHtml & vbNewLine & "</ul>" & vbNewLine & "</li>"
                End If
                menuList.InnerHtml = menuList.InnerHtml & "<li class=""dropdown"">" & vbNewLine & "<a href=""#"" class=""dropdown-toggle"" data-toggle=""dropdown"">" & strName & "&nbsp;<span class=""caret""></span></a>" & vbNewLine & "<ul class=""dropdown-menu"" role=""" & strRole & """>"
            End If

        End If

        ' Does the current node have any children?
        If MenuNode.HasChildNodes Then
            ' Children are visited in document order, each after the shared counter is
            ' incremented.
            MenuNode = MenuNode.FirstChild

            While Not IsNothing(MenuNode)
                intLevel += 1
                ShowMenuTree(MenuNode, menuList, intLevel)
                MenuNode = MenuNode.NextSibling
            End While

        End If

    End Sub
    ''' <summary>
    ''' Returns the session user's active queues (QueueStatus = 1) with QueueID aliased as QID,
    ''' sorted by QueueName descending; both menu builders rely on that order and on the QID and
    ''' QueueName column names. The user ID comes from Session("HD_USER"), so this must run only
    ''' after the session user is confirmed.
    ''' </summary>
    Public Function Get_Queues() As DataSet

        Dim objDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim objDataSet As New DataSet
        strSQL = "SELECT tbl_QueueUsers.UserID, tbl_QueueUsers.QueueID AS QID, tbl_Queues.QueueName, tbl_Queues.QueueStatus FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID WHERE UserID = " & CType(Session("HD_USER"), UserDetails).UserID.ToString & " AND QueueStatus = 1 ORDER BY QueueName DESC"
        Get_Queues = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

    End Function
    ''' <summary>
    ''' Fills lstQueue and selects intListValue. Query rows are added first, then the fixed entries
    ''' are each inserted at index 0, so each lands above those inserted before it. Always returns
    ''' True.
    ''' </summary>
    Public Function Set_Queues(ByVal intListValue As Int32) As Boolean

        Dim intCnt As Int32 = 0
        Dim objDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim objDataSet As New DataSet
        ' The union lists the user's active queues as type 0 with their QueueID, and active boards
        ' linked to any of the user's queues as type 1 with value -10000 minus the board ID, so
        ' board 5 gives -10005. Sorting by type descending puts boards before queues, each
        ' alphabetical.
        strSQL = "SELECT tbl_QueueUsers.QueueID As OptionValue, tbl_Queues.QueueName As OptionText, 0 As OptionType FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID WHERE UserID = " & oUserDetails.UserID.ToString & " AND QueueStatus = 1 " _
            & " UNION SELECT DISTINCT (-10000 - tbl_versaBoard.versaBoardID) As OptionValue, tbl_versaBoard.BoardName As OptionText, 1 As OptionType FROM tbl_versaBoard INNER JOIN tbl_versaBoardQueues ON tbl_versaBoardQueues.versaBoardID = tbl_versaBoard.versaBoardID INNER JOIN tbl_QueueUsers ON tbl_QueueUsers.QueueID = tbl_versaBoardQueues.QueueID AND tbl_QueueUsers.UserID = " & oUserDetails.UserID.ToString & "WHERE tbl_versaBoard.Status = 1 " _
            & " ORDER BY OptionType DESC, OptionText"
        objDataSet = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        If objDataSet.Tables(0).Rows.Count > 0 Then
            For intCnt = 0 To objDataSet.Tables(0).Rows.Count - 1
                Dim litem As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(CStr(objDataSet.Tables(0).Rows(intCnt).Item("OptionText")), CStr(objDataSet.Tables(0).Rows(intCnt).Item("OptionValue")))

                ' Type 0 rows are grouped under the SysLabel22 text, all others under
                ' "versaBoards".
                If objDataSet.Tables(0).Rows(intCnt).Item("OptionType") = "0" Then
                    litem.Attributes("OptionGroup") = oGlobalSettings.SysLabels("SysLabel22")
                Else
                    litem.Attributes("OptionGroup") = "versaBoards"
                End If

                lstQueue.Items.Add(litem)
            Next
        End If
        ' With insertion reversed, the list ends up headed by: My Home (-2, if enabled), My
        ' Calendar (-6), My SysLabel21 (-1), My SysLabel36 (-4), My SysLabel44 (-8), My Tasks
        ' (-3), My Timesheet (-100), My Messages (-200), then with full CRM the SysLabel100 item
        ' (-101), Contacts (-102), Events (-103, if enabled), Correspondence (-104), Scheduled
        ' Maintenance (-106), Contracts (-107), then boards and queues.
        If oGlobalSettings.CRMModule = CRMModuleStatus.Full Then

            Dim litem As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem("Contracts", "-107")
            litem.Attributes("OptionGroup") = "velveRex"
            lstQueue.Items.Insert(0, litem)

            litem = New System.Web.UI.WebControls.ListItem("Scheduled Maintenance", "-106")
            litem.Attributes("OptionGroup") = "velveRex"
            lstQueue.Items.Insert(0, litem)

            litem = New System.Web.UI.WebControls.ListItem("Correspondence", "-104")
            litem.Attributes("OptionGroup") = "velveRex"
            lstQueue.Items.Insert(0, litem)

            If AppConfiguration.EnableCRMEvents Then
                litem = New System.Web.UI.WebControls.ListItem("Events", "-103")
                litem.Attributes("OptionGroup") = "velveRex"
                lstQueue.Items.Insert(0, litem)
            End If

            litem = New System.Web.UI.WebControls.ListItem("Contacts", "-102")
            litem.Attributes("OptionGroup") = "velveRex"
            lstQueue.Items.Insert(0, litem)

            litem = New System.Web.UI.WebControls.ListItem(CStr(oGlobalSettings.SysLabels("SysLabel100")), "-101")
            litem.Attributes("OptionGroup") = "velveRex"
            lstQueue.Items.Insert(0, litem)
        End If
        lstQueue.Items.Insert(0, New System.Web.UI.WebControls.ListItem("My Messages", "-200"))
        lstQueue.Items.Insert(0, New System.Web.UI.WebControls.ListItem("My Timesheet", "-100"))
        lstQueue.Items.Insert(0, New System.Web.UI.WebControls.ListItem("My Tasks", "-3"))
        lstQueue.Items.Insert(0, New System.Web.UI.WebControls.ListItem("My " & CStr(oGlobalSettings.SysLabels("SysLabel44")), "-8"))
        lstQueue.Items.Insert(0, New System.Web.UI.WebControls.ListItem("My " & CStr(oGlobalSettings.SysLabels("SysLabel36")), "-4"))
        lstQueue.Items.Insert(0, New System.Web.UI.WebControls.ListItem("My " & CStr(oGlobalSettings.SysLabels("SysLabel21")), "-1"))
        lstQueue.Items.Insert(0, New System.Web.UI.WebControls.ListItem("My Calendar", "-6"))

        If oGlobalSettings.MyHome Then
            lstQueue.Items.Insert(0, New System.Web.UI.WebControls.ListItem("My Home", "-2"))
        End If

        If intListValue <> 0 Then
            ' The value -100 is shifted by DefaultCRMView: with DefaultCRMView 2 it becomes -102
            ' and Contacts is selected. A value with no matching item gives IndexOf -1 and leaves
            ' the selection unchanged; 0 skips selection entirely.
            If intListValue = -100 Then
                intListValue = intListValue - oGlobalSettings.DefaultCRMView
            End If
            intCnt = lstQueue.Items.IndexOf(lstQueue.Items.FindByValue(intListValue.ToString))
            If intCnt <> -1 Then lstQueue.SelectedIndex = intCnt
        End If

        objDataSet.Dispose()
        objDataSet = Nothing
        objDatabase = Nothing

        Return True

    End Function
    ''' <summary>
    ''' Returns whether the configured site has isMasterSite set in tbl_Sites. The result is False
    ''' when SiteID is not numeric, when no row exists or when the column is null.
    ''' </summary>
    Public Function IsMasterSite() As Boolean
        ' Check for the masterSite user type
        Dim intSiteID As Integer

        IsMasterSite = False

        If Not IsNumeric(oGlobalSettings.SiteID) Then Exit Function

        intSiteID = oGlobalSettings.SiteID


        Dim objDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        strSQL = "SELECT isMasterSite FROM tbl_Sites WHERE SiteID = " & intSiteID.ToString
        Dim tDataReader As SqlClient.SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        If tDataReader.Read AndAlso Not IsDBNull(tDataReader.Item("isMasterSite")) Then
            IsMasterSite = CBool(tDataReader.Item("isMasterSite"))
        End If

        tDataReader.Close()
        tDataReader = Nothing


    End Function
    Public Function XMLSafe(ByVal strIn As Object) As String
        '------------------------------------------------------------------------
        ' Returns string with transformations made so that it is safe to include in
        ' XML
        '------------------------------------------------------------------------
        strIn = Replace(CStr(strIn), "&", "&amp;")
        ' "&" is replaced first; doing it later would turn "&gt;" into "&amp;gt;".
        strIn = Replace(CStr(strIn), ">", "&gt;")
        ' Example: "R&D <b>" becomes "R&amp;D &lt;b&gt;". Only these three characters change;
        ' quotes pass through unchanged.
        strIn = Replace(CStr(strIn), "<", "&lt;")
        Return CStr(strIn)
    End Function

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim blnAuthenticated As Boolean = False
        Dim blnMyHomeUsed As Boolean = False
        Dim intPreviewPaneID As Integer = 0
        Dim intReadingPaneID As Integer = 0
        Dim strUserRole As String = ""
        Dim objQueueDataSet As New DataSet
        ' Get the application title and set the page title
        strAppTitle = oGlobalSettings.AppTitle

        'Check if search module type

        intSearchModule = oGlobalSettings.SearchModule

        ' Check if the custom views is displayed
        blnEnableCustomViews = oGlobalSettings.EnableCustomViews

        ' Check if we should show the tutorial on startup
        If oGlobalSettings.ShowTutorialOnStartup Then
            ' ltrShowTutorial and ltrDefaultTutorial carry "1" or "0" and the tutorial setting
            ' into the page; with the tutorial off both read "0".
            ltrShowTutorial.Text = "1"
            ltrDefaultTutorial.Text = oGlobalSettings.DefaultTutorial
        Else
            ltrShowTutorial.Text = "0"
            ltrDefaultTutorial.Text = "0"
        End If

        ' These connection strings must be set before RunCheck, GetUserDetails and the license
        ' calls below use them.
        oSecurityCheck.ConnectionString = strConnect
        oUserDetails.ConnectionString = strConnect


        ' Check the License Key
        Dim objLicenseKey As New ApplicationLicense
        objLicenseKey.ConnectionString = strConnect

        ' Each Response.Redirect here uses the one-argument overload, which ends the response, so
        ' the first failing check decides the target and no later code runs. A license error text
        ' goes to SystemError.aspx through Session("HD_ERROR"); otherwise License.aspx gets
        ' error=1.
        If Not objLicenseKey.CheckLicenseKey("") Then
            If objLicenseKey.LicenseKeyError <> "" Then
                Session("HD_ERROR") = objLicenseKey.LicenseKeyError
                Response.Redirect("SystemError.aspx")
                Exit Sub
            Else
                Response.Redirect("License.aspx?error=1")
            End If
        Else
            ' The user count minus one must not exceed MaxUsers: with MaxUsers 10, a count of 11
            ' passes (10) and 12 fails (11). The check applies only when MaxUsers is below 4095.
            If (objLicenseKey.Get_UserCount() - 1) > objLicenseKey.MaxUsers And objLicenseKey.MaxUsers < 4095 Then
                ' Restrict login
                Response.Redirect("License.aspx?error=2")
            End If

            ' The queue count is compared directly and only when MaxQueues is below 255; 6 queues
            ' against MaxQueues 5 redirects.
            If objLicenseKey.Get_QueueCount() > objLicenseKey.MaxQueues And objLicenseKey.MaxQueues < 255 Then
                ' Restrict login
                Response.Redirect("License.aspx?error=3")
            End If

            If objLicenseKey.LicenseVersion <> [Assembly].GetExecutingAssembly.GetName.Version.Major Then
                ' Restrict login
                Response.Redirect("License.aspx?error=4")
            End If
            ' Volume licenses compare the call count with MaxUsers, while free licenses have a
            ' fixed call ceiling of 10000.
            If objLicenseKey.LicenseTypeID = LicenseType.Volume AndAlso objLicenseKey.Get_CallCount() > objLicenseKey.MaxUsers Then
                ' Restrict login
                Response.Redirect("License.aspx?error=5")
            End If

            If objLicenseKey.LicenseTypeID = LicenseType.Free AndAlso objLicenseKey.Get_CallCount() > 10000 Then
                ' Restrict login
                Response.Redirect("License.aspx?error=8")
            End If

            If Not objLicenseKey.CheckActivationKey("") Then
                ' Restrict login
                Response.Redirect("License.aspx?error=7")
            End If

            If objLicenseKey.IsKeyExpired() Then
                'Redirect to the login screen and force the user to enter a new activation code
                Response.Redirect("License.aspx?error=6")
            End If
        End If

        ' If we've already got the user's details, it's OK to continue.
        If Not IsNothing(Session("HD_USER")) Then
            If IsNumeric(CType(Session("HD_USER"), UserDetails).UserID) Then
                ' Get some information about the current user
                oUserDetails.UserID = CType(Session("HD_User"), UserDetails).UserID
                ' If the details fail to load, the name and ID fields stay empty, but the user
                ' still counts as authenticated.
                If oUserDetails.GetUserDetails Then
                    lblUserFullName.Text = oUserDetails.UserFirstName & " " & oUserDetails.UserLastName
                    txtUserID.Value = oUserDetails.UserID.ToString
                End If
                ' An empty timezone or region sets hdnSetTimezone to "1" for the client; otherwise
                ' it keeps its markup value.
                If oUserDetails.UserTimezone = "" Or oUserDetails.UserRegion = "" Then
                    hdnSetTimezone.Value = "1"
                End If

                ' Get the system preview pane setting
                If IsNumeric(oGlobalSettings.PreviewPane) Then
                    intPreviewPaneID = oGlobalSettings.PreviewPane
                Else
                    intPreviewPaneID = 2
                End If
                hdnPreviewPaneID.Value = intPreviewPaneID.ToString

                ' Reading Pane
                If oGlobalSettings.ReadingPane Then
                    intReadingPaneID = 1
                Else
                    intReadingPaneID = 0
                End If
                hdnReadingPaneID.Value = intReadingPaneID.ToString
                ' Enable or disable the clock
                If CType(Session("HD_USER"), UserDetails).TerminalServices Then
                    hdnClock.Value = "0"
                Else
                    hdnClock.Value = "1"
                End If

                hdnDefaultQueueID.Value = oUserDetails.DefaultQueueID.ToString

                ' Force application to logout is password has expired - Only Forms Based login
                If Context.User.Identity.AuthenticationType = "Forms" Or Context.User.Identity.AuthenticationType = "None" Then
                    If oUserDetails.MustChangePassword Then
                        hdnChgPwd.Value = "1"
                    Else
                        If Not oUserDetails.PasswordNeverExpires Then
                            If DateDiff(DateInterval.Day, oUserDetails.PasswordLastUpdated, Now) > 60 Then
                                hdnChgPwd.Value = "1"
                            ElseIf DateDiff(DateInterval.Day, oUserDetails.PasswordLastUpdated, Now) >= 46 Then
                                hdnChgPwd.Value = "-1"
                                PwdExpiryDays = CInt(60 - DateDiff(DateInterval.Day, oUserDetails.PasswordLastUpdated, Now))
                            ElseIf DateDiff(DateInterval.Day, oUserDetails.PasswordLastUpdated, Now) = 60 Then
                                hdnChgPwd.Value = "-1"
                                PwdExpiryDays = 0
                            End If
                        End If
                    End If
                End If

                blnAuthenticated = True
            End If
        Else
            blnAuthenticated = False
        End If

        If Not blnAuthenticated Then
            ' Server.Transfer ends this page's execution, so nothing below runs for an
            ' unauthenticated request.
            Server.Transfer("ntautologon.aspx")
        End If

        ' Check if MyHome is to be displayed
        blnMyHomeUsed = False
        ' hdnMyHome becomes "1" or "0"; blnMyHomeUsed goes to the menu builder, and BuildMenu
        ' drops the My Home item when it is False.
        If oGlobalSettings.MyHome Then
            hdnMyHome.Value = "1"
            blnMyHomeUsed = True
        Else
            hdnMyHome.Value = "0"
        End If
        hdnMyHomeNavigation.Value = oGlobalSettings.MyHomeNavigation
        hdnMyHomeMain.Value = oGlobalSettings.MyHomeMain
        ' Check the theme choice
        If strApplicationTheme = "" Then
            strApplicationTheme = oGlobalSettings.ApplicationTheme
            If strApplicationTheme = "" Then strApplicationTheme = "Office365"
        End If
        ' Check for the dashboard module
        If InStr(oGlobalSettings.MyHomeMain, "/Dashboard.aspx", CompareMethod.Text) > 0 Then
            ' We are using the dashboard module
            If System.IO.File.Exists(Server.MapPath("~/modules/Dashboard/DashboardNav_" & strApplicationTheme & ".aspx")) Then
                hdnMyHomeNavigation.Value = "modules/Dashboard/DashboardNav_" & strApplicationTheme & ".aspx"
            End If
            If System.IO.File.Exists(Server.MapPath("~/modules/Dashboard/Dashboard_" & strApplicationTheme & ".aspx")) Then
                hdnMyHomeMain.Value = "modules/Dashboard/Dashboard_" & strApplicationTheme & ".aspx?recordtypeid=1"
            End If
        End If
        ' Use the correct main.aspx file
        If InStr(Request.ServerVariables("SCRIPT_NAME"), "/main.aspx", CompareMethod.Text) > 0 Then
            ' We are using the correct main.aspx file
            If System.IO.File.Exists(Server.MapPath("~/main_" & strApplicationTheme.ToLower & ".aspx")) Then
                Response.Redirect("main_" & strApplicationTheme.ToLower & ".aspx")
            End If
        End If

        ' An empty image setting hides the button and its container. A link containing
        ' "javascript:" anywhere, in any case, has every occurrence stripped and becomes the
        ' onclick code, so "JavaScript:openHelp()" runs openHelp(); any other link is wrapped as
        ' cmdBrowseTo('link');.
        If oGlobalSettings.MenuButton1 <> "" Then
            imgButton1.Src = oGlobalSettings.MenuButton1
            imgButton1.Alt = oGlobalSettings.MenuButtonToolTip1
            imgButton1.Attributes("title") = oGlobalSettings.MenuButtonToolTip1
            If InStr(oGlobalSettings.MenuButtonLink1.ToLower, "javascript:", CompareMethod.Text) <> 0 Then
                imgButton1.Attributes("onclick") = Regex.Replace(oGlobalSettings.MenuButtonLink1, "javascript:", "", RegexOptions.IgnoreCase)
            Else
                imgButton1.Attributes("onclick") = "cmdBrowseTo('" & oGlobalSettings.MenuButtonLink1 & "');"
            End If
            divImgButton1.Attributes("title") = oGlobalSettings.MenuButtonToolTip1
        Else
            imgButton1.Visible = False
            divImgButton1.Visible = False
        End If

        ' Button 2 follows the same rules as button 1.
        If oGlobalSettings.MenuButton2 <> "" Then
            imgButton2.Src = oGlobalSettings.MenuButton2
            imgButton2.Alt = oGlobalSettings.MenuButtonToolTip2
            imgButton2.Attributes("title") = oGlobalSettings.MenuButtonToolTip2
            If InStr(oGlobalSettings.MenuButtonLink2.ToLower, "javascript:", CompareMethod.Text) <> 0 Then
                imgButton2.Attributes("onclick") = Regex.Replace(oGlobalSettings.MenuButtonLink2, "javascript:", "", RegexOptions.IgnoreCase)
            Else
                imgButton2.Attributes("onclick") = "cmdBrowseTo('" & oGlobalSettings.MenuButtonLink2 & "');"
            End If
            divImgButton2.Attributes("title") = oGlobalSettings.MenuButtonToolTip2
        Else
            imgButton2.Visible = False
            divImgButton2.Visible = False
        End If

        ' Button 3 follows the same rules as button 1.
        If oGlobalSettings.MenuButton3 <> "" Then
            imgButton3.Src = oGlobalSettings.MenuButton3
            imgButton3.Alt = oGlobalSettings.MenuButtonToolTip3
            imgButton3.Attributes("title") = oGlobalSettings.MenuButtonToolTip3
            If InStr(oGlobalSettings.MenuButtonLink3.ToLower, "javascript:", CompareMethod.Text) <> 0 Then
                imgButton3.Attributes("onclick") = Regex.Replace(oGlobalSettings.MenuButtonLink3, "javascript:", "", RegexOptions.IgnoreCase)
            Else
                imgButton3.Attributes("onclick") = "cmdBrowseTo('" & oGlobalSettings.MenuButtonLink3 & "');"
            End If
            divImgButton3.Attributes("title") = oGlobalSettings.MenuButtonToolTip3
        Else
            imgButton3.Visible = False
            divImgButton3.Visible = False
        End If


        ' Set the page title
        ltPageTitle.Text = strAppTitle
        ' Literal4 and Literal5 show the SysLabel21 and SysLabel8 texts.
        Literal4.Text = CType(oGlobalSettings.SysLabels.Item("SysLabel21"), String)
        Literal5.Text = CType(oGlobalSettings.SysLabels.Item("SysLabel8"), String)
        ' This first DataBind runs before the menu, footer and queue list are built; the second
        ' one near the end evaluates binding expressions again with the values set after this
        ' point.
        Page.DataBind()

        'get the user queues
        objQueueDataSet = Get_Queues()

        ' Check for Administrator user type
        Try
            ' Administrators and user type 3 get role "Admin" only on a master site; elsewhere
            ' their role is empty, though the settings icon still shows. If RunCheck returns
            ' False, the role stays empty and divSettings keeps its markup visibility. Any
            ' exception here is swallowed, leaving the role at whatever value it had reached.
            If oSecurityCheck.RunCheck() Then
                If oSecurityCheck.IsAdministrator() Or oSecurityCheck.UserType = 3 Then
                    strUserRole = "Admin"
                    ' Check for the masterSite user type
                    If Not IsMasterSite() Then
                        strUserRole = ""
                    End If
                    divSettings.Visible = True
                Else
                    divSettings.Visible = False
                    strUserRole = ""
                End If
            End If
        Catch
        End Try

        'Flag includes for sections of application
        hdnSearchModule.Value = intSearchModule.ToString
        ' With assets enabled the flag is "1" and divAssets is hidden; otherwise the flag is "0"
        ' and divAssets keeps its markup visibility.
        If oGlobalSettings.VersaAssets Then
            hdnVersaAssets.Value = "1"
            divAssets.Visible = False
        Else
            hdnVersaAssets.Value = "0"
        End If

        If oGlobalSettings.FormsModule Then
            hdnFormsModule.Value = "1"
        Else
            hdnFormsModule.Value = "0"
        End If

        ' Custom views are flagged "1" or an empty string, not "0".
        If blnEnableCustomViews Then
            hdnCustomView.Value = "1"
        Else
            hdnCustomView.Value = ""
        End If
        ' Load the menu XML file
        If System.IO.File.Exists(Server.MapPath("~/menus/main_Menu_" & strApplicationTheme & ".xml")) Then
            BuildBootstrapMenu(strUserRole, blnMyHomeUsed, objQueueDataSet)
        Else
            BuildMenu(strUserRole, blnMyHomeUsed, objQueueDataSet)
        End If


        ' Hide the tiles if we don't have permission to view them
        Try
            ' Non-administrators lose tile3 to tile6 and their tabs; tiles 1, 2 and 7 are not
            ' touched. A missing control makes FindControl return Nothing and the property set
            ' throw, which the inner Try swallows so the remaining indexes are still processed.
            If Not oSecurityCheck.IsAdministrator() Then
                Dim counter As Int32 = 0
                For counter = 3 To 6
                    Try
                        CType(FindControl("tile" & counter.ToString), HtmlGenericControl).Visible = False
                        CType(FindControl("tiletab" & counter.ToString), HtmlGenericControl).Visible = False
                    Catch ex As Exception
                    End Try
                Next
            End If
        Catch ex As Exception
        End Try

        ' Display any custom footer menu options
        Try
            ' Each FooterMenu element's children are matched by upper-cased name; unknown children
            ' are ignored and MENUWIDTH must be an integer.
            If oGlobalSettings.CustomFooterMenuXML <> "" Then
                ' Load the XML string into an XMLdocument
                Dim xmlFooterDoc As New XmlDocument
                xmlFooterDoc.LoadXml(oGlobalSettings.CustomFooterMenuXML)

                ' Create an instance of an XmlNodeList for the FooterMenu elements.
                Dim xmlFooterNodes As XmlNodeList = xmlFooterDoc.GetElementsByTagName("FooterMenu")
                Dim intFooterMenuID As Int32 = 0
                ' Iterate through each child element for each element in the list.
                For Each xmlFooterNode As XmlNode In xmlFooterNodes

                    'Create an instance of an XMLNodeList
                    Dim xmlnodelist2 As XmlNodeList = xmlFooterNode.ChildNodes()

                    ' Create an instance of CustomFooterMenu object for this menuitem
                    Dim oFooterMenuItem As New CustomFooterMenu
                    ' Iterate through every child data element in XMLNodeList2
                    Dim xmlnode2 As XmlNode
                    For Each xmlnode2 In xmlnodelist2


                        Select Case (xmlnode2.Name).ToUpper


                            Case "MENUVISIBILITY"
                                oFooterMenuItem.FooterMenuVisibility = xmlnode2.InnerText
                            Case "MENUTEXT"
                                oFooterMenuItem.FooterMenuText = xmlnode2.InnerText
                            Case "MENUACTION"
                                oFooterMenuItem.FooterMenuAction = xmlnode2.InnerText
                            Case "MENUTARGET"
                                oFooterMenuItem.FooterMenuTarget = xmlnode2.InnerText
                            Case "MENUICON"
                                oFooterMenuItem.FooterMenuIcon = xmlnode2.InnerText
                            Case "MENUWIDTH"
                                oFooterMenuItem.FooterMenuWidth = CInt(xmlnode2.InnerText)
                        End Select

                    Next

                    ' Only items whose visibility reads "VISIBLE" in any case are numbered, so
                    ' with three items where the second is hidden the ids are lblFooter1 and
                    ' lblFooter2. An action containing "javascript:" (case-sensitive here) becomes
                    ' the div's onclick with that prefix removed; any other action becomes a link
                    ' with the given target. Any exception abandons the remaining items, keeps
                    ' what was already appended and leaves MaxFooterMenu unset.
                    If oFooterMenuItem.FooterMenuVisibility.ToUpper = "VISIBLE" Then
                        intFooterMenuID = intFooterMenuID + 1
                        oFooterMenuItem.FooterMenuID = intFooterMenuID


                        Dim ltr As WebControls.Literal = CType(Page.FindControl("ltrCustomFooterMenu"), WebControls.Literal)
                        If oFooterMenuItem.FooterMenuAction.Contains("javascript:") Then
                            ltr.Text += "<div class=""versafooterToolsContent"" id=""lblFooter" & intFooterMenuID.ToString & """ style=""display: inline-table; overflow-x: hidden; padding: 6px; width: " & CStr(oFooterMenuItem.FooterMenuWidth) & "px;"" onclick=""" & Replace(oFooterMenuItem.FooterMenuAction, "javascript:", "") & """ onmouseover=""cmdFooterLinkHover(this, 1);"" onmouseout=""cmdFooterLinkHover(this, 2);"">" & oFooterMenuItem.FooterMenuText & "</div>"
                        Else
                            ltr.Text += "<div class=""versafooterToolsContent"" id=""lblFooter" & intFooterMenuID.ToString & """ style=""display: inline-table; overflow-x: hidden; padding: 6px; width: " & CStr(oFooterMenuItem.FooterMenuWidth) & "px;"" onmouseover=""cmdFooterLinkHover(this, 1);"" onmouseout=""cmdFooterLinkHover(this, 2);""><a href=""" & oFooterMenuItem.FooterMenuAction & """ target=""" & oFooterMenuItem.FooterMenuTarget & """>" & oFooterMenuItem.FooterMenuText & "</a></div>"
                        End If

                    End If
                Next
                MaxFooterMenu = intFooterMenuID
            End If
        Catch ex As Exception
        End Try


        ' The chat block appears only when both the configuration flag and the global versaChat
        ' setting are on; CheckModule(17) chooses between the live status iframe with an open-chat
        ' click handler and a static unlicensed label.
        If blnEnableChat Then
            ' Add the chat link
            If oGlobalSettings.versaChat Then
                Dim htmlMsg As New HtmlGenericControl
                htmlMsg.TagName = "DIV"

                If objLicenseKey.CheckModule(17) Then
                    htmlMsg.InnerHtml = "<div class=""statusBarSpacer"" style=""float:right;""></div><div id=""divChatStatus"" class=""versaChatStatus"" style=""float:right; height:22px;""><iframe id=""ifmChatStatus"" name=""ifmChatStatus"" scrolling=""no"" src=""modules/versaChat/chatroomstatus.aspx"" class=""IFRAMENoBorder"" style=""position: absolute; left: 3px; top: 6px; width: 0; height: 16px;"" frameborder=""0""></iframe><div id=""divChat"" class=""statusBarText"" style=""margin: 3px 0 0 20px;"" onclick=""CmdOpenChat();"" onmouseover=""this.style.textDecoration='underline';this.style.cursor='pointer';"" onmouseout=""this.style.textDecoration='none';"">versaChat (Offline)</div></div>"
                Else
                    htmlMsg.InnerHtml = "<div class=""statusBarSpacer"" style=""float:right;""></div><div id=""divChatStatus"" class=""versaChatStatus"" style=""float:right; height:22px;""><div id=""divChat"" class=""statusBarText"" style=""margin: 3px 0 0 20px;"" onmouseover=""this.style.textDecoration='underline';this.style.cursor='pointer';"" onmouseout=""this.style.textDecoration='none';"">versaChat (Unlicensed)</div></div>"
                End If

                plcVersaChat.Controls.Add(htmlMsg)
            End If
        End If

        ' Session.Timeout is in minutes, so a 20-minute timeout gives "20".
        strSystemTimeout = CStr(Session.Timeout)

        ' Display promotional content for the unlicensed versions
        If objLicenseKey.LicenseType = "Community" Or objLicenseKey.LicenseType = "Free" Or objLicenseKey.LicenseType = "Demo" Then
            Dim htmlCSS As New HtmlLink
            htmlCSS.Attributes.Add("type", "text/css")
            htmlCSS.Attributes.Add("rel", "stylesheet")
            htmlCSS.Attributes.Add("href", "css/versaBanner.min.css")
            Page.Header.Controls.Add(htmlCSS)
            Page.ClientScript.RegisterClientScriptInclude(Me.GetType, "versaBannerScript", "scripts/versaBanner.min.js")
        End If

        Page.DataBind()
        ' Set_Queues runs last, filling lstQueue and preselecting the user's default queue; a
        ' default of 0 selects nothing.
        Set_Queues(oUserDetails.DefaultQueueID)
    End Sub

End Class
