Public Class hotnewsmain
    Inherits System.Web.UI.Page

    Dim oSecurityCheck As SecurityCheck = New SecurityCheck
    Dim oSecurityProfile As AlreRen.belroLor.Library.SecurityProfile = New AlreRen.belroLor.Library.SecurityProfile

    Public oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings = New AlreRen.belroLor.Library.GlobalSettings

#Region "  Web Form Designer Generated Code  "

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
        Dim intCheckedQueueID As Integer

        Dim blnIsAdmin, blnHasAccess As Boolean
        blnIsAdmin = False
        blnHasAccess = False

        ' Both objects read from the database, so the connection string has to be set before
        ' RunCheck or Get_UserSecurityProfile runs.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString

        If oSecurityCheck.RunCheck Then
            If oSecurityCheck.IsAdministrator Then
                blnIsAdmin = True
            Else
                'for queue level administration, make sure that the user has
                'access to see the queue.
                If IsNumeric(Request.QueryString("queueid")) Then
                    intCheckedQueueID = CInt(Request.QueryString("queueid"))

                    ' Access is granted per queue, so a user who is not an administrator and has
                    ' no numeric queueid is always denied.
                    If oSecurityProfile.Get_UserSecurityProfile(oSecurityCheck.UserID, intCheckedQueueID) Then
                        If oSecurityProfile.ManageHotNews Then
                            blnHasAccess = True
                        End If

                    End If
                End If
            End If
        Else
            Response.Redirect("../../denied.aspx")
        End If

        'only the administrator and account admins are allowed access to
        'this page..deny otherwise
        If Not blnIsAdmin And Not blnHasAccess Then Response.Redirect("../../denied.aspx")

        If Not (Page.IsPostBack) Then
            ' Visibility is set only on first load; postbacks keep it from view state.
            btnApply.Visible = False

            If IsNumeric(Request.QueryString("queueid")) Then
                intQueueID = CInt(Request.QueryString("queueid"))
            Else
                ' A missing or non-numeric queueid is stored as 0.
                intQueueID = 0
            End If

            hdnQueueID.Value = intQueueID.ToString

            If IsNumeric(Request.QueryString("dmode")) Then
                ' In embedded mode (dmode=1) the frame spans both columns and only the apply
                ' button is shown.
                If CInt(Request.QueryString("dmode")) = 1 Then
                    cellButtons.Visible = False
                    cellIFRAME.ColSpan = 2
                    btnApply.Visible = True
                End If
            End If

        End If

        Page.DataBind()

    End Sub


End Class
