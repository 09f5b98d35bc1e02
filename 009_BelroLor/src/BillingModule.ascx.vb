Public Class BillingModule
    Inherits System.Web.UI.UserControl

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        '   Control Initialization
        '   Contained in a method so the designer does not try to screw with it
        '
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '
        '   Page Initialization
        '
    End Sub
    '
    '   Functions
    '
    Function Display_BillingDetails(ByVal objCallDetails As AlreRen.belroLor.Library.CallDetails, ByVal oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings) As Boolean
        '
        '   Display_BillingDetails displays ALL the billing details from CallDetails and BillingDetails
        '
        '   <objCallDetails> is a completely loaded CallDetails objects
        '   <oGlobalSettings> is the current Global Settings of the application
        '
        Dim objBillingDetails As New AlreRen.belroLor.Library.BillingDetails1
        Dim lngHours As Integer = 0
        Dim lngMins As Integer = 0
        Dim lngSecs As Integer = 0
        Dim intIndex As Integer = 0
        Dim lngTime As Integer = 0
        Dim intBilledTo As Integer = 0

        objBillingDetails.ConnectionString = oGlobalSettings.ConnectionString

        '   Get Labels
        lblCustLabel1.Text = oGlobalSettings.SysLabels("SysLabel12")
        lblCustLabel2.Text = oGlobalSettings.SysLabels("SysLabel13")
        lblCustLabel3.Text = oGlobalSettings.SysLabels("SysLabel14")
        lblCharge.Text = System.Globalization.CultureInfo.CurrentUICulture.NumberFormat.CurrencySymbol + " Charge"   'Set the currency symbols based on web.config file

        '   Get Key Names
        If objCallDetails.Key1Text <> "" Then
            lblKey1.Text = objCallDetails.Key1Text
        Else
            lblKey1.Text = "Not Assigned"
        End If
        If objCallDetails.Key2Text <> "" Then
            lblKey2.Text = objCallDetails.Key2Text
        Else
            lblKey2.Text = "Not Assigned"
        End If
        If objCallDetails.Key3Text <> "" Then
            lblKey3.Text = objCallDetails.Key3Text
        Else
            lblKey3.Text = "Not Assigned"
        End If

        '   Get Billing Details
        objBillingDetails.CallID = objCallDetails.CallID
        objBillingDetails.GetBillingDetails()

        intBilledTo = objBillingDetails.BilledTo

        'Set up Company list
        lstCompany.Items.Clear()
        ' The value "0" matches a BilledTo of 0, and being first it is the default selection.
        lstCompany.Items.Add(New System.Web.UI.WebControls.ListItem("{ Unassigned }", "0"))   '[1.2.1] On Billing page show when not assigned first
        lstCompany.Items.Add(New System.Web.UI.WebControls.ListItem("Primary", "1"))
        lstCompany.Items.Add(New System.Web.UI.WebControls.ListItem("Secondary", "2"))
        lstCompany.DataBind()    'New in [1.4.1]

        ' Nothing is 0 for an Integer, so a BilledTo of 0 skips the search and leaves the first
        ' item, "{ Unassigned }", selected.
        If Not (intBilledTo = Nothing) Then
            ' If no item has this value, FindByValue gives Nothing, IndexOf returns -1 and the
            ' selection is left unchanged.
            intIndex = lstCompany.Items.IndexOf(lstCompany.Items.FindByValue(intBilledTo.ToString))
            If (intIndex <> -1) Then
                lstCompany.SelectedIndex = intIndex
            End If
        End If

        '   Get Time values
        If objBillingDetails.ChargeType = 1 Then
            ' Only a ChargeType of 1 checks the box. Any other stored value shows as not
            ' chargeable.
            cboxBill.Checked = True   '[1.4.3] If bill is checked is now 1 then checked
        Else
            cboxBill.Checked = False  '[1.4.3] If bill is checked is now 0 then unchecked.
        End If

        txtNumTransactions.Value = objBillingDetails.NumTransactions.ToString

        ' The audit entry fields start at zero on every display. Update_BillingDetails adds them
        ' to the stored total, so keeping an earlier entry would add it twice.
        txtHour1.Value = "0"    'Reset on page load
        txtMin1.Value = "00"    'Reset on page load
        txtSec1.Value = "00"    'Reset on page load

        lngTime = objBillingDetails.CumulativeTime
        ' Math.Floor returns a Double that is narrowed to Integer here. For 3725 seconds this
        ' gives 1 hour, 2 minutes and 5 seconds, shown as "1", "02" and "05".
        lngHours = Math.Floor(lngTime / 3600)
        lngMins = Math.Floor((lngTime - (lngHours * 3600)) / 60)
        lngSecs = lngTime - (lngHours * 3600) - (lngMins * 60)
        txtHour2.Value = lngHours.ToString
        txtMin2.Value = lngMins.ToString("00")   'Added Text Formating
        txtSec2.Value = lngSecs.ToString("00")
        ' Cumulative and audit totals are display only. Saving takes the cumulative time from the
        ' stored record, not from these fields.
        txtHour2.Attributes.Add("readonly", "true")  '[1.4.1] Set Hour/min/sec to Read only
        txtMin2.Attributes.Add("readonly", "true")
        txtSec2.Attributes.Add("readonly", "true")

        lngTime = objBillingDetails.CumulativeAuditTime  'New in [1.4.4] Get the total time time
        lngHours = Math.Floor(lngTime / 3600)
        lngMins = Math.Floor((lngTime - (lngHours * 3600)) / 60)
        lngSecs = lngTime - (lngHours * 3600) - (lngMins * 60)
        txtHour3.Value = lngHours.ToString
        txtMin3.Value = lngMins.ToString("00")   'Added Text Formating
        txtSec3.Value = lngSecs.ToString("00")
        txtHour3.Attributes.Add("readonly", "true")
        txtMin3.Attributes.Add("readonly", "true")
        txtSec3.Attributes.Add("readonly", "true")

        lngTime = objBillingDetails.EstimatedTime
        lngHours = Math.Floor(lngTime / 3600)
        lngMins = Math.Floor((lngTime - (lngHours * 3600)) / 60)
        lngSecs = lngTime - (lngHours * 3600) - (lngMins * 60)
        txtHour4.Value = lngHours.ToString
        txtMin4.Value = lngMins.ToString("00")
        txtSec4.Value = lngSecs.ToString("00")

        ' With this format 1234.5 shows as "1,234.50". On save, IsNumeric and CType read the
        ' grouping separator back.
        txtCharge.Value = Format(objBillingDetails.Charge, "##,##0.00")
        txtQuote.Value = Format(objBillingDetails.Quote, "##,##0.00")
        txtRefNum.Value = objBillingDetails.RefNum
        txtNotes.Value = objBillingDetails.Notes
        '   End of Display_BillingDetails
        objBillingDetails = Nothing
        Return True
    End Function     'Display_BillingDetails()

    ''' <summary>
    ''' This always returns True. Non-numeric entries are saved as zero rather than rejected.
    ''' </summary>
    Function Update_BillingDetails(ByVal intActionCount As Integer, ByVal objCallDetails As AlreRen.belroLor.Library.CallDetails, ByVal oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings, ByVal intSiteID As Integer) As Boolean
        '   Update_BillingDetails updates BillingDetails to database
        '
        '   <intSiteID> The current site the user is logged in under
        '   <oGlobalSettings> is the current Global Settings of the application
        '
        Dim objBillingDetails As New AlreRen.belroLor.Library.BillingDetails1
        Dim lngCumTime As Integer = 0
        Dim lngEstTime As Integer = 0
        Dim lngAuditTime As Integer = 0

        With objBillingDetails
            .CallID = objCallDetails.CallID
            .SiteID = intSiteID
            .ConnectionString = oGlobalSettings.ConnectionString
            ' The site number becomes a power of two, so site 3 gives 8. The ^ operator yields a
            ' Double.
            .SysReplication = 2 ^ intSiteID

            ' A missing or non-numeric selection is saved as 0, the "{ Unassigned }" value.
            If IsNumeric(lstCompany.Value) Then
                .BilledTo = CType(lstCompany.Value, Integer)
            Else
                .BilledTo = 0
            End If
            If cboxBill.Checked Then .ChargeType = 1 Else .ChargeType = 0

            If IsNumeric(txtNumTransactions.Value) Then
                .NumTransactions = CType(txtNumTransactions.Value, Integer)
            Else
                .NumTransactions = 0
            End If

            If IsNumeric(txtCharge.Value) Then
                .Charge = CType(txtCharge.Value, Decimal)
            Else
                .Charge = 0
            End If
            .ChargeCompany = ""

            ' Only BilledTo values 1 and 2 fill ChargeCompany and SLA. Value 1 uses the call's
            ' company and user, value 2 uses the requester's, and any other value leaves both
            ' empty.
            If .BilledTo = 1 Then
                .ChargeCompany = objCallDetails.CompanyName
            End If
            If .BilledTo = 2 Then
                .ChargeCompany = objCallDetails.ReqCompanyName
            End If

            If IsNumeric(txtQuote.Value) Then
                .Quote = CType(txtQuote.Value, Decimal)
            Else
                .Quote = 0
            End If
            .SLA = ""
            'Check for whether or not we should be saving the values of the logged in user or requestor.
            If .BilledTo = 1 Then
                .SLA = objCallDetails.Username
            End If
            If .BilledTo = 2 Then
                .SLA = objCallDetails.ReqUsername
            End If

            .RefNum = txtRefNum.Value
            .Notes = txtNotes.Value

            '[1.4.3] Need to calculate the audit time.
            lngAuditTime = 0
            ' Each part is optional and a non-numeric part counts as zero. Minutes and seconds are
            ' not limited to 59, so 0:90:00 gives 5400 seconds.
            If IsNumeric(txtHour1.Value) Then lngAuditTime += CType(txtHour1.Value, Integer) * 3600
            If IsNumeric(txtMin1.Value) Then lngAuditTime += CType(txtMin1.Value, Integer) * 60
            If IsNumeric(txtSec1.Value) Then lngAuditTime += CType(txtSec1.Value, Integer)

            '[1.4.3] Start from the stored cumulative time of the call
            Dim objStoredBilling As New AlreRen.belroLor.Library.BillingDetails1
            objStoredBilling.ConnectionString = oGlobalSettings.ConnectionString
            objStoredBilling.CallID = objCallDetails.CallID
            objStoredBilling.GetBillingDetails()
            lngCumTime = objStoredBilling.CumulativeTime
            objStoredBilling = Nothing

            ' Stored 3600 seconds plus an entry of 0:30:00 saves 5400. With cboxSetAsCumulative
            ' checked, the entry replaces the total and 1800 is saved.
            If Not (cboxSetAsCumulative.Checked) Then
                '[1.4.3] Apply Audit Time to Cumulative Time
                lngCumTime += lngAuditTime
            Else
                lngCumTime = lngAuditTime
            End If

            .CumulativeTime = lngCumTime

            lngEstTime = 0
            If IsNumeric(txtHour4.Value) Then lngEstTime += CType(txtHour4.Value, Integer) * 3600
            If IsNumeric(txtMin4.Value) Then lngEstTime += CType(txtMin4.Value, Integer) * 60
            If IsNumeric(txtSec4.Value) Then lngEstTime += CType(txtSec4.Value, Integer)
            .EstimatedTime = lngEstTime

            .SetBillingDetails()
            ' Audit logs are written after the billing record is saved, and only when
            ' intActionCount is above zero.
            If intActionCount > 0 Then
                .GenerateAuditLogs(intActionCount, lngAuditTime) '[1.4.4] Populate the audit table.//1.4.5 Change
            End If
        End With
        Return True
    End Function     'Update_BillingDetails()

    ''' <summary>
    ''' This disables every input and the set-as-charge button, and it always returns True.
    ''' </summary>
    Function SetReadOnly() As Boolean
        '   SetReadOnly makes the Billing Details controls read only (disable them)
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
    End Function    'SetReadOnly()

End Class
