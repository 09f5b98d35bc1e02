' A user control that lists the current user's calls in a compact form. On load it takes the user
' ID from a security check, which stays -1 and does not redirect when the check fails, and reads
' the status and queue filters from the query string. It then builds a row of status links and
' binds the first page of calls from a stored procedure to rptCalls. HTMLToPlainText is a shared
' helper that turns markup into plain text.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions

Public Class callslite
    Inherits System.Web.UI.UserControl

    Private strConnect As String = String.Empty
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private oSecurityCheck As New SecurityCheck

    ''' <summary>
    ''' Stays -1 when the security check fails; GetCalls passes it as ReqUserID when no queue is
    ''' chosen.
    ''' </summary>
    Private intUserID As Integer = -1
    Private intCallStatusID As Integer = -1
    Private intQueueID As Integer = -1

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strConnect = oGlobalSettings.ConnectionString

        oSecurityCheck.ConnectionString = strConnect
        If oSecurityCheck.RunCheck Then intUserID = oSecurityCheck.UserID

        ' A missing or non-numeric callstatusid becomes 0, which GetCalls maps to status 100; a
        ' fractional numeric value is rounded by CInt.
        If IsNumeric(Request.QueryString("callstatusid")) Then
            intCallStatusID = CInt(Request.QueryString("callstatusid"))
        Else
            intCallStatusID = 0
        End If
        ' A missing queueid leaves -1, which makes GetCalls filter by user rather than by queue.
        If IsNumeric(Request.QueryString("queueid")) Then
            intQueueID = CInt(Request.QueryString("queueid"))
        Else
            intQueueID = -1
        End If

        lblCallTitle.Text = " My " & oGlobalSettings.SysLabels("SysLabel21")
        SetupStatus()
        GetCalls()
    End Sub

    Public Sub SetupStatus()
        Dim strSQL As String = String.Empty
        ' The UNION adds a "Current" pseudo-status with ID -1, and ORDER BY places it ahead of any
        ' larger ID, so it is the first link.
        strSQL = "SELECT -1 As CallStatusID, 'Current' As CallStatusTitle " & _
                " UNION SELECT CallStatusID, CallStatusTitle FROM tbl_CallStatus ORDER BY CallStatusID"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        Dim ds As DataSet = New DataSet()

        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        Dim lnk As HyperLink
        Dim lbl As Label
        Dim intCount As Integer = 0

        For intCount = 0 To ds.Tables(0).Rows.Count - 1
            lbl = New Label
            lbl.Text = "&nbsp;&nbsp;"
            lbl.CssClass = "heading4"

            lnk = New HyperLink
            lnk.CssClass = "heading4"
            lnk.Text = ds.Tables(0).Rows(intCount).Item("CallStatusTitle")
            ' Each link reloads mainlite8.aspx with its status ID, so choosing "Current" sends
            ' callstatusid=-1 and GetCalls maps that to 101.
            lnk.NavigateUrl = "../mainlite8.aspx?pagemode=2&callstatusid=" & ds.Tables(0).Rows(intCount).Item("CallStatusID")
            plcStatus.Controls.Add(lnk)
            plcStatus.Controls.Add(lbl)
        Next
        ds.Dispose()
        ds = Nothing
    End Sub

    Public Sub GetCalls()
        Dim intGridSort As Integer
        Dim intGridPage As Integer
        Dim intRecCount As Integer
        Dim intCustomMode As Integer
        Dim intPageSize As Integer
        Dim ds As DataSet = Nothing

        'Setup default values
        intGridSort = -10
        ' These defaults are never changed, so the list always shows page 1 with up to 50 rows,
        ' sorted by column 10 in order 1.
        intGridPage = 1
        intCustomMode = 0
        intPageSize = 50

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = db.GetStoredProcCommand("sp_Get_Calls_By_Page_Lite")

        db.AddInParameter(dbCommand, "ReqContactEmail", SqlDbType.NVarChar, DBNull.Value)
        db.AddInParameter(dbCommand, "ReqGroupID", SqlDbType.Int, 0)

        ' Only one of queue and user is passed as a real filter; the other is sent as 0.
        If intQueueID = -1 Then
            db.AddInParameter(dbCommand, "ReqQueueID", SqlDbType.Int, 0)
            db.AddInParameter(dbCommand, "ReqUserID", SqlDbType.Int, intUserID)
        Else
            db.AddInParameter(dbCommand, "ReqQueueID", SqlDbType.Int, intQueueID)
            db.AddInParameter(dbCommand, "ReqUserID", SqlDbType.Int, 0)
        End If

        db.AddInParameter(dbCommand, "ReqKey1ID", SqlDbType.Int, 0)
        db.AddInParameter(dbCommand, "ReqKey2ID", SqlDbType.Int, 0)
        db.AddInParameter(dbCommand, "ReqKey3ID", SqlDbType.Int, 0)


        If intCallStatusID = -1 Then
            'return all open calls
            db.AddInParameter(dbCommand, "ReqStatusID", SqlDbType.Int, 101)
        ElseIf intCallStatusID <> 0 Then
            'return a specific status of calls
            db.AddInParameter(dbCommand, "ReqStatusID", SqlDbType.Int, intCallStatusID)
        Else
            'return all calls as specified by the filter (Filter_Call)
            db.AddInParameter(dbCommand, "ReqStatusID", SqlDbType.Int, 100)
        End If

        db.AddInParameter(dbCommand, "CustomMode", SqlDbType.Int, intCustomMode)

        ' The sign of intGridSort carries the direction: -10 becomes SortBy 10 with SortOrder 1,
        ' and a positive value keeps its number with SortOrder 0.
        If intGridSort > 0 Then
            db.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, intGridSort)
            db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 0)
        Else
            db.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, Math.Abs(intGridSort))
            db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 1)
        End If

        db.AddInParameter(dbCommand, "CurrentPage", SqlDbType.Int, intGridPage)
        db.AddInParameter(dbCommand, "PageSize", SqlDbType.Int, intPageSize)
        db.AddOutParameter(dbCommand, "TotalRecords", SqlDbType.Int, 4)

        ds = db.ExecuteDataSet(dbCommand)

        ' The output parameter can be read only after the procedure has run. intRecCount /
        ' intPageSize divides as Double, so 120 records give Ceiling(2.4) = 3 pages.
        intRecCount = db.GetParameterValue(dbCommand, "TotalRecords")
        Dim intNumPages As Integer = CInt(Math.Ceiling(intRecCount / intPageSize))

        dbCommand.Dispose()
        dbCommand = Nothing

        rptCalls.DataSource = ds.Tables(0).DefaultView
        rptCalls.DataBind()

        ds.Dispose()
        ds = Nothing
    End Sub

    Public Shared Function HTMLToPlainText(ByVal _strInString As String) As String
        Dim strOutString As String

        ' Line-break tags are turned into CRLF before the general tag pattern strips them. A
        ' "<br/>" written without a space matches neither pattern and is simply removed.
        strOutString = Regex.Replace(_strInString, "<br>", vbCrLf, RegexOptions.IgnoreCase)
        strOutString = Regex.Replace(strOutString, "<br />", vbCrLf, RegexOptions.IgnoreCase)
        strOutString = Regex.Replace(strOutString, "<[^>]+>", "")
        ' Entities are decoded only after tags are stripped, so a decoded "&lt;b&gt;" stays as
        ' literal "<b>" text instead of being removed as a tag.
        strOutString = Regex.Replace(strOutString, "&nbsp;", " ", RegexOptions.IgnoreCase)
        strOutString = Regex.Replace(strOutString, "&quot;", Chr(34), RegexOptions.IgnoreCase)
        strOutString = Regex.Replace(strOutString, "&gt;", ">", RegexOptions.IgnoreCase)
        strOutString = Regex.Replace(strOutString, "&lt;", "<", RegexOptions.IgnoreCase)

        Return strOutString
    End Function

End Class
