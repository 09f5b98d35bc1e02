' Serves a paged, sortable search over trip records. The first request fills the status,
' search-field, keyword-mode and date-field lists and two day/month/year date pickers, and later
' postbacks run the search. Each postback reads the sort id, page number, paging direction and
' last page count from hidden fields, then builds a Like filter from the keywords over the columns
' named in strSearchAreas. It calls the sp_ST_Record_Search_By_Page stored procedure, which
' returns one page of rows plus a total count that drives the pager labels and hidden fields for
' the next postback. Grid headers are rewritten as sort links, and CheckRecord formats each row by
' the region setting; strSearchAreas and intRegion are filled in Page_Load before the search and
' row formatting read them.
Imports System.Configuration
Imports System.Web.UI.WebControls

Partial Public Class JourneyManagementSearch
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the SQL text of the latest inline query; only Set_RecordStatus sets it.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Evaluated when the page object is constructed, before Page_Load; every SqlDatabase on this
    ''' page connects with it, while the helper objects are given oGlobalSettings.ConnectionString
    ''' instead.
    ''' </summary>
    Dim strConnect As String = CStr(AppConfiguration.ConnectionStringSettings.ConnectionString)
    ''' <summary>
    ''' Copied from oGlobalSettings in Page_Load; CheckRecord uses it to choose day-first or
    ''' month-first dates and 24-hour or AM/PM times.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim intReqUserID As Integer = 0
    ''' <summary>
    ''' Page count from the previous search, read back from txtMaxPages on postback to cap the
    ''' requested page before the new search runs.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer = 0
    ''' <summary>
    ''' 1-based page to fetch: the posted page plus intDirection, clamped to 1..intMaxPages.
    ''' </summary>
    Dim intPageNum As Integer = 1
    ''' <summary>
    ''' Set through the ByRef argument of Record_Search_By_Page from the stored procedure's
    ''' TotalRecords output.
    ''' </summary>
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step read from txtDir and added to the current page; it stays 0 when txtDir is not
    ''' numeric.
    ''' </summary>
    Dim intDirection As Integer = 0

    ''' <summary>
    ''' Row i is the search field whose list value is i: column 1 is the label shown in
    ''' lstSearchWithin and column 2 the column name written into the filter. Row 0 is never used,
    ''' and the named rows must run unbroken from row 1, because All Fields searches rows 1 through
    ''' the last named one.
    ''' </summary>
    Dim strSearchAreas(31, 2) As String             'Maximum of 31 search fields in drop down list
    Public oUtils1 As New AlreRen.belroLor.Library.utils1
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    ''' <summary>
    ''' Runs on every request: reads the paging and date settings, fills strSearchAreas and checks
    ''' access, then either sets up the empty form on first load or, on postback, searches the
    ''' requested page and refreshes the pager.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intSortOrder As Integer = 0
        Dim intYear, intMonth, intDay As Integer
        Dim intSearchPreDate, intSearchPostDate As Integer
        intSearchPreDate = 0
        intSearchPostDate = 0
        Dim intRecordStatusID As Integer = 0
        Dim intSearchWithin As Integer = 0
        Dim strKeywords As String = String.Empty
        Dim strStartDate As String = String.Empty
        Dim strEndDate As String = String.Empty

        oUtils1.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        intRegion = oGlobalSettings.Region

        ' Page size defaults to 10 and a numeric setting is clamped: 0 or a negative gives 10, 500
        ' gives 200, 50 is kept.
        intPageSize = 10
        If (IsNumeric(oGlobalSettings.PageSize)) Then
            intPageSize = oGlobalSettings.PageSize
            If (intPageSize < 1) Then
                intPageSize = 10
            End If
            If (intPageSize > 200) Then
                intPageSize = 200
            End If
        End If


        ' Months before today for the default start date; a negative setting such as -3 is flipped
        ' to 3 so the start never lies after today, and a non-numeric setting gives 1.
        If (IsNumeric(oGlobalSettings.SearchPreMonth)) Then
            intSearchPreDate = oGlobalSettings.SearchPreMonth
            If (intSearchPreDate < 0) Then
                intSearchPreDate = intSearchPreDate * -1
            End If
        Else
            intSearchPreDate = 1
        End If

        ' Months after today for the default end date, made positive the same way so the end never
        ' falls before today; a non-numeric setting gives 1.
        If (IsNumeric(oGlobalSettings.SearchPostMonth)) Then
            intSearchPostDate = oGlobalSettings.SearchPostMonth
            If (intSearchPostDate < 0) Then
                intSearchPostDate = intSearchPostDate * -1
            End If
        Else
            intSearchPostDate = 1
        End If

        ' Labels for the search-field list; rows 7 onward are empty, so they are left out of the
        ' list and of the All Fields search.
        strSearchAreas(1, 1) = "Company"
        strSearchAreas(2, 1) = "First Name"
        strSearchAreas(3, 1) = "Last Name"
        strSearchAreas(4, 1) = "State"
        strSearchAreas(5, 1) = "Vehicle Rego"
        strSearchAreas(6, 1) = "Unit Number"
        strSearchAreas(7, 1) = ""
        strSearchAreas(8, 1) = ""
        strSearchAreas(9, 1) = ""
        strSearchAreas(10, 1) = ""
        strSearchAreas(11, 1) = ""
        strSearchAreas(12, 1) = ""
        strSearchAreas(13, 1) = ""
        strSearchAreas(14, 1) = ""
        strSearchAreas(15, 1) = ""
        strSearchAreas(16, 1) = ""
        strSearchAreas(17, 1) = ""
        strSearchAreas(18, 1) = ""
        strSearchAreas(19, 1) = ""
        strSearchAreas(20, 1) = ""
        strSearchAreas(21, 1) = ""
        strSearchAreas(22, 1) = ""
        strSearchAreas(23, 1) = ""
        strSearchAreas(24, 1) = ""
        strSearchAreas(25, 1) = ""
        strSearchAreas(26, 1) = ""
        strSearchAreas(27, 1) = ""
        strSearchAreas(28, 1) = ""
        strSearchAreas(29, 1) = ""
        strSearchAreas(30, 1) = ""
        strSearchAreas(31, 1) = ""

        ' Column names placed before Like in the filter, matched to the labels above by row
        ' number.
        strSearchAreas(1, 2) = "Company"
        strSearchAreas(2, 2) = "FirstName"
        strSearchAreas(3, 2) = "LastName"
        strSearchAreas(4, 2) = "State"
        strSearchAreas(5, 2) = "VehicleRego"
        strSearchAreas(6, 2) = "UnitNumber"
        strSearchAreas(7, 2) = ""
        strSearchAreas(8, 2) = ""
        strSearchAreas(9, 2) = ""
        strSearchAreas(10, 2) = ""
        strSearchAreas(11, 2) = ""
        strSearchAreas(12, 2) = ""
        strSearchAreas(13, 2) = ""
        strSearchAreas(14, 2) = ""
        strSearchAreas(15, 2) = ""
        strSearchAreas(16, 2) = ""
        strSearchAreas(17, 2) = ""
        strSearchAreas(18, 2) = ""
        strSearchAreas(19, 2) = ""
        strSearchAreas(20, 2) = ""
        strSearchAreas(21, 2) = ""
        strSearchAreas(22, 2) = ""
        strSearchAreas(23, 2) = ""
        strSearchAreas(24, 2) = ""
        strSearchAreas(25, 2) = ""
        strSearchAreas(26, 2) = ""
        strSearchAreas(27, 2) = ""
        strSearchAreas(28, 2) = ""
        strSearchAreas(29, 2) = ""
        strSearchAreas(30, 2) = ""
        strSearchAreas(31, 2) = ""

        ' Check the user has access to this module 
        If oSecurityCheck.RunCheck() = True Then
            intReqUserID = oSecurityCheck.UserID
        Else
            intReqUserID = -1
            ' Redirect with only a URL ends the current response, so a user who fails the check
            ' never reaches the list filling or the search below.
            Response.Redirect("../../denied.aspx")
        End If

        ' The lists are filled only here, on the first request, so postbacks depend on their items
        ' and selections coming back in the posted page state.
        If Not (Page.IsPostBack) Then
            'Put user code to initialize the page here
            Page.DataBind()

            ' Local variables used when populating the drop down lists
            Set_RecordStatus(0)
            ' Passing 1 preselects the first named field, Company, rather than All Fields.
            Set_SearchWithin(1)
            ' Zero skips the preselection in both calls, leaving each list's selection untouched.
            Set_SearchUsing(0)
            Set_DateFields(0)

            ' Start picker date is today minus intSearchPreDate months; DateAdd clamps the day, so
            ' the 31st moved into a 30-day month lands on the 30th.
            intYear = Year(DateAdd(DateInterval.Month, -1 * intSearchPreDate, Now))
            intMonth = Month(DateAdd(DateInterval.Month, -1 * intSearchPreDate, Now))
            intDay = Day(DateAdd(DateInterval.Month, -1 * intSearchPreDate, Now))
            Call Set_Date(1, intDay, intMonth, intYear)

            ' End picker date is today plus intSearchPostDate months, worked out the same way.
            intYear = Year(DateAdd(DateInterval.Month, intSearchPostDate, Now))
            intMonth = Month(DateAdd(DateInterval.Month, intSearchPostDate, Now))
            intDay = Day(DateAdd(DateInterval.Month, intSearchPostDate, Now))
            Call Set_Date(2, intDay, intMonth, intYear)

            ' Local variables used when populating the datagrid
            intSortOrder = 0
            ' Sort id 0 matches no column, so no header starts reversed, and the first search
            ' sends SortBy 0 with SortOrder 1.
            txtOrderByID.Value = intSortOrder.ToString

            ' Pager state lives in hidden fields so each postback knows the current page and page
            ' count; the grid and pager stay hidden until a search returns rows.
            txtPageNum.Value = "1"
            txtMaxPages.Value = "1"
            tblPager.Visible = False
            dgRecords.Visible = False
        Else

            'Retrieve the OrderBy Value
            intSortOrder = CInt(txtOrderByID.Value)
            ' Status and search-field choices arrive as their item values, for example 101 for
            ' Doesn't Matter or 0 for All Fields.
            intRecordStatusID = lstStatus.SelectedItem.Value
            intSearchWithin = lstSearchWithin.SelectedItem.Value
            ' Page count saved by the previous search; it caps the new page before this search
            ' runs.
            intMaxPages = CInt(txtMaxPages.Value)


            ' Worked case: page 3 posted with txtDir 1 and 3 pages gives 4, clamped back to 3;
            ' txtDir -1 on page 1 gives 0, raised to 1.
            If (IsNumeric(txtPageNum.Value)) Then
                intPageNum = CInt(txtPageNum.Value)
            Else
                intPageNum = 1
            End If

            If (IsNumeric(txtDir.Value)) Then
                intDirection = CInt(txtDir.Value)
            End If

            intPageNum = intPageNum + intDirection
            If (intPageNum < 1) Then
                intPageNum = 1
            End If
            If (intPageNum > intMaxPages) Then
                intPageNum = intMaxPages
            End If

            strKeywords = txtKeywords.Text
            txtKeywords.Text = strKeywords

            ' Start and end dates go to the stored procedure as the posted strings, unchanged.
            strStartDate = startDate.Value
            strEndDate = endDate.Value

            ' Binds one page of rows to dgRecords, rewrites its headers and returns the full match
            ' count through intTotalRecords.
            Record_Search_By_Page(strKeywords, intSearchWithin, intRecordStatusID, strStartDate, strEndDate, intSortOrder, intPageNum, intPageSize, intTotalRecords)

            lblPageNum.Text = intPageNum.ToString

            ' Page count rounds up: 25 matches at 10 per page is 2.5, so 3 pages; 0 matches gives
            ' 0.
            intMaxPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
            lblNumPages.Text = intMaxPages.ToString
            lblNumRecords.Text = intTotalRecords.ToString
            txtPageNum.Value = intPageNum.ToString
            txtMaxPages.Value = intMaxPages.ToString

            ' Reset so a later postback that sets no direction stays on the same page instead of
            ' moving again.
            txtDir.Value = "0"

            If (intTotalRecords = 0) Then
                ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b>"
                ' Stored as 1 rather than the computed 0, so the next postback's upper clamp does
                ' not push the page down to 0.
                txtMaxPages.Value = "1"
                tblPager.Visible = False
                dgRecords.Visible = False
            Else
                ltSysMsg.Text = ""
                tblPager.Visible = True
                dgRecords.Visible = True
            End If

            Page.DataBind()

        End If

    End Sub

    ''' <summary>
    ''' Fills one date picker: mode 1 targets the start lists field2, field3 and field4, mode 2 the
    ''' end lists field5, field6 and field7, and any other mode changes nothing. Items are appended
    ''' without clearing, so a second call for the same mode in one request would duplicate them.
    ''' </summary>
    Function Set_Date(ByVal intMode As Integer, ByVal intTheDay As Integer, ByVal intTheMonth As Integer, ByVal intTheYear As Integer) As Boolean
        Dim intIndex As Integer = 0
        Dim intDaysInMonth As Integer = 0
        Dim strlistvalue As String = String.Empty
        ' Index 0 is unused so month numbers 1 to 12 index directly; February is decided
        ' separately below.
        Dim aryDaysInMonth(12) As Integer

        aryDaysInMonth(1) = 31
        aryDaysInMonth(2) = 28
        aryDaysInMonth(3) = 31
        aryDaysInMonth(4) = 30
        aryDaysInMonth(5) = 31
        aryDaysInMonth(6) = 30
        aryDaysInMonth(7) = 31
        aryDaysInMonth(8) = 31
        aryDaysInMonth(9) = 30
        aryDaysInMonth(10) = 31
        aryDaysInMonth(11) = 30
        aryDaysInMonth(12) = 31

        Select Case (intMode)
            Case 1
                If (intTheMonth <> 2) Then
                    intDaysInMonth = aryDaysInMonth(intTheMonth)
                Else
                    ' Years that divide evenly by 4 get a 29-day February: 2024/4 gives 506 on
                    ' both sides, while 2023/4 gives 505.75 against 505.
                    If ((intTheYear / 4) = Int(intTheYear / 4)) Then
                        intDaysInMonth = 29
                    Else
                        intDaysInMonth = 28
                    End If
                End If
                ' One item per day of that month; the text is zero-padded, such as 05, while the
                ' value is the plain number converted to 5, which is what FindByValue with
                ' intTheDay.ToString looks for.
                For intIndex = 1 To intDaysInMonth
                    strlistvalue = intIndex.ToString("00")
                    field2.Items.Add(New ListItem(strlistvalue, intIndex))
                Next
                field2.DataBind()
                ' A day with no matching item leaves the list's selection untouched; the month and
                ' year lists below follow the same rule.
                intIndex = field2.Items.IndexOf(field2.Items.FindByValue(intTheDay.ToString))
                If (intIndex <> -1) Then
                    field2.SelectedIndex = intIndex
                End If

                For intIndex = 1 To 12
                    strlistvalue = intIndex.ToString("00")
                    field3.Items.Add(New ListItem(strlistvalue, intIndex))
                Next
                field3.DataBind()
                intIndex = field3.Items.IndexOf(field3.Items.FindByValue(intTheMonth.ToString))
                If (intIndex <> -1) Then
                    field3.SelectedIndex = intIndex
                End If
                ' Years run from 2000 to next year; a target year outside that range is left
                ' unselected.
                For intIndex = 2000 To Year(Now) + 1
                    strlistvalue = intIndex.ToString
                    field4.Items.Add(New ListItem(strlistvalue, strlistvalue))
                Next
                field4.DataBind()
                intIndex = field4.Items.IndexOf(field4.Items.FindByValue(CStr(intTheYear)))
                If (intIndex <> -1) Then
                    field4.SelectedIndex = intIndex
                End If
            ' Same steps as mode 1, applied to the end picker lists.
            Case 2
                If (intTheMonth <> 2) Then
                    intDaysInMonth = aryDaysInMonth(intTheMonth)
                Else
                    If ((intTheYear / 4) = Int(intTheYear / 4)) Then
                        intDaysInMonth = 29
                    Else
                        intDaysInMonth = 28
                    End If
                End If
                For intIndex = 1 To intDaysInMonth
                    strlistvalue = intIndex.ToString("00")
                    field5.Items.Add(New ListItem(strlistvalue, intIndex))
                Next
                field5.DataBind()
                intIndex = field5.Items.IndexOf(field5.Items.FindByValue(intTheDay.ToString))
                If (intIndex <> -1) Then
                    field5.SelectedIndex = intIndex
                End If
                For intIndex = 1 To 12
                    strlistvalue = intIndex.ToString("00")
                    field6.Items.Add(New ListItem(strlistvalue, intIndex))
                Next
                field6.DataBind()
                intIndex = field6.Items.IndexOf(field6.Items.FindByValue(intTheMonth.ToString))
                If (intIndex <> -1) Then
                    field6.SelectedIndex = intIndex
                End If
                For intIndex = 2000 To Year(Now) + 1
                    strlistvalue = intIndex.ToString
                    field7.Items.Add(New ListItem(strlistvalue, strlistvalue))
                Next
                field7.DataBind()
                intIndex = field7.Items.IndexOf(field7.Items.FindByValue(CStr(intTheYear)))
                If (intIndex <> -1) Then
                    field7.SelectedIndex = intIndex
                End If
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Loads status names from tbl_ActionStatus in name order, then puts two fixed choices on top;
    ''' the given value is selected only if some item carries it.
    ''' </summary>
    Function Set_RecordStatus(ByVal intListValue As Integer) As Boolean
        Dim val As Integer = 0
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        strSQL = "SELECT ActionStatusID, ActionStatus FROM tbl_ActionStatus ORDER BY ActionStatus"
        Dim ds As DataSet = New DataSet
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstStatus.DataSource = ds.Tables(0).DefaultView
        lstStatus.DataValueField = "ActionStatusID"
        lstStatus.DataTextField = "ActionStatus"
        lstStatus.DataBind()

        ' Inserting at 0 and then 1 keeps Doesn't Matter (101) first and Current (100) second,
        ' ahead of every table row.
        lstStatus.Items.Insert(0, New ListItem("Doesn't Matter", "101"))
        lstStatus.Items.Insert(1, New ListItem("Current", "100"))

        val = lstStatus.Items.IndexOf(lstStatus.Items.FindByValue(intListValue.ToString))
        If (val >= 0) Then
            lstStatus.SelectedIndex = val
        End If

        ds.Dispose()
        ds = Nothing
        db = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Lists each named strSearchAreas row with its row number as value, then puts All Fields with
    ''' value 0 on top, so it must run after Page_Load fills strSearchAreas. A value of 0 returns
    ''' early; any other value selects the matching row if present.
    ''' </summary>
    Function Set_SearchWithin(ByVal intListValue As Integer) As Boolean
        Dim val As Integer = 0
        Dim intIndex As Integer = 1

        ' UBound with no dimension argument gives the first dimension's bound, 31, so every row is
        ' checked.
        For val = intIndex To UBound(strSearchAreas)
            If (strSearchAreas(val, 1) <> "") Then
                lstSearchWithin.Items.Add(New ListItem(strSearchAreas(val, 1), val.ToString))
            End If
        Next
        lstSearchWithin.DataBind()
        lstSearchWithin.Items.Insert(0, New ListItem("All Fields", "0"))
        If (intListValue = 0) Then
            Return True
        End If

        val = lstSearchWithin.Items.IndexOf(lstSearchWithin.Items.FindByValue(intListValue.ToString))
        If (val >= 0) Then
            lstSearchWithin.SelectedIndex = val
        End If

        Return True
    End Function

    ''' <summary>
    ''' Offers the two date columns a search can filter on; their values 1 and 2 are what
    ''' Record_Search_By_Page sends as DateMode, and 0 skips preselection.
    ''' </summary>
    Function Set_DateFields(ByVal intListValue As Integer) As Boolean
        Dim val As Integer = 0
        lstDateField.Items.Add(New ListItem("Departure Time", "1"))
        lstDateField.Items.Add(New ListItem("Destination Time", "2"))
        lstDateField.DataBind()
        If (intListValue <> 0) Then
            val = lstDateField.Items.IndexOf(lstDateField.Items.FindByValue(intListValue.ToString))
            If (val >= 0) Then
                lstDateField.SelectedIndex = val
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Value 1 splits keywords into words and 2 keeps them as one phrase; Record_Search_By_Page
    ''' treats any other value like 1.
    ''' </summary>
    Function Set_SearchUsing(ByVal intListValue As Integer) As Boolean
        Dim val As Integer = 0

        lstSearchUsing.Items.Add(New ListItem("Any Words", "1"))
        lstSearchUsing.Items.Add(New ListItem("Exact Phrase", "2"))
        lstSearchUsing.DataBind()
        If (intListValue <> 0) Then
            val = lstSearchUsing.Items.IndexOf(lstSearchUsing.Items.FindByValue(intListValue.ToString))
            If (val >= 0) Then
                lstSearchUsing.SelectedIndex = val
            End If
        End If
        Return True
    End Function


    ''' <summary>
    ''' Builds the Like filter, runs sp_ST_Record_Search_By_Page for one page, binds the rows to
    ''' dgRecords and sets intTotalRecords from the procedure's output. It then rewrites each column
    ''' header as a cmdSort link whose id flips sign for the currently sorted column, so that sort
    ''' id reverses the order.
    ''' </summary>
    Function Record_Search_By_Page(ByVal strKeywords As String, ByVal intSearchWithin As Integer, ByVal intRecordStatusID As Integer, ByVal strStartDate As String, ByVal strEndDate As String, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean

        Dim bolMode As Boolean = False
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        Dim dbComm As System.Data.Common.DbCommand
        Dim intIndex As Integer
        Dim intRecordNum As Integer = 0
        Dim arysearch() As String
        Dim intSearchIndex As Integer
        Dim intCurToggleSort As Integer = 0
        Dim aryToggleSort(11) As Integer
        Dim intDateMode As Integer = 0
        Dim intToggle As Integer = 0
        Dim intSearchValueUB As Integer = 0
        Dim ds As DataSet
        Dim strFilter As String = String.Empty
        Dim strDateSearch As String = String.Empty
        Dim strUserLevelFilter As String = String.Empty
        Dim strViewLevel As String = String.Empty

        bolMode = False
        intSearchValueUB = 0
        ' Single quotes are doubled because each keyword is placed inside a quoted Like pattern in
        ' the filter text.
        strKeywords = Replace(strKeywords, "'", "''")
        Select Case (CInt(lstSearchUsing.SelectedItem.Value))
            Case 1
                bolMode = True
            Case 2
                bolMode = False
            Case Else
                bolMode = True
        End Select

        If (bolMode = True) Then
            ' Any Words: splitting on spaces and dropping empties turns "red  van" into two words;
            ' an all-blank entry becomes one empty word, giving the pattern '%%'.
            arysearch = Array.FindAll(Split(strKeywords, " "), Function(strWord As String) strWord <> "")
            If arysearch.Length = 0 Then
                arysearch = New String() {""}
            End If
            intSearchValueUB = UBound(arysearch)
        Else
            ' Exact Phrase: the whole keyword text, spaces included, forms one pattern.
            intSearchValueUB = 0
            ReDim arysearch(0)
            arysearch(0) = strKeywords
        End If
        strFilter = ""
        ' intCurToggleSort counts the fields to search: for All Fields it is the last row with a
        ' column name, 6 with the rows above, and for one chosen field it is 1.
        If (intSearchWithin = 0) Then
            ' All Fields: the named ones (the slots after them are empty)
            intCurToggleSort = UBound(strSearchAreas)
            While strSearchAreas(intCurToggleSort, 2) = "" : intCurToggleSort -= 1 : End While
        Else
            intCurToggleSort = 1
        End If

        ' Setup the filter
        For intRecordNum = 1 To intCurToggleSort
            ' With one field the chosen list value picks the row; otherwise the loop counter does.
            If (intCurToggleSort = 1) Then
                intSearchIndex = intSearchWithin
            Else
                intSearchIndex = intRecordNum
            End If
            For intIndex = 0 To intSearchValueUB
                ' Each word gives one clause, such as Company Like '%red%'.
                strFilter = strFilter & strSearchAreas(intSearchIndex, 2) & " Like '%" & arysearch(intIndex) & "%'"
                ' Words are joined with Or, and fields are too, so any single match qualifies a
                ' row: All Fields with "red van" yields 12 clauses, two per field from Company
                ' through UnitNumber.
                If (intIndex <> intSearchValueUB) And (intSearchValueUB <> 0) Then
                    strFilter = strFilter & " Or "
                End If
            Next
            ' Fields are joined by Or except after the last; a single chosen field adds no joiner.
            If (intRecordNum <> intCurToggleSort) And (intCurToggleSort <> 1) Then
                strFilter = strFilter & " Or "
            End If
        Next


        ' Setup the Sort toggle
        intIndex = 0
        ' The chosen date column, 1 or 2, goes to the procedure as DateMode.
        intIndex = CInt(lstDateField.SelectedItem.Value)
        intDateMode = intIndex

        ' Load the data into a Dataset and populate the fields
        db = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        ds = New DataSet

        dbComm = db.GetStoredProcCommand("sp_ST_Record_Search_By_Page")
        db.AddInParameter(dbComm, "Filter", SqlDbType.NVarChar, strFilter)
        ' Status 0 is sent as 100, the same value the Current item carries.
        If (intRecordStatusID <> 0) Then
            db.AddInParameter(dbComm, "ReqStatusID", SqlDbType.Int, intRecordStatusID)
        Else
            db.AddInParameter(dbComm, "ReqStatusID", SqlDbType.Int, 100)
        End If
        ' A positive sort id sends SortOrder 0; a negative id, or 0, sends SortOrder 1, with
        ' SortBy always the absolute value.
        db.AddInParameter(dbComm, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If (intOrderByID > 0) Then
            db.AddInParameter(dbComm, "SortOrder", SqlDbType.Int, 0)
        Else
            db.AddInParameter(dbComm, "SortOrder", SqlDbType.Int, 1)
        End If
        db.AddInParameter(dbComm, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(dbComm, "PageSize", SqlDbType.Int, intPageSize)
        db.AddInParameter(dbComm, "DateMode", SqlDbType.Int, intDateMode)
        db.AddInParameter(dbComm, "StartDate", SqlDbType.VarChar, strStartDate)
        db.AddInParameter(dbComm, "EndDate", SqlDbType.VarChar, strEndDate)
        ' Read back after the call to give the full match count behind the returned page.
        db.AddOutParameter(dbComm, "TotalRecords", SqlDbType.Int, 4)

        ds = db.ExecuteDataSet(dbComm)

        intTotalRecords = CInt(db.GetParameterValue(dbComm, "TotalRecords"))

        dgRecords.DataSource = ds.Tables(0).DefaultView
        dgRecords.DataBind()

        dbComm.Dispose()
        dbComm = Nothing
        ds.Dispose()
        ds = Nothing
        db = Nothing

        ' Each header gets its own column number, except the sorted column, which gets the negated
        ' current id: with intOrderByID 3 the third header gets -3, and with -3 it gets 3 again.
        For intIndex = 1 To 11
            If (intIndex = Math.Abs(intOrderByID)) Then
                intToggle = intOrderByID * -1
            Else
                intToggle = intIndex
            End If
            aryToggleSort(intIndex) = intToggle
        Next

        ' Populate the column titles
        dgRecords.Columns(1).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & aryToggleSort(1).ToString & ");' title='Click to sort'>Trip ID</a>")
        ' Links are built for columns 1 to 11 only, each passed through oUtils1.ConvertQuotes;
        ' column 0's header is not changed here.
        dgRecords.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & aryToggleSort(2).ToString & ");' title='Click to sort'>Company</a>")
        dgRecords.Columns(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & aryToggleSort(3).ToString & ");' title='Click to sort'>Contact</a>")
        dgRecords.Columns(4).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & aryToggleSort(4).ToString & ");' title='Click to sort'>State</a>")
        dgRecords.Columns(5).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & aryToggleSort(5).ToString & ");' title='Click to sort'>Vehicle Rego</a>")
        dgRecords.Columns(6).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & aryToggleSort(6).ToString & ");' title='Click to sort'>Unit Number</a>")
        dgRecords.Columns(7).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & aryToggleSort(7).ToString & ");' title='Click to sort'>Status</a>")
        dgRecords.Columns(8).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & aryToggleSort(8).ToString & ");' title='Click to sort'>Departure Location / Time</a>")
        dgRecords.Columns(9).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & aryToggleSort(9).ToString & ");' title='Click to sort'>Destination Location / Time</a>")
        dgRecords.Columns(10).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & aryToggleSort(10).ToString & ");' title='Click to sort'>Due Date</a>")
        dgRecords.Columns(11).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & aryToggleSort(11).ToString & ");' title='Click to sort'>Logged</a>")
        Return True

    End Function

    ''' <summary>
    ''' Formats one grid row from its DataGridItemEventArgs: only item and alternating-item rows are
    ''' touched, gaining click handlers plus filled departure, destination, logged and due labels.
    ''' </summary>
    Sub CheckRecord(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        Dim DueDateVal As Date
        Dim strDateTime As String = String.Empty
        Dim strEnterDate As String = String.Empty
        Dim strDueDate As String = String.Empty
        Dim recordDate As Date
        Dim recordDateTime As Date

        Dim intRecordStatusID As Integer = 0
        Dim lbl As Label
        Dim intData As Integer = 0

        If ((objArgs.Item.ItemType = ListItemType.Item) Or (objArgs.Item.ItemType = ListItemType.AlternatingItem)) Then
            Dim rowView As DataRowView
            rowView = CType(objArgs.Item.DataItem, DataRowView)
            strDateTime = ""
            strDueDate = ""
            strEnterDate = ""
            ' Row clicks call client functions with RecordID and TripID, each placed between
            ' single quotes in the script text.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("RecordID") & "', '" & objArgs.Item.DataItem("TripID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("RecordID") & "', '" & objArgs.Item.DataItem("TripID") & "');"

            ' A null status becomes 0, which is not among the statuses exempt from the overdue
            ' mark.
            If (Not IsDBNull(rowView("ActionStatusID"))) Then
                intData = CType(rowView("ActionStatusID"), Integer)
            Else
                intData = 0
            End If

            lbl = CType(objArgs.Item.FindControl("lblDeparture"), System.Web.UI.WebControls.Label)
            If (Not IsDBNull(rowView("DepartureTime"))) Then
                recordDateTime = CType(rowView("DepartureTime"), Date)

                ' Region -1 gives month-first dates with 24-hour time, -2 day-first with 24-hour,
                ' 1 month-first with AM/PM, and 2 or any other value day-first with AM/PM.
                Select Case intRegion
                    Case -1
                        strDateTime = Format(recordDateTime, "MM/dd/yyyy") & " " & Format(recordDateTime, "HH:mm:ss")
                    Case -2
                        strDateTime = Format(recordDateTime, "dd/MM/yyyy") & " " & Format(recordDateTime, "HH:mm:ss")
                    Case 1
                        strDateTime = Format(recordDateTime, "MM/dd/yyyy") & " " & Format(recordDateTime, "h:mm:ss tt")
                    Case 2
                        strDateTime = Format(recordDateTime, "dd/MM/yyyy") & " " & Format(recordDateTime, "h:mm:ss tt")
                    Case Else
                        strDateTime = Format(recordDateTime, "dd/MM/yyyy") & " " & Format(recordDateTime, "h:mm:ss tt")
                End Select

                If (Not IsDBNull(rowView("DepartureLocation"))) Then
                    ' Location text is HTML-encoded before being joined to the time with a line
                    ' break; a null time leaves the label unset even when a location exists.
                    lbl.Text = Server.HtmlEncode(CStr(rowView("DepartureLocation"))) & "<br />" & strDateTime
                Else
                    lbl.Text = strDateTime
                End If
            End If

            lbl = CType(objArgs.Item.FindControl("lblDestination"), System.Web.UI.WebControls.Label)
            If (Not IsDBNull(rowView("DestinationTime"))) Then
                recordDateTime = CType(rowView("DestinationTime"), Date)

                ' Same region layouts as for departure.
                Select Case intRegion
                    Case -1
                        strDateTime = Format(recordDateTime, "MM/dd/yyyy") & " " & Format(recordDateTime, "HH:mm:ss")
                    Case -2
                        strDateTime = Format(recordDateTime, "dd/MM/yyyy") & " " & Format(recordDateTime, "HH:mm:ss")
                    Case 1
                        strDateTime = Format(recordDateTime, "MM/dd/yyyy") & " " & Format(recordDateTime, "h:mm:ss tt")
                    Case 2
                        strDateTime = Format(recordDateTime, "dd/MM/yyyy") & " " & Format(recordDateTime, "h:mm:ss tt")
                    Case Else
                        strDateTime = Format(recordDateTime, "dd/MM/yyyy") & " " & Format(recordDateTime, "h:mm:ss tt")
                End Select


                If (Not IsDBNull(rowView("DestinationLocation"))) Then
                    lbl.Text = Server.HtmlEncode(CStr(rowView("DestinationLocation"))) & "<br />" & strDateTime
                Else
                    lbl.Text = strDateTime
                End If
            End If

            lbl = CType(objArgs.Item.FindControl("LoggedDate"), System.Web.UI.WebControls.Label)
            If (Not IsDBNull(rowView("DateEntered"))) Then
                recordDate = CType(rowView("DateEntered"), Date)

                ' Same region layouts, but the time goes on its own line.
                Select Case intRegion
                    Case -1
                        strEnterDate = Format(recordDate, "MM/dd/yyyy") & "<br />" & Format(recordDate, "HH:mm:ss")
                    Case -2
                        strEnterDate = Format(recordDate, "dd/MM/yyyy") & "<br />" & Format(recordDate, "HH:mm:ss")
                    Case 1
                        strEnterDate = Format(recordDate, "MM/dd/yyyy") & "<br />" & Format(recordDate, "h:mm:ss tt")
                    Case 2
                        strEnterDate = Format(recordDate, "dd/MM/yyyy") & "<br />" & Format(recordDate, "h:mm:ss tt")
                    Case Else
                        strEnterDate = Format(recordDate, "dd/MM/yyyy") & "<br />" & Format(recordDate, "h:mm:ss tt")
                End Select

                lbl.Text = strEnterDate
            End If

            lbl = CType(objArgs.Item.FindControl("DueDate"), System.Web.UI.WebControls.Label)
            ' Laid out like the logged date; strDueDate stays empty when the value is null.
            If (Not IsDBNull(rowView("DueDate"))) Then
                DueDateVal = CType(rowView("DueDate"), Date)

                Select Case intRegion
                    Case -1
                        strDueDate = Format(DueDateVal, "MM/dd/yyyy") & "<br />" & Format(DueDateVal, "HH:mm:ss")
                    Case -2
                        strDueDate = Format(DueDateVal, "dd/MM/yyyy") & "<br />" & Format(DueDateVal, "HH:mm:ss")
                    Case 1
                        strDueDate = Format(DueDateVal, "MM/dd/yyyy") & "<br />" & Format(DueDateVal, "h:mm:ss tt")
                    Case 2
                        strDueDate = Format(DueDateVal, "dd/MM/yyyy") & "<br />" & Format(DueDateVal, "h:mm:ss tt")
                    Case Else
                        strDueDate = Format(DueDateVal, "dd/MM/yyyy") & "<br />" & Format(DueDateVal, "h:mm:ss tt")
                End Select

                lbl.Text = strDueDate
            End If

            'check for action pending that is overdue
            If (Not IsDBNull(rowView("DueDate"))) AndAlso (DateDiff(DateInterval.Minute, Date.Now, DueDateVal) < 0) And (intData <> 1) And (intData <> 6) And (intData <> 7) And (intData <> 8) And (intData <> 9) Then
                ' A due time already passed, with a status other than 1, 6, 7, 8 or 9, gets a red
                ' Overdue line after the date; DateDiff in minutes turns negative once a minute
                ' boundary has passed since the due time.
                lbl.Text = strDueDate & "<br /><b><font color=" & Chr(34) & "#FF0000" & Chr(34) & ">Overdue</font></b>"
            Else
                ' This branch rewrites the label with the plain due text, so a null due date ends
                ' with an empty label.
                lbl.Text = strDueDate
            End If

        End If

    End Sub

End Class
