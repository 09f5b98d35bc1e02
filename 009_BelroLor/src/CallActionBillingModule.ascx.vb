' A user control that shows and saves one task's billing record through a TaskBillingDetails
' object. Display_BillingDetails loads the record by task ID and fills the company list, billing
' checkbox, counts, money fields and three sets of hour/minute/second boxes. Update_BillingDetails
' reads the same controls back, turns each time set into whole seconds and writes the record. Set
' 1 holds time to add, set 2 the stored cumulative total and set 4 the estimate. SetReadOnly
' disables the inputs Update reads, plus btnSetAsCharge.
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Public Class CallActionBillingModule
    Inherits System.Web.UI.UserControl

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
        'Put user code to initialize the page here
    End Sub
    'Added Functions
    Public Function Display_BillingDetails(ByVal objTaskDetails As TaskDetails, ByVal objCallDetails As CallDetails, ByVal oGlobalSettings As GlobalSettings) As Boolean
        Dim objTaskBillingDetails As New AlreRen.belroLor.Library.TaskBillingDetails
        Dim lngHours As Integer = 0
        Dim lngMins As Integer = 0
        Dim lngSecs As Integer = 0
        Dim intIndex As Integer = 0
        Dim BilledTo As Integer = 0

        With objTaskBillingDetails
            .ConnectionString = oGlobalSettings.ConnectionString
            ' Caption text comes from the SysLabels lookup on the global settings, keyed by fixed
            ' label names.
            lblCustLabel1.Text = oGlobalSettings.SysLabels("SysLabel12")
            lblCustLabel2.Text = oGlobalSettings.SysLabels("SysLabel13")
            lblCustLabel3.Text = oGlobalSettings.SysLabels("SysLabel14")

            ' A blank key text on the call is shown as "Not Assigned" instead of an empty label.
            If objCallDetails.Key1Text <> "" Then lblKey1.Text = objCallDetails.Key1Text Else lblKey1.Text = "Not Assigned"
            If objCallDetails.Key2Text <> "" Then lblKey2.Text = objCallDetails.Key2Text Else lblKey2.Text = "Not Assigned"
            If objCallDetails.Key3Text <> "" Then lblKey3.Text = objCallDetails.Key3Text Else lblKey3.Text = "Not Assigned"

            .TaskID = objTaskDetails.TaskID
            ' ConnectionString and TaskID must be set before this call, which fills the properties
            ' read below.
            .GetBillingDetails()

            BilledTo = .BilledTo
            lstCompany.Items.Clear()
            ' The item values 0, 1 and 2 match the BilledTo codes that Update_BillingDetails uses
            ' to choose the charge company and SLA.
            lstCompany.Items.Add(New ListItem("{ Unassigned }", "0"))
            lstCompany.Items.Add(New ListItem("Primary", "1"))
            lstCompany.Items.Add(New ListItem("Secondary", "2"))
            lstCompany.DataBind()

            ' If BilledTo is 0 or matches no item, no index is set and the list keeps its default
            ' selection.
            If BilledTo <> 0 Then
                intIndex = lstCompany.Items.IndexOf((lstCompany.Items.FindByValue(BilledTo.ToString)))
                If intIndex <> -1 Then lstCompany.SelectedIndex = intIndex
            End If

            ' Only a ChargeType of 1 ticks the box. Update writes back 1 or 0 from it.
            If .ChargeType = 1 Then
                cboxBill.Checked = True
            Else
                cboxBill.Checked = False
            End If
            txtNumTransactions.Value = .NumTransactions.ToString

            ' The "time to add" boxes start at zero on every display, so a save adds nothing
            ' unless the user types a value.
            txtHour1.Value = "0"
            txtMin1.Value = "00"
            txtSec1.Value = "00"

            Dim lngCumulativeTime As Integer = .CumulativeTime
            ' Seconds split into parts. For example, 3725 gives Floor(1.03) = 1 hour, Floor(125 /
            ' 60) = 2 minutes and 125 - 120 = 5 seconds, shown as 1, 02, 05.
            lngHours = Math.Floor(lngCumulativeTime / 3600)
            lngMins = Math.Floor((lngCumulativeTime - (lngHours * 3600)) / 60)
            lngSecs = (lngCumulativeTime - (lngHours * 3600)) - (lngMins * 60)
            txtHour2.Value = lngHours.ToString
            txtMin2.Value = lngMins.ToString("00")
            txtSec2.Value = lngSecs.ToString("00")

            ' A readonly attribute blocks typing but still posts the value back, which Update
            ' relies on to rebuild the total.
            txtHour2.Attributes.Add("readonly", "true")
            txtMin2.Attributes.Add("readonly", "true")
            txtSec2.Attributes.Add("readonly", "true")

            Dim lngEstimatedTime As Integer = .EstimatedTime
            lngHours = Math.Floor(lngEstimatedTime / 3600)
            lngMins = Math.Floor((lngEstimatedTime - (lngHours * 3600)) / 60)
            lngSecs = (lngEstimatedTime - (lngHours * 3600)) - (lngMins * 60)
            txtHour4.Value = lngHours.ToString
            txtMin4.Value = lngMins.ToString("00")
            txtSec4.Value = lngSecs.ToString("00")

            ' Shows at least one integer digit, group separators and two decimals. For example,
            ' 1234.5 becomes "1,234.50".
            txtCharge.Value = Format(.Charge, "##,##0.00")

            txtQuote.Value = Format(.Quote, "##,##0.00")
            txtRefNum.Value = .RefNum
            txtNotes.Value = .Notes
        End With
        objTaskBillingDetails = Nothing

        Return True
    End Function
    Public Function Update_BillingDetails(ByVal objTaskDetails As TaskDetails, ByVal objCallDetails As CallDetails, ByVal oGlobalSettings As GlobalSettings, ByVal intSiteID As Integer) As Boolean
        Dim objTaskBillingDetails As New AlreRen.belroLor.Library.TaskBillingDetails
        Dim lngTotalCumulativeTime As Integer
        Dim lngTotalTime1 As Integer
        Dim lngTotalTime2 As Integer

        lngTotalTime1 = 0
        lngTotalTime2 = 0
        lngTotalCumulativeTime = 0
        With objTaskBillingDetails
            .ConnectionString = oGlobalSettings.ConnectionString
            .TaskID = objTaskDetails.TaskID
            .SiteID = intSiteID
            ' Each site maps to one bit. For example, site 3 gives 2 ^ 3 = 8.
            .SysReplication = 2 ^ intSiteID

            'billed to
            If IsNumeric(lstCompany.Value) Then .BilledTo = CInt(lstCompany.Value) Else .BilledTo = 0
            'billing Option
            If cboxBill.Checked = True Then .ChargeType = 1 Else .ChargeType = 0
            'num transactions
            If IsNumeric(txtNumTransactions.Value) Then .NumTransactions = CInt(txtNumTransactions.Value) Else .NumTransactions = 0
            'charge
            If IsNumeric(txtCharge.Value) Then .Charge = CDec(txtCharge.Value) Else .Charge = 0
            ' ChargeCompany stays empty unless BilledTo is 1, which takes the call's CompanyName,
            ' or 2, which takes ReqCompanyName.
            .ChargeCompany = ""
            If .BilledTo = 1 Then .ChargeCompany = objCallDetails.CompanyName
            If .BilledTo = 2 Then .ChargeCompany = objCallDetails.ReqCompanyName
            'quote
            If IsNumeric(txtQuote.Value) Then .Quote = CDec(txtQuote.Value) Else .Quote = 0
            ' SLA follows the same choice, using Username for 1 and ReqUsername for 2.
            .SLA = ""
            If .BilledTo = 1 Then .SLA = objCallDetails.Username
            If .BilledTo = 2 Then .SLA = objCallDetails.ReqUsername
            'ref num
            .RefNum = txtRefNum.Value
            'notes
            .Notes = txtNotes.Value

            'added cumulative time
            lngTotalTime1 = 0
            ' Each non-numeric box adds nothing. For example, 1 hour, 30 minutes and "x" seconds
            ' give 5400 seconds.
            If IsNumeric(txtHour1.Value) Then lngTotalTime1 = lngTotalTime1 + (CInt(txtHour1.Value) * 3600)
            If IsNumeric(txtMin1.Value) Then lngTotalTime1 = lngTotalTime1 + (CInt(txtMin1.Value) * 60)
            If IsNumeric(txtSec1.Value) Then lngTotalTime1 = lngTotalTime1 + CInt(txtSec1.Value)

            'current cumulative time
            lngTotalTime2 = 0
            ' This rebuilds the stored total from the read-only boxes that Display_BillingDetails
            ' filled.
            If IsNumeric(txtHour2.Value) Then lngTotalTime2 = lngTotalTime2 + (CInt(txtHour2.Value) * 3600)
            If IsNumeric(txtMin2.Value) Then lngTotalTime2 = lngTotalTime2 + (CInt(txtMin2.Value) * 60)
            If IsNumeric(txtSec2.Value) Then lngTotalTime2 = lngTotalTime2 + CInt(txtSec2.Value)

            'recalculate
            If cboxSetAsCumulative.Checked = False Then lngTotalTime2 = lngTotalTime2 + lngTotalTime1 Else lngTotalTime2 = lngTotalTime1

            ' With cboxSetAsCumulative unchecked, the added time is summed onto the total. With it
            ' checked, the added time replaces the total. For example, a stored 3600 and an added
            ' 600 give 4200 or 600.
            lngTotalCumulativeTime = lngTotalTime2

            .CumulativeTime = lngTotalCumulativeTime
            'esti time
            lngTotalTime1 = 0
            ' The estimate is rebuilt only from set 4 and replaces the old estimate rather than
            ' adding to it.
            If IsNumeric(txtHour4.Value) Then lngTotalTime1 = lngTotalTime1 + (CInt(txtHour4.Value) * 3600)
            If IsNumeric(txtMin4.Value) Then lngTotalTime1 = lngTotalTime1 + (CInt(txtMin4.Value) * 60)
            If IsNumeric(txtSec4.Value) Then lngTotalTime1 = lngTotalTime1 + CInt(txtSec4.Value)

            .EstimatedTime = lngTotalTime1

            ' This writes every property assigned above for the task and site. The function
            ' returns True without checking the outcome.
            .SetBillingDetails()
        End With
        Return True

    End Function
    ''' <summary>
    ''' Disabled, unlike readonly, also leaves these fields out of a browser postback.
    ''' </summary>
    Public Function SetReadOnly() As Boolean
        lstCompany.Disabled = True
        cboxBill.Disabled = True
        txtNumTransactions.Disabled = True
        txtHour1.Disabled = True
        txtHour2.Disabled = True
        txtHour4.Disabled = True
        txtMin1.Disabled = True
        txtMin2.Disabled = True
        txtMin4.Disabled = True
        txtSec1.Disabled = True
        txtSec2.Disabled = True
        txtSec4.Disabled = True
        cboxSetAsCumulative.Disabled = True
        txtCharge.Disabled = True
        txtQuote.Disabled = True
        btnSetAsCharge.Disabled = True
        txtRefNum.Disabled = True
        txtNotes.Disabled = True

        Return True
    End Function
End Class
