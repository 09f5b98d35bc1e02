Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI.WebControls

''' <summary>
''' The knowledge base search (search.aspx): finds the articles whose title or sections
''' hold the text typed, and lists them with links to kbview.aspx. With KBPublicAccessOnly=1 only
''' public articles are listed, as kbview shows only those.
''' </summary>
Public Class KnowledgeBaseControl
    Inherits System.Web.UI.UserControl

    Protected WithEvents txtSearch As TextBox
    Protected WithEvents btnSearch As Button
    Protected WithEvents lblResults As Label
    Protected WithEvents dgResults As DataGrid

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Show_Results(txtSearch.Text.Trim)
    End Sub

    ''' <summary>
    ''' Binds the matching articles to dgResults and returns how many there are. An empty search
    ''' text lists nothing.
    ''' </summary>
    Public Function Show_Results(ByVal strSearch As String) As Integer
        Dim oSql As SqlDatabase
        Dim dsDataset As DataSet
        Dim strSQL As String = ""
        Dim intCount As Integer = 0

        If strSearch = "" Then
            lblResults.Text = "Type a word or phrase to search for."
            dgResults.Visible = False
            Return 0
        End If

        oSql = New SqlDatabase(System.Web.Configuration.WebConfigurationManager.ConnectionStrings("KBDSN").ConnectionString)

        strSQL = "SELECT ArticleID, ArticleNum, ArticleTitle, ArticleUpdate FROM tbl_kbarticles " & _
                 "WHERE (ArticleTitle LIKE @Search OR Section1 LIKE @Search OR Section2 LIKE @Search " & _
                 "OR Section3 LIKE @Search OR Section4 LIKE @Search OR Section5 LIKE @Search OR Section6 LIKE @Search OR Section7 LIKE @Search)"
        If System.Configuration.ConfigurationManager.AppSettings("KBPublicAccessOnly") = "1" Then
            strSQL = strSQL & " AND EnablePublicAccess = 1"
        End If
        strSQL = strSQL & " ORDER BY ArticleTitle"

        Dim oCommand As System.Data.Common.DbCommand = oSql.GetSqlStringCommand(strSQL)
        oSql.AddInParameter(oCommand, "@Search", DbType.String, "%" & strSearch & "%")
        dsDataset = oSql.ExecuteDataSet(oCommand)

        intCount = dsDataset.Tables(0).Rows.Count
        dgResults.DataSource = dsDataset.Tables(0).DefaultView
        dgResults.DataBind()
        dgResults.Visible = intCount > 0
        If intCount = 0 Then
            lblResults.Text = "No articles were found for """ & Server.HtmlEncode(strSearch) & """."
        Else
            lblResults.Text = intCount.ToString & " article(s) found for """ & Server.HtmlEncode(strSearch) & """."
        End If

        dsDataset.Dispose()
        oSql = Nothing
        Return intCount
    End Function

End Class
