' Serves a chat console page for a signed-in user. Page_Load checks a license module and the
' session security check, then reads the user's chat registration to decide whether to show the
' conversation panel. On postback the page either logs the user out of chat or registers them as
' available with a chosen room limit. Active rooms come from an HTTP GET to the chat web API, are
' reshaped from XML into a DataSet and bound to gvChatRooms, whose row handler decrypts each row
' and wires client script; active users come from a second API call and a tbl_Users query. The
' binding handlers read oUserDetails, intReqUserID and oDateFormatTools, which Page_Load sets, so
' Page_Load must run before any binding.
Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports AlreRen.belroLor.Library

Public Class ChatRoom
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Read once at field initialisation and used for the chat library objects and date formatting;
    ''' the user lookup in CheckForActiveUsers uses oGlobalSettings.ConnectionString instead.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Public fields can be read from the page markup, and Page.DataBind at the end of Page_Load
    ''' evaluates bindings there; CheckChatUser and ChatLogin overwrite these defaults.
    ''' </summary>
    Public intMaxRooms As Integer = 1
    Public intCurrentRoomCount As Integer = 0
    ''' <summary>
    ''' Stays 0 until Page_Load sets it; -1 marks a failed security check, and any value of 0 or
    ''' less sends the request to denied.aspx.
    ''' </summary>
    Private intReqUserID As Integer = 0
    Private oSecurityCheck As New SecurityCheck
    Private oUserDetails As New UserDetails
    Private oDateFormatTools As DateFormatTools
    ''' <summary>
    ''' API method names are appended straight onto this value, so it must already end with a path
    ''' separator.
    ''' </summary>
    Dim strChatWebServicePath As String = ConfigurationManager.AppSettings("versaChatWebAPI")
    Public oGlobalSettings As New GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Must be set before RunCheck is called further down.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        Dim blnAccessOK As Boolean = False

        Dim oAppLicense As New ApplicationLicense
        oAppLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' Module 17 is checked only when the key loads and validates; any failed step leaves
        ' blnAccessOK False and triggers the redirect.
        If oAppLicense.GetLicenseKey Then
            If oAppLicense.CheckLicenseKey("") Then
                blnAccessOK = oAppLicense.CheckModule(17)
            End If
        End If
        oAppLicense = Nothing
        If Not blnAccessOK Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=17")
        End If

        If oSecurityCheck.RunCheck Then
            ' Replaces the empty UserDetails created at field initialisation; the hidden fields
            ' pass the user's name, email and API path to client script.
            oUserDetails = Session("HD_USER")
            hdnUserFN.Value = oUserDetails.UserFirstName
            hdnUserLN.Value = oUserDetails.UserLastName
            hdnUserEmail.Value = oUserDetails.Email
            hdnWebServicePath.Value = strChatWebServicePath
            intReqUserID = oSecurityCheck.UserID
        Else
            intReqUserID = -1
        End If
        ' Catches both the failed check (-1) and a passed check that returned a non-positive
        ' UserID.
        If intReqUserID <= 0 Then
            Response.Redirect("../../denied.aspx")
        End If

        ' Must exist before any rooms are bound, because CheckChatRooms formats each DateCreated
        ' through it.
        oDateFormatTools = New DateFormatTools(strConnect)

        ' CheckChatUser also loads intMaxRooms and intCurrentRoomCount as a side effect, even when
        ' it returns False.
        If CheckChatUser() Then
            divConversations.Visible = True
            hdnLoggedIn.Value = "1"
            CheckForActiveChatRooms()
            CheckForActiveUsers()
        End If


        ' Query values are copied only when numeric, so a redirect with logout=-1 stores "-1" in
        ' hdnLogout.
        If Not (Page.IsPostBack) Then
            txtFirstName.Value = oUserDetails.UserFirstName
            txtLastName.Value = oUserDetails.UserLastName
            txtEmail.Value = oUserDetails.Email
            If IsNumeric(Request.QueryString("tabid")) Then
                hdnTabID.Value = Request.QueryString("tabid")
            End If
            If IsNumeric(Request.QueryString("logout")) Then
                hdnLogout.Value = Request.QueryString("logout")
            End If
        Else
            ' Because the logout redirect carries logout=-1, the reloaded page holds "-1" rather
            ' than "1", so the next postback logs in instead of logging out again. For an already
            ' registered user, a login postback loads the room list a second time.
            If hdnLogout.Value = "1" Then
                ChatLogout()
                Response.Redirect("ChatRoom.aspx?logout=-1")
            Else
                ChatLogin()
                divConversations.Visible = True
                CheckForActiveChatRooms()
            End If

        End If

        ' Not used after this point in the request.
        oSecurityCheck = Nothing

        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Registers the user as available with the limit chosen in lstMaxConvo; its string value is
    ''' implicitly converted to Integer, so a non-numeric value throws.
    ''' </summary>
    Private Sub ChatLogin()
        Dim oChatAvailableUser As New versaChatLibrary.ChatAvailableUsers(strConnect)
        oChatAvailableUser.RegisterAvailableUser(intReqUserID, lstMaxConvo.Value)
        intCurrentRoomCount = oChatAvailableUser.CurrentChatCount
        oChatAvailableUser = Nothing
        intMaxRooms = lstMaxConvo.Value
        hdnLoggedIn.Value = "1"

    End Sub

    ''' <summary>
    ''' Leaves hdnLogout at "1", but Page_Load redirects straight after this call, so the value is
    ''' not posted back.
    ''' </summary>
    Private Sub ChatLogout()
        Dim oChatAvailableUser As New versaChatLibrary.ChatAvailableUsers(strConnect)
        oChatAvailableUser.LogoutSystemUser(intReqUserID)
        hdnLoggedIn.Value = "0"
        hdnLogout.Value = "1"
    End Sub

    ''' <summary>
    ''' Returns the registration state and loads the room limit and current room count from a single
    ''' library object.
    ''' </summary>
    Private Function CheckChatUser() As Boolean
        Dim blnUserLoggedIn As Boolean
        Dim oChatAvailableUser As New versaChatLibrary.ChatAvailableUsers(strConnect)
        blnUserLoggedIn = oChatAvailableUser.IsUserRegistered(intReqUserID)
        intMaxRooms = oChatAvailableUser.MaxChatRooms
        intCurrentRoomCount = oChatAvailableUser.CurrentChatCount
        oChatAvailableUser = Nothing
        Return blnUserLoggedIn
    End Function

    ''' <summary>
    ''' The API returns comma-separated user IDs. For example "12, 7,abc," yields "12" and "7":
    ''' entries are trimmed, and empty or non-integer entries are dropped. Only parsed integers are
    ''' joined into the IN list, and the current user is excluded by UserID. If the response is
    ''' empty or has no valid IDs, gvUserList is not rebound.
    ''' </summary>
    Public Sub CheckForActiveUsers()

        Dim oWebRequestResponse As HttpWebRequest = HttpWebRequest.Create(ConfigurationManager.AppSettings("versaChatWebAPI") & "GetCurrentActiveUsers")
        oWebRequestResponse.Method = "GET"
        oWebRequestResponse.ContentType = "text/plain"
        Dim strResponse As String = String.Empty
        ' Failures in GetResponse, such as an error status or an unreachable host, are not caught
        ' in this method.
        Using oWebResponse As WebResponse = oWebRequestResponse.GetResponse
            Using oStreamReader As New StreamReader(oWebResponse.GetResponseStream)
                strResponse = oStreamReader.ReadToEnd
            End Using
        End Using
        oWebRequestResponse = Nothing

        If strResponse <> "" Then

            Dim lstUserIDs As New List(Of String)
            For Each strUserID As String In Split(strResponse, ",")
                Dim intUserID As Integer
                If Integer.TryParse(Trim(strUserID), intUserID) Then
                    lstUserIDs.Add(intUserID.ToString)
                End If
            Next

            If lstUserIDs.Count > 0 Then

                Dim strSQL As String = String.Empty
                strSQL = "SELECT FirstName, LastName, Email FROM tbl_Users WHERE UserID IN (" & String.Join(",", lstUserIDs) & ") AND UserID <> " & oUserDetails.UserID

                Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(oGlobalSettings.ConnectionString)
                Dim ds As New DataSet
                ds = db.ExecuteDataSet(CommandType.Text, strSQL)

                gvUserList.DataSource = ds.Tables(0).DefaultView
                gvUserList.DataBind()

            End If

        End If

    End Sub

    ''' <summary>
    ''' For each data row, double-clicking calls initiateChatSysUser with the JavaScript-encoded
    ''' name and email and the current user's ID; the visible label is HTML-encoded.
    ''' </summary>
    Public Sub BindActiveUsers(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvUserList.RowDataBound
        If objArgs.Row.RowType = DataControlRowType.DataRow _
               Or objArgs.Row.RowType = DataControlRowType.Separator Then

            Dim objRowView As DataRowView = CType(objArgs.Row.DataItem, DataRowView)
            objArgs.Row.Attributes("style") = "cursor:default;"
            objArgs.Row.Attributes("ondblclick") = "initiateChatSysUser('" & HttpUtility.JavaScriptStringEncode(objRowView("FirstName").ToString) & "', '" & HttpUtility.JavaScriptStringEncode(objRowView("LastName").ToString) & "', '" & HttpUtility.JavaScriptStringEncode(objRowView("Email").ToString) & "', " & intReqUserID.ToString & ");"

            CType(objArgs.Row.FindControl("lblFullName"), Label).Text = HttpUtility.HtmlEncode(CStr(objRowView("FirstName")) & " " & CStr(objRowView("LastName")))

        End If
    End Sub

    ''' <summary>
    ''' Page_Load runs before this tick handler and may already have loaded the rooms. When
    ''' hdnActiveList is "2", CmdOpenUserList is registered to run on the client after the partial
    ''' postback.
    ''' </summary>
    Public Sub RefreshChatRoom(sender As Object, e As System.EventArgs) Handles Timer1.Tick

        CheckForActiveChatRooms()

        If hdnActiveList.Value = "2" Then

            Dim sbScript As New StringBuilder
            sbScript.Append("<script type=""text/javascript"" language=""javascript"">")
            sbScript.Append("CmdOpenUserList();")
            sbScript.Append("</script>")

            ScriptManager.RegisterStartupScript(Me.Page, Me.GetType, "JSSCRIPT", sbScript.ToString, False)

        End If

    End Sub

    ''' <summary>
    ''' Needs a non-empty email, because the rooms are requested by URL-encoded email with a
    ''' 60-second timeout; an empty email only shows a message.
    ''' </summary>
    Public Sub CheckForActiveChatRooms()

        If oUserDetails.Email <> "" Then

            Dim oWebRequestResponse As HttpWebRequest = HttpWebRequest.Create(New Uri(ConfigurationManager.AppSettings("versaChatWebAPI") & "GetCurrentChatRooms/" & HttpUtility.UrlEncode(oUserDetails.Email) & "/"))

            oWebRequestResponse.Method = "GET"
            oWebRequestResponse.ContentType = "text/xml"
            oWebRequestResponse.Timeout = 60000

            Dim strResponse As String = String.Empty
            Dim oStreamReader As StreamReader

            Using objWResp As HttpWebResponse = oWebRequestResponse.GetResponse
                oStreamReader = New StreamReader(objWResp.GetResponseStream)

                strResponse = oStreamReader.ReadToEnd

            End Using

            If Not IsNothing(oStreamReader) Then

                ' DataSet.ReadXml infers table names from element names. Renaming every room
                ' element (case-insensitive) to "Table" puts all rooms into one table, one row per
                ' room.
                strResponse = Replace(strResponse, "versaChatRoomData.ChatRoomDetails", "Table", 1, -1, CompareMethod.Text)

                Dim objXMLDoc As New XmlDocument
                objXMLDoc.LoadXml(strResponse)
                ' Only the inner XML of the first versaChatRoom element is kept, under a fresh
                ' root; when that root has no room children, ReadXml infers no tables and the
                ' no-chats message is shown.
                strResponse = "<versaChatRoom>" & objXMLDoc.GetElementsByTagName("versaChatRoom")(0).InnerXml & "</versaChatRoom>"
                objXMLDoc = Nothing

                Dim XMLDS As New DataSet
                XMLDS.ReadXml(New StringReader(strResponse))

                If XMLDS.Tables.Count = 0 Then

                    lblChatListMessage.Visible = True
                    lblChatListMessage.Text = "<br />&nbsp;&nbsp;There are currently no active chats<br />"

                Else
                    If IsNumeric(hdnMaxRooms.Value) Then
                        Dim intMaxRooms As Integer = hdnMaxRooms.Value
                    End If
                    ' Records the number of rooms bound; for example, three rooms store "3".
                    hdnMaxRooms.Value = XMLDS.Tables(0).Rows.Count
                    lblChatListMessage.Visible = False
                    lblChatListMessage.Text = ""
                    gvChatRooms.DataSource = XMLDS.Tables(0).DefaultView
                    gvChatRooms.DataBind()

                End If

                XMLDS.Dispose()
            Else
                lblChatListMessage.Visible = True
                lblChatListMessage.Text = "<br />&nbsp;&nbsp;There are currently no active chats<br />"
            End If

            oStreamReader.Dispose()

        Else
            lblChatListMessage.Visible = True
            lblChatListMessage.Text = "<br />&nbsp;&nbsp;System user has invalid email address.<br />"

        End If

    End Sub

    ''' <summary>
    ''' Decrypts every displayed column with versaChatEncryption and chooses the row's actions by
    ''' comparing emails case-insensitively. Rooms this user created get terminate only; rooms
    ''' waiting on this user get a go-to action and hdnDrawRoom "1"; all other rooms get join,
    ''' private join and terminate. DateCreated must convert to DateTime.
    ''' </summary>
    Public Sub CheckChatRooms(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvChatRooms.RowDataBound

        If objArgs.Row.RowType = DataControlRowType.DataRow _
               Or objArgs.Row.RowType = DataControlRowType.Separator Then

            objArgs.Row.Attributes("onmouseover") = "versaChat.OnChatRoomOver(this);"
            objArgs.Row.Attributes("onmouseout") = "versaChat.OnChatRoomOut(this);"

            Dim oEncrypt As New versaChatEncryption

            Dim objRowView As DataRowView = CType(objArgs.Row.DataItem, DataRowView)

            Dim strDateCreated As String = String.Empty
            Dim dtDateAdded As DateTime = CType(objRowView("DateCreated"), DateTime)
            Dim objLabel As Label = CType(objArgs.Row.FindControl("lblDateCreated"), Label)
            strDateCreated = oDateFormatTools.DisplayFormat(dtDateAdded, True)
            objLabel.Text = strDateCreated

            Dim strFullName As String = String.Empty

            Dim strIPAddress As String = Trim(oEncrypt.DecryptString(objRowView("ClientAddress")))
            Dim strCountry As String = Trim(oEncrypt.DecryptString(objRowView("ClientCountry")))
            Dim strFirstName As String = Trim(oEncrypt.DecryptString(objRowView("FirstName")))
            Dim strLastName As String = Trim(oEncrypt.DecryptString(objRowView("LastName")))
            Dim strEmailAddress As String = Trim(oEncrypt.DecryptString(objRowView("EmailAddress")))
            Dim strChatRoomCode As String = Trim(oEncrypt.DecryptString(objRowView("SessionCode")))
            Dim strChatSessionID As String = Trim(oEncrypt.DecryptString(objRowView("SessionID")))

            Dim strSystemUserEmail As String = String.Empty
            Dim strChatStatus As String = String.Empty

            Dim lblName As Label = CType(objArgs.Row.FindControl("lblName"), Label)

            strFullName = strFirstName & " " & strLastName
            lblName.Text = HttpUtility.HtmlEncode(strFullName)

            Dim objHidden As HtmlControls.HtmlInputHidden
            objHidden = CType(objArgs.Row.FindControl("hdnFirstName"), HtmlControls.HtmlInputHidden)
            objHidden.Value = strFirstName
            objHidden = CType(objArgs.Row.FindControl("hdnLastName"), HtmlControls.HtmlInputHidden)
            objHidden.Value = strLastName


            ' DBNull here leaves an empty string. Because CheckForActiveChatRooms only binds rooms
            ' when the user's email is non-empty, an empty SystemUserEmail never matches it and
            ' such rows fall to the last branch.
            If Not IsDBNull(objRowView("SystemUserEmail")) Then
                strSystemUserEmail = Trim(oEncrypt.DecryptString(objRowView("SystemUserEmail")))
            End If

            If Not IsDBNull(objRowView("ChatStatus")) Then
                strChatStatus = Trim(oEncrypt.DecryptString(objRowView("ChatStatus")))
            End If

            ' System user
            If String.Compare(oUserDetails.Email, strEmailAddress, True) = 0 Then
                objHidden = CType(objArgs.Row.FindControl("hdnDrawRoom"), HtmlControls.HtmlInputHidden)
                objHidden.Value = "0"
                Dim oTerminate As Image = CType(objArgs.Row.FindControl("imgTerminate"), Image)
                oTerminate.Attributes.Add("onclick", "versaChat.TerminateRoom('" & strChatSessionID & "');")
                oTerminate.Visible = True

                objArgs.Row.Attributes("ondblclick") = "versaChat.JoinActiveRoom('', false);"
                objArgs.Row.Attributes("title") = "double click to start chat"
            Else
                ' Waiting for system user
                If String.Compare(strSystemUserEmail, oUserDetails.Email, True) = 0 Then
                    objHidden = CType(objArgs.Row.FindControl("hdnDrawRoom"), HtmlControls.HtmlInputHidden)
                    objHidden.Value = "1"
                    objArgs.Row.Attributes("ondblclick") = "versaChat.GotoChatRoom('" & strChatSessionID & "');"
                    objArgs.Row.Attributes("title") = "double click goto chat room"
                Else
                    ' Potential system user 
                    objHidden = CType(objArgs.Row.FindControl("hdnDrawRoom"), HtmlControls.HtmlInputHidden)
                    objHidden.Value = "0"
                    Dim oJoinPrivately As Image = CType(objArgs.Row.FindControl("imgJoinPrivately"), Image)
                    oJoinPrivately.Attributes.Add("onclick", "versaChat.JoinActiveRoom('" & strChatRoomCode & "', true);")
                    oJoinPrivately.Visible = True

                    Dim oTerminate As Image = CType(objArgs.Row.FindControl("imgTerminate"), Image)
                    oTerminate.Attributes.Add("onclick", "versaChat.TerminateRoom('" & strChatSessionID & "');")
                    oTerminate.Visible = True

                    objArgs.Row.Attributes("ondblclick") = "versaChat.JoinActiveRoom('" & strChatRoomCode & "', false);"
                    objArgs.Row.Attributes("title") = "double click to start chat"
                End If

            End If

            objHidden = CType(objArgs.Row.FindControl("hdnChatStatus"), HtmlControls.HtmlInputHidden)

            If Not String.IsNullOrEmpty(strChatStatus) Then
                objHidden.Value = strChatStatus
            Else
                objHidden.Value = ""
            End If

            Dim oChatStatusDiv As HtmlControls.HtmlGenericControl = CType(objArgs.Row.FindControl("divChatStatus"), HtmlControls.HtmlGenericControl)

            ' Matches "New" anywhere in the status, ignoring case, for example "new request".
            ' ScriptManager ignores a repeat key for the same type, so several new rows register
            ' the alert only once.
            If InStr(strChatStatus, "New", CompareMethod.Text) > 0 Then
                oChatStatusDiv.Attributes("class") = "newChat"
                objLabel.Attributes("class") = "newChatText"
                lblName.Attributes("class") = "newChatText"
                ScriptManager.RegisterStartupScript(Me.UpdatePanel1, UpdatePanel1.GetType, "Alert", "versaChat.AlertChatRoom(0);", True)
            Else
                ' DateDiff with Day counts calendar-date boundaries, not elapsed hours. A room
                ' created at 23:50 yesterday and viewed at 00:10 gives 1, so it is styled old; one
                ' created at 00:01 and viewed at 23:59 the same day gives 0, so it is styled
                ' active.
                If DateDiff(DateInterval.Day, dtDateAdded, Now) > 0 Then
                    oChatStatusDiv.Attributes("class") = "oldChat"
                    objLabel.Attributes("class") = "oldChatText"
                    lblName.Attributes("class") = "oldChatText"
                Else
                    oChatStatusDiv.Attributes("class") = "activeChat"
                    objLabel.Attributes("class") = "activeChatText"
                    lblName.Attributes("class") = "activeChatText"
                End If
            End If

            ' Decrypted values are written into hidden inputs so client script can read each
            ' room's identifiers and visitor details.
            objHidden = CType(objArgs.Row.FindControl("hdnSessionID"), HtmlControls.HtmlInputHidden)
            objHidden.Value = strChatSessionID

            objHidden = CType(objArgs.Row.FindControl("hdnSessionCode"), HtmlControls.HtmlInputHidden)
            objHidden.Value = strChatRoomCode

            objHidden = CType(objArgs.Row.FindControl("hdnEmail"), HtmlControls.HtmlInputHidden)
            objHidden.Value = strEmailAddress

            objHidden = CType(objArgs.Row.FindControl("hdnIPAddress"), HtmlControls.HtmlInputHidden)
            objHidden.Value = strIPAddress

            objHidden = CType(objArgs.Row.FindControl("hdnClientCountry"), HtmlControls.HtmlInputHidden)
            objHidden.Value = strCountry

        End If


    End Sub

End Class
