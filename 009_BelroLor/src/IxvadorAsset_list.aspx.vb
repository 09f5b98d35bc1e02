' Lists assets from the asset database in a grid, filtered by first letter, status and sort order
' taken from the query string, and can delete one asset first when the request asks for it.
' Page_Load reads the settings and licence into page fields, runs any delete on first load, then
' calls Set_Assets, which builds and runs the query and binds dgAssets. Binding raises CheckAsset
' for each row; it reads intRegion, so Page_Load must set the fields before Set_Assets runs. Later
' requests that post back skip both the delete and the rebuild.
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class IxvadorAsset_list
    Inherits System.Web.UI.Page
    Private strSQL As String
    ''' <summary>
    ''' Connection string for the asset data itself. The licence, security and utility objects use
    ''' oGlobalSettings.ConnectionString instead.
    ''' </summary>
    Private strConnect As String = ""
    Private intRegion As Integer = 0
    ''' <summary>
    ''' Set from the licence in Page_Load. Set_Assets uses it to choose between an unlimited query
    ''' and a TOP-limited one.
    ''' </summary>
    Private intNumLicensedAssets As Integer = 0
    Dim oSecurityCheck As SecurityCheck = New SecurityCheck

    Public oGlobalSettings As New GlobalSettings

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

        'Get the connection string
        strConnect = oGlobalSettings.IxvadorAssetsDSN

        'Get the region
        intRegion = oGlobalSettings.Region

        'Set the connection string for the security checks
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        'Check Global Settings
        Dim oLicense As ApplicationLicense = New ApplicationLicense
        oLicense.ConnectionString = oGlobalSettings.ConnectionString
        ' The module check runs only when the licence key check passes. A missing Asset module
        ' redirects to the restriction page, and the rest of this page does not run.
        If oLicense.CheckLicenseKey("") = True Then
            If oLicense.CheckModule(ModuleID.Asset) = False Then
                Response.Redirect("../../LicenseRestriction.aspx?moduleid=" & ModuleID.Asset)
            End If
        End If
        intNumLicensedAssets = oLicense.NumAgentAssets
        oLicense = Nothing

        ' The delete and the list rebuild happen only on the first request, not on postbacks.
        If Page.IsPostBack = False Then
            ' A delete needs del=1, a numeric assetid, a passing security check and an
            ' administrator user. If any condition fails, the delete is skipped without a message
            ' and the list still loads.
            If IsNumeric(Request.QueryString("del")) Then
                If CInt(Request.QueryString("del")) = 1 Then
                    'A request to delete an asset
                    If IsNumeric(Request.QueryString("assetid")) Then
                        If oSecurityCheck.RunCheck Then
                            'They are allowed!
                            If oSecurityCheck.IsAdministrator Then
                                Delete_Asset(CInt(Request.QueryString("assetid")))
                            End If
                        End If
                    End If
                End If
            End If

            ' Runs after any delete, so a deleted asset no longer appears in the rebuilt list.
            Set_Assets()

            Page.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Removes one row by AssetID and always returns True. It declares its own strSQL, which hides
    ''' the page-level field of the same name.
    ''' </summary>
    Function Delete_Asset(ByVal intAssetID As Integer) As Boolean
        Dim oIxvadorAssets As SqlDatabase
        Dim strSQL As String
        oIxvadorAssets = New SqlDatabase(strConnect)
        strSQL = "DELETE FROM tbl_IxvadorAssets WHERE AssetID = " & intAssetID.ToString
        oIxvadorAssets.ExecuteNonQuery(Data.CommandType.Text, strSQL)
        Return True
    End Function

    ''' <summary>
    ''' Builds the list query from the query-string values filter, status, alpha and orderbyid, and
    ''' falls back to a default when a value is missing or not numeric. It binds the result to
    ''' dgAssets and rewrites the sortable column headers. For example, filter=2, alpha=3, status=4
    ''' and orderbyid=-9 give "WHERE tbl_IxvadorAssets.Surname Like 'C%' AND
    ''' tbl_IxvadorAssets.AssetStatusID = 4 ORDER BY LastUpdated DESC".
    ''' </summary>
    Function Set_Assets() As Boolean
        Dim intAlpha As Integer
        Dim intFilter As Integer
        Dim intStatus As Integer
        Dim strSearchField As String
        Dim strOrderByField As String
        Dim strOrderBy As String
        Dim strFirstLetter As String
        Dim intSortArray(10) As Integer
        Dim intCount As Integer
        Dim intOrderById As Integer
        Dim intPointer As Integer
        Dim oDS As Data.DataSet

        'Get the utils
        Dim oUtils As utils1 = New utils1
        oUtils.ConnectionString = oGlobalSettings.ConnectionString

        'Get the filter
        intFilter = 1
        If IsNumeric(Request.QueryString("filter")) = True Then
            intFilter = CInt(Request.QueryString("filter"))
        End If

        'Get the status
        intStatus = 0
        ' A status of 0, the default, or any negative value adds no status condition.
        If IsNumeric(Request.QueryString("status")) = True Then
            intStatus = CInt(Request.QueryString("status"))
        End If

        Select Case intFilter
            Case Is = 1
                strSearchField = "tbl_IxvadorAssets.AssetDisplayID"
            Case Is = 2
                strSearchField = "tbl_IxvadorAssets.Surname"
            Case Is = 3
                strSearchField = "tbl_IxvadorAssets.FirstName"
            Case Else
                strSearchField = "tbl_IxvadorAssets.AssetDisplayID"
        End Select

        intOrderById = 1
        If IsNumeric(Request.QueryString("orderbyid")) Then intOrderById = CInt(Request.QueryString("orderbyid"))
        ' The sign of orderbyid picks the direction and its size picks the column, so -5 sorts by
        ' AssignedTo descending. Sizes outside 1 to 9, including 0, sort by AssetDisplayID.
        Select Case Math.Abs(intOrderById)
            Case Is = 1
                strOrderByField = "AssetDisplayID"
            Case Is = 2
                strOrderByField = "AssetType"
            Case Is = 3
                strOrderByField = "Model"
            Case Is = 4
                strOrderByField = "SerialNumber"
            Case Is = 5
                strOrderByField = "AssignedTo"
            Case Is = 6
                strOrderByField = "BOrg1"
            Case Is = 7
                strOrderByField = "Location"
            Case Is = 8
                strOrderByField = "AssetStatus"
            Case Is = 9
                strOrderByField = "LastUpdated"
            Case Else
                strOrderByField = "AssetDisplayID"
        End Select

        If intOrderById < 0 Then
            strOrderBy = strOrderByField & " DESC"
        Else
            strOrderBy = strOrderByField
        End If

        If IsNumeric(Request.QueryString("alpha")) = True Then
            'Get the first letter of the surname
            intAlpha = CInt(Request.QueryString("alpha"))
            ' An alpha of 27 removes the letter filter. Other values outside 1 to 26 fall back to
            ' 1. The value maps to an uppercase letter through its character code, so 3 + 64 = 67
            ' gives "C".
            If intAlpha = 27 Then
                strFirstLetter = ""
            Else
                If intAlpha < 1 Or intAlpha > 26 Then intAlpha = 1
                strFirstLetter = Chr(intAlpha + 64)
            End If
        Else
            ' With no numeric alpha, the list starts filtered to "A".
            intAlpha = 1
            strFirstLetter = Chr(intAlpha + 64)
        End If

        ' The licence's agent-PC count: 2550 (its largest) lists every matching row. Any other value
        ' becomes the TOP row limit in the query.
        If intNumLicensedAssets = 2550 Then
            strSQL = "SELECT tbl_IxvadorAssets.AssetID, tbl_IxvadorAssets.AssetPID, tbl_IxvadorAssets.AssetDisplayID, tbl_IxvadorAssets.Model, tbl_IxvadorAssets.Configuration, tbl_IxvadorAssets.Location, tbl_IxvadorAssets.BOrg1, tbl_IxvadorAssets.AssetTypeID, tbl_IxvadorAssets.AssetStatusID, tbl_IxvadorAssets.SerialNumber, (tbl_IxvadorAssets.FirstName + ' ' + tbl_IxvadorAssets.Surname) AS AssignedTo, tbl_IxvadorAssets.LastUpdated, (select AssetType from tbl_IxvadorAssetTypes where AssetTypeID = tbl_IxvadorAssets.AssetTypeID) AS AssetType, (select AssetStatus from tbl_IxvadorAssetStatus where AssetStatusID = tbl_IxvadorAssets.AssetStatusID) AS AssetStatus, (SELECT COUNT(AssetID) FROM tbl_IxvadorAssets AliasIxvadorAssets WHERE AssetPID = tbl_IxvadorAssets.AssetID) AS NumChildAssets FROM tbl_IxvadorAssets"
        Else
            strSQL = "SELECT TOP " & intNumLicensedAssets & " tbl_IxvadorAssets.AssetID, tbl_IxvadorAssets.AssetPID, tbl_IxvadorAssets.AssetDisplayID, tbl_IxvadorAssets.Model, tbl_IxvadorAssets.Configuration, tbl_IxvadorAssets.Location, tbl_IxvadorAssets.BOrg1, tbl_IxvadorAssets.AssetTypeID, tbl_IxvadorAssets.AssetStatusID, tbl_IxvadorAssets.SerialNumber, (tbl_IxvadorAssets.FirstName + ' ' + tbl_IxvadorAssets.Surname) AS AssignedTo, tbl_IxvadorAssets.LastUpdated, (select AssetType from tbl_IxvadorAssetTypes where AssetTypeID = tbl_IxvadorAssets.AssetTypeID) AS AssetType, (select AssetStatus from tbl_IxvadorAssetStatus where AssetStatusID = tbl_IxvadorAssets.AssetStatusID) AS AssetStatus, (SELECT COUNT(AssetID) FROM tbl_IxvadorAssets AliasIxvadorAssets WHERE AssetPID = tbl_IxvadorAssets.AssetID) AS NumChildAssets FROM tbl_IxvadorAssets"
        End If

        If strFirstLetter <> "" Then
            strSQL &= " WHERE " & strSearchField & " Like '" & strFirstLetter & "%'"
        End If

        ' The status condition starts the WHERE clause only when no letter clause was added;
        ' otherwise it is joined with AND.
        If intStatus > 0 Then
            If strFirstLetter <> "" Then
                strSQL &= " AND tbl_IxvadorAssets.AssetStatusID = " & intStatus.ToString
            Else
                strSQL &= " WHERE tbl_IxvadorAssets.AssetStatusID = " & intStatus.ToString
            End If
        End If

        strSQL &= " ORDER BY " & strOrderBy

        Dim oIxvadorAssets As SqlDatabase
        oIxvadorAssets = New SqlDatabase(strConnect)
        oDS = New Data.DataSet
        oDS = oIxvadorAssets.ExecuteDataSet(CommandType.Text, strSQL)

        ' The grid binds here. That raises CheckAsset for each row, which depends on intRegion
        ' already being set.
        dgAssets.DataSource = oDS.Tables(0).DefaultView
        dgAssets.DataBind()

        'Set the asc / desc
        For intCount = 1 To 10
            ' Each header gets its own column number as its sort id, except the current sort
            ' column, which gets the negated current id so that clicking it again reverses the
            ' direction. With orderbyid=3, the Model header calls cmdSort(-3) and every other
            ' header calls cmdSort with its own number.
            If intCount = Math.Abs(intOrderById) Then
                intPointer = intOrderById * (-1)
            Else
                intPointer = intCount
            End If
            intSortArray(intCount) = intPointer
        Next

        ' Grid columns 2 to 10 hold sort ids 1 to 9 in the same order as the Select Case above.
        ' Columns 0 and 1 are the parent and child markers that CheckAsset colours.
        dgAssets.Columns(2).HeaderText = oUtils.ConvertQuotes("<a href='javascript:cmdSort(" & intSortArray(1).ToString & ");' title='Click to sort'>AssetID</a>")
        dgAssets.Columns(3).HeaderText = oUtils.ConvertQuotes("<a href='javascript:cmdSort(" & intSortArray(2).ToString & ");' title='Click to sort'>Type</a>")
        dgAssets.Columns(4).HeaderText = oUtils.ConvertQuotes("<a href='javascript:cmdSort(" & intSortArray(3).ToString & ");' title='Click to sort'>Model</a>")
        dgAssets.Columns(5).HeaderText = oUtils.ConvertQuotes("<a href='javascript:cmdSort(" & intSortArray(4).ToString & ");' title='Click to sort'>Serial No.</a>")
        dgAssets.Columns(6).HeaderText = oUtils.ConvertQuotes("<a href='javascript:cmdSort(" & intSortArray(5).ToString & ");' title='Click to sort'>Assigned To</a>")
        dgAssets.Columns(7).HeaderText = oUtils.ConvertQuotes("<a href='javascript:cmdSort(" & intSortArray(6).ToString & ");' title='Click to sort'>BOrg1</a>")
        dgAssets.Columns(8).HeaderText = oUtils.ConvertQuotes("<a href='javascript:cmdSort(" & intSortArray(7).ToString & ");' title='Click to sort'>Location</a>")
        dgAssets.Columns(9).HeaderText = oUtils.ConvertQuotes("<a href='javascript:cmdSort(" & intSortArray(8).ToString & ");' title='Click to sort'>Status</a>")
        dgAssets.Columns(10).HeaderText = oUtils.ConvertQuotes("<a href='javascript:cmdSort(" & intSortArray(9).ToString & ");' title='Click to sort'>Last Updated</a>")

        'Clean up
        oDS.Dispose()
        oDS = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Runs for each grid item while it binds, and acts only on data rows (Item and
    ''' AlternatingItem); header and footer rows are left alone. It attaches the click scripts,
    ''' formats the last-updated time and marks parent or child links.
    ''' </summary>
    Sub CheckAsset(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        Dim drvAsset As DataRowView
        Dim lblLastUpdated As Label
        Dim dtmTemp As DateTime
        Dim strLastUpdated As String
        Dim intAssetID As Integer = 0
        Dim strAssetDisplayID As String = ""

        ' A null AssetID is passed to the scripts as 0, and a null display ID as an empty string.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            drvAsset = objArgs.Item.DataItem

            'Get the database fields
            If Not IsDBNull(drvAsset("AssetID")) Then
                intAssetID = CInt(drvAsset("AssetID"))
            End If
            If Not IsDBNull(drvAsset("AssetDisplayID")) Then
                strAssetDisplayID = CStr(drvAsset("AssetDisplayID"))
                'Escape the display ID for the script string (quotes, backslashes)
                strAssetDisplayID = HttpUtility.JavaScriptStringEncode(strAssetDisplayID)
            End If

            'Call the javascript routine
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & intAssetID.ToString & "', '" & strAssetDisplayID & "');"
            ' Double-click passes only the asset id to its script.
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & intAssetID.ToString & "');"

            'format the localised date times
            lblLastUpdated = objArgs.Item.FindControl("lastdate")
            ' When LastUpdated is null, the "lastdate" label keeps its markup text. Negative
            ' region values give a 24-hour clock and positive ones a 12-hour clock with AM/PM. Any
            ' unlisted region uses the day-first 12-hour format.
            If Not IsDBNull(drvAsset("LastUpdated")) Then
                dtmTemp = CDate(drvAsset("LastUpdated"))
                Select Case intRegion
                    Case Is = -1 'US
                        strLastUpdated = Format(dtmTemp, "MM/dd/yyyy HH:mm:ss")
                    Case Is = -2 'UK
                        strLastUpdated = Format(dtmTemp, "dd/MM/yyyy HH:mm:ss")
                    Case Is = 1 'US
                        strLastUpdated = Format(dtmTemp, "MM/dd/yyyy h:mm:ss tt")
                    Case Is = 2 'UK
                        strLastUpdated = Format(dtmTemp, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strLastUpdated = Format(dtmTemp, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblLastUpdated.Text = strLastUpdated
            End If

            ' Cell 0 turns red, with the count in its tooltip, when other assets name this one as
            ' their AssetPID. That count comes from the NumChildAssets subquery.
            If Not IsDBNull(drvAsset("NumChildAssets")) Then
                If CInt(drvAsset("NumChildAssets")) > 0 Then
                    'Has children
                    objArgs.Item.Cells(0).BackColor = Drawing.Color.Red
                    objArgs.Item.Cells(0).Attributes.Add("Title", "Has Children (" & CStr(drvAsset("NumChildAssets")) & ")")
                End If
            End If
            If Not IsDBNull(drvAsset("AssetPID")) Then
                ' Any positive AssetPID counts as having a parent, so cell 1 turns green. A null
                ' or zero AssetPID leaves the cell unchanged.
                If CInt(drvAsset("AssetPID")) > 0 Then
                    'Has a parent
                    objArgs.Item.Cells(1).BackColor = Drawing.Color.Green
                    objArgs.Item.Cells(1).Attributes.Add("Title", "Has Parent")
                End If
            End If
        End If
    End Sub
End Class
