Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

' KnowledgeBase (003's class, built here once): what 009's article pages add to it.
Partial Public Class KnowledgeBase

    ''' <summary>
    ''' With the knowledge base restricted to departments (KBSearchModule 3): True when the user is a
    ''' member of the queue the article is posted to, or the article is posted to no queue.
    ''' </summary>
    Public Function IsUserAllowed(ByVal intArticleID As Integer, ByVal intUserID As Integer) As Boolean
        Dim oDB As New SqlDatabase(strConnectionString)
        Dim oCmd As DbCommand = oDB.GetSqlStringCommand( _
            "SELECT a.QueueID, (SELECT COUNT(*) FROM tbl_QueueUsers qu WHERE qu.QueueID = a.QueueID AND qu.UserID = @UserID) AS Member " & _
            "FROM tbl_kbarticles a WHERE a.ArticleID = @ArticleID")
        oDB.AddInParameter(oCmd, "@ArticleID", DbType.Int32, intArticleID)
        oDB.AddInParameter(oCmd, "@UserID", DbType.Int32, intUserID)
        Using drArticle As IDataReader = oDB.ExecuteReader(oCmd)
            If Not drArticle.Read Then Return False
            If IsDBNull(drArticle("QueueID")) OrElse CInt(drArticle("QueueID")) = 0 Then Return True
            Return CInt(drArticle("Member")) > 0
        End Using
    End Function

End Class
