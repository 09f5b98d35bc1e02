' Displays one support call to a logged-on client, decides whether that client may see it, and
' lists the call's attachments as links. Page_Load drives everything: it runs the logon check and
' reads the custom filter settings. It then takes the call id from the query string on the first
' request or from the hidden field on postbacks, loads the call, applies the email and queue
' rules, and formats the text and dates. GetActionCounts feeds BuildAttachmentLinks, which calls
' GetAttachmentList for each audit action. The formatted date strings sit in fields exposed
' through the properties at the end and are bound when Page_Load finishes with DataBind.
Imports GalneVo.ClientDetails
Imports GalneVo.ClientSecurityCheck

Public Class ReadingPane
	Inherits System.Web.UI.Page

	''' <summary>
	''' ActionID value that GetActionCounts filters tbl_CallAudit on, so only audit rows with this
	''' action are searched for attachments.
	''' </summary>
	Const ACTION_ADD_ATTACHMENT As Integer = 20
	Public oCallDetails As New AlreRen.belroLor.Library.CallDetails
	Public oDateFormat As New AlreRen.belroLor.Library.DateFormatTools
	Public oUtils As New AlreRen.belroLor.Library.utils1
	Dim strConnect As String = System.Configuration.ConfigurationManager.ConnectionStrings("DSN").ConnectionString
	''' <summary>
	''' Copied into oDateFormat.Region before any date is formatted in Page_Load.
	''' </summary>
	Dim intRegion As Integer = System.Configuration.ConfigurationManager.AppSettings("Region")
	Dim strCorporateLogo1 As String = System.Configuration.ConfigurationManager.AppSettings("CorporateLogo1")
	''' <summary>
	''' When 1, a match on the call's ReqEmail also grants access, not just a match on the creator's
	''' Email.
	''' </summary>
	Dim intAllowSecondaryRequestor As Integer = System.Configuration.ConfigurationManager.AppSettings("AllowSecondaryRequestor")
	''' <summary>
	''' When 1, the email checks only run if the call's queue is found and has EnableClientAccess
	''' set.
	''' </summary>
	Dim intApplyQueueRestrictions As Integer = System.Configuration.ConfigurationSettings.AppSettings("ApplyQueueRestrictions")
	''' <summary>
	''' A non-empty list is passed to CheckAllowedQueues after the email checks and can still deny
	''' access.
	''' </summary>
	Dim strAllowedQueues As String = System.Configuration.ConfigurationSettings.AppSettings("AllowedQueues")
	''' <summary>
	''' Filled by Page_Load and read through the DateEntered, DueDate and EstSolDate properties;
	''' strDueDate stays Nothing when the call has no due date.
	''' </summary>
	Dim strDateEntered, strDueDate, strEstSolDate As String
	''' <summary>
	''' Recomputed from configuration on every request; blnCustomFilterFA lets the page show a call
	''' even when the email checks fail.
	''' </summary>
	Dim blnCustomFilter, blnCustomFilterFA As Boolean
	Dim oClientSecurityCheck As New ClientSecurityCheck
	Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
	''' <summary>
	''' Carries the call id across postbacks; it is only written after the call has been shown.
	''' </summary>
	Protected WithEvents txtCallID As System.Web.UI.HtmlControls.HtmlInputHidden
	Protected WithEvents lblCustLabel2 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel4 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel3 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel5 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel6 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel7 As System.Web.UI.WebControls.Label
	''' <summary>
	''' Receives raw HTML anchors built by BuildAttachmentLinks, or the text No Attachments.
	''' </summary>
	Protected WithEvents ltCallAttachments As System.Web.UI.WebControls.Literal
	Protected WithEvents lblCustLabel8 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel9 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel10 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel11 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel12 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel13 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel14 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel15 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel16 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel17 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel18 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel19 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel20 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel21 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel22 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel23 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel24 As System.Web.UI.WebControls.Label
	Protected WithEvents imgCorporateLogo1 As System.Web.UI.WebControls.Image
	Protected WithEvents lblLabel1 As System.Web.UI.WebControls.Label
	Protected WithEvents lblLabel2 As System.Web.UI.WebControls.Label
	Protected WithEvents lblCustLabel1 As System.Web.UI.WebControls.Label

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	'NOTE: The following procedure is required by the Web Form Designer
	'It can be modified using the Web Form Designer.  
	'Do not modify it using the code editor.
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		Dim intCallID As Integer = 0
		Dim intActionCount, intAttachments As Integer
		intAttachments = 0
		intActionCount = 0
		Dim strClientEmail As String = String.Empty
		Dim strAliasEmail As String = String.Empty
		Dim blnAllowedCaller As Boolean = False
		intCallID = 0

		' Assign the connection string.
		oCallDetails.ConnectionString = strConnect
		oUtils.ConnectionString = strConnect

		' Verify that the user logged on successfully.
		If oClientSecurityCheck.RunCheck() Then
			' Assign the email address of the logged on user.
			strClientEmail = CType(Session("SYSTEM_USER"), ClientDetails).Email
			strAliasEmail = CType(Session("SYSTEM_USER"), ClientDetails).AliasEmail
		Else
			' Server.Transfer ends this request, so the Session cast above is only reached for a
			' user who passed RunCheck.
			Server.Transfer("logon1.aspx")
		End If

		blnCustomFilter = False
		blnCustomFilterFA = False

		' Full access is only read when CustomFilter is numeric and equals 1; for example,
		' CustomFilter 0 with CustomFilterFullAccess 1 leaves both flags False.
		If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("CustomFilter")) Then

			If CInt(System.Configuration.ConfigurationManager.AppSettings("CustomFilter")) = 1 Then
				blnCustomFilter = True

				If IsNumeric(System.Configuration.ConfigurationManager.AppSettings("CustomFilterFullAccess")) Then
					If CInt(System.Configuration.ConfigurationManager.AppSettings("CustomFilterFullAccess")) = 1 Then
						blnCustomFilterFA = True
					End If
				End If
			End If
		End If

		' A missing or non-numeric id leaves intCallID at 0, which skips all loading;
		' blnAllowedCaller then stays False and the user is denied unless full access is on.
		If Me.Page.IsPostBack = False Then

			If IsNumeric(Request.QueryString("callid")) Then
				intCallID = CInt(Request.QueryString("callid"))
			End If

		Else
			If IsNumeric(txtCallID.Value) Then
				intCallID = CInt(txtCallID.Value)
			End If

		End If

		If intCallID <> 0 Then

			' Get the call information.
			oCallDetails.CallID = intCallID

			' If the call cannot be loaded, access is refused regardless of the other settings.
			If oCallDetails.GetCallDetails Then

				blnAllowedCaller = False

				' With restrictions on, the comparisons run only inside the queue lookup; with
				' them off, the Else branch runs the same comparisons with no queue lookup.
				If intApplyQueueRestrictions = 1 Then

					Dim oQueueDetails As New AlreRen.belroLor.Library.QueueDetails
					oQueueDetails.ConnectionString = strConnect
					oQueueDetails.QueueID = oCallDetails.QueueID

					If oQueueDetails.GetQueueDetails Then

						If oQueueDetails.EnableClientAccess Then

							'Check if the logged on user was the call creator
							If Trim(oCallDetails.Email.ToUpper) = Trim(strClientEmail.ToUpper) Then
								blnAllowedCaller = True
							End If

							'Check if the current user was the secondary requestor(only if not allowed caller)
							If blnAllowedCaller = False And intAllowSecondaryRequestor = 1 Then

								If Trim(oCallDetails.ReqEmail.ToUpper) = Trim(strClientEmail.ToUpper) Then
									blnAllowedCaller = True
								End If
							End If

							' The alias email is only tried when it is non-empty and the user's
							' own email did not match.
							If blnAllowedCaller = False And strAliasEmail <> "" Then
								'Check if the logged on user was the call creator
								If Trim(oCallDetails.Email.ToUpper) = Trim(strAliasEmail.ToUpper) Then
									blnAllowedCaller = True
								End If

								'Check if the current user was the secondary requestor(only if not allowed caller)
								If blnAllowedCaller = False And intAllowSecondaryRequestor = 1 Then

									If Trim(oCallDetails.ReqEmail.ToUpper) = Trim(strAliasEmail.ToUpper) Then
										blnAllowedCaller = True
									End If
								End If
							End If

						End If

					End If

					oQueueDetails = Nothing

				Else
					'Check if the logged on user was the call creator
					If Trim(oCallDetails.Email.ToUpper) = Trim(strClientEmail.ToUpper) Then
						blnAllowedCaller = True
					End If

					'Check if the current user was the secondary requestor(only if not allowed caller)
					If blnAllowedCaller = False And intAllowSecondaryRequestor = 1 Then

						If Trim(oCallDetails.ReqEmail.ToUpper) = Trim(strClientEmail.ToUpper) Then
							blnAllowedCaller = True
						End If
					End If

					If blnAllowedCaller = False And strAliasEmail <> "" Then
						'Check if the logged on user was the call creator
						If Trim(oCallDetails.Email.ToUpper) = Trim(strAliasEmail.ToUpper) Then
							blnAllowedCaller = True
						End If

						'Check if the current user was the secondary requestor(only if not allowed caller)
						If blnAllowedCaller = False And intAllowSecondaryRequestor = 1 Then

							If Trim(oCallDetails.ReqEmail.ToUpper) = Trim(strAliasEmail.ToUpper) Then
								blnAllowedCaller = True
							End If
						End If
					End If
				End If

				' The allowed queue list can only take access away from a caller already allowed;
				' it never grants access.
				If blnAllowedCaller = True And strAllowedQueues <> "" Then
					'Check if the call's queue is present in the allowed queue list

					blnAllowedCaller = oClientSecurityCheck.CheckAllowedQueues(strAllowedQueues, oCallDetails.QueueID)

				End If


			Else
				blnAllowedCaller = False
			End If

			If blnAllowedCaller = True Or blnCustomFilterFA = True Then

				' Text that HTMLCheck does not judge to be HTML goes through
				' ConvertToSpecialChars, and each carriage return becomes <br>. A CRLF pair
				' therefore becomes <br> followed by the line feed. Text judged to be HTML is
				' shown unchanged.
				If oUtils.HTMLCheck(oCallDetails.Description) = False Then
					oCallDetails.Description = oUtils.ConvertToSpecialChars(oCallDetails.Description)
					oCallDetails.Description = Replace(oCallDetails.Description, vbCr, "<br>")
				End If

				If oUtils.HTMLCheck(oCallDetails.Solution) = False Then
					oCallDetails.Solution = oUtils.ConvertToSpecialChars(oCallDetails.Solution)
					oCallDetails.Solution = Replace(oCallDetails.Solution, vbCr, "<br>")
				End If

				oDateFormat.Region = intRegion
				strDateEntered = oDateFormat.DisplayFormat(oCallDetails.DateEntered)
				' CDate(Nothing) is DateTime.MinValue and serves as the unset marker. An unset due
				' date leaves strDueDate Nothing, while an unset estimated solution date gives an
				' empty string.
				If oCallDetails.DueDate <> CDate(Nothing) Then
					strDueDate = oDateFormat.DisplayFormat(oCallDetails.DueDate)
				End If
				If oCallDetails.EstSolDate = CDate(Nothing) Then
					strEstSolDate = ""
				Else
					strEstSolDate = oDateFormat.DisplayFormat(oCallDetails.EstSolDate)
				End If

				ltCallAttachments.Text = ""
				' Each nonzero action count contributes its links. The per-action No Attachments
				' text is dropped so that it never appears between real links, and a single No
				' Attachments is written only if nothing was added.
				For Each intActionCount In GetActionCounts(intCallID)
					If intActionCount <> 0 Then
						Dim strLinks As String = BuildAttachmentLinks(intActionCount)
						If strLinks <> "No Attachments" Then ltCallAttachments.Text = ltCallAttachments.Text & strLinks
					End If
				Next
				If ltCallAttachments.Text = "" Then
					ltCallAttachments.Text = "No Attachments"
				End If

				' Stored only when the call is shown, so a postback reloads the same call through
				' the IsPostBack branch.
				txtCallID.Value = intCallID.ToString

			End If

		End If

		' Labels are filled on every request, even when no call was loaded; labels 20 to 24 reuse
		' the keys SysLabel15 to SysLabel19.
		lblCustLabel2.Text = oGlobalSettings.SysLabels("SysLabel2")
		lblCustLabel3.Text = oGlobalSettings.SysLabels("SysLabel3")
		lblCustLabel4.Text = oGlobalSettings.SysLabels("SysLabel4")
		lblCustLabel5.Text = oGlobalSettings.SysLabels("SysLabel5")
		lblCustLabel6.Text = oGlobalSettings.SysLabels("SysLabel6")
		lblCustLabel7.Text = oGlobalSettings.SysLabels("SysLabel7")
		lblCustLabel8.Text = oGlobalSettings.SysLabels("SysLabel8")
		lblCustLabel9.Text = oGlobalSettings.SysLabels("SysLabel9")
		lblCustLabel10.Text = oGlobalSettings.SysLabels("SysLabel10")
		lblCustLabel11.Text = oGlobalSettings.SysLabels("SysLabel11")
		lblCustLabel12.Text = oGlobalSettings.SysLabels("SysLabel12")
		lblCustLabel13.Text = oGlobalSettings.SysLabels("SysLabel13")
		lblCustLabel14.Text = oGlobalSettings.SysLabels("SysLabel14")
		lblCustLabel15.Text = oGlobalSettings.SysLabels("SysLabel15")
		lblCustLabel16.Text = oGlobalSettings.SysLabels("SysLabel16")
		lblCustLabel17.Text = oGlobalSettings.SysLabels("SysLabel17")
		lblCustLabel18.Text = oGlobalSettings.SysLabels("SysLabel18")
		lblCustLabel19.Text = oGlobalSettings.SysLabels("SysLabel19")
		lblCustLabel20.Text = oGlobalSettings.SysLabels("SysLabel15")
		lblCustLabel21.Text = oGlobalSettings.SysLabels("SysLabel16")
		lblCustLabel22.Text = oGlobalSettings.SysLabels("SysLabel17")
		lblCustLabel23.Text = oGlobalSettings.SysLabels("SysLabel18")
		lblCustLabel24.Text = oGlobalSettings.SysLabels("SysLabel19")

		' The transfer comes after the labels are set, and because Server.Transfer ends the
		' request, DataBind below does not run for a denied user.
		If Not blnCustomFilterFA Then
			If Not blnAllowedCaller Then
				'Redirect user to 403 HTTP Error - Forbidden
				Server.Transfer("denied.aspx")
			End If
		End If

		' Evaluates the binding expressions in the markup after the date fields and the call
		' details have been filled.
		Me.Page.DataBind()

	End Sub

	''' <summary>
	''' Returns one table of the attachments stored under a single ActionCount, ordered by SeqNum;
	''' the action count is passed as a parameter, not concatenated into the SQL.
	''' </summary>
	Public Function GetAttachmentList(ByVal intActionCount As Integer) As DataSet

		Dim oSQL As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
		Dim strSQL As String = String.Empty
		Dim DS As New DataSet

		oSQL = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

		strSQL = "SELECT SeqNum, FileName, FileSize, SiteID FROM tbl_CallAuditAttach WHERE ActionCount = @ActionCount ORDER BY SeqNum"

		Dim oCmd As System.Data.Common.DbCommand = oSQL.GetSqlStringCommand(strSQL)
		oSQL.AddInParameter(oCmd, "@ActionCount", DbType.Int32, intActionCount)

		DS = oSQL.ExecuteDataSet(oCmd)

		oSQL = Nothing

		Return DS

	End Function

	''' <summary>
	''' An action count of -1 skips the query and yields No Attachments. Otherwise each row with a
	''' non-null SeqNum and Filename becomes an anchor to getattachment.aspx carrying siteid,
	''' recordtypeid=1, actioncount and seqnum. Rows missing either value are skipped.
	''' </summary>
	Public Function BuildAttachmentLinks(ByVal intActionCount As Integer) As String

		Dim strAuditAttachments As String = ""
		Dim intAttachmentCount As Integer = 0
		Dim intSeqNum As Integer = 0
		Dim strFileSize As String = ""
		Dim intFileSize As Integer = 0
		Dim intSiteID As Integer = 0
		Dim strSiteID As String = ""
		Dim ds As New DataSet
		Dim i As Integer = 0

		If intActionCount <> -1 Then

			ds.Clear()
			ds = GetAttachmentList(intActionCount)

			For i = 0 To ds.Tables(0).Rows.Count - 1

				If Not IsDBNull(ds.Tables(0).Rows(i).Item("SeqNum")) Then
					intSeqNum = CInt(ds.Tables(0).Rows(i).Item("SeqNum"))
				Else
					intSeqNum = -1
				End If

				If Not IsDBNull(ds.Tables(0).Rows(i).Item("FileSize")) Then
					intFileSize = CInt(ds.Tables(0).Rows(i).Item("FileSize"))
				Else
					intFileSize = 0
				End If

				strFileSize = ""

				' Sizes up to 1024 show in bytes, and a null size shows as (0 bytes). Larger sizes
				' are divided by 1024 and rounded by CInt, which rounds halves to even: 1536 gives
				' 1.5 and "(2 KB)", while 2560 gives 2.5 and also "(2 KB)".
				If intFileSize <= 1024 Then
					'Use Bytes

					strFileSize = "(" & intFileSize.ToString & " bytes)"
				Else
					'Use K

					strFileSize = "(" & CInt(intFileSize / 1024).ToString & " KB)"

				End If

				' A null SiteID leaves the siteid parameter empty in the link.
				If Not IsDBNull(ds.Tables(0).Rows(i).Item("SiteID")) Then
					intSiteID = CInt(ds.Tables(0).Rows(i).Item("SiteID"))
					strSiteID = intSiteID.ToString
				Else
					strSiteID = ""
				End If

				If intSeqNum <> -1 Then

					If Not IsDBNull(ds.Tables(0).Rows(i).Item("Filename")) Then

						' The file name is HTML-encoded before it goes into the link text; the
						' attributes are written with single quotes here.
						strAuditAttachments = strAuditAttachments & "<a href='getattachment.aspx?siteid=" & strSiteID & _
						 "&recordtypeid=1&actioncount=" & intActionCount.ToString & "&seqnum=" & intSeqNum.ToString & _
						 "' target='_blank'><img src='images/attach1.gif' width='15' height='16' border='0' alt='Click to view attachment, right-click to save' hspace='2' vspace='0'>" & _
						 System.Web.HttpUtility.HtmlEncode(CStr(ds.Tables(0).Rows(i).Item("Filename"))) & "&nbsp;" & strFileSize & "</a>&nbsp;"

						intAttachmentCount = intAttachmentCount + 1

					End If

				End If

			Next

		End If

		ds.Dispose()
		ds = Nothing

		If strAuditAttachments = "" Then
			strAuditAttachments = "No Attachments"
		Else
			' Every single quote in the assembled string becomes a double quote, turning the
			' single-quoted attributes above into double-quoted ones.
			strAuditAttachments = Replace(strAuditAttachments, "'", Chr(34))
		End If

		Return strAuditAttachments

	End Function

	''' <summary>
	''' Collects the ActionCount of each audit row for the call whose ActionID equals
	''' ACTION_ADD_ATTACHMENT, skipping nulls. The query has no ORDER BY, so the links appear in
	''' whatever order the database returns the rows.
	''' </summary>
	Public Function GetActionCounts(ByVal intCallID As Integer) As List(Of Integer)

		Dim oSQL As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
		Dim oDR As SqlClient.SqlDataReader
		Dim strSQL As String = String.Empty
		Dim lstActionCounts As New List(Of Integer)

		oSQL = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

		' The call id is passed as a parameter; only the integer constant is concatenated into the
		' SQL text.
		strSQL = "SELECT ActionCount FROM tbl_CallAudit WHERE CallID = @CallID AND ActionID = " & ACTION_ADD_ATTACHMENT.ToString

		Dim oCmd As System.Data.Common.DbCommand = oSQL.GetSqlStringCommand(strSQL)
		oSQL.AddInParameter(oCmd, "@CallID", DbType.Int32, intCallID)

		oDR = CType(oSQL.ExecuteReader(oCmd), System.Data.SqlClient.SqlDataReader)

		While oDR.Read
			If Not IsDBNull(oDR.Item("ActionCount")) Then
				lstActionCounts.Add(CInt(oDR.Item("ActionCount")))
			End If
		End While

		oDR.Close()
		oDR = Nothing

		oSQL = Nothing

		Return lstActionCounts

	End Function

	''' <summary>
	''' DateEntered, DueDate and EstSolDate expose the date strings that Page_Load formats, so the
	''' markup can read them during DataBind.
	''' </summary>
	Public Property DateEntered() As String
		Get
			Return strDateEntered
		End Get
		Set(ByVal Value As String)
			strDateEntered = Value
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

	Public Property EstSolDate() As String
		Get
			Return strEstSolDate
		End Get
		Set(ByVal Value As String)
			strEstSolDate = Value
		End Set
	End Property

End Class
