' Holds one knowledge base article in memory and moves it to and from a SQL Server database
' through the Enterprise Library SqlDatabase wrapper. A caller sets ConnectionString and the key
' fields, then calls GetKnowledgeBaseArticle to fill every other field from tbl_kbarticles and its
' lookup tables. Alternatively, the caller fills the fields itself and calls
' SetKnowledgeBaseArticle, which inserts a new row under a freshly counted ArticleID or updates
' the existing row. SetFeedback works apart from the article fields and keeps per-article hit and
' vote totals in tbl_kblog. All state lives in the private fields behind the properties, so a load
' followed by edits and a save writes back the loaded values. Free text reaches SQL as parameters,
' while integers, flags and timestamps are written into the SQL text.
Imports System
Imports System.Data.Common
Imports System.Data.SqlTypes
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient

''' <summary>
''' One instance per article. Nothing resets the fields between calls, so values from an earlier
''' load survive into later calls unless a later call overwrites them.
''' </summary>
Public Class KnowledgeBase

''' <summary>
''' Must be set before any of the three database methods, since each builds its SqlDatabase from it.
''' </summary>
Private strConnectionString As String
''' <summary>
''' Only GetKnowledgeBaseArticle reads this; it hands the value to DateFormatTools before the
''' display dates are formatted.
''' </summary>
Private intRegionID As Integer
Private intArticleID As Integer
Private intKnowledgeBaseID As Integer
Private intCategoryID As Integer
Private intQueueID As Integer
''' <summary>
''' These are the raw timestamps from the article row. Saving never writes them back: an insert
''' stamps both columns with the current time and an update stamps only ArticleUpdate.
''' </summary>
Private datArticleDate As Date
Private datArticleUpdate As Date
''' <summary>
''' Each string is assigned only when its matching date column is not null. A null column leaves the
''' previous string in place.
''' </summary>
Private strDateCreated As String
Private strDateLastReviewed As String

''' <summary>
''' Category and Queue are display names looked up during a load. Saving writes only CategoryID and
''' QueueID.
''' </summary>
Private strCategory As String
Private strQueue As String
Private strKBBaseURL As String
Private strArticleURL As String
Private strArticlePrefix As String
Private strArticleNum As String
Private strArticleTitle As String
''' <summary>
''' The five groups are saved as text parameters, and a Nothing value is stored as an empty string.
''' </summary>
Private strArticleGroup1 As String
Private strArticleGroup2 As String
Private strArticleGroup3 As String
Private strArticleGroup4 As String
Private strArticleGroup5 As String

''' <summary>
''' Headings are section titles read from tbl_kbsections for the whole knowledge base. This class
''' loads them but never saves them.
''' </summary>
Private strHeading1 As String
Private strHeading2 As String
Private strHeading3 As String
Private strHeading4 As String
Private strHeading5 As String
Private strHeading6 As String
Private strHeading7 As String

''' <summary>
''' Section bodies pair by number with Heading1 to Heading7 and PublishSection1 to PublishSection7.
''' </summary>
Private strSection1 As String
Private strSection2 As String
Private strSection3 As String
Private strSection4 As String
Private strSection5 As String
Private strSection6 As String
Private strSection7 As String
''' <summary>
''' On a null column a load sets this flag to False, but sets the seven publish flags below to True.
''' </summary>
Private blnEnablePublicAccess As Boolean
Private blnPublishSection1 As Boolean
Private blnPublishSection2 As Boolean
Private blnPublishSection3 As Boolean
Private blnPublishSection4 As Boolean
Private blnPublishSection5 As Boolean
Private blnPublishSection6 As Boolean
Private blnPublishSection7 As Boolean

''' <summary>
''' Must be set before any database method is called.
''' </summary>
Public Property ConnectionString() As String
    Get
        Return strConnectionString
    End Get
    Set(ByVal Value As String)
        strConnectionString = Value
    End Set
End Property

''' <summary>
''' Key for every query in the class. On a save, 0 or any ID not present in tbl_kbarticles sends the
''' save down the insert path, which replaces this value with the next counter value when the
''' counter row exists.
''' </summary>
Public Property ArticleID() As Integer
    Get
        Return intArticleID
    End Get
    Set(ByVal Value As Integer)
        intArticleID = Value
    End Set
End Property

''' <summary>
''' A load fills this from the article's KBID column, and a nonzero value triggers the second lookup
''' of the category title and headings. Saving never writes it: an insert always stores KBID 1.
''' </summary>
Public Property KnowledgeBaseID() As Integer
    Get
        Return intKnowledgeBaseID
    End Get
    Set(ByVal Value As Integer)
        intKnowledgeBaseID = Value
    End Set
End Property

Public Property CategoryID() As Integer
    Get
        Return intCategoryID
    End Get
    Set(ByVal Value As Integer)
        intCategoryID = Value
    End Set
End Property

Public Property QueueID() As Integer
    Get
        Return intQueueID
    End Get
    Set(ByVal Value As Integer)
        intQueueID = Value
    End Set
End Property

''' <summary>
''' Exposes intRegionID; GetKnowledgeBaseArticle passes it to the date formatter.
''' </summary>
Public Property Region() As Integer
    Get
        Return intRegionID
    End Get
    Set(ByVal Value As Integer)
        intRegionID = Value
    End Set
End Property

Public Property ArticleDate() As Date
    Get
        Return datArticleDate
    End Get
    Set(ByVal Value As Date)
        datArticleDate = Value
    End Set
End Property

Public Property ArticleUpDate() As Date
    Get
        Return datArticleUpdate
    End Get
    Set(ByVal Value As Date)
        datArticleUpdate = Value
    End Set
End Property

''' <summary>
''' A successful load appends the article ID to this text to build ArticleURL, so 'view?id=' with ID
''' 42 gives 'view?id=42'.
''' </summary>
Public Property KBBaseURL() As String
    Get
        Return strKBBaseURL
    End Get
    Set(ByVal Value As String)
        strKBBaseURL = Value
    End Set
End Property

Public Property ArticleURL() As String
    Get
        Return strArticleURL
    End Get
    Set(ByVal Value As String)
        strArticleURL = Value
    End Set
End Property

''' <summary>
''' Used only when a save inserts. ArticleNum then becomes the prefix plus the new ID, so 'KB' and
''' 42 give 'KB42'; an update leaves ArticleNum unchanged.
''' </summary>
Public Property ArticlePrefix() As String
    Get
        Return strArticlePrefix
    End Get
    Set(ByVal Value As String)
        strArticlePrefix = Value
    End Set
End Property

Public Property ArticleNum() As String
    Get
        Return strArticleNum
    End Get
    Set(ByVal Value As String)
        strArticleNum = Value
    End Set
End Property

Public Property ArticleTitle() As String
    Get
        Return strArticleTitle
    End Get
    Set(ByVal Value As String)
        strArticleTitle = Value
    End Set
End Property

Public Property Queue() As String
    Get
        Return strQueue
    End Get
    Set(ByVal Value As String)
        strQueue = Value
    End Set
End Property

Public Property Category() As String
    Get
        Return strCategory
    End Get
    Set(ByVal Value As String)
        strCategory = Value
    End Set
End Property

Public Property ArticleGroup1() As String
    Get
        Return strArticleGroup1
    End Get
    Set(ByVal Value As String)
        strArticleGroup1 = Value
    End Set
End Property

Public Property ArticleGroup2() As String
    Get
        Return strArticleGroup2
    End Get
    Set(ByVal Value As String)
        strArticleGroup2 = Value
    End Set
End Property

Public Property ArticleGroup3() As String
    Get
        Return strArticleGroup3
    End Get
    Set(ByVal Value As String)
        strArticleGroup3 = Value
    End Set
End Property

Public Property ArticleGroup4() As String
    Get
        Return strArticleGroup4
    End Get
    Set(ByVal Value As String)
        strArticleGroup4 = Value
    End Set
End Property

Public Property ArticleGroup5() As String
    Get
        Return strArticleGroup5
    End Get
    Set(ByVal Value As String)
        strArticleGroup5 = Value
    End Set
End Property

Public Property Heading1() As String
    Get
        Return strHeading1
    End Get
    Set(ByVal Value As String)
        strHeading1 = Value
    End Set
End Property

Public Property Heading2() As String
    Get
        Return strHeading2
    End Get
    Set(ByVal Value As String)
        strHeading2 = Value
    End Set
End Property

Public Property Heading3() As String
    Get
        Return strHeading3
    End Get
    Set(ByVal Value As String)
        strHeading3 = Value
    End Set
End Property

Public Property Heading4() As String
    Get
        Return strHeading4
    End Get
    Set(ByVal Value As String)
        strHeading4 = Value
    End Set
End Property

Public Property Heading5() As String
    Get
        Return strHeading5
    End Get
    Set(ByVal Value As String)
        strHeading5 = Value
    End Set
End Property

Public Property Heading6() As String
    Get
        Return strHeading6
    End Get
    Set(ByVal Value As String)
        strHeading6 = Value
    End Set
End Property

Public Property Heading7() As String
    Get
        Return strHeading7
    End Get
    Set(ByVal Value As String)
        strHeading7 = Value
    End Set
End Property

Public Property Section1() As String
    Get
        Return strSection1
    End Get
    Set(ByVal Value As String)
        strSection1 = Value
    End Set
End Property

Public Property Section2() As String
    Get
        Return strSection2
    End Get
    Set(ByVal Value As String)
        strSection2 = Value
    End Set
End Property

Public Property Section3() As String
    Get
        Return strSection3
    End Get
    Set(ByVal Value As String)
        strSection3 = Value
    End Set
End Property

Public Property Section4() As String
    Get
        Return strSection4
    End Get
    Set(ByVal Value As String)
        strSection4 = Value
    End Set
End Property

Public Property Section5() As String
    Get
        Return strSection5
    End Get
    Set(ByVal Value As String)
        strSection5 = Value
    End Set
End Property

Public Property Section6() As String
    Get
        Return strSection6
    End Get
    Set(ByVal Value As String)
        strSection6 = Value
    End Set
End Property

Public Property Section7() As String
    Get
        Return strSection7
    End Get
    Set(ByVal Value As String)
        strSection7 = Value
    End Set
End Property

''' <summary>
''' Saved as the literal 1 or 0 through DBBoolean, as are the seven publish flags.
''' </summary>
Public Property EnablePublicAccess() As Boolean
    Get
        Return blnEnablePublicAccess
    End Get
    Set(ByVal Value As Boolean)
        blnEnablePublicAccess = Value
    End Set
End Property

Public Property PublishSection1() As Boolean
    Get
        Return blnPublishSection1
    End Get
    Set(ByVal Value As Boolean)
        blnPublishSection1 = Value
    End Set
End Property

Public Property PublishSection2() As Boolean
    Get
        Return blnPublishSection2
    End Get
    Set(ByVal Value As Boolean)
        blnPublishSection2 = Value
    End Set
End Property

Public Property PublishSection3() As Boolean
    Get
        Return blnPublishSection3
    End Get
    Set(ByVal Value As Boolean)
        blnPublishSection3 = Value
    End Set
End Property

Public Property PublishSection4() As Boolean
    Get
        Return blnPublishSection4
    End Get
    Set(ByVal Value As Boolean)
        blnPublishSection4 = Value
    End Set
End Property

Public Property PublishSection5() As Boolean
    Get
        Return blnPublishSection5
    End Get
    Set(ByVal Value As Boolean)
        blnPublishSection5 = Value
    End Set
End Property

Public Property PublishSection6() As Boolean
    Get
        Return blnPublishSection6
    End Get
    Set(ByVal Value As Boolean)
        blnPublishSection6 = Value
    End Set
End Property

Public Property PublishSection7() As Boolean
    Get
        Return blnPublishSection7
    End Get
    Set(ByVal Value As Boolean)
        blnPublishSection7 = Value
    End Set
End Property

''' <summary>
''' Display text that DateFormatTools builds from ArticleDate during a load; saving ignores it.
''' </summary>
Public Property DateCreated() As String
    Get
        Return strDateCreated
    End Get
    Set(ByVal Value As String)
        strDateCreated = Value
    End Set
End Property

''' <summary>
''' Display text built from ArticleUpDate during a load; saving ignores it.
''' </summary>
Public Property DateLastReviewed() As String
    Get
        Return strDateLastReviewed
    End Get
    Set(ByVal Value As String)
        strDateLastReviewed = Value
    End Set
End Property

''' <summary>
''' Loads the article named by ArticleID into the fields and returns True when a row exists.
''' Otherwise it returns False and leaves the fields unchanged. The first query reads the row
''' together with its queue name, category title and seven headings taken from knowledge base 1.
''' When the article's KBID is nonzero, two more queries replace the category title and headings
''' with those of the article's own knowledge base. ConnectionString, ArticleID, Region and
''' KBBaseURL must be set first.
''' </summary>
Public Function GetKnowledgeBaseArticle() As Boolean
    Dim datFunctions As New DateFormatTools
    Dim blnSuccess As Boolean = False
    Dim dbaData As SqlDatabase
    Dim DS As SqlDataReader
    Dim strSQL As String
    strSQL = ""
    ' The region has to reach the formatter before DisplayShortFormat runs further down.
    datFunctions.Region = intRegionID
    blnSuccess = False

    ' ArticleID is an Integer, so its text holds only digits and a sign. Each scalar subquery
    ' gives null when no row matches, and the reads below turn that null into an empty string.
    strSQL = _
    "SELECT tbl_kbarticles.ArticleNum, tbl_kbarticles.ArticleTitle, " & _
    "tbl_kbarticles.KBID, tbl_kbarticles.QueueID, " & _
    "tbl_kbarticles.CategoryID, tbl_kbarticles.ArticleDate, " & _
    "tbl_kbarticles.ArticleUpdate, tbl_kbarticles.ArticleGroup1, " & _
    "tbl_kbarticles.ArticleGroup2, tbl_kbarticles.ArticleGroup3, " & _
    "tbl_kbarticles.ArticleGroup4, tbl_kbarticles.ArticleGroup5, " & _
    "tbl_kbarticles.Section1, tbl_kbarticles.Section2, " & _
    "tbl_kbarticles.Section3, tbl_kbarticles.Section4, " & _
    "tbl_kbarticles.Section5, tbl_kbarticles.Section6, " & _
    "tbl_kbarticles.Section7, tbl_kbarticles.EnablePublicAccess, " & _
    "tbl_kbarticles.PublishSection1, tbl_kbarticles.PublishSection2, " & _
    "tbl_kbarticles.PublishSection3, tbl_kbarticles.PublishSection4, " & _
    "tbl_kbarticles.PublishSection5, tbl_kbarticles.PublishSection6, " & _
    "tbl_kbarticles.PublishSection7, " & _
    "(Select QueueName From tbl_Queues Where QueueID = tbl_kbarticles.QueueID) AS QueueName, " & _
    "(Select CategoryTitle From tbl_kbcategory Where KBID = 1 AND CategoryID = tbl_kbarticles.CategoryID) AS CategoryTitle, " & _
    "(Select Section1 From tbl_kbsections Where KBID = 1 AND SectionID = 1) AS Heading1, " & _
    "(Select Section2 From tbl_kbsections Where KBID = 1 AND SectionID = 1) AS Heading2, " & _
    "(Select Section3 From tbl_kbsections Where KBID = 1 AND SectionID = 1) AS Heading3, " & _
    "(Select Section4 From tbl_kbsections Where KBID = 1 AND SectionID = 1) AS Heading4, " & _
    "(Select Section5 From tbl_kbsections Where KBID = 1 AND SectionID = 1) AS Heading5, " & _
    "(Select Section6 From tbl_kbsections Where KBID = 1 AND SectionID = 1) AS Heading6, " & _
    "(Select Section7 From tbl_kbsections Where KBID = 1 AND SectionID = 1) AS Heading7 " & _
    "FROM tbl_kbarticles " & _
    "WHERE tbl_kbarticles.ArticleID = " & intArticleID.ToString()

    dbaData = New SqlDatabase(strConnectionString)

    ' Only the first row returned is read.
    DS = dbaData.ExecuteReader(CommandType.Text, strSQL)

    ' When no row comes back, blnSuccess stays False, no field changes, and the second pass is
    ' skipped.
    If (DS.Read) Then
        blnSuccess = True

        ' Every column follows the same pattern: a null gives an empty string, 0 or a default flag
        ' instead of a cast, because CType on a DBNull value throws.
        If Not IsDBNull(DS.Item("ArticleNum")) Then
            strArticleNum = CType(DS.Item("ArticleNum"), String)
        Else
            strArticleNum = ""
        End If

        If Not IsDBNull(DS.Item("ArticleTitle")) Then
            strArticleTitle = CType(DS.Item("ArticleTitle"), String)
        Else
            strArticleTitle = ""
        End If

        If Not IsDBNull(DS.Item("KBID")) Then
            intKnowledgeBaseID = CType(DS.Item("KBID"), Integer)
        Else
            intKnowledgeBaseID = 0
        End If

        If Not IsDBNull(DS.Item("QueueID")) Then
            intQueueID = CType(DS.Item("QueueID"), Integer)
        Else
            intQueueID = 0
        End If

        If Not IsDBNull(DS.Item("QueueName")) Then
            strQueue = CType(DS.Item("QueueName"), String)
        Else
            strQueue = ""
        End If

        If Not IsDBNull(DS.Item("CategoryID")) Then
            intCategoryID = CType(DS.Item("CategoryID"), Integer)
        Else
            intCategoryID = 0
        End If

        If Not IsDBNull(DS.Item("CategoryTitle")) Then
            strCategory = CType(DS.Item("CategoryTitle"), String)
        Else
            strCategory = ""
        End If

        ' The display string is set only on this branch, so on a null date strDateCreated keeps
        ' whatever it held before.
        If Not IsDBNull(DS.Item("ArticleDate")) Then
            datArticleDate = CType(DS.Item("ArticleDate"), Date)
            strDateCreated = datFunctions.DisplayShortFormat(datArticleDate)
        Else
            ' CType(Nothing, Date) yields the default Date value, the earliest a Date can hold.
            datArticleDate = CType(Nothing, Date)
        End If

        If Not IsDBNull(DS.Item("ArticleUpdate")) Then
            datArticleUpdate = CType(DS.Item("ArticleUpdate"), Date)
            strDateLastReviewed = datFunctions.DisplayShortFormat(datArticleUpdate)
        Else
            datArticleUpdate = CType(Nothing, Date)
        End If

        If Not IsDBNull(DS.Item("ArticleGroup1")) Then
            strArticleGroup1 = CType(DS.Item("ArticleGroup1"), String)
        Else
            strArticleGroup1 = ""
        End If

        If Not IsDBNull(DS.Item("ArticleGroup2")) Then
            strArticleGroup2 = CType(DS.Item("ArticleGroup2"), String)
        Else
            strArticleGroup2 = ""
        End If

        If Not IsDBNull(DS.Item("ArticleGroup3")) Then
            strArticleGroup3 = CType(DS.Item("ArticleGroup3"), String)
        Else
            strArticleGroup3 = ""
        End If

        If Not IsDBNull(DS.Item("ArticleGroup4")) Then
            strArticleGroup4 = CType(DS.Item("ArticleGroup4"), String)
        Else
            strArticleGroup4 = ""
        End If

        If Not IsDBNull(DS.Item("ArticleGroup5")) Then
            strArticleGroup5 = CType(DS.Item("ArticleGroup5"), String)
        Else
            strArticleGroup5 = ""
        End If

        If Not IsDBNull(DS.Item("Section1")) Then
            strSection1 = CType(DS.Item("Section1"), String)
        Else
            strSection1 = ""
        End If

        If Not IsDBNull(DS.Item("Section2")) Then
            strSection2 = CType(DS.Item("Section2"), String)
        Else
            strSection2 = ""
        End If

        If Not IsDBNull(DS.Item("Section3")) Then
            strSection3 = CType(DS.Item("Section3"), String)
        Else
            strSection3 = ""
        End If

        If Not IsDBNull(DS.Item("Section4")) Then
            strSection4 = CType(DS.Item("Section4"), String)
        Else
            strSection4 = ""
        End If

        If Not IsDBNull(DS.Item("Section5")) Then
            strSection5 = CType(DS.Item("Section5"), String)
        Else
            strSection5 = ""
        End If

        If Not IsDBNull(DS.Item("Section6")) Then
            strSection6 = CType(DS.Item("Section6"), String)
        Else
            strSection6 = ""
        End If

        If Not IsDBNull(DS.Item("Section7")) Then
            strSection7 = CType(DS.Item("Section7"), String)
        Else
            strSection7 = ""
        End If

        If Not IsDBNull(DS.Item("EnablePublicAccess")) Then
            blnEnablePublicAccess = CType(DS.Item("EnablePublicAccess"), Boolean)
        Else
            blnEnablePublicAccess = False
        End If

        ' A null publish flag counts as published, unlike EnablePublicAccess just above, which
        ' defaults to False.
        If Not IsDBNull(DS.Item("PublishSection1")) Then
            blnPublishSection1 = CType(DS.Item("PublishSection1"), Boolean)
        Else
            blnPublishSection1 = True
        End If

        If Not IsDBNull(DS.Item("PublishSection2")) Then
            blnPublishSection2 = CType(DS.Item("PublishSection2"), Boolean)
        Else
            blnPublishSection2 = True
        End If

        If Not IsDBNull(DS.Item("PublishSection3")) Then
            blnPublishSection3 = CType(DS.Item("PublishSection3"), Boolean)
        Else
            blnPublishSection3 = True
        End If

        If Not IsDBNull(DS.Item("PublishSection4")) Then
            blnPublishSection4 = CType(DS.Item("PublishSection4"), Boolean)
        Else
            blnPublishSection4 = True
        End If

        If Not IsDBNull(DS.Item("PublishSection5")) Then
            blnPublishSection5 = CType(DS.Item("PublishSection5"), Boolean)
        Else
            blnPublishSection5 = True
        End If

        If Not IsDBNull(DS.Item("PublishSection6")) Then
            blnPublishSection6 = CType(DS.Item("PublishSection6"), Boolean)
        Else
            blnPublishSection6 = True
        End If

        If Not IsDBNull(DS.Item("PublishSection7")) Then
            blnPublishSection7 = CType(DS.Item("PublishSection7"), Boolean)
        Else
            blnPublishSection7 = True
        End If

        ' These headings come from knowledge base 1 and section row 1, and the second pass below
        ' may replace them.
        If Not IsDBNull(DS.Item("Heading1")) Then
            strHeading1 = CType(DS.Item("Heading1"), String)
        Else
            strHeading1 = ""
        End If

        If Not IsDBNull(DS.Item("Heading2")) Then
            strHeading2 = CType(DS.Item("Heading2"), String)
        Else
            strHeading2 = ""
        End If

        If Not IsDBNull(DS.Item("Heading3")) Then
            strHeading3 = CType(DS.Item("Heading3"), String)
        Else
            strHeading3 = ""
        End If

        If Not IsDBNull(DS.Item("Heading4")) Then
            strHeading4 = CType(DS.Item("Heading4"), String)
        Else
            strHeading4 = ""
        End If

        If Not IsDBNull(DS.Item("Heading5")) Then
            strHeading5 = CType(DS.Item("Heading5"), String)
        Else
            strHeading5 = ""
        End If

        If Not IsDBNull(DS.Item("Heading6")) Then
            strHeading6 = CType(DS.Item("Heading6"), String)
        Else
            strHeading6 = ""
        End If

        If Not IsDBNull(DS.Item("Heading7")) Then
            strHeading7 = CType(DS.Item("Heading7"), String)
        Else
            strHeading7 = ""
        End If

        ' Built only when a row was found, for example 'view?id=' and ArticleID 42 give
        ' 'view?id=42'.
        strArticleURL = strKBBaseURL & intArticleID.ToString()
    End If

    ' The first reader is closed before the same SqlDatabase runs the next queries.
    DS.Close()

    If blnSuccess = True Then
        ' A KBID of 0, including one read from a null column, skips the second pass, so the
        ' knowledge base 1 values from the first query stay.
        If intKnowledgeBaseID <> 0 Then
            ' If no category row matches this KBID and CategoryID pair, strCategory keeps the
            ' value from the first query.
            strSQL = "SELECT CategoryTitle FROM tbl_kbcategory WHERE KBID = " & intKnowledgeBaseID.ToString() & " AND CategoryID = " & intCategoryID.ToString()

            DS = dbaData.ExecuteReader(CommandType.Text, strSQL)
            If (DS.Read) Then
                If Not IsDBNull(DS.Item("CategoryTitle")) Then
                    strCategory = CType(DS.Item("CategoryTitle"), String)
                Else
                    strCategory = ""
                End If
            End If
            DS.Close()

            ' This query has no SectionID filter, so the first row returned for the KBID supplies
            ' all seven headings. With no row, the earlier headings stay.
            strSQL = "SELECT Section1, Section2, Section3, Section4, Section5, Section6, Section7 FROM tbl_kbsections WHERE KBID = " & intKnowledgeBaseID.ToString()

            DS = dbaData.ExecuteReader(CommandType.Text, strSQL)
            If (DS.Read) Then
                If Not IsDBNull(DS.Item("Section1")) Then
                    strHeading1 = CType(DS.Item("Section1"), String)
                Else
                    strHeading1 = ""
                End If

                If Not IsDBNull(DS.Item("Section2")) Then
                    strHeading2 = CType(DS.Item("Section2"), String)
                Else
                    strHeading2 = ""
                End If

                If Not IsDBNull(DS.Item("Section3")) Then
                    strHeading3 = CType(DS.Item("Section3"), String)
                Else
                    strHeading3 = ""
                End If

                If Not IsDBNull(DS.Item("Section4")) Then
                    strHeading4 = CType(DS.Item("Section4"), String)
                Else
                    strHeading4 = ""
                End If

                If Not IsDBNull(DS.Item("Section5")) Then
                    strHeading5 = CType(DS.Item("Section5"), String)
                Else
                    strHeading5 = ""
                End If

                If Not IsDBNull(DS.Item("Section6")) Then
                    strHeading6 = CType(DS.Item("Section6"), String)
                Else
                    strHeading6 = ""
                End If

                If Not IsDBNull(DS.Item("Section7")) Then
                    strHeading7 = CType(DS.Item("Section7"), String)
                Else
                    strHeading7 = ""
                End If
            End If
            DS.Close()
        End If
    End If
    ' Every reader opened above has already been closed; these lines only drop the references.
    DS = Nothing

    dbaData = Nothing

    Return blnSuccess
End Function

''' <summary>
''' Saves the fields as one article row and returns True when the final statement affects at least
''' one row. Whether ArticleID exists in tbl_kbarticles decides the path: a missing ID leads to an
''' insert under a new counter-based ID, and an existing ID leads to an update of the editable
''' columns. Null string fields are saved as empty strings.
''' </summary>
Public Function SetKnowledgeBaseArticle() As Boolean
    Dim blnSuccess As Boolean = False
    Dim dbaData As SqlDatabase
    Dim strSQL As String = ""
    Dim strFieldString As String = ""
    Dim strValues As String = ""
    Dim intCount As Integer = 0
    Dim intResult As Integer = 0
    Dim blnIsNew As Boolean
    Dim DS As SqlDataReader
    Dim cmdData As DbCommand

    blnSuccess = False

    blnIsNew = True

    'See if this is a new knowledge base record or an update
    strSQL = "SELECT COUNT(ArticleNum) AS NumRec FROM tbl_kbarticles WHERE ArticleID = " & intArticleID.ToString()

    dbaData = New SqlDatabase(strConnectionString)
    DS = dbaData.ExecuteReader(CommandType.Text, strSQL)

    intCount = 0
    ' COUNT always returns one row, so for an unknown ID NumRec is 0 and the article is treated as
    ' new.
    If (DS.Read) Then
        intCount = CType(DS.Item("NumRec"), Integer)
    End If

    ' Any count above zero, duplicates included, takes the update path.
    If intCount <> 0 Then
        blnIsNew = False
    End If

    DS.Close()

    If blnIsNew = True Then
        ' The next ArticleID comes from the single counter row RecID 1, plus one. If that row is
        ' missing, intArticleID keeps whatever the caller set, and the insert uses it.
        ' The counter is moved on and read back inside one transaction, so two saves at once never
        ' take the same number.
        strSQL = "UPDATE tbl_kbcounters SET ArticleCount = ArticleCount + 1 WHERE RecID=1; SELECT ArticleCount FROM tbl_kbcounters WHERE RecID=1"

        ' The counter runs on its own SqlConnection, apart from dbaData, so the transaction covers
        ' only the increment and its read-back. For example, ArticleCount 41 becomes 42, and 42 is
        ' returned as the new ArticleID.
        Using cnCounter As New SqlConnection(strConnectionString)
            cnCounter.Open()
            Using trnCounter As SqlTransaction = cnCounter.BeginTransaction()
                Using cmdCounter As New SqlCommand(strSQL, cnCounter, trnCounter)
                    Dim objCount As Object = cmdCounter.ExecuteScalar()
                    ' If the counter row is missing, ExecuteScalar returns Nothing; if the count
                    ' is null, it returns DBNull. In both cases the caller's ArticleID is kept.
                    If objCount IsNot Nothing AndAlso Not IsDBNull(objCount) Then
                        intArticleID = CType(objCount, Integer)
                    End If
                End Using
                trnCounter.Commit()
            End Using
        End Using
        ' ArticleNum is set only here, on insert, so prefix 'KB' and ID 42 give 'KB42'.
        strArticleNum = strArticlePrefix & intArticleID.ToString()

        DS.Close()

        ' Raises the counter to the ID being inserted when the stored count is lower. After the
        ' increment above, the two are already equal and no row changes. intResult is reset before
        ' the final check.
        strSQL = "UPDATE tbl_kbcounters SET ArticleCount = " & intArticleID.ToString() & " Where RecID=1 AND ArticleCount < " & intArticleID.ToString()

        intResult = dbaData.ExecuteNonQuery(CommandType.Text, strSQL)

        ' The 28 column names must line up one for one with the 28 values built in strValues.
        strFieldString = "(ArticleID, ArticleNum, ArticleTitle, KBID, QueueID, CategoryID, ArticleDate, ArticleUpdate, ArticleGroup1, ArticleGroup2, ArticleGroup3, ArticleGroup4, ArticleGroup5, Section1, Section2, Section3, Section4, Section5, Section6, Section7, EnablePublicAccess, PublishSection1, PublishSection2, PublishSection3, PublishSection4, PublishSection5, PublishSection6, PublishSection7)"

        ' KBID is written as 1, and both dates are written as the current time in invariant
        ' 'yyyy/MM/dd hh:mm:ss tt' text. With the 12-hour hh, 2:05 in the afternoon follows the
        ' date as '02:05:00 PM', and the AM/PM marker tells it apart from morning.
        strValues = "(" & intArticleID.ToString() & ", @ArticleNum, @ArticleTitle, 1, " & intQueueID.ToString() & ", " & intCategoryID.ToString() & ", '" & Now().ToString("yyyy/MM/dd hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "', '" & Now().ToString("yyyy/MM/dd hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "', " & "@ArticleGroup1, @ArticleGroup2, @ArticleGroup3, @ArticleGroup4, @ArticleGroup5, @Section1, @Section2, @Section3, @Section4, @Section5, @Section6, @Section7, " & DBBoolean(blnEnablePublicAccess) & ", " & DBBoolean(blnPublishSection1) & ", " & DBBoolean(blnPublishSection2) & ", " & DBBoolean(blnPublishSection3) & ", " & DBBoolean(blnPublishSection4) & ", " & DBBoolean(blnPublishSection5) & ", " & DBBoolean(blnPublishSection6) & ", " & DBBoolean(blnPublishSection7) & ")"

        strSQL = "INSERT INTO tbl_kbarticles " & strFieldString & " VALUES " & strValues
    Else
        ' The update leaves ArticleNum, KBID and ArticleDate untouched and restamps only
        ' ArticleUpdate with the current time.
        strSQL = "UPDATE tbl_kbarticles Set ArticleTitle = @ArticleTitle, " & _
                 "QueueID = " & intQueueID.ToString() & ", " & _
                 "CategoryID = " & intCategoryID.ToString() & ", " & _
                 "ArticleUpdate = '" & Now().ToString("yyyy/MM/dd hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "', " & _
                 "ArticleGroup1 = @ArticleGroup1, " & _
                 "ArticleGroup2 = @ArticleGroup2, " & _
                 "ArticleGroup3 = @ArticleGroup3, " & _
                 "ArticleGroup4 = @ArticleGroup4, " & _
                 "ArticleGroup5 = @ArticleGroup5, " & _
                 "Section1 = @Section1, " & _
                 "Section2 = @Section2, " & _
                 "Section3 = @Section3, " & _
                 "Section4 = @Section4, " & _
                 "Section5 = @Section5, " & _
                 "Section6 = @Section6, " & _
                 "Section7 = @Section7, " & _
                 "EnablePublicAccess = " & DBBoolean(blnEnablePublicAccess) & ", " & _
                 "PublishSection1 = " & DBBoolean(blnPublishSection1) & ", " & _
                 "PublishSection2 = " & DBBoolean(blnPublishSection2) & ", " & _
                 "PublishSection3 = " & DBBoolean(blnPublishSection3) & ", " & _
                 "PublishSection4 = " & DBBoolean(blnPublishSection4) & ", " & _
                 "PublishSection5 = " & DBBoolean(blnPublishSection5) & ", " & _
                 "PublishSection6 = " & DBBoolean(blnPublishSection6) & ", " & _
                 "PublishSection7 = " & DBBoolean(blnPublishSection7) & " " & _
                 "WHERE ArticleID = " & intArticleID.ToString()
    End If

    intResult = 0
    ' Both paths get the same parameter set, although only the insert text refers to @ArticleNum.
    ' If(x, "") turns a Nothing field into an empty string before it is bound.
    cmdData = dbaData.GetSqlStringCommand(strSQL)
    dbaData.AddInParameter(cmdData, "@ArticleNum", DbType.String, If(strArticleNum, ""))
    dbaData.AddInParameter(cmdData, "@ArticleTitle", DbType.String, If(strArticleTitle, ""))
    dbaData.AddInParameter(cmdData, "@ArticleGroup1", DbType.String, If(strArticleGroup1, ""))
    dbaData.AddInParameter(cmdData, "@ArticleGroup2", DbType.String, If(strArticleGroup2, ""))
    dbaData.AddInParameter(cmdData, "@ArticleGroup3", DbType.String, If(strArticleGroup3, ""))
    dbaData.AddInParameter(cmdData, "@ArticleGroup4", DbType.String, If(strArticleGroup4, ""))
    dbaData.AddInParameter(cmdData, "@ArticleGroup5", DbType.String, If(strArticleGroup5, ""))
    dbaData.AddInParameter(cmdData, "@Section1", DbType.String, If(strSection1, ""))
    dbaData.AddInParameter(cmdData, "@Section2", DbType.String, If(strSection2, ""))
    dbaData.AddInParameter(cmdData, "@Section3", DbType.String, If(strSection3, ""))
    dbaData.AddInParameter(cmdData, "@Section4", DbType.String, If(strSection4, ""))
    dbaData.AddInParameter(cmdData, "@Section5", DbType.String, If(strSection5, ""))
    dbaData.AddInParameter(cmdData, "@Section6", DbType.String, If(strSection6, ""))
    dbaData.AddInParameter(cmdData, "@Section7", DbType.String, If(strSection7, ""))
    intResult = dbaData.ExecuteNonQuery(cmdData)

    ' An update whose WHERE clause matches no row affects 0 rows, so the method returns False.
    If (intResult <> 0) Then
        blnSuccess = True
    End If

    DS = Nothing
    dbaData = Nothing

    Return blnSuccess
End Function

''' <summary>
''' Records one view of an article, with an optional vote, in tbl_kblog and creates the log row on
''' first use. The counts are read, raised in memory and then written back whole. The parameter
''' intArticleID shadows the field of the same name, so the loaded article's ID is not used. The
''' function returns True in every case, including when the Try block fails.
''' </summary>
Public Function SetFeedback(ByVal intArticleID As Integer, ByVal intResponse As Integer) As Boolean
    Dim dbaData As SqlDatabase
    Dim strFieldString As String = ""
    Dim strValues As String = ""
    Dim intResult As Integer
    Dim intYesCount As Integer
    Dim intNoCount As Integer
    Dim intD_N_ACount As Integer
    Dim intArticleHitCount As Integer
    Dim DS As SqlDataReader
    Dim blnSuccess As Boolean
    Dim strSQL As String = ""

    intResult = 0
    intYesCount = 0
    intNoCount = 0
    intD_N_ACount = 0
    intArticleHitCount = 0

    strFieldString = ""
    strValues = ""
    blnSuccess = False

    Try
        strSQL = "SELECT ArticleHits, ArticleNo, ArticleYes, ArticleDNA FROM tbl_kblog WHERE ArticleID = " & intArticleID.ToString()

        dbaData = New SqlDatabase(strConnectionString)
        DS = dbaData.ExecuteReader(CommandType.Text, strSQL)
        ' Here blnSuccess only marks that a log row exists, which chooses update over insert
        ' below; it is not the return value.
        If (DS.Read) Then
            blnSuccess = True
            If Not IsDBNull(DS.Item("ArticleHits")) Then
                intArticleHitCount = CType(DS.Item("ArticleHits"), Integer)
            Else
                intArticleHitCount = 0
            End If

            If Not IsDBNull(DS.Item("ArticleNo")) Then
                intNoCount = CType(DS.Item("ArticleNo"), Integer)
            Else
                intNoCount = 0
            End If

            If Not IsDBNull(DS.Item("ArticleYes")) Then
                intYesCount = CType(DS.Item("ArticleYes"), Integer)
            Else
                intYesCount = 0
            End If

            If Not IsDBNull(DS.Item("ArticleDNA")) Then
                intD_N_ACount = CType(DS.Item("ArticleDNA"), Integer)
            Else
                intD_N_ACount = 0
            End If
        End If

        DS.Close()
        DS = Nothing

        ' Every call adds a hit. Response 1 adds a yes, 2 adds a no, 3 adds a DNA count, and any
        ' other value adds only the hit. For example, 10 hits and 3 yes with response 1 become 11
        ' hits and 4 yes.
        intArticleHitCount = intArticleHitCount + 1
        Select Case intResponse
            Case 1
                intYesCount = intYesCount + 1
            Case 2
                intNoCount = intNoCount + 1
            Case 3
                intD_N_ACount = intD_N_ACount + 1
        End Select

        If blnSuccess = True Then
            strSQL = "UPDATE tbl_kblog Set ArticleHits = " & intArticleHitCount.ToString() _
                     & ", ArticleYes = " & intYesCount.ToString() _
                     & ", ArticleNo = " & intNoCount.ToString() _
                     & ", ArticleDNA = " & intD_N_ACount.ToString() _
                     & " WHERE ArticleID = " & intArticleID.ToString()
        Else
            ' A first visit starts from zero counts, so response 2 inserts hits 1, yes 0, no 1 and
            ' DNA 0.
            strFieldString = "(ArticleID, ArticleHits, ArticleYes, ArticleNo, ArticleDNA)"
            strValues = "(" & intArticleID.ToString() & ", " _
                        & intArticleHitCount.ToString() _
                        & ", " & intYesCount.ToString() _
                        & ", " & intNoCount.ToString() _
                        & ", " & intD_N_ACount.ToString() & ")"

            strSQL = "INSERT INTO tbl_kblog " & strFieldString & " VALUES " & strValues
        End If

        intResult = dbaData.ExecuteNonQuery(CommandType.Text, strSQL)

        dbaData = Nothing

    Catch
    End Try

    SetFeedback = True

End Function

''' <summary>
''' Turns a flag into the literal written into the SQL text: True gives "1" and False gives "0".
''' </summary>
Private Function DBBoolean(ByVal blnIn As Boolean) As String
    Dim strString As String

    strString = ""

    If blnIn = True Then
        strString = "1"
    Else
        strString = "0"
    End If

    DBBoolean = strString
End Function

End Class
