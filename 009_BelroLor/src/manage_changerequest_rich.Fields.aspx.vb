Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
Imports AlreRen.belroLor.Library
Imports Ionic.Zip

Partial Public Class manage_changerequest_rich
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' One SQL string field is shared by every method of the page. A method that builds its query
    ''' here overwrites whatever an earlier step left, so each query must be assigned in full before
    ''' it is run.
    ''' </summary>
    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' This initializer runs each time ASP.NET creates the page, which is once per request. The
    ''' connection string is therefore read again on every request rather than held for the whole
    ''' application.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Each request and each postback gets a new page instance, so every field here starts again
    ''' from its initial value. Anything that must survive a postback has to travel in a hidden
    ''' input or view state, not in these fields.
    ''' </summary>
    Dim intRegionID As Integer = 0
    Dim intSiteID As Integer = 0
    ''' <summary>
    ''' This field is Public, while the Dim fields are private at class level. Public members can be
    ''' read from inline expressions in the .aspx markup and from the class that markup compiles to.
    ''' Making it private would break any such reads.
    ''' </summary>
    Public blnPriorityDueDateChangedPrompt As Boolean = False
    Dim intEmailRequestors As Integer = 0
    Dim intListValue As Integer = 0
    Dim intChangeRequestID As Integer = 0  'the current case, problem or change request ID
    Dim intChangeRequestPID As Integer = 0 'the current case, problem or change request PID
    Dim intChangeRequestTypeID As Integer = 0
    Dim intReceivedByID As Integer = 0
    Dim intUrgencyID As Integer = 0
    Dim intRiskID As Integer = 0
    Dim intProductTypeID As Integer = 0
    Dim intProductID As Integer = 0
    Dim intImpactID As Integer = 0
    Dim intServiceAreaID As Integer = 0
    Dim intSymptomCodeID As Integer = 0
    Dim intCauseCodeID As Integer = 0
    Dim intJustificationCodeID As Integer = 0
    Dim intPriorityID As Integer = 0
    Dim intQueueID As Integer = 0
    Dim intSkillGroupID As Integer = 0
    Public intUserID As Integer = 0
    Public intUpdate As Integer = 0
    Dim intHDUserID As Integer = 0
    Dim strHDUserFullName As String = String.Empty
    Public intMode As Integer = 0
    Dim intActionID As Integer = 0 'used for creating child tickets or linked tickets.
    Dim strActionDesc As String = String.Empty
    Public intKey1 As Integer = 0 'used for creating child tickets or linked tickets.
    Public intKey2 As Integer = 0 'used for creating linked tickets.
    Public intKey3 As Integer = 0 'used for creating linked tickets.
    Dim blnDueDateChange As Boolean = False
    Dim blnEstSolDateChange As Boolean = False
    ''' <summary>
    ''' Like the other flags, this is reset on each postback. A new change request is tracked only
    ''' within the request that displays it.
    ''' </summary>
    Dim blnNewChangeRequest As Boolean = False 'used to track when a new change request is being displayed
    Dim strGeoLocation As String = String.Empty
    ''' <summary>
    ''' Both ChangeRequestDetails objects and the helper objects below are built with every page
    ''' instance, whether or not the request uses them. Their constructors run on every request,
    ''' including simple postbacks.
    ''' </summary>
    Public oChangeRequestDetails1 As New ChangeRequestDetails()
    Public oChangeRequestDetails2 As New ChangeRequestDetails()
    Dim oQueueDetails1 As New QueueDetails()
    Dim oChangeRequestTemplateDetails As New ChangeRequestTemplateDetails()
    Dim oUserDetails As New UserDetails()
    Dim _strDefaultTab As String = String.Empty
    Dim oUtils1 As New utils1
    Dim oSystemTools As New SystemTools
    Dim oSecurityCheck As New SecurityCheck
    Public oSecurityProfile As New SecurityProfile
    Dim oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' This flag starts False on every request. It is not carried from one postback to the next, so
    ''' it only holds for the request that sets it.
    ''' </summary>
    Dim blnPageIsLoading As Boolean = False

    ''' <summary>
    ''' The class compiled from the .aspx markup inherits from this one and calls this parameterless
    ''' constructor, so it must stay accessible. If a constructor with parameters is added, this one
    ''' must be kept. The field initializers above run before its body.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
