' Keeps one tutorial's fields in memory and copies them to and from tbl_ixvadorTutorials, and a
' nested class does the same for single slides in tbl_ixvadorTutorialSlides while keeping each
' tutorial's SlideOrder values running from 1. Every database method builds its own SqlDatabase
' from the connection string field, so nothing is shared between calls except the property values.
' GetTutorial and GetSlide fill fields from the row their ID fields select. SetTutorial and
' AddSlide decide between INSERT and UPDATE by counting matching rows first, and hand back the
' identity of a new row. The list methods return DataSet XML, and Delete_Tutorial removes a
' tutorial's slides before the tutorial row itself.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Math
Imports System.Xml
Imports BelroLor.GeneralFunctions
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports BelroLor.belroLor
''' <summary>
''' Holds one tutorial's details and reads and writes them in tbl_ixvadorTutorials.
''' ConnectionString must be set before any database call, and TutorialID selects the row for
''' GetTutorial and SetTutorial.
''' </summary>
Public Class ixvadorTutorialDetails
    'local property variables
    Private strConnectionString As String
    ''' <summary>
    ''' intTutorialID is the key for GetTutorial's SELECT and for SetTutorial's existence check and
    ''' UPDATE, and SetTutorial replaces it with the new identity after an insert.
    ''' </summary>
    Private intRegionID, intTutorialID As Integer
    ''' <summary>
    ''' These stay at Date's default value when the columns are NULL in GetTutorial, and SetTutorial
    ''' never writes them from these fields but stamps the current time instead.
    ''' </summary>
    Private datDateEntered, datLastUpdated As Date
    ''' <summary>
    ''' SetTutorial writes EnteredByID only when inserting, while UpdatedByID is written on both
    ''' insert and update.
    ''' </summary>
    Private intEnteredByID, intUpdatedByID As Integer
    Private strTutorialTitle As String
    ''' <summary>
    ''' SetTutorial writes these as the literals 1 or 0, and GetTutorial reads NULL back as False.
    ''' </summary>
    Private blnIsPublished, blnEnablePublicAccess As Boolean

    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get
        Set(value As String)
            strConnectionString = value
        End Set
    End Property

    Public Property TutorialID() As Integer
        Get
            Return intTutorialID
        End Get
        Set(value As Integer)
            intTutorialID = value
        End Set
    End Property

    Public Property Region() As Integer
        Get
            Return intRegionID
        End Get
        Set(value As Integer)
            intRegionID = value
        End Set
    End Property

    Public Property DateEntered() As Date
        Get
            Return datDateEntered
        End Get
        Set(value As Date)
            datDateEntered = value
        End Set
    End Property

    Public Property LastUpdated() As Date
        Get
            Return datLastUpdated
        End Get
        Set(value As Date)
            datLastUpdated = value
        End Set
    End Property

    Public Property EnteredByID() As Integer
        Get
            Return intEnteredByID
        End Get
        Set(value As Integer)
            intEnteredByID = value
        End Set
    End Property

    Public Property UpdatedByID() As Integer
        Get
            Return intUpdatedByID
        End Get
        Set(value As Integer)
            intUpdatedByID = value
        End Set
    End Property

    Public Property TutorialTitle() As String
        Get
            Return strTutorialTitle
        End Get
        Set(value As String)
            strTutorialTitle = value
        End Set
    End Property

    Public Property IsPublished() As Boolean
        Get
            Return blnIsPublished
        End Get
        Set(value As Boolean)
            blnIsPublished = value
        End Set
    End Property

    Public Property EnablePublicAccess() As Boolean
        Get
            Return blnEnablePublicAccess
        End Get
        Set(value As Boolean)
            blnEnablePublicAccess = value
        End Set
    End Property

    ''' <summary>
    ''' Each slide row is identified by the pair TutorialID and SlideID, and SlideOrder is its
    ''' position within the tutorial, counted from 1 and kept gap-free by AddSlide and DeleteSlide.
    ''' </summary>
    Public Class ixvadorTutorialSlideDetails
        'local property variables
        Private strConnectionString As String
        Private intTutorialID, intSlideID, intSlideOrder, intRegionID As Integer
        Private strSlideTitle, strSlideBody As String

        Public Property ConnectionString() As String
            Get
                Return strConnectionString
            End Get
            Set(value As String)
                strConnectionString = value
            End Set
        End Property

        Public Property Region() As Integer
            Get
                Return intRegionID
            End Get
            Set(value As Integer)
                intRegionID = value
            End Set
        End Property

        Public Property TutorialID() As Integer
            Get
                Return intTutorialID
            End Get
            Set(value As Integer)
                intTutorialID = value
            End Set
        End Property

        Public Property SlideID() As Integer
            Get
                Return intSlideID
            End Get
            Set(value As Integer)
                intSlideID = value
            End Set
        End Property

        Public Property SlideOrder() As Integer
            Get
                Return intSlideOrder
            End Get
            Set(value As Integer)
                intSlideOrder = value
            End Set
        End Property

        Public Property SlideTitle() As String
            Get
                Return strSlideTitle
            End Get
            Set(value As String)
                strSlideTitle = value
            End Set
        End Property

        Public Property SlideBody() As String
            Get
                Return strSlideBody
            End Get
            Set(value As String)
                strSlideBody = value
            End Set
        End Property

        ''' <summary>
        ''' Reads the title, body and order of the row matching both TutorialID and SlideID, and
        ''' returns True only when such a row exists; when none is found the fields keep whatever
        ''' values they held before.
        ''' </summary>
        Public Function GetSlide() As Boolean
            Dim blnResult As Boolean = False

            Dim strSQL As String = String.Empty
            Dim sqlDB As New SqlDatabase(strConnectionString)

            blnResult = False

            strSQL = "SELECT tbl_IxvadorTutorialSlides.SlideTitle, tbl_IxvadorTutorialSlides.SlideBody, tbl_IxvadorTutorialSlides.SlideOrder " &
                "FROM tbl_IxvadorTutorialSlides WHERE tbl_IxvadorTutorialSlides.TutorialID = " & intTutorialID.ToString & " AND tbl_IxvadorTutorialSlides.SlideID = " & intSlideID.ToString
            Dim dataReader As SqlDataReader = sqlDB.ExecuteReader(CommandType.Text, strSQL)

            If dataReader.Read Then
                blnResult = True

                ' NULL columns are mapped to an empty string or 0, so callers never receive DBNull
                ' through the properties.
                If Not IsDBNull(dataReader("SlideTitle")) Then
                    strSlideTitle = dataReader("SlideTitle")
                Else
                    strSlideTitle = String.Empty
                End If

                If Not IsDBNull(dataReader("SlideBody")) Then
                    strSlideBody = dataReader("SlideBody")
                Else
                    strSlideBody = String.Empty
                End If

                If Not IsDBNull(dataReader("SlideOrder")) Then
                    intSlideOrder = dataReader("SlideOrder")
                Else
                    intSlideOrder = 0
                End If
            End If

            ' The reader holds its connection until it is closed, so it is closed before returning
            ' whether or not a row was read.
            dataReader.Close()
            dataReader = Nothing

            Return blnResult
        End Function

        ''' <summary>
        ''' The parameters share names with the class fields and hide them, so this method uses only
        ''' its arguments and never the SlideID, SlideTitle or SlideBody properties. On an insert
        ''' the caller's intSlideID variable receives the new row's identity through ByRef.
        ''' </summary>
        Public Sub AddSlide(intTutorialID As Integer, ByRef intSlideID As Integer, strSlideTitle As String, strSlideBody As String)
            Dim strFields, strValues, strSQL As String
            strFields = String.Empty
            strValues = String.Empty
            strSQL = String.Empty
            Dim intDetailOrder, intNumRecords, intSlideExists As Integer
            intDetailOrder = 0
            intNumRecords = 0
            intSlideExists = 0

            Dim blnAdd As Boolean = True

            Dim sqlDB As New SqlDatabase(strConnectionString)

            ' One round trip returns both the number of slides the tutorial already has and
            ' whether this SlideID is among them; for a tutorial with 3 slides and a SlideID of 0
            ' that matches nothing, NumRec is 3 and SlideExists is 0.
            strSQL = "SELECT COUNT(TutorialID) AS NumRec, (SELECT COUNT(TutorialID) FROM tbl_ixvadorTutorialSlides WHERE TutorialID = " & intTutorialID.ToString & " AND SlideID = " & intSlideID.ToString & ") AS SlideExists " &
                        "FROM tbl_ixvadorTutorialSlides WHERE TutorialID = " & intTutorialID.ToString
            Dim dataReader As SqlDataReader = sqlDB.ExecuteReader(CommandType.Text, strSQL)

            intNumRecords = 0
            intSlideExists = 0

            If dataReader.Read Then
                If Not IsDBNull(dataReader("NumRec")) Then
                    intNumRecords = dataReader("NumRec")
                End If

                If Not IsDBNull(dataReader("SlideExists")) Then
                    intSlideExists = dataReader("SlideExists")
                End If
            End If
            dataReader.Close()

            ' A matching TutorialID and SlideID pair turns the call into an update of that slide
            ' instead of an insert.
            If intSlideExists > 0 Then
                blnAdd = False
            End If

            ' A new slide always goes to the end: with 3 existing slides it gets order 4, and with
            ' none it gets order 1.
            If intNumRecords > 0 Then
                intDetailOrder = intNumRecords + 1
            Else
                intDetailOrder = 1
            End If

            Dim sqlCmd As DbCommand

            If blnAdd Then
                'INSERT a new record
                strFields = "(TutorialID, SlideTitle, SlideBody, SlideOrder)"
                strValues = "(" & intTutorialID.ToString & ", @SlideTitle, @SlideBody, " & intDetailOrder.ToString & ")"

                ' The batch inserts the row and then selects it by @@IDENTITY, the last identity
                ' value made on this connection, so the reader's first row carries the new
                ' SlideID.
                strSQL = "INSERT INTO tbl_ixvadorTutorialSlides " & strFields & " VALUES " & strValues & "; SELECT SlideID FROM tbl_ixvadorTutorialSlides WHERE (SlideID = @@IDENTITY)"
                sqlCmd = sqlDB.GetSqlStringCommand(strSQL)
                sqlDB.AddInParameter(sqlCmd, "@SlideTitle", DbType.String, If(strSlideTitle, String.Empty))
                sqlDB.AddInParameter(sqlCmd, "@SlideBody", DbType.String, If(strSlideBody, String.Empty))
                dataReader = sqlDB.ExecuteReader(sqlCmd)
                If dataReader.Read Then
                    ' If no row comes back or the value is not numeric, intSlideID keeps the value
                    ' the caller passed in.
                    If IsNumeric(dataReader("SlideID")) Then
                        intSlideID = dataReader("SlideID")
                    End If
                End If
                dataReader.Close()
            Else
                'UPDATE current record
                strSQL = "UPDATE tbl_ixvadorTutorialSlides Set SlideTitle = @SlideTitle, SlideBody = @SlideBody "
                strSQL = strSQL & "WHERE TutorialID = " & intTutorialID.ToString & " AND SlideID = " & intSlideID.ToString
                sqlCmd = sqlDB.GetSqlStringCommand(strSQL)
                sqlDB.AddInParameter(sqlCmd, "@SlideTitle", DbType.String, If(strSlideTitle, String.Empty))
                sqlDB.AddInParameter(sqlCmd, "@SlideBody", DbType.String, If(strSlideBody, String.Empty))
                sqlDB.ExecuteNonQuery(sqlCmd)
            End If

            ' Both branches assign sqlCmd, so there is always a command to dispose here.
            sqlCmd.Dispose()
            sqlCmd = Nothing
            dataReader = Nothing
            sqlDB = Nothing
        End Sub

        ''' <summary>
        ''' Deletes the slide matching both IDs and then renumbers the tutorial's remaining slides
        ''' so their orders again run from 1 to the slide count. As with AddSlide, the parameters
        ''' hide the fields of the same name.
        ''' </summary>
        Public Sub DeleteSlide(intTutorialID As Integer, intSlideID As Integer)
            Dim strSQL As String = String.Empty
            Dim intNumRecords, intLastDetailOrder, intDetailOrder As Integer
            intNumRecords = 0
            intLastDetailOrder = 0
            intDetailOrder = 0

            Dim sqlDB As New SqlDatabase(strConnectionString)

            strSQL = "DELETE FROM tbl_ixvadorTutorialSlides WHERE TutorialID = " & intTutorialID.ToString & " AND SlideID = " & intSlideID.ToString
            sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)

            ' Only NumRec decides whether renumbering runs; after the last slide of a tutorial is
            ' removed the count is 0 and the UPDATE is skipped.
            strSQL = "SELECT COUNT(SlideID) AS NumRec, MIN(SlideOrder) AS MinSlideOrder, MAX(SlideOrder) AS MaxSlideOrder " &
                "FROM tbl_ixvadorTutorialSlides WHERE TutorialID = " & intTutorialID.ToString
            Dim dataReader As SqlDataReader = sqlDB.ExecuteReader(CommandType.Text, strSQL)

            If dataReader.Read Then
                If Not IsDBNull(dataReader("NumRec")) Then
                    intNumRecords = dataReader("NumRec")
                End If
                If Not IsDBNull(dataReader("MinSlideOrder")) Then
                    intDetailOrder = dataReader("MinSlideOrder")
                End If
                If Not IsDBNull(dataReader("MaxSlideOrder")) Then
                    intLastDetailOrder = dataReader("MaxSlideOrder")
                End If
            End If
            dataReader.Close()
            dataReader = Nothing

            If intNumRecords > 0 Then
                ' The remaining slides are renumbered 1 to the slide count, keeping their
                ' current order. For example, orders 1, 2, 4 and 5 left after deleting order 3
                ' become 1, 2, 3 and 4. When the orders already run 1 to the count, no value changes.
                strSQL = "UPDATE tbl_ixvadorTutorialSlides SET SlideOrder = (SELECT COUNT(*) FROM tbl_ixvadorTutorialSlides S2 " &
                    "WHERE S2.TutorialID = tbl_ixvadorTutorialSlides.TutorialID AND (S2.SlideOrder < tbl_ixvadorTutorialSlides.SlideOrder " &
                    "OR (S2.SlideOrder = tbl_ixvadorTutorialSlides.SlideOrder AND S2.SlideID <= tbl_ixvadorTutorialSlides.SlideID))) " &
                    "WHERE TutorialID = @TutorialID"
                ' The S2.SlideID comparison orders slides that share a SlideOrder by ID, and each
                ' slide counts itself: orders 1, 2, 2 with IDs 5, 7 and 9 become 1, 2 and 3.
                Dim sqlCmd As DbCommand = sqlDB.GetSqlStringCommand(strSQL)
                sqlDB.AddInParameter(sqlCmd, "@TutorialID", DbType.Int32, intTutorialID)
                sqlDB.ExecuteNonQuery(sqlCmd)
            End If

            sqlDB = Nothing

        End Sub

        ''' <summary>
        ''' Sets the TutorialID property before delegating, so the object keeps the passed ID after
        ''' the call.
        ''' </summary>
        Public Function GetTutorialSlides(TutorialID As Integer) As XmlDocument
            Me.TutorialID = TutorialID
            Return GetTutorialSlides()
        End Function

        ''' <summary>
        ''' Returns every slide of the current TutorialID sorted by SlideOrder as XML. A tutorial
        ''' with no slides still yields the TutorialSlides root, only without Slides rows.
        ''' </summary>
        Public Function GetTutorialSlides() As XmlDocument
            Dim objXML As New XmlDocument

            Dim strSQL As String = String.Empty

            Dim sqlDB As New SqlDatabase(strConnectionString)

            strSQL = "SELECT SlideID, SlideOrder, SlideTitle, SlideBody FROM tbl_IxvadorTutorialSlides " &
                "WHERE TutorialID = " & intTutorialID.ToString & " ORDER BY SlideOrder"
            Dim dsSlides As New DataSet
            dsSlides = sqlDB.ExecuteDataSet(CommandType.Text, strSQL)
            ' The DataSet and table names become the XML root and row element names, giving
            ' TutorialSlides as root with one Slides element per row whose children are the four
            ' selected columns.
            dsSlides.DataSetName = "TutorialSlides"
            dsSlides.Tables(0).TableName = "Slides"

            ' Tables(0).DataSet refers back to dsSlides, so this loads the whole DataSet's XML.
            objXML.LoadXml(dsSlides.Tables(0).DataSet.GetXml)

            dsSlides.Dispose()
            dsSlides = Nothing

            Return objXML
        End Function
    End Class

    ''' <summary>
    ''' Fills the fields from the row whose TutorialID equals the field, and returns False with the
    ''' fields left unchanged when no such row exists.
    ''' </summary>
    Public Function GetTutorial() As Boolean
        'gets the details of a specified tutorial ID
        Dim objDateFormatTools As New DateFormatTools(strConnectionString)
        Dim blnResult As Boolean = False

        Dim strSQL As String = String.Empty
        Dim sqlDB As New SqlDatabase(strConnectionString)

        objDateFormatTools.Region = intRegionID
        blnResult = False

        strSQL = "SELECT tbl_ixvadorTutorials.DateEntered, tbl_ixvadorTutorials.LastUpdated, tbl_ixvadorTutorials.EnteredByID, tbl_ixvadorTutorials.UpdatedByID, tbl_ixvadorTutorials.TutorialTitle, " &
         "tbl_ixvadorTutorials.IsPublished, tbl_ixvadorTutorials.EnablePublicAccess " &
         "FROM tbl_ixvadorTutorials WHERE tbl_ixvadorTutorials.TutorialID = " & intTutorialID.ToString
        Dim dataReader As SqlDataReader = sqlDB.ExecuteReader(CommandType.Text, strSQL)

        If dataReader.Read Then
            blnResult = True

            If Not IsDBNull(dataReader("TutorialTitle")) Then
                strTutorialTitle = dataReader("TutorialTitle")
            Else
                strTutorialTitle = String.Empty
            End If
            ' A NULL date is stored as Nothing, which for Date is its minimum value, midnight on 1
            ' January of year 1.
            If Not IsDBNull(dataReader("DateEntered")) Then
                datDateEntered = dataReader("DateEntered")
            Else
                datDateEntered = Nothing
            End If
            If Not IsDBNull(dataReader("LastUpdated")) Then
                datLastUpdated = dataReader("LastUpdated")
            Else
                datLastUpdated = Nothing
            End If
            If Not IsDBNull(dataReader("EnteredByID")) Then
                intEnteredByID = dataReader("EnteredByID")
            Else
                intEnteredByID = 0
            End If
            If Not IsDBNull(dataReader("UpdatedByID")) Then
                intUpdatedByID = dataReader("UpdatedByID")
            Else
                intUpdatedByID = 0
            End If
            If Not IsDBNull(dataReader("IsPublished")) Then
                blnIsPublished = dataReader("IsPublished")
            Else
                blnIsPublished = False
            End If
            If Not IsDBNull(dataReader("EnablePublicAccess")) Then
                blnEnablePublicAccess = dataReader("EnablePublicAccess")
            Else
                blnEnablePublicAccess = False
            End If
        End If

        dataReader.Close()
        dataReader = Nothing

        Return blnResult
    End Function

    ''' <summary>
    ''' Counts rows with the current TutorialID. A count of 0 inserts a new tutorial and any other
    ''' count updates the existing one; for example, a new object whose TutorialID is still 0 and
    ''' matches no row is inserted. Returns the TutorialID the object ends with.
    ''' </summary>
    Public Function SetTutorial() As Integer
        'sets (adds or updates) the details of a tutorial
        Dim strFields, strValues, strSQL As String
        strFields = String.Empty
        strValues = String.Empty
        strSQL = String.Empty
        Dim intNumRecords As Integer
        intNumRecords = 0
        Dim blnAdd As Boolean = False

        blnAdd = True

        Dim sqlDB As New SqlDatabase(strConnectionString)

        'Check if it is an add, or update, by checking if there is a ID specified
        strSQL = "SELECT COUNT(TutorialID) AS NumRec FROM tbl_ixvadorTutorials WHERE TutorialID = " & intTutorialID.ToString
        Dim dataReader As SqlDataReader = sqlDB.ExecuteReader(CommandType.Text, strSQL)

        intNumRecords = 0
        If dataReader.Read Then
            ' COUNT returns a number even when no rows match, so the value is read without a
            ' DBNull check.
            intNumRecords = dataReader("NumRec")
        End If

        If intNumRecords <> 0 Then
            blnAdd = False
        End If
        dataReader.Close()

        Dim sqlCmd As DbCommand

        If blnAdd Then
            'INSERT a new record
            strFields = "(DateEntered, LastUpdated, EnteredByID, UpdatedByID, TutorialTitle, IsPublished, EnablePublicAccess)"
            ' DateEntered and LastUpdated are both stamped from Now on the calling machine,
            ' formatted as text, and both user IDs come from the properties.
            strValues = "('" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', " & intEnteredByID.ToString & ", " & intUpdatedByID.ToString & ", " &
                "@TutorialTitle, "
            ' The two flags are written into the VALUES list as 1 or 0, in the same order as the
            ' column list above.
            If blnIsPublished Then : strValues = strValues & "1, " : Else : strValues = strValues & "0, " : End If
            If blnEnablePublicAccess Then : strValues = strValues & "1" : Else : strValues = strValues & "0" : End If
            strValues = strValues & ")"

            ' The same @@IDENTITY pattern as AddSlide returns the new TutorialID from the single
            ' batch.
            strSQL = "INSERT INTO tbl_ixvadorTutorials " & strFields & " VALUES " & strValues & "; SELECT TutorialID FROM tbl_ixvadorTutorials WHERE (TutorialID = @@IDENTITY)"
            sqlCmd = sqlDB.GetSqlStringCommand(strSQL)
            sqlDB.AddInParameter(sqlCmd, "@TutorialTitle", DbType.String, If(strTutorialTitle, String.Empty))
            dataReader = sqlDB.ExecuteReader(sqlCmd)

            If dataReader.Read Then
                If IsNumeric(dataReader("TutorialID")) Then
                    intTutorialID = dataReader("TutorialID")
                End If
            End If

            dataReader.Close()
        Else
            'UPDATE current record
            strSQL = "UPDATE tbl_ixvadorTutorials Set TutorialTitle = @TutorialTitle, LastUpdated = '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', UpdatedByID = " & intUpdatedByID.ToString & ", "
            If blnIsPublished Then : strSQL = strSQL & "IsPublished = 1, " : Else : strSQL = strSQL & "IsPublished = 0, " : End If
            If blnEnablePublicAccess Then : strSQL = strSQL & "EnablePublicAccess = 1 " : Else : strSQL = strSQL & "EnablePublicAccess = 0 " : End If
            strSQL = strSQL & "WHERE TutorialID = " & intTutorialID.ToString

            sqlCmd = sqlDB.GetSqlStringCommand(strSQL)
            sqlDB.AddInParameter(sqlCmd, "@TutorialTitle", DbType.String, If(strTutorialTitle, String.Empty))
            sqlDB.ExecuteNonQuery(sqlCmd)
        End If

        ' Both branches assign sqlCmd, so it is always set when disposed.
        sqlCmd.Dispose()
        sqlCmd = Nothing
        dataReader = Nothing
        sqlDB = Nothing
        ' After an insert this is the new identity, and if no identity row was read it is still
        ' the ID held before the call.
        Return intTutorialID
    End Function

    ''' <summary>
    ''' Deletes the slides before the tutorial so no slide row is left for a removed tutorial.
    ''' Returns True whenever both statements complete, including when nothing matched, and the
    ''' parameter hides the TutorialID field, which this call does not change.
    ''' </summary>
    Public Function Delete_Tutorial(intTutorialID As Integer) As Boolean
        Dim strSQL As String = String.Empty

        Dim sqlDB As New SqlDatabase(strConnectionString)

        strSQL = "DELETE FROM tbl_ixvadorTutorialSlides WHERE TutorialID = " & intTutorialID.ToString
        sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)

        strSQL = "DELETE FROM tbl_ixvadorTutorials WHERE TutorialID = " & intTutorialID.ToString
        sqlDB.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True
    End Function

    ''' <summary>
    ''' Returns TutorialID and TutorialTitle pairs sorted by title as XML with root TutorialList and
    ''' one Tutorial element per row. mode picks the filter, and any value other than 1 or 2 behaves
    ''' like 0.
    ''' </summary>
    Public Function GetTutorialList(mode As Integer) As XmlDocument
        Dim objXML As New XmlDocument
        Dim strSQL As String = String.Empty
        Dim sqlDB As New SqlDatabase(strConnectionString)

        Select Case mode
            Case 0 'Only get published tutorials
                strSQL = "SELECT TutorialID, TutorialTitle FROM tbl_ixvadorTutorials WHERE IsPublished = 1 ORDER BY TutorialTitle"
            Case 1 'Only get tutorials with public access enabled
                strSQL = "SELECT TutorialID, TutorialTitle FROM tbl_ixvadorTutorials WHERE EnablePublicAccess = 1 ORDER BY TutorialTitle"
            Case 2 'Get all tutorials
                strSQL = "SELECT TutorialID, TutorialTitle FROM tbl_ixvadorTutorials ORDER BY TutorialTitle"
            Case Else 'Default to only getting published tutorials
                strSQL = "SELECT TutorialID, TutorialTitle FROM tbl_ixvadorTutorials WHERE IsPublished = 1 ORDER BY TutorialTitle"
        End Select

        Dim dsTutorialList As New DataSet
        dsTutorialList = sqlDB.ExecuteDataSet(CommandType.Text, strSQL)
        dsTutorialList.DataSetName = "TutorialList"
        dsTutorialList.Tables(0).TableName = "Tutorial"

        objXML.LoadXml(dsTutorialList.Tables(0).DataSet.GetXml)

        dsTutorialList.Dispose()
        dsTutorialList = Nothing
        sqlDB = Nothing

        Return objXML
    End Function

    ''' <summary>
    ''' Same as passing mode 0, so only published tutorials are listed.
    ''' </summary>
    Public Function GetTutorialList() As XmlDocument
        Return GetTutorialList(0)
    End Function

End Class
