' Searches knowledge-base articles by a queue and up to three levels of keys, after confirming the
' license covers module 8. Page_Load takes the queue and key IDs from the query string on the
' first request, or from the posted lists on a postback. It then rebuilds the cascading lists in
' order, Set_Queues and then Set_KeyList for levels 1, 2 and 3, with each level filtered by the
' choices above it. Any choice missing from its rebuilt list is reset to 0. Search runs once a
' queue and a primary key are chosen and binds the matching articles. intKBMode, kept across
' postbacks in hdnKBMode, decides in CheckArticle whether result rows show their link span.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class kb_keysetssearch
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' intKBMode is held as a field because CheckArticle reads it while Search binds the grid;
    ''' Page_Load keeps it at 0 or 1.
    ''' </summary>
    Private strKBBaseURL As String = String.Empty,
            intKBMode As Integer = 0,
            strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Public oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings = New AlreRen.belroLor.Library.GlobalSettings
    Public Property KBBaseURL() As String
        Get
            KBBaseURL = strKBBaseURL
        End Get
        Set(ByVal Value As String)
            strKBBaseURL = Value
        End Set
    End Property
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim lngQueueID As Integer = 0,
            lngKey1 As Integer = 0,
            lngKey2 As Integer = 0,
            lngKey3 As Integer = 0,
            blnIsLicnsdSess As Boolean = False

        ' CheckModule is consulted only when CheckLicenseKey succeeds; otherwise blnIsLicnsdSess
        ' stays False and the session is redirected.
        Dim oAppLicense As AlreRen.belroLor.Library.ApplicationLicense = New AlreRen.belroLor.Library.ApplicationLicense
        oAppLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If oAppLicense.CheckLicenseKey("") Then blnIsLicnsdSess = oAppLicense.CheckModule(8)
        oAppLicense = Nothing

        If blnIsLicnsdSess = False Then
            ' Response.Redirect ends the response by default, so the code below does not run for
            ' an unlicensed session.
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=8")
        End If

        ' Refreshed on every load, before Page.DataBind runs.
        strKBBaseURL = oGlobalSettings.KBBaseURL

        If Not Page.IsPostBack Then

            ' Normalised to 0 or 1: kbmode=1 gives 1, while kbmode=2, a non-numeric value or no
            ' value gives 0.
            If IsNumeric(Request.QueryString("kbmode")) Then
                intKBMode = CInt(Request.QueryString("kbmode"))
                If Not intKBMode = 1 Then intKBMode = 0
            Else
                intKBMode = 0
            End If

            ' Each ID defaults to 0 when absent or non-numeric, which later fails the search test
            ' or the list lookups.
            If IsNumeric(Request.QueryString("queueid")) Then lngQueueID = CInt(Request.QueryString("queueid"))
            If IsNumeric(Request.QueryString("key1")) Then lngKey1 = CInt(Request.QueryString("key1"))
            If IsNumeric(Request.QueryString("key2")) Then lngKey2 = CInt(Request.QueryString("key2"))
            If IsNumeric(Request.QueryString("key3")) Then lngKey3 = CInt(Request.QueryString("key3"))

        Else

            ' On postback the mode comes from the hidden field written at the end of the previous
            ' request, normalised the same way.
            If IsNumeric(hdnKBMode.Value) Then
                intKBMode = CInt(hdnKBMode.Value)
                If Not intKBMode = 1 Then intKBMode = 0
            Else
                intKBMode = 0
            End If

            ' The queue placeholder posts -1, so lngQueueID can be -1, and that later fails the
            ' lngQueueID > 0 test. The key lists are read by their form names, and their
            ' placeholders post 0.
            lngQueueID = CInt(lstQueue.Value)
            lngKey1 = CInt(Request.Form("lstKey1"))
            lngKey2 = CInt(Request.Form("lstKey2"))
            lngKey3 = CInt(Request.Form("lstKey3"))

        End If

        ' Written back each time so the next postback sees the same mode.
        hdnKBMode.Value = intKBMode.ToString

        ' Page.DataBind runs before the lists are refilled below, so the list contents come from
        ' the Set_ calls that follow, not from this bind.
        Page.DataBind()

        Set_Queues(lngQueueID)

        ' Each level is filtered by the levels above it, and a stale choice is cleared before the
        ' next level is queried. For example, if key1=4 is posted after the queue changes to one
        ' without key 4, FindByValue("4") fails, lngKey1 becomes 0, and level 2 is queried with
        ' PrimaryKeyID 0. The placeholder value "0" is always present, so a 0 stays 0.
        Set_KeyList(lngQueueID, 1, 0, 0, lngKey1)
        If lstKey1.Items.FindByValue(lngKey1.ToString) Is Nothing Then lngKey1 = 0

        Set_KeyList(lngQueueID, 2, lngKey1, 0, lngKey2)
        If lstKey2.Items.FindByValue(lngKey2.ToString) Is Nothing Then lngKey2 = 0
        Set_KeyList(lngQueueID, 3, lngKey1, lngKey2, lngKey3)
        If lstKey3.Items.FindByValue(lngKey3.ToString) Is Nothing Then lngKey3 = 0

        ' Key 2 and key 3 may be 0, and Search then matches 0 exactly rather than treating it as a
        ' wildcard.
        If lngQueueID > 0 And lngKey1 > 0 Then

            spanResultsHeader.Visible = True
            Search(lngQueueID, lngKey1, lngKey2, lngKey3)

        Else

            spanResultsHeader.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Requires an exact match on all four IDs. The WHERE conditions on tbl_kbkeysets columns drop
    ''' articles that have no key set, and DISTINCT collapses an article with several matching key
    ''' sets into one row.
    ''' </summary>
    Public Sub Search(ByVal intQueueID As Integer, ByVal intKey1 As Integer, ByVal intKey2 As Integer, ByVal intKey3 As Integer)

        Dim strSQL As String = String.Empty,
            intTotalRecords As Integer = 0,
            oDs As New DataSet

        strSQL = "SELECT DISTINCT " &
                 "dbo.tbl_kbarticles.ArticleID, dbo.tbl_kbarticles.ArticleNum, dbo.tbl_kbarticles.ArticleTitle " &
                 "FROM dbo.tbl_kbkeysets RIGHT OUTER JOIN " &
                 "dbo.tbl_kbarticles ON dbo.tbl_kbkeysets.ArticleID = dbo.tbl_kbarticles.ArticleID " &
                 "WHERE (dbo.tbl_kbkeysets.QueueID = " & intQueueID.ToString & ")" &
                 " AND (dbo.tbl_kbkeysets.PrimaryKeyID = " & intKey1.ToString & ")" &
                 " AND (dbo.tbl_kbkeysets.SecondaryKeyID = " & intKey2.ToString & ")" &
                 " AND (dbo.tbl_kbkeysets.TertiaryKeyID = " & intKey3.ToString & ")"

        oDs = New SqlDatabase(strConnect).ExecuteDataSet(CommandType.Text, strSQL)

        dgSearchResults.DataSource = oDs.Tables(0).DefaultView
        dgSearchResults.DataBind()

        intTotalRecords = oDs.Tables(0).Rows.Count

        oDs.Dispose()
        oDs = Nothing

        ltTotalRecords.Text = intTotalRecords.ToString

        ' With no rows, the results header shown by Page_Load is hidden again and a message is
        ' shown; otherwise any earlier message is cleared.
        If intTotalRecords > 0 Then

            ltSystemMsg.Text = ""

        Else

            spanResultsHeader.Visible = False
            ltSystemMsg.Text = "Sorry, no results were found."


        End If

    End Sub

    ''' <summary>
    ''' Lists only queues with QueueStatus = 1, in the order the database returns them. The
    ''' placeholder is added at index 0 with value -1 and selected by default, and intListValue
    ''' replaces that selection when it is non-zero and present.
    ''' </summary>
    Public Function Set_Queues(ByVal intListValue As Integer) As Boolean

        Dim oDS As New DataSet,
            strSQL As String = String.Empty,
            intIndex As Integer = 0

        strSQL = "SELECT QueueID, QueueName FROM tbl_Queues WHERE QueueStatus = 1"

        oDS = New SqlDatabase(strConnect).ExecuteDataSet(CommandType.Text, strSQL)

        lstQueue.DataSource = oDS.Tables(0).DefaultView

        lstQueue.DataValueField = "QueueID"
        lstQueue.DataTextField = "QueueName"

        lstQueue.DataBind()
        ' Inserted after DataBind, so the binding does not discard it.
        lstQueue.Items.Insert(0, New ListItem("{ Select Below }", "-1"))

        lstQueue.SelectedIndex = 0

        If intListValue <> 0 Then

            ' FindByValue returns Nothing for a missing value, IndexOf then gives -1, and the
            ' placeholder stays selected.
            intIndex = lstQueue.Items.IndexOf(lstQueue.Items.FindByValue(intListValue.ToString))

            If intIndex <> -1 Then lstQueue.SelectedIndex = intIndex

        End If

        oDS.Dispose()
        oDS = Nothing

        Return True

    End Function
    ''' <summary>
    ''' Builds the list for one key level from tbl_QueueKeySets. Level 1 is filtered by queue, level
    ''' 2 also by primary key, and level 3 also by secondary key. Each list is cleared, given a "0"
    ''' placeholder, filled with distinct rows and then set to intKeyValue if that value is present.
    ''' </summary>
    Public Function Set_KeyList(ByVal intQueueID As Integer, ByVal intKeyLevel As Integer, ByVal intParent1ID As Integer, ByVal intParent2ID As Integer, ByVal intKeyValue As Integer) As Boolean

        Dim oDS As New DataSet,
            strSQL As String = String.Empty,
            intIndex As Integer = 0,
            oReader As SqlDataReader,
            intTotalRecords As Integer = 0,
            strDataID As String = String.Empty,
            strDataName As String = String.Empty

        Select Case intKeyLevel

            Case 1

                strSQL = "SELECT DISTINCT tbl_QueueKeySets.PrimaryKeyID, tbl_PrimaryKeys.PrimaryKey " &
                    "From tbl_QueueKeySets INNER JOIN tbl_PrimaryKeys ON " &
                    "tbl_QueueKeySets.PrimaryKeyID = tbl_PrimaryKeys.PrimaryKeyID WHERE QueueID = " & intQueueID.ToString &
                    " Order By PrimaryKey"

                strDataID = "PrimaryKeyID"
                strDataName = "PrimaryKey"

            Case 2

                strSQL = "SELECT DISTINCT tbl_QueueKeySets.SecondaryKeyID, tbl_SecondaryKeys.SecondaryKey " &
                    "From tbl_QueueKeySets INNER JOIN tbl_SecondaryKeys ON " &
                    "tbl_QueueKeySets.SecondaryKeyID = tbl_SecondaryKeys.SecondaryKeyID WHERE QueueID = " & intQueueID.ToString &
                    " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString &
                    " Order By SecondaryKey"

                strDataID = "SecondaryKeyID"
                strDataName = "SecondaryKey"

            Case 3

                strSQL = "SELECT DISTINCT tbl_QueueKeySets.TertiaryKeyID, tbl_TertiaryKeys.TertiaryKey " &
                    "From tbl_QueueKeySets INNER JOIN tbl_TertiaryKeys ON " &
                    "tbl_QueueKeySets.TertiaryKeyID = tbl_TertiaryKeys.TertiaryKeyID WHERE QueueID = " & intQueueID.ToString &
                    " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString &
                    " AND tbl_QueueKeySets.SecondaryKeyID = " & intParent2ID.ToString &
                    " Order By TertiaryKey"

                strDataID = "TertiaryKeyID"
                strDataName = "TertiaryKey"

        End Select

        oReader = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)

        intTotalRecords = 0

        ' The second Select picks which list receives the rows, matching the query chosen by the
        ' first.
        Select Case intKeyLevel

            Case 1

                lstKey1.Items.Clear()
                lstKey1.Items.Add(New ListItem("{ Select Below }", "0"))

                Do While oReader.Read
                    intTotalRecords = intTotalRecords + 1
                    lstKey1.Items.Add(New ListItem(CStr(oReader(strDataName)), CStr(oReader(strDataID))))
                Loop

                lstKey1.DataBind()

                If intKeyValue <> 0 Then

                    intIndex = lstKey1.Items.IndexOf(lstKey1.Items.FindByValue(intKeyValue.ToString))

                    If intIndex <> -1 Then lstKey1.SelectedIndex = intIndex

                End If

            Case 2

                lstKey2.Items.Clear()

                lstKey2.Items.Add(New ListItem("{ Select Below }", "0"))

                Do While oReader.Read
                    intTotalRecords = intTotalRecords + 1
                    lstKey2.Items.Add(New ListItem(CStr(oReader(strDataName)), CStr(oReader(strDataID))))
                Loop

                If intKeyValue <> 0 Then

                    intIndex = lstKey2.Items.IndexOf(lstKey2.Items.FindByValue(intKeyValue.ToString))

                    If intIndex <> -1 Then lstKey2.SelectedIndex = intIndex

                End If

            Case 3

                lstKey3.Items.Clear()

                lstKey3.Items.Add(New ListItem("{ Select Below }", "0"))

                Do While oReader.Read
                    intTotalRecords = intTotalRecords + 1
                    lstKey3.Items.Add(New ListItem(CStr(oReader(strDataName)), CStr(oReader(strDataID))))
                Loop

                If intKeyValue <> 0 Then

                    intIndex = lstKey3.Items.IndexOf(lstKey3.Items.FindByValue(intKeyValue.ToString))

                    If intIndex <> -1 Then lstKey3.SelectedIndex = intIndex

                End If

        End Select

        oReader.Close()
        oReader = Nothing

        Return True

    End Function

    ''' <summary>
    ''' In mode 0 the spLinks span of every data row is hidden; in mode 1 it is left as declared.
    ''' This relies on Page_Load setting intKBMode before Search binds the grid.
    ''' </summary>
    Public Sub CheckArticle(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        Dim oLinks As HtmlControls.HtmlGenericControl

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim drvTemp As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            If intKBMode = 0 Then

                oLinks = CType(objArgs.Item.FindControl("spLinks"), System.Web.UI.HtmlControls.HtmlGenericControl)

                oLinks.Visible = False

            End If

        End If

    End Sub

    ''' <summary>
    ''' Converts HTML to plain text through utils1, cuts it to intLength characters and, when the
    ''' cut falls mid-word, extends it through the next space or period. For example, "Reset the
    ''' password now" with intLength 8 gives "Reset th"; the last character is 'h', so 'e' and ' '
    ''' are added and "Reset the " is returned. A cut ending in a space or period, or text no longer
    ''' than intLength, is returned unchanged.
    ''' </summary>
    Function ShortText(ByVal strInString As String, ByVal intLength As Integer) As String

        Dim strOutString As String = "",
            strTempString As String = "",
            strChar As String = "",
            intIndex As Integer = 0

        'clean text by removing tags
        strTempString = New AlreRen.belroLor.Library.utils1 With {.ConnectionString = oGlobalSettings.ConnectionString}.HTMLToPlainText(strInString)

        'extract the specificed number of characters
        strOutString = Mid(strTempString, 1, intLength)

        'if the length of the string is less than the text
        If Len(strOutString) > 0 And Len(strOutString) < Len(strTempString) Then

            'and the next character isn't a space or a period continue adding characters to the resulting text until a space or period is hit or all characters have been added

            If Not (Mid(strOutString, strOutString.Length, 1) = " " Or Mid(strOutString, strOutString.Length, 1) = ".") Then

                ' Scanning starts at the first character past the cut. The stopping space or
                ' period is kept, and if none remains, the rest of the text is appended.
                intIndex = strOutString.Length + 1

                Do

                    strChar = Mid(strTempString, intIndex, 1)
                    strOutString = strOutString & strChar
                    intIndex = intIndex + 1

                Loop Until (strChar = " " Or strChar = ".") Or intIndex > strTempString.Length

            Else

                'for spaces or periods don't add another character

            End If

        End If

        Return strOutString

    End Function

End Class
