' Prepares the call-logging page's form, either for a new call or for editing an existing one.
' SetFormToNewCall takes a new call id and can load a phone-route template, which supplies the due
' date, the attached forms, and the queue and priority. It then fills the contact fields and
' chooses queue and priority from the template or from the session user's defaults. Finally it
' either builds the default assignment lists or substitutes contact values into the template's
' problem and solution text. SetFormCallAssignment fills the three assignment lists, and
' SetFormToEditMode adjusts a few controls for an existing record. These methods share page-level
' state such as intCallID, intQueueID, intPriorityID, oCallTemplateDetails and _strDefaultTab.
Imports System.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports AlreRen.belroLor.Library
Imports System.Web.UI
Imports System.Web.Services
Imports AlreRen.belroLor.Library.JWT
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports System.Web.Http
Imports System.Web
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports AlreRen.belroLor.Library.Upload

Partial Public Class manage_call_lite
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Sets up the whole form for a fresh call. Its only return statement is at the end, so any
    ''' call that finishes returns True. The order of steps matters: the call id must exist before
    ''' forms are attached to it, and contact text boxes must be filled before placeholders are
    ''' replaced with their values.
    ''' </summary>
    Public Function SetFormToNewCall(blnVelveRexLookup As Boolean, blnPhoneRoute As Boolean,
                                     intPhoneRouteTemplateID As Integer,
                                     strPhoneLocation As String, strPhoneLanguage As String,
                                     strCompanyIDGUID As String, strContactIDGUID As String,
                                     strReqLoggedDate As String, intUserEntryMode As Integer, strUserEntry As String,
                                     strCallerID As String, strDefaultKeyLabel As String,
                                     intSessionUserID As Integer) As Boolean

        Dim blnPhoneTemplateFound As Boolean = False

        intUpdate = 0

        ' The new id is stored in the page-level intCallID, and AddFormToCall below attaches
        ' template forms to it.
        intCallID = oSystemTools.Get_NewCall(oGlobalSettings.UseMasterCounters)

        txtCallPID.Value = "0"

        ActionLog_Buttons(0)

        ' Both conditions must hold, so a phone route whose template id is 0 falls through to
        ' normal call logging.
        If blnPhoneRoute = True And intPhoneRouteTemplateID > 0 Then ' if phoneroute template flag is on and template has been set in queue settings

            ' This flag decides the rest of the method: due date, attached forms, where queue and
            ' priority come from, whether default assignment runs, and whether placeholders are
            ' substituted.
            blnPhoneTemplateFound = Get_TemplateDetails(intPhoneRouteTemplateID, intSessionUserID)

            ' Set to "1" whenever a phone-route template id is configured, even if the template
            ' lookup fails.
            hdnPhoneRouteTemplate.Value = "1"
            hdnPhoneRouteTemplate.DataBind()

            txtTemplateID.Value = ""
            txtTemplateID.DataBind()

            If blnPhoneTemplateFound Then
                ' The due date comes from the template's queue and priority, counted from the
                ' current time. If the template is not found, the text box is rebound without a
                ' new value.
                txtDueDate.Text = oSystemTools.CalcDueDate(oCallTemplateDetails.QueueID, oCallTemplateDetails.PriorityID,
                                                           Now, oGlobalSettings.Region, 0)
            End If

            txtDueDate.DataBind()

            'Template Forms
            If blnPhoneTemplateFound Then
                Dim intFormCounter As Integer = 0
                Dim tblFormList As New System.Data.DataSet
                Dim intFormID As Integer = 0

                tblFormList = Get_CallTemplateForms(intPhoneRouteTemplateID)

                ' A result with no tables attaches nothing, and rows whose FormID is null are
                ' skipped.
                If tblFormList.Tables.Count <> 0 Then
                    For intFormCounter = 0 To tblFormList.Tables(0).Rows.Count - 1
                        intFormID = 0

                        If Not IsDBNull(tblFormList.Tables(0).Rows(intFormCounter)("FormID")) Then
                            intFormID = CInt(tblFormList.Tables(0).Rows(intFormCounter)("FormID"))
                            AddFormToCall(intCallID, 1, intFormID) 'Add's form to empty call
                        End If
                    Next
                End If

                ' The DataSet is released once every form row has been attached.
                tblFormList.Dispose()
                tblFormList = Nothing
            End If


        End If

        ' Contact details load when either a lookup or a phone route is requested. Otherwise ids
        ' are zeroed and GUIDs emptied, so the call starts with no company or contact.
        If blnVelveRexLookup Or blnPhoneRoute Then
            Set_ContactDetails(blnVelveRexLookup, strCompanyIDGUID, strContactIDGUID, blnPhoneRoute, False,
                               intUserEntryMode, strUserEntry, strCallerID)
        Else
            txtCompanyID.Value = "0"
            txtContactID.Value = "0"
            txtReqCompanyID.Value = "0"
            txtReqContactID.Value = "0"

            txtCompanyIDGUID.Value = ""
            txtContactIDGUID.Value = ""
            txtReqCompanyIDGUID.Value = ""
            txtReqContactIDGUID.Value = ""
        End If

        'get user defaults
        If IsNumeric(CType(Session("HD_User"), UserDetails).UserID) Then
            ' If the session user id is not numeric, this block is skipped and intQueueID and
            ' intPriorityID keep whatever values they already held.
            oUserDetails.UserID = CType(Session("HD_User"), UserDetails).UserID
            oUserDetails.GetUserDetails() ' Get user default queue, priority and skill group

            If blnPhoneTemplateFound = False Then
                intQueueID = oUserDetails.DefaultQueueID
                ' Without a template, the priority is derived from the user's default queue rather
                ' than read from the user record.
                intPriorityID = Get_QueuePriority(oUserDetails.DefaultQueueID)

            Else
                intQueueID = oCallTemplateDetails.QueueID
                intPriorityID = oCallTemplateDetails.PriorityID

            End If


        End If

        ' A caller-supplied logged date is kept and marked with hdnOverrideLoggedDate "1".
        ' Otherwise the current time is written in "yyyy-MM-dd HH:mm:ss" form with the flag "0".
        If strReqLoggedDate <> "" Then
            txtRecordLogDate.Value = strReqLoggedDate
            hdnOverrideLoggedDate.Value = "1"
        Else
            txtRecordLogDate.Value = Format(Now, "yyyy-MM-dd HH:mm:ss")
            hdnOverrideLoggedDate.Value = "0"
        End If

        ' By De Morgan's law this is exactly the negation of the condition at the placeholder
        ' block below, so one of the two branches always runs and never both. A phone route whose
        ' template was not found therefore gets the default assignment.
        If Not blnPhoneRoute Or Not blnPhoneTemplateFound Then ' Normal call logging, add default form

            ' Only level 1 receives the queue here, and levels 2 and 3 get zeros.
            ' SetFormCallAssignment passes queue and skill group down to them.
            Set_AssignmentList(1, 0, 0, intQueueID, intSessionUserID)
            Set_AssignmentList(2, 0, 0, 0, intSessionUserID)
            Set_AssignmentList(3, 0, 0, 0, intSessionUserID)

            SetFormDefaultKeys(strDefaultKeyLabel)
            SetDefaultRichText()

        End If


        _strDefaultTab = oGlobalSettings.CallDefaultTab

        Set_ConfirmationCheckboxes()

        ' The display name is the first name, a space and the last name from the session user
        ' record.
        oCallDetails1.HDUserFullName = CType(Session("HD_USER"), UserDetails).UserFirstName & " " &
                                       CType(Session("HD_USER"), UserDetails).UserLastName
        lblLoggedBy.Text = oCallDetails1.HDUserFullName

        txtUpdateGuid.Value = oUtils1.GUIDGen() ' Create unique update id to be used for editor file storage

        If blnPhoneRoute And blnPhoneTemplateFound Then

            'Recording template
            Dim strTemplateBuffer As String = String.Empty

            ' CompareMethod.Text makes matching case-insensitive, so "[prfirstname]" is replaced
            ' as well. With txtFirstName "Sam", "Call from [PRFIRSTNAME]" becomes "Call from Sam".
            strTemplateBuffer = txtProblem.Text
            strTemplateBuffer = Replace(strTemplateBuffer, "[PRCOMPANY]", txtCompanyName.Text, , , CompareMethod.Text)
            strTemplateBuffer = Replace(strTemplateBuffer, "[PRJOBTITLE]", txtJobTitle.Text, , , CompareMethod.Text)
            strTemplateBuffer = Replace(strTemplateBuffer, "[PRFIRSTNAME]", txtFirstName.Text, , , CompareMethod.Text)
            strTemplateBuffer = Replace(strTemplateBuffer, "[PRLASTNAME]", txtLastName.Text, , , CompareMethod.Text)
            strTemplateBuffer = Replace(strTemplateBuffer, "[PRPHONE]", txtPhone.Text, , , CompareMethod.Text)
            strTemplateBuffer = Replace(strTemplateBuffer, "[PRDIVISION]", txtDivision.Text, , , CompareMethod.Text)
            strTemplateBuffer = Replace(strTemplateBuffer, "[PRDEPARTMENT]", txtDepartment.Text, , ,
                                        CompareMethod.Text)
            strTemplateBuffer = Replace(strTemplateBuffer, "[PRLOCATION]", txtLocation.Text, , , CompareMethod.Text)
            strTemplateBuffer = Replace(strTemplateBuffer, "[PRCOMPUTER]", txtComputer.Text, , , CompareMethod.Text)
            strTemplateBuffer = Replace(strTemplateBuffer, "[PRUSERNAME]", txtUsername.Text, , , CompareMethod.Text)
            strTemplateBuffer = Replace(strTemplateBuffer, "[PREMAIL]", txtEmail.Text, , , CompareMethod.Text)
            ' Location and language come from the method's parameters, not from contact text
            ' boxes.
            strTemplateBuffer = Replace(strTemplateBuffer, "[PHONELOCATION]", strPhoneLocation, , ,
                                        CompareMethod.Text)
            strTemplateBuffer = Replace(strTemplateBuffer, "[PHONELANGUAGE]", strPhoneLanguage, , ,
                                        CompareMethod.Text)

            txtProblem.Text = strTemplateBuffer

            'Solution template
            Dim strSolutionBuffer As String = String.Empty

            ' The solution text is read from Value rather than Text but receives the same set of
            ' tokens as the problem text.
            strSolutionBuffer = txtDetails.Value

            strSolutionBuffer = Replace(strSolutionBuffer, "[PRCOMPANY]", txtCompanyName.Text, , , CompareMethod.Text)
            strSolutionBuffer = Replace(strSolutionBuffer, "[PRJOBTITLE]", txtJobTitle.Text, , , CompareMethod.Text)
            strSolutionBuffer = Replace(strSolutionBuffer, "[PRFIRSTNAME]", txtFirstName.Text, , , CompareMethod.Text)
            strSolutionBuffer = Replace(strSolutionBuffer, "[PRLASTNAME]", txtLastName.Text, , , CompareMethod.Text)
            strSolutionBuffer = Replace(strSolutionBuffer, "[PRPHONE]", txtPhone.Text, , , CompareMethod.Text)
            strSolutionBuffer = Replace(strSolutionBuffer, "[PRDIVISION]", txtDivision.Text, , , CompareMethod.Text)
            strSolutionBuffer = Replace(strSolutionBuffer, "[PRDEPARTMENT]", txtDepartment.Text, , ,
                                        CompareMethod.Text)
            strSolutionBuffer = Replace(strSolutionBuffer, "[PRLOCATION]", txtLocation.Text, , , CompareMethod.Text)
            strSolutionBuffer = Replace(strSolutionBuffer, "[PRCOMPUTER]", txtComputer.Text, , , CompareMethod.Text)
            strSolutionBuffer = Replace(strSolutionBuffer, "[PRUSERNAME]", txtUsername.Text, , , CompareMethod.Text)
            strSolutionBuffer = Replace(strSolutionBuffer, "[PREMAIL]", txtEmail.Text, , , CompareMethod.Text)
            strSolutionBuffer = Replace(strSolutionBuffer, "[PHONELOCATION]", strPhoneLocation, , ,
                                        CompareMethod.Text)
            strSolutionBuffer = Replace(strSolutionBuffer, "[PHONELANGUAGE]", strPhoneLanguage, , ,
                                        CompareMethod.Text)

            txtDetails.Value = strSolutionBuffer

        End If

        Return True

    End Function

    ''' <summary>
    ''' Adds an entry with value "0" to each of the three key lists. Items.Add appends, so calling
    ''' this twice leaves duplicate entries.
    ''' </summary>
    Public Function SetFormDefaultKeys(strDefaultKeyLabel As String) As Boolean

        lstKey1.Items.Add(New ListItem(strDefaultKeyLabel, "0"))

        lstKey2.Items.Add(New ListItem(strDefaultKeyLabel, "0"))

        lstKey3.Items.Add(New ListItem(strDefaultKeyLabel, "0"))

        Return True

    End Function


    ''' <summary>
    ''' Fills the assignment lists in three levels. Level 2 receives the chosen queue, and level 3
    ''' receives both the queue and the skill group. Any call returns True.
    ''' </summary>
    Public Function SetFormCallAssignment(intQueueID As Integer, intSkillGroupID As Integer, intUserID As Integer,
                                          intSessionUserID As Integer) As Boolean
        Set_AssignmentList(1, 0, 0, intQueueID, intSessionUserID)
        Set_AssignmentList(2, intQueueID, 0, intSkillGroupID, intSessionUserID)
        Set_AssignmentList(3, intQueueID, intSkillGroupID, intUserID, intSessionUserID)

        Return True
    End Function

    ''' <summary>
    ''' datDateEntered must be loaded before this runs, because it becomes the displayed log date.
    ''' The logged-date override flag is not touched here.
    ''' </summary>
    Public Function SetFormToEditMode() As Boolean

        txtRecordLogDate.Value = Format(datDateEntered, "yyyy-MM-dd HH:mm:ss")

        ' Edit mode always opens on tab "1", instead of the configured default tab used for new
        ' calls.
        _strDefaultTab = "1"

        lstSolutionType.Disabled = True

        pnlConf.Visible = False

        Return True
    End Function


End Class
