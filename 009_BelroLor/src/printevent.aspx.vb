''' <summary>
''' Shows one event, chosen by the eventid query string, for printing, but only to a logged-in user
''' who belongs to at least one queue the event is published to. On the first request, Page_Load
''' loads the event and formats its four dates for the configured region into fields exposed by the
''' date properties. It then compares the user's queues from Get_UserQueues with the event's queues
''' from Get_EventQueues. Any failed step ends in Deny, which hands the request to the denied page,
''' while postbacks skip all of this and only data-bind.
''' </summary>
Public Class printevent
    Inherits System.Web.UI.Page

    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    Dim strCorporateLogo1 As String = ""


    ''' <summary>
    ''' These formatted dates are set only on a first request whose event loads, and they are not
    ''' kept across requests, so otherwise they stay Nothing.
    ''' </summary>
    Dim strDateEntered As String
    Dim strLastUpdated As String
    Dim strStartDate As String
    Dim strEndDate As String
    Dim oSecurityCheck As New SecurityCheck
    Public oDateFormat As DateFormatTools
    Public oEventDetails As New AlreRen.belroLor.Library.EventDetails
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intEventID As Integer = 0
        Dim blnPublishingAccess As Boolean = False
        intRegion = oGlobalSettings.Region
        strCorporateLogo1 = oGlobalSettings.CorporateLogo1
        oEventDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Built from strConnect, while the event and security objects use the global settings'
        ' connection string.
        oDateFormat = New DateFormatTools(strConnect)

        If (Not (Page.IsPostBack)) Then

            If IsNumeric(Request.QueryString("eventid")) = True Then
                ' IsNumeric also accepts decimals, and the conversion rounds to even, so "2.5"
                ' gives 2 and "3.5" gives 4. A value beyond the Integer range leaves it at zero.
                Try
                    intEventID = CType(Request.QueryString("eventid"),Int32)
                Catch ex As OverflowException
                End Try
            End If
            ' A missing, non-numeric or out-of-range eventid leaves zero, so no event is loaded
            ' and no access check runs before binding.
            If intEventID <> 0 Then
                oEventDetails.EventID = intEventID
                If oEventDetails.GetEvent = True Then
                    oDateFormat.Region = intRegion
                    strDateEntered = oDateFormat.DisplayFormat(oEventDetails.DateEntered,True)

                    strLastUpdated = oDateFormat.DisplayFormat(oEventDetails.LastUpdated, True)

                    strStartDate = oDateFormat.DisplayFormat(oEventDetails.EventStartDate,True)
                    strEndDate = oDateFormat.DisplayFormat(oEventDetails.EventEndDate,True)

                    If oSecurityCheck.RunCheck = True Then
                        Dim dsQueues As New DataSet
                        Dim dsEventQueues As New DataSet
                        Dim ix As Integer
                        Dim jx As Integer
                        Dim intEQID As Integer
                        Dim intQID As Integer
                        dsQueues = Get_UserQueues(oSecurityCheck.UserID)
                        dsEventQueues = Get_EventQueues(intEventID)
                        ' Looks for any queue that appears in both lists; for example, event
                        ' queues 2 and 5 against user queues 1 and 5 find no match for 2, then
                        ' match 5 at the user's second row.
                        For ix = 0 To dsEventQueues.Tables(0).Rows.Count - 1
                            If IsDBNull(dsEventQueues.Tables(0).Rows(ix).Item("QueueID")) = False Then
                                intEQID = dsEventQueues.Tables(0).Rows(ix).Item("QueueID")
                                For jx = 0 To dsQueues.Tables(0).Rows.Count - 1
                                    If IsDBNull(dsQueues.Tables(0).Rows(jx).Item("QueueID")) = False Then
                                        intQID = dsQueues.Tables(0).Rows(jx).Item("QueueID")
                                        If intEQID = intQID Then
                                            blnPublishingAccess = True
                                            ' Leaves only the inner loop; the check below then
                                            ' leaves the outer one.
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                            If blnPublishingAccess = True Then
                                Exit For
                            End If
                        Next
                    Else
                        Deny()
                    End If
                    ' Also reached after the Else branch, but Deny's transfer ends the page first,
                    ' so in practice this catches a logged-in user who shares no queue, including
                    ' one whose queue query failed.
                    If blnPublishingAccess = False Then
                        Deny()
                    End If
                Else
                    Deny()
                End If
            End If
        End If
        Page.DataBind()
    End Sub

    Sub Deny()
        ' Server.Transfer ends the current page's execution, so nothing after a Deny call runs,
        ' including Page.DataBind.
        Server.Transfer("../../denied.aspx")
    End Sub

    ''' <summary>
    ''' Query errors are swallowed, and the caller then gets a DataSet with one empty table.
    ''' </summary>
    Function Get_UserQueues(ByVal intHDUserID As Integer) As DataSet
        Dim dsQueues As New DataSet
        Dim strSQL As String = "SELECT QueueID FROM tbl_QueueUsers" & _
                                " WHERE UserID = " & intHDUserID.ToString & " ORDER BY QueueID"
        Try
            Dim data As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            dsQueues = data.ExecuteDataSet(CommandType.Text, strSQL)
        Catch
            ' The added table has no columns, but with no rows the caller's loops never read
            ' QueueID, and the result reads as no queues.
            dsQueues.Tables.Add()
        End Try
        Return dsQueues
    End Function

    Function Get_EventQueues(ByVal intEventID As Integer) As DataSet
        Dim dsQueues As New DataSet
        Dim strSQL As String = "SELECT QueueID FROM tbl_EventQueuePublishing" & _
                                " WHERE EventID = " & intEventID.ToString & " ORDER BY QueueID"
        Try
            Dim data As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
            dsQueues = data.ExecuteDataSet(CommandType.Text, strSQL)
        Catch
            ' Same fallback as for user queues: an event with no readable queues grants no access.
            dsQueues.Tables.Add()
        End Try
        Return dsQueues
    End Function

    ''' <summary>
    ''' Exposes a region-formatted date string for data binding; setting it only changes what the
    ''' current request renders.
    ''' </summary>
    Public Property DateEntered() As String
        Get
            Return strDateEntered
        End Get
        Set
            strDateEntered = Value
        End Set
    End Property

    Public Property LastUpdated() As String
        Get
            Return strLastUpdated
        End Get
        Set
            strLastUpdated = Value
        End Set
    End Property

    Public Property StartDate() As String
        Get
            Return strStartDate
        End Get
        Set
            strStartDate = Value
        End Set
    End Property

    Public Property EndDate() As String
        Get
            Return strEndDate
        End Get
        Set
            strEndDate = Value
        End Set
    End Property


End Class
