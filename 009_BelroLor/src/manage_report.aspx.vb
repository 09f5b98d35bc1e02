''' <summary>
''' Shows one report record in a form and, on postback, saves it. On the first load it reads the
''' report ID from the query string, loads the record through ReportDetails and fills the text
''' boxes, date fields, status checkbox and the security and type lists. The ID is then kept in the
''' hidden txtReportID field. On postback, an administrator's form values are copied back into
''' ReportDetails and saved, and the window is closed in every case. The OK button is enabled only
''' for administrators, and is disabled again for negative report IDs.
''' </summary>
Public Class manage_report
    Inherits System.Web.UI.Page

    Dim strSQL As String
    'Databases
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private intSiteID As Integer = 0
    Private intRegionID As Integer = 0

    'OBJECTS
    Private oReportDetails As New AlreRen.belroLor.Library.ReportDetails
    ''' <summary>
    ''' Built anew on each request from strConnect, while the other objects get
    ''' oGlobalSettings.ConnectionString.
    ''' </summary>
    Private oDateFormat As DateFormatTools

    Private oSecurityCheck As New SecurityCheck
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

        'Get Global Variables
        intRegionID = oGlobalSettings.Region
        intSiteID = oGlobalSettings.SiteID

        oReportDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        'Default security to NO Access
        btnOK.Disabled = True

        ' AndAlso skips IsAdministrator when RunCheck fails, so both checks must pass to enable
        ' the button.
        If oSecurityCheck.RunCheck AndAlso oSecurityCheck.IsAdministrator() Then
            btnOK.Disabled = False
        End If

        'Objects
        oDateFormat = New DateFormatTools(strConnect)

        'Variables
        Dim intReportID As Integer = 0

        'Default Vars
        LiteralTitle.Text = "Manage Report"

        oDateFormat.Region = intRegionID

        If Not Page.IsPostBack Then

            'Check to see if this is an edit
            If IsNumeric(Request.QueryString("reportid")) Then

                intReportID = Request.QueryString("reportid")

                ' A negative ID is still loaded and shown, but the title is marked READONLY and
                ' the OK button stays disabled, even for administrators.
                If intReportID < 0 Then
                    LiteralTitle.Text = "Manage Report (READONLY)"
                    btnOK.Disabled = True
                End If

                oReportDetails.ID = intReportID

                ' If the lookup fails, the ID falls back to 0, so a later save posts 0 instead of
                ' the requested ID.
                If Not oReportDetails.GetReportDetails Then

                    intReportID = 0

                End If
            End If

            txtReportName.Text = oReportDetails.Name

            txtDescription.Text = oReportDetails.Description

            Dim strReport As String

            strReport = oReportDetails.Report

            ' Tags followed by a line break are removed first, then bare tags. For example,
            ' "<ReportData>" & vbCrLf & "X</ReportData>" & vbCrLf becomes "X" without leftover
            ' blank lines.
            strReport = Replace(Replace(strReport, "<ReportData>" & vbCrLf, ""), "</ReportData>" & vbCrLf, "")
            strReport = Replace(Replace(strReport, "<ReportData>", ""), "</ReportData>", "")

            txtReport.Text = strReport

            ' If no date is stored, the current time is shown instead. This value is display only.
            If oReportDetails.DateEntered = Nothing Then

                txtDateEntered.Text = oDateFormat.DisplayShortFormat(Now, True)

            Else

                txtDateEntered.Text = oDateFormat.DisplayShortFormat(oReportDetails.DateEntered, True)

            End If

            If oReportDetails.LastUpdated = Nothing Then

                txtLastUpdated.Text = oDateFormat.DisplayShortFormat(Now, True)

            Else

                txtLastUpdated.Text = oDateFormat.DisplayShortFormat(oReportDetails.LastUpdated, True)

            End If
            ' The date fields are read-only here and are not copied back on postback.
            txtDateEntered.Enabled = False
            txtLastUpdated.Enabled = False

            cboxStatus.Checked = oReportDetails.Status

            ' Both list helpers add their items and pick the stored value. They run only on the
            ' first load.
            Set_Security(oReportDetails.Security)
            Set_Type(oReportDetails.TypeID)

            ' This hidden value is the ID the postback branch assigns back to oReportDetails.ID
            ' before saving.
            txtReportID.Value = intReportID.ToString

            Page.DataBind()

        Else

            ' The save repeats the administrator check on the server, so a disabled button is not
            ' the only guard.
            If oSecurityCheck.RunCheck AndAlso oSecurityCheck.IsAdministrator() Then
                oReportDetails.ID = txtReportID.Value
                oReportDetails.Name = txtReportName.Text
                oReportDetails.TypeID = lstType.Value
                oReportDetails.Description = txtDescription.Text
                oReportDetails.Report = txtReport.Text
                oReportDetails.Security = lstSecurity.Value
                oReportDetails.Status = cboxStatus.Checked
                oReportDetails.SetReportDetails()

            End If

            'Close
            Dim oClientUtils As New ClientUtils

            oClientUtils.CloseThisWindow(Me)

        End If

    End Sub

    Function Set_Security(ByVal intListValue As Integer) As Boolean

        Dim intItemIDX As Integer


        ' The placeholder has value 0. An input of 0 skips the search and leaves the default
        ' selection.
        lstSecurity.Items.Add(New ListItem("{ Select Below }", "0"))

        lstSecurity.Items.Add(New ListItem("Administrator", "1"))

        lstSecurity.Items.Add(New ListItem("User", "2"))

        lstSecurity.DataBind()

        If intListValue <> 0 Then

            intItemIDX = lstSecurity.Items.IndexOf(lstSecurity.Items.FindByValue(intListValue.ToString))

            ' A stored value that is not in the list leaves the selection unchanged.
            If intItemIDX <> -1 Then

                lstSecurity.SelectedIndex = intItemIDX

            End If

        End If

        Return True

    End Function

    Function Set_Type(ByVal intListValue As Integer) As Boolean

        Dim intItemIDX As Integer


        lstType.Items.Add(New ListItem("{ Select Below }", "0"))

        ' Some captions come from SysLabels. The values are fixed, for example a TypeID of 8
        ' selects the SysLabel44 entry.
        lstType.Items.Add(New ListItem(oGlobalSettings.SysLabels.Item("SysLabel21"), "1"))

        lstType.Items.Add(New ListItem("Tasks", "2"))

        lstType.Items.Add(New ListItem(oGlobalSettings.SysLabels.Item("SysLabel36"), "4"))

        lstType.Items.Add(New ListItem(oGlobalSettings.SysLabels.Item("SysLabel44"), "8"))

        lstType.Items.Add(New ListItem(oGlobalSettings.SysLabels.Item("SysLabel100"), "101"))

        lstType.Items.Add(New ListItem("Contacts", "102"))

        lstType.DataBind()

        If intListValue <> 0 Then

            intItemIDX = lstType.Items.IndexOf(lstType.Items.FindByValue(intListValue.ToString))

            If intItemIDX <> -1 Then

                lstType.SelectedIndex = intItemIDX

            End If

        End If

        Return True

    End Function
End Class
