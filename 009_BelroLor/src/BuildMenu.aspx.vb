Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Public Class BuildMenu
    Inherits Page

    ' These values created in GetChildNodes function, defined here.
    Dim intMenuBarItems As Integer
    Dim intNumItems As Integer
    Dim intGroupID As Integer
    Dim objHTMLTableMenubar As New HtmlTable
    Dim objHTMLTableRowMenubar As New HtmlTableRow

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

    ' ___________________________________________________________PAGE LOAD EVENTS

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here

#Region "Create List of Links"
        ' Create a list of links from the XMLNODE and put them in a panel

        Dim strMenuFile As String
        Dim strFullFilePath As String = Request.PhysicalPath
        strMenuFile = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(strFullFilePath), "menus", "menu1.xml")

        Dim doc As XmlDocument = New XmlDocument()
        Dim node As XmlNode

        doc.Load(strMenuFile)

        ' Initialize values
        intMenuBarItems = 0
        intNumItems = 0
        intGroupID = 1

        ' Create a new Menubar
        objHTMLTableMenubar = NewMenubar(intGroupID)

        Trace.Write(GetChildNodes(doc.ChildNodes, 0, False))

        Trace.Write("<br><br>Num Items = " & intNumItems.ToString)

        FinalizeMenubar(objHTMLTableRowMenubar)

        objHTMLTableMenubar.Rows.Add(objHTMLTableRowMenubar)
        plcMenubar.Controls.Add(objHTMLTableMenubar)
#End Region

        Me.Page.DataBind()

    End Sub

    ' THIS FUNCTION CREATES A NEW HTML TABLE FOR A NEW MENUBAR
    Function NewMenubar(ByVal intGroupID As Integer) As HtmlTable
        Dim objHTMLTableMenubar As New HtmlTable

        ' Set some defaults...
        objHTMLTableMenubar.Width = "100%"
        objHTMLTableMenubar.Attributes.Add("class", "Menubar")
        objHTMLTableMenubar.CellSpacing = 1
        objHTMLTableMenubar.CellPadding = 0
        objHTMLTableMenubar.Border = 0

        ' Set some Expressions!
        objHTMLTableMenubar.Attributes.Add("onmouseout", "if (document.readyState == 'complete') aspnm_groupMsOut('MB1_Group" & intGroupID.ToString & "', null, null, 0);")

        ' Add an ID (unique) to the Menubar object
        objHTMLTableMenubar.ID = "MB1_Group" & intGroupID.ToString

        objHTMLTableMenubar.Attributes.Add("style", "z-index:999;")

        ' SET A RETURN VALUE

        Return objHTMLTableMenubar

    End Function

    ' THIS FUNCTION ADDS A NEW ITEM TO THE MENUBAR PASSED
    Function AddMenubarItem(ByVal objHTMLTableRow As HtmlTableRow, ByVal strLabel As String, ByVal intItemID As Integer, ByVal intParentGroup As Integer, ByVal intChildGroup As Integer) As HtmlTableRow
        Dim objHTMLTableCell As New HtmlTableCell

        objHTMLTableCell.Attributes.Add("class", "MenubarItem")

        ' Create Mouse Hover Event
        objHTMLTableCell.Attributes.Add("onmouseover", "ShowMB(this, 'MB1_item_" & intItemID.ToString & "', 'MB1_Group" & intChildGroup.ToString & "');")
        objHTMLTableCell.Attributes.Add("onmouseout", "HideMB(this, 'MB1_item_" & intItemID.ToString & "', 'MB1_Group" & intParentGroup.ToString & "', 'MB1_Group" & intChildGroup.ToString & "');")
        objHTMLTableCell.Attributes.Add("onmousemove", "return false;")
        objHTMLTableCell.Attributes.Add("ondblclick", "return false;")

        ' Add an ID to the object (unique identifier)
        objHTMLTableCell.ID = "MB1_item_" & intItemID.ToString

        ' Add the table cell label (contents)
        objHTMLTableCell.InnerHtml = strLabel

        ' Add it as the last cell in the row
        objHTMLTableRow.Cells.Add(objHTMLTableCell)

        ' Return our Menubar HTML table object
        Return objHTMLTableRow

    End Function

    Function FinalizeMenubar(ByVal objHTMLTableRow As HtmlTableRow) As HtmlTableRow
        ' FINALIZES OUR MENUBAR BY APPLYING THE REQ'D TOP-LEVEL MENU ITEM
        Dim objHTMLTableCell As New HtmlTableCell

        objHTMLTableCell.Attributes.Add("class", "MenubarItem")
        objHTMLTableCell.Width = "100%"

        ' Add it as the last cell in the row
        objHTMLTableRow.Cells.Add(objHTMLTableCell)

        Return objHTMLTableRow

    End Function

    ' THIS FUNCTION CREATES A NEW HTML TABLE (DIV)
    Function NewMenuList(ByVal intGroupID As Integer, ByVal intParentItemID As Integer, ByVal intParentGroupID As Integer) As HtmlTable
        Dim objHTMLTableMenuList As New HtmlTable

        ' OK, WE'RE IN BUSINESS... LET'S GET CRACKING AND ASSIGN THE DEFAULT MENU LIST ATTRIBUTES...
        ' =========================================================================================
        ' Set default class
        objHTMLTableMenuList.Attributes.Add("class", "MenuList")

        ' Set the rest of the table's default options
        objHTMLTableMenuList.CellSpacing = 1
        objHTMLTableMenuList.CellPadding = 0
        objHTMLTableMenuList.Border = 0

        ' Set some Expressions!
        objHTMLTableMenuList.Attributes.Add("onmouseover", "aspnm_groupMsOver('MB1_Group" & intGroupID.ToString & "')")
        objHTMLTableMenuList.Attributes.Add("onmouseout", "if (document.readyState == 'complete') aspnm_groupMsOut('MB1_Group" & intGroupID.ToString & "', 'MB1_item_" & intParentItemID.ToString & "', 'MB1_Group" & intParentGroupID.ToString & "', 0, null);")

        objHTMLTableMenuList.ID = "MB1_Group" & intGroupID.ToString
        objHTMLTableMenuList.Attributes.Add("style", "z-index:999;position:absolute;visibility:hidden;left:0px;top:0px;")

        ' DONE BUILDING OUR NEW MENU LIST
        Return objHTMLTableMenuList

    End Function

    ' This function creates a new LI item, given the Label, Left Icon, and Left Icon Roll-over images
    Function AddMenuListItem(ByVal strLabel As String, ByVal strLeftIcon As String, ByVal strLeftIconOver As String, ByVal intItemID As Integer) As HtmlTable
        Dim objHtmlTable As New HtmlTable

        ' Get a copy of these...will need these later.
        Dim strRawLeftIcon As String = strLeftIcon


        ' If we don't have an icon then we need to apply these values as is...
        If strLeftIcon = "" Then
            strLeftIcon = "null"
        Else
            strLeftIcon = "'" & strLeftIcon & "'"
        End If

        If strLeftIconOver = "" Then
            strLeftIconOver = "null"
        Else
            strLeftIconOver = "'" & strLeftIconOver & "'"
        End If

        objHtmlTable.Attributes.Add("class", "MenuItem")

        ' Assign an ID
        objHtmlTable.ID = "MB1_item_" & intItemID.ToString

        ' Assign cell paddings and border values
        objHtmlTable.CellPadding = 0
        objHtmlTable.CellSpacing = 0
        objHtmlTable.Border = 0
        objHtmlTable.Width = "100%"
        objHtmlTable.Height = "100%"

        ' Create Mouse Hover Event
        objHtmlTable.Attributes.Add("onmouseover", "if (document.readyState == 'complete') aspnm_updateCell('MB1_item_" & intItemID.ToString & "', 'MenuItemOver', 'MB1_icon_" & intItemID.ToString & "', " & strLeftIconOver & ", null, '', 'over');")
        objHtmlTable.Attributes.Add("onmouseout", "if (document.readyState == 'complete') aspnm_updateCell('MB1_item_" & intItemID.ToString & "', 'MenuItem', 'MB1_icon_" & intItemID.ToString & "', " & strLeftIcon & ", null, '', 'out');")
        objHtmlTable.Attributes.Add("onmousedown", "")
        objHtmlTable.Attributes.Add("onmouseup", "")
        objHtmlTable.Attributes.Add("ondblclick", "return false;")
        objHtmlTable.Attributes.Add("onclick", "")

        ' Create a new row...
        Dim objHtmlTableRow As New HtmlTableRow

        ' Create a cell for the icon
        Dim objHtmlTableCellImage As New HtmlTableCell

        objHtmlTableCellImage.Attributes.Add("style", "padding:0")
        objHtmlTableCellImage.Width = "20"

        ' Our ICON
        If strRawLeftIcon <> "" Then
            ' The icon...

            Dim objHtmlImageIcon As New HtmlImage

            objHtmlImageIcon.ID = "MB1_icon_" & intItemID.ToString
            objHtmlImageIcon.Src = strRawLeftIcon
            objHtmlImageIcon.Border = 0

            objHtmlTableCellImage.Controls.Add(objHtmlImageIcon)

        End If

        ' OK, add the ICON cell to the HTML, accounting for whether or not it exists...
        objHtmlTableRow.Cells.Add(objHtmlTableCellImage)

        ' OK, Cell #2, the label...
        Dim objHtmlTableCellLabel As New HtmlTableCell
        objHtmlTableCellLabel.InnerHtml = strLabel
        objHtmlTableRow.Cells.Add(objHtmlTableCellLabel)


        ' Cell #3 splacer
        Dim objHtmlTableCellSplacer As New HtmlTableCell
        objHtmlTableCellSplacer.Attributes.Add("style", "padding:0")
        objHtmlTableCellSplacer.Width = "15"
        objHtmlTableCellSplacer.Align = "right"

        objHtmlTableRow.Cells.Add(objHtmlTableCellSplacer)

        ' OK, add the row to the table...
        objHtmlTable.Rows.Add(objHtmlTableRow)

        ' Return the li HTML, table
        Return objHtmlTable


    End Function

    Function GetChildNodes(ByVal objNodeList As XmlNodeList, ByVal intLevel As Integer, ByVal blnNewMenuList As Boolean) As String

        ' ************************************************************
        ' THIS SUB CREATES OUR LIST BASED ON THE XML FILE PROVIDED
        ' ************************************************************

        ' DECLARE OUR VARIABLES
        Dim objNode As XmlNode

        Dim strLabel As String
        Dim strLeftIcon As String
        Dim strLeftIconOver As String
        Dim blnMenuItem As Boolean
        Dim blnNewMenuGroup As Boolean
        Dim intParentGroupID As Integer

        ' temporary storage variable...
        Dim retString As String

        Dim objHtmlTable As New HtmlTable
        Dim objHtmlTableRow As New HtmlTableRow
        Dim objHtmlTableCell As New HtmlTableCell

        ' INITIALize SOME VALUES
        retString = ""
        blnNewMenuGroup = False
        intParentGroupID = intGroupID
        ' OK, CHECK TO SEE IF THIS IS A NEW LIST, AND IF IT IS, CREATE A BRAND NEW LIST.
        If blnNewMenuList = True Then
            ' There is a new list to be added to the system
            objHtmlTable = NewMenuList(intGroupID, intNumItems, intParentGroupID)
        End If

        ' *****************************************************************************
        ' ADD OUR OWN NEW TABLE OR LIST OBJECT TO THE HTML TO SERVE AS A CONTAINER FOR
        ' THIS NEW COLLECTION (LIST) OF ITEMS.
        ' *****************************************************************************
        If intGroupID > 1 Then
            If objHtmlTable.ID <> "" Then
                objHtmlTableRow.Cells.Add(objHtmlTableCell)
                objHtmlTable.Rows.Add(objHtmlTableRow)
                plcMenuLists.Controls.Add(objHtmlTable)
            End If
        End If


        For Each objNode In objNodeList

            blnMenuItem = False
            blnNewMenuGroup = False
            strLabel = ""
            strLeftIcon = ""
            strLeftIconOver = ""

            ' ******************************************************
            ' GET THE TAG-SPECIFIC PROPERTIES HERE
            ' ------------------------------------------------------
            ' LOOP THROUGH AND MAKE SURE WE ONLY USE CSS CLASS FOR
            ' CSS CLASS ITEMS LESS THAN TOP LEVEL MENU BAR.
            ' ******************************************************

            ' GET ATTRIBUTES...
            Dim attrs As XmlAttributeCollection = objNode.Attributes


            '['''''''''''''''''' PROCESS ATTRIBUTES HERE ''''''''''''''''''
            ' Loop through each of the attributes for the tag.

            ' loop through and make sure we properly  create our MENUBAR ITEM...
            Dim a As XmlAttribute
            If Not attrs Is Nothing Then
                For Each a In attrs

                    ' ************************************************************************
                    ' THESE ARE ALL REQ'D VALUES WHICH WILL BE REQ'D IN EACH OF THE MENU ITEMS
                    ' ************************************************************************

                    ' Is this a Menu BAR item?
                    If (0 = String.Compare(a.Name, "CssClass")) Then

                        If (a.InnerXml.ToString = "TopMenuItem") Then
                            blnMenuItem = True

                            ' ADD ONTO THE NUMBER OF MENUBAR ITEMS
                            intMenuBarItems += 1
                        End If

                    End If

                    ' ASSIGN ALL REQ'D VALUES HERE
                    If (0 = String.Compare(a.Name, "Label")) Then
                        strLabel = a.InnerXml.ToString()
                    End If

                    If (0 = String.Compare(a.Name, "LeftIcon")) Then
                        strLeftIcon = a.InnerXml.ToString()
                        strLeftIcon = "images/menus/" & strLeftIcon
                    End If
                    If (0 = String.Compare(a.Name, "LeftIconOver")) Then
                        strLeftIconOver = a.InnerXml.ToString()
                        strLeftIconOver = "images/menus/" & strLeftIconOver
                    End If

                Next
            End If



            ' INCREMENT NUMBER OF MENU LIST ITEMS...
            If objNode.Name = "MenuItem" Then
                intNumItems += 1
            End If

            ' SET AN IDENTIFIER IF WE ARE SENDING THE NEXT ITERATION A NEW MENU GROUP...
            If objNode.Name = "MenuGroup" Then
                blnNewMenuGroup = True
            End If

            retString = retString & intLevel.ToString & " - " & objNode.NodeType & " - " & objNode.Name & "<br>"
            ' *************************************
            ' OUTPUT HTML RESULTS HERE
            ' =====================================


            If blnMenuItem = True Then
                ' DON'T USE STANDARD RESPONSE OBJECT HERE.  USE FUNCTION CALL BELOW...
                intGroupID += 1

                ' CREATE OUR MENUBAR ITEM...
                AddMenubarItem(objHTMLTableRowMenubar, strLabel, intNumItems, intParentGroupID, intGroupID)

            Else
                ' NOT A MENU ITEM...

                If objNode.Name.ToUpper = "MENUITEM" Then
                    ' ADD THE LI TO THE LIST...
                    objHtmlTableCell.Controls.Add(AddMenuListItem(strLabel, strLeftIcon, strLeftIconOver, intNumItems))

                    Trace.Write("Added List Item<br>")

                End If

            End If

            ' ********************************************************************************
            ' ******************** CALL THE FUNCTION RECURSIVELY... **************************
            ' THE ABOVE CODE IS REQ'D BEFORE CALLING ANY RECURSIVE LOOPING CODE.
            ' --------------------------------------------------------------------------------
            ' If this node has children then call this function to process them (recursively)
            ' ********************************************************************************

            If objNode.HasChildNodes Then
                intLevel += 1
                retString += GetChildNodes(objNode.ChildNodes, intLevel, blnNewMenuGroup)
                intLevel -= 1
            End If

        Next

        ' *******************************************
        ' RETURN THE RETSTRING TO THE CALLING FUNCTION.
        ' ===========================================
        Return retString

    End Function

End Class
