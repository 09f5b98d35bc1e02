' Provides a contact-level form of course, organization and training inputs that sits inside a
' ModuleControl. The host sets Region, ConnectionString, ContactID and OrganizationID through
' properties that only store the value, so these must be set before the Load event to have any
' effect there. On Load, the region is copied into the DateFormat object. LoadControlData runs
' only when a contact is selected, and the page is data-bound afterwards. Binding expressions
' therefore see whatever LoadControlData has put in place.
Imports System.Diagnostics
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class CustomContact2
    Inherits ModuleControl

    ''' <summary>
    ''' The HTML controls are declared WithEvents so that Handles clauses in this class can attach
    ''' to them; ASP.NET fills each field from the markup control with the same id.
    ''' </summary>
    Protected WithEvents selCourses As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnSaveCourse As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents hdnTrainingAct As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTrainingCourseID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents selOrganization As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnAddTraining As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnAddEndorsement As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtCourseName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCost As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtStartDate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtEndDate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCourseNotes As System.Web.UI.HtmlControls.HtmlTextArea

    'The gc designer needs at least one method/property declaration to properly load.
    Private designerPlaceholderDeclaration As Object

    '----------------------------------------------
    ' Region property and member variables
    '----------------------------------------------
    Private _intRegion As Integer = 0
    Private _strConnect As String = ""
    ''' <summary>
    ''' Guid.Empty is the "no contact selected" marker that Page_Load tests before loading.
    ''' </summary>
    Private _guidContactID As Guid = Guid.Empty
    Private _guidOrganizationID As Guid = Guid.Empty
    Private strSQL As String = ""
    ''' <summary>
    ''' The formatter's Region is refreshed from _intRegion on each Load, so a Region assigned after
    ''' Load is not seen by it during that request.
    ''' </summary>
    Public objDateFormat As New DateFormat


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

    Public Property Region() As Integer
        Get
            Return _intRegion
        End Get
        Set(ByVal Value As Integer)
            _intRegion = Value
        End Set
    End Property

    Public Property ConnectionString() As String
        Get
            Return _strConnect
        End Get
        Set(ByVal Value As String)
            _strConnect = Value
        End Set
    End Property

    Public Property ContactID() As Guid
        Get
            Return _guidContactID
        End Get
        Set(ByVal Value As Guid)
            _guidContactID = Value
        End Set
    End Property

    Public Property OrganizationID() As Guid
        Get
            Return _guidOrganizationID
        End Get
        Set(ByVal Value As Guid)
            _guidOrganizationID = Value
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This is done before DataBind so that date-format expressions evaluated during binding
        ' use the current region.
        objDateFormat.Region = _intRegion
        '-------------------------------------------------
        ' Load data only when a contact is selected
        '-------------------------------------------------
        If Not _guidContactID.Equals(Guid.Empty) Then
            LoadControlData()
        End If
        ' DataBind runs even when no contact is selected, so binding expressions are then
        ' evaluated against default field values.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' The method is public, so a host can also call it directly, while Page_Load calls it just
    ''' before DataBind.
    ''' </summary>
    Public Sub LoadControlData()
    End Sub

End Class
