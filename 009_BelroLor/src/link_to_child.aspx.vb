' Makes one existing record the child of another by writing the parent's ID into the child's PID
' column, for calls (type 1), problems (type 4) and change requests (type 8). The first request
' reads recordid and recordtypeid from the query string, checks access with CheckPermission,
' stores both values in hidden fields and sets the label. The postback reads them back from those
' fields, together with the child ID typed into txtLinkRecordID. CheckPermission runs again before
' SetLink, and SetLink's result lands in blnLinked.
Imports System.Web.UI.WebControls

Public Class link_to_child
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Protected WithEvents hdnRecordID As System.Web.UI.HtmlControls.HtmlInputHidden
	Protected WithEvents hdnRecordTypeID As System.Web.UI.HtmlControls.HtmlInputHidden
	Protected WithEvents lblCustLabel1 As System.Web.UI.WebControls.Label
	Private strSQL As String
	Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
	''' <summary>
	''' Site number from the global settings. SetLink uses it as the bit position of the
	''' SysReplication value.
	''' </summary>
	Private intSiteID As Integer = 0
	Private oSecurityCheck As New SecurityCheck
	Protected blnLinked As Boolean = False
	Protected WithEvents txtLinkRecordID As System.Web.UI.HtmlControls.HtmlInputText
	Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
	Protected WithEvents btnOK As System.Web.UI.HtmlControls.HtmlInputButton
	Protected WithEvents btnCancel As System.Web.UI.HtmlControls.HtmlInputButton

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim intRecordID As Integer = 0
		Dim intRecordTypeID As Integer = 0
		Dim intLinkRecordID As Integer = 0
		Dim objDatabase As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase

		'get global settings
		intSiteID = oGlobalSettings.SiteID

		'set the database connection string
		oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

		objDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

		If Not Page.IsPostBack Then

			If IsNumeric(Request.QueryString("recordid")) Then
				intRecordID = CInt(Request.QueryString("recordid"))
			End If

			If IsNumeric(Request.QueryString("recordtypeid")) Then
				intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
			End If

			' Non-numeric query values leave the IDs at 0, and any type other than 1, 4 or 8 fails
			' the check. Server.Transfer ends the current request, so the lines below run only
			' when access is granted.
			If CheckPermission(intRecordID, intRecordTypeID) = False Then
				Server.Transfer("denied.aspx")
			End If

			' The postback branch reads the parent's ID and type from these hidden fields, not
			' from the query string.
			hdnRecordID.Value = CStr(intRecordID)
			hdnRecordTypeID.Value = CStr(intRecordTypeID)

			Select Case intRecordTypeID
				Case 1
					lblCustLabel1.Text = oGlobalSettings.SysLabels("SysLabel2")
				Case 4
					lblCustLabel1.Text = oGlobalSettings.SysLabels("SysLabel34")
				Case 8
					lblCustLabel1.Text = oGlobalSettings.SysLabels("SysLabel42")
			End Select

			Page.DataBind()
		Else
			If IsNumeric(txtLinkRecordID.Value) Then

				intLinkRecordID = CInt(txtLinkRecordID.Value)

				If IsNumeric(hdnRecordID.Value) Then
					intRecordID = CInt(hdnRecordID.Value)
				End If

				If IsNumeric(hdnRecordTypeID.Value) Then
					intRecordTypeID = CInt(hdnRecordTypeID.Value)
				End If

				' The hidden field values come back with the posted form, so the access check runs
				' on them again before any update.
				If CheckPermission(intRecordID, intRecordTypeID) = True Then
					blnLinked = SetLink(intSiteID, intRecordID, intRecordTypeID, intLinkRecordID)
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Returns True only when the matching SecurityCheck method returns non-zero for the session
	''' user and the record's details then load. Type 1 uses the call check, 4 the problem check and
	''' 8 the change-request check; any other type returns False. Session("HD_USER") must hold a
	''' UserDetails object.
	''' </summary>
	Public Function CheckPermission(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer) As Boolean
		Dim blnCheck As Boolean = False
		Dim intCheck As Integer = 0

		Select Case intRecordTypeID
			Case 1
				intCheck = oSecurityCheck.CheckCall(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID)
				If intCheck = 0 Then
					blnCheck = False
				Else
					Dim oCalls As New AlreRen.belroLor.Library.CallDetails
					oCalls.ConnectionString = oGlobalSettings.ConnectionString
					oCalls.CallID = intRecordID
					If oCalls.GetCallDetails = True Then
						blnCheck = True
					End If
				End If

			Case 4
				intCheck = oSecurityCheck.CheckProblem(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID)
				If intCheck = 0 Then
					blnCheck = False
				Else
					Dim oProblem As New AlreRen.belroLor.Library.ProblemDetails
					oProblem.ConnectionString = oGlobalSettings.ConnectionString
					oProblem.ProblemID = intRecordID
					If oProblem.GetProblemDetails Then
						blnCheck = True
					End If
				End If
			Case 8
				intCheck = oSecurityCheck.CheckChangeRequest(intRecordID, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID)
				If intCheck = 0 Then
					blnCheck = False
				Else
					Dim oChangeRequest As New AlreRen.belroLor.Library.ChangeRequestDetails
					oChangeRequest.ConnectionString = oGlobalSettings.ConnectionString
					oChangeRequest.ChangeRequestID = intRecordID
					If oChangeRequest.GetChangeRequestDetails Then
						blnCheck = True
					End If
				End If
		End Select

		Return blnCheck
	End Function

	Public Function SetLink(ByVal intSiteID As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, _
							ByVal intLinkRecordID As Integer) As Boolean
		Dim objDatabase As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
		Dim strSQL As String = String.Empty
		Dim intSysReplication As Integer = 0

		' One bit per site: site 3 gives 2^3 = 8. The power is computed as a Double and converted
		' back to Integer.
		intSysReplication = CInt(2 ^ intSiteID)

		objDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

		' The entered record is the row updated, and its PID column receives intRecordID, so the
		' page's record becomes the parent. Example: type 1, record 10, link 25 on site 3 gives
		' UPDATE tbl_Calls SET CallPID = 10, SysReplication = 8 WHERE CallID = 25.
		Select Case intRecordTypeID
			Case 1
				strSQL = "UPDATE tbl_Calls SET CallPID = " & intRecordID.ToString & _
					", SysReplication = " & intSysReplication.ToString & _
					" WHERE CallID = " & intLinkRecordID.ToString
			Case 4
				strSQL = "UPDATE tbl_Problems SET ProblemPID = " & intRecordID.ToString & _
					", SysReplication = " & intSysReplication.ToString & _
					" WHERE ProblemID = " & intLinkRecordID.ToString
			Case 8
				strSQL = "UPDATE tbl_ChangeRequests SET ChangeRequestPID = " & intRecordID.ToString & _
					", SysReplication = " & intSysReplication.ToString & _
					" WHERE ChangeRequestID = " & intLinkRecordID.ToString
		End Select

		Dim intRows As Integer = objDatabase.ExecuteNonQuery(System.Data.CommandType.Text, strSQL)

		objDatabase = Nothing

		' False when no row has the entered ID, so blnLinked stays False for an unknown child
		' record.
		Return intRows > 0
	End Function

End Class
