Public Class modalcalendar
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here
        If Page.IsPostBack = False Then

            Dim strCurrentDate As String = Request.QueryString("currdate")
            Dim strControlToUpdate As String = Request.QueryString("field")
            Dim intModeType As Integer = CType(Request.QueryString("calmode"), Integer)


            ifmCalendar.Attributes.Add("src", "calendar.aspx?currdate=" & Server.UrlEncode(strCurrentDate) & "&field=" & Server.UrlEncode(strControlToUpdate) & "&calmode=" & intModeType)

        End If

    End Sub

End Class
