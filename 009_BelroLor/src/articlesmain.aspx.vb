' Hosts the knowledge base article pages for an administrator, or for a user allowed to manage one
' queue's knowledge base, after the same license and rights checks the article list uses. On a
' first request it stores the queue ID in a hidden field for the page and switches the layout when
' dmode is 1. It then data-binds the page on every request.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class articlesmain
    Inherits System.Web.UI.Page

#Region " Local Variables "
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim oSecurityCheck As New SecurityCheck
    Dim oSecurityProfile As New AlreRen.belroLor.Library.SecurityProfile
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
#End Region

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
        Dim intQueueID As Integer
        Dim blnAdmin As Boolean = False
        Dim blnManager As Boolean = False

        'security
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString

        'check if the license is active (no grace period allowed)
        Dim blnIsActive As Boolean = False
        Dim oLicense As New AlreRen.belroLor.Library.ApplicationLicense
        oLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If oLicense.CheckLicenseKey("") = True Then
            blnIsActive = oLicense.CheckModule(AlreRen.belroLor.Library.ApplicationLicense.Modules.KnowledgeBase)
        End If
        oLicense = Nothing
        If blnIsActive = False Then
            'you are not licensed to use this feature, redirect to the License Invalid page
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=8")
        End If

        ' Non-administrators need a numeric queueid and a security profile granting knowledge base
        ' management; anyone else is sent to the denied page.
        If oSecurityCheck.RunCheck Then
            If oSecurityCheck.IsAdministrator Then
                blnAdmin = True
            Else
                If IsNumeric(Request.QueryString("queueid")) = True Then
                    intQueueID = CType(Request.QueryString("queueid"), Integer)
                    If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, intQueueID) Then
                        If oSecurityProfile.ManageKnowledgeBase Then blnManager = True
                    End If
                End If
            End If
        Else
            Response.Redirect("../../denied.aspx")
        End If
        If blnAdmin = False And blnManager = False Then Response.Redirect("../../denied.aspx")

        If Page.IsPostBack = False Then
            btnApply.Visible = False
            ' Parsed again here because administrators skip the parse above; a missing or
            ' non-numeric value stores 0 in hdnQueueID.
            If IsNumeric(Request.QueryString("queueid")) = True Then
                intQueueID = CType(Request.QueryString("queueid"), Integer)
            Else
                intQueueID = 0
            End If
            hdnQueueID.Value = intQueueID.ToString
            ' dmode=1 hides the button cell, lets the frame cell span both columns and shows the
            ' Apply button, which otherwise stays hidden.
            If IsNumeric(Request.QueryString("dmode")) = True Then
                If CType(Request.QueryString("dmode"), Integer) = 1 Then
                    cellButtons.Visible = False
                    cellIFRAME.ColSpan = 2
                    btnApply.Visible = True
                End If
            End If
        End If
        ' Runs on postbacks too, so binding expressions in the page markup are evaluated on every
        ' request.
        Page.DataBind()
    End Sub

End Class
