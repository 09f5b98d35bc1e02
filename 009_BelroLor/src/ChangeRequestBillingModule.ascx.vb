' Shows a change request's billing record in a form and writes the edited form back. The host
' calls Display_BillingDetails to load the record into the controls, Update_BillingDetails to
' rebuild the record from the posted controls and save it, and SetReadOnly to lock the form. Both
' load and save build their own Library.ChangeRequestBillingDetails object, so the controls are
' the only state shared between calls. Times are stored as whole seconds and shown as hour, minute
' and second boxes, so the two methods split and rebuild them in step.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor

#Region "Change_Request Billing Module"
'''--------------------------------------------------------------------------------------------------
'''      Project	:	belroLor
'''
'''     Namespace	:	BelroLor
''' 		Class	:	ChangeRequestBillingModule
'''--------------------------------------------------------------------------------------------------
'''
''' 	Description	:	Displays and updates the billing details of a change request.
''' 					Inherits from the System.Web.UI.UserControl Class.
''' 
'''--------------------------------------------------------------------------------------------------
''' <summary>
''' ChangeRequestBillingModule
''' </summary>
''' <remarks>
''' </remarks>
Partial Public Class ChangeRequestBillingModule
    Inherits System.Web.UI.UserControl

#Region " Web Form Designer Generated Code "

#End Region

#Region " Page Class Declarations "

#End Region

#Region " Page Event Handlers "

    '''--------------------------------------------------------------------------------------------------
    '''
    ''' Procedure   :    Page_Load
    ''' Description :    <PageOverview>
    '''
    ''' Parameters  :   ByVal sender As System.Object
    '''                 ByVal e As System.EventArgs
    ''' 
    ''' Returns     :   null
    ''' 
    '''--------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' The Page_Load event handler on this User Control
    ''' </summary>
    ''' <param name="sender">The object reference that raised the <c>Page_Load</c> event.</param>
    ''' <param name="e">The <c>EventArgs</c> object passed to the <c>Page_Load</c> event handler</param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
#End Region

#Region " User Control Subs and Methods "
    ''' <summary>
    ''' Display_BillingDetails
    ''' </summary>
    ''' <param name="oChangeRequestDetails">oChangeRequestDetails</param>
    ''' <param name="oGlobalSettings">oGlobalSettings</param>
    ''' <returns>True/False</returns>
    ''' <permissions>
    '''       Library.ChangeRequestBillingDetails = BILLING.PERMLVL_READORWRITE 
    ''' </permissions>
    ''' <remarks></remarks>
    Public Function Display_BillingDetails(ByVal oChangeRequestDetails As Library.ChangeRequestDetails, ByVal oGlobalSettings As Library.GlobalSettings) As Boolean
        ' Loads the record and fills every billing control from it. The connection string and
        ' ChangeRequestID must be set before GetBillingDetails is called. The method has no error
        ' handling, so it returns True whenever it finishes and any failure surfaces as an
        ' exception.
        Dim clsChangeRequestBilling As New Library.ChangeRequestBillingDetails
        Dim intAuditCumulative As Integer = 0
        Dim intTimeDiffHours As Integer = 0
        Dim intTimeDiffMinutes As Integer = 0
        Dim intTimeDiffSeconds As Integer = 0
        Dim intBilledTo As Integer = 0
        Dim i As Integer = 0

        clsChangeRequestBilling.ConnectionString = oGlobalSettings.ConnectionString

        ' The three custom key captions come from system labels 12 to 14, and each key value shows
        ' "Not Assigned" when its text is empty.
        lblCustLabel1.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel12"))
        lblCustLabel2.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel13"))
        lblCustLabel3.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel14"))
        If oChangeRequestDetails.Key1Text <> "" Then
            lblKey1.Text = oChangeRequestDetails.Key1Text
        Else
            lblKey1.Text = "Not Assigned"
        End If
        If oChangeRequestDetails.Key2Text <> "" Then
            lblKey2.Text = oChangeRequestDetails.Key2Text
        Else
            lblKey2.Text = "Not Assigned"
        End If
        If oChangeRequestDetails.Key3Text <> "" Then
            lblKey3.Text = oChangeRequestDetails.Key3Text
        Else
            lblKey3.Text = "Not Assigned"
        End If
        clsChangeRequestBilling.ChangeRequestID = oChangeRequestDetails.ChangeRequestID
        clsChangeRequestBilling.GetBillingDetails()

        ' BilledTo is read after the fetch and later matched against the list values 0, 1 and 2.
        intBilledTo = clsChangeRequestBilling.BilledTo

        'load the company lists
        lstCompany.Items.Clear()
        ' The list is cleared first so that repeated calls do not add the three entries again. The
        ' values 0, 1 and 2 are the BilledTo codes that Update_BillingDetails reads back.
        lstCompany.Items.Add(New ListItem("{ Unassigned }", "0"))
        lstCompany.Items.Add(New ListItem("Primary", "1"))
        lstCompany.Items.Add(New ListItem("Secondary", "2"))
        lstCompany.DataBind()
        '	select the current company
        If intBilledTo <> 0 Then
            ' FindByValue returns Nothing for an unknown code, and IndexOf then gives -1. In that
            ' case the selection is left alone, as it is when BilledTo is 0.
            i = lstCompany.Items.IndexOf(lstCompany.Items.FindByValue(intBilledTo.ToString))
            If i <> -1 Then
                lstCompany.SelectedIndex = i
            End If
        End If

        ' Only ChargeType 1 ticks the box, and any other stored value shows it unticked.
        If clsChangeRequestBilling.ChargeType = 1 Then
            cboxBill.Checked = True
        Else
            cboxBill.Checked = False
        End If


        txtNumTransactions.Value = clsChangeRequestBilling.NumTransactions.ToString


        ' The first set of time boxes always starts at 0:00:00 because it holds new time to be
        ' added on save, not a stored value.
        txtHour1.Value = "0"
        txtMin1.Value = "00"
        txtSec1.Value = "00"

        'div up the cumulative time
        intAuditCumulative = clsChangeRequestBilling.CumulativeTime
        ' Because the "/" operator gives a Double, Floor is needed to get whole hours and minutes.
        ' For example, 3725 seconds gives 1 hour, then floor(125/60) = 2 minutes, then 5 seconds,
        ' shown as "1", "02", "05".
        intTimeDiffHours = CInt(Math.Floor(intAuditCumulative / 3600))
        intTimeDiffMinutes = CInt(Math.Floor((intAuditCumulative - intTimeDiffHours * 3600) / 60))
        intTimeDiffSeconds = (intAuditCumulative - intTimeDiffHours * 3600 - intTimeDiffMinutes * 60)

        txtHour2.Value = intTimeDiffHours.ToString
        txtMin2.Value = intTimeDiffMinutes.ToString("00")
        txtSec2.Value = intTimeDiffSeconds.ToString("00")
        ' The readonly attribute stops users typing in these boxes, but their values are still
        ' posted back. Update_BillingDetails reads them as the base cumulative time.
        txtHour2.Attributes.Add("readonly", "true")
        txtMin2.Attributes.Add("readonly", "true")
        txtSec2.Attributes.Add("readonly", "true")

        'div up the audit time
        intAuditCumulative = clsChangeRequestBilling.CumulativeAuditTime
        ' The audit time is only displayed here. Update_BillingDetails never reads the third set
        ' of boxes.
        intTimeDiffHours = CInt(Math.Floor(intAuditCumulative / 3600))
        intTimeDiffMinutes = CInt(Math.Floor((intAuditCumulative - intTimeDiffHours * 3600) / 60))
        intTimeDiffSeconds = (intAuditCumulative - intTimeDiffHours * 3600 - intTimeDiffMinutes * 60)


        txtHour3.Value = intTimeDiffHours.ToString
        txtMin3.Value = intTimeDiffMinutes.ToString("00")
        txtSec3.Value = intTimeDiffSeconds.ToString("00")
        txtHour3.Attributes.Add("readonly", "true")
        txtMin3.Attributes.Add("readonly", "true")
        txtSec3.Attributes.Add("readonly", "true")

        'div up the estimated time
        intAuditCumulative = clsChangeRequestBilling.EstimatedTime
        ' The estimated-time boxes are left editable, and Update_BillingDetails reads them back.
        intTimeDiffHours = CInt(Math.Floor(intAuditCumulative / 3600))
        intTimeDiffMinutes = CInt(Math.Floor((intAuditCumulative - intTimeDiffHours * 3600) / 60))
        intTimeDiffSeconds = (intAuditCumulative - intTimeDiffHours * 3600 - intTimeDiffMinutes * 60)

        txtHour4.Value = intTimeDiffHours.ToString
        txtMin4.Value = intTimeDiffMinutes.ToString("00")
        txtSec4.Value = intTimeDiffSeconds.ToString("00")

        ' For example, 1234.5 is formatted as "1,234.50".
        txtCharge.Value = Format(clsChangeRequestBilling.Charge, "##,##0.00")
        txtQuote.Value = Format(clsChangeRequestBilling.Quote, "##,##0.00")

        txtRefNum.Value = clsChangeRequestBilling.RefNum

        txtNotes.Value = clsChangeRequestBilling.Notes

        ' Display and save each use a separate billing object, and no object is kept between
        ' calls.
        clsChangeRequestBilling = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Update_BillingDetails
    ''' </summary>
    ''' <param name="intActionCount">intActionCount</param>
    ''' <param name="oChangeRequestDetails">oChangeRequestDetails</param>
    ''' <param name="oGlobalSettings">oGlobalSettings</param>
    ''' <param name="intSiteId">intSiteId</param>
    ''' <returns>True/False</returns>
    ''' <permissions>
    '''       Library.ChangeRequestBillingDetails = BILLING.PERMLVL_READORWRITE 
    ''' </permissions>
    ''' <remarks></remarks>
    Public Function Update_BillingDetails(ByVal intActionCount As Integer, ByVal oChangeRequestDetails As Library.ChangeRequestDetails, ByVal oGlobalSettings As Library.GlobalSettings, ByVal intSiteID As Integer) As Boolean
        ' Rebuilds the billing record from the posted controls, saves it, and then writes audit
        ' logs. Every property must be set before SetBillingDetails is called. Like the display
        ' method, it returns True whenever it completes.
        Dim clsChangeRequestBilling As New Library.ChangeRequestBillingDetails

        Dim intAuditCumulative As Integer = 0

        Dim intTimeDiff As Integer = 0
        Dim intEstimatedTime As Integer = 0

        clsChangeRequestBilling.ChangeRequestID = oChangeRequestDetails.ChangeRequestID
        clsChangeRequestBilling.SiteID = intSiteID
        clsChangeRequestBilling.ConnectionString = oGlobalSettings.ConnectionString
        ' The operator ^ returns a Double, so CInt converts it. Site 3 gives 8, a value with only
        ' that site's bit set. From site 31 upward the result no longer fits an Integer, and CInt
        ' throws an OverflowException.
        clsChangeRequestBilling.SysReplication = CInt(2 ^ intSiteID)


        'set the audit log fields
        If IsNumeric(lstCompany.Value) Then
            ' A non-numeric selection is saved as 0, the unassigned code.
            clsChangeRequestBilling.BilledTo = CInt(lstCompany.Value)
        Else
            clsChangeRequestBilling.BilledTo = 0
        End If

        If cboxBill.Checked Then
            clsChangeRequestBilling.ChargeType = 1
        Else
            clsChangeRequestBilling.ChargeType = 0
        End If

        If IsNumeric(txtNumTransactions.Value) Then
            clsChangeRequestBilling.NumTransactions = CInt(txtNumTransactions.Value)
        Else
            clsChangeRequestBilling.NumTransactions = 0
        End If

        If IsNumeric(txtCharge.Value) Then
            clsChangeRequestBilling.Charge = CDec(txtCharge.Value)
        Else
            clsChangeRequestBilling.Charge = 0
        End If

        ' BilledTo 1 takes the company and user of the change request, and BilledTo 2 takes the
        ' requesting company and user. Any other code leaves both fields as empty strings.
        clsChangeRequestBilling.ChargeCompany = ""
        If clsChangeRequestBilling.BilledTo = 1 Then
            clsChangeRequestBilling.ChargeCompany = oChangeRequestDetails.CompanyName
        End If
        If clsChangeRequestBilling.BilledTo = 2 Then
            clsChangeRequestBilling.ChargeCompany = oChangeRequestDetails.ReqCompanyName
        End If
        If IsNumeric(txtQuote.Value) Then
            clsChangeRequestBilling.Quote = CDec(txtQuote.Value)
        Else
            clsChangeRequestBilling.Quote = 0
        End If
        clsChangeRequestBilling.SLA = ""

        If clsChangeRequestBilling.BilledTo = 1 Then
            clsChangeRequestBilling.SLA = oChangeRequestDetails.Username
        End If
        If clsChangeRequestBilling.BilledTo = 2 Then
            clsChangeRequestBilling.SLA = oChangeRequestDetails.ReqUsername
        End If

        clsChangeRequestBilling.RefNum = txtRefNum.Value
        clsChangeRequestBilling.Notes = txtNotes.Value

        'concat the audit timer box
        intTimeDiff = 0
        ' Non-numeric boxes add nothing. CInt rounds fractional input to the nearest even integer,
        ' so "1.5" hours counts as 2 hours, which is 7200 seconds.
        If IsNumeric(txtHour1.Value) Then intTimeDiff = intTimeDiff + CInt(txtHour1.Value) * 3600
        If IsNumeric(txtMin1.Value) Then intTimeDiff = intTimeDiff + CInt(txtMin1.Value) * 60
        If IsNumeric(txtSec1.Value) Then intTimeDiff = intTimeDiff + CInt(txtSec1.Value)

        'concat the cumulative timer box
        intAuditCumulative = 0
        ' This reads back the read-only cumulative boxes filled by Display_BillingDetails.
        If IsNumeric(txtHour2.Value) Then intAuditCumulative = intAuditCumulative + CInt(txtHour2.Value) * 3600
        If IsNumeric(txtMin2.Value) Then intAuditCumulative = intAuditCumulative + CInt(txtMin2.Value) * 60
        If IsNumeric(txtSec2.Value) Then intAuditCumulative = intAuditCumulative + CInt(txtSec2.Value)

        ' When the box is unticked, the new time is added to the total: a cumulative 1:00:00
        ' (3600) plus a new 0:30:00 (1800) saves 5400. When the box is ticked, the new time
        ' replaces the total, so 1800 is saved.
        If Not cboxSetAsCumulative.Checked Then
            intAuditCumulative = intAuditCumulative + intTimeDiff
        Else
            'check box was checked, so the new audit time difference becomes the cumulative time
            intAuditCumulative = intTimeDiff
        End If
        clsChangeRequestBilling.CumulativeTime = intAuditCumulative


        intEstimatedTime = 0
        If IsNumeric(txtHour4.Value) Then intEstimatedTime = intEstimatedTime + CInt(txtHour4.Value) * 3600
        If IsNumeric(txtMin4.Value) Then intEstimatedTime = intEstimatedTime + CInt(txtMin4.Value) * 60
        If IsNumeric(txtSec4.Value) Then intEstimatedTime = intEstimatedTime + CInt(txtSec4.Value)

        clsChangeRequestBilling.EstimatedTime = intEstimatedTime

        ' The record is saved before any audit logs are written, and the log call is skipped when
        ' intActionCount is zero or negative.
        clsChangeRequestBilling.SetBillingDetails()

        'generate the audit log
        If intActionCount > 0 Then clsChangeRequestBilling.GenerateAuditLogs(intActionCount, intTimeDiff)

        clsChangeRequestBilling = Nothing

        Return True
    End Function

    ''' <summary>
    ''' SetReadOnly
    ''' </summary>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    Public Function SetReadOnly() As Boolean

        ' Disables every input and the set-as-charge button. Browsers do not submit disabled
        ' fields, so a later save would read default or empty values from these controls. It
        ' always returns True.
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
#End Region
