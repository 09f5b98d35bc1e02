' Lets only administrators, or users whose security profile for the requested queue allows
' managing events, use this events page; everyone else is redirected to a denied page. Page_Load
' first sets the global connection string on both security objects, then checks access. On first
' load it stores the queue id in a hidden field and picks the layout from the dmode query value.
Imports System.Web

Public Class eventsmain
    Inherits System.Web.UI.Page
    Private oSecurityCheck As New SecurityCheck
    Private oSecurityProfile As New AlreRen.belroLor.Library.SecurityProfile
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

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
        Dim intQueueID As Integer = 0
        Dim blnAdmin As Boolean = False
        Dim blnSecurityProfile As Boolean = False

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString

        If oSecurityCheck.RunCheck Then
            If oSecurityCheck.IsAdministrator Then
                blnAdmin = True
            ElseIf IsNumeric(Request.QueryString("queueid")) Then
                intQueueID = CInt(Request.QueryString("queueid"))
                ' A missing or non-numeric queueid leaves a non-administrator without access.
                If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, intQueueID) Then
                    If oSecurityProfile.ManageEvents Then
                        blnSecurityProfile = True
                    End If
                End If
            End If
        Else
            Response.Redirect("../../denied.aspx")
        End If

        ' Catches signed-in users who are neither administrators nor allowed to manage this
        ' queue's events.
        If Not blnAdmin And Not blnSecurityProfile Then
            Response.Redirect("../../denied.aspx")
        End If

        If Not Page.IsPostBack Then
            btnApply.Visible = False    'set default

            ' Parsed again here because administrators skip the earlier parse; a value such as
            ' "abc" gives 0.
            If IsNumeric(Request.QueryString("queueid")) Then
                intQueueID = CInt(Request.QueryString("queueid"))
            Else
                intQueueID = 0
            End If

            hdnQueueID.Value = intQueueID.ToString

            ' Only dmode 1 changes the layout; any other value keeps the buttons and leaves Apply
            ' hidden.
            If IsNumeric(Request.QueryString("dmode")) Then
                'get display mode
                If CInt(Request.QueryString("dmode")) = 1 Then
                    'select mode... hide buttons and extend iframe colspan
                    cellButtons.Visible = False
                    cellIFRAME.ColSpan = 2
                    btnApply.Visible = True
                End If
            End If

        End If

        ' Runs on postbacks too, so binding expressions are refreshed on each request.
        Page.DataBind()
    End Sub

End Class
