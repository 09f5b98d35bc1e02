''' <summary>
''' Builds a small XML document when the page loads and writes its markup to the response as
''' HTML-encoded text. The document has an XML declaration and a ROOT element, holding a Level1
''' element with id and displayname attributes and an empty Level2 child inside it. GetChildren
''' walks the CouncilStructure table recursively: it selects the rows whose parent is a given ID,
''' adds each usable row through AddNode, then repeats for that row's ID. AddNode appends every
''' element directly to the document element, so depth shows only in the element name, not in
''' nesting.
''' </summary>
Public Class WebForm1
    Inherits System.Web.UI.Page
    Private strConnect As String = "Server=localhost; Database=CCS_tome_2005;uid=<user>;pwd=<password>"
    ''' <summary>
    ''' Shared by every GetChildren call at each recursion depth. SqlDataAdapter.Fill opens a closed
    ''' connection and closes it again afterwards.
    ''' </summary>
    Private objConnect As New System.Data.SqlClient.SqlConnection
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objXMLTest As System.Xml.XmlDocument
        Dim objXMLData As System.Xml.XmlDeclaration
        Dim nde As System.Xml.XmlNode
        Dim nde2 As System.Xml.XmlNode
        Dim att As System.Xml.XmlAttribute
        Dim elem As System.Xml.XmlElement
        Dim root As System.Xml.XmlElement
        Dim strStrucID As String = String.Empty
        objXMLTest = New System.Xml.XmlDocument
        ' Loading ROOT first gives the document a DocumentElement, which the declaration is then
        ' inserted before.
        objXMLTest.LoadXml("<ROOT></ROOT>")
        objXMLData = objXMLTest.CreateXmlDeclaration("1.0", Nothing, Nothing)


        ' Inserting before DocumentElement puts the declaration ahead of ROOT. Because encoding
        ' and standalone are Nothing, only version="1.0" appears.
        objXMLData = CType(objXMLTest.InsertBefore(objXMLData, objXMLTest.DocumentElement), System.Xml.XmlDeclaration)
        nde = objXMLTest.CreateNode(System.Xml.XmlNodeType.Element, "Level1", "")
        att = objXMLTest.CreateAttribute("id")
        att.Value = "01"
        ' SetAttributeNode is defined on XmlElement. Creating the node with XmlNodeType.Element is
        ' what lets this cast succeed.
        CType(nde, System.Xml.XmlElement).SetAttributeNode(att)

        att = objXMLTest.CreateAttribute("displayname")
        att.Value = "Admin"
        CType(nde, System.Xml.XmlElement).SetAttributeNode(att)

        root = objXMLTest.DocumentElement
        root.AppendChild(nde)

        elem = CType(nde, System.Xml.XmlElement)
        nde2 = objXMLTest.CreateNode(System.Xml.XmlNodeType.Element, "Level2", "")
        ' Level2 is nested inside Level1 here, unlike the elements AddNode creates.
        elem.AppendChild(nde2)

        ' HtmlEncode escapes the angle brackets, so the browser shows the XML as text.
        Response.Write("<br><br>" & Server.HtmlEncode(objXMLTest.OuterXml))

    End Sub
    Private Sub GetChildren(ByRef objXMLDoc As System.Xml.XmlDocument, ByVal strParentID As String, ByVal intLevel As Integer)
        Dim x As Integer
        Dim strSQLString As String = ""
        Dim strElement As String = ""
        Dim objDataAdapter As System.Data.SqlClient.SqlDataAdapter
        Dim objDataset As System.Data.DataSet
        strSQLString = "SELECT StrucID, StrucName FROM CouncilStructure WHERE StrucParent = @StrucParent"
        ' intLevel is passed ByVal, so each call keeps its own depth. Starting from 0, the rows
        ' found become Level1 elements and their children become Level2.
        intLevel = intLevel + 1
        strElement = "Level" & intLevel.ToString

        objDataAdapter = New System.Data.SqlClient.SqlDataAdapter(strSQLString, objConnect)
        ' If() turns Nothing into an empty string, so the parameter always has a value.
        objDataAdapter.SelectCommand.Parameters.AddWithValue("@StrucParent", If(strParentID, String.Empty))
        objDataset = New System.Data.DataSet
        objDataAdapter.Fill(objDataset, "Test")

        Response.Write("Num Rows = " & objDataset.Tables(0).Rows.Count.ToString)
        For x = 0 To objDataset.Tables(0).Rows.Count - 1


            Dim strID As String = ""
            Dim strName As String = ""

            ' StrucName is read only when StrucID is present. A row with a null ID keeps strID
            ' empty and is skipped below.
            If Not IsDBNull(objDataset.Tables(0).Rows(x).Item("StrucID")) Then
                strID = CType(objDataset.Tables(0).Rows(x).Item("StrucID"), String)
                If Not IsDBNull(objDataset.Tables(0).Rows(x).Item("StrucName")) Then
                    strName = CType(objDataset.Tables(0).Rows(x).Item("StrucName"), String)
                End If
            End If
            ' Rows whose ID is empty or "NA" in any letter case are neither added nor searched for
            ' children.
            If strID <> "" And strID.ToUpper <> "NA" Then
                AddNode(objXMLDoc, strID, strName, strElement)

                ' The walk is depth-first. It stops only when a query returns no usable rows.
                GetChildren(objXMLDoc, strID, intLevel)
            End If
        Next
        objDataset.Dispose()
        objDataset = Nothing

        objDataAdapter.Dispose()
        objDataAdapter = Nothing
        intLevel = intLevel - 1

    End Sub
    ''' <summary>
    ''' Returns the same document it was given. Callers also see the change through their own
    ''' reference.
    ''' </summary>
    Public Function AddNode(ByVal objXMLDoc As System.Xml.XmlDocument, ByVal strID As String, ByVal strName As String, ByVal strElement As String) As System.Xml.XmlDocument
        Dim nde As System.Xml.XmlNode
        Dim att As System.Xml.XmlAttribute
        Dim root As System.Xml.XmlElement

        nde = objXMLDoc.CreateNode(System.Xml.XmlNodeType.Element, strElement, "")

        att = objXMLDoc.CreateAttribute("id")
        att.Value = strID
        CType(nde, System.Xml.XmlElement).SetAttributeNode(att)

        att = objXMLDoc.CreateAttribute("displayname")
        att.Value = strName
        CType(nde, System.Xml.XmlElement).SetAttributeNode(att)

        root = objXMLDoc.DocumentElement
        ' Each new element goes under ROOT, whatever its level name.
        root.AppendChild(nde)

        Return objXMLDoc

    End Function

End Class
