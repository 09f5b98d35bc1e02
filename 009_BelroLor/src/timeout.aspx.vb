Imports System.Web.UI.WebControls
Partial Public Class system_timeout
	Inherits System.Web.UI.Page

	Private intTimeout As Integer = 0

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

	''' <summary>
	''' Holds 0 until Page_Load has read the session timeout.
	''' </summary>
	Public ReadOnly Property Timeout() As Integer
		Get
			Return intTimeout
		End Get
	End Property
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		intTimeout = Session.Timeout
		' Timeouts of 60 minutes or more are shown as hours and minutes; shorter ones as plain
		' minutes.
		If Math.Floor(intTimeout / 60) > 0 Then
			' Session.Timeout is in minutes, so it is converted to seconds; 90 minutes gives 5400
			' seconds, shown as 1h:30m.
			Dim span As New System.TimeSpan(0, 0, intTimeout * 60)
			lblTimeoutMsg.Text = String.Concat("For security reasons and protection of your data, <br />your session timed out after ", _
					String.Format("{0}h:{1}m", _
							CInt(Math.Floor(span.TotalHours)), _
							span.Minutes), _
			 " of inactivity.<br /><br />Click <a href=""default.aspx"" target=""_top"">here</a> to login.")

		Else
			lblTimeoutMsg.Text = String.Concat("For security reasons and protection of your data, <br />your session timed out after ", _
					CStr(intTimeout), _
			 " minutes of inactivity.<br /><br />Click <a href=""default.aspx"" target=""_top"">here</a> to login.")
		End If
		Me.Page.DataBind()
	End Sub

End Class
