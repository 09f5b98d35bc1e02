' Lists the attachments of one knowledge base article in a DataGrid and lets permitted users
' delete one. The first request reads pagemode and articleid from the query string, binds the grid
' and saves both values into hidden fields. Postbacks read those hidden fields instead, and a
' nonzero hdnSeqNum in page mode 0 leads to a permission check and a delete before the grid is
' bound again. CheckAttachment formats each row's date by the global region setting and wires
' client-side click handlers, hiding the delete button in page mode 1. It reads intRegion and
' intPageMode, so Page_Load must set both before any binding.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.VisualBasic

Partial Public Class kb_attachments
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Dim strSQL As String
    ''' <summary>
    ''' Read when the page instance is created, so once per request.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private intRegion As Integer = 0
    Private intSiteID As Integer = 0
    Private intMode As Integer = 0
    Private intPageMode As Integer = 0
    Public _intArticleID As Integer = 0
    Public _strJSFileName As String = ""

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intSeqNum As Integer = 0

        intRegion = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        ' Cleared on every request so the ArticleID property never carries a value beyond what the
        ' query string or hidden field supplies.
        _intArticleID = 0

        If (Not Page.IsPostBack) Then

            If (IsNumeric(Request.QueryString("pagemode"))) Then _
                intPageMode = CInt(Request.QueryString("pagemode"))

            If (IsNumeric(Request.QueryString("articleid"))) Then _
                _intArticleID = CInt(Request.QueryString("articleid"))

            ' Modes 0 and 1 bind the grid the same way; any other mode leaves the grid unbound.
            ' The read-only difference is applied per row in CheckAttachment.
            Select Case intPageMode

                Case 0                                                  'Full db access.
                    Call Show_Attachments(_intArticleID)
                    pgBody.Attributes.Add("topmargin", "0")
                    pgBody.Attributes.Add("leftmargin", "0")

                Case 1
                    Call Show_Attachments(_intArticleID)
                    pgBody.Attributes.Add("topmargin", "0")
                    pgBody.Attributes.Add("leftmargin", "0")

            End Select
            ' Postbacks rely on these hidden fields, not on the query string, to recover the
            ' article and the mode.
            hdnArticleID.Value = CStr(_intArticleID)
            hdnPageMode.Value = CStr(intPageMode)
            Page.DataBind()

        Else                                                        'Page is a postback.

            If (IsNumeric(hdnPageMode.Value)) Then intPageMode = CInt(hdnPageMode.Value)
            ' A nonzero sequence number in the hidden field is the signal to delete that
            ' attachment.
            If (IsNumeric(hdnSeqNum.Value)) Then                    'Test if we need to delete attachment.
                intSeqNum = CInt(hdnSeqNum.Value)
            Else
                intSeqNum = 0
            End If
            If (IsNumeric(hdnArticleID.Value)) Then
                _intArticleID = CInt(hdnArticleID.Value)
            Else
                _intArticleID = 0
            End If
            ' Deletion happens only in page mode 0 and only when both the article and the sequence
            ' number are nonzero.
            If ((intPageMode = 0) And (intSeqNum <> 0) And (_intArticleID <> 0)) Then
                ' Response.Redirect with one argument ends the request, so the delete below never
                ' runs for a user who fails the check.
                If Not CanManageArticle(strConnect, _intArticleID) Then Response.Redirect("../../denied.aspx")
                Call Delete_Attachment(_intArticleID, intSeqNum)
            End If
            ' The grid is rebound after any delete so the removed row no longer shows.
            Call Show_Attachments(_intArticleID)
            Page.DataBind()

        End If

    End Sub

    ''' <summary>
    ''' Always returns True. Rows are sorted by file name, and the parameter shadows the field of
    ''' the same name.
    ''' </summary>
    Function Show_Attachments(ByVal _intArticleID As Integer) As Boolean

        Dim db As New SqlDatabase(strConnect)
        Dim objDS As New DataSet
        strSQL = "SELECT tbl_kbarticlesattach.ArticleID, tbl_kbarticlesattach.SeqNum, tbl_kbarticlesattach.DateEntered, tbl_kbarticlesattach.FileName, tbl_kbarticlesattach.FileSize, tbl_kbarticlesattach.SiteID FROM tbl_kbarticlesattach WHERE ArticleID = " + _intArticleID.ToString + " Order By Filename"
        objDS = db.ExecuteDataSet(CommandType.Text, strSQL)
        dgAttachments.DataSource = objDS.Tables(0).DefaultView
        dgAttachments.DataBind()
        objDS.Dispose()
        objDS = Nothing

        Return True
    End Function

    'As manage_article.aspx: the signed-in user is an administrator or may manage the knowledge base in the article's queue.
    Shared Function CanManageArticle(ByVal strConnect As String, ByVal _intArticleID As Integer) As Boolean
        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect
        ' No signed-in user means no permission.
        If Not oSecurityCheck.RunCheck() Then Return False
        If oSecurityCheck.IsAdministrator() Then Return True
        Dim oKnowledgeBase As New AlreRen.belroLor.Library.KnowledgeBase
        oKnowledgeBase.ConnectionString = strConnect
        oKnowledgeBase.ArticleID = _intArticleID
        ' An article that cannot be loaded gives no permission, since its queue is unknown.
        If Not oKnowledgeBase.GetKnowledgeBaseArticle() Then Return False
        Dim oSecurityProfile As New AlreRen.belroLor.Library.SecurityProfile
        oSecurityProfile.ConnectionString = strConnect
        ' Both the profile lookup for that user and queue and its ManageKnowledgeBase flag must
        ' succeed.
        Return oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, oKnowledgeBase.QueueID) AndAlso oSecurityProfile.ManageKnowledgeBase
    End Function

    Function Delete_Attachment(ByVal _intArticleID As Integer, ByVal intSeqNum As Integer) As Integer
        Dim db As New SqlDatabase(strConnect)
        strSQL = "DELETE FROM tbl_kbarticlesattach WHERE ArticleID = " + _intArticleID.ToString + " AND SeqNum = " + intSeqNum.ToString
        ' Returns the number of rows removed: 0 if no attachment matched.
        Return (db.ExecuteNonQuery(CommandType.Text, strSQL))
    End Function

    ''' <summary>
    ''' Called once per grid item with the bound row; header, footer and other item types are
    ''' skipped.
    ''' </summary>
    Sub CheckAttachment(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        If ((objArgs.Item.ItemType = ListItemType.Item) Or (objArgs.Item.ItemType = ListItemType.AlternatingItem)) Then
            Dim drvPackage As DataRowView
            drvPackage = CType(objArgs.Item.DataItem, DataRowView)

            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this);"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this);"

            Dim ctlDisplayField As Label
            Dim dtmDate As Date
            Dim strDisplay As String

            ctlDisplayField = CType(objArgs.Item.FindControl("dateEntered"), Label)
            ' A null DateEntered leaves the label with whatever text the markup gave it.
            If (Not IsDBNull(drvPackage("DateEntered"))) Then
                dtmDate = CType(drvPackage("DateEntered"), Date)
                ' Regions -1 and 1 put the month first, -2, 2 and any other value put the day
                ' first. Negative regions use a 24-hour clock, the others a 12-hour clock, so
                ' region 1 shows 14:07:09 as 2:07:09 PM.
                Select Case intRegion
                    Case -1
                        strDisplay = Format(dtmDate, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strDisplay = Format(dtmDate, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strDisplay = Format(dtmDate, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strDisplay = Format(dtmDate, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strDisplay = Format(dtmDate, "dd/MM/yyyy h:mm:ss tt")
                End Select
                ctlDisplayField.Text = strDisplay
            End If

            Dim btn As HtmlInputButton = CType(objArgs.Item.FindControl("btnDelete"), HtmlInputButton)
            If (intPageMode = 1) Then                       'Read only.
                btn.Visible = False
            Else
                ' Passes this row's ArticleID and SeqNum to the client-side delete function, which
                ' pairs with the postback delete path in Page_Load.
                btn.Attributes.Add("onclick", "cmdDelAttachment('" & objArgs.Item.DataItem("ArticleID") & "', '" & objArgs.Item.DataItem("SeqNum") & "');")
            End If


        End If
    End Sub

    ''' <summary>
    ''' Wraps the public field, which Page_Load resets and fills on every request.
    ''' </summary>
    Property ArticleID() As Integer
        Get
            Return (_intArticleID)
        End Get
        Set(ByVal Value As Integer)
            _intArticleID = Value
        End Set
    End Property

    Property JSFileName() As String
        Get
            Return (_strJSFileName)
        End Get
        Set(ByVal Value As String)
            _strJSFileName = Value
        End Set
    End Property

End Class
