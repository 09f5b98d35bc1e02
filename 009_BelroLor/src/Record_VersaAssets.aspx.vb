' Shows and edits the asset links of one record or record template, or lists the records linked to
' one asset, in grids with server-side paging and sorting. Page_Load checks access and reads the
' IDs from the query string on first load or from hidden fields on postback. It then picks one of
' four views and calls a loader that runs a stored procedure or query and binds a grid. The grids'
' per-row handlers add client click scripts and region-formatted dates. The add button and the
' grids' remove command change links and then redirect back with the IDs in the query string, so
' the page reloads as a fresh first load.
Partial Class Record_VersaAssets
    Inherits System.Web.UI.Page
    Public Sub New()
        MyBase.New()
    End Sub

#Region "Global Declarations"
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Set at the start of every Page_Load from the global settings and then used by every data
    ''' method and click handler, so none of them work unless Page_Load has run first in the same
    ''' request.
    ''' </summary>
    Dim strConnect As String = String.Empty
    ''' <summary>
    ''' Selects the date pattern in the row handlers: -1 and -2 give 24-hour time, 1 and 2 give
    ''' 12-hour time with AM/PM, and -1 and 1 put the month before the day.
    ''' </summary>
    Dim intRegion As Integer = 0
    Dim intSiteID As Integer = 0
    ''' <summary>
    ''' Kept between postbacks in txtMaxPages so the next page turn can be clamped before the total
    ''' is known again.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer = 0
    ''' <summary>
    ''' Starts at 1 on first load; on postback it is the selected page plus the posted direction.
    ''' </summary>
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page offset posted in txtDir and added to the current page; Page_Load writes "0" back after
    ''' rendering so a plain postback does not move the page again.
    ''' </summary>
    Dim intDirection As Integer = 0
    Dim strMessage As String = String.Empty
    ''' <summary>
    ''' Set during Page_Load when the loaded record has status 9, and then used to hide the assets
    ''' grid's fifth column.
    ''' </summary>
    Dim blnArchived As Boolean = False
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim intUserID As Integer = 0
        Dim intTemplateID As Integer = 0
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intAssetID As Integer = 0
        Dim intOrderByID As Integer = 0

        ' These settings must be read before anything else, because the security check, the
        ' loaders and the handlers all use them.
        strConnect = oGlobalSettings.VersaAssetsDSN
        intRegion = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' If the check fails, the redirect ends the request, so intUserID is only used when the
        ' check succeeded.
        If oSecurityCheck.RunCheck Then
            intUserID = oSecurityCheck.UserID
        Else
            Response.Redirect("../../denied.aspx")
        End If

        'Check the license to see if this module can be accessed.
        Dim blnAccessGranted As Boolean = False
        Dim oVersaLicense As New AlreRen.belroLor.Library.ApplicationLicense
        oVersaLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' Module 5 is only checked when the license key itself passes; otherwise access stays
        ' denied.
        If oVersaLicense.CheckLicenseKey("") Then
            blnAccessGranted = oVersaLicense.CheckModule(5)
        End If
        oVersaLicense = Nothing

        ' Redirecting here ends the request, so no data is loaded without a licensed module.
        If Not blnAccessGranted Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=5")
        End If

        intPageSize = 10
        ' The configured size replaces the default, and then is clamped to 1..200; for example 0
        ' becomes 10 and 500 becomes 200.
        intPageSize = oGlobalSettings.PageSize
        If intPageSize < 1 Then intPageSize = 10
        If intPageSize > 200 Then intPageSize = 200

        ' Default sort is column 1 ascending; a negative order ID means descending on the column
        ' with the same absolute number.
        intOrderByID = 1
        intDirection = 0
        'determine if we need to display page 1
        If Not Page.IsPostBack Then 'Page is being loaded
            'pull in and validate the inputs: IDs and orderbyid.
            If IsNumeric(Request.QueryString("recordid")) Then intRecordID = CType(Request.QueryString("recordid"), Integer) Else intRecordID = 0
            ' Any missing or non-numeric query value becomes 0, and 0 IDs later choose which view,
            ' if any, is shown.
            If IsNumeric(Request.QueryString("recordtypeid")) Then intRecordTypeID = CType(Request.QueryString("recordtypeid"), Integer) Else intRecordTypeID = 0
            If IsNumeric(Request.QueryString("templateid")) Then intTemplateID = CType(Request.QueryString("templateid"), Integer) Else intTemplateID = 0
            If IsNumeric(Request.QueryString("assetid")) Then intAssetID = CType(Request.QueryString("assetid"), Integer) Else intAssetID = 0

            'see if we're changing the sort order.
            If IsNumeric(Request.QueryString("orderbyid")) Then intOrderByID = CType(Request.QueryString("orderbyid"), Integer)

            ' The IDs are copied into hidden fields so postbacks, which do not carry the query
            ' string, can rebuild the same view.
            hdnTemplateID.Value = intTemplateID.ToString
            txtRecordID.Value = intRecordID.ToString
            txtRecordTypeID.Value = intRecordTypeID.ToString
            txtAssetID.Value = intAssetID.ToString
        Else
            'Get a list of all the fields from the form
            If IsNumeric(hdnTemplateID.Value) Then intTemplateID = CType(hdnTemplateID.Value, Integer) Else intTemplateID = 0
            ' Sort order and page count are only read back outside template mode, because the
            ' template view is not paged.
            If intTemplateID = 0 Then
                ' Unlike the other fields these are converted without a numeric test, so they rely
                ' on the values written on the previous render.
                intOrderByID = CType(txtOrderByID.Value, Integer)
                intMaxPages = CType(txtMaxPages.Value, Integer)
            End If
            If IsNumeric(txtRecordID.Value) Then intRecordID = CType(txtRecordID.Value, Integer) Else intRecordID = 0
            If IsNumeric(txtRecordTypeID.Value) Then intRecordTypeID = CType(txtRecordTypeID.Value, Integer) Else intRecordTypeID = 0
            If IsNumeric(txtAssetID.Value) Then intAssetID = CType(txtAssetID.Value, Integer) Else intAssetID = 0
            ' A non-numeric page selection falls back to page 1.
            If IsNumeric(lstPageNum.Value) Then intPageNum = CType(lstPageNum.Value, Integer) Else intPageNum = 1
            If IsNumeric(txtDir.Value) Then intDirection = CType(txtDir.Value, Integer)

            ' For example, page 2 with a posted direction of 1 becomes page 3, then is clamped so
            ' it stays within 1 and the stored page count.
            intPageNum += intDirection

            'Now we need to make sure we're not out of bounds.
            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages
        End If

        ' For calls, problems and change requests the record is loaded to find its status and
        ' queue; both can hide the add header. Type IDs 2 and 3 and any others change nothing
        ' here.
        Dim objProfile As New AlreRen.belroLor.Library.SecurityProfile
        objProfile.ConnectionString = strConnect
        Select Case intRecordTypeID
            Case 1 'Call
                Dim objCall As New AlreRen.belroLor.Library.CallDetails
                objCall.ConnectionString = oGlobalSettings.ConnectionString
                objCall.CallID = intRecordID
                If objCall.GetCallDetails Then
                    ' Status 9 marks the record archived: the add header is hidden here and the
                    ' remove column is hidden later.
                    If objCall.CallStatusID = 9 Then
                        blnArchived = True
                        tblAssetHeader.Visible = False
                    End If
                End If
                ' The header is only hidden when a profile is found for the user and the record's
                ' queue and it lacks the manage right; if no profile is found, the header stays as
                ' it is.
                If objProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, objCall.QueueID) Then
                    If Not objProfile.ManageCalls Then
                        tblAssetHeader.Visible = False
                    End If
                End If
                objCall = Nothing
            Case 4 'Problem
                Dim objProblem As New AlreRen.belroLor.Library.ProblemDetails
                objProblem.ConnectionString = oGlobalSettings.ConnectionString
                objProblem.ProblemID = intRecordID
                If objProblem.GetProblemDetails Then
                    If objProblem.ProblemStatusID = 9 Then
                        blnArchived = True
                        tblAssetHeader.Visible = False
                    End If
                End If
                If objProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, objProblem.QueueID) Then
                    If Not objProfile.ManageProblems Then
                        tblAssetHeader.Visible = False
                    End If
                End If
                objProblem = Nothing
            Case 8 'Change request
                Dim objChangeRequest As New AlreRen.belroLor.Library.ChangeRequestDetails
                objChangeRequest.ConnectionString = oGlobalSettings.ConnectionString
                objChangeRequest.ChangeRequestID = intRecordID
                If objChangeRequest.GetChangeRequestDetails Then
                    If objChangeRequest.ChangeRequestStatusID = 9 Then
                        blnArchived = True
                        tblAssetHeader.Visible = False
                    End If
                End If
                If objProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, objChangeRequest.QueueID) Then
                    If Not objProfile.ManageChangeRequests Then
                        tblAssetHeader.Visible = False
                    End If
                End If
                objChangeRequest = Nothing
            Case 2

            Case 3

        End Select

        ' Written back on every load so the next postback keeps the current sort.
        txtOrderByID.Value = intOrderByID.ToString
        ' Template mode needs both a record type and a template; it shows only the unpaged
        ' template grid and hides the pager.
        If intRecordTypeID <> 0 And intTemplateID <> 0 Then
            dgRecords.Visible = False
            dgAssets.Visible = False
            tblPager.Visible = False
            Me.Get_Assets_For_RecordTemplate(intTemplateID, intRecordTypeID)
        Else
            ' Record mode: lists the assets linked to one record, and intTotalRecords is filled
            ' through the ByRef argument.
            If intAssetID = 0 And intRecordID <> 0 And intRecordTypeID <> 0 Then
                Me.Get_Assets_For_Record_By_Page(intRecordID, intRecordTypeID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
                dgRecords.Visible = False
                dgTemplateAssets.Visible = False
                ' The fifth column of the assets grid is hidden for archived records.
                If blnArchived Then dgAssets.Columns(4).Visible = False
            End If

            ' Asset mode: lists the records linked to one asset and hides the add header, since
            ' nothing is added in this view.
            If intRecordID = 0 And intAssetID <> 0 Then
                Me.Get_Records_For_Asset_By_Page(intAssetID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
                tblAssetHeader.Visible = False
                ' Column headers take their text from the configured system labels instead of
                ' fixed text.
                dgRecords.Columns(3).HeaderText = oGlobalSettings.SysLabels("SysLabel11")    'Call/Incident
                dgRecords.Columns(5).HeaderText = oGlobalSettings.SysLabels("SysLabel8")     'Client/Customer
                dgRecords.Columns(6).HeaderText = oGlobalSettings.SysLabels("SysLabel9")     'Queue
                dgRecords.Columns(7).HeaderText = oGlobalSettings.SysLabels("SysLabel20")    'Owner
                ' Binding again after the header texts change rebuilds the header row with the new
                ' labels.
                dgRecords.DataBind()

                dgAssets.Visible = False
                dgTemplateAssets.Visible = False
            End If

            ' With neither a record nor an asset there is nothing to list, so every grid and the
            ' header are hidden.
            If intRecordID = 0 And intAssetID = 0 Then
                tblPager.Visible = False
                tblAssetHeader.Visible = False
                dgRecords.Visible = False
                dgAssets.Visible = False
                dgTemplateAssets.Visible = False
            End If

            lblPageNum.Text = intPageNum.ToString
            ' Rounds up, so 23 records at 10 per page gives 3 pages and 0 records gives 0 pages.
            intMaxPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))
            lblNumPages.Text = intMaxPages.ToString
            lblNumRecords.Text = intTotalRecords.ToString
            ' Must run after intMaxPages is computed, because it builds one list entry per page.
            SetPaging()

            'This is needed for future page turns.
            lstPageNum.Value = intPageNum.ToString
            ' Stored for the next postback, where it bounds the requested page before the new
            ' total is known.
            txtMaxPages.Value = intMaxPages.ToString
            txtDir.Value = "0"
            ' A page count of 0 means the query returned nothing, so the grids and pager are
            ' replaced by a message.
            If intMaxPages = 0 Then
                ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b>"
                tblPager.Visible = False
                dgRecords.Visible = False
                dgAssets.Visible = False
                dgTemplateAssets.Visible = False
            End If
        End If

        ' Binds any data-binding expressions on the whole page after the grids and labels have
        ' been set.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Rebuilds the page selector from intMaxPages and intPageNum, so both must be final before it
    ''' is called.
    ''' </summary>
    Sub SetPaging()
        lstPageNum.Items.Clear()
        Dim intLoop As Integer = 1
        'set up the column based sort
        If intMaxPages > 0 Then
            ' Entry text and value are the page number itself, so item i-1 holds page i and the
            ' selection below can index by page.
            For intLoop = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(intLoop, intLoop))
                If intPageNum = intLoop Then lstPageNum.Items(intLoop - 1).Selected = True
            Next
        Else
            ' With no pages a single "1" entry is kept so the selector still posts a numeric
            ' value.
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If
    End Sub

    ''' <summary>
    ''' Looks up an asset ID by one of five handle kinds: display ID, computer name, tag, serial
    ''' number or the ID itself. Returns 0 for an unknown kind, a non-numeric ID, no matching row or
    ''' a null ID.
    ''' </summary>
    Public Function GetAssetIDByHandle(ByVal intAssetHandleType As Integer, ByVal strAssetHandle As String) As Integer
        Dim intAssetID As Integer = 0
        Dim strHandleSQL As String = String.Empty
        intAssetID = 0
        Select Case intAssetHandleType
            Case 1 'AssetDisplayID
                strHandleSQL = "SELECT AssetID From tbl_VersaAssets WHERE AssetDisplayID = @AssetHandle"
            Case 2 'ComputerName
                strHandleSQL = "SELECT AssetID From tbl_VersaAssets WHERE ComputerName = @AssetHandle"
            Case 3 'AssetTag
                strHandleSQL = "SELECT AssetID From tbl_VersaAssets WHERE AssetTag = @AssetHandle"
            Case 4 'SerialNumber
                strHandleSQL = "SELECT AssetID From tbl_VersaAssets WHERE SerialNumber = @AssetHandle"
            Case 5 'AssetID
                ' For the ID kind a non-numeric handle leaves the query empty, so nothing is run
                ' and 0 is returned.
                If IsNumeric(strAssetHandle) Then strHandleSQL = "SELECT AssetID From tbl_VersaAssets WHERE AssetID = @AssetHandle"
        End Select

        ' The handle is sent as a parameter, never as part of the SQL text.
        If strHandleSQL <> "" Then
            Dim oDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim oCmd As Common.DbCommand = oDB.GetSqlStringCommand(strHandleSQL)
            If intAssetHandleType = 5 Then
                ' The ID kind binds the handle as a number; every other kind binds it as text.
                oDB.AddInParameter(oCmd, "AssetHandle", SqlDbType.Float, CDbl(strAssetHandle))
            Else
                oDB.AddInParameter(oCmd, "AssetHandle", SqlDbType.NVarChar, strAssetHandle)
            End If
            Dim DR As SqlClient.SqlDataReader = CType(oDB.ExecuteReader(oCmd), SqlClient.SqlDataReader)
            ' Only the first matching row is read; if several assets share the handle, the one
            ' that comes back first wins.
            If DR.Read Then
                If Not IsDBNull(DR("AssetID")) Then intAssetID = DR("AssetID")

            End If
            DR.Close()
            DR = Nothing
            oCmd.Dispose()
            oCmd = Nothing
            oDB = Nothing
        End If

        Return intAssetID
    End Function

    ''' <summary>
    ''' Runs the paged stored procedure for assets linked to a record, binds dgAssets and returns
    ''' the total row count through intTotalRecords.
    ''' </summary>
    Function Get_Assets_For_Record_By_Page(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim intTempOrderList(10) As Integer 'used for turning off the current column.
        Dim intLoop As Integer = 0
        Dim intTempOrderByID As Integer = 0
        Dim intTemp As Integer = 0
        Get_Assets_For_Record_By_Page = False

        Dim oDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        Dim oCmd As Common.DbCommand = oDB.GetStoredProcCommand("sp_Get_VersaAssets_For_Record_By_Page")
        oDB.AddInParameter(oCmd, "ReqRecordID", SqlDbType.Int, intRecordID)
        oDB.AddInParameter(oCmd, "ReqRecordTypeID", SqlDbType.Int, intRecordTypeID)
        ' The sign of the order ID picks the direction: for example -3 sends SortBy 3 with
        ' SortOrder 0, and 3 sends SortBy 3 with SortOrder 1. An order ID of 0 sends 0 for both.
        oDB.AddInParameter(oCmd, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            intTemp = 1
            oDB.AddInParameter(oCmd, "SortOrder", SqlDbType.Int, intTemp)
        Else
            intTemp = 0
            oDB.AddInParameter(oCmd, "SortOrder", SqlDbType.Int, intTemp)
        End If
        oDB.AddInParameter(oCmd, "CurrentPage", SqlDbType.Int, intPageNum)
        oDB.AddInParameter(oCmd, "PageSize", SqlDbType.Int, intPageSize)
        ' The total is only readable after the command has run, which is why it is read after
        ' ExecuteDataSet.
        oDB.AddOutParameter(oCmd, "TotalRecords", SqlDbType.Int, 4)
        Dim ds As DataSet = oDB.ExecuteDataSet(oCmd)
        intTotalRecords = oDB.GetParameterValue(oCmd, "TotalRecords")
        ' Only the first result table is bound; the grid shows the single page the procedure
        ' returned.
        dgAssets.DataSource = ds.Tables(0).DefaultView
        dgAssets.DataBind()
        ds.Dispose()
        ds = Nothing
        oCmd.Dispose()
        oCmd = Nothing
        oDB = Nothing

        'create list to show which column headers can be sorted.
        For intLoop = 1 To 10
            If intLoop = Math.Abs(intOrderByID) Then
                intTempOrderByID = intOrderByID * -1
            Else
                intTempOrderByID = intLoop
            End If
            intTempOrderList(intLoop) = intTempOrderByID
        Next

        Return True
    End Function

    ''' <summary>
    ''' Loads every asset linked to a template for one record type, without paging, and binds
    ''' dgTemplateAssets.
    ''' </summary>
    Function Get_Assets_For_RecordTemplate(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer) As Boolean
        Dim objDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim ds As New DataSet

        ' The left join keeps template links whose asset row is missing; for those, AssetDisplayID
        ' and LastUpdated come back null, which the row handler allows for.
        strSQL = "SELECT dbo.tbl_RecordTemplatesAssets.TemplateID, dbo.tbl_RecordTemplatesAssets.RecordTypeID, " _
            & "dbo.tbl_RecordTemplatesAssets.AssetID, dbo.tbl_VersaAssets.AssetDisplayID, dbo.tbl_VersaAssets.LastUpdated " _
            & "FROM dbo.tbl_RecordTemplatesAssets LEFT OUTER JOIN dbo.tbl_VersaAssets ON dbo.tbl_RecordTemplatesAssets.AssetID = dbo.tbl_VersaAssets.AssetID " _
            & "WHERE dbo.tbl_RecordTemplatesAssets.RecordTypeID = " & intRecordTypeID.ToString & " " _
            & "AND dbo.tbl_RecordTemplatesAssets.TemplateID = " & intTemplateID.ToString & " " _
            & "ORDER BY dbo.tbl_RecordTemplatesAssets.AssetID ASC"
        ' The IDs are integers turned into text, so the query can only contain digits in those
        ' places.
        ds = objDB.ExecuteDataSet(System.Data.CommandType.Text, strSQL)

        dgTemplateAssets.DataSource = ds.Tables(0).DefaultView
        dgTemplateAssets.DataBind()
        ds.Dispose()
        ds = Nothing
        objDB = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Row handler for the assets grid: adds click scripts carrying the asset ID and display ID,
    ''' and writes the last-updated date in the region's format.
    ''' </summary>
    Public Sub CheckAsset(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        ' This procedure is called for every item of the datagrid
        ' during the binding process.
        '
        If objArgs.Item.ItemType = ListItemType.AlternatingItem Or objArgs.Item.ItemType = ListItemType.Item Then

            ' Retrieve the row that the current datagrid item is bound to.
            Dim itemData As System.Data.DataRowView = CType(objArgs.Item.DataItem, System.Data.DataRowView)
            Dim dtLastUpdated As Date
            Dim strLastUpdated As String = String.Empty
            Dim intAssetID As Integer = 0
            Dim strAssetID As String = String.Empty

            intAssetID = 0
            strAssetID = ""
            ' A null ID leaves 0 and a null display ID leaves an empty string, so the script
            ' arguments are always filled.
            If Not IsDBNull(itemData("AssetID")) Then intAssetID = CType(itemData("AssetID"), Integer)
            If Not IsDBNull(itemData("AssetDisplayID")) Then
                strAssetID = CType(itemData("AssetDisplayID"), String)
                ' Encoding keeps quotes or backslashes in the display ID from ending the
                ' single-quoted script literal early.
                strAssetID = HttpUtility.JavaScriptStringEncode(strAssetID)
            End If
            objArgs.Item.Attributes("onclick") = "cmdAssetRecordClick(this, '" & intAssetID.ToString & "', '" & strAssetID & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdAssetRecordDblClick(this, '" & intAssetID.ToString & "', '" & strAssetID & "');"

            ' The label keeps its markup text when LastUpdated is null, because it is only set
            ' inside the test below.
            Dim lblDate As Label = CType(objArgs.Item.FindControl("lastdate"), Label)
            If Not IsDBNull(itemData("LastUpdated")) Then
                dtLastUpdated = CType(itemData("LastUpdated"), Date)
                ' For example 14:05:09 shows as "14:05:09" for regions -1 and -2 and as "2:05:09
                ' PM" for 1, 2 and any other region.
                Select Case intRegion
                    Case -1
                        strLastUpdated = Format(dtLastUpdated, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strLastUpdated = Format(dtLastUpdated, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strLastUpdated = Format(dtLastUpdated, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strLastUpdated = Format(dtLastUpdated, "dd/MM/yyyy h:mm:ss tt")
                    ' Unknown regions fall back to the same day-first, 12-hour pattern as region
                    ' 2.
                    Case Else
                        strLastUpdated = Format(dtLastUpdated, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblDate.Text = strLastUpdated
            End If

        End If

    End Sub

    ''' <summary>
    ''' Row handler for the template grid with the same logic as CheckAsset, so a change to one
    ''' usually needs to be made to the other as well.
    ''' </summary>
    Public Sub CheckTemplateAsset(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        ' This procedure is called for every item of the datagrid
        ' during the binding process.
        '
        If objArgs.Item.ItemType = ListItemType.AlternatingItem Or objArgs.Item.ItemType = ListItemType.Item Then

            ' Retrieve the row that the current datagrid item is bound to.
            Dim itemData As System.Data.DataRowView = CType(objArgs.Item.DataItem, System.Data.DataRowView)
            Dim dtLastUpdated As Date
            Dim strLastUpdated As String = String.Empty
            Dim intAssetID As Integer = 0
            Dim strAssetID As String = String.Empty

            intAssetID = 0
            strAssetID = ""
            ' The join may leave the asset columns null; a null AssetID gives 0 in the scripts.
            If Not IsDBNull(itemData("AssetID")) Then intAssetID = CType(itemData("AssetID"), Integer)
            If Not IsDBNull(itemData("AssetDisplayID")) Then
                strAssetID = CType(itemData("AssetDisplayID"), String)
                ' Same encoding as for the assets grid, so the display ID cannot break out of the
                ' script string.
                strAssetID = HttpUtility.JavaScriptStringEncode(strAssetID)
            End If
            objArgs.Item.Attributes("onclick") = "cmdAssetRecordClick(this, '" & intAssetID.ToString & "', '" & strAssetID & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdAssetRecordDblClick(this, '" & intAssetID.ToString & "', '" & strAssetID & "');"


            ' The date label is only filled when LastUpdated is not null.
            Dim lblDate As Label = CType(objArgs.Item.FindControl("lastdate"), Label)
            If Not IsDBNull(itemData("LastUpdated")) Then
                dtLastUpdated = CType(itemData("LastUpdated"), Date)
                ' Same region patterns as CheckAsset, with day-first 12-hour time for unknown
                ' regions.
                Select Case intRegion
                    Case -1
                        strLastUpdated = Format(dtLastUpdated, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strLastUpdated = Format(dtLastUpdated, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strLastUpdated = Format(dtLastUpdated, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strLastUpdated = Format(dtLastUpdated, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strLastUpdated = Format(dtLastUpdated, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblDate.Text = strLastUpdated
            End If

        End If

    End Sub

    ''' <summary>
    ''' Row handler for the records grid: adds click scripts with the record and type IDs and fills
    ''' the entered date, the due date with an overdue mark, and the status label.
    ''' </summary>
    Public Sub CheckRecord(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        ' This procedure is called for every item of the datagrid
        ' during the binding process.
        '
        If objArgs.Item.ItemType = ListItemType.AlternatingItem Or objArgs.Item.ItemType = ListItemType.Item Then

            ' Retrieve the row that the current datagrid item is bound to.
            Dim itemData As System.Data.DataRowView = CType(objArgs.Item.DataItem, System.Data.DataRowView)
            Dim dateAlert As Date
            Dim strAlert As String = String.Empty
            Dim dateEntered As Date
            Dim strDate As String = String.Empty
            Dim strQueueName As String = String.Empty
            Dim strClientName As String = String.Empty
            ' The record and type IDs are put straight into the scripts and are not encoded like
            ' the asset display ID.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("RecordID") & "', '" & objArgs.Item.DataItem("RecordTypeID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("RecordID") & "', '" & objArgs.Item.DataItem("RecordTypeID") & "');"

            ' Dates are split over two lines, date above time, using a break tag between the two
            ' formatted parts.
            Dim lblDate As Label = CType(objArgs.Item.FindControl("dateEntered"), Label)
            If Not IsDBNull(itemData("DateEntered")) Then
                dateEntered = CType(itemData("DateEntered"), Date)
                ' Same region choice as the asset grids: -1 and 1 put the month first, and
                ' negative regions use 24-hour time.
                Select Case intRegion
                    Case -1
                        strDate = Format(dateEntered, "MM/dd/yyyy") & "<br>" & Format(dateEntered, "HH:mm:ss")
                    Case -2
                        strDate = Format(dateEntered, "dd/MM/yyyy") & "<br>" & Format(dateEntered, "HH:mm:ss")
                    Case 1
                        strDate = Format(dateEntered, "MM/dd/yyyy") & "<br>" & Format(dateEntered, "h:mm:ss tt")
                    Case 2
                        strDate = Format(dateEntered, "dd/MM/yyyy") & "<br>" & Format(dateEntered, "h:mm:ss tt")
                    Case Else
                        strDate = Format(dateEntered, "dd/MM/yyyy") & "<br>" & Format(dateEntered, "h:mm:ss tt")
                End Select
                lblDate.Text = strDate
            End If

            ' The same label variable is reused for the due-date label.
            lblDate = CType(objArgs.Item.FindControl("alert"), Label)
            If Not IsDBNull(itemData("DueDate")) Then
                dateAlert = CType(itemData("DueDate"), Date)
                Select Case intRegion
                    Case -1
                        strAlert = Format(dateAlert, "MM/dd/yyyy") & "<br>" & Format(dateAlert, "HH:mm:ss")
                    Case -2
                        strAlert = Format(dateAlert, "dd/MM/yyyy") & "<br>" & Format(dateAlert, "HH:mm:ss")
                    Case 1
                        strAlert = Format(dateAlert, "MM/dd/yyyy") & "<br>" & Format(dateAlert, "h:mm:ss tt")
                    Case 2
                        strAlert = Format(dateAlert, "dd/MM/yyyy") & "<br>" & Format(dateAlert, "h:mm:ss tt")
                    Case Else
                        strAlert = Format(dateAlert, "dd/MM/yyyy") & "<br>" & Format(dateAlert, "h:mm:ss tt")
                End Select
                'Check to see if we're past the due date
                If DateDiff(DateInterval.Minute, Date.Now, dateAlert) < 0 And Not (CInt(itemData("StatusID")) = 3) And Not (CInt(itemData("StatusID")) = 6) Then
                    ' A record is overdue when its due date is at least a minute before now and
                    ' its StatusID is neither 3 nor 6; the mark is added in red under the date.
                    lblDate.Text = strAlert & "<br><b><font color=""#FF0000"">Overdue</font></b>"
                Else
                    lblDate.Text = strAlert
                End If
            End If

            ' The label variable is reused once more, now for the status label.
            lblDate = CType(objArgs.Item.FindControl("recordStatus"), Label)
            If Not IsDBNull(itemData("Status")) Then
                ' The test ignores case, so a status of "New" or "NEW" is bolded, and the status
                ' text itself keeps its original case.
                If UCase(CStr(itemData("Status"))) = "NEW" Then
                    lblDate.Text = "<b>" & CStr(itemData("Status")) & "</b>"
                Else
                    lblDate.Text = CStr(itemData("Status"))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the paged stored procedure for records linked to an asset, binds dgRecords and returns
    ''' the total row count through intTotalRecords.
    ''' </summary>
    Function Get_Records_For_Asset_By_Page(ByVal intAssetID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim intTempOrderList(10) As Integer 'used for turning off the current column.
        Dim intLoop As Integer = 0
        Dim intTempOrderByID As Integer = 0
        Dim intTemp As Integer = 0
        Get_Records_For_Asset_By_Page = False

        Dim oDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        ' Sends the same sort, page and size parameters as the asset loader, but takes an asset ID
        ' instead of a record ID and type.
        Dim oCmd As Common.DbCommand = oDB.GetStoredProcCommand("sp_Get_Records_For_VersaAsset_By_Page")
        oDB.AddInParameter(oCmd, "ReqAssetID", SqlDbType.Int, intAssetID)
        ' Absolute value gives the sort column and the sign gives the direction, as in the asset
        ' loader.
        oDB.AddInParameter(oCmd, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            intTemp = 1
            oDB.AddInParameter(oCmd, "SortOrder", SqlDbType.Int, intTemp)
        Else
            intTemp = 0
            oDB.AddInParameter(oCmd, "SortOrder", SqlDbType.Int, intTemp)
        End If
        oDB.AddInParameter(oCmd, "CurrentPage", SqlDbType.Int, intPageNum)
        oDB.AddInParameter(oCmd, "PageSize", SqlDbType.Int, intPageSize)
        oDB.AddOutParameter(oCmd, "TotalRecords", SqlDbType.Int, 4)
        Dim ds As DataSet = oDB.ExecuteDataSet(oCmd)
        ' Read after execution, and the caller uses it to compute the page count.
        intTotalRecords = oDB.GetParameterValue(oCmd, "TotalRecords")
        ' Binds the first returned table; Page_Load may rebind after changing the column headers.
        dgRecords.DataSource = ds.Tables(0).DefaultView
        dgRecords.DataBind()
        ds.Dispose()
        ds = Nothing
        oCmd.Dispose()
        oCmd = Nothing
        oDB = Nothing

        'create list to show which column headers can be sorted.
        For intLoop = 1 To 10
            If intLoop = Math.Abs(intOrderByID) Then
                intTempOrderByID = intOrderByID * -1
            Else
                intTempOrderByID = intLoop
            End If
            intTempOrderList(intLoop) = intTempOrderByID
        Next

        Return True
    End Function


    ''' <summary>
    ''' Links an asset, found by the chosen handle kind and the typed handle, to the current
    ''' template or record. Nothing is added if no asset is found, and the page then reloads through
    ''' a redirect.
    ''' </summary>
    Public Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intAssetID As Integer = 0
        Dim intTempAssetID As Integer = 0
        Dim intTemplateID As Integer = 0
        Dim strAssetHandle As String = String.Empty
        Dim oAsset As New AlreRen.belroLor.Library.VersaAssetDetails
        oAsset.ConnectionString = strConnect


        ' The list value is the handle kind 1..5; a non-numeric value leaves 0, and then no lookup
        ' is made.
        If IsNumeric(lstAssetHandle.Value) Then intTempAssetID = CType(lstAssetHandle.Value, Integer)

        If IsNumeric(txtRecordID.Value) Then intRecordID = CType(txtRecordID.Value, Integer)
        If IsNumeric(txtRecordTypeID.Value) Then intRecordTypeID = CType(txtRecordTypeID.Value, Integer)
        If IsNumeric(hdnTemplateID.Value) Then intTemplateID = CType(hdnTemplateID.Value, Integer)

        If intTempAssetID <> 0 Then
            ' For the ID kind with a numeric handle, the ID is checked by loading the asset, and 0
            ' is used if it does not exist.
            If IsNumeric(txtAssetHandle.Value) And intTempAssetID = 5 Then
                intAssetID = CType(txtAssetHandle.Value, Integer)
                oAsset.AssetID = intAssetID
                ' A failed load resets the ID to 0, so a missing asset is never linked.
                If Not oAsset.GetAssetDetails Then intAssetID = 0
            Else
                strAssetHandle = txtAssetHandle.Value
                ' Other kinds, and the ID kind with non-numeric text, go through
                ' GetAssetIDByHandle; for the ID kind with non-numeric text this returns 0.
                If strAssetHandle <> "" Then intAssetID = GetAssetIDByHandle(intTempAssetID, strAssetHandle)
            End If
        End If

        'add the asset into the system now.
        If intTemplateID > 0 And intRecordTypeID <> 0 Then
            ' Uses the same template test as Page_Load, so the asset goes to the view the user was
            ' looking at.
            If intAssetID <> 0 Then
                oAsset.AddAssetToRecordTemplate(intTemplateID, intRecordTypeID, intAssetID)
            End If
        Else
            If intAssetID <> 0 Then
                oAsset.AddAssetToRecord(intRecordID, intRecordTypeID, intAssetID, intSiteID)
            End If
        End If
        oAsset = Nothing

        ' The redirect carries the IDs without an asset ID, so the reload shows the same record or
        ' template view as a first load.
        Response.Redirect("Record_VersaAssets.aspx?recordid=" & intRecordID.ToString & "&recordtypeid=" & intRecordTypeID.ToString & "&templateid=" & intTemplateID.ToString)

    End Sub

    ''' <summary>
    ''' Handles the remove command from both the assets grid and the template grid, choosing
    ''' template or record by the same test as the add button.
    ''' </summary>
    Private Sub dgAssets_ItemCommand(source As Object, e As DataGridCommandEventArgs) Handles dgAssets.ItemCommand, dgTemplateAssets.ItemCommand
        Dim intAssetID As Integer = 0
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intTemplateID As Integer = 0

        ' Other commands are ignored and do not trigger a redirect.
        If e.CommandName = "RemoveAsset" Then
            Dim oAsset As New AlreRen.belroLor.Library.VersaAssetDetails
            oAsset.ConnectionString = strConnect

            ' IDs come from the hidden fields written on the previous render, because the query
            ' string is not posted back.
            If IsNumeric(txtRecordID.Value) Then intRecordID = CType(txtRecordID.Value, Integer)
            If IsNumeric(txtRecordTypeID.Value) Then intRecordTypeID = CType(txtRecordTypeID.Value, Integer)
            If IsNumeric(hdnTemplateID.Value) Then intTemplateID = CType(hdnTemplateID.Value, Integer)


            If intTemplateID > 0 And intRecordTypeID <> 0 Then
                ' The asset ID is read from the second cell of the clicked row; if that cell is
                ' not numeric, nothing is removed.
                If IsNumeric(e.Item.Cells(1).Text) Then
                    intAssetID = CType(e.Item.Cells(1).Text, Integer)
                    oAsset.RemoveAssetFromRecordTemplate(intTemplateID, intRecordTypeID, intAssetID)
                End If
            Else
                If IsNumeric(e.Item.Cells(1).Text) Then
                    intAssetID = CType(e.Item.Cells(1).Text, Integer)
                    oAsset.RemoveAssetFromRecord(intRecordID, intRecordTypeID, intAssetID, intSiteID)
                End If
            End If
            oAsset = Nothing
            ' Reloads with the current IDs so the grid shows the links after the removal.
            Response.Redirect("Record_VersaAssets.aspx?recordid=" & intRecordID.ToString & "&recordtypeid=" & intRecordTypeID.ToString & "&templateid=" & intTemplateID.ToString)
        End If
    End Sub

End Class
