' Sends a single call, task, problem or change request to the browser as a vCalendar 1.0 event.
' Page_Load takes the record ID and type from the query string and checks through SecurityCheck
' that the session user may see the record. It then reads the record's subject, description,
' priority, entry date, due date and location and writes them as a text/calendar body.
' HTMLToPlainText first strips the stored HTML description to text. QuotedPrintable then encodes
' the summary, description and location so that no value can break the calendar's line structure.
Imports AlreRen.belroLor.Library
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Text.RegularExpressions

Public Class getvcal
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim strSummary As String = ""
        Dim strDescription As String = ""
        Dim strLocation As String = ""
        ' Kept when the record's priority is null.
        Dim intPriority As Integer = 1
        ' Both dates start at Date's minimum value, so a null DateEntered or DueDate is written
        ' with year 0001 at midnight.
        Dim dtStart As Date = #12:00:00 AM#
        Dim dtDue As Date = #12:00:00 AM#
        Dim strVcal As String = ""
        Dim strVcalType As String = ""
        Dim blnValidCheck As Boolean = False

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        blnValidCheck = False
        If oSecurityCheck.RunCheck() Then
            If Not Page.IsPostBack Then
                ' A non-integer such as "7.5" is rounded by the implicit conversion. A value
                ' outside Integer range throws here, before the Try.
                If IsNumeric(Request.QueryString.Item("recordid")) Then
                    intRecordID = Request.QueryString.Item("recordid")
                Else
                    intRecordID = 0
                End If
                If IsNumeric(Request.QueryString.Item("recordtypeid")) Then
                    intRecordTypeID = Request.QueryString.Item("recordtypeid")
                Else
                    intRecordTypeID = 1 'Call
                End If
                ' A missing record ID stops the page. The type can only be 0 when 0 is passed
                ' explicitly, because a missing type defaults to 1.
                If intRecordID <> 0 And intRecordTypeID <> 0 Then
                    blnValidCheck = True
                    Select Case intRecordTypeID
                        Case 1
                            ' A result of 0 denies access, which leaves blnValidCheck False, so no
                            ' calendar is written.
                            If oSecurityCheck.CheckCall(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                                blnValidCheck = False
                            End If
                        Case 2
                            If oSecurityCheck.CheckTask(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                                blnValidCheck = False
                            End If
                        Case 4
                            If oSecurityCheck.CheckProblem(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                                blnValidCheck = False
                            End If
                        Case 8
                            If oSecurityCheck.CheckChangeRequest(intRecordID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                                blnValidCheck = False
                            End If
                        Case 3
                            ' Global Library - no call required
                    End Select
                    Dim drRecord As SqlDataReader = Nothing
                    Try
                        If blnValidCheck Then
                            Dim db As SqlDatabase = New SqlDatabase(strConnect)
                            Select Case intRecordTypeID
                                Case 1
                                    strSQL = "SELECT Subject As Summary, Description, PriorityID, DateEntered As DTStart, DueDate, Location FROM tbl_Calls WHERE CallID = " & intRecordID.ToString
                                Case 2
                                    ' Task columns are aliased to the same names as the other
                                    ' record types, with RiskID serving as the priority, so the
                                    ' reading code below works for every type.
                                    strSQL = "SELECT ActionTitle As Summary, ActionDescription As Description, RiskID As PriorityID, DateEntered As DTStart, DueDate, AssignedToLocation As Location FROM tbl_Actions WHERE TaskID = " & intRecordID.ToString
                                Case 4
                                    strSQL = "SELECT Subject As Summary, Description, PriorityID, DateEntered As DTStart, DueDate, Location FROM tbl_Problems WHERE ProblemID = " & intRecordID.ToString
                                Case 8
                                    strSQL = "SELECT Subject As Summary, Description, PriorityID, DateEntered As DTStart, DueDate, Location FROM tbl_ChangeRequests WHERE ChangeRequestID = " & intRecordID.ToString
                                Case 3
                                    ' Global Library - no call required.
                            End Select
                            drRecord = db.ExecuteReader(CommandType.Text, strSQL)
                            If drRecord.Read Then
                                If Not IsDBNull(drRecord.Item("Summary")) Then strSummary = drRecord.Item("Summary")
                                If Not IsDBNull(drRecord.Item("Description")) Then strDescription = drRecord.Item("Description")
                                If Not IsDBNull(drRecord.Item("PriorityID")) Then intPriority = drRecord.Item("PriorityID")
                                ' DateEntered becomes the event start and DueDate becomes its end.
                                If Not IsDBNull(drRecord.Item("DTStart")) Then dtStart = drRecord.Item("DTStart")
                                If Not IsDBNull(drRecord.Item("DueDate")) Then dtDue = drRecord.Item("DueDate")
                                If Not IsDBNull(drRecord.Item("Location")) Then strLocation = drRecord.Item("Location")
                                'Convert HTML to Plain text 
                                strDescription = HTMLToPlainText(strDescription)
                                strVcal = "BEGIN:VCALENDAR" + vbCrLf
                                strVcal = strVcal & "VERSION:1.0" + vbCrLf
                                strVcal = strVcal & "BEGIN:VEVENT" + vbCrLf
                                ' "T" is not a date format specifier, so Format copies it
                                ' literally between the date digits and the time digits. The time
                                ' is server local time with no zone suffix.
                                strVcal = strVcal & "DTSTART:" & Format(dtStart, "yyyyMMddTHHmmss") + vbCrLf
                                strVcal = strVcal & "DTEND:" & Format(dtDue, "yyyyMMddTHHmmss") + vbCrLf
                                ' Values are quoted-printable encoded as the property declares.
                                strVcal = strVcal & "SUMMARY;ENCODING=QUOTED-PRINTABLE:" + QuotedPrintable(strSummary) + vbCrLf
                                strVcal = strVcal & "DESCRIPTION;ENCODING=QUOTED-PRINTABLE:" + QuotedPrintable(strDescription) + vbCrLf
                                strVcal = strVcal & "LOCATION;ENCODING=QUOTED-PRINTABLE:" + QuotedPrintable(strLocation) + vbCrLf
                                ' The stored priority ID is written unchanged.
                                strVcal = strVcal & "PRIORITY:" & intPriority.ToString + vbCrLf
                                strVcal = strVcal & "END:VEVENT" + vbCrLf
                                strVcal = strVcal & "END:VCALENDAR"
                                ' After quoted-printable encoding every character built above is
                                ' ASCII, so the Default code page yields exactly one byte per
                                ' character.
                                Dim s As New System.IO.MemoryStream(System.Text.Encoding.Default.GetBytes(strVcal))
                                strVcalType = "text/calendar"
                                Response.Clear()
                                ' Buffering is off, so the calendar text is sent as it is written.
                                Response.Buffer = False
                                Response.ContentType = strVcalType
                                Response.BinaryWrite(s.ToArray)
                                s.Dispose()
                                s.Close()
                                s = Nothing
                            End If
                            drRecord.Close()
                            drRecord = Nothing
                            db = Nothing
                        End If
                    Catch ex As Exception
                        ' A failure after ExecuteReader can leave the reader open, so it is closed
                        ' here before the transfer.
                        If drRecord IsNot Nothing Then drRecord.Close()
                        Server.Transfer("~/SystemError.aspx")
                    End Try
                End If
            End If
            ' Runs whenever RunCheck passes, even when no calendar was written. It tells ASP.NET
            ' to skip the remaining pipeline events after this handler.
            HttpContext.Current.ApplicationInstance.CompleteRequest()
        End If
    End Sub

    ''' <summary>
    ''' Breaks (&lt;br&gt;, &lt;br /&gt;) and list items become CRLF before the general tag strip,
    ''' which would otherwise delete them. Entities are decoded only after the strip, so decoded
    ''' angle brackets are not taken for tags. For example, "a&lt;br&gt;b &amp;lt;i&amp;gt;" becomes
    ''' "a", CRLF, "b &lt;i&gt;". Only the four entities listed are decoded, and &amp;amp; and all
    ''' others stay as written.
    ''' </summary>
    Public Function HTMLToPlainText(ByVal _strInString As String) As String
        ' replace <br> and <br /> with line breaks
        Dim strBR As String = "<br>"
        Dim strBRX As String = "<br />"
        Dim strCRLF As String = vbCrLf
        Dim strLI As String = "<li>"
        Dim strAMP As String = "&nbsp;"
        Dim strQUOT As String = "&quot;"
        Dim strGT As String = "&gt;"
        Dim strLT As String = "&lt;"
        Dim strSpace As String = " "
        Dim strDq As String = Chr(34)
        Dim strLeftAngle As String = "<"
        Dim strRightAngle As String = ">"
        HTMLToPlainText = String.Empty
        ' None of these patterns contains a regex metacharacter, so each call is a literal,
        ' case-insensitive replace. The tag pattern removes everything from a < to the next >.
        HTMLToPlainText = Regex.Replace(_strInString, strBR, strCRLF, RegexOptions.IgnoreCase)
        HTMLToPlainText = Regex.Replace(HTMLToPlainText, strBRX, strCRLF, RegexOptions.IgnoreCase)
        HTMLToPlainText = Regex.Replace(HTMLToPlainText, strLI, strCRLF, RegexOptions.IgnoreCase)
        ' remove any tags
        HTMLToPlainText = Regex.Replace(HTMLToPlainText, "<[^>]+>", String.Empty)
        HTMLToPlainText = Regex.Replace(HTMLToPlainText, strAMP, strSpace, RegexOptions.IgnoreCase)
        HTMLToPlainText = Regex.Replace(HTMLToPlainText, strQUOT, strDq, RegexOptions.IgnoreCase)
        HTMLToPlainText = Regex.Replace(HTMLToPlainText, strGT, strRightAngle, RegexOptions.IgnoreCase)
        HTMLToPlainText = Regex.Replace(HTMLToPlainText, strLT, strLeftAngle, RegexOptions.IgnoreCase)
        Return HTMLToPlainText
    End Function

    ''' <summary>
    ''' Encodes the string's bytes in the Default code page. Printable ASCII from 33 to 126 other
    ''' than "=" is kept, and a space is kept unless it is the last byte. Every other byte, CR and
    ''' LF included, becomes "=" plus two upper-case hex digits. So "A = b" gives "A =3D b", a
    ''' trailing space gives "=20", and a line break gives "=0D=0A", which keeps the value on one
    ''' property line. No soft line breaks are added, so long values stay on one line.
    ''' </summary>
    Private Function QuotedPrintable(ByVal strIn As String) As String
        Dim sb As New System.Text.StringBuilder
        Dim bytes As Byte() = System.Text.Encoding.Default.GetBytes(strIn)
        For i As Integer = 0 To bytes.Length - 1
            Dim b As Byte = bytes(i)
            If (b >= 33 AndAlso b <= 126 AndAlso b <> 61) OrElse (b = 32 AndAlso i < bytes.Length - 1) Then
                sb.Append(Chr(b))
            Else
                sb.Append("=" & b.ToString("X2"))
            End If
        Next
        Return sb.ToString
    End Function

End Class
