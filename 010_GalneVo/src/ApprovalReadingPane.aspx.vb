' Renders a read-only view of one change request for a signed-in client, with its attachment
' links, policy instructions and audit entries. Page_Load checks the session user, takes the
' change request ID from the query string on first load or from the hidden field on postback, and
' confirms that ID against the user's email and alias email before loading anything. It then fills
' the date strings and Instructions exposed by the public properties, builds attachment links
' through GetActionCounts and BuildAttachmentLinks, and data-binds the page last.
' Get_ChangeRequestAuditEntries and BuildAttachmentLinks both read attachments through
' GetAttachmentList, and every database helper uses the connection string in strConnect.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class ApprovalReadingPane
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page_Load hands these objects strConnect before it calls any of their data methods.
    ''' </summary>
    Public oChangeRequestDetails As New ChangeRequestDetails
    Public oDateFormat As New DateFormatTools
    Public oUtils As New utils1
    ''' <summary>
    ''' Read when the page instance is constructed; ConfigurationManager returns Nothing for a
    ''' missing "DSN" entry, so reading ConnectionString then throws before Page_Load runs.
    ''' </summary>
    Dim strConnect As String = Configuration.ConfigurationManager.ConnectionStrings("DSN").ConnectionString
    ''' <summary>
    ''' Copied from GlobalSettings in Page_Load, but handed to oDateFormat only when a change
    ''' request ID is resolved, just before the first date is formatted.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim strCorporateLogo1 As String = String.Empty
    ''' <summary>
    ''' Backing fields for the DateEntered, DueDate, EstSolDate and Instructions properties; they
    ''' stay empty when no change request is loaded.
    ''' </summary>
    Dim strDateEntered As String = String.Empty
    Dim strDueDate As String = String.Empty
    Dim strEstSolDate As String = String.Empty
    Dim strInstructions As String = String.Empty
    Dim oClientSecurityCheck As New ClientSecurityCheck
	Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings


    ''' <summary>
    ''' Runs authentication, per-request authorization, data loading and label setup in that order;
    ''' Server.Transfer ends the current response, so a failed check stops every later step.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim strEmail As String = String.Empty
        Dim strAliasEmail As String = String.Empty
        Dim intChangeRequestID As Integer = 0


        intRegion = oGlobalSettings.Region
        strCorporateLogo1 = oGlobalSettings.CorporateLogo1

        'Pass the connection string to the business layer
        oChangeRequestDetails.ConnectionString = strConnect
        oClientSecurityCheck.ConnectionString = strConnect
        oUtils.ConnectionString = strConnect

        'Begin security check
        If oClientSecurityCheck.RunCheck Then
            'System(authentication) credentials found - Validate page level security
            strEmail = CType(Session("SYSTEM_USER"), ClientDetails).Email
            strAliasEmail = CType(Session("SYSTEM_USER"), ClientDetails).AliasEmail
            If strEmail = "" Then
                'Log details are blank - No access, transfer to Login Page
                Server.Transfer("logon1.aspx")
            End If
        Else
            'System (authentication) credentials not found - Transfer to login page
            Server.Transfer("logon1.aspx")
        End If

        'Check the change request is in the contacts security info
        intChangeRequestID = 0
        ' On postback the ID comes from hdnChangeRequestID, which is written further down only
        ' after a successful load. A missing or non-numeric value leaves the ID at 0, so the check
        ' and the data load are skipped while the labels are still set and the page is still
        ' bound.
        If Not Page.IsPostBack Then
            'Page is loading for the first time
            If IsNumeric(Request.QueryString("changerequestid")) Then
                ' IsNumeric also accepts values such as "12.7", which CInt rounds to 13, and
                ' values beyond the Integer range, which make CInt throw.
                intChangeRequestID = CInt(Request.QueryString("changerequestid"))
                If oClientSecurityCheck.CheckChangeRequest(intChangeRequestID, strEmail, strAliasEmail) = False Then
                    'Change Request is not in security info - No access, transfer to denied page
                    Server.Transfer("denied.aspx")
                End If
            End If
        Else
            'Page is being post backed from itself
            If IsNumeric(hdnChangeRequestID.Value) Then
                intChangeRequestID = CInt(hdnChangeRequestID.Value)
                If oClientSecurityCheck.CheckChangeRequest(intChangeRequestID, strEmail, strAliasEmail) = False Then
                    'Change Request is not in security info - No access, transfer to denied page
                    Server.Transfer("denied.aspx")
                End If
            End If
        End If

        ' Zero means no ID was resolved; every display field below is filled only inside this
        ' block.
        If intChangeRequestID <> 0 Then
            oChangeRequestDetails.ChangeRequestID = intChangeRequestID
            oChangeRequestDetails.GetChangeRequestDetails()

            'Transform reserved characters if no HTML formatting tags are found
            If oUtils.HTMLCheck(oChangeRequestDetails.Description) = False Then
                'Transform reserved characters
                oChangeRequestDetails.Description = oUtils.ConvertToSpecialChars(oChangeRequestDetails.Description)

                'Replace carriage returns with <br> tags
                oChangeRequestDetails.Description = Replace(oChangeRequestDetails.Description, vbCr, "<br>")

            End If

            oDateFormat.Region = intRegion
            strDateEntered = oDateFormat.DisplayFormat(oChangeRequestDetails.DateEntered)
            ' A VB date literal holding only a time means 1 January 0001 at midnight, the default
            ' Date value, so an unset due date leaves strDueDate empty; EstSolDate below gets the
            ' same test.
            If oChangeRequestDetails.DueDate <> #12:00:00 AM# Then
                strDueDate = oDateFormat.DisplayFormat(oChangeRequestDetails.DueDate)
            End If
            If oChangeRequestDetails.EstSolDate = #12:00:00 AM# Then
                strEstSolDate = ""
            Else
                strEstSolDate = oDateFormat.DisplayFormat(oChangeRequestDetails.EstSolDate)
            End If

            'Populate change request attachments
            ltChangeRequestAttachments.Text = ""
            ' Each ActionCount from GetActionCounts is turned into links and appended; the "No
            ' Attachments" placeholder from BuildAttachmentLinks is skipped so that only real
            ' links accumulate.
            For Each intActionCount As Integer In GetActionCounts(intChangeRequestID)
                'Attachments found, build links
                Dim strLinks As String = BuildAttachmentLinks(intActionCount)
                If strLinks <> "No Attachments" Then ltChangeRequestAttachments.Text &= strLinks
            Next
            ' The placeholder is written once, only when no action count produced any link.
            If ltChangeRequestAttachments.Text = "" Then
                'No attachments found
                ltChangeRequestAttachments.Text = "No Attachments"
            End If

            'Save the change request ID in the hidden field
            hdnChangeRequestID.Value = intChangeRequestID.ToString

            'Get the policy details for this change request
            Dim oChangeRequestPolicy As New ChangeRequestPolicy
            ' The policy is looked up by the PolicyID just loaded with the change request details,
            ' so this must follow GetChangeRequestDetails.
            oChangeRequestPolicy.ConnectionString = strConnect
            oChangeRequestPolicy.PolicyID = oChangeRequestDetails.PolicyID
            oChangeRequestPolicy.Get_ChangeRequestPolicy()
            Instructions = oChangeRequestPolicy.PolicyDetails
            oChangeRequestPolicy = Nothing

        End If

        'Custom Field Labels
        lblCustLabel2.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel42"))
        lblCustLabel3.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel41"))
        lblCustLabel4.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel43"))
        lblCustLabel5.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel5"))
        lblCustLabel8.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel8"))
        lblCustLabel9.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel9"))
        lblCustLabel10.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel10"))
        lblCustLabel11.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel11"))
        lblCustLabel12.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel12"))
        lblCustLabel13.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel13"))
        lblCustLabel14.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel14"))
        lblCustLabel15.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel15"))
        lblCustLabel16.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel16"))
        lblCustLabel17.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel17"))
        lblCustLabel18.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel18"))
        lblCustLabel19.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel19"))
        lblCustLabel20.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel15"))
        lblCustLabel21.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel16"))
        lblCustLabel22.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel17"))
        lblCustLabel23.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel18"))
        lblCustLabel24.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel19"))

        ' Binding runs last so that binding expressions in the markup see the date strings,
        ' Instructions and attachment text already set.
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Builds one HTML block per audit row of the given change request, newest first, with action
    ''' title, date, format, attachments, subject and message, each block ending in a horizontal
    ''' rule. Only intLogType 1 (ActionID 236) and 2 (the seven listed IDs) set a filter clause.
    ''' </summary>
    Public Function Get_ChangeRequestAuditEntries(ByVal intChangeRequestID As Integer, ByVal intLogType As Integer) As String
        Dim strSQLQuery As String = String.Empty
        Dim strHTML As String = String.Empty
        Dim intRowCount As Integer = 0
        Dim intRecordCount As Integer = 0
        Dim intActionCount As Integer = 0
        Dim strActionDate As String = String.Empty
        Dim strSubject As String = String.Empty
        Dim strContentType As String = String.Empty
        Dim strContent As String = String.Empty
        Dim dsData As New DataSet
        Dim strActionDescription As String = ""
        Dim strAttachmentLinks As String = ""
        Dim strLogTypeSQL As String = ""

        'Set the LogType clause for the SQL Statement based on the log type ID passed in
        Select Case intLogType
            Case 1
                'View only (All) Update Log ID's
                strLogTypeSQL = "ActionID = 236"
            Case 2
                'Modify (Restricted) Update Log ID's
                strLogTypeSQL = "(ActionID IN (237, 238, 240, 241, 243, 244, 248))"
            Case 3
                'Research Log ID's
                'Not used for User Defined Logs
            Case 4
                'File Notes Log ID's
                'Not used for User Defined Logs
        End Select

        Dim oDatabase As New SqlDatabase(strConnect)

        strSQLQuery = "SELECT ActionCount, ActionID, ActionDate, Notes, Subject FROM tbl_ChangeRequestAudit WHERE " & strLogTypeSQL & " AND ChangeRequestID = " & intChangeRequestID.ToString & "ORDER BY ActionDate DESC"
        dsData = oDatabase.ExecuteDataSet(CommandType.Text, strSQLQuery)

        intRecordCount = 0
        ' intRecordCount ends equal to the row count and decides whether the empty-result message
        ' replaces the HTML.
        For intRowCount = 0 To dsData.Tables(0).Rows.Count - 1
            intRecordCount = intRecordCount + 1

            If Not IsDBNull(dsData.Tables(0).Rows(intRowCount).Item("ActionDate")) Then
                strActionDate = oDateFormat.DisplayFormat(CDate(dsData.Tables(0).Rows(intRowCount).Item("ActionDate")))
            Else
                strActionDate = ""
            End If
            ' A null ActionCount becomes -1, which BuildAttachmentLinks treats as having no
            ' attachments without querying.
            If Not IsDBNull(dsData.Tables(0).Rows(intRowCount).Item("ActionCount")) Then
                intActionCount = CInt(dsData.Tables(0).Rows(intRowCount).Item("ActionCount"))
            Else
                intActionCount = -1
            End If

            If Not IsDBNull(dsData.Tables(0).Rows(intRowCount).Item("Subject")) Then
                strSubject = CStr(dsData.Tables(0).Rows(intRowCount).Item("Subject"))
            Else
                strSubject = ""
            End If

            If Not IsDBNull(dsData.Tables(0).Rows(intRowCount).Item("Notes")) Then
                strContent = CStr(dsData.Tables(0).Rows(intRowCount).Item("Notes"))
            Else
                strContent = ""
            End If

            'Transform reserved characters if no HTML formatting tags are found
            'And defines content type
            If oUtils.HTMLCheck(strContent) = False Then
                'Transform reserved characters
                strContentType = "Plain Text"

                strContent = oUtils.ConvertToSpecialChars(strContent)

                'Replace carriage returns with <br> tags
                strContent = Replace(strContent, vbCr, "<br>")
            Else
                strContentType = "HTML"
                strContent = Replace(Replace(strContent, "<script", "&lt;script", , , CompareMethod.Text), "</script", "&lt;/script", , , CompareMethod.Text)
            End If

            strActionDescription = ""
            'Define the action
            Select Case CInt(dsData.Tables(0).Rows(intRowCount).Item("ActionID"))
                Case 237
                    strActionDescription = "Response To Requestor(s)"
                Case 238
                    strActionDescription = "Resolve And Close"
                Case 240
                    strActionDescription = "Email Update (Opened Change Request)"
                Case 241
                    strActionDescription = "Email Update"
                Case 243
                    strActionDescription = "Open Confirmation"
                Case 244
                    strActionDescription = "Closed Confirmation"
                Case 248
                    strActionDescription = "Email Sent"
            End Select

            'Attachment
            strAttachmentLinks = BuildAttachmentLinks(intActionCount)

            'Construct rest of the HTML
            strHTML = strHTML & "<span class=bold1>" & strActionDescription & "</span><br><br>" _
                    & "<span class=bold1>Date / Time:</span> " & strActionDate _
                    & "<br><span class=bold1>Format:</span> " & strContentType _
                    & "<br><span class=bold1>Attachments:</span> " & strAttachmentLinks _
                    & "<br><span class=bold1>Subject:</span> " & Server.HtmlEncode(strSubject) _
                    & "<br><span class=bold1>Message:</span>" & _
                    "<br><br>" & strContent _
                    & "<br><HR>"
        Next
        dsData.Dispose()
        dsData = Nothing

        oDatabase = Nothing

        ' With no rows the result is a fixed message, so callers never receive an empty string.
        If intRecordCount = 0 Then
            strHTML = "<br>No records found<br><br>"
        End If

        Get_ChangeRequestAuditEntries = strHTML

    End Function

    ''' <summary>
    ''' Returns the attachment rows of one audit action ordered by SeqNum; BuildAttachmentLinks, its
    ''' caller here, disposes the DataSet.
    ''' </summary>
    Public Function GetAttachmentList(ByVal intActionCount As Integer) As DataSet
        Dim oDatabase As SqlDatabase
        Dim strSQLQuery As String = String.Empty
        Dim dsData As New DataSet

        oDatabase = New SqlDatabase(strConnect)

        strSQLQuery = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_ChangeRequestAuditAttach WHERE ActionCount = " _
                      & intActionCount.ToString _
                      & " ORDER BY SeqNum"
        dsData = oDatabase.ExecuteDataSet(CommandType.Text, strSQLQuery)
        oDatabase = Nothing
        GetAttachmentList = dsData
    End Function

    ''' <summary>
    ''' Turns the attachments of one audit action into consecutive links to getattachment.aspx
    ''' carrying the site ID, record type 8, the action count and the sequence number, or returns
    ''' "No Attachments" when no link is produced.
    ''' </summary>
    Public Function BuildAttachmentLinks(ByVal intActionCount As Integer) As String
        Dim dsAttachments As DataSet
        Dim strHTML As String = String.Empty
        Dim intAttachmentCount As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim strFileSizeDesc As String = String.Empty
        Dim intFileSize As Integer = 0
        Dim intRowCount As Integer = 0
        Dim intSiteID As Integer = 0
        Dim strSiteID As String = String.Empty

        intAttachmentCount = 0
        intSeqNum = 0
        strFileSizeDesc = String.Empty
        intFileSize = 0
        dsAttachments = New DataSet

        ' -1 is the null-ActionCount marker, so no query runs and the result is the placeholder.
        If intActionCount <> -1 Then
            dsAttachments.Clear()
            dsAttachments = GetAttachmentList(intActionCount)
            For intRowCount = 0 To dsAttachments.Tables(0).Rows.Count - 1
                'Define variables to be called when building the link
                If Not IsDBNull(dsAttachments.Tables(0).Rows(intRowCount).Item("SeqNum")) Then
                    intSeqNum = CInt(dsAttachments.Tables(0).Rows(intRowCount).Item("SeqNum"))
                Else
                    intSeqNum = -1
                End If
                If Not IsDBNull(dsAttachments.Tables(0).Rows(intRowCount).Item("FileSize")) Then
                    intFileSize = CInt(dsAttachments.Tables(0).Rows(intRowCount).Item("FileSize"))
                Else
                    intFileSize = 0
                End If
                strFileSizeDesc = ""
                ' Sizes up to and including 1024 show in bytes, so 1024 gives "(1024 bytes)".
                ' Above that CInt rounds the quotient to nearest, ties to even: 1536 gives 1.5 and
                ' shows "(2 KB)", 2560 gives 2.5 and also "(2 KB)". A null size counts as 0 bytes.
                If intFileSize <= 1024 Then
                    'Less than 1 KB, display number of bytes in parentheses
                    strFileSizeDesc = "(" & intFileSize.ToString & " bytes)"
                Else
                    'More than 1 KB, display # of KB's in parentheses
                    strFileSizeDesc = "(" & CInt(intFileSize / 1024).ToString & " KB)"
                End If

                'Pass the SiteID if it's a client side attachment
                If Not IsDBNull(dsAttachments.Tables(0).Rows(intRowCount).Item("SiteID")) Then
                    ' A null SiteID leaves the siteid parameter empty in the link rather than
                    ' dropping it.
                    intSiteID = CInt(dsAttachments.Tables(0).Rows(intRowCount).Item("SiteID"))
                    strSiteID = intSiteID.ToString
                Else
                    strSiteID = ""
                End If

                ' Rows whose SeqNum was null were set to -1 above and produce no link, as do rows
                ' without a file name; intAttachmentCount counts only emitted links.
                If intSeqNum <> -1 Then
                    If Not IsDBNull(dsAttachments.Tables(0).Rows(intRowCount).Item("Filename")) Then
                        strHTML = strHTML & "<a href='getattachment.aspx?siteid=" & strSiteID & "&recordtypeid=8&actioncount=" & intActionCount.ToString & "&seqnum=" & intSeqNum.ToString & "' target='_blank'>" & _
                              "<img src='images/attach1.gif' width='15' height='16' border='0' alt='Click to view attachment, right-click to save' hspace='2' vspace='0'>" & Server.HtmlEncode(CStr(dsAttachments.Tables(0).Rows(intRowCount).Item("Filename"))) & "&nbsp;" & strFileSizeDesc & _
                              "</a>&nbsp;"
                        intAttachmentCount = intAttachmentCount + 1
                    End If
                End If
            Next
        End If
        dsAttachments.Dispose()
        dsAttachments = Nothing

        If strHTML = "" Then
            strHTML = "No Attachments"
        Else
            ' Every single quote in the assembled markup, attribute delimiters included, becomes a
            ' double quote, so the attributes end up double-quoted.
            strHTML = Replace(strHTML, "'", Chr(34))
        End If
        Return strHTML
    End Function

    ''' <summary>
    ''' Collects the non-null ActionCount values of this request's audit rows with ActionID 242, in
    ''' reader order; an empty list makes Page_Load fall back to "No Attachments".
    ''' </summary>
    Public Function GetActionCounts(ByVal intChangeRequestID As Integer) As List(Of Integer)
        Dim oDatabase As SqlDatabase
        Dim strSQLQuery As String = String.Empty
        Dim dr As SqlDataReader
        Dim lstActionCounts As New List(Of Integer)

        oDatabase = New SqlDatabase(strConnect)

        strSQLQuery = "SELECT ActionCount FROM tbl_ChangeRequestAudit WHERE ChangeRequestID = " & intChangeRequestID.ToString & " AND ActionID = 242"

        dr = CType(oDatabase.ExecuteReader(CommandType.Text, strSQLQuery), SqlDataReader)
        While dr.Read
            'Determine whether the ActionCount is null
            If Not IsDBNull(dr.Item("ActionCount")) Then
                lstActionCounts.Add(CInt(dr.Item("ActionCount")))
            End If
        End While
        dr.Close()
        dr = Nothing

        oDatabase = Nothing

        Return lstActionCounts

    End Function

    'Properties
    Public Property DateEntered() As String
        Get
            Return strDateEntered
        End Get
        Set(ByVal value As String)
            strDateEntered = value
        End Set
    End Property

    ''' <summary>
    ''' Page_Load overwrites these values whenever it resolves a change request, so anything
    ''' assigned through the setters before that is replaced.
    ''' </summary>
    Public Property DueDate() As String
        Get
            Return strDueDate
        End Get
        Set(ByVal value As String)
            strDueDate = value
        End Set
    End Property

    Public Property EstSolDate() As String
        Get
            Return strEstSolDate
        End Get
        Set(ByVal value As String)
            strEstSolDate = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the policy details text from ChangeRequestPolicy, or stays empty when no change
    ''' request was loaded.
    ''' </summary>
    Public Property Instructions() As String
        Get
            Return strInstructions
        End Get
        Set(ByVal value As String)
            strInstructions = value
        End Set
    End Property

End Class
