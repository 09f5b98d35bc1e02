' Fills the change-request form from a saved template, looks up display names for queues, skill
' groups and users, and links two records to each other. It also hands billing display and update
' to the billing module, starts approval on the current request, formats the rows of the two
' approval grids and sets the page title. The methods share page-level state: the connection
' string strConnect, the shared strSQL field used by the name lookups, oGlobalSettings, and the
' int...ID fields that the template loader writes for other code in the class to read.
' btnStartApproval_Click loads the request twice, saves the changed copy, writes audit logs by
' comparing it with the unchanged copy, and then refreshes the approvals. The grid handlers run
' once per data-bound item and act only on item and alternating-item rows.
#Region "Imports"

Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Net.Mail
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.VisualBasic

#End Region

Partial Public Class manage_changerequest_rich
    Inherits System.Web.UI.Page

#Region "Support Procedures"

    ''' <summary>
    ''' Loads the template into the shared oChangeRequestTemplateDetails object, then copies its
    ''' values into page fields and form controls. The return value is True only when the load
    ''' reports success, but the copying runs either way, so a failed load still overwrites the form
    ''' with whatever the object currently holds.
    ''' </summary>
    Public Function Get_ChangeRequestTemplateDetails(ByVal intTemplateID As Integer) As Boolean

#Region "Variables"

        Dim intHour As Integer = 0
        Dim intMin As Integer = 0
        Dim intSec As Integer = 0

        Dim strDetail As String = String.Empty
        Dim strTechnicalResources As String = String.Empty
        Dim strWorkaround As String = String.Empty
        Dim strResolution As String = String.Empty

#End Region

        Get_ChangeRequestTemplateDetails = False

        oChangeRequestTemplateDetails.TemplateID = intTemplateID
        If oChangeRequestTemplateDetails.GetChangeRequestTemplateDetails Then
            Get_ChangeRequestTemplateDetails = True
        End If

        ' These IDs go into page-level fields rather than controls, so other code in the class
        ' reads them from here and not from the template object.
        intChangeRequestTypeID = oChangeRequestTemplateDetails.ChangeRequestTypeID
        intReceivedByID = oChangeRequestTemplateDetails.ReceivedByID
        intPriorityID = oChangeRequestTemplateDetails.PriorityID
        intQueueID = oChangeRequestTemplateDetails.QueueID

        intUrgencyID = oChangeRequestTemplateDetails.UrgencyID
        intRiskID = oChangeRequestTemplateDetails.RiskID
        intProductTypeID = oChangeRequestTemplateDetails.ProductTypeID
        intProductID = oChangeRequestTemplateDetails.ProductID
        intImpactID = oChangeRequestTemplateDetails.ImpactID
        intServiceAreaID = oChangeRequestTemplateDetails.ServiceAreaID
        intSymptomCodeID = oChangeRequestTemplateDetails.SymptomCodeID
        intCauseCodeID = oChangeRequestTemplateDetails.CauseCodeID

        txtTemplateName.Text = oChangeRequestTemplateDetails.TemplateName
        txtChangeRequest.Text = oChangeRequestTemplateDetails.ChangeRequest
        txtDetails.Value = oChangeRequestTemplateDetails.Description

        ' Numeric IDs are written to hidden fields as text and GUIDs are written as they are; the
        ' Req-prefixed block below fills a second, parallel set of contact controls.
        txtCompanyName.Text = oChangeRequestTemplateDetails.CompanyName
        txtJobTitle.Text = oChangeRequestTemplateDetails.JobTitle
        txtCompanyID.Value = oChangeRequestTemplateDetails.CompanyID.ToString
        txtContactID.Value = oChangeRequestTemplateDetails.ContactID.ToString
        txtCompanyIDGUID.Value = oChangeRequestTemplateDetails.CompanyIDGUID
        txtContactIDGUID.Value = oChangeRequestTemplateDetails.ContactIDGUID
        txtFirstName.Text = oChangeRequestTemplateDetails.FirstName
        txtLastName.Text = oChangeRequestTemplateDetails.LastName
        txtEmail.Text = oChangeRequestTemplateDetails.Email
        txtPhone.Text = oChangeRequestTemplateDetails.Phone
        txtDivision.Text = oChangeRequestTemplateDetails.Division
        txtDepartment.Text = oChangeRequestTemplateDetails.Department
        txtLocation.Text = oChangeRequestTemplateDetails.Location
        txtComputer.Text = oChangeRequestTemplateDetails.Computer
        txtUsername.Text = oChangeRequestTemplateDetails.Username

        txtReqCompanyName.Text = oChangeRequestTemplateDetails.ReqCompanyName
        txtReqJobTitle.Text = oChangeRequestTemplateDetails.ReqJobTitle
        txtReqCompanyID.Value = oChangeRequestTemplateDetails.ReqCompanyID.ToString
        txtReqContactID.Value = oChangeRequestTemplateDetails.ReqContactID.ToString
        txtReqCompanyIDGUID.Value = oChangeRequestTemplateDetails.ReqCompanyIDGUID
        txtReqContactIDGUID.Value = oChangeRequestTemplateDetails.ReqContactIDGUID
        txtReqFirstName.Text = oChangeRequestTemplateDetails.ReqFirstName
        txtReqLastName.Text = oChangeRequestTemplateDetails.ReqLastName
        txtReqEmail.Text = oChangeRequestTemplateDetails.ReqEmail
        txtReqPhone.Text = oChangeRequestTemplateDetails.ReqPhone
        txtReqDivision.Text = oChangeRequestTemplateDetails.ReqDivision
        txtReqDepartment.Text = oChangeRequestTemplateDetails.ReqDepartment
        txtReqLocation.Text = oChangeRequestTemplateDetails.ReqLocation
        txtReqComputer.Text = oChangeRequestTemplateDetails.ReqComputer
        txtReqUsername.Text = oChangeRequestTemplateDetails.ReqUsername

        ' Assignment is set from the template's queue, skill group and user in one call.
        SetFormChangeRequestAssignment(oChangeRequestTemplateDetails.QueueID, oChangeRequestTemplateDetails.SkillGroupID, oChangeRequestTemplateDetails.UserID)

        ' The three key levels are set in order, and each call is passed the keys chosen above it
        ' as parents. Level 1 gets no parents (0, 0), level 2 gets Key1, and level 3 gets Key1 and
        ' Key2.
        Set_KeyList(oChangeRequestTemplateDetails.QueueID, 1, 0, 0, oChangeRequestTemplateDetails.Key1)
        Set_KeyList(oChangeRequestTemplateDetails.QueueID, 2, oChangeRequestTemplateDetails.Key1, 0, oChangeRequestTemplateDetails.Key2)
        Set_KeyList(oChangeRequestTemplateDetails.QueueID, 3, oChangeRequestTemplateDetails.Key1, oChangeRequestTemplateDetails.Key2, oChangeRequestTemplateDetails.Key3)

        ' A time-only literal in VB is midnight on 1/1/0001, the default value of an unset Date,
        ' so an unset plan or actual date shows as an empty box instead of a year-one date.
        If oChangeRequestTemplateDetails.PlanStart = #12:00:00 AM# Then
            txtCRPlanStart.Text = ""
        Else
            txtCRPlanStart.Text = oDateFormat.DisplayFormat(oChangeRequestTemplateDetails.PlanStart, True)
        End If
        If oChangeRequestTemplateDetails.PlanEnd = #12:00:00 AM# Then
            txtCRPlanEnd.Text = ""
        Else
            txtCRPlanEnd.Text = oDateFormat.DisplayFormat(oChangeRequestTemplateDetails.PlanEnd, True)
        End If
        If oChangeRequestTemplateDetails.ActualStart = #12:00:00 AM# Then
            txtCRActualStart.Text = ""
        Else
            txtCRActualStart.Text = oDateFormat.DisplayFormat(oChangeRequestTemplateDetails.ActualStart, True)
        End If
        If oChangeRequestTemplateDetails.ActualEnd = #12:00:00 AM# Then
            txtCRActualEnd.Text = ""
        Else
            txtCRActualEnd.Text = oDateFormat.DisplayFormat(oChangeRequestTemplateDetails.ActualEnd, True)
        End If

        ' EstimatedTime is in seconds and is split into hours, minutes and seconds. Example: 3725
        ' gives hour = Floor(1.03) = 1, min = Floor(125 / 60) = 2 and sec = 125 - 120 = 5, shown
        ' as "1", "02", "05". Hours are not padded or capped, so 90000 seconds shows 25 hours.
        intHour = Math.Floor(oChangeRequestTemplateDetails.EstimatedTime / 3600)
        intMin = Math.Floor((oChangeRequestTemplateDetails.EstimatedTime - (intHour * 3600)) / 60)
        intSec = (oChangeRequestTemplateDetails.EstimatedTime - (intHour * 3600)) - (intMin * 60)

        txtCREstimatedHour.Value = intHour.ToString
        txtCREstimatedMin.Value = intMin.ToString("00")
        txtCREstimatedSec.Value = intSec.ToString("00")

        ' Same split as above for ActualTime, reusing the three variables.
        intHour = Math.Floor(oChangeRequestTemplateDetails.ActualTime / 3600)
        intMin = Math.Floor((oChangeRequestTemplateDetails.ActualTime - (intHour * 3600)) / 60)
        intSec = (oChangeRequestTemplateDetails.ActualTime - (intHour * 3600)) - (intMin * 60)
        txtCRActualHour.Value = intHour.ToString
        txtCRActualMin.Value = intMin.ToString("00")
        txtCRActualSec.Value = intSec.ToString("00")

        ' The "##,##0.00" format adds digit grouping and two decimals, so 1234.5 becomes
        ' "1,234.50" and 0 becomes "0.00".
        txtCREstimatedCost.Value = Format(oChangeRequestTemplateDetails.EstimatedCost, "##,##0.00")
        txtCRActualCost.Value = Format(oChangeRequestTemplateDetails.ActualCost, "##,##0.00")

        ' When CheckBodyForHTML is on and HTMLCheck reports the text as not HTML, each carriage
        ' return becomes <br> so plain-text line breaks survive in the rich editor; in a CR-LF
        ' pair the LF stays after the <br>. HTML text, or any text when the setting is off, is
        ' copied unchanged. The same rule is repeated for the three rich fields below.
        strDetail = oChangeRequestTemplateDetails.BusinessImpactAnalysis
        If AppConfiguration.CheckBodyForHTML Then
            If Not oUtils1.HTMLCheck(strDetail) Then
                txtABusinessImpactAnalysis.Value = Replace(strDetail, Chr(13), "<br>")
            Else
                txtABusinessImpactAnalysis.Value = strDetail
            End If
        Else
            txtABusinessImpactAnalysis.Value = strDetail
        End If

        strTechnicalResources = oChangeRequestTemplateDetails.TechnicalResources
        If AppConfiguration.CheckBodyForHTML Then
            If Not oUtils1.HTMLCheck(strTechnicalResources) Then
                txtATechnicalResources.Value = Replace(strTechnicalResources, Chr(13), "<br>")
            Else
                txtATechnicalResources.Value = strTechnicalResources
            End If
        Else
            txtATechnicalResources.Value = strTechnicalResources
        End If

        ' Productivity loss goes into a plain text box, so it skips the HTML line-break handling.
        txtAProductivityLoss.Text = oChangeRequestTemplateDetails.BusinessProductivityLoss

        ' The justification and post-implementation review fields get the same HTML check as
        ' above.
        intJustificationCodeID = oChangeRequestTemplateDetails.JustificationCodeID
        strWorkaround = oChangeRequestTemplateDetails.Justification
        If AppConfiguration.CheckBodyForHTML Then
            If Not oUtils1.HTMLCheck(strWorkaround) Then
                txtJustification.Value = Replace(strWorkaround, Chr(13), "<br>")
            Else
                txtJustification.Value = strWorkaround
            End If
        Else
            txtJustification.Value = strWorkaround
        End If

        strResolution = oChangeRequestTemplateDetails.PostImplementationReview
        If AppConfiguration.CheckBodyForHTML Then
            If Not oUtils1.HTMLCheck(strResolution) Then
                txtPostImplementationReview.Value = Replace(strResolution, Chr(13), "<br>")
            Else
                txtPostImplementationReview.Value = strResolution
            End If
        Else
            txtPostImplementationReview.Value = strResolution
        End If

        ' DataBind is called only on the hidden template ID control, not on the page.
        txtTemplateID.Value = intTemplateID.ToString
        txtTemplateID.DataBind()

    End Function

    ''' <summary>
    ''' Mode 0 hides the update panel; any other value shows it. The method always returns True.
    ''' </summary>
    Public Function ActionLog_Buttons(ByVal intMode As Integer) As Boolean
        'Buttons: 0 = Read Only, 1 = Editable

        If intMode = 0 Then
            divUpdateChangeRequest.Visible = False
        Else
            divUpdateChangeRequest.Visible = True
        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns "Not Assigned" when no queue row matches, an empty string when the row's QueueName
    ''' is null, and the name otherwise. The query text is stored in the page-level strSQL field, so
    ''' it overwrites any value held there.
    ''' </summary>
    Public Function Get_QueueName(ByVal intQueueID As Integer) As String

        Dim strQueueName As String = String.Empty
        Dim dbLookup As SqlDatabase
        Dim drdLookup As SqlDataReader

        strQueueName = "Not Assigned"
        dbLookup = New SqlDatabase(strConnect)

        strSQL = "SELECT QueueName From tbl_Queues Where QueueID = " & intQueueID.ToString

        ''    Execute SQL Statement and return recordset
        drdLookup = dbLookup.ExecuteReader(CommandType.Text, strSQL)

        If drdLookup.Read Then
            If Not IsDBNull(drdLookup.Item("QueueName")) Then
                strQueueName = CType(drdLookup.Item("QueueName"), String)
            Else
                strQueueName = ""
            End If
        End If
        drdLookup.Close()
        drdLookup = Nothing

        Return strQueueName

    End Function

    ''' <summary>
    ''' Follows the same three outcomes as Get_QueueName, using tbl_Groups and GroupName.
    ''' </summary>
    Public Function Get_SkillGroupName(ByVal intSkillGroupID As Integer) As String

        Dim strSkillGroupName As String = String.Empty
        Dim dbLookup As SqlDatabase
        Dim drdLookup As SqlDataReader

        strSkillGroupName = "Not Assigned"
        dbLookup = New SqlDatabase(strConnect)

        strSQL = "SELECT GroupName From tbl_Groups Where GroupID = " & intSkillGroupID.ToString

        ''    Execute SQL Statement and return recordset
        drdLookup = dbLookup.ExecuteReader(CommandType.Text, strSQL)

        If drdLookup.Read Then
            If Not IsDBNull(drdLookup.Item("GroupName")) Then
                strSkillGroupName = CType(drdLookup.Item("GroupName"), String)
            Else
                strSkillGroupName = ""
            End If
        End If
        drdLookup.Close()
        drdLookup = Nothing

        Return strSkillGroupName

    End Function

    ''' <summary>
    ''' With no matching user the result is "Not Assigned". With a match the result starts empty,
    ''' the first name is added, and then a space and the last name. A null first name with last
    ''' name "Smith" gives " Smith", and both names null gives "".
    ''' </summary>
    Public Function Get_UserFullName(ByVal intUserID As Integer) As String

        Dim strUserFullName As String = String.Empty
        Dim dbLookup As SqlDatabase
        Dim drdLookup As SqlDataReader

        strUserFullName = "Not Assigned"
        dbLookup = New SqlDatabase(strConnect)

        '' Select User from Database
        strSQL = "SELECT FirstName, LastName From tbl_Users Where UserID = " & intUserID.ToString

        ''    Execute SQL Statement and return recordset
        drdLookup = dbLookup.ExecuteReader(CommandType.Text, strSQL)

        If drdLookup.Read Then
            strUserFullName = ""
            If Not IsDBNull(drdLookup.Item("FirstName")) Then
                strUserFullName = CType(drdLookup.Item("FirstName"), String)
            End If
            If Not IsDBNull(drdLookup.Item("LastName")) Then
                strUserFullName = strUserFullName & " " & CType(drdLookup.Item("LastName"), String)
            End If
        End If
        drdLookup.Close()
        drdLookup = Nothing

        Return strUserFullName

    End Function

    ''' <summary>
    ''' Makes a two-way link: a row from source to target and a row from target to source. Any
    ''' existing rows for the pair are deleted first, so calling this again for the same pair does
    ''' not duplicate them. The method returns True; database errors come back as exceptions from
    ''' ExecuteNonQuery.
    ''' </summary>
    Public Function CreateLink(ByVal intSourceRecordID As Integer, ByVal intSourceRecordTypeID As Integer, ByVal intTargetRecordID As Integer, ByVal intTargetRecordTypeID As Integer, ByVal intSiteID As Integer) As Boolean

        Dim strSQL As String = String.Empty
        Dim intReplicationCode As Integer = 0

        ' The replication code is a one-bit mask for the site, so site 3 gives 2 ^ 3 = 8. The ^
        ' operator returns a Double, and a site ID of 31 or more exceeds Integer and throws
        ' OverflowException on the conversion.
        intReplicationCode = 2 ^ intSiteID

        Dim dbCreateLink As New SqlDatabase(strConnect)

        ' Both directions are removed before either is inserted, so the two inserts below leave
        ' exactly one row each way for this pair.
        strSQL = "DELETE FROM tbl_RecordLinks WHERE RecordID = " & intSourceRecordID.ToString & " AND RecordTypeID = " & intSourceRecordTypeID.ToString & " AND RecordLinkID = " & intTargetRecordID.ToString & " AND RecordLinkTypeID = " & intTargetRecordTypeID.ToString
        dbCreateLink.ExecuteNonQuery(CommandType.Text, strSQL)
        strSQL = "DELETE FROM tbl_RecordLinks WHERE RecordID = " & intTargetRecordID.ToString & " AND RecordTypeID = " & intTargetRecordTypeID.ToString & " AND RecordLinkID = " & intSourceRecordID.ToString & " AND RecordLinkTypeID = " & intSourceRecordTypeID.ToString
        dbCreateLink.ExecuteNonQuery(CommandType.Text, strSQL)

        ' Both new rows carry the same SiteID and replication mask.
        strSQL = "INSERT INTO tbl_RecordLinks (RecordID, RecordTypeID, RecordLinkID, RecordLinkTypeID, SiteID, SysReplication) VALUES (" & intSourceRecordID.ToString & ", " & intSourceRecordTypeID.ToString & ", " & intTargetRecordID.ToString & ", " & intTargetRecordTypeID.ToString & ", " & intSiteID.ToString & ", " & intReplicationCode.ToString & ")"
        dbCreateLink.ExecuteNonQuery(CommandType.Text, strSQL)

        strSQL = "INSERT INTO tbl_RecordLinks (RecordID, RecordTypeID, RecordLinkID, RecordLinkTypeID, SiteID, SysReplication) VALUES (" & intTargetRecordID.ToString & ", " & intTargetRecordTypeID.ToString & ", " & intSourceRecordID.ToString & ", " & intSourceRecordTypeID.ToString & ", " & intSiteID.ToString & ", " & intReplicationCode.ToString & ")"
        dbCreateLink.ExecuteNonQuery(CommandType.Text, strSQL)

        dbCreateLink = Nothing

        Return True

    End Function

    ''' <summary>
    ''' When the global CallBillingReadOnly setting is on, the billing module is switched to
    ''' read-only before it displays, and the module's result is returned.
    ''' </summary>
    Public Function Display_BillingDetails1(ByVal objChangeRequestDetails As AlreRen.belroLor.Library.ChangeRequestDetails) As Boolean
        If oGlobalSettings.CallBillingReadOnly Then
            vBillingModule.SetReadOnly()
        End If

        Display_BillingDetails1 = vBillingModule.Display_BillingDetails(objChangeRequestDetails, oGlobalSettings)

    End Function

    ''' <summary>
    ''' Forwards the request, global settings and site ID to the billing module and returns its
    ''' result.
    ''' </summary>
    Public Function Update_BillingDetails1(ByVal objChangeRequestDetails As AlreRen.belroLor.Library.ChangeRequestDetails, ByVal intSiteID As Integer) As Boolean

        Update_BillingDetails1 = vBillingModule.Update_BillingDetails(0, objChangeRequestDetails, oGlobalSettings, intSiteID)

    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Wraps the _strDefaultTab field with no checks or default value.
    ''' </summary>
    Public Property DefaultTab() As String
        Get
            Return _strDefaultTab
        End Get
        Set(ByVal value As String)
            _strDefaultTab = value
        End Set
    End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Reloads the approval data on demand.
    ''' </summary>
    Sub btnRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRefresh.Click

        Refresh_Approvals()

    End Sub

    ''' <summary>
    ''' Applies the approval policy to the current change request.
    ''' </summary>
    Sub btnApplyPolicy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnApplyPolicy.Click

        Set_ChangeRequestPolicy()

    End Sub

    ''' <summary>
    ''' Two separate objects are loaded from the same ID. oChangeRequest keeps the before state and
    ''' oChangeRequestUpdate receives the change, so GenerateAuditLogs can compare the two. The user
    ''' ID comes from the HD_USER session object, and CInt on an empty hidden ID throws before
    ''' anything is loaded.
    ''' </summary>
    Sub btnStartApproval_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStartApproval.Click

#Region "Variables"

        Dim oChangeRequest As AlreRen.belroLor.Library.ChangeRequestDetails = New AlreRen.belroLor.Library.ChangeRequestDetails
        Dim oChangeRequestUpdate As AlreRen.belroLor.Library.ChangeRequestDetails = New AlreRen.belroLor.Library.ChangeRequestDetails()
        Dim oChangeRequestActionDetails As AlreRen.belroLor.Library.ChangeRequestActionDetails = New AlreRen.belroLor.Library.ChangeRequestActionDetails()

#End Region

        oChangeRequest.ConnectionString = strConnect
        oChangeRequestUpdate.ConnectionString = strConnect
        oChangeRequestActionDetails.ConnectionString = strConnect

        intHDUserID = DirectCast(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID

        oChangeRequest.ChangeRequestID = CInt(hdnChangeRequestID.Value)

        If oChangeRequest.GetChangeRequestDetails Then

            ' The second copy is reloaded from the database instead of copied from the first, so
            ' the two objects never share the edited value.
            oChangeRequestUpdate.ChangeRequestID = oChangeRequest.ChangeRequestID
            oChangeRequestUpdate.GetChangeRequestDetails()
            oChangeRequestUpdate.ApprovalStatusID = 2
            oChangeRequestUpdate.SetChangeRequestDetails()

            oChangeRequestUpdate.GenerateAuditLogs(intHDUserID, oChangeRequest, oChangeRequestUpdate, oChangeRequestActionDetails, oGlobalSettings, "", strGeoLocation)

        End If

        oChangeRequestActionDetails = Nothing
        oChangeRequest = Nothing
        oChangeRequestUpdate = Nothing

        ' The start and policy buttons are disabled and the approvals refreshed even when the
        ' first load fails.
        btnStartApproval.Enabled = False
        btnApplyPolicy.Enabled = False

        Refresh_Approvals()

    End Sub

#End Region

#Region "Datagrid Procedures"

    ''' <summary>
    ''' Runs for each grid item. Header, footer and other item types are skipped. It attaches client
    ''' click handlers keyed by ApprovalLogID and formats LastUpdated by region. Regions -1 and 1
    ''' put the month first, and -2, 2 and any other value put the day first. Negative regions use
    ''' 24-hour time and all others use 12-hour time with AM/PM. Date and time are split by &lt;br
    ''' /&gt;.
    ''' </summary>
    Public Sub CheckApprovers(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)

        Dim drwSingle As DataRowView
        Dim dteDateTime As Date
        Dim strTemp As String = String.Empty
        Dim lbl As Label

        If (objArgs.Item.ItemType = ListItemType.Item) Or (objArgs.Item.ItemType = ListItemType.AlternatingItem) Then

            drwSingle = objArgs.Item.DataItem

            ' ApprovalLogID is written into a single-quoted JavaScript string argument for the
            ' client-side handlers.
            objArgs.Item.Attributes("onclick") = "cmdApprovalRecordClick(this, '" & objArgs.Item.DataItem("ApprovalLogID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdApprovalRecordDblClick(this, '" & objArgs.Item.DataItem("ApprovalLogID") & "');"

            lbl = objArgs.Item.FindControl("dateLastUpdated")
            ' A null LastUpdated leaves the label with its markup text. Example: 14:05:09 with
            ' region 1 shows the date, a line break, then "2:05:09 PM".
            If Not IsDBNull(drwSingle("LastUpdated")) Then
                dteDateTime = drwSingle("LastUpdated")
                Select Case oGlobalSettings.Region
                    Case -1
                        strTemp = Format(dteDateTime, "MM/dd/yyyy") & "<br />" & Format(dteDateTime, "HH:mm:ss")
                    Case -2
                        strTemp = Format(dteDateTime, "dd/MM/yyyy") & "<br />" & Format(dteDateTime, "HH:mm:ss")
                    Case 1
                        strTemp = Format(dteDateTime, "MM/dd/yyyy") & "<br />" & Format(dteDateTime, "h:mm:ss tt")
                    Case 2
                        strTemp = Format(dteDateTime, "dd/MM/yyyy") & "<br />" & Format(dteDateTime, "h:mm:ss tt")
                    Case Else
                        strTemp = Format(dteDateTime, "dd/MM/yyyy") & "<br />" & Format(dteDateTime, "h:mm:ss tt")
                End Select
                lbl.Text = strTemp
            End If

            ' The "Mandatory" label is set only for a true value; false or null leave the label
            ' unchanged.
            If Not IsDBNull(drwSingle("IsMandatory")) Then
                If drwSingle("IsMandatory") Then
                    lbl = objArgs.Item.FindControl("isMandatory")
                    lbl.Text = "Mandatory"
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Works like CheckApprovers for the history grid. The rows are keyed by ActionCount, and date
    ''' and time share one line. Action IDs 259, 260 and 261 show "See Details" in place of their
    ''' description.
    ''' </summary>
    Public Sub CheckApproverHistory(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)

        Dim drwSingle As DataRowView
        Dim dteDateTime As DateTime = Nothing
        Dim strTemp As String = String.Empty
        Dim lbl As Label
        Dim intActionID As Integer = 0

        If (objArgs.Item.ItemType = ListItemType.Item) Or (objArgs.Item.ItemType = ListItemType.AlternatingItem) Then

            drwSingle = objArgs.Item.DataItem

            ' A null ActionID stays 0 and so falls into the description branch below.
            intActionID = 0
            If Not IsDBNull(drwSingle("ActionID")) Then intActionID = drwSingle("ActionID")

            objArgs.Item.Attributes("onclick") = "cmdApproverHistoryRecordClick(this, '" & objArgs.Item.DataItem("ActionCount") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdApproverHistoryRecordDblClick(this, '" & objArgs.Item.DataItem("ActionCount") & "');"

            lbl = objArgs.Item.FindControl("lblActionDate")
            If Not IsDBNull(drwSingle("ActionDate")) Then
                dteDateTime = drwSingle("ActionDate")
                Select Case oGlobalSettings.Region
                    Case -1
                        strTemp = Format(dteDateTime, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strTemp = Format(dteDateTime, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strTemp = Format(dteDateTime, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strTemp = Format(dteDateTime, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strTemp = Format(dteDateTime, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lbl.Text = strTemp
            End If

            lbl = objArgs.Item.FindControl("lblDetails")
            Select Case intActionID
                Case 259, 260, 261
                    lbl.Text = "<i>See Details</i>"
                Case Else
                    ' Prefixing "" with & turns a null Description into an empty string instead of
                    ' failing the assignment.
                    lbl.Text = "" & objArgs.Item.DataItem("Description")
            End Select

        End If

    End Sub

#End Region

    ''' <summary>
    ''' The status text comes from the system status list for a new request and from the loaded
    ''' request otherwise. Status 9 sets the hidden read-only flag and a " READ ONLY" suffix; any
    ''' other status hides the archive blocks. Mode -1 forces the suffix. Mode 1 adds it only for
    ''' status 9. Mode 2 shows the template title. Mode 0 and any unlisted mode leave Title
    ''' unchanged.
    ''' </summary>
    Public Sub Set_PageTitle(ByVal mode As Integer)

        Dim strTitle As String
        Dim strReadOnly As String = String.Empty

        If blnNewChangeRequest Then
            strTitle = oGlobalSettings.SysChangeRequestStatus.Item(1)
        Else
            strTitle = oChangeRequestDetails1.ChangeRequestStatus
        End If

        If oChangeRequestDetails1.ChangeRequestStatusID = 9 Then
            hdnReadOnly.Value = "1"
            strReadOnly = " READ ONLY"
        Else
            divArchiveSpacer.Visible = False
            divArchive.Visible = False
        End If

        ' The unread-email indicator is hidden only when the count is exactly zero.
        If Me.CountUnreadEmails = 0 Then
            divUnreadEmail.Visible = False
        End If

        ' Example: mode 1, request 42 and status 9 give "<SysLabel41 text> Details [ 42 - <status
        ' text> ] READ ONLY".
        Select Case mode
            Case -1
                strReadOnly = " READ ONLY"
                Title = oGlobalSettings.SysLabels.Item("SysLabel41") & " Details [ " & intChangeRequestID.ToString & " - " & strTitle & " ]" & strReadOnly
            Case 0
            Case 1
                Title = oGlobalSettings.SysLabels.Item("SysLabel41") & " Details [ " & intChangeRequestID.ToString & " - " & strTitle & " ]" & strReadOnly
            Case 2
                Title = oGlobalSettings.SysLabels.Item("SysLabel41") & " Template Properties"
        End Select

    End Sub

End Class
