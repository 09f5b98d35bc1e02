''' <summary>
''' Shows a license error message picked by the numeric error query value. Page_Load maps codes 1 to
''' 8 to fixed texts and writes the result to lblSysMessage before binding the page. Codes 5 and 8
''' splice in the SysLabel21 entry from the global settings.
''' </summary>
Public Class License
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
	Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
	Protected WithEvents lblSysMessage As System.Web.UI.WebControls.Label

	Protected WithEvents hlkAdminEmail As System.Web.UI.WebControls.HyperLink

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim strMessage As String = ""

		Dim strAdminEmail As String = oGlobalSettings.SysAdminEmail

		' A missing or non-numeric value, or a code outside 1 to 8, leaves strMessage empty, so
		' the label is cleared.
		If IsNumeric(Request.QueryString("error")) Then
			Select Case CInt(Request.QueryString("error"))

				Case 1
					strMessage = "Invalid license key or keycode not defined."
				Case 2
					strMessage = "You have exceeded the maximum number of named system users."
				Case 3
					strMessage = "You have exceeded the maximum number of system queues."
				Case 4
					strMessage = "The license keycode is not valid for the application version."
				Case 5
					strMessage = "Demo Version - You have exceeded the maximum number of logged " & oGlobalSettings.SysLabels("SysLabel21") & "."
				Case 6
					strMessage = "Your licence key has expired."
				Case 7
					strMessage = "Invalid activation keycode."
				Case 8
					strMessage = "Community Edition - You have exceeded the maximum mumber of logged " & oGlobalSettings.SysLabels("SysLabel21") & "."
			End Select
		End If

		lblSysMessage.Text = strMessage
		' Evaluates the page's data-binding expressions after the label text is set.
		Page.DataBind()
	End Sub

End Class
