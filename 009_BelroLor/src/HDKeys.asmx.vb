' Serves three XML lookups for a help desk form: the cascading key lists for a queue, a priority
' with its due date for a chosen key set, and the priority list for a queue. Each web method opens
' a SqlDatabase on strConnect and runs a SQL text query. It joins the rows into XML fragments,
' with text escaped by XMLSafe, wraps them in a single root and loads them into the XmlDocument it
' returns. Keys is called level by level, and the IDs chosen at levels 1 and 2 are passed back as
' parents for the next level. Only Priority reads session state.
Imports System.Web.Services
Imports System.ComponentModel
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Xml
Imports System.Data.SqlClient
Imports AlreRen.BelroLor.Library

<System.Web.Services.WebService(Namespace:="http://servicedesk.example/webservices/")>
Public Class HDKeys
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Read once when the service instance is constructed; every method in the class opens its
    ''' database from this string.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Supplies the Region passed to the due date calculation in Priority.
    ''' </summary>
    Dim oGlobalSettings As New AlreRen.BelroLor.Library.GlobalSettings

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        components = New System.ComponentModel.Container()
    End Sub

    Private components As IContainer

    ''' <summary>
    ''' Releases the designer container before the base WebService disposes.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Returns &lt;keys&gt; with a leading placeholder entry, then one keydata per distinct key.
    ''' intKeyLevel chooses the column: 1 lists primary keys for intQueueID, 2 lists secondary keys
    ''' under primary intParent1ID, and 3 lists tertiary keys under both intParent1ID and
    ''' intParent2ID. Parents a level does not use are ignored. Example: level 2, queue 4, parent 7
    ''' yields the placeholder plus one entry per SecondaryKeyID found with QueueID 4 and
    ''' PrimaryKeyID 7, sorted by its text.
    ''' </summary>
    <WebMethod()> _
    Public Function Keys(intKeyLevel As Integer, intParent1ID As Integer, intParent2ID As Integer, intQueueID As Integer) As XmlDocument
        Dim xmldocReturn As New XmlDocument
        Dim strData As String = String.Empty
        Dim strDescription As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbReader As SqlDataReader

        Select Case intKeyLevel
            Case 1
                ' The same PrimaryKeyID can occur on many tbl_QueueKeySets rows for one queue;
                ' DISTINCT keeps one list entry per key.
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.PrimaryKeyID, tbl_PrimaryKeys.PrimaryKey" _
                    & " From tbl_QueueKeySets" _
                    & " INNER JOIN tbl_PrimaryKeys ON tbl_QueueKeySets.PrimaryKeyID = tbl_PrimaryKeys.PrimaryKeyID" _
                    & " WHERE QueueID = " & intQueueID.ToString _
                    & " Order By PrimaryKey"
            Case 2
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.SecondaryKeyID, tbl_SecondaryKeys.SecondaryKey" _
                    & " From tbl_QueueKeySets" _
                    & " INNER JOIN tbl_SecondaryKeys ON tbl_QueueKeySets.SecondaryKeyID = tbl_SecondaryKeys.SecondaryKeyID" _
                    & " WHERE QueueID = " & intQueueID.ToString _
                    & " AND PrimaryKeyID = " & intParent1ID.ToString _
                    & " Order By SecondaryKey"
            Case 3
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.TertiaryKeyID, tbl_TertiaryKeys.TertiaryKey" _
                    & " From tbl_QueueKeySets" _
                    & " INNER JOIN tbl_TertiaryKeys ON tbl_QueueKeySets.TertiaryKeyID = tbl_TertiaryKeys.TertiaryKeyID" _
                    & " WHERE QueueID = " & intQueueID.ToString _
                    & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString _
                    & " AND tbl_QueueKeySets.SecondaryKeyID = " & intParent2ID.ToString _
                    & " Order By TertiaryKey"
        End Select
        dbReader = db.ExecuteReader(CommandType.Text, strSQL)

        ' The placeholder with value 0 always comes first, so a query with no rows still returns a
        ' loadable document with one entry.
        strData = "<keydata><text>{ Select Below }</text><value>0</value></keydata>"
        strDescription = ""
        Select Case intKeyLevel
            Case 1
                Do While dbReader.Read
                    strDescription = ""
                    ' A NULL description still yields an entry, with empty text and the row's ID
                    ' as its value.
                    If Not IsDBNull(dbReader("PrimaryKey")) Then
                        strDescription = dbReader("PrimaryKey")
                        ' Escaping before concatenation keeps &, < and > in key names from
                        ' breaking LoadXml.
                        strDescription = XMLSafe(strDescription)
                    End If
                    strData = strData _
                       & "<keydata><text>" & strDescription _
                       & "</text><value>" & dbReader("PrimaryKeyID") _
                       & "</value></keydata>"
                Loop

            Case 2
                Do While dbReader.Read
                    strDescription = ""
                    If Not IsDBNull(dbReader("SecondaryKey")) Then
                        strDescription = dbReader("SecondaryKey")
                        strDescription = XMLSafe(strDescription)
                    End If
                    strData = strData _
                       & "<keydata><text>" & strDescription _
                       & "</text><value>" & dbReader("SecondaryKeyID") _
                       & "</value></keydata>"
                Loop

            Case 3
                Do While dbReader.Read
                    strDescription = ""
                    If Not IsDBNull(dbReader("TertiaryKey")) Then
                        strDescription = dbReader("TertiaryKey")
                        strDescription = XMLSafe(strDescription)
                    End If
                    strData = strData _
                       & "<keydata><text>" & strDescription _
                       & "</text><value>" & dbReader("TertiaryKeyID") _
                       & "</value></keydata>"
                Loop

        End Select
        ' The reader is closed only after every row has been read; the string built above no
        ' longer depends on it.
        dbReader.Close()
        dbReader = Nothing
        db = Nothing
        ' LoadXml requires one root element, so the sibling keydata fragments are wrapped in
        ' <keys>.
        strData = "<keys>" & strData & "</keys>"
        xmldocReturn.LoadXml(strData)
        Return xmldocReturn
    End Function

    ''' <summary>
    ''' Returns &lt;prioritydata&gt; with the priority, message, template ID, parsed call log date
    ''' and due date text. A nonzero intReqPriority is used as given. A value of 0 means look up the
    ''' priority, message and template stored for the queue and its three keys. enableSession is
    ''' needed for the HD_USER read below.
    ''' </summary>
    <WebMethod(enableSession:=True)> _
    Public Function Priority(intReqPriority As Integer, intQueueID As Integer, intKey1 As Integer, intKey2 As Integer, intKey3 As Integer, strCallLogDate As String) As XmlDocument
        Dim strSQL As String = String.Empty
        Dim intPriority As Integer = 0
        Dim intTemplateID As Integer = 0
        Dim strPriority As String = String.Empty
        Dim strPriorityMessage As String = String.Empty
        Dim intUserID As Integer = 0
        Dim xmldocReturn As New XmlDocument
        Dim strData As String = String.Empty
        Dim dtCallLogDate As Date

        Dim objSystem As New AlreRen.BelroLor.Library.SystemTools
        objSystem.ConnectionString = strConnect
        Dim objDates As New DateFormatTools(strConnect)

        intPriority = 0
        intTemplateID = 0
        strPriority = String.Empty
        strPriorityMessage = String.Empty

        ' Without an HD_USER session entry, the user ID passed to CalcDueDate stays 0.
        If Not IsNothing(Session("HD_USER")) Then
            intUserID = CType(Session("HD_USER"), UserDetails).UserID
        End If

        If intReqPriority = 0 Then
            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            ' All four IDs must match, and only the first returned row is read.
            strSQL = "SELECT Priority, Message, TemplateID FROM tbl_QueueKeySets " _
            & "WHERE PrimaryKeyID = " & intKey1.ToString _
            & " AND SecondaryKeyID = " & intKey2.ToString _
            & " AND TertiaryKeyID = " & intKey3.ToString _
            & " AND QueueID = " & intQueueID.ToString
            Dim dbReader As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
            ' With no matching row, priority and template stay 0 and the message stays empty.
            If dbReader.Read Then
                If Not IsDBNull(dbReader("Priority")) Then
                    intPriority = CType(dbReader("Priority"), Integer)
                Else
                    intPriority = 0
                End If
                If Not IsDBNull(dbReader("Message")) Then
                    strPriorityMessage = CType(dbReader("Message"), String).Trim
                Else
                    strPriorityMessage = ""
                End If
                If Not IsDBNull(dbReader("TemplateID")) Then
                    intTemplateID = CType(dbReader("TemplateID"), Integer)
                Else
                    intTemplateID = 0
                End If
            End If
            dbReader.Close()
            dbReader = Nothing
            db = Nothing

            ' A looked-up priority of 0 (no row or NULL) skips both the date parse and
            ' CalcDueDate. In that case duedate is empty and tzcalldate holds the default Date
            ' value.
            If intPriority <> 0 Then
                ' CType parses strCallLogDate with the current culture and throws if the text is
                ' not a recognisable date.
                dtCallLogDate = CType(strCallLogDate, Date)
                strPriority = objSystem.CalcDueDate(intQueueID, intPriority, dtCallLogDate, oGlobalSettings.Region, intUserID)
            End If
        Else
            intPriority = intReqPriority
            dtCallLogDate = CType(strCallLogDate, Date)
            ' A requested priority always parses the call date and computes a due date, whether or
            ' not a key set exists for the keys.
            strPriority = objSystem.CalcDueDate(intQueueID, intPriority, dtCallLogDate, oGlobalSettings.Region, intUserID)
        End If

        objSystem = Nothing

        ' Only the message is escaped here; priority and template are numbers and the call date is
        ' a Date.
        strPriorityMessage = XMLSafe(strPriorityMessage)

        ' Example: requested priority 2 gives <priority>2</priority>, an empty message,
        ' <templateid>0</templateid>, the call date and the due date text from CalcDueDate.
        strData = "<prioritydata><priority>" + intPriority.ToString _
            & "</priority><message>" + strPriorityMessage _
            & "</message><templateid>" + intTemplateID.ToString _
            & "</templateid><tzcalldate>" & CStr(dtCallLogDate) _
            & "</tzcalldate><duedate>" + strPriority _
            & "</duedate></prioritydata>"
        xmldocReturn.LoadXml(strData)
        Return xmldocReturn
    End Function

    ''' <summary>
    ''' Returns &lt;prioritylist&gt; with one listdata per tbl_Priority row, in PriorityID order,
    ''' for any queue. The correlated subquery attaches this queue's DisplayLabel from
    ''' tbl_QueueDueDates for each priority, or NULL when the queue has none. Unlike Keys there is
    ''' no placeholder, so no rows give an empty &lt;prioritylist&gt;&lt;/prioritylist&gt;.
    ''' </summary>
    <WebMethod()> _
    Public Function PriorityList(intQueueID As Integer) As XmlDocument
        Dim xmldocReturn As New XmlDocument
        Dim strData As String = String.Empty
        Dim strPrior As String = String.Empty
        Dim strText As String = String.Empty
        Dim strSQL As String = String.Empty

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        strSQL = "SELECT tbl_Priority.PriorityID, (Select tbl_QueueDueDates.DisplayLabel From tbl_QueueDueDates Where QueueID = " & intQueueID.ToString & " And PriorityID = tbl_Priority.PriorityID) AS DisplayLabel From tbl_Priority Order By tbl_Priority.PriorityID"
        Dim dbReader As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        strData = ""
        Do While dbReader.Read
            strPrior = ""
            strText = ""
            If Not IsDBNull(dbReader("PriorityID")) Then
                strPrior = dbReader("PriorityID")
            End If
            ' Example: PriorityID 3 with a label of Urgent gives text "3 Urgent" and value 3; with
            ' no label the text is just "3".
            If Not IsDBNull(dbReader("DisplayLabel")) Then
                strText = strPrior & " " & dbReader("DisplayLabel")
                strText = XMLSafe(strText)
            Else
                strText = strPrior
            End If
            ' A NULL PriorityID leaves strPrior empty and drops the row; whenever strPrior is set,
            ' strText is non-empty too.
            If strPrior <> "" And strText <> "" Then
                strData = strData _
                   & "<listdata><text>" & strText _
                   & "</text><value>" & strPrior _
                   & "</value></listdata>"
            End If
        Loop
        dbReader.Close()
        dbReader = Nothing
        strData = "<prioritylist>" & strData & "</prioritylist>"
        xmldocReturn.LoadXml(strData)
        Return xmldocReturn
    End Function

    ''' <summary>
    ''' Replaces &amp;, &gt; and &lt; with entity references for use as XML element text; quotes are
    ''' left as they are. &amp; goes first so the entities added by the later replacements are not
    ''' escaped again. For example, "a&lt;b&amp;c" becomes "a&lt;b&amp;amp;c" and then
    ''' "a&amp;lt;b&amp;amp;c". Doing &amp; last would turn &amp;lt; into &amp;amp;lt;.
    ''' </summary>
    Function XMLSafe(ByVal strTextData As String) As String
        strTextData = Replace(strTextData, "&", "&amp;")
        strTextData = Replace(strTextData, ">", "&gt;")
        strTextData = Replace(strTextData, "<", "&lt;")
        Return strTextData
    End Function


End Class
