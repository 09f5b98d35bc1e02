' Looks up which archive volume holds a given call, problem, change request or task, and turns
' that volume's stored server details into a connection string. A caller sets ConnectionString,
' calls one of the four GetArchiveDetailsBy methods, and on a True result reads ArchiveID,
' ArchiveConnectionString and the other archive properties that the method filled in. Each method
' runs two queries through the same database object: first the record's ArchiveID, then that ID's
' row in tbl_ArchiveVolumes. All results are kept in instance fields, so one instance holds only
' the most recent lookup's details.
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library

Public Class belroLorArchiveViewerTools
    ''' <summary>
    ''' The main database, holding both the record tables and tbl_ArchiveVolumes; every lookup
    ''' method builds its SqlDatabase from this, so it must be set before any of them is called.
    ''' </summary>
    Private _strConnectionString As String
    ''' <summary>
    ''' Rebuilt only when a volume row is found, so after a False result it may still hold the value
    ''' from an earlier lookup.
    ''' </summary>
    Private _strArchiveConnectionString As String
    ''' <summary>
    ''' Reset to 0 at the start of every lookup; 0 afterwards means the record had no row or a NULL
    ''' ArchiveID.
    ''' </summary>
    Private _intArchiveID As Integer
    Private _strArchiveBaseURL As String
    Private _strArchiveServer As String
    Private _strArchiveDatabase As String
    ''' <summary>
    ''' When ArchiveUID and ArchivePWD both equal SSPI, they act as a marker for integrated security
    ''' rather than as a login.
    ''' </summary>
    Private _strArchiveUID As String
    Private _strArchivePWD As String

    Public Property ConnectionString As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal value As String)
            _strConnectionString = value
        End Set
    End Property

    Public Property ArchiveConnectionString As String
        Get
            Return _strArchiveConnectionString
        End Get
        Set(ByVal value As String)
            _strArchiveConnectionString = value
        End Set
    End Property

    Public Property ArchiveID As Integer
        Get
            Return _intArchiveID
        End Get
        Set(ByVal value As Integer)
            _intArchiveID = value
        End Set
    End Property

    Public Property ArchiveBaseURL As String
        Get
            Return _strArchiveBaseURL
        End Get
        Set(ByVal value As String)
            _strArchiveBaseURL = value
        End Set
    End Property

    Public Property ArchiveServer As String
        Get
            Return _strArchiveServer
        End Get
        Set(ByVal value As String)
            _strArchiveServer = value
        End Set
    End Property

    Public Property ArchiveDatabase As String
        Get
            Return _strArchiveDatabase
        End Get
        Set(ByVal value As String)
            _strArchiveDatabase = value
        End Set
    End Property

    Public Property ArchiveUID As String
        Get
            Return _strArchiveUID
        End Get
        Set(ByVal value As String)
            _strArchiveUID = value
        End Set
    End Property

    Public Property ArchivePWD As String
        Get
            Return _strArchivePWD
        End Get
        Set(ByVal value As String)
            _strArchivePWD = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the ArchiveID of call intCallID from tbl_Calls, then loads that volume's row; returns
    ''' True only when both queries find a row and the ArchiveID is above 0.
    ''' </summary>
    Public Function GetArchiveDetailsByCallID(ByVal intCallID As Integer) As Boolean
        ' Retrieves the Archive details from the current Archive DB based on a Call
        Const KEY_ARCHIVEID As String = "ArchiveID"
        Dim blnSuccess As Boolean = False
        Dim strSQL As String = String.Empty
        Dim drResults As SqlDataReader

        ' Cleared first so that a missing call cannot leave an earlier lookup's ArchiveID in
        ' place; the second query depends on this becoming positive.
        _intArchiveID = 0

        ' Because the ID is an Integer, ToString yields only digits and an optional minus sign;
        ' for example, 42 gives "...WHERE CallID = 42".
        strSQL = "SELECT ArchiveID FROM tbl_Calls WHERE CallID = " & intCallID.ToString
        'Create the Database object from the configured connection string
        Dim db As Database = New SqlDatabase(_strConnectionString)
        'Use ExecuteReader for SQL queries and this will return a SqlDataReader
        drResults = db.ExecuteReader(CommandType.Text, strSQL)

        ' Only the first row is read, and the Object from Item is converted implicitly to Integer;
        ' with no row or a NULL value the ID stays 0.
        If drResults.Read AndAlso Not IsDBNull(drResults.Item(KEY_ARCHIVEID)) Then
            _intArchiveID = drResults.Item(KEY_ARCHIVEID)
        End If

        ' The first reader is closed before db runs the volume query.
        drResults.Close()

        ' A zero or negative ArchiveID skips the volume query, so the method returns False and
        ' leaves every other archive field as it was.
        If _intArchiveID > 0 Then
            strSQL = "SELECT ArchiveBaseURL, ArchiveServer, ArchiveDatabase, ArchiveUID, ArchivePWD FROM tbl_ArchiveVolumes WHERE ArchiveID = " & _intArchiveID.ToString
            drResults = db.ExecuteReader(CommandType.Text, strSQL)

            ' If no volume row exists for the ID, blnSuccess stays False, ArchiveID keeps the
            ' positive value read above, and the string fields keep their earlier values.
            If drResults.Read Then
                blnSuccess = True
                'Good to go
                If Not IsDBNull(drResults.Item("ArchiveBaseURL")) Then
                    ' Each column maps NULL to an empty string, so after a True result none of the
                    ' five string properties is Nothing.
                    _strArchiveBaseURL = drResults.Item("ArchiveBaseURL")
                Else
                    _strArchiveBaseURL = ""
                End If

                If Not IsDBNull(drResults.Item("ArchiveServer")) Then
                    _strArchiveServer = drResults.Item("ArchiveServer")
                Else
                    _strArchiveServer = ""
                End If

                If Not IsDBNull(drResults.Item("ArchiveDatabase")) Then
                    _strArchiveDatabase = drResults.Item("ArchiveDatabase")
                Else
                    _strArchiveDatabase = ""
                End If

                If Not IsDBNull(drResults.Item("ArchiveUID")) Then
                    _strArchiveUID = drResults.Item("ArchiveUID")
                Else
                    _strArchiveUID = ""
                End If

                If Not IsDBNull(drResults.Item("ArchivePWD")) Then
                    _strArchivePWD = drResults.Item("ArchivePWD")
                Else
                    _strArchivePWD = ""
                End If

                ' Both values must be SSPI to select Windows authentication; for example, server
                ' ARC01, database Vol3 and SSPI/SSPI give "server=ARC01;database=Vol3;Integrated
                ' Security=SSPI". Any other pair, including empty strings from NULL columns, goes
                ' into uid= and pwd= as stored.
                If _strArchiveUID = "SSPI" And _strArchivePWD = "SSPI" Then
                    _strArchiveConnectionString = "server=" & _strArchiveServer & ";database=" & _strArchiveDatabase & ";Integrated Security=SSPI"
                Else
                    _strArchiveConnectionString = "server=" & _strArchiveServer & ";database=" & _strArchiveDatabase & ";uid=" & _strArchiveUID & ";pwd=" & _strArchivePWD
                End If

            End If

            drResults.Close()
        End If

        ' Only the references are dropped here; every reader that was opened has already been
        ' closed above.
        drResults = Nothing
        db = Nothing

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Works like GetArchiveDetailsByCallID, but takes the ArchiveID from tbl_Problems by
    ''' ProblemID; the second query and the field handling are the same.
    ''' </summary>
    Public Function GetArchiveDetailsByProblemID(ByVal intProblemID As Integer) As Boolean
        ' Retrieves the Archive details from the current Archive DB based on a Problem
        Const KEY_ARCHIVEID As String = "ArchiveID"
        Dim blnSuccess As Boolean = False
        Dim strSQL As String = String.Empty
        Dim drResults As SqlDataReader

        ' Cleared so that a problem with no archive reports ArchiveID 0 instead of the previous
        ' lookup's value.
        _intArchiveID = 0

        strSQL = "SELECT ArchiveID FROM tbl_Problems WHERE ProblemID = " & intProblemID.ToString
        'Create the Database object from the configured connection string
        Dim db As Database = New SqlDatabase(_strConnectionString)
        'Use ExecuteReader for SQL queries and this will return a SqlDataReader
        drResults = db.ExecuteReader(CommandType.Text, strSQL)

        ' If the problem row is missing or its ArchiveID is NULL, the method returns False without
        ' running the volume query.
        If drResults.Read AndAlso Not IsDBNull(drResults.Item(KEY_ARCHIVEID)) Then
            _intArchiveID = drResults.Item(KEY_ARCHIVEID)
        End If

        drResults.Close()

        ' The volume query is reached only with a positive ArchiveID.
        If _intArchiveID > 0 Then
            strSQL = "SELECT ArchiveBaseURL, ArchiveServer, ArchiveDatabase, ArchiveUID, ArchivePWD FROM tbl_ArchiveVolumes WHERE ArchiveID = " & _intArchiveID.ToString
            drResults = db.ExecuteReader(CommandType.Text, strSQL)

            ' When no volume row is found, the method returns False but ArchiveID remains set from
            ' tbl_Problems.
            If drResults.Read Then
                blnSuccess = True
                'Good to go
                If Not IsDBNull(drResults.Item("ArchiveBaseURL")) Then
                    _strArchiveBaseURL = drResults.Item("ArchiveBaseURL")
                Else
                    _strArchiveBaseURL = ""
                End If

                If Not IsDBNull(drResults.Item("ArchiveServer")) Then
                    _strArchiveServer = drResults.Item("ArchiveServer")
                Else
                    _strArchiveServer = ""
                End If

                If Not IsDBNull(drResults.Item("ArchiveDatabase")) Then
                    _strArchiveDatabase = drResults.Item("ArchiveDatabase")
                Else
                    _strArchiveDatabase = ""
                End If

                If Not IsDBNull(drResults.Item("ArchiveUID")) Then
                    _strArchiveUID = drResults.Item("ArchiveUID")
                Else
                    _strArchiveUID = ""
                End If

                If Not IsDBNull(drResults.Item("ArchivePWD")) Then
                    _strArchivePWD = drResults.Item("ArchivePWD")
                Else
                    _strArchivePWD = ""
                End If

                ' Same SSPI rule as the other lookups: both columns must read SSPI, otherwise the
                ' stored values go into uid= and pwd=.
                If _strArchiveUID = "SSPI" And _strArchivePWD = "SSPI" Then
                    _strArchiveConnectionString = "server=" & _strArchiveServer & ";database=" & _strArchiveDatabase & ";Integrated Security=SSPI"
                Else
                    _strArchiveConnectionString = "server=" & _strArchiveServer & ";database=" & _strArchiveDatabase & ";uid=" & _strArchiveUID & ";pwd=" & _strArchivePWD
                End If

            End If

            drResults.Close()
        End If

        drResults = Nothing
        db = Nothing

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Same two-step lookup, starting from tbl_ChangeRequests keyed by ChangeRequestID.
    ''' </summary>
    Public Function GetArchiveDetailsByChangeRequestID(ByVal intChangeRequestID As Integer) As Boolean
        ' Retrieves the Archive details from the current Archive DB based on a Change Request
        Const KEY_ARCHIVEID As String = "ArchiveID"
        Dim blnSuccess As Boolean = False
        Dim strSQL As String = String.Empty
        Dim drResults As SqlDataReader

        ' Reset so that a False result from the first query always leaves ArchiveID at 0.
        _intArchiveID = 0

        strSQL = "SELECT ArchiveID FROM tbl_ChangeRequests WHERE ChangeRequestID = " & intChangeRequestID.ToString
        'Create the Database object from the configured connection string
        Dim db As Database = New SqlDatabase(_strConnectionString)
        'Use ExecuteReader for SQL queries and this will return a SqlDataReader
        drResults = db.ExecuteReader(CommandType.Text, strSQL)

        ' Only the first returned row is used; NULL or no row keeps the ID at 0.
        If drResults.Read AndAlso Not IsDBNull(drResults.Item(KEY_ARCHIVEID)) Then
            _intArchiveID = drResults.Item(KEY_ARCHIVEID)
        End If

        drResults.Close()

        If _intArchiveID > 0 Then
            strSQL = "SELECT ArchiveBaseURL, ArchiveServer, ArchiveDatabase, ArchiveUID, ArchivePWD FROM tbl_ArchiveVolumes WHERE ArchiveID = " & _intArchiveID.ToString
            drResults = db.ExecuteReader(CommandType.Text, strSQL)

            ' Success requires a tbl_ArchiveVolumes row; without one, the earlier string fields
            ' are not overwritten.
            If drResults.Read Then
                blnSuccess = True
                'Good to go
                If Not IsDBNull(drResults.Item("ArchiveBaseURL")) Then
                    _strArchiveBaseURL = drResults.Item("ArchiveBaseURL")
                Else
                    _strArchiveBaseURL = ""
                End If

                If Not IsDBNull(drResults.Item("ArchiveServer")) Then
                    _strArchiveServer = drResults.Item("ArchiveServer")
                Else
                    _strArchiveServer = ""
                End If

                If Not IsDBNull(drResults.Item("ArchiveDatabase")) Then
                    _strArchiveDatabase = drResults.Item("ArchiveDatabase")
                Else
                    _strArchiveDatabase = ""
                End If

                If Not IsDBNull(drResults.Item("ArchiveUID")) Then
                    _strArchiveUID = drResults.Item("ArchiveUID")
                Else
                    _strArchiveUID = ""
                End If

                If Not IsDBNull(drResults.Item("ArchivePWD")) Then
                    _strArchivePWD = drResults.Item("ArchivePWD")
                Else
                    _strArchivePWD = ""
                End If

                ' The Integrated Security form omits uid and pwd entirely; any other values
                ' produce a SQL login string.
                If _strArchiveUID = "SSPI" And _strArchivePWD = "SSPI" Then
                    _strArchiveConnectionString = "server=" & _strArchiveServer & ";database=" & _strArchiveDatabase & ";Integrated Security=SSPI"
                Else
                    _strArchiveConnectionString = "server=" & _strArchiveServer & ";database=" & _strArchiveDatabase & ";uid=" & _strArchiveUID & ";pwd=" & _strArchivePWD
                End If

            End If

            drResults.Close()
        End If

        drResults = Nothing
        db = Nothing

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Same two-step lookup, but the ArchiveID comes from tbl_Actions keyed by TaskID.
    ''' </summary>
    Public Function GetArchiveDetailsByTaskID(ByVal intTaskID As Integer) As Boolean
        ' Retrieves the Archive details from the current Archive DB based on a Task
        Const KEY_ARCHIVEID As String = "ArchiveID"
        Dim blnSuccess As Boolean = False
        Dim strSQL As String = String.Empty
        Dim drResults As SqlDataReader

        _intArchiveID = 0

        ' If several action rows share the TaskID, only the first row the server returns supplies
        ' the ArchiveID.
        strSQL = "SELECT ArchiveID FROM tbl_Actions WHERE TaskID = " & intTaskID.ToString
        'Create the Database object from the configured connection string
        Dim db As Database = New SqlDatabase(_strConnectionString)
        'Use ExecuteReader for SQL queries and this will return a SqlDataReader
        drResults = db.ExecuteReader(CommandType.Text, strSQL)

        If drResults.Read AndAlso Not IsDBNull(drResults.Item(KEY_ARCHIVEID)) Then
            _intArchiveID = drResults.Item(KEY_ARCHIVEID)
        End If

        drResults.Close()

        ' As in the other lookups, a task with no positive ArchiveID skips the volume query and
        ' returns False.
        If _intArchiveID > 0 Then
            strSQL = "SELECT ArchiveBaseURL, ArchiveServer, ArchiveDatabase, ArchiveUID, ArchivePWD FROM tbl_ArchiveVolumes WHERE ArchiveID = " & _intArchiveID.ToString
            drResults = db.ExecuteReader(CommandType.Text, strSQL)

            If drResults.Read Then
                blnSuccess = True
                'Good to go
                If Not IsDBNull(drResults.Item("ArchiveBaseURL")) Then
                    _strArchiveBaseURL = drResults.Item("ArchiveBaseURL")
                Else
                    _strArchiveBaseURL = ""
                End If

                If Not IsDBNull(drResults.Item("ArchiveServer")) Then
                    _strArchiveServer = drResults.Item("ArchiveServer")
                Else
                    _strArchiveServer = ""
                End If

                If Not IsDBNull(drResults.Item("ArchiveDatabase")) Then
                    _strArchiveDatabase = drResults.Item("ArchiveDatabase")
                Else
                    _strArchiveDatabase = ""
                End If

                If Not IsDBNull(drResults.Item("ArchiveUID")) Then
                    _strArchiveUID = drResults.Item("ArchiveUID")
                Else
                    _strArchiveUID = ""
                End If

                If Not IsDBNull(drResults.Item("ArchivePWD")) Then
                    _strArchivePWD = drResults.Item("ArchivePWD")
                Else
                    _strArchivePWD = ""
                End If

                ' The connection string is composed exactly as in the call, problem and change
                ' request lookups.
                If _strArchiveUID = "SSPI" And _strArchivePWD = "SSPI" Then
                    _strArchiveConnectionString = "server=" & _strArchiveServer & ";database=" & _strArchiveDatabase & ";Integrated Security=SSPI"
                Else
                    _strArchiveConnectionString = "server=" & _strArchiveServer & ";database=" & _strArchiveDatabase & ";uid=" & _strArchiveUID & ";pwd=" & _strArchivePWD
                End If

            End If

            drResults.Close()
        End If

        drResults = Nothing
        db = Nothing

        Return blnSuccess
    End Function

End Class
