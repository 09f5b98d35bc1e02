' Runs the page that edits one journey management record and its list of trips. Page_Load points
' every data helper at the same connection string, runs the security check, and then takes one of
' two paths. On the first request it loads or creates the record and fills the form. On a postback
' it reads the hidden trip ID fields to delete or edit a trip, then rebinds the trip grid. The
' hidden fields hdnRecordID, hdnTripID, hdnEditTripID and hdnDeleteTripID carry IDs between
' requests. A trip's ID doubles as a task ID, so trip status comes from the action tables, and
' deleting a trip changes that task's status.
#Region " Namespaces "

Option Strict Off
Imports System.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports AlreRen.belroLor.Library

#End Region

Public Class JourneyManagementRecord
	Inherits System.Web.UI.Page

#Region "To be added to all BelroLor pages"
	''' <summary>
	''' Page_Load copies this connection string into each helper object before any of them is used;
	''' the locally created helpers copy it themselves.
	''' </summary>
	Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Set from GlobalSettings in Page_Load, and read by CheckTrip to pick the date and time layout
    ''' for each grid row.
    ''' </summary>
    Private intRegion As Integer = 0
    ''' <summary>
    ''' Shared record object. Page_Load, btnTripSave_Click and DeleteTrip all load or change it, and
    ''' its IsReadOnly and ErrorMsg are read at the end of Page_Load.
    ''' </summary>
    Private oST_JourneyManagementRecord As New ST_JourneyManagementRecord
    ''' <summary>
    ''' Filled by GetTripForm and saved by btnTripSave_Click. EditTrip declares its own local
    ''' instance with the same name, so editing never touches this field.
    ''' </summary>
    Private oST_JourneyManagementRecordTrip As New ST_JourneyManagementRecordTrip
    Private oSystemTools As New SystemTools
    Private oSecurityCheck As New SecurityCheck
	''' <summary>
	''' Only DisableForm sets this. ShowTrips checks it after each rebind, so the edit/delete column
	''' stays hidden even when the grid is rebuilt.
	''' </summary>
	Private blnReadOnly As Boolean = False
	Public oGlobalSettings As New GlobalSettings
    Public oUserDetails As New UserDetails
    ''' <summary>
    ''' Stays 0 until the security check passes. It is then stamped on new records, saved headers,
    ''' saved trips and the audit data written when a trip is deleted.
    ''' </summary>
    Private intHDUserID As Integer = 0

#End Region

#Region " Page Load "

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intRecordID As Integer = 0

		' Every helper needs its connection string before the security check and the record loads
		' below run.
		oST_JourneyManagementRecord.ConnectionString = strConnect
        oST_JourneyManagementRecordTrip.ConnectionString = strConnect
		oSystemTools.ConnectionString = strConnect
		oSecurityCheck.ConnectionString = strConnect
        oUserDetails.ConnectionString = strConnect

		If oSecurityCheck.RunCheck Then
            intHDUserID = oSecurityCheck.UserID
		Else
			' Response.Redirect with only a URL ends the response, so a denied user never reaches
			' the record handling below.
			Response.Redirect("../../denied.aspx")
		End If

		intRegion = oGlobalSettings.Region

		' Hidden on every request by default. EditTrip runs later in the same Page_Load and shows
		' it again when a trip is opened for editing.
		btnTripCancel.Visible = False

		If Page.IsPostBack = False Then

			'--------------------------------------------------------------------
			'get the record id from the query string
			'--------------------------------------------------------------------
			If IsNumeric(Request.QueryString("recordid")) Then intRecordID = CInt(Request.QueryString("recordid"))

            ' A query string ID that is not numeric stays 0. A numeric ID whose record cannot be
            ' loaded is also reset to 0, so both cases fall through to creating a new record.
            If intRecordID <> 0 Then
                oST_JourneyManagementRecord.RecordID = intRecordID
                If oST_JourneyManagementRecord.GetJourneyManagementRecord = False Then intRecordID = 0
            End If

			If intRecordID = 0 Then
                ' A fresh reference number is allocated, but nothing is written yet. The record is
                ' only saved when Save is clicked, which works because SetForm stores this ID in
                ' hdnRecordID.
                intRecordID = oSystemTools.Get_NewCall(oGlobalSettings.UseMasterCounters)
                oST_JourneyManagementRecord.RecordID = intRecordID
                oST_JourneyManagementRecord.HDUserID = intHDUserID
			End If

            SetForm()
        Else

            ' On postback the record ID comes from the hidden field that SetForm or EditTrip
            ' wrote, not from the query string.
            If IsNumeric(hdnRecordID.Value) Then intRecordID = CInt(hdnRecordID.Value)

			' A pending delete is handled before a pending edit, and both run before ShowTrips, so
			' the grid reflects the status change made by DeleteTrip.
			If IsNumeric(hdnDeleteTripID.Value) Then
				Dim intDeleteTripID As Integer = 0

				intDeleteTripID = CInt(hdnDeleteTripID.Value)

                If intDeleteTripID > 0 Then DeleteTrip(intRecordID, intDeleteTripID)
			End If

			If IsNumeric(hdnEditTripID.Value) Then
				Dim intEditTripID As Integer = 0

				intEditTripID = CInt(hdnEditTripID.Value)

                If intEditTripID > 0 Then EditTrip(intRecordID, intEditTripID)
			End If

			' The grid is rebound here on every postback. Button click handlers run after
			' Page_Load, and most of them rebind again after saving.
			ShowTrips(intRecordID)

		End If

        ' On a postback the record object has only been loaded if DeleteTrip or nothing touched
        ' it. The read-only decision therefore depends on the state it holds at this point.
        If oST_JourneyManagementRecord.IsReadOnly Then DisableForm()

		' The reference shown in the title is the allocated ID, even for a new record that has not
		' yet been saved.
		Me.Title = Me.Title & " - Reference No. " & intRecordID.ToString
		lblErrorMsg.Text = oST_JourneyManagementRecord.ErrorMsg

	End Sub

#End Region

#Region " Disable "

	''' <summary>
	''' Locks the page once the journey is read-only or closed. Both save buttons and the cancel
	''' button are disabled, and grid column index 7, the eighth column, is hidden. The flag is also
	''' set so that later ShowTrips calls hide that column again. Always returns True.
	''' </summary>
	Public Function DisableForm() As Boolean
        btnSave.Enabled = False
        btnTripSave.Enabled = False
        btnTripCancel.Enabled = False
		blnReadOnly = True
		dgTrips.Columns(7).Visible = False
		Return True
	End Function

#End Region

#Region " Set Form "

    ''' <summary>
    ''' Copies the loaded or new record into the controls. hdnRecordID is written first because
    ''' later postbacks read the record ID only from there. After Page.DataBind, the trip grid is
    ''' bound and both location lists are filled from the same ordered location query.
    ''' </summary>
    Public Function SetForm() As Boolean
        hdnRecordID.Value = CStr(oST_JourneyManagementRecord.RecordID)
        txtCompanyIDGUID.Value = CStr(oST_JourneyManagementRecord.CompanyIDGUID)
        txtContactIDGUID.Value = CStr(oST_JourneyManagementRecord.ContactIDGUID)
        txtCompany.Text = oST_JourneyManagementRecord.Company
        txtFirstName.Text = oST_JourneyManagementRecord.FirstName
        txtLastName.Text = oST_JourneyManagementRecord.LastName

        txtState.Text = oST_JourneyManagementRecord.State
        txtVehicleRego.Text = oST_JourneyManagementRecord.VehicleRego
        txtUnitNumber.Text = oST_JourneyManagementRecord.UnitNumber

		' For a brand new record HDUserID was just set to the current user, so the current user's
		' name is shown.
		lblLoggedBy.Text = GetLoggedBy(oST_JourneyManagementRecord.HDUserID)

        Page.DataBind()
        ShowTrips(oST_JourneyManagementRecord.RecordID)

        Dim objSystemWebTools As New SystemWebTools
        objSystemWebTools.ConnectionString = strConnect
        objSystemWebTools.Set_HTMLListBox(lstDepartureLocation, "SELECT LocationID, Location FROM tbl_ST_Locations ORDER BY Location", "LocationID", "Location", True, 0)
        objSystemWebTools.Set_HTMLListBox(lstDestinationLocation, "SELECT LocationID, Location FROM tbl_ST_Locations ORDER BY Location", "LocationID", "Location", True, 0)
        objSystemWebTools = Nothing

        Return True
    End Function

#End Region

#Region " Get Form "

    ''' <summary>
    ''' Reverse of SetForm. HDUserID is overwritten with the current user, so each save records who
    ''' saved it rather than keeping the original value. CInt on hdnRecordID assumes a numeric
    ''' value, which btnSave_Click checks before calling this.
    ''' </summary>
    Public Function GetForm() As Boolean
        oST_JourneyManagementRecord.HDUserID = intHDUserID
        oST_JourneyManagementRecord.RecordID = CInt(hdnRecordID.Value)
        oST_JourneyManagementRecord.CompanyIDGUID = txtCompanyIDGUID.Value
        oST_JourneyManagementRecord.ContactIDGUID = txtContactIDGUID.Value
        oST_JourneyManagementRecord.Company = txtCompany.Text
        oST_JourneyManagementRecord.FirstName = txtFirstName.Text
        oST_JourneyManagementRecord.LastName = txtLastName.Text

        oST_JourneyManagementRecord.State = txtState.Text
        oST_JourneyManagementRecord.VehicleRego = txtVehicleRego.Text
        oST_JourneyManagementRecord.UnitNumber = txtUnitNumber.Text

        Return True
    End Function

#End Region

#Region " Get Logged By "

	''' <summary>
	''' Builds "First Last" from a local UserDetails that shadows the page-level field of the same
	''' name. The two name parts are always joined with a single space.
	''' </summary>
	Public Function GetLoggedBy(ByVal intUserID As Integer) As String
		Dim oUserDetails As New UserDetails, strTmp As String = String.Empty

		oUserDetails.ConnectionString = strConnect
		oUserDetails.UserID = intUserID
		oUserDetails.GetUserDetails()

		strTmp = oUserDetails.UserFirstName & " " & oUserDetails.UserLastName

		oUserDetails = Nothing
		Return strTmp
	End Function

#End Region

#Region " Button "

    ''' <summary>
    ''' Saves only when the hidden record ID is numeric and nonzero. In every case it then resets
    ''' the trip editor and rebinds the grid.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim intRecordID As Integer = 0

        If IsNumeric(hdnRecordID.Value) Then intRecordID = CInt(hdnRecordID.Value)

        If intRecordID <> 0 Then
            GetForm()
            oST_JourneyManagementRecord.SetJourneyManagementRecord()
        End If

        ClearTripEdit()
        ShowTrips(intRecordID)
    End Sub

#End Region

#Region " Trip Button "

    ''' <summary>
    ''' Reloads the record from the database and checks IsReadOnly on the server before writing any
    ''' trip. This way a closed journey gets no new trips even if the button was still enabled in
    ''' the browser.
    ''' </summary>
    Protected Sub btnTripSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTripSave.Click
        Dim intRecordID As Integer = 0, intTripID As Integer = 0

        If IsNumeric(hdnRecordID.Value) Then intRecordID = CInt(hdnRecordID.Value)

        If intRecordID <> 0 Then
            oST_JourneyManagementRecord.ConnectionString = strConnect
            oST_JourneyManagementRecord.RecordID = intRecordID

            ' And, unlike AndAlso, evaluates both operands, so IsReadOnly is read even when the
            ' load returns False.
            If oST_JourneyManagementRecord.GetJourneyManagementRecord And oST_JourneyManagementRecord.IsReadOnly = False Then

                ' hdnTripID is "0" in add mode, set by ClearTripEdit, and holds an existing trip
                ' ID after EditTrip. The 0 case creates a new trip; any other value updates that
                ' trip.
                If IsNumeric(hdnTripID.Value) Then intTripID = CInt(hdnTripID.Value)

                If intTripID = 0 Then
                    Dim intNewRecordID As Integer
                    Dim objSystemTools As New SystemTools
                    objSystemTools.ConnectionString = strConnect
                    ' The new trip ID comes from the task counter. ShowTrips joins TripID to
                    ' tbl_Actions.TaskID and DeleteTrip uses it as a TaskID, so trips and tasks
                    ' share one ID space.
                    intNewRecordID = objSystemTools.Get_NewTask(oGlobalSettings.UseMasterCounters)
                    objSystemTools = Nothing
                    intTripID = intNewRecordID
                End If

                GetTripForm(intRecordID, intTripID)

                oST_JourneyManagementRecordTrip.SetJourneyManagementRecordTrip()
            End If
        End If

        ' Relocks the form when the reloaded record turns out to be read-only.
        If oST_JourneyManagementRecord.IsReadOnly Then DisableForm()

        ClearTripEdit()
        ShowTrips(intRecordID)

    End Sub

    ''' <summary>
    ''' Drops the trip being edited without saving and returns the editor to add mode.
    ''' </summary>
    Protected Sub btnTripCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTripCancel.Click
        ClearTripEdit()
    End Sub

#End Region

#Region " Get Trip Form "

    ''' <summary>
    ''' Moves the trip editor into the page-level trip object. The list values are converted with
    ''' CInt, so a non-numeric selection would throw. A time is assigned only when its text box is
    ''' non-empty, so a blank box leaves that property as the object already holds it.
    ''' </summary>
    Public Function GetTripForm(ByVal intRecordID As Integer, ByVal intTripID As Integer) As Boolean

        oST_JourneyManagementRecordTrip.HDUserID = intHDUserID
        oST_JourneyManagementRecordTrip.RecordID = intRecordID
        oST_JourneyManagementRecordTrip.TripID = intTripID

        oST_JourneyManagementRecordTrip.DepartureLocationID = CInt(lstDepartureLocation.Value)
        If txtDepartureTime.Text <> "" Then oST_JourneyManagementRecordTrip.DepartureTime = txtDepartureTime.Text
        oST_JourneyManagementRecordTrip.DestinationLocationID = CInt(lstDestinationLocation.Value)
        If txtArrivalTime.Text <> "" Then oST_JourneyManagementRecordTrip.DestinationTime = txtArrivalTime.Text

        Return True
    End Function

#End Region

#Region " Clear Trip Edit "

    ''' <summary>
    ''' Returns the trip editor to add mode. hdnTripID "0" makes the next Trip Save create a new
    ''' trip, and hdnEditTripID "0" stops Page_Load from reopening an edit. Both lists go back to
    ''' their first item.
    ''' </summary>
    Public Function ClearTripEdit() As Boolean

        hdnTripID.Value = "0"
        hdnEditTripID.Value = "0"
        btnTripCancel.Visible = False
        btnTripSave.Text = "Save"

        txtDepartureTime.Text = ""
        txtArrivalTime.Text = ""

        lstDepartureLocation.SelectedIndex = 0
        lstDestinationLocation.SelectedIndex = 0

        Return True
    End Function

#End Region

#Region " Show Trip "

    ''' <summary>
    ''' Binds every trip of the record, ordered by SeqNum. The query joins the location table twice:
    ''' the alias tbl_ST_Locations_1 supplies the departure name and the unaliased table the
    ''' destination name. It also joins action status through TripID = TaskID. Because these are
    ''' LEFT joins, a trip with no location or no action row still appears, with nulls in those
    ''' columns.
    ''' </summary>
    Public Function ShowTrips(ByVal intRecordID As Integer) As Boolean
		Dim strSQL As String = String.Empty, oDB As SqlDatabase
		Dim oDS As DataSet

        strSQL = "SELECT dbo.tbl_ST_JourneyManagementRecordTrips.RecordID, dbo.tbl_ST_JourneyManagementRecordTrips.TripID, dbo.tbl_ST_JourneyManagementRecordTrips.SeqNum, dbo.tbl_ST_JourneyManagementRecordTrips.DepartureLocationID, dbo.tbl_ST_JourneyManagementRecordTrips.DepartureTime, dbo.tbl_ST_JourneyManagementRecordTrips.DestinationLocationID, dbo.tbl_ST_JourneyManagementRecordTrips.DestinationTime, dbo.tbl_ST_JourneyManagementRecordTrips.TripDuration, tbl_ST_Locations_1.Location AS DepartureLocation, dbo.tbl_ST_Locations.Location AS DestinationLocation, " & _
                " dbo.tbl_Actions.ActionStatusID, dbo.tbl_ActionStatus.ActionStatus FROM dbo.tbl_ST_JourneyManagementRecordTrips LEFT OUTER JOIN dbo.tbl_ST_Locations ON dbo.tbl_ST_JourneyManagementRecordTrips.DestinationLocationID = dbo.tbl_ST_Locations.LocationID LEFT OUTER JOIN dbo.tbl_ST_Locations AS tbl_ST_Locations_1 ON dbo.tbl_ST_JourneyManagementRecordTrips.DepartureLocationID = " & _
                "tbl_ST_Locations_1.LocationID LEFT OUTER JOIN dbo.tbl_Actions ON dbo.tbl_ST_JourneyManagementRecordTrips.TripID = tbl_Actions.TaskID LEFT OUTER JOIN dbo.tbl_ActionStatus ON dbo.tbl_Actions.ActionStatusID = tbl_ActionStatus.ActionStatusID WHERE dbo.tbl_ST_JourneyManagementRecordTrips.RecordID = " & intRecordID.ToString & " ORDER BY SeqNum"

		oDB = New SqlDatabase(strConnect)
		oDS = New DataSet
		oDS = oDB.ExecuteDataSet(CommandType.Text, strSQL)

		dgTrips.GridLines = GridLines.None
		dgTrips.DataSource = oDS.Tables(0).DefaultView
		dgTrips.DataBind()

		oDS.Dispose()
		oDS = Nothing
		oDB = Nothing

		' DataBind rebuilds the grid, so a locked form has to hide the action column again after
		' every bind.
		If blnReadOnly Then dgTrips.Columns(7).Visible = False

		Return True
    End Function

#End Region

	''' <summary>
	''' Formats one grid row. Header, footer and other non-data items are skipped by the item type
	''' check. For each data row it attaches click handlers carrying the TripID, writes
	''' region-formatted departure and arrival times, shows or hides the edit and delete icons by
	''' action status, and fills in the trip duration.
	''' </summary>
	Public Sub CheckTrip(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim datDepartureTime, datDestinationTime As DateTime
        Dim intActionStatusID As Integer
        Dim strStartDateTime As String = String.Empty, strEndDate As String = String.Empty, blnOverDue As Boolean
        Dim intDateDiff As Integer, strTripDuration As String = String.Empty
        Dim lblDepartureTime, lblDestinationTime, lblTripDuration As Label
        Dim imgEdit, imgDelete As System.Web.UI.WebControls.Image
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drv As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            intActionStatusID = 0
            strStartDateTime = String.Empty
            strEndDate = String.Empty
            blnOverDue = False

            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("TripID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("TripID") & "');"

            ' A trip with no matching action row gets status 0. Zero is not one of the locked
            ' statuses below, so such a trip stays editable.
            If Not IsDBNull(drv("ActionStatusID")) Then
                intActionStatusID = CInt(drv("ActionStatusID"))
            Else
                intActionStatusID = 0
            End If

            lblDepartureTime = CType(objArgs.Item.FindControl("DepartureTime"), Label)
            If Not IsDBNull(drv("DepartureTime")) Then
                datDepartureTime = CDate(drv("DepartureTime"))

                ' Dates are month-first for US and US_12 and day-first otherwise. The _12 regions
                ' and the Else branch use a 12-hour clock; US and UK use 24-hour. For example, a
                ' departure at 14:05:09 shows as 14:05:09 for UK and as 2:05:09 PM for UK_12 or
                ' any unknown region.
                Select Case intRegion
                    Case enumRegion.US
                        strStartDateTime = Format(datDepartureTime, "MM/dd/yyyy") & "<br />" & Format(datDepartureTime, "HH:mm:ss")
                    Case enumRegion.UK
                        strStartDateTime = Format(datDepartureTime, "dd/MM/yyyy") & "<br />" & Format(datDepartureTime, "HH:mm:ss")
                    Case enumRegion.US_12
                        strStartDateTime = Format(datDepartureTime, "MM/dd/yyyy") & "<br />" & Format(datDepartureTime, "h:mm:ss tt")
                    Case enumRegion.UK_12
                        strStartDateTime = Format(datDepartureTime, "dd/MM/yyyy") & "<br />" & Format(datDepartureTime, "h:mm:ss tt")
                    Case Else
                        strStartDateTime = Format(datDepartureTime, "dd/MM/yyyy") & "<br />" & Format(datDepartureTime, "h:mm:ss tt")
                End Select

                lblDepartureTime.Text = strStartDateTime
            End If

            lblDestinationTime = CType(objArgs.Item.FindControl("DestinationTime"), Label)
            If Not IsDBNull(drv("DestinationTime")) Then
                datDestinationTime = CDate(drv("DestinationTime"))

                Select Case intRegion
                    Case enumRegion.US
                        strEndDate = Format(datDestinationTime, "MM/dd/yyyy") & "<br />" & Format(datDestinationTime, "HH:mm:ss")
                    Case enumRegion.UK
                        strEndDate = Format(datDestinationTime, "dd/MM/yyyy") & "<br />" & Format(datDestinationTime, "HH:mm:ss")
                    Case enumRegion.US_12
                        strEndDate = Format(datDestinationTime, "MM/dd/yyyy") & "<br />" & Format(datDestinationTime, "h:mm:ss tt")
                    Case enumRegion.UK_12
                        strEndDate = Format(datDestinationTime, "dd/MM/yyyy") & "<br />" & Format(datDestinationTime, "h:mm:ss tt")
                    Case Else
                        strEndDate = Format(datDestinationTime, "dd/MM/yyyy") & "<br />" & Format(datDestinationTime, "h:mm:ss tt")
                End Select

                lblDestinationTime.Text = strEndDate
            End If


            imgEdit = CType(objArgs.Item.FindControl("imgTripEdit"), System.Web.UI.WebControls.Image)
            ' Editing is offered unless the trip's action is completed, cancelled, removed from
            ' service, job sheet printed or awaiting information. It is also hidden when TripID is
            ' null. The delete icon below uses the same rule.
            If Not (intActionStatusID = enumActionStatus.TaskCompleted) And Not (intActionStatusID = enumActionStatus.Cancelled) And Not (intActionStatusID = enumActionStatus.RemovedFromService) And Not (intActionStatusID = enumActionStatus.JobSheetPrinted) And Not (intActionStatusID = enumActionStatus.AwaitingInformation) Then
                If Not IsDBNull(drv("TripID")) Then
                    imgEdit.ImageUrl = "../../images/edit1.gif"
                    imgEdit.Attributes("onclick") = "cmdEdit('" & CType(objArgs.Item.DataItem("TripID"), Int32).ToString & "');"
                Else
                    imgEdit.Visible = False
                End If
            Else
                imgEdit.Visible = False
            End If

            imgDelete = CType(objArgs.Item.FindControl("imgTripDelete"), System.Web.UI.WebControls.Image)
            If Not (intActionStatusID = enumActionStatus.TaskCompleted) And Not (intActionStatusID = enumActionStatus.Cancelled) And Not (intActionStatusID = enumActionStatus.RemovedFromService) And Not (intActionStatusID = enumActionStatus.JobSheetPrinted) And Not (intActionStatusID = enumActionStatus.AwaitingInformation) Then
                If Not IsDBNull(drv("TripID")) Then
                    imgDelete.ImageUrl = "../../images/trash1.gif"
                    imgDelete.Attributes("onclick") = "cmdDelete('" & CType(objArgs.Item.DataItem("TripID"), Int32).ToString & "');"
                Else
                    imgDelete.Visible = False
                End If
            Else
                imgDelete.Visible = False
            End If


            intDateDiff = 0
            strTripDuration = String.Empty
            ' The time variables are only assigned when their columns are non-null, so both
            ' columns must be non-null for the difference to be taken. A zero or negative
            ' difference, meaning arrival not after departure, leaves the duration blank.
            If Not IsDBNull(drv("DepartureTime")) And Not IsDBNull(drv("DestinationTime")) Then intDateDiff = CInt(DateDiff(DateInterval.Second, datDepartureTime, datDestinationTime))
            If intDateDiff > 0 Then

                Dim intHours As Integer = 0, intMins As Integer = 0


                ' Example: a difference of 9000 seconds gives Floor(9000/3600) = 2 hours and
                ' Floor((9000 - 7200)/60) = 30 minutes, shown as "2 hrs 30 mins". Leftover seconds
                ' are dropped.
                intHours = CInt(Math.Floor(intDateDiff / 3600))
                intMins = CInt(Math.Floor((intDateDiff - (intHours * 3600)) / 60))

                strTripDuration = intHours.ToString & " hrs " & intMins.ToString & " mins"
            End If

            lblTripDuration = CType(objArgs.Item.FindControl("TripDuration"), Label)
            lblTripDuration.Text = strTripDuration

        End If

    End Sub

#Region " Edit Trip "

    ''' <summary>
    ''' Loads one trip into a local object and puts it into the editor. A location ID of 0, or one
    ''' missing from its list, leaves that list's selection unchanged. Times are shown in the
    ''' region's display format. hdnTripID is set so the next Trip Save updates this trip, and
    ''' hdnEditTripID is reset so the next postback does not reopen it. If the trip cannot be
    ''' loaded, the editor is left as it was.
    ''' </summary>
    Public Function EditTrip(ByVal intRecordID As Integer, ByVal intTripID As Integer) As Boolean
        Dim intIndex As Integer = 0
        Dim objDateFormatTools As New DateFormatTools
        objDateFormatTools.Region = oGlobalSettings.Region


        Dim oST_JourneyManagementRecordTrip As ST_JourneyManagementRecordTrip
        oST_JourneyManagementRecordTrip = New ST_JourneyManagementRecordTrip
        oST_JourneyManagementRecordTrip.ConnectionString = strConnect
        oST_JourneyManagementRecordTrip.TripID = intTripID

        If oST_JourneyManagementRecordTrip.GetJourneyManagementRecordTrip() = True Then

            If Not oST_JourneyManagementRecordTrip.DepartureLocationID = 0 Then
                intIndex = lstDepartureLocation.Items.IndexOf(lstDepartureLocation.Items.FindByValue(oST_JourneyManagementRecordTrip.DepartureLocationID.ToString))
                If Not intIndex = -1 Then lstDepartureLocation.SelectedIndex = intIndex
            End If

            If Not oST_JourneyManagementRecordTrip.DestinationLocationID = 0 Then
                intIndex = lstDestinationLocation.Items.IndexOf(lstDestinationLocation.Items.FindByValue(oST_JourneyManagementRecordTrip.DestinationLocationID.ToString))
                If Not intIndex = -1 Then lstDestinationLocation.SelectedIndex = intIndex
            End If

            ' A time that is Nothing is shown as an empty box instead of being converted with
            ' CDate.
            If oST_JourneyManagementRecordTrip.DepartureTime = Nothing Then
                txtDepartureTime.Text = ""
            Else
                txtDepartureTime.Text = objDateFormatTools.DisplayFormat(CDate(oST_JourneyManagementRecordTrip.DepartureTime))
            End If

            If oST_JourneyManagementRecordTrip.DestinationTime = Nothing Then
                txtArrivalTime.Text = ""
            Else
                txtArrivalTime.Text = objDateFormatTools.DisplayFormat(CDate(oST_JourneyManagementRecordTrip.DestinationTime))
            End If


            hdnRecordID.Value = intRecordID.ToString
            hdnTripID.Value = intTripID.ToString
            hdnEditTripID.Value = "0"
            btnTripSave.Text = "Update"
            btnTripCancel.Visible = True

        End If

        oST_JourneyManagementRecordTrip = Nothing
        objDateFormatTools = Nothing

        Return True
    End Function

#End Region

#Region " Delete Trip "

    ''' <summary>
    ''' Removes a trip by status rather than by deleting the row. The task is loaded twice, as a
    ''' before and an after snapshot. Only the after copy is marked RemovedFromService, audit logs
    ''' are generated from the difference, and then it is saved. The due date is then recomputed,
    ''' and the journey is closed and the form locked once IsTimeToCloseJourney reports so.
    ''' </summary>
    Public Function DeleteTrip(ByVal intRecordID As Integer, ByVal intTripID As Integer) As Boolean
        Dim oBeforeTaskDetails As New TaskDetails
        Dim oAfterTaskDetails As New TaskDetails

        oBeforeTaskDetails.ConnectionString = strConnect
        oAfterTaskDetails.ConnectionString = strConnect

        oBeforeTaskDetails.RecordID = intRecordID
        oAfterTaskDetails.RecordID = intRecordID

        oBeforeTaskDetails.TaskID = intTripID
        oAfterTaskDetails.TaskID = intTripID


        oAfterTaskDetails.SiteID = oGlobalSettings.SiteID
        oAfterTaskDetails.HDUserID = intHDUserID

        ' And evaluates both loads. The status change and audit only happen when both of them
        ' return True.
        If oBeforeTaskDetails.GetTaskDetails() And oAfterTaskDetails.GetTaskDetails() Then
            oAfterTaskDetails.ActionStatusID = enumActionStatus.RemovedFromService
            oAfterTaskDetails.GenerateAuditLogs(oBeforeTaskDetails, oAfterTaskDetails, oGlobalSettings)
            oAfterTaskDetails.SetTaskDetails()
        End If

        oBeforeTaskDetails = Nothing
        oAfterTaskDetails = Nothing

        ' Runs whether or not the status change above succeeded, so the due date always reflects
        ' the trips that remain.
        UpdateDueDate(intRecordID)

        oST_JourneyManagementRecord.ConnectionString = strConnect
        oST_JourneyManagementRecord.RecordID = intRecordID

        ' Uses the shared record object, so the IsReadOnly check at the end of Page_Load sees this
        ' same object.
        If oST_JourneyManagementRecord.IsTimeToCloseJourney Then
            oST_JourneyManagementRecord.CloseJourneyManagementRecord()
            DisableForm()
        End If

        Return True
    End Function

#End Region

#Region " Update Due Date "

    ''' <summary>
    ''' Sets the record's due date to the final trip's destination time. It uses a local record
    ''' object that shadows the page-level field. Because the variable is a Date, comparing it with
    ''' Nothing compares it with the default Date value, so no update happens when no final
    ''' destination time is returned as that default.
    ''' </summary>
    Public Function UpdateDueDate(ByVal intRecordID As Integer) As Boolean
        Dim oST_JourneyManagementRecord As New ST_JourneyManagementRecord
        Dim dtFinalTripDestinationTime As Date

        oST_JourneyManagementRecord.ConnectionString = strConnect
        oST_JourneyManagementRecord.RecordID = intRecordID
        oST_JourneyManagementRecord.HDUserID = intHDUserID
        dtFinalTripDestinationTime = oST_JourneyManagementRecord.GetFinalDestinationTime

        If dtFinalTripDestinationTime <> Nothing Then
            oST_JourneyManagementRecord.UpdateDueDate(dtFinalTripDestinationTime)
        End If

        oST_JourneyManagementRecord = Nothing

        Return True
    End Function

#End Region

End Class
