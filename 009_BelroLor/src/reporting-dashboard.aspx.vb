' Holds the per-request state of an ASP.NET page as fields: a database connection string, display
' flags, chart data lists, a parameter array and references to the form and its hidden inputs.
' Every initializer runs whenever the page object is built, so each request starts from these
' defaults.
Imports System.Data.SqlClient
Imports System.Security.Principal
Imports System.Configuration
Imports System.Web
Imports AlreRen.belroLor.Library
Imports System.Xml
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library.models

Partial Public Class reporting_dashboard
    Inherits System.Web.UI.Page

    Public oUtils1 As New utils1
    Private strSQL As String = String.Empty
    ''' <summary>
    ''' Read during construction, before any page event runs.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private intRegion As Integer = 0
    Private strChartBaseURL As String = String.Empty
    Private strTabularOrder As String = String.Empty
    Private blnChartData As Boolean = False
    Private blnTabularData As Boolean = True
    Private blnPrint As Boolean = False
    Private blnNoRecords As Boolean = False
    Private oSecurityCheck As New SecurityCheck()
    Public oGlobalSettings As New GlobalSettings
    Public gUserID As Integer = -1
    Private xmlChartSettings As New XmlDocument()
    ''' <summary>
    ''' Two ArrayList objects that store items as Object, so nothing here forces a type or equal
    ''' lengths.
    ''' </summary>
    Private arrChartXData As New ArrayList()
    Private arrChartYData As New ArrayList()
    Private intNumData As Integer = 0
    Private intChartEngine As Integer = 0
    Private blnStackChart As Boolean = False
    ''' <summary>
    ''' A VB upper bound of 18 gives 19 slots, indexed 0 to 18, each starting as Nothing.
    ''' </summary>
    Private strParam(18) As String
    Private strStartDate1 As String = String.Empty
    Private strEndDate1 As String = String.Empty
    Private blnDesignMode As Integer = 0
    Private strDelimiter As String = "/"

    ''' <summary>
    ''' WithEvents lets handlers attach through Handles clauses.
    ''' </summary>
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnClientChartData As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnQueueID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnGroupID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnUserID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnKey1 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnKey2 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnKey3 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents tabBody As System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' The body is empty, but the field initializers still run inside this constructor.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
