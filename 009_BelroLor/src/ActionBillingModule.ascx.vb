' Shows and saves the billing record of a task in a user control. Display_BillingDetails loads the
' billing record by TaskID and fills the company list, charge checkbox, counts, money fields and
' two hour/minute/second groups. It also fills the three key labels from the parent call, problem
' or change request, chosen by RecordTypeID. Update_BillingDetails reads the same controls back as
' posted, turns the times into seconds, looks up the parent record again for the company and user
' names, and saves with SetBillingDetails. SetReadOnly disables the inputs and the set-as-charge
' button.
Imports System.Web.UI.WebControls

Public Class ActionBillingModule
    Inherits System.Web.UI.UserControl

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


    End Sub

    ''' <summary>
    ''' Needs a TaskDetails carrying TaskID, RecordTypeID and RecordID, and settings carrying
    ''' ConnectionString and the SysLabels entries read below. It returns True on every path that
    ''' finishes.
    ''' </summary>
    Public Function Display_BillingDetails(ByVal objTaskDetails As AlreRen.belroLor.Library.TaskDetails, ByVal oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings) As Boolean
        '
        ' This function displays the billing details view.
        '
        Dim objBillingDetails As New AlreRen.belroLor.Library.TaskBillingDetails

        ' These hour, minute and second holders are reused for both time conversions below, so
        ' each conversion overwrites the last one's values.
        Dim intHour As Integer = 0
        Dim intMin As Integer = 0
        Dim intSec As Integer = 0
        Dim intTotalSec As Integer = 0

        Dim intBilledTo As Integer = 0
        Dim intIndex As Integer = 0

        objBillingDetails.ConnectionString = oGlobalSettings.ConnectionString

        '
        ' Show labels.
        '
        lblCustLabel1.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel12"))
        lblCustLabel2.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel13"))
        lblCustLabel3.Text = CStr(oGlobalSettings.SysLabels.Item("SysLabel14"))

        '
        ' Get key details from the Call.
        ' 
        Select Case objTaskDetails.RecordTypeID
            ' Only record types 1, 4 and 8 are looked up here. Any other RecordTypeID leaves the
            ' three key labels with whatever text they already had.
            Case 1
                Dim objCallDet As New AlreRen.belroLor.Library.CallDetails
                objCallDet.ConnectionString = oGlobalSettings.ConnectionString
                objCallDet.CallID = objTaskDetails.RecordID
                objCallDet.GetCallDetails()
                ' An empty key text is shown as "Not Assigned" rather than a blank label.
                If objCallDet.Key1Text <> "" Then
                    lblKey1.Text = objCallDet.Key1Text
                Else
                    lblKey1.Text = "Not Assigned"
                End If
                If objCallDet.Key2Text <> "" Then
                    lblKey2.Text = objCallDet.Key2Text
                Else
                    lblKey2.Text = "Not Assigned"
                End If
                If objCallDet.Key3Text <> "" Then
                    lblKey3.Text = objCallDet.Key3Text
                Else
                    lblKey3.Text = "Not Assigned"
                End If
                objCallDet = Nothing
            Case 4
                Dim objProblemDet As New AlreRen.belroLor.Library.ProblemDetails
                objProblemDet.ConnectionString = oGlobalSettings.ConnectionString
                objProblemDet.ProblemID = objTaskDetails.RecordID
                objProblemDet.GetProblemDetails()
                If objProblemDet.Key1Text <> "" Then
                    lblKey1.Text = objProblemDet.Key1Text
                Else
                    lblKey1.Text = "Not Assigned"
                End If
                If objProblemDet.Key2Text <> "" Then
                    lblKey2.Text = objProblemDet.Key2Text
                Else
                    lblKey2.Text = "Not Assigned"
                End If
                If objProblemDet.Key3Text <> "" Then
                    lblKey3.Text = objProblemDet.Key3Text
                Else
                    lblKey3.Text = "Not Assigned"
                End If
                objProblemDet = Nothing
            Case 8

                Dim objChangeRequestDet As New AlreRen.belroLor.Library.ChangeRequestDetails
                objChangeRequestDet.ConnectionString = oGlobalSettings.ConnectionString
                ' For change requests the record ID is passed as text through ChangeRequest, while
                ' Update_BillingDetails sets ChangeRequestID instead.
                objChangeRequestDet.ChangeRequest = CStr(objTaskDetails.RecordID)
                objChangeRequestDet.GetChangeRequestDetails()
                If objChangeRequestDet.Key1Text <> "" Then
                    lblKey1.Text = objChangeRequestDet.Key1Text
                Else
                    lblKey1.Text = "Not Assigned"
                End If
                If objChangeRequestDet.Key2Text <> "" Then
                    lblKey2.Text = objChangeRequestDet.Key2Text
                Else
                    lblKey2.Text = "Not Assigned"
                End If
                If objChangeRequestDet.Key3Text <> "" Then
                    lblKey3.Text = objChangeRequestDet.Key3Text
                Else
                    lblKey3.Text = "Not Assigned"
                End If
                objChangeRequestDet = Nothing
        End Select

        objBillingDetails.TaskID = objTaskDetails.TaskID

        ' ConnectionString and TaskID must both be set before this call, since the properties read
        ' below come from it.
        objBillingDetails.GetBillingDetails()

        intBilledTo = objBillingDetails.BilledTo

        ' The list is rebuilt on every call with the fixed values 0, 1 and 2.
        ' Update_BillingDetails relies on them: 1 picks the record's company and user, and 2 picks
        ' the requester's.
        lstCompany.Items.Clear()

        lstCompany.Items.Add(New ListItem("{ Unassigned }", "0"))
        lstCompany.Items.Add(New ListItem("Primary", "1"))
        lstCompany.Items.Add(New ListItem("Secondary", "2"))

        lstCompany.DataBind()


        ' A BilledTo of 0, or one that matches no item value, leaves the selection as it stands.
        If intBilledTo <> 0 Then
            intIndex = lstCompany.Items.IndexOf(lstCompany.Items.FindByValue(intBilledTo.ToString))
            If intIndex <> -1 Then
                lstCompany.SelectedIndex = intIndex
            End If
        End If

        ' Only ChargeType 1 ticks the box. Update_BillingDetails writes back 1 or 0, so any other
        ' stored value becomes 0 once the form is saved.
        If objBillingDetails.ChargeType = 1 Then
            cboxBill.Checked = True
        Else
            cboxBill.Checked = False
        End If

        txtNumTransactions.Value = objBillingDetails.NumTransactions.ToString

        ' The hidden extra-time fields start at zero on every display. Update_BillingDetails adds
        ' them to, or puts them in place of, the cumulative total.
        txtHour1.Value = "0"
        txtMin1.Value = "00"
        txtSec1.Value = "00"

        '
        ' Format the seconds to the H:M:S format.
        '
        intTotalSec = objBillingDetails.CumulativeTime

        '
        ' Get the Hours.
        '
        intHour = CInt(Math.Floor(intTotalSec / 3600))

        '
        ' Get the remaining minutes.
        '
        intMin = CInt(Math.Floor((intTotalSec - intHour * 3600) / 60))

        '
        ' Get the remaining seconds.
        '
        intSec = intTotalSec - (intHour * 3600) - (intMin * 60)



        ' The seconds are split by whole hours, then whole minutes of the remainder. For example,
        ' 3725 seconds gives 1 hour, floor(125 / 60) = 2 minutes and 5 seconds, shown as "1", "02"
        ' and "05". Hours are not padded or capped at 24.
        txtHour2.Value = intHour.ToString
        txtMin2.Value = intMin.ToString("00")
        txtSec2.Value = intSec.ToString("00")
        ' These fields are made readonly rather than disabled, so the browser still posts them and
        ' Update_BillingDetails can read the shown total back.
        txtHour2.Attributes.Add("readonly", "true")
        txtMin2.Attributes.Add("readonly", "true")
        txtSec2.Attributes.Add("readonly", "true")

        '
        ' Format the seconds to the H:M:S format.
        '
        intTotalSec = objBillingDetails.EstimatedTime

        '
        ' Get the Hours.
        '
        intHour = CInt(Math.Floor(intTotalSec / 3600))

        '
        ' Get the remaining minutes.
        '
        intMin = CInt(Math.Floor((intTotalSec - intHour * 3600) / 60))

        '
        ' Get the remaining seconds.
        '
        intSec = intTotalSec - (intHour * 3600) - (intMin * 60)

        ' The estimated time uses the same split, but these fields stay editable.
        txtHour4.Value = intHour.ToString
        txtMin4.Value = intMin.ToString("00")
        txtSec4.Value = intSec.ToString("00")
        ' The format adds group separators and two decimals, for example 1234.5 shows as
        ' "1,234.50". Update_BillingDetails parses it back with IsNumeric and CDec.
        txtCharge.Value = Format(objBillingDetails.Charge, "##,##0.00")
        txtQuote.Value = Format(objBillingDetails.Quote, "##,##0.00")

        txtRefNum.Value = objBillingDetails.RefNum
        txtNotes.Value = objBillingDetails.Notes

        objBillingDetails = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Builds a fresh billing object from the posted control values and saves it. It does not
    ''' reload the stored record first, so every field it sets replaces the stored value. It returns
    ''' True on every path that finishes.
    ''' </summary>
    Public Function Update_BillingDetails(ByVal objTaskDetails As AlreRen.belroLor.Library.TaskDetails, ByVal oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings, ByVal intSiteID As Integer) As Boolean
        '
        ' Initialize variables
        '
        Dim objBillingDetails As New AlreRen.belroLor.Library.TaskBillingDetails

        Dim intSec As Integer = 0
        Dim intCumSec As Integer = 0
        Dim intEstSec As Integer = 0


        objBillingDetails.ConnectionString = oGlobalSettings.ConnectionString
        objBillingDetails.TaskID = objTaskDetails.TaskID
        objBillingDetails.SiteID = intSiteID
        ' One bit per site, so site 3 gives 8. CInt raises an overflow for a site ID of 31 or
        ' more, since 2^31 is beyond Integer.
        objBillingDetails.SysReplication = CInt(2 ^ intSiteID)


        ' Here and in the fields below, a non-numeric posted value is saved as 0 instead of
        ' raising an error.
        If IsNumeric(lstCompany.Value) Then
            objBillingDetails.BilledTo = CInt(lstCompany.Value)
        Else
            objBillingDetails.BilledTo = 0
        End If

        If cboxBill.Checked = True Then
            objBillingDetails.ChargeType = 1
        Else
            objBillingDetails.ChargeType = 0
        End If

        If IsNumeric(txtNumTransactions.Value) Then
            objBillingDetails.NumTransactions = CInt(txtNumTransactions.Value)
        Else
            objBillingDetails.NumTransactions = 0
        End If

        If IsNumeric(txtCharge.Value) Then
            objBillingDetails.Charge = CDec(txtCharge.Value)
        Else
            objBillingDetails.Charge = 0
        End If

        '
        ' Get related company names for SLA.
        '
        Dim sCallComp As String = String.Empty
        Dim sCallReqComp As String = String.Empty
        Dim sCallUser As String = String.Empty
        Dim sCallReqUser As String = String.Empty

        ' The parent record is looked up again to get its company and user names. For any
        ' RecordTypeID other than 1, 4 or 8 the four names stay empty.
        Select Case objTaskDetails.RecordTypeID
            Case 1
                Dim oCall As New AlreRen.belroLor.Library.CallDetails()
                oCall.ConnectionString = oGlobalSettings.ConnectionString
                oCall.CallID = objTaskDetails.RecordID
                oCall.GetCallDetails()

                sCallComp = oCall.CompanyName
                sCallReqComp = oCall.ReqCompanyName
                sCallUser = oCall.Username
                sCallReqUser = oCall.ReqUsername

            Case 4
                Dim oProb As New AlreRen.belroLor.Library.ProblemDetails()
                oProb.ConnectionString = oGlobalSettings.ConnectionString
                oProb.ProblemID = objTaskDetails.RecordID
                oProb.GetProblemDetails()

                sCallComp = oProb.CompanyName
                sCallReqComp = oProb.ReqCompanyName
                sCallUser = oProb.Username
                sCallReqUser = oProb.ReqUsername

            Case 8
                Dim oCHG As New AlreRen.belroLor.Library.ChangeRequestDetails()
                oCHG.ConnectionString = oGlobalSettings.ConnectionString
                oCHG.ChangeRequestID = objTaskDetails.RecordID
                oCHG.GetChangeRequestDetails()

                sCallComp = oCHG.CompanyName
                sCallReqComp = oCHG.ReqCompanyName
                sCallUser = oCHG.Username
                sCallReqUser = oCHG.ReqUsername

        End Select

        ' BilledTo 1 charges the record's company and 2 the requester's company. Any other value,
        ' including 0, leaves ChargeCompany empty.
        objBillingDetails.ChargeCompany = ""
        If objBillingDetails.BilledTo = 1 Then
            objBillingDetails.ChargeCompany = sCallComp
        End If
        If objBillingDetails.BilledTo = 2 Then
            objBillingDetails.ChargeCompany = sCallReqComp
        End If

        If IsNumeric(txtQuote.Value) Then
            objBillingDetails.Quote = CDec(txtQuote.Value)
        Else
            objBillingDetails.Quote = 0
        End If

        ' SLA is filled with a user name, not a company name, using the same 1/2 choice as
        ' ChargeCompany.
        objBillingDetails.SLA = ""
        If objBillingDetails.BilledTo = 1 Then
            objBillingDetails.SLA = sCallUser
        End If
        If objBillingDetails.BilledTo = 2 Then
            objBillingDetails.SLA = sCallReqUser
        End If

        objBillingDetails.RefNum = txtRefNum.Value
        objBillingDetails.Notes = txtNotes.Value

        '
        ' Get the hidden time and add to cumulative time.
        '
        intCumSec = 0

        ' The hidden extra time is summed into seconds, skipping any part that is not numeric. For
        ' example, 0:15:30 gives 930. CInt rounds decimal input, so a minute value of "1.5" counts
        ' as 2 minutes.
        If IsNumeric(txtHour1.Value) Then
            intCumSec = intCumSec + CInt(txtHour1.Value) * 3600
        End If

        If IsNumeric(txtMin1.Value) Then
            intCumSec = intCumSec + CInt(txtMin1.Value) * 60
        End If

        If IsNumeric(txtSec1.Value) Then
            intCumSec = intCumSec + CInt(txtSec1.Value)
        End If

        '
        ' Get the cumulative time.
        '
        intSec = 0
        ' This rebuilds the seconds from the readonly cumulative fields filled by
        ' Display_BillingDetails.
        If IsNumeric(txtHour2.Value) Then
            intSec = intSec + CInt(txtHour2.Value) * 3600
        End If
        If IsNumeric(txtMin2.Value) Then
            intSec = intSec + CInt(txtMin2.Value) * 60
        End If
        If IsNumeric(txtSec2.Value) Then
            intSec = intSec + CInt(txtSec2.Value)
        End If

        ' When the box is unchecked, the extra time is added: 3725 + 930 = 4655. When it is
        ' checked, the extra time replaces the stored total, so 930 is saved.
        If cboxSetAsCumulative.Checked = False Then
            intSec = intSec + intCumSec
        Else
            intSec = intCumSec
        End If

        objBillingDetails.CumulativeTime = intSec

        '
        ' Get the estimated time.
        '
        intEstSec = 0
        ' The estimated time is taken only from its own fields and replaces the stored value
        ' outright, with no adding.
        If IsNumeric(txtHour4.Value) Then
            intEstSec = intEstSec + CInt(txtHour4.Value) * 3600
        End If
        If IsNumeric(txtMin4.Value) Then
            intEstSec = intEstSec + CInt(txtMin4.Value) * 60
        End If
        If IsNumeric(txtSec4.Value) Then
            intEstSec = intEstSec + CInt(txtSec4.Value)
        End If


        objBillingDetails.EstimatedTime = intEstSec

        '
        ' Submit 
        '
        objBillingDetails.SetBillingDetails()

        ' The result is always True, so callers learn nothing about the save from it.
        Return True

    End Function

    ''' <summary>
    ''' Sets Disabled on each input and on the set-as-charge button. It does not change the readonly
    ''' attributes set during display, and it always returns True.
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
