' Lets an administrator create or edit a survey form and manage its questions, all on one page.
' Each request first runs a security check, then, on postback, reads the hidden field hdnCancelQ
' to choose one action: save the form details, delete a question, or add/update a question. After
' that it clears the question inputs, rebuilds the response-type and currency dropdowns, and
' rebinds the question grid. State shared across methods: strConnect must be set in Page_Load
' before any database method runs. intNumQuestions must be set before dgQuestions.DataBind,
' because Bound_Data reads it for every row. hdnFormID carries the current form's ID between
' postbacks.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

''' <summary>
''' Code-behind for the survey management page; the hidden inputs below carry the page's state and
''' intent between browser and server.
''' </summary>
Public Class manage_survey
    Inherits System.Web.UI.Page

#Region "Web Form Controls"
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnTabID As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Holds the current FormID across postbacks; it is filled from the query string on first load,
    ''' or from the new row's identity after an insert.
    ''' </summary>
    Protected WithEvents hdnFormID As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' ID of the question being edited or deleted; ClearQuestionFields resets it to "0" after each
    ''' postback.
    ''' </summary>
    Protected WithEvents hdnQuestionID As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Action selector set by client script: a non-numeric value saves the form, 2 deletes the
    ''' question in hdnQuestionID, and any other number adds or updates a question.
    ''' </summary>
    Protected WithEvents hdnCancelQ As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtCreated As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtDescription As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents txtUpdated As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents chkPublish As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkSecure As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkDisplayUser As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkAllowMultiple As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtNotes As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents txtHeaderTemplate As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents txtFooterTemplate As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents txtQuestion As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selResponseType As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents chkRequired As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtErrorMessage As System.Web.UI.HtmlControls.HtmlTextArea
    ''' <summary>
    ''' The numeric suffix on these question inputs matches the ResponseTypeID whose branch reads
    ''' them; for example, txtMaxChars2 is read only when the response type is 2.
    ''' </summary>
    Protected WithEvents txtMaxChars2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtDefault2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtStyle2 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents chkHTML3 As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtStyle3 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents radCheck As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents radSelect As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents radRadio As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents txtChoices4 As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents chkOptional4 As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkHorizontal As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtOtherText4 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtStyle4 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtMin5 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtMax5 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selDecimals5 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtDefault5 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents chkPercent5 As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtStyle5 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtMin6 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtMax6 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selDecimals6 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtDefault6 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selCurrencyFormat6 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtStyle6 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents chkDateOnly7 As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtDefault7 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents chkCurrent7 As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtStyle7 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selDefault8 As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnQuestion As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCancelQ As System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Bound_Data handles each row of this grid, giving it order dropdowns and client-side edit and
    ''' delete hooks.
    ''' </summary>
    Protected WithEvents dgQuestions As System.Web.UI.WebControls.DataGrid
    Protected WithEvents ifmPreview As System.Web.UI.HtmlControls.HtmlIframe
    Protected WithEvents btnSave As System.Web.UI.HtmlControls.HtmlInputSubmit
    Protected WithEvents btnCancel As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divErrors As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblErrorMessage As System.Web.UI.WebControls.Label
#End Region

#Region "Declarations"
    ''' <summary>
    ''' Survey data connection string, assigned at the start of Page_Load and used by every database
    ''' method below.
    ''' </summary>
    Private strConnect As String = String.Empty
    Private strSQL As String
    Protected WithEvents txtMin7 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtMax7 As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selDecimals7 As System.Web.UI.HtmlControls.HtmlSelect
    ''' <summary>
    ''' Row count of the last question query; it sets how many positions each row's order dropdown
    ''' offers.
    ''' </summary>
    Private intNumQuestions As Integer = 0
    ''' <summary>
    ''' oUserDetails is replaced by the security check's user in Page_Load; its UserID is stored as
    ''' creator and updater on saved forms and questions.
    ''' </summary>
    Private oUserDetails As New UserDetails, oGlobalSettings As New GlobalSettings
#End Region

#Region " Web Form Designer Generated Code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents btnView As System.Web.UI.HtmlControls.HtmlInputButton

    Private designerPlaceholderDeclaration As System.Object
#End Region

#Region "Control Events"
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strFirstDate As String = Now.ToString
        ' Survey tables use this connection; the security check below is given a different
        ' setting, GlobalSettings.ConnectionString.
        strConnect = oGlobalSettings.VersaSurveyDSN
        divErrors.Visible = False
        'Security Check
        Dim oSecCheck As New SecurityCheck
        oSecCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Both a failed check and a non-administrator are redirected. Response.Redirect with one
        ' argument ends the response, so nothing below runs for them.
        If oSecCheck.RunCheck Then
            If Not oSecCheck.IsAdministrator Then
                Response.Redirect("../../denied.aspx") 'redirect to access denied page
            End If
            oUserDetails = oSecCheck.UserDetails
        Else
            Response.Redirect("../../denied.aspx") 'redirect to access denied page
        End If

        If Page.IsPostBack = False Then
            'Run code that should be run only on the original load of the page
            If IsNumeric(Request.QueryString("FormID")) Then
                hdnFormID.Value = Request.QueryString("FormID")
                If Not GetFormDetails() Then
                    divErrors.Visible = True
                    lblErrorMessage.Text = "Error retrieving survey details"
                Else
                    btnCancel.Value = "Close"
                End If
            Else
                ' A new survey has no FormID to attach questions to, so the question button stays
                ' hidden until the first successful save shows it.
                btnQuestion.Visible = False
            End If
        Else
            'Run the code that should be run only on post backs
            If IsNumeric(hdnCancelQ.Value) = False Then
                If SaveFormDetails() Then
                    btnCancel.Value = "Close"
                    btnQuestion.Visible = True
                End If
            Else
                If CType(hdnCancelQ.Value, Integer) = 2 Then
                    DeleteQuestion()
                Else
                    AddUpdateQuestion()
                End If

            End If
            ' Runs after every postback action, including a plain form save, so the question
            ' editor is always left blank.
            ClearQuestionFields()
        End If
        ' Both lists are cleared and refilled on every request, after the postback logic has
        ' already read their posted values.
        Display_ResponseType()
        Display_CurrencyFormat()
        'Retrieve and display questions
        If IsNumeric(hdnFormID.Value) Then
            Dim db = New SqlDatabase(strConnect)
            ' The inner join drops any question whose ResponseTypeID has no row in
            ' tbl_VSCTResponseTypes, and ORDER BY SeqOrder sets the grid order.
            strSQL = "Select QuestionID, Question, ResponseType, SeqOrder From tbl_VSCTQuestions INNER JOIN tbl_VSCTResponseTypes ON tbl_VSCTResponseTypes.ResponseTypeID = tbl_VSCTQuestions.ResponseTypeID  Where FormID = " & CInt(hdnFormID.Value) & " ORDER BY SeqOrder"
            Dim oResults As DataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
            ' Must be set before DataBind, because Bound_Data reads it while each row is bound.
            intNumQuestions = oResults.Tables(0).Rows.Count
            dgQuestions.DataSource = oResults.Tables(0).DefaultView
            dgQuestions.DataBind()
        End If

    End Sub


#End Region

#Region "Update Database"

    ''' <summary>
    ''' Collects the question editor's inputs and passes them all to
    ''' survey_service.AddQuestionToForm. Only the inputs for the selected response type are read;
    ''' every other parameter keeps its default of 0, "" or False.
    ''' </summary>
    Sub AddUpdateQuestion()
        Dim intFormID As Integer = CType(hdnFormID.Value, Integer)
        Dim intQuestionID As Integer = 0
        ' A blank or non-numeric hidden ID is sent as 0.
        If IsNumeric(hdnQuestionID.Value) Then intQuestionID = CType(hdnQuestionID.Value, Integer)
        Dim strQuestion As String = txtQuestion.Value
        ' The response type selects which typed panel below is read; a non-numeric value makes
        ' this conversion throw.
        Dim intResponseTypeID As Integer = CType(selResponseType.Value, Integer)
        Dim blnRequired As Boolean = chkRequired.Checked
        Dim strErrorMessage As String = txtErrorMessage.Value
        Dim blnDateOnly As Boolean = False
        Dim dblMin As Double = 0
        Dim dblMax As Double = 0
        Dim intDecimals As Integer = 0
        Dim blnPercent As Boolean = False
        Dim intCurrencyFormatID As Integer = 0
        Dim strChoices As String = ""
        Dim strResponseStyle As String = ""
        Dim blnOptional As Boolean = False
        Dim strOtherText As String = ""
        Dim blnHorizontal As Boolean = False
        Dim strTextStyle As String = ""
        Dim blnHasHTML As Boolean = False
        Dim intMaxChars As Integer = 0
        Dim strDefault As String = ""
        Dim intCreatedBy As Integer = oUserDetails.UserID
        Dim intUpdatedBy As Integer = oUserDetails.UserID

        ' Response type IDs 2 to 8 come from tbl_VSCTResponseTypes through Display_ResponseType;
        ' any other ID sends only the common fields.
        Select Case intResponseTypeID
            Case 2
                strTextStyle = txtStyle2.Value
                ' A maximum that is empty or not numeric is stored as 0.
                If IsNumeric(txtMaxChars2.Value) Then intMaxChars = CType(txtMaxChars2.Value, Integer)
                strDefault = txtDefault2.Value
            Case 3
                strTextStyle = txtStyle3.Value
                blnHasHTML = chkHTML3.Checked
            Case 4
                strTextStyle = txtStyle4.Value
                strChoices = txtChoices4.Value
                ' The first checked option wins, in the order checkbox, radio, select; with none
                ' checked, the response style stays "".
                If radCheck.Checked Then
                    strResponseStyle = "CHECKBOX"
                ElseIf radRadio.Checked Then
                    strResponseStyle = "RADIO"
                ElseIf radSelect.Checked Then
                    strResponseStyle = "SELECT"
                End If
                blnOptional = chkOptional4.Checked
                strOtherText = txtOtherText4.Value
                blnHorizontal = chkHorizontal.Checked
            Case 5
                strTextStyle = txtStyle5.Value
                ' Empty or non-numeric bounds stay 0, so entering only a maximum of 10 sends min 0
                ' and max 10.
                If IsNumeric(txtMin5.Value) Then dblMin = CType(txtMin5.Value, Double)
                If IsNumeric(txtMax5.Value) Then dblMax = CType(txtMax5.Value, Double)
                If IsNumeric(selDecimals5.Value) Then intDecimals = CType(selDecimals5.Value, Integer)
                strDefault = txtDefault5.Value
                blnPercent = chkPercent5.Checked
            Case 6
                strTextStyle = txtStyle6.Value
                If IsNumeric(txtMin6.Value) Then dblMin = CType(txtMin6.Value, Double)
                If IsNumeric(txtMax6.Value) Then dblMax = CType(txtMax6.Value, Double)
                If IsNumeric(selDecimals6.Value) Then intDecimals = CType(selDecimals6.Value, Integer)
                strDefault = txtDefault6.Value
                If IsNumeric(selCurrencyFormat6.Value) Then intCurrencyFormatID = CType(selCurrencyFormat6.Value, Integer)
            Case 7
                strTextStyle = txtStyle7.Value
                blnDateOnly = chkDateOnly7.Checked
                ' "NOW" is stored as a marker for the current date in place of a fixed date.
                If chkCurrent7.Checked Then
                    strDefault = "NOW"
                Else
                    ' Only text that parses as a date is kept, and it is rewritten in the server
                    ' culture's date format; text that does not parse leaves the default empty.
                    If IsDate(txtDefault7.Value) Then strDefault = CStr(CDate(txtDefault7.Value))
                End If
            Case 8
                strDefault = selDefault8.Value
        End Select

        Dim oService As New survey_service
        oService.AddQuestionToForm(intFormID, intQuestionID, strQuestion, intResponseTypeID, blnDateOnly, dblMin, dblMax, intDecimals, blnPercent, intCurrencyFormatID, strChoices, strResponseStyle, blnOptional, strOtherText, blnHorizontal, strTextStyle, blnRequired, strErrorMessage, blnHasHTML, intMaxChars, strDefault, intCreatedBy, intUpdatedBy)
    End Sub

    ''' <summary>
    ''' Removes the selected question and then renumbers the form's remaining questions so SeqOrder
    ''' stays continuous from 1.
    ''' </summary>
    Sub DeleteQuestion()
        Dim db = New SqlDatabase(strConnect)
        strSQL = "Delete From tbl_VSCTQuestions WHERE FormID = " & CInt(hdnFormID.Value) & " AND QuestionID = " & CInt(hdnQuestionID.Value)
        db.ExecuteNonQuery(CommandType.Text, strSQL)
        strSQL = "Select * From tbl_VSCTQuestions WHERE FormID = " & CInt(hdnFormID.Value) & " ORDER BY SeqOrder"
        Dim i As Integer
        Dim strUpdate As String
        Dim oResults As DataSet = db.ExecuteDataSet(CommandType.Text, strSQL)
        ' Each remaining row gets its position plus one in SeqOrder order. For example, if
        ' SeqOrder 1, 2, 3, 4 loses question 2, the rows that were 1, 3 and 4 become 1, 2 and 3.
        For i = 0 To oResults.Tables(0).Rows.Count - 1
            strUpdate = "Update tbl_VSCTQuestions Set SeqOrder = " & (i + 1) & " WHERE QuestionID = " & CInt(oResults.Tables(0).Rows(i).Item("QuestionID"))
            db.ExecuteNonQuery(CommandType.Text, strUpdate)
        Next
        oResults = Nothing
    End Sub

#End Region

#Region "Methods"
    ''' <summary>
    ''' Resets the question editor after a postback. Only the panel of the currently selected
    ''' response type is cleared, and then the selector goes back to its first item.
    ''' </summary>
    Sub ClearQuestionFields()
        hdnQuestionID.Value = "0"
        txtQuestion.Value = ""
        ' Emptying the action field means a later submit with no question action set is handled as
        ' a form save.
        hdnCancelQ.Value = ""
        chkRequired.Checked = False
        txtErrorMessage.Value = ""
        ' With no numeric response type selected, only the common fields above are reset and the
        ' selector keeps its index.
        If IsNumeric(selResponseType.Value) Then
            Select Case CType(selResponseType.Value, Integer)
                Case 2
                    txtStyle2.Value = ""
                    txtMaxChars2.Value = ""
                    txtDefault2.Value = ""
                Case 3
                    txtStyle3.Value = ""
                    chkHTML3.Checked = False
                Case 4
                    txtStyle4.Value = ""
                    txtChoices4.Value = ""
                    chkOptional4.Checked = False
                    chkHorizontal.Checked = False
                    txtOtherText4.Value = ""
                    radCheck.Checked = False
                    radRadio.Checked = False
                    radSelect.Checked = False
                Case 5
                    txtStyle5.Value = ""
                    txtMin5.Value = ""
                    txtMax5.Value = ""
                    selDecimals5.SelectedIndex = 0
                    txtDefault5.Value = ""
                    chkPercent5.Checked = False
                Case 6
                    txtStyle6.Value = ""
                    txtMin6.Value = ""
                    txtMax6.Value = ""
                    selDecimals6.SelectedIndex = 0
                    txtDefault6.Value = ""

                    selCurrencyFormat6.SelectedIndex = 0
                Case 7
                    txtStyle7.Value = ""
                    chkDateOnly7.Checked = False
                    txtDefault7.Value = ""
                    chkCurrent7.Checked = False
                Case 8
                    selDefault8.SelectedIndex = 0
            End Select
            selResponseType.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Loads the form row identified by hdnFormID into the page fields through SurveyDetails. It
    ''' returns False when that lookup fails, leaving the fields untouched.
    ''' </summary>
    Function GetFormDetails() As Boolean
        Dim blnReturn As Boolean = False
        Dim oDetails As New SurveyDetails
        oDetails.ConnectionString = strConnect
        oDetails.FormID = CType(hdnFormID.Value, Integer)
        If oDetails.GetFormDetails Then
            blnReturn = True
            txtName.Value = oDetails.FormName
            txtDescription.Value = oDetails.FormDescription
            txtNotes.Value = oDetails.Notes
            txtHeaderTemplate.Value = oDetails.HeaderTemplate
            txtFooterTemplate.Value = oDetails.FooterTemplate
            chkPublish.Checked = oDetails.Publish
            chkSecure.Checked = oDetails.Secure
            chkDisplayUser.Checked = oDetails.ShowUsernameInResults
            chkAllowMultiple.Checked = oDetails.AllowMultipleResponses
            ' ToLocalTime converts the stored values for display; a DateTime with an unspecified
            ' kind is treated as UTC by this conversion.
            txtCreated.Value = CStr(oDetails.DateEntered.ToLocalTime)
            txtUpdated.Value = CStr(oDetails.LastUpdated.ToLocalTime)
        End If
        Return blnReturn
    End Function

    ''' <summary>
    ''' Writes the form fields to tbl_VSCTForms: an UPDATE when hdnFormID is above 0, otherwise an
    ''' INSERT that also returns the new FormID. It returns False if any step throws, and shows the
    ''' error on the page.
    ''' </summary>
    Function SaveFormDetails() As Boolean
        Dim blnReturn As Boolean = True
        Dim db = New SqlDatabase(strConnect)
        Try
            'Update record
            If CInt(hdnFormID.Value) > 0 Then
                strSQL = "UPDATE tbl_VSCTForms Set FormName = @FormName, FormDescription = @FormDescription, Notes = @Notes, HeaderTemplate = @HeaderTemplate, FooterTemplate = @FooterTemplate, LastUpdated = @LastUpdated, UpdatedBy = @UpdatedBy, ShowUser = @ShowUser, MultipleResponse = @MultipleResponse, Secure = @Secure, Publish = @Publish  WHERE FormID = " & CInt(hdnFormID.Value)
                Dim cmdDB As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(cmdDB, "FormName", SqlDbType.NVarChar, txtName.Value)
                db.AddInParameter(cmdDB, "FormDescription", SqlDbType.NVarChar, txtDescription.Value)
                db.AddInParameter(cmdDB, "Notes", SqlDbType.NVarChar, txtNotes.Value)
                db.AddInParameter(cmdDB, "HeaderTemplate", SqlDbType.NVarChar, txtHeaderTemplate.Value)
                db.AddInParameter(cmdDB, "FooterTemplate", SqlDbType.NVarChar, txtFooterTemplate.Value)
                ' The timestamp is the server's local time, passed as text in year-first format
                ' for the DateTime parameter.
                db.AddInParameter(cmdDB, "LastUpdated", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
                db.AddInParameter(cmdDB, "UpdatedBy", SqlDbType.Int, oUserDetails.UserID)
                db.AddInParameter(cmdDB, "ShowUser", SqlDbType.Bit, chkDisplayUser.Checked)
                db.AddInParameter(cmdDB, "MultipleResponse", SqlDbType.Bit, chkAllowMultiple.Checked)
                db.AddInParameter(cmdDB, "Secure", SqlDbType.Bit, chkSecure.Checked)
                db.AddInParameter(cmdDB, "Publish", SqlDbType.Bit, chkPublish.Checked)
                db.ExecuteNonQuery(cmdDB)
                cmdDB.Dispose()
                cmdDB = Nothing
                db = Nothing
            Else
                Dim strFields As String = "(FormName, FormDescription, Notes, HeaderTemplate, FooterTemplate, DateEntered, LastUpdated, CreatedBy, UpdatedBy, ShowUser, MultipleResponse, Secure, Publish)"
                Dim strValues As String = "(@FormName, @FormDescription, @Notes, @HeaderTemplate, @FooterTemplate, @DateEntered, @LastUpdated, @CreatedBy, @UpdatedBy, @ShowUser, @MultipleResponse, @Secure, @Publish)"
                ' The INSERT and the SELECT run as one batch. @@IDENTITY gives the last identity
                ' created in this session, so the reader's single row holds the new FormID.
                strSQL = "INSERT INTO tbl_VSCTForms " & strFields & " Values " & strValues & "SELECT FormID FROM tbl_VSCTForms WHERE FormID = @@IDENTITY"
                Dim cmdDB As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(cmdDB, "FormName", SqlDbType.NVarChar, txtName.Value)
                db.AddInParameter(cmdDB, "FormDescription", SqlDbType.NVarChar, txtDescription.Value)
                db.AddInParameter(cmdDB, "Notes", SqlDbType.NVarChar, txtNotes.Value)
                db.AddInParameter(cmdDB, "HeaderTemplate", SqlDbType.NVarChar, txtHeaderTemplate.Value)
                db.AddInParameter(cmdDB, "FooterTemplate", SqlDbType.NVarChar, txtFooterTemplate.Value)
                db.AddInParameter(cmdDB, "DateEntered", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
                db.AddInParameter(cmdDB, "LastUpdated", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
                db.AddInParameter(cmdDB, "CreatedBy", SqlDbType.Int, oUserDetails.UserID)
                db.AddInParameter(cmdDB, "UpdatedBy", SqlDbType.Int, oUserDetails.UserID)
                db.AddInParameter(cmdDB, "ShowUser", SqlDbType.Bit, chkDisplayUser.Checked)
                db.AddInParameter(cmdDB, "MultipleResponse", SqlDbType.Bit, chkAllowMultiple.Checked)
                db.AddInParameter(cmdDB, "Secure", SqlDbType.Bit, chkSecure.Checked)
                db.AddInParameter(cmdDB, "Publish", SqlDbType.Bit, chkPublish.Checked)
                Dim myReader As SqlDataReader = CType(db.ExecuteReader(cmdDB), SqlDataReader)
                ' The FormID is written back to the hidden field so later postbacks take the
                ' UPDATE branch, and the question grid can load.
                If myReader.Read Then
                    hdnFormID.Value = CStr(myReader("FormID"))
                End If
                myReader.Close()
                myReader = Nothing
                cmdDB.Dispose()
                cmdDB = Nothing
            End If
        Catch err As Exception
            divErrors.Visible = True
            ' Shows the exception's source and message, plus the full inner exception when there
            ' is one.
            lblErrorMessage.Text = "Source: " & err.Source & "<br>Message: " & err.Message & "<br/>" & If(err.InnerException IsNot Nothing, err.InnerException.ToString, "")
            blnReturn = False
        End Try
        db = Nothing
        ' Reloads the stored values into the fields whether or not the save succeeded; its own
        ' result is ignored here.
        GetFormDetails()
        Return blnReturn
    End Function

    ''' <summary>
    ''' Fills the response-type selector from tbl_VSCTResponseTypes. Option values are the
    ''' ResponseTypeIDs that the Select Case blocks above branch on, and option text is the type's
    ''' name.
    ''' </summary>
    Sub Display_ResponseType()
        selResponseType.Items.Clear()
        Dim db = New SqlDatabase(strConnect)
        strSQL = "SELECT * FROM tbl_VSCTResponseTypes"
        Dim myReader As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        While myReader.Read
            selResponseType.Items.Add(New ListItem(CStr(myReader("ResponseType")), CStr(myReader("ResponseTypeID"))))
        End While
        myReader.Close()
        myReader = Nothing
    End Sub

    ''' <summary>
    ''' Builds each currency option label as PreSymbol, then CountryName, then PostSymbol. A null
    ''' symbol column is skipped, so a row with only a PreSymbol shows that symbol directly before
    ''' the country name.
    ''' </summary>
    Sub Display_CurrencyFormat()
        selCurrencyFormat6.Items.Clear()
        Dim db = New SqlDatabase(strConnect)
        strSQL = "SELECT * From tbl_VSCTCurrencyFormat "
        Dim strSymbol As String
        Dim myReader As SqlDataReader = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        While myReader.Read
            strSymbol = CStr(myReader("CountryName"))
            If Not IsDBNull(myReader("PreSymbol")) Then
                strSymbol = CStr(myReader("PreSymbol")) & strSymbol
            End If
            If Not IsDBNull(myReader("PostSymbol")) Then
                strSymbol = strSymbol & CStr(myReader("PostSymbol"))
            End If
            ' HtmlDecode turns symbols stored as HTML entities into characters, so "&euro;" is
            ' shown as "€".
            selCurrencyFormat6.Items.Add(New ListItem(Server.HtmlDecode(strSymbol), CStr(myReader("CurrencyFormatID"))))
        End While
        myReader.Close()
        myReader = Nothing
    End Sub

#End Region

#Region "Events"
    ''' <summary>
    ''' Runs for each grid row as it binds. It wires client-side click, double-click and delete
    ''' hooks with the row's QuestionID, and builds the row's order dropdown. Header and footer rows
    ''' are skipped.
    ''' </summary>
    Sub Bound_Data(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs) Handles dgQuestions.ItemDataBound
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim myData As DataRowView = CType(objArgs.Item.DataItem, DataRowView)
            Dim oLblQuestion As Label = CType(objArgs.Item.FindControl("lblQuestion"), Label)
            Dim oddlOrder As DropDownList = CType(objArgs.Item.FindControl("selOrder"), DropDownList)
            Dim oBtnDel As Button = CType(objArgs.Item.FindControl("btnDelete"), Button)
            objArgs.Item.Attributes("onmouseover") = "this.style.cursor='default'"
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this)"
            objArgs.Item.Attributes("ondblclick") = "CmdEditRecord(" & CInt(myData("QuestionID")) & ")"
            Dim oCommon As New AlreRen.belroLor.Library.utils1
            ' The question may hold HTML, so it is reduced to plain text before it is shown in the
            ' grid.
            oLblQuestion.Text = oCommon.HTMLToPlainText(CStr(myData("Question")))
            ' Offers every position from 1 to the question count and preselects the row's own
            ' SeqOrder. With 3 questions and SeqOrder 2, the items are 1, 2 and 3, and item index
            ' 1 ("2") is selected. A SeqOrder outside that range leaves nothing selected.
            For intLoop As Integer = 1 To intNumQuestions
                oddlOrder.Items.Add(New ListItem(intLoop.ToString, intLoop.ToString))
                If intLoop = CType(myData("SeqOrder"), Integer) Then
                    oddlOrder.Items(intLoop - 1).Selected = True
                End If
            Next
            oBtnDel.Text = "Delete"
            ' The button only calls client script with the QuestionID; the delete itself comes
            ' back as a postback with hdnCancelQ set to 2.
            oBtnDel.Attributes("onclick") = "cmdDeleteRecord(" & CInt(myData("QuestionID")) & ")"
        End If

    End Sub

#End Region

End Class
