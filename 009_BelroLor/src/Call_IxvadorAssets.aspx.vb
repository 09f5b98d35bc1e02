' Shows either the assets attached to a call or the calls attached to an asset, and lets the user
' add assets to or remove them from a call. On first load the call or asset ID comes from the
' query string. After that it round-trips through page fields along with the page number, page
' count, sort order and paging direction. Page_Load checks security and the module license, works
' out the page to show, and calls one of two paged stored-procedure loaders. Each loader fills a
' grid and returns the total record count by reference, which Page_Load turns into a page count.
' The per-row handlers format dates by region and attach client-side click scripts. Adding and
' removing both redirect back with only the call ID in the query string.
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient

Public Class Call_IxvadorAssets
    Inherits System.Web.UI.Page


    Private strSQL As String = ""
    ''' <summary>
    ''' Set in Page_Load from the assets DSN and used by every data method here; postback event
    ''' handlers rely on it because ASP.NET runs Load before control events.
    ''' </summary>
    Private strConnect As String = ""
    ''' <summary>
    ''' Selects the date layout in CheckAsset and CheckCall; see those methods for the mapping.
    ''' </summary>
    Private intRegion As Integer = 0
    ''' <summary>
    ''' Passed unchanged to AddAssetToCall and RemoveAssetFromCall.
    ''' </summary>
    Private intSiteID As Integer = 0

    ''' <summary>
    ''' On postback this holds the previous request's page count, used only to clamp the new page
    ''' number before being recomputed from intTotalRecords.
    ''' </summary>
    Private intMaxPages As Integer = 0
    Private intPageSize As Integer = 0
    Private intPageNum As Integer = 1
    ''' <summary>
    ''' Filled by reference by whichever paged loader runs; stays 0 when neither runs, which leads
    ''' to the "No Records" branch.
    ''' </summary>
    Private intTotalRecords As Integer = 0
    ''' <summary>
    ''' Step added to the current page on postback, read from txtDir.
    ''' </summary>
    Private intDirection As Integer = 0
    Private strMessage As String = ""
    ''' <summary>
    ''' True when the call's status ID is 9; hides the asset header table and the asset grid's
    ''' column at index 4.
    ''' </summary>
    Private blnArchived As Boolean = False
    Private oSecurityCheck As New SecurityCheck

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim intCallID As Integer = 0
        Dim intAssetID As Integer = 0
        Dim intOrderByID As Integer = 0
        Dim intUserID As Integer = 0
        Dim blnAllowAccess As Boolean
        Dim objApplicationLicense As AlreRen.belroLor.Library.ApplicationLicense

        strConnect = oGlobalSettings.IxvadorAssetsDSN
        intRegion = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' When the check fails, Response.Redirect ends the request by default, so the rest of
        ' Page_Load does not run for a denied user.
        If oSecurityCheck.RunCheck() = True Then
            intUserID = oSecurityCheck.UserID
        Else
            intUserID = -1
            Response.Redirect("../../denied.aspx")
        End If

        ' Access stays False unless the license key check passes and module 5 is enabled; a failed
        ' key check skips CheckModule entirely.
        blnAllowAccess = False

        objApplicationLicense = New AlreRen.belroLor.Library.ApplicationLicense
        objApplicationLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If objApplicationLicense.CheckLicenseKey("") = True Then
            blnAllowAccess = objApplicationLicense.CheckModule(5)
        End If
        objApplicationLicense = Nothing
        If blnAllowAccess = False Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=5")
        End If

        intPageSize = 10
        ' The global setting overrides the default of 10, then gets clamped to 1..200: 0 becomes
        ' 10 and 500 becomes 200. The lower bound also keeps the division in the page-count
        ' calculation from dividing by zero.
        intPageSize = oGlobalSettings.PageSize
        If intPageSize < 1 Then intPageSize = 10
        If intPageSize > 200 Then intPageSize = 200

        ' The sign of the order ID carries the sort direction to the loaders: positive sends
        ' SortOrder 1, zero or negative sends 0, and the absolute value picks the column.
        intOrderByID = 1
        intDirection = 0

        ' On first load, a non-numeric or missing callid or assetid becomes 0. orderbyid only
        ' replaces the default when it is numeric.
        If Page.IsPostBack = False Then
            'Default intCallID from page load
            If IsNumeric(Request.QueryString("callid")) = True Then
                intCallID = Request.QueryString("callid")
            Else
                intCallID = 0
            End If
            If IsNumeric(Request.QueryString("assetid")) = True Then
                intAssetID = Request.QueryString("assetid")
            Else
                intAssetID = 0
            End If


            If IsNumeric(Request.QueryString("orderbyid")) = True Then
                intOrderByID = Request.QueryString("orderbyid")
            End If

            ' Stores the IDs in page fields so postbacks, including btnAdd_Click and the remove
            ' command, can read them back.
            txtCallID.Value = intCallID.ToString
            txtAssetID.Value = intAssetID.ToString

        Else

            'Retrieve our variables off the page
            intOrderByID = txtOrderByID.Value
            ' txtMaxPages and txtOrderByID are converted without a numeric check, unlike the other
            ' fields read here.
            intMaxPages = txtMaxPages.Value

            If IsNumeric(txtCallID.Value) = True Then
                intCallID = txtCallID.Value
            Else
                intCallID = 0
            End If
            If IsNumeric(txtAssetID.Value) = True Then
                intAssetID = txtAssetID.Value
            Else
                intAssetID = 0
            End If
            If IsNumeric(txtPageNum.Value) = True Then
                intPageNum = txtPageNum.Value
            Else
                intPageNum = 1
            End If
            If IsNumeric(txtDir.Value) = True Then
                intDirection = txtDir.Value
            End If

            ' Example: page 3 with direction -1 gives page 2. Page 2 with direction +1 and a page
            ' count of 2 gives 3, which is clamped to 2. The lower bound is applied first, so a
            ' page count of 0 yields page 0.
            intPageNum = intPageNum + intDirection
            If intPageNum < 1 Then intPageNum = 1
            If intPageNum > intMaxPages Then intPageNum = intMaxPages

        End If

        ' Looks up the call only to detect archived status 9. If the lookup fails or the call ID
        ' is 0, blnArchived stays False.
        Dim objCallDetails As New AlreRen.belroLor.Library.CallDetails
        objCallDetails.ConnectionString = oGlobalSettings.ConnectionString
        objCallDetails.CallID = intCallID
        If objCallDetails.GetCallDetails() = True Then
            If objCallDetails.CallStatusID = 9 Then
                blnArchived = True
                tblAssetHeader.Visible = False
            End If
        End If
        objCallDetails = Nothing

        txtOrderByID.Value = intOrderByID.ToString

        ' The three blocks below are mutually exclusive. If both IDs are nonzero, none of them
        ' runs, intTotalRecords stays 0, and the page shows "No Records To Display".
        If intAssetID = 0 And intCallID <> 0 Then
            Set_CallAssets_By_Page(intCallID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
            ' In call mode only the asset grid is shown.
            dgCalls.Visible = False
            If blnArchived = True Then
                dgAssets.Columns(4).Visible = False
            End If
        End If

        If intCallID = 0 And intAssetID <> 0 Then
            Set_AssetCalls_By_Page(intAssetID, intOrderByID, intPageNum, intPageSize, intTotalRecords)
            tblAssetHeader.Visible = False
            ' Header texts come from the configurable system labels. The grid is bound again after
            ' they are set.
            dgCalls.Columns(0).HeaderText = oGlobalSettings.SysLabels.Item("SysLabel2")
            dgCalls.Columns(2).HeaderText = oGlobalSettings.SysLabels.Item("SysLabel11")
            dgCalls.Columns(4).HeaderText = oGlobalSettings.SysLabels.Item("SysLabel8")
            dgCalls.Columns(5).HeaderText = oGlobalSettings.SysLabels.Item("SysLabel9")
            dgCalls.Columns(6).HeaderText = oGlobalSettings.SysLabels.Item("SysLabel20")
            dgCalls.DataBind()
            dgAssets.Visible = False
        End If

        ' With neither ID, all grids and the pager are hidden. The page count is then 0, so the
        ' no-records message also appears.
        If intCallID = 0 And intAssetID = 0 Then
            tblPager.Visible = False
            tblAssetHeader.Visible = False
            dgCalls.Visible = False
            dgAssets.Visible = False
        End If


        lblPageNum.Text = intPageNum.ToString
        ' "/" is floating-point division, so 25 records at 10 per page gives 2.5, which rounds up
        ' to 3. Zero records gives 0 pages.
        intMaxPages = Math.Ceiling(intTotalRecords / intPageSize)
        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        txtPageNum.Value = intPageNum.ToString
        txtMaxPages.Value = intMaxPages.ToString
        ' Resets the step so a postback that does not set a direction stays on the same page.
        txtDir.Value = "0"

        If intMaxPages = 0 Then
            ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b>"
            tblPager.Visible = False
            dgCalls.Visible = False
            dgAssets.Visible = False
        End If

        ' Evaluates data-binding expressions on all the page's controls after every label and
        ' field above has been set.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Returns 0 in three cases: the handle type is not 1 to 5, no row matches, or the AssetID is
    ''' null. Only the first row read is used, so duplicate handles return whichever row the
    ''' database gives first.
    ''' </summary>
    Function GetAssetIDByHandle(ByVal intAssetHandleType As Integer, ByVal strAssetHandle As String) As Integer
        'intAssetHandleType = 0 = Return nothing
        'intAssetHandleType = 1 = Asset Unique ID
        'intAssetHandleType = 2 = Asset Network Name
        'intAssetHandleType = 3 = Asset Tag
        'intAssetHandleType = 4 = Serial Number

        Dim strSQL As String = ""
        Dim intAssetID As Integer = 0

        ' Only the column being matched changes between cases. The handle is always sent as an
        ' NVarChar parameter, never concatenated into the SQL.
        Select Case intAssetHandleType
            Case 1
                strSQL = "SELECT AssetID From tbl_IxvadorAssets WHERE AssetDisplayID = @AssetHandle"
            Case 2
                strSQL = "SELECT AssetID From tbl_IxvadorAssets WHERE ComputerName = @AssetHandle"
            Case 3
                strSQL = "SELECT AssetID From tbl_IxvadorAssets WHERE AssetTag = @AssetHandle"
            Case 4
                strSQL = "SELECT AssetID From tbl_IxvadorAssets WHERE SerialNumber = @AssetHandle"
            Case 5
                ' Type 5 only builds a query when the handle is numeric, so the CAST to float
                ' receives numeric text. Otherwise strSQL stays empty and the method returns 0
                ' without touching the database.
                If IsNumeric(strAssetHandle) = True Then
                    strSQL = "SELECT AssetID From tbl_IxvadorAssets WHERE AssetID = CAST(@AssetHandle AS float)"
                End If
        End Select
        If strSQL <> "" Then
            Dim data As New SqlDatabase(strConnect)
            Dim dbcmd As DbCommand
            Dim dr As SqlDataReader

            dbcmd = data.GetSqlStringCommand(strSQL)
            data.AddInParameter(dbcmd, "AssetHandle", SqlDbType.NVarChar, strAssetHandle)
            dr = data.ExecuteReader(dbcmd)
            If dr.Read() = True Then
                If IsDBNull(dr("AssetID")) = False Then
                    intAssetID = dr("AssetID")
                End If
            End If
            dr.Close()
            dr = Nothing
            dbcmd.Dispose()
            dbcmd = Nothing
            data = Nothing
        End If
        Return intAssetID
    End Function

    ''' <summary>
    ''' Sends the call ID, sort column, direction, page number and page size to the stored procedure
    ''' and binds its first result table to dgAssets. It reads the TotalRecords output parameter
    ''' after execution into the ByRef argument. Example: order ID -3 sends SortBy 3 and SortOrder
    ''' 0. The method always returns True; database errors propagate as exceptions.
    ''' </summary>
    Function Set_CallAssets_By_Page(ByVal intCallID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim data As New SqlDatabase(strConnect)
        Dim dbcmd As DbCommand
        Dim i As Integer
        Dim intOrder As Integer
        Dim intArray(10) As Integer

        dbcmd = data.GetStoredProcCommand("sp_Get_IxvadorAssets_For_Call_By_Page")
        data.AddInParameter(dbcmd, "ReqCallID", SqlDbType.Int, intCallID)
        data.AddInParameter(dbcmd, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            Dim intOrdersort As Integer = 1
            data.AddInParameter(dbcmd, "SortOrder", SqlDbType.Int, intOrdersort)
        Else
            Dim intOrdersort As Integer = 0
            data.AddInParameter(dbcmd, "SortOrder", SqlDbType.Int, intOrdersort)
        End If
        data.AddInParameter(dbcmd, "CurrentPage", SqlDbType.Int, intPageNum)
        data.AddInParameter(dbcmd, "PageSize", SqlDbType.Int, intPageSize)
        data.AddOutParameter(dbcmd, "TotalRecords", SqlDbType.Int, 4)

        Dim ds As DataSet = data.ExecuteDataSet(dbcmd)

        ' Output parameters are only available after the command has executed, so this must follow
        ' ExecuteDataSet.
        intTotalRecords = data.GetParameterValue(dbcmd, "TotalRecords")

        dgAssets.DataSource = ds.Tables(0).DefaultView
        dgAssets.DataBind()

        ds.Dispose()
        ds = Nothing
        dbcmd.Dispose()
        dbcmd = Nothing
        data = Nothing

        For i = 1 To 10
            If i = Math.Abs(intOrderByID) Then
                intOrder = intOrderByID * -1
            Else
                intOrder = i
            End If
            intArray(i) = intOrder
        Next

        Return True
    End Function

    ''' <summary>
    ''' Runs per grid row; header, footer and other item types are skipped. It builds the click and
    ''' double-click script calls with the asset ID and display ID, and fills the "lastdate" label.
    ''' </summary>
    Sub CheckAsset(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        Dim dtmDate As Date
        Dim strDate As String
        Dim lblLabel As Label
        Dim intID As Integer = 0
        Dim strAssetDisplayID As String = ""

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drv As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            intID = 0
            ' A null AssetID is sent to the client as 0.
            If IsDBNull(drv("AssetID")) = False Then intID = drv("AssetID")
            If IsDBNull(drv("AssetDisplayID")) = False Then
                strAssetDisplayID = drv("AssetDisplayID")
                ' JavaScript-encoding keeps quotes in the display ID from ending the single-quoted
                ' script argument in the attributes below.
                strAssetDisplayID = HttpUtility.JavaScriptStringEncode(strAssetDisplayID)
            End If

            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & intID.ToString & "', '" & strAssetDisplayID & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & intID.ToString & "', '" & strAssetDisplayID & "');"
            'Last Updated Date
            lblLabel = objArgs.Item.FindControl("lastdate")
            If IsDBNull(drv("LastUpdated")) = False Then
                dtmDate = drv("LastUpdated")
                ' -1 gives month-first 24-hour, -2 gives day-first 24-hour, and 1 gives
                ' month-first 12-hour with AM/PM. 2 and every other value give day-first 12-hour.
                ' A null LastUpdated leaves the label unchanged.
                Select Case intRegion
                    Case -1 'US - With Seconds
                        strDate = Format(dtmDate, "MM/dd/yyyy HH:mm:ss")
                    Case -2 'Hong Kong - With Seconds
                        strDate = Format(dtmDate, "dd/MM/yyyy HH:mm:ss")
                    Case 1 'US
                        strDate = Format(dtmDate, "MM/dd/yyyy h:mm:ss tt")
                    Case 2 'UK/AU
                        strDate = Format(dtmDate, "dd/MM/yyyy h:mm:ss tt")
                    Case Else ' Other
                        strDate = Format(dtmDate, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblLabel.Text = strDate
            End If
        End If
    End Sub


    ''' <summary>
    ''' Per-row handler for the calls grid. It wires click scripts with the row's CallID, writes
    ''' entered and due dates as date and time on two lines using the same region mapping as
    ''' CheckAsset, and marks overdue calls.
    ''' </summary>
    Sub CheckCall(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        Dim dtmDate As Date
        Dim strDate As String
        Dim lblLabel As Label
        Dim strDateCreated As String = "", strDueDate As String = "", strStatus As String = ""
        Dim intNumCompletedProblems As Integer = 0
        Dim intNumCompletedAssets As Integer = 0
        Dim intNumCompletedActions As Integer = 0
        Dim intNumTotalAssets As Integer = 0
        Dim intNumTotalProblems As Integer = 0
        Dim intNumTotalActions As Integer = 0
        Dim dtmAlertDate As Date

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drv As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            objArgs.Item.Attributes("onclick") = "cmdCallRecordClick(this, '" & objArgs.Item.DataItem("CallID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdCallRecordDblClick(this, '" & objArgs.Item.DataItem("CallID") & "');"

            'Date Entered
            lblLabel = objArgs.Item.FindControl("dateEntered")
            If IsDBNull(drv("DateEntered")) = False Then
                dtmDate = drv("DateEntered")
                Select Case intRegion
                    Case -1 'US
                        strDateCreated = Format(dtmDate, "MM/dd/yyyy") & "<br>" & Format(dtmDate, "HH:mm:ss")
                    Case -2 'AU
                        strDateCreated = Format(dtmDate, "dd/MM/yyyy") & "<br>" & Format(dtmDate, "HH:mm:ss")
                    Case 1 'US
                        strDateCreated = Format(dtmDate, "MM/dd/yyyy") & "<br>" & Format(dtmDate, "h:mm:ss tt")
                    Case 2 'AU
                        strDateCreated = Format(dtmDate, "dd/MM/yyyy") & "<br>" & Format(dtmDate, "h:mm:ss tt")
                    Case Else 'Default
                        strDateCreated = Format(dtmDate, "dd/MM/yyyy") & "<br>" & Format(dtmDate, "h:mm:ss tt")
                End Select
                lblLabel.Text = strDateCreated

            End If

            'AlertDate
            lblLabel = objArgs.Item.FindControl("alert")
            If IsDBNull(drv("DueDate")) = False Then
                dtmAlertDate = drv("DueDate")
                Select Case intRegion
                    Case -1 'US
                        strDueDate = Format(dtmAlertDate, "MM/dd/yyyy") & "<br>" & Format(dtmAlertDate, "HH:mm:ss")
                    Case -2 'AU
                        strDueDate = Format(dtmAlertDate, "dd/MM/yyyy") & "<br>" & Format(dtmAlertDate, "HH:mm:ss")
                    Case 1 'US
                        strDueDate = Format(dtmAlertDate, "MM/dd/yyyy") & "<br>" & Format(dtmAlertDate, "h:mm:ss tt")
                    Case 2 'AU
                        strDueDate = Format(dtmAlertDate, "dd/MM/yyyy") & "<br>" & Format(dtmAlertDate, "h:mm:ss tt")
                    Case Else 'Default
                        strDueDate = Format(dtmAlertDate, "dd/MM/yyyy") & "<br>" & Format(dtmAlertDate, "h:mm:ss tt")
                End Select
                ' DateDiff is negative when the due time is already past. The Overdue marker is
                ' suppressed for status IDs 3 and 6.
                If DateDiff(DateInterval.Minute, System.DateTime.Now, dtmAlertDate) < 0 And CInt(drv("CallStatusID")) <> 3 And CInt(drv("CallStatusID")) <> 6 Then
                    lblLabel.Text = strDueDate & "<br><b><font color=""#FF0000"">Overdue</font></b>"
                Else
                    lblLabel.Text = strDueDate
                End If
            End If

            'Call Status
            lblLabel = objArgs.Item.FindControl("callStatus")
            If IsDBNull(drv("CallStatusTitle")) = False Then
                ' The comparison ignores case, so "new" or "New" is also shown in bold.
                If UCase(CStr(drv("CallStatusTitle"))) = "NEW" Then
                    lblLabel.Text = "<b>" & CStr(drv("CallStatusTitle")) & "</b>"
                Else
                    lblLabel.Text = drv("CallStatusTitle")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors Set_CallAssets_By_Page with an asset ID and a different stored procedure, binding
    ''' the results to dgCalls. Page_Load then changes the header texts and binds again.
    ''' </summary>
    Function Set_AssetCalls_By_Page(ByVal intAssetID As Integer, ByVal intOrderByID As Integer, ByVal intPageNum As Integer, ByVal intPageSize As Integer, ByRef intTotalRecords As Integer) As Boolean
        Dim data As New SqlDatabase(strConnect)
        Dim dbcmd As DbCommand
        Dim i As Integer
        Dim intOrder As Integer
        Dim intArray(10) As Integer

        dbcmd = data.GetStoredProcCommand("sp_Get_Calls_For_IxvadorAsset_By_Page")
        data.AddInParameter(dbcmd, "ReqAssetID", SqlDbType.Int, intAssetID)
        data.AddInParameter(dbcmd, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            Dim intOrdersort As Integer = 1
            data.AddInParameter(dbcmd, "SortOrder", SqlDbType.Int, intOrdersort)
        Else
            Dim intOrdersort As Integer = 0
            data.AddInParameter(dbcmd, "SortOrder", SqlDbType.Int, intOrdersort)
        End If
        data.AddInParameter(dbcmd, "CurrentPage", SqlDbType.Int, intPageNum)
        data.AddInParameter(dbcmd, "PageSize", SqlDbType.Int, intPageSize)
        data.AddOutParameter(dbcmd, "TotalRecords", SqlDbType.Int, 4)

        Dim ds As DataSet = data.ExecuteDataSet(dbcmd)

        intTotalRecords = data.GetParameterValue(dbcmd, "TotalRecords")

        dgCalls.DataSource = ds.Tables(0).DefaultView
        dgCalls.DataBind()

        ds.Dispose()
        ds = Nothing
        dbcmd.Dispose()
        dbcmd = Nothing
        data = Nothing

        For i = 1 To 10
            If i = Math.Abs(intOrderByID) Then
                intOrder = intOrderByID * -1
            Else
                intOrder = i
            End If
            intArray(i) = intOrder
        Next

        Return True
    End Function

    ''' <summary>
    ''' Adds one asset to the call stored in txtCallID. lstAssetHandle gives the handle type, and
    ''' txtAssetHandle gives the value. Nothing is added unless the call ID is numeric and the type
    ''' is nonzero.
    ''' </summary>
    Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim strAssetHandle As String
        Dim intCallID As Integer = 0
        Dim intAssetID As Integer = 0
        Dim intAssetHandleType As Integer = 0

        ' strConnect is already set here because Page_Load runs before this click handler.
        Dim objIxvadorAssetDetails As New IxvadorAssetDetails
        objIxvadorAssetDetails.ConnectionString = strConnect

        If IsNumeric(lstAssetHandle.Value) = True Then
            intAssetHandleType = lstAssetHandle.Value
        End If

        If IsNumeric(txtCallID.Value) = True And intAssetHandleType <> 0 Then
            intCallID = txtCallID.Value

            ' For type 5 with numeric text, the asset ID is used directly and checked with
            ' GetAssetDetails before adding. Type 5 with non-numeric text falls into the else
            ' branch, where GetAssetIDByHandle returns 0, so nothing is added.
            If IsNumeric(txtAssetHandle.Value) = True And intAssetHandleType = 5 Then
                intAssetID = txtAssetHandle.Value
                objIxvadorAssetDetails.AssetID = intAssetID
                If objIxvadorAssetDetails.GetAssetDetails() = True Then
                    objIxvadorAssetDetails.AddAssetToCall(intCallID, intAssetID, intSiteID)
                End If
            Else
                strAssetHandle = txtAssetHandle.Value
                Select Case strAssetHandle
                    ' An empty handle adds nothing but still redirects.
                    Case "" 'Don't do anything
                    Case Else
                        'You can call the GetAssetIDByHandle(intAssetHandleType, strAssetHandle) to return an assetID
                        'Fills the variables based on the submit
                        'intAssetHandleType = 0 = Return nothing
                        'intAssetHandleType = 1 = Asset Unique ID
                        'intAssetHandleType = 2 = Asset Network Name
                        'intAssetHandleType = 3 = Asset Tag
                        'intAssetHandleType = 4 = Serial Number
                        intAssetID = GetAssetIDByHandle(intAssetHandleType, strAssetHandle)
                        ' Based on the requested asset id above, we will return a 0 for not in database, some value for in database
                        'If not equal to 0, the asset is in the table, add it to the hardware inventory TABLE
                        If intAssetID <> 0 Then
                            ' Only assets found by the lookup are added; a result of 0 means no
                            ' match.
                            objIxvadorAssetDetails.AddAssetToCall(intCallID, intAssetID, intSiteID)
                        End If
                End Select
            End If
        Else
            ' A non-numeric call ID or a handle type of 0 sends the redirect below with callid=0,
            ' which shows the empty page.
            intCallID = 0
        End If

        objIxvadorAssetDetails = Nothing

        'Transfer back to the page with no query strings so it doesn't keep adding the product
        Response.Redirect("Call_IxvadorAssets.aspx?callid=" & intCallID.ToString)

    End Sub

    ''' <summary>
    ''' Handles only the RemoveAsset command. The asset ID comes from the text of the row's second
    ''' cell, and the call ID from txtCallID. The asset is removed only when both are numeric. The
    ''' redirect then reloads the list, with callid=0 if the call ID was not numeric.
    ''' </summary>
    Private Sub dgAssets_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgAssets.ItemCommand
        If e.CommandName = "RemoveAsset" Then
            Dim intAssetID As Integer
            Dim intCallID As Integer
            Dim objIxvadorAssetDetails As New IxvadorAssetDetails
            objIxvadorAssetDetails.ConnectionString = strConnect


            If IsNumeric(txtCallID.Value) = True Then
                intCallID = txtCallID.Value

                If IsNumeric(e.Item.Cells(1).Text) = True Then
                    intAssetID = e.Item.Cells(1).Text
                    objIxvadorAssetDetails.RemoveAssetFromCall(intCallID, intAssetID, intSiteID)
                End If
            Else
                intCallID = 0
            End If
            objIxvadorAssetDetails = Nothing

            'Transfer back to the page with no query strings so it doesn't keep adding the product
            Response.Redirect("Call_IxvadorAssets.aspx?callid=" & intCallID.ToString)

        End If
    End Sub

End Class
