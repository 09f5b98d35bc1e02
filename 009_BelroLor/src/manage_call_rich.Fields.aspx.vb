' Declares the instance state of the call management page: the database settings, the selected
' region and site, the call and lookup IDs, the phone routing settings and the helper objects.
' Every field gets its value from its initializer when the page object is built. Each request
' therefore starts with zeros, empty strings, False flags and new helper objects.
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Xml.XPath

Imports Microsoft.Practices.EnterpriseLibrary

Imports AlreRen.belroLor.Library

Partial Public Class manage_call_rich
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The constructor body is empty. The field initializers below still run as part of building
    ''' the object, before any page event.
    ''' </summary>
    Public Sub New()
    End Sub

#Region " Controls "

#End Region

#Region " Variables "

    Private strSQL As String = String.Empty
    ''' <summary>
    ''' The connection string is read from the application configuration once for each page
    ''' instance, at construction.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Private intRegionID As Integer = 0
    Private intSiteID As Integer = 0

    Private blnPriorityDueDateChangedPrompt As Boolean = False
    Private intEmailRequestors As Integer = 0

    Private intListValue As Integer = 0

    ''' <summary>
    ''' The call IDs start at 0 and keep that value until some code assigns them.
    ''' </summary>
    Private intCallID As Integer = 0
    Private intCallPID As Integer = 0

    Private intCallTypeID As Integer = 0
    Private intReceivedByID As Integer = 0
    Private intUrgencyID As Integer = 0
    Private intRiskID As Integer = 0
    Private intProductTypeID As Integer = 0
    Private intProductID As Integer = 0
    Private intImpactID As Integer = 0
    Private intServiceAreaID As Integer = 0
    Private intSymptomCodeID As Integer = 0
    Private intCauseCodeID As Integer = 0
    Private intPriorityID As Integer = 0
    Private intSolutionTypeID As Integer = 0

    Private intQueueID As Integer = 0
    Private intSkillGroupID As Integer = 0
    Private intUserID As Integer = 0

    Private intUpdate As Integer = 0

    Private intHDUserID As Integer = 0
    Private strHDUserFullName As String = String.Empty

    Private intMode As Integer = 0

    Private intActionID As Integer = 0
    Private strActionDesc As String = String.Empty

    Private intKey1 As Integer = 0
    Private intKey2 As Integer = 0
    Private intKey3 As Integer = 0

    Private blnDueDateChange As Boolean = False
    Private blnEstSolDateChange As Boolean = False
    Private blnNewCall As Boolean = False

    Private blnPhoneRoute As Boolean = False
    Private intRouteKeyPressRejectLength As Integer = 0
    Private strRouteCRMBaseURL As String = String.Empty
    Private strRouteContactQuery1 As String = String.Empty
    Private strRouteContactQuery2 As String = String.Empty
    Private strRouteContactQuery3 As String = String.Empty
    Private strRouteContactQuery4 As String = String.Empty

    ''' <summary>
    ''' Two separate CallDetails objects are created, so the page can hold two call records side by
    ''' side without one overwriting the other.
    ''' </summary>
    Private oCallDetails1 As New CallDetails
    Private oCallDetails2 As New CallDetails
    Private oQueueDetails1 As New QueueDetails
    Private oCallTemplateDetails As New CallTemplateDetails
    Private oUserDetails As New UserDetails

    Private _strDefaultTab As String = String.Empty
    Private oUtils1 As New utils1
    Private oSystemTools As New SystemTools

    ''' <summary>
    ''' The table is named PhoneRoutes, but these declarations do not add it to dsPhoneRoutes, and
    ''' both start empty.
    ''' </summary>
    Private dtPhoneRoutes As New DataTable("PhoneRoutes")
    Private dsPhoneRoutes As New DataSet
    Private strPhoneRouteReqEmail As String = String.Empty

    Private strGeoLocation As String = String.Empty

    Private oSecurityCheck As New SecurityCheck
    Private oSecurityProfile As New SecurityProfile
    Private oGlobalSettings As New GlobalSettings

#End Region

End Class
