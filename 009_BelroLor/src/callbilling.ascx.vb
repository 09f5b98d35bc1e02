' Turns the archived billing times of one call into display text for data binding: the host sets
' ConnectionString and CallID, then calls DisplayBillingDetails, which loads the figures through
' BillingDetails1 and stores each second count as H:MM:SS in the string properties. Page_Load
' calls Page.DataBind, so binding expressions read whatever those properties hold at that moment.
' Until DisplayBillingDetails runs, they are Nothing unless assigned directly.
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library

Partial Class ArchivedCallBilling
    Inherits System.Web.UI.UserControl

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private _strConnectionString As String
    Private _intCallID As Integer
    Private strChargeType, strEstimate, strCumulative, strCumulativeAudit As String
    Public oBillingDetails As New BillingDetails1

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal Value As String)
            _strConnectionString = Value
        End Set
    End Property

    Public Property CallID() As Integer
        Get
            Return _intCallID
        End Get
        Set(ByVal Value As Integer)
            _intCallID = Value
        End Set
    End Property

    Public Property Estimate() As String
        Get
            Return strEstimate
        End Get
        Set(ByVal Value As String)
            strEstimate = Value
        End Set
    End Property

    Public Property Cumulative() As String
        Get
            Return strCumulative
        End Get
        Set(ByVal Value As String)
            strCumulative = Value
        End Set
    End Property

    Public Property CumulativeAudit() As String
        Get
            Return strCumulativeAudit
        End Get
        Set(ByVal Value As String)
            strCumulativeAudit = Value
        End Set
    End Property

    Public Property ChargeType() As String
        Get
            Return strChargeType
        End Get
        Set(ByVal Value As String)
            strChargeType = Value
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Page.DataBind()
    End Sub

    Public Sub DisplayBillingDetails()

        ' Both values must be in place before GetBillingDetails, which supplies the three times
        ' formatted below.
        oBillingDetails.ConnectionString = _strConnectionString
        oBillingDetails.CallID = _intCallID
        oBillingDetails.GetBillingDetails()

        strEstimate = HHMMSS(oBillingDetails.EstimatedTime)
        strCumulative = HHMMSS(oBillingDetails.CumulativeTime)
        strCumulativeAudit = HHMMSS(oBillingDetails.CumulativeAuditTime)

        ' Only charge type 1 sets a label; any other value leaves ChargeType unchanged.
        If oBillingDetails.ChargeType = 1 Then
            strChargeType = "No Charge"
        End If
    End Sub

    ''' <summary>
    ''' Example: 3725 seconds gives HH = Int(1.03) = 1, MM = Int(125 / 60) = 2 and SS = 125 - 120 =
    ''' 5, returned as "1:02:05". Hours are not wrapped, so 90000 gives "25:00:00".
    ''' </summary>
    Public Function HHMMSS(ByVal intTime As Integer) As String
        ' The / operator yields a Double, so Int drops the fraction before the Integer assignment.
        ' Without it the assignment would round, turning 5400 / 3600 = 1.5 into 2.
        Dim HH As Integer = Int((intTime / 3600))
        Dim MM As Integer = Int(((intTime - (HH * 3600)) / 60))
        Dim SS As Integer = (intTime - (HH * 3600)) - (MM * 60)

        Return HH.ToString & ":" & MM.ToString("00") & ":" & SS.ToString("00")
    End Function
End Class
