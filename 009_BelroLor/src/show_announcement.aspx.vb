' Shows one announcement to the current user and records when they dismiss it. On the first
' request, Page_Load passes the security check, reads the message id from the query string, and
' calls GetSysMessage. GetSysMessage fills the labels and hidden fields and reports whether the
' reply link applies. The dismissing postback relies on those hidden fields, mainly hdnMessageID
' and hdnNextDisplay. On that postback, UpdateAnnouncementCount writes a log row and keeps the new
' row's identity in hdnAnnouncementCount. GetSysMessage also deactivates every announcement whose
' schedule has ended.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.String
Imports System.Data.SqlDbType
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class show_announcement
    Inherits System.Web.UI.Page
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Field initializers run when the page instance is built, so the connection string is ready
    ''' before Page_Load.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.ConnectionString
    Dim oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Created in Page_Load, after the security check, because it needs the connection string;
    ''' GetSysMessage formats dates with it and must run after that point.
    ''' </summary>
    Dim oDateFormatTools As DateFormatTools

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim IsPrivateMsg As Boolean = False

        '*--- put user code to initialize the page here
        oSecurityCheck.ConnectionString = strConnect
        If Not oSecurityCheck.RunCheck Then
            ' The single-argument Redirect ends the response, so nothing below runs for a failed
            ' check.
            Response.Redirect("denied.aspx")
        End If

        oDateFormatTools = New DateFormatTools(strConnect)

        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("mode")) Then
                ' A non-numeric mode is ignored; the value "-1" is the one tested below, and it
                ' hides the reply link.
                hdnMode.Value = Request.QueryString("mode")
            End If

            '*--- dont view private msgs if user must change their password
            If Not oSecurityCheck.UserDetails.MustChangePassword Then
                '*--- do we have a system message?
                If IsNumeric(Request.QueryString("sysmsgid")) Then
                    hdnMessageID.Value = Request.QueryString("sysmsgid")
                    ' IsPrivateMsg is passed ByRef and is set by GetSysMessage only when the
                    ' message is a private one.
                    GetSysMessage(Request.QueryString("sysmsgid"), IsPrivateMsg)
                    ' Nothing below sets Visible back to True, so mode -1 keeps the link hidden
                    ' even for a private message.
                    If hdnMode.Value = "-1" Then lnkReply.Visible = False
                    If IsPrivateMsg Then
                        '*--- allow hijack for reply link depending on
                        '*--- whether the system msg was created by hijack session
                        lnkReply.NavigateUrl = "javascript:cmdReply('" & hdnMessageID.Value & "');"
                        lnkReply.ImageUrl = "images/reply.png"
                        lnkReply.Attributes.Add("style", "background-color: transparent;")
                    Else
                        lnkReply.Visible = False
                    End If
                End If
            End If

        Else
            '*--- does it need to reappear?
            '*--- or did user click on OK button?
            If IsNumeric(hdnMessageID.Value) Then UpdateAnnouncementCount()

        End If

        Me.Page.DataBind()
    End Sub

    ''' <summary>
    ''' Runs one query and reads only its first row. A missing row marks both hidden ids with -1,
    ''' and the expiry update runs on every call.
    ''' </summary>
    Sub GetSysMessage(ByVal SysMsgID As Integer, ByRef IsPrivateMsg As Boolean)
        Dim strDataMessage As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)

        ' A row comes back only if the message has a queue-user entry addressed to this user with
        ' QueueID 0, or to everyone with UserID 0, and the user has at least one tbl_QueueUsers
        ' row. NextMinutesDisplay comes from this user's log row with the highest
        ' AnnouncementCount. The QU join can repeat rows, and DISTINCT collapses them.
        strSQL = "SELECT DISTINCT A.MessageID, " & _
                         "Title, " & _
                         "CAST(Message As nvarchar(MAX)) As Message, " & _
                         "DefaultReminder, " & _
                         "ScheduleStart, " & _
                         "ScheduleEnd, " & _
                         "NotifyStart, " & _
                         "NotifyEnd, " & _
                         "(SELECT TOP 1 QueueID FROM tbl_AnnouncementQueueUsers AQU1 WHERE AQU1.MessageID = A.MessageID) As QueueID, " & _
                         "(SELECT TOP 1 NextMinutesDisplay FROM tbl_AnnouncementLog AL WHERE AL.MessageID = A.MessageID AND AL.UserID = QU.UserID ORDER BY AnnouncementCount DESC) As NextMinutesDisplay " & _
                         "FROM tbl_Announcements A " & _
                         "INNER JOIN tbl_AnnouncementQueueUsers AQU ON (AQU.MessageID = A.MessageID " & _
                                                        "AND ((AQU.QueueID = 0 AND AQU.UserID = " & oSecurityCheck.UserID & ") OR (AQU.UserID = 0))) " & _
                         "INNER JOIN tbl_QueueUsers QU ON QU.UserID = " & oSecurityCheck.UserID & " " & _
                         "WHERE (A.MessageID = " & SysMsgID.ToString & ")  " & _
                         "ORDER BY NotifyStart, NotifyEnd"

        Dim dr As SqlClient.SqlDataReader
        dr = db.ExecuteReader(CommandType.Text, strSQL)

        If dr.Read() Then
            '*--- get the values
            If Not IsDBNull(dr("Title")) Then hdnMessageTitle.Value = CType(dr("Title"), String)
            '*--- get other fields
            If Not IsDBNull(dr("ScheduleStart")) Then
                lblStart.Text = oDateFormatTools.DisplayFormat(CType(dr("ScheduleStart"), DateTime), True)
                hdnStartTime.Value = oDateFormatTools.DisplayExtendedFormat(CType(dr("ScheduleStart"), DateTime), True)
            Else
                lblStart.Text = ""
                hdnStartTime.Value = ""
            End If
            '*--- get other fields
            If Not IsDBNull(dr("ScheduleEnd")) Then
                lblEnd.Text = oDateFormatTools.DisplayFormat(CType(dr("ScheduleEnd"), DateTime), True)
                hdnEndTime.Value = oDateFormatTools.DisplayExtendedFormat(CType(dr("ScheduleEnd"), DateTime), True)
            Else
                lblEnd.Text = ""
                hdnEndTime.Value = ""
            End If
            If Not IsDBNull(dr("Message")) Then
                strDataMessage = CType(dr("Message"), String)
                ' Start 1 and count 1 touch only the first occurrence, case-insensitively:
                ' "<p>A</p><p>B</p>" becomes "A<br /><p>B</p>".
                strDataMessage = Strings.Replace(strDataMessage, "<p>", "", 1, 1, CompareMethod.Text)
                strDataMessage = Strings.Replace(strDataMessage, "</p>", "<br />", 1, 1, CompareMethod.Text)
                divSysMessage.InnerHtml = strDataMessage
            End If
            ' The user's last stored interval takes priority over the message default; if both are
            ' null, hdnNextDisplay keeps whatever value it already had.
            If Not IsDBNull(dr("NextMinutesDisplay")) Then
                '*--- use the value stored against this user's last display
                hdnNextDisplay.Value = CInt(dr("NextMinutesDisplay")).ToString()
            ElseIf Not IsDBNull(dr("DefaultReminder")) Then
                '*--- use default
                hdnNextDisplay.Value = CInt(dr("DefaultReminder")).ToString()
            End If
            ' A first queue row with QueueID 0 marks the message as private, which enables the
            ' reply link in Page_Load.
            If Not IsDBNull(dr("QueueID")) Then
                '*--- its a hijack message
                If CInt(dr("QueueID")) = 0 Then
                    IsPrivateMsg = True
                End If
            End If
        Else
            hdnMessageID.Value = "-1"
            hdnAnnouncementCount.Value = "-1"
        End If
        dr.Close()
        dr = Nothing

        '*--- expire any announcements
        strSQL = "UPDATE tbl_Announcements SET Active = 0 WHERE (DATEDIFF(ss, " & _
            "ScheduleEnd, GETDATE()) > 0) AND Active = 1"
        db.ExecuteNonQuery(CommandType.Text, strSQL)
        db = Nothing
    End Sub

    ''' <summary>
    ''' Converts the reminder interval to minutes and inserts a log row. The new row's identity goes
    ''' into hdnAnnouncementCount.
    ''' </summary>
    Sub UpdateAnnouncementCount()
        Dim strSQL As String = String.Empty
        Dim db As Sql.SqlDatabase = New Sql.SqlDatabase(strConnect)

        If hdnNextDisplay.Value = "" Then
            ' Keeps the CInt calls below from failing on an empty field.
            hdnNextDisplay.Value = "0"
        End If

        ' A positive value is treated as days and becomes the minutes until 23:59:59 on the last
        ' day. At 22:00 with 1, the target is today 23:59:59, giving 119; with 2, it is tomorrow
        ' 23:59:59, giving 1559.
        If CInt(hdnNextDisplay.Value) > 0 Then
            Dim td As DateTime = CType(Strings.Format(Now, "yyyy/MM/dd"), Date)

            '*--- set next display to not exactly minus one day
            '*--- but to take account of how many minutes remaining in day
            hdnNextDisplay.Value = CStr(DateDiff(DateInterval.Minute, Now, DateAdd(DateInterval.Second, -1, DateAdd(DateInterval.Day, CInt(hdnNextDisplay.Value), td))))
        End If

        ' The message id and interval are parameters. The FROM clause yields one row per log row,
        ' each holding the same @@IDENTITY, and only the first row is read.
        strSQL = "INSERT INTO tbl_AnnouncementLog " & _
                         "(MessageID, UserID, PerformedOn, NextMinutesDisplay) " & _
                         "VALUES (@MessageID, " & oSecurityCheck.UserID & ", GETDATE(), @NextMinutesDisplay); " & _
                         "; SELECT @@IDENTITY As 'Identity' FROM tbl_AnnouncementLog"

        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@MessageID", DbType.Int32, CInt(hdnMessageID.Value))
        db.AddInParameter(cmd, "@NextMinutesDisplay", DbType.Int32, CInt(hdnNextDisplay.Value))

        Dim dr As SqlClient.SqlDataReader
        dr = db.ExecuteReader(cmd)

        If dr.Read() Then
            hdnAnnouncementCount.Value = CInt(dr("Identity")).ToString()
        End If

        dr.Close()
        dr = Nothing
        db = Nothing
    End Sub

End Class
