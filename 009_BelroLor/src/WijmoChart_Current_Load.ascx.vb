' Shows how many records are currently assigned to each user in a queue, in one grid per record
' type. Page_Load reads the signed-in user from session and picks the queue: the user's default
' queue on first load, or the posted lstQueues value on postback. If the licence key passes, it
' calls Record_User_Load for type 1, and for types 4 and 8 only when their modules pass. Each call
' runs the same stored procedure and fills the matching grid and its message div.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Math
Imports System.Net.Mail
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports MailBee
Imports MailBee.Mime
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Class WijmoChart_Current_Load
    Inherits System.Web.UI.UserControl
    Dim strConnect As String = ConfigurationManager.ConnectionStrings("SqlServerConnectionString").ConnectionString
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Filled by Page_Load before any query runs; stays 0 when no default queue exists or the
    ''' posted value is not numeric.
    ''' </summary>
    Public intQueueID As Integer = 0
    Dim intUserID As Integer = 0

    'We show current load for Incident, Problem ,Change Request based on modules.
    'If Call module is purchased then user can see Incident current load
    'If Problem module is purchased then user can see Problem current load
    'If Change Request module is purchased then user can see Change request currrent load

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim oUserDetails As New AlreRen.belroLor.Library.UserDetails

        ' Expects a UserDetails object under HD_USER; if the session lacks it, reading UserID on
        ' the next line throws.
        oUserDetails = Session("HD_USER")
        intUserID = oUserDetails.UserID

        If Not Page.IsPostBack Then
            'if a default queue is set for the user, then show it
            If oUserDetails.DefaultQueueID > 0 Then
                intQueueID = oUserDetails.DefaultQueueID
            End If
        Else
            ' On postback the queue comes from the posted list, so "7" gives 7 while an empty or
            ' non-numeric value falls back to 0.
            If IsNumeric(Request.Form("lstQueues")) Then
                intQueueID = CInt(Request.Form("lstQueues"))
            Else
                intQueueID = 0
            End If
        End If
        oUserDetails = Nothing

        Dim oLicense As New AlreRen.belroLor.Library.ApplicationLicense
        oLicense.ConnectionString = strConnect
        ' When the licence check fails, no grid is bound and only Page.DataBind runs.
        If oLicense.CheckLicenseKey("") Then


            ' The type 1 grid is loaded whenever the licence passes, while the other two grids are
            ' also hidden when their module checks fail.
            Record_User_Load(intQueueID, 1)
            If oLicense.CheckModule(12) Then
                Record_User_Load(intQueueID, 4)
                dgProblemLoad.Visible = True
            Else
                dgProblemLoad.Visible = False
            End If

            If oLicense.CheckModule(13) Then
                Record_User_Load(intQueueID, 8)
                dgChangeRequestLoad.Visible = True
            Else
                dgChangeRequestLoad.Visible = False
            End If
        End If

        Page.DataBind()
    End Sub

    'This function would retrieve the current load i.e the number of records assigned to a particular user
    'It passes thruugh a QueueID and RecordTypeID

    Function Record_User_Load(ByVal intQueueID As Integer, ByVal intRecordTypeID As Integer) As Boolean
        Dim sqlDatabase_Main As New Sql.SqlDatabase(strConnect)
        Dim dbCommand_Main As Common.DbCommand = sqlDatabase_Main.GetStoredProcCommand("sp_Chart_GetCurrentAssignee_By_Queue")

        sqlDatabase_Main.AddInParameter(dbCommand_Main, "QueueID", SqlDbType.Int, intQueueID)
        sqlDatabase_Main.AddInParameter(dbCommand_Main, "RecordTypeID", SqlDbType.Int, intRecordTypeID)

        Dim objData As New DataSet
        objData = sqlDatabase_Main.ExecuteDataSet(dbCommand_Main)

        ' The record type selects the grid, label and message div; any other value runs the query
        ' but binds nothing.
        Select Case intRecordTypeID
            Case 1
                With dgCallLoad
                    .DataSource = objData.Tables(0).DefaultView

                    ' The header uses the configured label, so if SysLabel1 were "Incident" it
                    ' would read "Number of Current Incident Load".
                    .Columns(1).HeaderText = "Number of Current " & CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Load"
                    .DataBind()
                    ' An empty first table still binds the grid, but the text message is shown in
                    ' place of rows.
                    If objData.Tables(0).Rows.Count = 0 Then
                        divCallMsg.InnerText = "No records to display"
                        divCallMsg.Visible = True
                    Else
                        divCallMsg.Visible = False
                    End If
                End With
            Case 4
                With dgProblemLoad
                    .DataSource = objData.Tables(0).DefaultView

                    .Columns(1).HeaderText = "Number of Current " & CStr(oGlobalSettings.SysLabels("SysLabel33")) & " Load"
                    .DataBind()
                    If objData.Tables(0).Rows.Count = 0 Then
                        divProblemMsg.InnerText = "No records to display"
                        divProblemMsg.Visible = True
                    Else
                        divProblemMsg.Visible = False
                    End If
                End With
            Case 8
                With dgChangeRequestLoad
                    .DataSource = objData.Tables(0).DefaultView

                    .Columns(1).HeaderText = "Number of Current " & CStr(oGlobalSettings.SysLabels("SysLabel41")) & " Load"
                    .DataBind()
                    If objData.Tables(0).Rows.Count = 0 Then
                        divChangeRequestMsg.InnerText = "No records to display"
                        divChangeRequestMsg.Visible = True
                    Else
                        divChangeRequestMsg.Visible = False
                    End If
                End With
        End Select

        objData.Dispose()
        objData = Nothing

        ' Always returns True, and Page_Load ignores the result.
        Return True

    End Function

End Class
