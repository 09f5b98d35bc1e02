' Builds the navigation menu for a signed-in user and returns it as a NavbarMenu from a Web API
' GET action. DisplayNavbar validates the security token, reads MenuItem elements from navbar.xml
' in document order, and turns each into one or more menu items. Placeholder texts expand into
' database-driven queue and board entries, or into buttons read from a custom button bar XML. For
' the custom bar, GetButtons walks the XML and calls GetButtonProperties, which fills the shared
' oCustomBarCollection that DisplayNavbar then reads.
Imports System.Web.Http
Imports AlreRen.belroLor.Library.AppConfiguration
Imports System.Xml
Imports AlreRen.belroLor.Library

Namespace Controllers

''' <summary>
''' Each request builds a fresh menu; its only state between helper calls is the button collection
''' filled during the custom bar expansion.
''' </summary>
Public Class NavbarController
    Inherits ApiController

    ''' <summary>
    ''' Read when the controller is created and used both for the token check and for the menu
    ''' queries.
    ''' </summary>
    Private strConnect As String = ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Supplies the custom button bar XML and the system label names that replace [SYSLABELn]
    ''' tokens in menu text.
    ''' </summary>
    Dim oGlobalSettings As New GlobalSettings

#Region "variables declarations"

    ''' <summary>
    ''' Filled by GetButtonProperties in document order and read by DisplayNavbar with 1-based
    ''' indexes, as Visual Basic collections require.
    ''' </summary>
    Private oCustomBarCollection As New Microsoft.VisualBasic.Collection

#End Region

    ''' <summary>
    ''' Returns Ok with an empty menu when the token is empty or fails the check, so callers get a
    ''' menu object rather than an error status.
    ''' </summary>
    <ActionName("DisplayNavbar")> _
    <HttpGet()> _
    Public Function DisplayNavbar(ByVal SecurityToken As String) As IHttpActionResult
        Dim strSQL As String = String.Empty
        Dim oNavbar As New NavbarMenu
        Dim oMenuItem As NavbarMenu.NavbarMenuItem

        Try

            Dim oDb = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

            'Security
            Dim intUserID As Integer = -1
            ' Stays 0 unless the token check succeeds, so the Home entry always has a numeric
            ' queue argument.
            Dim intDefaultQueueID As Integer = 0

            If SecurityToken <> "" Then
                Dim oSecurityCheck As New SecurityCheck
                oSecurityCheck.ConnectionString = strConnect
                If oSecurityCheck.CheckSecurityToken(SecurityToken) Then
                    intUserID = oSecurityCheck.UserID
                    intDefaultQueueID = oSecurityCheck.UserDetails.DefaultQueueID
                End If
            End If

            ' -1 means no validated user; in that case no XML or database work happens at all.
            If intUserID <> -1 Then

                ' Build Menu
                Dim oXmlDoc As New XmlDocument()
                ' The menu layout file sits in the application root; a missing or malformed file
                ' throws and is handled by the catch below.
                oXmlDoc.Load(System.Web.Hosting.HostingEnvironment.MapPath("~/navbar.xml"))

                Dim xmlNodeList As XmlNodeList
                ' Matches MenuItem elements at any depth, in document order, so items nested in a
                ' SubMenu element come out in the same flat sequence as top-level ones.
                xmlNodeList = oXmlDoc.GetElementsByTagName("MenuItem")

                ' Every plain MenuItem must carry text, image, width, height, onclick, url and
                ' target attributes; a missing one yields Nothing, the InnerText call throws, and
                ' the build stops at that point.
                For Each node As XmlNode In xmlNodeList

                    ' [HOME] becomes a Home entry that opens the user's default queue.
                    If String.Compare(node.Attributes("text").InnerText, "[HOME]") = 0 Then
                        oMenuItem = New NavbarMenu.NavbarMenuItem
                        oMenuItem.MenuText = "Home"
                        ' With a default queue of 5 this gives "cmdUpdateQueue(5);".
                        oMenuItem.MenuClick = "cmdUpdateQueue(" & intDefaultQueueID & ");"
                        oMenuItem.MenuImage = node.Attributes("image").InnerText
                        oMenuItem.Width = node.Attributes("width").InnerText
                        oMenuItem.Height = node.Attributes("height").InnerText
                        ' An item whose parent element is SubMenu is flagged as a submenu entry
                        ' and takes its size from that parent; the same check follows every item
                        ' built below.
                        If String.Compare(node.ParentNode.Name, "SubMenu") = 0 Then
                            oMenuItem.SubMenu = True
                            oMenuItem.SubMenuWidth = node.ParentNode.Attributes("width").InnerText
                            oMenuItem.SubMenuHeight = node.ParentNode.Attributes("height").InnerText
                        End If
                        oNavbar.NavbarData.Add(oMenuItem)
                    ElseIf String.Compare(node.Attributes("text").InnerText, "[MYQUEUELIST]") = 0 Then
                        ' Lists only active queues (QueueStatus = 1) the user is a member of,
                        ' sorted by name; one menu item is added per row.
                        strSQL = "SELECT tbl_Queues.QueueID, tbl_Queues.QueueName FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_Queues.QueueID = tbl_QueueUsers.QueueID " &
                                    "WHERE tbl_QueueUsers.UserID = " & intUserID.ToString & " AND tbl_Queues.QueueStatus = 1  ORDER BY tbl_Queues.QueueName "
                        Dim rdData As SqlClient.SqlDataReader = CType(oDb.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
                        Try
                            Do While rdData.Read()
                                oMenuItem = New NavbarMenu.NavbarMenuItem
                                oMenuItem.MenuText = XMLSafe(rdData("QueueName"))
                                oMenuItem.MenuClick = "cmdUpdateQueue(" & CInt(rdData("QueueID")).ToString & ");"
                                If String.Compare(node.ParentNode.Name, "SubMenu") = 0 Then
                                    oMenuItem.SubMenu = True
                                    oMenuItem.SubMenuWidth = node.ParentNode.Attributes("width").InnerText
                                    oMenuItem.SubMenuHeight = node.ParentNode.Attributes("height").InnerText
                                End If
                                oNavbar.NavbarData.Add(oMenuItem)
                            Loop
                        Finally
                            ' Closing in Finally releases the reader even if a row fails to
                            ' convert.
                            rdData.Close()
                        End Try
                        rdData = Nothing
                    ElseIf String.Compare(node.Attributes("text").InnerText, "[VERSABOARDMENU]") = 0 Then
                        ' DISTINCT keeps a board listed once even when several of the user's
                        ' queues link to it.
                        strSQL = "SELECT DISTINCT tbl_versaBoard.versaBoardID, BoardName FROM tbl_versaBoard INNER JOIN tbl_versaBoardQueues ON tbl_versaBoardQueues.versaBoardID = tbl_versaBoard.versaBoardID " &
                                    "INNER JOIN tbl_QueueUsers ON tbl_QueueUsers.QueueID = tbl_versaBoardQueues.QueueID AND tbl_QueueUsers.UserID = " & intUserID.ToString &
                                    " WHERE tbl_versaBoard.Status = 1  ORDER BY BoardName"
                        Dim blnListed As Boolean = False
                        Dim rdData As SqlClient.SqlDataReader = CType(oDb.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
                        Try
                            Do While rdData.Read()
                                ' Records that at least one board was found, so the generic
                                ' fallback entry below is skipped.
                                blnListed = True
                                oMenuItem = New NavbarMenu.NavbarMenuItem
                                If Not IsDBNull(rdData("BoardName")) Then
                                    oMenuItem.MenuText = XMLSafe(rdData("BoardName"))
                                Else
                                    ' A board without a name is labelled by its ID, for example
                                    ' "versaBoard - 12".
                                    oMenuItem.MenuText = "versaBoard - " & rdData("versaBoardID")
                                End If
                                oMenuItem.MenuClick = "cmdVersaBoard(" & CInt(rdData("versaBoardID")).ToString & ");"
                                If String.Compare(node.ParentNode.Name, "SubMenu") = 0 Then
                                    oMenuItem.SubMenu = True
                                    oMenuItem.SubMenuWidth = node.ParentNode.Attributes("width").InnerText
                                    oMenuItem.SubMenuHeight = node.ParentNode.Attributes("height").InnerText
                                End If
                                oNavbar.NavbarData.Add(oMenuItem)
                            Loop
                        Finally
                            rdData.Close()
                        End Try
                        rdData = Nothing
                        ' With no boards for this user a single generic entry is added, calling
                        ' cmdVersaBoard with no argument.
                        If Not blnListed = True Then
                            oMenuItem = New NavbarMenu.NavbarMenuItem
                            oMenuItem.MenuText = "versaBoard"
                            oMenuItem.MenuClick = "cmdVersaBoard();"
                            If String.Compare(node.ParentNode.Name, "SubMenu") = 0 Then
                                oMenuItem.SubMenu = True
                                oMenuItem.SubMenuWidth = node.ParentNode.Attributes("width").InnerText
                                oMenuItem.SubMenuHeight = node.ParentNode.Attributes("height").InnerText
                            End If
                            oNavbar.NavbarData.Add(oMenuItem)
                        End If
                    ElseIf String.Compare(node.Attributes("text").InnerText, "[CUSTOMBARMENU]") = 0 Then
                        Dim oCustomBarXML As New XmlDocument()
                        ' A non-empty setting wins over the CustomButtonBar.xml file in the
                        ' application root.
                        If oGlobalSettings.CustomButtonBarXML <> "" Then
                            oCustomBarXML.LoadXml(oGlobalSettings.CustomButtonBarXML)
                        Else
                            oCustomBarXML.Load(System.Web.Hosting.HostingEnvironment.MapPath("~/CustomButtonBar.xml"))
                        End If
                        ' Fills oCustomBarCollection, which the loop below reads.
                        GetButtons(oCustomBarXML.ChildNodes, 0)
                        For i = 1 To oCustomBarCollection.Count
                            Dim myButton As CustomButton = oCustomBarCollection(i)
                            ' Buttons without text are skipped.
                            If myButton.ButtonText <> "" Then
                                oMenuItem = New NavbarMenu.NavbarMenuItem
                                oMenuItem.MenuImage = myButton.ImageURL
                                oMenuItem.MenuText = XMLSafe(myButton.ButtonText)
                                ' A command takes precedence over a URL; a URL with no target
                                ' opens in "_blank".
                                If myButton.ButtonCommand <> "" Then
                                    oMenuItem.MenuClick = myButton.ButtonCommand
                                ElseIf myButton.ButtonURL <> "" Then
                                    oMenuItem.NavURL = myButton.ButtonURL
                                    If myButton.ButtonTarget <> "" Then
                                        oMenuItem.NavTarget = myButton.ButtonTarget
                                    Else
                                        oMenuItem.NavTarget = "_blank"
                                    End If
                                End If
                                If String.Compare(node.ParentNode.Name, "SubMenu") = 0 Then
                                    oMenuItem.SubMenu = True
                                    oMenuItem.SubMenuWidth = node.ParentNode.Attributes("width").InnerText
                                    oMenuItem.SubMenuHeight = node.ParentNode.Attributes("height").InnerText
                                End If
                                oNavbar.NavbarData.Add(oMenuItem)
                            End If
                        Next
                    Else

                        oMenuItem = New NavbarMenu.NavbarMenuItem
                        ' The text is escaped before the [SYSLABEL8] check, so the check compares
                        ' against the escaped form.
                        oMenuItem.MenuText = XMLSafe(node.Attributes("text").InnerText)
                        If String.Compare(oMenuItem.MenuText, "[SYSLABEL8]") = 0 Then
                            ' Only an exact "[SYSLABEL8]" text gets the suffix; after the label
                            ' loop it reads, for example, "Tickets|Queues" if label 8 is named
                            ' "Tickets".
                            oMenuItem.MenuText = oMenuItem.MenuText & "|Queues"
                        End If
                        oMenuItem.MenuImage = node.Attributes("image").InnerText
                        oMenuItem.Width = node.Attributes("width").InnerText
                        oMenuItem.Height = node.Attributes("height").InnerText
                        ' onclick takes precedence over url; a url with an empty target opens in
                        ' "_blank".
                        If node.Attributes("onclick").InnerText <> "" Then
                            oMenuItem.MenuClick = node.Attributes("onclick").InnerText
                        ElseIf node.Attributes("url").InnerText <> "" Then
                            oMenuItem.NavURL = node.Attributes("url").InnerText
                            If node.Attributes("target").InnerText <> "" Then
                                oMenuItem.NavTarget = node.Attributes("target").InnerText
                            Else
                                oMenuItem.NavTarget = "_blank"
                            End If
                        End If

                        For Each strItem In oGlobalSettings.SysLabels.Keys
                            ' A key such as "SysLabel8" gives 8 and the token "[SYSLABEL8]"; a key
                            ' that does not reduce to a number makes CInt throw.
                            Dim intSysLabelID As Integer = CInt(Replace(strItem, "SysLabel", ""))
                            Dim strName As String = XMLSafe(oGlobalSettings.SysLabels.Item(strItem))
                            Dim strLabelCheck As String = "[SYSLABEL" & intSysLabelID.ToString & "]"
                            ' Replaces only the first occurrence of each token, matching
                            ' case-insensitively; the label name is escaped first.
                            oMenuItem.MenuText = Replace(oMenuItem.MenuText, strLabelCheck, strName, 1, , CompareMethod.Text)
                        Next

                        If String.Compare(node.ParentNode.Name, "SubMenu") = 0 Then
                            oMenuItem.SubMenu = True
                            oMenuItem.SubMenuWidth = node.ParentNode.Attributes("width").InnerText
                            oMenuItem.SubMenuHeight = node.ParentNode.Attributes("height").InnerText
                        End If
                        oNavbar.NavbarData.Add(oMenuItem)
                    End If

                Next


            End If

            If oNavbar Is Nothing Then
                Return NotFound()
            End If

        Catch ex As Exception
            ' The message is set and the method still returns Ok, carrying any items added before
            ' the failure.
            oNavbar.SystemMessage = "<span class=""comp1"">An error occurred with ""DisplayNavbar"".<br /></span>"

        End Try
        Return Ok(oNavbar)
    End Function

    ' Retrieves all buttons in a config file
    Sub GetButtons(ByVal objNodeList As XmlNodeList, ByVal intLevel As Integer)
        ' Enumerates all buttons in the config file
        For Each currentNode As XmlNode In objNodeList

            ' A CustomButton node is read as one button and its children are not searched further;
            ' any other node with children is recursed into, so buttons are found at any depth in
            ' document order.
            If currentNode.Name = "CustomButton" Then
                ' Creates an instance of the Custom Button class
                Call GetButtonProperties(currentNode.ChildNodes)
            Else
                ' If there are child nodes then recurse through the tree
                If currentNode.HasChildNodes Then
                    intLevel = intLevel + 1
                    Call GetButtons(currentNode.ChildNodes, intLevel)
                End If
            End If

        Next

    End Sub

    ' Retrieves the properties for each button and adds to a collection
    Sub GetButtonProperties(ByVal objNodeList As XmlNodeList)

        'Create new custom toolbar button object
        Dim newCustomButton As CustomButton = New CustomButton

        ' When a property element repeats inside one button, the last one wins; absent elements
        ' leave the CustomButton values as created.
        For Each ButtonNode As XmlNode In objNodeList
            ' Store the values of each button in the grid in the collection

            If ButtonNode.Name = "ButtonText" Then
                ' InnerText returns the content with entity references such as &amp; already
                ' resolved, so it is escaped only once when the menu is built.
                newCustomButton.ButtonText = ButtonNode.InnerText
            End If

            If ButtonNode.Name = "ImageURL" Then
                ' InnerXml, unlike the InnerText used for ButtonText, keeps entity references
                ' escaped, so a URL containing &amp; stays that way.
                newCustomButton.ImageURL = ButtonNode.InnerXml
            End If

            If ButtonNode.Name = "ImageMouseOver" Then
                newCustomButton.ImageMouseOver = ButtonNode.InnerXml
            End If

            If ButtonNode.Name = "ButtonURL" Then
                newCustomButton.ButtonURL = ButtonNode.InnerXml
            End If

            If ButtonNode.Name = "ButtonTarget" Then
                newCustomButton.ButtonTarget = ButtonNode.InnerXml
            End If

            If ButtonNode.Name = "ButtonFeatures" Then
                newCustomButton.ButtonFeatures = ButtonNode.InnerXml
            End If

            If ButtonNode.Name = "ButtonCommand" Then
                newCustomButton.ButtonCommand = ButtonNode.InnerXml
            End If

        Next

        ' Add new button to collection
        oCustomBarCollection.Add(newCustomButton)

    End Sub

    ''' <summary>
    ''' Escapes &amp; first so the entities added by the later replacements are not escaped again:
    ''' "A&lt;B &amp; C" becomes "A&amp;lt;B &amp;amp; C".
    ''' </summary>
    Function XMLSafe(ByVal strIn As Object) As String

        XMLSafe = Replace(strIn, "&", "&amp;")
        XMLSafe = Replace(XMLSafe, ">", "&gt;")
        XMLSafe = Replace(XMLSafe, "<", "&lt;")

    End Function

End Class

End Namespace
