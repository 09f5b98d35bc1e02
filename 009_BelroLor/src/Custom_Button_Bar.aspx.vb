' Builds a bar of up to seven buttons from XML, taken from a settings string when it is set and
' otherwise from CustomButtonBar.xml beside the page. Page_Load hands the parsed document to
' GetButtons, which walks it depth-first and passes each CustomButton element to
' GetButtonProperties. GetButtonProperties turns that element into a CustomButton object and
' appends it to oCollection. Page_Load then copies the collection, in order, onto the numbered
' controls imgCBn, ltCBn and ltCBCommandn. GetButtons must finish before that loop, because the
' loop only reads what the collection already holds.
Imports System.Xml
Public Class Custom_Button_Bar
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents ltCBCommand1 As System.Web.UI.WebControls.Literal
    Protected WithEvents ltCBCommand2 As System.Web.UI.WebControls.Literal
    Protected WithEvents ltCBCommand3 As System.Web.UI.WebControls.Literal
    Protected WithEvents ltCBCommand4 As System.Web.UI.WebControls.Literal
    Protected WithEvents ltCBCommand5 As System.Web.UI.WebControls.Literal
    Protected WithEvents ltCBCommand6 As System.Web.UI.WebControls.Literal
    Protected WithEvents ltCBCommand7 As System.Web.UI.WebControls.Literal

    ''' <summary>
    ''' VB Collection indexed from 1, filled in document order by GetButtonProperties and read by
    ''' the loop in Page_Load; a new page instance gets an empty one on each request.
    ''' </summary>
    Dim oCollection As New Collection
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load
        Dim strFyle As String
        Dim objCustomButtonBarXML As XmlDocument
        Dim intProperty As Integer
        Dim oCustombutton As New CustomButton
        Dim imgButton As New System.Web.UI.WebControls.Image
        Dim ltrButtonText As New System.Web.UI.WebControls.Literal
        Dim ltrButtonCommand As New System.Web.UI.WebControls.Literal

        strFyle = Request.PhysicalPath
        objCustomButtonBarXML = New XmlDocument
        ' With no resolver, parsing fetches no external DTDs or entities, so both the string and
        ' the file must be self-contained.
        objCustomButtonBarXML.XmlResolver = Nothing

        If oGlobalSettings.CustomButtonBarXML <> "" Then
            objCustomButtonBarXML.LoadXml(oGlobalSettings.CustomButtonBarXML)
        Else
            ' CustomButtonBar.xml in the page's folder: "C:\site\Custom_Button_Bar.aspx"
            ' gives "C:\site\CustomButtonBar.xml".
            strFyle = IO.Path.Combine(IO.Path.GetDirectoryName(strFyle), "CustomButtonBar.xml")
            objCustomButtonBarXML.Load(strFyle)
        End If

        ' Starts from the document's child nodes, so CustomButton elements are found at any depth
        ' below the root.
        GetButtons(objCustomButtonBarXML.ChildNodes, 0)

        ' Every image starts hidden, so numbered slots beyond the number of configured buttons
        ' stay hidden.
        imgCB1.Visible = False
        imgCB2.Visible = False
        imgCB3.Visible = False
        imgCB4.Visible = False
        imgCB5.Visible = False
        imgCB6.Visible = False
        imgCB7.Visible = False

        ' The collection's 1-based index doubles as the control number: item 1 fills imgCB1, ltCB1
        ' and ltCBCommand1.
        For intProperty = 1 To oCollection.Count
            oCustombutton = oCollection.Item(intProperty)

            imgButton = FindControl("imgCB" & intProperty.ToString)
            Dim ltrText As System.Web.UI.WebControls.Literal = FindControl("ltCB" & intProperty.ToString)
            ltrButtonCommand = FindControl("ltCBCommand" & intProperty.ToString)
            ' Stops at the first number that lacks any of the three controls, so with eight
            ' buttons and seven control sets the eighth is not shown.
            If imgButton Is Nothing OrElse ltrText Is Nothing OrElse ltrButtonCommand Is Nothing Then Exit For

            ' Unset string properties are Nothing, which VB's = "" treats as empty, so a button
            ' without an ImageURL element keeps its image hidden.
            If oCustombutton.ImageURL = "" Then
                imgButton.Visible = False
            Else
                imgButton.Visible = True
                imgButton.ImageUrl = oCustombutton.ImageURL
                imgButton.AlternateText = oCustombutton.ImageMouseOver
            End If

            ltrText.Text = oCustombutton.ButtonText

            ' An explicit ButtonCommand wins over ButtonURL; with neither set, the command literal
            ' keeps its markup text.
            If oCustombutton.ButtonCommand <> "" Then
                ltrButtonCommand.Text = oCustombutton.ButtonCommand
            Else
                If oCustombutton.ButtonURL <> "" Then
                    ltrButtonCommand.Text = "window.open('" & oCustombutton.ButtonURL & "'"
                    If oCustombutton.ButtonTarget <> "" Then
                        ltrButtonCommand.Text = ltrButtonCommand.Text & ", '" & oCustombutton.ButtonTarget & "'"
                    End If
                    If oCustombutton.ButtonFeatures <> "" Then
                        ltrButtonCommand.Text = ltrButtonCommand.Text & ", '" & oCustombutton.ButtonFeatures & "'"
                    End If
                    ltrButtonCommand.Text = ltrButtonCommand.Text & ")"
                End If
            End If
        Next

        If oGlobalSettings.ShowCustomButtonBar = False Then
            ' Adds an onload handler that calls the client-side cmdToggle() function when the
            ' settings say the bar is not shown.
            pgBody.Attributes.Add("onload", "cmdToggle();")
        End If

        ' Runs after every control is filled, so binding expressions in the markup see the final
        ' values.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Depth-first and in document order; elements other than CustomButton are only searched for
    ''' nested buttons, while a CustomButton's own children are read only as properties.
    ''' </summary>
    Sub GetButtons(ByVal objNodeList As XmlNodeList, ByVal intLevel As Integer)
        For Each objNode As XmlNode In objNodeList
            If objNode.Name = "CustomButton" Then
                GetButtonProperties(objNode.ChildNodes)
            Else
                If objNode.HasChildNodes = True Then
                    intLevel = intLevel + 1
                    GetButtons(objNode.ChildNodes, intLevel)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads only the element's direct children. Unknown names are ignored, a repeated name keeps
    ''' its last value, and a button is added even when it has no recognised children.
    ''' </summary>
    Sub GetButtonProperties(ByVal objNodeList As XmlNodeList)
        Dim oCustomButton As New CustomButton
        For Each objNode As XmlNode In objNodeList
            ' InnerXml keeps markup and escapes, so "A &amp; B" stays as written and shows as "A &
            ' B" in the page.
            If objNode.Name = "ButtonText" Then oCustomButton.ButtonText = objNode.InnerXml
            If objNode.Name = "ImageURL" Then oCustomButton.ImageURL = objNode.InnerXml
            If objNode.Name = "ImageMouseOver" Then oCustomButton.ImageMouseOver = objNode.InnerXml
            If objNode.Name = "ButtonURL" Then oCustomButton.ButtonURL = objNode.InnerXml
            If objNode.Name = "ButtonTarget" Then oCustomButton.ButtonTarget = objNode.InnerXml
            If objNode.Name = "ButtonFeatures" Then oCustomButton.ButtonFeatures = objNode.InnerXml
            If objNode.Name = "ButtonCommand" Then oCustomButton.ButtonCommand = objNode.InnerXml
        Next
        oCollection.Add(oCustomButton)
    End Sub
End Class

''' <summary>
''' Plain value holder for one button. Each property reads and writes one backing field with no
''' checks.
''' </summary>
Public Class CustomButton
    Private _intButtonID As Integer
    Private _strButtonText As String
    Private _strImageURL As String
    Private _strImageMouseOver As String
    Private _strButtonURL As String
    Private _strButtonTarget As String
    Private _strButtonFeatures As String
    Private _strButtonCommand As String

    Public Property ButtonID() As Integer
        Get
            Return _intButtonID
        End Get
        Set(ByVal value As Integer)
            _intButtonID = value
        End Set
    End Property

    Public Property ButtonText() As String
        Get
            Return _strButtonText
        End Get
        Set(ByVal value As String)
            _strButtonText = value
        End Set
    End Property

    Public Property ImageURL() As String
        Get
            Return _strImageURL
        End Get
        Set(ByVal value As String)
            _strImageURL = value
        End Set
    End Property

    Public Property ImageMouseOver() As String
        Get
            Return _strImageMouseOver
        End Get
        Set(ByVal value As String)
            _strImageMouseOver = value
        End Set
    End Property

    Public Property ButtonURL() As String
        Get
            Return _strButtonURL
        End Get
        Set(ByVal value As String)
            _strButtonURL = value
        End Set
    End Property

    Public Property ButtonTarget() As String
        Get
            Return _strButtonTarget
        End Get
        Set(ByVal value As String)
            _strButtonTarget = value
        End Set
    End Property

    Public Property ButtonFeatures() As String
        Get
            Return _strButtonFeatures
        End Get
        Set(ByVal value As String)
            _strButtonFeatures = value
        End Set
    End Property

    Public Property ButtonCommand() As String
        Get
            Return _strButtonCommand
        End Get
        Set(ByVal value As String)
            _strButtonCommand = value
        End Set
    End Property
End Class
