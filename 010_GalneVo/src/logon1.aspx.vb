' Signs a client in and stores a ClientDetails object in Session("SYSTEM_USER") before
' redirecting. Page_Load reads the configuration flags. On a first request it either validates the
' Windows identity through CheckUser or prepares the native form. On a postback it either mails a
' password reminder or runs CheckFormsBasedLogon. CheckUser, PasswordReminder and GetAliasEmail
' run SQL text taken from appSettings, with [USERNAME] or [EMAIL] filled in; database errors are
' reported through lblLabel2, which Page_Load reads afterwards to decide whether to redirect.
Imports AlreRen.belroLor.Library
Imports System.Web
Imports System.Web.Security

Public Class Logon1
    Inherits System.Web.UI.Page

    Protected WithEvents pgBody As System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnPassword As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnReminder As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents ltPageTitle As System.Web.UI.WebControls.Literal
    Protected WithEvents txtUsername As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblLabel1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblLabel2 As System.Web.UI.WebControls.Label
    Protected WithEvents trReminderLink As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents txtEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnLogon As System.Web.UI.WebControls.Button

    ''' <summary>
    ''' These are read each time the page object is constructed, so a missing "DSN" connection
    ''' string fails the request before Page_Load runs.
    ''' </summary>
    Dim strConnect As String = System.Configuration.ConfigurationManager.ConnectionStrings("DSN").ConnectionString
    Dim strAppTitle As String = System.Configuration.ConfigurationManager.AppSettings("AppTitle")
    Dim strClientDomain As String = System.Configuration.ConfigurationManager.AppSettings("ClientDomain")

    ''' <summary>
    ''' Filled by both logon paths and placed in session only after the user passes CheckUser;
    ''' Page_Load sets its ConnectionString first.
    ''' </summary>
    Public oClientDetails As New ClientDetails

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

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' strategy as follows.  Determine whether to display the logon form or not
        ' for version 3.0 the below will contain some sort of mode selector i.e. 0 = 2.0 mode.
        Dim strLoggedName As String = String.Empty
        ' Mode 0 is the only mode that reads the Windows identity; any other value leaves
        ' strLoggedName empty, so the logon form is shown instead.
        Dim intClientValidationMode As Integer = 0
        Dim blnIsVelveRexEnabled As Boolean = False
        Dim blnIsPasswordReminder As Boolean = False
        ' Passed ByRef to CheckUser, which resets it to True before reading the user row.
        Dim blnClientCanManageProfile As Boolean = True  ' Default value in the event the user row does not have the column value set
        Dim strReqURL As String = String.Empty
        Dim strUsername As String = ""
        Dim strPassword As String = ""
        Dim strEmail As String = ""


        ' Init the objClientDetails object
        oClientDetails.ConnectionString = strConnect

        ' Determine the ClientValidationMode
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("ClientValidationMode")) = True Then
            ' A missing or non-numeric setting falls to mode 0, because IsNumeric(Nothing) is
            ' False.
            intClientValidationMode = CInt(System.Configuration.ConfigurationManager.AppSettings("ClientValidationMode"))
        Else
            intClientValidationMode = 0
        End If

        ' Determine the VelveRexEnabled mode
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("ClientValidationVelveRex")) = True Then
            ' Only a numeric value equal to 1 turns on decryption of stored passwords; any other
            ' number leaves it off.
            If CInt(System.Configuration.ConfigurationManager.AppSettings("ClientValidationVelveRex")) = 1 Then
                blnIsVelveRexEnabled = True
            End If
        End If

        Select Case intClientValidationMode
            Case 0 ' Windows integrated security

                ' Determine the current logged on user
                strLoggedName = User.Identity.Name

                If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("RemoveDomainFromUsername")) = True Then
                    If CInt(System.Configuration.ConfigurationManager.AppSettings("RemoveDomainFromUsername")) = 1 Then
                        strLoggedName = Mid(strLoggedName, InStr(strLoggedName, "\") + 1, Len(strLoggedName) - InStr(strLoggedName, "\"))
                    End If
                End If
        End Select


        ' Check for ReqURL
        strReqURL = Request.QueryString("ReqURL")
        If strReqURL = "" Then
            ' A missing parameter is Nothing, which VB compares equal to "", so this branch also
            ' turns Nothing into an empty string for the later checks.
            strReqURL = ""
        Else
            ' The decoded value is what IsLocalUrl later tests, so the check and the redirect see
            ' the same string.
            strReqURL = Server.UrlDecode(strReqURL)
        End If

        ' See if any logonform overrides required
        If System.Configuration.ConfigurationManager.AppSettings("ClientReminderQuery").Trim = "" Then
            ' The reminder row is shown only when a reminder query is configured. The key must
            ' exist even if it is blank, because Trim on a missing setting throws.
            trReminderLink.Visible = False
        Else
            trReminderLink.Visible = True
        End If

        ' Write out the Page Title
        ltPageTitle.Text = strAppTitle

        ' Now determine what to do
        If IsPostBack = False Then
            lblLabel1.Text = ""
            ' This is non-empty only in mode 0 with an authenticated Windows user; an anonymous
            ' request gets an empty name and falls through to the form.
            If strLoggedName <> "" Then
                ' Was called from NT integrated Security
                ' Find the email address for the user.  
                strEmail = CheckUser(intClientValidationMode, strLoggedName, "", blnIsVelveRexEnabled, blnClientCanManageProfile, strClientDomain)
                ' CheckUser writes lblLabel2 only when it catches an exception, so a non-empty
                ' label leaves the error on screen and no redirect happens.
                If lblLabel2.Text = "" Then ' no errors in checkuser
                    ' An empty address means there is no user row, the row has no email, or the
                    ' email's domain differs from ClientDomain.
                    If strEmail <> "" Then
                        ' USER IS VALID - redirect back to the calling page

                        oClientDetails.Username = strLoggedName
                        oClientDetails.Email = strEmail
                        oClientDetails.CanManageProfile = blnClientCanManageProfile

                        ' A failed or unconfigured alias lookup yields "" and does not block the
                        ' logon.
                        oClientDetails.AliasEmail = GetAliasEmail(strLoggedName)

                        Session("SYSTEM_USER") = oClientDetails

                        ' Only a relative URL that passes IsLocalUrl is followed; anything else,
                        ' including an empty ReqURL, goes to main.aspx.
                        If strReqURL <> "" AndAlso IsLocalUrl(strReqURL) Then
                            Response.Redirect(strReqURL)
                        Else
                            Response.Redirect("main.aspx")
                        End If
                    Else
                        ' A Windows user who is known to the server but rejected by CheckUser is
                        ' sent to the denied page rather than shown the form.
                        Response.Redirect("denied.aspx")
                    End If
                End If
            Else
                ' Was called from a native login page
                ' Check to see if it has come with query string parameters
                strUsername = Request.QueryString("username")
                ' Query-string credentials go into the hidden field, which CheckFormsBasedLogon
                ' reads in preference to txtPassword on the postback.
                strPassword = Request.QueryString("password")

                txtUsername.Text = strUsername
                hdnPassword.Value = strPassword
                txtPassword.Attributes.Add("onkeypress", "return Check_Keys();")

                ' When both values are supplied, the body onload calls the page script cmdSubmit;
                ' otherwise it calls initialise.
                If strUsername <> "" And strPassword <> "" Then
                    pgBody.Attributes.Add("onload", "window.focus();cmdSubmit();")
                Else
                    pgBody.Attributes.Add("onload", "initialise();")
                End If
            End If
        Else

            ' The IsNumeric guard makes an empty or non-numeric hidden value count as an ordinary
            ' logon attempt.
            If IsNumeric(hdnReminder.Value) = True Then
                If CInt(hdnReminder.Value) = 1 Then
                    blnIsPasswordReminder = True
                End If
            End If

            If blnIsPasswordReminder = True Then
                ' Send the password relminder email
                lblLabel1.Text = ""
                ' Both labels are cleared so that only the reminder's outcome is displayed.
                lblLabel2.Text = ""
                PasswordReminder(blnIsVelveRexEnabled)
            Else
                CheckFormsBasedLogon(blnIsVelveRexEnabled)
                pgBody.Attributes.Add("onload", "window.focus();")
            End If

        End If

        ' Reset the hdnReminder control to ensure that a further Postback does not send another reminder
        hdnReminder.Value = "0"

        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Looks up a username by the address in txtEmail, fetches that user's password with the same
    ''' ClientValidationQuery that CheckUser uses, decrypts it when VelveRex is enabled, and mails
    ''' it using an XML template. intReturnCode decides the outcome: 0 sends, -1000 means no user
    ''' matched the email, and -999 means an exception whose text is already in lblLabel2.
    ''' </summary>
    Private Sub PasswordReminder(blnVelveRexEnabled As Boolean)
        Dim strEmailAddress As String = txtEmail.Text
        Dim strUsername As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim intI As Integer = 0
        Dim intcounter As Integer = 0
        Dim strSQL As String = String.Empty
        ' This local variable shadows the page field and reads ClientValidationDSN, not DSN.
        Dim strConnect As String = String.Empty
        Dim intMode As Integer = 0
        Dim intReturnCode As Integer = 0


        Try

            strConnect = System.Configuration.ConfigurationManager.ConnectionStrings("ClientValidationDSN").ConnectionString

            strSQL = System.Configuration.ConfigurationManager.AppSettings("ClientReminderQuery")
            strSQL = Replace(strSQL, "[EMAIL]", Replace(strEmailAddress, "'", "''"))

            ' Get a DataReader
            Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim dr As System.Data.SqlClient.SqlDataReader = CType(db.ExecuteReader(Data.CommandType.Text, strSQL), System.Data.SqlClient.SqlDataReader)

            ' Only the first row is used. The query must return a Username column, or reading it
            ' throws and the catch sets -999.
            If dr.Read Then

                If IsDBNull(dr("Username")) = False Then
                    strUsername = dr("Username")
                Else
                    strUsername = ""
                End If

            End If
            ' No row, or a null Username, gives -1000, and the password query is then skipped.
            If strUsername = "" Then
                intReturnCode = -1000
            End If

            dr.Close()

            If strUsername <> "" Then
                ' Get the password
                strSQL = System.Configuration.ConfigurationManager.AppSettings("ClientValidationQuery")
                strSQL = Replace(strSQL, "[USERNAME]", Replace(strUsername, "'", "''"))

                dr = CType(db.ExecuteReader(Data.CommandType.Text, strSQL), System.Data.SqlClient.SqlDataReader)

                If dr.Read Then

                    If IsDBNull(dr("Password")) = False Then
                        strPassword = dr("Password")
                    Else
                        strPassword = ""
                    End If

                End If

                dr.Close()

            End If

            dr = Nothing
            db = Nothing

            ' Now check to see if VelveRexencrypted or not
            If strPassword <> "" Then
                If blnVelveRexEnabled = True Then
                    Dim objCRM As New CRMutils1
                    strPassword = objCRM.DecryptString(strPassword)
                    objCRM = Nothing
                End If
            End If

        Catch exError As Exception
            ' Error.  Either the username was not found or the connection string was invalid.
            intReturnCode = -999
            ' Setting -999 skips the send block and keeps this message, because the final check
            ' only handles codes of -1000 or lower.
            lblLabel2.Text = "Error Accessing Database.<br />" & exError.Message & "<br />" & exError.Source


        End Try

        ' if all ok send the email
        If intReturnCode = 0 Then

            ' added v4.3.1 strategy for email and text content placeholders
            Dim strEmailFrom As String
            Dim strEmailTo As String
            Dim strEmailCc As String
            Dim strEmailBcc As String
            Dim strEmailSubject As String
            Dim strEmailBody As String
            Dim strEmailXMLSrc As String
            Dim strMailServer As String
            Dim blnIsHTML As Boolean

            Try
                strEmailXMLSrc = System.Configuration.ConfigurationManager.AppSettings("PasswordReminderEmailXmlSrc")

                ' strategy for email and text content placeholders
                strEmailFrom = String.Empty
                strEmailTo = String.Empty
                strEmailCc = String.Empty
                strEmailBcc = String.Empty
                strEmailSubject = String.Empty
                strEmailBody = String.Empty
                blnIsHTML = False

                ' see if we use XML source for email content
                If strEmailXMLSrc <> "" Then

                    ' With no template path configured, nothing is sent and lblLabel2 stays blank,
                    ' even though the code is still 0.
                    Dim xmlEmailContent As New Xml.XmlDocument

                    ' Each tag read below must be present, because Item(0) on an absent tag
                    ' returns Nothing and InnerText then throws into the catch.
                    xmlEmailContent.Load(Server.MapPath(strEmailXMLSrc))
                    strEmailFrom = xmlEmailContent.GetElementsByTagName("EmailFrom").Item(0).InnerText
                    strEmailTo = xmlEmailContent.GetElementsByTagName("EmailTo").Item(0).InnerText
                    ' Replace placeholders in strEmailTo
                    strEmailTo = Replace(strEmailTo, "[EMAIL]", strEmailAddress, 1, -1, CompareMethod.Text)

                    strEmailCc = xmlEmailContent.GetElementsByTagName("EmailCc").Item(0).InnerText
                    strEmailBcc = xmlEmailContent.GetElementsByTagName("EmailBcc").Item(0).InnerText
                    strEmailSubject = xmlEmailContent.GetElementsByTagName("EmailSubject").Item(0).InnerText

                    strEmailBody = xmlEmailContent.GetElementsByTagName("EmailBody").Item(0).InnerText
                    ' Replace placeholders in strEmailBody
                    strEmailBody = Replace(strEmailBody, "[USERNAME]", strUsername, 1, -1, CompareMethod.Text)
                    ' [PASSWORD] receives the value after any VelveRex decryption.
                    strEmailBody = Replace(strEmailBody, "[PASSWORD]", strPassword, 1, -1, CompareMethod.Text)

                    ' The check ignores case and surrounding spaces, so " html " selects HTML; any
                    ' other value sends plain text.
                    If xmlEmailContent.GetElementsByTagName("EmailFormat").Item(0).InnerText.Trim.ToUpper = "HTML" Then
                        blnIsHTML = True
                    End If
                    xmlEmailContent = Nothing

                    strMailServer = System.Configuration.ConfigurationManager.AppSettings("MailServer")
                    ' Port 25 is used when SMTPPort is missing or non-numeric.
                    Dim intSMTPPort As Integer = 25
                    If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("SMTPPort")) = True Then
                        intSMTPPort = CInt(System.Configuration.ConfigurationManager.AppSettings("SMTPPort"))
                    Else
                        intSMTPPort = 25
                    End If

                    Dim oMsg As New System.Net.Mail.MailMessage()
                    ' MailAddress throws on an empty or malformed From address, which ends in the
                    ' catch with -999.
                    Dim oAddress As New System.Net.Mail.MailAddress(strEmailFrom)

                    Dim strRecipients(0) As String
                    strRecipients = Split(strEmailTo, ";")
                    intcounter = UBound(strRecipients)
                    For intI = 0 To intcounter
                        oMsg.To.Add(strRecipients(intI))
                    Next

                    ' Cc and Bcc are optional, and a blank value adds no recipients.
                    If strEmailCc <> "" Then
                        strRecipients = Split(strEmailCc, ";")
                        intcounter = UBound(strRecipients)
                        For intI = 0 To intcounter
                            oMsg.CC.Add(strRecipients(intI))
                        Next
                    End If

                    If strEmailBcc <> "" Then
                        strRecipients = Split(strEmailBcc, ";")
                        intcounter = UBound(strRecipients)
                        For intI = 0 To intcounter
                            oMsg.Bcc.Add(strRecipients(intI))
                        Next
                    End If

                    ' Introduced from strategy for custom email headers
                    oMsg.From = oAddress
                    ' Added to set Return Path
                    oMsg.Sender = oAddress
                    ' From, Sender and ReplyTo all use the template's EmailFrom address.
                    oMsg.ReplyTo = oAddress
                    oMsg.IsBodyHtml = blnIsHTML
                    oMsg.Subject = strEmailSubject
                    oMsg.Body = strEmailBody

                    ' Using disposes the client after Send returns or throws.
                    Using oSMTP As New System.Net.Mail.SmtpClient
                        oSMTP.Host = strMailServer
                        oSMTP.Port = intSMTPPort
                        oSMTP.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.Network
                        oSMTP.Send(oMsg)
                    End Using

                    oMsg = Nothing

                    ' The confirmation is set only after Send returned without an exception.
                    lblLabel2.Text = "Password reminder has been sent."

                End If


            Catch exError2 As Exception

                ' -999 lies above -1000, so the final check leaves this exception text in place.
                intReturnCode = -999
                lblLabel2.Text = exError2.Message & "<br />" & exError2.Source

            End Try
        End If

        ' Only the "no matching email" case gets its own message here; other codes keep whatever
        ' lblLabel2 already holds.
        If intReturnCode <= -1000 Then
            Select Case intReturnCode
                Case -1000
                    lblLabel2.Text = "Invalid email address"
                Case Else

            End Select
        End If


    End Sub

    Private Function IsLocalUrl(ByVal strUrl As String) As Boolean
        Dim uriResult As Uri = Nothing
        If String.IsNullOrEmpty(strUrl) Then Return False
        For Each chr As Char In strUrl
            If Char.IsControl(chr) Then Return False
        Next
        If strUrl.Trim() <> strUrl Then Return False
        ' Backslashes are converted first, so "\\host" and "/\host" are refused along with
        ' "//host".
        If strUrl.Replace("\", "/").StartsWith("//") Then Return False
        Return Uri.TryCreate(strUrl, UriKind.Relative, uriResult)
    End Function

    ''' <summary>
    ''' Returns the AliasEmail column of the first row from ClientAliasEmailQuery, with the
    ''' quote-doubled username substituted. A blank query, no row, a null value or any exception
    ''' gives "".
    ''' </summary>
    Private Function GetAliasEmail(ByVal strUsername As String) As String
        Dim strSQL As String = String.Empty
        Dim strConnect As String = String.Empty
        Dim strAliasEmail As String = String.Empty

        Try
            strConnect = System.Configuration.ConfigurationManager.ConnectionStrings("ClientValidationDSN").ConnectionString

            strSQL = System.Configuration.ConfigurationManager.AppSettings("ClientAliasEmailQuery")
            strSQL = Replace(strSQL, "[USERNAME]", Replace(strUsername, "'", "''"))
            ' Trimming makes a query setting that is only whitespace count as blank, so no query
            ' runs.
            strSQL = strSQL.Trim

            ' Get a DataReader
            Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            Dim dr As System.Data.SqlClient.SqlDataReader
            If strSQL <> "" Then

                dr = CType(db.ExecuteReader(Data.CommandType.Text, strSQL), System.Data.SqlClient.SqlDataReader)

                If dr.Read Then

                    If IsDBNull(dr("AliasEmail")) = False Then
                        strAliasEmail = dr("AliasEmail")
                    Else
                        strAliasEmail = ""
                    End If

                End If

                dr.Close()


            End If

            dr = Nothing
            db = Nothing

        Catch exError As Exception
            strAliasEmail = ""
        End Try

        Return strAliasEmail

    End Function

    ''' <summary>
    ''' Returns the user's email only when the row exists, the password matches in mode 1, and, if
    ''' strClientDomain is set, the email's domain equals it ignoring case; otherwise it returns "".
    ''' It also sets blnClientCanManageProfile from the row. Mode 0 does no password check, so
    ''' Windows logons depend only on the row and the domain.
    ''' </summary>
    Private Function CheckUser(ByVal intMode As Integer, ByVal strUsername As String, ByVal strPassword As String, ByVal blnVelveRexEnabled As Boolean, ByRef blnClientCanManageProfile As Boolean, ByVal strClientDomain As String) As String
        Dim strEmailAddress As String = String.Empty
        Dim strPasswordValue As String = String.Empty
        Dim strClientProfileDomain As String = String.Empty
        Dim intIndex As Integer = 0
        Dim dr As System.Data.SqlClient.SqlDataReader = Nothing
        Dim strSQL As String = String.Empty
        Dim strConnect As String = String.Empty
        Dim intReturnCode As Integer = 0

        ' The flag is reset so that it stays True when there is no row, the column is null, or the
        ' column is missing.
        blnClientCanManageProfile = True ' Default setting    

        Try

            strConnect = System.Configuration.ConfigurationManager.ConnectionStrings("ClientValidationDSN").ConnectionString

            strSQL = System.Configuration.ConfigurationManager.AppSettings("ClientValidationQuery")
            strSQL = Replace(strSQL, "[USERNAME]", Replace(strUsername, "'", "''"))

            ' Get a DataReader
            Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            dr = CType(db.ExecuteReader(Data.CommandType.Text, strSQL), System.Data.SqlClient.SqlDataReader)

            If dr.Read Then

                ' The Password column is read only in mode 1, so in mode 0 it is never accessed.
                If intMode = 1 Then
                    ' Get the password so that we can validate later.
                    If IsDBNull(dr("Password")) = False Then
                        strPasswordValue = dr("Password")
                    Else
                        strPasswordValue = ""
                    End If
                End If

                If IsDBNull(dr("Email")) = False Then
                    strEmailAddress = dr("Email")
                Else
                    strEmailAddress = ""
                End If

                ' The inner Try lets queries without a CanManageProfile column still work: reading
                ' the missing column throws, the exception is ignored, and the default True is
                ' kept.
                Try
                    If IsDBNull(dr("CanManageProfile")) = False Then
                        blnClientCanManageProfile = dr("CanManageProfile")
                    End If

                Catch exerror As Exception

                End Try


            End If

            ' The decrypted stored value is compared to the submitted password with an exact,
            ' case-sensitive string comparison.
            If intMode = 1 Then
                ' Now check to see if VelveRexencrypted or not
                If blnVelveRexEnabled = True Then
                    Dim objVelveRex As New utils1
                    strPasswordValue = objVelveRex.DecryptString(strPasswordValue)
                    objVelveRex = Nothing
                End If

                ' A blank submitted password is always rejected, even when the stored password is
                ' also blank.
                If strPassword.Trim <> "" Then
                    If strPasswordValue <> strPassword Then
                        strEmailAddress = ""
                    End If
                Else
                    ' interpret as a form of error if the password submitted in the credentials is blank
                    strEmailAddress = ""
                End If

            End If

            dr.Close()

            dr = Nothing
            db = Nothing

            ' The domain check runs only when an email remains and ClientDomain is configured; a
            ' missing setting is Nothing, which compares equal to "".
            If strEmailAddress <> "" And strClientDomain <> "" Then
                If strEmailAddress <> "" Then
                    intIndex = InStrRev(strEmailAddress, "@", -1, vbTextCompare)
                    ' An address that ends in "@", or has no "@", leaves the domain empty, and it
                    ' is then rejected below.
                    If intIndex > 0 And strEmailAddress.Length <> intIndex Then
                        strClientProfileDomain = Mid(strEmailAddress, intIndex + 1, strEmailAddress.Length - intIndex + 1)
                    End If
                End If

                If strClientProfileDomain = "" Then
                    strEmailAddress = ""
                Else
                    ' Comparison is done in upper case, so "Corp.com" matches a ClientDomain of
                    ' "corp.com".
                    If strClientDomain.ToUpper <> strClientProfileDomain.ToUpper Then
                        strEmailAddress = ""
                    End If
                End If


            End If


        Catch exError As Exception

            ' Error.  Either the username was not found or the connection string was invalid.
            strEmailAddress = ""
            ' In the Windows path this label stops the redirect in Page_Load. In the forms path it
            ' appears alongside the generic message in lblLabel1.
            lblLabel2.Text = "Error Accessing Database.<br />" & exError.Message & "<br />" & exError.Source


        Finally
            ' This closes the reader when an exception left it open; on the normal path it is
            ' already closed.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
        End Try

        Return strEmailAddress
    End Function

    ''' <summary>
    ''' Always validates the posted credentials in mode 1 through CheckUser, whatever
    ''' ClientValidationMode is configured. On success it stores the session object and calls
    ''' FormsAuthentication.RedirectFromLoginPage with a non-persistent cookie; otherwise it shows
    ''' one message in lblLabel1.
    ''' </summary>
    Sub CheckFormsBasedLogon(ByVal blnVelveRexEnabled As Boolean)

        Dim blnClientCanManageProfile As Boolean = True
        Dim strConnect As String = System.Configuration.ConfigurationManager.ConnectionStrings("DSN").ConnectionString
        Dim strUser As String = String.Empty
        Dim strPasswordValue As String = String.Empty
        Dim strEmail As String = String.Empty
        Dim strErrorMsg As String = "Invalid credentials, please re-enter."
        Dim intMode As Integer = 0
        Dim intReturnCode As Integer = 0
        Dim blnRedirectToMenu As Boolean = False

        strUser = txtUsername.Text
        ' The hidden field, filled from the query string on the first request, takes precedence
        ' over the typed password.
        If hdnPassword.Value <> "" Then
            strPasswordValue = hdnPassword.Value
        Else
            strPasswordValue = txtPassword.Text
        End If

        ' Get user details
        strEmail = CheckUser(1, strUser, strPasswordValue, blnVelveRexEnabled, blnClientCanManageProfile, strClientDomain)

        If strEmail <> "" Then
            blnRedirectToMenu = True
        End If


        If blnRedirectToMenu = True Then
            ' USER IS VALID - redirect back to the menu
            oClientDetails.Username = strUser
            oClientDetails.Email = strEmail
            oClientDetails.AliasEmail = GetAliasEmail(strUser)
            oClientDetails.CanManageProfile = blnClientCanManageProfile

            Session("SYSTEM_USER") = oClientDetails

        End If
        If blnRedirectToMenu = True Then
            ' This issues the forms ticket for the typed username and redirects to the ReturnUrl
            ' or the configured default page.
            FormsAuthentication.RedirectFromLoginPage(txtUsername.Text, False)
        Else
            ' The same message covers an unknown user, a wrong or blank password, a domain
            ' mismatch and a database error.
            lblLabel1.Text = strErrorMsg

        End If

    End Sub
End Class
