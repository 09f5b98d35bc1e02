' Handles each load of the queue management page in two phases, which pass the queue id between
' them through the hidden txtQueueID field. On the first request it reads the id and clone flag
' from the query string, fills the option lists and loads either the queue or defaults. It enables
' OK only for administrators. On postback it saves the queue, its templates and its watchers, then
' closes the window, unless the new-queue check stops it.
#Region "Imports"
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.Common
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime
Imports AlreRen.DotNet4
Imports AlreRen.belroLor
Imports AlreRen.belroLor.Library
Imports ixvadorControls
#End Region

Partial Public Class manage_queue
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim lngQueueID As Integer = 0
        Dim intTimeInc As Integer = 0
        Dim strUnits As String = String.Empty

        ' Set before both branches, so the alert time options and the unit labels use the current
        ' setting.
        intAlertUnits = oGlobalSettings.AlertUnits

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        If Not Page.IsPostBack Then

            ' A missing or non-numeric queueid is treated as a new queue with id 0.
            If IsNumeric(Request.QueryString("queueid")) Then
                lngQueueID = CInt(Request.QueryString("queueid"))
            Else
                lngQueueID = 0
            End If

            If IsNumeric(Request.QueryString("clone")) Then
                If CInt(Request.QueryString("clone")) = 1 Then
                    blnCloneQueue = True
                End If
            End If

            'we must databind, otherwise sub controls will not render in repeaters
            Page.DataBind()

            'add options for priority
            Set_PriorityStart()

            'add options for timeshift
            Set_TimeShift()

            Set_Timezone()

            'add options for alert times
            Set_AlertTimes(intAlertUnits)

            'add options for email alert times
            Set_EmailAlertTimes()

            Set_WorkingHours()

            ' The template and watcher loaders run for every id, including 0 for a new queue.
            Set_UpdateTemplate_List(TASKWATCHERTEMPLATES.CREATE_TASK, 1)
            Set_UpdateTemplate_List(TASKWATCHERTEMPLATES.COMPLETE_TASK, 1)
            Set_UpdateTemplate_List(TASKWATCHERTEMPLATES.LATE_TASK, 1)
            Set_UpdateTemplate_List(TASKWATCHERTEMPLATES.EDIT_IN_PROGRESS_TASK, 1)

            Get_WatcherTemplates(lngQueueID)
            Get_TaskWatchers(lngQueueID)

            If lngQueueID > 0 Then
                ' If the queue cannot be loaded, the id falls back to 0, so the postback handles
                ' the page as a new queue.
                If Not Get_QueueDetails(lngQueueID) Then
                    lngQueueID = 0
                End If
            Else
                lngQueueID = 0

                ' For a new queue the time shift defaults to the item whose value is "0". If there
                ' is no such item, FindByValue gives Nothing, IndexOf gives -1 and the selection
                ' is left unchanged.
                intTimeInc = Me.lstTimeShift.Items.IndexOf(Me.lstTimeShift.Items.FindByValue("0"))

                If intTimeInc <> -1 Then
                    Me.lstTimeShift.SelectedIndex = intTimeInc
                End If

                lstTimezone.SelectedIndex = 0

            End If

            txtQueueID.Value = lngQueueID.ToString

            ' OK starts disabled and is enabled only when the security check runs and reports an
            ' administrator.
            btnOK.Disabled = True
            If oSecurityCheck.RunCheck Then
                If oSecurityCheck.IsAdministrator Then
                    btnOK.Disabled = False
                End If
            End If

            strUnits = ""
            ' With 0 the labels show "(mins)" and with 1 they show "(%)". Any other value leaves
            ' all ten labels blank.
            Select Case intAlertUnits
                Case 0 'min
                    strUnits = "(mins)"
                Case 1 '%
                    strUnits = "(%)"
            End Select

            Me.lblUnit1.Text = strUnits
            Me.lblUnit2.Text = strUnits
            Me.lblUnit3.Text = strUnits
            Me.lblUnit4.Text = strUnits
            Me.lblUnit5.Text = strUnits
            Me.lblUnit6.Text = strUnits
            Me.lblUnit7.Text = strUnits
            Me.lblUnit8.Text = strUnits
            Me.lblUnit9.Text = strUnits
            Me.lblUnit10.Text = strUnits

            Me.Title = "Manage " & CStr(oGlobalSettings.SysLabels("SysLabel8"))

        Else

            Dim blnCheckForNewQueue As Boolean = False
            Dim intChecking As Integer = 0
            Dim oDebug As ClientUtils

            If IsNumeric(txtQueueID.Value) Then
                lngQueueID = CInt(txtQueueID.Value)
            Else
                lngQueueID = 0
            End If

            ' Only a new queue (id 0) goes through the license check. When the check returns True,
            ' nothing is saved and errorcode is set to "1".
            If lngQueueID = 0 Then
                If CheckNumQueuesForLicense() Then
                    blnCheckForNewQueue = True
                    intChecking = 1
                End If
            End If

            If Not blnCheckForNewQueue Then

                ' Queue details are saved first, then the watcher templates and task watchers with
                ' the same id, and then the window is closed.
                Set_QueueDetails()
                Set_WatcherTemplates(lngQueueID)
                Set_TaskWatcherTemplates(lngQueueID)

                oDebug = New ClientUtils
                oDebug.CloseThisWindow((Me))

            Else

                errorcode.Value = intChecking.ToString

            End If

        End If

        ' This runs on every load, so the SMTP password change flag is reset to "0" whichever
        ' branch ran.
        hdnSMTPPWDChange.Value = "0"

    End Sub

End Class
