' Reads FormURL, PageTitle, Width and Height from the query string on the first request. Each
' non-empty value is HTML-encoded into a public field, and the page is then data-bound so markup
' expressions can use the fields. FormURL is kept only when IsWebAddress accepts the raw value,
' and Width and Height fall back to "100%". On a postback nothing is read, so the bind sees the
' declared defaults.
#Region " Options "

Imports AlreRen.belroLor.Library
#End Region

Public Class CRMModal
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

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

    Public strPageTitle As String
    Public strFormURL As String
    Public strWindowWidth As String = "100%"
    Public strWindowHeight As String = "100%"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Page.IsPostBack = False Then

            If Request.QueryString("FormURL") <> "" Then
                If IsWebAddress(Request.QueryString("FormURL")) Then
                    strFormURL = Server.HtmlEncode(Request.QueryString("FormURL"))
                End If
            End If

            If Request.QueryString("PageTitle") <> "" Then
                strPageTitle = Server.HtmlEncode(Request.QueryString("PageTitle"))
            End If

            If Request.QueryString("Width") <> "" Then
                strWindowWidth = Server.HtmlEncode(Request.QueryString("Width"))
            End If
            If Request.QueryString("Height") <> "" Then
                strWindowHeight = Server.HtmlEncode(Request.QueryString("Height"))
            End If

        End If

        Page.EnableViewState = False
        Page.DataBind()

    End Sub

    Private Shared Function IsWebAddress(ByVal strURL As String) As Boolean
        Dim intEnd As Integer = strURL.IndexOfAny(New Char() {"/"c, "?"c, "#"c})
        Dim strHead As String = If(intEnd < 0, strURL, strURL.Substring(0, intEnd))
        If strHead.IndexOf(":"c) < 0 Then Return True
        Dim objUri As Uri = Nothing
        If Not Uri.TryCreate(strURL, UriKind.Absolute, objUri) Then Return False
        Return objUri.Scheme = Uri.UriSchemeHttp OrElse objUri.Scheme = Uri.UriSchemeHttps
    End Function
End Class
