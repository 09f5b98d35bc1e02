' Manages the key sets attached to one knowledge-base article, where each key set is a row in
' tbl_kbkeysets linking the article to a queue and three key IDs. A request with a body is handled
' as a change. Page_Load reads the posted IDs and calls Add_KBKeySet, or Delete_KBKeySet when
' delmode is 1. It then redirects back to this page for the same article, so the list is shown by
' a fresh GET. A request with no body lists the article's key sets through Show_KBKeySets, and
' CheckKBKeySet gives each grid row client-side click handlers that carry its KBKeySetID.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class kb_keysets
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set once in the constructor; each data method opens its own SqlDatabase with it.
    ''' </summary>
    Dim strConnect As String

    ''' <summary>
    ''' Supplies the SysLabels entries used as grid column headers in Show_KBKeySets.
    ''' </summary>
    Public oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings
    Public Sub New()

        strConnect = AppConfiguration.ConnectionStringSettings.ConnectionString
        oGlobalSettings = New AlreRen.belroLor.Library.GlobalSettings

    End Sub

    ''' <summary>
    ''' The branch tests Request.TotalBytes, not IsPostBack, so any request that carries a body is
    ''' processed as a change, whichever page posted it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim lngArticleID As Integer = 0,
            lngQueueID As Integer = 0,
            lngKey1 As Integer = 0,
            lngKey2 As Integer = 0,
            lngKey3 As Integer = 0,
            strKeyError As String = String.Empty,
            intKBKeySetID As Integer = 0,
            blnDelete As Boolean = False

        blnDelete = False

        If Request.TotalBytes <> 0 Then

            '1. Process Form
            '-----------------------------------------------------------------------------------------

            lngArticleID = CInt(Request.Form("articleid"))
            ' Like articleid above, these fields go straight through CInt, so each must be posted
            ' as a number even when deleting; an empty or non-numeric value makes CInt throw
            ' before anything is written.
            lngQueueID = CInt(Request.Form("queueid"))
            lngKey1 = CInt(Request.Form("key1"))
            lngKey2 = CInt(Request.Form("key2"))
            lngKey3 = CInt(Request.Form("key3"))

            ' Only a numeric delmode of exactly 1 selects deletion; an absent, non-numeric or
            ' other value leads to the add path.
            If IsNumeric(Request.Form("delmode")) Then
                If CInt(Request.Form("delmode")) = 1 Then
                    blnDelete = True
                End If
            End If

            ' Stays 0 when absent or non-numeric, in which case the delete runs with KBKeySetID =
            ' 0.
            If IsNumeric(Request.Form("kbkeysetid")) Then intKBKeySetID = CInt(Request.Form("kbkeysetid"))

            ' The add path ignores kbkeysetid, because Add_KBKeySet finds any existing row by its
            ' five IDs.
            If Not blnDelete Then

                Add_KBKeySet(lngArticleID, lngQueueID, lngKey1, lngKey2, lngKey3)

            Else

                Delete_KBKeySet(intKBKeySetID)

            End If

            ' Returns to the listing for the same article; that GET arrives with no body and takes
            ' the Else branch.
            Response.Redirect("kb_keysets.aspx?articleid=" & lngArticleID.ToString)

        Else

            'Page Load
            '-----------------------------------------------------------------------------------------------------------

            lngArticleID = CInt(Request.QueryString("articleid"))
            strKeyError = Trim(Request.QueryString("keyerror"))

            Show_KBKeySets(lngArticleID)

            Page.DataBind()

        End If

    End Sub

    ''' <summary>
    ''' Removes the row with the given KBKeySetID and returns True whether or not a row matched.
    ''' </summary>
    Function Delete_KBKeySet(ByVal intKBKeySetID As Integer) As Boolean

        Dim strSQL As String = String.Empty

        Dim oData As New SqlDatabase(strConnect)

        strSQL = "DELETE FROM tbl_kbkeysets WHERE KBKeySetID = " & intKBKeySetID.ToString

        oData.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True

    End Function

    ''' <summary>
    ''' Lists the article's key sets with their names. The LEFT OUTER JOINs keep a key set whose
    ''' queue or key ID has no lookup row; its name columns come back NULL and sort first under the
    ''' ORDER BY.
    ''' </summary>
    Function Show_KBKeySets(ByVal intArticleID As Integer) As Boolean

        Dim oDS As New DataSet,
            strSQL As String = String.Empty,
            oData As New SqlDatabase(strConnect)

        strSQL = "SELECT dbo.tbl_kbkeysets.KBKeySetID, dbo.tbl_kbkeysets.ArticleID, dbo.tbl_kbkeysets.QueueID, " &
                 "dbo.tbl_kbkeysets.PrimaryKeyID, dbo.tbl_kbkeysets.SecondaryKeyID, dbo.tbl_kbkeysets.TertiaryKeyID, " &
                 "dbo.tbl_Queues.QueueName, dbo.tbl_PrimaryKeys.PrimaryKey, dbo.tbl_SecondaryKeys.SecondaryKey, " &
                 "dbo.tbl_TertiaryKeys.TertiaryKey " &
                 "FROM dbo.tbl_kbkeysets LEFT OUTER JOIN dbo.tbl_SecondaryKeys ON " &
                 "dbo.tbl_kbkeysets.SecondaryKeyID = dbo.tbl_SecondaryKeys.SecondaryKeyID LEFT OUTER JOIN " &
                 "dbo.tbl_TertiaryKeys ON dbo.tbl_kbkeysets.TertiaryKeyID = dbo.tbl_TertiaryKeys.TertiaryKeyID LEFT OUTER JOIN " &
                 "dbo.tbl_PrimaryKeys ON dbo.tbl_kbkeysets.PrimaryKeyID = dbo.tbl_PrimaryKeys.PrimaryKeyID LEFT OUTER JOIN " &
                 "dbo.tbl_Queues ON dbo.tbl_kbkeysets.QueueID = dbo.tbl_Queues.QueueID " &
                 "WHERE dbo.tbl_kbkeysets.ArticleID = " & intArticleID.ToString &
                 " ORDER BY QueueName, PrimaryKey, SecondaryKey, TertiaryKey"

        oDS = oData.ExecuteDataSet(CommandType.Text, strSQL)

        dgKBKeySets.GridLines = GridLines.None
        dgKBKeySets.DataSource = oDS.Tables(0).DefaultView
        dgKBKeySets.DataBind()

        ' Columns 1 to 4 take their headers from SysLabels after binding, so the grid must declare
        ' at least five columns or these indexes throw.
        dgKBKeySets.Columns(1).HeaderText = CStr(oGlobalSettings.SysLabels("SysLabel8"))
        dgKBKeySets.Columns(2).HeaderText = CStr(oGlobalSettings.SysLabels("SysLabel12"))
        dgKBKeySets.Columns(3).HeaderText = CStr(oGlobalSettings.SysLabels("SysLabel13"))
        dgKBKeySets.Columns(4).HeaderText = CStr(oGlobalSettings.SysLabels("SysLabel14"))


        oDS.Dispose()
        oDS = Nothing

        Return True

    End Function
    ''' <summary>
    ''' Upserts on the full five-ID tuple. It returns True when a matching row already existed and
    ''' False when it inserted one. For example, posting article 5, queue 2 and keys 3, 7, 0 twice
    ''' inserts on the first call (False); the second call finds that row (True), and one row
    ''' remains.
    ''' </summary>
    Function Add_KBKeySet(ByVal intArticleID As Integer, ByVal intQueueID As Integer, ByVal intPrimaryKeyID As Integer, ByVal intSecondaryKeyID As Integer, ByVal intTertiaryKeyID As Integer) As Boolean

        Dim strColumns As String = String.Empty,
            strValues As String = String.Empty,
            strSQL As String = String.Empty,
            intExisting As Integer = 0,
            blnFound As Boolean = False

        blnFound = False

        Dim oData As New SqlDatabase(strConnect)

        'Check to In case Record was changed in another window
        '----------------------------------------------------------------------

        strSQL = "SELECT KBKeySetID " &
                 "FROM tbl_kbkeysets " &
                 "WHERE (ArticleID = " & intArticleID.ToString &
                 " AND QueueID = " & intQueueID.ToString &
                 " AND PrimaryKeyID = " & intPrimaryKeyID.ToString &
                 " AND SecondaryKeyID = " & intSecondaryKeyID.ToString &
                 " AND TertiaryKeyID = " & intTertiaryKeyID.ToString & ")"

        ' Only the first matching row is read, so if duplicates already exist, only that one is
        ' updated.
        Dim reader As SqlDataReader = oData.ExecuteReader(CommandType.Text, strSQL)

        If reader.Read Then

            blnFound = True

            intExisting = CInt(reader.Item("KBKeySetID"))

        End If

        ' The reader is released before the write command is issued.
        reader.Close()

        reader = Nothing

        If Not blnFound Then

            strColumns = "(ArticleID, QueueID, PrimaryKeyID, SecondaryKeyID, TertiaryKeyID)"

            strValues = "(" & intArticleID.ToString & ", " &
                              intQueueID.ToString & ", " &
                              intPrimaryKeyID.ToString & ", " &
                              intSecondaryKeyID.ToString & ", " &
                              intTertiaryKeyID.ToString & ")"


            strSQL = "INSERT INTO tbl_kbkeysets " & strColumns & " VALUES " & strValues

        Else

            ' The UPDATE writes back the same values it matched on, so the row's content is
            ' unchanged.
            strSQL = "UPDATE tbl_kbkeysets Set " &
                         "ArticleID = " & intArticleID.ToString & ", " &
                         "QueueID = " & intQueueID.ToString & ", " &
                         "PrimaryKeyID = " & intPrimaryKeyID.ToString & ", " &
                         "SecondaryKeyID = " & intSecondaryKeyID.ToString & ", " &
                         "TertiaryKeyID = " & intTertiaryKeyID.ToString &
                         " WHERE KBKeySetID = " & intExisting.ToString

        End If

        oData.ExecuteNonQuery(CommandType.Text, strSQL)

        oData = Nothing

        Return blnFound

    End Function

    ''' <summary>
    ''' Grid item handler. Header, footer and pager items are skipped. Each data row calls
    ''' cmdRecordClick or cmdRecordDblClick with its KBKeySetID as a quoted string, and a NULL ID
    ''' becomes '0'. DataItem is filled only while the grid is being bound, so this works only when
    ''' raised during binding.
    ''' </summary>
    Public Sub CheckKBKeySet(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim intKBKeySetID As Integer = 0

            Dim drvTemp As DataRowView = objArgs.Item.DataItem

            If Not IsDBNull(drvTemp.Item("KBKeySetID")) Then intKBKeySetID = CInt(drvTemp.Item("KBKeySetID"))

            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & intKBKeySetID.ToString & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & intKBKeySetID.ToString & "');"

        End If

    End Sub

End Class
