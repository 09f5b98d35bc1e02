' A popup page that lets the user pick a date and, unless date-only mode is set, a time, then
' emits a script call to update() so client code can take the result. On the first request the
' query string gives the target field (dfield), the mode (dmode) and the starting date and time
' (cdtime). Hidden fields keep these values across postbacks. When the user selects a date, the
' formatted values go into the public string fields, and Page.DataBind pushes them into the page's
' binding expressions.
Option Explicit On
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library

Partial Public Class versafctcalendar
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' These stay empty until a date is selected and are read by data-binding expressions when
    ''' Page.DataBind runs.
    ''' </summary>
    Public strSelectedDate, strSelectedTime As String

    Public oGlobalSettings As New GlobalSettings

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The query string is read only on the first request; later postbacks rely on the hidden
        ' fields.
        If Not Page.IsPostBack Then
            If Request.QueryString("dfield") <> "" Then
                hdnUpdateField.Value = Request.QueryString("dfield")
            End If
            If IsNumeric(Request.QueryString("dmode")) Then
                hdnDateMode.Value = Request.QueryString("dmode")
            End If
            ' cdtime must parse as a date, otherwise CDate throws; without it the current date and
            ' time are preselected.
            If Request.QueryString("cdtime") <> "" Then
                Calendar1.SelectedDate = CDate(Request.QueryString("cdtime"))
                TimeBox1.SetFormTime(CDate(Request.QueryString("cdtime")))
            Else
                Calendar1.SelectedDate = Now()
                TimeBox1.SetFormTime(Now())
            End If
        End If
        ' This runs on every request because hdnDateMode persists, so mode 1 keeps the time row
        ' hidden after postbacks too.
        If IsNumeric(hdnDateMode.Value) Then
            If CInt(hdnDateMode.Value) = 1 Then
                trTime.Visible = False
            End If
        End If

        lblToday.ForeColor = Drawing.Color.Red
        lblToday.Text = Calendar1.TodaysDate

    End Sub
    Sub Check_Selection(ByVal sender As Object, ByVal e As System.EventArgs) _
         Handles Calendar1.SelectionChanged
        Dim dfTools As New DateFormatTools(oGlobalSettings.ConnectionString)
        dfTools.Region = oGlobalSettings.Region
        ' The selected date is turned into text and parsed back with CDate before being passed to
        ' DisplayShortFormat.
        strSelectedDate = dfTools.DisplayShortFormat(CDate(Format(Calendar1.SelectedDate, "yyyy/MM/dd HH:mm:ss")), True)
        ' Any exception here is caught without being rethrown, so strSelectedTime keeps its
        ' earlier value.
        Try
            If IsDate(TimeBox1.Time) Then
                ' A negative Region gives 24-hour time and any other value gives 12-hour time;
                ' 14:30 becomes "14:30" or "02:30 PM".
                If oGlobalSettings.Region < 0 Then
                    strSelectedTime = Format(TimeBox1.Time, "HH:mm")
                Else
                    strSelectedTime = Format(TimeBox1.Time, "hh:mm tt")
                End If
                If IsNumeric(hdnDateMode.Value) Then
                    If CInt(hdnDateMode.Value) = 1 Then
                        strSelectedTime = ""
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

        ' The script is added after the existing page controls so update() runs in the response to
        ' this selection.
        Dim strScript As New Literal
        strScript.Text = "<script>update();</script>"
        Page.Controls.Add(strScript)
        dfTools = Nothing
        ' Binding must happen after both strings are set so the bound expressions render the new
        ' date and time.
        Page.DataBind()

    End Sub


End Class
