' Supplies the cascading choice lists used to assign work: level 1 lists active queues, level 2
' the active groups of one queue, level 3 the assignable users of one queue and group, and level 4
' the users of one queue. Assignment picks a SQL text by level and runs it through an Enterprise
' Library SqlDatabase with both parent IDs bound as parameters. It turns each row into a
' text/value pair, escaping the text with XMLSafe. The pairs follow a fixed prompt entry and are
' wrapped in one root element before being parsed into the returned XmlDocument.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data

<System.Web.Services.WebService(Namespace:="http://alreren.com/webservices/")> _
Public Class HDAssignment
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Taken from AppConfiguration when the service instance is created, and used to build a new
    ''' SqlDatabase on each call.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString


#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Disposes the designer container only on an explicit dispose (disposing is True), then hands
    ''' off to the base class in either case.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' intAssignmentLevel chooses the list. intParent1ID is the queue for levels 2 to 4, and
    ''' intParent2ID is the group, used by level 3 alone. A level outside 1 to 4 matches no Case in
    ''' either Select, so strSQL stays empty and no rows are turned into entries.
    ''' </summary>
    <WebMethod()> _
    Public Function Assignment(ByVal intAssignmentLevel As Int32, ByVal intParent1ID As Int32, ByVal intParent2ID As Int32) As XmlDocument
        Dim xDoc As New XmlDocument
        Dim strXML As String = String.Empty
        Dim isAssigned As String = String.Empty
        Dim strText As String = String.Empty
        Dim strValue As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim db As SqlDatabase
        Dim sdr As SqlClient.SqlDataReader
        Dim i As Integer = 0

        db = New SqlDatabase(strConnect)

        Select Case intAssignmentLevel
            Case 1
                ' Level 1 ignores both parent IDs and returns only queues whose QueueStatus is 1,
                ' sorted by name.
                strSQL = "SELECT tbl_Queues.QueueID, " & _
                             "tbl_Queues.QueueName " & _
                             "From tbl_Queues " & _
                             "WHERE QueueStatus = 1 " & _
                             "Order By QueueName"
            Case 2
                ' DISTINCT collapses repeated queue-group link rows into one row per group. Only
                ' groups with GroupStatus 1 in the given queue are kept.
                strSQL = "SELECT DISTINCT tbl_QueueGroups.QueueID, " & _
                             "tbl_QueueGroups.GroupID, " & _
                             "tbl_Groups.GroupName, " & _
                             "tbl_Groups.GroupStatus " & _
                             "From tbl_QueueGroups " & _
                             "INNER JOIN tbl_Groups ON tbl_QueueGroups.GroupID = tbl_Groups.GroupID " & _
                             "WHERE QueueID = @QueueID AND GroupStatus = 1 " & _
                             "Order By GroupName"
            Case 3
                ' A user is listed only when linked to both the given queue and group and
                ' CanBeAssignedJobs is 1. Results are ordered by last name.
                strSQL = "SELECT DISTINCT tbl_QueueGroupUsers.QueueID, " & _
                             "tbl_QueueGroupUsers.GroupID, " & _
                             "tbl_QueueGroupUsers.UserID, " & _
                             "tbl_Users.Username, " & _
                             "tbl_Users.FirstName, " & _
                             "tbl_Users.LastName, " & _
                             "tbl_Users.CanBeAssignedJobs " & _
                             "From tbl_QueueGroupUsers " & _
                             "INNER JOIN tbl_Users ON tbl_QueueGroupUsers.UserID = tbl_Users.UserID " & _
                             "WHERE QueueID = @QueueID AND GroupID = @GroupID AND CanBeAssignedJobs = 1 " & _
                             "Order By LastName"
            Case 4
                ' Unlike level 3, no status or assignability filter is applied here, so every user
                ' linked to the queue is returned.
                strSQL = "SELECT DISTINCT tbl_QueueUsers.QueueID, " & _
                             "tbl_QueueUsers.UserID, " & _
                             "tbl_Users.Username, " & _
                             "tbl_Users.FirstName, " & _
                             "tbl_Users.LastName " & _
                             "From tbl_QueueUsers " & _
                             "INNER JOIN tbl_Users ON tbl_QueueUsers.UserID = tbl_Users.UserID " & _
                             "WHERE QueueID = @QueueID " & _
                             "Order By LastName"
        End Select


        Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        ' Both parameters are bound on every level so that one command path serves all four
        ' queries. A query that names neither of them, like level 1, leaves them unused.
        db.AddInParameter(cmd, "@QueueID", DbType.Int32, intParent1ID)
        db.AddInParameter(cmd, "@GroupID", DbType.Int32, intParent2ID)
        sdr = db.ExecuteReader(cmd)

        ' The prompt entry with value 0 is written before any row is read. A query with no
        ' matching rows therefore still yields a document holding this single entry.
        strXML = "<assignmentdata><text>{ Select Below }</text><value>0</value></assignmentdata>"

        Select Case intAssignmentLevel
            Case 1
                While sdr.Read()
                    strText = String.Empty
                    strValue = String.Empty
                    ' A NULL column leaves the empty string in place, so the row still produces an
                    ' entry, just with empty text or value.
                    If Not IsDBNull(sdr("QueueName")) Then strText = sdr("QueueName")
                    If Not IsDBNull(sdr("QueueID")) Then strValue = sdr("QueueID")

                    ' Only the display text is escaped before being concatenated into the element.
                    strText = XMLSafe(strText)
                    strXML &= "<assignmentdata><text>" & strText & "</text><value>" & strValue & "</value></assignmentdata>"
                End While

            Case 2
                While sdr.Read()
                    strText = String.Empty
                    strValue = String.Empty
                    If Not IsDBNull(sdr("GroupName")) Then strText = sdr("GroupName")
                    If Not IsDBNull(sdr("GroupID")) Then strValue = sdr("GroupID")

                    strText = XMLSafe(strText)
                    strXML &= "<assignmentdata><text>" & strText & "</text><value>" & strValue & "</value></assignmentdata>"
                End While

            Case 3
                While sdr.Read()
                    strText = String.Empty
                    strValue = String.Empty
                    ' The display text is the first name, a space, then the last name. For
                    ' FirstName X and LastName Y it is "X Y". A NULL first name leaves a leading
                    ' space, as in " Y".
                    If Not IsDBNull(sdr("FirstName")) Then strText = sdr("FirstName")
                    If Not IsDBNull(sdr("LastName")) Then strText &= " " & sdr("LastName")
                    If Not IsDBNull(sdr("UserID")) Then strValue = sdr("UserID")

                    strText = XMLSafe(strText)
                    strXML &= "<assignmentdata><text>" & strText & "</text><value>" & strValue & "</value></assignmentdata>"
                End While

            Case 4
                ' Level 4 builds its entries exactly as level 3 does, from the queue-user rows.
                While sdr.Read()
                    strText = String.Empty
                    strValue = String.Empty
                    If Not IsDBNull(sdr("FirstName")) Then strText = sdr("FirstName")
                    If Not IsDBNull(sdr("LastName")) Then strText &= " " & sdr("LastName")
                    If Not IsDBNull(sdr("UserID")) Then strValue = sdr("UserID")

                    strText = XMLSafe(strText)
                    strXML &= "<assignmentdata><text>" & strText & "</text><value>" & strValue & "</value></assignmentdata>"
                End While

        End Select
        ' The reader is closed after the last row is consumed so that it does not keep holding the
        ' database connection.
        sdr.Close()
        sdr = Nothing
        db = Nothing

        ' The entries are sibling elements, so they are wrapped in one root. LoadXml rejects text
        ' with more than one top-level element.
        strXML = "<assignment>" & strXML & "</assignment>"

        xDoc.LoadXml(strXML)
        Assignment = xDoc
    End Function

    ''' <summary>
    ''' Escapes markup in element text. The &amp; is replaced first so that the &amp; introduced by
    ''' &amp;gt; and &amp;lt; is not escaped a second time; for example, a&lt;b&amp;c becomes
    ''' a&amp;lt;b&amp;amp;c. Quotes are left as they are, which is enough for element content but
    ''' not for attribute values.
    ''' </summary>
    Public Function XMLSafe(ByVal strTextData As String) As String
        strTextData = Replace(strTextData, "&", "&amp;")
        strTextData = Replace(strTextData, ">", "&gt;")
        strTextData = Replace(strTextData, "<", "&lt;")
        XMLSafe = strTextData
    End Function

End Class
