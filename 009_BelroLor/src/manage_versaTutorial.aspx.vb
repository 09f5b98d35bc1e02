' Lets an administrator view and save one tutorial record and show one of its slides. On the first
' request it loads the tutorial named by the tutorialid query value and the slide named by slideid
' into the form fields. On postback it copies the form values into the shared versaTutorialDetails
' field and saves them with SetTutorial. It then closes the window unless hdnSaveMode is 2.
' hdnTutorialID carries the tutorial id between round trips and is rewritten at the end of every
' load, so the next postback saves the same record.
Partial Class manage_versaTutorial
    Inherits System.Web.UI.Page

    Private strSQL As String = String.Empty
    ''' <summary>
    ''' This connection string goes to the date formatter and the slide object, while the tutorial
    ''' and security objects take the GlobalSettings connection string in Page_Load.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intSiteID As Integer = 0
    ''' <summary>
    ''' Filled by GetTutorial on the first request or from the form on postback, then read back into
    ''' controls or saved.
    ''' </summary>
    Dim oversaTutorialDetails As New versaTutorialDetails

    Private oDateFormat As DateFormatTools
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private oSecurityCheck As New SecurityCheck
    Private oSecurityProfile As New AlreRen.belroLor.Library.SecurityProfile

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intTutorialID As Integer = 0
        Dim intSlideID As Integer = 0
        Dim blnManageAnnouncements As Boolean = False
        Dim blnPublishAnnouncements As Boolean = False
        Dim blnHasRights As Boolean = False
        Dim strErrorMessage As String = String.Empty
        Dim intSaveMode As Integer = 0

        intSiteID = oGlobalSettings.SiteID

        oversaTutorialDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString


        ' Only IsAdministrator grants the manage right here; a failed RunCheck redirects, and by
        ' default Response.Redirect ends the response.
        If oSecurityCheck.RunCheck Then
            If oSecurityCheck.IsAdministrator Then
                blnManageAnnouncements = True
            End If
        Else
            Response.Redirect("../../denied.aspx")
        End If

        ' A user who passes RunCheck but is not an administrator still has neither flag set and is
        ' redirected here.
        If Not blnManageAnnouncements And Not blnPublishAnnouncements Then
            Response.Redirect("../../denied.aspx")
        End If

        oDateFormat = New DateFormatTools(strConnect)
        intTutorialID = 0

        LiteralTitle.Text = "Manage Tutorial"

        ' Resets to "0" on every load and becomes "2" only when a slide is found on the first
        ' request.
        hdnDefaultTab.Value = "0"

        ' This runs before the tutorial id is known, so hdnTutorialID is bound again separately at
        ' the end.
        Page.DataBind()

        If Not Page.IsPostBack Then
            ' A missing or non-numeric id, or a failed GetTutorial, leaves intTutorialID at 0, and
            ' 0 is what goes into hdnTutorialID.
            If IsNumeric(Request.QueryString("tutorialid")) Then
                intTutorialID = CType(Request.QueryString("tutorialid"), Integer)
                oversaTutorialDetails.TutorialID = intTutorialID
                If Not oversaTutorialDetails.GetTutorial() Then
                    intTutorialID = 0
                Else
                    If Not blnManageAnnouncements Then
                        Response.Redirect("../../denied.aspx")
                    End If
                End If
            End If
            If IsNumeric(Request.QueryString("slideid")) Then
                intSlideID = CType(Request.QueryString("slideid"), Integer)
                ' The slide lookup uses intTutorialID as resolved above, so a tutorial that failed
                ' to load queries the slide with TutorialID 0.
                Dim oversaTutorialSlideDetails As New versaTutorialDetails.ixvadorTutorialSlideDetails

                oversaTutorialSlideDetails.ConnectionString = strConnect
                oversaTutorialSlideDetails.TutorialID = intTutorialID
                oversaTutorialSlideDetails.SlideID = intSlideID

                If oversaTutorialSlideDetails.GetSlide() Then
                    hdnSlideID.Value = oversaTutorialSlideDetails.SlideID.ToString
                    txtSlideTitle.Value = oversaTutorialSlideDetails.SlideTitle
                    txtSlideBody.Value = oversaTutorialSlideDetails.SlideBody
                    hdnDefaultTab.Value = "2"
                End If
                oversaTutorialSlideDetails = Nothing
            End If
            txtTitle.Text = oversaTutorialDetails.TutorialTitle
            ' #12:00:00 AM# is the default Date value, so an unset date shows the current time
            ' instead.
            If oversaTutorialDetails.DateEntered = #12:00:00 AM# Then
                txtDateEntered.Text = oDateFormat.DisplayShortFormat(Now, True)
            Else
                txtDateEntered.Text = oDateFormat.DisplayShortFormat(oversaTutorialDetails.DateEntered, True)
            End If
            If oversaTutorialDetails.LastUpdated = #12:00:00 AM# Then
                txtLastUpdated.Text = oDateFormat.DisplayShortFormat(Now, True)
            Else
                txtLastUpdated.Text = oDateFormat.DisplayShortFormat(oversaTutorialDetails.LastUpdated, True)
            End If
            ' The date boxes are display-only, and the postback branch never reads them back.
            txtDateEntered.Enabled = False
            txtLastUpdated.Enabled = False
            cboxPublish.Checked = oversaTutorialDetails.IsPublished
            cboxEnablePublicAccess.Checked = oversaTutorialDetails.EnablePublicAccess

        Else

            ' A non-numeric save mode stays 0, which counts as not 2 and closes the window below.
            If IsNumeric(hdnSaveMode.Value) Then
                intSaveMode = CType(hdnSaveMode.Value, Integer)
            End If

            If (blnManageAnnouncements Or blnPublishAnnouncements) Then


                ' If hdnTutorialID is not numeric, nothing is saved.
                If IsNumeric(hdnTutorialID.Value) Then

                    intTutorialID = CType(hdnTutorialID.Value, Integer)
                    oversaTutorialDetails.TutorialID = intTutorialID
                    oversaTutorialDetails.TutorialTitle = txtTitle.Text
                    oversaTutorialDetails.IsPublished = cboxPublish.Checked
                    oversaTutorialDetails.EnablePublicAccess = cboxEnablePublicAccess.Checked
                    ' Both the entered-by and updated-by ids are set to the current user.
                    ' SetTutorial's return value becomes the id written to hdnTutorialID at the
                    ' end.
                    oversaTutorialDetails.EnteredByID = oSecurityCheck.UserDetails.UserID
                    oversaTutorialDetails.UpdatedByID = oSecurityCheck.UserDetails.UserID

                    If Not blnHasRights Then
                        hdnErrorMsg.Value = ""
                        intTutorialID = oversaTutorialDetails.SetTutorial()
                    Else
                        hdnErrorMsg.Value = strErrorMessage
                    End If
                End If
            End If
            ' Save mode 2 keeps the window open, so the page renders again with the returned id;
            ' any other mode closes it through ClientUtils.
            If Not blnHasRights And Not intSaveMode = 2 Then
                Dim oClientUtils As New ClientUtils
                oClientUtils.CloseThisWindow(Me)
            End If

        End If
        ' Runs on both the first request and postback, so the hidden id always reflects the latest
        ' load or save.
        hdnTutorialID.Value = intTutorialID.ToString
        hdnTutorialID.DataBind()
    End Sub

End Class
