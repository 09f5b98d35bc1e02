' Lists the assets linked under one asset, plus that asset's own parent if it has one, and can set
' or clear a link from query values on the first request. A link is the AssetPID column of
' tbl_VersaAssets: a child holds its parent's AssetID, and 0 means no parent. Page_Load checks
' security and parses assetid, assetlinkid and remove. For a user who may manage assets, it then
' calls Set_AssetLink or Remove_AssetLink before Set_Assets builds the listing query and binds
' dgAssets. CheckAsset then styles each bound row. The strSQL field is shared by all three data
' methods, each of which overwrites it before use.
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data

Imports System.Drawing
Imports System.Web.UI.WebControls

Public Class VersaAsset_links
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set_Assets appends to this string, so it clears it first; the link methods assign it
    ''' outright.
    ''' </summary>
    Private strSQL As String
    Private strConnect As String = ""
    Private intRegion As Integer = 0
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer = 0
        Dim int_AssetID As Integer = 0
        Dim int_AssetPID As Integer = 0
        Dim int_AssetLinkID As Integer = 0
        Dim int_Remove As Integer = 0

        strConnect = oGlobalSettings.VersaAssetsDSN
        intRegion = oGlobalSettings.Region

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Response.Redirect ends the response by default, so nothing below runs when the check
        ' fails.
        If Not oSecurityCheck.RunCheck Then
            Response.Redirect("../../denied.aspx")
        End If

        If Not Page.IsPostBack Then

            'get QS parameters.
            If IsNumeric(Request.QueryString("assetid")) Then
                ' Each query value falls back to 0 when it is missing or not numeric, and 0 means
                ' "not supplied" in the checks below.
                int_AssetID = CInt(Request.QueryString("assetid"))
            Else
                int_AssetID = 0
            End If

            If IsNumeric(Request.QueryString("assetlinkid")) Then
                int_AssetLinkID = CInt(Request.QueryString("assetlinkid"))
            Else
                int_AssetLinkID = 0
            End If

            If IsNumeric(Request.QueryString("remove")) Then
                int_Remove = CInt(Request.QueryString("remove"))
            Else
                int_Remove = 0
            End If

            'check if ok to proceed (links change only for a user who may manage assets).
            If Not int_AssetID = 0 And Not int_AssetLinkID = 0 And oSecurityCheck.UserDetails.CanManageAssets Then
                'check if remove instruction was given.
                If int_Remove = 0 Then
                    Me.Set_AssetLink(int_AssetID, int_AssetLinkID)
                Else
                    Me.Remove_AssetLink(int_AssetLinkID)
                End If
            End If

            'write data to hidden fields for later use.
            txtAssetID.Value = int_AssetID.ToString

            If Not int_AssetID = 0 Then
                'get and display assets.
                Me.Set_Assets(int_AssetID)
            Else
                ' Without an asset there is nothing to link to, so the grid stays unbound and the
                ' create button is disabled.
                Me.btnCreateLink.Disabled = True
            End If

            ' Evaluates data-binding expressions on the page and on all its child controls.
            Me.DataBind()

        End If

    End Sub

    ''' <summary>
    ''' Makes intLinkedAsset a child of intAssetID. It returns False when both IDs are equal, which
    ''' blocks an asset from becoming its own parent, and also when no row matched. It returns True
    ''' when at least one row was updated. Exceptions are rethrown unchanged.
    ''' </summary>
    Function Set_AssetLink(ByVal intAssetID As Integer, ByVal intAssetLinkID As Integer) As Boolean
        'retusn false if links same.

        Dim blnOK As Boolean = False

        'check if link same.
        If Not intAssetID = intAssetLinkID Then
            Try
                Dim oDB As New SqlDatabase(strConnect)

                ' For the arguments (5, 9), this sets AssetPID = 5 on the row whose AssetID is 9.
                strSQL = "UPDATE tbl_VersaAssets SET AssetPID = " & intAssetID.ToString & " WHERE AssetID = " & intAssetLinkID.ToString

                If oDB.ExecuteNonQuery(CommandType.Text, strSQL) > 0 Then
                    blnOK = True
                End If
            Catch ex As System.Exception
                'catch exceptions early in dev.
                Throw
            End Try
        End If

        Return blnOK

    End Function

    ''' <summary>
    ''' Detaches the given asset by setting its AssetPID to 0. It returns True only if a row was
    ''' updated, and database errors propagate to the caller.
    ''' </summary>
    Function Remove_AssetLink(ByVal intAssetLinkID As Integer) As Boolean
        'returns true if asset removed.

        Dim blnOK As Boolean = False

        Try
            Dim oDB As New SqlDatabase(strConnect)

            strSQL = "UPDATE tbl_VersaAssets SET AssetPID = 0 WHERE AssetID = " & intAssetLinkID.ToString

            If oDB.ExecuteNonQuery(CommandType.Text, strSQL) > 0 Then
                blnOK = True
            End If
        Catch ex As System.Exception
            'catch exceptions early in dev.
            Throw
        End Try

        Return blnOK

    End Function

    ''' <summary>
    ''' Builds one query that returns the children of intAssetID, plus its parent when that is
    ''' nonzero, and binds it to dgAssets. It returns True in every case where no exception occurs.
    ''' </summary>
    Function Set_Assets(ByVal intAssetID As Integer) As Boolean
        'returns true if assets found.

        strSQL = ""

        'get assetpid for specified assetid.
        Dim oDetails As New AlreRen.belroLor.Library.VersaAssetDetails

        oDetails.ConnectionString = strConnect
        oDetails.AssetID = intAssetID

        ' When the details lookup fails or the asset has no parent, only the children query runs.
        If oDetails.GetAssetDetails Then

            'check if part of parent link.
            If Not oDetails.AssetPID = 0 Then
                ' The parent row's AssetPID is forced to -99. Under the final ORDER BY AssetPID
                ' ASC, that sorts it ahead of every child, which all share the same positive
                ' AssetPID. CheckAsset also treats the value as "no parent".
                strSQL = "SELECT tbl_VersaAssets.AssetID, (-99) AS AssetPID, tbl_VersaAssets.AssetDisplayID, tbl_VersaAssets.AssetTypeID, " & _
                                    "tbl_VersaAssets.AssetStatusID, tbl_VersaAssets.SerialNumber, tbl_VersaAssets.LastUpdated, " & _
                                    "(select AssetType from tbl_VersaAssetTypes where AssetTypeID = tbl_VersaAssets.AssetTypeID) AS AssetType, " & _
                                    "(select AssetStatus from tbl_VersaAssetStatus where AssetStatusID = tbl_VersaAssets.AssetStatusID) AS AssetStatus, " & _
                                    "(SELECT COUNT(AssetID) FROM tbl_VersaAssets AliasVersaAssets WHERE AssetPID = tbl_VersaAssets.AssetID) AS NumChildAssets " & _
                                    "FROM tbl_VersaAssets WHERE tbl_VersaAssets.AssetID = " & oDetails.AssetPID.ToString & " UNION "
            End If
        End If

        oDetails = Nothing

        ' NumChildAssets is a correlated count of rows that name each listed asset as their
        ' parent. UNION removes duplicate rows, and the ORDER BY applies to the combined result.
        strSQL = strSQL & "SELECT tbl_VersaAssets.AssetID, tbl_VersaAssets.AssetPID, tbl_VersaAssets.AssetDisplayID, tbl_VersaAssets.AssetTypeID, " & _
                            "tbl_VersaAssets.AssetStatusID, tbl_VersaAssets.SerialNumber, tbl_VersaAssets.LastUpdated, " & _
                            "(select AssetType from tbl_VersaAssetTypes where AssetTypeID = tbl_VersaAssets.AssetTypeID) AS AssetType, " & _
                            "(select AssetStatus from tbl_VersaAssetStatus where AssetStatusID = tbl_VersaAssets.AssetStatusID) AS AssetStatus, " & _
                            "(SELECT COUNT(AssetID) FROM tbl_VersaAssets AliasVersaAssets WHERE AssetPID = tbl_VersaAssets.AssetID) AS NumChildAssets " & _
                            "FROM tbl_VersaAssets WHERE tbl_VersaAssets.AssetPID = " & intAssetID.ToString & " ORDER BY AssetPID ASC"

        Dim oDB As New SqlDatabase(strConnect)
        Dim ds As New DataSet

        ds = oDB.ExecuteDataSet(CommandType.Text, strSQL)

        'connect display fields to dataset using datagrid.
        Me.dgAssets.DataSource = ds.Tables(0).DefaultView
        Me.dgAssets.DataBind()

        ds.Dispose()
        ds = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Per-row handler for the asset grid. It adds click scripts carrying the asset ID and display
    ''' ID, and marks cells for assets that have children or a parent. It relies on each row having
    ''' at least nine cells.
    ''' </summary>
    Sub CheckAsset(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)

        'Index into the cells collection using the column name or the
        'column index. Remember the name can be set from the designer or
        'in code, either programmatically by setting the HeaderText or
        'explicitly setting the Columns().Name property.
        Dim rowView As Data.DataRowView
        Dim j, z As Integer
        Dim strTemp As String

        Dim intAssetID As Integer = 0
        Dim strAssetDisplayID As String = ""

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            rowView = objArgs.Item.DataItem

            If Not IsDBNull(rowView.Item("AssetID")) Then
                intAssetID = CInt(rowView.Item("AssetID"))
            End If

            If Not IsDBNull(rowView.Item("AssetDisplayID")) Then
                strAssetDisplayID = CStr(rowView.Item("AssetDisplayID"))
                ' Encoding escapes quotes and backslashes so the display ID can sit safely inside
                ' the single-quoted script argument below.
                strAssetDisplayID = HttpUtility.JavaScriptStringEncode(strAssetDisplayID)
            End If

            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & intAssetID.ToString & "', '" & strAssetDisplayID & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & intAssetID.ToString & "');"

            'assign attribute if asset has children.
            If Not IsDBNull(rowView.Item("NumChildAssets")) Then
                ' A count of 3, for example, turns cell 1 red with the tooltip "Has Children (3)".
                j = CInt(rowView.Item("NumChildAssets"))
                If j > 0 Then
                    objArgs.Item.Cells(1).BackColor = System.Drawing.Color.Red
                    objArgs.Item.Cells(1).Attributes.Add("Title", "Has Children (" & CStr(rowView.Item("NumChildAssets")) & ")")
                End If
            End If

            'assign attribute if asset has parent.
            If Not IsDBNull(rowView.Item("AssetPID")) Then
                j = CInt(rowView.Item("AssetPID"))
                ' Only a positive AssetPID counts as a parent. That means both 0 and the -99
                ' marker on the listed parent row go to the Else branch.
                If j > 0 Then
                    objArgs.Item.Cells(2).BackColor = System.Drawing.Color.Green
                    objArgs.Item.Cells(2).Attributes.Add("Title", "Has Parent")
                    ' Leaving here keeps the normal layout for child rows, so cells 7 and 8 stay
                    ' separate.
                    Exit Sub
                Else
                    ' Rows without a parent merge cells 7 and 8 into one cell and hide the second.
                    ' This keeps the row width equal to that of child rows.
                    objArgs.Item.Cells(7).ColumnSpan = 2
                    objArgs.Item.Cells(8).Visible = False
                End If
            End If
        End If

        Exit Sub

    End Sub

End Class
