' Runs the server side of an attachment page: each load requires a passing security check,
' publishes the upload size limit and keeps the record context in hidden fields. The first request
' reads that context from the query string, postbacks read it back from the hidden fields, and the
' fields are rewritten at the end of every load. The record type picks the second tab's label
' before the page data-binds.
Imports AlreRen.belroLor.Library
Imports System.Configuration
Imports System.Web
Imports System.Web.Configuration

Public Class AttachmentMgr
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebuilt on every load from the query string or hidden fields, because page instances do not
    ''' persist between requests.
    ''' </summary>
    Private strUpdateGUID As String = String.Empty
    Private intRecordID As Integer = 0
    Private intRecordTypeID As Integer = 0
    Private intAttActionCount As Integer = 0
    Private blnActionAttachment As Boolean = False
    ''' <summary>
    ''' Read when the page object is created, before Page_Load passes it to the helper objects.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intSiteID As Integer = 0
    Public oGlobalSettings As New GlobalSettings
    Public AuthToken As String = String.Empty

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim o As New SystemTools
        o.ConnectionString = strConnect
        intSiteID = oGlobalSettings.SiteID

        'SECURITY CODE
        Dim SecurityObject As New SecurityCheck
        SecurityObject.ConnectionString = strConnect
        ' On failure Response.Redirect ends the response, so the code below only runs for users
        ' who pass the check.
        If SecurityObject.RunCheck Then
            AuthToken = SecurityObject.UserDetails.AuthenticationToken
        Else
            'Security Check Failed

            Response.Redirect("denied.aspx")
        End If

        'get filesize constraint
        Dim itemC As HttpRuntimeSection = ConfigurationManager.GetSection("system.web/httpRuntime")
        If Not IsNothing(itemC) Then
            ' MaxRequestLength is in kilobytes, so the default 4096 becomes 4194304 bytes here.
            hdnMaxFileSize.Value = itemC.MaxRequestLength * 1024
        Else
            'force default of 10MB
            hdnMaxFileSize.Value = 10 * 1024 * 1024
        End If


        If Not Page.IsPostBack Then
            ' Missing or non-numeric values keep the default of 0.
            If IsNumeric(Request.QueryString("recordid")) Then
                intRecordID = CInt(Request.QueryString("recordid"))
            End If
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            End If
            If IsNumeric(Request.QueryString("attactioncount")) Then
                intAttActionCount = CInt(Request.QueryString("attactioncount"))
            End If
            strUpdateGUID = Request.QueryString("updateguid")
            If strUpdateGUID Is Nothing Then
                strUpdateGUID = ""
            End If
        Else
            ' TryParse sets the target to 0 when the hidden value is not an integer.
            Integer.TryParse(hdnrecordid.Value, intRecordID)
            Integer.TryParse(hdnrecordtypeid.Value, intRecordTypeID)
            Integer.TryParse(hdnattactioncount.Value, intAttActionCount)
            strUpdateGUID = hdnupdateguid.Value
        End If

        ' Types 1 and 13 share SysLabel1, and 13 also disables the tab; type 3 and any other type
        ' keep the tab's markup text.
        Select Case intRecordTypeID
            Case 1
                lblTab2Title.Text = oGlobalSettings.SysLabels("SysLabel1")
                tab1_2.Attributes.Add("title", oGlobalSettings.SysLabels("SysLabel1"))
            Case 2
                lblTab2Title.Text = oGlobalSettings.SysLabels("SysLabel32")
                tab1_2.Attributes.Add("title", oGlobalSettings.SysLabels("SysLabel32"))
            Case 4
                lblTab2Title.Text = oGlobalSettings.SysLabels("SysLabel33")
                tab1_2.Attributes.Add("title", oGlobalSettings.SysLabels("SysLabel33"))
            Case 8
                lblTab2Title.Text = oGlobalSettings.SysLabels("SysLabel41")
                tab1_2.Attributes.Add("title", oGlobalSettings.SysLabels("SysLabel41"))
            Case 13
                lblTab2Title.Text = oGlobalSettings.SysLabels("SysLabel1")
                tab1_2.Attributes.Add("title", oGlobalSettings.SysLabels("SysLabel1"))
                tab1_2.Attributes("class") = "tabdisabled"
            Case 3
        End Select

        ' Written back on every load so the next postback recovers the same context.
        hdnrecordid.Value = intRecordID.ToString
        hdnrecordtypeid.Value = intRecordTypeID.ToString
        hdnattactioncount.Value = intAttActionCount.ToString
        hdnupdateguid.Value = strUpdateGUID

        ' Binds the whole page so binding expressions in the markup see the values set above.
        Me.Page.DataBind()
    End Sub

End Class
