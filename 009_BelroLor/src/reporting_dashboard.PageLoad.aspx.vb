' Runs a stored or edited custom report and builds the form used to set its parameters. Page_Load
' first checks the user's rights. On a request with no body it reads the report and its settings
' from the query string; on a post it reads them from the form fields. In both cases it passes
' free text, start and end dates, eighteen parameter values and the report text to Custom_Query.
' Set_Date fills the day, month and year lists for either date, and IsUserMemberOfQueue looks up
' the signed-in user in tbl_QueueUsers.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Reflection.MethodBase
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls

Partial Public Class reporting_dashboard
    Inherits System.Web.UI.Page

    Protected WithEvents hdnReportID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnReportName As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Carries the export type between requests: Page_Load writes intType here in print mode, and a
    ''' posted numeric value above zero switches the next request into print mode.
    ''' </summary>
    Protected WithEvents txtPrint As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Set to "max" when the page opens in design mode and to "min" when a parameterised report
    ''' first shows its parameter form.
    ''' </summary>
    Protected WithEvents hdnMinMax As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents pnlSection1 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtFreeText As Global.System.Web.UI.HtmlControls.HtmlInputText
    ''' <summary>
    ''' The posted startDate and endDate values become strStartDate1 and strEndDate1, and they also
    ''' set the date lists when IsDate accepts them.
    ''' </summary>
    Protected WithEvents startDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' field2, field3 and field4 are the day, month and year lists of the start date (Set_Date mode
    ''' 1); field5, field6 and field7 are the same lists for the end date (mode 2).
    ''' </summary>
    Protected WithEvents field2 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field3 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field4 As Global.System.Web.UI.HtmlControls.HtmlSelect
    ''' <summary>
    ''' lstParam1 to lstParam18 are read by position on a post into strParam(1) to strParam(18), so
    ''' their numbers must stay in step with the parameter indexes.
    ''' </summary>
    Protected WithEvents lstParam1 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents endDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents field5 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field6 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents field7 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstParam2 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstParam3 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstParam4 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstParam5 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstParam6 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstParam7 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstParam8 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstParam9 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstParam10 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstParam11 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstParam12 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstParam13 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstParam14 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstParam15 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstParam16 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstParam17 As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents lstParam18 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtReport As Global.System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents rbExport1 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents rbExport2 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents rbExport3 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents rbExport4 As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents lblSysMsg As Global.System.Web.UI.WebControls.Label
    Protected WithEvents plcReport1 As Global.System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents ltDebug As Global.System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' When a print run fails, lblSysMsg is added here so the error still shows while pnlSection1
    ''' is hidden.
    ''' </summary>
    Protected WithEvents plcReport2 As Global.System.Web.UI.WebControls.PlaceHolder


    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        '#############################################################################
        Dim intReportID As Integer = 0
        Dim strReportName As String = String.Empty
        Dim strErrorText As String = String.Empty
        Dim strReport As String = String.Empty

        Dim strFreeText As String = String.Empty


        Dim intYear As Integer = 0
        Dim intMonth As Integer = 0
        Dim intDay As Integer = 0


        ' Only UserID and the two report rights of this object are used here; UserID is also
        ' passed to Set_Queues on first view.
        Dim oUserDetails As New AlreRen.belroLor.Library.UserDetails
        Dim blnOK As Boolean = False

        Dim blnReportOK As Boolean = False
        ' Stays -1 unless a print run or an export choice sets it, and it is written to txtPrint
        ' as it stands.
        Dim intType As Integer = -1

        '############################################################################

        intRegion = oGlobalSettings.Region
        strChartBaseURL = oGlobalSettings.ChartBaseURL
        ' The connection string is copied into each helper before any of them touches the
        ' database, so these assignments must come before RunCheck and GetUserDetails.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        blnOK = False
        ' Either report right is enough. A user who fails RunCheck, or who holds neither right,
        ' leaves blnOK False.
        If oSecurityCheck.RunCheck Then
            gUserID = oSecurityCheck.UserID

            oUserDetails.UserID = gUserID
            oUserDetails.GetUserDetails()
            If oUserDetails.CanRunReports Then
                blnOK = True
            End If
            If oUserDetails.CanRunAdminReports Then
                blnOK = True
            End If


            'not all admins have access to report writer
            If Not oSecurityCheck.IsAdministrator Then
                txtReport.Attributes.Add("readonly", "true")
            End If
        End If

        If blnOK = False Then
            ' Server.Transfer ends processing of this request, so nothing below runs for a denied
            ' user.
            Server.Transfer("denied.aspx")
        End If

        LoadChartSettings()

        ' A request with no body is a first visit through a link, so settings come from the query
        ' string; any post goes to the Else branch and reads the form.
        If Request.TotalBytes = 0 Then
            If IsNumeric(Request.QueryString("design")) Then
                ' Only design=1 turns design mode on; a non-numeric or other value leaves it off.
                If CInt(Request.QueryString("design")) = 1 Then
                    blnDesignMode = True
                    hdnMinMax.Value = "max"
                End If
            End If
            'This is the first time in
            If IsNumeric(Request.QueryString("reportid")) Then

                intReportID = CInt(Request.QueryString("reportid"))

                Dim oReportDetails As New AlreRen.belroLor.Library.ReportDetails

                oReportDetails.ConnectionString = oGlobalSettings.ConnectionString

                oReportDetails.ID = intReportID

                ' If the report ID is missing or not found, blnReportOK stays False and the page
                ' only shows the empty parameter form below.
                If oReportDetails.GetReportDetails = True Then
                    blnReportOK = True
                    strReportName = oReportDetails.Name
                    strReport = oReportDetails.Report

                    hdnReportID.Value = oReportDetails.ID
                    hdnReportName.Value = strReportName
                    ' The textarea holds the report wrapped in a ReportData element, and a later
                    ' post sends this wrapped text back as txtReport.
                    txtReport.Value = "<ReportData>" & vbCrLf & strReport & vbCrLf & "</ReportData>"

                    ' Opening without design mode runs the report straight away as a print with
                    ' export type 1, unless an export value below changes the type.
                    If blnDesignMode = False Then
                        blnPrint = True
                        intType = 1
                    Else
                        'see if report is for paramter one and auto run
                        If (strReport.IndexOf("[PARAM") <> -1) Or (strReport.IndexOf("[PARAMTEXT") <> -1) Then
                            blnDesignMode = False
                            hdnMinMax.Value = "min"
                            blnReportOK = False

                        End If
                    End If
                    If IsNumeric(Request.QueryString("export")) Then
                        intType = CInt(Request.QueryString("export"))
                        ' Values 1 to 4 tick the matching radio button. Any other number leaves
                        ' all four unticked, but intType still keeps that number.
                        Select Case intType
                            Case 1
                                rbExport1.Checked = True
                            Case 2
                                rbExport2.Checked = True
                            Case 3
                                rbExport3.Checked = True
                            Case 4
                                rbExport4.Checked = True
                            Case Else
                        End Select

                    End If

                    Dim strNewStartDate As String = String.Empty
                    Dim strNewEndDate As String = String.Empty


                    strFreeText = Request.QueryString("freetext")

                    ' Comparing with "" in VB treats a missing key (Nothing) the same as an empty
                    ' string, so both leave the date blank and strStartDate1 or strEndDate1 keeps
                    ' its earlier value.
                    If Not (Request.QueryString("startdate") = "") Then
                        strNewStartDate = Request.QueryString("startdate")
                    End If
                    If Not (Request.QueryString("enddate") = "") Then
                        strNewEndDate = Request.QueryString("enddate")
                    End If

                    If strNewStartDate <> "" Then
                        ' The second argument of GetKeyDate differs between the start date (0) and
                        ' the end date (1).
                        strStartDate1 = GetKeyDate(strNewStartDate, 0)
                    End If
                    If strNewEndDate <> "" Then
                        strEndDate1 = GetKeyDate(strNewEndDate, 1)
                    End If

                    ' Parameters param1 to param18 fill strParam(1) to strParam(18); a missing key
                    ' stores Nothing in that slot.
                    For intI As Integer = 1 To 18
                        strParam(intI) = Request.QueryString("param" & intI.ToString)
                    Next

                End If
                oReportDetails = Nothing

            End If

            If blnReportOK Then
                ' On failure the label shows strErrorText when there is one, otherwise "Invalid
                ' Report". The label is moved into plcReport2 only when printing.
                If Custom_Query(intReportID, strFreeText, strStartDate1, strEndDate1, strParam, strReport, strReportName, strErrorText) = False Then
                    lblSysMsg.Text = "Invalid Report"

                    lblSysMsg.Visible = True
                    If strErrorText <> "" Then lblSysMsg.Text = strErrorText & "<br /><br />"
                    If blnPrint Then
                        plcReport2.Controls.Add(lblSysMsg)
                    End If
                Else
                    lblSysMsg.Text = ""
                    lblSysMsg.Visible = False
                End If

                Page.DataBind()

                ' In design mode the start date defaults to one month ago and the end date to
                ' today. For example, on 31 March DateAdd gives the last day of February, so
                ' Set_Date(1) selects day 28 or 29 of month 02.
                If blnDesignMode = True Then

                    intYear = Year(DateAdd(DateInterval.Month, -1, Now()))
                    intMonth = Month(DateAdd(DateInterval.Month, -1, Now()))
                    intDay = Microsoft.VisualBasic.DateAndTime.Day(DateAdd(DateInterval.Month, -1, Now()))
                    Set_Date(1, intDay, intMonth, intYear)

                    intYear = Year(Now())
                    intMonth = Month(Now())
                    intDay = Day(Now())
                    Set_Date(2, intDay, intMonth, intYear)
                    ' The lookup lists are filled only on a first load, with 0 passed as the
                    ' selected value; on later requests the lists keep the state the controls
                    ' carry.
                    If Page.IsPostBack = False Then
                        Set_Queues(oUserDetails.UserID, 0)

                        Set_CallTypes(0)
                        Set_ReceivedBy(0)
                        Set_Priority(0)
                        Set_CallStatus(0)
                        Set_Urgency(0)
                        Set_Risk(0)
                        Set_ProductType(0)
                        Set_Product(0)
                        Set_Impact(0)
                        Set_ServiceArea(0)
                        Set_SymptomCode(0)
                        Set_CauseCode(0)
                    End If
                End If
            Else
                ' With no runnable report, the page still binds and shows default dates and lists,
                ' so the user can set parameters and post.
                Page.DataBind()

                intYear = Year(DateAdd(DateInterval.Month, -1, Now()))
                intMonth = Month(DateAdd(DateInterval.Month, -1, Now()))
                intDay = Microsoft.VisualBasic.DateAndTime.Day(DateAdd(DateInterval.Month, -1, Now()))
                Set_Date(1, intDay, intMonth, intYear)

                intYear = Year(Now())
                intMonth = Month(Now())
                intDay = Day(Now())
                Set_Date(2, intDay, intMonth, intYear)
                If Page.IsPostBack = False Then
                    Set_Queues(oUserDetails.UserID, 0)

                    Set_CallTypes(0)
                    Set_ReceivedBy(0)
                    Set_Priority(0)
                    Set_CallStatus(0)
                    Set_Urgency(0)
                    Set_Risk(0)
                    Set_ProductType(0)
                    Set_Product(0)
                    Set_Impact(0)
                    Set_ServiceArea(0)
                    Set_SymptomCode(0)
                    Set_CauseCode(0)
                End If
            End If
        Else
            If IsNumeric(Request.Form("txtPrint")) Then
                ' A positive txtPrint marks this post as a print. Radios are tested from 1 to 4,
                ' so the highest-numbered ticked one sets intType; with none ticked it stays -1.
                If CInt(Request.Form("txtPrint")) > 0 Then
                    blnPrint = True
                    If rbExport1.Checked Then intType = 1
                    If rbExport2.Checked Then intType = 2
                    If rbExport3.Checked Then intType = 3
                    If rbExport4.Checked Then intType = 4
                End If
            End If

            strFreeText = Request.Form("txtFreeText")
            strStartDate1 = Request.Form("startDate")
            strEndDate1 = Request.Form("endDate")

            ' Year, Month and Day convert the posted string with the current culture. An empty or
            ' unparsable startDate or endDate does not set its lists.
            If IsDate(strStartDate1) Then
                intYear = Year(strStartDate1)
                intMonth = Month(strStartDate1)
                intDay = Day(strStartDate1)
                Set_Date(1, intDay, intMonth, intYear)
            End If

            If IsDate(strEndDate1) Then
                intYear = Year(strEndDate1)
                intMonth = Month(strEndDate1)
                intDay = Day(strEndDate1)
                Set_Date(2, intDay, intMonth, intYear)
            End If


            ' The posted text still has the ReportData wrapper added on first view.
            strReport = Request.Form("txtReport")

            'only administrators may run report text edited on the page
            If Not oSecurityCheck.IsAdministrator Then
                strReport = String.Empty
                If IsNumeric(hdnReportID.Value) Then
                    Dim oSavedReport As New AlreRen.belroLor.Library.ReportDetails
                    oSavedReport.ConnectionString = oGlobalSettings.ConnectionString
                    oSavedReport.ID = CInt(hdnReportID.Value)
                    If oSavedReport.GetReportDetails = True Then
                        strReport = oSavedReport.Report
                    End If
                    oSavedReport = Nothing
                End If
            End If

            strParam(1) = Request.Form("lstParam1")
            strParam(2) = Request.Form("lstParam2")
            strParam(3) = Request.Form("lstParam3")
            strParam(4) = Request.Form("lstParam4")
            strParam(5) = Request.Form("lstParam5")
            strParam(6) = Request.Form("lstParam6")
            strParam(7) = Request.Form("lstParam7")
            strParam(8) = Request.Form("lstParam8")
            strParam(9) = Request.Form("lstParam9")
            strParam(10) = Request.Form("lstParam10")
            strParam(11) = Request.Form("lstParam11")
            strParam(12) = Request.Form("lstParam12")
            strParam(13) = Request.Form("lstParam13")
            strParam(14) = Request.Form("lstParam14")
            strParam(15) = Request.Form("lstParam15")
            strParam(16) = Request.Form("lstParam16")
            strParam(17) = Request.Form("lstParam17")
            strParam(18) = Request.Form("lstParam18")

            ' The lookup list behind parameter 4 depends on which tag the report contains, matched
            ' without regard to case. The tags are tested in order, so call types win over problem
            ' types and problem types win over change request types.
            If InStr(strReport, "<CallType>", CompareMethod.Text) > 0 Then
                Call Set_CallTypes(CInt(strParam(4)))
            ElseIf InStr(strReport, "<ProblemType>", CompareMethod.Text) > 0 Then
                Call Set_ProblemTypes(CInt(strParam(4)))
            ElseIf InStr(strReport, "<ChangeRequestType>", CompareMethod.Text) > 0 Then
                Call Set_ChangeRequestTypes(CInt(strParam(4)))
            End If
            ' Parameter 5 is chosen the same way among call, problem and change request status.
            If InStr(strReport, "<CallStatus>", CompareMethod.Text) > 0 Then
                Call Set_CallStatus(CInt(strParam(5)))
            ElseIf InStr(strReport, "<ProblemStatus>", CompareMethod.Text) > 0 Then
                Call Set_ProblemStatus(CInt(strParam(5)))
            ElseIf InStr(strReport, "<ChangeRequestStatus>", CompareMethod.Text) > 0 Then
                Call Set_ChangeRequestStatus(CInt(strParam(5)))
            End If

            ' In this branch intReportID stays 0 and strReportName stays empty when they are
            ' passed to Custom_Query, and the report text comes from the form or the stored copy.
            If Custom_Query(intReportID, strFreeText, strStartDate1, strEndDate1, strParam, strReport, strReportName, strErrorText) = False Then
                lblSysMsg.Text = "Invalid Report"

                lblSysMsg.Visible = True
                If strErrorText <> "" Then lblSysMsg.Text = strErrorText & "<br /><br />"
                If blnPrint Then
                    plcReport2.Controls.Add(lblSysMsg)
                End If
            Else
                lblSysMsg.Text = ""
                lblSysMsg.Visible = False
            End If


        End If

        ' Print mode hides the parameter section, stores the export type for the next post, and
        ' turns off view state for the page.
        If blnPrint Then
            pnlSection1.Visible = False

            txtPrint.Value = intType.ToString
            EnableViewState = False

        End If

    End Sub

    '#############################################################################
    Function Set_Date(ByVal intMode As Integer, ByVal intTheDay As Integer, ByVal intTheMonth As Integer, ByVal intTheYear As Integer) As Boolean
        Dim intF As Integer = 0
        Dim strID As String = String.Empty
        Dim intMaxDay As Integer = 0
        ' The array is indexed by month number 1 to 12, and slot 0 is unused. February is 28 here
        ' and is adjusted to 29 below.
        Dim intA(12) As Integer
        Dim strTheDay As String = String.Empty
        Dim strTheMonth As String = String.Empty
        Dim strTheYear As String = String.Empty


        ' Day and month are zero-padded so they match the list item values, e.g. 5 becomes "05";
        ' the year is not padded.
        strTheDay = intTheDay.ToString("00")
        strTheMonth = intTheMonth.ToString("00")
        strTheYear = intTheYear.ToString

        intA(1) = 31
        intA(2) = 28
        intA(3) = 31
        intA(4) = 30
        intA(5) = 31
        intA(6) = 30
        intA(7) = 31
        intA(8) = 31
        intA(9) = 30
        intA(10) = 31
        intA(11) = 30
        intA(12) = 31

        ' Mode 1 rebuilds the start date lists and mode 2 the end date lists. Any other mode
        ' changes nothing, and the function still returns True.
        Select Case intMode
            Case 1
                field2.Items.Clear()
                field3.Items.Clear()
                field4.Items.Clear()

                ' The day list is sized to the month. Any year divisible by 4 gives February 29
                ' days, e.g. 2024 gives 29 and 2023 gives 28.
                If intTheMonth <> 2 Then
                    intMaxDay = intA(intTheMonth)
                Else
                    If intTheYear / 4 = Int(intTheYear / 4) Then
                        intMaxDay = 29
                    Else
                        intMaxDay = 28
                    End If

                End If


                For intF = 1 To intMaxDay
                    strID = intF.ToString("00")
                    field2.Items.Add(New ListItem(strID, strID))
                Next
                field2.DataBind()

                ' FindByValue returns Nothing when the day is absent, IndexOf then gives -1, and
                ' the list keeps its default selection. An example is day 31 in a 30-day month.
                intF = field2.Items.IndexOf(field2.Items.FindByValue(strTheDay))
                If intF <> -1 Then
                    field2.SelectedIndex = intF
                End If

                For intF = 1 To 12
                    strID = intF.ToString("00")
                    field3.Items.Add(New ListItem(strID, strID))
                Next
                field3.DataBind()
                intF = field3.Items.IndexOf(field3.Items.FindByValue(strTheMonth))
                If intF <> -1 Then
                    field3.SelectedIndex = intF
                End If

                ' Only 2000 to the current year are offered. A year outside that range leaves the
                ' default selection.
                For intF = 2000 To Year(Now())
                    strID = intF.ToString
                    field4.Items.Add(New ListItem(strID, strID))
                Next
                field4.DataBind()
                intF = field4.Items.IndexOf(field4.Items.FindByValue(strTheYear))
                If intF <> -1 Then
                    field4.SelectedIndex = intF
                End If

            Case 2
                field5.Items.Clear()
                field6.Items.Clear()
                field7.Items.Clear()

                ' The same month-length and February rule as mode 1, applied to the end date
                ' lists.
                If intTheMonth <> 2 Then
                    intMaxDay = intA(intTheMonth)
                Else
                    If intTheYear / 4 = Int(intTheYear / 4) Then
                        intMaxDay = 29
                    Else
                        intMaxDay = 28
                    End If

                End If


                For intF = 1 To intMaxDay
                    strID = intF.ToString("00")
                    field5.Items.Add(New ListItem(strID, strID))
                Next
                field5.DataBind()
                intF = field5.Items.IndexOf(field5.Items.FindByValue(strTheDay))
                If intF <> -1 Then
                    field5.SelectedIndex = intF
                End If

                For intF = 1 To 12
                    strID = intF.ToString("00")
                    field6.Items.Add(New ListItem(strID, strID))
                Next
                field6.DataBind()
                intF = field6.Items.IndexOf(field6.Items.FindByValue(strTheMonth))
                If intF <> -1 Then
                    field6.SelectedIndex = intF
                End If

                For intF = 2000 To Year(Now())
                    strID = intF.ToString
                    field7.Items.Add(New ListItem(strID, strID))
                Next
                field7.DataBind()
                intF = field7.Items.IndexOf(field7.Items.FindByValue(strTheYear))
                If intF <> -1 Then
                    field7.SelectedIndex = intF
                End If
        End Select

        Return True
    End Function

    '#############################################################################
    Public Function IsUserMemberOfQueue(ByVal intQueueID As Integer)
        Dim blnOK As Boolean
        Dim oDataReader As SqlDataReader

        blnOK = True

        ' A queue ID of zero or below is treated as no queue, and the result is True without a
        ' query. Otherwise the result is True only when tbl_QueueUsers has a row for the signed-in
        ' user and that queue.
        If intQueueID > 0 Then
            strSQL = "SELECT * FROM tbl_QueueUsers WHERE UserID = @UserID AND QueueID = @QueueID"
            Dim DB As New SqlDatabase(strConnect)
            Dim DBCommand As Common.DbCommand = DB.GetSqlStringCommand(strSQL)
            DB.AddInParameter(DBCommand, "@UserID", DbType.Int32, oSecurityCheck.UserID)
            DB.AddInParameter(DBCommand, "@QueueID", DbType.Int32, intQueueID)
            ' The command timeout comes from oGlobalSettings so that it matches the other queries.
            DBCommand.CommandTimeout = oGlobalSettings.SQLCommandTimeout
            oDataReader = DB.ExecuteReader(DBCommand)
            If oDataReader.Read = False Then
                blnOK = False
            End If
            ' The reader is closed before the command is disposed, and the result comes only from
            ' whether the first Read found a row.
            oDataReader.Close()
            DBCommand.Dispose()
        End If
        Return blnOK
    End Function

End Class
