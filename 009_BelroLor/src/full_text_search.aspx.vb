' Serves a paged full-text search over three kinds of records, identified by the type values 1, 4
' and 8, each searched through its own stored procedure. On the first request Page_Load reads the
' query string, fills the filter lists and the default date range through the Set_ helpers, and
' then stops. Every postback reads the filters and the hidden paging and sort fields, releases a
' lock held by the current user if one was posted, runs the matching *_Search_By_Page method and
' rebuilds the pager. The search methods fill the grid and its sortable headers, CheckRecord
' formats each grid row as it binds, and a print flag instead streams the grid as a spreadsheet.
' Page-level fields carry the connection strings, user, record type and paging values between
' these steps, and strSQL is reused by every method that builds SQL text.
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.VisualBasic
Imports System.Math
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO

Imports AlreRen.belroLor.Library

''' <summary>
''' Fields below are recreated on every request, so values that must survive a postback are written
''' back into page controls such as txtOrderByID, lstPageNum, txtMaxPages and txtDir and read again
''' on the next post.
''' </summary>
Public Class full_text_search
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared by Set_Queues, the status loaders, the lock methods and Get_UserQueues; each assigns
    ''' it just before running its own statement.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Main database connection, read when the page object is created; used for the lists, the lock
    ''' methods, the queue lookup and the license check.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Connection used only by the three search methods; it stays empty when the search setting
    ''' cannot be read, and the search methods then fall back to strConnect.
    ''' </summary>
    Dim strSearchConnect As String = String.Empty
    ''' <summary>
    ''' Picks the date and time layout that CheckRecord uses for the due and logged columns.
    ''' </summary>
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' Set from the security check, or -1 when the check fails; used to load queues and to compare
    ''' against a record's lock holder.
    ''' </summary>
    Dim intReqUserID As Integer = 0
    ''' <summary>
    ''' Read from txtMaxPages on a postback to clamp the requested page, then recomputed from the
    ''' total after the search so that SetPaging can build the page list.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    ''' <summary>
    ''' Rows per page sent to the stored procedure, and the divisor for the page count.
    ''' </summary>
    Dim intPageSize As Integer = 0
    ''' <summary>
    ''' Current page; SetPaging marks this entry as selected in lstPageNum.
    ''' </summary>
    Dim intPageNum As Integer = 1
    ''' <summary>
    ''' Filled through the ByRef argument from the stored procedure's TotalRecords output parameter.
    ''' </summary>
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Step taken from txtDir and added to the posted page number before clamping.
    ''' </summary>
    Dim intDirection As Integer = 0
    ''' <summary>
    ''' 1, 4 or 8; it chooses the search method, the status list and the tab name, and the lock
    ''' methods branch on it, so it must be set before they run.
    ''' </summary>
    Dim intRecordTypeID As Integer = 0
    ''' <summary>
    ''' Used here only for ConvertQuotes on the sortable header links.
    ''' </summary>
    Public oUtils1 As New utils1
    ''' <summary>
    ''' Provides the access check, the queue membership check and the audit writer.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Source of the connection string, region, page size, month offsets, audit switch and the
    ''' SysLabels texts used for tabs, list items and headers.
    ''' </summary>
    Public oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Built from a SysLabels entry plus " Search" and assigned before each Page.DataBind call, so
    ''' binding expressions read the current value; it stays empty for any type other than 1, 4 or
    ''' 8.
    ''' </summary>
    Public strTabName As String = String.Empty

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' On the first request it sets up the filters and exits before any search. On a postback it
    ''' clamps the page, applies any unlock, searches, updates the pager labels and hidden fields,
    ''' binds, and in print mode ends the response with the grid rendered as a spreadsheet.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim blnPrint As Boolean = False
        Dim intCurrentYear As Integer = 0
        Dim intCurrentMonth As Integer = 0
        Dim intCurrentDay As Integer = 0
        Dim intPreMonth As Integer = 0
        Dim intPostMonth As Integer = 0
        Dim intUnlockRecordID As Integer = 0
        Dim intSortOrderID As Integer = 0
        Dim intSearchContentMode As Integer = 0

        Dim intQueueID As Integer = 0
        Dim intCallStatusID As Integer = 0

        Dim strKeywords As String = String.Empty
        Dim strStartDate As String = String.Empty
        Dim strEndDate As String = String.Empty
        Dim intSearchUsing As Integer = 1

        ' A missing or unreadable search connection setting is swallowed here and leaves the value
        ' empty, which the search methods treat as "use strConnect".
        Try
            strSearchConnect = AppConfiguration.SearchConnectionStringSettings.ConnectionString
        Catch ex As Exception
            strSearchConnect = String.Empty
        End Try

        ' Both helpers need the connection string before RunCheck, IsQueueMember or any utils1
        ' call is made.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        intRegion = oGlobalSettings.Region
        intPageSize = 10

        'Added for v3.6 on 6/11/2006
        intPageSize = oGlobalSettings.PageSize
        ' Clamps the configured size into 1..200, so 0 becomes 10 and 500 becomes 200.
        If intPageSize < 1 Then intPageSize = 10
        If intPageSize > 200 Then intPageSize = 200

        'changes for product upgrade
        intPreMonth = oGlobalSettings.SearchPreMonth
        ' Negative offsets are turned positive, so -3 and 3 both mean three months; the start date
        ' always moves back and the end date always moves forward.
        If intPreMonth < 0 Then intPreMonth = intPreMonth * -1
        intPostMonth = oGlobalSettings.SearchPostMonth
        If intPostMonth < 0 Then intPostMonth = intPostMonth * -1

        ' A failed check records the user as -1 and redirects; the single-argument Redirect ends
        ' the response, so the rest of the method does not run for that request.
        If oSecurityCheck.RunCheck Then
            intReqUserID = oSecurityCheck.UserID
        Else
            intReqUserID = -1
            Response.Redirect("denied.aspx")
        End If

        ' First request only: the filter controls are filled here and keep their items across
        ' postbacks, which is why the Set_ list loaders are not called again later.
        If Not Page.IsPostBack Then

            Dim searchword As String
            Dim searchsubs As String()

            'nested if 2-4-2014 removed intrecordtypeid check for module licenses

            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            Else
                intRecordTypeID = 1
            End If

            ' A keyword string may carry a type prefix before a colon, e.g. "problem: printer"
            ' selects type 4 and searches for "printer".
            If Request.QueryString("keywords") <> "" Then

                strKeywords = Trim(Request.QueryString("keywords"))
                searchsubs = Split(strKeywords, ":")

                ' Only strings that contain a colon are parsed; without one the whole trimmed
                ' string becomes the search text.
                If searchsubs.Length > 1 Then

                    searchword = Trim(searchsubs(0)).ToLower
                    ' The prefix matches either a fixed word or the lower-cased configured label,
                    ' so a renamed label still works; an unknown prefix keeps the type chosen
                    ' above but still strips the prefix.
                    If searchword = "call" OrElse searchword = CStr(oGlobalSettings.SysLabels("SysLabel1")).ToLower Then
                        intRecordTypeID = 1
                    ElseIf searchword = "problem" OrElse searchword = CStr(oGlobalSettings.SysLabels("SysLabel33")).ToLower Then
                        intRecordTypeID = 4
                    ElseIf searchword = "rfc" OrElse searchword = "changerequest" OrElse searchword = CStr(oGlobalSettings.SysLabels("SysLabel41")).ToLower Then
                        intRecordTypeID = 8
                    End If

                    ' Only the text between the first and second colon is kept, so "call: a:b"
                    ' searches for "a".
                    strKeywords = Trim(searchsubs(1))

                    ' A fully quoted term such as "\"disk full\"" is unwrapped to "disk full" and
                    ' switches the mode to 2 (Exact Phrase); a lone quote character fails the
                    ' length test and is kept as typed.
                    If Len(strKeywords) > 1 And Left(strKeywords, 1) = """" And Right(strKeywords, 1) = """" Then

                        strKeywords = Mid(strKeywords, 2, Len(strKeywords) - 2)
                        Me.txtKeywords.Text = strKeywords
                        intSearchUsing = 2

                    Else

                        Me.txtKeywords.Text = strKeywords

                    End If

                Else

                    ' No prefix: the keywords go into the text box unchanged apart from the trim.
                    Me.txtKeywords.Text = strKeywords

                End If

            End If

            'set recordtype tabname
            Select Case intRecordTypeID
                ' Types other than 1, 4 and 8 match no case and leave strTabName empty.
                Case 1
                    strTabName = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Search"
                Case 4
                    strTabName = CStr(oGlobalSettings.SysLabels("SysLabel33")) & " Search"
                Case 8
                    strTabName = CStr(oGlobalSettings.SysLabels("SysLabel41")) & " Search"
            End Select

            ' Binds the page now so that expressions using strTabName are resolved before the
            ' lists below are filled with their own DataBind calls.
            Page.DataBind()

            ' Search Type
            Set_SearchType(intRecordTypeID)

            ' Set Call Type And Status List Box
            Select Case intRecordTypeID
                ' Each type loads its own status table into the same lstStatus control;
                ' intCallStatusID is 0 here, so no entry is preselected.
                Case 1
                    Set_CallStatus(intCallStatusID)
                Case 4
                    Set_ProblemStatus(intCallStatusID)
                Case 8
                    Set_ChangeRequestStatus(intCallStatusID)
            End Select

            ' Passing 0 as the list value means no queue is preselected.
            Set_Queues(intReqUserID, intQueueID)
            ' Preselects 2 (Exact Phrase) when the keywords were quoted, otherwise 1 (Any Words).
            Set_SearchUsing(intSearchUsing)
            ' 0 leaves the date field list without a forced selection.
            Set_DateFields(0)

            ' Sets The Default Start And End Dates For The Period
            intCurrentYear = Year(DateAdd(DateInterval.Month, -1 * intPreMonth, Now()))
            intCurrentMonth = Month(DateAdd(DateInterval.Month, -1 * intPreMonth, Now()))
            intCurrentDay = Microsoft.VisualBasic.DateAndTime.Day(DateAdd(DateInterval.Month, -1 * intPreMonth, Now()))
            ' DateAdd keeps the result inside the target month by shortening the day when needed,
            ' so the day passed here exists in that month and Set_Date can select it.
            Set_Date(1, intCurrentDay, intCurrentMonth, intCurrentYear)

            intCurrentYear = Year(DateAdd(DateInterval.Month, intPostMonth, Now()))
            intCurrentMonth = Month(DateAdd(DateInterval.Month, intPostMonth, Now()))
            intCurrentDay = Microsoft.VisualBasic.DateAndTime.Day(DateAdd(DateInterval.Month, intPostMonth, Now()))
            ' Mode 2 fills the end-date lists with the date intPostMonth months ahead.
            Set_Date(2, intCurrentDay, intCurrentMonth, intCurrentYear)


            ' Set Default Sort Field
            intSortOrderID = 0
            ' Sort 0 matches no header column; the search methods then send SortBy 0 with
            ' SortOrder 1.
            txtOrderByID.Value = intSortOrderID.ToString

            ' Seeding page 1 and a maximum of 1 makes the first postback land on page 1 after
            ' clamping.
            lstPageNum.Value = CStr(1)
            txtMaxPages.Value = CStr(1)

            ' Pager and grid stay hidden until a postback has produced results.
            tblPager.Visible = False

            dgSearchResults.Visible = False
            ' Ends the first request here; nothing below this point runs until the form is posted.
            Exit Sub

        End If

        ' hdnPrint = 1 turns this postback into a spreadsheet export.
        If IsNumeric(hdnPrint.Value) Then If CInt(hdnPrint.Value) = 1 Then blnPrint = True

        ' Get Parameters From Page Posting

        intSortOrderID = CInt(txtOrderByID.Value)

        ' Filters come from the posted controls; lstRecordType overrides any type that came from
        ' the query string on the first request.
        intCallStatusID = CInt(lstStatus.SelectedItem.Value)
        intQueueID = CInt(lstQueue.SelectedItem.Value)
        intRecordTypeID = CInt(lstRecordType.Value)

        ' The maximum from the previous response, used only to clamp the requested page.
        intMaxPages = CInt(txtMaxPages.Value)
        If IsNumeric(lstPageNum.Value) Then
            intPageNum = CInt(lstPageNum.Value)
        Else
            intPageNum = 1
        End If
        If IsNumeric(txtDir.Value) Then intDirection = CInt(txtDir.Value)

        ' Example: page 3 with direction +1 and a maximum of 5 gives 4; page 1 with direction -1
        ' gives 0, which the next line lifts back to 1.
        intPageNum = intPageNum + intDirection
        If intPageNum < 1 Then intPageNum = 1
        ' This upper clamp runs last, so it would yield 0 if the stored maximum were 0; storing
        ' "1" when there are no records avoids that.
        If intPageNum > intMaxPages Then intPageNum = intMaxPages

        strKeywords = Me.txtKeywords.Text
        ' The search reads the dates from the startDate and endDate fields as strings, not from
        ' the day, month and year lists filled by Set_Date.
        strStartDate = startDate.Value
        strEndDate = endDate.Value

        ' Get The Unlock Call ID If Any

        If IsNumeric(txtUnlockRecordID.Value) Then

            ' A numeric txtUnlockRecordID asks for a record to be unlocked; intRecordTypeID has
            ' already been read above, so the lock methods use the right table.
            intUnlockRecordID = CInt(txtUnlockRecordID.Value)

            ' The lock is cleared only when the stored lock value equals the current user's ID, so
            ' a lock held by someone else is left unchanged.
            If Lock_Lookup(intUnlockRecordID) = intReqUserID Then
                'Calls the utility procedure
                Lock_Unlock_Record(intUnlockRecordID, 0)
            End If

            ' Reset once the unlock has been handled.
            intUnlockRecordID = 0

        End If

        Try

            ' Print mode always exports from the first page with up to 500 rows, whatever page the
            ' user was on.
            If blnPrint Then
                intPageNum = 1
                intPageSize = 500
            End If

            ' A type outside 1, 4 and 8 runs no search, leaving intTotalRecords at 0.
            Select Case intRecordTypeID
                Case 1
                    Call_Search_By_Page(strKeywords, intSearchContentMode, intQueueID, intCallStatusID, strStartDate, strEndDate, intSortOrderID, intPageNum, intPageSize, intTotalRecords)
                Case 4
                    Problem_Search_By_Page(strKeywords, intSearchContentMode, intQueueID, intCallStatusID, strStartDate, strEndDate, intSortOrderID, intPageNum, intPageSize, intTotalRecords)
                Case 8
                    ChangeRequest_Search_By_Page(strKeywords, intSearchContentMode, intQueueID, intCallStatusID, strStartDate, strEndDate, intSortOrderID, intPageNum, intPageSize, intTotalRecords)
            End Select
        Catch ex As Exception
            ' Resets the count and rethrows, so a failed search still ends the request with the
            ' original exception.
            intTotalRecords = 0
            Throw
        End Try

        lblPageNum.Text = intPageNum.ToString
        ' Example: 23 records at 10 per page gives Ceiling(2.3) = 3 pages; 0 records gives 0
        ' pages.
        intMaxPages = CInt(Ceiling(intTotalRecords / intPageSize))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        lstPageNum.Value = intPageNum.ToString
        ' Writes the page state back into hidden fields so the next postback starts from it.
        txtMaxPages.Value = intMaxPages.ToString

        ' Clears the step so a later postback that does not set it again will not move the page a
        ' second time.
        txtDir.Value = "0"

        ' SetPaging reads the intMaxPages and intPageNum fields, so it must run after both are
        ' final.
        SetPaging()

        If intTotalRecords = 0 Then
            ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b>"
            ' Overrides the 0 just written so the next postback clamps to page 1 rather than page
            ' 0.
            txtMaxPages.Value = "1"
            tblPager.Visible = False
            dgSearchResults.Visible = False
        Else
            ltSysMsg.Text = ""
            tblPager.Visible = True
            dgSearchResults.Visible = True
        End If

        'set recordtype tabname
        Select Case intRecordTypeID
            Case 1
                strTabName = CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Search"
            Case 4
                strTabName = CStr(oGlobalSettings.SysLabels("SysLabel33")) & " Search"
            Case 8
                strTabName = CStr(oGlobalSettings.SysLabels("SysLabel41")) & " Search"
        End Select

        ' Binds again so strTabName, which may differ from the first request's value, is current.
        Page.DataBind()

        ' The export hides the page header, labels the response as an Excel file named Report.xls,
        ' renders only the grid into a string and writes that string out.
        If blnPrint = True Then
            divHeader.Visible = False

            Response.ContentType = "application/vnd.ms-excel"
            Response.AddHeader("Content-Disposition", "filename=Report.xls")
            Response.Charset = ""

            ' Column 0 is left out of the spreadsheet.
            dgSearchResults.Columns(0).Visible = False
            EnableViewState = False

            Dim stringWrite As New StringWriter()
            Dim htmlWrite As New HtmlTextWriter(stringWrite)
            dgSearchResults.RenderControl(htmlWrite)
            Response.Write(stringWrite.ToString())
            ' Ends the response so nothing after the grid is added to the file.
            Response.End()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds lstPageNum with one entry per page, 1 through intMaxPages, and selects the current
    ''' page; with no pages it still offers a single "1" so that the posted value stays numeric.
    ''' </summary>
    Public Sub SetPaging()

        Dim i As Integer = 1

        Me.lstPageNum.Items.Clear()

        If intMaxPages > 0 Then

            ' Item i sits at index i - 1, so page 3 is selected at index 2.
            For i = 1 To intMaxPages
                Me.lstPageNum.Items.Add(New System.Web.UI.WebControls.ListItem(CStr(i), CStr(i)))
                If intPageNum = i Then
                    Me.lstPageNum.Items(i - 1).Selected = True
                End If
            Next

        Else

            Me.lstPageNum.Items.Add(New System.Web.UI.WebControls.ListItem("1", "1"))

        End If


    End Sub

    ''' <summary>
    ''' Fills one set of day, month and year lists and selects the given date: mode 1 fills field2
    ''' to field4 and mode 2 fills field5 to field7; any other mode does nothing, and the function
    ''' returns True in every case.
    ''' </summary>
    Public Function Set_Date(ByVal intMode As Integer, ByVal intTheDay As Integer, ByVal intTheMonth As Integer, ByVal intTheYear As Integer) As Boolean
        'Sub For Setting Date Fields For DateFrom and DateTo Selection


        Dim i As Integer = 0
        Dim gIndex As Integer = 0

        Dim strTempMonth As String = String.Empty

        Dim intMaxDays As Integer = 0
        ' Indexed 1 to 12 by month, with index 0 unused, so intTheMonth must be between 1 and 12.
        Dim intDays(12) As Int32

        intDays(1) = 31
        intDays(2) = 28
        intDays(3) = 31
        intDays(4) = 30
        intDays(5) = 31
        intDays(6) = 30
        intDays(7) = 31
        intDays(8) = 31
        intDays(9) = 30
        intDays(10) = 31
        intDays(11) = 30
        intDays(12) = 31

        Select Case intMode

            Case 1


                ' Monthly

                If intTheMonth = 2 Then

                    ' Ignore Leap Sec

                    If intTheYear / 4 = Int(intTheYear / 4) Then
                        ' A year divisible by 4 gives February 29 days, e.g. 2024 gives 29 and
                        ' 2023 gives 28.
                        intMaxDays = 29
                    Else
                        intMaxDays = 28
                    End If

                Else

                    intMaxDays = intDays(intTheMonth)

                End If

                For i = 1 To intMaxDays

                    strTempMonth = i.ToString("00")
                    ' The item text is padded to two digits while the value is not, e.g. text "07"
                    ' with value "7", which is what FindByValue with intTheDay.ToString expects.
                    Me.field2.Items.Add(New System.Web.UI.WebControls.ListItem(strTempMonth, CStr(i)))

                Next

                Me.field2.DataBind()

                ' A day that is not in the list, such as 31 in a 30-day month, returns -1 and
                ' leaves the selection unchanged.
                gIndex = Me.field2.Items.IndexOf(field2.Items.FindByValue(intTheDay.ToString))
                If gIndex <> -1 Then Me.field2.SelectedIndex = gIndex

                'Add Months

                For i = 1 To 12

                    strTempMonth = i.ToString("00")
                    Me.field3.Items.Add(New System.Web.UI.WebControls.ListItem(strTempMonth, CStr(i)))

                Next

                Me.field3.DataBind()

                gIndex = Me.field3.Items.IndexOf(field3.Items.FindByValue(intTheMonth.ToString))
                If gIndex <> -1 Then Me.field3.SelectedIndex = gIndex

                ' Years run from 2000 up to 2020 or the given year, whichever is later, e.g. 2025
                ' gives 2000 to 2025 and 2015 gives 2000 to 2020.
                For i = 2000 To Max(2020, intTheYear)

                    strTempMonth = i.ToString
                    Me.field4.Items.Add(New System.Web.UI.WebControls.ListItem(strTempMonth, strTempMonth))

                Next

                Me.field4.DataBind()

                gIndex = Me.field4.Items.IndexOf(field4.Items.FindByValue(CStr(intTheYear)))
                If gIndex <> -1 Then Me.field4.SelectedIndex = gIndex

            ' Same steps as mode 1, applied to the end-date lists.
            Case 2

                'Make Date To

                If intTheMonth = 2 Then

                    ' Ignore Leap Sec

                    If intTheYear / 4 = Int(intTheYear / 4) Then
                        intMaxDays = 29
                    Else
                        intMaxDays = 28
                    End If

                Else

                    intMaxDays = intDays(intTheMonth)

                End If

                For i = 1 To intMaxDays

                    strTempMonth = i.ToString("00")
                    Me.field5.Items.Add(New System.Web.UI.WebControls.ListItem(strTempMonth, CStr(i)))

                Next

                Me.field5.DataBind()
                ' A day that is not found leaves the list's current selection in place.
                gIndex = Me.field5.Items.IndexOf(field5.Items.FindByValue(intTheDay.ToString))
                If gIndex <> -1 Then Me.field5.SelectedIndex = gIndex

                'Add Months

                For i = 1 To 12

                    strTempMonth = i.ToString("00")
                    Me.field6.Items.Add(New System.Web.UI.WebControls.ListItem(strTempMonth, CStr(i)))

                Next

                Me.field6.DataBind()

                gIndex = Me.field6.Items.IndexOf(field6.Items.FindByValue(intTheMonth.ToString))
                If gIndex <> -1 Then Me.field6.SelectedIndex = gIndex

                For i = 2000 To Max(2020, intTheYear)

                    strTempMonth = i.ToString
                    Me.field7.Items.Add(New System.Web.UI.WebControls.ListItem(strTempMonth, strTempMonth))

                Next

                Me.field7.DataBind()

                ' The year is always present because the range above extends to include it.
                gIndex = Me.field7.Items.IndexOf(field7.Items.FindByValue(CStr(intTheYear)))
                If gIndex <> -1 Then Me.field7.SelectedIndex = gIndex

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Offers the first type (1) when the license key check passes, and types 4 and 8 only when
    ''' modules 12 and 13 are licensed; if the key check fails the list receives no items and no
    ''' value is set.
    ''' </summary>
    Public Sub Set_SearchType(ByVal RecordTypeID As Integer)
        'Loads Up Call Type Selection

        Dim oAppLicense As New AlreRen.belroLor.Library.ApplicationLicense

        oAppLicense.ConnectionString = strConnect

        If oAppLicense.CheckLicenseKey("") Then

            Me.lstRecordType.Items.Add(New System.Web.UI.WebControls.ListItem(oGlobalSettings.SysLabels("SysLabel21"), CStr(1)))

            If oAppLicense.CheckModule(12) Then
                Me.lstRecordType.Items.Add(New System.Web.UI.WebControls.ListItem(oGlobalSettings.SysLabels("SysLabel36"), CStr(4)))
            End If

            If oAppLicense.CheckModule(13) Then
                Me.lstRecordType.Items.Add(New System.Web.UI.WebControls.ListItem(oGlobalSettings.SysLabels("SysLabel44"), CStr(8)))
            End If

            ' Preselects the type chosen from the query string or its prefix.
            Me.lstRecordType.Value = CStr(RecordTypeID)

        End If

        oAppLicense = Nothing

    End Sub

    ''' <summary>
    ''' Loads the active queues (QueueStatus = 1) the user belongs to, sorted by name, with a
    ''' "Doesn't Matter" entry first; intListValue 0 means nothing is preselected.
    ''' </summary>
    Public Function Set_Queues(ByVal intUserID As Integer, ByVal intListValue As Integer) As Boolean

        Dim gIndex As Integer = 0

        ' Built by concatenation from the integer user ID.
        strSQL = "SELECT tbl_QueueUsers.UserID, tbl_QueueUsers.QueueID AS QID, tbl_Queues.QueueName, tbl_Queues.QueueStatus " & _
            "FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID " & _
            "WHERE UserID = " & intUserID.ToString & " AND QueueStatus = 1 ORDER BY QueueName"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsData As DataSet = New DataSet
        dsData = db.ExecuteDataSet(CommandType.Text, strSQL)

        Me.lstQueue.DataSource = dsData.Tables(0).DefaultView
        Me.lstQueue.DataValueField = "QID"
        Me.lstQueue.DataTextField = "QueueName"
        Me.lstQueue.DataBind()

        ' "-1" is the value the search methods expand into the user's full queue list.
        Me.lstQueue.Items.Insert(0, New System.Web.UI.WebControls.ListItem("Doesn't Matter", "-1"))

        If intListValue <> 0 Then

            gIndex = Me.lstQueue.Items.IndexOf(Me.lstQueue.Items.FindByValue(intListValue.ToString))
            If gIndex <> -1 Then Me.lstQueue.SelectedIndex = gIndex

        End If

        ' Safe to release once DataBind has copied the rows into the list items.
        dsData.Dispose()
        dsData = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Clears lstStatus first because the call, problem and change request loaders all share this
    ''' one list.
    ''' </summary>
    Public Function Set_CallStatus(ByVal intListValue As Integer) As Boolean

        Me.lstStatus.Items.Clear()
        Dim gIndex As Integer = 0

        strSQL = "Select CallStatusID, CallStatusTitle From tbl_CallStatus Order By CallStatusID"
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsData As DataSet = New DataSet
        dsData = db.ExecuteDataSet(CommandType.Text, strSQL)

        Me.lstStatus.DataSource = dsData.Tables(0).DefaultView
        Me.lstStatus.DataValueField = "CallStatusID"
        Me.lstStatus.DataTextField = "CallStatusTitle"
        Me.lstStatus.DataBind()

        ' Adds two entries ahead of the table rows: "Doesn't Matter" with value 101 and "Current"
        ' with value 100; the search passes these on as ReqStatusID, and a posted 0 is also sent
        ' as 100.
        Me.lstStatus.Items.Insert(0, New System.Web.UI.WebControls.ListItem("Doesn't Matter", "101"))
        Me.lstStatus.Items.Insert(1, New System.Web.UI.WebControls.ListItem("Current", "100"))

        If intListValue <> 0 Then

            gIndex = Me.lstStatus.Items.IndexOf(Me.lstStatus.Items.FindByValue(intListValue.ToString))
            If gIndex <> -1 Then Me.lstStatus.SelectedIndex = gIndex

        End If

        dsData.Dispose()
        dsData = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Same as Set_CallStatus but loads the problem status table; ids 100 and 101 are again used
    ''' for "Current" and "Doesn't Matter".
    ''' </summary>
    Public Function Set_ProblemStatus(ByVal intListValue As Integer) As Boolean

        Me.lstStatus.Items.Clear()
        Dim gIndex As Integer = 0

        strSQL = "Select ProblemStatusID, ProblemStatusTitle From tbl_ProblemStatus Order By ProblemStatusID"
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsData As DataSet = New DataSet
        dsData = db.ExecuteDataSet(CommandType.Text, strSQL)

        Me.lstStatus.DataSource = dsData.Tables(0).DefaultView
        Me.lstStatus.DataValueField = "ProblemStatusID"
        Me.lstStatus.DataTextField = "ProblemStatusTitle"
        Me.lstStatus.DataBind()

        Me.lstStatus.Items.Insert(0, New System.Web.UI.WebControls.ListItem("Doesn't Matter", "101"))
        Me.lstStatus.Items.Insert(1, New System.Web.UI.WebControls.ListItem("Current", "100"))

        If intListValue <> 0 Then

            gIndex = Me.lstStatus.Items.IndexOf(Me.lstStatus.Items.FindByValue(intListValue.ToString))
            If gIndex <> -1 Then Me.lstStatus.SelectedIndex = gIndex

        End If

        dsData.Dispose()
        dsData = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Same as Set_CallStatus for change request statuses, with the same 100 and 101 entries at the
    ''' top.
    ''' </summary>
    Public Function Set_ChangeRequestStatus(ByVal intListValue As Integer) As Boolean

        Me.lstStatus.Items.Clear()
        Dim gIndex As Integer = 0

        strSQL = "Select ChangeRequestStatusID, ChangeRequestStatusTitle From tbl_ChangeRequestStatus Order By ChangeRequestStatusID"
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsData As DataSet = New DataSet
        dsData = db.ExecuteDataSet(CommandType.Text, strSQL)

        Me.lstStatus.DataSource = dsData.Tables(0).DefaultView
        Me.lstStatus.DataValueField = "ChangeRequestStatusID"
        Me.lstStatus.DataTextField = "ChangeRequestStatusTitle"
        Me.lstStatus.DataBind()

        Me.lstStatus.Items.Insert(0, New System.Web.UI.WebControls.ListItem("Doesn't Matter", "101"))
        Me.lstStatus.Items.Insert(1, New System.Web.UI.WebControls.ListItem("Current", "100"))

        If intListValue <> 0 Then

            gIndex = Me.lstStatus.Items.IndexOf(Me.lstStatus.Items.FindByValue(intListValue.ToString))
            If gIndex <> -1 Then Me.lstStatus.SelectedIndex = gIndex

        End If

        dsData.Dispose()
        dsData = Nothing

        Return True

    End Function

    ''' <summary>
    ''' The selected value, 1 to 4, is sent to the stored procedure as DateMode to pick which date
    ''' the range applies to; only intListValue values 1 to 4 can be preselected.
    ''' </summary>
    Public Function Set_DateFields(ByVal intListValue As Integer) As Boolean

        Dim gIndex As Integer = 0

        Me.lstDateField.Items.Add(New System.Web.UI.WebControls.ListItem("Logged Date", "1"))
        Me.lstDateField.Items.Add(New System.Web.UI.WebControls.ListItem("Due Date", "2"))
        Me.lstDateField.Items.Add(New System.Web.UI.WebControls.ListItem("Est Solution Date", "3"))
        Me.lstDateField.Items.Add(New System.Web.UI.WebControls.ListItem("Closed Date", "4"))


        Me.lstDateField.DataBind()

        If intListValue <> 0 Then

            gIndex = Me.lstDateField.Items.IndexOf(Me.lstDateField.Items.FindByValue(intListValue.ToString))
            If gIndex <> -1 Then Me.lstDateField.SelectedIndex = gIndex

        End If

        Return True

    End Function

    ''' <summary>
    ''' Value 1 is "Any Words" and 2 is "Exact Phrase"; the search methods map any other value to 2.
    ''' </summary>
    Public Function Set_SearchUsing(ByVal intListValue As Integer) As Boolean

        Dim gIndex As Integer = 0

        Me.lstSearchUsing.Items.Add(New System.Web.UI.WebControls.ListItem("Any Words", "1"))
        Me.lstSearchUsing.Items.Add(New System.Web.UI.WebControls.ListItem("Exact Phrase", "2"))

        Me.lstSearchUsing.DataBind()

        If intListValue <> 0 Then

            gIndex = Me.lstSearchUsing.Items.IndexOf(Me.lstSearchUsing.Items.FindByValue(intListValue.ToString))
            If gIndex <> -1 Then Me.lstSearchUsing.SelectedIndex = gIndex

        End If

        Return True

    End Function

    ''' <summary>
    ''' Runs sp_Full_Text_Call_Search_By_Page for one page, returns the full match count through
    ''' intTotalRecords, binds the rows to dgSearchResults and rewrites the ten sortable headers.
    ''' Besides its arguments it reads lstSearchUsing and lstDateField directly, so those lists must
    ''' be filled before it is called.
    ''' </summary>
    Public Function Call_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Integer, ByVal intQueueID As Integer, ByVal intCallStatusID As Integer, ByVal strStartDate As String, ByVal strEndDate As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean

        Dim intOrderBy(10) As Integer
        Dim i As Integer = 0
        Dim strQueueList As String = String.Empty
        Dim strCallStatusList As String = String.Empty
        Dim strDateRange As String = String.Empty
        Dim intSearchingAllParamID As Integer = 0
        Dim intSearchMode As Integer = 0

        Dim ds As New DataSet()

        ' Single quotes are doubled before the text is passed as a parameter and written to the
        ' audit, e.g. O'Neil becomes O''Neil.
        strKeywords = Replace(strKeywords, "'", "''")

        ' 1 stays 1 and every other value becomes 2, so an unexpected list value falls back to
        ' phrase search.
        Select Case CType(lstSearchUsing.SelectedItem.Value, Integer)
            Case 1
                intSearchMode = 1
            Case 2
                intSearchMode = 2
            Case Else
                intSearchMode = 2
        End Select

        ' "Doesn't Matter" (-1) expands to the comma list of the user's active queues, e.g.
        ' "3,7,12"; a user with no queues sends "-1".
        If intQueueID = -1 Then
            strQueueList = Get_UserQueues(intReqUserID)
            If strQueueList = "" Then
                strQueueList = intQueueID.ToString
            End If
        Else
            ' A specific queue the user does not belong to is replaced by 0 before it is sent.
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then
                intQueueID = 0
            End If
            strQueueList = intQueueID.ToString
        End If

        Dim intDateMode As Integer = 0
        intDateMode = CType(lstDateField.SelectedItem.Value, Integer)

        ' The fallback is stored back into the field, so later calls on the same request also use
        ' strConnect.
        If strSearchConnect = "" Then
            strSearchConnect = strConnect
        End If


        ' When auditing is on, the call records the procedure name and its main parameters under
        ' the user held in Session("HD_USER"), which must hold a UserDetails object.
        If oGlobalSettings.UserAccessAudit = True Then
            Dim strDetails As String = String.Empty
            strDetails = "Sproc: sp_Full_Text_Call_Search_By_Page" & vbCrLf &
                "Keywords: " & strKeywords & vbCrLf &
                "SearchUsing: " & intSearchMode.ToString & vbCrLf &
                "ReqStatusID: " & intCallStatusID.ToString & vbCrLf &
                "QueueList: " & strQueueList & vbCrLf &
                "DateMode: " & intDateMode.ToString & vbCrLf &
                "StartDate: " & strStartDate & vbCrLf &
                "EndDate: " & strEndDate & vbCrLf

            oSecurityCheck.SetUserAccessAudit(DirectCast(Session("HD_USER"), UserDetails).UserID, 0, UserAccessTypes.Search, 0, 0, strDetails)
        End If

        ' Searches run on the search connection, which may point at a different database than the
        ' one used for lists and locks.
        Dim db As SqlDatabase = New SqlDatabase(strSearchConnect)
        Dim dbCmd As DbCommand = db.GetStoredProcCommand("sp_Full_Text_Call_Search_By_Page")

        'CREATE PARMS
        db.AddInParameter(dbCmd, "Keywords", SqlDbType.NVarChar, strKeywords)
        db.AddInParameter(dbCmd, "SearchUsing", SqlDbType.Int, intSearchMode)

        ' A status of 0 is sent as 100, the same value as the "Current" entry.
        If intCallStatusID <> 0 Then
            'callstatus
            db.AddInParameter(dbCmd, "ReqStatusID", SqlDbType.Int, intCallStatusID)
        Else
            'current
            db.AddInParameter(dbCmd, "ReqStatusID", SqlDbType.Int, 100)
        End If

        db.AddInParameter(dbCmd, "QueueList", SqlDbType.VarChar, strQueueList)

        ' The sign of intOrderByID holds the direction and its magnitude holds the column, e.g. 3
        ' gives SortBy 3 and SortOrder 0, while -3 gives SortBy 3 and SortOrder 1; 0 gives SortBy
        ' 0 and SortOrder 1.
        db.AddInParameter(dbCmd, "SortBy", SqlDbType.Int, Abs(intOrderByID))

        If intOrderByID > 0 Then
            db.AddInParameter(dbCmd, "SortOrder", SqlDbType.Int, 0)
        Else
            db.AddInParameter(dbCmd, "SortOrder", SqlDbType.Int, 1)
        End If

        db.AddInParameter(dbCmd, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(dbCmd, "PageSize", SqlDbType.Int, intPageSize)
        db.AddInParameter(dbCmd, "DateMode", SqlDbType.Int, intDateMode)
        db.AddInParameter(dbCmd, "StartDate", SqlDbType.VarChar, strStartDate)
        db.AddInParameter(dbCmd, "EndDate", SqlDbType.VarChar, strEndDate)
        ' The procedure must set this output; its value is read after the rows have been returned.
        db.AddOutParameter(dbCmd, "TotalRecords", SqlDbType.Int, 4)

        ds = db.ExecuteDataSet(dbCmd)
        intTotalRecords = CType(db.GetParameterValue(dbCmd, "TotalRecords"), Integer)

        ' The grid shows only the current page; the page count comes from TotalRecords.
        Me.dgSearchResults.DataSource = ds.Tables(0).DefaultView
        Me.dgSearchResults.DataBind()

        Dim intCurrent As Integer = 0
        ' Each header link carries the sort value for its next click: the active column gets its
        ' current value negated, so it toggles, and the others get their own positive key.
        ' Example: with sort 3, header 3 links to -3; with -3 it links back to 3.
        For i = 1 To 10
            If i = Abs(intOrderByID) Then
                intCurrent = intOrderByID * -1
            Else
                intCurrent = i
            End If
            intOrderBy(i) = intCurrent
        Next

        ' Grid columns 2 to 11 carry sort keys 1 to 10 in order; columns 0 and 1 are left
        ' unchanged.
        dgSearchResults.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(1).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel2")) & "</a>")
        dgSearchResults.Columns(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(2).ToString & ");' title='Click to sort'>Status</a>")
        dgSearchResults.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(3).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel11")) & "</a>")
        dgSearchResults.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(4).ToString & ");' title='Click to sort'>Due Date</a>")
        dgSearchResults.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(5).ToString & ");' title='Click to sort'>Requestor(s)</a>")
        dgSearchResults.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(6).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel3")) & "</a>")
        dgSearchResults.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(7).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel20")) & "</a>")
        dgSearchResults.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(8).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel9")) & "</a>")
        dgSearchResults.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(9).ToString & ");' title='Click to sort'>Logged By</a>")
        dgSearchResults.Columns(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(10).ToString & ");' title='Click to sort'>Logged</a>")

        ' The grid has already been bound, so the command and data set are no longer needed.
        dbCmd.Dispose()
        dbCmd = Nothing

        ds.Dispose()
        ds = Nothing

        db = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Same flow as Call_Search_By_Page but runs sp_Full_Text_Problem_Search_By_Page, with the
    ''' status taken from the problem status list and the label headers for problems.
    ''' </summary>
    Public Function Problem_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Integer, ByVal intQueueID As Integer, ByVal intProblemStatusID As Integer, ByVal strStartDate As String, ByVal strEndDate As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean

        Dim intOrderBy(10) As Integer
        Dim i As Integer = 0
        Dim strQueueList As String = String.Empty
        Dim strProblemStatusList As String = String.Empty
        Dim strDateRange As String = String.Empty
        Dim intSearchingAllParamID As Integer = 0

        Dim intSearchMode As Integer = 0

        Dim ds As New DataSet()

        ' Quotes are doubled here too, so the procedure receives the doubled text.
        strKeywords = Replace(strKeywords, "'", "''")

        Select Case CType(lstSearchUsing.SelectedItem.Value, Integer)

            Case 1
                intSearchMode = 1
            Case 2
                intSearchMode = 2
            Case Else
                intSearchMode = 2

        End Select


        ' Queue expansion and membership check work as in the call search.
        If intQueueID = -1 Then
            strQueueList = Get_UserQueues(intReqUserID)
            If strQueueList = "" Then
                strQueueList = intQueueID.ToString
            End If
        Else
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then
                intQueueID = 0
            End If
            strQueueList = intQueueID.ToString
        End If

        Dim intDateMode As Integer = 0
        intDateMode = CType(lstDateField.SelectedItem.Value, Integer)

        If strSearchConnect = "" Then
            strSearchConnect = strConnect
        End If


        If oGlobalSettings.UserAccessAudit = True Then
            Dim strDetails As String = String.Empty
            strDetails = "Sproc: sp_Full_Text_Problem_Search_By_Page" & vbCrLf &
                "Keywords: " & strKeywords & vbCrLf &
                "SearchUsing: " & intSearchMode.ToString & vbCrLf &
                "ReqStatusID: " & intProblemStatusID.ToString & vbCrLf &
                "QueueList: " & strQueueList & vbCrLf &
                "DateMode: " & intDateMode.ToString & vbCrLf &
                "StartDate: " & strStartDate & vbCrLf &
                "EndDate: " & strEndDate & vbCrLf

            oSecurityCheck.SetUserAccessAudit(DirectCast(Session("HD_USER"), UserDetails).UserID, 0, UserAccessTypes.Search, 0, 0, strDetails)
        End If

        Dim db As SqlDatabase = New SqlDatabase(strSearchConnect)
        Dim dbCmd As DbCommand = db.GetStoredProcCommand("sp_Full_Text_Problem_Search_By_Page")

        'CREATE PARMS
        db.AddInParameter(dbCmd, "Keywords", SqlDbType.NVarChar, strKeywords)
        db.AddInParameter(dbCmd, "SearchUsing", SqlDbType.Int, intSearchMode)

        ' A status of 0 is sent as 100, as for calls.
        If intProblemStatusID <> 0 Then
            'problem status
            db.AddInParameter(dbCmd, "ReqStatusID", SqlDbType.Int, intProblemStatusID)
        Else
            'current
            db.AddInParameter(dbCmd, "ReqStatusID", SqlDbType.Int, 100)
        End If

        db.AddInParameter(dbCmd, "QueueList", SqlDbType.VarChar, strQueueList)
        db.AddInParameter(dbCmd, "SortBy", SqlDbType.Int, Abs(intOrderByID))

        ' Positive keys sort with SortOrder 0, and zero or negative keys with 1.
        If intOrderByID > 0 Then
            db.AddInParameter(dbCmd, "SortOrder", SqlDbType.Int, 0)
        Else
            db.AddInParameter(dbCmd, "SortOrder", SqlDbType.Int, 1)
        End If

        db.AddInParameter(dbCmd, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(dbCmd, "PageSize", SqlDbType.Int, intPageSize)
        db.AddInParameter(dbCmd, "DateMode", SqlDbType.Int, intDateMode)
        db.AddInParameter(dbCmd, "StartDate", SqlDbType.VarChar, strStartDate)
        db.AddInParameter(dbCmd, "EndDate", SqlDbType.VarChar, strEndDate)
        db.AddOutParameter(dbCmd, "TotalRecords", SqlDbType.Int, 4)

        ds = db.ExecuteDataSet(dbCmd)
        ' Passed back through the ByRef argument for the page count.
        intTotalRecords = CType(db.GetParameterValue(dbCmd, "TotalRecords"), Integer)

        Me.dgSearchResults.DataSource = ds.Tables(0).DefaultView
        Me.dgSearchResults.DataBind()

        Dim intCurrent As Integer = 0
        ' Builds the same toggling sort values as the call search.
        For i = 1 To 10
            If i = Abs(intOrderByID) Then
                intCurrent = intOrderByID * -1
            Else
                intCurrent = i
            End If
            intOrderBy(i) = intCurrent
        Next

        ' Columns 2 and 7 take problem-specific labels; the remaining headers match the call
        ' search.
        dgSearchResults.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(1).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel34")) & "</a>")
        dgSearchResults.Columns(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(2).ToString & ");' title='Click to sort'>Status</a>")
        dgSearchResults.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(3).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel11")) & "</a>")
        dgSearchResults.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(4).ToString & ");' title='Click to sort'>Due Date</a>")
        dgSearchResults.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(5).ToString & ");' title='Click to sort'>Requestor(s)</a>")
        dgSearchResults.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(6).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel33")) & "</a>")
        dgSearchResults.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(7).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel20")) & "</a>")
        dgSearchResults.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(8).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel9")) & "</a>")
        dgSearchResults.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(9).ToString & ");' title='Click to sort'>Logged By</a>")
        dgSearchResults.Columns(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(10).ToString & ");' title='Click to sort'>Logged</a>")

        dbCmd.Dispose()
        dbCmd = Nothing

        ds.Dispose()
        ds = Nothing

        db = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Same flow as Call_Search_By_Page but runs sp_Full_Text_ChangeRequest_Search_By_Page, with
    ''' the change request status list and label headers.
    ''' </summary>
    Public Function ChangeRequest_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Integer, ByVal intQueueID As Integer, ByVal intChangeRequestStatusID As Integer, ByVal strStartDate As String, ByVal strEndDate As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean

        Dim intOrderBy(10) As Integer
        Dim i As Integer = 0
        Dim strQueueList As String = String.Empty
        Dim strChangeRequestStatusList As String = String.Empty
        Dim strDateRange As String = String.Empty
        Dim intSearchingAllParamID As Integer = 0
        Dim intSearchMode As Integer = 0

        Dim ds As New DataSet()

        ' Quotes are doubled before the text reaches both the audit and the procedure.
        strKeywords = Replace(strKeywords, "'", "''")

        Select Case CType(lstSearchUsing.SelectedItem.Value, Integer)

            Case 1
                intSearchMode = 1
            Case 2
                intSearchMode = 2
            Case Else
                intSearchMode = 2

        End Select

        ' "Doesn't Matter" expands to all of the user's active queues; a queue the user does not
        ' belong to becomes 0.
        If intQueueID = -1 Then
            strQueueList = Get_UserQueues(intReqUserID)
            If strQueueList = "" Then
                strQueueList = intQueueID.ToString
            End If
        Else
            If oSecurityCheck.IsQueueMember(intQueueID) = False Then
                intQueueID = 0
            End If
            strQueueList = intQueueID.ToString
        End If

        Dim intDateMode As Integer = 0
        intDateMode = CType(lstDateField.SelectedItem.Value, Integer)

        If strSearchConnect = "" Then
            strSearchConnect = strConnect
        End If

        If oGlobalSettings.UserAccessAudit = True Then
            Dim strDetails As String = String.Empty
            strDetails = "Sproc: sp_Full_Text_ChangeRequest_Search_By_Page" & vbCrLf &
                "Keywords: " & strKeywords & vbCrLf &
                "SearchUsing: " & intSearchMode.ToString & vbCrLf &
                "ReqStatusID: " & intChangeRequestStatusID.ToString & vbCrLf &
                "QueueList: " & strQueueList & vbCrLf &
                "DateMode: " & intDateMode.ToString & vbCrLf &
                "StartDate: " & strStartDate & vbCrLf &
                "EndDate: " & strEndDate & vbCrLf

            oSecurityCheck.SetUserAccessAudit(DirectCast(Session("HD_USER"), UserDetails).UserID, 0, UserAccessTypes.Search, 0, 0, strDetails)
        End If

        Dim db As SqlDatabase = New SqlDatabase(strSearchConnect)
        Dim dbCmd As DbCommand = db.GetStoredProcCommand("sp_Full_Text_ChangeRequest_Search_By_Page")

        'CREATE PARMS
        db.AddInParameter(dbCmd, "Keywords", SqlDbType.NVarChar, strKeywords)
        db.AddInParameter(dbCmd, "SearchUsing", SqlDbType.Int, intSearchMode)

        ' A status of 0 is sent as 100, as for the other record types.
        If intChangeRequestStatusID <> 0 Then
            'changerequest status
            db.AddInParameter(dbCmd, "ReqStatusID", SqlDbType.Int, intChangeRequestStatusID)
        Else
            'current
            db.AddInParameter(dbCmd, "ReqStatusID", SqlDbType.Int, 100)
        End If

        db.AddInParameter(dbCmd, "QueueList", SqlDbType.VarChar, strQueueList)
        db.AddInParameter(dbCmd, "SortBy", SqlDbType.Int, Abs(intOrderByID))

        ' Positive keys sort with SortOrder 0, and zero or negative keys with 1.
        If intOrderByID > 0 Then
            db.AddInParameter(dbCmd, "SortOrder", SqlDbType.Int, 0)
        Else
            db.AddInParameter(dbCmd, "SortOrder", SqlDbType.Int, 1)
        End If

        db.AddInParameter(dbCmd, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(dbCmd, "PageSize", SqlDbType.Int, intPageSize)
        db.AddInParameter(dbCmd, "DateMode", SqlDbType.Int, intDateMode)
        db.AddInParameter(dbCmd, "StartDate", SqlDbType.VarChar, strStartDate)
        db.AddInParameter(dbCmd, "EndDate", SqlDbType.VarChar, strEndDate)
        db.AddOutParameter(dbCmd, "TotalRecords", SqlDbType.Int, 4)

        ds = db.ExecuteDataSet(dbCmd)
        ' Total matches across all pages, not just the rows in this page.
        intTotalRecords = CType(db.GetParameterValue(dbCmd, "TotalRecords"), Integer)

        Me.dgSearchResults.DataSource = ds.Tables(0).DefaultView
        Me.dgSearchResults.DataBind()

        Dim intCurrent As Integer = 0
        ' Same header toggling as the other searches.
        For i = 1 To 10
            If i = Abs(intOrderByID) Then
                intCurrent = intOrderByID * -1
            Else
                intCurrent = i
            End If
            intOrderBy(i) = intCurrent
        Next

        ' Columns 2 and 7 take change-request labels; the rest match the call search.
        dgSearchResults.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(1).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel42")) & "</a>")
        dgSearchResults.Columns(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(2).ToString & ");' title='Click to sort'>Status</a>")
        dgSearchResults.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(3).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel11")) & "</a>")
        dgSearchResults.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(4).ToString & ");' title='Click to sort'>Due Date</a>")
        dgSearchResults.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(5).ToString & ");' title='Click to sort'>Requestor(s)</a>")
        dgSearchResults.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(6).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel41")) & "</a>")
        dgSearchResults.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(7).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel20")) & "</a>")
        dgSearchResults.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(8).ToString & ");' title='Click to sort'>" & CStr(oGlobalSettings.SysLabels("SysLabel9")) & "</a>")
        dgSearchResults.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(9).ToString & ");' title='Click to sort'>Logged By</a>")
        dgSearchResults.Columns(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intOrderBy(10).ToString & ");' title='Click to sort'>Logged</a>")

        dbCmd.Dispose()
        dbCmd = Nothing

        ds.Dispose()
        ds = Nothing

        db = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Writes intStatus into the lock column of the record's table, chosen by the intRecordTypeID
    ''' field rather than by an argument; Page_Load passes 0 to clear a lock.
    ''' </summary>
    Public Function Lock_Unlock_Record(ByVal intRecordID As Integer, ByVal intStatus As Integer) As Boolean

        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        ' Only types 1, 4 and 8 build a statement here.
        Select Case intRecordTypeID
            Case 1
                strSQL = "UPDATE tbl_Calls SET CallLocked = " & intStatus.ToString & " WHERE CallID = " & intRecordID.ToString
            Case 4
                strSQL = "UPDATE tbl_Problems SET ProblemLocked = " & intStatus.ToString & " WHERE ProblemID = " & intRecordID.ToString
            Case 8
                strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestLocked = " & intStatus.ToString & " WHERE ChangeRequestID = " & intRecordID.ToString
        End Select

        ' No row is updated when the ID does not exist; the function returns True regardless.
        db.ExecuteNonQuery(CommandType.Text, strSQL)

        db = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Returns the stored lock value of the record, which Page_Load compares with the current
    ''' user's ID; a missing row or a NULL value returns 0.
    ''' </summary>
    Public Function Lock_Lookup(ByVal intRecordID As Integer) As Integer

        Dim intRecordLocked As Integer = 0
        Dim sqlRecordset As SqlDataReader
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        ' The table is chosen by the intRecordTypeID field, so it must already hold the posted
        ' type.
        Select Case intRecordTypeID
            Case 1
                strSQL = "SELECT CallLocked As RecordLocked FROM tbl_Calls WHERE CallID = " & intRecordID.ToString
            Case 4
                strSQL = "SELECT ProblemLocked As RecordLocked FROM tbl_Problems WHERE ProblemID = " & intRecordID.ToString
            Case 8
                strSQL = "SELECT ChangeRequestLocked As RecordLocked FROM tbl_ChangeRequests WHERE ChangeRequestID = " & intRecordID.ToString
        End Select

        sqlRecordset = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        ' Only the first row is read; the ID is expected to match at most one record.
        If sqlRecordset.Read Then

            If Not IsDBNull(sqlRecordset("RecordLocked")) Then
                intRecordLocked = CInt(sqlRecordset("RecordLocked"))
            End If

        End If

        ' Closes the reader so its connection is released before the search runs.
        sqlRecordset.Close()

        sqlRecordset = Nothing
        db = Nothing

        Return intRecordLocked

    End Function

    ''' <summary>
    ''' Runs once for each bound grid row: data rows get click handlers, lock, edit, print and
    ''' attachment icons, an HTML-encoded subject, region-formatted due and logged dates with an
    ''' overdue flag, and a status label; header and footer rows are skipped.
    ''' </summary>
    Public Sub CheckRecord(ByVal objSender As System.Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)

        'NOTE: This Sub Procedure Is Only Called On Data Bind

        Dim tmpDate As Date
        Dim tmpDateStr As String = String.Empty
        Dim tmpDate2 As Date
        Dim tmpDate2Str As String = String.Empty
        Dim tmpDesc As String = String.Empty
        Dim tmpRecordSummary As String = String.Empty
        Dim tmpRecord As String = String.Empty
        Dim tmpRecordStatusID As Integer = 0
        Dim tmpRecordStatusTitle As String = String.Empty
        Dim intMaxLength As Integer = 0

        ' Only data rows carry a DataRowView; header and footer rows would fail the casts below.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim objData As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this);"
            ' A double click opens the record with mode 1; the print icon below uses mode 4 for
            ' the same record.
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick('" & objArgs.Item.DataItem("RecordID") & "', 1);"

            tmpDesc = ""
            tmpRecordSummary = ""
            Dim imgLocked As System.Web.UI.WebControls.Image = CType(objArgs.Item.FindControl("imgLocked"), System.Web.UI.WebControls.Image)
            ' A non-zero RecordLocked shows the lock icon, whose click posts the RecordID for
            ' unlocking; a zero or NULL value hides it.
            If Not IsDBNull(objData("RecordLocked")) Then
                If CInt(objData("RecordLocked")) <> 0 Then

                    imgLocked.ImageUrl = "images/lock1.png"

                    imgLocked.Attributes.Add("hspace", "2")
                    imgLocked.Attributes.Add("onclick", "cmdUnlockRecord('" & objArgs.Item.DataItem("RecordID") & "');")

                    ' The tooltip becomes the lock holder's first and last name, using whichever
                    ' parts are not NULL.
                    If Not IsDBNull(objData("LOCKFN")) Then
                        imgLocked.AlternateText = CStr(objData("LOCKFN"))
                        imgLocked.ToolTip = imgLocked.AlternateText
                    End If

                    If Not IsDBNull(objData("LOCKLN")) Then
                        imgLocked.AlternateText = imgLocked.AlternateText & " " & CStr(objData("LOCKLN"))
                        imgLocked.ToolTip = imgLocked.AlternateText
                    End If

                Else

                    imgLocked.Visible = False

                End If
            Else

                imgLocked.Visible = False

            End If

            Dim imgEdit As System.Web.UI.WebControls.Image = CType(objArgs.Item.FindControl("imgEdit"), System.Web.UI.WebControls.Image)

            imgEdit.AlternateText = "Click to view record details"
            imgEdit.ToolTip = "Click to view record details"
            imgEdit.ImageUrl = "images/edit1.png"

            imgEdit.Attributes.Add("hspace", "2")
            imgEdit.Attributes.Add("onclick", "cmdRecordDblClick('" & objArgs.Item.DataItem("RecordID") & "', 1);")

            Dim imgPrint As System.Web.UI.WebControls.Image = CType(objArgs.Item.FindControl("imgPrint"), System.Web.UI.WebControls.Image)

            imgPrint.AlternateText = "Click to view printer friendly call details"
            imgPrint.ToolTip = "Click to view printer friendly call details"
            imgPrint.ImageUrl = "images/pfriendly.png"

            imgPrint.Attributes.Add("hspace", "2")
            imgPrint.Attributes.Add("onclick", "cmdRecordDblClick('" & objArgs.Item.DataItem("RecordID") & "', 4);")

            Dim imgAttachment As System.Web.UI.WebControls.Image = CType(objArgs.Item.FindControl("imgAttachment"), System.Web.UI.WebControls.Image)

            ' The attachment icon appears only when NumAtt is present and non-zero.
            If Not IsDBNull(objData("NumAtt")) Then
                If CInt(objData("NumAtt")) <> 0 Then
                    imgAttachment.ImageUrl = "images/attachments.png"

                    ' intAttachments
                    imgAttachment.Attributes.Add("hspace", "2")
                    imgAttachment.ToolTip = "Attachments"
                    imgAttachment.AlternateText = "Attachments"

                Else

                    imgAttachment.Visible = False

                End If
            Else

                imgAttachment.Visible = False

            End If

            ' A NULL status becomes 0, which counts as open in the overdue test below.
            If Not IsDBNull(objData("RecordStatusID")) Then
                tmpRecordStatusID = CInt(objData("RecordStatusID"))
            Else
                tmpRecordStatusID = 0
            End If

            If Not IsDBNull(objData("RecordStatusTitle")) Then
                tmpRecordStatusTitle = CStr(objData("RecordStatusTitle"))
            Else
                tmpRecordStatusTitle = ""
            End If

            Dim lblTitle As Label = CType(objArgs.Item.FindControl("recordDesc"), Label)

            If Not IsDBNull(objData("Subject")) Then

                tmpDesc = CStr(objData("Subject"))

            End If

            intMaxLength = 500
            If Len(tmpRecordSummary) > intMaxLength Then

                Do Until (Len(tmpRecordSummary) > intMaxLength) OrElse (Mid(tmpRecordSummary, intMaxLength, 1) = " ")

                    intMaxLength = intMaxLength + 1

                Loop

                tmpRecordSummary = Mid(tmpRecordSummary, 1, intMaxLength) + vbCrLf & vbCrLf & "more..."

            End If

            ' The subject is HTML-encoded because the label renders its text as markup.
            lblTitle.Text = Server.HtmlEncode(tmpDesc)

            Dim lblAlert As Label = CType(objArgs.Item.FindControl("alert"), Label)

            If Not IsDBNull(objData("DueDate")) Then

                tmpDate = CDate(objData("DueDate"))

                ' -1 gives month-first with 24-hour time, -2 day-first with 24-hour time, 1
                ' month-first with 12-hour time, and 2 or any other value day-first with 12-hour
                ' time.
                Select Case intRegion

                    Case -1

                        tmpDateStr = Format(tmpDate, "MM/dd/yyyy") & "<br>" & Format(tmpDate, "HH:mm:ss")

                    Case -2

                        tmpDateStr = Format(tmpDate, "dd/MM/yyyy") & "<br>" & Format(tmpDate, "HH:mm:ss")

                    Case 1

                        tmpDateStr = Format(tmpDate, "MM/dd/yyyy") & "<br>" & Format(tmpDate, "h:mm:ss tt")

                    Case 2

                        tmpDateStr = Format(tmpDate, "dd/MM/yyyy") & "<br>" & Format(tmpDate, "h:mm:ss tt")

                    Case Else

                        tmpDateStr = Format(tmpDate, "dd/MM/yyyy") & "<br>" & Format(tmpDate, "h:mm:ss tt")

                End Select

                ' Overdue means the due time is earlier than now at minute precision and the
                ' status is not 3, 5 or 6; e.g. a status-1 record due 10 minutes ago gives -10 and
                ' is flagged.
                If DateDiff(DateInterval.Minute, Now(), tmpDate) < 0 And tmpRecordStatusID <> 3 And tmpRecordStatusID <> 5 And tmpRecordStatusID <> 6 Then
                    'overdue
                    lblAlert.Text = tmpDateStr & "<br><b><font color=""#FF0000"">Overdue</font></b>"
                ElseIf tmpRecordStatusID = 5 Then
                    ' Status 5 shows the due date struck through, followed by the status title in
                    ' blue, instead of an overdue flag.
                    lblAlert.Text = "<s>" & tmpDateStr & "</s><br />" & "<b><font color=""#0000FF"">" & tmpRecordStatusTitle & "</font></b>"
                Else
                    lblAlert.Text = tmpDateStr
                End If

            End If

            ' The label variable is reused for the logged-date label in the same row.
            lblAlert = CType(objArgs.Item.FindControl("dateEntered"), Label)

            ' The logged date uses the same region formats as the due date but gets no overdue
            ' marking.
            If Not IsDBNull(objData("DateEntered")) Then

                tmpDate2 = CDate(objData("DateEntered"))

                Select Case intRegion

                    Case -1

                        tmpDate2Str = Format(tmpDate2, "MM/dd/yyyy") & "<br>" & Format(tmpDate2, "HH:mm:ss")

                    Case -2

                        tmpDate2Str = Format(tmpDate2, "dd/MM/yyyy") & "<br>" & Format(tmpDate2, "HH:mm:ss")

                    Case 1

                        tmpDate2Str = Format(tmpDate2, "MM/dd/yyyy") & "<br>" & Format(tmpDate2, "h:mm:ss tt")

                    Case 2

                        tmpDate2Str = Format(tmpDate2, "dd/MM/yyyy") & "<br>" & Format(tmpDate2, "h:mm:ss tt")

                    Case Else

                        tmpDate2Str = Format(tmpDate2, "dd/MM/yyyy") & "<br>" & Format(tmpDate2, "h:mm:ss tt")

                End Select

                lblAlert.Text = tmpDate2Str

            End If


            ' RecordStatus

            lblAlert = CType(objArgs.Item.FindControl("recordStatus"), Label)

            ' "NEW" is matched without regard to case and shown in bold; other titles are shown as
            ' plain text.
            If Not IsDBNull(objData("RecordStatusTitle")) Then
                If UCase(CStr(objData("RecordStatusTitle"))) = "NEW" Then
                    lblAlert.Text = "<b>" & CStr(objData("RecordStatusTitle")) & "</b>"
                Else
                    lblAlert.Text = CStr(objData("RecordStatusTitle"))
                End If
            End If

            ' End - RecordStatus

        End If

    End Sub

    ''' <summary>
    ''' Returns the IDs of the user's active queues as a comma list such as "3,7,12", with NULL IDs
    ''' skipped, or an empty string when there are none; the search methods use it for the "Doesn't
    ''' Matter" queue choice.
    ''' </summary>
    Public Function Get_UserQueues(ByVal intUserID As Integer) As String

        ' This Function Is Used To Return ALL The Queues A User Belongs To

        Dim strQueueList As String = String.Empty
        Dim sqlRecordset As SqlDataReader
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        ' Same join as Set_Queues without the ordering, since only the IDs are needed.
        strSQL = "SELECT tbl_QueueUsers.UserID, tbl_QueueUsers.QueueID AS QID, tbl_Queues.QueueName, tbl_Queues.QueueStatus " & _
                "FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID " & _
                "WHERE UserID = " & intUserID.ToString & " AND QueueStatus = 1"

        sqlRecordset = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        While sqlRecordset.Read

            If Not IsDBNull(sqlRecordset("QID")) Then

                ' A comma is added only between IDs, so a single queue gives "3" with no
                ' separator.
                If strQueueList = "" Then
                    strQueueList = strQueueList & CStr(sqlRecordset("QID"))
                Else
                    strQueueList = strQueueList & "," & CStr(sqlRecordset("QID"))
                End If

            End If

        End While

        sqlRecordset.Close()

        sqlRecordset = Nothing
        db = Nothing

        ' An empty result is turned into "-1" by the callers.
        Return strQueueList

    End Function

End Class
