' Loads one task's details into a read-only pane. Page_Load checks the signed-in user and reads
' the task id from the query string on the first request. It then fetches the task and its
' escalations and confirms the user may see that task. Body text that is not already HTML is
' converted for display, and ten task dates are formatted for the configured region into string
' fields. The properties expose those strings, and Page.DataBind runs last so anything bound on
' the page sees the finished values, while any failed check sends the browser to the denied page
' through DenyUser.
Imports AlreRen.belroLor.Library

Public Class ActionReadingPane
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Task data and date formatting use this configuration connection string, while the security
    ''' and utility objects are given the one from GlobalSettings in Page_Load.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private intRegion As Integer = 0
    Private strCorporateLogo1 As String = String.Empty
    ''' <summary>
    ''' Formatted date texts filled by Page_Load and returned by the matching properties; they stay
    ''' empty when no task id was read.
    ''' </summary>
    Private strDateEntered As String = String.Empty
    Private strLastUpdated As String = String.Empty
    Private strDateStarted As String = String.Empty
    Private strDueDate As String = String.Empty
    Private strDateCompleted As String = String.Empty
    Private strTrigger1 As String = String.Empty
    Private strTrigger2 As String = String.Empty
    Private strTrigger3 As String = String.Empty
    Private strTrigger4 As String = String.Empty
    Private strTrigger5 As String = String.Empty
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings
    Public oTaskDetails As New TaskDetails
    ''' <summary>
    ''' Created in Page_Load because it needs the connection string, so it is Nothing until then.
    ''' </summary>
    Public oDateFormatTools As DateFormatTools
    Public oUtils As New AlreRen.belroLor.Library.utils1

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here
        Dim intTaskID As Integer = 0

        intRegion = oGlobalSettings.Region
        strCorporateLogo1 = oGlobalSettings.CorporateLogo1

        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils.ConnectionString = oGlobalSettings.ConnectionString

        ' A failed check calls DenyUser, whose redirect ends the response, so nothing below runs
        ' for that request.
        If oSecurityCheck.RunCheck Then
            Dim intUserID As Integer = oSecurityCheck.UserID
        Else
            DenyUser()
        End If

        oDateFormatTools = New DateFormatTools(strConnect)

        ' The task id is read only on the first request; on a postback intTaskID stays 0, so no
        ' task is loaded and only the data binding runs.
        If Not Page.IsPostBack Then
            ' IsNumeric guards CInt: a missing or non-numeric taskid leaves the id at 0, "12.7"
            ' passes and CInt rounds it to 13, and a number outside Integer range passes but makes
            ' CInt throw.
            If IsNumeric(Request.QueryString("taskid")) Then
                intTaskID = CInt(Request.QueryString("taskid"))
            End If
        End If

        If Not intTaskID = 0 Then
            oTaskDetails.ConnectionString = strConnect
            oTaskDetails.TaskID = intTaskID
            ' GetTaskDetails fills the values read below (descriptions, dates, RecordID), so it
            ' must run after ConnectionString and TaskID are set.
            oTaskDetails.GetTaskDetails()
            oTaskDetails.GetTaskEscalations()
            Dim intRecordID As Integer = oTaskDetails.RecordID

            ' A result of 0 from CheckTask denies access; the user id comes from the UserDetails
            ' object kept in session under HD_USER, and the cast fails if that entry holds another
            ' type.
            If oSecurityCheck.CheckTask(intTaskID, CType(Session.Item("HD_USER"), UserDetails).UserID) = 0 Then
                DenyUser()
            End If

            ' Access is written to the audit only when the global setting asks for it; the fixed
            ' arguments are passed as they stand.
            If oGlobalSettings.UserAccessAudit Then
                oSecurityCheck.SetUserAccessAudit(CType(Session.Item("HD_USER"), UserDetails).UserID, intTaskID, -4, 0, 0, "")
            End If

            ' The same conversion is applied to the action description, notes and resolution: text
            ' that HTMLCheck does not accept as HTML goes through ConvertToSpecialChars, then each
            ' vbCr becomes <br>. Replace matches only the carriage return, so "a" & vbCrLf & "b"
            ' becomes "a<br>" & vbLf & "b".
            If AppConfiguration.CheckBodyForHTML Then
                If Not oUtils.HTMLCheck(oTaskDetails.ActionDescription) Then
                    oTaskDetails.ActionDescription = oUtils.ConvertToSpecialChars(oTaskDetails.ActionDescription)
                    oTaskDetails.ActionDescription = Replace(oTaskDetails.ActionDescription, vbCr, "<br>")
                End If
            End If

            If AppConfiguration.CheckBodyForHTML Then
                If Not oUtils.HTMLCheck(oTaskDetails.Notes) Then
                    oTaskDetails.Notes = oUtils.ConvertToSpecialChars(oTaskDetails.Notes)
                    oTaskDetails.Notes = Replace(oTaskDetails.Notes, vbCr, "<br>")
                End If
            End If

            If AppConfiguration.CheckBodyForHTML Then
                If Not oUtils.HTMLCheck(oTaskDetails.Resolution) Then
                    oTaskDetails.Resolution = oUtils.ConvertToSpecialChars(oTaskDetails.Resolution)
                    oTaskDetails.Resolution = Replace(oTaskDetails.Resolution, vbCr, "<br>")
                End If
            End If

            ' The region must be set before DisplayFormat is called so all ten dates follow the
            ' region read from GlobalSettings.
            oDateFormatTools.Region = intRegion
            strDateEntered = oDateFormatTools.DisplayFormat(oTaskDetails.DateEntered, True)
            strLastUpdated = oDateFormatTools.DisplayFormat(oTaskDetails.LastUpdated, True)
            strDateStarted = oDateFormatTools.DisplayFormat(oTaskDetails.DateStarted, True)
            strDueDate = oDateFormatTools.DisplayFormat(oTaskDetails.DueDate, True)
            strDateCompleted = oDateFormatTools.DisplayFormat(oTaskDetails.DateCompleted, True)
            strTrigger1 = oDateFormatTools.DisplayFormat(oTaskDetails.Trigger1, True)
            strTrigger2 = oDateFormatTools.DisplayFormat(oTaskDetails.Trigger2, True)
            strTrigger3 = oDateFormatTools.DisplayFormat(oTaskDetails.Trigger3, True)
            strTrigger4 = oDateFormatTools.DisplayFormat(oTaskDetails.Trigger4, True)
            strTrigger5 = oDateFormatTools.DisplayFormat(oTaskDetails.Trigger5, True)
        End If

        ' Runs on every request, including postbacks and requests without a task, after all fields
        ' hold their final values.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Response.Redirect with only a URL ends the current response, so callers do not continue
    ''' after it.
    ''' </summary>
    Public Sub DenyUser()
        Response.Redirect("denied.aspx")
    End Sub

    ''' <summary>
    ''' Holds formatted, region-specific text rather than a Date; the setter only replaces the
    ''' stored string and does not reformat it.
    ''' </summary>
    Public Property DateEntered() As String
        Get
            Return strDateEntered
        End Get
        Set(ByVal Value As String)
            strDateEntered = Value
        End Set
    End Property

    Public Property LastUpdated() As String
        Get
            Return strLastUpdated
        End Get
        Set(ByVal Value As String)
            strLastUpdated = Value
        End Set
    End Property

    Public Property DateStarted() As String
        Get
            Return strDateStarted
        End Get
        Set(ByVal Value As String)
            strDateStarted = Value
        End Set
    End Property

    Public Property DueDate() As String
        Get
            Return strDueDate
        End Get
        Set(ByVal Value As String)
            strDueDate = Value
        End Set
    End Property

    Public Property DateCompleted() As String
        Get
            Return strDateCompleted
        End Get
        Set(ByVal Value As String)
            strDateCompleted = Value
        End Set
    End Property

    Public Property Trigger1() As String
        Get
            Return strTrigger1
        End Get
        Set(ByVal Value As String)
            strTrigger1 = Value
        End Set
    End Property

    Public Property Trigger2() As String
        Get
            Return strTrigger2
        End Get
        Set(ByVal Value As String)
            strTrigger2 = Value
        End Set
    End Property

    Public Property Trigger3() As String
        Get
            Return strTrigger3
        End Get
        Set(ByVal Value As String)
            strTrigger3 = Value
        End Set
    End Property

    Public Property Trigger4() As String
        Get
            Return strTrigger4
        End Get
        Set(ByVal Value As String)
            strTrigger4 = Value
        End Set
    End Property

    Public Property Trigger5() As String
        Get
            Return strTrigger5
        End Get
        Set(ByVal Value As String)
            strTrigger5 = Value
        End Set
    End Property

End Class
