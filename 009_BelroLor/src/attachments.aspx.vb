' Lists, deletes and copies file attachments kept in audit tables, choosing the table from a
' numeric record type (1, 2, 4, 8 or 13). On first load Page_Load reads the page mode and
' identifiers from the query string; on postback it reads them from posted form fields. It then
' runs any delete or copy and calls Show_Attachments to bind the grid, or Show_SimpleAttachments
' to build an HTML list. Show_Attachments leaves its query, intMode and blnGotoAuditEntry in
' fields that CheckAttachment reads for each row, so it must run before the grid binds.
Imports System.Data.Common
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor
Imports AlreRen.belroLor.Library

Public Class attachments
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared query text that Show_Attachments writes and then runs. It starts empty on each
    ''' request, so a record type or page mode with no matching branch leaves it empty and the grid
    ''' is cleared. GetAttachmentList and Delete_Attachment declare their own local of the same
    ''' name, so they neither read nor change this field.
    ''' </summary>
    Private strSQL As String = String.Empty
    ''' <summary>
    ''' Read once when the page object is built; every database call in this class opens its
    ''' SqlDatabase with it.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Filled from GlobalSettings in Page_Load; CheckAttachment uses it to pick the ActionDate
    ''' display format.
    ''' </summary>
    Private intRegion As Integer = 0
    ''' <summary>
    ''' Filled from GlobalSettings in Page_Load, before any copy runs; Copy_Attachment turns it into
    ''' the bit 2^SiteID.
    ''' </summary>
    Private intSiteID As Integer = 0
    ''' <summary>
    ''' 0 when the grid shows the attachments of one action or one update GUID, 1 when it shows a
    ''' record's attachment history. Only the mode-1 queries include ActionDate, so CheckAttachment
    ''' reads that column only then.
    ''' </summary>
    Private intMode As Integer = 0
    ''' <summary>
    ''' 0 lists attachments with delete buttons, 1 lists a record's history with add-existing
    ''' buttons and copies on postback, and 2 renders a plain list. It is read from the query string
    ''' on first load and carried through hdnPageMode afterwards.
    ''' </summary>
    Private intPageMode As Integer = 0
    ''' <summary>
    ''' Set only by the page-mode-0 history branches of Show_Attachments; while it is False,
    ''' CheckAttachment hides each row's go-to-audit-entry button.
    ''' </summary>
    Private blnGotoAuditEntry As Boolean = False

    'Region "Class Variables"
    Public _strUpdateGUID As String = String.Empty
    ''' <summary>
    ''' Public fields backing UpdateGUID, RecordID and RecordTypeID; Page_Load clears them and then
    ''' refills them from the request on every load.
    ''' </summary>
    Public _intRecordID As Integer = 0
    Public _intRecordTypeID As Integer = 0

    Public _strJSFileName As String = String.Empty
    'End Region

    Public oGlobalSettings As New GlobalSettings

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim intActionCount As Integer = 0
        Dim intSeqNum As Integer = 0

        ' SystemTools is needed only on a page-mode-1 postback, where Get_TempAttachmentCount
        ' supplies the target action count for the copy.
        Dim [lib] As AlreRen.belroLor.Library.SystemTools = New AlreRen.belroLor.Library.SystemTools
        [lib].ConnectionString = strConnect
        ' Both settings are loaded here because CheckAttachment and Copy_Attachment read these
        ' fields later in the same request.
        intRegion = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID

        intActionCount = 0
        ' Reset at the start of each load, so values assigned through the properties before Load
        ' do not carry over.
        _intRecordID = 0
        _intRecordTypeID = 0
        _strUpdateGUID = ""

        ' First load: identifiers come from the query string. A missing or non-numeric value fails
        ' IsNumeric and leaves the default of 0.
        If Page.IsPostBack = False Then
            If IsNumeric(Request.QueryString("pagemode")) = True Then
                intPageMode = CInt(Request.QueryString("pagemode"))
            End If

            If IsNumeric(Request.QueryString("actioncount")) = True Then
                intActionCount = CInt(Request.QueryString("actioncount"))
            End If

            If IsNumeric(Request.QueryString("recordid")) = True Then
                _intRecordID = CInt(Request.QueryString("recordid"))
            End If

            If IsNumeric(Request.QueryString("recordtypeid")) = True Then
                _intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            End If

            ' An absent updateguid yields Nothing, which VB's string = operator treats as equal to
            ' "". It therefore takes the same branches as an empty GUID in the methods below.
            _strUpdateGUID = Request.QueryString("updateguid")

            ' The literal ActionAttachment acts as a marker. The action count is replaced by the
            ' one GetActionCountForTask finds for the record ID, passed as a task ID, while the
            ' marker stays in _strUpdateGUID. If the lookup returns 0, Show_Attachments filters on
            ' the GUID value instead.
            If _strUpdateGUID = "ActionAttachment" Then
                intActionCount = GetActionCountForTask(_intRecordID)
            End If

            ' Modes 0 and 1 bind the grid; mode 2 hides it and writes ready-made HTML into the
            ' literal. Any other mode renders neither.
            Select Case intPageMode
                Case 0
                    Show_Attachments(intActionCount, _intRecordID, _intRecordTypeID, _strUpdateGUID)
                Case 1
                    Show_Attachments(intActionCount, _intRecordID, _intRecordTypeID, _strUpdateGUID)
                Case 2
                    dgAttachments.Visible = False

                    Dim strAttachmentList As String = ""
                    strAttachmentList = Show_SimpleAttachments(intActionCount, _intRecordID, _intRecordTypeID, _strUpdateGUID)
                    ltAttachmentList.Text = strAttachmentList
            End Select

            ' Postbacks do not re-read the query string, so the mode is kept in the hidden field
            ' to survive them.
            hdnPageMode.Value = intPageMode.ToString

            Page.DataBind()
        Else
            ' Postback: the mode comes back from the hidden field. Every other value is read from
            ' posted form fields and falls back to 0, or Nothing for the GUID, when missing or
            ' non-numeric.
            If IsNumeric(hdnPageMode.Value) = True Then
                intPageMode = CInt(hdnPageMode.Value)
            End If

            _strUpdateGUID = Request.Form("updateguid")
            If IsNumeric(Request.Form("actioncount")) = True Then
                intActionCount = CInt(Request.Form("actioncount"))
            Else
                intActionCount = 0
            End If
            If IsNumeric(Request.Form("seqnum")) = True Then
                intSeqNum = CInt(Request.Form("seqnum"))
            Else
                intSeqNum = 0
            End If
            If IsNumeric(Request.Form("recordid")) = True Then
                _intRecordID = CInt(Request.Form("recordid"))
            Else
                _intRecordID = 0
            End If
            If IsNumeric(Request.Form("recordtypeid")) = True Then
                _intRecordTypeID = CInt(Request.Form("recordtypeid"))
            Else
                _intRecordTypeID = 0
            End If

            ' A delete needs a nonzero sequence number, record ID and type. Example:
            ' actioncount=5, seqnum=2, recordid=10, recordtypeid=1 and no GUID deletes the
            ' tbl_CallAuditAttach row with CallID 10, ActionCount 5 and SeqNum 2. The count is
            ' then zeroed, so with no GUID the grid shows the whole history of call 10.
            If intPageMode = 0 Then
                If intSeqNum <> 0 And _intRecordID <> 0 And _intRecordTypeID <> 0 Then
                    Delete_Attachment(_strUpdateGUID, _intRecordID, _intRecordTypeID, intActionCount, intSeqNum)
                    intActionCount = 0
                End If

                ' Re-derives the task's action count after any delete, so the marker GUID shows
                ' the same action as on first load.
                If _strUpdateGUID = "ActionAttachment" Then
                    intActionCount = GetActionCountForTask(_intRecordID)
                End If
            End If
            ' Page mode 1 copies an existing attachment. The posted action count names the source
            ' action, and the temp attachment count from SystemTools becomes the target action; if
            ' either is 0 the copy is skipped.
            If intPageMode = 1 Then
                'used to copy FROM temp location to designated files
                Dim intSourceActionCount As Integer = 0
                Dim intTargetActionCount As Integer = 0
                'get action count from document if it exists
                intSourceActionCount = intActionCount
                intTargetActionCount = [lib].Get_TempAttachmentCount
                If intSourceActionCount <> 0 And intTargetActionCount <> 0 Then
                    ' The record ID and type are used as both source and target inside
                    ' Copy_Attachment; only the action counts differ.
                    Copy_Attachment(_strUpdateGUID, _intRecordID, _intRecordTypeID, intSourceActionCount, intTargetActionCount, intSeqNum)
                End If
            End If
            ' Rebinds in every page mode. In mode 2 no branch of Show_Attachments builds a query,
            ' so the grid is bound to Nothing.
            Show_Attachments(intActionCount, _intRecordID, _intRecordTypeID, _strUpdateGUID)

            [lib] = Nothing
            Page.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Builds one li per row that has a non-null SeqNum and FileName, each holding the HTML-encoded
    ''' name and a size label. An action count of -1 skips the query and returns an empty string, as
    ''' does an empty result.
    ''' </summary>
    Public Function Show_SimpleAttachments(ByVal intActionCount As Integer, ByVal _intRecordID As Integer, ByVal _intRecordTypeID As Integer, ByVal _strUpdateGUID As String) As String
        Dim strAttachmentList As String = String.Empty
        Dim intCount As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim strFileSize As String = String.Empty
        Dim lngFileSize As Integer = 0
        Dim strVirtualPath As String = String.Empty
        Dim intSiteID As Integer = 0
        Dim strFileSQL As String = String.Empty
        Dim i As Integer = 0
        Dim objDS As New DataSet

        If intActionCount <> -1 Then
            objDS.Clear()
            objDS = Me.GetAttachmentList(intActionCount, _intRecordID, _intRecordTypeID, _strUpdateGUID)

            ' Tables(0) always exists, because GetAttachmentList adds an empty table when it
            ' builds no query.
            For i = 0 To objDS.Tables(0).Rows.Count - 1
                ' A null SeqNum becomes -1, which keeps the row out of the list below.
                If IsDBNull(objDS.Tables(0).Rows(i)("SeqNum")) = False Then
                    intSeqNum = CInt(objDS.Tables(0).Rows(i)("SeqNum"))
                Else
                    intSeqNum = -1
                End If
                If IsDBNull(objDS.Tables(0).Rows(i)("FileSize")) = False Then
                    lngFileSize = CInt(objDS.Tables(0).Rows(i)("FileSize"))
                Else
                    lngFileSize = 0
                End If
                strFileSize = ""
                ' Up to 1024 bytes the size shows in bytes. Above that it is divided by 1024 and
                ' CInt rounds to the nearest integer, with halves going to even. Example: 1536
                ' bytes gives 1.5, shown as (2 KB); 2560 gives 2.5, also shown as (2 KB). A null
                ' size shows as (0 bytes).
                If lngFileSize <= 1024 Then
                    strFileSize = "(" & lngFileSize.ToString & " bytes)"
                Else
                    strFileSize = "(" & CInt(lngFileSize / 1024).ToString & " KB)"
                End If
                If IsDBNull(objDS.Tables(0).Rows(i)("SiteID")) = False Then
                    intSiteID = CInt(objDS.Tables(0).Rows(i)("SiteID"))
                    strVirtualPath = intSiteID.ToString
                End If

                If intSeqNum <> -1 Then
                    If IsDBNull(objDS.Tables(0).Rows(i)("Filename")) = False Then
                        ' Only FileName passes through Server.HtmlEncode; the size label and fixed
                        ' markup are appended as they are.
                        strAttachmentList &= "<li><img src=""images/attach1.png"" width=""16"" height=""16"" border=""0"" alt="""" hspace=""0"" vspace=""0"" style=""position: relative; top: 3px; margin: 0 3px 0 3px;"" /><span class=""style1"">" & Server.HtmlEncode(CStr(objDS.Tables(0).Rows(i)("Filename"))) & "&nbsp;" & strFileSize & "</span></li>"
                        intCount = intCount + 1
                    End If
                End If
            Next i
        End If

        objDS.Dispose()
        objDS = Nothing

        If strAttachmentList <> "" Then
            ' Every apostrophe in the finished markup, including any still present in a file name
            ' after encoding, becomes a double quote.
            strAttachmentList = Replace(strAttachmentList, "'", Chr(34))
        End If

        Return strAttachmentList
    End Function

    ''' <summary>
    ''' Returns SeqNum, FileName, FileSize and SiteID for one attachment set, ordered by SeqNum. For
    ''' types 1, 2, 4 and 8 a non-empty GUID selects by the UpdateGUID parameter, otherwise by
    ''' ActionCount. Type 13 selects by TemplateID equal to the record ID. Any other type, 3
    ''' included, returns a DataSet holding one empty table.
    ''' </summary>
    Public Function GetAttachmentList(ByVal intActionCount As Integer, _
                                      ByVal _intRecordID As Integer, _
                                      ByVal _intRecordTypeID As Integer, _
                                      ByVal _strUpdateGUID As String) As DataSet
        Dim strSQL As String = String.Empty
        Dim objDS As New DataSet
        Dim objDB As New SqlDatabase(strConnect)

        Select Case _intRecordTypeID
            Case 1
                If _strUpdateGUID <> "" Then
                    strSQL = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_CallAuditAttach WHERE UpdateGUID = @UpdateGUID ORDER BY SeqNum"
                Else
                    strSQL = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_CallAuditAttach WHERE ActionCount = " & intActionCount.ToString & " ORDER BY SeqNum"
                End If
            Case 2
                If _strUpdateGUID <> "" Then
                    strSQL = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_ActionAuditAttach WHERE UpdateGUID = @UpdateGUID ORDER BY SeqNum"
                Else
                    strSQL = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_ActionAuditAttach WHERE ActionCount = " & intActionCount.ToString & " ORDER BY SeqNum"
                End If
            Case 4
                If _strUpdateGUID <> "" Then
                    strSQL = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_ProblemAuditAttach WHERE UpdateGUID = @UpdateGUID ORDER BY SeqNum"
                Else
                    strSQL = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_ProblemAuditAttach WHERE ActionCount = " & intActionCount.ToString & " ORDER BY SeqNum"
                End If
            Case 8
                If _strUpdateGUID <> "" Then
                    strSQL = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_ChangeRequestAuditAttach WHERE UpdateGUID = @UpdateGUID ORDER BY SeqNum"
                Else
                    strSQL = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_ChangeRequestAuditAttach WHERE ActionCount = " & intActionCount.ToString & " ORDER BY SeqNum"
                End If
            Case 13
                strSQL = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_TemplateAttachments WHERE TemplateID = " & _intRecordID.ToString & " AND TemplateTypeID = 13 ORDER BY SeqNum"
            Case 3
        End Select

        ' With no query, an empty table is added so callers can read Tables(0) without checking.
        If strSQL = "" Then
            objDS.Tables.Add()
            Return objDS
        End If

        Dim objCmd As DbCommand = objDB.GetSqlStringCommand(strSQL)
        ' The GUID is bound as a string parameter, not spliced into the text, whenever it is
        ' non-empty.
        If _strUpdateGUID <> "" Then
            objDB.AddInParameter(objCmd, "UpdateGUID", DbType.String, _strUpdateGUID)
        End If

        objDS = objDB.ExecuteDataSet(objCmd)

        objDB = Nothing

        Return objDS
    End Function

    ''' <summary>
    ''' Picks one query per record type and binds its result to dgAttachments. It also sets intMode,
    ''' blnGotoAuditEntry and grid column visibility, which CheckAttachment and the rendered grid
    ''' depend on. In page mode 0 the order of preference is a nonzero action count, then a
    ''' non-empty GUID, then a nonzero record ID for the full history. Page mode 1 always uses the
    ''' history query, and every path returns True.
    ''' </summary>
    Public Function Show_Attachments(ByVal intActionCount As Integer, _
                                     ByVal _intRecordID As Integer, _
                                     ByVal _intRecordTypeID As Integer, _
                                     ByVal _strUpdateGUID As String) As Boolean
        Dim objDS As DataSet

        If intPageMode = 0 Then
            Select Case _intRecordTypeID
                ' Type 3 has an empty branch and builds no query, so it yields an empty grid, as
                ' does an unknown type.
                Case 3
                Case 1
                    ' Single action: rows with that ActionCount, with grid columns 0 and 1 hidden.
                    If intActionCount <> 0 Then
                        intMode = 0
                        strSQL = "SELECT tbl_CallAuditAttach.CallID, " & _
                            "1 AS RecordTypeID, " & _
                            "tbl_CallAuditAttach.ActionCount, " & _
                            "tbl_CallAuditAttach.SeqNum, " & _
                            "tbl_CallAuditAttach.FileName, " & _
                            "tbl_CallAuditAttach.FileSize, " & _
                            "tbl_CallAuditAttach.SiteID " & _
                            "FROM tbl_CallAuditAttach " & _
                            "WHERE ActionCount = " & intActionCount.ToString & " " & _
                            "ORDER BY SeqNum"
                        dgAttachments.Columns(0).Visible = False
                        dgAttachments.Columns(1).Visible = False
                    Else
                        ' Reached only with a zero action count. The two Ifs below exclude each
                        ' other because the second needs an empty GUID; with no GUID and record ID
                        ' 0, neither runs and strSQL stays empty.
                        If _strUpdateGUID <> "" Then
                            intMode = 0
                            strSQL = "SELECT tbl_CallAuditAttach.CallID, " & _
                                "1 AS RecordTypeID, " & _
                                "tbl_CallAuditAttach.ActionCount, " & _
                                "tbl_CallAuditAttach.SeqNum, " & _
                                "tbl_CallAuditAttach.FileName, " & _
                                "tbl_CallAuditAttach.FileSize, " & _
                                "tbl_CallAuditAttach.SiteID " & _
                                "FROM tbl_CallAuditAttach " & _
                                "WHERE UpdateGUID = @UpdateGUID " & _
                                "ORDER BY SeqNum"
                            dgAttachments.Columns(0).Visible = False
                            dgAttachments.Columns(1).Visible = False
                        End If
                        ' Whole history of the call: every attachment whose ActionCount is above
                        ' 0, with each action's ActionDate pulled by a correlated subquery, newest
                        ' first. Only this branch sets intMode 1 and turns on the
                        ' go-to-audit-entry button; it shows column 0 and hides column 2.
                        If _strUpdateGUID = "" And _intRecordID <> 0 Then
                            intMode = 1
                            blnGotoAuditEntry = True
                            strSQL = "SELECT tbl_CallAuditAttach.CallID, " & _
                                "1 AS RecordTypeID, " & _
                                "tbl_CallAuditAttach.ActionCount, " & _
                                "tbl_CallAuditAttach.SeqNum, " & _
                                "tbl_CallAuditAttach.FileName, " & _
                                "tbl_CallAuditAttach.FileSize, " & _
                                "tbl_CallAuditAttach.SiteID, " & _
                                "(select ActionDate from tbl_CallAudit where ActionCount = tbl_CallAuditAttach.ActionCount) AS ActionDate " & _
                                "FROM tbl_CallAuditAttach " & _
                                "WHERE CallID = " & _intRecordID.ToString & " AND ActionCount > 0 " & _
                                "ORDER BY ActionDate DESC, SeqNum"
                            dgAttachments.Columns(0).Visible = True
                            dgAttachments.Columns(2).Visible = False
                        End If
                    End If
                ' Same three-way choice as type 1, on tbl_ActionAuditAttach keyed by TaskID.
                Case 2
                    If intActionCount <> 0 Then
                        intMode = 0
                        strSQL = "SELECT tbl_ActionAuditAttach.TaskID, " & _
                            "2 AS RecordTypeID, " & _
                            "tbl_ActionAuditAttach.ActionCount, " & _
                            "tbl_ActionAuditAttach.SeqNum, " & _
                            "tbl_ActionAuditAttach.FileName, " & _
                            "tbl_ActionAuditAttach.FileSize, " & _
                            "tbl_ActionAuditAttach.SiteID " & _
                            "FROM tbl_ActionAuditAttach " & _
                            "WHERE ActionCount = " & intActionCount.ToString & " " & _
                            "ORDER BY SeqNum"
                        dgAttachments.Columns(0).Visible = False
                        dgAttachments.Columns(1).Visible = False
                    Else
                        If _strUpdateGUID <> "" Then
                            intMode = 0
                            strSQL = "SELECT tbl_ActionAuditAttach.TaskID, " & _
                                "2 AS RecordTypeID, " & _
                                "tbl_ActionAuditAttach.ActionCount, " & _
                                "tbl_ActionAuditAttach.SeqNum, " & _
                                "tbl_ActionAuditAttach.FileName, " & _
                                "tbl_ActionAuditAttach.FileSize, " & _
                                "tbl_ActionAuditAttach.SiteID " & _
                                "FROM tbl_ActionAuditAttach " & _
                                "WHERE UpdateGUID = @UpdateGUID " & _
                                "ORDER BY SeqNum"
                            dgAttachments.Columns(0).Visible = False
                            dgAttachments.Columns(1).Visible = False
                        End If
                        If _strUpdateGUID = "" And _intRecordID <> 0 Then
                            intMode = 1
                            blnGotoAuditEntry = True
                            strSQL = "SELECT tbl_ActionAuditAttach.TaskID, " & _
                                "2 AS RecordTypeID, " & _
                                "tbl_ActionAuditAttach.ActionCount, " & _
                                "tbl_ActionAuditAttach.SeqNum, " & _
                                "tbl_ActionAuditAttach.FileName, " & _
                                "tbl_ActionAuditAttach.FileSize, " & _
                                "tbl_ActionAuditAttach.SiteID, " & _
                                "(select ActionDate from tbl_ActionAudit where ActionCount = tbl_ActionAuditAttach.ActionCount) AS ActionDate " & _
                                "FROM tbl_ActionAuditAttach " & _
                                "WHERE TaskID = " & _intRecordID.ToString & " AND ActionCount > 0 " & _
                                "ORDER BY ActionDate DESC, SeqNum"
                            dgAttachments.Columns(0).Visible = True
                            dgAttachments.Columns(2).Visible = False
                        End If
                    End If
                ' Same three-way choice as type 1, on tbl_ProblemAuditAttach keyed by ProblemID.
                Case 4
                    If intActionCount <> 0 Then
                        intMode = 0
                        strSQL = "SELECT tbl_ProblemAuditAttach.ProblemID, " & _
                            "4 AS RecordTypeID, " & _
                            "tbl_ProblemAuditAttach.ActionCount, " & _
                            "tbl_ProblemAuditAttach.SeqNum, " & _
                            "tbl_ProblemAuditAttach.FileName, " & _
                            "tbl_ProblemAuditAttach.FileSize, " & _
                            "tbl_ProblemAuditAttach.SiteID " & _
                            "FROM tbl_ProblemAuditAttach " & _
                            "WHERE ActionCount = " & intActionCount.ToString & " " & _
                            "ORDER BY SeqNum"
                        dgAttachments.Columns(0).Visible = False
                        dgAttachments.Columns(1).Visible = False
                    Else
                        If _strUpdateGUID <> "" Then
                            intMode = 0
                            strSQL = "SELECT tbl_ProblemAuditAttach.ProblemID, " & _
                                "4 AS RecordTypeID, " & _
                                "tbl_ProblemAuditAttach.ActionCount, " & _
                                "tbl_ProblemAuditAttach.SeqNum, " & _
                                "tbl_ProblemAuditAttach.FileName, " & _
                                "tbl_ProblemAuditAttach.FileSize, " & _
                                "tbl_ProblemAuditAttach.SiteID " & _
                                "FROM tbl_ProblemAuditAttach " & _
                                "WHERE UpdateGUID = @UpdateGUID " & _
                                "ORDER BY SeqNum"
                            dgAttachments.Columns(0).Visible = False
                            dgAttachments.Columns(1).Visible = False
                        End If
                        If _strUpdateGUID = "" And _intRecordID <> 0 Then
                            intMode = 1
                            blnGotoAuditEntry = True
                            strSQL = "SELECT tbl_ProblemAuditAttach.ProblemID, " & _
                                "4 AS RecordTypeID, " & _
                                "tbl_ProblemAuditAttach.ActionCount, " & _
                                "tbl_ProblemAuditAttach.SeqNum, " & _
                                "tbl_ProblemAuditAttach.FileName, " & _
                                "tbl_ProblemAuditAttach.FileSize, " & _
                                "tbl_ProblemAuditAttach.SiteID, " & _
                                "(select ActionDate from tbl_ProblemAudit where ActionCount = tbl_ProblemAuditAttach.ActionCount) AS ActionDate " & _
                                "FROM tbl_ProblemAuditAttach " & _
                                "WHERE ProblemID = " & _intRecordID.ToString & " AND ActionCount > 0 " & _
                                "ORDER BY ActionDate DESC, SeqNum"
                            dgAttachments.Columns(0).Visible = True
                            dgAttachments.Columns(2).Visible = False
                        End If
                    End If
                ' Same three-way choice as type 1, on tbl_ChangeRequestAuditAttach keyed by
                ' ChangeRequestID.
                Case 8
                    If intActionCount <> 0 Then
                        intMode = 0
                        strSQL = "SELECT tbl_ChangeRequestAuditAttach.ChangeRequestID, " & _
                            "8 AS RecordTypeID, " & _
                            "tbl_ChangeRequestAuditAttach.ActionCount, " & _
                            "tbl_ChangeRequestAuditAttach.SeqNum, " & _
                            "tbl_ChangeRequestAuditAttach.FileName, " & _
                            "tbl_ChangeRequestAuditAttach.FileSize, " & _
                            "tbl_ChangeRequestAuditAttach.SiteID " & _
                            "FROM tbl_ChangeRequestAuditAttach " & _
                            "WHERE ActionCount = " & intActionCount.ToString & " " & _
                            "ORDER BY SeqNum"
                        dgAttachments.Columns(0).Visible = False
                        dgAttachments.Columns(1).Visible = False
                    Else
                        If _strUpdateGUID <> "" Then
                            intMode = 0
                            strSQL = "SELECT tbl_ChangeRequestAuditAttach.ChangeRequestID, " & _
                                "8 AS RecordTypeID, " & _
                                "tbl_ChangeRequestAuditAttach.ActionCount, " & _
                                "tbl_ChangeRequestAuditAttach.SeqNum, " & _
                                "tbl_ChangeRequestAuditAttach.FileName, " & _
                                "tbl_ChangeRequestAuditAttach.FileSize, " & _
                                "tbl_ChangeRequestAuditAttach.SiteID " & _
                                "FROM tbl_ChangeRequestAuditAttach " & _
                                "WHERE UpdateGUID = @UpdateGUID " & _
                                "ORDER BY SeqNum"
                            dgAttachments.Columns(0).Visible = False
                            dgAttachments.Columns(1).Visible = False
                        End If
                        If _strUpdateGUID = "" And _intRecordID <> 0 Then
                            intMode = 1
                            blnGotoAuditEntry = True
                            strSQL = "SELECT tbl_ChangeRequestAuditAttach.ChangeRequestID, " & _
                                "8 AS RecordTypeID, " & _
                                "tbl_ChangeRequestAuditAttach.ActionCount, " & _
                                "tbl_ChangeRequestAuditAttach.SeqNum, " & _
                                "tbl_ChangeRequestAuditAttach.FileName, " & _
                                "tbl_ChangeRequestAuditAttach.FileSize, " & _
                                "tbl_ChangeRequestAuditAttach.SiteID, " & _
                                "(select ActionDate from tbl_ChangeRequestAudit where ActionCount = tbl_ChangeRequestAuditAttach.ActionCount) AS ActionDate " & _
                                "FROM tbl_ChangeRequestAuditAttach " & _
                                "WHERE ChangeRequestID = " & _intRecordID.ToString & " AND ActionCount > 0 " & _
                                "ORDER BY ActionDate DESC, SeqNum"
                            dgAttachments.Columns(0).Visible = True
                            dgAttachments.Columns(2).Visible = False
                        End If
                    End If
                Case 13
                    ' Templates are listed only when a GUID is present; the query itself filters
                    ' by TemplateID equal to the record ID and TemplateTypeID 13.
                    If _strUpdateGUID <> "" Then
                        intMode = 0
                        strSQL = "SELECT tbl_TemplateAttachments.TemplateID, " & _
                            "13 AS RecordTypeID, " & _
                            "tbl_TemplateAttachments.ActionCount, " & _
                            "tbl_TemplateAttachments.SeqNum, " & _
                            "tbl_TemplateAttachments.FileName, " & _
                            "tbl_TemplateAttachments.FileSize, " & _
                            "tbl_TemplateAttachments.SiteID " & _
                            "FROM tbl_TemplateAttachments " & _
                            "WHERE TemplateID = " & _intRecordID.ToString & " AND TemplateTypeID = 13 " & _
                            "ORDER BY SeqNum"
                        dgAttachments.Columns(0).Visible = False
                        dgAttachments.Columns(1).Visible = False
                    End If
            End Select
        End If
        ' Page mode 1 ignores the action count and GUID when choosing the query and always lists
        ' the record's history with ActionDate, so intMode is 1. blnGotoAuditEntry stays False
        ' here, so no go-to-audit-entry buttons appear.
        If intPageMode = 1 Then
            intMode = 1
            Select Case _intRecordTypeID
                Case 3
                Case 1
                    strSQL = "SELECT tbl_CallAuditAttach.CallID, " & _
                        "1 AS RecordTypeID, " & _
                        "tbl_CallAuditAttach.ActionCount, " & _
                        "tbl_CallAuditAttach.SeqNum, " & _
                        "tbl_CallAuditAttach.FileName, " & _
                        "tbl_CallAuditAttach.FileSize, " & _
                        "tbl_CallAuditAttach.SiteID, " & _
                        "(select ActionDate from tbl_CallAudit where ActionCount = tbl_CallAuditAttach.ActionCount) AS ActionDate " & _
                        "FROM tbl_CallAuditAttach " & _
                        "WHERE CallID = " & _intRecordID.ToString & " AND ActionCount > 0 " & _
                        "ORDER BY ActionDate DESC, SeqNum"
                Case 2
                    strSQL = "SELECT tbl_ActionAuditAttach.TaskID, " & _
                        "2 AS RecordTypeID, " & _
                        "tbl_ActionAuditAttach.ActionCount, " & _
                        "tbl_ActionAuditAttach.SeqNum, " & _
                        "tbl_ActionAuditAttach.FileName, " & _
                        "tbl_ActionAuditAttach.FileSize, " & _
                        "tbl_ActionAuditAttach.SiteID, " & _
                        "(select ActionDate from tbl_ActionAudit where ActionCount = tbl_ActionAuditAttach.ActionCount) AS ActionDate " & _
                        "FROM tbl_ActionAuditAttach " & _
                        "WHERE TaskID = " & _intRecordID.ToString & " AND ActionCount > 0 " & _
                        "ORDER BY ActionDate DESC, SeqNum"
                Case 4
                    strSQL = "SELECT tbl_ProblemAuditAttach.ProblemID, " & _
                        "4 AS RecordTypeID, " & _
                        "tbl_ProblemAuditAttach.ActionCount, " & _
                        "tbl_ProblemAuditAttach.SeqNum, " & _
                        "tbl_ProblemAuditAttach.FileName, " & _
                        "tbl_ProblemAuditAttach.FileSize, " & _
                        "tbl_ProblemAuditAttach.SiteID, " & _
                        "(select ActionDate from tbl_ProblemAudit where ActionCount = tbl_ProblemAuditAttach.ActionCount) AS ActionDate " & _
                        "FROM tbl_ProblemAuditAttach " & _
                        "WHERE ProblemID = " & _intRecordID.ToString & " AND ActionCount > 0 " & _
                        "ORDER BY ActionDate DESC, SeqNum"
                Case 8
                    strSQL = "SELECT tbl_ChangeRequestAuditAttach.ChangeRequestID, " & _
                        "8 AS RecordTypeID, " & _
                        "tbl_ChangeRequestAuditAttach.ActionCount, " & _
                        "tbl_ChangeRequestAuditAttach.SeqNum, " & _
                        "tbl_ChangeRequestAuditAttach.FileName, " & _
                        "tbl_ChangeRequestAuditAttach.FileSize, " & _
                        "tbl_ChangeRequestAuditAttach.SiteID, " & _
                        "(select ActionDate from tbl_ChangeRequestAudit where ActionCount = tbl_ChangeRequestAuditAttach.ActionCount) AS ActionDate " & _
                        "FROM tbl_ChangeRequestAuditAttach " & _
                        "WHERE ChangeRequestID = " & _intRecordID.ToString & " AND ActionCount > 0 " & _
                        "ORDER BY ActionDate DESC, SeqNum"
            End Select
            ' Column visibility is set even for types that build no query.
            dgAttachments.Columns(0).Visible = True
            dgAttachments.Columns(2).Visible = False
        End If
        Dim objDB As SqlDatabase = New SqlDatabase(strConnect)
        ' An empty query clears the grid by binding Nothing instead of running anything.
        If strSQL = "" Then
            dgAttachments.DataSource = Nothing
            dgAttachments.DataBind()
            Return True
        End If
        Dim objCmd As DbCommand = objDB.GetSqlStringCommand(strSQL)
        ' A non-empty GUID is bound as @UpdateGUID for whichever query was built.
        If _strUpdateGUID <> "" Then
            objDB.AddInParameter(objCmd, "UpdateGUID", DbType.String, _strUpdateGUID)
        End If

        objDS = New DataSet
        objDS = objDB.ExecuteDataSet(objCmd)

        ' Binding the DefaultView makes each grid item's DataItem a DataRowView, which
        ' CheckAttachment casts to.
        dgAttachments.DataSource = objDS.Tables(0).DefaultView
        dgAttachments.DataBind()

        objDS.Dispose()
        objDS = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Runs sp_CopyAttachment to copy one attachment, named by record, type, source action count
    ''' and sequence number, to the target action count under the same record and type. The copy is
    ''' tagged with the update GUID and a replication mask of 2 raised to the site ID: site 0 gives
    ''' 1, site 3 gives 8. The RetVal output is read into a local after execution.
    ''' </summary>
    Public Function Copy_Attachment(ByVal _strUpdateGUID As String, _
                                    ByVal _intRecordID As Integer, _
                                    ByVal _intRecordTypeID As Integer, _
                                    ByVal intSourceActionCount As Integer, _
                                    ByVal intTargetActionCount As Integer, _
                                    ByVal intSeqNum As Integer) As Boolean
        Dim success As Boolean = False

        Dim objDB As New SqlDatabase(strConnect)
        Dim objCmd As DbCommand

        objCmd = objDB.GetStoredProcCommand("sp_CopyAttachment")


        objDB.AddInParameter(objCmd, "SourceRecordID", SqlDbType.Int, _intRecordID)
        objDB.AddInParameter(objCmd, "SourceRecordTypeID", SqlDbType.Int, _intRecordTypeID)
        objDB.AddInParameter(objCmd, "SourceActionCount", SqlDbType.Int, intSourceActionCount)
        objDB.AddInParameter(objCmd, "SourceSeqNum", SqlDbType.Int, intSeqNum)
        objDB.AddInParameter(objCmd, "TargetRecordID", SqlDbType.Int, _intRecordID)
        objDB.AddInParameter(objCmd, "TargetRecordTypeID", SqlDbType.Int, _intRecordTypeID)
        objDB.AddInParameter(objCmd, "TargetActionCount", SqlDbType.Int, intTargetActionCount)
        objDB.AddInParameter(objCmd, "TargetUpdateGUID", SqlDbType.NVarChar, _strUpdateGUID)
        ' Math.Pow returns a Double, so CInt turns the power of two back into an Integer.
        ' intSiteID has to be loaded by Page_Load before this runs.
        objDB.AddInParameter(objCmd, "TargetSysReplication", SqlDbType.Int, CInt(System.Math.Pow(2, intSiteID)))
        objDB.AddOutParameter(objCmd, "RetVal", SqlDbType.Int, 4)
        objDB.ExecuteNonQuery(objCmd)

        Dim retVal As Integer = CInt(objDB.GetParameterValue(objCmd, "RetVal"))

        objCmd.Dispose()
        objCmd = Nothing

        Return success
    End Function

    ''' <summary>
    ''' Deletes one attachment row and returns the count ExecuteNonQuery reports, or 0 when the type
    ''' builds no statement (type 3 or any unknown type). For types 1, 2, 4 and 8 a non-empty GUID
    ''' matches UpdateGUID plus SeqNum. Otherwise the record ID column, ActionCount and SeqNum must
    ''' all match. Type 13 matches TemplateID, type 13 and SeqNum.
    ''' </summary>
    Public Function Delete_Attachment(ByVal _strUpdateGUID As String, _
                                      ByVal _intRecordID As Integer, _
                                      ByVal _intRecordTypeID As Integer, _
                                      ByVal intActionCount As Integer, _
                                      ByVal intSeqNum As Integer) As Integer
        Dim retVal As Integer = 0
        Dim strSQL As String = String.Empty

        Select Case _intRecordTypeID
            Case 3
            Case 1
                If _strUpdateGUID <> "" Then
                    strSQL = "DELETE FROM tbl_CallAuditAttach WHERE UpdateGUID = @UpdateGUID " & _
                        "AND SeqNum = " & intSeqNum.ToString
                Else
                    strSQL = "DELETE FROM tbl_CallAuditAttach WHERE CallID = " & _intRecordID.ToString & " " & _
                        "AND ActionCount = " & intActionCount.ToString & " " & _
                        "AND SeqNum = " & intSeqNum.ToString
                End If
            Case 2
                If _strUpdateGUID <> "" Then
                    strSQL = "DELETE FROM tbl_ActionAuditAttach WHERE UpdateGUID = @UpdateGUID " & _
                        "AND SeqNum = " & intSeqNum.ToString
                Else
                    strSQL = "DELETE FROM tbl_ActionAuditAttach WHERE TaskID = " & _intRecordID.ToString & " " & _
                        "AND ActionCount = " & intActionCount.ToString & " " & _
                        "AND SeqNum = " & intSeqNum.ToString
                End If
            Case 4
                If _strUpdateGUID <> "" Then
                    strSQL = "DELETE FROM tbl_ProblemAuditAttach WHERE UpdateGUID = @UpdateGUID " & _
                        "AND SeqNum = " & intSeqNum.ToString
                Else
                    strSQL = "DELETE FROM tbl_ProblemAuditAttach WHERE ProblemID = " & _intRecordID.ToString & " " & _
                        "AND ActionCount = " & intActionCount.ToString & " " & _
                        "AND SeqNum = " & intSeqNum.ToString
                End If
            Case 8
                If _strUpdateGUID <> "" Then
                    strSQL = "DELETE FROM tbl_ChangeRequestAuditAttach WHERE UpdateGUID = @UpdateGUID " & _
                        "AND SeqNum = " & intSeqNum.ToString
                Else
                    strSQL = "DELETE FROM tbl_ChangeRequestAuditAttach WHERE ChangeRequestID = " & _intRecordID.ToString & " " & _
                        "AND ActionCount = " & intActionCount.ToString & " " & _
                        "AND SeqNum = " & intSeqNum.ToString
                End If
            Case 13
                strSQL = "DELETE FROM tbl_TemplateAttachments WHERE TemplateID = " & _intRecordID.ToString & " " & _
                    "AND TemplateTypeID = 13 AND SeqNum = " & intSeqNum.ToString
        End Select

        Dim objDB As New SqlDatabase(strConnect)

        If strSQL <> "" Then
            Dim objCmd As DbCommand = objDB.GetSqlStringCommand(strSQL)
            ' The GUID is bound as @UpdateGUID whenever it is non-empty.
            If _strUpdateGUID <> "" Then
                objDB.AddInParameter(objCmd, "UpdateGUID", DbType.String, _strUpdateGUID)
            End If
            retVal = objDB.ExecuteNonQuery(objCmd)
        End If

        objDB = Nothing

        Return retVal
    End Function

    ''' <summary>
    ''' Per-row handler for the grid's item events; header, footer and other item types are skipped.
    ''' For each data row it wires the client click, double-click and context-menu script and fills
    ''' the date label in history mode. It shows or hides the three action buttons from the page
    ''' mode and the flags Show_Attachments set, passing ActionCount, SeqNum or RecordTypeID into
    ''' the client calls.
    ''' </summary>
    Public Sub CheckAttachment(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim drvDV As DataRowView
        Dim strAttachment As String = String.Empty
        Dim dtActionDate As Date
        Dim strActionDate As String = String.Empty

        If ((objArgs.Item.ItemType = ListItemType.Item) Or (objArgs.Item.ItemType = ListItemType.AlternatingItem)) Then
            drvDV = CType(objArgs.Item.DataItem, DataRowView)

            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this);"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this);"
            objArgs.Item.Attributes("oncontextmenu") = "return cmdCheckExtension(event);"

            Dim objDateEntered As Label
            ' ActionDate exists only in the history queries, which are exactly those that set
            ' intMode 1, so the column is read only then. A null date leaves the label unchanged.
            If intMode = 1 Then
                objDateEntered = CType(objArgs.Item.FindControl("dateEntered"), Label)

                If IsDBNull(drvDV.Item("ActionDate")) = False Then
                    dtActionDate = CDate(drvDV.Item("ActionDate"))

                    'FORMAT DATE BASED ON REGIONAL SETTINGS
                    Select Case intRegion
                        ' -1 and -2 give 24-hour time, month-first and day-first respectively; 1
                        ' gives month-first 12-hour time; 2 and any other value give day-first
                        ' 12-hour time. An action at 14:05:09 shows 14:05:09 under -1 but 2:05:09
                        ' PM under 1.
                        Case -1
                            strActionDate = Format(dtActionDate, "MM/dd/yyyy HH:mm:ss")
                        Case -2
                            strActionDate = Format(dtActionDate, "dd/MM/yyyy HH:mm:ss")
                        Case 1
                            strActionDate = Format(dtActionDate, "MM/dd/yyyy h:mm:ss tt")
                        Case 2
                            strActionDate = Format(dtActionDate, "dd/MM/yyyy h:mm:ss tt")
                        Case Else
                            strActionDate = Format(dtActionDate, "dd/MM/yyyy h:mm:ss tt")
                    End Select

                    objDateEntered.Text = strActionDate
                End If
            End If

            Dim btnDelete As HtmlInputButton
            btnDelete = CType(objArgs.Item.FindControl("btnDelete"), HtmlInputButton)
            ' In page mode 1 rows lose their delete button. In other modes the button passes the
            ' row's ActionCount and SeqNum to the client script.
            If intPageMode = 1 Then
                btnDelete.Visible = False
            Else
                btnDelete.Attributes.Add("onclick", "cmdDelAttachment('" & objArgs.Item.DataItem("ActionCount") & "', '" & objArgs.Item.DataItem("SeqNum") & "');")
            End If

            Dim btnAddExisting As HtmlInputButton
            btnAddExisting = CType(objArgs.Item.FindControl("btnAddExisting"), HtmlInputButton)
            ' Add-existing is the inverse: hidden in page mode 0 and wired in every other mode.
            If intPageMode = 0 Then
                btnAddExisting.Visible = False
            Else
                btnAddExisting.Attributes.Add("onclick", "cmdAddExisting('" & objArgs.Item.DataItem("ActionCount") & "', '" & objArgs.Item.DataItem("SeqNum") & "');")
            End If

            Dim btnGotoAuditEntry As HtmlInputButton
            btnGotoAuditEntry = CType(objArgs.Item.FindControl("btnGotoAuditEntry"), HtmlInputButton)
            ' Only page-mode-0 history lists set the flag, so only there can a row jump to its
            ' audit entry by record type and action count.
            If blnGotoAuditEntry = False Then
                btnGotoAuditEntry.Visible = False
            Else
                btnGotoAuditEntry.Attributes.Add("onclick", "cmdGotoAuditEntry('" & objArgs.Item.DataItem("RecordTypeID") & "', '" & objArgs.Item.DataItem("ActionCount") & "');")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up a task's action count through TaskDetails.IsActionAttachmentsLog, with its other
    ''' two arguments fixed at 0. Any exception is caught and yields 0, which makes Show_Attachments
    ''' fall back to the GUID query.
    ''' </summary>
    Public Function GetActionCountForTask(ByVal _intTaskID As Integer) As Integer
        Dim intActionCount As Integer = 0
        Try
            Dim tasks As New Library.TaskDetails
            With tasks
                .ConnectionString = strConnect
                .SiteID = oGlobalSettings.SiteID
                intActionCount = .IsActionAttachmentsLog(_intTaskID, 0, 0)
            End With
        Catch ex As Exception
            intActionCount = 0
        End Try
        Return intActionCount
    End Function

    ''' <summary>
    ''' Wraps the public field; Page_Load overwrites it from the request, so a value set before Load
    ''' is replaced.
    ''' </summary>
    Public Property UpdateGUID() As String
        Get
            Return _strUpdateGUID
        End Get
        Set(ByVal Value As String)
            _strUpdateGUID = Value
        End Set
    End Property

    ''' <summary>
    ''' Wraps _intRecordID; Page_Load zeroes it and refills it from the request on every load.
    ''' </summary>
    Public Property RecordID() As Integer
        Get
            Return _intRecordID
        End Get
        Set(ByVal Value As Integer)
            _intRecordID = Value
        End Set
    End Property

    ''' <summary>
    ''' Wraps _intRecordTypeID; Page_Load zeroes it and refills it from the request on every load.
    ''' </summary>
    Public Property RecordTypeID() As Integer
        Get
            Return _intRecordTypeID
        End Get
        Set(ByVal Value As Integer)
            _intRecordTypeID = Value
        End Set
    End Property

    ''' <summary>
    ''' Wraps _strJSFileName, which Page_Load does not reset, unlike the other three backing fields.
    ''' </summary>
    Public Property JSFileName() As String
        Get
            Return _strJSFileName
        End Get
        Set(ByVal Value As String)
            _strJSFileName = Value
        End Set
    End Property

End Class
