' Lets a user create or edit a knowledge base article and choose which queues publish it.
' Page_Load first checks the module licence and the user's access, then either fills the form
' (first request) or saves it (postback). On a first request the shared oKnowledgeBase object is
' filled from a call named in the query string and/or a stored article, and the helper functions
' fill the headings, category and queue lists. On postback the same object is filled from the form
' and saved, and the article's queue rows are replaced with the IDs posted in hdnMemlist. The
' article ID travels between requests in hdnArticleID, where 0 means a new article.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Net.Mail
Imports System.Web.Mail
Imports System.Collections
Imports System.Configuration

Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Imports Microsoft.Practices
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports AlreRen.belroLor.Library

Partial Class manage_article
    Inherits System.Web.UI.Page

    ' -----------------------------------------------------------------
    ' PAGE VARIABLES
    ' -----------------------------------------------------------------
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read once when the page is constructed. Every helper query uses this value, while the
    ''' security objects are given oGlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intSiteID As Integer = 0
    Dim intRegionID As Integer = 0
    ''' <summary>
    ''' Copied into the article only when it is saved on postback.
    ''' </summary>
    Dim strKBArticlePrefix As String = String.Empty
    ''' <summary>
    ''' Shared by the call prefill, the article load and the form fill on a first request. On
    ''' postback it is refilled from the posted form just before saving.
    ''' </summary>
    Private oKnowledgeBase As New KnowledgeBase
    ''' <summary>
    ''' Created only after the access checks pass, so it is only available to code that runs after
    ''' them.
    ''' </summary>
    Private oDateFormat As DateFormatTools
    Public oGlobalSettings As New GlobalSettings
    Private oSecurityCheck As New SecurityCheck
    Private oSecurityProfile As SecurityProfile = New SecurityProfile
    ' -----------------------------------------------------------------

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
        '
    End Sub

    ''' <summary>
    ''' The order of steps matters: licence, then security and rights, then either filling the form
    ''' or saving it. Only administrators or users whose profile grants ManageKnowledgeBase for the
    ''' queue get past the denial redirects.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The queue a non-administrator acts for. It is taken from the call details first and
        ' replaced by a numeric queueid query value. For example, with a call in queue 4 and
        ' queueid=7, rights and article ownership are both checked against 7. If neither value is
        ' present it stays 0.
        Dim intQueueID As Integer = 0
        Dim intCallID As Integer = 0
        Dim blnAdmin As Boolean = False
        Dim blnHasRights As Boolean = False
        ' True means the window is closed after saving. It becomes False only when hdnSaveMode
        ' posts 1.
        Dim blnDisplay As Boolean = True

        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        strKBArticlePrefix = oGlobalSettings.KBArticlePrefix

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString

        Dim strMemlist As Array

        'Make sure licensed to run
        Dim SREng_License As Boolean = False
        Dim appLic As ApplicationLicense = New ApplicationLicense
        appLic.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' SREng_License stays False unless both the key check and the module check pass, so a
        ' failure in either leads to the redirect.
        If appLic.CheckLicenseKey("") Then
            SREng_License = appLic.CheckModule(appLic.Modules.KnowledgeBase)
        End If
        appLic = Nothing

        ' Response.Redirect with a single argument ends the response, so nothing below runs for an
        ' unlicensed installation.
        If Not SREng_License Then Response.Redirect("../../LicenseRestriction.aspx?moduleid=8")

        ' Added to use reqcallid to get the call detail info.
        If oSecurityCheck.RunCheck Then

            ' The IsNumeric guard protects the implicit conversion to Integer. A missing or
            ' non-numeric reqcallid skips the prefill entirely.
            If IsNumeric(Request.QueryString("reqcallid")) Then

                intCallID = Request.QueryString("reqcallid")

                Dim oCallDetails As New AlreRen.belroLor.Library.CallDetails
                oCallDetails.ConnectionString = strConnect
                oCallDetails.CallID = intCallID

                ' Checks to see if you can view the call based on queues or privileges.
                If Not oCallDetails.GetCallDetails() Then
                    ' The call could not be read for this user, so the request ends before any
                    ' article data is touched.
                    Response.Redirect("../../denied.aspx")
                Else
                    intQueueID = oCallDetails.QueueID

                    ' Seeds a new article from the call: the title, sections 1 and 3, and the
                    ' call's queue. These values only reach the form on a first request, because a
                    ' postback overwrites every one of them from the form.
                    oKnowledgeBase.ArticleTitle = oCallDetails.Problem 'Problem
                    oKnowledgeBase.Section1 = oCallDetails.Description 'Customer Description
                    oKnowledgeBase.PublishSection1 = True
                    oKnowledgeBase.Section3 = oCallDetails.Solution 'Solution
                    oKnowledgeBase.PublishSection3 = True
                    oKnowledgeBase.QueueID = intQueueID
                End If

                oCallDetails = Nothing

            End If

            ' Administrators skip both the profile lookup and the queue restriction applied to
            ' articles below.
            If oSecurityCheck.IsAdministrator Then

                ' The user has administrator rights
                blnAdmin = True

            Else

                ' For non-administrators this overrides the queue taken from the call, and the
                ' profile below is looked up for this queue.
                If IsNumeric(Request.QueryString("queueid")) Then
                    intQueueID = Request.QueryString("queueid")
                End If

                ' Verify that the user has the right to manage the article before processing continues
                If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, intQueueID) Then
                    ' Rights need both a profile row for this user and queue and the
                    ' ManageKnowledgeBase flag.
                    If oSecurityProfile.ManageKnowledgeBase Then
                        blnHasRights = True
                    End If
                End If

            End If
        Else

            Response.Redirect("../../denied.aspx")

        End If

        ' User is denied access if this is not met.
        If (Not blnAdmin And Not blnHasRights) Then Response.Redirect("../../denied.aspx")

        ' Region is assigned right after construction, and that must happen before the
        ' DisplayShortFormat calls in the first-request branch.
        oDateFormat = New DateFormatTools(strConnect)

        ' Evaluates the data-binding expressions in the markup on every request. It runs before
        ' the Set_ helpers fill the lists.
        Page.DataBind()

        ' Stays 0 for a new article and round-trips to the postback through hdnArticleID.
        Dim intEditArticleID As Integer = 0

        ' Sets the formatting to the dateformat for the region
        oDateFormat.Region = intRegionID
        ' The connection and base URL must be set before GetKnowledgeBaseArticle or
        ' SetKnowledgeBaseArticle is called on this object.
        oKnowledgeBase.ConnectionString = strConnect
        oKnowledgeBase.KBBaseURL = oGlobalSettings.KBBaseURL

        If Not Page.IsPostBack Then

            ' Gets the KB section headings.
            Set_SectionHeadings()

            ' Without a numeric articleid the page opens as a new article, using any prefill from
            ' the call.
            If IsNumeric(Request.QueryString("articleid")) Then

                intEditArticleID = Request.QueryString("articleid")
                oKnowledgeBase.ArticleID = intEditArticleID

                ' Will retrieve the article, otherwise set the intEditArticleID to zero
                ' so it will be treated as a new post.
                If Not oKnowledgeBase.GetKnowledgeBaseArticle() Then
                    ' A failed load writes 0 into hdnArticleID, so the next save inserts instead
                    ' of updating.
                    intEditArticleID = 0
                Else
                    ' If the user does not have the appropriate rights, then operate based in the queueid of the call.
                    If Not blnAdmin Then
                        ' Verify that the user has the rights to view the article's queueid
                        If oKnowledgeBase.QueueID <> intQueueID Then
                            ' The article's queue must equal the queue the user acts for. With no
                            ' queue in the request intQueueID is 0, so access fails unless the
                            ' article's queue is also 0.
                            Response.Redirect("../../denied.aspx")
                        End If
                    End If

                End If


            Else

            End If

            'Set form values
            txtTitle.Text = oKnowledgeBase.ArticleTitle
            ' The five applies-to boxes map one-to-one onto ArticleGroup1 to ArticleGroup5 and are
            ' read back in the same order on save.
            txtAppliesTo1.Text = oKnowledgeBase.ArticleGroup1
            txtAppliesTo2.Text = oKnowledgeBase.ArticleGroup2
            txtAppliesTo3.Text = oKnowledgeBase.ArticleGroup3
            txtAppliesTo4.Text = oKnowledgeBase.ArticleGroup4
            txtAppliesTo5.Text = oKnowledgeBase.ArticleGroup5

            ' CDate(Nothing) is DateTime.MinValue, the default for an unset date. An unset entry
            ' date shows the current time instead.
            If oKnowledgeBase.ArticleDate = CDate(Nothing) Then
                txtDateEntered.Text = oDateFormat.DisplayShortFormat(Now, True)
            Else
                txtDateEntered.Text = oDateFormat.DisplayShortFormat(oKnowledgeBase.ArticleDate, True)
            End If

            ' The same MinValue test as above, applied to the last-update date.
            If oKnowledgeBase.ArticleUpDate = CDate(Nothing) Then
                txtLastUpdated.Text = oDateFormat.DisplayShortFormat(Now, True)
            Else
                txtLastUpdated.Text = oDateFormat.DisplayShortFormat(oKnowledgeBase.ArticleUpDate, True)
            End If

            ' These boxes are display only. The postback branch never reads either date from the
            ' form.
            txtDateEntered.Enabled = False
            txtLastUpdated.Enabled = False

            ' Set the hidden fields with the section values
            hdnSection1.Value = oKnowledgeBase.Section1
            ' The postback branch reads each section back from these hidden fields, so sections
            ' travel between requests only through them.
            hdnSection2.Value = oKnowledgeBase.Section2
            hdnSection3.Value = oKnowledgeBase.Section3
            hdnSection4.Value = oKnowledgeBase.Section4
            hdnSection5.Value = oKnowledgeBase.Section5
            hdnSection6.Value = oKnowledgeBase.Section6
            hdnSection7.Value = oKnowledgeBase.Section7

            ' Set the checkbox settings
            cboxEnablePublicAccess.Checked = oKnowledgeBase.EnablePublicAccess
            ' Each publish checkbox pairs with the section of the same number.
            cboxPublishSection1.Checked = oKnowledgeBase.PublishSection1
            cboxPublishSection2.Checked = oKnowledgeBase.PublishSection2
            cboxPublishSection3.Checked = oKnowledgeBase.PublishSection3
            cboxPublishSection4.Checked = oKnowledgeBase.PublishSection4
            cboxPublishSection5.Checked = oKnowledgeBase.PublishSection5
            cboxPublishSection6.Checked = oKnowledgeBase.PublishSection6
            cboxPublishSection7.Checked = oKnowledgeBase.PublishSection7

            ' Default the ddl to the logged on queue.
            If Not blnAdmin And intEditArticleID = 0 Then
                ' A non-administrator creating an article gets the owner list preset to the queue
                ' they act for. Everyone else gets the article's stored queue.
                Set_Queues(intQueueID)
            Else
                Set_Queues(oKnowledgeBase.QueueID)
            End If

            ' disable the editing on the queue if not administrator.
            If Not blnAdmin Then lstQueueOwner.Disabled = True

            ' Preselects the article's category, or leaves the placeholder selected when the
            ' category is 0 or not in the list.
            Set_Category(oKnowledgeBase.CategoryID)

            ' Carries the ID to the postback, where 0 means insert and anything else means update.
            hdnArticleID.Value = intEditArticleID.ToString
            ' The same system label is applied to both of the first two custom labels.
            lblCustLabel1.Text = oGlobalSettings.SysLabels("SysLabel22")
            lblCustLabel2.Text = oGlobalSettings.SysLabels("SysLabel22")
            lblCustLabel3.Text = oGlobalSettings.SysLabels("SysLabel8")
            ltQueueText.Text = oGlobalSettings.SysLabels("SysLabel8")

            'Load available / current queues
            Set_AvailableQueues()
            ' For a new article this lists whatever publishing rows exist for ArticleID 0.
            Set_CurrentQueues(intEditArticleID)

            Exit Sub

        Else

            ' The IsNumeric check guards the conversion of the posted hidden value. A non-numeric
            ' value skips saving entirely.
            If (blnAdmin Or blnHasRights) AndAlso IsNumeric(hdnArticleID.Value) Then

                intEditArticleID = hdnArticleID.Value

                ' If the user does not have administrator rights, the article being saved must belong to the user's queue.
                If Not blnAdmin AndAlso intEditArticleID <> 0 Then
                    ' A separate KnowledgeBase instance keeps this check from touching
                    ' oKnowledgeBase, which is about to be filled from the form. If the stored
                    ' article cannot be read, the check is skipped and the save goes ahead.
                    Dim oExistingArticle As New KnowledgeBase
                    oExistingArticle.ConnectionString = strConnect
                    oExistingArticle.KBBaseURL = oGlobalSettings.KBBaseURL
                    oExistingArticle.ArticleID = intEditArticleID
                    If oExistingArticle.GetKnowledgeBaseArticle() Then
                        If oExistingArticle.QueueID <> intQueueID Then
                            Response.Redirect("../../denied.aspx")
                        End If
                    End If
                    oExistingArticle = Nothing
                End If

                oKnowledgeBase.ArticleID = intEditArticleID
                oKnowledgeBase.ArticlePrefix = strKBArticlePrefix

                ' On saving of the article the ArticleID from the hidden field will populate in to the oKnowledgeBase.ArticleID property.
                ' Then it is set for a new knowledgebase article if the ArticleID is 0- otherwise it is updated in the function below.
                oKnowledgeBase.ArticleTitle = txtTitle.Text
                ' The applies-to boxes are written back in the same order they were filled.
                oKnowledgeBase.ArticleGroup1 = txtAppliesTo1.Text
                oKnowledgeBase.ArticleGroup2 = txtAppliesTo2.Text
                oKnowledgeBase.ArticleGroup3 = txtAppliesTo3.Text
                oKnowledgeBase.ArticleGroup4 = txtAppliesTo4.Text
                oKnowledgeBase.ArticleGroup5 = txtAppliesTo5.Text
                ' Only administrators choose the owner. CInt on the "{ Select Below }" item gives
                ' -1. A non-administrator's posted owner value is ignored and intQueueID is used
                ' instead.
                If blnAdmin Then
                    oKnowledgeBase.QueueID = CInt(lstQueueOwner.Value)
                Else
                    oKnowledgeBase.QueueID = intQueueID
                End If
                ' The category placeholder posts "0", so an article saved without a choice gets
                ' CategoryID 0.
                oKnowledgeBase.CategoryID = CInt(lstCategory.Value)

                ' Remove the inappropriate tags from the KB article
                oKnowledgeBase.Section1 = RemoveInappropriateHTMLTags(hdnSection1.Value)
                ' Every section passes through the BODY tag stripper before it is saved.
                oKnowledgeBase.Section2 = RemoveInappropriateHTMLTags(hdnSection2.Value)
                oKnowledgeBase.Section3 = RemoveInappropriateHTMLTags(hdnSection3.Value)
                oKnowledgeBase.Section4 = RemoveInappropriateHTMLTags(hdnSection4.Value)
                oKnowledgeBase.Section5 = RemoveInappropriateHTMLTags(hdnSection5.Value)
                oKnowledgeBase.Section6 = RemoveInappropriateHTMLTags(hdnSection6.Value)
                oKnowledgeBase.Section7 = RemoveInappropriateHTMLTags(hdnSection7.Value)

                ' checkbox values
                oKnowledgeBase.EnablePublicAccess = cboxEnablePublicAccess.Checked
                ' Each publish flag is taken straight from its checkbox. An unchecked box saves
                ' False.
                oKnowledgeBase.PublishSection1 = cboxPublishSection1.Checked
                oKnowledgeBase.PublishSection2 = cboxPublishSection2.Checked
                oKnowledgeBase.PublishSection3 = cboxPublishSection3.Checked
                oKnowledgeBase.PublishSection4 = cboxPublishSection4.Checked
                oKnowledgeBase.PublishSection5 = cboxPublishSection5.Checked
                oKnowledgeBase.PublishSection6 = cboxPublishSection6.Checked
                oKnowledgeBase.PublishSection7 = cboxPublishSection7.Checked

                ' Saves the article: ArticleID 0 creates a new one, and any other ID updates the
                ' existing one.
                oKnowledgeBase.SetKnowledgeBaseArticle()

                ' Will only get this populated if the article is new.
                intEditArticleID = oKnowledgeBase.ArticleID
                ' Storing the new ID means a further save from the same window updates the article
                ' rather than inserting a second one.
                hdnArticleID.Value = intEditArticleID.ToString

                'Remove any existing queues
                Delete_KnowledgeBaseQueues(intEditArticleID)

                ' Queue rows are replaced in full: all are deleted first, then the posted list is
                ' inserted. An empty hdnMemlist leaves the article with no publishing queues. For
                ' example, "4,7" inserts two rows.
                If hdnMemlist.Value <> "" Then

                    'load member list
                    strMemlist = Split(hdnMemlist.Value, ",")

                    'Assign queues to the article
                    Assign_KnowledgeBaseQueues(intEditArticleID, strMemlist)

                End If

            End If

            ' Only a posted value of 1 keeps the window open. Any other value, or a non-numeric
            ' one, closes it after saving.
            If IsNumeric(hdnSaveMode.Value) Then
                If CInt(hdnSaveMode.Value) = 1 Then
                    blnDisplay = False
                End If
            End If

            If blnDisplay Then
                ' Close this page if the user has selected to close the window.
                Dim oClientUtils As New ClientUtils
                ' Closes the editor window after saving. Exit Sub then skips the queue reload
                ' below.
                oClientUtils.CloseThisWindow(Me)

                Exit Sub
            Else
                'Load Current Queues
                Set_CurrentQueues(intEditArticleID)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Reads one headings row into the seven labels. A missing row and a NULL column both show "Not
    ''' Set". Always returns True.
    ''' </summary>
    Public Function Set_SectionHeadings() As Boolean

        Dim strSQL As String
        strSQL = "SELECT Section1, Section2, Section3, Section4, Section5, Section6, Section7 FROM tbl_kbsections WHERE KBID = 1 AND SectionID = 1"

        ' The reader stays open until the Close call after all seven labels are set.
        Dim dr As SqlDataReader = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)

        If dr.Read Then

            ' Set Section 1 Heading
            If Not IsDBNull(dr.Item("Section1")) Then
                lblSectionHeading1.Text = dr.Item("Section1")
            Else
                lblSectionHeading1.Text = "Not Set"
            End If

            ' Set Section 2 Heading
            If Not IsDBNull(dr.Item("Section2")) Then
                lblSectionHeading2.Text = dr.Item("Section2")
            Else
                lblSectionHeading2.Text = "Not Set"
            End If

            ' Set Section 3 Heading
            If Not IsDBNull(dr.Item("Section3")) Then
                lblSectionHeading3.Text = dr.Item("Section3")
            Else
                lblSectionHeading3.Text = "Not Set"
            End If

            ' Set Section 4 Heading
            If Not IsDBNull(dr.Item("Section4")) Then
                lblSectionHeading4.Text = dr.Item("Section4")
            Else
                lblSectionHeading4.Text = "Not Set"
            End If

            ' Set Section 5 Heading
            If Not IsDBNull(dr.Item("Section5")) Then
                lblSectionHeading5.Text = dr.Item("Section5")
            Else
                lblSectionHeading5.Text = "Not Set"
            End If

            ' Set Section 6 Heading
            If Not IsDBNull(dr.Item("Section6")) Then
                lblSectionHeading6.Text = dr.Item("Section6")
            Else
                lblSectionHeading6.Text = "Not Set"
            End If

            ' Set Section 7 Heading
            If Not IsDBNull(dr.Item("Section7")) Then
                lblSectionHeading7.Text = dr.Item("Section7")
            Else
                lblSectionHeading7.Text = "Not Set"
            End If

        Else

            ' Headings not set in the database.
            lblSectionHeading1.Text = "Not Set"
            lblSectionHeading2.Text = "Not Set"
            lblSectionHeading3.Text = "Not Set"
            lblSectionHeading4.Text = "Not Set"
            lblSectionHeading5.Text = "Not Set"
            lblSectionHeading6.Text = "Not Set"
            lblSectionHeading7.Text = "Not Set"

        End If

        dr.Close()
        dr = Nothing

        Return True

    End Function

    Public Function Set_Category(ByVal intListValue As Integer) As Boolean

        Dim db As SqlDatabase
        ' Overwrites the page-level strSQL field. Categories come back sorted by title.
        strSQL = "SELECT CategoryID, CategoryTitle From tbl_kbcategory WHERE KBID = 1 ORDER BY CategoryTitle"
        db = New SqlDatabase(strConnect)

        Dim ds As New DataSet
        Dim lndx As Integer

        ds = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstCategory.DataSource = ds.Tables(0).DefaultView
        lstCategory.DataValueField = "CategoryID"
        lstCategory.DataTextField = "CategoryTitle"
        lstCategory.DataBind()

        ' The placeholder is inserted after DataBind so it stays first, and it stays selected when
        ' no match is found.
        lstCategory.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        If intListValue <> 0 Then

            ' For example, intListValue 5 found as the third bound item sits at index 3 because of
            ' the placeholder, so index 3 is selected.
            lndx = lstCategory.Items.IndexOf(lstCategory.Items.FindByValue(intListValue.ToString()))

            If Not lndx = -1 Then
                lstCategory.SelectedIndex = lndx
            End If

        End If

        ds.Dispose()
        ds = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Lists every queue regardless of status. Rows with a NULL name are skipped, and each item's
    ''' value is the QueueID as a string.
    ''' </summary>
    Public Function Set_AvailableQueues() As Boolean

        Dim strName As String

        strSQL = "SELECT tbl_Queues.QueueID, tbl_Queues.QueueName FROM tbl_Queues ORDER BY QueueName"
        Dim drMem As SqlDataReader = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)

        lstAvailable.Items.Clear()

        While (drMem.Read())
            If Not IsDBNull(drMem.Item("QueueName")) Then
                strName = drMem.Item("QueueName")
                lstAvailable.Items.Add(New ListItem(strName, CInt(drMem.Item("QueueID")).ToString))
            End If
        End While

        lstAvailable.DataBind()
        drMem.Close()
        drMem = Nothing

        Return True

    End Function

    ''' <summary>
    ''' The LEFT OUTER JOIN keeps publishing rows whose queue no longer exists. Those rows have a
    ''' NULL QueueName and are dropped by the IsDBNull test, so they never appear in the list.
    ''' </summary>
    Public Function Set_CurrentQueues(ByVal intArticleID As Integer) As Boolean

        Dim strName As String

        strSQL = "SELECT tbl_kbqueuepublishing.QueueID, tbl_Queues.QueueName FROM tbl_kbqueuepublishing LEFT OUTER JOIN tbl_Queues ON tbl_kbqueuepublishing.QueueID = tbl_Queues.QueueID WHERE tbl_kbqueuepublishing.ArticleID = " & intArticleID.ToString & " ORDER BY QueueName"
        Dim drMem As SqlDataReader = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)

        lstCurrent.Items.Clear()

        While (drMem.Read())
            If Not IsDBNull(drMem.Item("QueueName")) Then
                strName = drMem.Item("QueueName")
                lstCurrent.Items.Add(New ListItem(strName, CInt(drMem.Item("QueueID")).ToString))
            End If
        End While

        lstCurrent.DataBind()
        drMem.Close()
        drMem = Nothing

        Return True

    End Function


    ''' <summary>
    ''' Only queues with QueueStatus = 1 are loaded, into both lstQueueOwner and lstQueue. If the
    ''' article's queue is not among them, the "-1" placeholder stays selected.
    ''' </summary>
    Public Function Set_Queues(ByVal intListValue As Integer) As Boolean

        Dim db As SqlDatabase
        strSQL = "SELECT QueueID, QueueName FROM tbl_Queues WHERE QueueStatus = 1"
        db = New SqlDatabase(strConnect)

        Dim ds As New DataSet
        Dim lndx As Integer

        ds = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstQueueOwner.DataSource = ds.Tables(0).DefaultView
        lstQueueOwner.DataValueField = "QueueID"
        lstQueueOwner.DataTextField = "QueueName"
        lstQueueOwner.DataBind()

        lstQueue.DataSource = ds.Tables(0).DefaultView
        lstQueue.DataValueField = "QueueID"
        lstQueue.DataTextField = "QueueName"
        lstQueue.DataBind()

        lstQueueOwner.Items.Insert(0, New ListItem("{ Select Below }", "-1"))
        lstQueue.Items.Insert(0, New ListItem("{ Select Below }", "-1"))
        ' lstQueue always starts on its placeholder. Only lstQueueOwner is preselected below.
        lstQueue.SelectedIndex = 0

        If intListValue <> 0 Then

            lndx = lstQueueOwner.Items.IndexOf(lstQueueOwner.Items.FindByValue(intListValue.ToString()))

            If Not lndx = -1 Then
                lstQueueOwner.SelectedIndex = lndx
            End If

        End If

        ds.Dispose()
        ds = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Runs one INSERT per list element, with the queue ID passed as a parameter. For example,
    ''' article 12 with {"4","7"} inserts (12,4) and (12,7). A non-numeric element makes CInt throw,
    ''' and rows inserted before it remain.
    ''' </summary>
    Public Function Assign_KnowledgeBaseQueues(ByVal intArticleID As Integer, ByVal MemList As Array) As Boolean

        Dim db As SqlDatabase

        db = New SqlDatabase(strConnect)

        Dim strFields As String
        Dim strValues As String
        Dim strSQL As String

        Dim lcount As Integer
        Dim tcount As Integer

        strFields = "(ArticleID, QueueID)"

        For tcount = 0 To MemList.Length - 1

            strValues = "(" & intArticleID.ToString & ", @QueueID)"
            strSQL = "INSERT INTO tbl_kbqueuepublishing " & strFields & " VALUES " & strValues

            Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmd, "@QueueID", DbType.Int32, CInt(MemList(tcount)))

            lcount += db.ExecuteNonQuery(cmd)

        Next

        db = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Removes every publishing row for the article. Callers insert the new set afterwards.
    ''' </summary>
    Public Function Delete_KnowledgeBaseQueues(ByVal intArticleID As Integer) As Boolean

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim strSQL As String = "DELETE FROM tbl_kbqueuepublishing WHERE ArticleID = " & intArticleID.ToString
        db.ExecuteNonQuery(CommandType.Text, strSQL)
        Return True

    End Function

    ''' <summary>
    ''' Removes all occurrences of exactly &lt;BODY&gt; and &lt;/BODY&gt;, in any letter case
    ''' because of CompareMethod.Text. Every other tag is left unchanged.
    ''' </summary>
    Public Function RemoveInappropriateHTMLTags(ByVal strInString As String) As String

        ' *** FUNCTION TO REMOVE INAPPROPRIATE HTML TAGS IN KNOWLEDGE BASE SECTIONS ***

        ' Remove unrequired <BODY> tags
        strInString = Replace(strInString, "<BODY>", "", 1, -1, CompareMethod.Text)
        strInString = Replace(strInString, "</BODY>", "", 1, -1, CompareMethod.Text)

        Return strInString

    End Function

End Class
