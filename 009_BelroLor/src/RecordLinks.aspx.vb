' Lists, adds and removes two-way links between one record (call, problem or change request, type
' IDs 1, 4 and 8) and other records. Page_Load takes the record from the query string on first
' load, or from hidden fields on postback. It checks whether the record is archived, then calls
' Show_RecordLinks_By_Page, which runs a paged stored procedure and binds dgLinks; CheckLink then
' formats each bound row. Paging and sort state survive postbacks in hidden inputs (txtPageNum,
' txtMaxPages, txtDir, txtOrderByID). The add and remove handlers always write both directions of
' a pair, so each link is two mirrored rows, and both handlers Server.Transfer back to this page.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports AlreRen.belroLor.Library

Partial Public Class RecordLinks
    Inherits System.Web.UI.Page

#Region "Declarations"

    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Set in Page_Load and used by every database call on the page; the click and command handlers
    ''' depend on it because ASP.NET raises Load before control events.
    ''' </summary>
    Dim strConnect As String = String.Empty

    ''' <summary>
    ''' Chooses the date layout in CheckLink: -1 and -2 give 24-hour times, 1 and 2 give 12-hour
    ''' times with AM/PM, and -1 and 1 put the month first.
    ''' </summary>
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' Stored on each new link row and used as the exponent of the SysReplication bit in
    ''' btnAdd_Click.
    ''' </summary>
    Dim intSiteID As Integer = 0

    ''' <summary>
    ''' On postback this holds the page count from the previous render and is used to clamp the page
    ''' number; it is recomputed after the query.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer = 0
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page offset read from txtDir, for example +1 or -1; it is added once to the page number and
    ''' then written back as "0".
    ''' </summary>
    Dim intDirection As Integer = 0

    Dim strMessage As String = String.Empty
    ''' <summary>
    ''' Set in Page_Load when the record's status ID is 9; it hides the add header and delete
    ''' buttons and blocks writes in both handlers.
    ''' </summary>
    Dim blnArchived As Boolean = False

    Dim oSecurityCheck As New SecurityCheck()
    Public oGlobalSettings As New GlobalSettings

#End Region

#Region "Page_Load"

    ''' <summary>
    ''' Works out the record, sort and page; sets blnArchived; runs the paged query only for a real
    ''' record; then writes the page count and current state back to labels and hidden fields for
    ''' the next postback.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intOrderByID As Integer = 0

        strConnect = oGlobalSettings.ConnectionString
        intRegion = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' A failed check redirects to the denied page; Response.Redirect ends the response here,
        ' so nothing below runs.
        If Not oSecurityCheck.RunCheck() Then
            Response.Redirect("denied.aspx")
        Else
            Dim intUserID As Integer = oSecurityCheck.UserID
        End If

        intPageSize = 10 ' default
        ' The default of 10 is replaced by the setting, which is then clamped to 1..200; for
        ' example, a setting of 0 becomes 10 and 500 becomes 200.
        intPageSize = oGlobalSettings.PageSize
        If intPageSize < 1 Then intPageSize = 10
        If intPageSize > 200 Then intPageSize = 200

        ' The sign of the order value carries the direction and its magnitude the sort column; see
        ' Show_RecordLinks_By_Page.
        intOrderByID = 1
        intDirection = 0

        If Not Page.IsPostBack Then
            'First time loading this form
            If IsNumeric(Request.QueryString("recordid")) Then
                intRecordID = CInt(Request.QueryString("recordid"))
            Else
                intRecordID = 0
            End If

            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            Else
                intRecordTypeID = 0
            End If

            If IsNumeric(Request.QueryString("orderbyid")) Then intOrderByID = CInt(Request.QueryString("orderbyid"))

            txtRecordID.Value = intRecordID.ToString
            txtRecordTypeID.Value = intRecordTypeID.ToString

            Dim oSystemWebTools As New SystemWebTools
            oSystemWebTools.ConnectionString = strConnect

            ' Fills the link-type list with the same three types that RecordExists can check.
            oSystemWebTools.Set_HTMLListBox(lstRecordType, "SELECT RecordTypeID, RecordType FROM tbl_RecordTypes WHERE RecordTypeID IN (1, 4, 8) ORDER BY RecordType", "RecordTypeID", "RecordType", False, 1)

            oSystemWebTools = Nothing
        Else
            'Every other time loading
            intOrderByID = CInt(txtOrderByID.Value)
            ' The previous render's page count is needed to clamp the stepped page below; for
            ' example, page 3 plus direction +1 with 3 pages stays at 3.
            intMaxPages = CInt(txtMaxPages.Value)

            If IsNumeric(txtRecordID.Value) Then
                intRecordID = CInt(txtRecordID.Value)
            Else
                intRecordID = 0
            End If

            If IsNumeric(txtRecordTypeID.Value) Then
                intRecordTypeID = CInt(txtRecordTypeID.Value)
            Else
                intRecordTypeID = 0
            End If

            If IsNumeric(txtPageNum.Value) Then
                intPageNum = CInt(txtPageNum.Value)
            Else
                intPageNum = 1
            End If

            If IsNumeric(txtDir.Value) Then intDirection = CInt(txtDir.Value)

            'Adjust page number up or down
            intPageNum = intPageNum + intDirection

            ' The lower clamp runs last. If the previous render had 0 pages, the page number ends
            ' at 1.
            If intPageNum > intMaxPages Then intPageNum = intMaxPages
            If intPageNum < 1 Then intPageNum = 1
        End If

        'check if record is archived, if so do not display add button and delete icon
        Select Case intRecordTypeID
            ' For each type, status ID 9 marks the record archived and hides tblLinksHeader; a
            ' record that cannot be loaded stays unarchived.
            Case 1 'CALL
                Dim oCall As New CallDetails()
                oCall.ConnectionString = oGlobalSettings.ConnectionString
                oCall.CallID = intRecordID
                If oCall.GetCallDetails() Then
                    If oCall.CallStatusID = 9 Then
                        blnArchived = True
                        Me.tblLinksHeader.Visible = False
                    End If
                End If
                oCall = Nothing
            Case 4 'PROBLEM
                Dim oProblem As New ProblemDetails()
                oProblem.ConnectionString = oGlobalSettings.ConnectionString
                oProblem.ProblemID = intRecordID
                If oProblem.GetProblemDetails() Then
                    If oProblem.ProblemStatusID = 9 Then
                        blnArchived = True
                        Me.tblLinksHeader.Visible = False
                    End If
                End If
                oProblem = Nothing
            Case 8 'CHANGE
                Dim oCR As New ChangeRequestDetails()
                oCR.ConnectionString = oGlobalSettings.ConnectionString
                oCR.ChangeRequestID = intRecordID
                If oCR.GetChangeRequestDetails() Then
                    If oCR.ChangeRequestStatusID = 9 Then
                        blnArchived = True
                        Me.tblLinksHeader.Visible = False
                    End If
                End If
                oCR = Nothing
            ' Any other type leaves blnArchived False.
            Case Else
        End Select

        ' Written back so the next postback keeps the current sort.
        txtOrderByID.Value = intOrderByID.ToString

        ' With no valid record, intTotalRecords stays 0, so the page count is 0 and the grid is
        ' not bound.
        If (intRecordID > 0) And (intRecordTypeID <> 0) Then
            Show_RecordLinks_By_Page(intRecordID, intRecordTypeID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
        End If

        ' display paging information and links
        lblPageNum.Text = intPageNum.ToString
        ' VB "/" divides as floating point, so 23 records at 10 per page gives 2.3, rounded up to
        ' 3 pages; 0 records gives 0 pages.
        intMaxPages = CInt(Math.Ceiling((intTotalRecords) / (intPageSize)))
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        txtPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        ' Cleared so a later postback with no paging click does not step the page again.
        txtDir.Value = "0"

        Page.DataBind()
    End Sub

#End Region

#Region "Show_RecordLinks_By_Page"

    ''' <summary>
    ''' Runs sp_Get_RecordLinks_By_Page for one page of links, binds the first result table to
    ''' dgLinks and returns the total row count through the ByRef intTotalRecords.
    ''' </summary>
    Function Show_RecordLinks_By_Page(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        ' Stored the Sort By IDs to assign the values back to the Order By Links
        Dim intSortArray(10) As Integer

        'Declaration
        Dim intCount As Integer = 0
        Dim intSortBy As Integer = 0
        Dim intSortOrder As Integer = 0

        Dim msdatabase As New SqlDatabase(strConnect)
        Dim objCommand As System.Data.Common.DbCommand

        objCommand = msdatabase.GetStoredProcCommand("sp_Get_RecordLinks_By_Page")

        msdatabase.AddInParameter(objCommand, "RecordID", SqlDbType.Int, intRecordID)
        msdatabase.AddInParameter(objCommand, "RecordTypeID", SqlDbType.Int, intRecordTypeID)
        ' The stored procedure receives the column number without its sign, and the sign becomes
        ' SortOrder; for example, -3 sends SortBy 3 and SortOrder 0, while 3 sends SortBy 3 and
        ' SortOrder 1.
        msdatabase.AddInParameter(objCommand, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            intSortOrder = 1
            msdatabase.AddInParameter(objCommand, "SortOrder", SqlDbType.Int, intSortOrder)
        Else
            intSortOrder = 0
            msdatabase.AddInParameter(objCommand, "SortOrder", SqlDbType.Int, intSortOrder)
        End If
        msdatabase.AddInParameter(objCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        msdatabase.AddInParameter(objCommand, "PageSize", SqlDbType.Int, intPageSize)

        ' 4 bytes is the size of the SQL int output.
        msdatabase.AddOutParameter(objCommand, "TotalRecords", SqlDbType.Int, 4)
        Dim ds As DataSet = msdatabase.ExecuteDataSet(objCommand)

        ' The output value is only read after ExecuteDataSet has run the command, when it becomes
        ' available.
        intTotalRecords = CInt(msdatabase.GetParameterValue(objCommand, "TotalRecords"))

        dgLinks.DataSource = ds.Tables(0).DefaultView

        dgLinks.DataBind()

        ds.Dispose()
        ds = Nothing

        objCommand.Dispose()
        objCommand = Nothing

        msdatabase = Nothing

        For intCount = 1 To 10
            If intCount = Math.Abs(intOrderByID) Then
                intSortBy = intOrderByID * -1
            Else
                intSortBy = intCount
            End If
            intSortArray(intCount) = intSortBy
        Next

        Return True
    End Function

#End Region

#Region "dgLinks_CheckLink"

    ''' <summary>
    ''' Formats each data row of dgLinks; header, footer and pager rows fail the item-type test and
    ''' are left untouched.
    ''' </summary>
    Public Sub CheckLink(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        If (objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim drvData As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            Dim intRecordLinkID As Integer = 0
            Dim intRecordLinkTypeID As Integer = 0

            Dim dteDate As DateTime
            Dim strDate As String = String.Empty

            Dim dtDueDate As DateTime
            Dim strDueDate As String = String.Empty

            intRecordLinkID = 0
            intRecordLinkTypeID = 0

            ' A null id or type becomes 0 rather than throwing.
            If Not IsDBNull(drvData.Item("RecordLinkID")) Then intRecordLinkID = CInt(drvData.Item("RecordLinkID"))
            If Not IsDBNull(drvData.Item("RecordLinkTypeID")) Then intRecordLinkTypeID = CInt(drvData.Item("RecordLinkTypeID"))

            ' Passes the row element and the linked record's id and type to client-side click
            ' handlers.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, " & intRecordLinkID.ToString & ", " & intRecordLinkTypeID.ToString & ");"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, " & intRecordLinkID.ToString & ", " & intRecordLinkTypeID.ToString & ");"

            Dim RecordLinkTypeID As HtmlControls.HtmlInputHidden = CType(objArgs.Item.FindControl("hdnRecordLinkTypeID"), HtmlControls.HtmlInputHidden)
            ' The type is kept in a hidden input so dgLinks_ItemCommand can read it on postback,
            ' because that handler finds the id in the first cell but the type only here.
            If Not IsDBNull(drvData.Item("RecordLinkTypeID")) Then RecordLinkTypeID.Value = CInt(drvData.Item("RecordLinkTypeID")).ToString

            Dim lblTemp As Label = CType(objArgs.Item.FindControl("loggeddate"), Label)
            If Not IsDBNull(drvData.Item("DateEntered")) Then
                dteDate = CDate(drvData.Item("DateEntered"))
                ' Any region outside -2..2 falls back to day-first 12-hour; for example, 14:05:09
                ' shows as 14:05:09 for -1 and -2 but as 2:05:09 PM for the others.
                Select Case intRegion
                    Case -1 'United States
                        strDate = Format(dteDate, "MM/dd/yyyy HH:mm:ss")
                    Case -2 'Rest of the World and South America
                        strDate = Format(dteDate, "dd/MM/yyyy HH:mm:ss")
                    Case 1 'United States
                        strDate = Format(dteDate, "MM/dd/yyyy h:mm:ss tt")
                    Case 2 'Rest of the World and South America
                        strDate = Format(dteDate, "dd/MM/yyyy h:mm:ss tt")
                    Case Else 'Rest of the World and South America
                        strDate = Format(dteDate, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblTemp.Text = strDate
            End If

            lblTemp = CType(objArgs.Item.FindControl("duedate"), Label)
            If Not IsDBNull(drvData.Item("DueDate")) Then
                dtDueDate = CDate(drvData.Item("DueDate"))
                Select Case intRegion
                    Case -1 'United States
                        strDueDate = Format(dtDueDate, "MM/dd/yyyy HH:mm:ss")
                    Case -2 'Rest of the World and South America
                        strDueDate = Format(dtDueDate, "dd/MM/yyyy HH:mm:ss")
                    Case 1 'United States
                        strDueDate = Format(dtDueDate, "MM/dd/yyyy h:mm:ss tt")
                    Case 2 'Rest of the World and South America
                        strDueDate = Format(dtDueDate, "dd/MM/yyyy h:mm:ss tt")
                    Case Else 'Rest of the World and South America
                        strDueDate = Format(dtDueDate, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblTemp.Text = strDueDate
            End If

            ' Assumes the delete button is the first control in the seventh cell, so reordering
            ' the grid columns in the markup breaks this cast.
            Dim aButton As Button = CType(objArgs.Item.Cells(6).Controls(0), Button)
            ' Returning the client function's result lets it cancel the postback.
            aButton.Attributes("onclick") = "return isNotReadonly();"
            aButton.Visible = Not blnArchived
        End If
    End Sub

#End Region

#Region "btnAdd_Click"

    ''' <summary>
    ''' Links the current record (from hidden fields) to the record typed in txtRecordNumber with
    ''' the type chosen in lstRecordType. Nothing is written unless both ids are numeric, the two
    ''' records differ, both exist and the current record is not archived.
    ''' </summary>
    Public Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Dim strSQL As String = String.Empty
        Dim intSystemReplication As Integer = 0

        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intRecordLinkID As Integer = 0
        Dim intRecordLinkTypeID As Integer = 0

        '2 ^ n
        intSystemReplication = CInt(2 ^ intSiteID)

        If IsNumeric(txtRecordID.Value) And IsNumeric(txtRecordTypeID.Value) Then
            intRecordID = CType(txtRecordID.Value, Integer)
            intRecordTypeID = CType(txtRecordTypeID.Value, Integer)

            If IsNumeric(lstRecordType.Value) And IsNumeric(txtRecordNumber.Value) Then
                intRecordLinkID = CType(txtRecordNumber.Value, Integer)
                intRecordLinkTypeID = CType(lstRecordType.Value, Integer)

                ' Only an identical id and type is rejected, so the same number with a different
                ' type can still be linked.
                If Not ((intRecordID = intRecordLinkID) And (intRecordTypeID = intRecordLinkTypeID)) Then
                    ' Both records must exist. blnValid stays False for any type other than 1, 4
                    ' or 8, so nothing is written.
                    Dim blnValid As Boolean = RecordExists(intRecordID, intRecordTypeID) AndAlso RecordExists(intRecordLinkID, intRecordLinkTypeID)

                    ' blnArchived is already set because Page_Load runs before this click event.
                    If blnValid And Not blnArchived Then
                        Dim objData As New SqlDatabase(strConnect)

                        'Remove the Cross Link if exists
                        strSQL = "DELETE FROM tbl_RecordLinks WHERE RecordID = " & intRecordID.ToString & " AND RecordTypeID = " & intRecordTypeID.ToString & " AND RecordLinkID = " & intRecordLinkID.ToString & " AND RecordLinkTypeID = " & intRecordLinkTypeID.ToString
                        ' Deleting both directions first makes adding idempotent: re-adding an
                        ' existing link still leaves exactly one row each way.
                        objData.ExecuteNonQuery(CommandType.Text, strSQL)

                        strSQL = "DELETE FROM tbl_RecordLinks WHERE RecordID = " & intRecordLinkID.ToString & " AND RecordTypeID = " & intRecordLinkTypeID.ToString & " AND RecordLinkID = " & intRecordID.ToString & " AND RecordLinkTypeID = " & intRecordTypeID.ToString
                        objData.ExecuteNonQuery(CommandType.Text, strSQL)

                        strSQL = "INSERT INTO tbl_RecordLinks (RecordID, RecordTypeID, RecordLinkID, RecordLinkTypeID, SiteID, SysReplication) VALUES (" & intRecordID.ToString & ", " & intRecordTypeID.ToString & ", " & intRecordLinkID.ToString & ", " & intRecordLinkTypeID.ToString & ", " & intSiteID.ToString & ", " & intSystemReplication.ToString & ")"
                        objData.ExecuteNonQuery(CommandType.Text, strSQL)

                        strSQL = "INSERT INTO tbl_RecordLinks (RecordID, RecordTypeID, RecordLinkID, RecordLinkTypeID, SiteID, SysReplication) VALUES (" & intRecordLinkID.ToString & ", " & intRecordLinkTypeID.ToString & ", " & intRecordID.ToString & ", " & intRecordTypeID.ToString & ", " & intSiteID.ToString & ", " & intSystemReplication.ToString & ")"
                        objData.ExecuteNonQuery(CommandType.Text, strSQL)

                        objData = Nothing
                    End If
                End If
            End If
        End If

        ' Reloads the page for the current record whether or not anything was written; if the
        ' hidden fields were invalid, both ids are 0.
        Server.Transfer("RecordLinks.aspx?recordid=" + intRecordID.ToString + "&recordtypeid=" + intRecordTypeID.ToString)
    End Sub

    ''' <summary>
    ''' Returns what the matching Get...Details call reports for the id; any type other than 1, 4 or
    ''' 8 gives False.
    ''' </summary>
    Private Function RecordExists(ByVal intID As Integer, ByVal intTypeID As Integer) As Boolean
        Dim blnFound As Boolean = False
        Select Case intTypeID
            Case 1 'CALL
                Dim oCall As New CallDetails()
                oCall.ConnectionString = strConnect
                oCall.CallID = intID
                blnFound = oCall.GetCallDetails()
                oCall = Nothing
            Case 4 'PROBLEM
                Dim oProblem As New ProblemDetails()
                oProblem.ConnectionString = strConnect
                oProblem.ProblemID = intID
                blnFound = oProblem.GetProblemDetails()
                oProblem = Nothing
            Case 8 'CHANGE
                Dim oCR As New ChangeRequestDetails()
                oCR.ConnectionString = strConnect
                oCR.ChangeRequestID = intID
                blnFound = oCR.GetChangeRequestDetails()
                oCR = Nothing
            Case Else
        End Select
        Return blnFound
    End Function

#End Region

#Region "dgLinks_ItemCommand"

    ''' <summary>
    ''' Handles only the RemoveLink command, deleting both mirrored rows of the clicked link unless
    ''' the current record is archived.
    ''' </summary>
    Private Sub dgLinks_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgLinks.ItemCommand
        Dim strSQL As String = String.Empty

        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intRecordLinkID As Integer = 0
        Dim intRecordLinkTypeID As Integer = 0

        ' Delete Call/Problem/Change/Requirement Link
        If e.CommandName = "RemoveLink" Then

            If IsNumeric(txtRecordID.Value) Then
                intRecordID = CInt(txtRecordID.Value)
            End If

            If IsNumeric(txtRecordTypeID.Value) Then
                intRecordTypeID = CInt(txtRecordTypeID.Value)
            End If

            If (intRecordID > 0 And intRecordTypeID > 0) Then

                ' The linked record's id is read from the text of the first grid cell, so that
                ' column must stay first and hold only the number.
                If IsNumeric(e.Item.Cells(0).Text) Then
                    intRecordLinkID = CInt(e.Item.Cells(0).Text)

                    ' This is the hidden input that CheckLink filled when the row was bound.
                    Dim RecordLinkTypeID As HtmlControls.HtmlInputHidden = CType(e.Item.FindControl("hdnRecordLinkTypeID"), HtmlControls.HtmlInputHidden)
                    If IsNumeric(RecordLinkTypeID.Value) Then
                        intRecordLinkTypeID = CInt(RecordLinkTypeID.Value)
                    End If

                    If (intRecordLinkID > 0 And intRecordLinkTypeID > 0) And Not blnArchived Then
                        ' Remove the Link

                        Dim db As New SqlDatabase(strConnect)

                        strSQL = "DELETE FROM tbl_RecordLinks WHERE RecordID = " & intRecordID.ToString & " AND RecordTypeID = " & intRecordTypeID.ToString & " AND RecordLinkID = " & intRecordLinkID.ToString & " AND RecordLinkTypeID = " & intRecordLinkTypeID.ToString
                        db.ExecuteNonQuery(CommandType.Text, strSQL)

                        ' The reverse row must also go; otherwise the link would still show on the
                        ' other record's page.
                        strSQL = "DELETE FROM tbl_RecordLinks WHERE RecordID = " & intRecordLinkID.ToString & " AND RecordTypeID = " & intRecordLinkTypeID.ToString & " AND RecordLinkID = " & intRecordID.ToString & " AND RecordLinkTypeID = " & intRecordTypeID.ToString
                        db.ExecuteNonQuery(CommandType.Text, strSQL)

                        db = Nothing

                    End If
                End If
            End If

            ' Reloads the page even when a check failed and nothing was deleted.
            Server.Transfer("RecordLinks.aspx?recordid=" + intRecordID.ToString + "&recordtypeid=" + intRecordTypeID.ToString)
        Else
            ' Other grid commands are ignored without reloading.
            Exit Sub
        End If
    End Sub

#End Region

End Class
