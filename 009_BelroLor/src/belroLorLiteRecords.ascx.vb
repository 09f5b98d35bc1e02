' Lists calls one page at a time and pages through them. Page_Load takes the user and queue from
' the session, then the query string, and on first load shows page 1 through LoadData. LoadData
' calls GetCallsByPage, which runs the paging stored procedure and also writes the pager labels
' and the hidden page fields. CheckCall runs for each item bound to dlCalls. The Prev and Next
' handlers read those hidden fields back on postback to choose the page to reload. ShortText and
' HTMLToPlainText are shared helpers that turn stored HTML into short plain text.
Imports System.Configuration
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library

Partial Public Class belroLorLiteRecords
    Inherits System.Web.UI.UserControl

#Region "Module Variables"

    ''' <summary>
    ''' Read once when each control instance is created and used for every query it runs.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Private startDate As DateTime = Nothing
    Private endDate As DateTime = Nothing
    ''' <summary>
    ''' A value of -1 means not set. GetCallsByPage treats a queue of -1 as a request to filter by
    ''' user instead.
    ''' </summary>
    Private currentPage As Integer = -1
    Private intQueueID As Integer = -1
    Private intUserID As Integer = -1
    ''' <summary>
    ''' GetCallsByPage turns 0 into 100 and -1 into 101 and passes any other value through
    ''' unchanged.
    ''' </summary>
    Private intCallStatusID As Integer = 100 ' Default is Not Closed Calls

    Public oGlobalSettings As New GlobalSettings

#End Region

#Region "Events & Processing"

    ''' <summary>
    ''' Page Load
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not IsNothing(Session("HD_User")) Then
            If Microsoft.VisualBasic.IsNumeric(CType(Session("HD_User"), UserDetails).UserID) Then
                intUserID = CType(Session("HD_User"), UserDetails).UserID

                intQueueID = CType(Session("HD_User"), UserDetails).DefaultQueueID
                ' Any negative default queue becomes -1, so such users get the user-filtered list.
                If intQueueID < -1 Then
                    intQueueID = -1
                End If

            End If
        End If

        ' A numeric queueid in the query string overrides the session default. A non-numeric one
        ' keeps the session value. statusid is read only when queueid is present.
        If Request.QueryString.Get("queueid") IsNot Nothing Then
            If Microsoft.VisualBasic.IsNumeric(Request.QueryString.Get("queueid")) Then intQueueID = Convert.ToInt32(Request.QueryString.Get("queueid"))

            If Microsoft.VisualBasic.IsNumeric(Request.QueryString.Get("statusid")) Then
                intCallStatusID = Convert.ToInt32(Request.QueryString.Get("statusid"))
            End If
        End If

        ' Setup Activity View
        If Not Page.IsPostBack Then
            ' On a postback only the Prev and Next handlers reload data, each with a page number
            ' they work out themselves.
            LoadData(1)
        End If

        btnCreateNewCall.Visible = False
    End Sub

    ''' <summary>
    ''' Load belroLor Entries
    ''' </summary>
    ''' <param name="intPageNum">Page to display</param>
    Private Overloads Sub LoadData(ByVal intPageNum As Integer)
        Dim ds As DataSet = Nothing
        ' GetCallsByPage also resets the pager labels and hidden fields, even when it finds no
        ' rows.
        ds = GetCallsByPage(intQueueID, intCallStatusID, intPageNum)

        ' A missing DataSet, no tables or zero rows all count as empty and show the message.
        If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            ' Display Entries
            dlCalls.DataSource = ds
            dlCalls.DataBind()
            
            divPageSummary.Visible = True
        Else
            ' No entries
            lblResults.Text = "No entries found."
            
            divPageSummary.Visible = False
        End If

        ds = Nothing
    End Sub

    ''' <summary>
    ''' Sets up the view and delete links, attachment marker and due date of each bound call
    ''' </summary>
    Protected Sub CheckCall(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataListItemEventArgs)

        ' Header, footer and separator items carry no DataItem, so only data rows are processed.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drvCall As DataRowView

            drvCall = CType(objArgs.Item.DataItem, DataRowView)

            Dim ctlPanel As Panel
            ctlPanel = objArgs.Item.FindControl("pnlEntryText")

            ' TitleOnly must be set before binding, because it is checked as each item binds.
            If TitleOnly Then
                'Disable the panel when displaying only titles
                ctlPanel.Visible = False
            End If
            Dim ctlImage As ImageButton

            Dim ctlImageAttach As Image

            ' Setup View Link
            ctlImage = objArgs.Item.FindControl("imgView")
            If Not IsDBNull(drvCall("CallID")) Then
                ' CallID is cast to Integer before it goes into the script. For example, 42 gives
                ' cmdViewEntry('42'); return false;, and the return false stops the image button
                ' posting back.
                ctlImage.OnClientClick = "cmdViewEntry('" & CType(drvCall("CallID"), Integer).ToString & "'); return false;"
            End If

            'check for attachments
            ctlImageAttach = objArgs.Item.FindControl("imgAttachments")
            ctlImageAttach.Visible = False
            If Not IsDBNull(drvCall("NumAtt")) Then
                If CType(drvCall("NumAtt"), Integer) > 0 Then
                    ctlImageAttach.Visible = True

                End If
            End If

            ' Setup Delete
            ctlImage = objArgs.Item.FindControl("imgDelete")
            If Not IsDBNull(drvCall("CallID")) Then
                ' No return false follows here, so the image button's own postback is not
                ' cancelled by this script.
                ctlImage.OnClientClick = "cmdDeleteEntry('" & CType(drvCall("CallID"), Integer).ToString & "');"
            End If

            Dim lblDueDate As Label
            lblDueDate = CType(objArgs.Item.FindControl("lblDueDate"), Label)

            If Not IsDBNull(drvCall("DueDate")) Then
                lblDueDate.Text = Convert.ToDateTime(drvCall("DueDate")).ToLongDateString & " at " & Convert.ToDateTime(drvCall("DueDate")).ToLongTimeString
            Else
                lblDueDate.Text = "No Due Date Set"
            End If

        End If
    End Sub

#End Region

#Region "Databound Entry Functions"

    ''' <summary>
    ''' Checks if the user is a valid belroLorer
    ''' </summary>
    Protected ReadOnly Property CanEdit() As Boolean
        Get
            ' True only when the session user exists and its UserID is numeric and above zero. The
            ' session value is accessed late-bound here, not cast to UserDetails.
            Dim blnResult As Boolean = False

            If Not IsNothing(Session("HD_USER")) Then
                If Microsoft.VisualBasic.IsNumeric(Session("HD_USER").UserID) Then
                    If CInt(Session("HD_USER").UserID) > 0 Then
                        blnResult = True
                    End If
                End If
            End If

            Return blnResult
        End Get
    End Property


    ''' <summary>
    ''' Takes intLength characters of the plain text, then extends to the next space or period so a
    ''' word is not cut. It adds "..." only if text was dropped. For example, "Hello world again"
    ''' with 7 gives "Hello w", grows to "Hello world " and returns "Hello world ...".
    ''' </summary>
    Public Shared Function ShortText(ByVal strInString As String, ByVal intLength As Integer) As String
        Dim strResult As String = String.Empty
        Dim strText As String = String.Empty
        Dim strTemp As String = String.Empty
        Dim intTemp As Integer = 0

        strText = HTMLToPlainText(strInString)

        strResult = Mid(strText, 1, intLength)

        ' No extension happens when the cut already ends on a space or period, or when the whole
        ' text fit.
        If Len(strResult) > 0 And Len(strResult) < Len(strText) Then
            If Mid(strResult, strResult.Length, 1) <> " " And Mid(strResult, strResult.Length, 1) <> "." Then
                intTemp = strResult.Length + 1

                Do
                    strTemp = Mid(strText, intTemp, 1)
                    strResult += strTemp
                    intTemp += 1
                Loop Until (strTemp = " " Or strTemp = ".") Or intTemp > strText.Length
            End If
        End If

        If strResult.Trim <> "" And Len(strResult) < Len(strText) Then
            strResult += "..."
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Strips style, noscript and script blocks, turns br tags into line breaks, removes every
    ''' other tag and then decodes a few entities.
    ''' </summary>
    Public Shared Function HTMLToPlainText(ByVal _strInString As String) As String
        Dim strResult As String = _strInString
        Dim intLoc As Integer

        intLoc = strResult.IndexOf("</style>")
        Do While intLoc > -1
            ' Mid is 1-based and intLoc is 0-based, so intLoc + 9 is the first character after the
            ' 8-character closing tag. If no opening tag comes before it, LastIndexOf returns -1,
            ' Math.Max makes that 0, and everything up to the closing tag is removed. Each pass
            ' removes one closing tag, so the loop ends.
            strResult = Left(strResult, Math.Max(0, strResult.LastIndexOf("<style", intLoc))) & Mid(strResult, intLoc + 9, Len(strResult))
            intLoc = strResult.IndexOf("</style>")
        Loop

        intLoc = strResult.IndexOf("</noscript>")
        Do While intLoc > -1
            ' 12 is the 11-character closing tag plus one for Mid's 1-based start.
            strResult = Left(strResult, Math.Max(0, strResult.LastIndexOf("<noscript", intLoc))) & Mid(strResult, intLoc + 12, Len(strResult))
            intLoc = strResult.IndexOf("</noscript>")
        Loop

        intLoc = strResult.IndexOf("</script>")
        Do While intLoc > -1
            ' 10 is the 9-character closing tag plus one.
            strResult = Left(strResult, Math.Max(0, strResult.LastIndexOf("<script", intLoc))) & Mid(strResult, intLoc + 10, Len(strResult))
            intLoc = strResult.IndexOf("</script>")
        Loop

        ' These exact forms must be replaced before the general tag strip below removes them.
        ' "<br/>" without a space just disappears.
        strResult = System.Text.RegularExpressions.Regex.Replace(strResult, "<br>", vbCrLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        strResult = System.Text.RegularExpressions.Regex.Replace(strResult, "<br />", vbCrLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        strResult = System.Text.RegularExpressions.Regex.Replace(strResult, "<[^>]+>", "")

        ' Entities are decoded after tags are stripped, so a decoded "<" or ">" is not taken for a
        ' tag.
        strResult = System.Text.RegularExpressions.Regex.Replace(strResult, "&nbsp;", " ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        strResult = System.Text.RegularExpressions.Regex.Replace(strResult, "&quot;", """", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        strResult = System.Text.RegularExpressions.Regex.Replace(strResult, "&gt;", ">", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        strResult = System.Text.RegularExpressions.Regex.Replace(strResult, "&lt;", "<", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        Return strResult
    End Function

    ''' <summary>
    ''' txtPageNum holds the page GetCallsByPage last showed. Going back from page 1 gives 0, which
    ''' is held at 1.
    ''' </summary>
    Protected Sub btnPrev_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim intPageNum As Integer = 1

        If Microsoft.VisualBasic.IsNumeric(txtPageNum.Value) Then
            intPageNum = CInt(txtPageNum.Value)
        End If

        intPageNum -= 1

        If intPageNum < 1 Then intPageNum = 1

        LoadData(intPageNum)
    End Sub

    Protected Sub btnNext_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim intPageNum As Integer = 1
        If Microsoft.VisualBasic.IsNumeric(txtPageNum.Value) Then
            intPageNum = CInt(txtPageNum.Value)
        End If

        Dim intMaxPages As Integer = 0
        If Microsoft.VisualBasic.IsNumeric(hdnMaxPages.Value) Then
            intMaxPages = CInt(hdnMaxPages.Value)
        End If

        intPageNum += 1

        ' The page is capped at hdnMaxPages. With no records that is 0, so page 0 is requested.
        If intPageNum > intMaxPages Then intPageNum = intMaxPages

        LoadData(intPageNum)
    End Sub
#End Region

#Region "Public property"
    Public Property tempAttachmentCount As Integer = 0
#End Region

#Region "Dataset & Other Functions"
    ''' <summary>
    ''' The queue and status parameters hide the fields of the same name, but intUserID is still
    ''' read from the field.
    ''' </summary>
    Private Function GetCallsByPage(ByVal intQueueID As Integer, ByVal intCallStatusID As Integer, ByVal intPageNum As Integer) As DataSet
        Dim ds As DataSet
        Dim objDatabase As SqlDatabase
        Dim objCommand As System.Data.Common.DbCommand

        Dim intTotalPages As Integer = 0

        Dim intCustomMode As Integer = 0
        Dim intSortBy As Integer = 1
        Dim intTotalRecords As Integer = 0
        Dim intPageSize As Integer = 10

        objDatabase = New SqlDatabase(strConnect)
        objCommand = objDatabase.GetStoredProcCommand("sp_Get_Calls_By_Page_Lite")
        objDatabase.AddInParameter(objCommand, "ReqContactEmail", SqlDbType.NVarChar, DBNull.Value)
        objDatabase.AddInParameter(objCommand, "ReqGroupID", SqlDbType.Int, 0)

        ' Queue and user are exclusive filters: a queue of -1 sends queue 0 with the current user,
        ' and any other queue sends user 0.
        If intQueueID = -1 Then
            objDatabase.AddInParameter(objCommand, "ReqQueueID", SqlDbType.Int, 0)
            objDatabase.AddInParameter(objCommand, "ReqUserID", SqlDbType.Int, intUserID)
        Else
            objDatabase.AddInParameter(objCommand, "ReqQueueID", SqlDbType.Int, intQueueID)
            objDatabase.AddInParameter(objCommand, "ReqUserID", SqlDbType.Int, 0)
        End If

        objDatabase.AddInParameter(objCommand, "ReqKey1ID", SqlDbType.Int, 0)
        objDatabase.AddInParameter(objCommand, "ReqKey2ID", SqlDbType.Int, 0)
        objDatabase.AddInParameter(objCommand, "ReqKey3ID", SqlDbType.Int, 0)

        If intCallStatusID = -1 Then
            objDatabase.AddInParameter(objCommand, "ReqStatusID", SqlDbType.Int, 101)
        ElseIf intCallStatusID = 0 Then
            objDatabase.AddInParameter(objCommand, "ReqStatusID", SqlDbType.Int, 100)
        Else
            objDatabase.AddInParameter(objCommand, "ReqStatusID", SqlDbType.Int, intCallStatusID)
        End If

        objDatabase.AddInParameter(objCommand, "CustomMode", SqlDbType.Int, intCustomMode)
        ' The sign of intSortBy chooses the order and its size chooses the column. The fixed value
        ' 1 gives SortBy 1 and SortOrder 0.
        objDatabase.AddInParameter(objCommand, "SortBy", SqlDbType.Int, Math.Abs(intSortBy))

        If intSortBy > 0 Then
            objDatabase.AddInParameter(objCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            objDatabase.AddInParameter(objCommand, "SortOrder", SqlDbType.Int, 1)
        End If

        objDatabase.AddInParameter(objCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        objDatabase.AddInParameter(objCommand, "PageSize", SqlDbType.Int, intPageSize)

        objDatabase.AddOutParameter(objCommand, "TotalRecords", SqlDbType.Int, 4)

        ds = objDatabase.ExecuteDataSet(objCommand)

        ' The output parameter can only be read after the command has run.
        intTotalRecords = CType(objDatabase.GetParameterValue(objCommand, "TotalRecords"), Integer)

        ' Division is done as Double before Ceiling. For example, 23 records at 10 a page gives
        ' 2.3, rounded up to 3 pages, and 0 records gives 0 pages.
        intTotalPages = CInt(Math.Ceiling(intTotalRecords / intPageSize))

        objCommand.Dispose()
        objCommand = Nothing
        objDatabase = Nothing

        lblPageNum.Text = intPageNum.ToString
        lblNumPages.Text = intTotalPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        If intTotalRecords > 0 Then
            divPager.Visible = True
        Else
            divPager.Visible = False
        End If

        ' These hidden fields carry the page state between postbacks for the Prev and Next
        ' handlers.
        hdnMaxPages.Value = intTotalPages.ToString
        txtPageNum.Value = intPageNum.ToString

        Return ds
    End Function
#End Region

#Region "Another public property"
    Private _mTitleOnly As Boolean = False

    ''' <summary>
    ''' Read by CheckCall for each bound item. When True, each item's pnlEntryText panel is hidden.
    ''' </summary>
    Public Property TitleOnly() As Boolean
        Get
            Return _mTitleOnly
        End Get
        Set(ByVal value As Boolean)
            _mTitleOnly = value
        End Set
    End Property
#End Region

End Class
