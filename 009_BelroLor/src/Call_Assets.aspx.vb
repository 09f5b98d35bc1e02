' Shows and edits the links between calls and assets held in tbl_CallAssets, behind a license
' check that runs on every request. On a first load, the query string decides the view: a call id
' with no asset id lists that call's assets in dgAssets, and an asset id with no call id lists
' that asset's calls in dgCalls. If both ids are zero, both blocks run and both grids end up
' hidden; if both are non-zero, neither block runs and no grid is bound. On postback, hidden
' fields filled by client script pick a remove, an add by id or an add by handle, and then the
' page redirects to itself with the call id so the list reloads through the first-load path.
' Removal only sets the Removed flag, and adding an existing link clears the flag instead of
' inserting a second row.
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports AlreRen.belroLor.Library

Public Class Call_Assets
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtCallID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtAssetID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtRemove As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents tblAssetHeader As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lstAssetHandle As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtAssetHandle As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents dgAssets As System.Web.UI.WebControls.DataGrid
    Protected WithEvents dgCalls As System.Web.UI.WebControls.DataGrid

    Dim strSQL As String
    ''' <summary>
    ''' Every query in this page uses this connection string, while the security check gets the one
    ''' from oGlobalSettings in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Page_Load sets intRegion before any grid is bound, because the row handlers CheckAsset and
    ''' CheckCall read it during DataBind; intSiteID is used by every write.
    ''' </summary>
    Dim intRegion As Integer = 0, intSiteID As Integer = 0
    Dim oSecurityCheck As New SecurityCheck()
    Public oGlobalSettings As New GlobalSettings()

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
        intSiteID = oGlobalSettings.SiteID
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        Dim intCallID As Integer, intAssetID As Integer
        Dim intAssetHandleType As Integer, strAssetHandle As String

        'check license key
        Dim bolEnabled As Boolean = False
        Dim oAppLicense As New ApplicationLicense
        oAppLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' CheckModule is asked only when the key check passes, so a failed key leaves bolEnabled
        ' False; the redirect then ends the request, and nothing below runs.
        If oAppLicense.CheckLicenseKey("") = True Then
            bolEnabled = oAppLicense.CheckModule(5)
        End If
        oAppLicense = Nothing
        If bolEnabled = False Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=5")
        End If

        If Page.IsPostBack = False Then

            'get the call id and asset id
            If IsNumeric(Request.QueryString("callid")) Then
                ' IsNumeric also accepts a value such as "3.5", which CInt rounds to 4, and a
                ' number beyond the Integer range passes IsNumeric but makes CInt throw.
                intCallID = CInt(Request.QueryString("callid"))
            Else
                intCallID = 0
            End If
            If IsNumeric(Request.QueryString("assetid")) Then
                intAssetID = CInt(Request.QueryString("assetid"))
            Else
                intAssetID = 0
            End If
            ' The call id is kept in a hidden field so that the postback branch knows which call
            ' to change.
            txtCallID.Value = intCallID.ToString()

            If intAssetID = 0 Then
                'get assets on call
                Call Set_CallAssets(intCallID)

                ' Only the call's assets are shown in this view.
                dgCalls.Visible = False
            End If

            'get calls for asset
            If intCallID = 0 Then

                ' Zero ids from the parsing above are what select this asset-centred view.
                Call Set_AssetCalls(intAssetID)

                'hide asset details
                tblAssetHeader.Visible = False

                ' These headers are changed after Set_AssetCalls has already bound the grid, so
                ' the DataBind below builds the header row again with the new text and runs
                ' CheckCall once more for each row.
                dgCalls.Columns(0).HeaderText = CStr(oGlobalSettings.SysLabels.Item("SysLabel2"))
                dgCalls.Columns(2).HeaderText = CStr(oGlobalSettings.SysLabels.Item("SysLabel11"))
                dgCalls.Columns(4).HeaderText = CStr(oGlobalSettings.SysLabels.Item("SysLabel8"))
                dgCalls.Columns(5).HeaderText = CStr(oGlobalSettings.SysLabels.Item("SysLabel9"))
                dgCalls.Columns(6).HeaderText = CStr(oGlobalSettings.SysLabels.Item("SysLabel20"))
                dgCalls.DataBind()

                'hide assets on call
                dgAssets.Visible = False
            End If
        Else
            'set call id
            If IsNumeric(txtCallID.Value) Then
                ' The postback branch acts only when txtCallID holds a number, and it always ends
                ' with a redirect.
                intCallID = CInt(txtCallID.Value)

                'get selections from ui
                If IsNumeric(txtAssetID.Value) Then
                    intAssetID = CInt(txtAssetID.Value)
                    ' txtRemove = 1 removes the link; any other numeric value, such as 0, does
                    ' nothing, because both add branches run only when txtRemove is not numeric,
                    ' for example when it is empty.
                    If IsNumeric(txtRemove.Value) Then
                        If CDbl(txtRemove.Value) = 1 Then
                            'remove asset from call
                            Call RemoveAssetFromCall(intCallID, intAssetID, intSiteID)
                        End If
                    ElseIf intAssetID = -99 Then
                        'add asset to the call via handle
                        If IsNumeric(lstAssetHandle.Value) Then
                            ' An asset id of -99 marks an add by handle; the list value is the
                            ' handle type, 1 to 4, that GetAssetIDByHandle understands.
                            intAssetHandleType = CInt(lstAssetHandle.Value)
                            strAssetHandle = txtAssetHandle.Value
                            If strAssetHandle <> "" Then
                                'get the resource ID by matching the asset handle
                                intAssetID = GetAssetIDByHandle(intAssetHandleType, strAssetHandle)

                                ' A result of 0 means no asset matched or the handle type was
                                ' unknown, so nothing is added.
                                If intAssetID <> 0 Then
                                    'insert the resource id into the call asset table
                                    Call Add_Asset(intCallID, intAssetID, intSiteID)
                                End If
                            End If
                        End If
                    Else
                        'add resource to the call
                        Call Add_Asset(intCallID, intAssetID, intSiteID)
                    End If
                End If
            Else
                ' A non-numeric call id sends the redirect with callid=0.
                intCallID = 0
            End If

            'refresh page w/ call id
            Response.Redirect("Call_Assets.aspx?callid=" & intCallID.ToString())

        End If

    End Sub

    Public Sub RemoveAssetFromCall(ByVal intCallID As Integer, ByVal intAssetID As Integer, ByVal intSiteID As Integer)
        Dim objSysDb As Database, strSql As String
        ' The replication weight is 2 raised to the site id, so site 3 gives 8; CInt overflows and
        ' throws once the site id reaches 31.
        Dim intSiteIDWeight As Integer = CInt(2 ^ intSiteID)
        objSysDb = New SqlDatabase(strConnect)
        ' The row is kept with Removed = 1, so Add_Asset can find it later and set the flag back
        ' to 0.
        strSql = "UPDATE tbl_CallAssets SET Removed = 1, SysReplication = " & intSiteIDWeight.ToString() & " WHERE AssetID = " & intAssetID.ToString() & " AND CallID = " & intCallID.ToString()
        objSysDb.ExecuteNonQuery(CommandType.Text, strSql)
        objSysDb = Nothing
    End Sub

    ''' <summary>
    ''' The handle type picks which tbl_Assets column is matched against the text, which is sent as
    ''' a parameter. Any other type leaves strSql empty and returns 0. Only the first row read is
    ''' used, so if several assets share a handle, the row the server returns first wins, since the
    ''' query has no ORDER BY. A null AssetID also gives 0.
    ''' </summary>
    Public Function GetAssetIDByHandle(ByVal intAssetHandleType As Integer, ByVal strAssetHandle As String) As Integer
        'get the resource id
        Dim objRS As SqlDataReader, strSql As String = "", intReturnAssetID As Integer = 0
        Select Case intAssetHandleType
            Case 1
                'asset id
                strSql = "SELECT AssetID From tbl_Assets WHERE AssetDisplayID = @AssetHandle"
            Case 2
                'computer name
                strSql = "SELECT AssetID From tbl_Assets WHERE ComputerName = @AssetHandle"
            Case 3
                'asset tag
                strSql = "SELECT AssetID From tbl_Assets WHERE AssetTag = @AssetHandle"
            Case 4
                'serial tag
                strSql = "SELECT AssetID From tbl_Assets WHERE SerialNumber = @AssetHandle"
        End Select
        If strSql <> "" Then
            Dim objSysDb As Database = New SqlDatabase(strConnect)
            Dim objCmd As DbCommand = objSysDb.GetSqlStringCommand(strSql)
            objSysDb.AddInParameter(objCmd, "@AssetHandle", DbType.String, strAssetHandle)
            objRS = CType(objSysDb.ExecuteReader(objCmd), SqlDataReader)
            If objRS.Read() Then
                If IsDBNull(objRS("AssetID")) = False Then
                    intReturnAssetID = CInt(objRS("AssetID"))
                End If
            End If
            objRS.Close()
            objRS = Nothing
        End If
        Return intReturnAssetID
    End Function

    ''' <summary>
    ''' The LEFT JOIN keeps link rows whose asset is missing from tbl_Assets, and those rows come
    ''' back with a null AssetDisplayID and LastUpdated, which CheckAsset allows for. Links with
    ''' Removed = 1 are left out, and the function always returns True.
    ''' </summary>
    Function Set_CallAssets(ByVal intCallID As Integer) As Boolean
        Dim objSysDb As Database, objSysDs As New DataSet
        objSysDb = New SqlDatabase(strConnect)
        strSQL = "SELECT tbl_CallAssets.CallID, tbl_CallAssets.AssetID, tbl_Assets.AssetDisplayID, tbl_Assets.LastUpdated AS LastUpdated FROM tbl_CallAssets LEFT OUTER JOIN tbl_Assets ON tbl_CallAssets.AssetID = tbl_Assets.AssetID WHERE tbl_CallAssets.CallID = " & intCallID.ToString() & " AND tbl_CallAssets.Removed = 0 ORDER BY tbl_Assets.AssetDisplayID"
        objSysDs = objSysDb.ExecuteDataSet(CommandType.Text, strSQL)

        dgAssets.DataSource = objSysDs.Tables(0).DefaultView
        dgAssets.DataBind()
        objSysDs.Dispose()
        objSysDs = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Runs for each bound row of the asset grid; header, footer and other item types are skipped,
    ''' because only Item and AlternatingItem rows carry a DataRowView.
    ''' </summary>
    Sub CheckAsset(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drvResults As DataRowView
            drvResults = CType(objArgs.Item.DataItem, DataRowView)

            'get the asset id
            Dim intAssetID As Integer = 0, strAssetDisplayID As String = ""
            If IsDBNull(drvResults("AssetID")) = False Then
                intAssetID = CInt(drvResults("AssetID"))
            End If
            If IsDBNull(drvResults("AssetDisplayID")) = False Then
                strAssetDisplayID = CStr(drvResults("AssetDisplayID"))
                'encode for a script string to deal with assets that have quotes or other such characters in their display id field
                strAssetDisplayID = HttpUtility.JavaScriptStringEncode(strAssetDisplayID)
            End If

            'add events to datagrid
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & intAssetID.ToString & "', '" & strAssetDisplayID & "');"
            ' A null AssetID is sent to the script as '0' and a null display id as an empty
            ' string.
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & intAssetID.ToString & "', '" & strAssetDisplayID & "');"

            Dim lblLastDate As Label
            lblLastDate = CType(objArgs.Item.FindControl("lastdate"), Label)
            If Not IsDBNull(drvResults("LastUpdated")) Then
                Dim dteLastUpdate2 As Date = CDate(drvResults("LastUpdated"))
                Dim strLastUpdate As String

                ' Regions -1 and -2 use 24-hour time, and 1 and 2 use 12-hour time with AM/PM.
                ' Region -1 and 1 put the month first, and every other value, including unknown
                ' ones, puts the day first.
                Select Case intRegion
                    Case -1
                        strLastUpdate = Format(dteLastUpdate2, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strLastUpdate = Format(dteLastUpdate2, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strLastUpdate = Format(dteLastUpdate2, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strLastUpdate = Format(dteLastUpdate2, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strLastUpdate = Format(dteLastUpdate2, "dd/MM/yyyy h:mm:ss tt")
                End Select
                ' If LastUpdated is null, the label keeps whatever text the template gave it.
                lblLastDate.Text = strLastUpdate
            End If
        End If
    End Sub

    ''' <summary>
    ''' Formats each bound call row. The date and the time go on two lines split by a br tag, using
    ''' the same region rules as CheckAsset, and one label variable is reused in turn for the
    ''' entered date, the due date and the status.
    ''' </summary>
    Sub CheckCall(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim dteDateEntered As Date, dteLastUpdate As Date, strLastUpdate As String
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drvResults As DataRowView
            drvResults = CType(objArgs.Item.DataItem, DataRowView)

            Dim lblenDate As Label
            lblenDate = CType(objArgs.Item.FindControl("dateEntered"), Label)
            If Not IsDBNull(drvResults("DateEntered")) Then
                dteDateEntered = CDate(drvResults("DateEntered"))
                Select Case intRegion
                    Case -1
                        strLastUpdate = Format(dteDateEntered, "MM/dd/yyyy") & "<br>" & Format(dteDateEntered, "HH:mm:ss")
                    Case -2
                        strLastUpdate = Format(dteDateEntered, "dd/MM/yyyy") & "<br>" & Format(dteDateEntered, "HH:mm:ss")
                    Case 1
                        strLastUpdate = Format(dteDateEntered, "MM/dd/yyyy") & "<br>" & Format(dteDateEntered, "h:mm:ss tt")
                    Case 2
                        strLastUpdate = Format(dteDateEntered, "dd/MM/yyyy") & "<br>" & Format(dteDateEntered, "h:mm:ss tt")
                    Case Else
                        strLastUpdate = Format(dteDateEntered, "dd/MM/yyyy") & "<br>" & Format(dteDateEntered, "h:mm:ss tt")
                End Select
                lblenDate.Text = strLastUpdate
            End If
            lblenDate = CType(objArgs.Item.FindControl("alert"), Label)
            If Not IsDBNull(drvResults("DueDate")) Then
                dteLastUpdate = CDate(drvResults("DueDate"))
                Select Case intRegion
                    Case -1
                        strLastUpdate = Format(dteLastUpdate, "MM/dd/yyyy") & "<br>" & Format(dteLastUpdate, "HH:mm:ss")
                    Case -2
                        strLastUpdate = Format(dteLastUpdate, "dd/MM/yyyy") & "<br>" & Format(dteLastUpdate, "HH:mm:ss")
                    Case 1
                        strLastUpdate = Format(dteLastUpdate, "MM/dd/yyyy") & "<br>" & Format(dteLastUpdate, "h:mm:ss tt")
                    Case 2
                        strLastUpdate = Format(dteLastUpdate, "dd/MM/yyyy") & "<br>" & Format(dteLastUpdate, "h:mm:ss tt")
                    Case Else
                        strLastUpdate = Format(dteLastUpdate, "dd/MM/yyyy") & "<br>" & Format(dteLastUpdate, "h:mm:ss tt")
                End Select
                ' DateDiff counts the minute boundaries crossed from now to the due date, so a due
                ' time of 10:00:30 seen at 10:01:10 gives -1 and shows Overdue. Calls with status
                ' 3 or 6 are never marked.
                If DateDiff(DateInterval.Minute, Date.Now, dteLastUpdate) < 0 And drvResults("CallStatusID") <> 3 And drvResults("CallStatusID") <> 6 Then
                    lblenDate.Text = strLastUpdate & "<br><b><font color=""#FF0000"">Overdue</font></b>"
                Else
                    lblenDate.Text = strLastUpdate
                End If
            End If

            lblenDate = CType(objArgs.Item.FindControl("callStatus"), Label)
            If Not IsDBNull(drvResults("CallStatusTitle")) Then
                ' UCase makes the match case-insensitive, so "New" and "new" are also shown in
                ' bold.
                If UCase(drvResults("CallStatusTitle")) = "NEW" Then
                    lblenDate.Text = "<b>" & drvResults("CallStatusTitle") & "</b>"
                Else
                    lblenDate.Text = drvResults("CallStatusTitle")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The query starts from tbl_CallAssets through a RIGHT JOIN, so a link whose call row is
    ''' missing still appears, with null call columns; CheckCall checks the date and status fields
    ''' for nulls. Rows are ordered by call id, and the function always returns True.
    ''' </summary>
    Function Set_AssetCalls(ByVal intAssetID As Integer) As Boolean

        Dim objSysDb As Database, objSysDs As New DataSet
        objSysDb = New SqlDatabase(strConnect)
        strSQL = "SELECT tbl_Calls.CallID, tbl_Calls.Subject, tbl_Calls.PriorityID, tbl_Calls.CallStatusID, tbl_CallStatus.CallStatusTitle, tbl_Calls.DueDate, tbl_Users_2.FirstName AS OFN, tbl_Users_2.LastName AS OLN, dbo.tbl_Groups.GroupName, tbl_Queues.QueueName, tbl_Calls.DateEntered, tbl_Users_1.FirstName AS LFN, tbl_Users_1.LastName AS LLN FROM tbl_Users tbl_Users_1 RIGHT OUTER JOIN tbl_Calls ON tbl_Users_1.UserID = tbl_Calls.HDUserID LEFT OUTER JOIN tbl_Queues ON tbl_Calls.QueueID = tbl_Queues.QueueID LEFT OUTER JOIN tbl_Groups ON tbl_Calls.GroupID = tbl_Groups.GroupID LEFT OUTER JOIN tbl_Users tbl_Users_2 ON tbl_Calls.UserID = tbl_Users_2.UserID LEFT OUTER JOIN tbl_CallStatus ON tbl_Calls.CallStatusID = tbl_CallStatus.CallStatusID RIGHT OUTER JOIN tbl_CallAssets ON tbl_Calls.CallID = tbl_CallAssets.CallID WHERE tbl_CallAssets.AssetID = " & intAssetID.ToString() & " AND tbl_CallAssets.Removed = 0 ORDER By tbl_CallAssets.CallID"
        objSysDs = objSysDb.ExecuteDataSet(CommandType.Text, strSQL)

        dgCalls.DataSource = objSysDs.Tables(0).DefaultView
        dgCalls.DataBind()
        objSysDs.Dispose()
        objSysDs = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Looks for a link row whatever its Removed flag is. If none exists, it inserts one with the
    ''' site id. If one exists, it sets Removed = 0, which also re-stamps an already active link. It
    ''' returns the affected row count: 1 for an insert, and the number of matching rows for an
    ''' update.
    ''' </summary>
    Public Function Add_Asset(ByVal intCallID As Integer, _
                    ByVal intAssetID As Integer, _
                    ByVal intSiteID As Integer) As Integer
        Dim objSysDb As Database, objRS As SqlDataReader, bolInsert As Boolean = True, intRowsAffected As Integer
        objSysDb = New SqlDatabase(strConnect)

        'see if the asset is already assigned to the call
        strSQL = "SELECT AssetID FROM tbl_CallAssets WHERE CallID = " & intCallID.ToString() & " AND AssetID = " & intAssetID.ToString()
        ' The reader is closed before the write below runs on the same Database object.
        objRS = objSysDb.ExecuteReader(CommandType.Text, strSQL)
        If objRS.Read() Then
            'asset is already assigned to call, it's probably removed, so update it... otherwise ignore...
            bolInsert = False
        End If
        objRS.Close()

        ' This is the same weight rule as in RemoveAssetFromCall, so site 3 gives 8.
        Dim intSiteIDWeight As Integer = CInt(2 ^ intSiteID)
        If bolInsert = True Then
            strSQL = "INSERT INTO tbl_CallAssets (CallID, SiteID, AssetID, Removed, SysReplication) VALUES (" & intCallID.ToString() & ", " & intSiteID.ToString() & ", " & intAssetID.ToString() & ", 0, " & intSiteIDWeight.ToString() & ")"
        Else
            strSQL = "UPDATE tbl_CallAssets SET Removed = 0, SysReplication = " & intSiteIDWeight.ToString() & " WHERE AssetID = " & intAssetID.ToString() & " AND CallID = " & intCallID.ToString()
        End If
        intRowsAffected = objSysDb.ExecuteNonQuery(CommandType.Text, strSQL)

        objSysDb = Nothing

        Return intRowsAffected
    End Function

End Class
