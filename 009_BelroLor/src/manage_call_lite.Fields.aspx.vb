' ************************************************************************************************
' manage_call_lite.aspx.vb
'	Called by:
'		manage_view.aspx
'		customer.aspx
'
' Modification History:
'	050120	Changed to latebind Case Solution type 
'			instead of manually keying in a listvalue
'			in manage_call_boot, RoutingStatus, and loadcboSolutionType.  
'	080416	Added logic to remove significant digits.
'	101202	Contact Audit File
'	110510	Added commas to Replies Dropdowns
' ************************************************************************************************
Imports AlreRen.belroLor.Library


Partial Public Class manage_call_lite
    Inherits System.Web.UI.Page

    ' ********************************************************************************************
    ' formatting related items to satisfy the page footer's javascript 
    ' which will run checks on incoming pages.
    ' ********************************************************************************************

    ' ********************************************************************************************
    ' Details
    ' ********************************************************************************************
    Dim strSQL As String = String.Empty '// SQL String

    ''' <summary>
    ''' Evaluated when the page object is built, before any page event runs. Web Forms builds a new
    ''' page object for each request, postbacks included, so every field declared here starts again
    ''' from its initial value. Anything needed across postbacks has to travel in a control or in
    ''' state, not in these fields.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString   '// Live Connection String
    Dim intRegionID As Integer = 0
    Dim intSiteID As Integer = 0
    Dim blnPriorityDueDateChangedPrompt As Boolean = False
    Dim intEmailRequestors As Integer = 0

    Dim intListValue As Integer = 0
    Dim intCallID As Integer = 0
    Dim intCallPID As Integer = 0
    Dim intCallTypeID As Integer = 0
    Dim intReceivedByID As Integer = 0
    Dim intUrgencyID As Integer = 0
    Dim intRiskID As Integer = 0
    Dim intProductTypeID As Integer = 0
    Dim intProductID As Integer = 0
    Dim intImpactID As Integer = 0
    Dim intServiceAreaID As Integer = 0
    Dim intSymptomCodeID As Integer = 0
    Dim intCauseCodeID As Integer = 0
    Dim intPriorityID As Integer = 0
    Dim intSolutionTypeID As Integer = 0
    Dim intQueueID As Integer = 0
    Dim intSkillGroupID As Integer = 0
    Dim intUserID As Integer = 0
    Dim intUpdate As Integer = 0 ' Number of triggers used when an Update is made.
    Dim intHDUserID As Integer = 0 ' Current user who processed this function
    Dim strHDUserFullName As String = String.Empty

    ' Local values to be filled by CType functions.
    Dim intMode As Integer = 0 ' Mode that the page is being run under: 1 = Details, 2 = Edit, 3 = Search
    Dim intActionID As Integer = 0 ' Mode that the page is to take as part of adding a new call: 1 = Add Call, 2 = Add Site
    Dim strActionDesc As String = String.Empty  ' Text description
    Dim intKey1 As Integer = 0 '// Used as part of passing a key field between pages
    Dim intKey2 As Integer = 0
    Dim intKey3 As Integer = 0
    Dim blnDueDateChange As Boolean = False
    Dim blnEstSolDateChange As Boolean = False

    Dim blnNewCall As Boolean = False ' Indicates if new call
    Dim blnPhoneRoute As Boolean = False ' Indicates if call is phone route, used to select template for screen display

    Dim intRouteKeyPressRejectLength As Integer = 0

    Dim strRouteCRMBaseURL As String = String.Empty
    Dim strRouteContactQuery1 As String = String.Empty
    Dim strRouteContactQuery2 As String = String.Empty
    Dim strRouteContactQuery3 As String = String.Empty
    Dim strRouteContactQuery4 As String = String.Empty
    Dim strGeoLocation As String = String.Empty

    ' Declare classes based on stored procedure calls
    Dim oCallDetails1 As New AlreRen.belroLor.Library.CallDetails
    Dim oCallDetails2 As New AlreRen.belroLor.Library.CallDetails
    Dim oQueueDetails1 As New AlreRen.belroLor.Library.QueueDetails
    Dim oCallTemplateDetails As New AlreRen.belroLor.Library.CallTemplateDetails
    Dim oUserDetails As New AlreRen.belroLor.Library.UserDetails

    'newstyle tab
    Dim _strDefaultTab As String = String.Empty

    Dim oUtils1 As New AlreRen.belroLor.Library.utils1
    Dim oSystemTools As New AlreRen.belroLor.Library.SystemTools

    ' ********************************************************************************************
    ' variables for routing
    ' ********************************************************************************************
    Dim dtPhoneRoutes As New DataTable("PhoneRoutes")
    ''' <summary>
    ''' A DataTable can belong to only one DataSet at a time. The PhoneRoutes table is not added to
    ''' dsPhoneRoutes here.
    ''' </summary>
    Dim dsPhoneRoutes As New DataSet
    Dim strPhoneRouteReqEmail As String = String.Empty


    Dim oSecurityCheck As New SecurityCheck
    Dim oSecurityProfile As New AlreRen.belroLor.Library.SecurityProfile
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    ' ********************************************************************************************
    ' Fields used to store values used by the notification events
    ' ********************************************************************************************

    ' v4.5

    ' oTemplate Controls - repeated values

    'v5.3

    '' oTemplate Controls - repeated labels

    '' oTemplate Controls - repeated drop-down lists
    '' oTemplate Controls - repeated drop-down lists

    '' oTemplate Controls - repeated textboxes
    '' oTemplate Controls - common controls


    '' ********************************************************************************************
    ' Setting the labels rather than setting the drop-down labels as in vb6 version
    '' ********************************************************************************************
    '' ********************************************************************************************

End Class
