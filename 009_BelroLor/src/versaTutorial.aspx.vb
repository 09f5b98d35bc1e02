' Checks access and sets the layout of a page that hosts an iframe. Administrators pass, as do
' users whose security profile for the queueid query value grants ManageEvents; everyone else is
' redirected to denied.aspx. On the first request it stores the queue id in hdnQueueID. When dmode
' is 1 it hides the button cell, widens the iframe cell to two columns and shows Apply.
Partial Class versaTutorialMain
    Inherits System.Web.UI.Page

    Private oSecurityCheck As New SecurityCheck
    Private oSecurityProfile As New AlreRen.belroLor.Library.SecurityProfile
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intQueueID As Integer = 0
        Dim blnSystemAdminSecurity As Boolean = False
        Dim blnHasRights As Boolean = False


        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString

        If oSecurityCheck.RunCheck Then
            If oSecurityCheck.IsAdministrator Then
                blnSystemAdminSecurity = True
            ElseIf IsNumeric(Request.QueryString("queueid")) Then
                intQueueID = CType(Request.QueryString("queueid"), Integer)
                If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, intQueueID) Then
                    If oSecurityProfile.ManageEvents Then
                        blnHasRights = True
                    End If
                End If
            End If
        Else
            Response.Redirect("../../denied.aspx")
        End If

        If Not blnSystemAdminSecurity And Not blnHasRights Then
            Response.Redirect("../../denied.aspx")
        End If

        If Not Page.IsPostBack Then

            '-------------------------------------------------------
            'check for requirement of loading with the Apply button
            '-------------------------------------------------------

            btnApply.Visible = False

            ' The queue id is parsed again because administrators skip the earlier parse; a
            ' non-numeric value is stored as "0".
            If IsNumeric(Request.QueryString("queueid")) Then
                intQueueID = CType(Request.QueryString("queueid"), Integer)
            Else
                intQueueID = 0
            End If
            hdnQueueID.Value = intQueueID.ToString

            ' Only dmode 1 changes the layout; any other value keeps the buttons and leaves Apply
            ' hidden.
            If IsNumeric(Request.QueryString("dmode")) Then
                If CType(Request.QueryString("dmode"), Integer) = 1 Then
                    'remove buttons
                    cellButtons.Visible = False
                    cellIFRAME.ColSpan = 2
                    btnApply.Visible = True
                End If
            End If

        End If

        Page.DataBind()

    End Sub

End Class
