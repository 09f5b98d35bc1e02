' Turns an XML menu description into HTML tables wired to vm_menuItemOver and vm_menuItemOut
' script calls. A caller sets LicenseKey, Role and either MenuXMLFile or MenuXML, then calls
' BuildMenu. BuildMenu sets demo mode from the key, loads the XML, and for each MenuData element
' reads menu-wide settings into oMenuProperties before GetChildren walks the tree recursively.
' GetChildren numbers every MenuGroup and MenuItem through the intGroupID and intListID fields,
' builds item rows with CreateItemHTML, and wraps each finished group with CreateGroupHTML before
' appending the table to strMenuHTML. BuildMenu does not reset the counters or strMenuHTML.
Imports System.Web
Imports System.Xml

Imports AlreRen.belroLor.Library.utils1

Public Class versamenu

    ''' <summary>
    ''' Reused by every BuildMenu call; Load or LoadXml replaces its content each time.
    ''' </summary>
    Private objXMLDocument As New XmlDocument
    ''' <summary>
    ''' Number of the most recent MenuGroup reached in the walk; the Nth group gets the id BaseID
    ''' &amp; "GroupN", so the root group met first is Group1.
    ''' </summary>
    Private intGroupID As Integer = 0
    ''' <summary>
    ''' Running count of MenuItem elements, giving each the id suffix ItemN; it advances for every
    ''' item, including items later hidden by a role mismatch, so rendered ids can skip numbers.
    ''' </summary>
    Private intListID As Integer = 0
    Private strLicenseKey As String = ""
    ''' <summary>
    ''' Starts True and is overwritten by BuildMenu from CheckLicenseKey; CreateItemHTML reads it to
    ''' tag submenu items.
    ''' </summary>
    Private blnDemoMode As Boolean = True
    ''' <summary>
    ''' Accumulates each completed group table in the order GetChildren closes them; BuildMenu
    ''' returns it and MenuHTML exposes it.
    ''' </summary>
    Private strMenuHTML As String = ""
    Private strMenuXML As String = ""
    Private strMenuXMLFile As String = ""
    Private strRole As String = ""
    ''' <summary>
    ''' Menu-wide settings of the MenuData element being walked; CreateGroupHTML and CreateItemHTML
    ''' read it and may write a default BaseID back into it.
    ''' </summary>
    Private oMenuProperties As New MenuProperies
    Property LicenseKey() As String
        Get
            LicenseKey = strLicenseKey
        End Get
        Set(ByVal Value As String)
            strLicenseKey = Value
        End Set
    End Property
    ReadOnly Property MenuHTML() As String
        Get
            Return strMenuHTML
        End Get
    End Property
    ReadOnly Property DemoMode() As Boolean
        Get
            Return blnDemoMode
        End Get
    End Property
    Property MenuXML() As String
        Get
            MenuXML = strMenuXML
        End Get
        Set(ByVal Value As String)
            strMenuXML = Value
        End Set
    End Property
    Property MenuXMLFile() As String
        Get
            Return strMenuXMLFile
        End Get
        Set(ByVal Value As String)
            strMenuXMLFile = Value
        End Set
    End Property
    Property Role() As String
        Get
            Return strRole
        End Get
        Set(ByVal Value As String)
            strRole = Value
        End Set
    End Property
    ''' <summary>
    ''' A key passes only if, after SimpleEncryptDecrypt with arguments 15 and 2, it is 25
    ''' characters long, holds FLIC in any case at characters 12 to 15, and ends with four digits
    ''' equal to CalcCheckSum of the first 21 characters.
    ''' </summary>
    Private Function CheckLicenseKey(ByVal strLicenseKey As String) As Boolean
        'returns true if no proper key was supplied
        Dim blnValidKey As Boolean = False

        Try
            If strLicenseKey <> "" Then
                Dim oversaMenuUtils As New belroLor.Library.utils1
                strLicenseKey = oversaMenuUtils.SimpleEncryptDecrypt(strLicenseKey, 15, 2)
                If strLicenseKey.Length = 25 Then
                    Dim intDemoChksum As Integer
                    Dim strDemoKey As String = Mid(strLicenseKey, 12, 4)
                    Dim strEKey As String = Mid(strLicenseKey, 22, 4)
                    intDemoChksum = oversaMenuUtils.CalcCheckSum(Mid(strLicenseKey, 1, Len(strLicenseKey) - 4))
                    ' AndAlso keeps CInt from running on a non-numeric tail; the inner And still
                    ' evaluates both comparisons.
                    If IsNumeric(strEKey) AndAlso (CInt(strEKey) = intDemoChksum And strDemoKey.ToUpper = "FLIC") Then
                        blnValidKey = True
                    End If
                End If
                oversaMenuUtils = Nothing
            End If
        Catch ex As Exception
            ' Any exception from the library calls or the conversion counts as an invalid key, so
            ' the menu falls back to demo mode instead of failing.
            blnValidKey = False
        End Try

        ' The result is inverted so it can be stored directly as blnDemoMode: a valid key yields
        ' False.
        If blnValidKey Then Return False

        Return True

    End Function
    ''' <summary>
    ''' Produces the menu HTML; errors from loading or parsing the XML are not caught here and reach
    ''' the caller.
    ''' </summary>
    Public Function BuildMenu() As String
        Dim objXMLNode As Xml.XmlNode

        ' Demo mode is recomputed on every call from the current LicenseKey, before any item text
        ' is built.
        blnDemoMode = CheckLicenseKey(strLicenseKey)

        ' A non-blank MenuXMLFile takes precedence over MenuXML; Load treats the value as a path
        ' or URL, while LoadXml treats it as the markup itself.
        If strMenuXMLFile <> "" Then
            objXMLDocument.Load(strMenuXMLFile)
        Else
            objXMLDocument.LoadXml(strMenuXML)
        End If

        ' Matching is by element name anywhere in the document, so several MenuData elements each
        ' produce their own tables, appended one after another.
        Dim oMenuNodeList As XmlNodeList = objXMLDocument.GetElementsByTagName("MenuData")
        For Each objXMLNode In oMenuNodeList
            ' Each MenuData replaces the shared settings before its walk, but the group and item
            ' counters keep running, so a second MenuData continues numbering where the first
            ' stopped.
            oMenuProperties = GetMenuAttributes(objXMLNode)
            GetChildren(objXMLNode, 1, "")
        Next


        Return strMenuHTML

    End Function
    ''' <summary>
    ''' Walks parentNode's children recursively and returns the item HTML gathered at this level, or
    ''' an empty string once a MenuGroup child has been closed and moved into strMenuHTML. Groups
    ''' are handled in two phases around the recursion: on entry the group is counted and numbered,
    ''' and on exit its collected rows are wrapped in a table. An item is rendered before its own
    ''' submenu is walked, which lets CreateItemHTML predict the submenu's group number.
    ''' </summary>
    Private Function GetChildren(ByVal parentNode As XmlNode, ByVal intType As Integer, ByVal strHTML As String) As String
        Dim childNode As XmlNode
        Dim thisNodeList As XmlNodeList
        Dim blnHasChildren As Boolean

        Dim strNodeName As String = ""
        Dim strNodeValue As String = ""
        Dim strNodeAttributes As String = ""
        Dim intNodeType As Integer = 0
        Dim intCurrentID As Integer = 0
        ' Number of the group whose children this call walks, taken before nested groups
        ' are counted.
        Dim intOwnGroupID As Integer = intGroupID
        ' Static locals keep their values across the recursive calls on an instance. intDepth
        ' rises on entering a MenuGroup and falls on leaving it, so it equals the count of
        ' enclosing groups, which is 1 for root items.
        Static intMyParentID As Integer
        Static intMyListID As Integer
        Static intDepth As Integer
        blnHasChildren = False

        thisNodeList = parentNode.ChildNodes
        For Each childNode In thisNodeList
            strNodeName = childNode.Name
            strNodeValue = childNode.InnerText
            Select Case strNodeName
                Case "MenuGroup"
                    intDepth += 1
                    intNodeType = 1
                    intGroupID += 1
                    intCurrentID = intGroupID
                    strHTML = ""
                    intMyParentID = intCurrentID - 1
                    intMyListID = intListID
                Case "MenuItem"
                    intNodeType = 2
                    intListID += 1
                    ' Any child node counts, not only a MenuGroup, so the item gets a submenu
                    ' target and expand icon.
                    If childNode.ChildNodes.Count > 0 Then
                        blnHasChildren = True
                    Else
                        blnHasChildren = False
                    End If
                    Dim oMenuItemProperties As New MenuItemProperies
                    oMenuItemProperties = GetItemAttributes(childNode)
                    ' Items are tagged with their containing group, not with intGroupID. For
                    ' example, in Group1 whose first item opened Group2, the second item is still
                    ' tagged Group1 even though intGroupID is now 2.
                    strHTML = strHTML & CreateItemHTML(intDepth, intOwnGroupID, intListID, oMenuItemProperties, blnHasChildren)
                Case Else
                    intNodeType = 0
            End Select

            ' Every node with children is walked, whatever its name; for an item this renders its
            ' submenu group into strMenuHTML and returns an empty string.
            If childNode.ChildNodes.Count > 0 Then
                strHTML = strHTML & GetChildren(childNode, intNodeType, "")
            End If

            Select Case strNodeName
                Case "MenuGroup"
                    intDepth -= 1
                    ' The group's opening tag is prepended only now, after all its rows exist.
                    strHTML = CreateGroupHTML(intCurrentID, intMyParentID, intMyListID) & strHTML
                    ' A menubar root table was opened with a <tr>, so it is closed with a
                    ' full-width filler cell and </tr>; every other group has one row per item.
                    If oMenuProperties.MenuType = 1 And intCurrentID = 1 Then
                        strHTML = strHTML & "<td width=""100%"" class=""MenubarItem""></td></tr></table>"
                    Else
                        strHTML = strHTML & "</table>"
                    End If
                    ' Tables are appended as groups close, so a submenu's table comes before its
                    ' parent's. With Group1 holding an item that opens Group2, strMenuHTML gets
                    ' Group2 first, then Group1.
                    strMenuHTML = strMenuHTML & strHTML
                    strHTML = ""
                Case "MenuItem"

            End Select
        Next
        Return strHTML
    End Function

    ''' <summary>
    ''' Builds only the opening &lt;table&gt; tag for group intCurrentGroupID; GetChildren supplies
    ''' the rows and the closing tag.
    ''' </summary>
    Public Function CreateGroupHTML(ByVal intCurrentGroupID As Integer, _
                                    ByVal intParentGroupID As Integer, _
                                    ByVal intParentItemID As Integer) As String
        Dim strBaseID As String = ""
        Dim strStyle As String = ""
        Dim strParentPosition As String = ""
        Dim intSingleItemIndex As Integer = 100

        ' The z-index is 100 plus the group number, so Group3 gets 103 and stacks above
        ' lower-numbered groups.
        intSingleItemIndex += intCurrentGroupID

        ' A missing BaseID defaults to MB1_ and is stored back into oMenuProperties, so every
        ' later id in the walk uses the same prefix.
        If oMenuProperties.BaseID = "" Then
            oMenuProperties.BaseID = "MB1_"
            strBaseID = oMenuProperties.BaseID
        Else
            strBaseID = oMenuProperties.BaseID
        End If

        ' Only the root group stays in normal flow; every other group starts hidden and absolutely
        ' positioned at 0,0.
        If intCurrentGroupID > 1 Then
            strStyle = "style=""position:absolute;visibility:hidden;z-index:" & intSingleItemIndex.ToString() & ";left:0px;top:0px;"""
        Else
            strStyle = ""
        End If

        Dim strMenuHTML As String = ""
        ' A menubar root table opens a row so that its items become side-by-side cells. Other root
        ' tables use class Menubar, and nested groups use class MenuList.
        If oMenuProperties.MenuType = 1 And intCurrentGroupID = 1 Then
            strMenuHTML = "<table width=""100%"" class=""Menubar"" cellspacing=""1"" id=""" & strBaseID & "Group" & intCurrentGroupID.ToString() & """ cellpadding=""0"" border=""0""><tr>"
        Else
            If intCurrentGroupID = 1 Then
                strMenuHTML = "<table id=""" & strBaseID & "Group" & intCurrentGroupID.ToString() & """ border=""0"" cellspacing=""2"" cellpadding=""4"" class=""Menubar"" " & strStyle & " " & strParentPosition & ">"
            Else
                strMenuHTML = "<table id=""" & strBaseID & "Group" & intCurrentGroupID.ToString() & """ border=""0"" cellspacing=""2"" cellpadding=""4"" class=""MenuList"" " & strStyle & " " & strParentPosition & ">"
            End If
        End If

        Return strMenuHTML
    End Function
    ''' <summary>
    ''' Returns the markup for one item, or an empty string when the item's Role list leaves out the
    ''' control's Role. intDepth is the count of enclosing groups, intParentID is the group holding
    ''' the item, and intListID is the item's own number; the submenu name is taken from the
    ''' instance's intGroupID.
    ''' </summary>
    Public Function CreateItemHTML(ByVal intDepth As Integer, _
                                   ByVal intParentID As Integer, _
                                   ByVal intListID As Integer, _
                                   ByVal oMenuItemProperties As MenuItemProperies, _
                                   ByVal blnHasChildren As Boolean) As String
        Dim blnRoleMatch As Boolean
        Dim strBaseID As String = ""
        Dim strMenuItemHTML As String = ""
        Dim strClass As String = ""
        Dim strOnmouseover As String = ""
        Dim strOnmouseout As String = ""
        Dim strOnclick As String = ""
        Dim strLeftIcon As String = ""
        Dim strRightIcon As String = ""

        Dim strCssPosition As String = ""

        '!!!!!! INITIALIZE VARIABLES FROM PLUGIN PROPERTIES !!!!!!!!!!!!!

        If oMenuProperties.BaseID = "" Then
            oMenuProperties.BaseID = "MB1_"
            strBaseID = oMenuProperties.BaseID
        Else
            strBaseID = oMenuProperties.BaseID
        End If

        ' Only items inside submenus are tagged, and the tag is added to Text before any wrapping.
        If blnDemoMode And intDepth > 1 Then oMenuItemProperties.Text = oMenuItemProperties.Text & " ( Demo )"


        ' rd is passed to vm_menuItemOver for submenu items and for sidebar root items; menubar
        ' root items pass bl.
        Dim strButtonPosition As String = "rd"
        If oMenuProperties.MenuType = 1 And intDepth = 1 Then
            strButtonPosition = "bl"
        End If

        Dim strParentName As String = "null"
        If blnHasChildren Then
            ' The submenu is taken to be the next group number, because the item's own
            ' MenuGroup child is numbered right after the last group counted so far. For
            ' example, the first item with a submenu in Group1 opens Group2.
            strParentName = "'" & strBaseID & "Group" & (intGroupID + 1).ToString() & "'"
            If oMenuProperties.ExpandIcon <> "" Then
                strRightIcon = "<div><img class=""ExpandIcon"" src=""" & oMenuProperties.ImageBaseURL & oMenuProperties.ExpandIcon & """ /></div>"
            End If
        End If

        'create onclick string
        If oMenuItemProperties.OnClick <> "" Then
            ' The item's OnClick text goes into a double-quoted attribute exactly as read from the
            ' XML; items without one get a handler that returns false.
            strOnclick = "onclick=""" & oMenuItemProperties.OnClick & """"
        Else
            strOnclick = "onclick=""return false;"""
        End If

        ' Mouse-over passes, in order, the item id, the containing group id built from the
        ' upper-cased BaseID, the submenu group id or null, the depth, and the position code.
        strOnmouseover = "onmouseover=""vm_menuItemOver('" & strBaseID & "Item" & intListID.ToString() & "', '" & strBaseID.ToUpper() & "Group" & intParentID.ToString() & "', " & strParentName & ", " & intDepth.ToString() & ", '" & strButtonPosition & "')"""
        strOnmouseout = "onmouseout=""vm_menuItemOut('" & strBaseID & "Item" & intListID.ToString() & "')"""
        ' With EnableRootOnclick on a menubar, the open call moves to onclick with the bl
        ' position, and mouse-over passes an empty position; the item's own OnClick is replaced.
        If oMenuProperties.MenuType = 1 And intDepth = 1 Then
            If oMenuProperties.EnableRootOnclick = True Then
                strOnmouseover = "onmouseover=""vm_menuItemOver('" & strBaseID & "Item" & intListID.ToString() & "', '" & strBaseID.ToUpper() & "Group" & intParentID.ToString() & "', " & strParentName & ", " & intDepth.ToString() & ", '')"""
                strOnclick = "onclick=""vm_menuItemOver('" & strBaseID & "Item" & intListID.ToString() & "', '" & strBaseID.ToUpper() & "Group" & intParentID.ToString() & "', " & strParentName & ", " & intDepth.ToString() & ", '" & strButtonPosition & "')"""
            End If
        End If

        If oMenuItemProperties.Enabled Then
            strClass = "MenuItem"
        Else
            strClass = "MenuItemDisabled"
        End If

        If oMenuItemProperties.Width <> "" Then strCssPosition = "width=""" & oMenuItemProperties.Width & """"

        ' Left icons apply to sidebar items at every depth and to menubar items below the root,
        ' using the item's LeftIcon or else DefaultLeftIcon. Menubar root text is left unwrapped.
        If oMenuProperties.LeftIconsEnabled Then
            If (oMenuProperties.MenuType = 1 And intDepth > 1) Or oMenuProperties.MenuType = 2 Then
                oMenuItemProperties.Text = "<div class=""LeftIconItemAdjust"">" & oMenuItemProperties.Text & "</div>"
                If oMenuItemProperties.LeftIcon <> "" Then
                    strLeftIcon = "<img class=""LeftIcon"" border=""0"" hspace=""0"" vspace=""0"" src=""" & oMenuProperties.ImageBaseURL & oMenuItemProperties.LeftIcon & """ />"
                Else
                    strLeftIcon = "<img class=""LeftIcon"" border=""0"" hspace=""0"" vspace=""0"" src=""" & oMenuProperties.ImageBaseURL & oMenuProperties.DefaultLeftIcon & """ />"
                End If
            End If
        Else
            oMenuItemProperties.Text = "<div>" & oMenuItemProperties.Text & "</div>"
        End If

        ' A separator replaces the text with a 1-pixel-high image whose width comes from the
        ' item's Width, or 100% when none is set. The width is then cleared so the cell gets none,
        ' and the class and left icon are dropped; an expand icon still remains.
        If oMenuItemProperties.Separator = True Then
            If strCssPosition = "" Then strCssPosition = "width=""100%"""
            strClass = ""
            strLeftIcon = ""
            oMenuItemProperties.Text = "<div class=""MenuItemSepDiv""><img class=""MenuItemSep"" height=""1"" " & strCssPosition & " src=""" & oMenuProperties.ImageBaseURL & oMenuProperties.SeparatorImage & """ /></div>"
            strCssPosition = ""
        End If

        ' Role is a comma-separated list, compared trimmed and case-insensitively, so Role="Admin,
        ' Editor" matches a control Role of admin. An item without a Role is shown to everyone. A
        ' hidden item has still used up its ItemN number, and GetChildren still walks its
        ' children.
        blnRoleMatch = True
        If oMenuItemProperties.Role <> "" Then
            blnRoleMatch = False
            Dim arryItemRoles() As String
            arryItemRoles = Split(oMenuItemProperties.Role, ",")
            For intIndex As Integer = 0 To UBound(arryItemRoles)
                If arryItemRoles(intIndex).Trim().ToUpper() = Role.ToUpper() Then
                    blnRoleMatch = True
                    Exit For
                End If
            Next
        End If


        ' Menubar root items are bare cells in the root row, carrying only the text with no width,
        ' class or icons; all other items are full rows.
        If blnRoleMatch Then
            If oMenuProperties.MenuType = 1 And intDepth = 1 Then
                strMenuItemHTML = "<td class=""MenubarItem"" id=""" & strBaseID & "Item" & intListID.ToString() & """ " & strOnmouseover & " " & strOnmouseout & " onmousemove=""return false;"" ondblclick=""return false;"" " & strOnclick & ">" & oMenuItemProperties.Text & "</td>"
            Else
                strMenuItemHTML = "<tr><td id=""" & strBaseID & "Item" & intListID.ToString() & """ " & strCssPosition & " class=""" & strClass & """ " & strOnmouseover & " " & strOnmouseout & " onmousemove=""return false;"" ondblclick=""return false;"" " & strOnclick & ">" & strLeftIcon & oMenuItemProperties.Text & strRightIcon & "</td></tr>"
            End If
        End If
        Return strMenuItemHTML
    End Function

    ''' <summary>
    ''' Copies known attributes into a new MenuItemProperies and ignores unknown ones; names must
    ''' match exactly, including case. InnerXml returns values still entity-escaped, so Text
    ''' containing &amp;amp; reaches the HTML as &amp;amp;.
    ''' </summary>
    Public Function GetItemAttributes(ByVal node As XmlNode) As MenuItemProperies

        Dim objAttribute As XmlAttribute
        Dim objXMLAttributeList As XmlAttributeCollection
        Dim oItemProperties As New MenuItemProperies

        objXMLAttributeList = node.Attributes
        For Each objAttribute In objXMLAttributeList
            If 0 = String.Compare(objAttribute.Name, "Text") Then oItemProperties.Text = objAttribute.InnerXml
            If 0 = String.Compare(objAttribute.Name, "Link") Then oItemProperties.Link = objAttribute.InnerXml
            If 0 = String.Compare(objAttribute.Name, "Target") Then oItemProperties.Target = objAttribute.InnerXml
            If 0 = String.Compare(objAttribute.Name, "OnClick") Then oItemProperties.OnClick = objAttribute.InnerXml
            If 0 = String.Compare(objAttribute.Name, "Role") Then oItemProperties.Role = objAttribute.InnerXml
            ' Only true, in any case, counts: a value such as yes or 1 sets the flag False, while
            ' a missing attribute keeps the default.
            If 0 = String.Compare(objAttribute.Name, "Enabled") Then
                If objAttribute.InnerXml.ToUpper() = "TRUE" Then
                    oItemProperties.Enabled = True
                Else
                    oItemProperties.Enabled = False
                End If
            End If
            If 0 = String.Compare(objAttribute.Name, "Separator") Then
                If objAttribute.InnerXml.ToUpper() = "TRUE" Then
                    oItemProperties.Separator = True
                Else
                    oItemProperties.Separator = False
                End If
            End If
            If 0 = String.Compare(objAttribute.Name, "LeftIcon") Then oItemProperties.LeftIcon = objAttribute.InnerXml
            If 0 = String.Compare(objAttribute.Name, "Width") Then oItemProperties.Width = objAttribute.InnerXml

        Next
        Return oItemProperties
    End Function
    ''' <summary>
    ''' Reads the attributes of a MenuData element into a new MenuProperies, using the same
    ''' exact-name matching as GetItemAttributes. The local variable hides the field and is returned
    ''' for BuildMenu to store.
    ''' </summary>
    Public Function GetMenuAttributes(ByVal node As XmlNode) As MenuProperies

        Dim objAttribute As XmlAttribute
        Dim objXMLAttributeList As XmlAttributeCollection
        Dim oMenuProperties As New MenuProperies

        objXMLAttributeList = node.Attributes
        For Each objAttribute In objXMLAttributeList
            ' An unrecognised MenuType becomes 1, but a missing one leaves the default 0, which
            ' matches no menubar or sidebar branch: groups then render as vertical tables and left
            ' icons are never added.
            If 0 = String.Compare(objAttribute.Name, "MenuType") Then
                Select Case objAttribute.InnerXml.ToUpper()
                    Case "MENUBAR"
                        oMenuProperties.MenuType = 1
                    Case "SIDEBAR"
                        oMenuProperties.MenuType = 2
                    Case Else
                        oMenuProperties.MenuType = 1
                End Select
            End If
            If 0 = String.Compare(objAttribute.Name, "BaseID") Then oMenuProperties.BaseID = objAttribute.InnerXml
            If 0 = String.Compare(objAttribute.Name, "EnableRootOnclick") Then
                If objAttribute.InnerXml.ToUpper() = "TRUE" Then
                    oMenuProperties.EnableRootOnclick = True
                Else
                    oMenuProperties.EnableRootOnclick = False
                End If
            End If

            If 0 = String.Compare(objAttribute.Name, "EnableLeftIcons") Then
                If objAttribute.InnerXml.ToUpper() = "TRUE" Then
                    oMenuProperties.LeftIconsEnabled = True
                Else
                    oMenuProperties.LeftIconsEnabled = False
                End If
            End If

            If 0 = String.Compare(objAttribute.Name, "DefaultLeftIcon") Then oMenuProperties.DefaultLeftIcon = objAttribute.InnerXml
            If 0 = String.Compare(objAttribute.Name, "ExpandIcon") Then oMenuProperties.ExpandIcon = objAttribute.InnerXml
            If 0 = String.Compare(objAttribute.Name, "ImageBaseURL") Then oMenuProperties.ImageBaseURL = objAttribute.InnerXml
            If 0 = String.Compare(objAttribute.Name, "SeparatorImage") Then oMenuProperties.SeparatorImage = objAttribute.InnerXml
        Next
        Return oMenuProperties
    End Function

    ''' <summary>
    ''' Per-item settings filled by GetItemAttributes and changed in place by CreateItemHTML, which
    ''' rewrites Text while building the markup.
    ''' </summary>
    Public Class MenuItemProperies
        Property Link() As String
            Get
                Return strLink
            End Get
            Set(ByVal Value As String)
                strLink = Value
            End Set
        End Property
        Property Target() As String
            Get
                Return strTarget
            End Get
            Set(ByVal Value As String)
                strTarget = Value
            End Set
        End Property
        Property OnClick() As String
            Get
                Return strOnClick
            End Get
            Set(ByVal Value As String)
                strOnClick = Value
            End Set
        End Property
        Property Text() As String
            Get
                Return strText
            End Get
            Set(ByVal Value As String)
                strText = Value
            End Set
        End Property
        Property Width() As String
            Get
                Return strWidth
            End Get
            Set(ByVal Value As String)
                strWidth = Value
            End Set
        End Property
        Property Role() As String
            Get
                Return strRole
            End Get
            Set(ByVal Value As String)
                strRole = Value
            End Set
        End Property

        Property Enabled() As Boolean
            Get
                Return blnEnabled
            End Get
            Set(ByVal Value As Boolean)
                blnEnabled = Value
            End Set
        End Property
        Property Separator() As Boolean
            Get
                Return blnSeparator
            End Get
            Set(ByVal Value As Boolean)
                blnSeparator = Value
            End Set
        End Property
        Property LeftIcon() As String
            Get
                Return strLeftIcon
            End Get
            Set(ByVal Value As String)
                strLeftIcon = Value
            End Set
        End Property

        Private strText As String = ""
        Private strWidth As String = ""
        Private strLink As String = ""
        Private strTarget As String = ""
        Private strLeftIcon As String = ""
        Private strOnClick As String = ""
        Private strRole As String = ""
        ''' <summary>
        ''' Items are enabled and are not separators unless their attributes say otherwise.
        ''' </summary>
        Private blnEnabled As Boolean = True
        Private blnSeparator As Boolean = False
    End Class
    ''' <summary>
    ''' Menu-wide settings from one MenuData element; MenuType 1 means menubar and 2 means sidebar.
    ''' </summary>
    Public Class MenuProperies
        Property MenuType() As Integer
            Get
                Return intMenuType
            End Get
            Set(ByVal Value As Integer)
                intMenuType = Value
            End Set
        End Property
        Property BaseID() As String
            Get
                Return strBaseID
            End Get
            Set(ByVal Value As String)
                strBaseID = Value
            End Set
        End Property
        Property EnableRootOnclick() As Boolean
            Get
                Return blnEnableRootOnclick
            End Get
            Set(ByVal Value As Boolean)
                blnEnableRootOnclick = Value
            End Set
        End Property
        Property LeftIconsEnabled() As Boolean
            Get
                Return blnLeftIconsEnabled
            End Get
            Set(ByVal Value As Boolean)
                blnLeftIconsEnabled = Value
            End Set
        End Property
        Property DefaultLeftIcon() As String
            Get
                Return strDefaultLeftIcon
            End Get
            Set(ByVal Value As String)
                strDefaultLeftIcon = Value
            End Set
        End Property
        Property ExpandIcon() As String
            Get
                Return strExpandIcon
            End Get
            Set(ByVal Value As String)
                strExpandIcon = Value
            End Set
        End Property
        Property ImageBaseURL() As String
            Get
                Return strImageBaseURL
            End Get
            Set(ByVal Value As String)
                strImageBaseURL = Value
            End Set
        End Property
        Property SeparatorImage() As String
            Get
                Return strSeparatorImage
            End Get
            Set(ByVal Value As String)
                strSeparatorImage = Value
            End Set
        End Property

        Private intMenuType As Integer = 0
        Private strBaseID As String = ""
        Private blnEnableRootOnclick As Boolean = False
        Private blnLeftIconsEnabled As Boolean = False
        Private strDefaultLeftIcon As String = ""
        Private strExpandIcon As String = ""
        Private strImageBaseURL As String = ""
        Private strSeparatorImage As String = ""
    End Class
End Class
