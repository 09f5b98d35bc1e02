Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports AlreRen.belroLor.Library

Public Class crm_report_list
    Inherits System.Web.UI.Page

    ' *** Variables
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private strSQL As String
    Private strConnect As String = oGlobalSettings.CRMDSN
    Private objSecurityCheck As New SecurityCheck
    Private objUserDetails As New AlreRen.belroLor.Library.UserDetails

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' *** Variables
        Dim blnAccess As Boolean
        Dim intSecurity As Integer

        ' Set Access & Security
        intSecurity = 1
        blnAccess = False

        ' *** Security Check - Need to be logged in and on a company
        objSecurityCheck.ConnectionString = strConnect

        If objSecurityCheck.RunCheck() = False Then
            ' Redirect
            objSecurityCheck = Nothing
            Response.Redirect("../../crm_denied.aspx?errorid=1001")
        Else
            ' *** Get User Details from Session object
            objUserDetails = CType(Session.Item("HD_USER"), AlreRen.belroLor.Library.UserDetails)

            ' *** Check if user has access to Reports
            With objUserDetails
                If .CanRunReports = True Then
                    blnAccess = True
                    intSecurity = 2
                End If
                If .CanRunAdminReports = True Then
                    blnAccess = True
                    intSecurity = 1
                End If

            End With
        End If             ' *** Security check

        ' *** Check for Access
        If blnAccess = False Then
            ' *** Redirect
            objSecurityCheck = Nothing
            Server.Transfer("crm_denied.aspx")
        End If             ' *** Access Check

        ' *** Check if page has been posted back
        If Page.IsPostBack = False Then
            ' *** Get Development and Report modes (if blank then 0)
            Dim intDMode As Integer
            Dim intRMode As Integer

            If IsNumeric(Request.QueryString("dmode")) Then
                intDMode = CType(Request.QueryString("dmode"), Integer)
            Else
                intDMode = 0
            End If

            If IsNumeric(Request.QueryString("rmode")) Then
                intRMode = CType(Request.QueryString("rmode"), Integer)
            Else
                intRMode = 0
            End If

            ' *** Delete a Report?
            If IsNumeric(Request.QueryString("del")) Then
                If CType(Request.QueryString("del"), Integer) = 1 Then
                    ' *** Check if Report ID has also been passed, with the user's own API token (crm_reportsmain hands it on)
                    If IsNumeric(Request.QueryString("reportid")) Then
                        If Request.QueryString("token") <> "" AndAlso Request.QueryString("token") = objSecurityCheck.UserDetails.AuthenticationToken AndAlso objSecurityCheck.IsAdministrator() = True Then
                            Call Delete_Report(CType(Request.QueryString("reportid"), Integer))
                        End If
                    End If
                End If
            End If

            ' *** List all the Reports
            Call Set_Reports(intSecurity, intDMode, intRMode)
        End If             ' *** Page IsPostback

        ' Clean up
        objSecurityCheck = Nothing
    End Sub

    Public Sub Delete_Report(ByVal intReportID As Integer)
        ' ***********************************************************************************
        ' Routine:  Delete_Report
        ' Created:  07/02/07
        ' Modified: -
        ' 
        ' Descripotion: Deletes a report
        ' 
        ' Parameters:   intReportID - Report ID to delete
        ' ***********************************************************************************
        Dim strSQL As String

        ' *** Create SQL Statement
        strSQL = "DELETE " & _
                 "FROM tbl_Reports " & _
                 "WHERE ReportID = " & intReportID.ToString

        ' *** Run Delete Statement
        Dim db As Database = New SqlDatabase(strConnect)
        db.ExecuteNonQuery(CommandType.Text, strSQL)
    End Sub

    Public Sub Set_Reports(ByVal intSecurity As Integer, ByVal intDMode As Integer, ByVal intRMode As Integer)
        ' ***********************************************************************************
        ' Routine:  Set_Reports
        ' Created:  07/02/07
        ' Modified: 07/19/2017 - Add Development Mode
        ' 
        ' Descripotion: Shows all the reports
        ' 
        ' Parameters:   intSecurity - Security level of user
        '               intDMode    - Development Mode
        '               intRMode    - Report Type
        ' ***********************************************************************************
        ' *** Variables
        Dim intAlpha As Integer
        Dim strAlpha As String
        Dim objDataSet As DataSet

        ' *** Get Letter (to use in filtering)
        If IsNumeric(Request.QueryString("alpha")) Then
            intAlpha = CType(Request.QueryString("alpha"), Integer)
            If intAlpha = 27 Then
                strAlpha = ""
            Else
                If intAlpha < 1 Or intAlpha > 26 Then
                    ' Default to "A"
                    intAlpha = 1
                End If

                ' *** Convert number to letter
                strAlpha = CStr(Chr(intAlpha + 64))
            End If
        Else
            ' Default to "A"
            intAlpha = 1
            strAlpha = CStr(Chr(intAlpha + 64))
        End If

        ' *** Retrieve all the reports
        strSQL = "SELECT ReportID, ReportName, Security, LastUpdated " & _
                 "FROM tbl_Reports"

        ' *** Filter on Security
        Select Case intSecurity
            Case 1
                strSQL &= " WHERE Security IN (1,2)"
            Case 2
                strSQL &= " WHERE Security IN (2)"
        End Select

        If strAlpha <> "" Then
            strSQL = strSQL & " AND ReportName Like '" & strAlpha & "%'"
        End If

        ' *** Check development mode
        If intDMode = 1 Then
            strSQL &= " AND Status = 1"
        End If

        ' *** Check report type mode
        If intRMode = 1 Then
            strSQL &= " AND ReportID < 0"
        Else
            strSQL &= " AND ReportID > 0"
        End If

        ' *** Add Sort Order
        strSQL &= " ORDER BY ReportName"

        objDataSet = New DataSet
        Dim db As Database = New SqlDatabase(strConnect)
        objDataSet = db.ExecuteDataSet(CommandType.Text, strSQL)

        ' *** Set the data list
        gvReports.DataSource = objDataSet.Tables(0).DefaultView
        gvReports.DataBind()

        ' *** Clean Up Dataset
        objDataSet.Dispose()
        objDataSet = Nothing
    End Sub

    Public Sub Bound_Report(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvReports.RowDataBound
        ' *************************************************************************
        ' Routine:          Bound_Report
        ' Created:          09/13/2012
        ' Last Modified:    -
        '
        ' NOTES:            This event bounds the controls on the report list
        ' *************************************************************************
        ' *** Constants
        Dim strFormat As String

        ' *** Variables
        Dim objDRV As DataRowView
        Dim objLabel As Label
        Dim intReportID As Integer = 0
        Dim strReportName As String = ""
        Dim strLastUpdated As String

        ' Set Format
        strFormat = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern & " " & _
                    System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.LongTimePattern

        If (objArgs.Row.RowType = System.Web.UI.WebControls.DataControlRowType.DataRow) Or _
           (objArgs.Row.RowType = System.Web.UI.WebControls.DataControlRowType.Separator) Then
            ' *** Get Current Data Item
            objDRV = CType(objArgs.Row.DataItem, System.Data.DataRowView)

            ' *** Get Report ID
            If Not IsDBNull(objDRV("ReportID")) Then intReportID = CType(objDRV("ReportID"), Integer)

            ' *** Get Report Name
            If Not IsDBNull(objDRV("ReportName")) Then
                strReportName = CType(objDRV("ReportName"), String)

                ' *** Replace any invalid characters
                strReportName = Replace(strReportName, "\", "\\")
                strReportName = Replace(strReportName, "'", "\'")
                strReportName = Replace(strReportName, vbCr, "\r")
                strReportName = Replace(strReportName, vbLf, "\n")
                strReportName = Replace(strReportName, ChrW(&H2028), "\u2028")
                strReportName = Replace(strReportName, ChrW(&H2029), "\u2029")
            End If

            ' *** Add JavaScript Attributes for Report Select
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this); cmdSelect('" & intReportID.ToString & "', '" & strReportName & "');"

            ' *** Get Report Type
            objLabel = CType(objArgs.Row.FindControl("lblType"), Label)

            If Not IsDBNull(objDRV("Security")) Then
                Select Case CType(objDRV("Security"), Integer)
                    Case 1
                        objLabel.Text = "Administrator"
                    Case 2
                        objLabel.Text = "User"
                End Select
            End If

            ' *** Get the Last Updated Date and Time
            objLabel = CType(objArgs.Row.FindControl("lastdate"), Label)
            If Not IsDBNull(objDRV("LastUpdated")) Then
                ' *** Format the date/time as a string
                strLastUpdated = Format(CType(objDRV("LastUpdated"), DateTime), strFormat)
                objLabel.Text = strLastUpdated
            End If
        End If                ' *** Row Type check
    End Sub
End Class
