' Shows a paged, sortable grid of library folders and documents, and carries the page's state
' between requests in hidden inputs. Page_Load reads that state from the query string on the first
' request or from the hidden fields on postback. It then applies any pending delete or copy,
' renders the current folder and writes the updated state back. Show_Documents_By_Page fills the
' grid and builds the sort links, CheckDocument sets up each row as it binds, and SetPaging
' rebuilds the page list from the page count worked out after the load. When page mode is 1 the
' grid works as a picker that copies a library document onto a record.
Imports BelroLor.SecurityCheck
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BelroLor.AppConfiguration
Imports AlreRen.belroLor.Library

Partial Public Class DocumentExplorer
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read when the field is initialised and used by every direct database call on this page,
    ''' while the security check and utils1 get oGlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    ''' <summary>
    ''' Overwritten in Page_Load and used in Copy_DocumentFromLibrary as the power of two sent as
    ''' TargetSysReplication.
    ''' </summary>
    Dim intSiteID As Integer = 0 'Will be pulled from config
    ''' <summary>
    ''' Selects the date format that CheckDocument applies to each row's LastUpdated value.
    ''' </summary>
    Dim intRegion As Integer = 0

    ''' <summary>
    ''' A value of 1 turns the page into a picker: it shows grid column 4 and the per-row Add
    ''' buttons, and it allows the copy step on postback.
    ''' </summary>
    Dim intPageMode As Integer = 0
    Dim intRecordID As Integer = 0
    Dim intRecordTypeID As Integer = 0
    ''' <summary>
    ''' Passed through unchanged to the copy procedure; the value "ActionAttachment" also decides
    ''' how the action count is obtained.
    ''' </summary>
    Dim strUpdateGUID As String = String.Empty

    Dim intReqUserID As Integer = 0

    'Grid Vars
    Dim intAddDocumentID As Integer = 0
    ''' <summary>
    ''' A nonzero value read from txtDocumentID on postback names the document to delete.
    ''' </summary>
    Dim intDocumentID As Integer = 0
    ''' <summary>
    ''' Parent of the folder being shown, written to txtUpParentID for the up-folder control.
    ''' </summary>
    Dim intUpParentID As Integer = 0
    Dim intParentID As Integer
    ''' <summary>
    ''' On postback this holds the previous render's page count and limits the requested page; it is
    ''' recomputed after the grid loads.
    ''' </summary>
    Dim intMaxPages As Integer = 0
    Dim intPageSize As Integer = 0
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    ''' <summary>
    ''' Offset read from hdnDir and added to the selected page number; hdnDir is reset to 0 after
    ''' every render.
    ''' </summary>
    Dim intDirection As Integer = 0

    Dim oUtils1 As New utils1
    Dim oSecurityCheck As New SecurityCheck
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


    ''' <summary>
    ''' The order matters: settings, then the security check, then the incoming state, then actions,
    ''' then the grid load, and last the hidden fields, because SetPaging and the next postback
    ''' depend on values computed in that order.
    ''' </summary>
    Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim _intOrderByID As Integer = 0

        intRegion = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        ' Keeps the page size between 1 and 200: a setting of 0 becomes 10, and 500 becomes 200.
        intPageSize = 10
        intPageSize = oGlobalSettings.PageSize
        If intPageSize < 1 Then intPageSize = 10 'Set min page size
        If intPageSize > 200 Then intPageSize = 200 'Set max page size

        ' Test security
        If oSecurityCheck.RunCheck Then
            intReqUserID = oSecurityCheck.UserID
        Else
            ' Response.Redirect with a single argument ends the response, so nothing below runs
            ' for a user who fails the check.
            intReqUserID = -1
            ' return user home, system message, whatever.
            Response.Redirect("../../denied.aspx")
        End If


        ' First request: state comes from the query string, and any missing or non-numeric value
        ' falls back to 0.
        If Not (Me.Page.IsPostBack) Then

            If IsNumeric(Request.QueryString("pagemode")) Then
                intPageMode = CInt(Request.QueryString("pagemode"))
            Else
                intPageMode = 0 'Page is being called from somewhere else other than a record
            End If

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

            ' Taken as given and may be Nothing when the key is absent.
            strUpdateGUID = Request.QueryString("updateguid")


            If IsNumeric(Request.QueryString("parentid")) Then
                intParentID = CInt(Request.QueryString("parentid"))
            Else
                intParentID = 0
            End If

            ' With no orderbyid the sort code stays 0, which Show_Documents_By_Page sends as
            ' column 0 in descending order.
            If IsNumeric(Request.QueryString("orderbyid")) Then
                _intOrderByID = CInt(Request.QueryString("orderbyid"))
            End If


            'Readonly checks
            If oSecurityCheck.UserDetails.CanManageLibrary = False Then
                ' Users who cannot manage the library lose the new-folder and upload controls, and
                ' the postback delete is also gated on this flag.
                divNewFolder.Visible = False
                divNewFolderSpacer.Visible = False

                divUploadDoc.Visible = False
                divUploadDocSpacer.Visible = False
            End If

        Else

            ' Postback: the state comes from the hidden inputs written at the end of the previous
            ' render.
            If IsNumeric(Me.hdnPageMode.Value) Then
                intPageMode = CInt(Me.hdnPageMode.Value)
            Else
                intPageMode = 0 'Page is being called from somewhere else other than a record
            End If

            If IsNumeric(recordid.Value) Then
                intRecordID = CInt(recordid.Value)
            Else
                intRecordID = 0
            End If

            If IsNumeric(recordtypeid.Value) Then
                intRecordTypeID = CInt(recordtypeid.Value)
            Else
                intRecordTypeID = 0
            End If

            strUpdateGUID = updateguid.Value


            ' txtDocumentID is reset to "0" after every render, so a nonzero value here means the
            ' client asked for a delete on this postback only.
            intDocumentID = CInt(Me.txtDocumentID.Value)
            If (intDocumentID <> 0 And oSecurityCheck.UserDetails.CanManageLibrary = True) Then
                DeleteDocument(intDocumentID)
            End If

            intParentID = CInt(Me.txtParentID.Value)
            _intOrderByID = CInt(Me.txtOrderByID.Value)

            ''Then attempt to load
            intMaxPages = CInt(Me.txtMaxPages.Value)

            ' Paging example: with page 3 selected and a direction of 1 the new page is 4; from
            ' page 4 of 4 the 5 is clamped back to 4.
            If IsNumeric(Me.lstPageNum.Value) Then
                intPageNum = CInt(Me.lstPageNum.Value)
            Else
                intPageNum = 1
            End If

            If IsNumeric(hdnDir.Value) Then
                intDirection = CInt(hdnDir.Value)
            End If

            intPageNum = intPageNum + intDirection

            If intPageNum < 1 Then
                intPageNum = 1
            End If
            ' txtMaxPages is never left at 0 (see the no-records branch), so this clamp keeps the
            ' page at 1 or more.
            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If


            ' txtAddDocumentID is also reset to "0" after each render, so a copy runs once for
            ' each client request.
            If IsNumeric(txtAddDocumentID.Value) Then
                intAddDocumentID = CInt(txtAddDocumentID.Value)

                If intPageMode = 1 And intAddDocumentID > 0 Then

                    Dim ActionCount As Integer = 0

                    ' For action attachments the count comes from the task log, and any exception
                    ' there leaves the count at 0.
                    If strUpdateGUID = "ActionAttachment" Then
                        Try
                            Dim oTaskDetail As New TaskDetails
                            oTaskDetail.ConnectionString = strConnect
                            oTaskDetail.SiteID = oGlobalSettings.SiteID
                            ActionCount = oTaskDetail.IsActionAttachmentsLog(intRecordID, 0, 0)
                        Catch ex As Exception
                            ActionCount = 0
                        End Try

                    ElseIf intRecordID <> 0 And intRecordTypeID <> 100 Then
                        ' Any other nonzero record whose type is not 100 uses the temporary
                        ' attachment count; in every remaining case the count stays 0.
                        Dim oSysTools As New SystemTools
                        oSysTools.ConnectionString = strConnect
                        ActionCount = oSysTools.Get_TempAttachmentCount
                    End If

                    Copy_DocumentFromLibrary(intAddDocumentID, strUpdateGUID, intRecordID, intRecordTypeID, ActionCount)
                End If

            End If

        End If

        ' Worked out again on every request, because the folder can change through txtParentID.
        intUpParentID = GetUpParentID(intParentID)

        ' Folder 0 is the root, so the up-folder controls are hidden there.
        If intParentID = 0 Then
            divUpFolder.Visible = False
            divUpFolderSpacer.Visible = False
        Else
            divUpFolder.Visible = True
            divUpFolderSpacer.Visible = True
        End If

        ' Binds the grid and returns the total row count through the ByRef argument; paging below
        ' depends on that count.
        Show_Documents_By_Page(intParentID, _intOrderByID, intPageNum, intPageSize, intTotalRecords)

        lblPageNum.Text = intPageNum.ToString
        ' The / operator gives a Double, so 23 records at 10 per page is 2.3, which rounds up to 3
        ' pages.
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))

        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        'Save Latest Values to Hidden Inputs on postback
        Me.hdnPageMode.Value = intPageMode.ToString
        Me.recordid.Value = intRecordID.ToString
        Me.recordtypeid.Value = intRecordTypeID.ToString
        Me.updateguid.Value = strUpdateGUID

        ' Cleared so that a later postback does not repeat the delete or the copy.
        Me.txtAddDocumentID.Value = "0"
        Me.txtDocumentID.Value = "0"

        Me.txtUpParentID.Value = intUpParentID.ToString
        Me.txtParentID.Value = intParentID.ToString

        Me.txtOrderByID.Value = _intOrderByID.ToString

        Me.lstPageNum.Value = intPageNum.ToString
        Me.txtMaxPages.Value = intMaxPages.ToString
        Me.hdnDir.Value = "0"

        ' Has to run after intMaxPages is recomputed, because it builds the page list from that
        ' value.
        Call SetPaging()

        If intTotalRecords = 0 Then
            ltSysMsg.Text = "<br>&nbsp;<b>No Records To Display</b>"

            ' Overrides the 0 written above, so the clamp on the next postback cannot drop the
            ' page number below 1.
            Me.txtMaxPages.Value = "1"
            dgDocuments.Visible = False
        Else
            ltSysMsg.Text = ""
            dgDocuments.Visible = True
        End If

        Me.Page.DataBind()
    End Sub


    ''' <summary>
    ''' Rebuilds lstPageNum with pages 1 to intMaxPages and selects the current page at index i - 1;
    ''' with max 3 and page 2 the second item is selected, and with no pages a single "1" is added.
    ''' </summary>
    Public Sub SetPaging()
        Dim i As Integer
        Dim intLoadTo As Integer

        lstPageNum.Items.Clear()
        i = 1
        If intMaxPages > 0 Then
            intLoadTo = intMaxPages

            For i = 1 To intLoadTo
                lstPageNum.Items.Add(New ListItem(CStr(i), CStr(i)))
                If intPageNum = i Then
                    lstPageNum.Items(i - 1).Selected = True
                End If
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If

    End Sub


    ''' <summary>
    ''' Removes the tbl_Documents row with the given ID and returns True only when at least one row
    ''' was affected; Page_Load ignores the result.
    ''' </summary>
    Public Function DeleteDocument(ByVal intDocumentID As Integer) As Boolean
        Dim blnResults As Boolean
        Dim strSQL As String = ""
        Dim SqlDb As New SqlDatabase(strConnect)
        Dim intRecsAffected As Integer

        strSQL = "DELETE FROM tbl_Documents " & _
            "WHERE DocumentID = " & intDocumentID.ToString
        intRecsAffected = SqlDb.ExecuteNonQuery(CommandType.Text, strSQL)
        If intRecsAffected > 0 Then
            blnResults = True
        Else
            blnResults = False
        End If

        Return blnResults
    End Function


    ''' <summary>
    ''' Returns the ParentID of the given folder, or 0 when no row matches, the row is not a folder
    ''' (TypeID 1), or ParentID is null; the reader is closed before returning.
    ''' </summary>
    Public Function GetUpParentID(ByVal intParentID As Integer) As Integer
        Dim intRetVal As Integer
        Dim strSQL As Object
        Dim objCmd As SqlDataReader
        Dim SqlDb As New SqlDatabase(strConnect)

        intRetVal = 0
        strSQL = "SELECT TOP 1 ParentID FROM tbl_Documents " & _
                 "WHERE DocumentID = " & intParentID.ToString & _
                 " AND TypeID = 1" ' Make sure the folder the user is being brought to is a Folder and not a item
        objCmd = SqlDb.ExecuteReader(CommandType.Text, strSQL)
        If objCmd.Read = True Then
            If Not IsDBNull(objCmd("ParentID")) Then
                intRetVal = CInt(objCmd("ParentID"))
            End If
        End If
        objCmd.Close()
        objCmd = Nothing

        Return intRetVal

    End Function


    ''' <summary>
    ''' The sort code carries two things: its absolute value picks the column, and its sign picks
    ''' the direction, where a positive code means ascending and zero or a negative code means
    ''' descending.
    ''' </summary>
    Public Function Show_Documents_By_Page(ByVal intParentID As Integer, _
                                         ByVal intOrderByID As Integer, _
                                         ByVal intPageNum As Integer, _
                                         ByVal intPageSize As Integer, _
                                         ByRef intTotalRecords As Integer) As Boolean
        Dim i As Integer
        Dim intTemp As Integer
        Dim intArr(10) As Integer
        Dim SqlDb As New SqlDatabase(strConnect)
        Dim ds As New DataSet
        Dim objCmd As DbCommand

        objCmd = SqlDb.GetStoredProcCommand("sp_Get_Documents_By_Page")
        SqlDb.AddInParameter(objCmd, "ReqParentID", SqlDbType.Int, intParentID)
        SqlDb.AddInParameter(objCmd, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
        If intOrderByID > 0 Then
            SqlDb.AddInParameter(objCmd, "SortOrder", SqlDbType.Int, 0) 'Ascending
        Else
            SqlDb.AddInParameter(objCmd, "SortOrder", SqlDbType.Int, 1) 'Descending
        End If
        SqlDb.AddInParameter(objCmd, "CurrentPage", SqlDbType.Int, intPageNum)
        SqlDb.AddInParameter(objCmd, "PageSize", SqlDbType.Int, intPageSize)
        SqlDb.AddOutParameter(objCmd, "TotalRecords", SqlDbType.Int, 4)
        ds = SqlDb.ExecuteDataSet(objCmd)
        intTotalRecords = SqlDb.GetParameterValue(objCmd, "TotalRecords")

        dgDocuments.DataSource = ds.Tables(0).DefaultView
        dgDocuments.DataBind()

        ds.Dispose()
        ds = Nothing
        SqlDb = Nothing

        ' Gives each header its next sort code: the column sorted now gets its code negated so a
        ' click reverses it. For example, code 2 gives intArr(2) = -2 and code -2 gives 2, while
        ' other columns keep i.
        For i = 1 To 10
            If i = Math.Abs(intOrderByID) Then
                intTemp = intOrderByID * -1
            Else
                intTemp = i
            End If
            intArr(i) = intTemp
        Next

        ' Only columns 1 to 3 get sort links, using intArr(1) to intArr(3).
        dgDocuments.Columns(1).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intArr(1).ToString & ");' title='Click to sort'>Name</a>")
        dgDocuments.Columns(2).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intArr(2).ToString & ");' title='Click to sort'>Modified</a>")
        dgDocuments.Columns(3).HeaderText = oUtils1.ConvertQuotes("<a href='javascript:cmdSort(" & intArr(3).ToString & ");' title='Click to sort'>Modified By</a>")

        ' Column 4 holds the Add buttons and shows only in picker mode.
        If intPageMode = 1 Then 'Page being called to add information from library
            dgDocuments.Columns(4).Visible = True
        Else
            dgDocuments.Columns(4).Visible = False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Runs for each bound grid item, but acts only on data rows, skipping headers and footers. It
    ''' wires the client click, double-click and context-menu handlers with the row's DocumentID and
    ''' TypeID.
    ''' </summary>
    Public Sub CheckDocument(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim objRow As DataRowView
        Dim objImg As System.Web.UI.WebControls.Image
        Dim objBtn As HtmlInputButton
        Dim objDateModified As Label
        Dim dt As Date
        Dim resultDate As String

        If objArgs.Item.ItemType = ListItemType.Item _
        Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            objRow = CType(objArgs.Item.DataItem, DataRowView)


            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("DocumentID") & "', '" & objArgs.Item.DataItem("TypeID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("DocumentID") & "', '" & objArgs.Item.DataItem("TypeID") & "');"
            objArgs.Item.Attributes("oncontextmenu") = "goContext(this, '" & objArgs.Item.DataItem("DocumentID") & "', '" & objArgs.Item.DataItem("TypeID") & "'); return false;"

            objDateModified = CType(objArgs.Item.FindControl("DateModified"), Label)

            ' Rows with a null LastUpdated leave the label's text unchanged.
            If Not IsDBNull(objRow("LastUpdated")) Then
                dt = CDate(objRow("LastUpdated"))

                'Formats date result based on user's region (endo-uk or mdy-us)
                Select Case intRegion
                    ' Codes -1 and 1 put the month first and -2 and 2 put the day first; the
                    ' negative codes use a 24-hour clock and the positive codes use a 12-hour
                    ' clock with AM/PM. Any other code uses day first with a 12-hour clock.
                    Case -1
                        resultDate = Format(dt, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        resultDate = Format(dt, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        resultDate = Format(dt, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        resultDate = Format(dt, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        resultDate = Format(dt, "dd/MM/yyyy h:mm:ss tt")
                End Select
                objDateModified.Text = resultDate
            End If

            objImg = CType(objArgs.Item.FindControl("imgDocument"), System.Web.UI.WebControls.Image)
            objBtn = CType(objArgs.Item.FindControl("btnAdd"), HtmlInputButton)
            ' Hidden by default, so only documents (TypeID 2) in picker mode show an Add button;
            ' rows with any other or a null type also hide their icon.
            objBtn.Visible = False
            If Not IsDBNull(objRow("TypeID")) Then
                Select Case CInt(objRow("TypeID"))
                    Case 1
                        objImg.ImageUrl = "../../images/folder.png"
                        objImg.AlternateText = "Folder"
                    Case 2
                        objImg.ImageUrl = "../../images/icgif.png"
                        objImg.AlternateText = "Document"
                        If intPageMode = 1 Then
                            objBtn.Visible = True
                            objBtn.Attributes.Add("onclick", "cmdAddFromLibrary('" & objArgs.Item.DataItem("DocumentID") & "', '" & objArgs.Item.DataItem("TypeID") & "');")
                        End If
                    Case Else
                        objImg.Visible = False
                End Select
            Else
                objImg.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies a library document onto the target record through sp_CopyDocumentFromLibrary, passing
    ''' the record, type, action count and update GUID from Page_Load.
    ''' </summary>
    Public Function Copy_DocumentFromLibrary(ByVal intDocumentID As Integer, _
                               ByVal _strUpdateGUID As String, _
                               ByVal _intRecordID As Integer, _
                               ByVal _intRecordTypeID As Integer, _
                               ByVal intTargetActionCount As Integer) As Boolean
        Dim blnResults As Boolean = False
        Dim intRetVal As Integer
        Dim SqlDb As New SqlDatabase(strConnect)
        Dim objCmd As DbCommand
        objCmd = SqlDb.GetStoredProcCommand("sp_CopyDocumentFromLibrary")
        SqlDb.AddInParameter(objCmd, "DocumentID", SqlDbType.Int, intDocumentID)
        SqlDb.AddInParameter(objCmd, "TargetRecordID", SqlDbType.Int, _intRecordID)
        SqlDb.AddInParameter(objCmd, "TargetRecordTypeID", SqlDbType.Int, _intRecordTypeID)
        SqlDb.AddInParameter(objCmd, "TargetActionCount", SqlDbType.Int, intTargetActionCount)
        SqlDb.AddInParameter(objCmd, "TargetUpdateGUID", SqlDbType.NVarChar, _strUpdateGUID)
        ' 2 ^ gives a Double, which CInt converts: SiteID 3 gives 8.
        SqlDb.AddInParameter(objCmd, "TargetSysReplication", SqlDbType.Int, CInt(2 ^ intSiteID))
        SqlDb.AddOutParameter(objCmd, "RetVal", SqlDbType.Int, 4)
        SqlDb.ExecuteNonQuery(objCmd)
        ' The procedure's RetVal output is read into intRetVal before the command is disposed.
        intRetVal = SqlDb.GetParameterValue(objCmd, "RetVal")
        objCmd.Dispose()
        objCmd = Nothing

        Return blnResults
    End Function

End Class
