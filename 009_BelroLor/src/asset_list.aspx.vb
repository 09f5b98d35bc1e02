Imports System.Configuration.ConfigurationManager
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Public Class asset_list
    Inherits System.Web.UI.Page
    ' strSQL variable contains the Transact-SQL
    Dim strSQL As String
    ' strConnect is a variable that holds the database connection string
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings       'GET GLOBAL SETTINGS (WEB.CONFIG)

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
        intRegion = oGlobalSettings.Region
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("del")) Then
                If CInt(Request.QueryString("del")) = 1 Then
                    If IsNumeric(Request.QueryString("assetid")) Then
                        If oSecurityCheck.RunCheck Then
                            If oSecurityCheck.IsAdministrator Or oSecurityCheck.UserDetails.CanManageAssets Then
                                'delete record
                                Delete_Asset(CInt(Request.QueryString("assetid")))
                            End If
                        End If
                    End If
                End If
            End If
            Set_Assets()
            Page.DataBind()
        End If
    End Sub

    Public Function Delete_Asset(ByVal intAssetID As Integer) As Boolean
        ' initialize db variable
        Dim db As New SqlDatabase(strConnect)
        Dim strSQL As String = "DELETE FROM tbl_Assets WHERE AssetID = " & intAssetID.ToString
        db.ExecuteNonQuery(CommandType.Text, strSQL)
        Return True
    End Function

    Public Function Set_Assets() As Boolean
        Dim intAlpha As Integer
        Dim strAlpha As String
        Dim strColumn As String
        Dim strOrderBy As String
        Dim tmpAssetStatus As Integer
        Dim tmpFilterBy As Integer
        Dim tmpOrderBy As Integer
        Dim intCounter As Integer
        Dim intSortControl As Integer
        Dim tmpArray(10) As Integer
        Dim utils As New AlreRen.belroLor.Library.utils1
        utils.ConnectionString = oGlobalSettings.ConnectionString

        tmpFilterBy = 1
        ' read in the request FilterBy
        If IsNumeric(Request.QueryString("filter")) = True Then
            ' request from the user is a valid number
            ' set tmpFilterBy to this number
            tmpFilterBy = CType(Request.QueryString("filter"), Integer)
        End If

        tmpAssetStatus = 0
        ' read in the request tmpAssetStatus
        If IsNumeric(Request.QueryString("status")) = True Then
            ' request from the user is a valid number
            ' set tmpAssetStatus to this number
            tmpAssetStatus = CType(Request.QueryString("status"), Integer)
        End If
        Select Case tmpFilterBy
            Case 1
                strColumn = "tbl_Assets.AssetDisplayID"
            Case 2
                strColumn = "tbl_Assets.Surname"
            Case 3
                strColumn = "tbl_Assets.FirstName"
            Case Else
                strColumn = "tbl_Assets.AssetDisplayID"
        End Select

        tmpOrderBy = 1
        ' read in the request tmpOrderBy
        If IsNumeric(Request.QueryString("orderbyid")) = True Then
            ' request from the user is a valid number
            ' set tmpOrderBy to this number
            tmpOrderBy = CType(Request.QueryString("orderbyid"), Integer)
        End If

        Select Case Math.Abs(tmpOrderBy)
            Case 1
                strOrderBy = "AssetDisplayID"
            Case 2
                strOrderBy = "AssetType"
            Case 3
                strOrderBy = "Model"
            Case 4
                strOrderBy = "SerialNumber"
            Case 5
                strOrderBy = "Configuration"
            Case 6
                strOrderBy = "AssignedTo"
            Case 7
                strOrderBy = "BDepartment"
            Case 8
                strOrderBy = "Location"
            Case 9
                strOrderBy = "AssetStatus"
            Case 10
                strOrderBy = "LastUpdated"
            Case Else
                strOrderBy = "AssetDisplayID"
        End Select

        ' Switch it around...
        ' Checking for a flag (negative) indicitive of
        ' reverse sort.
        If tmpOrderBy < 0 Then
            strOrderBy = strOrderBy & " DESC"
        Else
            ' No change is needed...
        End If

        If IsNumeric(Request.QueryString("alpha")) = True Then
            'Alpha Bar Present
            intAlpha = CInt(Request.QueryString("alpha"))
            If intAlpha = 27 Then
                'Display all the records (do not apply Criteria)
                strAlpha = ""
            Else
                ' request from the user is a valid number
                ' check to see if the displayno is between 1 and 26
                If intAlpha < 1 Or intAlpha > 26 Then
                    ' if not set this to one (show records that begin with A)
                    intAlpha = 1
                End If
                ' convert to the character equivalent
                ' add 64 to match the character set requirements
                strAlpha = Chr(intAlpha + 64)
            End If
        Else
            ' request for page is invalid - default to 1
            intAlpha = 1
            strAlpha = Chr(intAlpha + 64)
        End If

        'create sqlstring
        strSQL = "SELECT tbl_Assets.AssetID, tbl_Assets.AssetDisplayID, tbl_Assets.Model, tbl_Assets.Configuration, tbl_Assets.Location, tbl_Assets.BDepartment, tbl_Assets.AssetTypeID, tbl_Assets.AssetStatusID, tbl_Assets.SerialNumber, (tbl_Assets.FirstName + ' ' + tbl_Assets.Surname) AS AssignedTo, tbl_Assets.LastUpdated, (select AssetType from tbl_AssetTypes where AssetTypeID = tbl_Assets.AssetTypeID) AS AssetType, (select AssetStatus from tbl_AssetStatus where AssetStatusID = tbl_Assets.AssetStatusID) AS AssetStatus FROM tbl_Assets"

        If strAlpha <> "" Then
            strSQL = strSQL & " WHERE " & strColumn & " Like '" & strAlpha & "%'"
        End If

        If tmpAssetStatus > 0 Then

            If strAlpha <> "" Then
                strSQL = strSQL & " AND tbl_Assets.AssetStatusID = " & tmpAssetStatus.ToString
            Else
                strSQL = strSQL & " WHERE tbl_Assets.AssetStatusID = " & tmpAssetStatus.ToString
            End If

        End If
        strSQL = strSQL & " ORDER BY " & strOrderBy

        ' initialize db variable
        Dim db As New SqlDatabase(strConnect)
        ' create a dataset object to hold the records
        Dim objDS As New DataSet
        ' create the command object and connection
        objDS = db.ExecuteDataSet(CommandType.Text, strSQL)

        ' Bind datagrid to DataSet
        dgAssets.DataSource = objDS.Tables(0).DefaultView
        dgAssets.DataBind()

        ' destroy the DataSet object
        objDS.Dispose()
        objDS = Nothing

        ' Add the code here to modify the column formatting..

        For intCounter = 1 To 10
            If intCounter = Math.Abs(tmpOrderBy) Then
                intSortControl = tmpOrderBy * -1
            Else
                intSortControl = intCounter
            End If
            tmpArray(intCounter) = intSortControl
        Next

        Me.dgAssets.Columns(0).HeaderText = utils.ConvertQuotes("<a href='javascript:cmdSort(" & tmpArray(1).ToString & ");' title='Click to sort'>AssetID</a>")
        Me.dgAssets.Columns(1).HeaderText = utils.ConvertQuotes("<a href='javascript:cmdSort(" & tmpArray(2).ToString & ");' title='Click to sort'>Type</a>")
        Me.dgAssets.Columns(2).HeaderText = utils.ConvertQuotes("<a href='javascript:cmdSort(" & tmpArray(3).ToString & ");' title='Click to sort'>Model</a>")
        Me.dgAssets.Columns(3).HeaderText = utils.ConvertQuotes("<a href='javascript:cmdSort(" & tmpArray(4).ToString & ");' title='Click to sort'>Serial No.</a>")
        Me.dgAssets.Columns(4).HeaderText = "Configuration"
        Me.dgAssets.Columns(5).HeaderText = utils.ConvertQuotes("<a href='javascript:cmdSort(" & tmpArray(6).ToString & ");' title='Click to sort'>Assigned To</a>")
        Me.dgAssets.Columns(6).HeaderText = utils.ConvertQuotes("<a href='javascript:cmdSort(" & tmpArray(7).ToString & ");' title='Click to sort'>Department</a>")
        Me.dgAssets.Columns(7).HeaderText = utils.ConvertQuotes("<a href='javascript:cmdSort(" & tmpArray(8).ToString & ");' title='Click to sort'>Location</a>")
        Me.dgAssets.Columns(8).HeaderText = utils.ConvertQuotes("<a href='javascript:cmdSort(" & tmpArray(9).ToString & ");' title='Click to sort'>Status</a>")
        Me.dgAssets.Columns(9).HeaderText = utils.ConvertQuotes("<a href='javascript:cmdSort(" & tmpArray(10).ToString & ");' title='Click to sort'>Last Updated</a>")
        Return True

    End Function
    Public Sub CheckAsset(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim drvTemp As DataRowView
        Dim dtmLastDate As DateTime
        Dim strLastDate As String
        Dim lblLastUpdated As Label
        Dim intAssetID As Integer = 0
        Dim strAssetDisplayID As String = ""
        ' THIS SECTION OF CODE IS FOR THE ROW POPUP/ACTION-LINKS
        ' This section will formulate the ROW onClick event for managing the record

        ' This sub routine gets the current value of the <ItemNo> column
        ' and uses this "number" tp facilitate the onClick Action
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            drvTemp = CType(objArgs.Item.DataItem, DataRowView)
            If Not IsDBNull(drvTemp.Item("AssetID")) Then
                intAssetID = CInt(drvTemp.Item("AssetID"))
            End If
            If Not IsDBNull(drvTemp.Item("AssetDisplayID")) Then
                strAssetDisplayID = CStr(drvTemp.Item("AssetDisplayID"))
                strAssetDisplayID = HttpUtility.JavaScriptStringEncode(strAssetDisplayID)
            End If
            ' Working of the ROW OPTION right-click code.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & intAssetID.ToString & "', '" & strAssetDisplayID & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & intAssetID.ToString & "');"

            lblLastUpdated = CType(objArgs.Item.FindControl("lastdate"), Label)
            ' Check if fields are NULL
            If Not IsDBNull(drvTemp.Item("LastUpdated")) Then
                ' Use the LastUpdated field
                dtmLastDate = CDate(drvTemp.Item("LastUpdated"))
                'Right formatting for date/time
                Select Case intRegion
                    Case -1
                        'US short time format
                        strLastDate = Format(dtmLastDate, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        'UK short time 24 hour format
                        strLastDate = Format(dtmLastDate, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        'US default format
                        strLastDate = Format(dtmLastDate, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        'UK default format
                        strLastDate = Format(dtmLastDate, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        'day month year format (12 Hour)
                        strLastDate = Format(dtmLastDate, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblLastUpdated.Text = strLastDate
            End If
        End If

    End Sub
End Class
