' Renders per-assignee workload grids for a helpdesk queue on a dashboard. On first load Page_Load
' takes the queue from the signed-in user's default queue, and on postback from the posted
' lstQueues value. If the license key check passes, it then calls Record_User_Load for calls, and
' for problems and change requests when license modules 12 and 13 are enabled. Record_User_Load
' runs one stored procedure per record type and binds its first result table to the matching grid.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Configuration
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Partial Class Dashboard_HighChart
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Read when the control instance is created. If the config has no entry with this name, Item
    ''' returns Nothing and this initializer throws.
    ''' </summary>
    Dim strConnect As String = ConfigurationManager.ConnectionStrings.Item("SqlServerConnectionString").ConnectionString

    Public oGlobalSettings As New GlobalSettings()
    ''' <summary>
    ''' Stays 0 when the user has no positive default queue or the posted value is not numeric, and
    ''' 0 is passed to the stored procedure unchanged.
    ''' </summary>
    Public intQueueID As Integer = 0
    Private intUserID As Integer = 0

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim objUserDetails As New AlreRen.belroLor.Library.UserDetails
        Dim objApplicationLicense As AlreRen.belroLor.Library.ApplicationLicense

        ' Session must hold a UserDetails under "HD_USER"; otherwise objUserDetails is Nothing and
        ' the next line throws.
        objUserDetails = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails)
        intUserID = objUserDetails.UserID

        If Not Page.IsPostBack Then

            If objUserDetails.DefaultQueueID > 0 Then
                intQueueID = objUserDetails.DefaultQueueID
            End If

        Else
            ' On postback the raw form field named lstQueues is read directly, so a missing or
            ' non-numeric value falls back to queue 0.
            If IsNumeric(Request.Form("lstQueues")) Then
                intQueueID = CType(Request.Form("lstQueues"), Integer)
            Else
                intQueueID = 0
            End If

        End If

        objUserDetails = Nothing

        objApplicationLicense = New AlreRen.belroLor.Library.ApplicationLicense()
        objApplicationLicense.ConnectionString = strConnect

        ' If the license check fails, no grid is bound, but Page.DataBind below still runs.
        If objApplicationLicense.CheckLicenseKey("") Then

            Record_User_Load(intQueueID, 1)

            ' The problem grid is shown only when module 12 is licensed, and it is loaded only in
            ' that case.
            If objApplicationLicense.CheckModule(12) Then
                Record_User_Load(intQueueID, 4)
                dgProblemLoad.Visible = True
            Else
                dgProblemLoad.Visible = False
            End If

            If objApplicationLicense.CheckModule(13) Then
                Record_User_Load(intQueueID, 8)
                dgChangeRequestLoad.Visible = True
            Else
                dgChangeRequestLoad.Visible = False
            End If

        End If

        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Fetches workload rows for one queue and record type and binds them. Types 1, 4 and 8 each
    ''' map to a grid, a header label and a message div; any other type fetches data but binds
    ''' nothing. It returns True whenever it completes, and database errors propagate to the caller.
    ''' </summary>
    Public Function Record_User_Load(ByVal intQueueID As Integer, ByVal intRecordTypeID As Integer) As Boolean
        Dim strMessage As String = ""
        Dim ds As DataSet

        Dim db As New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = db.GetStoredProcCommand("sp_Chart_GetCurrentAssignee_By_Queue")
        db.AddInParameter(dbCommand, "QueueID", SqlDbType.Int, intQueueID)
        db.AddInParameter(dbCommand, "RecordTypeID", SqlDbType.Int, intRecordTypeID)

        ds = New DataSet()

        ds = db.ExecuteDataSet(dbCommand)


        Select Case intRecordTypeID
            Case 1 'Calls HD_RECORDTYPE_CALL
                dgCallLoad.DataSource = ds.Tables(0).DefaultView
                ' Column 1's header is built from a configurable label, for example "Number of
                ' Current " + SysLabel1 + " Load".
                dgCallLoad.Columns(1).HeaderText = "Number of Current " & CType(oGlobalSettings.SysLabels("SysLabel1"), String) & " Load"
                dgCallLoad.DataBind()
                ' An empty result still binds the grid (with no rows) and also shows the "No
                ' records to display" message.
                If ds.Tables(0).Rows.Count = 0 Then
                    divCallMsg.InnerText = "No records to display"
                    divCallMsg.Visible = True
                Else
                    divCallMsg.Visible = False
                End If
            Case 4 'Problems HD_RECORDTYPE_PROBLEM
                dgProblemLoad.DataSource = ds.Tables(0).DefaultView
                dgProblemLoad.Columns(1).HeaderText = "Number of Current " & CType(oGlobalSettings.SysLabels("SysLabel33"), String) & " Load"
                dgProblemLoad.DataBind()
                If ds.Tables(0).Rows.Count = 0 Then
                    divProblemMsg.InnerText = "No records to display"
                    divProblemMsg.Visible = True
                Else
                    divProblemMsg.Visible = False
                End If
            Case 8 'Change Requests HD_RECORDTYPE_CHANGEREQUEST
                dgChangeRequestLoad.DataSource = ds.Tables(0).DefaultView
                dgChangeRequestLoad.Columns(1).HeaderText = "Number of Current " & CType(oGlobalSettings.SysLabels("SysLabel41"), String) & " Load"
                dgChangeRequestLoad.DataBind()
                If ds.Tables(0).Rows.Count = 0 Then
                    divChangeRequestMsg.InnerText = "No records to display"
                    divChangeRequestMsg.Visible = True
                Else
                    divChangeRequestMsg.Visible = False
                End If
        End Select

        ds.Dispose()
        ds = Nothing
        db = Nothing

        Return True

    End Function

End Class
