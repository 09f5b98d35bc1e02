' Serves a dashboard page for calls, problems, change requests and tasks: after a login check it
' shows one of three summary panels (personal, global or per-queue) and exposes counts and status
' titles as public properties for the page to display. Page_Load drives the request: it checks the
' session, fixes the user ID and email, picks the page mode, toggles the panels, then calls
' Get_StatusLabels and Page.DataBind in that order. On the first request the mode comes from the
' query string; on a postback it comes from the hdnPageMode hidden field that the previous request
' wrote. Set_Queues fills the queue list on the first request only. Get_RecordCount asks a stored
' procedure for one count, chosen by record type, queue and mode. The shared state is intUserID
' and strUserEmail: Page_Load sets them, Set_Queues reads intUserID and Get_RecordCount reads
' strUserEmail, so both methods depend on Page_Load having run first.
Imports AlreRen.belroLor.Data_Access_Component
Imports AlreRen.belroLor.DataAccess

Imports AlreRen.belroLor.Library
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Security.Cryptography



Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Management
Public Class Dashboard
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Read once per page instance when the page object is built. The user details load,
    ''' Get_RecordCount, Set_Queues and Get_StatusLabels all connect with it, while oSecurityCheck
    ''' and oUtils1 are given oGlobalSettings.ConnectionString instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    ''' <summary>
    ''' Copied from oGlobalSettings.Region at the start of Page_Load.
    ''' </summary>
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' Receives its connection string at the start of Page_Load, before any other use on this page.
    ''' </summary>
    Public oUtils1 As New utils1
    ''' <summary>
    ''' RunCheck decides whether the request may continue, and its UserID becomes the page's user ID
    ''' when the check passes.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck

    '..Page Parameters
    Dim strPageHeading As String
    ''' <summary>
    ''' Read by Set_Queues to build its queue query. Get_RecordCount takes its own intUserID
    ''' parameter, which hides this field inside that function.
    ''' </summary>
    Dim intUserID As Integer

    ''' <summary>
    ''' Get_RecordCount reads this field for the task count when it is passed a user ID of -1.
    ''' Page_Load fills it through the UserEmail property, because its own local of the same name
    ''' hides the field.
    ''' </summary>
    Dim strUserEmail As String
    ''' <summary>
    ''' Set only on the first request. A new page object is built for every request, so on a
    ''' postback this stays Nothing.
    ''' </summary>
    Dim strUserSecurityToken As String

    '..My Summary Counts
    Dim intMyCurrentCalls As Integer
    Dim intMyNewCalls As Integer
    Dim intMyOverdueCalls As Integer
    Dim intMyCallsDueToday As Integer
    Dim intMyPendingCalls As Integer
    Dim intMyStalledCalls As Integer
    Dim intMyUnreadCallEmailUpdates As Integer

    ''' <summary>
    ''' The counts come in groups of seven per record type and scope. Tasks use Rejected and
    ''' Superseded in place of Pending and Stalled, and there is no global task group.
    ''' </summary>
    Dim intMyCurrentProblems As Integer
    Dim intMyNewProblems As Integer
    Dim intMyOverdueProblems As Integer
    Dim intMyProblemsDueToday As Integer
    Dim intMyPendingProblems As Integer
    Dim intMyStalledProblems As Integer
    Dim intMyUnreadProblemEmailUpdates As Integer

    Dim intMyCurrentChangeRequests As Integer
    Dim intMyNewChangeRequests As Integer
    Dim intMyOverdueChangeRequests As Integer
    Dim intMyChangeRequestsDueToday As Integer
    Dim intMyPendingChangeRequests As Integer
    Dim intMyStalledChangeRequests As Integer
    Dim intMyUnreadChangeRequestEmailUpdates As Integer

    Dim intMyCurrentTasks As Integer
    Dim intMyNewTasks As Integer
    Dim intMyOverdueTasks As Integer
    Dim intMyTasksDueToday As Integer
    Dim intMyRejectedTasks As Integer
    Dim intMySupersededTasks As Integer
    Dim intMyUnreadTaskEmailUpdates As Integer

    '..Global Summary Counts
    Dim intGlobalCurrentCalls As Integer
    Dim intGlobalNewCalls As Integer
    Dim intGlobalOverdueCalls As Integer
    Dim intGlobalCallsDueToday As Integer
    Dim intGlobalPendingCalls As Integer
    Dim intGlobalStalledCalls As Integer
    Dim intGlobalUnreadCallEmailUpdates As Integer

    ''' <summary>
    ''' Only the property setters below write these count fields. The methods in this class leave
    ''' them at the Integer default of 0.
    ''' </summary>
    Dim intGlobalCurrentProblems As Integer
    Dim intGlobalNewProblems As Integer
    Dim intGlobalOverdueProblems As Integer
    Dim intGlobalProblemsDueToday As Integer
    Dim intGlobalPendingProblems As Integer
    Dim intGlobalStalledProblems As Integer
    Dim intGlobalUnreadProblemEmailUpdates As Integer

    Dim intGlobalCurrentChangeRequests As Integer
    Dim intGlobalNewChangeRequests As Integer
    Dim intGlobalOverdueChangeRequests As Integer
    Dim intGlobalChangeRequestsDueToday As Integer
    Dim intGlobalPendingChangeRequests As Integer
    Dim intGlobalStalledChangeRequests As Integer
    Dim intGlobalUnreadChangeRequestEmailUpdates As Integer

    '..My Queues Summary Counts
    Dim intMyQueuesCurrentCalls As Integer
    Dim intMyQueuesNewCalls As Integer
    Dim intMyQueuesOverdueCalls As Integer
    Dim intMyQueuesCallsDueToday As Integer
    Dim intMyQueuesPendingCalls As Integer
    Dim intMyQueuesStalledCalls As Integer
    Dim intMyQueuesUnreadCallEmailUpdates As Integer

    Dim intMyQueuesCurrentProblems As Integer
    Dim intMyQueuesNewProblems As Integer
    Dim intMyQueuesOverdueProblems As Integer
    Dim intMyQueuesProblemsDueToday As Integer
    Dim intMyQueuesPendingProblems As Integer
    Dim intMyQueuesStalledProblems As Integer
    Dim intMyQueuesUnreadProblemEmailUpdates As Integer

    Dim intMyQueuesCurrentChangeRequests As Integer
    Dim intMyQueuesNewChangeRequests As Integer
    Dim intMyQueuesOverdueChangeRequests As Integer
    Dim intMyQueuesChangeRequestsDueToday As Integer
    Dim intMyQueuesPendingChangeRequests As Integer
    Dim intMyQueuesStalledChangeRequests As Integer
    Dim intMyQueuesUnreadChangeRequestEmailUpdates As Integer

    Dim intMyQueuesCurrentTasks As Integer
    Dim intMyQueuesNewTasks As Integer
    Dim intMyQueuesOverdueTasks As Integer
    Dim intMyQueuesTasksDueToday As Integer
    Dim intMyQueuesRejectedTasks As Integer
    Dim intMyQueuesSupersededTasks As Integer
    Dim intMyQueuesUnreadTaskEmailUpdates As Integer

    ''' <summary>
    ''' Filled by Get_StatusLabels from the status tables. Pending titles come from status ID 4 and
    ''' stalled titles from status ID 5, for calls (record type 1), problems (4) and change requests
    ''' (8).
    ''' </summary>
    Dim strCallPendingLabel As String
    Dim strCallStalledLabel As String
    Dim strProblemPendingLabel As String
    Dim strProblemStalledLabel As String
    Dim strChangeRequestPendingLabel As String
    Dim strChangeRequestStalledLabel As String


#Region "  Page Parameters "

    ''' <summary>
    ''' Page_Load sets this from the chosen page mode: "My Summary", "Global Summary", a system
    ''' label followed by " Summary", or an empty string for an unknown mode.
    ''' </summary>
    Public Property PageHeading() As String
        Get
            Return strPageHeading
        End Get
        Set(ByVal Value As String)
            strPageHeading = Value
        End Set
    End Property

    ''' <summary>
    ''' Page_Load first writes the backing field directly from the security check. On the first
    ''' request it then overwrites it through this setter with the session user's ID, before
    ''' Set_Queues reads it.
    ''' </summary>
    Public Property UserID() As Integer
        Get
            Return intUserID
        End Get
        Set(ByVal Value As Integer)
            intUserID = Value
        End Set
    End Property


    ''' <summary>
    ''' Setting this is how Page_Load stores the session user's email in the field that
    ''' Get_RecordCount reads.
    ''' </summary>
    Public Property UserEmail() As String
        Get
            Return strUserEmail
        End Get
        Set(ByVal Value As String)
            strUserEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the session user's AuthenticationToken, but only for the first request.
    ''' </summary>
    Public Property UserSecurityToken() As String
        Get
            Return strUserSecurityToken
        End Get
        Set(ByVal Value As String)
            strUserSecurityToken = Value
        End Set
    End Property
#End Region

#Region "   My Summary Counts   "

#Region "   Tasks   "
    ''' <summary>
    ''' Task counts for the current user. No task counts are kept at the global scope.
    ''' </summary>
    Public Property MyCurrentTasks() As Integer
        Get
            Return intMyCurrentTasks
        End Get
        Set(ByVal Value As Integer)
            intMyCurrentTasks = Value
        End Set
    End Property

    Public Property MyNewTasks() As Integer
        Get
            Return intMyNewTasks
        End Get
        Set(ByVal Value As Integer)
            intMyNewTasks = Value
        End Set
    End Property


    Public Property MyOverdueTasks() As Integer
        Get
            Return intMyOverdueTasks
        End Get
        Set(ByVal Value As Integer)
            intMyOverdueTasks = Value
        End Set
    End Property


    Public Property MyTasksDueToday() As Integer
        Get
            Return intMyTasksDueToday
        End Get
        Set(ByVal Value As Integer)
            intMyTasksDueToday = Value
        End Set
    End Property

    Public Property MyRejectedTasks() As Integer
        Get
            Return intMyRejectedTasks
        End Get
        Set(ByVal Value As Integer)
            intMyRejectedTasks = Value
        End Set
    End Property

    Public Property MySupersededTasks() As Integer
        Get
            Return intMySupersededTasks
        End Get
        Set(ByVal Value As Integer)
            intMySupersededTasks = Value
        End Set
    End Property

    Public Property MyUnreadTaskEmailUpdates() As Integer
        Get
            Return intMyUnreadTaskEmailUpdates
        End Get
        Set(ByVal Value As Integer)
            intMyUnreadTaskEmailUpdates = Value
        End Set
    End Property
#End Region

#End Region

#Region "  My Queues Summary Counts   "

    ''' <summary>
    ''' Task counts across the queues the user belongs to, kept separately from the user's own task
    ''' counts above.
    ''' </summary>
    Public Property MyQueuesNewTasks() As Integer
        Get
            Return intMyQueuesNewTasks
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesNewTasks = Value
        End Set
    End Property

    Public Property MyQueuesCurrentTasks() As Integer
        Get
            Return intMyQueuesCurrentTasks
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesCurrentTasks = Value
        End Set
    End Property

    Public Property MyQueuesOverdueTasks() As Integer
        Get
            Return intMyQueuesOverdueTasks
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesOverdueTasks = Value
        End Set
    End Property

    Public Property MyQueuesTasksDueToday() As Integer
        Get
            Return intMyQueuesTasksDueToday
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesTasksDueToday = Value
        End Set
    End Property

    Public Property MyQueuesRejectedTasks() As Integer
        Get
            Return intMyQueuesRejectedTasks
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesRejectedTasks = Value
        End Set
    End Property

    Public Property MyQueuesSupersededTasks() As Integer
        Get
            Return intMyQueuesSupersededTasks
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesSupersededTasks = Value
        End Set
    End Property

    Public Property MyQueuesUnreadTaskEmailUpdates() As Integer
        Get
            Return intMyQueuesUnreadTaskEmailUpdates
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesUnreadTaskEmailUpdates = Value
        End Set
    End Property

#End Region


#Region "       Labels      "
    ''' <summary>
    ''' Title of call status 4. It keeps Nothing if the status query returns no such row.
    ''' </summary>
    Public Property CallPendingLabel() As String
        Get
            Return strCallPendingLabel
        End Get
        Set(ByVal Value As String)
            strCallPendingLabel = Value
        End Set
    End Property

    ''' <summary>
    ''' Title of call status 5. It keeps Nothing if the status query returns no such row.
    ''' </summary>
    Public Property CallStalledLabel() As String
        Get
            Return strCallStalledLabel
        End Get
        Set(ByVal Value As String)
            strCallStalledLabel = Value
        End Set
    End Property
#End Region

#Region "   My Calls    "
    ''' <summary>
    ''' Call counts for the current user. Pending and Stalled match the status IDs whose titles are
    ''' held in the call labels above.
    ''' </summary>
    Public Property MyCurrentCalls() As Integer
        Get
            Return intMyCurrentCalls
        End Get
        Set(ByVal Value As Integer)
            intMyCurrentCalls = Value
        End Set
    End Property

    Public Property MyNewCalls() As Integer
        Get
            Return intMyNewCalls
        End Get
        Set(ByVal Value As Integer)
            intMyNewCalls = Value
        End Set
    End Property

    Public Property MyOverdueCalls() As Integer
        Get
            Return intMyOverdueCalls
        End Get
        Set(ByVal Value As Integer)
            intMyOverdueCalls = Value
        End Set
    End Property

    Public Property MyCallsDueToday() As Integer
        Get
            Return intMyCallsDueToday
        End Get
        Set(ByVal Value As Integer)
            intMyCallsDueToday = Value
        End Set
    End Property

    Public Property MyPendingCalls() As Integer
        Get
            Return intMyPendingCalls
        End Get
        Set(ByVal Value As Integer)
            intMyPendingCalls = Value
        End Set
    End Property

    Public Property MyStalledCalls() As Integer
        Get
            Return intMyStalledCalls
        End Get
        Set(ByVal Value As Integer)
            intMyStalledCalls = Value
        End Set
    End Property

    Public Property MyUnreadCallEmailUpdates() As Integer
        Get
            Return intMyUnreadCallEmailUpdates
        End Get
        Set(ByVal Value As Integer)
            intMyUnreadCallEmailUpdates = Value
        End Set
    End Property
#End Region

#Region "   Call    "
    ''' <summary>
    ''' Call counts at the global scope. They are shown in the panel that Page_Load makes visible
    ''' for page mode 2.
    ''' </summary>
    Public Property GlobalCurrentCalls() As Integer
        Get
            Return intGlobalCurrentCalls
        End Get
        Set(ByVal Value As Integer)
            intGlobalCurrentCalls = Value
        End Set
    End Property

    Public Property GlobalNewCalls() As Integer
        Get
            Return intGlobalNewCalls
        End Get
        Set(ByVal Value As Integer)
            intGlobalNewCalls = Value
        End Set
    End Property


    Public Property GlobalOverdueCalls() As Integer
        Get
            Return intGlobalOverdueCalls
        End Get
        Set(ByVal Value As Integer)
            intGlobalOverdueCalls = Value
        End Set
    End Property


    Public Property GlobalCallsDueToday() As Integer
        Get
            Return intGlobalCallsDueToday
        End Get
        Set(ByVal Value As Integer)
            intGlobalCallsDueToday = Value
        End Set
    End Property

    Public Property GlobalPendingCalls() As Integer
        Get
            Return intGlobalPendingCalls
        End Get
        Set(ByVal Value As Integer)
            intGlobalPendingCalls = Value
        End Set
    End Property

    Public Property GlobalStalledCalls() As Integer
        Get
            Return intGlobalStalledCalls
        End Get
        Set(ByVal Value As Integer)
            intGlobalStalledCalls = Value
        End Set
    End Property

    Public Property GlobalUnreadCallEmailUpdates() As Integer
        Get
            Return intGlobalUnreadCallEmailUpdates
        End Get
        Set(ByVal Value As Integer)
            intGlobalUnreadCallEmailUpdates = Value
        End Set
    End Property


#End Region


#Region "  My Queues Summary Counts   "

#Region "       Calls       "
    ''' <summary>
    ''' Call counts across the user's queues, for the panel that Page_Load shows in page mode 3.
    ''' </summary>
    Public Property MyQueuesCurrentCalls() As Integer
        Get
            Return intMyQueuesCurrentCalls
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesCurrentCalls = Value
        End Set
    End Property


    Public Property MyQueuesNewCalls() As Integer
        Get
            Return intMyQueuesNewCalls
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesNewCalls = Value
        End Set
    End Property


    Public Property MyQueuesOverdueCalls() As Integer
        Get
            Return intMyQueuesOverdueCalls
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesOverdueCalls = Value
        End Set
    End Property


    Public Property MyQueuesCallsDueToday() As Integer
        Get
            Return intMyQueuesCallsDueToday
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesCallsDueToday = Value
        End Set
    End Property

    Public Property MyQueuesPendingCalls() As Integer
        Get
            Return intMyQueuesPendingCalls
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesPendingCalls = Value
        End Set
    End Property

    Public Property MyQueuesStalledCalls() As Integer
        Get
            Return intMyQueuesStalledCalls
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesStalledCalls = Value
        End Set
    End Property

    Public Property MyQueuesUnreadCallEmailUpdates() As Integer
        Get
            Return intMyQueuesUnreadCallEmailUpdates
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesUnreadCallEmailUpdates = Value
        End Set
    End Property

#End Region

#End Region

#Region " My Summary Counts "

#Region "       Labels      "

    ''' <summary>
    ''' Title of problem status 4, filled from the rows tagged with record type 4.
    ''' </summary>
    Public Property ProblemPendingLabel() As String
        Get
            Return strProblemPendingLabel
        End Get
        Set(ByVal Value As String)
            strProblemPendingLabel = Value
        End Set
    End Property

    ''' <summary>
    ''' Title of problem status 5, filled from the rows tagged with record type 4.
    ''' </summary>
    Public Property ProblemStalledLabel() As String
        Get
            Return strProblemStalledLabel
        End Get
        Set(ByVal Value As String)
            strProblemStalledLabel = Value
        End Set
    End Property

#End Region


#Region "       Problems        "

#Region "   Problem     "
    ''' <summary>
    ''' Problem counts for the current user, laid out like the call counts so that each panel shows
    ''' matching rows.
    ''' </summary>
    Public Property MyCurrentProblems() As Integer
        Get
            Return intMyCurrentProblems
        End Get
        Set(ByVal Value As Integer)
            intMyCurrentProblems = Value
        End Set
    End Property


    Public Property MyNewProblems() As Integer
        Get
            Return intMyNewProblems
        End Get
        Set(ByVal Value As Integer)
            intMyNewProblems = Value
        End Set
    End Property


    Public Property MyOverdueProblems() As Integer
        Get
            Return intMyOverdueProblems
        End Get
        Set(ByVal Value As Integer)
            intMyOverdueProblems = Value
        End Set
    End Property

    Public Property MyProblemsDueToday() As Integer
        Get
            Return intMyProblemsDueToday
        End Get
        Set(ByVal Value As Integer)
            intMyProblemsDueToday = Value
        End Set
    End Property

    Public Property MyPendingProblems() As Integer
        Get
            Return intMyPendingProblems
        End Get
        Set(ByVal Value As Integer)
            intMyPendingProblems = Value
        End Set
    End Property

    Public Property MyStalledProblems() As Integer
        Get
            Return intMyStalledProblems
        End Get
        Set(ByVal Value As Integer)
            intMyStalledProblems = Value
        End Set
    End Property

    Public Property MyUnreadProblemEmailUpdates() As Integer
        Get
            Return intMyUnreadProblemEmailUpdates
        End Get
        Set(ByVal Value As Integer)
            intMyUnreadProblemEmailUpdates = Value
        End Set
    End Property

#End Region

#End Region

#End Region

#Region "  Global Summary Counts  "

#Region "   Problems    "
    ''' <summary>
    ''' Problem counts at the global scope.
    ''' </summary>
    Public Property GlobalCurrentProblems() As Integer
        Get
            Return intGlobalCurrentProblems
        End Get
        Set(ByVal Value As Integer)
            intGlobalCurrentProblems = Value
        End Set
    End Property


    Public Property GlobalNewProblems() As Integer
        Get
            Return intGlobalNewProblems
        End Get
        Set(ByVal Value As Integer)
            intGlobalNewProblems = Value
        End Set
    End Property

    Public Property GlobalOverdueProblems() As Integer
        Get
            Return intGlobalOverdueProblems
        End Get
        Set(ByVal Value As Integer)
            intGlobalOverdueProblems = Value
        End Set
    End Property

    Public Property GlobalProblemsDueToday() As Integer
        Get
            Return intGlobalProblemsDueToday
        End Get
        Set(ByVal Value As Integer)
            intGlobalProblemsDueToday = Value
        End Set
    End Property

    Public Property GlobalPendingProblems() As Integer
        Get
            Return intGlobalPendingProblems
        End Get
        Set(ByVal Value As Integer)
            intGlobalPendingProblems = Value
        End Set
    End Property

    Public Property GlobalStalledProblems() As Integer
        Get
            Return intGlobalStalledProblems
        End Get
        Set(ByVal Value As Integer)
            intGlobalStalledProblems = Value
        End Set
    End Property

    Public Property GlobalUnreadProblemEmailUpdates() As Integer
        Get
            Return intGlobalUnreadProblemEmailUpdates
        End Get
        Set(ByVal Value As Integer)
            intGlobalUnreadProblemEmailUpdates = Value
        End Set
    End Property

#End Region

#End Region
#Region "  My Queues Summary Counts   "

#Region "  Problems     "
    ''' <summary>
    ''' Problem counts across the user's queues.
    ''' </summary>
    Public Property MyQueuesCurrentProblems() As Integer
        Get
            Return intMyQueuesCurrentProblems
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesCurrentProblems = Value
        End Set
    End Property

    Public Property MyQueuesNewProblems() As Integer
        Get
            Return intMyQueuesNewProblems
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesNewProblems = Value
        End Set
    End Property


    Public Property MyQueuesOverdueProblems() As Integer
        Get
            Return intMyQueuesOverdueProblems
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesOverdueProblems = Value
        End Set
    End Property


    Public Property MyQueuesProblemsDueToday() As Integer
        Get
            Return intMyQueuesProblemsDueToday
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesProblemsDueToday = Value
        End Set
    End Property

    Public Property MyQueuesPendingProblems() As Integer
        Get
            Return intMyQueuesPendingProblems
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesPendingProblems = Value
        End Set
    End Property

    Public Property MyQueuesStalledProblems() As Integer
        Get
            Return intMyQueuesStalledProblems
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesStalledProblems = Value
        End Set
    End Property

    Public Property MyQueuesUnreadProblemEmailUpdates() As Integer
        Get
            Return intMyQueuesUnreadProblemEmailUpdates
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesUnreadProblemEmailUpdates = Value
        End Set
    End Property

#End Region

#End Region

#Region "      ChangeRequest     "

#Region "           Labels        "

    ''' <summary>
    ''' Title of change request status 4, filled from the rows tagged with record type 8.
    ''' </summary>
    Public Property ChangeRequestPendingLabel() As String
        Get
            Return strChangeRequestPendingLabel
        End Get
        Set(ByVal Value As String)
            strChangeRequestPendingLabel = Value
        End Set
    End Property

    ''' <summary>
    ''' Title of change request status 5, filled from the rows tagged with record type 8.
    ''' </summary>
    Public Property ChangeRequestStalledLabel() As String
        Get
            Return strChangeRequestStalledLabel
        End Get
        Set(ByVal Value As String)
            strChangeRequestStalledLabel = Value
        End Set
    End Property

#End Region

#Region "   My ChangeRequests        "

    ''' <summary>
    ''' Change request counts for the current user.
    ''' </summary>
    Public Property MyCurrentChangeRequests() As Integer
        Get
            Return intMyCurrentChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intMyCurrentChangeRequests = Value
        End Set
    End Property

    Public Property MyNewChangeRequests() As Integer
        Get
            Return intMyNewChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intMyNewChangeRequests = Value
        End Set
    End Property

    Public Property MyOverdueChangeRequests() As Integer
        Get
            Return intMyOverdueChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intMyOverdueChangeRequests = Value
        End Set
    End Property

    Public Property MyChangeRequestsDueToday() As Integer
        Get
            Return intMyChangeRequestsDueToday
        End Get
        Set(ByVal Value As Integer)
            intMyChangeRequestsDueToday = Value
        End Set
    End Property

    Public Property MyPendingChangeRequests() As Integer
        Get
            Return intMyPendingChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intMyPendingChangeRequests = Value
        End Set
    End Property

    Public Property MyStalledChangeRequests() As Integer
        Get
            Return intMyStalledChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intMyStalledChangeRequests = Value
        End Set
    End Property

    Public Property MyUnreadChangeRequestEmailUpdates() As Integer
        Get
            Return intMyUnreadChangeRequestEmailUpdates
        End Get
        Set(ByVal Value As Integer)
            intMyUnreadChangeRequestEmailUpdates = Value
        End Set
    End Property

#End Region

#Region "   Global ChangeRequest       "
    ''' <summary>
    ''' Change request counts at the global scope.
    ''' </summary>
    Public Property GlobalCurrentChangeRequests() As Integer
        Get
            Return intGlobalCurrentChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intGlobalCurrentChangeRequests = Value
        End Set
    End Property


    Public Property GlobalNewChangeRequests() As Integer
        Get
            Return intGlobalNewChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intGlobalNewChangeRequests = Value
        End Set
    End Property

    Public Property GlobalOverdueChangeRequests() As Integer
        Get
            Return intGlobalOverdueChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intGlobalOverdueChangeRequests = Value
        End Set
    End Property

    Public Property GlobalChangeRequestsDueToday() As Integer
        Get
            Return intGlobalChangeRequestsDueToday
        End Get
        Set(ByVal Value As Integer)
            intGlobalChangeRequestsDueToday = Value
        End Set
    End Property

    Public Property GlobalPendingChangeRequests() As Integer
        Get
            Return intGlobalPendingChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intGlobalPendingChangeRequests = Value
        End Set
    End Property

    Public Property GlobalStalledChangeRequests() As Integer
        Get
            Return intGlobalStalledChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intGlobalStalledChangeRequests = Value
        End Set
    End Property

    Public Property GlobalUnreadChangeRequestEmailUpdates() As Integer
        Get
            Return intGlobalUnreadChangeRequestEmailUpdates
        End Get
        Set(ByVal Value As Integer)
            intGlobalUnreadChangeRequestEmailUpdates = Value
        End Set
    End Property
#End Region

#End Region

#Region "  My Queues Summary Counts   "


#Region "   My Queues ChangeRequest        "

    ''' <summary>
    ''' Change request counts across the user's queues.
    ''' </summary>
    Public Property MyQueuesCurrentChangeRequests() As Integer
        Get
            Return intMyQueuesCurrentChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesCurrentChangeRequests = Value
        End Set
    End Property

    Public Property MyQueuesNewChangeRequests() As Integer
        Get
            Return intMyQueuesNewChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesNewChangeRequests = Value
        End Set
    End Property


    Public Property MyQueuesOverdueChangeRequests() As Integer
        Get
            Return intMyQueuesOverdueChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesOverdueChangeRequests = Value
        End Set
    End Property


    Public Property MyQueuesChangeRequestsDueToday() As Integer
        Get
            Return intMyQueuesChangeRequestsDueToday
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesChangeRequestsDueToday = Value
        End Set
    End Property

    Public Property MyQueuesPendingChangeRequests() As Integer
        Get
            Return intMyQueuesPendingChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesPendingChangeRequests = Value
        End Set
    End Property

    Public Property MyQueuesStalledChangeRequests() As Integer
        Get
            Return intMyQueuesStalledChangeRequests
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesStalledChangeRequests = Value
        End Set
    End Property

    Public Property MyQueuesUnreadChangeRequestEmailUpdates() As Integer
        Get
            Return intMyQueuesUnreadChangeRequestEmailUpdates
        End Get
        Set(ByVal Value As Integer)
            intMyQueuesUnreadChangeRequestEmailUpdates = Value
        End Set
    End Property

#End Region

#End Region

    ' define the global settings object
    Public oUserDetails As New AlreRen.belroLor.Library.UserDetails()
    ''' <summary>
    ''' oGlobalSettings supplies the region, the connection string for the security check and the
    ''' SysLabels entry used in the page mode 3 heading. oUserDetails, declared just above, is
    ''' loaded with the logged-in user's details once the check passes.
    ''' </summary>
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings()

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Runs on the page's Init event, before Page_Load. InitializeComponent has an empty body here.
    ''' </summary>
    Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()


    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request. It decides who the user is and which summary panel to show, then
    ''' loads the status titles and binds the page. The order matters: the user ID must be set
    ''' before Set_Queues, and the labels before DataBind.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' dimension variables
        Dim intPageMode As Integer = 0

        ' Stays 0 until the security check sets it. It is -1 when the check fails.
        Dim intSecurityID As Integer = 0
        ' This local hides the strUserEmail field, so the value is copied into the field through
        ' the UserEmail property.
        Dim strUserEmail As String = ""

        ' Get the global settings from the global object (only really used for punches, but doesn't harm to leave here too!)
        intRegion = oGlobalSettings.Region

        ' Set connection string for global object
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Both helper objects get their connection string before RunCheck, so the check can reach
        ' the database.
        oUtils1.ConnectionString = oGlobalSettings.ConnectionString

        ' run check to see if the user is logged in
        If oSecurityCheck.RunCheck() Then
            ' carry on

            ' set security id from session
            intSecurityID = oSecurityCheck.UserID

            ' Instantiate and Set the UserDetails object with the connection string and User ID
            oUserDetails.ConnectionString = strConnect
            ' The user details are keyed by the security check's user ID and use strConnect rather
            ' than the global settings connection string.
            oUserDetails.UserID = intSecurityID

            ' Get the Details for the current user (name, phone, email etc.)
            oUserDetails.GetUserDetails()

        Else
            ' redirect back to login
            intSecurityID = -1
            ' Response.Redirect with one argument ends the response, so the code below only runs
            ' for a request that passed the check.
            Response.Redirect("../../denied.aspx")
        End If

        ' Set the User ID of this object so that it can access user information
        intUserID = intSecurityID

        ' Expects the session to hold a UserDetails object under "HD_USER". If the entry is empty,
        ' reading Email throws.
        strUserEmail = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).Email

        UserEmail = strUserEmail


        ' Set default Page Mode to My Summary
        intPageMode = 1
        ' A value of 0 means Set_Queues makes no selection of its own in the queue list.
        Dim intDefaultQueue As Integer = 0

        ' postback
        If Not Page.IsPostBack Then

            ' get the page mode from the objects default or from the query string from the interpage data
            If IsNumeric(Request.QueryString("pagemode")) = True Then
                ' IsNumeric also accepts decimal text, and CInt rounds it to the nearest even
                ' integer at a half: "1.5" becomes mode 2, and "2.5" also becomes 2. A numeric
                ' value outside the Integer range passes IsNumeric but makes CInt throw.
                intPageMode = CInt(Request.QueryString("pagemode"))
            End If

            ' Check If Query String Value is Passed with Default Chart Type
            If IsNumeric(Request.QueryString("charttype")) = True Then

                'Set ChartType
                hdnChartType.Value = CInt(Request.QueryString("charttype")).ToString
            Else
                ' Missing or non-numeric charttype text falls back to chart type 1. A numeric
                ' value is stored in its rounded integer form, so "2.7" is stored as "3".
                hdnChartType.Value = "1"
            End If

            ' Check If Query String Value is Passed with Default Record Type Selected
            If IsNumeric(Request.QueryString("recordtypeid")) = True Then
                'Set Record Type from the query string
                hdnRecordTypeID.Value = CInt(Request.QueryString("recordtypeid")).ToString

            Else

                ' The record type defaults to 1, the same code that Get_RecordCount and
                ' Get_StatusLabels use for calls.
                hdnRecordTypeID.Value = "1"

            End If


            ' Get Global Dashboard Charts based on Chart Type Settings

            If hdnChartType.Value = "1" Then

                ' Visible graphical Charts, invisible Record Statistics Charts
                globaldashchart.Visible = True
                ' Only chart type "1" shows the graphical charts. Any other stored value, such as
                ' "3", shows the record statistics charts instead.
                globaldashchartstats.Visible = False
            Else
                ' Invisible graphical Charts
                globaldashchart.Visible = False

                'Visible Record Statistics Charts
                globaldashchartstats.Visible = True
            End If


            Dim oUserDet As New AlreRen.belroLor.Library.UserDetails
            ' The New object created on the line above is replaced at once by the session's
            ' UserDetails, the same object the email was read from.
            oUserDet = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails)

            ' Set the User ID of this object so that it can access user information
            UserID = oUserDet.UserID

            ' Set the User Security Token for this object
            UserSecurityToken = oUserDet.AuthenticationToken
            ' A default queue ID of 0 or less leaves intDefaultQueue at 0, so no queue is
            ' preselected.
            If oUserDet.DefaultQueueID > 0 Then
                intDefaultQueue = oUserDet.DefaultQueueID
            End If
            ' Clears only this local reference. The object itself stays in the session.
            oUserDet = Nothing

            ' set the queues drop down
            Set_Queues(intDefaultQueue)


        Else
            ' get the intended page mode from the submitted hidden field via page refresh or submit button
            If IsNumeric(hdnPageMode.Value) = True Then
                ' The hidden field holds the mode written at the end of the previous request. If
                ' the value is not numeric, the mode stays at 1 (My Summary).
                intPageMode = CInt(hdnPageMode.Value)
            End If
        End If


        ' set the page mode and heading as appropriate
        Select Case intPageMode
            ' Each case shows the panel it uses and hides the panels it doesn't use. After the
            ' Select, the chosen mode is written back to hdnPageMode so the next postback keeps
            ' it.
            Case 1
                ' set page heading for my summary
                strPageHeading = "My Summary"

                ' make sure globals and queue summary div are invisible
                divMySummary.Visible = True
                divGlobalSummary.Visible = False
                divMyQueueSummary.Visible = False

            ' Global Summary gets a fixed heading, unlike page mode 3, which reads its label from
            ' the global settings.
            Case 2
                ' set page heading for global summary
                strPageHeading = "Global Summary"

                ' make sure my and queue summary div are invisible
                divGlobalSummary.Visible = True
                divMySummary.Visible = False
                divMyQueueSummary.Visible = False


            ' The heading is built from the "SysLabel22" entry of the global settings labels,
            ' followed by " Summary".
            Case 3
                ' set page heading for queue summary
                strPageHeading = CStr(oGlobalSettings.SysLabels("SysLabel22")) & " Summary"

                ' make sure my and global summary div are invisible
                divMyQueueSummary.Visible = True
                divMySummary.Visible = False
                divGlobalSummary.Visible = False

            ' For example, pagemode=4 or pagemode=0 leaves a blank heading and no panel visible.
            ' Because that value is still written back to hdnPageMode, later postbacks stay in the
            ' same empty state.
            Case Else
                ' in the event that the page mode is other than expected, clear the heading
                strPageHeading = ""

                ' make sure all div are invisible
                divMySummary.Visible = False
                divMyQueueSummary.Visible = False
                divGlobalSummary.Visible = False

        End Select

        ' set status labels
        Get_StatusLabels()


        ' set pagemode to hidden field to pick up in postbacks
        hdnPageMode.Value = intPageMode.ToString


        ' bind the page
        Page.DataBind()


    End Sub


#Region "   Get RecordCount  "

    ''' <summary>
    ''' Returns one count from a stored procedure chosen by record type: 1 calls, 2 tasks, 4
    ''' problems, 8 change requests. Each procedure receives the same queue and mode parameters and
    ''' reports its result through the NumRec output parameter. The result is 0 when NumRec comes
    ''' back NULL.
    ''' </summary>
    Public Function Get_RecordCount(ByVal intQueueID As Integer, ByVal intUserID As Integer, ByVal intModeID As Integer, ByVal intRecordTypeID As Integer) As Integer

        'Declare Local Variables
        Dim intRecordCount As Integer = 0

        'Set Database Object
        Dim db As Sql.SqlDatabase
        ' A new database object is built for each call, with the page's strConnect.
        db = New Sql.SqlDatabase(strConnect)


        Dim cmd As DbCommand

        ' The record type codes here match the RecordTypeID values produced by Get_StatusLabels
        ' and the default stored in hdnRecordTypeID.
        Select Case intRecordTypeID
            Case 1

                'Incident
                cmd = db.GetStoredProcCommand("sp_Get_Dashboard_Call_Count_Summary")

                ' The call count is filtered by user ID only. No email parameter is sent for
                ' calls.
                db.AddInParameter(cmd, "ReqUserID", SqlDbType.Int, intUserID)

            Case 2

                'Tasks
                cmd = db.GetStoredProcCommand("sp_Get_Dashboard_Task_Count_Summary")

                ' A user ID of -1 switches the task lookup to the email held in the strUserEmail
                ' field and sends a NULL ID. For example, (queue 0, user -1, mode 1, type 2) sends
                ' ReqUserEmail = the session email and ReqUserID = NULL. Any other ID is sent as
                ' is with a NULL email.
                If intUserID = -1 Then

                    db.AddInParameter(cmd, "ReqUserEmail", SqlDbType.NVarChar, strUserEmail)
                    db.AddInParameter(cmd, "ReqUserID", SqlDbType.Int, DBNull.Value)

                Else

                    db.AddInParameter(cmd, "ReqUserEmail", SqlDbType.NVarChar, DBNull.Value)
                    db.AddInParameter(cmd, "ReqUserID", SqlDbType.Int, intUserID)

                End If

            Case 4

                'Problem
                cmd = db.GetStoredProcCommand("sp_Get_Dashboard_Problem_Count_Summary")

                ' Problems use the same single user ID parameter as calls.
                db.AddInParameter(cmd, "ReqUserID", SqlDbType.Int, intUserID)

            Case 8


                'ChangeRequest
                cmd = db.GetStoredProcCommand("sp_Get_Dashboard_ChangeRequest_Count_Summary")

                ' Change requests use the same single user ID parameter as calls.
                db.AddInParameter(cmd, "ReqUserID", SqlDbType.Int, intUserID)

            Case 3

        End Select


        ' Queue and mode are added after the Select, so every record type's procedure receives
        ' them.
        db.AddInParameter(cmd, "ReqQueueID", SqlDbType.Int, intQueueID)
        db.AddInParameter(cmd, "ReqModeID", SqlDbType.Int, intModeID)


        ' NumRec is an output parameter of 4 bytes, the size of a SQL int.
        db.AddOutParameter(cmd, "NumRec", SqlDbType.Int, 4)


        ' ExecuteNonQuery is enough here because the count comes back through the output
        ' parameter, not as a result set.
        db.ExecuteNonQuery(cmd)

        ' A NULL NumRec leaves the count at its initial 0.
        If Not IsDBNull(db.GetParameterValue(cmd, "NumRec")) Then

            intRecordCount = CInt(db.GetParameterValue(cmd, "NumRec"))

        End If

        ' Disposing the command releases it once the output value has been read. The value must be
        ' read before this point.
        cmd.Dispose()
        cmd = Nothing
        db = Nothing

        Return intRecordCount

    End Function

#End Region

    ' populates and sets the queues drop down
    Public Function Set_Queues(ByVal intListValue As Integer) As Boolean

        ' Holds the query text that is built below.
        Dim strSql As String = ""
        ' Holds the list index found for intListValue. It stays 0 when no preselection is asked
        ' for.
        Dim intSelectID As Integer = 0

        '' set SQL
        Dim db As Sql.SqlDatabase
        db = New Sql.SqlDatabase(strConnect)
        Dim reader As SqlDataReader

        ' Lists only the queues linked to intUserID through tbl_QueueUsers, sorted by name.
        ' Page_Load must set intUserID before calling this.
        strSql = "SELECT tbl_Queues.QueueID, tbl_Queues.QueueName FROM tbl_Queues INNER JOIN tbl_QueueUsers ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID WHERE tbl_QueueUsers.UserID = " & intUserID & " ORDER BY tbl_Queues.QueueName"
        reader = db.ExecuteReader(CommandType.Text, strSql)

        ' Clearing first keeps the list from gaining duplicate entries if this method runs again
        ' on the same page.
        lstQueues.Items.Clear()
        ' The "{ All }" entry has value 0 and always sits at index 0, ahead of the queues from the
        ' reader.
        lstQueues.Items.Add(New ListItem("{ All }", "0"))

        Do While reader.Read()

            ' add the queue to the list
            lstQueues.Items.Add(New ListItem(CType(reader("QueueName"), String), CInt(reader("QueueID")).ToString))

        Loop

        ' set the selected value if required
        If intListValue <> 0 Then
            ' FindByValue returns Nothing when no item has that value, and IndexOf then returns
            ' -1. For example, a default queue of 7 that the user is not linked to gives -1, and
            ' the selection is left unchanged.
            intSelectID = lstQueues.Items.IndexOf(lstQueues.Items.FindByValue(intListValue.ToString))

            If intSelectID <> -1 Then
                lstQueues.SelectedIndex = intSelectID
            End If
        End If

        ' close the reader
        reader.Close()
        reader = Nothing

        ' Every path that completes returns True, so the result says nothing about whether a queue
        ' was selected.
        Return True
    End Function

    ''' <summary>
    ''' Fills the six pending and stalled title fields in one query. It runs on every request,
    ''' because those fields start empty on each new page object and DataBind reads them afterwards.
    ''' </summary>
    Public Sub Get_StatusLabels()

        'Declare Local Variables
        Dim strSqlCall As String = String.Empty

            Dim rdrStatusLabel As SqlDataReader

            ' Each branch tags its rows with the record type code (1, 4 or 8) and keeps only
            ' status IDs 4 and 5, so at most six rows come back. UNION also removes any duplicate
            ' rows.
            strSqlCall = "Select '1' As RecordTypeID, CallStatusID As StatusID, CallStatusTitle As StatusTitle FROM tbl_CallStatus WHERE CallStatusID IN (4,5)" _
                & " UNION" _
                & " Select '4' As RecordTypeID, ProblemStatusID As StatusID, ProblemStatusTitle As StatusTitle FROM tbl_ProblemStatus WHERE ProblemStatusID IN (4,5)" _
                & " UNION" _
                & " Select '8' As RecordTypeID, ChangeRequestStatusID As StatusID, ChangeRequestStatusTitle As StatusTitle FROM tbl_ChangeRequestStatus WHERE ChangeRequestStatusID IN (4,5)"


            Dim dbStatusLabel As Database
            ' A new database object is built with the page's strConnect, like in the other data
            ' methods.
            dbStatusLabel = New SqlDatabase(strConnect)


            rdrStatusLabel = dbStatusLabel.ExecuteReader(CommandType.Text, strSqlCall)

            While rdrStatusLabel.Read()

                ' RecordTypeID comes back as text such as '4', so CInt turns it into the number
                ' that the cases below compare.
                Select Case CInt(rdrStatusLabel("RecordTypeID"))

                    Case 1

                        ' Status 4 is the pending title and status 5 the stalled title. For
                        ' example, the row ('4', 5, title) sets strProblemStalledLabel.
                        If CInt(rdrStatusLabel("StatusID")) = 4 Then
                            strCallPendingLabel = CType(rdrStatusLabel("StatusTitle"), String)
                        End If
                        If CInt(rdrStatusLabel("StatusID")) = 5 Then
                            strCallStalledLabel = CType(rdrStatusLabel("StatusTitle"), String)
                        End If

                    Case 4

                        ' The same 4/5 split as for calls, stored in the problem label fields.
                        If CInt(rdrStatusLabel("StatusID")) = 4 Then
                            strProblemPendingLabel = CType(rdrStatusLabel("StatusTitle"), String)
                        End If
                        If CInt(rdrStatusLabel("StatusID")) = 5 Then
                            strProblemStalledLabel = CType(rdrStatusLabel("StatusTitle"), String)
                        End If


                    Case 8


                        ' The same 4/5 split as for calls, stored in the change request label
                        ' fields.
                        If CInt(rdrStatusLabel("StatusID")) = 4 Then
                            strChangeRequestPendingLabel = CType(rdrStatusLabel("StatusTitle"), String)
                        End If
                        If CInt(rdrStatusLabel("StatusID")) = 5 Then
                            strChangeRequestStalledLabel = CType(rdrStatusLabel("StatusTitle"), String)
                        End If

                End Select


            End While

            ' The reader is closed once all rows have been read. A label with no matching row
            ' keeps its previous value.
            rdrStatusLabel.Close()
            rdrStatusLabel = Nothing


    End Sub


End Class
