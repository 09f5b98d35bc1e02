' Shows the sheets attached to a record, or to a record template, and adds or removes one on
' postback. Page_Load first checks the user and the module licence. On first load it reads the IDs
' from the query string, runs AccessCheck and CRMCheck, keeps the IDs in hidden fields and fills a
' grid through Set_RecordSheets. On postback it reads the IDs back from the hidden fields and adds
' or removes a sheet. It then transfers to this page again so the grid is rebuilt. CheckSheet
' formats each grid row, using intRegion set by Page_Load, and the fields strConnect and
' oSecurityCheck are shared by all methods.
Imports System.Data
Imports System.Data.Common
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class Record_Sheets
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the text of the last query built by Set_RecordSheets. It starts empty on every request
    ''' because the page object is new each time.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Set from global settings at the start of Page_Load. AccessCheck and Set_RecordSheets read
    ''' it, so they only work once Page_Load has set it.
    ''' </summary>
    Dim strConnect As String = String.Empty
    ''' <summary>
    ''' Chooses the date format in CheckSheet. If it stayed 0 it would fall to the Case Else
    ''' day-first format.
    ''' </summary>
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' Shared with AccessCheck, which uses its UserID and IsQueueMember. Those depend on RunCheck
    ''' having been called in Page_Load first.
    ''' </summary>
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    ''' <summary>
    ''' Runs both the first display and every postback. Security and licence checks come first, so
    ''' neither path runs for a denied user.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Load a new sheet to the records sheet table
        Dim intUserID As Integer = 0
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0
        Dim intSheetID As Integer = 0
        Dim intInstanceID As Integer = 0
        Dim intTemplateID As Integer = 0
        Dim strOrganizationID As String = String.Empty
        Dim strContactID As String = String.Empty

        strConnect = oGlobalSettings.ConnectionString
        intRegion = oGlobalSettings.Region

        'Validate User Security Credentials
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Response.Redirect with one argument ends the response, so a failed check never reaches
        ' the licence test or the sheet code.
        If oSecurityCheck.RunCheck Then
            intUserID = oSecurityCheck.UserID
        Else
            intUserID = -1
            Response.Redirect("../../denied.aspx")
        End If

        'Module Authentication
        Dim blnLicensed As Boolean = False
        Dim objAppLicense As New AlreRen.belroLor.Library.ApplicationLicense
        objAppLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        ' The module check only runs when the licence key passes. Otherwise blnLicensed stays
        ' False and the user is sent to the restriction page.
        If objAppLicense.CheckLicenseKey("") Then
            blnLicensed = objAppLicense.CheckModule(11)
        End If
        objAppLicense = Nothing

        If blnLicensed = False Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=11")
        End If

        If Page.IsPostBack = False Then
            'Setup localvariables for use ONLY on page load
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            Else
                intRecordTypeID = 0
            End If
            If IsNumeric(Request.QueryString("recordid")) Then
                intRecordID = CInt(Request.QueryString("recordid"))
            Else
                intRecordID = 0
            End If
            ' These are kept as raw strings and are Nothing when the parameter is absent. Only
            ' CRMCheck validates them, and only for types 10 and 11.
            strOrganizationID = Request.QueryString("organizationid")
            strContactID = Request.QueryString("contactid")
            If IsNumeric(Request.QueryString("templateid")) Then
                intTemplateID = CInt(Request.QueryString("templateid"))
            Else
                intTemplateID = 0
            End If

            'Check If the Current User Has Access To This Record
            If intTemplateID = 0 Then AccessCheck(intRecordID, intRecordTypeID)

            ' Type 12 uses a numeric record ID and so gets no GUID check.
            If (intRecordTypeID = 10 Or intRecordTypeID = 11) Then
                CRMCheck(intRecordTypeID, strOrganizationID, strContactID)
            End If

            'Setup Hidden Control Data for Postbacks
            hdnRecordTypeID.Value = intRecordTypeID.ToString
            hdnRecordID.Value = intRecordID.ToString
            hdnOrganizationID.Value = strOrganizationID
            hdnContactID.Value = strContactID
            hdnTemplateID.Value = intTemplateID.ToString

            'Set the page values
            Set_RecordSheets(intRecordID, intRecordTypeID, intTemplateID, strOrganizationID, strContactID)
        Else
            'Get the information from the "Postback"
            'as we don't have any viewstate data to work with anymore
            'Setup localvariables for use ONLY on Postbacks
            If IsNumeric(hdnRecordTypeID.Value) Then intRecordTypeID = CInt(hdnRecordTypeID.Value)
            If IsNumeric(hdnRecordID.Value) Then intRecordID = CInt(hdnRecordID.Value)
            ' An instance ID of 0 means no instance was chosen, and the removal below is then
            ' skipped.
            If IsNumeric(hdnInstanceID.Value) Then intInstanceID = CInt(hdnInstanceID.Value)
            strOrganizationID = hdnOrganizationID.Value
            strContactID = hdnContactID.Value
            If IsNumeric(hdnTemplateID.Value) Then intTemplateID = CInt(hdnTemplateID.Value)

            ' With record type 0 nothing is added or removed, but the transfer below still runs.
            If intRecordTypeID <> 0 Then

                'Check If the Current User Has Access To This Record
                If intTemplateID = 0 Then AccessCheck(intRecordID, intRecordTypeID)

                'Delete The Sheet From The Record
                If IsNumeric(hdnDelSheetID.Value) Then
                    intSheetID = CInt(hdnDelSheetID.Value)
                    ' A sheet ID without an instance ID does nothing here, and the Else branch
                    ' does not add a sheet either.
                    If intInstanceID <> 0 Then
                        Dim objSheet As New AlreRen.belroLor.Library.versaSheetDetails
                        With objSheet
                            .ConnectionString = strConnect
                            .Remove_Sheet(intRecordID, intRecordTypeID, intInstanceID, intSheetID, intTemplateID)
                        End With
                        objSheet = Nothing
                    End If
                    'Add The Sheet to The Record 
                ElseIf IsNumeric(hdnSheetID.Value) Then
                    intSheetID = CInt(hdnSheetID.Value)
                    Dim objSheet As New AlreRen.belroLor.Library.versaSheetDetails

                    With objSheet
                        .ConnectionString = strConnect

                        ' Types 1, 2, 4 and 8 attach by record ID only. Types 10 to 12 also pass
                        ' the organization and contact IDs. Any other type adds nothing.
                        Select Case intRecordTypeID
                            Case 1, 2, 4, 8 'Call, Problem, Broadcast, Change Request
                                .Add_Sheet(intRecordID, intRecordTypeID, intSheetID, intTemplateID, intUserID, oGlobalSettings.Region)
                            Case 10, 11, 12
                                .Add_CRMSheet(intRecordID, strOrganizationID, strContactID, intRecordTypeID, intSheetID, intTemplateID, intUserID, oGlobalSettings.Region)
                        End Select
                    End With
                    objSheet = Nothing
                End If
            End If

            'Transfer To Reset Controls
            Server.Transfer("record_sheets.aspx?recordtypeid=" & intRecordTypeID.ToString & "&recordid=" & intRecordID.ToString & "&organizationid=" & strOrganizationID & "&contactid=" & strContactID & "&templateid=" & intTemplateID.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Type 10 needs the organization ID and type 11 the contact ID to parse as a GUID, or the user
    ''' is redirected. Guid.TryParse accepts the plain and the braced form. Every other type passes
    ''' unchecked.
    ''' </summary>
    Sub CRMCheck(ByVal intRecordTypeID As Integer, ByVal strOrganizationID As String, ByVal strContactID As String)

        Select Case intRecordTypeID
            Case 10
                Dim objGuid As System.Guid
                If Not System.Guid.TryParse(strOrganizationID, objGuid) Then
                    Response.Redirect("../../denied.aspx")
                    Exit Select
                End If
            Case 11
                'Test For Valid Ids
                Dim objGuid As System.Guid
                If Not System.Guid.TryParse(strContactID, objGuid) Then
                    Response.Redirect("../../denied.aspx")
                    Exit Select
                End If
            Case Else

        End Select

    End Sub
    ''' <summary>
    ''' Loads the record for types 1, 4 and 8 and redirects the user when they are not a member of
    ''' its queue. It hides the New button when their queue profile lacks the matching manage right.
    ''' Any other type, including 2, does nothing. It always returns True, and Page_Load ignores the
    ''' result.
    ''' </summary>
    Function AccessCheck(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer) As Boolean
        'Test For Queue Access
        Dim objSecurity As New AlreRen.belroLor.Library.SecurityProfile

        objSecurity.ConnectionString = strConnect

        Select Case intRecordTypeID
            Case 1 'Calls
                Dim objCall As New AlreRen.belroLor.Library.CallDetails()
                objCall.ConnectionString = oGlobalSettings.ConnectionString
                objCall.CallID = intRecordID

                ' If the details cannot be loaded, no membership check is made and no control is
                ' hidden.
                If objCall.GetCallDetails = True Then
                    If oSecurityCheck.IsQueueMember(objCall.QueueID) = False Then
                        objCall = Nothing
                        Response.Redirect("../../denied.aspx")

                    Else
                        ' A False result from the profile lookup leaves btnNew as it is.
                        If objSecurity.Get_UserSecurityProfile(oSecurityCheck.UserID, objCall.QueueID) = True Then
                            If objSecurity.ManageCalls = False Then
                                btnNew.Visible = False
                            End If
                        End If
                    End If

                    ' A status ID of 9 hides the grid column at index 3 and the New button,
                    ' whatever the profile allowed.
                    If objCall.CallStatusID = 9 Then
                        dgSheets.Columns(3).Visible = False
                        btnNew.Visible = False
                    End If
                End If
                objCall = Nothing

            ' Same steps as the call case, reading the problem's queue, ManageProblems and
            ' ProblemStatusID.
            Case 4 'Problems
                Dim objProblem As New AlreRen.belroLor.Library.ProblemDetails()
                objProblem.ConnectionString = oGlobalSettings.ConnectionString
                objProblem.ProblemID = intRecordID
                If objProblem.GetProblemDetails = True Then
                    If oSecurityCheck.IsQueueMember(objProblem.QueueID) = False Then
                        objProblem = Nothing
                        Response.Redirect("../../denied.aspx")
                    Else
                        If objSecurity.Get_UserSecurityProfile(oSecurityCheck.UserID, objProblem.QueueID) = True Then
                            If objSecurity.ManageProblems = False Then
                                btnNew.Visible = False
                            End If
                        End If
                    End If

                    If objProblem.ProblemStatusID = 9 Then
                        dgSheets.Columns(3).Visible = False
                        btnNew.Visible = False
                    End If
                End If
                objProblem = Nothing

            ' Same steps again for change requests, using ManageChangeRequests and
            ' ChangeRequestStatusID.
            Case 8 'Change Requests
                Dim objChangeRequest As New AlreRen.belroLor.Library.ChangeRequestDetails
                objChangeRequest.ConnectionString = oGlobalSettings.ConnectionString
                objChangeRequest.ChangeRequestID = intRecordID
                If objChangeRequest.GetChangeRequestDetails = True Then
                    If oSecurityCheck.IsQueueMember(objChangeRequest.QueueID) = False Then
                        objChangeRequest = Nothing
                        Response.Redirect("../../denied.aspx")
                    Else
                        If objSecurity.Get_UserSecurityProfile(oSecurityCheck.UserID, objChangeRequest.QueueID) = True Then
                            If objSecurity.ManageChangeRequests = False Then
                                btnNew.Visible = False
                            End If
                        End If
                    End If

                    If objChangeRequest.ChangeRequestStatusID = 9 Then
                        dgSheets.Columns(3).Visible = False
                        btnNew.Visible = False
                    End If
                End If
                objChangeRequest = Nothing

            Case 5 'Service

            Case 6 ' Assets

            Case 7 ' Cases

            Case 9 'HR Module

            Case 10
                'CRM Organizations
            Case 11
                'CRM Contact Module
            Case 12
                'CRM Opportunities

            Case Else


        End Select

        Return True
    End Function
    ''' <summary>
    ''' Fills one of two grids and hides the other. With template ID 0 it lists the sheets attached
    ''' to the record. Otherwise it lists the template's sheet definitions. It always returns True.
    ''' </summary>
    Function Set_RecordSheets(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intTemplateID As Integer, ByVal strOrganizationID As String, ByVal strContactID As String) As Boolean

        Dim db As Database = New SqlDatabase(strConnect)
        Dim ds As DataSet = New DataSet
        Dim cmd As DbCommand

        If intTemplateID = 0 Then

            Select Case intRecordTypeID
                ' Types 1, 2, 4 and 8 read tbl_RecordSheets by record type and numeric record ID.
                ' Types 10 to 12 read tbl_VCRMSheets.
                Case 1, 2, 4, 8 'Calls/Problems
                    strSQL = "SELECT RecordID, RecordTypeID, SheetID, InstanceID, DateEntered, LastUpdated, SheetName FROM dbo.tbl_RecordSheets " & _
                             "WHERE(dbo.tbl_RecordSheets.RecordTypeID = " & intRecordTypeID.ToString & ") And " & _
                             "(dbo.tbl_RecordSheets.RecordID = " & intRecordID.ToString & ") " & _
                             "ORDER BY dbo.tbl_RecordSheets.SheetName, dbo.tbl_RecordSheets.LastUpdated DESC"

                ' Types 10 and 11 filter by a GUID string sent as a parameter, not by RecordID.
                Case 10
                    strSQL = "SELECT RecordID, RecordTypeID, SheetID, InstanceID, DateEntered, LastUpdated, SheetName FROM dbo.tbl_VCRMSheets " & _
                             "WHERE(dbo.tbl_VCRMSheets.RecordTypeID = " & intRecordTypeID.ToString & ") And " & _
                             "(dbo.tbl_VCRMSheets.OrganizationID = @OrganizationID) " & _
                             "ORDER BY dbo.tbl_VCRMSheets.SheetName, dbo.tbl_VCRMSheets.LastUpdated DESC"

                Case 11
                    strSQL = "SELECT RecordID, RecordTypeID, SheetID, InstanceID, DateEntered, LastUpdated, SheetName FROM dbo.tbl_VCRMSheets " & _
                             "WHERE(dbo.tbl_VCRMSheets.RecordTypeID = " & intRecordTypeID.ToString & ") And " & _
                             "(dbo.tbl_VCRMSheets.ContactID = @ContactID) " & _
                             "ORDER BY dbo.tbl_VCRMSheets.SheetName, dbo.tbl_VCRMSheets.LastUpdated DESC"
                Case 12
                    strSQL = "SELECT RecordID, RecordTypeID, SheetID, InstanceID, DateEntered, LastUpdated, SheetName FROM dbo.tbl_VCRMSheets " & _
                             "WHERE(dbo.tbl_VCRMSheets.RecordTypeID = " & intRecordTypeID.ToString & ") And " & _
                             "(dbo.tbl_VCRMSheets.RecordID = " & intRecordID.ToString & ") " & _
                             "ORDER BY dbo.tbl_VCRMSheets.SheetName, dbo.tbl_VCRMSheets.LastUpdated DESC"
            End Select

            ' For a record type outside the cases above, strSQL keeps its empty starting value.
            cmd = db.GetSqlStringCommand(strSQL)
            If intRecordTypeID = 10 Then
                ' The query-string text is wrapped in braces: "abc" becomes "{abc}". A value that
                ' already has braces would be wrapped a second time.
                db.AddInParameter(cmd, "@OrganizationID", DbType.String, "{" & strOrganizationID & "}")
            ElseIf intRecordTypeID = 11 Then
                db.AddInParameter(cmd, "@ContactID", DbType.String, "{" & strContactID & "}")
            End If

            ds = db.ExecuteDataSet(cmd)
            ' Only the first result table is bound, sorted by sheet name and then by newest
            ' LastUpdated.
            dgSheets.DataSource = ds.Tables(0).DefaultView
            dgSheets.DataBind()

            'Hide This Control
            dgRecordTemplateSheets.Visible = False
        Else
            'Apply Template Here
            strSQL = "SELECT dbo.tbl_RecordTemplatesSheets.TemplateID, dbo.tbl_RecordTemplatesSheets.RecordTypeID, dbo.tbl_RecordTemplatesSheets.SheetTemplateID, " & _
                        "dbo.tbl_RecordTemplatesSheets.InstanceID, dbo.tbl_versaSheetTemplates.SheetTemplateName " & _
                        "FROM dbo.tbl_RecordTemplatesSheets LEFT OUTER JOIN " & _
                        "dbo.tbl_versaSheetTemplates ON dbo.tbl_RecordTemplatesSheets.SheetTemplateID = dbo.tbl_versaSheetTemplates.SheetTemplateID " & _
                        "WHERE(dbo.tbl_RecordTemplatesSheets.RecordTypeID = " & intRecordTypeID.ToString & ") And " & _
                        "(dbo.tbl_RecordTemplatesSheets.TemplateID = " & intTemplateID.ToString & ")" & _
                        "ORDER BY dbo.tbl_versaSheetTemplates.SheetTemplateName, dbo.tbl_RecordTemplatesSheets.InstanceID DESC"

            ds = db.ExecuteDataSet(CommandType.Text, strSQL)
            dgRecordTemplateSheets.DataSource = ds.Tables(0).DefaultView
            dgRecordTemplateSheets.DataBind()

            'Hide This Control
            dgSheets.Visible = False
        End If
        ds.Dispose()
        ds = Nothing
        db = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Takes one grid item's event data and wires that row's click and double-click to client
    ''' script with its sheet ID, instance ID and name. It also shows LastUpdated in the format
    ''' chosen by intRegion.
    ''' </summary>
    Public Sub CheckSheet(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim lstDate As Label
        Dim drv As DataRowView
        Dim tmpDate As DateTime

        ' Only data rows have a DataItem, so header, footer and other item types are skipped.
        If (objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem) Then
            drv = CType(objArgs.Item.DataItem, DataRowView)

            'Assign Vars and Set Control to Selection Change
            Dim strSheetName As String = String.Empty
            Dim intSheetID As Integer = 0
            Dim intInstanceID As Integer = 0
            Dim strSheetWebPage As String = String.Empty

            ' Null columns leave the ID at 0 and the name empty, and the script still receives '0'
            ' or ''.
            If IsDBNull(drv("SheetID")) = False Then
                intSheetID = CInt(drv("SheetID"))
            End If
            If IsDBNull(drv("InstanceID")) = False Then
                intInstanceID = CInt(drv("InstanceID"))
            End If
            If IsDBNull(drv("SheetName")) = False Then
                strSheetName = CStr(drv("SheetName"))
                ' Encoding stops a quote in the sheet name from ending the JavaScript string
                ' inside the onclick attribute.
                strSheetName = System.Web.HttpUtility.JavaScriptStringEncode(strSheetName)
            End If

            ' With SheetID 5, InstanceID 2 and name Intake, the attribute becomes
            ' "cmdRecordClick(this, '5', '2', 'Intake');".
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & intSheetID.ToString & "', '" & intInstanceID.ToString & "', '" & strSheetName & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & intSheetID.ToString & "', '" & intInstanceID.ToString & "', '" & strSheetName & "');"

            lstDate = objArgs.Item.FindControl("lastdate")
            If IsDBNull(drv("LastUpdated")) = False Then
                Dim strdate2 As String
                tmpDate = CDate(drv("LastUpdated"))

                ' Regions -1 and -2 use a 24-hour clock, and the others use 12-hour with AM/PM.
                ' Region 1 puts the month first, and every other value puts the day first. A time
                ' of 14:05:09 shows as "14:05:09" with HH and as "2:05:09 PM" with h and tt.
                Select Case intRegion
                    Case -1 'invalid date
                        strdate2 = Format(tmpDate, "MM/dd/yyyy HH:mm:ss")
                    Case -2 'Invalid date for day out of bounds
                        strdate2 = Format(tmpDate, "dd/MM/yyyy HH:mm:ss")
                    Case 1 'US Region
                        strdate2 = Format(tmpDate, "MM/dd/yyyy h:mm:ss tt")
                    Case 2 'International Region
                        strdate2 = Format(tmpDate, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strdate2 = Format(tmpDate, "dd/MM/yyyy h:mm:ss tt")
                End Select

                lstDate.Text = strdate2

            End If
        End If
    End Sub
End Class
