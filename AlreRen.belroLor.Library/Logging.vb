''' <summary>
''' The suite's log files. The work is done by 014's own helper (014_belroLorWebServices/src/AlreRen/Logging.cs,
''' built once in belroLorWebServices.Logging), whose Shared members this class hands on:
''' CreateLogFile, Check_LogFile and WriteToLogFile.
''' </summary>
Public Class Logging
    Inherits belroLorWebServices.AlreRen.Logging

    Private Shared _strEventSourceName As String = ""

    ''' <summary>
    ''' The services set their (white-labelled) name here before logging; WriteToLogFile puts a line
    ''' that cannot reach its file into the Application event log under this source instead.
    ''' </summary>
    Public Shared Property EventSourceName() As String
        Get
            Return _strEventSourceName
        End Get
        Set(ByVal value As String)
            _strEventSourceName = value
        End Set
    End Property

    ''' <summary>
    ''' Creates (or empties) the log file. The services pass a second argument, the log level they run
    ''' with; the file is the same whatever the level.
    ''' </summary>
    Public Overloads Shared Function CreateLogFile(ByVal strFilename As String, ByVal intLogLevel As Integer) As Boolean
        Return CreateLogFile(strFilename)
    End Function

    ''' <summary>Appends one line to the log file (014's helper), or to the event log when that fails.</summary>
    Public Overloads Shared Function WriteToLogFile(ByVal strFilename As String, ByVal strLogText As String) As Boolean
        Dim blnRetVal As Boolean = belroLorWebServices.AlreRen.Logging.WriteToLogFile(strFilename, strLogText)
        If Not blnRetVal AndAlso _strEventSourceName <> "" Then
            Try
                EventLog.WriteEntry(_strEventSourceName, strLogText, EventLogEntryType.Warning)
            Catch ex As Exception
            End Try
        End If
        Return blnRetVal
    End Function

End Class
