' Shows a compose form for emailing the configured mailbox, either to log a new item or to reply
' to an existing call, then sends the posted form over SMTP. Page_Load requires a signed-in user
' from the session and reads the optional mail settings. On first load it lets the user in only if
' their primary or alias address matches the call's email, or its requester email when
' AllowSecondaryRequestor is 1, and then fills the form and hidden fields. On postback it calls
' Update_Click, which rebuilds the message from the posted values, attaches files from the
' matching upload folder, sends it and redirects. The page-level fields carry the user's addresses
' and the call ID between these steps within one request.
Imports System.ComponentModel
Imports System.Configuration

Public Class sendemail
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty
    Dim objDataSet As New DataSet
    Dim strConnect As String = ConfigurationManager.ConnectionStrings("DSN").ConnectionString
    Dim strUploadPath As String = ConfigurationManager.AppSettings("UploadPath")
    ''' <summary>
    ''' Field initializers run each time the page object is built, so once per request; a
    ''' non-numeric Region, SiteID, SMTPTimeout or AllowSecondaryRequestor setting makes CInt throw
    ''' before Page_Load runs.
    ''' </summary>
    Dim intRegionID As Integer = CInt(ConfigurationManager.AppSettings("Region"))
    Dim intSiteID As Integer = CInt(ConfigurationManager.AppSettings("SiteID"))
    ''' <summary>
    ''' Zero means no template body is preloaded for new items.
    ''' </summary>
    Dim intNewCallTemplateID As Integer = 0
    Dim strPrimaryEmail As String = String.Empty
    Dim strAliasEmail As String = String.Empty
    Dim strUpdateGUID As String = String.Empty
    ''' <summary>
    ''' Zero means a new item; any other value is the call being replied to.
    ''' </summary>
    Dim intCallID As Integer = 0
    Dim strMailServer As String = ConfigurationManager.AppSettings("MailServer")
    ''' <summary>
    ''' Only a fallback; Page_Load replaces it whenever SMTPPort is numeric.
    ''' </summary>
    Dim intSMTPPort As Integer = 25
    Dim intSMTPTimeout As Integer = CInt(ConfigurationManager.AppSettings("SMTPTimeout"))
    Dim blnSMTPAuthentication As Boolean = False
    Dim blnSMTPSSL As Boolean = False
    Dim strSMTPAccount As String = ConfigurationManager.AppSettings("SMTPAccount")
    Dim strSMTPPassword As String = ConfigurationManager.AppSettings("SMTPPassword")
    Dim strBelroLorEmail As String = ConfigurationManager.AppSettings("MailTo")
    Dim strBelroLorSubject As String = ConfigurationManager.AppSettings("MailSubject")
    Dim intAllowSecondaryRequestor As Integer = CInt(ConfigurationManager.AppSettings("AllowSecondaryRequestor"))

    Private oCallDetails As New AlreRen.belroLor.Library.CallDetails
    Private oClientSecurityCheck As New ClientSecurityCheck
    Private oClientDetails As New ClientDetails
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim boolIsAllowed As Boolean
        Dim intUpdateType As Integer
        Dim strHTML, strSubject, strPageTitle As String
        strPageTitle = ""
        strSubject = ""
        Dim strSystemLabel1 As String = ""
        strHTML = ""
        intUpdateType = 0
        boolIsAllowed = False

        oCallDetails.ConnectionString = strConnect
        oClientDetails.ConnectionString = strConnect

        ' The session's SYSTEM_USER must hold a ClientDetails, whose addresses become the sender
        ' and drive the access test; otherwise Server.Transfer hands the request to the logon page
        ' and this page stops.
        If oClientSecurityCheck.RunCheck Then
            strPrimaryEmail = CType(Session("SYSTEM_USER"), ClientDetails).Email
            strAliasEmail = CType(Session("SYSTEM_USER"), ClientDetails).AliasEmail
        Else
            Server.Transfer("logon1.aspx")
        End If

        ' Each guarded setting falls back to a default when missing or non-numeric: no template,
        ' port 25, update type 2.
        If IsNumeric(ConfigurationManager.AppSettings("NewCallTemplateID")) Then
            intNewCallTemplateID = CInt(ConfigurationManager.AppSettings("NewCallTemplateID"))
        Else
            intNewCallTemplateID = 0
        End If

        If IsNumeric(ConfigurationManager.AppSettings("SMTPPort")) Then
            intSMTPPort = CInt(ConfigurationManager.AppSettings("SMTPPort"))
        Else
            intSMTPPort = 25
        End If

        ' Load Contact Module Setting
        If IsNumeric(ConfigurationManager.AppSettings("UpdateContactModule")) Then
            intUpdateType = CInt(ConfigurationManager.AppSettings("UpdateContactModule"))
        Else
            intUpdateType = 2
        End If

        blnSMTPAuthentication = False
        ' Only the exact value 1 turns authentication on; 0, 2 or text leave it off. SMTPSSL below
        ' follows the same rule.
        If IsNumeric(ConfigurationManager.AppSettings("SMTPAuthentication")) Then
            If CInt(ConfigurationManager.AppSettings("SMTPAuthentication")) = 1 Then
                blnSMTPAuthentication = True
            End If
        End If

        blnSMTPSSL = False
        If IsNumeric(ConfigurationManager.AppSettings("SMTPSSL")) Then
            If CInt(ConfigurationManager.AppSettings("SMTPSSL")) = 1 Then
                blnSMTPSSL = True
            End If
        End If

        If Not Me.Page.IsPostBack Then
            intCallID = 0

            Dim oUtils As New AlreRen.belroLor.Library.utils1
            oUtils.ConnectionString = strConnect
            ' Generated once on first load and kept in a hidden field, so the postback looks in
            ' the same upload folder.
            strUpdateGUID = oUtils.GUIDGen
            oUtils = Nothing

            ' A missing or non-numeric callid leaves intCallID at 0, which skips the access test
            ' and shows the new-item form.
            If IsNumeric(Request.QueryString("callid")) Then
                intCallID = CInt(Request.QueryString("callid"))
                oCallDetails.CallID = intCallID
                If oCallDetails.GetCallDetails Then
                    If Trim(oCallDetails.Email.ToUpper) = Trim(strPrimaryEmail.ToUpper) Then
                        boolIsAllowed = True
                    End If

                    If intAllowSecondaryRequestor = 1 Then
                        If Trim(oCallDetails.ReqEmail.ToUpper) = Trim(strPrimaryEmail.ToUpper) Then
                            boolIsAllowed = True
                        End If
                    End If

                    ' The alias is consulted only when the primary address failed and the user has
                    ' an alias.
                    If Not boolIsAllowed And Not strAliasEmail = "" Then
                        If Trim(oCallDetails.Email.ToUpper) = Trim(strAliasEmail.ToUpper) Then
                            boolIsAllowed = True
                        End If

                        If Not boolIsAllowed And intAllowSecondaryRequestor = 1 Then
                            If Trim(oCallDetails.ReqEmail.ToUpper) = Trim(strAliasEmail.ToUpper) Then
                                boolIsAllowed = True
                            End If
                        End If
                    End If

                    If Not boolIsAllowed Then
                        DenyAccess()
                    End If
                Else
                    ' A call that GetCallDetails cannot load is treated the same as one the user
                    ' does not own.
                    DenyAccess()
                End If
            End If

            txtFrom.Text = strPrimaryEmail
            txtTo.Text = strBelroLorEmail

            If intCallID <> 0 Then
                strPageTitle = "Reply To An Existing " & CStr(oGlobalSettings.SysLabels.Item("SysLabel1"))
                ' For call 42 with problem "Printer jam" this gives "RE: Printer jam " followed by
                ' CallTagPrefix, "42" and CallTagSuffix.
                strSubject = "RE: " & oCallDetails.Problem & " " & oGlobalSettings.CallTagPrefix & intCallID.ToString & oGlobalSettings.CallTagSuffix
            Else
                strPageTitle = "Log A New " & CStr(oGlobalSettings.SysLabels.Item("SysLabel1"))
                strSubject = strBelroLorSubject
            End If

            ' Addresses are fixed by configuration and the session, so the address pickers and
            ' boxes are locked.
            btnFrom.Disabled = True
            btnTo.Disabled = True
            btnCc.Disabled = True
            btnBcc.Disabled = True

            txtFrom.ReadOnly = True
            txtTo.ReadOnly = True
            txtCc.ReadOnly = True
            txtBcc.ReadOnly = True

            strHTML = "<FONT face=Verdana size=2></FONT>"

            ' A template replaces the empty font wrapper only for new items, and only if it loads
            ' with a non-empty description.
            If intCallID = 0 And intNewCallTemplateID > 0 Then
                Dim oCallTemplateDetails As New AlreRen.belroLor.Library.CallTemplateDetails
                oCallTemplateDetails.ConnectionString = strConnect
                oCallTemplateDetails.TemplateID = intNewCallTemplateID
                If oCallTemplateDetails.GetCallTemplateDetails AndAlso oCallTemplateDetails.Description <> "" Then
                    strHTML = oCallTemplateDetails.Description
                End If
                oCallTemplateDetails = Nothing
            End If

            Literaltitle.Text = strPageTitle
            Literaltitle.DataBind()
            txtSubject.Text = strSubject
            txtSubject.DataBind()

            ' The client-side cmdCheckEmail runs when each address box loses focus.
            txtTo.Attributes.Add("onblur", "cmdCheckEmail(this);")
            txtCc.Attributes.Add("onblur", "cmdCheckEmail(this);")
            txtBcc.Attributes.Add("onblur", "cmdCheckEmail(this);")

            txtHTMLDocument.Value = strHTML
            txtHTMLDocument.DataBind()
            ' These hidden fields carry the call ID and GUID into the postback, where Update_Click
            ' reads them back.
            callid.Value = intCallID.ToString
            callid.DataBind()
            updateguid.Value = strUpdateGUID
            updateguid.DataBind()
        Else
            ' Any postback of this page sends the message; there is no separate button handler.
            Update_Click()
        End If
    End Sub

    ''' <summary>
    ''' The recipient is always the configured MailTo address and the sender the session user's
    ''' primary email; the To, Cc and Bcc boxes are not read.
    ''' </summary>
    Public Sub Update_Click()
        Dim objFrom As System.Net.Mail.MailAddress
        Dim objTo As System.Net.Mail.MailAddress
        Dim objMessage As New System.Net.Mail.MailMessage()
        Dim objSMTPClient As System.Net.Mail.SmtpClient = Nothing
        Try
            objFrom = New System.Net.Mail.MailAddress(strPrimaryEmail)
            objTo = New System.Net.Mail.MailAddress(strBelroLorEmail)
            objMessage.From = objFrom
            objMessage.Sender = objFrom
            objMessage.ReplyTo = objFrom
            objMessage.To.Add(strBelroLorEmail)
            objMessage.Subject = txtSubject.Text
            objMessage.IsBodyHtml = True
            objMessage.Body = txtHTMLDocument.Value

            Dim strPath As String = ""

            ' A non-empty path gets a trailing backslash so the folder name can be appended; an
            ' empty path is left as is.
            If Len(strUploadPath) Then
                If Mid(strUploadPath, Len(strUploadPath), 1) <> "\" Then
                    strUploadPath = strUploadPath & "\"
                End If
            End If

            If IsNumeric(callid.Value) Then
                intCallID = CInt(callid.Value)
            End If

            ' GetFileName keeps only the last path segment of the posted GUID, so a value like
            ' "..\..\abc" becomes "abc".
            strUpdateGUID = System.IO.Path.GetFileName(Replace(updateguid.Value, "\", "/"))

            ' With UploadPath "C:\Uploads" and call 42 this is "C:\Uploads\<guid>_42\", the folder
            ' the attachments are taken from.
            strPath = strUploadPath & strUpdateGUID & "_" & intCallID.ToString & "\"
            Dim oClientSystemTools As New ClientSystemTools
            oClientSystemTools.AddAttachmentsToMailMessage(strPath, objMessage)
            oClientSystemTools = Nothing

            objSMTPClient = New System.Net.Mail.SmtpClient
            objSMTPClient.Host = strMailServer
            objSMTPClient.Port = intSMTPPort
            objSMTPClient.Timeout = intSMTPTimeout
            ' Credentials are set only when SMTPAuthentication is 1; otherwise the client sends
            ' without them.
            If blnSMTPAuthentication Then
                objSMTPClient.Credentials = New System.Net.NetworkCredential(strSMTPAccount, strSMTPPassword)
            End If
            If blnSMTPSSL Then
                objSMTPClient.EnableSsl = True
            Else
                objSMTPClient.EnableSsl = False
            End If
            objSMTPClient.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
            objSMTPClient.Send(objMessage)
        Finally
            If objSMTPClient IsNot Nothing Then objSMTPClient.Dispose()
            objMessage.Dispose()
        End Try
        objSMTPClient = Nothing
        objFrom = Nothing
        objTo = Nothing
        objMessage = Nothing
        ' Reached only after a successful send.
        Response.Redirect("close.htm")
    End Sub

    ''' <summary>
    ''' Server.Transfer ends this page's processing, so code after a DenyAccess call in Page_Load
    ''' does not run.
    ''' </summary>
    Public Sub DenyAccess()
        Server.Transfer("denied.aspx")
    End Sub
End Class
