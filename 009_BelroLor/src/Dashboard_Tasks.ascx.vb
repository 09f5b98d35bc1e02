' Shows the signed-in user's tasks in a paged, sortable grid. Page_Load reads the user from
' session and clamps the page size. On the first request it takes the sort key from the query
' string and loads page 1. On postbacks UpdateDisplay rebuilds the page number from the page list
' and hidden fields, and the Next and Previous handlers step it. Show_Actions_By_Page runs the
' stored procedure, binds the grid, builds the sort links and writes the sort key, page and page
' count back to fields the next postback reads, since the integer fields start over on each
' request. CheckAction then decorates each bound row.
Imports AlreRen.belroLor.Library
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql


Partial Public Class Dashboard_Tasks
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Read when the control is constructed, so each request picks up the configured connection
    ''' string.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' Status filter passed to Show_Actions_By_Page; nothing in this class sets it to anything but
    ''' 0, which sends status list "100".
    ''' </summary>
    Dim intActionStatusID As Integer = 0
    ''' <summary>
    ''' Signed sort key: the magnitude picks the column and the sign picks the direction (positive
    ''' ascending code 0, otherwise 1).
    ''' </summary>
    Dim intOrderByID As Integer = 0
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step applied by UpdateDisplay: 0 on load, +1 from btnNext_Command, -1 from
    ''' btnPrev_Command.
    ''' </summary>
    Dim intDirection As Integer
    ''' <summary>
    ''' Copied into hdnPageMode on the first request because Show_Actions_By_Page reads the mode
    ''' from that hidden field, not from this field.
    ''' </summary>
    Dim intPageMode As Integer = 0
    Dim intReqUserID As Integer = 0
    Dim strReqUserEmail As String = String.Empty
    public oGlobalSettings As New GlobalSettings

    'Placeholder required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    public Property PageMode() As Integer
        Get
            return intPageMode
        End Get
        Set
            intPageMode = value
        End Set
    End Property

    public Property PageSize() As Integer
        Get
            return intPageSize
        End Get
        Set
            intPageSize = value
        End Set
    End Property

    'Required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        intRegion = oGlobalSettings.Region
        ' The session must hold a UserDetails under HD_USER; with no entry the cast yields Nothing
        ' and the member access throws.
        strReqUserEmail = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).Email
        intReqUserID = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID
        ' Page size ends up between 10 and 200: unset or non-positive becomes 10, so PageSize 500
        ' becomes 200 and 0 becomes 10.
        If intPageSize <= 0 Then intPageSize = 10
        If intPageSize < 1 Then intPageSize = 10
        If intPageSize > 200 Then intPageSize = 200
        intActionStatusID = 0
        ' The hidden field carries the sort key across postbacks; Show_Actions_By_Page writes the
        ' value it used back into it.
        intOrderByID = txtOrderByID.Value
        intDirection = 0
        If Not Page.IsPostBack Then
            ' Only a numeric sortbyid overrides the stored key, and only on the first request, so
            ' later postbacks keep the user's clicked sort.
            If IsNumeric(Request.QueryString("sortbyid")) Then
                intOrderByID = Request.QueryString("sortbyid")
                txtOrderByID.Value = intOrderByID
            End If
            ' Must be set before the query below, otherwise Show_Actions_By_Page would read an
            ' empty mode and show nothing.
            hdnPageMode.Value = intPageMode
            Me.Show_Actions_By_Page(intReqUserID, strReqUserEmail, intActionStatusID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        Else
            ' Postback events run after Load, so on a Next or Previous click this call runs first
            ' with step 0 and the button handler calls UpdateDisplay again with its step.
            UpdateDisplay()
        End If
        ' Binds the whole page, including the grid, which raises the row handler again for the
        ' current data source.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Recomputes the page to show from values the browser posted back, then requeries with the
    ''' current sort.
    ''' </summary>
    Public Function UpdateDisplay() As Boolean
        intOrderByID = txtOrderByID.Value
        intMaxPages = txtMaxPages.Value
        ' The page list posts the page that was displayed; a non-numeric value falls back to page
        ' 1.
        If IsNumeric(lstPageNum.Value) Then
            intPageNum = CInt(lstPageNum.Value)
        Else
            intPageNum = 1
        End If
        intPageNum = intPageNum + intDirection
        ' Clamped low first, then high. For page 3 of 3 with step +1: 4 becomes 3. With a page
        ' count of 0 the result is 0, because the upper clamp runs last.
        If intPageNum < 1 Then intPageNum = 1
        If intPageNum > intMaxPages Then intPageNum = intMaxPages
        strReqUserEmail = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).Email
        intReqUserID = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID
        Me.Show_Actions_By_Page(intReqUserID, strReqUserEmail, intActionStatusID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        Return True
    End Function

    ''' <summary>
    ''' Returns True on every path; the row count comes back through intTotalRecords by reference
    ''' and stays as passed in when the mode hides the data.
    ''' </summary>
    Public Function Show_Actions_By_Page(ByVal intReqUserID As Integer, ByVal strReqUserEmail As String, ByVal intActionStatusID As Integer,  _
                                         ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, _
                                         ByRef intTotalRecords As Integer) As Boolean

        Dim blnShow As Boolean = False
        Dim intSorts(10) As Integer
        Dim intCount As Integer
        Dim intVal As Integer = 0
        Dim ds As DataSet

        ' The mode comes from the hidden field set on the first request, so it survives postbacks.
        intPageMode = hdnPageMode.Value

        Select Case intPageMode
            ' Mode 1 needs a requester email, mode 2 always queries, and mode 3 needs a user ID
            ' and sends no email. Any other mode skips the query, leaving the row total as passed
            ' in, which is 0 from this class's callers.
            Case 1
                If strReqUserEmail <> "" Then
                    blnShow = True
                End If
            Case 2
                blnShow = True
            Case 3
                If intReqUserID > 0 Then
                    blnShow = True
                    ' Clearing the email here makes the branch below send DBNull, so mode 3
                    ' filters by user ID alone.
                    strReqUserEmail = ""
                End If
            Case Else
                blnShow = False
        End Select

        If blnShow = True Then

            dim objSql as new Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim dbCommand As System.Data.Common.DbCommand
            ds = new DataSet

            dbCommand = objSql.GetStoredProcCommand("sp_Get_Actions_By_Page")

            objSql.AddInParameter(dbCommand, "Keywords", SqlDbType.NVarChar, DBNull.Value)
            objSql.AddInParameter(dbCommand, "SearchUsing", SqlDbType.Int, DBNull.Value)
            strReqUserEmail = Replace(strReqUserEmail, "'", "''")
            If strReqUserEmail = "" Then
                objSql.AddInParameter(dbCommand, "ReqUserEmail", SqlDbType.NVarChar, DBNull.Value)
            Else
                objSql.AddInParameter(dbCommand, "ReqUserEmail", SqlDbType.NVarChar, strReqUserEmail)
            End If
            objSql.AddInParameter(dbCommand, "ReqQueueID", SqlDbType.Int, 0)
            objSql.AddInParameter(dbCommand, "ReqGroupID", SqlDbType.Int, 0)
            objSql.AddInParameter(dbCommand, "ReqUserID", SqlDbType.Int, intReqUserID)
            ' -1 maps to status list "101", any other nonzero ID is sent as itself, and 0 maps to
            ' "100".
            If intActionStatusID = -1 Then
                objSql.AddInParameter(dbCommand, "ReqStatusIDs", SqlDbType.VarChar, "101")
            ElseIf intActionStatusID <> 0 Then
                objSql.AddInParameter(dbCommand, "ReqStatusIDs", SqlDbType.VarChar, intActionStatusID.ToString)
            Else
                objSql.AddInParameter(dbCommand, "ReqStatusIDs", SqlDbType.VarChar, "100")
            End If
            ' For a key of -3, SortBy is 3 and SortOrder is 1; a key of 0 sends SortBy 0 with
            ' SortOrder 1.
            objSql.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
            If intOrderByID > 0 Then
                objSql.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 0)
            Else
                objSql.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 1)
            End If
            objSql.AddInParameter(dbCommand, "CurrentPage", SqlDbType.Int, intPageNum)
            objSql.AddInParameter(dbCommand, "PageSize", SqlDbType.Int, intPageSize)
            objSql.AddOutParameter(dbCommand, "TotalRecords", SqlDbType.Int, 4)
            ' The output parameter is only filled once the command has run, so the total must be
            ' read after ExecuteDataSet.
            ds = objSql.ExecuteDataSet(dbCommand)
            intTotalRecords = objSql.GetParameterValue(dbCommand, "TotalRecords")
            dgActions.DataSource = ds.Tables(0).DefaultView
            dgActions.DataBind()
            ds.Dispose()
            ds = Nothing
            objSql = Nothing
                    
            ' Builds the key each header link will post. The column currently sorted gets the
            ' negated current key and every other column gets its plain index. With key 3, Status
            ' links to -3, so a second click flips the direction. With key -3 it links back to 3.
            ' A key of 0 matches no column.
            For intCount = 1 To 10
                If intCount = Math.Abs(intOrderByID) Then
                    intVal = intOrderByID * -1
                Else
                    intVal = intCount
                End If
                intSorts(intCount) = intVal
            Next

            Dim oSL As New utils1

            ' Columns 3 to 7 use sort keys 1, 2, 3, 7 and 4, so the header position and the key
            ' differ for the last two columns.
            dgActions.Columns(3).HeaderText = oSL.ConvertQuotes("<a href='javascript:cmdSort(" & intSorts(1).ToString & ");' title='Click to sort'>Task ID</a>")
            dgActions.Columns(4).HeaderText = oSL.ConvertQuotes("<a href='javascript:cmdSort(" & intSorts(2).ToString & ");' title='Click to sort'>Task</a>")
            dgActions.Columns(5).HeaderText = oSL.ConvertQuotes("<a href='javascript:cmdSort(" & intSorts(3).ToString & ");' title='Click to sort'>Status</a>")
            dgActions.Columns(6).HeaderText = oSL.ConvertQuotes("<a href='javascript:cmdSort(" & intSorts(7).ToString & ");' title='Click to sort'>Assigned To</a>")
            dgActions.Columns(7).HeaderText = oSL.ConvertQuotes("<a href='javascript:cmdSort(" & intSorts(4).ToString & ");' title='Click to sort'>Due Date</a>")
        End If
        ' Stored for the next postback, which reads the key back in Page_Load and UpdateDisplay.
        txtOrderByID.Value = intOrderByID.ToString
        lblPageNum.Text = intPageNum.ToString
        ' Integer division would drop a partial page, so the quotient is taken as a Double and
        ' rounded up: 25 records at 10 per page give 2.5, which becomes 3 pages.
        intMaxPages = Math.Ceiling(CType(intTotalRecords / intPageSize, Double))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        ' Must run after intMaxPages is computed, since the page list is built from it.
        Call SetPaging()

        ' Written after SetPaging so the posted value matches the selected page on the next
        ' request.
        lstPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        ' Resets the client-side direction so a later postback does not step again.
        txtDir.Value = "0"

        ' Zero pages covers both an empty result and a mode that skipped the query.
        If intMaxPages = 0 Then
            ltSysMsg.Text = "<br />&nbsp;<b>No Records To Display</b>"
            tblPager.Visible = False
            dgActions.Visible = False
        End If

        dgActions.DataBind()

        Return True
    End Function

    ''' <summary>
    ''' Rebuilds the page dropdown from 1 to intMaxPages and selects intPageNum. Item N sits at
    ''' index N-1, which the selection relies on. With no pages it still offers a single "1" so the
    ''' list is never empty.
    ''' </summary>
    Sub SetPaging()

        Dim intCount As Integer

        lstPageNum.Items.Clear()

        If intMaxPages > 0 Then
            For intCount = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(intCount, intCount))
                If intPageNum = intCount Then
                    lstPageNum.Items(intCount - 1).Selected = True
                End If
            Next
        Else
            lstPageNum.Items.Add(New ListItem(1, 1))
        End If
    End Sub

    ''' <summary>
    ''' Runs per grid row as data is bound; header, footer and other item types are skipped because
    ''' they carry no DataRowView.
    ''' </summary>
    Sub CheckAction(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim oRow As DataRowView = objArgs.Item.DataItem

            Dim strDateDueFormat As String
            Dim dtDateDue As Date
            Dim strSubject As String = String.Empty
            Dim strRequestor As String = String.Empty
            Dim strStatus As String = String.Empty
            Dim strTip As String = String.Empty
            Dim strDueDateTime As String = String.Empty
            Dim intRecordID As Integer = 0
            Dim intRecordTypeID As Integer = 0
            Dim intTaskID As Integer = 0

            intRecordID = 0
            intRecordTypeID = 0
            intTaskID = 0

            strSubject = ""
            strRequestor = ""
            strStatus = ""
            strDueDateTime = ""

            ' Each column is read only when not DBNull, so missing values leave the empty
            ' defaults. A missing first name with a last name present gives a leading space in the
            ' requester.
            If Not IsDBNull(oRow("RecordSubject")) Then strSubject = CStr(oRow("RecordSubject"))
            If Not IsDBNull(oRow("CFN")) Then strRequestor = CStr(oRow("CFN"))
            If Not IsDBNull(oRow("CLN")) Then strRequestor = strRequestor & " " & CStr(oRow("CLN"))
            If Not IsDBNull(oRow("RecordStatus")) Then strStatus = CStr(oRow("RecordStatus"))
            If Not IsDBNull(oRow("RecordDueDate")) Then
                dtDateDue = CType(oRow("RecordDueDate"), Date)
                ' -1 gives month-first 24-hour, -2 day-first 24-hour, 1 month-first 12-hour with
                ' AM/PM, and 2 or any other region day-first 12-hour.
                Select Case intRegion
                    Case -1
                        strDueDateTime = Format(dtDateDue, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strDueDateTime = Format(dtDateDue, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strDueDateTime = Format(dtDateDue, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strDueDateTime = Format(dtDateDue, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strDueDateTime = Format(dtDateDue, "dd/MM/yyyy h:mm:ss tt")
                End Select
            End If
            If Not IsDBNull(oRow("RecordID")) Then intRecordID = CInt(oRow("RecordID"))
            If Not IsDBNull(oRow("RecordTypeID")) Then intRecordTypeID = CInt(oRow("RecordTypeID"))
            If Not IsDBNull(oRow("TaskID")) Then intTaskID = CInt(oRow("TaskID"))
            ' IDs go to the client script as quoted strings; missing IDs are sent as 0.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & intRecordID.ToString & "', '" & intRecordTypeID.ToString & "', '" & intTaskID.ToString & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & intRecordID.ToString & "', '" & intRecordTypeID.ToString & "', '" & intTaskID.ToString & "');"
            ' The datedue label is only filled when ActionDueDate has a value, otherwise it keeps
            ' its markup text. The tooltip below uses RecordDueDate instead.
            With CType(objArgs.Item.FindControl("datedue"), Label)
                If Not IsDBNull(oRow("ActionDueDate")) Then
                    dtDateDue = CType(oRow("ActionDueDate"), Date)
                    Select Case intRegion
                        Case -1
                            strDateDueFormat = Format(dtDateDue, "MM/dd/yyyy HH:mm:ss")
                        Case -2
                            strDateDueFormat = Format(dtDateDue, "dd/MM/yyyy HH:mm:ss")
                        Case 1
                            strDateDueFormat = Format(dtDateDue, "MM/dd/yyyy h:mm:ss tt")
                        Case 2
                            strDateDueFormat = Format(dtDateDue, "dd/MM/yyyy h:mm:ss tt")
                        Case Else
                            strDateDueFormat = Format(dtDateDue, "dd/MM/yyyy h:mm:ss tt")
                    End Select
                    .Text = strDateDueFormat
                End If
            End With

            ' Only record types 1, 4 and 8 get a tooltip, icon and click action on imgGotoRecord.
            ' They differ only in the icon and the system label in the title. Other types leave
            ' the image as declared.
            Select Case intRecordTypeID
                Case 1
                    ' User text goes through FormatTipText because it is inserted into HTML inside
                    ' a single-quoted script string. The due date is built from a fixed format and
                    ' is inserted as is.
                    strTip = "Tip('<table border=0 cellpadding=2 cellspacing=0><tr><td align=left valign=top nowrap=nowrap>Subject: </td><td align=left valign=top nowrap=nowrap>" & FormatTipText(strSubject) & "</td></tr><tr><td align=left valign=top nowrap=nowrap>Requestor: </td><td align=left valign=top nowrap=nowrap>" & FormatTipText(strRequestor) & "</td></tr><tr><td align=left valign=top nowrap=nowrap>Status: </td><td align=left valign=top nowrap=nowrap>" & FormatTipText(strStatus) & "</td></tr><tr><td align=left valign=top nowrap=nowrap>Due Date: </td><td align=left valign=top nowrap=nowrap>" & strDueDateTime & "</td></tr></table>', TITLE, 'Goto " & oGlobalSettings.SysLabels("SysLabel2") & " " & intRecordID.ToString & "');"
                    With CType(objArgs.Item.FindControl("imgGotoRecord"), Image)
                        .ImageUrl = "../images/gotocall.png"
                        .Attributes("onmouseover") = strTip
                        .Attributes("onmouseout") = "UnTip();"
                        .Attributes("onclick") = "UnTip();cmdGotoTaskParentRecord('" & intRecordID.ToString & "', '" & intRecordTypeID.ToString & "');"
                    End With
                Case 4
                    strTip = "Tip('<table border=0 cellpadding=2 cellspacing=0><tr><td align=left valign=top nowrap=nowrap>Subject: </td><td align=left valign=top nowrap=nowrap>" & FormatTipText(strSubject) & "</td></tr><tr><td align=left valign=top nowrap=nowrap>Requestor: </td><td align=left valign=top nowrap=nowrap>" & FormatTipText(strRequestor) & "</td></tr><tr><td align=left valign=top nowrap=nowrap>Status: </td><td align=left valign=top nowrap=nowrap>" & FormatTipText(strStatus) & "</td></tr><tr><td align=left valign=top nowrap=nowrap>Due Date: </td><td align=left valign=top nowrap=nowrap>" & strDueDateTime & "</td></tr></table>', TITLE, 'Goto " & oGlobalSettings.SysLabels("SysLabel34") & " " & intRecordID.ToString & "');"
                    With CType(objArgs.Item.FindControl("imgGotoRecord"), Image)
                        .ImageUrl = "../images/gotoproblem.png"
                        .Attributes("onmouseover") = strTip
                        .Attributes("onmouseout") = "UnTip();"
                        .Attributes("onclick") = "UnTip();cmdGotoTaskParentRecord('" & intRecordID.ToString & "', '" & intRecordTypeID.ToString & "');"
                    End With
                Case 8
                    strTip = "Tip('<table border=0 cellpadding=2 cellspacing=0><tr><td align=left valign=top nowrap=nowrap>Subject: </td><td align=left valign=top nowrap=nowrap>" & FormatTipText(strSubject) & "</td></tr><tr><td align=left valign=top nowrap=nowrap>Requestor: </td><td align=left valign=top nowrap=nowrap>" & FormatTipText(strRequestor) & "</td></tr><tr><td align=left valign=top nowrap=nowrap>Status: </td><td align=left valign=top nowrap=nowrap>" & FormatTipText(strStatus) & "</td></tr><tr><td align=left valign=top nowrap=nowrap>Due Date: </td><td align=left valign=top nowrap=nowrap>" & strDueDateTime & "</td></tr></table>', TITLE, 'Goto " & oGlobalSettings.SysLabels("SysLabel42") & " " & intRecordID.ToString & "');"
                    With CType(objArgs.Item.FindControl("imgGotoRecord"), Image)
                        .ImageUrl = "../images/gotoRFC.png"
                        .Attributes("onmouseover") = strTip
                        .Attributes("onmouseout") = "UnTip();"
                        .Attributes("onclick") = "UnTip();cmdGotoTaskParentRecord('" & intRecordID.ToString & "', '" & intRecordTypeID.ToString & "');"
                    End With
            End Select

            With CType(objArgs.Item.FindControl("imgEmailUpdate"), Image)
                ' The icon stays visible only when NumEmails is present and nonzero; otherwise it
                ' is hidden.
                If Not IsDBNull(oRow("NumEmails")) Then
                    If CInt(oRow("NumEmails")) <> 0 Then
                        .ImageUrl = "../images/email2.png"
                        .AlternateText = "Email Update"
                        .ToolTip = "Email Update"
                    Else
                        .Visible = False
                    End If
                Else
                    .Visible = False
                End If
            End With

            With CType(objArgs.Item.FindControl("imgAttachment"), Image)
                ' Same rule as the email icon, driven by NumAtt.
                If Not IsDBNull(oRow("NumAtt")) Then
                    If CInt(oRow("NumAtt")) <> 0 Then
                        .ImageUrl = "../images/attachments.png"
                        .AlternateText = "Attachments"
                        .ToolTip = "Attachments"
                    Else
                        .Visible = False
                    End If
                Else
                    .Visible = False
                End If
            End With

        End If

    End Sub

    ''' <summary>
    ''' HTML-encodes first so markup in the value shows as text in the tooltip, then script-encodes
    ''' so quotes and backslashes cannot end the Tip('...') literal.
    ''' </summary>
    Private Function FormatTipText(ByVal strValue As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.HtmlEncode(strValue))
    End Function

    ''' <summary>
    ''' Runs after Page_Load has already refreshed the grid with step 0; it queries again one page
    ''' forward, with the result clamped to the last page.
    ''' </summary>
    Public Sub btnNext_Command(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        intDirection = 1
        Call UpdateDisplay()
    End Sub

    ''' <summary>
    ''' Same as Next with step -1; the clamp keeps the result at 1 or above.
    ''' </summary>
    Public Sub btnPrev_Command(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        intDirection = -1
        Call UpdateDisplay()
    End Sub

    ''' <summary>
    ''' Finds the control that caused the postback, or returns Nothing if none can be identified.
    ''' </summary>
    Public Function GetPostBackControl() As Control
        Dim postbackControlName As String = String.Empty
        ' Script-driven postbacks fill __EVENTTARGET; buttons leave it empty and instead submit
        ' their own name as a form key.
        postbackControlName = Page.Request.Params.Get("__EVENTTARGET")

        ' In VB a Nothing string compares equal to String.Empty, so a missing target takes the
        ' Else branch.
        If postbackControlName IsNot Nothing And postbackControlName <> String.Empty Then
            Return Page.FindControl(postbackControlName)
        Else
            Dim foundControl As System.Web.UI.Control = Nothing
            Dim ctrlStr As String = String.Empty
            Dim ctl As System.Web.UI.Control = Nothing

            ' if __EVENTTARGET is null, the control is a button type and we need to iterate over the form collection to find it
            ' ctrlStr will contain something like ctl00$ContentPlaceHolder1$myLinkButton
            For Each ctrlStr In Page.Request.Form
                ' handle ImageButton they having an additional "quasi-property" in their Id which identifies ImageButton similar to coordinates
                If ctrlStr.EndsWith(".x") Or ctrlStr.EndsWith(".y") Then
                    ' An ImageButton posts its name with ".x" and ".y" suffixes for the click
                    ' position; stripping two characters recovers the control name.
                    ctrlStr = ctrlStr.Substring(0, ctrlStr.Length - 2)
                End If

                foundControl = Page.FindControl(ctrlStr)
                ' Only Buttons can cause Postback.
                If TypeOf foundControl Is Button Or TypeOf foundControl Is ImageButton Then
                    ctl = foundControl
                    Exit For
                End If
            Next

            Return ctl
        End If
    End Function
End Class
