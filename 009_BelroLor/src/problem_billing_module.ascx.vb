' A user control that shows and edits the billing record of one problem, using
' ProblemBillingDetails to read and write the stored values. Display_BillingDetails fills labels,
' the bill-to list, the charge checkbox and four rows of hour/minute/second boxes from
' GetBillingDetails. Update_BillingDetails reads those same controls back on postback, turns each
' time row into a count of seconds, saves with SetBillingDetails and then logs audit entries. The
' control values filled by the display method are the only state the two methods share.
' SetReadOnly disables every input when the record must not be edited.
Imports AlreRen.belroLor.Library


Public Class ProblemBillingModule
    Inherits System.Web.UI.UserControl

#Region " Web Form Designer Generated Code "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Fills the form for the given problem and always returns True. Blank key texts show "Not
    ''' Assigned", and stored second counts are split into hours, zero-padded minutes and
    ''' zero-padded seconds.
    ''' </summary>
    Public Function Display_BillingDetails(ByVal oProblemDetails As ProblemDetails, ByVal oGlobalSettings As GlobalSettings) As Boolean
        Dim oProblemBillingDetails As ProblemBillingDetails = New ProblemBillingDetails
        Dim intHours As Integer = 0
        Dim intMinutes As Integer = 0
        Dim intSeconds As Integer = 0
        Dim intEntry As Integer = 0
        Dim intBilledTo As Integer = 0

        oProblemBillingDetails.ConnectionString = oGlobalSettings.ConnectionString

        lblCustLabel1.Text = oGlobalSettings.SysLabels("SysLabel12")
        lblCustLabel2.Text = oGlobalSettings.SysLabels("SysLabel13")
        lblCustLabel3.Text = oGlobalSettings.SysLabels("SysLabel14")

        If oProblemDetails.Key1Text <> "" Then
            lblKey1.Text = oProblemDetails.Key1Text
        Else
            lblKey1.Text = "Not Assigned"
        End If
        If oProblemDetails.Key2Text <> "" Then
            lblKey2.Text = oProblemDetails.Key2Text
        Else
            lblKey2.Text = "Not Assigned"
        End If
        If oProblemDetails.Key3Text <> "" Then
            lblKey3.Text = oProblemDetails.Key3Text
        Else
            lblKey3.Text = "Not Assigned"
        End If

        oProblemBillingDetails.ProblemID = oProblemDetails.ProblemID
        ' ProblemID and ConnectionString must be set before this load, because every later read
        ' comes from the object it fills.
        oProblemBillingDetails.GetBillingDetails()

        intBilledTo = oProblemBillingDetails.BilledTo


        'load up the list box for displaying all companies!
        lstCompany.Items.Clear()
        'add a first blank item that will be displayed by default and is unselectable!
        lstCompany.Items.Add(New System.Web.UI.WebControls.ListItem("{ Unassigned }", "0"))
        ' These values 1 and 2 are the BilledTo codes that Update_BillingDetails maps to the
        ' problem's own company or the requesting company.
        lstCompany.Items.Add(New System.Web.UI.WebControls.ListItem("Primary", "1"))
        lstCompany.Items.Add(New System.Web.UI.WebControls.ListItem("Secondary", "2"))
        lstCompany.DataBind()

        If intBilledTo <> 0 Then
            ' FindByValue returns Nothing for an unknown code, and IndexOf then yields -1, so an
            ' unexpected BilledTo leaves the "{ Unassigned }" item selected.
            intEntry = lstCompany.Items.IndexOf(lstCompany.Items.FindByValue(intBilledTo.ToString))
            If intEntry <> -1 Then
                lstCompany.SelectedIndex = intEntry
            End If
        End If


        If oProblemBillingDetails.ChargeType = 1 Then
            cboxBill.Checked = True
        Else
            cboxBill.Checked = False
        End If

        txtNumTransactions.Value = oProblemBillingDetails.NumTransactions.ToString

        ' Row 1 always starts at 0:00:00, so on save it holds only the time entered during this
        ' edit, which is added to or replaces the cumulative total.
        txtHour1.Value = "0"
        txtMin1.Value = "00"
        txtSec1.Value = "00"


        Dim intTemp As Integer

        ' A worked split: 3725 seconds gives Floor(3725/3600) = 1 hour, Floor(125/60) = 2 minutes
        ' and 3725 - 3600 - 120 = 5 seconds, shown as "1", "02", "05".
        intTemp = oProblemBillingDetails.CumulativeTime
        intHours = Math.Floor(intTemp / 3600)
        intMinutes = Math.Floor((intTemp - (intHours * 3600)) / 60)
        intSeconds = intTemp - (intHours * 3600) - (intMinutes * 60)

        txtHour2.Value = intHours.ToString
        txtMin2.Value = intMinutes.ToString("00")
        txtSec2.Value = intSeconds.ToString("00")

        ' Read-only fields are still posted back by the browser, so Update_BillingDetails can read
        ' this row while the user cannot type into it.
        txtHour2.Attributes.Add("readonly", "true")
        txtMin2.Attributes.Add("readonly", "true")
        txtSec2.Attributes.Add("readonly", "true")

        intTemp = oProblemBillingDetails.CumulativeAuditTime
        intHours = Math.Floor(intTemp / 3600)
        intMinutes = Math.Floor((intTemp - (intHours * 3600)) / 60)
        intSeconds = intTemp - (intHours * 3600) - (intMinutes * 60)

        txtHour3.Value = intHours.ToString
        txtMin3.Value = intMinutes.ToString("00")
        txtSec3.Value = intSeconds.ToString("00")

        txtHour3.Attributes.Add("readonly", "true")
        txtMin3.Attributes.Add("readonly", "true")
        txtSec3.Attributes.Add("readonly", "true")


        intTemp = oProblemBillingDetails.EstimatedTime
        intHours = Math.Floor(intTemp / 3600)
        intMinutes = Math.Floor((intTemp - (intHours * 3600)) / 60)
        intSeconds = intTemp - (intHours * 3600) - (intMinutes * 60)

        txtHour4.Value = intHours.ToString
        txtMin4.Value = intMinutes.ToString("00")
        txtSec4.Value = intSeconds.ToString("00")

        ' The pattern adds thousands separators and two decimals, so 1234.5 is shown as
        ' "1,234.50".
        txtCharge.Value = Format(oProblemBillingDetails.Charge, "##,##0.00")
        txtQuote.Value = Format(oProblemBillingDetails.Quote, "##,##0.00")

        txtRefNum.Value = oProblemBillingDetails.RefNum
        txtNotes.Value = oProblemBillingDetails.Notes

        oProblemBillingDetails = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Saves the form to the problem's billing record and always returns True. Non-numeric entries
    ''' fall back to 0, and audit logs are written only when intActionCount is above zero.
    ''' </summary>
    Public Function Update_BillingDetails(ByVal intActionCount As Integer, ByVal oProblemDetails As ProblemDetails, ByVal oGlobalSettings As GlobalSettings, ByVal intSiteID As Integer) As Boolean
        Dim oProblemBillingDetails As ProblemBillingDetails = New ProblemBillingDetails
        Dim intCumulativeTime As Integer = 0
        Dim intAuditTime As Integer = 0
        Dim intEstimatedTime As Integer = 0

        oProblemBillingDetails.ProblemID = oProblemDetails.ProblemID
        oProblemBillingDetails.SiteID = intSiteID
        oProblemBillingDetails.ConnectionString = oGlobalSettings.ConnectionString
        ' A single bit is set for the site, so site 3 gives 8. CInt fits this in an Integer only
        ' for site IDs 0 to 30.
        Dim intSysReplication As Integer = CInt(2 ^ intSiteID)
        oProblemBillingDetails.SysReplication = intSysReplication

        ' The list values are "0", "1" and "2", so a numeric value is one of those codes. Anything
        ' else is stored as 0, unassigned.
        If IsNumeric(lstCompany.Value) Then
            oProblemBillingDetails.BilledTo = lstCompany.Value
        Else
            oProblemBillingDetails.BilledTo = 0
        End If

        If cboxBill.Checked Then
            oProblemBillingDetails.ChargeType = 1
        Else
            oProblemBillingDetails.ChargeType = 0
        End If

        If IsNumeric(txtNumTransactions.Value) Then
            oProblemBillingDetails.NumTransactions = txtNumTransactions.Value
        Else
            oProblemBillingDetails.NumTransactions = 0
        End If

        If IsNumeric(txtCharge.Value) Then
            oProblemBillingDetails.Charge = CDec(txtCharge.Value)
        Else
            oProblemBillingDetails.Charge = CDec(0.00)
        End If

        oProblemBillingDetails.ChargeCompany = ""

        ' Bill-to code 1 takes the problem's CompanyName and code 2 the ReqCompanyName. Any other
        ' code leaves the empty string set just above.
        If oProblemBillingDetails.BilledTo = 1 Then
            oProblemBillingDetails.ChargeCompany = oProblemDetails.CompanyName
        End If
        If oProblemBillingDetails.BilledTo = 2 Then
            oProblemBillingDetails.ChargeCompany = oProblemDetails.ReqCompanyName
        End If

        If IsNumeric(txtQuote.Value) Then
            oProblemBillingDetails.Quote = CDec(txtQuote.Value)
        Else
            oProblemBillingDetails.Quote = CDec(0.00)
        End If

        oProblemBillingDetails.SLA = ""
        ' SLA follows the same code mapping, using Username for code 1 and ReqUsername for code 2.
        If oProblemBillingDetails.BilledTo = 1 Then
            oProblemBillingDetails.SLA = oProblemDetails.Username
        End If
        If oProblemBillingDetails.BilledTo = 2 Then
            oProblemBillingDetails.SLA = oProblemDetails.ReqUsername
        End If

        oProblemBillingDetails.RefNum = txtRefNum.Value
        oProblemBillingDetails.Notes = txtNotes.Value

        'set the Audit Time (Cumulative Audit Time) - is saved in audit log table - total time needed for all the tasks!

        intAuditTime = 0

        ' Each of hours, minutes and seconds is added only when numeric, so 0 hours, 15 minutes
        ' and a blank seconds box give 900 seconds.
        If IsNumeric(txtHour1.Value) Then
            intAuditTime = intAuditTime + (CInt(txtHour1.Value) * 3600)
        End If
        If IsNumeric(txtMin1.Value) Then
            intAuditTime = intAuditTime + (CInt(txtMin1.Value) * 60)
        End If
        If IsNumeric(txtSec1.Value) Then
            intAuditTime = intAuditTime + CInt(txtSec1.Value)
        End If


        intCumulativeTime = 0

        ' Row 2 is the stored cumulative time written out by Display_BillingDetails, read back
        ' here as seconds.
        If IsNumeric(txtHour2.Value) Then
            intCumulativeTime = intCumulativeTime + (CInt(txtHour2.Value) * 3600)
        End If
        If IsNumeric(txtMin2.Value) Then
            intCumulativeTime = intCumulativeTime + (CInt(txtMin2.Value) * 60)
        End If
        If IsNumeric(txtSec2.Value) Then
            intCumulativeTime = intCumulativeTime + CInt(txtSec2.Value)
        End If

        'check the setAsCumulative checkbox. if it is checked then simply copy the new total time (from audit since that was reset) to the cumulative time
        If cboxSetAsCumulative.Checked = False Then
            intCumulativeTime = intCumulativeTime + intAuditTime
        Else
            intCumulativeTime = intAuditTime
        End If

        oProblemBillingDetails.CumulativeTime = intCumulativeTime


        'set the Estimated Time
        intEstimatedTime = 0

        ' The estimate is taken straight from row 4 and has no link to the audit or cumulative
        ' times.
        If IsNumeric(txtHour4.Value) Then
            intEstimatedTime = intEstimatedTime + (CInt(txtHour4.Value) * 3600)
        End If
        If IsNumeric(txtMin4.Value) Then
            intEstimatedTime = intEstimatedTime + (CInt(txtMin4.Value) * 60)
        End If
        If IsNumeric(txtSec4.Value) Then
            intEstimatedTime = intEstimatedTime + CInt(txtSec4.Value)
        End If

        oProblemBillingDetails.EstimatedTime = intEstimatedTime

        'Update the BillingDetails with all the Changed Fields!
        oProblemBillingDetails.SetBillingDetails()

        'finally Log the auditentries!
        If intActionCount > 0 Then
            ' Logging runs after SetBillingDetails and gets the time entered in this edit rather
            ' than the new cumulative total.
            oProblemBillingDetails.GenerateAuditLogs(intActionCount, intAuditTime)
        End If

        oProblemBillingDetails = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Disables every input and the btnSetAsCharge button, and always returns True.
    ''' </summary>
    Public Function SetReadOnly() As Boolean
        lstCompany.Disabled = True
        cboxBill.Disabled = True
        txtNumTransactions.Disabled = True
        txtHour1.Disabled = True
        txtHour2.Disabled = True
        txtHour3.Disabled = True
        txtHour4.Disabled = True
        txtMin1.Disabled = True
        txtMin2.Disabled = True
        txtMin3.Disabled = True
        txtMin4.Disabled = True
        txtSec1.Disabled = True
        txtSec2.Disabled = True
        txtSec3.Disabled = True
        txtSec4.Disabled = True
        cboxSetAsCumulative.Disabled = True
        txtCharge.Disabled = True
        txtQuote.Disabled = True
        btnSetAsCharge.Disabled = True
        txtRefNum.Disabled = True
        txtNotes.Disabled = True

        Return True
    End Function

#End Region

End Class
