' Sends the stored bytes of one archived call or task attachment to the browser, once
' oSecurityCheck.RunCheck passes and the session user is cleared for the record. Page_Load parses
' the query string and loads an uppercased extension-to-MIME-type table through Load_FileTypes. It
' then gets the archive connection string from belroLorArchiveViewerTools, reads the file row and
' writes it unbuffered. SetContentType depends on that table being filled first. When a check
' fails or an error is raised, this page writes no body of its own and makes no transfer.
Option Compare Text

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library

Partial Class getarchivedstream
    Inherits System.Web.UI.Page

    Private strSQL As String = String.Empty
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private intSiteID As Integer = 0
    ''' <summary>
    ''' Keys are uppercased extensions and values are MIME types. The table is filled by
    ''' Load_FileTypes and read by SetContentType, once per request, since each request gets a new
    ''' page instance.
    ''' </summary>
    Private hshFileTypes As New Hashtable
    Private oSecurityCheck As New SecurityCheck
    Private obelroLorArchiveViewerTools As New belroLorArchiveViewerTools
    Public oGlobalSettings As New GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intActionCount As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim strFileName As String = String.Empty
        Dim intFileSize As Integer = 0
        Dim strObject As String = String.Empty
        Dim blnGetRecord As Boolean = False

        intSiteID = oGlobalSettings.SiteID
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        ' When the check fails, the method returns without reading the query string or writing a
        ' response.
        If oSecurityCheck.RunCheck() Then
            If Not Page.IsPostBack Then

                ' Missing or non-numeric values default to 0, and the record type defaults to 1.
                If IsNumeric(Request.QueryString("actioncount")) Then
                    intActionCount = CInt(Request.QueryString("actioncount"))
                Else
                    intActionCount = 0
                End If

                If IsNumeric(Request.QueryString("recordid")) Then
                    intRecordID = CInt(Request.QueryString("recordid"))
                Else
                    intRecordID = 0
                End If

                If IsNumeric(Request.QueryString("recordtypeid")) Then
                    intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
                Else
                    intRecordTypeID = 1
                End If

                If IsNumeric(Request.QueryString("seqnum")) Then
                    intSeqNum = CInt(Request.QueryString("seqnum"))
                Else
                    intSeqNum = 0
                End If

                ' And evaluates all three tests. A zero in action count, sequence number or record
                ' ID ends the load with an empty response; no site ID is required here.
                If intActionCount <> 0 And intSeqNum <> 0 And intRecordID <> 0 Then

                    ' Must run before SetContentType. Two extensions that are equal once
                    ' uppercased make Hashtable.Add throw, and because this call is outside the
                    ' Try, that exception leaves Page_Load.
                    Load_FileTypes()

                    If intRecordID <> -1 Then
                        ' blnGetRecord becomes True only when the user check returns non-zero and
                        ' the archive lookup succeeds. A record ID of -1 or a type other than 1 or
                        ' 2 leaves it False.
                        Select Case intRecordTypeID
                            Case 1
                                If 0 = oSecurityCheck.CheckCall(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) Then
                                    blnGetRecord = False
                                Else
                                    obelroLorArchiveViewerTools.ConnectionString = strConnect
                                    If obelroLorArchiveViewerTools.GetArchiveDetailsByCallID(intRecordID) Then
                                        blnGetRecord = True
                                    End If
                                End If
                            Case 2
                                If 0 = oSecurityCheck.CheckTask(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) Then
                                    blnGetRecord = False
                                Else
                                    obelroLorArchiveViewerTools.ConnectionString = strConnect
                                    If obelroLorArchiveViewerTools.GetArchiveDetailsByTaskID(intRecordID) Then
                                        blnGetRecord = True
                                    End If
                                End If
                        End Select
                    End If

                    Dim rdr As SqlDataReader = Nothing
                    Try
                        ' Exit Try still runs the Finally block, so a refused record writes
                        ' nothing.
                        If Not blnGetRecord Then
                            Exit Try
                        End If
                        ' ArchiveConnectionString is read only after a successful archive lookup
                        ' above.
                        Dim db As New SqlDatabase(obelroLorArchiveViewerTools.ArchiveConnectionString)
                        Select Case intRecordTypeID
                            Case 1
                                ' The record ID is passed as @RecordID; action count and sequence
                                ' number are the integers parsed above.
                                strSQL = "Select FileName, FileSize, FileObject From tbl_CallAuditAttach Where CallID=@RecordID AND ActionCount=" & intActionCount.ToString & " AND SeqNum=" & intSeqNum.ToString
                            Case 2
                                strSQL = "Select FileName, FileSize, FileObject From tbl_ActionAuditAttach Where TaskID=@RecordID AND ActionCount=" & intActionCount.ToString & " AND SeqNum=" & intSeqNum.ToString
                        End Select
                        Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
                        db.AddInParameter(cmd, "@RecordID", DbType.Int32, intRecordID)
                        rdr = db.ExecuteReader(cmd)
                        If rdr.Read() Then
                            If Not IsDBNull(rdr.Item("FileName")) Then
                                strFileName = CType(rdr.Item("FileName"), String)
                            End If

                            If Not IsDBNull(rdr.Item("FileSize")) Then
                                intFileSize = CType(rdr.Item("FileSize"), Integer)
                            End If
                            ' Sized from FileSize: for example, 2048 gives Byte(2047), which is
                            ' 2048 elements. A null FileSize gives an empty array, and GetBytes
                            ' then copies nothing from FileObject, column 2.
                            Dim arrFile As Byte() = New Byte(intFileSize - 1) {}
                            rdr.GetBytes(2, 0, arrFile, 0, arrFile.Length)
                            Response.Clear()
                            Dim strContentType As String = SetContentType(strFileName)
                            ' With no known extension, the Content-Type header keeps its default.
                            If strContentType <> String.Empty Then
                                Response.ContentType = strContentType
                            End If
                            ' Double quotes are removed so the name cannot end the quoted header
                            ' value early.
                            Response.AddHeader("Content-Disposition", "filename=""" & strFileName.Replace("""", "") & """")
                            ' Turning buffering off sends the bytes to the client as they are
                            ' written, instead of after the page finishes.
                            Response.Buffer = False
                            Response.BinaryWrite(arrFile)
                            HttpContext.Current.ApplicationInstance.CompleteRequest()
                        End If
                        rdr.Close()
                        rdr = Nothing
                        db = Nothing
                    Catch ex As Exception
                    Finally
                        ' Errors are caught with no action, leaving an empty response; this closes
                        ' the reader on that path. The success path has already closed it and set
                        ' it to Nothing.
                        If rdr IsNot Nothing Then
                            rdr.Close()
                        End If
                    End Try

                End If

            End If

        Else
            Exit Sub

        End If
    End Sub

    ''' <summary>
    ''' Returns the MIME type for the uppercased text after the last dot, for example "TIF" for
    ''' "Scan.tif". Returns an empty string for an empty name or an extension not in the table.
    ''' </summary>
    Public Function SetContentType(ByVal strFileName As String) As String
        Dim strContentType As String = String.Empty
        Dim strExtension As String = String.Empty
        If Len(strFileName) <> 0 Then
            If InStrRev(strFileName, ".") > 0 Then
                strExtension = Mid(strFileName, InStrRev(strFileName, ".") + 1, strFileName.Length - InStrRev(strFileName, ".") + 1)
            End If
            If hshFileTypes.ContainsKey(UCase(strExtension)) Then
                strContentType = CType(hshFileTypes.Item(UCase(strExtension)), String)
            End If
        End If

        SetContentType = strContentType
    End Function

    ''' <summary>
    ''' Skips rows where either column is null. Returns True whenever it finishes; database errors
    ''' and duplicate keys surface as exceptions, not as False.
    ''' </summary>
    Public Function Load_FileTypes() As Boolean
        Dim db As New SqlDatabase(strConnect)
        strSQL = "SELECT FileExtension, MimeType FROM tbl_FileTypes"
        Dim rdr As SqlDataReader
        rdr = db.ExecuteReader(CommandType.Text, strSQL)

        While rdr.Read()
            If Not IsDBNull(rdr("FileExtension")) AndAlso Not IsDBNull(rdr("MimeType")) Then
                hshFileTypes.Add(UCase(CType(rdr("FileExtension"), String)), rdr("MimeType"))
            End If
        End While
        rdr.Close()
        rdr = Nothing

        Return True
    End Function

End Class
