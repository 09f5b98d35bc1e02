' Builds the main page for a signed-in client. It runs the security check and sends anyone not
' signed in to the logon page. It then turns page sections and hidden flags on or off from
' application settings. Each feature flag counts as on only when its setting is numeric and equals
' 1, so a missing or non-numeric value leaves it off. Profile management needs both that setting
' and the signed-in user's permission from the session. The email-client values and the title are
' written, and the page data-bound, only on the first, non-postback request.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml.XPath
Imports System.Configuration
Imports System.Configuration.ConfigurationManager
Imports AlreRen.belroLor.Library

Partial Class main
    Inherits System.Web.UI.Page

    Private strSQL As String = String.Empty
    Private objDataSet As DataSet = New DataSet
    ''' <summary>
    ''' Read when the page object is constructed, once per request; a missing "DSN" entry makes
    ''' construction fail, because ConnectionStrings returns nothing for it.
    ''' </summary>
    Private strConnect As String = System.Configuration.ConfigurationManager.ConnectionStrings("DSN").ConnectionString()
    Private strAppTitle As String = System.Configuration.ConfigurationManager.AppSettings("AppTitle")

    Dim blnCustomFilter As Boolean = False
    Dim blnReadingPane As Boolean = False
    Dim blnEnableKB As Boolean = False

    Dim blnCanManageProfile As Boolean = False
    Public oClientDetails As ClientDetails = New ClientDetails
    Public oClientSecurityCheck As ClientSecurityCheck = New ClientSecurityCheck()
    Public oGlobalSettings As GlobalSettings = New GlobalSettings()

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intPrefComm As Integer = 0
        Dim strMailToClient As String = ""
        Dim strSubjectClient As String = ""

        ' Starts True, but this value only matters for a logged-in client, because anyone else is
        ' redirected below.
        Dim bCanManageProfile As Boolean = True
        Dim bIsClientLoggedIn As Boolean = False

        oClientDetails.ConnectionString = strConnect

        If oClientSecurityCheck.RunCheck Then
            bIsClientLoggedIn = True
            ' The session user is read only after RunCheck passes; the cast expects
            ' Session("SYSTEM_USER") to hold a ClientDetails.
            If DirectCast(Session("SYSTEM_USER"), ClientDetails).CanManageProfile Then
                bCanManageProfile = True
            Else
                bCanManageProfile = False
            End If
        End If

        If bIsClientLoggedIn = False Then
            ' Redirect ends the response here, so none of the setting logic below runs for an
            ' anonymous request.
            Response.Redirect("logon1.aspx")
        End If

        blnCustomFilter = False
        ' Example: CustomFilter="1" gives "1", while "yes" or a missing key fails IsNumeric and
        ' gives "0".
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("CustomFilter")) AndAlso CType(System.Configuration.ConfigurationManager.AppSettings("CustomFilter"), Integer) = 1 Then blnCustomFilter = True
        If blnCustomFilter = True Then
            hdnCustomFilter.Value = "1"
        Else
            hdnCustomFilter.Value = "0"
        End If

        hdnVelveRexEnabled.Value = "0"
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("ClientValidationVelveRex")) AndAlso CType(System.Configuration.ConfigurationManager.AppSettings("ClientValidationVelveRex"), Integer) = 1 Then hdnVelveRexEnabled.Value = "1"

        'CanManageProfile?
        blnCanManageProfile = False
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("CanManageProfile")) AndAlso CType(System.Configuration.ConfigurationManager.AppSettings("CanManageProfile"), Integer) = 1 Then blnCanManageProfile = True
        ' Combines both gates: with the setting at 1 but a session user lacking CanManageProfile,
        ' the profile section stays hidden.
        If blnCanManageProfile AndAlso bCanManageProfile = False Then
            blnCanManageProfile = False
        End If
        If Not blnCanManageProfile Then divProfile.Visible = False

        divLogout.Visible = False
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("ShowLogout")) AndAlso CType(System.Configuration.ConfigurationManager.AppSettings("ShowLogout"), Integer) = 1 Then divLogout.Visible = True

        'InternalEmailClient? (ex: Outlook)
        'MailToClient?
        'SubjectClient? e.g. subject=Support Request
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("DesktopEmailClient")) Then
            ' A numeric value other than 1 selects 0. A non-numeric or missing value never reaches
            ' here, so intPrefComm keeps its initial 0 and the address and subject stay empty.
            If CType(System.Configuration.ConfigurationManager.AppSettings("DesktopEmailClient"), Integer) = 1 Then
                intPrefComm = 1 'we want Outlook instead of belroLor here.
                strMailToClient = System.Configuration.ConfigurationManager.AppSettings("MailTo")
                strSubjectClient = System.Configuration.ConfigurationManager.AppSettings("DesktopEmailClientSubject")
            Else
                intPrefComm = 0
            End If
        End If

        '2015.04.29 Hide Reading Pane
        blnReadingPane = False
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("ReadingPane")) AndAlso CType(System.Configuration.ConfigurationManager.AppSettings("ReadingPane"), Integer) = 1 Then blnReadingPane = True
        If blnReadingPane Then
            hdnReadingPane.Value = "1"
        Else
            hdnReadingPane.Value = "0"
        End If

        '2016.04.15 Enable/Disable KB
        blnEnableKB = False
        If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("EnableKB")) AndAlso CType(System.Configuration.ConfigurationManager.AppSettings("EnableKB"), Integer) = 1 Then blnEnableKB = True
        If Not blnEnableKB Then divKB.Visible = False

        ' On postbacks these controls are not rewritten and DataBind does not run again.
        If Not Page.IsPostBack Then

            txtEmailClient.Value = intPrefComm.ToString
            txtEmailClientTo.Value = strMailToClient
            txtEmailClientSubject.Value = strSubjectClient

            ltPageTitle.Text = strAppTitle

            Page.DataBind()

        End If

    End Sub

End Class
