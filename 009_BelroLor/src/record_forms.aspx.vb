' Shows, adds and removes the forms attached to a record, or to a record template when a template
' ID is given. Page_Load runs the sign-in check and a module licence check first. On first load it
' reads the record type, record, organization, contact and template identifiers from the query
' string, checks access, stores them in hidden fields and calls Set_RecordForms to fill one of two
' grids. On postback it reads the same values back from the hidden fields, calls Remove_Form or
' Add_Form depending on which hidden form-ID field holds a number, and then transfers to this page
' again. CheckForm shapes each bound grid row, and the shared fields carry the query text,
' connection string and date style between the methods.
Imports Microsoft.VisualBasic
Imports System
Imports System.Net.Mail
Imports System.Diagnostics
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports AlreRen.belroLor.Library
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class Record_Forms
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Query text shared by every method on the page; each method assigns it just before running a
    ''' statement, so a value left from an earlier call is not relied on.
    ''' </summary>
    Private strSQL As String = String.Empty
    ''' <summary>
    ''' Set from FCTDSN at the start of Page_Load and used for every form-table query and for
    ''' SecurityProfile, while the security check and the call, problem and change request lookups
    ''' use oGlobalSettings.ConnectionString instead; it must be set before any other method opens a
    ''' SqlDatabase with it.
    ''' </summary>
    Private strConnect As String = String.Empty
    ''' <summary>
    ''' Region code read in Page_Load that CheckForm uses to choose the date layout for the
    ''' LastUpdated column.
    ''' </summary>
    Private intRegion As Integer = 0
    ''' <summary>
    ''' Its connection string is set in Page_Load before RunCheck; AccessCheck later reads UserID
    ''' and IsQueueMember from it, so AccessCheck depends on RunCheck having already run on this
    ''' request.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Every request passes through the sign-in and licence checks before any form data is read or
    ''' changed.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intFormID As Integer = 0
        Dim intInstanceID As Integer = 0
        Dim intTemplateID As Integer = 0
        Dim strOrganizationID As String = String.Empty
        Dim strContactID As String = String.Empty

        ' These two fields are set first because Set_RecordForms, Add_Form, Remove_Form and
        ' CheckForm all read them.
        strConnect = oGlobalSettings.FCTDSN
        intRegion = oGlobalSettings.Region

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' If RunCheck returns False the user is sent to the denied page; Response.Redirect ends
        ' the response, so nothing below runs for that request.
        If oSecurityCheck.RunCheck = True Then
            Dim intUserID As Integer = oSecurityCheck.UserID
        Else
            Response.Redirect("../../denied.aspx")
        End If

        ' The flag starts False, so a failed licence key check also leads to the restriction page,
        ' not only a missing module 4.
        Dim blnCheckLicense As Boolean = False
        Dim oAppLicense As New ApplicationLicense
        oAppLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If oAppLicense.CheckLicenseKey("") = True Then
            blnCheckLicense = oAppLicense.CheckModule(4)
        End If
        oAppLicense = Nothing
        If blnCheckLicense = False Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=4")
        End If

        ' First request: identifiers come from the query string, and a missing or non-numeric
        ' value becomes 0.
        If Me.Page.IsPostBack = False Then
            If IsNumeric(Request.QueryString("recordtypeid")) = True Then
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            Else
                intRecordTypeID = 0
            End If
            If IsNumeric(Request.QueryString("recordid")) = True Then
                intRecordID = CInt(Request.QueryString("recordid"))
            Else
                intRecordID = 0
            End If

            strOrganizationID = Request.QueryString("organizationid")
            strContactID = Request.QueryString("contactid")

            If IsNumeric(Request.QueryString("templateid")) = True Then
                intTemplateID = CInt(Request.QueryString("templateid"))
            Else
                intTemplateID = 0
            End If

            ' Only record mode goes through AccessCheck; when a template ID is present the
            ' record-level queue checks are skipped.
            If intTemplateID = 0 Then
                AccessCheck(intRecordTypeID, intRecordID)
            End If

            ' Record types 10 and 11 need a well-formed GUID in the organization or contact ID
            ' respectively, or the user is denied; this runs on first load and again on postback
            ' because the hidden fields come back from the browser.
            If intRecordTypeID = 10 Or intRecordTypeID = 11 Then
                CRMCheck(intRecordTypeID, strOrganizationID, strContactID)
            End If

            ' The hidden fields hold the identifiers across postbacks, and the postback branch
            ' reads them back from here instead of from the query string.
            hdnRecordTypeID.Value = intRecordTypeID.ToString
            hdnRecordID.Value = intRecordID.ToString
            hdnOrganizationID.Value = strOrganizationID
            hdnContactID.Value = strContactID
            hdnTemplateID.Value = intTemplateID.ToString

            Set_RecordForms(intRecordTypeID, intRecordID, intTemplateID, strOrganizationID, strContactID)

        Else 'A Postback from somewhere
            ' On postback each identifier stays 0 unless its hidden field holds a number.
            If IsNumeric(hdnRecordTypeID.Value) = True Then
                intRecordTypeID = CInt(hdnRecordTypeID.Value)
            End If
            If IsNumeric(hdnRecordID.Value) = True Then
                intRecordID = CInt(hdnRecordID.Value)
            End If
            If IsNumeric(hdnInstanceID.Value) = True Then
                intInstanceID = CInt(hdnInstanceID.Value)
            End If

            strOrganizationID = hdnOrganizationID.Value
            strContactID = hdnContactID.Value

            If IsNumeric(hdnTemplateID.Value) = True Then
                intTemplateID = CInt(hdnTemplateID.Value)
            End If

            If intRecordTypeID = 10 Or intRecordTypeID = 11 Then
                CRMCheck(intRecordTypeID, strOrganizationID, strContactID)
            End If

            ' With record type 0 no form is added or removed, but the transfer below still
            ' happens.
            If intRecordTypeID <> 0 Then
                If intTemplateID = 0 Then
                    AccessCheck(intRecordTypeID, intRecordID)
                End If
                ' A delete request wins over an add: once hdnDelFormID is numeric, hdnFormID is
                ' not looked at, and the removal only runs with a nonzero instance ID; for example
                ' hdnDelFormID "5" with hdnInstanceID "0" changes nothing.
                If IsNumeric(hdnDelFormID.Value) = True Then
                    intFormID = CInt(hdnDelFormID.Value)
                    If intInstanceID <> 0 Then
                        Remove_Form(intRecordTypeID, intRecordID, intInstanceID, intFormID, intTemplateID)
                    End If
                ElseIf IsNumeric(hdnFormID.Value) = True Then
                    intFormID = CInt(hdnFormID.Value)
                    Add_Form(intRecordTypeID, intRecordID, intFormID, strOrganizationID, strContactID, intTemplateID)

                End If

            End If
            ' Hands the request back to this page with the current identifiers in the query
            ' string, the same keys the first-load branch reads.
            Server.Transfer("record_forms.aspx?recordtypeid=" & intRecordTypeID.ToString & "&recordid=" & intRecordID.ToString & "&organizationid=" & strOrganizationID & "&contactid=" & strContactID & "&templateid=" & intTemplateID.ToString)

        End If

    End Sub

    ''' <summary>
    ''' Only record types 10 and 11 are checked here. Guid.TryParse fails on an empty or null
    ''' string, so a missing ID also leads to the denied page.
    ''' </summary>
    Public Sub CRMCheck(ByVal intRecordTypeID As Integer, ByVal strOrganizationID As String, ByVal strContactID As String)
        Dim tstGuid As Guid
        Select Case intRecordTypeID
            Case 10
                If Guid.TryParse(strOrganizationID, tstGuid) = False Then
                    Response.Redirect("../../denied.aspx")
                End If
            Case 11
                If Guid.TryParse(strContactID, tstGuid) = False Then
                    Response.Redirect("../../denied.aspx")
                End If
        End Select

    End Sub

    ''' <summary>
    ''' For record types 1, 4 and 8 it loads the record and denies users outside its queue; for
    ''' queue members whose profile lacks the matching manage right it hides btnNew. A record with
    ''' status ID 9 also loses the grid's fourth column and btnNew. If a details lookup returns
    ''' False, that type's checks are skipped and the controls stay as they are. Every other type
    ''' does nothing here, and the function returns True in every case that reaches the end.
    ''' </summary>
    Public Function AccessCheck(ByVal intRecordTypeID As Integer, ByVal intRecordID As Integer) As Boolean

        ' The security profile is read through strConnect, while the record itself is read through
        ' oGlobalSettings.ConnectionString.
        Dim oSecurity As New SecurityProfile
        oSecurity.ConnectionString = strConnect

        Select Case intRecordTypeID
            Case 1 'Call
                Dim oCall As New CallDetails
                oCall.ConnectionString = oGlobalSettings.ConnectionString
                oCall.CallID = intRecordID
                If oCall.GetCallDetails() = True Then
                    If oSecurityCheck.IsQueueMember(oCall.QueueID) = False Then
                        ' The object is released before the redirect because Response.Redirect
                        ' ends the request and the later release would not run.
                        oCall = Nothing
                        Response.Redirect("../../denied.aspx")
                    Else
                        If oSecurity.Get_UserSecurityProfile(oSecurityCheck.UserID, oCall.QueueID) = True Then
                            If oSecurity.ManageCalls = False Then
                                btnNew.Visible = False
                            End If
                        End If
                    End If
                    ' This status check runs for queue members whether or not a profile was found,
                    ' so it can hide the New button even when the user has the manage right.
                    If oCall.CallStatusID = 9 Then
                        dgForms.Columns(3).Visible = False
                        btnNew.Visible = False
                    End If

                End If
                oCall = Nothing

            Case 4 'Problem
                Dim oProblem As New ProblemDetails
                oProblem.ConnectionString = oGlobalSettings.ConnectionString
                oProblem.ProblemID = intRecordID
                If oProblem.GetProblemDetails() = True Then
                    If oSecurityCheck.IsQueueMember(oProblem.QueueID) = False Then
                        oProblem = Nothing
                        Response.Redirect("../../denied.aspx")
                    Else
                        If oSecurity.Get_UserSecurityProfile(oSecurityCheck.UserID, oProblem.QueueID) = True Then
                            If oSecurity.ManageProblems = False Then
                                btnNew.Visible = False
                            End If
                        End If
                    End If
                    If oProblem.ProblemStatusID = 9 Then
                        dgForms.Columns(3).Visible = False
                        btnNew.Visible = False
                    End If
                End If
                oProblem = Nothing
            Case 8 'change request
                Dim oChangeRequest As New ChangeRequestDetails
                oChangeRequest.ConnectionString = oGlobalSettings.ConnectionString
                oChangeRequest.ChangeRequestID = intRecordID
                If oChangeRequest.GetChangeRequestDetails() = True Then
                    If oSecurityCheck.IsQueueMember(oChangeRequest.QueueID) = False Then
                        oChangeRequest = Nothing
                        Response.Redirect("../../denied.aspx")
                    Else
                        If oSecurity.Get_UserSecurityProfile(oSecurityCheck.UserID, oChangeRequest.QueueID) = True Then
                            If oSecurity.ManageChangeRequests = False Then
                                btnNew.Visible = False
                            End If
                        End If
                    End If
                    If oChangeRequest.ChangeRequestStatusID = 9 Then
                        dgForms.Columns(3).Visible = False
                        btnNew.Visible = False
                    End If
                End If
                oChangeRequest = Nothing
            ' Types 5, 6, 7, 9, 10, 11 and 12 have no checks in this method, and type 2 matches no
            ' case; types 10 and 11 are covered by CRMCheck instead.
            Case 5

            Case 6

            Case 7

            Case 9

            Case 10
            Case 11

            Case 12

        End Select
        Return True

    End Function

    ''' <summary>
    ''' In record mode it binds dgForms and hides dgRecordTemplateForms; in template mode it does
    ''' the reverse. The record query inner-joins tbl_VFCTFormStatus on FormID, InstanceID and
    ''' RecordID matched to ResponseID, so an attached form shows only when its status row exists,
    ''' and the newest update comes first.
    ''' </summary>
    Public Function Set_RecordForms(ByVal intRecordTypeID As Integer, ByVal intRecordID As Integer, ByVal intTemplateID As Integer, ByVal strOrganizationID As String, ByVal strContactID As String) As Boolean

        Dim db As New SqlDatabase(strConnect)
        Dim dsData As New DataSet

        If intTemplateID = 0 Then
            Select Case intRecordTypeID
                ' Types 1, 2, 4, 8 and 12 and the Case Else branch run the same query filtered by
                ' record type and RecordID.
                Case 1, 2, 4, 8, 12
                    strSQL = "SELECT dbo.tbl_RecordForms.RecordID, dbo.tbl_RecordForms.RecordTypeID, " _
                    & "dbo.tbl_RecordForms.FormID, dbo.tbl_RecordForms.InstanceID, dbo.tbl_VFCTForms.FormName, dbo.tbl_VFCTFormStatus.LastUpdated " _
                    & "FROM dbo.tbl_RecordForms INNER JOIN " _
                    & "dbo.tbl_VFCTFormStatus ON " _
                    & "dbo.tbl_RecordForms.FormID = dbo.tbl_VFCTFormStatus.FormID AND " _
                    & "dbo.tbl_RecordForms.RecordID = dbo.tbl_VFCTFormStatus.ResponseID AND " _
                    & "dbo.tbl_RecordForms.InstanceID = dbo.tbl_VFCTFormStatus.InstanceID " _
                    & "INNER JOIN " _
                    & "dbo.tbl_VFCTForms ON " _
                    & "dbo.tbl_RecordForms.FormID = dbo.tbl_VFCTForms.FormID " _
                    & "WHERE(dbo.tbl_RecordForms.RecordTypeID = " & intRecordTypeID.ToString & ") AND (dbo.tbl_RecordForms.RecordID = " & intRecordID.ToString & ") " _
                    & "ORDER BY dbo.tbl_VFCTFormStatus.LastUpdated DESC"

                ' Type 10 filters by OrganizationID instead of RecordID, so it lists every type-10
                ' form for that organization whatever record ID was passed.
                Case 10
                    strSQL = "SELECT dbo.tbl_RecordForms.RecordID, dbo.tbl_RecordForms.RecordTypeID, " _
                    & "dbo.tbl_RecordForms.FormID, dbo.tbl_RecordForms.InstanceID, dbo.tbl_VFCTForms.FormName, dbo.tbl_VFCTFormStatus.LastUpdated " _
                    & "FROM dbo.tbl_RecordForms INNER JOIN " _
                    & "dbo.tbl_VFCTFormStatus ON " _
                    & "dbo.tbl_RecordForms.FormID = dbo.tbl_VFCTFormStatus.FormID AND " _
                    & "dbo.tbl_RecordForms.RecordID = dbo.tbl_VFCTFormStatus.ResponseID AND " _
                    & "dbo.tbl_RecordForms.InstanceID = dbo.tbl_VFCTFormStatus.InstanceID " _
                    & "INNER JOIN " _
                    & "dbo.tbl_VFCTForms ON " _
                    & "dbo.tbl_RecordForms.FormID = dbo.tbl_VFCTForms.FormID " _
                    & "WHERE(dbo.tbl_RecordForms.RecordTypeID = " & intRecordTypeID.ToString _
                    & ") AND (dbo.tbl_RecordForms.OrganizationID = @OrganizationID) ORDER BY dbo.tbl_VFCTFormStatus.LastUpdated DESC"

                ' Type 11 filters the same way by ContactID.
                Case 11
                    strSQL = "SELECT dbo.tbl_RecordForms.RecordID, dbo.tbl_RecordForms.RecordTypeID, " _
                  & "dbo.tbl_RecordForms.FormID, dbo.tbl_RecordForms.InstanceID, dbo.tbl_VFCTForms.FormName, dbo.tbl_VFCTFormStatus.LastUpdated " _
                  & "FROM dbo.tbl_RecordForms INNER JOIN " _
                  & "dbo.tbl_VFCTFormStatus ON " _
                  & "dbo.tbl_RecordForms.FormID = dbo.tbl_VFCTFormStatus.FormID AND " _
                  & "dbo.tbl_RecordForms.RecordID = dbo.tbl_VFCTFormStatus.ResponseID AND " _
                  & "dbo.tbl_RecordForms.InstanceID = dbo.tbl_VFCTFormStatus.InstanceID " _
                  & "INNER JOIN " _
                  & "dbo.tbl_VFCTForms ON " _
                  & "dbo.tbl_RecordForms.FormID = dbo.tbl_VFCTForms.FormID " _
                  & "WHERE(dbo.tbl_RecordForms.RecordTypeID = " & intRecordTypeID.ToString _
                  & ") AND (dbo.tbl_RecordForms.ContactID = @ContactID) ORDER BY dbo.tbl_VFCTFormStatus.LastUpdated DESC"
                Case Else
                    strSQL = "SELECT dbo.tbl_RecordForms.RecordID, dbo.tbl_RecordForms.RecordTypeID, " _
                    & "dbo.tbl_RecordForms.FormID, dbo.tbl_RecordForms.InstanceID, dbo.tbl_VFCTForms.FormName, dbo.tbl_VFCTFormStatus.LastUpdated " _
                    & "FROM dbo.tbl_RecordForms INNER JOIN " _
                    & "dbo.tbl_VFCTFormStatus ON " _
                    & "dbo.tbl_RecordForms.FormID = dbo.tbl_VFCTFormStatus.FormID AND " _
                    & "dbo.tbl_RecordForms.RecordID = dbo.tbl_VFCTFormStatus.ResponseID AND " _
                    & "dbo.tbl_RecordForms.InstanceID = dbo.tbl_VFCTFormStatus.InstanceID " _
                    & "INNER JOIN " _
                    & "dbo.tbl_VFCTForms ON " _
                    & "dbo.tbl_RecordForms.FormID = dbo.tbl_VFCTForms.FormID " _
                    & "WHERE(dbo.tbl_RecordForms.RecordTypeID = " & intRecordTypeID.ToString & ") AND (dbo.tbl_RecordForms.RecordID = " & intRecordID.ToString & ") " _
                    & "ORDER BY dbo.tbl_VFCTFormStatus.LastUpdated DESC"
            End Select
            Dim cmdData As DbCommand = db.GetSqlStringCommand(strSQL)
            ' The IDs are wrapped in braces, so "x" is sent as "{x}", and they must match that
            ' stored form to find rows. Both parameters are attached whichever query was chosen,
            ' and the RecordID queries use neither.
            db.AddInParameter(cmdData, "@OrganizationID", DbType.String, "{" & strOrganizationID & "}")
            db.AddInParameter(cmdData, "@ContactID", DbType.String, "{" & strContactID & "}")
            dsData = db.ExecuteDataSet(cmdData)

            ' Tables(0) is the single result set the query returns.
            dgForms.DataSource = dsData.Tables(0).DefaultView
            dgForms.DataBind()
            dgRecordTemplateForms.Visible = False
        Else
            ' Template rows have no status join and no LastUpdated column; they are ordered by
            ' form name, then by instance with the highest first.
            strSQL = "SELECT dbo.tbl_RecordTemplatesForms.TemplateID, dbo.tbl_RecordTemplatesForms.RecordTypeID, " _
                & "dbo.tbl_RecordTemplatesForms.FormID, dbo.tbl_RecordTemplatesForms.InstanceID, dbo.tbl_VFCTForms.FormName " _
                & "FROM dbo.tbl_RecordTemplatesForms " _
                & "INNER JOIN dbo.tbl_VFCTForms ON dbo.tbl_RecordTemplatesForms.FormID = dbo.tbl_VFCTForms.FormID " _
                & "WHERE(dbo.tbl_RecordTemplatesForms.RecordTypeID = " & intRecordTypeID.ToString & ") " _
                & "AND (dbo.tbl_RecordTemplatesForms.TemplateID = " & intTemplateID.ToString & ")ORDER BY dbo.tbl_VFCTForms.FormName, dbo.tbl_RecordTemplatesForms.InstanceID DESC"

            dsData = db.ExecuteDataSet(CommandType.Text, strSQL)

            dgRecordTemplateForms.DataSource = dsData.Tables(0).DefaultView
            dgRecordTemplateForms.DataBind()
            dgForms.Visible = False
        End If

        dsData.Dispose()
        dsData = Nothing
        db = Nothing

        Return True

    End Function

    ''' <summary>
    ''' DataGrid item handler that runs for each bound row; header, footer and other row kinds are
    ''' skipped by the type test below. It adds client click handlers and fills the lastdate label.
    ''' </summary>
    Public Sub CheckForm(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)

        Dim dteItem As Date
        Dim strItem As String
        Dim drvData As DataRowView
        Dim intFormID As Integer = 0
        Dim intInstanceID As Integer = 0
        Dim strFormName As String = ""
        Dim lblLastDate As Label

        If objArgs.Item.ItemType = ListItemType.Item _
        Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            drvData = CType(objArgs.Item.DataItem, DataRowView)

            ' A null FormID or InstanceID leaves the value at 0, so the client script then
            ' receives '0'.
            If IsDBNull(drvData.Item("FormID")) = False Then
                intFormID = drvData.Item("FormID")
            End If

            If IsDBNull(drvData.Item("InstanceID")) = False Then
                intInstanceID = drvData.Item("InstanceID")
            End If

            If IsDBNull(drvData.Item("FormName")) = False Then
                strFormName = drvData.Item("FormName")
                ' Apostrophes are escaped so the name cannot end the single-quoted script literal;
                ' "Client's Form" becomes "Client\'s Form".
                strFormName = Replace(strFormName, "'", "\'")
            End If

            ' Single and double clicks pass the form ID, instance ID and name as quoted strings to
            ' the page's client functions cmdRecordClick and cmdRecordDblClick.
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & intFormID.ToString & "', '" & intInstanceID.ToString & "', '" & strFormName & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & intFormID.ToString & "', '" & intInstanceID.ToString & "', '" & strFormName & "');"

            ' The label comes from the row template, and its text is only replaced when
            ' LastUpdated is not null.
            lblLastDate = objArgs.Item.FindControl("lastdate")
            If IsDBNull(drvData.Item("LastUpdated")) = False Then
                dteItem = CDate(drvData.Item("LastUpdated"))

                ' Regions -1 and 1 put the month first and regions -2 and 2 the day; negative
                ' regions use 24-hour time and positive ones 12-hour time with AM/PM. For example,
                ' 14:05:09 shows as 14:05:09 for region -1 and as 2:05:09 PM for region 1.
                Select Case intRegion
                    Case -1
                        strItem = Format(dteItem, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strItem = Format(dteItem, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        strItem = Format(dteItem, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        strItem = Format(dteItem, "dd/MM/yyyy h:mm:ss tt")
                    ' Any other region, including the default 0, gets the same day-first 12-hour
                    ' layout as region 2.
                    Case Else
                        strItem = Format(dteItem, "dd/MM/yyyy h:mm:ss tt")
                End Select

                lblLastDate.Text = strItem
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns the number of rows inserted. In record mode it adds a tbl_RecordForms row and a
    ''' matching tbl_VFCTFormStatus row, which Set_RecordForms needs for the join, so a full success
    ''' returns 2. Template mode adds one tbl_RecordTemplatesForms row and returns 1.
    ''' </summary>
    Public Function Add_Form(ByVal intRecordTypeID As Integer, ByVal intRecordID As Integer, ByVal intFormID As Integer, ByVal strOrganizationID As String, ByVal strContactID As String, ByVal intTemplateID As Integer) As Integer

        Dim intRecords As Integer = 0
        Dim intNextInstanceID As Integer = 0

        Dim db As New SqlDatabase(strConnect)

        If intTemplateID = 0 Then
            Dim oFormDetails As New FormDetails
            oFormDetails.ConnectionString = strConnect

            ' The instance number comes from FormDetails for this FormID, and the same value goes
            ' into both inserts so that their InstanceID columns match in the listing join.
            intNextInstanceID = oFormDetails.GetNextInstanceID(intFormID)

            Select Case intRecordTypeID
                ' Record-bound types store the record ID with null organization and contact.
                Case 1, 2, 4, 8
                    strSQL = "INSERT INTO tbl_RecordForms (RecordID, RecordTypeID, FormID, InstanceID, OrganizationID, ContactID) " _
                      & "VALUES (" & intRecordID.ToString & ", " & intRecordTypeID.ToString _
                      & ", " & intFormID.ToString & ", " & intNextInstanceID.ToString & ", NULL, NULL)"
                ' Type 10 stores record ID 0 and only the organization GUID.
                Case 10 'organization
                    strSQL = "INSERT INTO tbl_RecordForms (RecordID, RecordTypeID, FormID, InstanceID, OrganizationID, ContactID) " _
                   & "VALUES (0, " & intRecordTypeID.ToString _
                   & ", " & intFormID.ToString & ", " & intNextInstanceID.ToString & ", @OrganizationID, NULL)"
                Case 11 'contact
                    ' In VB a Nothing string compares equal to "", so a null organization ID also
                    ' takes the branch that stores NULL for the organization.
                    If strOrganizationID <> "" Then
                        strSQL = "INSERT INTO tbl_RecordForms (RecordID, RecordTypeID, FormID, InstanceID, OrganizationID, ContactID) " _
                        & "VALUES (0, " & intRecordTypeID.ToString _
                        & ", " & intFormID.ToString & ", " & intNextInstanceID.ToString & ", @OrganizationID, @ContactID)"
                    Else
                        strSQL = "INSERT INTO tbl_RecordForms (RecordID, RecordTypeID, FormID, InstanceID, OrganizationID, ContactID) " _
                          & "VALUES (0, " & intRecordTypeID.ToString _
                          & ", " & intFormID.ToString & ", " & intNextInstanceID.ToString & ", NULL, @ContactID)"
                    End If
                ' Type 12 keeps the real record ID and the contact, and stores the organization
                ' only when one was supplied.
                Case 12 'active call
                    If strOrganizationID = "" Then
                        strSQL = "INSERT INTO tbl_RecordForms (RecordID, RecordTypeID, FormID, InstanceID, OrganizationID, ContactID) " _
                         & "VALUES (" & intRecordID.ToString & ", " & intRecordTypeID.ToString _
                         & ", " & intFormID.ToString & ", " & intNextInstanceID.ToString & ", NULL, @ContactID)"
                    Else
                        strSQL = "INSERT INTO tbl_RecordForms (RecordID, RecordTypeID, FormID, InstanceID, OrganizationID, ContactID) " _
                         & "VALUES (" & intRecordID.ToString & ", " & intRecordTypeID.ToString _
                         & ", " & intFormID.ToString & ", " & intNextInstanceID.ToString & ", @OrganizationID, @ContactID)"
                    End If

            End Select

            Dim cmdInsert As DbCommand = db.GetSqlStringCommand(strSQL)
            ' Brace-wrapped like the lookup in Set_RecordForms, so an inserted row matches the
            ' form that query searches for.
            db.AddInParameter(cmdInsert, "@OrganizationID", DbType.String, "{" & strOrganizationID & "}")
            db.AddInParameter(cmdInsert, "@ContactID", DbType.String, "{" & strContactID & "}")
            intRecords = db.ExecuteNonQuery(cmdInsert)

            ' The status row uses intRecordID as ResponseID and the current server time, formatted
            ' as yyyy/MM/dd HH:mm:ss, for both DateEntered and LastUpdated.
            strSQL = "INSERT INTO tbl_VFCTFormStatus (FormID, ResponseID, DateEntered, LastUpdated, InstanceID) VALUES (" _
            & intFormID.ToString & ", " & intRecordID & ", '" & Format(Now, "yyyy/MM/dd HH:mm:ss") _
            & "', '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', " & intNextInstanceID.ToString & ")"

            ' Row counts are added, so one row from each insert gives 1 + 1 = 2.
            intRecords = intRecords + db.ExecuteNonQuery(CommandType.Text, strSQL)
        Else
            ' Template instances are numbered per template, record type and form, separately from
            ' the record-mode numbering.
            intNextInstanceID = GetNextTemplateFormInstanceID(intTemplateID, intRecordTypeID, intFormID)
            strSQL = "INSERT INTO tbl_RecordTemplatesForms (TemplateID, RecordTypeID, FormID, InstanceID) " _
            & "VALUES (" & intTemplateID.ToString & ", " & intRecordTypeID.ToString & ", " _
                & intFormID.ToString & ", " & intNextInstanceID.ToString & ")"

            intRecords = db.ExecuteNonQuery(CommandType.Text, strSQL)


        End If

        db = Nothing

        Return intRecords

    End Function

    ''' <summary>
    ''' Deletes the single attachment matched by form, record type, instance and either record ID or
    ''' template ID, and returns the rows affected, which is 0 if nothing matched. In record mode
    ''' only tbl_RecordForms is touched; its tbl_VFCTFormStatus row is not deleted here.
    ''' </summary>
    Public Function Remove_Form(ByVal intRecordTypeID As Integer, ByVal intRecordID As Integer, ByVal intInstanceID As Integer, ByVal intFormID As Integer, ByVal intTemplateID As Integer) As Integer

        Dim db As New SqlDatabase(strConnect)


        If intTemplateID = 0 Then
            strSQL = "DELETE FROM tbl_RecordForms " _
                    & "WHERE FormID = " & intFormID.ToString _
                    & " AND RecordTypeID = " & intRecordTypeID.ToString _
                    & " AND RecordID = " & intRecordID.ToString _
                    & " AND InstanceID = " & intInstanceID.ToString
        Else
            strSQL = "DELETE FROM tbl_RecordTemplatesForms " _
                    & "WHERE FormID = " & intFormID.ToString _
                    & " AND RecordTypeID = " & intRecordTypeID.ToString _
                    & " AND TemplateID = " & intTemplateID.ToString _
                    & " AND InstanceID = " & intInstanceID.ToString
        End If

        Dim intRecords As Integer = db.ExecuteNonQuery(CommandType.Text, strSQL)

        db = Nothing

        Return intRecords

    End Function

    ''' <summary>
    ''' Gives the highest stored instance plus one for this template, record type and form. MAX
    ''' without GROUP BY always returns one row, which is NULL when nothing matches, so the first
    ''' form gets 1 and a form whose highest instance is 3 gets 4.
    ''' </summary>
    Public Function GetNextTemplateFormInstanceID(ByVal intTemplateID As Integer, ByVal intRecordTypeID As Integer, ByVal intFormID As Integer) As Integer

        Dim intReturn As Integer = 1

        Dim db As New SqlDatabase(strConnect)
        strSQL = "SELECT MAX(InstanceID) AS MaxInstance FROM tbl_RecordTemplatesForms " _
            & "WHERE TemplateID = " & intTemplateID.ToString & " AND RecordTypeID = " & intRecordTypeID.ToString _
            & " AND FormID = " & intFormID.ToString

        Dim oReader As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        If oReader.Read() = True Then
            If IsDBNull(oReader.Item("MaxInstance")) = False Then
                intReturn = CInt(oReader.Item("MaxInstance"))
                intReturn = intReturn + 1
            End If
        End If
        ' The reader is closed explicitly once the single value has been read.
        oReader.Close()
        oReader = Nothing
        db = Nothing

        Return intReturn

    End Function

End Class
