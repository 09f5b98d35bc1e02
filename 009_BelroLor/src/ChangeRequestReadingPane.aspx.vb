' Shows one change request in a read-only pane, along with its audit history and attachments.
' Page_Load works out the request ID, checks the user's access, loads the details and cleans the
' description so it can be shown. It also formats the dates into fields that the markup reads
' through the properties below, and then calls DataBind. Get_ChangeRequestAuditEntries renders the
' history as HTML and calls BuildAttachmentLinks, which reads its rows through GetAttachmentList.
' GetActionCount finds the audit row whose attachments belong to the request itself. oDateFormat
' is assigned only in Page_Load, so Get_ChangeRequestAuditEntries needs Page_Load to have run
' first.
Imports System

Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Configuration
Imports System.Web
Imports System.Math

Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports AlreRen.belroLor.Library

Public Class ChangeRequestReadingPane

    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Used for every direct SqlDatabase query and for DateFormatTools, while the helper objects
    ''' get oGlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    Dim strCorporateLogo1 As String = String.Empty
    ''' <summary>
    ''' These three hold display-ready date text and stay empty unless Page_Load loads a request;
    ''' the public properties at the end of the class return them.
    ''' </summary>
    Dim strDateEntered As String = String.Empty
    Dim strDueDate As String = String.Empty
    Dim strEstSolDate As String = String.Empty

    Dim oSecurityCheck As New SecurityCheck

    Public oGlobalSettings As New GlobalSettings()

    Public oChangeRequestDetails As New ChangeRequestDetails()
    ''' <summary>
    ''' Stays Nothing until Page_Load creates it, and Get_ChangeRequestAuditEntries calls
    ''' DisplayFormat on it.
    ''' </summary>
    Public oDateFormat As DateFormatTools
    Public oUtils As New Utils1()

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim intChangeRequestID As Integer = 0

        Dim intActionCount As Integer = 0

        intRegion = oGlobalSettings.Region
        strCorporateLogo1 = oGlobalSettings.CorporateLogo1

        oChangeRequestDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils.ConnectionString = oGlobalSettings.ConnectionString

        ' On the first request the ID comes from the query string; on postback it comes from the
        ' hidden field. A non-numeric value leaves the ID at 0, which skips both the security
        ' check and the detail loading below.
        intChangeRequestID = 0
        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("changerequestid")) Then
                intChangeRequestID = CInt(Request.QueryString("changerequestid"))

                If oSecurityCheck.CheckChangeRequest(intChangeRequestID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                    ' Server.Transfer hands the request to denied.aspx and stops this page, so
                    ' nothing below runs for a user who fails the check.
                    Server.Transfer("denied.aspx")
                End If
            End If

        Else

            ' The hidden field is filled further down on the first load, so every postback checks
            ' the same ID again against the current session user.
            If IsNumeric(hdnChangeRequestID.Value) Then
                intChangeRequestID = CInt(hdnChangeRequestID.Value)

                If oSecurityCheck.CheckChangeRequest(intChangeRequestID, CType(Session("HD_USER"), UserDetails).UserID) = 0 Then
                    Server.Transfer("denied.aspx")
                End If
            End If
        End If

        oDateFormat = New DateFormatTools(strConnect)

        ' The audit entry is written even when the ID is 0, because this runs outside the ID
        ' check.
        If oGlobalSettings.UserAccessAudit Then oSecurityCheck.SetUserAccessAudit(CType(Session("HD_USER"), UserDetails).UserID, intChangeRequestID, -6, 0, 0, "")

        If intChangeRequestID <> 0 Then
            oChangeRequestDetails.ChangeRequestID = intChangeRequestID
            oChangeRequestDetails.GetChangeRequestDetails()

            ' Plain text gets its special characters escaped and each carriage return turned into
            ' a line break. Text already recognised as HTML only goes through the script check.
            ' Get_ChangeRequestAuditEntries repeats this split for message bodies.
            If Not oUtils.HTMLCheck(oChangeRequestDetails.Description) Then
                oChangeRequestDetails.Description = oUtils.ConvertToSpecialChars(oChangeRequestDetails.Description)
                oChangeRequestDetails.Description = Replace(oChangeRequestDetails.Description, vbCr, "<br>")
            Else
                oChangeRequestDetails.Description = ClientUtils.CheckForScript(oChangeRequestDetails.Description)
            End If

            oDateFormat.Region = intRegion
            strDateEntered = oDateFormat.DisplayFormat(oChangeRequestDetails.DateEntered, True)
            strDueDate = oDateFormat.DisplayFormat(oChangeRequestDetails.DueDate, True)

            ' Date.MinValue marks a request with no estimated solution date, which is shown as a
            ' blank rather than formatted.
            If oChangeRequestDetails.EstSolDate = Date.MinValue Then
                strEstSolDate = ""
            Else
                strEstSolDate = oDateFormat.DisplayFormat(oChangeRequestDetails.EstSolDate, True)
            End If

            ' The count is 0 when no matching audit row exists, and 0 chooses the fixed "No
            ' Attachments" text without querying attachments.
            Dim intCount As Integer = GetActionCount(intChangeRequestID)

            If intCount <> 0 Then
                ltChangeRequestAttachments.Text = BuildAttachmentLinks(intCount)
            Else
                ltChangeRequestAttachments.Text = "No Attachments"
            End If

            hdnChangeRequestID.Value = intChangeRequestID.ToString()

        End If

        ' Labels 20 to 24 reuse the same system labels as 15 to 19.
        lblCustLabel2.Text = oGlobalSettings.SysLabels("SysLabel42")
        lblCustLabel3.Text = oGlobalSettings.SysLabels("SysLabel41")
        lblCustLabel4.Text = oGlobalSettings.SysLabels("SysLabel43")
        lblCustLabel5.Text = oGlobalSettings.SysLabels("SysLabel5")
        lblCustLabel8.Text = oGlobalSettings.SysLabels("SysLabel8")
        lblCustLabel9.Text = oGlobalSettings.SysLabels("SysLabel9")
        lblCustLabel10.Text = oGlobalSettings.SysLabels("SysLabel10")
        lblCustLabel11.Text = oGlobalSettings.SysLabels("SysLabel11")
        lblCustLabel12.Text = oGlobalSettings.SysLabels("SysLabel12")
        lblCustLabel13.Text = oGlobalSettings.SysLabels("SysLabel13")
        lblCustLabel14.Text = oGlobalSettings.SysLabels("SysLabel14")
        lblCustLabel15.Text = oGlobalSettings.SysLabels("SysLabel15")
        lblCustLabel16.Text = oGlobalSettings.SysLabels("SysLabel16")
        lblCustLabel17.Text = oGlobalSettings.SysLabels("SysLabel17")
        lblCustLabel18.Text = oGlobalSettings.SysLabels("SysLabel18")
        lblCustLabel19.Text = oGlobalSettings.SysLabels("SysLabel19")
        lblCustLabel20.Text = oGlobalSettings.SysLabels("SysLabel15")
        lblCustLabel21.Text = oGlobalSettings.SysLabels("SysLabel16")
        lblCustLabel22.Text = oGlobalSettings.SysLabels("SysLabel17")
        lblCustLabel23.Text = oGlobalSettings.SysLabels("SysLabel18")
        lblCustLabel24.Text = oGlobalSettings.SysLabels("SysLabel19")


        ' Must come last, so that binding expressions in the markup see the labels, the
        ' description and the date fields filled above.
        DataBind()


    End Sub

    ''' <summary>
    ''' intLogType 1 lists only ActionID 236 rows, and 2 lists the other actions named in the Select
    ''' below. It returns one HTML block per audit row, newest first, or a "No records found"
    ''' message.
    ''' </summary>
    Public Function Get_ChangeRequestAuditEntries(ByVal intChangeRequestID As Integer, ByVal intLogType As Integer) As String

        Dim i As Integer = 0
        Dim strData As String = String.Empty
        Dim strSelect As String = String.Empty
        Dim strTable As String = String.Empty
        Dim oDS As New DataSet
        Dim intRecordCount As Integer = 0
        Dim intActionCount As Integer = 0
        Dim intActionType As Integer = 0
        Dim strDateTime As String = String.Empty
        Dim strFormat As String = String.Empty
        Dim strAttachments As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strMessage As String = String.Empty
        Dim strWhere As String = String.Empty
        Dim oSqlDatabase As SqlDatabase

        Dim strFrom As String = String.Empty

        strData = ""

        Select Case intLogType

            Case 1 'Email Alerts
                strWhere = "ActionID = 236"

            Case 2 'The rest
                strWhere = "(ActionID IN (237, 238, 240, 241, 243, 244, 248))"

        End Select

        oSqlDatabase = New SqlDatabase(strConnect)

        ' The ID is concatenated straight into the SQL text.
        strSelect = "SELECT ActionCount, ActionID, ActionDate, Notes, Subject FROM tbl_ChangeRequestAudit " & _
                            "WHERE " & strWhere & " AND ChangeRequestID = " & intChangeRequestID.ToString() & "ORDER BY ActionDate DESC"

        oDS = oSqlDatabase.ExecuteDataSet(CommandType.Text, strSelect)
        intRecordCount = 0

        For i = 0 To oDS.Tables(0).Rows.Count - 1

            ' Counts rows so that an empty result can be replaced with the message at the end.
            intRecordCount += 1

            If Not IsDBNull(oDS.Tables(0).Rows(i).Item("ActionDate")) Then
                strDateTime = oDateFormat.DisplayFormat(CDate(oDS.Tables(0).Rows(i).Item("ActionDate")), True)
            Else
                strDateTime = ""
            End If

            ' A null ActionCount becomes -1, which makes BuildAttachmentLinks skip its query and
            ' return "No Attachments".
            If Not IsDBNull(oDS.Tables(0).Rows(i).Item("ActionCount")) Then
                intActionCount = CInt(oDS.Tables(0).Rows(i).Item("ActionCount"))
            Else
                intActionCount = -1
            End If

            If Not IsDBNull(oDS.Tables(0).Rows(i).Item("Subject")) Then
                strSubject = CStr(oDS.Tables(0).Rows(i).Item("Subject"))
            Else
                strSubject = ""
            End If

            If Not IsDBNull(oDS.Tables(0).Rows(i).Item("Notes")) Then
                strMessage = CStr(oDS.Tables(0).Rows(i).Item("Notes"))
            Else
                strMessage = ""
            End If

            If Not oUtils.HTMLCheck(strMessage) Then
                strFormat = "Plain Text"
                strMessage = oUtils.ConvertToSpecialChars(strMessage)
                strMessage = Replace(strMessage, vbCr, "<br>")
            Else
                strFormat = "HTML"
                strMessage = ClientUtils.CheckForScript(strMessage)
            End If

            strFrom = ""

            ' Gives each action its heading. ActionID 236 has no case here, so rows from log type
            ' 1 are shown with an empty heading.
            Select Case CInt(oDS.Tables(0).Rows(i).Item("ActionID"))

                Case 237
                    strFrom = "Response To Requestor(s)"

                Case 238
                    strFrom = "Resolve And Close"

                Case 240
                    strFrom = "Email Update (Opened Change Request)"

                Case 241
                    strFrom = "Email Update"

                Case 243
                    strFrom = "Open Confirmation"

                Case 244
                    strFrom = "Closed Confirmation"

                Case 248
                    strFrom = "Email Sent"

            End Select

            strAttachments = BuildAttachmentLinks(intActionCount)

            ' The subject is HTML-encoded at this point, while the message is added as it is
            ' because it was already escaped or script-checked above.
            strData &= "<span class=bold1>" & strFrom & "</span><br><br>" & _
                            "<span class=bold1>Date / Time:</span> " & strDateTime & "<br>" & _
                            "<span class=bold1>Format:</span> " & strFormat & "<br>" & _
                            "<span class=bold1>Attachments:</span> " & strAttachments & "<br>" & _
                            "<span class=bold1>Subject:</span> " & HttpUtility.HtmlEncode(strSubject) & "<br>" & _
                            "<span class=bold1>Message:</span><br><br>" & strMessage & "<br><HR>"

        Next i

        oDS.Dispose()
        oDS = Nothing

        oSqlDatabase = Nothing


        If intRecordCount = 0 Then
            strData = "<br>No records found<br><br>"
        End If

        Get_ChangeRequestAuditEntries = strData

    End Function

    ''' <summary>
    ''' Returns the attachment rows for one audit action count, ordered by SeqNum. The caller
    ''' receives the DataSet and disposes of it.
    ''' </summary>
    Public Function GetAttachmentList(ByVal intActionCount As Integer) As DataSet

        Dim strSelect As String = String.Empty

        Dim oDS As New DataSet

        Dim oSqlDatabase As SqlDatabase


        oSqlDatabase = New SqlDatabase(strConnect)

        strSelect = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_ChangeRequestAuditAttach " & _
                        "WHERE ActionCount = " & intActionCount.ToString() & " ORDER BY SeqNum"

        GetAttachmentList = oSqlDatabase.ExecuteDataSet(CommandType.Text, strSelect)


    End Function

    ''' <summary>
    ''' Builds one icon-and-link per attachment of the given action count, pointing to
    ''' getattachment.aspx. It returns "No Attachments" when the count is -1 or no row yields a
    ''' link.
    ''' </summary>
    Public Function BuildAttachmentLinks(ByVal intActionCount As Integer) As String

        Dim strData As String = String.Empty
        Dim intSeqNum As Integer = 0
        Dim strFileSize As String = String.Empty
        Dim intFileSize As Integer = 0
        Dim intSiteID As Integer = 0
        Dim strSiteID As String = String.Empty
        Dim j As Integer = 0
        Dim intCount As Integer = 0
        Dim oDS As New DataSet

        If intActionCount <> -1 Then
            oDS.Clear()
            oDS = GetAttachmentList(intActionCount)


            For j = 0 To oDS.Tables(0).Rows.Count - 1

                If Not IsDBNull(oDS.Tables(0).Rows(j).Item("SeqNum")) Then
                    intSeqNum = CInt(oDS.Tables(0).Rows(j).Item("SeqNum"))
                Else
                    intSeqNum = -1
                End If

                If Not IsDBNull(oDS.Tables(0).Rows(j).Item("FileSize")) Then
                    intFileSize = CInt(oDS.Tables(0).Rows(j).Item("FileSize"))
                Else
                    intFileSize = 0
                End If

                strFileSize = ""

                ' Sizes up to 1024 are shown in bytes. Larger ones are divided by 1024 and rounded
                ' with CInt, which rounds halves to even: 1536 gives 1.5 and shows "(2 KB)", and
                ' 2560 gives 2.5 and shows "(2 KB)".
                If intFileSize <= 1024 Then
                    strFileSize = "(" & intFileSize.ToString() & " bytes)"
                Else
                    strFileSize = "(" & CInt(intFileSize / 1024).ToString() & " KB)"
                End If

                If Not IsDBNull(oDS.Tables(0).Rows(j).Item("SiteID")) Then
                    intSiteID = CInt(oDS.Tables(0).Rows(j).Item("SiteID"))
                    strSiteID = intSiteID.ToString()
                Else
                    ' With a null SiteID the link still carries an empty siteid parameter.
                    strSiteID = ""
                End If

                ' A row is skipped when SeqNum was null, since it was mapped to -1 above, or when
                ' the file name is null.
                If intSeqNum <> -1 AndAlso Not IsDBNull(oDS.Tables(0).Rows(j).Item("Filename")) Then
                    strData &= "<img src='images/attach1.png' width='15' height='16' border='0' alt='Click to view attachment, right-click to save' hspace='2' vspace='0'/><a href='getattachment.aspx?siteid=" & strSiteID & "&recordtypeid=8&actioncount=" & intActionCount.ToString() & "&seqnum=" & intSeqNum.ToString() & "' target='_blank'>" & HttpUtility.HtmlEncode(CStr(oDS.Tables(0).Rows(j).Item("Filename"))) & "&nbsp;" & strFileSize & "</a>&nbsp;"
                    intCount += 1
                End If
            Next j
        End If

        oDS.Dispose()
        oDS = Nothing

        If strData = "" Then
            strData = "No Attachments"

        Else
            ' Every single quote in the built markup becomes a double quote, so all of its
            ' attributes end up double-quoted; the "No Attachments" text never reaches this
            ' replace.
            strData = Replace(strData, "'", Chr(34))
        End If

        BuildAttachmentLinks = strData

    End Function

    ''' <summary>
    ''' Reads only the first row whose ActionID is 242 for the request. It returns 0 when there is
    ''' no such row or when its ActionCount is null.
    ''' </summary>
    Public Function GetActionCount(ByVal intChangeRequestID As Integer) As Integer

        Dim strSelect As String = String.Empty
        Dim intActionCount As Integer = 0
        Dim oDataReader As SqlDataReader
        Dim oSqlDatabase As SqlDatabase

        GetActionCount = 0

        oSqlDatabase = New SqlDatabase(strConnect)

        strSelect = "SELECT ActionCount FROM tbl_ChangeRequestAudit WHERE ChangeRequestID = " & _
                                intChangeRequestID.ToString() & " AND ActionID = 242"

        oDataReader = CType(oSqlDatabase.ExecuteReader(CommandType.Text, strSelect), SqlDataReader)

        If oDataReader.Read Then
            If Not IsDBNull(oDataReader("ActionCount")) Then
                intActionCount = CInt(oDataReader("ActionCount"))
            End If
        End If

        oDataReader.Close()
        oDataReader = Nothing

        GetActionCount = intActionCount

    End Function

    ''' <summary>
    ''' The three properties expose the formatted date text that Page_Load prepares; each returns an
    ''' empty string when no request was loaded.
    ''' </summary>
    Public Property DateEntered() As String
        Get
            DateEntered = strDateEntered
        End Get
        Set(ByVal Value As String)
            strDateEntered = Value
        End Set
    End Property
    Public Property DueDate() As String
        Get
            DueDate = strDueDate
        End Get
        Set(ByVal Value As String)
            strDueDate = Value
        End Set
    End Property
    Public Property EstSolDate() As String
        Get
            EstSolDate = strEstSolDate
        End Get
        Set(ByVal Value As String)
            strEstSolDate = Value
        End Set
    End Property

End Class
