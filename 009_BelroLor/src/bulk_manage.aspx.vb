' Lets a user change several calls, problems or change requests through one form. On the first
' POST, Page_Load reads a comma-separated ID list and a record type. It checks access to the IDs
' in order, fills the form from the first record, and stops when a record is denied or sits in a
' different queue. On postback, hidden fields bring back the type and IDs. The first record is
' reloaded into oRecordDetails1 for comparison, access is checked again, and each numeric ID goes
' to Update_Click. Get_FormCallDetails fills oRecordDetails2 from the form and Set_RecordDetails
' writes it, so it must run first.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Net.Mail
Imports MailBee.Mime
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Web
Imports System.Data

Imports AlreRen
Imports AlreRen.versaLibrary
Imports AlreRen.versaLibraryWeb

Imports AlreRen.belroLor.Library

Partial Public Class bulk_manage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set only near the end of Page_Load, so any code that reads it earlier in the request sees an
    ''' empty string. It is Public so the page's binding expressions can reach it.
    ''' </summary>
    Public gDefaultKeyLabel As String = String.Empty

    ''' <summary>
    ''' Field initialisers run in declaration order, so oGlobalSettings must stay above strConnect,
    ''' which reads from it.
    ''' </summary>
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Every database object created on this page gets this one connection string, so a change in
    ''' GlobalSettings moves all reads and writes together.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.ConnectionString
    ''' <summary>
    ''' Shared by Page_Load and Check_RecordAccess. It gets its connection string at the start of
    ''' Page_Load, before RunCheck or any per-record check runs.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck

    ''' <summary>
    ''' Stays -1 until the security check passes.
    ''' </summary>
    Dim intReqUserID As Integer = -1
    ''' <summary>
    ''' Created in Page_Load only on the branch where the security check passes. The fill loop and
    ''' Get_FormCallDetails both use this instance to format and parse dates.
    ''' </summary>
    Dim oDateFormatTools As DateFormatTools
    ''' <summary>
    ''' Set from the posted form on the first POST and from hdnRecordTypeID on postbacks. Every
    ''' Select Case on the page switches on it to pick the detail class, table and columns.
    ''' </summary>
    Dim intRecordTypeID As Integer = 0
    ''' <summary>
    ''' Overwritten for each list entry that is processed. After a loop it holds the last numeric ID
    ''' reached, including the one at which a loop stopped early.
    ''' </summary>
    Dim intRecordID As Integer = 0
    ''' <summary>
    ''' Declared as Object so one field can hold a CallDetails, ProblemDetails or
    ''' ChangeRequestDetails, which makes all member access late-bound. It holds the first record as
    ''' stored, and the postback compares the posted contact fields against it.
    ''' </summary>
    Dim oRecordDetails1 As Object
    ''' <summary>
    ''' Uses the same late binding, but holds the values built from the form, not from the database.
    ''' Set_RecordDetails reads it, so it must be filled for the current record before that call.
    ''' </summary>
    Dim oRecordDetails2 As Object
    ''' <summary>
    ''' Copied from session key HD_GEOLOCATION when that key is present, and otherwise left as an
    ''' empty string.
    ''' </summary>
    Dim strGeoLocation As String = String.Empty

    ''' <summary>
    ''' Runs in three stages. First the security check. Then either the postback update or, on the
    ''' first POST, the form fill. Finally the hidden record type and key label are written and the
    ''' title is bound. The postback branch and the fill block exclude each other through
    ''' bolPostBack.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' These locals gather the first record's lookup IDs so the list setters can preselect
        ' them. They start at 0, which Set_Priority and Set_KeyList treat as no preselection.
        Dim intCallTypeID As Integer = 0
        Dim intReceivedByID As Integer = 0
        Dim intUrgencyID As Integer = 0
        Dim intRiskID As Integer = 0
        Dim intPriorityID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intKey1 As Integer = 0
        Dim intKey2 As Integer = 0
        Dim intKey3 As Integer = 0
        Dim intProductTypeID As Integer = 0
        Dim intProductID As Integer = 0
        Dim intImpactID As Integer = 0
        Dim intServiceAreaID As Integer = 0
        Dim intSymptomCodeID As Integer = 0
        Dim intCauseCodeID As Integer = 0

        ' Kept as display strings, left blank when the record has no date, and written straight
        ' into the two date text boxes.
        Dim strDueDate As String = String.Empty
        Dim strEstSolDate As String = String.Empty
        ' Starts True, so a request where no per-record check runs still counts as authorized. For
        ' example, with record type 0 no case matches, this stays True and the lists are filled
        ' for queue 0. Only a failed check in the fill loop clears it.
        Dim bolAuthorized As Boolean = True
        Dim bolDifferentQueues As Boolean = False

        ' Set True only inside the postback branch. The fill block below tests it, so a postback
        ' never refills the form from the database.
        Dim bolPostBack As Boolean = False

        ' Set before RunCheck and before any of the per-record checks that this request makes.
        oSecurityCheck.ConnectionString = strConnect
        ' Response.Redirect ends the response, so nothing below runs for a user who fails the
        ' check.
        If oSecurityCheck.RunCheck = False Then
            Response.Redirect("denied.aspx")
        Else
            ' This user ID is passed to every CheckCall, CheckProblem and CheckChangeRequest call
            ' on the page, so access is judged for the signed-in user.
            intReqUserID = oSecurityCheck.UserID
            ' Built only after the check passes, so a denied user never reaches any code that
            ' formats or parses dates.
            oDateFormatTools = New DateFormatTools(strConnect)

            If Not IsNothing(Session.Item("HD_GEOLOCATION")) Then
                strGeoLocation = Session.Item("HD_GEOLOCATION")
            End If
        End If

        If Me.IsPostBack = False Then
            ' The display mode is kept only when it is numeric.
            If IsNumeric(Request.QueryString("dmode")) Then
                ' Stored in a hidden field so it survives postbacks. A value such as "2" is kept.
                ' Text or an empty value leaves the field as the markup rendered it.
                hdnDisplayMode.Value = Request.QueryString("dmode")
            End If
        Else
            'Run the postback
            bolPostBack = True

            ' intRecordTypeID must be restored before Get_RecordDetails, because that call and
            ' every later type switch depend on it.
            intRecordTypeID = hdnRecordTypeID.Value
            ' hdnRecordID was set to the first entry during the original fill. The comparisons
            ' below are against that one record only, not against each record in the list.
            oRecordDetails1 = Get_RecordDetails(hdnRecordID.Value)
            'Verify the data is different
            If chkPROverride.Checked Then
                ' When the agent has edited the contact's name or email but the hidden IDs still
                ' equal the first record's, the IDs are cleared. This stops the edited details
                ' from staying linked to the old contact. A value is cleared only when it still
                ' matches the loaded one, so an ID chosen afresh on the client is kept.
                If txtFirstName.Text <> oRecordDetails1.FirstName Or
                    txtLastName.Text <> oRecordDetails1.LastName Or
                    txtEmail.Text <> oRecordDetails1.Email Then
                    'If Data is different clean the cache GUID and Contact Values
                    If txtContactIDGUID.Value = oRecordDetails1.ContactIDGUID Then
                        ' With the override on, Get_FormCallDetails copies these cleared values
                        ' and Set_RecordDetails writes them. Each updated record then stores an
                        ' empty GUID and ID 0 instead of the first record's contact.
                        txtContactIDGUID.Value = ""
                    End If
                    If txtCompanyIDGUID.Value = oRecordDetails1.CompanyIDGUID Then
                        txtCompanyIDGUID.Value = ""
                    End If
                    ' Example: the first record has FirstName "Ann" and ContactID 42. The agent
                    ' types "Anna" but the hidden ID is still 42, so it becomes 0. If the client
                    ' had picked contact 57, then 57 differs from 42 and the ID is kept.
                    If txtContactID.Value = oRecordDetails1.ContactID Then
                        txtContactID.Value = 0
                    End If
                    If txtCompanyID.Value = oRecordDetails1.CompanyID Then
                        txtCompanyID.Value = 0
                    End If
                End If
            End If
            If chkSROverride.Checked Then
                ' Same clearing for the requester fields, under their own override check. The two
                ' blocks are independent, so either, both or neither may run on a postback.
                If txtReqFirstName.Text <> oRecordDetails1.ReqFirstName Or
                    txtReqLastName.Text <> oRecordDetails1.ReqLastName Or
                    txtReqEmail.Text <> oRecordDetails1.ReqEmail Then
                    'If Data is different clean the cache GUID and Contact Values
                    If txtReqContactIDGUID.Value = oRecordDetails1.ReqContactIDGUID Then
                        txtReqContactIDGUID.Value = ""
                    End If
                    If txtReqCompanyIDGUID.Value = oRecordDetails1.ReqCompanyIDGUID Then
                        txtReqCompanyIDGUID.Value = ""
                    End If
                    If txtReqContactID.Value = oRecordDetails1.ReqContactID Then
                        txtReqContactID.Value = 0
                    End If
                    If txtReqCompanyID.Value = oRecordDetails1.ReqCompanyID Then
                        txtReqCompanyID.Value = 0
                    End If
                End If
            End If

            Dim oBulkIDs() As String
            Dim intBulkIDs As Integer = 0
            ' All IDs are access-checked before any record is touched, so one denied ID redirects
            ' before anything is written. Response.Redirect ends the response, so the update loop
            ' below never starts. Split of an empty string gives one empty element, which
            ' IsNumeric skips, so an empty list updates nothing.
            oBulkIDs = Split(hdnBulkIDs.Value, ",")
            For intBulkIDs = 0 To UBound(oBulkIDs)
                If IsNumeric(oBulkIDs(intBulkIDs)) Then
                    If Not Check_RecordAccess(CType(oBulkIDs(intBulkIDs), Integer)) Then
                        Response.Redirect("denied.aspx")
                    End If
                End If
            Next
            ' IDs are updated in list order. A duplicate ID in the list is updated once for each
            ' time it occurs, because nothing removes repeats.
            For intBulkIDs = 0 To UBound(oBulkIDs)
                If IsNumeric(oBulkIDs(intBulkIDs)) Then
                    intRecordID = CType(oBulkIDs(intBulkIDs), Integer)
                    ' intRecordID is the page field, so code run by Update_Click sees the same
                    ' value that was passed in.
                    Update_Click(intRecordID)
                End If
            Next
        End If

        ' The form is filled only on the first POST that carries "bulkids". A request with no body
        ' leaves the lists empty.
        If (Request.TotalBytes <> 0) And (bolPostBack = False) Then
            ' An empty or missing "bulkids" field skips the whole block, and the page renders with
            ' empty lists. hdnBulkIDs keeps the raw string so the postback can split it the same
            ' way.
            If Request.Form("bulkids") <> "" Then
                hdnBulkIDs.Value = Request.Form("bulkids")
                ' A non-numeric record type leaves intRecordTypeID at 0, which matches no case
                ' below.
                If IsNumeric(Request.Form("recordtypeid")) Then
                    ' Assigned through implicit conversion from the form string. For example, "3"
                    ' becomes 3.
                    intRecordTypeID = Request.Form("recordtypeid")
                End If

                Dim oBulkIDs() As String
                Dim intBulkIDs As Integer = 0
                ' The split matches the one in the postback branch, so both passes walk identical
                ' entries.
                oBulkIDs = Split(hdnBulkIDs.Value, ",")
                ' The scan stops at the first record that is denied or that has a different queue.
                ' Entries after that point are neither checked nor loaded.
                For intBulkIDs = 0 To UBound(oBulkIDs)
                    If IsNumeric(oBulkIDs(intBulkIDs)) Then
                        intRecordID = CType(oBulkIDs(intBulkIDs), Integer)

                        ' Work happens only when the type matches one of the three record types.
                        ' For any other type the loop still runs over the entries but does nothing
                        ' with them.
                        Select Case intRecordTypeID
                            Case recordtypes.call
                                ' Access is checked before the details load, so a denied record's
                                ' data never reaches the form.
                                If oSecurityCheck.CheckCall(intRecordID, intReqUserID) Then
                                    Dim oCall As New CallDetails
                                    oCall.ConnectionString = strConnect
                                    oCall.CallID = intRecordID
                                    ' A record whose details fail to load is skipped without
                                    ' notice. It is not compared against the queue and changes no
                                    ' flag.
                                    If oCall.GetCallDetails() Then
                                        ' Only the first entry in the list fills the form and sets
                                        ' the reference queue. If that entry is not numeric or its
                                        ' details fail to load, intQueueID stays 0 and later
                                        ' records are compared against 0.
                                        If intBulkIDs = 0 Then
                                            ' Saved so the postback can reload this same record as
                                            ' the baseline for its contact comparisons.
                                            hdnRecordID.Value = intRecordID
                                            ' intCallTypeID holds the type ID for all three record
                                            ' types, and Set_RecordEntityTypes preselects it in
                                            ' lstCallType.
                                            intCallTypeID = oCall.CallTypeID
                                            intReceivedByID = oCall.ReceivedByID
                                            intUrgencyID = oCall.UrgencyID
                                            intRiskID = oCall.RiskID
                                            intPriorityID = oCall.PriorityID

                                            ' Becomes the reference queue for later entries and
                                            ' the queue that the priority labels and key lists are
                                            ' built for.
                                            intQueueID = oCall.QueueID
                                            intKey1 = oCall.Key1
                                            intKey2 = oCall.Key2
                                            intKey3 = oCall.Key3
                                            intProductTypeID = oCall.ProductTypeID
                                            intProductID = oCall.ProductID
                                            intImpactID = oCall.ImpactID
                                            intServiceAreaID = oCall.ServiceAreaID
                                            intSymptomCodeID = oCall.SymptomCodeID
                                            intCauseCodeID = oCall.CauseCodeID

                                            ' For calls, a date equal to the default value
                                            ' (midnight) counts as unset and shows blank.
                                            If oCall.DueDate = #12:00:00 AM# Then
                                                strDueDate = ""
                                            Else
                                                ' The formatted text is what Get_FormCallDetails
                                                ' later reads back through CorrectFormat. Display
                                                ' and parsing therefore both go through
                                                ' DateFormatTools, with True passed both times.
                                                strDueDate = oDateFormatTools.DisplayFormat(oCall.DueDate, True)
                                            End If
                                            If oCall.EstSolDate = #12:00:00 AM# Then
                                                strEstSolDate = ""
                                            Else
                                                strEstSolDate = oDateFormatTools.DisplayFormat(oCall.EstSolDate, True)
                                            End If

                                            txtDueDate.Text = strDueDate
                                            txtEstSolDate.Text = strEstSolDate

                                            ' Hidden IDs and GUIDs travel with the form so the
                                            ' postback can tell whether the contact link still
                                            ' matches the first record.
                                            txtCompanyID.Value = oCall.CompanyID
                                            txtCompanyIDGUID.Value = oCall.CompanyIDGUID
                                            txtContactID.Value = oCall.ContactID
                                            txtContactIDGUID.Value = oCall.ContactIDGUID

                                            txtCompanyName.Text = oCall.CompanyName
                                            txtJobTitle.Text = oCall.JobTitle
                                            txtFirstName.Text = oCall.FirstName
                                            txtLastName.Text = oCall.LastName
                                            txtEmail.Text = oCall.Email
                                            txtPhone.Text = oCall.Phone
                                            txtDivision.Text = oCall.Division
                                            txtDepartment.Text = oCall.Department
                                            txtLocation.Text = oCall.Location
                                            txtComputer.Text = oCall.Computer
                                            txtUsername.Text = oCall.Username

                                            ' The requester fields mirror the contact fields above
                                            ' under the Req prefix, and chkSROverride governs them
                                            ' on postback.
                                            txtReqCompanyID.Value = oCall.ReqCompanyID
                                            txtReqCompanyIDGUID.Value = oCall.ReqCompanyIDGUID
                                            txtReqContactID.Value = oCall.ReqContactID
                                            txtReqContactIDGUID.Value = oCall.ReqContactIDGUID

                                            txtReqCompanyName.Text = oCall.ReqCompanyName
                                            txtReqJobTitle.Text = oCall.ReqJobTitle
                                            txtReqFirstName.Text = oCall.ReqFirstName
                                            txtReqLastName.Text = oCall.ReqLastName
                                            txtReqEmail.Text = oCall.ReqEmail
                                            txtReqPhone.Text = oCall.ReqPhone
                                            txtReqDivision.Text = oCall.ReqDivision
                                            txtReqDepartment.Text = oCall.ReqDepartment
                                            txtReqLocation.Text = oCall.ReqLocation
                                            txtReqComputer.Text = oCall.ReqComputer
                                            txtReqUsername.Text = oCall.ReqUsername

                                        End If

                                        ' Every record's queue is compared with the first
                                        ' record's. The first record always matches itself. A
                                        ' mismatch stops the scan, and the lists are then left
                                        ' unfilled.
                                        If oCall.QueueID <> intQueueID Then
                                            bolDifferentQueues = True
                                            Exit For
                                        End If
                                    End If
                                Else
                                    ' Any record the user cannot open stops the scan, and the page
                                    ' later redirects to denied.aspx.
                                    bolAuthorized = False
                                    Exit For
                                End If
                            ' Same flow as the call branch: access check, load, first-entry fill,
                            ' then queue comparison. Only the date test differs, using IsNothing
                            ' rather than the midnight value.
                            Case recordtypes.problem
                                If oSecurityCheck.CheckProblem(intRecordID, intReqUserID) Then
                                    Dim oProblem As New ProblemDetails
                                    oProblem.ConnectionString = strConnect
                                    oProblem.ProblemID = intRecordID
                                    If oProblem.GetProblemDetails() Then
                                        If intBulkIDs = 0 Then
                                            hdnRecordID.Value = intRecordID
                                            intCallTypeID = oProblem.ProblemTypeID
                                            intReceivedByID = oProblem.ReceivedByID
                                            intUrgencyID = oProblem.UrgencyID
                                            intRiskID = oProblem.RiskID
                                            intPriorityID = oProblem.PriorityID

                                            intQueueID = oProblem.QueueID
                                            intKey1 = oProblem.Key1
                                            intKey2 = oProblem.Key2
                                            intKey3 = oProblem.Key3
                                            intProductTypeID = oProblem.ProductTypeID
                                            intProductID = oProblem.ProductID
                                            intImpactID = oProblem.ImpactID
                                            intServiceAreaID = oProblem.ServiceAreaID
                                            intSymptomCodeID = oProblem.SymptomCodeID
                                            intCauseCodeID = oProblem.CauseCodeID

                                            ' A blank field is shown when the date is Nothing.
                                            If IsNothing(oProblem.DueDate) = False Then
                                                strDueDate = oDateFormatTools.DisplayFormat(oProblem.DueDate, True)
                                            Else
                                                strDueDate = ""
                                            End If
                                            If IsNothing(oProblem.EstSolDate) = False Then
                                                strEstSolDate = oDateFormatTools.DisplayFormat(oProblem.EstSolDate, True)
                                            Else
                                                strEstSolDate = ""
                                            End If

                                            txtDueDate.Text = strDueDate
                                            txtEstSolDate.Text = strEstSolDate

                                            txtCompanyID.Value = oProblem.CompanyID
                                            txtCompanyIDGUID.Value = oProblem.CompanyIDGUID

                                            txtContactID.Value = oProblem.ContactID
                                            txtContactIDGUID.Value = oProblem.ContactIDGUID

                                            txtCompanyName.Text = oProblem.CompanyName
                                            txtJobTitle.Text = oProblem.JobTitle
                                            txtFirstName.Text = oProblem.FirstName
                                            txtLastName.Text = oProblem.LastName
                                            txtEmail.Text = oProblem.Email
                                            txtPhone.Text = oProblem.Phone
                                            txtDivision.Text = oProblem.Division
                                            txtDepartment.Text = oProblem.Department
                                            txtLocation.Text = oProblem.Location
                                            txtComputer.Text = oProblem.Computer
                                            txtUsername.Text = oProblem.Username

                                            txtReqCompanyID.Value = oProblem.ReqCompanyID
                                            txtReqCompanyIDGUID.Value = oProblem.ReqCompanyIDGUID
                                            txtReqContactID.Value = oProblem.ReqContactID
                                            txtReqContactIDGUID.Value = oProblem.ReqContactIDGUID

                                            txtReqCompanyName.Text = oProblem.ReqCompanyName
                                            txtReqJobTitle.Text = oProblem.ReqJobTitle
                                            txtReqFirstName.Text = oProblem.ReqFirstName
                                            txtReqLastName.Text = oProblem.ReqLastName
                                            txtReqEmail.Text = oProblem.ReqEmail
                                            txtReqPhone.Text = oProblem.ReqPhone
                                            txtReqDivision.Text = oProblem.ReqDivision
                                            txtReqDepartment.Text = oProblem.ReqDepartment
                                            txtReqLocation.Text = oProblem.ReqLocation
                                            txtReqComputer.Text = oProblem.ReqComputer
                                            txtReqUsername.Text = oProblem.ReqUsername
                                        End If

                                        ' Example: a first problem in queue 3 followed by a
                                        ' problem in queue 5 sets bolDifferentQueues and stops the
                                        ' scan. The text boxes keep the first problem's values,
                                        ' and no lists are filled.
                                        If oProblem.QueueID <> intQueueID Then
                                            bolDifferentQueues = True
                                            Exit For
                                        End If
                                    End If
                                Else
                                    bolAuthorized = False
                                    Exit For
                                End If
                            ' Change requests follow the problem branch step for step, including
                            ' the IsNothing date test.
                            Case recordtypes.changerequest
                                If oSecurityCheck.CheckChangeRequest(intRecordID, intReqUserID) Then
                                    Dim oCR As New ChangeRequestDetails
                                    oCR.ConnectionString = strConnect
                                    oCR.ChangeRequestID = intRecordID
                                    If oCR.GetChangeRequestDetails() Then
                                        If intBulkIDs = 0 Then
                                            hdnRecordID.Value = intRecordID
                                            intCallTypeID = oCR.ChangeRequestTypeID
                                            intReceivedByID = oCR.ReceivedByID
                                            intUrgencyID = oCR.UrgencyID
                                            intRiskID = oCR.RiskID
                                            intPriorityID = oCR.PriorityID

                                            intQueueID = oCR.QueueID
                                            intKey1 = oCR.Key1
                                            intKey2 = oCR.Key2
                                            intKey3 = oCR.Key3
                                            intProductTypeID = oCR.ProductTypeID
                                            intProductID = oCR.ProductID
                                            intImpactID = oCR.ImpactID
                                            intServiceAreaID = oCR.ServiceAreaID
                                            intSymptomCodeID = oCR.SymptomCodeID
                                            intCauseCodeID = oCR.CauseCodeID

                                            If IsNothing(oCR.DueDate) = False Then
                                                strDueDate = oDateFormatTools.DisplayFormat(oCR.DueDate, True)
                                            Else
                                                strDueDate = ""
                                            End If
                                            If IsNothing(oCR.EstSolDate) = False Then
                                                strEstSolDate = oDateFormatTools.DisplayFormat(oCR.EstSolDate, True)
                                            Else
                                                strEstSolDate = ""
                                            End If

                                            txtDueDate.Text = strDueDate
                                            txtEstSolDate.Text = strEstSolDate

                                            txtCompanyID.Value = oCR.CompanyID
                                            txtCompanyIDGUID.Value = oCR.CompanyIDGUID

                                            txtContactID.Value = oCR.ContactID
                                            txtContactIDGUID.Value = oCR.ContactIDGUID

                                            txtCompanyName.Text = oCR.CompanyName
                                            txtJobTitle.Text = oCR.JobTitle
                                            txtFirstName.Text = oCR.FirstName
                                            txtLastName.Text = oCR.LastName
                                            txtEmail.Text = oCR.Email
                                            txtPhone.Text = oCR.Phone
                                            txtDivision.Text = oCR.Division
                                            txtDepartment.Text = oCR.Department
                                            txtLocation.Text = oCR.Location
                                            txtComputer.Text = oCR.Computer
                                            txtUsername.Text = oCR.Username

                                            txtReqCompanyID.Value = oCR.ReqCompanyID
                                            txtReqCompanyIDGUID.Value = oCR.ReqCompanyIDGUID
                                            txtReqContactID.Value = oCR.ReqContactID
                                            txtReqContactIDGUID.Value = oCR.ReqContactIDGUID

                                            txtReqCompanyName.Text = oCR.ReqCompanyName
                                            txtReqJobTitle.Text = oCR.ReqJobTitle
                                            txtReqFirstName.Text = oCR.ReqFirstName
                                            txtReqLastName.Text = oCR.ReqLastName
                                            txtReqEmail.Text = oCR.ReqEmail
                                            txtReqPhone.Text = oCR.ReqPhone
                                            txtReqDivision.Text = oCR.ReqDivision
                                            txtReqDepartment.Text = oCR.ReqDepartment
                                            txtReqLocation.Text = oCR.ReqLocation
                                            txtReqComputer.Text = oCR.ReqComputer
                                            txtReqUsername.Text = oCR.ReqUsername
                                        End If

                                        If oCR.QueueID <> intQueueID Then
                                            bolDifferentQueues = True
                                            Exit For
                                        End If
                                    End If
                                Else
                                    bolAuthorized = False
                                    Exit For
                                End If
                        End Select
                    End If
                Next
            End If

            ' The lookup lists are filled only when both flags allow it. On the queue-mismatch
            ' path the text boxes keep what the first entry wrote, but every list stays empty.
            If bolAuthorized = True And bolDifferentQueues = False Then
                ' Each setter gets the first record's stored ID so the matching entry starts
                ' selected.
                Set_RecordEntityTypes(intCallTypeID)
                Set_ReceivedBy(intReceivedByID)
                ' Set_Queue adds items without clearing the list first, and this is its one call
                ' in the request.
                Set_Queue(intQueueID)
                Set_Urgency(intUrgencyID)
                Set_Risk(intRiskID)
                Set_ProductType(intProductTypeID)
                Set_Product(intProductID)
                Set_Impact(intImpactID)
                Set_ServiceArea(intServiceAreaID)
                Set_SymptomCode(intSymptomCodeID)
                Set_CauseCode(intCauseCodeID)

                ' The order matters: priority labels depend on the queue, key 2 is filtered by key
                ' 1, and key 3 is filtered by keys 1 and 2.
                Set_Priority(intQueueID, intPriorityID)
                ' Example: a first record with keys 4, 9 and 0. Key 1 lists the queue's primary
                ' keys with 4 selected. Key 2 lists secondaries under primary 4 with 9 selected.
                ' Key 3 lists tertiaries under 4 and 9, and its prompt entry stays selected.
                Set_KeyList(intQueueID, 1, 0, 0, intKey1)
                Set_KeyList(intQueueID, 2, intKey1, 0, intKey2)
                Set_KeyList(intQueueID, 3, intKey1, intKey2, intKey3)

                Select Case intRecordTypeID
                    Case recordtypes.call
                        ' The title lists the posted comma-separated IDs, encoded.
                        LiteralTitle.Text = "Bulk Manage " & oGlobalSettings.SysLabels("SysLabel21") & " [# " & HttpUtility.HtmlEncode(hdnBulkIDs.Value) & "]"
                    Case recordtypes.problem
                        LiteralTitle.Text = "Bulk Manage " & oGlobalSettings.SysLabels("SysLabel36") & " [# " & HttpUtility.HtmlEncode(hdnBulkIDs.Value) & "]"
                    Case recordtypes.changerequest
                        LiteralTitle.Text = "Bulk Manage " & oGlobalSettings.SysLabels("SysLabel44") & " [# " & HttpUtility.HtmlEncode(hdnBulkIDs.Value) & "]"
                End Select
            Else
                ' A queue mismatch shows a message instead of redirecting. The Exit For statements
                ' mean only one of the two flags can be set.
                If bolDifferentQueues = True Then
                    ' The message uses the SysLabel8 text, the same label that gDefaultKeyLabel is
                    ' built from below.
                    hdnSysMsg.Value = "You cannot bulk edit records from different " & oGlobalSettings.SysLabels("SysLabel8")
                Else
                    Response.Redirect("denied.aspx")
                End If
            End If
        End If

        ' The record type is written back on every request so the next postback can restore
        ' intRecordTypeID from it.
        hdnRecordTypeID.Value = intRecordTypeID
        ' Rebuilt on every request, so the prompt follows the current SysLabel8 text.
        gDefaultKeyLabel = "{ Select " & oGlobalSettings.SysLabels("SysLabel8") & " }"

        ' Binding runs last so binding expressions see gDefaultKeyLabel and the filled controls.
        LiteralTitle.DataBind()
    End Sub

    ''' <summary>
    ''' Loads the first selected record into oRecordDetails1 and also returns it. The load's success
    ''' flag is ignored, so a failed load returns an object with its default values.
    ''' </summary>
    Public Function Get_RecordDetails(ByVal intRecordID As Integer)
        ' Each branch builds the typed details object, then sets and loads it through the Object
        ' field. An unknown intRecordTypeID matches no case and returns whatever the field already
        ' held, which is Nothing on a fresh request.
        Select Case intRecordTypeID
            Case recordtypes.call
                Dim oCallDetails As New CallDetails
                oRecordDetails1 = oCallDetails
                oRecordDetails1.ConnectionString = strConnect
                oRecordDetails1.CallID = intRecordID
                oRecordDetails1.GetCallDetails()
            Case recordtypes.problem
                Dim oProblemDetails As New ProblemDetails
                oRecordDetails1 = oProblemDetails
                oRecordDetails1.ConnectionString = strConnect
                oRecordDetails1.ProblemID = intRecordID
                oRecordDetails1.GetProblemDetails()
            Case recordtypes.changerequest
                Dim oChangeRequestDetails As New ChangeRequestDetails
                oRecordDetails1 = oChangeRequestDetails
                oRecordDetails1.ConnectionString = strConnect
                oRecordDetails1.ChangeRequestID = intRecordID
                oRecordDetails1.GetChangeRequestDetails()
        End Select

        Return oRecordDetails1
    End Function

    ''' <summary>
    ''' Writes the form values to one record. oRecordDetails2 must already hold them, filled by
    ''' Get_FormCallDetails. It is late-bound, so a missing member fails only at run time. Numeric
    ''' values are joined into the SQL text, and text values are passed as parameters.
    ''' </summary>
    Public Function Set_RecordDetails(ByVal intRecordID As Integer) As Boolean
        Dim oDateFormatTools As New DateFormatTools(strConnect)

        Dim strSQL As String = String.Empty

        Dim intKey1
        Dim intKey2
        Dim intKey3
        Dim intReplicationBit
        Dim bolDueDateNotification
        Dim strDueDate As String = String.Empty
        Dim bolEstSolDateNotification
        Dim strEstSolDate As String = String.Empty
        Dim intSysReplication As Integer = 0

        ' Keys are read from the raw posted form rather than from the controls. A missing or
        ' non-numeric key is stored as 0, the value of the "{ Select Below }" entry.
        If IsNumeric(Request.Form("lstKey1")) Then
            intKey1 = CInt(Request.Form("lstKey1"))
        Else
            intKey1 = 0
        End If
        If IsNumeric(Request.Form("lstKey2")) Then
            intKey2 = CInt(Request.Form("lstKey2"))
        Else
            intKey2 = 0
        End If
        If IsNumeric(Request.Form("lstKey3")) Then
            intKey3 = CInt(Request.Form("lstKey3"))
        Else
            intKey3 = 0
        End If

        intSysReplication = 2 ^ intReplicationBit

        ' CInt throws if the posted queue value is empty or not numeric.
        If CInt(lstQueue.Value) = 0 Then
            ' Storing 1 makes the later "= True" tests pass, because a nonzero value converts to
            ' True. For queue 0 the UPDATE gains "DueDateNotification = 0, " and the escalation
            ' reset runs.
            bolDueDateNotification = 1
        End If

        ' Each table names its type and received-by columns differently. The shared column list is
        ' appended after this Select.
        Select Case intRecordTypeID
            Case recordtypes.call
                ' ReceivedByID was set through CInt in Get_FormCallDetails, so only an integer's
                ' text is joined into the SQL here.
                strSQL = "UPDATE tbl_Calls SET CallType = @RecordTypeID, ReceivedBy = " & oRecordDetails2.ReceivedByID
            Case recordtypes.problem
                strSQL = "UPDATE tbl_Problems SET ProblemTypeID = @RecordTypeID, ReceivedByID = " & oRecordDetails2.ReceivedByID
            Case recordtypes.changerequest
                strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestTypeID = @RecordTypeID, ReceivedByID = " & oRecordDetails2.ReceivedByID
        End Select
        ' LastUpdated uses the web server's clock, not the database server's.
        strSQL += ", SysReplication = " & intSysReplication.ToString & ", LastUpdated = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', PriorityID = @PriorityID, Key1 = " & intKey1.ToString & ", Key2 = " & intKey2.ToString &
        ", Key3 = " & intKey3.ToString & ", RiskID = " & oRecordDetails2.RiskID.ToString & ", ProductTypeID = " & oRecordDetails2.ProductTypeID.ToString & ", ProductID = " & oRecordDetails2.ProductID.ToString &
        ", ImpactID = " & oRecordDetails2.ImpactID.ToString & ", UrgencyID = " & oRecordDetails2.UrgencyID.ToString & ", ServiceAreaID = " & oRecordDetails2.ServiceAreaID.ToString &
        ", SymptomCodeID = " & oRecordDetails2.SymptomCodeID.ToString & ", CauseCodeID = " & oRecordDetails2.CauseCodeID.ToString & ", "
        ' A parsed date is written as a quoted yyyy/MM/dd HH:mm:ss literal. When the member holds
        ' the default value, the inner test leaves strDueDate empty and the column is set to NULL.
        If IsDate(oRecordDetails2.DueDate) Then
            If oRecordDetails2.DueDate <> Nothing Then strDueDate = Format(oRecordDetails2.DueDate, "yyyy/MM/dd HH:mm:ss")
            strSQL += "DueDate = " & If(strDueDate = "", "NULL", "'" & strDueDate & "'") & ", "
        End If
        ' This adds the notification reset only when the queue-0 flag above was set.
        If bolDueDateNotification = True Then
            strSQL += "DueDateNotification = 0, "
        End If
        ' EstSolDate uses the same IsDate test, the same format and the same empty-to-NULL rule as
        ' DueDate.
        If IsDate(oRecordDetails2.EstSolDate) Then
            If oRecordDetails2.EstSolDate <> Nothing Then strEstSolDate = Format(oRecordDetails2.EstSolDate, "yyyy/MM/dd HH:mm:ss")
            strSQL += "EstSolDate = " & If(strEstSolDate = "", "NULL", "'" & strEstSolDate & "'") & ", "
        End If
        If bolEstSolDateNotification = True Then
            strSQL += "EstSolDateNotification = 0, "
        End If

        ' Contact columns are written only when chkPROverride is checked, matching
        ' Get_FormCallDetails, which fills these fields under the same check. The two conditions
        ' must change together.
        If chkPROverride.Checked Then
            strSQL += "CompanyID = " & oRecordDetails2.CompanyID.ToString & ", ContactID = " & oRecordDetails2.ContactID.ToString & ", " &
            "CompanyIDGUID = @CompanyIDGUID, " &
            "ContactIDGUID = @ContactIDGUID, " &
            "CompanyName = @CompanyName, JobTitle = @JobTitle, " &
            "FirstName = @FirstName, " &
            "LastName = @LastName, " &
            "Email = @Email, Username = @Username, " &
            "Phone = @Phone, Division = @Division, " &
            "Department = @Department, Location = @Location, " &
            "Computer = @Computer, "
        End If
        ' Each clause ends with ", ", the last one is taken off before WHERE.
        If chkSROverride.Checked Then
            strSQL += "ReqCompanyID = " & oRecordDetails2.ReqCompanyID.ToString & ", ReqContactID = " & oRecordDetails2.ReqContactID.ToString & ", " &
            "ReqCompanyIDGUID = @ReqCompanyIDGUID, " &
            "ReqContactIDGUID = @ReqContactIDGUID, " &
            "ReqCompanyName = @ReqCompanyName, ReqJobTitle = @ReqJobTitle, " &
            "ReqFirstName = @ReqFirstName, " &
            "ReqLastName = @ReqLastName, " &
            "ReqEmail = @ReqEmail, ReqUsername = @ReqUsername, " &
            "ReqPhone = @ReqPhone, ReqDivision = @ReqDivision, " &
            "ReqDepartment = @ReqDepartment, ReqLocation = @ReqLocation, " &
            "ReqComputer = @ReqComputer, "
        End If
        ' Example: "..., CauseCodeID = 7, " loses its last two characters and becomes "...,
        ' CauseCodeID = 7 " before WHERE is added. The CauseCodeID clause is added for every
        ' record, so there is always a trailing ", " to remove.
        strSQL = strSQL.Substring(0, strSQL.Length - 2) & " "

        Select Case intRecordTypeID
            Case recordtypes.call
                ' The record ID is an Integer, so the WHERE clause limits the UPDATE to that one
                ' key value in the chosen table.
                strSQL += "WHERE CallID = " & intRecordID.ToString
            Case recordtypes.problem
                strSQL += "WHERE ProblemID = " & intRecordID.ToString
            Case recordtypes.changerequest
                strSQL += "WHERE ChangeRequestID = " & intRecordID.ToString
        End Select

        ' A new SqlDatabase is built for each call, and the same instance also runs the escalation
        ' reset below.
        Dim db As New SqlDatabase(strConnect)
        Dim oCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        ' Type and priority IDs go in as strings, and SQL Server converts them to the column type.
        db.AddInParameter(oCommand, "@RecordTypeID", DbType.String, Get_SqlText(lstCallType.SelectedItem.Value))
        ' Both parameters are added for every record type, because both placeholders sit in the
        ' opening part of the SQL whatever the type.
        db.AddInParameter(oCommand, "@PriorityID", DbType.String, Get_SqlText(lstPriority.Value))
        ' The parameters added here must match the placeholders added to strSQL under the same
        ' check. A placeholder without a parameter fails when the command executes.
        If chkPROverride.Checked Then
            ' Get_SqlText turns Nothing into an empty string, so blank fields are stored as empty
            ' text, not NULL.
            db.AddInParameter(oCommand, "@CompanyIDGUID", DbType.String, Get_SqlText(oRecordDetails2.CompanyIDGUID))
            db.AddInParameter(oCommand, "@ContactIDGUID", DbType.String, Get_SqlText(oRecordDetails2.ContactIDGUID))
            db.AddInParameter(oCommand, "@CompanyName", DbType.String, Get_SqlText(oRecordDetails2.CompanyName))
            db.AddInParameter(oCommand, "@JobTitle", DbType.String, Get_SqlText(oRecordDetails2.JobTitle))
            db.AddInParameter(oCommand, "@FirstName", DbType.String, Get_SqlText(oRecordDetails2.FirstName))
            db.AddInParameter(oCommand, "@LastName", DbType.String, Get_SqlText(oRecordDetails2.LastName))
            db.AddInParameter(oCommand, "@Email", DbType.String, Get_SqlText(oRecordDetails2.Email))
            db.AddInParameter(oCommand, "@Username", DbType.String, Get_SqlText(oRecordDetails2.Username))
            db.AddInParameter(oCommand, "@Phone", DbType.String, Get_SqlText(oRecordDetails2.Phone))
            db.AddInParameter(oCommand, "@Division", DbType.String, Get_SqlText(oRecordDetails2.Division))
            db.AddInParameter(oCommand, "@Department", DbType.String, Get_SqlText(oRecordDetails2.Department))
            db.AddInParameter(oCommand, "@Location", DbType.String, Get_SqlText(oRecordDetails2.Location))
            db.AddInParameter(oCommand, "@Computer", DbType.String, Get_SqlText(oRecordDetails2.Computer))
        End If
        If chkSROverride.Checked Then
            db.AddInParameter(oCommand, "@ReqCompanyIDGUID", DbType.String, Get_SqlText(oRecordDetails2.ReqCompanyIDGUID))
            db.AddInParameter(oCommand, "@ReqContactIDGUID", DbType.String, Get_SqlText(oRecordDetails2.ReqContactIDGUID))
            db.AddInParameter(oCommand, "@ReqCompanyName", DbType.String, Get_SqlText(oRecordDetails2.ReqCompanyName))
            db.AddInParameter(oCommand, "@ReqJobTitle", DbType.String, Get_SqlText(oRecordDetails2.ReqJobTitle))
            db.AddInParameter(oCommand, "@ReqFirstName", DbType.String, Get_SqlText(oRecordDetails2.ReqFirstName))
            db.AddInParameter(oCommand, "@ReqLastName", DbType.String, Get_SqlText(oRecordDetails2.ReqLastName))
            db.AddInParameter(oCommand, "@ReqEmail", DbType.String, Get_SqlText(oRecordDetails2.ReqEmail))
            db.AddInParameter(oCommand, "@ReqUsername", DbType.String, Get_SqlText(oRecordDetails2.ReqUsername))
            db.AddInParameter(oCommand, "@ReqPhone", DbType.String, Get_SqlText(oRecordDetails2.ReqPhone))
            db.AddInParameter(oCommand, "@ReqDivision", DbType.String, Get_SqlText(oRecordDetails2.ReqDivision))
            db.AddInParameter(oCommand, "@ReqDepartment", DbType.String, Get_SqlText(oRecordDetails2.ReqDepartment))
            db.AddInParameter(oCommand, "@ReqLocation", DbType.String, Get_SqlText(oRecordDetails2.ReqLocation))
            db.AddInParameter(oCommand, "@ReqComputer", DbType.String, Get_SqlText(oRecordDetails2.ReqComputer))
        End If
        ' Runs the main UPDATE. An exception here leaves the method, so the escalation reset is
        ' not reached and no True is returned.
        db.ExecuteNonQuery(oCommand)

        ' The escalation reset runs only when bolDueDateNotification was set, which here happens
        ' only for queue value 0. Any error from this second UPDATE is swallowed by the empty
        ' Catch, and the method still returns True after the main UPDATE has run.
        If bolDueDateNotification = True Then
            'Reset escalation trigger flags to false
            Select Case intRecordTypeID
                Case recordtypes.call
                    ' Clears all ten trigger flags for the record and stamps the row with the same
                    ' SysReplication value as the main UPDATE.
                    strSQL = "UPDATE tbl_CallEscalations Set Trigger1 = 0, Trigger2 = 0, Trigger3 = 0, Trigger4 = 0, Trigger5 = 0, Trigger6 = 0, Trigger7 = 0, Trigger8 = 0, Trigger9 = 0, Trigger10 = 0, SysReplication = " & intSysReplication.ToString & " WHERE CallID = " & intRecordID.ToString
                Case recordtypes.problem
                    strSQL = "UPDATE tbl_ProblemEscalations Set Trigger1 = 0, Trigger2 = 0, Trigger3 = 0, Trigger4 = 0, Trigger5 = 0, Trigger6 = 0, Trigger7 = 0, Trigger8 = 0, Trigger9 = 0, Trigger10 = 0, SysReplication = " & intSysReplication.ToString & " WHERE ProblemID = " & intRecordID.ToString
                Case recordtypes.changerequest
                    strSQL = "UPDATE tbl_ChangeRequestEscalations Set Trigger1 = 0, Trigger2 = 0, Trigger3 = 0, Trigger4 = 0, Trigger5 = 0, Trigger6 = 0, Trigger7 = 0, Trigger8 = 0, Trigger9 = 0, Trigger10 = 0, SysReplication = " & intSysReplication.ToString & " WHERE ChangeRequestID = " & intRecordID.ToString
            End Select

            Try
                db.ExecuteNonQuery(CommandType.Text, strSQL)
            Catch

            End Try
        End If

        db = Nothing

        ' Every path that finishes returns True. Failures of the main UPDATE surface only as
        ' exceptions.
        Return True
    End Function

    ''' <summary>
    ''' Builds oRecordDetails2 from the posted form for one record ID. Every list control must have
    ''' a selected item, or SelectedItem is Nothing and the member access throws.
    ''' </summary>
    Public Function Get_FormCallDetails(ByVal intRecordID As Integer)
        Dim strDateTmp As String = String.Empty

        ' A new details object is made on each call, so values from the previous record in the
        ' bulk loop do not carry over. Any property not copied here keeps the class default,
        ' because nothing is loaded from the database.
        Select Case intRecordTypeID
            Case recordtypes.call
                Dim oCallDetails As New CallDetails
                oRecordDetails2 = oCallDetails
                oRecordDetails2.ConnectionString = strConnect
                oRecordDetails2.CallID = intRecordID
                ' lstCallType serves as the type list for all three record types. Its value
                ' becomes the type ID and its text the type name.
                oRecordDetails2.CallTypeID = CInt(lstCallType.SelectedItem.Value)
                oRecordDetails2.CallType = lstCallType.SelectedItem.Text
            Case recordtypes.problem
                Dim oProblemDetails As New ProblemDetails
                oRecordDetails2 = oProblemDetails
                oRecordDetails2.ConnectionString = strConnect
                oRecordDetails2.ProblemID = intRecordID
                oRecordDetails2.ProblemTypeID = CInt(lstCallType.SelectedItem.Value)
                oRecordDetails2.ProblemType = lstCallType.SelectedItem.Text
            Case recordtypes.changerequest
                Dim oChangeRequestDetails As New ChangeRequestDetails
                oRecordDetails2 = oChangeRequestDetails
                oRecordDetails2.ConnectionString = strConnect
                oRecordDetails2.ChangeRequestID = intRecordID
                oRecordDetails2.ChangeRequestTypeID = CInt(lstCallType.SelectedItem.Value)
                oRecordDetails2.ChangeRequestType = lstCallType.SelectedItem.Text
        End Select

        ' Session "HD_USER" must hold a UserDetails object, or the cast fails.
        oRecordDetails2.HDUserFullName = CType(Session.Item("HD_USER"), UserDetails).UserFirstName & " " & CType(Session.Item("HD_USER"), UserDetails).UserLastName

        ' Each ID and text pair comes from the same selected item, so the stored ID and its
        ' display text agree.
        oRecordDetails2.ReceivedByID = CInt(lstReceivedBy.SelectedItem.Value)
        oRecordDetails2.ReceivedBy = lstReceivedBy.SelectedItem.Text
        ' lstPriority is read through Value rather than SelectedItem. CInt throws when that value
        ' is empty or not numeric.
        oRecordDetails2.PriorityID = CInt(lstPriority.Value)
        oRecordDetails2.UrgencyID = CInt(lstUrgency.SelectedItem.Value)
        oRecordDetails2.Urgency = lstUrgency.SelectedItem.Text
        oRecordDetails2.RiskID = CInt(lstRisk.SelectedItem.Value)
        oRecordDetails2.Risk = lstRisk.SelectedItem.Text
        oRecordDetails2.ProductTypeID = CInt(lstProductType.SelectedItem.Value)
        oRecordDetails2.ProductType = lstProductType.SelectedItem.Text
        oRecordDetails2.ProductID = CInt(lstProduct.SelectedItem.Value)
        oRecordDetails2.Product = lstProduct.SelectedItem.Text
        oRecordDetails2.ImpactID = CInt(lstImpact.SelectedItem.Value)
        oRecordDetails2.Impact = lstImpact.SelectedItem.Text
        oRecordDetails2.ServiceAreaID = CInt(lstServiceArea.SelectedItem.Value)
        oRecordDetails2.ServiceArea = lstServiceArea.SelectedItem.Text
        oRecordDetails2.SymptomCodeID = CInt(lstSymptomCode.SelectedItem.Value)
        oRecordDetails2.SymptomCode = lstSymptomCode.SelectedItem.Text
        oRecordDetails2.CauseCodeID = CInt(lstCauseCode.SelectedItem.Value)
        oRecordDetails2.CauseCode = lstCauseCode.SelectedItem.Text
        ' Unlike Set_RecordDetails, these CInt calls have no default, so the key and queue fields
        ' must be posted as numbers.
        oRecordDetails2.Key1 = CInt(Request.Form("lstKey1"))
        oRecordDetails2.Key2 = CInt(Request.Form("lstKey2"))
        oRecordDetails2.Key3 = CInt(Request.Form("lstKey3"))
        ' The queue also comes from the raw posted form, like the three keys above.
        oRecordDetails2.QueueID = CInt(Request.Form("lstQueue"))

        ' CorrectFormat turns the display format back into a parseable date. Text that still does
        ' not parse clears the date.
        strDateTmp = oDateFormatTools.CorrectFormat(Trim(txtDueDate.Text), True)
        ' Example: if the user clears the box, Trim gives an empty string, IsDate fails and the
        ' date is set to Nothing rather than left at the loaded value.
        If IsDate(strDateTmp) Then
            oRecordDetails2.DueDate = CDate(strDateTmp)
        Else
            oRecordDetails2.DueDate = Nothing
        End If

        strDateTmp = oDateFormatTools.CorrectFormat(Trim(txtEstSolDate.Text), True)
        If IsDate(strDateTmp) Then
            oRecordDetails2.EstSolDate = CDate(strDateTmp)
        Else
            oRecordDetails2.EstSolDate = Nothing
        End If

        ' Contact fields are copied only under the override, so without it they keep the object's
        ' defaults.
        If chkPROverride.Checked Then
            ' CInt throws on an empty hidden ID. The postback clearing writes 0 rather than an
            ' empty string, so a cleared ID still converts.
            oRecordDetails2.CompanyID = CInt(txtCompanyID.Value)
            oRecordDetails2.ContactID = CInt(txtContactID.Value)
            oRecordDetails2.CompanyIDGUID = txtCompanyIDGUID.Value
            oRecordDetails2.ContactIDGUID = txtContactIDGUID.Value

            oRecordDetails2.CompanyName = txtCompanyName.Text
            oRecordDetails2.JobTitle = txtJobTitle.Text
            oRecordDetails2.FirstName = txtFirstName.Text
            oRecordDetails2.LastName = txtLastName.Text
            oRecordDetails2.Email = txtEmail.Text
            oRecordDetails2.Username = txtUsername.Text
            oRecordDetails2.Phone = txtPhone.Text
            oRecordDetails2.Division = txtDivision.Text
            oRecordDetails2.Department = txtDepartment.Text
            oRecordDetails2.Location = txtLocation.Text
            oRecordDetails2.Computer = txtComputer.Text
        End If

        ' Requester fields are copied under chkSROverride, the same check Set_RecordDetails uses
        ' for the Req columns and parameters.
        If chkSROverride.Checked Then
            oRecordDetails2.ReqCompanyID = CInt(txtReqCompanyID.Value)
            oRecordDetails2.ReqContactID = CInt(txtReqContactID.Value)
            oRecordDetails2.ReqCompanyIDGUID = txtReqCompanyIDGUID.Value
            oRecordDetails2.ReqContactIDGUID = txtReqContactIDGUID.Value

            oRecordDetails2.ReqCompanyName = txtReqCompanyName.Text
            oRecordDetails2.ReqJobTitle = txtReqJobTitle.Text
            oRecordDetails2.ReqFirstName = txtReqFirstName.Text
            oRecordDetails2.ReqLastName = txtReqLastName.Text
            oRecordDetails2.ReqEmail = txtReqEmail.Text
            oRecordDetails2.ReqUsername = txtReqUsername.Text
            oRecordDetails2.ReqPhone = txtReqPhone.Text
            oRecordDetails2.ReqDivision = txtReqDivision.Text
            oRecordDetails2.ReqDepartment = txtReqDepartment.Text
            oRecordDetails2.ReqLocation = txtReqLocation.Text
            oRecordDetails2.ReqComputer = txtReqComputer.Text
        End If

        Return oRecordDetails2
    End Function

    ''' <summary>
    ''' Fills the shared type list from the table for the current record type. Other record types
    ''' leave the list untouched.
    ''' </summary>
    Public Function Set_RecordEntityTypes(ByVal intListValue As Integer) As Boolean
        Select Case intRecordTypeID
            Case recordtypes.call
                Dim oSystemWebTools As New SystemWebTools
                oSystemWebTools.ConnectionString = strConnect
                ' Types come from the table that matches the record type, sorted by title, with
                ' intListValue passed so SystemWebTools.Set_ListBox can preselect it.
                oSystemWebTools.Set_ListBox(lstCallType, "SELECT CallTypeID, CallTypeTitle From tbl_CallType Order By CallTypeTitle", "CallTypeID", "CallTypeTitle", True, intListValue)
            Case recordtypes.problem
                Dim oSystemWebTools As New SystemWebTools
                oSystemWebTools.ConnectionString = strConnect
                oSystemWebTools.Set_ListBox(lstCallType, "SELECT ProblemTypeID, ProblemTypeTitle From tbl_ProblemType Order By ProblemTypeTitle", "ProblemTypeID", "ProblemTypeTitle", True, intListValue)
            Case recordtypes.changerequest
                Dim oSystemWebTools As New SystemWebTools
                oSystemWebTools.ConnectionString = strConnect
                oSystemWebTools.Set_ListBox(lstCallType, "SELECT ChangeRequestTypeID, ChangeRequestTypeTitle From tbl_ChangeRequestType Order By ChangeRequestTypeTitle", "ChangeRequestTypeID", "ChangeRequestTypeTitle", True, intListValue)
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Received-by entries are sorted by ID rather than by title, and the first record's value is
    ''' passed for preselection.
    ''' </summary>
    Public Function Set_ReceivedBy(ByVal intListValue As Integer) As Boolean
        Dim oSystemWebTools As New SystemWebTools
        oSystemWebTools.ConnectionString = strConnect
        oSystemWebTools.Set_ListBox(lstReceivedBy, "SELECT ReceivedByID, ReceivedByTitle From tbl_ReceivedBy Order By ReceivedByID", "ReceivedByID", "ReceivedByTitle", True, intListValue)
        Return True
    End Function

    ''' <summary>
    ''' Lists only queues with QueueStatus = 1, so a record in another queue shows no selected
    ''' queue.
    ''' </summary>
    Public Function Set_Queue(ByVal intListValue As Integer) As Boolean
        Dim strSQL As String = String.Empty
        strSQL = "SELECT tbl_Queues.QueueID ,tbl_Queues.QueueName FROM tbl_Queues " & _
        "WHERE QueueStatus = 1 " & _
        "ORDER BY QueueName"
        Dim db As New SqlDatabase(strConnect)
        Dim drData As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)

        Dim i As Integer = 0

        ' i is the index of the item just added. It matches the row only because items are
        ' appended to an empty list.
        Do While drData.Read()
            ' Each item's text is the queue name and its value the queue ID as a string. That
            ' value is what Get_FormCallDetails reads back through Request.Form("lstQueue").
            lstQueue.Items.Add(New ListItem(CType(drData("QueueName"), String), CType(drData("QueueID"), String)))
            ' Example: with intListValue 3, the row whose QueueID is 3 is selected. With 0, no
            ' item is explicitly selected.
            If intListValue = CInt(drData("QueueID")) Then
                lstQueue.Items(i).Selected = True
            End If
            i = i + 1
        Loop
        drData.Close()
        drData = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Lists every priority and adds that queue's due-date label when one exists. For example,
    ''' priority 2 with label "4 Hours" shows "2 4 Hours", and without a label it shows "2". The
    ''' subquery must find at most one row per queue and priority, or SQL Server raises an error.
    ''' </summary>
    Public Function Set_Priority(ByVal intQueueID As Integer, ByVal intListValue As Integer) As Boolean
        Dim intIndex As Integer = 0
        Dim intPriorityID As Integer = 0
        Dim strPriorityID As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim db As New SqlDatabase(strConnect)

        ' The queue ID is joined into the subquery as an integer. With queue 0, labels appear only
        ' if tbl_QueueDueDates has rows for queue 0.
        strSQL = "SELECT tbl_Priority.PriorityID, tbl_Priority.PriorityDesc, " & _
        "(Select tbl_QueueDueDates.DisplayLabel From tbl_QueueDueDates Where QueueID = " & intQueueID.ToString & " And PriorityID = tbl_Priority.PriorityID) AS DisplayLabel " & _
        "From tbl_Priority Order By tbl_Priority.PriorityID"

        Dim drData As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)

        ' The list is cleared first, so calling this again does not duplicate items.
        lstPriority.Items.Clear()
        Do While drData.Read()
            intPriorityID = CInt(drData("PriorityID"))
            If Not IsDBNull(drData("DisplayLabel")) Then
                strPriorityID = intPriorityID.ToString & " " & CType(drData("DisplayLabel"), String)
            Else
                strPriorityID = intPriorityID.ToString
            End If

            lstPriority.Items.Add(New ListItem(strPriorityID, intPriorityID.ToString))
        Loop
        lstPriority.DataBind()

        ' A value of 0 or a value not in the list leaves the default first item selected.
        If intListValue <> 0 Then
            ' FindByValue returns Nothing when the value is absent, and IndexOf(Nothing) gives -1,
            ' which the next test catches.
            intIndex = lstPriority.Items.IndexOf(lstPriority.Items.FindByValue(intListValue.ToString))
            If intIndex <> -1 Then
                lstPriority.SelectedIndex = intIndex
            End If
        End If

        drData.Close()
        drData = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Fills one of the three key lists for a queue. Level 2 is limited by the chosen primary key,
    ''' and level 3 by both the primary and secondary keys. Only levels 1 to 3 are handled.
    ''' </summary>
    Public Function Set_KeyList(ByVal intQueueID As Integer, ByVal intKeyLevel As Integer, ByVal intParent1ID As Integer, ByVal intParent2ID As Integer, ByVal intKeyValue As Integer) As Boolean
        Dim intKeyID As Integer
        Dim intIndex As Integer = 0
        Dim strSQL As String = String.Empty
        Dim strKeyID As String = String.Empty
        Dim strKeyText As String = String.Empty

        ' Each level picks its SQL and the column names used to read the rows. The parent IDs are
        ' used only by levels 2 and 3.
        Select Case intKeyLevel
            Case 1
                ' DISTINCT collapses repeats, since the same key can appear in several key-set
                ' rows.
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.PrimaryKeyID, tbl_PrimaryKeys.PrimaryKey " & _
                "From tbl_QueueKeySets INNER JOIN tbl_PrimaryKeys ON tbl_QueueKeySets.PrimaryKeyID = tbl_PrimaryKeys.PrimaryKeyID " & _
                "WHERE QueueID = " & intQueueID.ToString & " Order By PrimaryKey"
                strKeyID = "PrimaryKeyID"
                strKeyText = "PrimaryKey"
            Case 2
                ' Example: queue 5 with primary 4 lists the secondaries from key-set rows that
                ' have QueueID 5 and PrimaryKeyID 4.
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.SecondaryKeyID, tbl_SecondaryKeys.SecondaryKey " & _
                "From tbl_QueueKeySets INNER JOIN tbl_SecondaryKeys ON tbl_QueueKeySets.SecondaryKeyID = tbl_SecondaryKeys.SecondaryKeyID " & _
                "WHERE QueueID = " & intQueueID.ToString & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString & " Order By SecondaryKey"
                strKeyID = "SecondaryKeyID"
                strKeyText = "SecondaryKey"
            Case 3
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.TertiaryKeyID, tbl_TertiaryKeys.TertiaryKey " & _
                "From tbl_QueueKeySets INNER JOIN tbl_TertiaryKeys ON tbl_QueueKeySets.TertiaryKeyID = tbl_TertiaryKeys.TertiaryKeyID " & _
                "WHERE QueueID = " & intQueueID.ToString & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString & " " & _
                "AND tbl_QueueKeySets.SecondaryKeyID = " & intParent2ID.ToString & " Order By TertiaryKey"
                strKeyID = "TertiaryKeyID"
                strKeyText = "TertiaryKey"
        End Select

        Dim db As New SqlDatabase(strConnect)
        Dim drData As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)

        intKeyID = 0

        Select Case intKeyLevel
            Case 1
                lstKey1.Items.Clear()
                ' The "0" entry is what a stored key of 0 selects, and what Set_RecordDetails
                ' writes back when nothing is chosen.
                lstKey1.Items.Add(New ListItem("{ Select Below }", "0"))
                Do While drData.Read()
                    intKeyID = intKeyID + 1
                    lstKey1.Items.Add(New ListItem(CType(drData(strKeyText), String), CType(drData(strKeyID), String)))
                Loop
                lstKey1.DataBind()
                ' A stored key of 0 skips the search, so the "{ Select Below }" item added first
                ' stays selected.
                If intKeyValue <> 0 Then
                    intIndex = Me.lstKey1.Items.IndexOf(lstKey1.Items.FindByValue(intKeyValue.ToString))
                    If intIndex <> -1 Then
                        lstKey1.SelectedIndex = intIndex
                    End If
                End If
            Case 2
                ' Level 2 follows the same clear, prompt, fill and select steps on its own list,
                ' and level 3 does the same below.
                lstKey2.Items.Clear()
                lstKey2.Items.Add(New ListItem("{ Select Below }", "0"))
                Do While drData.Read()
                    intKeyID = intKeyID + 1
                    lstKey2.Items.Add(New ListItem(CType(drData(strKeyText), String), CType(drData(strKeyID), String)))
                Loop
                If intKeyValue <> 0 Then
                    intIndex = Me.lstKey2.Items.IndexOf(lstKey2.Items.FindByValue(intKeyValue.ToString))
                    If intIndex <> -1 Then
                        lstKey2.SelectedIndex = intIndex
                    End If
                End If
            Case 3
                lstKey3.Items.Clear()
                lstKey3.Items.Add(New ListItem("{ Select Below }", "0"))
                Do While drData.Read()
                    intKeyID = intKeyID + 1
                    lstKey3.Items.Add(New ListItem(CType(drData(strKeyText), String), CType(drData(strKeyID), String)))
                Loop
                If intKeyValue <> 0 Then
                    intIndex = Me.lstKey3.Items.IndexOf(lstKey3.Items.FindByValue(intKeyValue.ToString))
                    If intIndex <> -1 Then
                        lstKey3.SelectedIndex = intIndex
                    End If
                End If
        End Select

        drData.Close()
        drData = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Urgency is sorted by ID, like risk, impact and received-by. The other lookup lists sort by
    ''' their text.
    ''' </summary>
    Public Function Set_Urgency(ByVal intListValue As Integer) As Boolean
        Dim oSystemWebTools As New SystemWebTools
        oSystemWebTools.ConnectionString = strConnect
        oSystemWebTools.Set_ListBox(lstUrgency, "SELECT tbl_Urgency.UrgencyID ,tbl_Urgency.Urgency FROM tbl_Urgency ORDER BY UrgencyID", "UrgencyID", "Urgency", True, intListValue)
        Return True
    End Function

    Public Function Set_Risk(ByVal intListValue As Integer) As Boolean
        Dim oSystemWebTools As New SystemWebTools
        oSystemWebTools.ConnectionString = strConnect
        oSystemWebTools.Set_ListBox(lstRisk, "SELECT tbl_Risk.RiskID ,tbl_Risk.Risk FROM tbl_Risk ORDER BY RiskID", "RiskID", "Risk", True, intListValue)
        Return True
    End Function

    ''' <summary>
    ''' Product types and products are filled separately, so the product list is not filtered by the
    ''' chosen type.
    ''' </summary>
    Public Function Set_ProductType(ByVal intListValue As Integer) As Boolean
        Dim oSystemWebTools As New SystemWebTools
        oSystemWebTools.ConnectionString = strConnect
        oSystemWebTools.Set_ListBox(lstProductType, "SELECT tbl_ProductType.ProductTypeID ,tbl_ProductType.ProductType FROM tbl_ProductType ORDER BY ProductType", "ProductTypeID", "ProductType", True, intListValue)
        Return True
    End Function

    ''' <summary>
    ''' Products are sorted by name, and the first record's product ID is passed for preselection.
    ''' </summary>
    Public Function Set_Product(ByVal intListValue As Integer) As Boolean
        Dim oSystemWebTools As New SystemWebTools
        oSystemWebTools.ConnectionString = strConnect
        oSystemWebTools.Set_ListBox(lstProduct, "SELECT tbl_Product.ProductID ,tbl_Product.Product FROM tbl_Product ORDER BY Product", "ProductID", "Product", True, intListValue)
        Return True
    End Function

    ''' <summary>
    ''' Impact is sorted by ID rather than by its text.
    ''' </summary>
    Public Function Set_Impact(ByVal intListValue As Integer) As Boolean
        Dim oSystemWebTools As New SystemWebTools
        oSystemWebTools.ConnectionString = strConnect
        oSystemWebTools.Set_ListBox(lstImpact, "SELECT tbl_Impact.ImpactID ,tbl_Impact.Impact FROM tbl_Impact ORDER BY ImpactID", "ImpactID", "Impact", True, intListValue)
        Return True
    End Function

    ''' <summary>
    ''' Service areas are sorted by name, and the stored ID is passed for preselection.
    ''' </summary>
    Public Function Set_ServiceArea(ByVal intListValue As Integer) As Boolean
        Dim oSystemWebTools As New SystemWebTools
        oSystemWebTools.ConnectionString = strConnect
        oSystemWebTools.Set_ListBox(lstServiceArea, "SELECT tbl_ServiceArea.ServiceAreaID ,tbl_ServiceArea.ServiceArea FROM tbl_ServiceArea ORDER BY ServiceArea", "ServiceAreaID", "ServiceArea", True, intListValue)
        Return True
    End Function

    ''' <summary>
    ''' Symptom codes are sorted by code text, and the stored ID is passed for preselection.
    ''' </summary>
    Public Function Set_SymptomCode(ByVal intListValue As Integer) As Boolean
        Dim oSystemWebTools As New SystemWebTools
        oSystemWebTools.ConnectionString = strConnect
        oSystemWebTools.Set_ListBox(lstSymptomCode, "SELECT tbl_SymptomCode.SymptomCodeID ,tbl_SymptomCode.SymptomCode FROM tbl_SymptomCode ORDER BY SymptomCode", "SymptomCodeID", "SymptomCode", True, intListValue)
        Return True
    End Function

    ''' <summary>
    ''' Cause codes are sorted by code text, and the stored ID is passed for preselection.
    ''' </summary>
    Public Function Set_CauseCode(ByVal intListValue As Integer) As Boolean
        Dim oSystemWebTools As New SystemWebTools
        oSystemWebTools.ConnectionString = strConnect
        oSystemWebTools.Set_ListBox(lstCauseCode, "SELECT tbl_CauseCode.CauseCodeID ,tbl_CauseCode.CauseCode FROM tbl_CauseCode ORDER BY CauseCode", "CauseCodeID", "CauseCode", True, intListValue)
        Return True
    End Function

    ''' <summary>
    ''' Returns "Unassigned" for ID 0 or for an ID with no matching row.
    ''' </summary>
    Public Function GetKey(ByVal intKeyLevel As Integer, ByVal intKeyID As Integer) As String
        Dim strKey As String = String.Empty

        Dim strSQL As String = String.Empty

        Dim strKeyID As String = String.Empty

        strKey = "Unassigned"
        ' Example: GetKey(2, 0) returns "Unassigned" without a query. GetKey(2, 9) returns the
        ' SecondaryKey text for ID 9, or "Unassigned" when no such row exists.
        If intKeyID <> 0 Then

            Select Case intKeyLevel
                Case 1
                    strSQL = "SELECT PrimaryKey FROM tbl_PrimaryKeys WHERE PrimaryKeyID = " & intKeyID.ToString
                    strKeyID = "PrimaryKey"
                Case 2
                    strSQL = "SELECT SecondaryKey FROM tbl_SecondaryKeys WHERE SecondaryKeyID = " & intKeyID.ToString
                    strKeyID = "SecondaryKey"
                Case 3
                    strSQL = "SELECT TertiaryKey FROM tbl_TertiaryKeys WHERE TertiaryKeyID = " & intKeyID.ToString
                    strKeyID = "TertiaryKey"
            End Select

            Dim db As New SqlDatabase(strConnect)
            Dim drData As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)

            ' Only the first row is read. The WHERE clause filters on the table's key column, so a
            ' second row is not expected.
            If drData.Read() Then
                strKey = CType(drData(strKeyID), String)
            End If

            drData.Close()
            drData = Nothing
        End If

        Return strKey
    End Function

    ''' <summary>
    ''' An unknown record type is treated as no access.
    ''' </summary>
    Private Function Check_RecordAccess(ByVal intRecordID As Integer) As Boolean
        Select Case intRecordTypeID
            Case recordtypes.call
                ' Uses the same user ID and the same three checks as the fill loop in Page_Load,
                ' so the first load and the postback apply one access rule.
                Return oSecurityCheck.CheckCall(intRecordID, intReqUserID)
            Case recordtypes.problem
                Return oSecurityCheck.CheckProblem(intRecordID, intReqUserID)
            Case recordtypes.changerequest
                Return oSecurityCheck.CheckChangeRequest(intRecordID, intReqUserID)
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Maps Nothing to an empty string so the parameter always has a value.
    ''' </summary>
    Private Function Get_SqlText(ByVal oValue As Object) As String
        If IsNothing(oValue) Then
            Return String.Empty
        End If
        ' Any other value goes through CStr. For example, the integer 5 becomes "5", so list
        ' values and IDs can share this helper.
        Return CStr(oValue)
    End Function

End Class
