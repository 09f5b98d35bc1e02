' Renders a status indicator for the signed-in user and a hover report of the day's availability
' changes. Page_Load runs a security check and, only when it passes, records the user ID. It then
' fills hidden fields from the first configured call template, picks a CSS class for the
' inoutStatus element from call availability records, and attaches a tooltip table of today's
' records to that element. All three steps share the connection string read from global settings,
' and the status step needs intUserID set before it runs.
Option Compare Text

Imports AlreRen.belroLor.Library

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports System.Data
Imports System.Data.SqlClient
Imports System.Xml

Public Class inout_status
    Inherits System.Web.UI.Page
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Field initializers run in declaration order, so oGlobalSettings already exists when its
    ''' connection string is read here.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.ConnectionString
    ''' <summary>
    ''' Holds -1 until a passing security check supplies the real ID.
    ''' </summary>
    Private intUserID As Integer = -1
    Private oSecurityCheck As New SecurityCheck
#Region "Page_Load"
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        oSecurityCheck.ConnectionString = strConnect
        If oSecurityCheck.RunCheck Then
            intUserID = oSecurityCheck.UserID

            ' get template properties
            GetTemplateProperty()

            ' check if logged in user is offline
            GetUserAvailabilityStatus()

            ' get calls for current day
            GetTodayAvailability()
        End If
        oSecurityCheck = Nothing
        ' DataBind runs whether or not the check passed, so bound expressions in the markup are
        ' evaluated even for a rejected request.
        Page.DataBind()
    End Sub
#End Region
#Region "GetUserAvailabilityStatus"
    Public Sub GetUserAvailabilityStatus()
        ' The query joins each call whose status is not 3, 6, 8 or 9 to its availability records.
        ' A call with several records therefore yields several rows, and each row carries the
        ' IsAvailable value from that call's highest ActionCount.
        Dim strSQL As String = String.Empty
        ' check user availability
        strSQL = "SELECT CallID, UserID, (SELECT TOP 1 IsAvailable FROM tbl_UserAvailability UA1 WHERE UA1.RecordID = C.CallID AND UA1.RecordTypeID = 1 ORDER BY ActionCount DESC) As IsAvailable FROM tbl_Calls C INNER JOIN tbl_UserAvailability UA2 ON UA2.RecordID = C.CallID AND UA2.RecordTypeID = 1  AND C.CallStatusID NOT IN (3,6,8,9)"

        Dim sdb As New SqlDatabase(strConnect)
        Dim bIsAvailable As Boolean = False
        Dim intAvailableCount As Integer = 0
        Dim intUserStatusCount As Integer = 0
        Dim dr As SqlDataReader = sdb.ExecuteReader(System.Data.CommandType.Text, strSQL)
        While dr.Read
            If Not (IsDBNull(dr("IsAvailable"))) Then
                If CBool(dr("IsAvailable")) = True Then
                    intAvailableCount += 1
                End If
            End If
            If Not (IsDBNull(dr("UserID"))) Then
                If CInt(dr("UserID")) = intUserID Then
                    ' Set once any row belongs to this user, while both counts cover every user's
                    ' rows.
                    bIsAvailable = True
                End If
            End If
            intUserStatusCount += 1
        End While
        dr.Close()
        dr = Nothing

        ' Example: 4 rows, 3 available, one of them the user's, gives statusAway. With no rows at
        ' all the flag stays False and the user shows offline.
        If bIsAvailable = False Then
            inoutStatus.Attributes.Add("class", "statusOffline")
        Else
            If intAvailableCount = intUserStatusCount Then
                inoutStatus.Attributes.Add("class", "statusAvailable")
            ElseIf intAvailableCount = 0 Then
                inoutStatus.Attributes.Add("class", "statusAllAway")
            Else
                inoutStatus.Attributes.Add("class", "statusAway")
            End If
        End If
    End Sub
#End Region
#Region "GetTemplateProperty"
    Public Sub GetTemplateProperty()
        Dim intTemplateID As Integer = 0
        Dim doc As New XmlDocument
        ' The path is resolved relative to the page, and a missing or malformed file throws out of
        ' Page_Load.
        doc.Load(Server.MapPath("inout_settings.xml"))
        Dim oNodes As XmlNodeList = doc.GetElementsByTagName("Template")
        ' The first Template element with a positive numeric id attribute is used. A typeid of 1
        ' only ends that element's attribute scan early when the id attribute came before it.
        For Each oNode As XmlNode In oNodes
            Dim oAttributes As XmlAttributeCollection = oNode.Attributes
            For Each oAttribute As XmlAttribute In oAttributes
                If String.Compare(oAttribute.Name, "id", True) = 0 Then
                    If IsNumeric(oAttribute.InnerText) Then
                        intTemplateID = CInt(oAttribute.InnerText)
                    End If
                End If
                If String.Compare(oAttribute.Name, "typeid", True) = 0 Then
                    If IsNumeric(oAttribute.InnerText) Then
                        If CInt(oAttribute.InnerText) = 1 And intTemplateID > 0 Then
                            Exit For
                        End If
                    End If
                End If
            Next
            If intTemplateID > 0 Then
                Exit For
            End If
        Next

        If intTemplateID > 0 Then
            Dim oCallTemplateDetails As New AlreRen.belroLor.Library.CallTemplateDetails
            oCallTemplateDetails.ConnectionString = strConnect
            oCallTemplateDetails.TemplateID = intTemplateID
            ' The hidden fields keep their markup values when the lookup returns False.
            If oCallTemplateDetails.GetCallTemplateDetails = True Then
                hdnQueueID.Value = oCallTemplateDetails.QueueID.ToString
                hdnGroupID.Value = oCallTemplateDetails.SkillGroupID.ToString
                hdnUserID.Value = oCallTemplateDetails.UserID.ToString
            End If
            oCallTemplateDetails = Nothing
        End If
    End Sub
#End Region
#Region "GetTodayAvailability"
    Public Sub GetTodayAvailability()
        ' ActualTimeTaken is the seconds from this record's action to the latest later action on
        ' the same call, added to a zero time and shown with style 108 as hh:mm:ss, so 3725
        ' seconds reads 01:02:05. It is NULL when no later action exists. The date filter runs
        ' from midnight today, built from a style 111 date string, up to now.
        Dim strSQL As String = String.Empty

        ' check user availability
        strSQL = "SELECT CONVERT(nvarchar(250), U.FirstName + ' ' + U.LastName) As Name, CA.ActionDate, UA.DueDate As ExpectedReturn, CONVERT(varchar(20), DATEADD(second, DATEDIFF(second, CA.ActionDate, (SELECT TOP 1 CA1.ActionDate FROM tbl_UserAvailability UA1 INNER JOIN tbl_CallAudit CA1 ON CA1.ActionCount = UA1.ActionCount WHERE UA1.ActionCount > UA.ActionCount AND UA1.RecordID = C.CallID AND UA1.RecordTypeID = 1 ORDER BY UA1.ActionCount DESC)), '00:00.00'), 108) As ActualTimeTaken, PrimaryKey, SecondaryKey FROM tbl_UserAvailability UA INNER JOIN tbl_Calls C ON C.CallID = UA.RecordID AND UA.RecordTypeID = 1 INNER JOIN tbl_Users U ON U.UserID = C.UserID INNER JOIN tbl_CallAudit CA ON CA.ActionCount = UA.ActionCount AND C.CallID = CA.CallID INNER JOIN tbl_CallTemplates CT ON CT.TemplateID = UA.TemplateID INNER JOIN tbl_PrimaryKeys PK ON PK.PrimaryKeyID = CT.Key1 LEFT OUTER JOIN tbl_SecondaryKeys SK ON SK.SecondaryKeyID = CT.Key2 WHERE CA.ActionDate BETWEEN CONVERT(nvarchar(10), GETDATE(), 111) AND GETDATE() ORDER BY RecordID, UA.ActionCount DESC"

        Dim sdb As New SqlDatabase(strConnect)
        Dim ds As New DataSet
        ds = sdb.ExecuteDataSet(System.Data.CommandType.Text, strSQL)

        ' Re-sorts the rows newest first in memory, replacing the SQL ORDER BY for display.
        Dim drData() As DataRow = ds.Tables(0).Select("", "ActionDate DESC")
        Dim dateFormat As New DateFormatTools(strConnect)
        dateFormat.Region = oGlobalSettings.Region
        Dim strMessage As String = String.Empty
        For i As Integer = 0 To drData.Length - 1
            strMessage &= "<tr class=""datagridRow"">"
            strMessage &= "<td align=""left"" valign=""middle"">" & dateFormat.DisplayFormat(CDate(drData(i)("ActionDate")), True) & "</td>"
            strMessage &= "<td align=""left"" valign=""middle"">" & EncodeCellText(drData(i)("Name")) & "</td>"
            strMessage &= "<td align=""left"" valign=""middle"">" & dateFormat.DisplayFormat(CDate(drData(i)("ExpectedReturn")), True) & "</td>"
            ' A NULL duration yields an empty cell.
            If Not (IsDBNull(drData(i)("ActualTimeTaken"))) Then
                strMessage &= "<td align=""left"" valign=""middle"">" & EncodeCellText(drData(i)("ActualTimeTaken")) & "</td>"
            Else
                strMessage &= "<td align=""left"" valign=""middle""></td>"
            End If
            ' SecondaryKey comes from a left join and may be NULL, in which case the primary key
            ' text names the action.
            If Not (IsDBNull(drData(i)("SecondaryKey"))) Then
                strMessage &= "<td align=""left"" valign=""middle"">" & EncodeCellText(drData(i)("SecondaryKey")) & "</td></tr>"
            Else
                strMessage &= "<td align=""left"" valign=""middle"">" & EncodeCellText(drData(i)("PrimaryKey")) & "</td></tr>"
            End If
        Next
        ds.Dispose()
        drData = Nothing
        ' The rows are wrapped in a fixed-size scrolling container with a header row for the five
        ' columns.
        strMessage = "<div class=""dgContainer"" style=""border: 1px solid #AAAAAA; height: 285px; width: 482px; overflow-x: hidden;""><table border=""1"" cellpadding=""2"" cellspacing=""0"" width=""480"" class=""datagrid"" style=""border: 1px solid #ffffff;""><tr><td class=""datagridHeader"" align=""left"" valign=""middle"">Action Date</td><td class=""datagridHeader"" align=""left"" valign=""middle"">Name</td><td class=""datagridHeader"" align=""left"" valign=""middle"">Due Date</td><td class=""datagridHeader"" align=""left"" valign=""middle"">Duration</td><td class=""datagridHeader"" align=""left"" valign=""middle"">Action</td></tr>" & strMessage & "</table></div>"
        ' Double quotes become \' so the markup survives inside the single-quoted JavaScript
        ' string passed to Tip below.
        strMessage = Replace(strMessage, """", "\'")
        ' The whole report is built on each load and embedded in the mouseover handler, and Tip
        ' and UnTip are called on the top frame.
        inoutStatus.Attributes("onmouseover") = "onStatusOver(); top.Tip('" & strMessage & "', ABOVE, true, TITLE, 'Today\'s Availability Report', BGCOLOR, '#E3EEFB', FOLLOWMOUSE, false, DELAY, 1250, HEIGHT, 280, CLICKSTICKY, true, STICKY, true, DURATION, 15000, CLOSEBTN, true);"
        inoutStatus.Attributes("onmouseout") = "onStatusOut(); top.UnTip();"

    End Sub

    ''' <summary>
    ''' Cell text is HTML-encoded first. Backslashes and line breaks then become numeric entities so
    ''' they cannot end or alter the JavaScript literal, and the browser decodes them back when the
    ''' tooltip renders, e.g. a\b becomes a&amp;#92;b.
    ''' </summary>
    Private Function EncodeCellText(ByVal value As Object) As String
        Dim strText As String = Server.HtmlEncode(CStr(value))
        Return strText.Replace("\", "&#92;").Replace(vbCr, "&#13;").Replace(vbLf, "&#10;")
    End Function
#End Region
End Class
