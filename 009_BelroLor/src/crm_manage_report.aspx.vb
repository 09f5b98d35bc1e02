' Edits one report record. On the first request it loads the record named by the reportid query
' string into the form. On a postback it writes the form back through SetReportDetails. A security
' check runs on every request, and only administrators get an enabled OK button or have their
' postback saved. The report ID is carried between requests in the hidden txtReportID field, and
' every postback ends by redirecting to the close page.
Imports AlreRen.belroLor.Library
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web

Partial Public Class crm_manage_report
    Inherits System.Web.UI.Page

    Dim oGlobalSettings As GlobalSettings = New GlobalSettings
    Dim strSQL As String
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim intRegionID As Integer = oGlobalSettings.Region
    Dim oReportDetails As ReportDetails = New ReportDetails
    Dim oDateFormat As DateFormatTools
    Dim objSecurityCheck As SecurityCheck = New SecurityCheck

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
        ' Starts disabled so that a failed check or a non-administrator leaves OK unusable.
        btnOK.Disabled = True

        'Perform Security Check on page
        objSecurityCheck.ConnectionString = strConnect
        If objSecurityCheck.RunCheck() Then
            If objSecurityCheck.IsAdministrator Then
                btnOK.Disabled = False
            End If
        End If

        oDateFormat = New DateFormatTools(strConnect)

        Dim intReportID As Integer = 0

        LiteralTitle.Text = "Manage Report"

        If Not Page.IsPostBack Then
            If IsNumeric(Request.QueryString("reportid")) Then
                intReportID = CInt(Request.QueryString("reportid"))

                oReportDetails.ID = intReportID
                oReportDetails.ConnectionString = strConnect

                ' A non-numeric ID or a failed lookup leaves 0 in the hidden field, while the form
                ' still shows whatever oReportDetails holds.
                If Not oReportDetails.GetReportDetails Then intReportID = 0
            End If

            txtReportName.Text = oReportDetails.Name
            txtDescription.Text = oReportDetails.Description
            txtReport.Value = oReportDetails.Report

            ' A date that formats as 01/01/0001, the DateTime default, is treated as unset and
            ' replaced with the current date.
            If Not oDateFormat.DisplayShortFormat(oReportDetails.DateEntered, True) = "01/01/0001" Then
                txtDateEntered.Text = oDateFormat.DisplayShortFormat(oReportDetails.DateEntered, True)
            Else
                txtDateEntered.Text = oDateFormat.DisplayShortFormat(Now, True)
            End If

            If Not oDateFormat.DisplayShortFormat(oReportDetails.LastUpdated, True) = "01/01/0001" Then
                txtLastUpdated.Text = oDateFormat.DisplayShortFormat(oReportDetails.LastUpdated, True)
            Else
                txtLastUpdated.Text = oDateFormat.DisplayShortFormat(Now, True)
            End If

            txtDateEntered.Enabled = False
            txtLastUpdated.Enabled = False

            cboxStatus.Checked = oReportDetails.Status
            ' Builds the type list and preselects the stored security level.
            Set_Security(oReportDetails.Security)

            txtReportID.Value = intReportID.ToString

            Page.DataBind()
        Else

            If objSecurityCheck.IsAdministrator Then
                oReportDetails.ConnectionString = strConnect
                ' Reads back the ID stored during the first load; CInt throws if the hidden field
                ' is not numeric.
                oReportDetails.ID = CInt(txtReportID.Value)
                oReportDetails.Name = txtReportName.Text
                oReportDetails.Description = txtDescription.Text
                oReportDetails.Report = txtReport.Value
                ' The list values are 0, 1 or 2, as built in Set_Security.
                oReportDetails.Security = CInt(lstType.Value)
                oReportDetails.Status = cboxStatus.Checked
                oReportDetails.SetReportDetails()
            End If


            ' Runs after every postback, whether or not anything was saved.
            Response.Redirect("../../close.htm")
        End If

        'Cleanup
        objSecurityCheck = Nothing

    End Sub

    Sub Set_Security(ByVal intListValue As Integer)
        lstType.Items.Add(New ListItem("{ Select Below }", "0"))
        lstType.Items.Add(New ListItem("Administrator", "1"))
        lstType.Items.Add(New ListItem("User", "2"))
        lstType.DataBind()

        ' A value of 0, or one that matches no item, leaves the default selection, which is
        ' normally the placeholder; for example, 2 selects User at index 2.
        If Not intListValue = 0 Then
            Dim intListIndex As Integer
            intListIndex = lstType.Items.IndexOf(lstType.Items.FindByValue(intListValue.ToString))
            If Not intListIndex = -1 Then
                lstType.SelectedIndex = intListIndex
            End If
        End If
    End Sub

End Class
