' Renders one knowledge-base article page and records reader feedback on it. On the first request,
' Page_Load reads the article ID from the query string and, when configured, enforces login and
' per-user access. It then loads the article through KnowledgeBase, reads page-wide labels from an
' XML settings file, and fills the applies-to list, section visibility, linked articles,
' attachments and related calls before data-binding the page. The article ID is kept in a hidden
' field, so the vote postback, which takes the other branch, can pass the chosen radio button to
' KnowledgeBase.SetFeedback. The three listing methods share one pattern: query by article ID,
' bind the first table, and hide the surrounding div when it is empty.
Imports System
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library
Imports System.Data.SqlTypes
Imports System.Text
Imports System.Web.UI.Page
Imports System.Web.UI.HtmlControls




Public Class kbview : Inherits System.Web.UI.Page

    ''' <summary>
    ''' Read once per page instance when the object is created. It is used by KnowledgeBase and the
    ''' three direct SqlDatabase queries, while SecurityCheck takes its connection string from
    ''' GlobalSettings instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegionID As Integer = 0
    Dim strTitle As String = String.Empty
    Dim strProvidedBy As String = String.Empty
    Dim strProvidedByEmail As String = String.Empty
    Dim strPoweredBy As String = String.Empty
    Dim strPoweredByURL As String = String.Empty
    ''' <summary>
    ''' Its ConnectionString, KBBaseURL, ArticleID and Region are set in Page_Load before
    ''' GetKnowledgeBaseArticle runs, and the article's fields are read back from it afterwards.
    ''' </summary>
    Public oKnowledgeBase As New KnowledgeBase
    Public oGlobalSettings As New GlobalSettings

    Private oSecurityCheck As New SecurityCheck

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' These five properties expose values that only Get_Settings fills. They stay empty on
    ''' postbacks and whenever the settings file cannot be read, because Get_Settings runs only on
    ''' the first request.
    ''' </summary>
    Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(value As String)
            strTitle = value
        End Set
    End Property

    Public Property ProvidedBy() As String
        Get
            Return strProvidedBy
        End Get
        Set(value As String)
            strProvidedBy = value
        End Set
    End Property

    Public Property ProvidedByEmail() As String
        Get
            Return strProvidedByEmail
        End Get
        Set(value As String)
            strProvidedByEmail = value
        End Set
    End Property

    Public Property PoweredBy() As String
        Get
            Return strPoweredBy
        End Get
        Set(value As String)
            strPoweredBy = value
        End Set
    End Property

    Public Property PoweredByURL() As String
        Get
            Return strPoweredByURL
        End Get
        Set(value As String)
            strPoweredByURL = value
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '-----------------------------------------------------------------------------
        'Get all the variables we are going to need on the page
        Dim intArticleID As Integer = 0
        Dim intSelection As Integer = 0
        Dim strAppliesToSQL As New StringBuilder
        ' Stays 0 unless login is enforced, in which case it takes the signed-in user's ID.
        Dim currUser As Integer = 0

        ' These assignments run on every request, first load and postback alike, so SetFeedback on
        ' postback also has its connection string.
        intRegionID = oGlobalSettings.Region
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oKnowledgeBase.ConnectionString = strConnect
        oKnowledgeBase.KBBaseURL = oGlobalSettings.KBBaseURL


        If Page.IsPostBack = False Then
            divVote.Visible = True
            divVoteComplete.Visible = False
            ' A missing or non-numeric kbaid skips the whole article load, leaving sections at
            ' their markup defaults and nothing bound. IsNumeric also accepts text such as "7.5",
            ' which the implicit Integer conversion below rounds to 8.
            If IsNumeric(Request.QueryString("kbaid")) Then
                'WE HAVE A VALID RECORD, LETS GO TO WORK
                intArticleID = Request.QueryString("kbaid")

                ' Only KBSearchModule value 3 enforces access, and any other value leaves currUser
                ' at 0 with no check. Response.Redirect with a single argument ends the request,
                ' so a user who fails RunCheck never reaches IsUserAllowed.
                If Not oGlobalSettings.KBSearchModule = 3 Then 'LOGIN REQUIRED NO
                    'do nothing
                Else
                    'SECURITY CHECK to see if the current user is allowed to view the article
                    If oSecurityCheck.RunCheck() Then
                        ' user logged in
                        currUser = oSecurityCheck.UserID
                    Else
                        'user not logged in
                        Response.Redirect("../../denied.aspx")
                    End If
                    If Not oKnowledgeBase.IsUserAllowed(intArticleID, currUser) Then
                        ' not allowed for the current user
                        Response.Redirect("../../denied.aspx")
                    End If
                End If

                ' ArticleID and Region must be set before GetKnowledgeBaseArticle, which fills the
                ' ArticleGroup and PublishSection values read below.
                oKnowledgeBase.ArticleID = intArticleID
                oKnowledgeBase.Region = intRegionID
                oKnowledgeBase.GetKnowledgeBaseArticle()

                Get_Settings()

                'compile our Applies To List
                If oKnowledgeBase.ArticleGroup1 <> "" Then
                    ' Each group name is HTML-encoded because the result ends up in a Literal,
                    ' which writes its text as given. Empty groups are skipped, so five empty
                    ' names give an empty list.
                    strAppliesToSQL.Append("<li>" & Server.HtmlEncode(oKnowledgeBase.ArticleGroup1) & "</li>")
                End If
                If oKnowledgeBase.ArticleGroup2 <> "" Then
                    strAppliesToSQL.Append("<li>" & Server.HtmlEncode(oKnowledgeBase.ArticleGroup2) & "</li>")
                End If
                If oKnowledgeBase.ArticleGroup3 <> "" Then
                    strAppliesToSQL.Append("<li>" & Server.HtmlEncode(oKnowledgeBase.ArticleGroup3) & "</li>")
                End If
                If oKnowledgeBase.ArticleGroup4 <> "" Then
                    strAppliesToSQL.Append("<li>" & Server.HtmlEncode(oKnowledgeBase.ArticleGroup4) & "</li>")
                End If
                If oKnowledgeBase.ArticleGroup5 <> "" Then
                    strAppliesToSQL.Append("<li>" & Server.HtmlEncode(oKnowledgeBase.ArticleGroup5) & "</li>")
                End If

                'DETERMINE WHICH SECTIONS TO DISPLAY
                If oKnowledgeBase.PublishSection1 = False Then
                    ' This code only hides sections. When PublishSection is True, the section's
                    ' visibility is whatever the markup declares.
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

                ' Each of these calls runs its own query and hides its own div when nothing comes
                ' back.
                Show_AdditionalResources(intArticleID)
                Show_Attachments(intArticleID)

                'show any cases this article is related to
                Me.DisplayRelatedRecords(intArticleID)

                'store the article ID in our hidden variable
                kbaid.Value = intArticleID.ToString
                'NOW, STORE ALL OF OUR OUTPUT INTO THE CORRECT CONTROLS
                ltAppliesTo.Text = strAppliesToSQL.ToString

                ' Binding comes last so that any binding expression sees the article, settings and
                ' lists loaded above.
                Page.DataBind()
            End If
        Else
            ' Any postback is treated as a vote submission: the form is swapped for the completion
            ' message whether or not an article ID is present.
            divVote.Visible = False
            divVoteComplete.Visible = True
            'WE ARE SUBMITTING DATA
            intSelection = 0
            ' The checks run in order, so if several options were checked the last one wins. With
            ' none checked, 0 is sent as the selection.
            If rbRadio1.Checked Then
                intSelection = 1
            End If
            If rbRadio2.Checked Then
                intSelection = 2
            End If
            If rbRadio3.Checked Then
                intSelection = 3
            End If
            ' The ID comes from the hidden field written on the first request. If it is not
            ' numeric, no feedback is saved, though the completion message still shows.
            If IsNumeric(kbaid.Value) Then
                intArticleID = kbaid.Value
                oKnowledgeBase.SetFeedback(intArticleID, intSelection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the display labels from kbsettings.xml under modules\helpdesk_kb, relative to the
    ''' application path. Any exception while loading or walking the file is caught and ignored, so
    ''' the fields keep whatever they held and the function returns True in every case.
    ''' </summary>
    Public Function Get_Settings() As Boolean
        Dim strFullPath As String
        Dim strAppPath As String

        Try
            Dim doc As New System.Xml.XmlDocument
            strAppPath = Request.PhysicalApplicationPath
            ' Left up to the last backslash keeps the application path, including its trailing
            ' separator, before the relative settings path is appended.
            strFullPath = Left(strAppPath, InStrRev(strAppPath, "\")) & "\modules\helpdesk_kb\kbsettings.xml"
            doc.Load(strFullPath)

            Dim nodes As System.Xml.XmlNodeList
            Dim node As System.Xml.XmlNode

            ' Every Settings element is scanned, so if the file holds more than one, later values
            ' overwrite earlier ones. Unrecognised child names are ignored, and the name match is
            ' case-sensitive.
            nodes = doc.GetElementsByTagName("Settings")
            For Each node In nodes
                Dim ChildNodes As System.Xml.XmlNodeList
                Dim ChildNode As System.Xml.XmlNode
                ChildNodes = node.ChildNodes
                For Each ChildNode In ChildNodes
                    If String.Compare(ChildNode.Name, "Title") = 0 Then
                        ' InnerXml keeps markup and entities as written, so "A &amp; B" stays
                        ' escaped rather than becoming "A & B".
                        strTitle = ChildNode.InnerXml
                    End If
                    If String.Compare(ChildNode.Name, "ProvidedBy") = 0 Then
                        strProvidedBy = ChildNode.InnerXml
                    End If
                    If String.Compare(ChildNode.Name, "ProvidedByEmail") = 0 Then
                        strProvidedByEmail = ChildNode.InnerXml
                    End If
                    If String.Compare(ChildNode.Name, "PoweredBy") = 0 Then
                        strPoweredBy = ChildNode.InnerXml
                    End If
                    If String.Compare(ChildNode.Name, "PoweredByURL") = 0 Then
                        strPoweredByURL = ChildNode.InnerXml
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Lists articles joined to this one by RecordTypeID 9 links in either direction. The first
    ''' SELECT covers links stored with this article as ArticleID. The second covers links stored
    ''' with it as RecordID, and swaps columns so RecordID always holds the other article. For
    ''' example, a link row with ArticleID 5 and RecordID 8 yields RecordID 8 when viewing 5, and
    ''' RecordID 5 when viewing 8. UNION drops identical rows, and the ORDER BY sorts the combined
    ''' result by date.
    ''' </summary>
    Public Function Show_AdditionalResources(ByVal intArticleID As Integer) As Boolean
        Dim objDataSet As New DataSet
        Dim objDB As New SqlDatabase(strConnect)
        Dim strSQL As String = String.Empty
        strSQL = "SELECT dbo.tbl_RecordKBArticles.RecordID AS RecordID, "
        strSQL = strSQL & "dbo.tbl_RecordKBArticles.ArticleID AS ArticleID, "
        strSQL = strSQL & "dbo.tbl_kbarticles.ArticleTitle, "
        strSQL = strSQL & "dbo.tbl_kbarticles.ArticleDate "
        strSQL = strSQL & "FROM dbo.tbl_RecordKBArticles INNER JOIN dbo.tbl_kbarticles "
        strSQL = strSQL & "ON dbo.tbl_RecordKBArticles.RecordID = dbo.tbl_kbarticles.ArticleID "
        strSQL = strSQL & "WHERE (dbo.tbl_RecordKBArticles.ArticleID = " & intArticleID.ToString() & ") AND (dbo.tbl_RecordKBArticles.RecordTypeID = 9) "
        strSQL = strSQL & "UNION "
        strSQL = strSQL & "SELECT dbo.tbl_RecordKBArticles.ArticleID AS RecordID, "
        strSQL = strSQL & "dbo.tbl_RecordKBArticles.RecordID AS ArticleID, "
        strSQL = strSQL & "dbo.tbl_kbarticles.ArticleTitle, "
        strSQL = strSQL & "dbo.tbl_kbarticles.ArticleDate "
        strSQL = strSQL & "FROM dbo.tbl_RecordKBArticles INNER JOIN dbo.tbl_kbarticles "
        strSQL = strSQL & "ON dbo.tbl_RecordKBArticles.ArticleID = dbo.tbl_kbarticles.ArticleID "
        strSQL = strSQL & "WHERE (dbo.tbl_RecordKBArticles.RecordID = " & intArticleID.ToString() & ") AND (dbo.tbl_RecordKBArticles.RecordTypeID = 9)"
        strSQL = strSQL & " ORDER BY dbo.tbl_kbarticles.ArticleDate"
        objDataSet = objDB.ExecuteDataSet(CommandType.Text, strSQL)
        'bind the datatable to the datagrid
        repAdditionalResources.DataSource = objDataSet.Tables(0).DefaultView
        repAdditionalResources.DataBind()

        ' The repeater is still bound, with an empty source; only the wrapper div is hidden.
        If objDataSet.Tables(0).Rows.Count = 0 Then
            divAdditionalResources.Visible = False
        End If

        'clean up
        objDataSet.Dispose()
        objDataSet = Nothing
        objDB = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Lists the article's attachment records sorted by file name. CheckAttachment has the GridView
    ''' row-event signature used to pick an icon for each row.
    ''' </summary>
    Public Function Show_Attachments(ByVal intArticleID As Integer) As Boolean
        Dim objDataSet As New DataSet
        Dim objDB As New SqlDatabase(strConnect)
        Dim strSQL As String = String.Empty
        strSQL = "SELECT tbl_kbarticlesattach.ArticleID, tbl_kbarticlesattach.SeqNum, tbl_kbarticlesattach.DateEntered, tbl_kbarticlesattach.FileName, tbl_kbarticlesattach.FileSize, tbl_kbarticlesattach.SiteID FROM tbl_kbarticlesattach WHERE ArticleID = " & intArticleID.ToString & " Order By Filename"
        objDataSet = objDB.ExecuteDataSet(CommandType.Text, strSQL)
        'bind the datatable to the datagrid
        gvAttachments.DataSource = objDataSet.Tables(0).DefaultView
        gvAttachments.GridLines = GridLines.None
        gvAttachments.DataBind()

        If objDataSet.Tables(0).Rows.Count = 0 Then
            divAttachments.Visible = False
        End If

        'clean up
        objDataSet.Dispose()
        objDataSet = Nothing

        Return True
    End Function

    ''' <summary>
    ''' For data rows only, picks an icon from the file name's extension and points the row's
    ''' imgAttach image at it; header and footer rows are left alone. A null or empty FileName, or
    ''' one without a dot, leaves the extension empty and falls through to unknown.png.
    ''' </summary>
    Sub CheckAttachment(Sender As Object, e As GridViewRowEventArgs)
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim drvLine As DataRowView = CType(e.Row.DataItem, DataRowView)

            Dim strFileName As String = String.Empty
            Dim strExtension As String = String.Empty
            Dim strImg As String = String.Empty

            Dim objHyperLink As HtmlImage

            If Not IsDBNull(drvLine("FileName")) Then
                strFileName = CType(drvLine("FileName"), String)
                If Len(strFileName) Then
                    If InStrRev(strFileName, ".", , CompareMethod.Text) > 0 Then
                        ' Takes everything after the last dot. For "report.pdf" the dot is at 7,
                        ' so Mid starts at 8 and asks for 10 - 7 + 1 = 4 characters. Mid returns
                        ' only the 3 that remain, giving "pdf".
                        strExtension = Mid(strFileName, InStrRev(strFileName, ".", , CompareMethod.Text) + 1, strFileName.Length - InStrRev(strFileName, ".", , CompareMethod.Text) + 1)
                    End If
                End If
            End If

            ' Matching uses the upper-cased extension, so "Pdf" and "PDF" both map to pdf1.png.
            Select Case strExtension.ToUpper
                Case "DOC", "DOCX", "RTF" 'MSWORD
                    strImg = "msword1.png"
                Case "PDF" 'ADOBE PDF
                    strImg = "pdf1.png"
                Case "XLS", "XLSX" 'MS EXCEL
                    strImg = "msexcel1.png"
                Case "XML" 'XML
                    strImg = "xml1.png"
                Case "JPG", "GIF", "BMP", "PNG" 'IMAGE FILE
                    strImg = "image1.png"
                Case "ZIP" 'COMPRESSED FILE
                    strImg = "zip1.png"
                Case "MSI", "EXE" 'INSTALL FILE
                    strImg = "setup1.png"
                Case Else
                    strImg = "unknown.png"
            End Select

            ' The row template must contain an HtmlImage with ID imgAttach. Otherwise FindControl
            ' returns Nothing and setting Src throws.
            objHyperLink = CType(e.Row.FindControl("imgAttach"), HtmlImage)
            objHyperLink.Src = "images/" & strImg

        End If
    End Sub

    ''' <summary>
    ''' Lists calls linked to the article through RecordTypeID 1 rows, ordered by call ID. The LEFT
    ''' OUTER JOIN keeps a link even when no tbl_Calls row matches, in which case Title and
    ''' DateCreated come back null. In the aliases, RecID is the call's ID and RecordID is the
    ''' article ID.
    ''' </summary>
    Public Function DisplayRelatedRecords(ByVal intParentID As Integer) As Boolean
        Dim strSQL As String = String.Empty
        strSQL = "SELECT dbo.tbl_RecordKBArticles.RecordID AS RecID, "
        strSQL = strSQL & "dbo.tbl_RecordKBArticles.RecordTypeID, "
        strSQL = strSQL & "dbo.tbl_RecordKBArticles.ArticleID AS RecordID, "
        strSQL = strSQL & "dbo.tbl_Calls.Subject AS Title, "
        strSQL = strSQL & "dbo.tbl_Calls.DateEntered AS DateCreated "
        strSQL = strSQL & "FROM dbo.tbl_RecordKBArticles LEFT OUTER JOIN dbo.tbl_Calls "
        strSQL = strSQL & "ON dbo.tbl_RecordKBArticles.RecordID = dbo.tbl_Calls.CallID "
        strSQL = strSQL & "WHERE (dbo.tbl_RecordKBArticles.ArticleID = " & intParentID.ToString() & ") AND (dbo.tbl_RecordKBArticles.RecordTypeID = 1) "
        strSQL = strSQL & "ORDER BY tbl_RecordKBArticles.RecordID"

        Dim objDB As New SqlDatabase(strConnect)
        Dim objDataSet As New DataSet
        objDataSet = objDB.ExecuteDataSet(CommandType.Text, strSQL)

        dgRelatedRecords.DataSource = objDataSet.Tables(0).DefaultView
        dgRelatedRecords.DataBind()

        If objDataSet.Tables(0).Rows.Count = 0 Then
            divRelatedCases.Visible = False
        End If

        objDataSet.Dispose()
        objDataSet = Nothing
        Return True
    End Function

    Public Sub CheckRelatedRecord(ByVal objSender As System.Object, ByVal objArgs As DataGridItemEventArgs)
        If (objArgs.Item.ItemType = ListItemType.Item) Or (objArgs.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim dgItem As DataRowView = objArgs.Item.DataItem

        End If
    End Sub


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents ltAppliesTo As System.Web.UI.WebControls.Literal
    Protected WithEvents divSection1 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divSection2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divSection3 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divSection4 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divSection5 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divSection6 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divSection7 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divAdditionalResources As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents repAdditionalResources As System.Web.UI.WebControls.Repeater
    Protected WithEvents divVote As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Carries the article ID from the first render to the vote postback, where Page_Load reads it
    ''' back.
    ''' </summary>
    Protected WithEvents kbaid As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' The three vote options, which Page_Load maps to selections 1, 2 and 3.
    ''' </summary>
    Protected WithEvents rbRadio1 As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents rbRadio2 As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents rbRadio3 As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents divVoteComplete As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divAttachments As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents gvAttachments As System.Web.UI.WebControls.GridView
    Protected WithEvents divRelatedCases As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents dgRelatedRecords As System.Web.UI.WebControls.DataGrid

#End Region

End Class
