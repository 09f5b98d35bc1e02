' Shows one knowledge-base article and records the reader's rating of it. On the first request,
' Page_Load reads the configuration and loads the article named by the kbaid query value through
' oKnowledgeBase. In public-access-only mode it redirects away from non-public articles. It then
' reads footer settings from kbsettings.xml, builds the applies-to list, hides unpublished
' sections and fills the related-article and attachment grids. The article id is kept in the kbaid
' hidden field, so a postback can send the chosen rating to SetFeedback without reloading the
' article. CheckAttachment runs per DataGrid item and picks an icon from each attachment's file
' extension.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml

Public Class kbview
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
    Private strKBTitle As String
    ''' <summary>
    ''' Get_Settings fills this field and the next three string fields from kbsettings.xml, and they
    ''' stay Nothing when the file or the matching element is missing.
    ''' </summary>
    Private strTitle As String
    Private strProvidedBy As String
    Private strProvidedByEmail As String
    Private strPoweredBy As String
    Private strPoweredByURL As String
    Private strImagePath As String = ""
    ''' <summary>
    ''' Page_Load sets the connection string, base URL, article id and region on this object before
    ''' GetKnowledgeBaseArticle fills the article fields read below.
    ''' </summary>
    Public oKnowledgeBase As New KnowledgeBase
    ''' <summary>
    ''' A value of 1 turns on public-access-only mode and every other value means 0. The mode drives
    ''' both the redirect in Page_Load and the extra filter in Show_AdditionalResources.
    ''' </summary>
    Private intPAOnly As Integer = 0
    Private strConnectionString As String = ""

    ''' <summary>
    ''' This is read once per page instance, when the field initializer runs, and is passed as the
    ''' article's Region before loading.
    ''' </summary>
    Private intRegionID As Integer = CInt(System.Configuration.ConfigurationManager.AppSettings("Region"))

    Public Property KBTitle() As String
        Get
            Return strKBTitle
        End Get
        Set(Value As String)
            strKBTitle = Value
        End Set
    End Property
    Public Property ProvidedBy() As String
        Get
            Return strProvidedBy
        End Get
        Set(Value As String)
            strProvidedBy = Value
        End Set
    End Property
    Public Property ProvidedByEmail() As String
        Get
            Return strProvidedByEmail
        End Get
        Set(Value As String)
            strProvidedByEmail = Value
        End Set
    End Property
    Public Property PoweredBy() As String
        Get
            Return strPoweredBy
        End Get
        Set(Value As String)
            strPoweredBy = Value
        End Set
    End Property
    Public Property PoweredByURL() As String
        Get
            Return strPoweredByURL
        End Get
        Set(Value As String)
            strPoweredByURL = Value
        End Set
    End Property
    ''' <summary>
    ''' CheckAttachment puts this value directly in front of an icon file name, so it must end with
    ''' its own separator, e.g. "images/" gives "images/pdf1.gif".
    ''' </summary>
    Public Property ImagePath() As String
        Get
            Return strImagePath
        End Get
        Set(ByVal Value As String)
            strImagePath = Value
        End Set
    End Property


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Settings As System.Configuration.ConnectionStringSettingsCollection = System.Web.Configuration.WebConfigurationManager.ConnectionStrings

        ' The ConnectionStrings indexer returns Nothing for an unknown name, so a missing KBDSN
        ' entry makes this line throw.
        strConnectionString = Settings.Item("KBDSN").ConnectionString

        Dim intArticleID As Integer = 0
        Dim intFeedback As Integer = 0

        Dim arrGroups As New Text.StringBuilder
        oKnowledgeBase.ConnectionString = strConnectionString
        oKnowledgeBase.KBBaseURL = System.Configuration.ConfigurationManager.AppSettings("KBBaseURL")
        strKBTitle = System.Configuration.ConfigurationManager.AppSettings("KBTitle")
        Title = strKBTitle
        ' Only a numeric setting is used, and it is then reduced to 1 or 0, e.g. "1" gives 1, "2"
        ' gives 0, and "yes" leaves the default 0.
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("KBPublicAccessOnly")) Then
            intPAOnly = CInt(System.Configuration.ConfigurationManager.AppSettings("KBPublicAccessOnly"))
            If intPAOnly <> 1 Then
                intPAOnly = 0
            End If
        End If
        ImagePath = System.Configuration.ConfigurationManager.AppSettings("KBImagePath")

        ' The first request renders the article, and any postback is treated as the vote
        ' submission.
        If Not Page.IsPostBack Then
            divVote.Visible = True
            divVoteComplete.Visible = False
            ' Without a numeric kbaid nothing is loaded or bound, and the page keeps its markup
            ' defaults.
            If IsNumeric(Request.QueryString("kbaid")) Then
                intArticleID = CInt(Request.QueryString("kbaid"))
                oKnowledgeBase.ArticleID = intArticleID
                oKnowledgeBase.Region = intRegionID
                oKnowledgeBase.GetKnowledgeBaseArticle()
                ' Response.Redirect with one argument ends the response, so nothing after it runs
                ' for a blocked article.
                If intPAOnly = 1 Then
                    If oKnowledgeBase.EnablePublicAccess = False Then
                        'check to see if a public customer user is trying to view an internal article
                        'if so, redirect him/her to blank 'not authorized' page
                        Response.Redirect("kbblank.aspx")
                    End If
                End If
                Get_Settings()


                ' Each non-empty group becomes one list item, and empty ones are skipped, e.g.
                ' groups 1 and 3 set to "Web" and "SQL" give "<li>Web</li><li>SQL</li>".
                If oKnowledgeBase.ArticleGroup1 <> "" Then
                    arrGroups.Append("<li>" & oKnowledgeBase.ArticleGroup1 & "</li>")
                End If

                If oKnowledgeBase.ArticleGroup2 <> "" Then
                    arrGroups.Append("<li>" & oKnowledgeBase.ArticleGroup2 & "</li>")
                End If

                If oKnowledgeBase.ArticleGroup3 <> "" Then
                    arrGroups.Append("<li>" & oKnowledgeBase.ArticleGroup3 & "</li>")
                End If

                If oKnowledgeBase.ArticleGroup4 <> "" Then
                    arrGroups.Append("<li>" & oKnowledgeBase.ArticleGroup4 & "</li>")
                End If

                If oKnowledgeBase.ArticleGroup5 <> "" Then
                    arrGroups.Append("<li>" & oKnowledgeBase.ArticleGroup5 & "</li>")
                End If

                ' A section is only ever hidden here. A published section keeps whatever
                ' visibility the markup gives it.
                If oKnowledgeBase.PublishSection1 = False Then
                    divSection1.Visible = False
                End If
                If oKnowledgeBase.PublishSection2 = False Then
                    divSection2.Visible = False
                End If
                If oKnowledgeBase.PublishSection3 = False Then
                    divSection3.Visible = False
                End If
                If oKnowledgeBase.PublishSection4 = False Then
                    divSection4.Visible = False
                End If
                If oKnowledgeBase.PublishSection5 = False Then
                    divSection5.Visible = False
                End If
                If oKnowledgeBase.PublishSection6 = False Then
                    divSection6.Visible = False
                End If
                If oKnowledgeBase.PublishSection7 = False Then
                    divSection7.Visible = False
                End If


                Show_AdditionalResources(intArticleID)
                Show_Attachments(intArticleID)
                ' The hidden field carries the id across to the postback branch, because
                ' oKnowledgeBase is rebuilt on every request.
                kbaid.Value = intArticleID.ToString
                ltAppliesTo.Text = arrGroups.ToString
                ' Page.DataBind resolves the page's binding expressions, so it runs last, after
                ' the settings, article fields and list text have been set.
                Page.DataBind()
            End If
        Else
            ' Postback: the vote panel is swapped for the completion panel, even if the rating
            ' cannot be saved.
            divVote.Visible = False
            divVoteComplete.Visible = True
            ' Zero means no button was checked. If more than one is checked, the last check wins,
            ' e.g. 1 and 3 give 3.
            intFeedback = 0
            If rbRadio1.Checked = True Then
                intFeedback = 1
            End If
            If rbRadio2.Checked = True Then
                intFeedback = 2
            End If
            If rbRadio3.Checked = True Then
                intFeedback = 3
            End If
            ' A missing or non-numeric hidden value skips SetFeedback, and the thank-you panel
            ' still shows.
            If IsNumeric(kbaid.Value) Then
                intArticleID = CInt(kbaid.Value)
                oKnowledgeBase.SetFeedback(intArticleID, intFeedback)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Copies the known child elements of every Settings element into the footer fields. Any
    ''' exception while loading or reading is caught, so the fields keep their earlier values and
    ''' the result is always True.
    ''' </summary>
    Public Function Get_Settings() As Boolean
        Dim xlNode As XmlNode
        Dim xlNodes As XmlNodeList
        Dim xlNodeItem As XmlNode
        Try
            Dim xml_doc As New XmlDocument
            ' Without a resolver, external resources the file refers to are not fetched while it
            ' loads.
            xml_doc.XmlResolver = Nothing
            Dim strFilePath As String
            Dim strRequestPath As String
            strRequestPath = Request.PhysicalApplicationPath
            ' PhysicalApplicationPath ends in a backslash, so Left keeps the whole path and the
            ' file name is appended after it, e.g. "C:\site\" gives "C:\site\kbsettings.xml".
            strFilePath = Left(strRequestPath, InStrRev(strRequestPath, "\")) & "kbsettings.xml"
            xml_doc.Load(strFilePath)
            ' Names match exactly and case-sensitively. A later Settings element overwrites values
            ' from an earlier one. InnerXml keeps escaped text as written, e.g. "A &amp; B" stays
            ' that way.
            xlNodes = xml_doc.GetElementsByTagName("Settings")
            For Each xlNode In xlNodes
                Dim xlNodeItems As XmlNodeList = xlNode.ChildNodes
                For Each xlNodeItem In xlNodeItems
                    If 0 = String.Compare(xlNodeItem.Name, "Title") Then
                        strTitle = xlNodeItem.InnerXml
                    End If
                    If 0 = String.Compare(xlNodeItem.Name, "ProvidedBy") Then
                        strProvidedBy = xlNodeItem.InnerXml
                    End If
                    If 0 = String.Compare(xlNodeItem.Name, "ProvidedByEmail") Then
                        strProvidedByEmail = xlNodeItem.InnerXml
                    End If
                    If 0 = String.Compare(xlNodeItem.Name, "PoweredBy") Then
                        strPoweredBy = xlNodeItem.InnerXml
                    End If
                    If 0 = String.Compare(xlNodeItem.Name, "PoweredByURL") Then
                        strPoweredByURL = xlNodeItem.InnerXml
                    End If
                Next
            Next
        Catch ex As Exception

        End Try
        Return True
    End Function
    ''' <summary>
    ''' Lists articles linked to this one through tbl_RecordKBArticles, joining the link's RecordID
    ''' to the linked article's ID and keeping only RecordTypeID 8 rows. The list is sorted by
    ''' article date, and its section is hidden when no row comes back. Always returns True.
    ''' </summary>
    Public Function Show_AdditionalResources(ByVal intArticleID As Integer) As Boolean
        Dim oSql As SqlDatabase
        Dim dsDataset As New DataSet
        Dim strSQL As String = ""

        oSql = New SqlDatabase(strConnectionString)

        strSQL = "SELECT dbo.tbl_RecordKBArticles.RecordID, dbo.tbl_RecordKBArticles.ArticleID, " & _
        "dbo.tbl_kbarticles.ArticleTitle " & _
        "FROM dbo.tbl_RecordKBArticles INNER JOIN dbo.tbl_kbarticles " & _
        "ON dbo.tbl_RecordKBArticles.RecordID = dbo.tbl_kbarticles.ArticleID " & _
        "WHERE (dbo.tbl_RecordKBArticles.ArticleID = " & intArticleID.ToString & ") AND (dbo.tbl_RecordKBArticles.RecordTypeID = 8)"
        ' In public-access-only mode, linked articles that are not public are left out of the list
        ' as well.
        If intPAOnly = 1 Then
            strSQL = strSQL & " AND (dbo.tbl_kbarticles.EnablePublicAccess = 1)"
        End If
        strSQL = strSQL & " ORDER BY dbo.tbl_kbarticles.ArticleDate"
        dsDataset = oSql.ExecuteDataSet(CommandType.Text, strSQL)

        dgAdditionalResources.DataSource = dsDataset.Tables(0).DefaultView

        dgAdditionalResources.DataBind()
        If dsDataset.Tables(0).Rows.Count = 0 Then
            divAdditionalResources.Visible = False
        End If
        ' Both the dataset and the database wrapper are created anew on each call and released
        ' here.
        dsDataset.Dispose()
        dsDataset = Nothing
        oSql = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Binds the article's attachments sorted by file name and hides their section when there are
    ''' none. Unlike the related-article list, this query ignores public-access-only mode. Always
    ''' returns True.
    ''' </summary>
    Public Function Show_Attachments(ByVal intArticleID As Integer) As Boolean
        Dim oSql As SqlDatabase
        Dim dsDataset As New DataSet
        Dim strSQL As String = ""

        oSql = New SqlDatabase(strConnectionString)

        strSQL = "SELECT tbl_kbarticlesattach.ArticleID, " & _
                    "tbl_kbarticlesattach.SeqNum, tbl_kbarticlesattach.DateEntered, " & _
                    "tbl_kbarticlesattach.FileName, tbl_kbarticlesattach.FileSize, " & _
                    "tbl_kbarticlesattach.SiteID " & _
                "FROM tbl_kbarticlesattach " & _
                "WHERE ArticleID = " & intArticleID.ToString & " Order By Filename"

        dsDataset = oSql.ExecuteDataSet(CommandType.Text, strSQL)
        dgAttachments.DataSource = dsDataset.Tables(0).DefaultView
        dgAttachments.DataBind()
        If dsDataset.Tables(0).Rows.Count = 0 Then
            divAttachments.Visible = False
        End If
        dsDataset.Dispose()
        dsDataset = Nothing
        oSql = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Header, footer and other non-data items are skipped. For each data row the last three
    ''' characters of FileName choose the icon, e.g. "report.pdf" gives "PDF" and pdf1.gif,
    ''' "notes.docx" gives "OCX" and unknown.gif, and a null or empty name also gives unknown.gif.
    ''' </summary>
    Public Sub CheckAttachment(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        Dim imgAttach As HtmlControls.HtmlImage
        Dim objDataRow As DataRowView
        Dim strFile As String = ""
        Dim strType As String = ""
        Dim strImage As String = ""
        If objArgs.Item.ItemType = ListItemType.Item Or _
        objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            objDataRow = CType(objArgs.Item.DataItem, DataRowView)

            If Not IsDBNull(objDataRow.Item("FileName")) Then
                strFile = CType(objDataRow.Item("FileName"), String)
                If Len(strFile) <> 0 Then
                    strType = Mid(strFile, Len(strFile) - 2, 3)
                End If
            End If

            Select Case strType.ToUpper
                Case "DOC"
                    strImage = "msword1.gif"
                Case "PDF"
                    strImage = "pdf1.gif"
                Case "XLS"
                    strImage = "msexcel1.gif"
                Case "XML"
                    strImage = "xml1.gif"
                Case "JPG", "GIF", "BMP"
                    strImage = "image1.gif"
                Case "ZIP"
                    strImage = "zip1.gif"
                Case "MSI", "EXE"
                    strImage = "setup1.gif"
                Case Else
                    strImage = "unknown.gif"
            End Select
            ' The item template must contain an HtmlImage with the id imgAttach, and its Src
            ' becomes ImagePath followed by the chosen icon file name.
            imgAttach = CType(objArgs.Item.FindControl("imgAttach"), HtmlControls.HtmlImage)
            imgAttach.Src = ImagePath & strImage

        End If
    End Sub

End Class
