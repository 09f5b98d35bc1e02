' Provides a contact-level form of licence, membership, fuel card, phone and supplier fields plus
' two DataGrids, hosted inside a ModuleControl. The host stores Region, ConnectionString,
' ContactID and OrganizationID through plain backing-field properties. Unlike the course form, the
' Load handler here does nothing, so no loading, saving or page data binding happens on its own.
' Any of that occurs only when a caller invokes the public LoadControlData or SaveControlData.
Imports System.Diagnostics
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class CustomContact3
    Inherits ModuleControl

    Protected WithEvents txtEcoLicense As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtMembershipID As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtFuelNotes As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents txtFuelCardNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtAccountNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtRegoNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSupplier As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtServiceType As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPhoneNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCustomerNo As System.Web.UI.HtmlControls.HtmlInputText
    ''' <summary>
    ''' The grids show rows only after code assigns a DataSource and calls DataBind, and this
    ''' class's Load handler does neither.
    ''' </summary>
    Protected WithEvents dgFuelCard As System.Web.UI.WebControls.DataGrid
    Protected WithEvents dgPhones As System.Web.UI.WebControls.DataGrid

    'The gc designer needs at least one method/property declaration to properly load.
    Private designerPlaceholderDeclaration As Object

    '----------------------------------------------
    ' Region property and member variables
    '----------------------------------------------
    Private _intRegion As Integer = 0
    Private _strConnect As String = ""
    ''' <summary>
    ''' Guid.Empty marks that no contact is selected; this class never checks it before loading or
    ''' saving.
    ''' </summary>
    Private _guidContactID As Guid = Guid.Empty
    Private _guidOrganizationID As Guid = Guid.Empty
    Private strSQL As String = ""


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Init fires before Load, so InitializeComponent completes before any host code reaches the
    ''' Load stage.
    ''' </summary>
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
    End Sub


    ''' <summary>
    ''' Callers decide when to save, since nothing in this class invokes this method.
    ''' </summary>
    Public Sub SaveControlData()
    End Sub

    Public Sub LoadControlData()
    End Sub


End Class
