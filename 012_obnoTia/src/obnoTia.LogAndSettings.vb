' Helpers for a Windows service class: recording a failed mail send in the audit log of the
' matching record, switching the thread culture, logging memory figures for processes found by
' name, and reading the SQL Server connection string from an XML file. They share class-level
' fields, including the debug log path strDebugLogFileName, strConnect and intSiteID. None of
' these routines throws to its caller. Failures are written to the debug log or kept in
' strCultureError and strConnectionStringError, so callers must check those fields rather than the
' Boolean results, which are always True.
Imports System
Imports System.Diagnostics
Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library
Imports SMTP
Imports System.Globalization
Imports System.Threading
Imports System.Net.Mail
Imports System.Xml

Partial Public Class obnoTia
	Inherits ServiceBase

#Region "MailDeliveryFailure"
    ''' <summary>
    ''' Returns True even when the audit write throws; that failure appears only in the debug log. A
    ''' record type that matches no case writes no audit entry, and intReturnValue stays 0.
    ''' </summary>
    Public Function LogMailDeliveryFailure(ByVal strActionCount As String, intRecordID As Integer, intRecordTypeID As Integer, intLinkID As Integer, strEmailTo As String, strEmailCC As String, strEmailBCC As String, strSubject As String, strBodyText As String, strMailError As String) As Boolean
        Dim intReturnValue As Integer = 0
        Dim logFileName As String = strDebugLogFileName
        Dim MailProvider As MailUtil
        Dim strUser As String
        Dim SendActionDetails As ActionDetails
        Dim SendTaskActionDetails As TaskActionDetails
        Dim SendProblemActionDetails As ProblemActionDetails
        Dim SendChangeRequestActionDetails As ChangeRequestActionDetails
        Dim ex As Exception

        Logging.WriteToLogFile(logFileName, Now & ">> About To Log Mail Delivery Failure For Action Count: " & strActionCount.ToString & " Record Type: " & intRecordTypeID.ToString)

        Try
            MailProvider = New MailUtil
            strUser = ""

            ' This fixed label is passed to Update_AuditLog as the user name for the audit entry.
            strUser = "Mail Delivery Error"

            ' The mail error, followed by a line break and a horizontal rule, is passed as the
            ' prefix for the body, so the stored body shows the error above the original message.
            strBodyText = MailProvider.PrefixToHTML(strBodyText, strMailError & "<br><hr><br>")

            ' Each branch creates the library details object for its record type, points it at
            ' strConnect and writes one audit entry with its own numeric code. The task overload
            ' takes two zeros after the record ID in place of intLinkID.
            Select Case intRecordTypeID
                Case RecordType.Call
                    SendActionDetails = New AlreRen.belroLor.Library.ActionDetails
                    SendActionDetails.ConnectionString = strConnect
                    'write to audit log
                    intReturnValue = SendActionDetails.Update_AuditLog(intRecordID, intLinkID, intSiteID, 19, 1, strUser, "", strEmailTo, strEmailCC, strEmailBCC, strSubject, strBodyText, "", 0, 0, 0, 1)
                    SendActionDetails = Nothing

                Case RecordType.Task
                    SendTaskActionDetails = New AlreRen.belroLor.Library.TaskActionDetails
                    SendTaskActionDetails.ConnectionString = strConnect
                    'write to audit log
                    intReturnValue = SendTaskActionDetails.Update_AuditLog(intRecordID, 0, 0, intSiteID, 241, 1, strUser, "", strEmailTo, strEmailCC, strEmailBCC, strSubject, strBodyText, "", 0, 0, 0, 1)
                    SendTaskActionDetails = Nothing

                Case RecordType.Problem
                    SendProblemActionDetails = New AlreRen.belroLor.Library.ProblemActionDetails
                    SendProblemActionDetails.ConnectionString = strConnect
                    'write to audit log
                    intReturnValue = SendProblemActionDetails.Update_AuditLog(intRecordID, intLinkID, intSiteID, 132, 1, strUser, "", strEmailTo, strEmailCC, strEmailBCC, strSubject, strBodyText, "", 0, 0, 0, 1)
                    SendProblemActionDetails = Nothing

                Case RecordType.ChangeRequest
                    SendChangeRequestActionDetails = New AlreRen.belroLor.Library.ChangeRequestActionDetails
                    SendChangeRequestActionDetails.ConnectionString = strConnect
                    'write to audit log
                    intReturnValue = SendChangeRequestActionDetails.Update_AuditLog(intRecordID, intLinkID, intSiteID, 241, 1, strUser, "", strEmailTo, strEmailCC, strEmailBCC, strSubject, strBodyText, "", 0, 0, 0, 1)
                    SendChangeRequestActionDetails = Nothing

            End Select

            strUser = Nothing
            MailProvider = Nothing

            logFileName = strDebugLogFileName
            ' intReturnValue holds whatever Update_AuditLog returned, although it is logged under
            ' the "Action Count" label.
            Logging.WriteToLogFile(logFileName, Now & ">> Mail Delivery Failure Audit Log Created, Action Count: " & intReturnValue.ToString & " RecordTypeID: " & intRecordTypeID.ToString)
        Catch ex
            logFileName = strDebugLogFileName
            Logging.WriteToLogFile(logFileName, Now & ">> Failed To Log Mail Delivery Failure: " & ex.Source & " - " & ex.Message)
        End Try

        Return True
    End Function
#End Region

#Region "ChangeCulture"
    ''' <summary>
    ''' An empty name leaves the cultures and strCultureError unchanged. Passing False to
    ''' CultureInfo ignores the user's overrides in Control Panel. An unknown name throws before the
    ''' assignment, and the details are kept in strCultureError.
    ''' </summary>
    Public Function ChangeCulture(ByVal strCulture As String) As Boolean
        If strCulture <> "" Then
            'change the users current culture
            strCultureError = ""

            Try
                Thread.CurrentThread.CurrentCulture = New CultureInfo(strCulture, False)
                ' Only the current thread is changed, so other threads keep their own cultures.
                Thread.CurrentThread.CurrentUICulture = New CultureInfo(strCulture, False)
            Catch ex As Exception
                strCultureError = ex.Source & " - " & ex.Message & " - " & ex.StackTrace
            End Try

        End If

        Return True
    End Function
#End Region

#Region "Show Process Stats"
    ''' <summary>
    ''' The name is given without the ".exe" extension. Each matching process writes five lines.
    ''' </summary>
    Private Sub ShowProcessStats(ByVal ProcessName As String)
        Dim intCount As Integer = 0
        Dim pList() As System.Diagnostics.Process

        Try
            pList = System.Diagnostics.Process.GetProcessesByName(ProcessName)

            If pList Is Nothing OrElse pList.Length = 0 Then
                Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> ERROR: " & ProcessName & " is not running")
            Else
                For intCount = 0 To pList.Length - 1
                    ' The byte counts are divided by 1000, not 1024, and rounded by the format.
                    ' For example, 52,428,800 bytes is shown as "52,429 Kb".
                    Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Virtual Memory Size: " & Format(pList(intCount).VirtualMemorySize64 / 1000, "#,##0") & " Kb")
                    Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Private Memory Size: " & Format(pList(intCount).PrivateMemorySize64 / 1000, "#,##0") & " Kb")
                    Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Non Paged System Memory Size: " & Format(pList(intCount).NonpagedSystemMemorySize64 / 1000, "#,##0") & " Kb")
                    Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Paged Memory Size: " & Format(pList(intCount).PagedMemorySize64 / 1000, "#,##0") & " Kb")
                    Call Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Paged System Memory Size: " & Format(pList(intCount).PagedSystemMemorySize64 / 1000, "#,##0") & " Kb")
                Next
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> ShowProcessStats Error: " & ex.Source & " - " & ex.Message)
        End Try
    End Sub
#End Region

#Region "getXMLConnectionString"
    Public Function GetXMLConnectionString(ByVal strCSXMLFile As String) As String
        Dim strConn As String = String.Empty
        Dim xmlDoc As XmlDocument

        ' A name without a backslash is taken as relative to the application base directory. For
        ' example, "conn.xml" with a base of "C:\Svc" becomes "C:\Svc\conn.xml".
        If InStr(strCSXMLFile, "\", CompareMethod.Text) = 0 Then
            '	no drive information was sent, so assume running at root
            Dim strFilePath As String = System.AppDomain.CurrentDomain.BaseDirectory
            If Len(strFilePath) <> 0 Then
                If Mid(strFilePath, Len(strFilePath), 1) <> "\" Then strFilePath = strFilePath & "\"
            End If
            strCSXMLFile = strFilePath & strCSXMLFile
        End If

        xmlDoc = New XmlDocument
        ' With no resolver, Load does not fetch external DTDs or entities named in the file.
        xmlDoc.XmlResolver = Nothing

        Try
            xmlDoc.Load(strCSXMLFile)

            ' Only the first connectionStrings element is read. If none exists, xNode is Nothing,
            ' and the ChildNodes access throws into the catch.
            Dim xNode As XmlNode = xmlDoc.GetElementsByTagName("connectionStrings").Item(0)

            Dim nodeList As XmlNodeList = xNode.ChildNodes
            Dim objAttributeCollection As XmlAttributeCollection
            Dim objAttribute As XmlAttribute
            Dim strName As String = String.Empty
            Dim strValue As String = String.Empty
            ' xNode is reused as the loop variable. Children such as comments have no attributes
            ' and are skipped by the check below.
            For Each xNode In nodeList
                strName = String.Empty
                strValue = String.Empty
                objAttributeCollection = xNode.Attributes

                If objAttributeCollection IsNot Nothing Then
                    For Each objAttribute In objAttributeCollection
                        ' Attribute names are compared case-sensitively. The name is read through
                        ' InnerXml, so entity references stay escaped, while the connection string
                        ' is read through Value, so it comes back unescaped.
                        If 0 = String.Compare(objAttribute.Name, "name") Then
                            strName = objAttribute.InnerXml.ToString()
                        End If

                        If 0 = String.Compare(objAttribute.Name, "connectionString") Then
                            strValue = objAttribute.Value
                        End If
                    Next
                End If

                ' The entry name is matched case-insensitively. If several children match, the
                ' last one wins. With no match, the function returns an empty string.
                If strName.ToLower = "sqlserverconnectionstring" Then
                    strConn = strValue
                End If
            Next
        Catch ex As Exception
            ' The log is not open yet when New calls this, so New writes the error once it is.
            strConnectionStringError = ex.Source & " - " & ex.Message
        End Try

        xmlDoc = Nothing

        Return strConn
    End Function
#End Region

End Class
