' Lists knowledge base articles in a data grid for an administrator, or for a user who may manage
' the knowledge base of one queue, and can delete an article first. Page_Load checks the license
' module and the user's rights. On a non-postback request it then handles an optional delete named
' in the query string and calls Set_Articles. Set_Articles builds a query filtered by the title's
' first letter and, for non-administrators, by queue, then binds the grid. CheckArticle runs for
' each bound row, adding click handlers, attachment and public-access icons, and a last-update
' date whose format depends on the region Page_Load stored in intRegion.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class article_list
    Inherits System.Web.UI.Page

#Region " Local Variables "
    ''' <summary>
    ''' Holds the listing query built by Set_Articles; Delete_Article declares a local of the same
    ''' name, so it never touches this field.
    ''' </summary>
    Dim strSQL As String
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Set from the global settings at the start of Page_Load and read later by CheckArticle to
    ''' pick the date format, so it must be set before the grid is bound.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim oSecurityCheck As New SecurityCheck
    Dim oSecurityProfile As New AlreRen.belroLor.Library.SecurityProfile
    Dim oKnowledgeBase As New AlreRen.belroLor.Library.KnowledgeBase
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
#End Region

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intQueueID As Integer
        Dim blnAdmin As Boolean = False
        Dim blnManager As Boolean = False
        Dim intArticleID As Integer

        intRegion = oGlobalSettings.Region
        'security
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString

        'check if the license is active (no grace period allowed)
        Dim blnIsActive As Boolean = False
        ' The page runs only when the license key checks out and the knowledge base module is
        ' enabled in it; otherwise blnIsActive stays False and the redirect below ends the
        ' request.
        Dim oLicense As New AlreRen.belroLor.Library.ApplicationLicense
        oLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If oLicense.CheckLicenseKey("") = True Then
            blnIsActive = oLicense.CheckModule(AlreRen.belroLor.Library.ApplicationLicense.Modules.KnowledgeBase)
        End If
        oLicense = Nothing
        If blnIsActive = False Then
            'you are not licensed to use this feature, redirect to the License Invalid page
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=8")
        End If

        ' Administrators pass without a queue; anyone else needs a numeric queueid and a security
        ' profile for that queue granting knowledge base management. For an administrator
        ' intQueueID stays 0, which does no harm because Set_Articles adds no queue condition for
        ' administrators.
        If oSecurityCheck.RunCheck Then
            If oSecurityCheck.IsAdministrator Then
                blnAdmin = True
            Else
                If IsNumeric(Request.QueryString("queueid")) = True Then
                    intQueueID = CType(Request.QueryString("queueid"), Integer)
                    If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, intQueueID) Then
                        If oSecurityProfile.ManageKnowledgeBase Then blnManager = True
                    End If
                End If
            End If
        Else
            Response.Redirect("../../denied.aspx")
        End If
        ' Catches users who passed RunCheck but earned neither flag, such as a non-numeric queueid
        ' or a profile without the management right.
        If blnAdmin = False And blnManager = False Then Response.Redirect("../../denied.aspx")

        ' A delete needs del=1 and a numeric articleid, and the article must load. For a manager
        ' it must also belong to the queue checked above, so queueid=5 only deletes articles whose
        ' QueueID is 5. The list is bound after the delete so the removed article no longer shows.
        If Page.IsPostBack = False Then
            If IsNumeric(Request.QueryString("del")) = True Then
                If CType(Request.QueryString("del"), Integer) = 1 Then
                    If IsNumeric(Request.QueryString("articleid")) = True Then
                        intArticleID = CType(Request.QueryString("articleid"), Integer)
                        oKnowledgeBase.ConnectionString = strConnect
                        oKnowledgeBase.ArticleID = intArticleID
                        If oKnowledgeBase.GetKnowledgeBaseArticle() = True Then
                            If oKnowledgeBase.QueueID = intQueueID Or blnAdmin = True Then
                                Delete_Article(intArticleID)
                            End If
                        End If
                    End If
                End If
            End If

            'set the articles
            Set_Articles(blnAdmin, intQueueID)
        End If
    End Sub

    ''' <summary>
    ''' Removes the article row by ID with a text command and returns True whether or not a row
    ''' matched; Page_Load ignores the result.
    ''' </summary>
    Public Function Delete_Article(ByVal intArticleID As Integer) As Boolean
        Dim strSQL As String
        Dim objDatabase As New SqlDatabase(strConnect)

        strSQL = "DELETE " & _
            "FROM tbl_kbarticles " & _
            "WHERE ArticleID = " & intArticleID.ToString
        objDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True
    End Function

    ''' <summary>
    ''' Builds the article query from the alpha query value and the caller's rights, then binds the
    ''' result to dgArticles; it always returns True.
    ''' </summary>
    Public Function Set_Articles(ByVal blnAdmin As Boolean, ByVal intQueueID As Integer) As Boolean
        Dim strFilter As String
        Dim intAlpha As Integer

        ' alpha 1 to 26 maps to a letter by adding 64 for its character code, so 3 gives 'C' and
        ' lists titles starting with C. 27 drops the title filter. Any other number, or a missing
        ' or non-numeric value, falls back to 1, which is 'A'.
        If IsNumeric(Request.QueryString("alpha")) = True Then
            intAlpha = CType(Request.QueryString("alpha"), Integer)
            If intAlpha = 27 Then
                strFilter = ""
            Else
                If intAlpha < 1 Or intAlpha > 26 Then intAlpha = 1
                strFilter = Chr(intAlpha + 64)
            End If
        Else
            intAlpha = 1
            strFilter = Chr(intAlpha + 64)
        End If

        ' Queue name and attachment count come from correlated subqueries, so each article appears
        ' once with its QueueName and the NumAtt count that CheckArticle reads.
        strSQL = "SELECT tbl_kbarticles.ArticleNum, tbl_kbarticles.ArticleID, tbl_kbarticles.ArticleTitle, " & _
                 "tbl_kbarticles.ArticleUpdate, tbl_kbarticles.EnablePublicAccess, " & _
                 "(Select QueueName From tbl_Queues Where QueueID = tbl_kbarticles.QueueID) As QueueName, " & _
                 "(Select Count(SeqNum) From tbl_kbarticlesattach Where ArticleID = tbl_kbarticles.ArticleID) As NumAtt FROM tbl_kbarticles"

        If strFilter <> "" Then
            strSQL &= " WHERE tbl_kbarticles.ArticleTitle Like '" & strFilter & "%'"
        End If
        ' The queue condition joins with AND when the title filter has already opened the WHERE
        ' clause, and opens it itself otherwise; administrators get no queue condition and see
        ' every queue.
        If blnAdmin = False Then
            If strFilter <> "" Then
                strSQL &= " AND tbl_kbarticles.QueueID = " & intQueueID.ToString
            Else
                strSQL &= " WHERE tbl_kbarticles.QueueID = " & intQueueID.ToString
            End If
        End If
        strSQL &= " ORDER BY tbl_kbarticles.ArticleTitle"

        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objDataSet As New DataSet

        objDataSet = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        ' The grid column at index 6 takes its header text from the configured system label rather
        ' than from the markup.
        dgArticles.Columns(6).HeaderText = CStr(oGlobalSettings.SysLabels("SysLabel8"))

        dgArticles.DataSource = objDataSet.Tables(0).DefaultView
        dgArticles.DataBind()

        Return True
    End Function

    ''' <summary>
    ''' Receives each grid item as it is bound; header, footer and other item types are skipped, so
    ''' only data rows and alternating rows are decorated.
    ''' </summary>
    Public Sub CheckArticle(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim oRowView As DataRowView
            Dim dtLastDate As Date
            Dim strLastDate As String
            Dim intArticleID As Integer = 0
            Dim strTitle As String = ""

            oRowView = CType(objArgs.Item.DataItem, DataRowView)
            If IsDBNull(oRowView("ArticleID")) = False Then intArticleID = CType(oRowView("ArticleID"), Integer)
            If IsDBNull(oRowView("ArticleTitle")) = False Then
                strTitle = CType(oRowView("ArticleTitle"), String)
                ' Encoding escapes quotes and other special characters so the title can sit inside
                ' the single-quoted script arguments built below.
                strTitle = System.Web.HttpUtility.JavaScriptStringEncode(strTitle)
            End If
            ' A click calls cmdSelect and a double click calls cmdView in the page script, each
            ' with the row element, article ID and encoded title; a null ID passes 0 and a null
            ' title an empty string.
            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intArticleID.ToString & "', '" & strTitle & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdView(this, '" & intArticleID.ToString & "', '" & strTitle & "');"

            Dim imgAttachment As Image = CType(objArgs.Item.FindControl("imgAttachment"), Image)
            ' The icon shows only when the attachment count is non-zero; a zero or null count
            ' hides it.
            If IsDBNull(oRowView("NumAtt")) = False Then
                If CType(oRowView("NumAtt"), Integer) <> 0 Then
                    imgAttachment.ImageUrl = "../../images/attachments.png"
                    imgAttachment.AlternateText = "Attachments"
                Else
                    imgAttachment.Visible = False
                End If
            Else
                imgAttachment.Visible = False
            End If

            Dim imgPublicAccess As Image = CType(objArgs.Item.FindControl("imgPublicAccess"), Image)
            ' Public access that is null or False hides the icon, so only True shows it.
            If IsDBNull(oRowView("EnablePublicAccess")) = False Then
                If CType(oRowView("EnablePublicAccess"), Boolean) = True Then
                    imgPublicAccess.ImageUrl = "../../images/web1.png"
                    imgPublicAccess.AlternateText = "Public Access enabled"
                Else
                    imgPublicAccess.Visible = False
                End If
            Else
                imgPublicAccess.Visible = False
            End If

            Dim oGridDate As Label = CType(objArgs.Item.FindControl("lastdate"), Label)
            If IsDBNull(oRowView("ArticleUpdate")) = False Then
                dtLastDate = CType(oRowView("ArticleUpdate"), DateTime)
                ' Negative regions use a 24-hour clock and positive ones a 12-hour clock with
                ' AM/PM. -1 and 1 put the month first, -2 and 2 the day first, and any other
                ' value, 0 included, formats like 2. A null update date leaves the label as the
                ' markup set it.
                Select Case intRegion
                    Case -1
                        strLastDate = Format(dtLastDate, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strLastDate = Format(dtLastDate, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strLastDate = Format(dtLastDate, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strLastDate = Format(dtLastDate, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strLastDate = Format(dtLastDate, "dd/MM/yyyy h:mm:ss tt")
                End Select
                oGridDate.Text = strLastDate
            End If
        End If
    End Sub

End Class
