' Loads one queue's stored settings into the queue management page and fills the dropdowns those
' settings are chosen from. Get_QueueDetails reads a QueueDetails object through the page's
' strConnect and copies each property into a text box, checkbox or list, selecting list entries by
' matching their value. It calls Set_AssignmentList twice, first for the queue's groups and then
' for the users of the default group. List controls must already hold their entries, for example
' from Set_WorkingHours, or no selection can be made. CheckPriority fills each priority row of a
' DataGrid while it binds, and the page fields strConnect, strSQL and blnCloneQueue are shared
' across these methods.
Imports System.Net.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Mail.SmtpMail
Imports System.Configuration
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports AlreRen.belroLor.Library

Partial Class manage_queue
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns what GetQueueDetails reported, but the controls are filled from the object's
    ''' properties whether or not that load found the queue. The queue ID is passed ByRef so that it
    ''' can be reset for cloning at the end.
    ''' </summary>
    Public Function Get_QueueDetails(ByRef intQueueID As Integer) As Boolean
        Dim objDropList As DropDownList = New DropDownList
        Dim objInputText As HtmlControls.HtmlInputText = New HtmlControls.HtmlInputText

        Dim intPriorityID As Integer = 0
        Dim intCounter As Integer = 0
        Dim blnValueFound As Boolean = False
        blnValueFound = False

        Dim objQueue As AlreRen.belroLor.Library.QueueDetails = New AlreRen.belroLor.Library.QueueDetails
        objQueue.ConnectionString = strConnect
        objQueue.QueueID = intQueueID
        ' ConnectionString and QueueID must be set before this call, because the load uses both.
        blnValueFound = objQueue.GetQueueDetails()

        '' Populate the fields
        txtQueueName.Text = objQueue.QueueName
        txtQueueDesc.Text = objQueue.QueueDescription

        txtPrimaryDisplayName.Text = objQueue.PrimaryDisplayName
        txtPrimaryAdd.Text = objQueue.PrimaryAddress
        txtSecondaryDisplayName.Text = objQueue.SecondaryDisplayName
        txtSecondaryAdd.Text = objQueue.SecondaryAddress
        txtTertiaryDisplayName.Text = objQueue.TertiaryDisplayName
        txtTertiaryAdd.Text = objQueue.TertiaryAddress
        txtQueueSignature.Text = objQueue.QueueSignature

        ' Zero means no value stored, so the list keeps its current selection. When a value is
        ' stored but no item carries it, FindByValue gives Nothing, IndexOf gives -1, and the
        ' selection is also left alone. For example, PriorityStart 3 selects the item whose value
        ' is "3".
        If objQueue.PriorityStart > 0 Then
            intPriorityID = lstQueuePriority.Items.IndexOf(lstQueuePriority.Items.FindByValue(objQueue.PriorityStart.ToString()))
            If intPriorityID <> -1 Then lstQueuePriority.SelectedIndex = intPriorityID
        End If
        ' The group list is filled before the user list because the user query is filtered by
        ' queue and DefaultGroupID. A DefaultGroupID of 0 returns only users linked to group 0, so
        ' the user list may hold only the placeholder.
        Call Set_AssignmentList(2, intQueueID, 0, objQueue.DefaultGroupID)
        Call Set_AssignmentList(3, intQueueID, objQueue.DefaultGroupID, objQueue.DefaultUserID)

        ' TimeShift and Timezone have no greater-than-zero guard, so a stored zero is also looked
        ' up. Timezone is matched as it stands, without ToString.
        intPriorityID = lstTimeShift.Items.IndexOf(lstTimeShift.Items.FindByValue(objQueue.TimeShift.ToString()))
        If intPriorityID <> -1 Then lstTimeShift.SelectedIndex = intPriorityID

        intPriorityID = lstTimezone.Items.IndexOf(lstTimezone.Items.FindByValue(objQueue.Timezone))
        If intPriorityID <> -1 Then lstTimezone.SelectedIndex = intPriorityID

        cboxClientAccess.Checked = objQueue.EnableClientAccess
        cboxQueueStatus.Checked = objQueue.QueueStatus


        ' The six alert lists follow the same rule: selection only for a positive value that
        ' exists in the list.
        If objQueue.DDAlert > 0 Then
            intPriorityID = lstDDAlert.Items.IndexOf(lstDDAlert.Items.FindByValue(objQueue.DDAlert.ToString()))
            If intPriorityID <> -1 Then lstDDAlert.SelectedIndex = intPriorityID
        End If
        If objQueue.ESDAlert > 0 Then
            intPriorityID = lstESDAlert.Items.IndexOf(lstESDAlert.Items.FindByValue(objQueue.ESDAlert.ToString()))
            If intPriorityID <> -1 Then lstESDAlert.SelectedIndex = intPriorityID
        End If

        If objQueue.ProblemDDAlert > 0 Then
            intPriorityID = lstProblemDDAlert.Items.IndexOf(lstProblemDDAlert.Items.FindByValue(objQueue.ProblemDDAlert.ToString()))
            If intPriorityID <> -1 Then lstProblemDDAlert.SelectedIndex = intPriorityID
        End If
        If objQueue.ProblemESDAlert > 0 Then
            intPriorityID = lstProblemESDAlert.Items.IndexOf(lstProblemESDAlert.Items.FindByValue(objQueue.ProblemESDAlert.ToString()))
            If intPriorityID <> -1 Then lstProblemESDAlert.SelectedIndex = intPriorityID
        End If
        If objQueue.ChangeRequestDDAlert > 0 Then
            intPriorityID = lstRFCDDAlert.Items.IndexOf(lstRFCDDAlert.Items.FindByValue(objQueue.ChangeRequestDDAlert.ToString()))
            If intPriorityID <> -1 Then lstRFCDDAlert.SelectedIndex = intPriorityID
        End If
        If objQueue.ChangeRequestESDAlert > 0 Then
            intPriorityID = lstRFCESDAlert.Items.IndexOf(lstRFCESDAlert.Items.FindByValue(objQueue.ChangeRequestESDAlert.ToString()))
            If intPriorityID <> -1 Then lstRFCESDAlert.SelectedIndex = intPriorityID
        End If

        'working hours
        If objQueue.StartHour > 0 Then
            ' Values are matched without padding. Set_WorkingHours shows hour 9 as "09" but stores
            ' the value "9", and "9" is what ToString produces here.
            intPriorityID = lstStartHour.Items.IndexOf(lstStartHour.Items.FindByValue(objQueue.StartHour.ToString()))
            If intPriorityID <> -1 Then lstStartHour.SelectedIndex = intPriorityID
        End If

        ' Because of the guard, a stored 0 is never selected explicitly. The list keeps its
        ' current selection, which after Set_WorkingHours is the first item, "00".
        If objQueue.StartMin > 0 Then
            intPriorityID = lstStartMin.Items.IndexOf(lstStartMin.Items.FindByValue(objQueue.StartMin.ToString()))
            If intPriorityID <> -1 Then lstStartMin.SelectedIndex = intPriorityID
        End If

        If objQueue.EndHour > 0 Then
            intPriorityID = lstEndHour.Items.IndexOf(lstEndHour.Items.FindByValue(objQueue.EndHour.ToString()))
            If intPriorityID <> -1 Then lstEndHour.SelectedIndex = intPriorityID
        End If

        If objQueue.EndMin > 0 Then
            intPriorityID = lstEndMin.Items.IndexOf(lstEndMin.Items.FindByValue(objQueue.EndMin.ToString()))
            If intPriorityID <> -1 Then lstEndMin.SelectedIndex = intPriorityID
        End If

        cboxOnlyWeekdays.Checked = objQueue.OnlyWeekDays

        'auto logging events
        cboxOpenConfirmationOnAutoLog.Checked = objQueue.OpenConfirmationOnAutoLog

        ' Finds lstAlert1 to lstAlert10 by building each ID from the counter, so a list renamed in
        ' markup would not be found by this loop. Only numeric alert values are matched against
        ' the list.
        For intCounter = 1 To 10
            'populate visual alerts
            If IsNumeric(objQueue.VisualAlert(intCounter)) Then
                objDropList = Me.FindControl("lstAlert" & intCounter.ToString())
                intPriorityID = objDropList.Items.IndexOf(objDropList.Items.FindByValue(objQueue.VisualAlert(intCounter).ToString()))
                If intPriorityID <> -1 Then objDropList.SelectedIndex = intPriorityID
            End If
        Next

        ' Colours are copied with no check, so an empty colour clears the box.
        txtAlert1Colour.Text = objQueue.VisualAlertColour(1)
        txtAlert2Colour.Text = objQueue.VisualAlertColour(2)
        txtAlert3Colour.Text = objQueue.VisualAlertColour(3)
        txtAlert4Colour.Text = objQueue.VisualAlertColour(4)
        txtAlert5Colour.Text = objQueue.VisualAlertColour(5)
        txtAlert6Colour.Text = objQueue.VisualAlertColour(6)
        txtAlert7Colour.Text = objQueue.VisualAlertColour(7)
        txtAlert8Colour.Text = objQueue.VisualAlertColour(8)
        txtAlert9Colour.Text = objQueue.VisualAlertColour(9)
        txtAlert10Colour.Text = objQueue.VisualAlertColour(10)

        txtDisplayLabel1.Value = objQueue.PriorityDisplayLabel(1)
        txtDisplayLabel2.Value = objQueue.PriorityDisplayLabel(2)
        txtDisplayLabel3.Value = objQueue.PriorityDisplayLabel(3)
        txtDisplayLabel4.Value = objQueue.PriorityDisplayLabel(4)
        txtDisplayLabel5.Value = objQueue.PriorityDisplayLabel(5)
        txtDisplayLabel6.Value = objQueue.PriorityDisplayLabel(6)
        txtDisplayLabel7.Value = objQueue.PriorityDisplayLabel(7)
        txtDisplayLabel8.Value = objQueue.PriorityDisplayLabel(8)
        txtDisplayLabel9.Value = objQueue.PriorityDisplayLabel(9)
        txtDisplayLabel10.Value = objQueue.PriorityDisplayLabel(10)

        ' The minute fields are HtmlInputText controls found by ID txtNumMins1 to txtNumMins10 and
        ' set through Value. Non-numeric entries leave the field as it was.
        For intCounter = 1 To 10
            If IsNumeric(objQueue.PriorityNumMins(intCounter)) Then
                objInputText = Me.FindControl("txtNumMins" & intCounter.ToString())
                objInputText.Value = objQueue.PriorityNumMins(intCounter).ToString()
            End If
        Next


        cboxAbsolute1.Checked = objQueue.PriorityAbsolute(1)
        cboxAbsolute2.Checked = objQueue.PriorityAbsolute(2)
        cboxAbsolute3.Checked = objQueue.PriorityAbsolute(3)
        cboxAbsolute4.Checked = objQueue.PriorityAbsolute(4)
        cboxAbsolute5.Checked = objQueue.PriorityAbsolute(5)
        cboxAbsolute6.Checked = objQueue.PriorityAbsolute(6)
        cboxAbsolute7.Checked = objQueue.PriorityAbsolute(7)
        cboxAbsolute8.Checked = objQueue.PriorityAbsolute(8)
        cboxAbsolute9.Checked = objQueue.PriorityAbsolute(9)
        cboxAbsolute10.Checked = objQueue.PriorityAbsolute(10)

        ' Escalation times follow the same pattern, using txtEAlertTime1 to txtEAlertTime10.
        For intCounter = 1 To 10
            If IsNumeric(objQueue.EscalationAlertTime(intCounter)) Then
                objInputText = Me.FindControl("txtEAlertTime" & intCounter.ToString())
                objInputText.Value = objQueue.EscalationAlertTime(intCounter).ToString()
            End If
        Next

        txtERecipients1.Text = objQueue.EscalationRecipients(1)
        txtERecipients2.Text = objQueue.EscalationRecipients(2)
        txtERecipients3.Text = objQueue.EscalationRecipients(3)
        txtERecipients4.Text = objQueue.EscalationRecipients(4)
        txtERecipients5.Text = objQueue.EscalationRecipients(5)
        txtERecipients6.Text = objQueue.EscalationRecipients(6)
        txtERecipients7.Text = objQueue.EscalationRecipients(7)
        txtERecipients8.Text = objQueue.EscalationRecipients(8)
        txtERecipients9.Text = objQueue.EscalationRecipients(9)
        txtERecipients10.Text = objQueue.EscalationRecipients(10)

        ' Each notification event has a subject and message pair. This block and the problem,
        ' change request and other blocks below are straight copies with no checks. Control and
        ' property names do not always match, for example txtDDASubject takes DDSubject.
        txtOpenSubject.Text = objQueue.OpenSubject
        txtOpenMessage.Text = objQueue.OpenMessage
        txtClosedSubject.Text = objQueue.ClosedSubject
        txtClosedMessage.Text = objQueue.ClosedMessage
        txtQWSubject.Text = objQueue.QWSubject
        txtQWMessage.Text = objQueue.QWMessage
        txtGWSubject.Text = objQueue.GWSubject
        txtGWMessage.Text = objQueue.GWMessage
        txtCWSubject.Text = objQueue.CWSubject
        txtCWMessage.Text = objQueue.CWMessage
        txtCAASubject.Text = objQueue.CAASubject
        txtCAAMessage.Text = objQueue.CAAMessage
        txtDDASubject.Text = objQueue.DDSubject
        txtDDAMessage.Text = objQueue.DDMessage
        txtESDASubject.Text = objQueue.ESDSubject
        txtESDAMessage.Text = objQueue.ESDMessage
        txtDDNSubject.Text = objQueue.DDNSubject
        txtDDNMessage.Text = objQueue.DDNMessage
        txtESubject.Text = objQueue.ESubject
        txtEMessage.Text = objQueue.EMessage

        ''problem mail
        txtProblemOpenSubject.Text = objQueue.ProblemOpenSubject
        txtProblemOpenMessage.Text = objQueue.ProblemOpenMessage
        txtProblemClosedSubject.Text = objQueue.ProblemClosedSubject
        txtProblemClosedMessage.Text = objQueue.ProblemClosedMessage
        txtProblemQWSubject.Text = objQueue.ProblemQWSubject
        txtProblemQWMessage.Text = objQueue.ProblemQWMessage
        txtProblemGWSubject.Text = objQueue.ProblemGWSubject
        txtProblemGWMessage.Text = objQueue.ProblemGWMessage
        txtProblemPWSubject.Text = objQueue.ProblemPWSubject
        txtProblemPWMessage.Text = objQueue.ProblemPWMessage
        txtProblemAASubject.Text = objQueue.ProblemPAASubject
        txtProblemAAMessage.Text = objQueue.ProblemPAAMessage
        txtProblemDDASubject.Text = objQueue.ProblemDDSubject
        txtProblemDDAMessage.Text = objQueue.ProblemDDMessage
        txtProblemESDASubject.Text = objQueue.ProblemESDSubject
        txtProblemESDAMessage.Text = objQueue.ProblemESDMessage
        txtProblemDDNSubject.Text = objQueue.ProblemDDNSubject
        txtProblemDDNMessage.Text = objQueue.ProblemDDNMessage
        txtProblemESubject.Text = objQueue.ProblemESubject
        txtProblemEMessage.Text = objQueue.ProblemEMessage

        ''change request
        txtRFCOpenSubject.Text = objQueue.ChangeRequestOpenSubject
        txtRFCOpenMessage.Text = objQueue.ChangeRequestOpenMessage
        txtRFCClosedSubject.Text = objQueue.ChangeRequestClosedSubject
        txtRFCClosedMessage.Text = objQueue.ChangeRequestClosedMessage
        txtRFCQWSubject.Text = objQueue.ChangeRequestQWSubject
        txtRFCQWMessage.Text = objQueue.ChangeRequestQWMessage
        txtRFCGWSubject.Text = objQueue.ChangeRequestGWSubject
        txtRFCGWMessage.Text = objQueue.ChangeRequestGWMessage
        txtRFCRFCWSubject.Text = objQueue.ChangeRequestCRWSubject
        txtRFCRFCWMessage.Text = objQueue.ChangeRequestCRWMessage
        txtRFCAASubject.Text = objQueue.ChangeRequestCRAASubject
        txtRFCAAMessage.Text = objQueue.ChangeRequestCRAAMessage
        txtRFCDDASubject.Text = objQueue.ChangeRequestDDSubject
        txtRFCDDAMessage.Text = objQueue.ChangeRequestDDMessage
        txtRFCESDASubject.Text = objQueue.ChangeRequestESDSubject
        txtRFCESDAMessage.Text = objQueue.ChangeRequestESDMessage
        txtRFCDDNSubject.Text = objQueue.ChangeRequestDDNSubject
        txtRFCDDNMessage.Text = objQueue.ChangeRequestDDNMessage
        txtRFCESubject.Text = objQueue.ChangeRequestESubject
        txtRFCEMessage.Text = objQueue.ChangeRequestEMessage
        txtRFCApproverSubject.Text = objQueue.ChangeRequestApproverNotificationSubject
        txtRFCApproverMessage.Text = objQueue.ChangeRequestApproverNotificationMessage

        'problem management other auto mail configuration templates
        txtWNSubject.Text = objQueue.WNSubject
        txtWNMessage.Text = objQueue.WNMessage
        txtANSubject.Text = objQueue.ANSubject
        txtANMessage.Text = objQueue.ANMessage
        txtAENSubject.Text = objQueue.AENSubject
        txtAENMessage.Text = objQueue.AENMessage
        txtAWPNSubject.Text = objQueue.AWPNSubject
        txtAWPNMessage.Text = objQueue.AWPNMessage
        txtAWRPNSubject.Text = objQueue.AWRPNSubject
        txtAWRPNMessage.Text = objQueue.AWRPNMessage

        'call template configuration
        If objQueue.CallUpdateTemplateID > 0 Then
            ' The update, reply, forward and close template lists use the same rule. An ID of 0
            ' means no template, and an ID missing from the list leaves the current selection.
            intPriorityID = lstUpdateTemplate.Items.IndexOf(lstUpdateTemplate.Items.FindByValue(objQueue.CallUpdateTemplateID.ToString()))
            If intPriorityID <> -1 Then lstUpdateTemplate.SelectedIndex = intPriorityID
        End If
        If objQueue.CallReplyTemplateID > 0 Then
            intPriorityID = lstReplyTemplate.Items.IndexOf(lstReplyTemplate.Items.FindByValue(objQueue.CallReplyTemplateID.ToString()))
            If intPriorityID <> -1 Then lstReplyTemplate.SelectedIndex = intPriorityID
        End If

        If objQueue.CallForwardTemplateID > 0 Then
            intPriorityID = lstForwardTemplate.Items.IndexOf(lstForwardTemplate.Items.FindByValue(objQueue.CallForwardTemplateID.ToString()))
            If intPriorityID <> -1 Then lstForwardTemplate.SelectedIndex = intPriorityID
        End If

        If objQueue.CallCloseTemplateID > 0 Then
            intPriorityID = lstCloseTemplate.Items.IndexOf(lstCloseTemplate.Items.FindByValue(objQueue.CallCloseTemplateID.ToString()))
            If intPriorityID <> -1 Then lstCloseTemplate.SelectedIndex = intPriorityID
        End If

        txtSMTPServers.Value = objQueue.SMTPServers
        ' A port of zero or less shows as an empty field instead of "0".
        If objQueue.SMTPPort > 0 Then
            txtSMTPPort.Value = CStr(objQueue.SMTPPort)
        Else
            txtSMTPPort.Value = ""
        End If
        txtSMTPAccount.Value = objQueue.SMTPAccount
        ' The password field is always set empty, whatever the queue holds.
        txtSMTPPassword.Value = ""
        ' The HTML select controls are set through Value, so the stored text must equal one of
        ' their option values.
        lstSMTPAuthentication.Value = objQueue.SMTPAuthentication
        lstSMTPSSLTLS.Value = objQueue.SMTPSSLTLS
        chkSMTPStartTLS.Checked = objQueue.SMTPStartTLS
        txtSMTPDateHeaderFormat.Value = objQueue.SMTPDateHeaderFormat
        txtSMTPDateHeaderTimezone.Value = objQueue.SMTPDateHeaderTimezone

        chkSMTPStatus.Checked = objQueue.SMTPStatus
        lstMailOutProtocol.Value = objQueue.SMTPProtocol
        ' The detail object is released only after every property, including the SMTP settings,
        ' has been read.
        objQueue = Nothing

        objDropList.Dispose()
        objDropList = Nothing
        objInputText.Dispose()
        objInputText = Nothing

        ' When cloning, the caller's queue ID becomes 0 after the controls hold the source queue's
        ' values. Later code that uses the ID no longer refers to the source queue.
        If blnCloneQueue = True Then
            intQueueID = 0
        End If
        Return blnValueFound
    End Function
    ''------------------------------------ DataGrid Sub-Routines ------------------------------------ ''


    Public Function Set_WorkingHours() As Boolean
        Dim intCount As Integer = 0
        Dim strItem As String = String.Empty

        ' Adds one entry per hour, 0 to 23, to both hour lists. The text is two-digit padded and
        ' the value is not, for example "05" with value "5".
        For intCount = 0 To 23
            strItem = intCount.ToString("00")

            lstStartHour.Items.Add(New ListItem(strItem, intCount.ToString()))
            lstEndHour.Items.Add(New ListItem(strItem, intCount.ToString()))
        Next


        ' The minute lists follow the same format, for example "07" with value "7".
        For intCount = 0 To 60
            strItem = intCount.ToString("00")
            lstStartMin.Items.Add(New ListItem(strItem, intCount.ToString()))
            lstEndMin.Items.Add(New ListItem(strItem, intCount.ToString()))
        Next


        lstStartHour.DataBind()
        lstStartMin.DataBind()

        lstEndHour.DataBind()
        lstEndMin.DataBind()

        Return True
    End Function


    ''' <summary>
    ''' Fills the editable controls of each priority row as the DataGrid binds it. Only Item and
    ''' AlternatingItem rows are handled, because header and footer rows carry no data row.
    ''' </summary>
    Public Sub CheckPriority(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim objDataRow As DataRowView
            Dim objHiddenField As HtmlControls.HtmlInputHidden
            Dim objTextBox As TextBox
            Dim objCheckBox As CheckBox


            ' Assumes the grid is bound to a DataView or DataTable with the columns PID,
            ' DisplayLabel, NumMins and AbsoluteMins.
            objDataRow = objArgs.Item.DataItem

            objHiddenField = objArgs.Item.FindControl("txtPriorityID")
            If Not IsDBNull(objDataRow.Item("PID")) Then
                ' Null columns leave the hidden field and the text boxes with whatever the row
                ' template gave them.
                objHiddenField.Value = objDataRow.Item("PID")
            End If

            objTextBox = objArgs.Item.FindControl("txtDisplayLabel")
            If Not IsDBNull(objDataRow.Item("DisplayLabel")) Then
                objTextBox.Text = objDataRow.Item("DisplayLabel")
            End If

            objTextBox = objArgs.Item.FindControl("txtNumMins")
            If Not IsDBNull(objDataRow.Item("NumMins")) Then
                objTextBox.Text = objDataRow.Item("NumMins")
            End If

            ' The checkbox, unlike the other controls, is set False explicitly when AbsoluteMins
            ' is null.
            objCheckBox = objArgs.Item.FindControl("cboxAbsolute")
            If Not IsDBNull(objDataRow.Item("AbsoluteMins")) Then
                objCheckBox.Checked = objDataRow.Item("AbsoluteMins")
            Else
                objCheckBox.Checked = False
            End If
        End If
    End Sub

    ''------------------------------------ Form Sub-Routines ------------------------------------ ''

    Public Function Set_AssignmentList(ByVal intAssignmentLevel As Integer, ByVal intParent1ID As Integer, ByVal intParent2ID As Integer, ByVal intAssignmentValue As Integer) As Boolean

        ' Fills the assignment list for a level: 2 fills lstSkillGroup with the queue's groups and
        ' 3 fills lstUser with one group's users. The list item whose value equals
        ' intAssignmentValue is then selected.
        Dim objDataReader As System.Data.SqlClient.SqlDataReader
        Dim intLoop As Integer = 0
        Dim intCount As Integer = 0
        Dim strIDField As String = String.Empty
        Dim strData1Field As String = String.Empty
        Dim strData2Field As String = String.Empty
        Dim strUserTemp As String = String.Empty


        ' Each level sets the query and the column names the reader loop reads. Levels other than
        ' 2 and 3 fill no list in the second Select.
        Select Case intAssignmentLevel
            Case 1
                'Do Nothing
            Case 2
                ' Active groups (GroupStatus = 1) linked to queue intParent1ID, sorted by name.
                ' DISTINCT keeps each group to one item.
                strSQL = "SELECT DISTINCT tbl_QueueGroups.QueueID, tbl_QueueGroups.GroupID, tbl_Groups.GroupName, tbl_Groups.GroupStatus From tbl_QueueGroups INNER JOIN tbl_Groups ON tbl_QueueGroups.GroupID = tbl_Groups.GroupID WHERE QueueID = " & intParent1ID.ToString() & " AND GroupStatus = 1 Order By GroupName"
                strIDField = "GroupID"
                strData1Field = "GroupName"
            Case 3
                ' Users of group intParent2ID within queue intParent1ID who can be assigned jobs,
                ' sorted by last name.
                strSQL = "SELECT DISTINCT tbl_QueueGroupUsers.QueueID, tbl_QueueGroupUsers.GroupID, tbl_QueueGroupUsers.UserID, tbl_Users.Username, tbl_Users.FirstName, tbl_Users.LastName, tbl_Users.CanBeAssignedJobs From tbl_QueueGroupUsers INNER JOIN tbl_Users ON tbl_QueueGroupUsers.UserID = tbl_Users.UserID WHERE QueueID = " & intParent1ID.ToString() & " AND GroupID = " & intParent2ID.ToString() & " AND CanBeAssignedJobs = 1 Order By LastName"
                strIDField = "UserID"
                strData1Field = "FirstName"
                strData2Field = "LastName"
        End Select

        Dim lstItem As ListItem
        ' The query text is the page-level strSQL field, run with the page's strConnect through
        ' the Enterprise Library database object.
        Dim objDB As Database = New SqlDatabase(strConnect)

        objDataReader = objDB.ExecuteReader(System.Data.CommandType.Text, strSQL)
        Try


            intCount = 0

            Select Case intAssignmentLevel
                Case 2
                    lstSkillGroup.Items.Clear()
                    ' Each list is cleared and then gets a placeholder with value "0", so a stored
                    ' assignment of 0 matches no real item and the placeholder stays first.
                    lstSkillGroup.Items.Add(New ListItem("{ Select Below }", "0"))
                    Do While objDataReader.Read()
                        intCount = intCount + 1

                        ' The item text is the group name and the value is the group ID, which is
                        ' what FindByValue matches against.
                        lstItem = New ListItem(objDataReader.Item(strData1Field), objDataReader.Item(strIDField))


                        lstSkillGroup.Items.Add(lstItem)

                    Loop

                    ' A zero assignment skips the lookup, and an unknown ID also leaves the
                    ' selection unchanged.
                    If intAssignmentValue <> 0 Then
                        intLoop = lstSkillGroup.Items.IndexOf(lstSkillGroup.Items.FindByValue(intAssignmentValue.ToString()))
                        If intLoop <> -1 Then lstSkillGroup.SelectedIndex = intLoop
                    End If

                Case 3

                    lstUser.Items.Clear()
                    lstUser.Items.Add(New ListItem("{ Select Below }", "0"))
                    Do While objDataReader.Read()

                        intCount = intCount + 1

                        ' The display name is built from whichever name parts are not null. First
                        ' "A" and last "B" give "A B". A null first name gives " B" with a leading
                        ' space, and both null give an empty text.
                        strUserTemp = ""

                        If Not IsDBNull(objDataReader.Item(strData1Field)) Then
                            strUserTemp = objDataReader.Item(strData1Field)
                        End If

                        If Not IsDBNull(objDataReader.Item(strData2Field)) Then
                            strUserTemp = strUserTemp & " " & objDataReader.Item(strData2Field)
                        End If

                        ' The value is the user ID, so selection by DefaultUserID matches on ID,
                        ' not on the shown name.
                        lstItem = New ListItem(strUserTemp, objDataReader.Item(strIDField))

                        lstUser.Items.Add(lstItem)

                    Loop

                    If intAssignmentValue <> 0 Then
                        intLoop = lstUser.Items.IndexOf(lstUser.Items.FindByValue(intAssignmentValue.ToString()))
                        If intLoop <> -1 Then lstUser.SelectedIndex = intLoop
                    End If
            End Select
        Finally
            ' The reader is closed whether the list is filled or filling fails.
            objDataReader.Close()
            objDataReader = Nothing
        End Try

        ' Returns True whenever the method completes. An error while reading surfaces as an
        ' exception after the Finally block has closed the reader.
        Return True
    End Function


End Class
