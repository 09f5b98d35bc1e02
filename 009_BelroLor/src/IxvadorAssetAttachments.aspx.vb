Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports AlreRen.belroLor.Library

Imports Microsoft.Practices.EnterpriseLibrary

Public Class IxvadorAssetAttachments
    Inherits System.Web.UI.Page

    Private strSQLCommand As String
    Private strConnect As String = ""
    Private intRegion As Integer = 0
    Private intSiteID As Integer = 0
    Private intAssetID As Integer = 0
    Private intDelete As Integer = 0
    Private intPageMode As Integer = 0
    Public _strJSFileName As String
    Public oGlobalSettings As New GlobalSettings
    Private oSecurityCheck As New SecurityCheck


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
    ''' Order matters: access check, read posted state, delete, then rebind so the grid shows the
    ''' list after the delete.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim SeqNum As Integer
        Dim blnDataBound As Boolean

        ' ** Set intAssetID **
        intAssetID = 0

        ' *** Make Sure User Has IxvadorAssets Access ***
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        strConnect = oGlobalSettings.IxvadorAssetsDSN

        ' *** Get Locale and SiteID ***
        intRegion = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID

        If Not oSecurityCheck.RunCheck Then
            ' The redirect ends the response, so nothing below runs for a user who fails the
            ' check.
            Response.Redirect("../../denied.aspx")
        Else
            ' Users without asset management rights still see the list; only the add section is
            ' hidden.
            If Not oSecurityCheck.UserDetails.CanManageAssets Then
                divAddAttachment.Visible = False
                divAddAttachmentSpacer.Visible = False
            End If
        End If

        ' *** First time in? ***
        If Not Page.IsPostBack Then

            ' *** Get Page Mode ***
            If IsNumeric(Request.QueryString("pagemode")) Then intPageMode = CInt(Request.QueryString("pagemode"))

            ' *** Get Asset ID ***
            If IsNumeric(Request.QueryString("assetid")) Then intAssetID = CInt(Request.QueryString("assetid"))

            ' *** Retrieve Asset Attachments ***
            blnDataBound = Show_Attachments(intAssetID)

        Else

            ' *** Get Page Mode ***
            If IsNumeric(hdnPageMode.Value) Then intPageMode = CInt(hdnPageMode.Value)

            ' *** Check Delete State ***
            If IsNumeric(hdnDelete.Value) Then
                intDelete = CInt(hdnDelete.Value)
            Else
                ' *** Reset It ***
                intDelete = 0
            End If

            ' *** Get the seqNum selected ***
            If IsNumeric(Request.Form("seqnum")) Then
                SeqNum = CInt(Request.Form("seqnum"))
            Else
                SeqNum = 0
            End If

            ' *** Make sure this is an assetid that can be deleted ***
            If IsNumeric(Request.Form("assetid")) Then
                ' On postback the asset id comes from the posted assetid field. Without it the id
                ' is 0 and the list is shown for asset 0.
                intAssetID = CInt(Request.Form("assetid"))
            Else
                intAssetID = 0
            End If

            ' *** Do we have an ID or a Confirmation? ***
            If intDelete = 1 And oSecurityCheck.UserDetails.CanManageAssets = True AndAlso (SeqNum <> 0 And intAssetID <> 0) Then
                ' A delete needs hdnDelete = 1, management rights, and a nonzero asset and
                ' sequence number. hdnDelete is sent back as 0 on every response, so each delete
                ' needs the client to set it again.
                blnDataBound = CBool(Delete_Attachment(intAssetID, SeqNum))
            End If

            ' *** Retrieve Asset Attachments ***
            blnDataBound = Show_Attachments(intAssetID)

        End If

        ' *** Set Asset ID ***
        assetid.Value = intAssetID.ToString

        ' *** Set Page Mode ***
        hdnPageMode.Value = intPageMode.ToString

        ' *** Reset Delete State ***
        hdnDelete.Value = "0"

        ' *** Hide the Regular Attachment management if we are attaching a new file ***
        If intPageMode = 1 Then
            ' *** Hides Attachment List ***
            divManageAttachments.Visible = False
        End If

        ' *** Databind - VERY IMPORTANT!!! ***
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Binds the asset's attachments newest first, without the file content. Always returns True.
    ''' </summary>
    Public Function Show_Attachments(ByVal intAssetID As Integer) As Boolean

        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim ds As New DataSet

        ' *** Get Attachments - NOTE: We are not retrieving the actual File Attachment ***
        strSQLCommand = "SELECT tbl_IxvadorAssetAttachments.AssetID, " & _
                        "tbl_IxvadorAssetAttachments.SiteID, " & _
                        "tbl_IxvadorAssetAttachments.DateEntered, " & _
                        "tbl_IxvadorAssetAttachments.LastUpdated, " & _
                        "tbl_IxvadorAssetAttachments.SeqNum, " & _
                        "tbl_IxvadorAssetAttachments.FileName, " & _
                        "tbl_IxvadorAssetAttachments.FileSize " & _
                        "FROM tbl_IxvadorAssetAttachments " & _
                        "WHERE AssetID = " & intAssetID.ToString & " " & _
                        "ORDER BY DateEntered DESC"
        ds = db.ExecuteDataSet(CommandType.Text, strSQLCommand)

        dgAttachments.DataSource = ds.Tables(0).DefaultView
        dgAttachments.DataBind()

        ds.Dispose()
        ds = Nothing

        ' *** CHECK FOR MANAGE ASSET ATTACHMENT PERMISIONS ***
        If Not oSecurityCheck.UserDetails.CanManageAssets Then
            ' Index 4 is the fifth grid column as declared in the page markup. Reordering the
            ' columns there changes which one is hidden.
            dgAttachments.Columns(4).Visible = False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Removes one attachment by asset and sequence number. Returns the number of rows deleted, 0
    ''' when none matched.
    ''' </summary>
    Public Function Delete_Attachment(ByVal intAssetID As Integer, ByVal intSeqNum As Integer) As Integer

        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        ' *** Delete the passed object ***
        strSQLCommand = "DELETE FROM tbl_IxvadorAssetAttachments " & _
                        "WHERE AssetID = " & intAssetID.ToString & " AND " & _
                        "SeqNum = " & intSeqNum.ToString
        Return db.ExecuteNonQuery(CommandType.Text, strSQLCommand)

    End Function

    ''' <summary>
    ''' Per data row of the grid; header and footer rows are skipped.
    ''' </summary>
    Public Sub CheckAttachment(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)

        ' *** If we are not handling a Header or Footer Row ***
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim OutboxRowData As DataRowView
            ' The grid is bound to a DataView, so each item is a DataRowView.
            OutboxRowData = CType(objArgs.Item.DataItem, DataRowView)

            ' *** Standard Row Click Code ***
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this);"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this);"

            ' *** Set Date Entered ***
            Dim MyLabel As Label
            MyLabel = CType(objArgs.Item.FindControl("dateEntered"), Label)
            ' A NULL DateEntered leaves the label text as set in the markup.
            If Not IsDBNull(OutboxRowData("DateEntered")) Then
                Dim objDateEntered As Date = OutboxRowData("DateEntered")
                Dim strDate As String

                ' *** format date based on local CultureInfo setting ***
                Select Case intRegion
                    ' Negative regions use a 24-hour clock and positive ones a 12-hour clock with
                    ' AM/PM. 1 and -1 put the month first; all others put the day first. For 9
                    ' April at 14:05:00, -1 gives "04/09/yyyy 14:05:00" and 2 gives "09/04/yyyy
                    ' 2:05:00 PM". The "/" separator and the AM/PM text come from the current
                    ' culture.
                    Case -1
                        strDate = Format(objDateEntered, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strDate = Format(objDateEntered, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strDate = Format(objDateEntered, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strDate = Format(objDateEntered, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strDate = Format(objDateEntered, "dd/MM/yyyy h:mm:ss tt")
                End Select
                MyLabel.Text = strDate
            End If

            ' *** Set Delete Button Click Event ***
            Dim MyButton As HtmlInputButton

            MyButton = CType(objArgs.Item.FindControl("btnDelete"), HtmlInputButton)

            ' *** CHECK FOR DELETE ASSET ATTACHMENT PERMISIONS ***
            If oSecurityCheck.UserDetails.CanManageAssets Then
                MyButton.Attributes.Add("onclick", "cmdDelAttachment('" & objArgs.Item.DataItem("SeqNum") & "');")
            Else
                ' An invisible button is not rendered, so users without rights get no delete
                ' control.
                MyButton.Visible = False
            End If

        End If

    End Sub

    ' Public property to provide the name of the .js file to the .aspx page
    Public Property JSFileName() As String
        Get
            Return _strJSFileName
        End Get
        Set(ByVal Value As String)
            _strJSFileName = Value
        End Set
    End Property

End Class
