' Takes every queue setting posted from the queue management page and writes it back to storage
' through a QueueDetails object. Set_QueueDetails first turns the queue, default group and default
' user inputs into integers, with 0 for anything non-numeric. It then sets ConnectionString and
' QueueID and calls GetQueueDetails before any other property is assigned. It copies the form
' controls onto the object and ends with SetQueueDetails, so the order is load, overwrite, save.
' The template IDs and the SMTP password are assigned only under conditions, so when those
' conditions fail the object keeps whatever it held after GetQueueDetails. The method uses
' strConnect, oGlobalSettings and oUtils, which are members of the page class outside this method.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library
Imports System.Math


Partial Public Class manage_queue
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reads all inputs synchronously and saves them. Conversion failures inside CInt or in
    ''' implicit string-to-number assignments are not caught here, so they surface to the caller.
    ''' </summary>
    Public Sub Set_QueueDetails()
        ' Implicit string-to-Integer conversion runs only after IsNumeric passes. For example,
        ' "12" becomes 12 and "" or "abc" becomes 0. A fractional entry such as "12.7" rounds to
        ' 13. A numeric string too large for Integer passes IsNumeric but throws an
        ' OverflowException on conversion.
        Dim inQueueID As Integer = 0
        If (IsNumeric(txtQueueID.Value)) Then
            inQueueID = txtQueueID.Value
        Else
            inQueueID = 0
        End If

        Dim inGroupID As Integer = 0
        Dim inUserID As Integer = 0
        ' The skill group and user come straight from Request.Form by field name, not from server
        ' controls. If the field is missing, Request.Form returns Nothing, IsNumeric returns
        ' False, and the ID falls back to 0.
        If (IsNumeric(Request.Form("lstSkillGroup"))) Then
            inGroupID = Request.Form("lstSkillGroup")
        Else
            inGroupID = 0
        End If

        ' Uses the same rule as the group: a posted "5" gives user 5, and a blank selection gives
        ' 0.
        If (IsNumeric(Request.Form("lstUser"))) Then
            inUserID = Request.Form("lstUser")
        Else
            inUserID = 0
        End If

        ' ConnectionString and QueueID must be set before GetQueueDetails, because that call runs
        ' against the queue identified by inQueueID.
        Dim oQueueDetails = New AlreRen.belroLor.Library.QueueDetails
        oQueueDetails.ConnectionString = strConnect
        oQueueDetails.QueueID = inQueueID
        oQueueDetails.GetQueueDetails()
        ' Text inputs are copied exactly as entered. This method does no trimming, length check or
        ' validation.
        oQueueDetails.QueueName = txtQueueName.Text
        oQueueDetails.QueueDescription = txtQueueDesc.Text
        oQueueDetails.PrimaryDisplayName = txtPrimaryDisplayName.Text
        oQueueDetails.PrimaryAddress = txtPrimaryAdd.Text
        oQueueDetails.SecondaryDisplayName = txtSecondaryDisplayName.Text
        oQueueDetails.SecondaryAddress = txtSecondaryAdd.Text
        oQueueDetails.TertiaryDisplayName = txtTertiaryDisplayName.Text
        oQueueDetails.TertiaryAddress = txtTertiaryAdd.Text
        oQueueDetails.QueueSignature = txtQueueSignature.Text
        ' Each SelectedItem.Value is a string, and it is handed to the property as is. If a list
        ' has no items, SelectedItem is Nothing and reading .Value throws.
        oQueueDetails.PriorityStart = lstQueuePriority.SelectedItem.Value
        oQueueDetails.DefaultGroupID = inGroupID
        oQueueDetails.DefaultUserID = inUserID
        oQueueDetails.TimeShift = lstTimeShift.SelectedItem.Value
        oQueueDetails.EnableClientAccess = cboxClientAccess.Checked
        oQueueDetails.QueueStatus = cboxQueueStatus.Checked
        oQueueDetails.Timezone = lstTimezone.SelectedItem.Value
        oQueueDetails.DDAlert = lstDDAlert.SelectedItem.Value
        oQueueDetails.ESDAlert = lstESDAlert.SelectedItem.Value
        oQueueDetails.ProblemDDAlert = lstProblemDDAlert.SelectedItem.Value
        oQueueDetails.ProblemESDAlert = lstProblemESDAlert.SelectedItem.Value
        oQueueDetails.ChangeRequestDDAlert = lstRFCDDAlert.SelectedItem.Value
        oQueueDetails.ChangeRequestESDAlert = lstRFCESDAlert.SelectedItem.Value
        oQueueDetails.StartHour = lstStartHour.SelectedItem.Value
        oQueueDetails.StartMin = lstStartMin.SelectedItem.Value
        oQueueDetails.EndHour = lstEndHour.SelectedItem.Value
        oQueueDetails.EndMin = lstEndMin.SelectedItem.Value
        oQueueDetails.OnlyWeekDays = cboxOnlyWeekdays.Checked
        oQueueDetails.OpenConfirmationOnAutoLog = cboxOpenConfirmationOnAutoLog.Checked
        ' The ten priority levels are addressed by index 1 through 10 in every per-priority
        ' collection below. CInt throws if an option value is not numeric, and a value such as "3"
        ' gives 3.
        oQueueDetails.VisualAlert(1) = CInt(lstAlert1.SelectedItem.Value)
        oQueueDetails.VisualAlert(2) = CInt(lstAlert2.SelectedItem.Value)
        oQueueDetails.VisualAlert(3) = CInt(lstAlert3.SelectedItem.Value)
        oQueueDetails.VisualAlert(4) = CInt(lstAlert4.SelectedItem.Value)
        oQueueDetails.VisualAlert(5) = CInt(lstAlert5.SelectedItem.Value)
        oQueueDetails.VisualAlert(6) = CInt(lstAlert6.SelectedItem.Value)
        oQueueDetails.VisualAlert(7) = CInt(lstAlert7.SelectedItem.Value)
        oQueueDetails.VisualAlert(8) = CInt(lstAlert8.SelectedItem.Value)
        oQueueDetails.VisualAlert(9) = CInt(lstAlert9.SelectedItem.Value)
        oQueueDetails.VisualAlert(10) = CInt(lstAlert10.SelectedItem.Value)
        ' Colour entries are copied verbatim, one per priority slot, with the same 1 to 10
        ' indexing as the alerts.
        oQueueDetails.VisualAlertColour(1) = txtAlert1Colour.Text
        oQueueDetails.VisualAlertColour(2) = txtAlert2Colour.Text
        oQueueDetails.VisualAlertColour(3) = txtAlert3Colour.Text
        oQueueDetails.VisualAlertColour(4) = txtAlert4Colour.Text
        oQueueDetails.VisualAlertColour(5) = txtAlert5Colour.Text
        oQueueDetails.VisualAlertColour(6) = txtAlert6Colour.Text
        oQueueDetails.VisualAlertColour(7) = txtAlert7Colour.Text
        oQueueDetails.VisualAlertColour(8) = txtAlert8Colour.Text
        oQueueDetails.VisualAlertColour(9) = txtAlert9Colour.Text
        oQueueDetails.VisualAlertColour(10) = txtAlert10Colour.Text
        ' The display labels come from controls read through .Value rather than .Text. Either way
        ' the raw string is stored.
        oQueueDetails.PriorityDisplayLabel(1) = txtDisplayLabel1.Value
        oQueueDetails.PriorityDisplayLabel(2) = txtDisplayLabel2.Value
        oQueueDetails.PriorityDisplayLabel(3) = txtDisplayLabel3.Value
        oQueueDetails.PriorityDisplayLabel(4) = txtDisplayLabel4.Value
        oQueueDetails.PriorityDisplayLabel(5) = txtDisplayLabel5.Value
        oQueueDetails.PriorityDisplayLabel(6) = txtDisplayLabel6.Value
        oQueueDetails.PriorityDisplayLabel(7) = txtDisplayLabel7.Value
        oQueueDetails.PriorityDisplayLabel(8) = txtDisplayLabel8.Value
        oQueueDetails.PriorityDisplayLabel(9) = txtDisplayLabel9.Value
        oQueueDetails.PriorityDisplayLabel(10) = txtDisplayLabel10.Value
        ' A blank or non-numeric minutes entry assigns Nothing, which becomes 0 if the element
        ' type is a plain Integer. Otherwise CInt converts the entry: "90" gives 90 and "90.6"
        ' rounds to 91. The same pattern repeats for slots 2 to 10.
        If IsNumeric(txtNumMins1.Value) Then
            oQueueDetails.PriorityNumMins(1) = CInt(txtNumMins1.Value)
        Else
            oQueueDetails.PriorityNumMins(1) = Nothing
        End If
        If IsNumeric(txtNumMins2.Value) Then
            oQueueDetails.PriorityNumMins(2) = CInt(txtNumMins2.Value)
        Else
            oQueueDetails.PriorityNumMins(2) = Nothing
        End If
        If IsNumeric(txtNumMins3.Value) Then
            oQueueDetails.PriorityNumMins(3) = CInt(txtNumMins3.Value)
        Else
            oQueueDetails.PriorityNumMins(3) = Nothing
        End If
        If IsNumeric(txtNumMins4.Value) Then
            oQueueDetails.PriorityNumMins(4) = CInt(txtNumMins4.Value)
        Else
            oQueueDetails.PriorityNumMins(4) = Nothing
        End If
        If IsNumeric(txtNumMins5.Value) Then
            oQueueDetails.PriorityNumMins(5) = CInt(txtNumMins5.Value)
        Else
            oQueueDetails.PriorityNumMins(5) = Nothing
        End If
        If IsNumeric(txtNumMins6.Value) Then
            oQueueDetails.PriorityNumMins(6) = CInt(txtNumMins6.Value)
        Else
            oQueueDetails.PriorityNumMins(6) = Nothing
        End If
        If IsNumeric(txtNumMins7.Value) Then
            oQueueDetails.PriorityNumMins(7) = CInt(txtNumMins7.Value)
        Else
            oQueueDetails.PriorityNumMins(7) = Nothing
        End If
        If IsNumeric(txtNumMins8.Value) Then
            oQueueDetails.PriorityNumMins(8) = CInt(txtNumMins8.Value)
        Else
            oQueueDetails.PriorityNumMins(8) = Nothing
        End If
        If IsNumeric(txtNumMins9.Value) Then
            oQueueDetails.PriorityNumMins(9) = CInt(txtNumMins9.Value)
        Else
            oQueueDetails.PriorityNumMins(9) = Nothing
        End If
        If IsNumeric(txtNumMins10.Value) Then
            oQueueDetails.PriorityNumMins(10) = CInt(txtNumMins10.Value)
        Else
            oQueueDetails.PriorityNumMins(10) = Nothing
        End If
        ' Each absolute flag is taken straight from its checkbox, so an unchecked box stores
        ' False.
        oQueueDetails.PriorityAbsolute(1) = cboxAbsolute1.Checked
        oQueueDetails.PriorityAbsolute(2) = cboxAbsolute2.Checked
        oQueueDetails.PriorityAbsolute(3) = cboxAbsolute3.Checked
        oQueueDetails.PriorityAbsolute(4) = cboxAbsolute4.Checked
        oQueueDetails.PriorityAbsolute(5) = cboxAbsolute5.Checked
        oQueueDetails.PriorityAbsolute(6) = cboxAbsolute6.Checked
        oQueueDetails.PriorityAbsolute(7) = cboxAbsolute7.Checked
        oQueueDetails.PriorityAbsolute(8) = cboxAbsolute8.Checked
        oQueueDetails.PriorityAbsolute(9) = cboxAbsolute9.Checked
        oQueueDetails.PriorityAbsolute(10) = cboxAbsolute10.Checked
        ' Escalation alert times follow the same numeric-or-Nothing rule as the priority minutes.
        ' For example, "30" gives 30 and "" gives Nothing.
        If IsNumeric(txtEAlertTime1.Value) Then
            oQueueDetails.EscalationAlertTime(1) = CInt(txtEAlertTime1.Value)
        Else
            oQueueDetails.EscalationAlertTime(1) = Nothing
        End If
        If IsNumeric(txtEAlertTime2.Value) Then
            oQueueDetails.EscalationAlertTime(2) = CInt(txtEAlertTime2.Value)
        Else
            oQueueDetails.EscalationAlertTime(2) = Nothing
        End If
        If IsNumeric(txtEAlertTime3.Value) Then
            oQueueDetails.EscalationAlertTime(3) = CInt(txtEAlertTime3.Value)
        Else
            oQueueDetails.EscalationAlertTime(3) = Nothing
        End If
        If IsNumeric(txtEAlertTime4.Value) Then
            oQueueDetails.EscalationAlertTime(4) = CInt(txtEAlertTime4.Value)
        Else
            oQueueDetails.EscalationAlertTime(4) = Nothing
        End If
        If IsNumeric(txtEAlertTime5.Value) Then
            oQueueDetails.EscalationAlertTime(5) = CInt(txtEAlertTime5.Value)
        Else
            oQueueDetails.EscalationAlertTime(5) = Nothing
        End If
        If IsNumeric(txtEAlertTime6.Value) Then
            oQueueDetails.EscalationAlertTime(6) = CInt(txtEAlertTime6.Value)
        Else
            oQueueDetails.EscalationAlertTime(6) = Nothing
        End If
        If IsNumeric(txtEAlertTime7.Value) Then
            oQueueDetails.EscalationAlertTime(7) = CInt(txtEAlertTime7.Value)
        Else
            oQueueDetails.EscalationAlertTime(7) = Nothing
        End If
        If IsNumeric(txtEAlertTime8.Value) Then
            oQueueDetails.EscalationAlertTime(8) = CInt(txtEAlertTime8.Value)
        Else
            oQueueDetails.EscalationAlertTime(8) = Nothing
        End If
        If IsNumeric(txtEAlertTime9.Value) Then
            oQueueDetails.EscalationAlertTime(9) = CInt(txtEAlertTime9.Value)
        Else
            oQueueDetails.EscalationAlertTime(9) = Nothing
        End If
        If IsNumeric(txtEAlertTime10.Value) Then
            oQueueDetails.EscalationAlertTime(10) = CInt(txtEAlertTime10.Value)
        Else
            oQueueDetails.EscalationAlertTime(10) = Nothing
        End If
        ' Recipient lists are stored as the raw text typed for each of the ten escalation levels.
        ' Any splitting or parsing happens elsewhere.
        oQueueDetails.EscalationRecipients(1) = txtERecipients1.Text
        oQueueDetails.EscalationRecipients(2) = txtERecipients2.Text
        oQueueDetails.EscalationRecipients(3) = txtERecipients3.Text
        oQueueDetails.EscalationRecipients(4) = txtERecipients4.Text
        oQueueDetails.EscalationRecipients(5) = txtERecipients5.Text
        oQueueDetails.EscalationRecipients(6) = txtERecipients6.Text
        oQueueDetails.EscalationRecipients(7) = txtERecipients7.Text
        oQueueDetails.EscalationRecipients(8) = txtERecipients8.Text
        oQueueDetails.EscalationRecipients(9) = txtERecipients9.Text
        oQueueDetails.EscalationRecipients(10) = txtERecipients10.Text
        ' Each notification has a subject and message taken from the form, and its SMS counterpart
        ' is always set to an empty string. Whatever SMS text the object held after loading is
        ' therefore replaced on every save.
        oQueueDetails.OpenSubject = txtOpenSubject.Text
        oQueueDetails.OpenMessage = txtOpenMessage.Text
        oQueueDetails.OpenSMS = ""
        oQueueDetails.ClosedSubject = txtClosedSubject.Text
        oQueueDetails.ClosedMessage = txtClosedMessage.Text
        oQueueDetails.ClosedSMS = ""
        oQueueDetails.QWSubject = txtQWSubject.Text
        oQueueDetails.QWMessage = txtQWMessage.Text
        oQueueDetails.QWSMS = ""
        oQueueDetails.GWSubject = txtGWSubject.Text
        oQueueDetails.GWMessage = txtGWMessage.Text
        oQueueDetails.GWSMS = ""
        oQueueDetails.CWSubject = txtCWSubject.Text
        oQueueDetails.CWMessage = txtCWMessage.Text
        oQueueDetails.CWSMS = ""
        oQueueDetails.CAASubject = txtCAASubject.Text
        oQueueDetails.CAAMessage = txtCAAMessage.Text
        oQueueDetails.CAASMS = ""
        oQueueDetails.DDSubject = txtDDASubject.Text
        oQueueDetails.DDMessage = txtDDAMessage.Text
        oQueueDetails.DDSMS = ""
        oQueueDetails.ESDSubject = txtESDASubject.Text
        oQueueDetails.ESDMessage = txtESDAMessage.Text
        oQueueDetails.ESDSMS = ""
        ' Follows the same subject, message and empty SMS pattern as the groups above, here for
        ' the DDN and E notifications of ordinary calls.
        oQueueDetails.DDNSubject = txtDDNSubject.Text
        oQueueDetails.DDNMessage = txtDDNMessage.Text
        oQueueDetails.DDNSMS = ""
        oQueueDetails.ESubject = txtESubject.Text
        oQueueDetails.EMessage = txtEMessage.Text
        oQueueDetails.ESMS = ""
        ' The problem notifications repeat the call set with Problem-prefixed properties and
        ' control names. Some property names differ from their controls, for example
        ' ProblemPAASubject is read from txtProblemAASubject.
        oQueueDetails.ProblemOpenSubject = txtProblemOpenSubject.Text
        oQueueDetails.ProblemOpenMessage = txtProblemOpenMessage.Text
        oQueueDetails.ProblemOpenSMS = ""
        oQueueDetails.ProblemClosedSubject = txtProblemClosedSubject.Text
        oQueueDetails.ProblemClosedMessage = txtProblemClosedMessage.Text
        oQueueDetails.ProblemClosedSMS = ""
        oQueueDetails.ProblemQWSubject = txtProblemQWSubject.Text
        oQueueDetails.ProblemQWMessage = txtProblemQWMessage.Text
        oQueueDetails.ProblemQWSMS = ""
        oQueueDetails.ProblemGWSubject = txtProblemGWSubject.Text
        oQueueDetails.ProblemGWMessage = txtProblemGWMessage.Text
        oQueueDetails.ProblemGWSMS = ""
        ' The PW notification appears only in the problem set. Its position takes the place of the
        ' CW and CRW notifications used in the other two sets.
        oQueueDetails.ProblemPWSubject = txtProblemPWSubject.Text
        oQueueDetails.ProblemPWMessage = txtProblemPWMessage.Text
        oQueueDetails.ProblemPWSMS = ""
        oQueueDetails.ProblemPAASubject = txtProblemAASubject.Text
        oQueueDetails.ProblemPAAMessage = txtProblemAAMessage.Text
        oQueueDetails.ProblemPAASMS = ""
        oQueueDetails.ProblemDDSubject = txtProblemDDASubject.Text
        oQueueDetails.ProblemDDMessage = txtProblemDDAMessage.Text
        oQueueDetails.ProblemDDSMS = ""
        oQueueDetails.ProblemESDSubject = txtProblemESDASubject.Text
        oQueueDetails.ProblemESDMessage = txtProblemESDAMessage.Text
        oQueueDetails.ProblemESDSMS = ""
        oQueueDetails.ProblemDDNSubject = txtProblemDDNSubject.Text
        oQueueDetails.ProblemDDNMessage = txtProblemDDNMessage.Text
        oQueueDetails.ProblemDDNSMS = ""
        oQueueDetails.ProblemESubject = txtProblemESubject.Text
        oQueueDetails.ProblemEMessage = txtProblemEMessage.Text
        oQueueDetails.ProblemESMS = ""
        ' The change-request notifications map to controls prefixed txtRFC. Where a property has a
        ' CR infix, the control uses RFC instead, for example ChangeRequestCRWSubject is read from
        ' txtRFCRFCWSubject. Control names must be matched exactly when adding fields.
        oQueueDetails.ChangeRequestOpenSubject = txtRFCOpenSubject.Text
        oQueueDetails.ChangeRequestOpenMessage = txtRFCOpenMessage.Text
        oQueueDetails.ChangeRequestOpenSMS = ""
        oQueueDetails.ChangeRequestClosedSubject = txtRFCClosedSubject.Text
        oQueueDetails.ChangeRequestClosedMessage = txtRFCClosedMessage.Text
        oQueueDetails.ChangeRequestClosedSMS = ""
        oQueueDetails.ChangeRequestQWSubject = txtRFCQWSubject.Text
        oQueueDetails.ChangeRequestQWMessage = txtRFCQWMessage.Text
        oQueueDetails.ChangeRequestQWSMS = ""
        oQueueDetails.ChangeRequestGWSubject = txtRFCGWSubject.Text
        oQueueDetails.ChangeRequestGWMessage = txtRFCGWMessage.Text
        oQueueDetails.ChangeRequestGWSMS = ""
        oQueueDetails.ChangeRequestCRWSubject = txtRFCRFCWSubject.Text
        oQueueDetails.ChangeRequestCRWMessage = txtRFCRFCWMessage.Text
        oQueueDetails.ChangeRequestCRWSMS = ""
        oQueueDetails.ChangeRequestCRAASubject = txtRFCAASubject.Text
        oQueueDetails.ChangeRequestCRAAMessage = txtRFCAAMessage.Text
        oQueueDetails.ChangeRequestCRAASMS = ""
        oQueueDetails.ChangeRequestDDSubject = txtRFCDDASubject.Text
        oQueueDetails.ChangeRequestDDMessage = txtRFCDDAMessage.Text
        oQueueDetails.ChangeRequestDDSMS = ""
        oQueueDetails.ChangeRequestESDSubject = txtRFCESDASubject.Text
        oQueueDetails.ChangeRequestESDMessage = txtRFCESDAMessage.Text
        oQueueDetails.ChangeRequestESDSMS = ""
        oQueueDetails.ChangeRequestDDNSubject = txtRFCDDNSubject.Text
        oQueueDetails.ChangeRequestDDNMessage = txtRFCDDNMessage.Text
        oQueueDetails.ChangeRequestDDNSMS = ""
        oQueueDetails.ChangeRequestESubject = txtRFCESubject.Text
        oQueueDetails.ChangeRequestEMessage = txtRFCEMessage.Text
        oQueueDetails.ChangeRequestESMS = ""
        ' The approver notification exists only for change requests and keeps the same empty-SMS
        ' rule.
        oQueueDetails.ChangeRequestApproverNotificationSubject = txtRFCApproverSubject.Text
        oQueueDetails.ChangeRequestApproverNotificationMessage = txtRFCApproverMessage.Text
        oQueueDetails.ChangeRequestApproverNotificationSMS = ""

        ' These queue-wide notifications have no Problem or ChangeRequest variants and are saved
        ' the same way.
        oQueueDetails.WNSubject = txtWNSubject.Text
        oQueueDetails.WNMessage = txtWNMessage.Text
        oQueueDetails.WNSMS = ""
        oQueueDetails.ANSubject = txtANSubject.Text
        oQueueDetails.ANMessage = txtANMessage.Text
        oQueueDetails.ANSMS = ""
        oQueueDetails.AENSubject = txtAENSubject.Text
        oQueueDetails.AENMessage = txtAENMessage.Text
        oQueueDetails.AENSMS = ""
        oQueueDetails.AWPNSubject = txtAWPNSubject.Text
        oQueueDetails.AWPNMessage = txtAWPNMessage.Text
        oQueueDetails.AWPNSMS = ""
        oQueueDetails.AWRPNSubject = txtAWRPNSubject.Text
        oQueueDetails.AWRPNMessage = txtAWRPNMessage.Text
        oQueueDetails.AWRPNSMS = ""

        ' Each template ID is assigned only when its posted value is numeric. If a template
        ' selection is blank or missing, the property is left untouched, unlike the group and user
        ' IDs, which fall back to 0.
        If (IsNumeric(Request.Form("lstUpdateTemplate"))) Then
            oQueueDetails.CallUpdateTemplateID = Request.Form("lstUpdateTemplate")
        End If
        If (IsNumeric(Request.Form("lstReplyTemplate"))) Then
            oQueueDetails.CallReplyTemplateID = Request.Form("lstReplyTemplate")
        End If
        If (IsNumeric(Request.Form("lstForwardTemplate"))) Then
            oQueueDetails.CallForwardTemplateID = Request.Form("lstForwardTemplate")
        End If
        If (IsNumeric(Request.Form("lstCloseTemplate"))) Then
            oQueueDetails.CallCloseTemplateID = Request.Form("lstCloseTemplate")
        End If

        ' The SMTP enable flag and server list are stored as entered. The server text is not split
        ' or checked here.
        oQueueDetails.SMTPStatus = chkSMTPStatus.Checked
        oQueueDetails.SMTPServers = txtSMTPServers.Value

        ' Any non-numeric port is stored as 0, so "587" gives 587 while "" or "smtp" gives 0.
        If (IsNumeric(txtSMTPPort.Value)) Then
            oQueueDetails.SMTPPort = txtSMTPPort.Value
        Else
            oQueueDetails.SMTPPort = 0
        End If

        ' The account name is always copied, even when the password below is not.
        oQueueDetails.SMTPAccount = txtSMTPAccount.Value
        ' The password is written only when the hidden change flag equals "1". Otherwise
        ' SMTPPassword is never assigned, so an untouched password box does not replace the value
        ' the object already holds.
        If (hdnSMTPPWDChange.Value = "1") Then
            ' When the global UNPWDEncryption setting is 1 or 2, the typed password goes through
            ' oUtils.EncryptString before it is stored. For any other setting it is stored as
            ' typed.
            If (oGlobalSettings.UNPWDEncryption = 1 Or oGlobalSettings.UNPWDEncryption = 2) Then
                oQueueDetails.SMTPPassword = oUtils.EncryptString(txtSMTPPassword.Value, "")
            Else
                oQueueDetails.SMTPPassword = txtSMTPPassword.Value
            End If
        End If
        ' The authentication, SSL/TLS and protocol choices are read from each list's .Value. They
        ' are stored as the selected option strings without conversion here.
        oQueueDetails.SMTPAuthentication = lstSMTPAuthentication.Value
        oQueueDetails.SMTPSSLTLS = lstSMTPSSLTLS.Value
        oQueueDetails.SMTPStartTLS = chkSMTPStartTLS.Checked
        ' The date header format and timezone are free-text values, copied without validation.
        oQueueDetails.SMTPDateHeaderFormat = txtSMTPDateHeaderFormat.Value
        oQueueDetails.SMTPDateHeaderTimezone = txtSMTPDateHeaderTimezone.Value
        oQueueDetails.SMTPProtocol = lstMailOutProtocol.Value

        ' SetQueueDetails must come last so that every assignment above is included in the save.
        ' Any property never assigned keeps the value present after GetQueueDetails.
        oQueueDetails.SetQueueDetails()
        ' Clears the local reference once saving is done. No further use of the object follows.
        oQueueDetails = Nothing

    End Sub

End Class
