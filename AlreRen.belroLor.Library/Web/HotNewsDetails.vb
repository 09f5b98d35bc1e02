' Loads and saves one row of tbl_HotNews through the Enterprise Library SqlDatabase, and
' ConnectionString must be set first. GetHotNewsItem fills the public properties from the row and
' pulls the queue with a subquery. SetHotNewsItem writes those same properties back, choosing
' insert or update by NewsID and reading the resulting ID from the statement's last SELECT.
' QueueID is read but never written here, and DateEntered is only filled by a load.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' One hot news item (tbl_HotNews) with the queue it is published to (the first of its rows in
''' tbl_HotNewsQueuePublishing; 009's manage_news page rewrites those rows after a save).
''' GetHotNewsItem loads NewsID; SetHotNewsItem saves it, a NewsID of 0 making a new item, and returns
''' the item's NewsID. tbl_HotNews keeps no date of the last edit, so LastEdit stays Nothing.
''' </summary>
Public Class HotNewsDetails

    Public Property ConnectionString As String
    Public Property NewsID As Integer
    Public Property NewsTitle As String = ""
    Public Property NewsItem As String = ""
    Public Property CategoryID As Integer
    Public Property NewsColour As Integer
    Public Property QueueID As Integer
    Public Property NewsPublish As Boolean
    Public Property EnablePublicAccess As Boolean
    Public Property NewsStartDate As Date
    Public Property NewsEndDate As Date

    ''' <summary>
    ''' Filled only by GetHotNewsItem; a save that inserts stamps the column with GETDATE() but does
    ''' not update this field.
    ''' </summary>
    Private datDateEntered As Date
    Public ReadOnly Property DateEntered As Date
        Get
            Return datDateEntered
        End Get
    End Property

    Public ReadOnly Property LastEdit As Date
        Get
            Return Nothing
        End Get
    End Property

    Public Function GetHotNewsItem() As Boolean
        Dim oDB As New SqlDatabase(ConnectionString)
        Dim oCmd As DbCommand = oDB.GetSqlStringCommand( _
            "SELECT NewsTitle, NewsItem, CategoryID, NewsColour, NewsPublish, EnablePublicAccess, NewsStartDate, NewsEndDate, DateEntered, " & _
            "(SELECT TOP 1 QueueID FROM tbl_HotNewsQueuePublishing WHERE tbl_HotNewsQueuePublishing.NewsID = tbl_HotNews.NewsID) AS QueueID " & _
            "FROM tbl_HotNews WHERE NewsID = @NewsID")
        oDB.AddInParameter(oCmd, "@NewsID", DbType.Int32, NewsID)
        Using dr As IDataReader = oDB.ExecuteReader(oCmd)
            ' No row leaves every property as it was and returns False.
            If Not dr.Read Then Return False
            NewsTitle = If(IsDBNull(dr("NewsTitle")), "", CStr(dr("NewsTitle")))
            NewsItem = If(IsDBNull(dr("NewsItem")), "", CStr(dr("NewsItem")))
            CategoryID = If(IsDBNull(dr("CategoryID")), 0, CInt(dr("CategoryID")))
            NewsColour = If(IsDBNull(dr("NewsColour")), 0, CInt(dr("NewsColour")))
            ' NewsPublish is kept as an integer: any non-zero value reads as True, and
            ' SetHotNewsItem writes 1 or 0.
            NewsPublish = Not IsDBNull(dr("NewsPublish")) AndAlso CInt(dr("NewsPublish")) <> 0
            EnablePublicAccess = Not IsDBNull(dr("EnablePublicAccess")) AndAlso CBool(dr("EnablePublicAccess"))
            ' A NULL date becomes Nothing, i.e. Date.MinValue; SetHotNewsItem turns that value
            ' back into NULL, so an unset date round-trips.
            NewsStartDate = If(IsDBNull(dr("NewsStartDate")), Nothing, CDate(dr("NewsStartDate")))
            NewsEndDate = If(IsDBNull(dr("NewsEndDate")), Nothing, CDate(dr("NewsEndDate")))
            datDateEntered = If(IsDBNull(dr("DateEntered")), Nothing, CDate(dr("DateEntered")))
            QueueID = If(IsDBNull(dr("QueueID")), 0, CInt(dr("QueueID")))
        End Using
        Return True
    End Function

    Public Function SetHotNewsItem() As Integer
        Dim oDB As New SqlDatabase(ConnectionString)
        Dim oCmd As DbCommand
        ' 0 picks the insert; any other value updates that NewsID.
        If NewsID = 0 Then
            ' tbl_HotNews.NewsID is no identity: the next number is taken in the same statement.
            oCmd = oDB.GetSqlStringCommand( _
                "DECLARE @NewID int; SELECT @NewID = ISNULL(MAX(NewsID), 0) + 1 FROM tbl_HotNews; " & _
                "INSERT INTO tbl_HotNews (NewsID, NewsTitle, NewsItem, CategoryID, NewsColour, NewsPublish, EnablePublicAccess, NewsStartDate, NewsEndDate, DateEntered) " & _
                "VALUES (@NewID, @NewsTitle, @NewsItem, @CategoryID, @NewsColour, @NewsPublish, @EnablePublicAccess, @NewsStartDate, @NewsEndDate, GETDATE()); SELECT @NewID")
        Else
            ' If no row has this NewsID the UPDATE changes nothing, but the trailing SELECT still
            ' returns @NewsID, so the result does not show whether a row was found.
            oCmd = oDB.GetSqlStringCommand( _
                "UPDATE tbl_HotNews SET NewsTitle = @NewsTitle, NewsItem = @NewsItem, CategoryID = @CategoryID, NewsColour = @NewsColour, " & _
                "NewsPublish = @NewsPublish, EnablePublicAccess = @EnablePublicAccess, NewsStartDate = @NewsStartDate, NewsEndDate = @NewsEndDate " & _
                "WHERE NewsID = @NewsID; SELECT @NewsID")
            oDB.AddInParameter(oCmd, "@NewsID", DbType.Int32, NewsID)
        End If
        ' If(…, "") sends an empty string instead of NULL when the property was set to Nothing.
        oDB.AddInParameter(oCmd, "@NewsTitle", DbType.String, If(NewsTitle, ""))
        oDB.AddInParameter(oCmd, "@NewsItem", DbType.String, If(NewsItem, ""))
        oDB.AddInParameter(oCmd, "@CategoryID", DbType.Int32, CategoryID)
        oDB.AddInParameter(oCmd, "@NewsColour", DbType.Int32, NewsColour)
        oDB.AddInParameter(oCmd, "@NewsPublish", DbType.Int32, If(NewsPublish, 1, 0))
        oDB.AddInParameter(oCmd, "@EnablePublicAccess", DbType.Boolean, EnablePublicAccess)
        ' NewsStartDate = Nothing is True for Date.MinValue, e.g. a date never set or loaded from
        ' NULL, and that case sends DBNull; CObj gives both branches of If the type Object.
        oDB.AddInParameter(oCmd, "@NewsStartDate", DbType.DateTime, If(NewsStartDate = Nothing, CObj(DBNull.Value), NewsStartDate))
        oDB.AddInParameter(oCmd, "@NewsEndDate", DbType.DateTime, If(NewsEndDate = Nothing, CObj(DBNull.Value), NewsEndDate))
        Using dr As IDataReader = oDB.ExecuteReader(oCmd)
            ' Both statements end in a SELECT of the ID, so the first column of the single result
            ' row is the new or existing NewsID; e.g. with MAX(NewsID) 41 an insert leaves NewsID
            ' at 42, and on an empty table at 1.
            If dr.Read Then NewsID = CInt(dr(0))
        End Using
        ' Returned as well as stored in NewsID, so the caller can use either.
        Return NewsID
    End Function

End Class
