' Shows a paged, sortable list of addresses for one parent record, lets the user delete the
' checked rows, and hides the fields of private rows from users who may not see them. Page_Load
' checks security, takes the parent, sort and page from the query string on the first request or
' from hidden fields on a postback, and then calls Show_Addresses_ByPage. That call binds
' gvAddresses, which fires Bound_Addresses for each row; that handler uses DetermineParentGroupID
' to decide what to mask. The hidden fields carry sort, page count, direction and the delete flag
' from one request to the next, and Page_Load rewrites them at its end.
Imports System
Imports System.Configuration
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI.WebControls.Expressions
Imports System.Data
Imports System.Data.Common
Imports AlreRen.belroLor.Library


Public Class MoreAddresses
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' ASP.NET builds a new page instance for each request, so these fields start over every time
    ''' and only the hidden fields and controls carry values across postbacks.
    ''' </summary>
    Dim oGlobalSettings As New GlobalSettings
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String
    ''' <summary>
    ''' On a postback this holds the previous request's page count, read back from hdnMaxPages, to
    ''' clamp the requested page before Page_Load recomputes it from intTotalRecords.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intCRMPageSize As Integer = oGlobalSettings.CRMPageSize
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' This is the offset added to the current page on a postback; it stays zero when hdnDir is not
    ''' numeric.
    ''' </summary>
    Dim intDirection As Integer
    Dim objSecurityProfile As New CRMSecurityProfile
    Dim objSecurityCheck As New SecurityCheck
    Dim objUserDetails As New UserDetails

    ''' <summary>
    ''' Every call ends by recomputing the page count and writing lstPageNum, hdnMaxPages and
    ''' hdnDir, so the next postback can rely on them.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intSortBy As Integer

        ' --- Set paging
        If intCRMPageSize < 1 Then intCRMPageSize = 10
        ' This keeps the page size between 1 and 200: a setting of 0 becomes 10 and 500 becomes
        ' 200.
        If intCRMPageSize > 200 Then intCRMPageSize = 200

        ' --- Check security
        objSecurityCheck.ConnectionString = strConnect
        ' Response.Redirect ends the response here, so a failed check never reaches the data code.
        If Not objSecurityCheck.RunCheck() Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            ' The session must hold a UserDetails object under HD_USER; otherwise the UserID read
            ' on the next lines fails.
            objUserDetails = CType(Session("HD_USER"), UserDetails)
            objSecurityProfile.ConnectionString = strConnect
            objSecurityProfile.UserID = objUserDetails.UserID
        End If

        If Not Page.IsPostBack Then
            ' --- Get parent ID and parent type ID
            If Request.QueryString("ParentID") <> "" Then
                hdnParentID.Value = Request.QueryString("ParentID")
                ' ParentTypeID is only taken when a ParentID was given and the type is numeric.
                If IsNumeric(Request.QueryString("ParentTypeID")) Then
                    hdnParentTypeID.Value = Request.QueryString("ParentTypeID")
                End If
            End If

            ' --- Get sort details
            If IsNumeric(Request.QueryString("SortBy")) Then
                hdnSortBy.Value = Request.QueryString("SortBy")
            End If
            If IsNumeric(Request.QueryString("PageNum")) Then
                intPageNum = CInt(Request.QueryString("PageNum"))
                lstPageNum.Value = CStr(intPageNum)
            End If
            ' With no sort given, the list sorts ascending on column 1.
            If hdnSortBy.Value = "" Then
                intSortBy = 1
            Else
                intSortBy = CInt(hdnSortBy.Value)
            End If

            ' --- Get first batch of data
            Show_Addresses_ByPage(intSortBy)
        Else
            ' --- Check and process delete command
            If IsNumeric(hdnDelete.Value) Then
                ' The delete runs before the reload, so the page fetched afterwards no longer
                ' contains the deleted rows.
                If CInt(hdnDelete.Value) = 1 Then DeleteRecord()
            End If

            ' --- Get required nav button and current page details
            intSortBy = CInt(hdnSortBy.Value)
            ' These hidden fields were written at the end of the previous request, so they are
            ' numeric on a postback.
            intMaxPages = CInt(hdnMaxPages.Value)
            If IsNumeric(hdnDir.Value) Then intDirection = CInt(hdnDir.Value)
            ' For example, page 3 in the list with hdnDir at -1 requests page 2.
            intPageNum = CInt(lstPageNum.Value) + intDirection

            ' --- Set page limits
            If intPageNum < 1 Then intPageNum = 1
            ' This uses the page count from the previous request; a request for page 6 of 5
            ' becomes page 5.
            If intPageNum > intMaxPages Then intPageNum = intMaxPages

            Show_Addresses_ByPage(intSortBy)

        End If

        ' Show_Addresses_ByPage may have reset intPageNum to 1 when it found nothing, so the label
        ' is set only after that call.
        lblPageNum.Text = intPageNum.ToString

        ' In VB, "/" divides as floating point here, so 23 records at 10 per page give
        ' Ceiling(2.3) = 3 pages.
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intCRMPageSize))
        ' An empty result still reports one page, so the page list and later clamping never work
        ' with zero.
        If intTotalRecords = 0 Then intMaxPages = 1

        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        SetPaging()

        lstPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString
        ' Resetting the direction means a postback with no navigation button stays on the same
        ' page.
        hdnDir.Value = "0"

        ' --- Do databind
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Rebuilds the page dropdown with items 1 to intMaxPages and selects the current page, so
    ''' intMaxPages and intPageNum must be set before it runs.
    ''' </summary>
    Sub SetPaging()

        Dim intCntr As Integer = 1

        lstPageNum.Items.Clear()

        If intMaxPages > 0 Then

            For intCntr = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(CStr(intCntr), CStr(intCntr)))

                ' The list items are numbered from zero while the counter starts at 1, so page n
                ' is item n-1.
                If intPageNum = intCntr Then lstPageNum.Items(intCntr - 1).Selected = True
            Next

        Else

            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If

    End Sub

    ''' <summary>
    ''' Walks the rows of the grid as it was last rendered and deletes, one command per row, each
    ''' row whose checkbox is ticked and whose hidden AddressID is not empty.
    ''' </summary>
    Sub DeleteRecord()

        Dim intCntr As Integer = 0
        Dim objRow As GridViewRow
        Dim chkDelete As CheckBox
        Dim hdnAddressID As HtmlInputHidden
        Dim sqlDB As New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand

        For Each objRow In gvAddresses.Rows

            ' --- Check if checkbox was selected
            chkDelete = CType(gvAddresses.Rows(intCntr).FindControl("chkDelete"), CheckBox)

            hdnAddressID = CType(gvAddresses.Rows(intCntr).FindControl("hdnAddressID"), HtmlInputHidden)
            If hdnAddressID.Value <> "" Then
                ' --- If checked do actual delete
                If chkDelete.Checked Then
                    strSQL = "DELETE FROM tbl_VCRMAddresses WHERE AddressID = @AddressID"
                    dbCommand = sqlDB.GetSqlStringCommand(strSQL)
                    sqlDB.AddInParameter(dbCommand, "AddressID", SqlDbType.NVarChar, hdnAddressID.Value)
                    sqlDB.ExecuteNonQuery(dbCommand)
                End If
            End If
            intCntr += 1

        Next

        ' Clearing the flag stops a later postback from running the delete again.
        hdnDelete.Value = "0"

    End Sub

    ''' <summary>
    ''' Builds a WHERE text for the stored procedure, fetches one page sorted by the absolute SortBy
    ''' value, binds the grid, and rebuilds the column headers as sort links.
    ''' </summary>
    Sub Show_Addresses_ByPage(SortBy As Integer)

        Dim strCriteria As String = ""
        Dim sqlDB As New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand
        Dim objDataSet As DataSet
        Dim intCntr As Integer
        Dim intSortVal As Integer
        Dim strImageTag As String
        Dim strSortVal(4) As String
        Dim strArrowImg(4) As String
        Dim strHeader(4) As String

        ' --- Specify selection criteria
        If IsNumeric(hdnParentTypeID.Value) AndAlso CInt(hdnParentTypeID.Value) = 1 Then
            ' Parent type 1 lists AddressNumber above 1, and any other type lists it above 2.
            strCriteria = " Where AddressNumber > 1 "
        Else
            strCriteria = " Where AddressNumber > 2 "
        End If
        If hdnParentID.Value <> "" Then
            ' The criteria travel as text into the procedure, so single quotes in the parent ID
            ' are doubled, for example O'B becomes O''B.
            strCriteria &= " And ParentID = '" & Replace(hdnParentID.Value, "'", "''") & "' "
        End If
        If IsNumeric(hdnParentTypeID.Value) Then
            ' Passing the type through CInt means only a whole number reaches the criteria text.
            strCriteria &= " And ParentTypeID = " & CStr(CInt(hdnParentTypeID.Value))
        End If

        ' --- Load stored procedure
        dbCommand = sqlDB.GetStoredProcCommand("sp_Get_Addresses_By_Page")

        ' --- Add parameters
        sqlDB.AddInParameter(dbCommand, "ReqCriteria", SqlDbType.NVarChar, strCriteria)
        ' The sign of SortBy carries the direction: -3 sorts column 3 with SortOrder -1, while 3
        ' sorts it with SortOrder 1. A value of 0 also gives -1.
        sqlDB.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, Math.Abs(SortBy))
        ' The sort is stored back so that postbacks reuse it.
        hdnSortBy.Value = CStr(SortBy)
        If SortBy < 1 Then
            sqlDB.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, -1)
        Else
            sqlDB.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 1)
        End If
        sqlDB.AddInParameter(dbCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        sqlDB.AddInParameter(dbCommand, "PageSize", SqlDbType.Int, intCRMPageSize)
        sqlDB.AddOutParameter(dbCommand, "TotalRecords", SqlDbType.Int, 4)

        ' --- Do DB request
        objDataSet = sqlDB.ExecuteDataSet(dbCommand)

        ' --- Collect outputs
        intTotalRecords = CInt(sqlDB.GetParameterValue(dbCommand, "TotalRecords"))
        gvAddresses.DataSource = objDataSet.Tables(0).DefaultView
        gvAddresses.DataBind()

        ' --- Set no records returned
        If intTotalRecords = 0 Then
            ' With no rows found the page goes back to 1, and Page_Load then shows one page.
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If

        ' --- Work out sort images for selected sort column
        For intCntr = 1 To 4

            ' The sorted column's link carries the negated value so that a second click reverses
            ' it; for example, SortBy 2 makes header 2 call CmdSort(-2) and header 1 call
            ' CmdSort(1).
            If intCntr = Math.Abs(SortBy) Then

                intSortVal = SortBy * -1

                If SortBy < 1 Then
                    strImageTag = "<img src=""../../images/descending.png"" />"
                Else
                    strImageTag = "<img src=""../../images/ascending.png"" />"
                End If
            Else
                intSortVal = intCntr
                strImageTag = ""
            End If

            ' Slot 0 of these arrays is never used, so columns 1 to 4 index them directly.
            strSortVal(intCntr) = CStr(intSortVal)
            strArrowImg(intCntr) = strImageTag
        Next

        ' --- Add sort links to column headers
        strHeader(1) = "Address Name"
        strHeader(2) = "Address"
        strHeader(3) = "Phone"
        strHeader(4) = "Email"

        For intCntr = 1 To 4
            ' Grid columns 0 to 3 take headers 1 to 4, each a link that calls the page script
            ' CmdSort with the value worked out above.
            gvAddresses.Columns(intCntr - 1).HeaderText = _
                "<a  href=""javascript:CmdSort(" & strSortVal(intCntr) & ");"" " & _
                "style=""text-decoration:none""" & _
                "title=""Click to sort"">" & _
                strHeader(intCntr) & "</a>&nbsp;" & _
                strArrowImg(intCntr)
        Next

    End Sub

    ''' <summary>
    ''' Runs for each row during the DataBind in Show_Addresses_ByPage, filling the shortened
    ''' labels, adding click handlers and then replacing contact fields with "Private" where the
    ''' user may not see them. The name always stays visible.
    ''' </summary>
    Sub Bound_Addresses(objSender As Object, objArgs As GridViewRowEventArgs) Handles gvAddresses.RowDataBound

        Dim drData As DataRowView
        Dim hypEmail As HyperLink
        Dim blnPrivate As Boolean = False
        Dim strNameConcat As String = ""
        Dim lblAddressName As Label
        Dim lblAddress As Label
        Dim lblPhone As Label

        If objArgs.Row.RowType = DataControlRowType.DataRow Or objArgs.Row.RowType = DataControlRowType.Separator Then

            drData = CType(objArgs.Row.DataItem, System.Data.DataRowView)
            hypEmail = CType(objArgs.Row.FindControl("hypEmail"), HyperLink)

            ' --- Check if private is set
            If Not IsDBNull(drData("IsPrivate")) Then If CBool(drData("IsPrivate")) Then blnPrivate = True

            ' --- Get full name & if greater than 30 concat
            lblAddressName = CType(objArgs.Row.FindControl("lblAddressName"), Label)
            If Not IsDBNull(drData("AddressName")) Then
                strNameConcat = CStr(drData("AddressName"))
                ' A 40-character name shows as its first 30 characters plus "...", 33 characters
                ' in all.
                If Len(strNameConcat) > 30 Then strNameConcat = Left(strNameConcat, 30) & "..."
                lblAddressName.Text = strNameConcat
            End If

            ' --- Make row clickable
            objArgs.Row.Attributes("style") = "cursor:'default'"
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);"
            ' AddressNumber and AddressTypeID must not be null here, because CInt is applied to
            ' both.
            objArgs.Row.Attributes("ondblclick") = "CmdEditAddress(" & CInt(drData("AddressNumber")) & ", " & CInt(drData("AddressTypeID")) & ");"

            ' --- Check Address field isn't empty
            lblAddress = CType(objArgs.Row.FindControl("lblAddress"), Label)
            If Not IsDBNull(drData("Address1")) Then lblAddress.Text = CStr(drData("Address1"))

            ' --- Check Phone field isn't empty and if greater than 15 concat
            lblPhone = CType(objArgs.Row.FindControl("lblPhone"), Label)
            If Not IsDBNull(drData("Telephone1")) Then
                strNameConcat = CStr(drData("Telephone1"))
                If Len(strNameConcat) > 15 Then strNameConcat = Left(strNameConcat, 15) & "..."
                lblPhone.Text = strNameConcat
            End If

            ' --- Check email field isn't empty and if greater than 25 concat
            If Not IsDBNull(drData("EmailAddress1")) Then
                strNameConcat = CStr(drData("EmailAddress1"))
                If Len(strNameConcat) > 25 Then strNameConcat = Left(strNameConcat, 25) & "..."
                hypEmail.Text = strNameConcat
                ' The mailto link uses the full address, not the shortened text.
                hypEmail.NavigateUrl = "mailto:" & CStr(drData("EmailAddress1"))
            End If

            ' --- Check user has permission & if private was set
            If Not objSecurityCheck.IsAdministrator() Then
                ' --- If within an organization (parent ID) then check membership
                ' --- else just make sure they have a group assigned to them
                If hdnParentID.Value <> "" Then
                    ' --- If user is not in assigned group then check if setting is set
                    ' --- If set then clear and get outta here
                    If Not objSecurityProfile.UserInSecurityGroup(CStr(DetermineParentGroupID())) Then
                        If blnPrivate Then
                            lblAddress.Text = "Private"
                            lblPhone.Text = "Private"
                            hypEmail.Text = "Private"
                            hypEmail.NavigateUrl = ""
                            ' Exit Sub only ends this row's handler, and binding goes on with the
                            ' next row.
                            Exit Sub
                        End If
                    Else
                        ' --- If user is in group but no permission to see private record then
                        ' --- Clear record and get outta here
                        If Not objSecurityProfile.CanViewPrivate And blnPrivate Then
                            lblAddress.Text = "Private"
                            lblPhone.Text = "Private"
                            hypEmail.Text = "Private"
                            hypEmail.NavigateUrl = ""
                            Exit Sub
                        End If
                    End If
                Else
                    ' --- If user has no group assignment then get out
                    If objSecurityProfile.UserHasSecurityGroup() = "" Then
                        ' A user with no security group is sent away in the middle of binding.
                        Response.Redirect("crm_denied.aspx")
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the comma list of security profiles that own the parent record: type 1 reads an
    ''' organization and type 2 a contact. Any other or non-numeric type gives an empty string, and
    ''' a ParentID that is not a GUID makes New Guid throw.
    ''' </summary>
    Public Function DetermineParentGroupID() As String

        Dim objContact As ContactDetails
        Dim objOrganization As OrganizationDetails
        ' The security profiles that own the parent record, as a comma list.
        Dim strGroupIDs As String = ""

        If IsNumeric(hdnParentTypeID.Value) Then

            Select Case CInt(hdnParentTypeID.Value)
                ' --- Organization - CRM_PARENTTYPE_ORGANIZATION
                Case 1
                    objOrganization = New OrganizationDetails
                    objOrganization.ConnectionString = strConnect
                    objOrganization.OrganizationID = New Guid(hdnParentID.Value)
                    objOrganization.Get_OrganizationDetails(1)
                    strGroupIDs = objSecurityProfile.GetCRMRecordSecurityProfiles(1, objOrganization.OrganizationID)

                    ' --- Contact - CRM_PARENTTYPE_CONTACT
                Case 2
                    objContact = New ContactDetails
                    objContact.ConnectionString = strConnect
                    objContact.ContactID = New Guid(hdnParentID.Value)
                    objContact.Get_ContactDetails()
                    strGroupIDs = objSecurityProfile.GetCRMRecordSecurityProfiles(2, objContact.ContactID)

            End Select

        End If

        ' This stays empty when the type matched no case.
        Return strGroupIDs

    End Function

End Class
