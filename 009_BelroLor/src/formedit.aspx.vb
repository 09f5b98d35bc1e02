' Lets an administrator create or edit a form record and manage the questions attached to it.
' Page_Load runs the security check, then on first load either fills the form fields through
' GetFormDetails or stamps a creation time for a new form. On postback, the hidden hdnCancelQ
' value picks one of three actions: save the form (SaveFormDetails), delete a question, or save a
' question through FormServices. The question fields are cleared afterwards. Each request then
' rebuilds both dropdowns and, when hdnFormID holds a number, rebinds the question grid, with
' Bound_Data filling each row. hdnFormID carries the form's identity between requests, and
' intNumQuestions must be set before the grid binds.
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Public Class NewForm
    Inherits System.Web.UI.Page

    Private intRegion As Integer = 0

    ''' <summary>
    ''' Set from FCTDSN in Page_Load and used for every SqlDatabase in this page, so the helper
    ''' methods only work once Page_Load has assigned it.
    ''' </summary>
    Private strConnect As String = ""
    ''' <summary>
    ''' Shared scratch text for queries; each method overwrites it before running its own statement.
    ''' </summary>
    Private strSQL As String
    ''' <summary>
    ''' Row count of the question query in Page_Load; Bound_Data uses it as the number of choices in
    ''' every row's order dropdown.
    ''' </summary>
    Private intNumQuestions As Integer = 0
    ''' <summary>
    ''' Gets its UserID only after the security check passes; that ID is written as CreatedBy and
    ''' UpdatedBy for forms and questions.
    ''' </summary>
    Private oUserDetails As New UserDetails()

    Public oGlobalSettings As New GlobalSettings()
    ''' <summary>
    ''' Built in Page_Load; converts dates between the display format shown in text boxes and the
    ''' format passed to the database.
    ''' </summary>
    Private objDateFormat As DateFormatTools

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub
    Protected WithEvents btnView As System.Web.UI.HtmlControls.HtmlInputButton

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
    ''' The order matters: security runs first, then the postback action, then the dropdown rebuild,
    ''' and the question grid binds last.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' *** Get Connection Info ***
        strConnect = oGlobalSettings.FCTDSN
        intRegion = oGlobalSettings.Region

        ' Server time is captured once as text; it is only used as the creation stamp shown for a
        ' new form.
        Dim dtNow As String = Format(Now, "yyyy/MM/dd HH:mm:ss") 'get current time
        objDateFormat = New DateFormatTools(oGlobalSettings.ConnectionString) 'Set date format

        ' Errors are hidden on every request, and later steps show them again only when something
        ' fails.
        divErrors.Visible = False   'hide error message area
        '----Check Security Level----
        Dim objSecurityCheck As New SecurityCheck()
        objSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString

        ' A failed check or a non-administrator is redirected; Response.Redirect ends the request,
        ' so UserID is only assigned for administrators.
        If objSecurityCheck.RunCheck() Then
            If objSecurityCheck.IsAdministrator() = False Then    'only the administrator can view the event
                Response.Redirect("../../denied.aspx")
            End If
            oUserDetails.UserID = objSecurityCheck.UserID
        Else
            Response.Redirect("../../denied.aspx")
        End If

        If Page.IsPostBack = False Then    'not a post-back, first time page has loaded
            ' *** Get Form Deteails ***
            If IsNumeric(Request.QueryString("FormID")) = True Then
                ' Only a numeric FormID is stored; a missing or non-numeric value makes the page
                ' treat this as a new form.
                hdnFormID.Value = Request.QueryString("FormID")
                'Get form details
                If GetFormDetails() = False Then
                    ' GetFormDetails returns False when no row has this FormID.
                    divErrors.Visible = True
                    lblErrorMessage.Text = "Error retrieving form details"
                Else
                    btnCancel.Value = "Close"
                End If
            Else    'New Form
                ' The display-formatted creation time is later parsed back by SaveFormDetails to
                ' fill DateEntered.
                txtCreated.Value = objDateFormat.DisplayFormat(CDate(dtNow), True)
                ' Questions need a saved FormID, so the add button only appears once
                ' SaveFormDetails succeeds on a postback.
                btnQuestion.Visible = False
                'hide Add Question Button until Form is saved - New in V6
            End If
        Else    'PostBack

            'Save the Form
            If IsNumeric(hdnCancelQ.Value) = False Then 'Cancel Question button not clicked
                ' A non-numeric hdnCancelQ means a plain submit that saves the form. The value 2
                ' deletes the selected question, and any other number saves the question being
                ' edited.
                If SaveFormDetails() Then
                    btnCancel.Value = "Close"
                    btnQuestion.Visible = True
                End If

                'add or update a question, Then clear fields
            ElseIf CInt(hdnCancelQ.Value) = 2 Then
                DeleteQuestion()
            Else
                AddUpdateQuestion()
            End If

            ' Runs after every postback branch. It resets hdnQuestionID to "0" and empties
            ' hdnCancelQ, so the next plain submit saves the form again.
            ClearQuestionFields() 'Clear questions Fields
        End If

        ' Both dropdowns are cleared and refilled on each request. ClearQuestionFields reads
        ' selResponseType.Value before this reload.
        Display_ResponseType()
        Display_CurrencyFormat()

        ' *** Get Questions ***
        If IsNumeric(hdnFormID.Value) = True Then

            Dim db As New SqlDatabase(strConnect)
            Dim DS As New DataSet
            ' The join supplies the response type name for each question, and sorting by SeqOrder
            ' makes the grid follow the saved order.
            strSQL = "Select QuestionID, Question, ResponseType, SeqOrder From tbl_VFCTQuestions INNER JOIN tbl_VFCTResponseTypes" & _
           " ON tbl_VFCTResponseTypes.ResponseTypeID = tbl_VFCTQuestions.ResponseTypeID " & _
                 " Where FormID = " & CInt(hdnFormID.Value) & " ORDER BY SeqOrder"

            DS = db.ExecuteDataSet(CommandType.Text, strSQL)
            ' Must be set before DataBind, because Bound_Data reads it while the rows bind.
            intNumQuestions = DS.Tables(0).Rows.Count

            dgQuestions.DataSource = DS.Tables(0).DefaultView
            dgQuestions.DataBind()

            DS.Dispose()
            DS = Nothing
        End If
    End Sub 'Page_Load

    'Adds or Updates questions when question is saved
    Sub AddUpdateQuestion()
        Dim intFormID As Integer = CInt(hdnFormID.Value)
        ' 0 marks a question with no database ID. After ClearQuestionFields, hdnQuestionID holds
        ' "0", which gives 0 here as well.
        Dim intQuestionID As Integer = 0           'Question has not been assigned a Database ID yet
        If IsNumeric(hdnQuestionID.Value) = True Then
            intQuestionID = CInt(hdnQuestionID.Value)   'Question was edited, opened and does have a Database ID
        End If

        'Variables for all response types 
        Dim strQuestion As String = txtQuestion.Value
        ' The dropdown values are ResponseTypeID values loaded by Display_ResponseType; the Select
        ' Case below handles IDs 2 through 8.
        Dim intResponseType As Integer = CInt(selResponseType.Value)
        Dim blnRequired As Boolean = chkRequired.Checked
        Dim strErrorMessage As String = txtErrorMessage.Value

        'Variables for addit. response types
        Dim blnDateOnly As Boolean = False                              'Date
        ' Every type-specific variable starts at a neutral default, so the service call always
        ' gets a full argument list whichever type is chosen.
        Dim dblMin As Double = 0                                        'Number, Currency
        Dim dblMax As Double = 0                                        'Number, Currency
        Dim intDecimals As Integer = 0                                  'Number, Currency
        Dim blnPercent As Boolean = False                               'Number
        Dim intFormatID As Integer = 0                                  'Currency
        Dim strElements As String = ""                                  'Mult. Guess, Drop Down
        Dim strElementType As String = ""                               'Mult. Guess
        Dim blnOptional As Boolean = False                              'Mult. Guess
        Dim strStyle As String = ""                                     'HTML Text, Drop Down
        Dim blnIsHTML As Boolean = False                                'HTML Text
        Dim intMaxChars As Integer = 0                                  'Plain Text
        Dim strDefault As String = ""

        Dim intCreatedBy As Integer = oUserDetails.UserID
        Dim intUpdatedBy As Integer = oUserDetails.UserID

        '---Change variable values based on ResponseTypeID---
        Select Case intResponseType
            ' Only the controls whose name ends in the type's number are read. Values typed into
            ' other type panels are ignored.
            Case 2                                                      'Plain Text
                strStyle = txtStyle2.Value
                ' An empty maximum leaves intMaxChars at 0.
                If txtMaxChars2.Value <> "" Then
                    intMaxChars = CInt(txtMaxChars2.Value)
                End If
                strDefault = txtDefault2.Value

            Case 3                                                      'HTML Text
                strStyle = txtStyle3.Value
                blnIsHTML = chkHTML3.Checked

            Case 4                                                      'Multiple Guess
                strStyle = txtStyle4.Value
                strElements = txtChoices4.Value
                ' If no option is checked, strElementType stays an empty string.
                If radCheck.Checked = True Then
                    strElementType = "CHECKBOX"
                ElseIf radRadio.Checked = True Then
                    strElementType = "RADIO"
                ElseIf radSelect.Checked = True Then
                    strElementType = "SELECT"
                End If
                blnOptional = chkOptional4.Checked

            Case 5                                                      'Number
                strStyle = txtStyle5.Value
                ' Non-numeric limits stay 0. For example, "abc" gives 0 and "12.5" gives 12.5; the
                ' same holds for the maximum and the decimals.
                If IsNumeric(txtMin5.Value) = True Then
                    dblMin = CDbl(txtMin5.Value)
                End If
                If IsNumeric(txtMax5.Value) = True Then
                    dblMax = CDbl(txtMax5.Value)
                End If
                If IsNumeric(selDecimals5.Value) = True Then
                    intDecimals = CInt(selDecimals5.Value)
                End If
                strDefault = txtDefault5.Value
                blnPercent = chkPercent5.Checked

            Case 6                                                      'Currency
                strStyle = txtStyle6.Value
                If IsNumeric(txtMin6.Value) = True Then
                    dblMin = CDbl(txtMin6.Value)
                End If
                If IsNumeric(txtMax6.Value) = True Then
                    dblMax = CDbl(txtMax6.Value)
                End If
                If IsNumeric(selDecimals6.Value) = True Then
                    intDecimals = CInt(selDecimals6.Value)
                End If
                strDefault = txtDefault6.Value
                If IsNumeric(selCurrencyFormat6.Value) = True Then
                    intFormatID = CInt(selCurrencyFormat6.Value)
                End If

            Case 7                                                      'Date
                strStyle = txtStyle7.Value
                blnDateOnly = chkDateOnly7.Checked
                ' The literal "NOW" is stored as the default instead of a fixed date.
                If chkCurrent7.Checked = True Then
                    strDefault = "NOW"
                Else
                    ' The typed default is converted from display format, and only text that
                    ' IsDate accepts is kept; anything else becomes an empty default.
                    strDefault = objDateFormat.CorrectFormat(Trim(txtDefault7.Value), True)
                    If IsDate(strDefault) Then
                        strDefault = Format(strDefault, "yyyy/MM/dd HH:mm:ss")
                    Else
                        strDefault = ""
                    End If
                End If

            Case 8                                                      'Drop Down List
                ' For a drop-down question only the default is read here; no choice list is
                ' collected.
                strDefault = selDefault8.Value
        End Select

        Dim objFormServices As New FormServices()
        ' The twenty-one values are passed by position, so their order must match the parameter
        ' list of AddQuestionToForm.
        objFormServices.AddQuestionToForm(intFormID, intQuestionID, strQuestion, intResponseType, blnDateOnly, dblMin, dblMax, intDecimals, blnPercent, intFormatID, strElements, strElementType, blnOptional, strStyle, blnRequired, strErrorMessage, blnIsHTML, intMaxChars, strDefault, intCreatedBy, intUpdatedBy)

    End Sub  'End of AddQuestions

    ''' <summary>
    ''' Deletes one question, then renumbers the form's remaining questions so SeqOrder runs 1..n
    ''' without gaps.
    ''' </summary>
    Sub DeleteQuestion()

        Dim db As New SqlDatabase(strConnect)
        Dim iLoop As Integer
        Dim strUpdateSQL As String
        Dim DS As DataSet

        ' Matching on both FormID and QuestionID limits the delete to a question of the form being
        ' edited.
        strSQL = "Delete From tbl_VFCTQuestions WHERE FormID = " & CInt(hdnFormID.Value) & " AND QuestionID = " & CInt(hdnQuestionID.Value)
        db.ExecuteNonQuery(CommandType.Text, strSQL)

        strSQL = "Select * From tbl_VFCTQuestions WHERE FormID = " & CInt(hdnFormID.Value) & " ORDER BY SeqOrder"
        DS = db.ExecuteDataSet(CommandType.Text, strSQL)

        ' The remaining rows are renumbered in their current order. For example, SeqOrders 1,2,3,4
        ' with 2 deleted leave 1,3,4, which become 1,2,3.
        For iLoop = 0 To DS.Tables(0).Rows.Count - 1
            strUpdateSQL = "Update tbl_VFCTQuestions Set SeqOrder = " & iLoop + 1 & " WHERE QuestionID = " & CInt(DS.Tables(0).Rows(iLoop).Item("QuestionID"))
            db.ExecuteNonQuery(CommandType.Text, strUpdateSQL)
        Next

        DS.Dispose()
        DS = Nothing

        db = Nothing

    End Sub 'End of Delete Question

    'Sub Cancels Question and clears fields
    Sub ClearQuestionFields()

        ' "0" stays numeric, so AddUpdateQuestion reads it as a question with no ID.
        hdnQuestionID.Value = "0"
        txtQuestion.Value = ""
        ' Emptying this makes the next postback take the save-form branch in Page_Load.
        hdnCancelQ.Value = ""
        chkRequired.Checked = False
        txtErrorMessage.Value = ""

        '---Clear based on selected Response Type
        Select Case CInt(selResponseType.Value)
            ' Only the panel of the response type selected at submit is cleared; the other panels
            ' keep whatever they held.
            Case 2       'Plain Test
                txtStyle2.Value = ""
                txtMaxChars2.Value = ""
                txtDefault2.Value = ""
            Case 3      'HTML Text
                txtStyle3.Value = ""
                chkHTML3.Checked = False
            Case 4      'Mult Guess
                txtStyle4.Value = ""
                txtChoices4.Value = ""
                chkOptional4.Checked = False
            Case 5      'Number
                txtStyle5.Value = ""
                txtMin5.Value = ""
                txtMax5.Value = ""
                selDecimals5.SelectedIndex = 0
                txtDefault5.Value = ""
                chkPercent5.Checked = False
            Case 6     'Currency
                txtStyle6.Value = ""
                txtMin6.Value = ""
                txtMax6.Value = ""
                selDecimals6.SelectedIndex = 0
                txtDefault6.Value = ""
                selCurrencyFormat6.SelectedIndex = 0
            Case 7      'Date
                txtStyle7.Value = ""
                chkDateOnly7.Checked = False
                txtDefault7.Value = ""
                chkCurrent7.Checked = False
            Case 8      'Drop down list
                selDefault8.SelectedIndex = 0
        End Select

        ' Resets the type choice to the first entry. Display_ResponseType rebuilds the list later
        ' in the same request.
        selResponseType.SelectedIndex = 0 'set selResponseType to top selection
    End Sub  'End of CancelQuestion

    'Gets the details of the selected form
    Function GetFormDetails() As Boolean
        ' Starts False and becomes True only when a row for hdnFormID is read.
        Dim blnReturnValue As Boolean = False
        Dim db As New SqlDatabase(strConnect)
        Dim dr As SqlClient.SqlDataReader

        strSQL = "SELECT * From tbl_VFCTForms WHERE FormID = " & CInt(hdnFormID.Value)
        dr = db.ExecuteReader(CommandType.Text, strSQL)

        If dr.Read() = True Then
            blnReturnValue = True
            ' Null name or description is shown as an empty text box.
            If Not IsDBNull(dr("FormName")) Then
                txtName.Value = CStr(dr("FormName"))
            Else
                txtName.Value = ""
            End If
            If Not IsDBNull(dr("FormDescription")) Then
                txtDescription.Value = CStr(dr("FormDescription"))
            Else
                txtDescription.Value = ""
            End If
            ' Both stored dates are shown in the same display format used for a new form's
            ' creation time.
            txtCreated.Value = objDateFormat.DisplayFormat(CDate(dr("DateEntered")), True)
            txtUpdated.Value = objDateFormat.DisplayFormat(CDate(dr("LastUpdated")), True)
            chkPublish.Checked = CBool(dr("Publish"))
        End If
        ' The reader is closed whether or not a row was found.
        dr.Close()
        dr = Nothing

        Return blnReturnValue

    End Function  'End of GetFolderDetails

    'Saves the form to the database
    Function SaveFormDetails() As Boolean
        ' Stays True unless an exception is caught below.
        Dim blnReturnValue As Boolean = True
        Dim strField As String
        Dim strValues As String

        Try
            ' A positive ID updates the existing row; otherwise a new row is inserted.
            If CInt(hdnFormID.Value) > 0 Then   'Form has an ID, so we are updating an existing form
                Dim db As New SqlDatabase(strConnect)
                ' User-entered values go in as parameters, while the form ID is appended as an
                ' integer from CInt.
                strSQL = "UPDATE tbl_VFCTForms Set FormName = @FormName, FormDescription = @FormDescription, " & _
                "LastUpdated = @LastUpdated, UpdatedBy = @UpdatedBy, ShowUser = @ShowUser, " & _
                "MultipleResponse = @MultipleResponse, Publish = @Publish " & _
                " WHERE FormID = " & CInt(hdnFormID.Value)

                Dim dbCommandWrapper As Common.DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(dbCommandWrapper, "@FormName", SqlDbType.NVarChar, txtName.Value)
                db.AddInParameter(dbCommandWrapper, "@FormDescription", SqlDbType.NVarChar, txtDescription.Value)
                ' LastUpdated is stamped with the server's current time on every save.
                db.AddInParameter(dbCommandWrapper, "@LastUpdated", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
                db.AddInParameter(dbCommandWrapper, "@UpdatedBy", SqlDbType.Int, oUserDetails.UserID)
                db.AddInParameter(dbCommandWrapper, "@ShowUser", SqlDbType.Bit, False) 'Not implemented
                db.AddInParameter(dbCommandWrapper, "@MultipleResponse", SqlDbType.Bit, False) 'Not implemented
                db.AddInParameter(dbCommandWrapper, "@Publish", SqlDbType.Bit, chkPublish.Checked)

                db.ExecuteNonQuery(dbCommandWrapper)
                dbCommandWrapper.Dispose()
                dbCommandWrapper = Nothing

            Else    'Form ID is 0, so we are creating a new form
                Dim db As New SqlDatabase(strConnect)
                strField = "(FormName, FormDescription, DateEntered, LastUpdated, CreatedBy, UpdatedBy, ShowUser, MultipleResponse, Publish)"
                strValues = "(@FormName, @FormDescription, @DateEntered, @LastUpdated, @CreatedBy, @UpdatedBy, @ShowUser, @MultipleResponse, @Publish)"
                ' The insert and the select run as one batch, so the reader returns the new row's
                ' FormID through @@IDENTITY.
                strSQL = "INSERT INTO tbl_VFCTForms " & strField & " Values " & strValues & "SELECT FormID FROM tbl_VFCTForms WHERE FormID = @@IDENTITY"

                'Use db.AddInParameter to add parameters
                Dim dbCommandWrapper As Common.DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(dbCommandWrapper, "@FormName", SqlDbType.NVarChar, txtName.Value)
                db.AddInParameter(dbCommandWrapper, "@FormDescription", SqlDbType.NVarChar, txtDescription.Value)
                ' The creation time shown on the page is converted back from display format before
                ' it is stored.
                db.AddInParameter(dbCommandWrapper, "@DateEntered", SqlDbType.DateTime, objDateFormat.CorrectFormat(txtCreated.Value, True))
                db.AddInParameter(dbCommandWrapper, "@LastUpdated", SqlDbType.DateTime, Format(Now(), "yyyy/MM/dd HH:mm:ss"))
                db.AddInParameter(dbCommandWrapper, "@CreatedBy", SqlDbType.Int, oUserDetails.UserID)
                db.AddInParameter(dbCommandWrapper, "@UpdatedBy", SqlDbType.Int, oUserDetails.UserID)
                db.AddInParameter(dbCommandWrapper, "@ShowUser", SqlDbType.Bit, False) 'Not implemented
                db.AddInParameter(dbCommandWrapper, "@MultipleResponse", SqlDbType.Bit, False) 'Not implemented
                db.AddInParameter(dbCommandWrapper, "@Publish", SqlDbType.Bit, chkPublish.Checked)

                Dim dr As SqlClient.SqlDataReader 'LINE BELOW IS A MODIFIED FIX FOR INSERT SO THAT DUAL DATABASE WILL READ FORMID PROPERLY
                dr = db.ExecuteReader(dbCommandWrapper)
                If dr.Read Then
                    ' Storing the new ID makes later postbacks take the update branch and lets
                    ' Page_Load load the question grid.
                    hdnFormID.Value = CStr(dr("FormID"))
                End If
                dr.Close()
                dr = Nothing

                dbCommandWrapper.Dispose()
                dbCommandWrapper = Nothing
                db = Nothing
            End If

        Catch objException As Exception
            ' Any failure shows the exception source and message, and the False result keeps
            ' Page_Load from changing the button state.
            divErrors.Visible = True
            lblErrorMessage.Text = "Source: " & objException.Source & "<br>Message: " & objException.Message
            blnReturnValue = False
        End Try

        Return blnReturnValue

    End Function  'End of SaveFolderDetails

    'Sub Displays the available response types
    Sub Display_ResponseType()

        ' Clearing first stops the list from growing on each request, since it is refilled every
        ' time.
        selResponseType.Items.Clear()  'Clear items currenty in response type dropdown

        Dim db As New SqlDatabase(strConnect)
        Dim dr As SqlClient.SqlDataReader

        strSQL = "SELECT * FROM tbl_VFCTResponseTypes"
        dr = db.ExecuteReader(CommandType.Text, strSQL)
        While dr.Read = True
            ' Text is the type name and value is ResponseTypeID, which is the number
            ' AddUpdateQuestion switches on.
            selResponseType.Items.Add(New System.Web.UI.WebControls.ListItem(CStr(dr("ResponseType")), CStr(dr("ResponseTypeID"))))
        End While
        dr.Close()
        dr = Nothing
    End Sub

    'Sub Displays the available currency formats
    Sub Display_CurrencyFormat()
        selCurrencyFormat6.Items.Clear()  'Clear items currenty in currency format dropdown

        Dim db As New SqlDatabase(strConnect)
        Dim dr As SqlClient.SqlDataReader
        Dim strCurrency As String

        strSQL = "SELECT * From tbl_VFCTCurrencyFormat "
        dr = db.ExecuteReader(CommandType.Text, strSQL)
        While dr.Read = True
            ' The label wraps the country name with optional symbols. For example, PreSymbol "$"
            ' and CountryName "Canada" give "$Canada".
            strCurrency = CStr(dr("CountryName"))
            If IsDBNull(dr("PreSymbol")) = False Then
                strCurrency = CStr(dr("PreSymbol")) & strCurrency
            End If
            If IsDBNull(dr("PostSymbol")) = False Then
                strCurrency = strCurrency & CStr(dr("PostSymbol"))
            End If
            ' The item value is CurrencyFormatID, which AddUpdateQuestion reads as intFormatID.
            selCurrencyFormat6.Items.Add(New System.Web.UI.WebControls.ListItem(strCurrency, CStr(dr("CurrencyFormatID"))))
        End While
        dr.Close()
        dr = Nothing
    End Sub 'End of Display Currency Format

    'Sub fires each time a row of data is bound 
    Public Sub Bound_Data(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim objItemType As ListItemType
        Dim objDataRowView As DataRowView
        Dim objLabel As Label
        Dim objSelect As DropDownList
        Dim objButton As Button
        Dim strQuestion As String

        ' Header, footer and other row types are skipped; only data rows get controls filled.
        objItemType = objArgs.Item.ItemType
        'execute following code only if this is an Item or an AlternatingItem
        If objItemType = ListItemType.Item Or objItemType = ListItemType.AlternatingItem Then
            objDataRowView = CType(objArgs.Item.DataItem, DataRowView)  'Get fields from the datarow
            objLabel = CType(objArgs.Item.FindControl("lblQuestion"), Label)
            objSelect = CType(objArgs.Item.FindControl("selOrder"), DropDownList)
            objButton = CType(objArgs.Item.FindControl("btnDelete"), Button)
            ' Client handlers are attached per row, and double-clicking a row passes its
            ' QuestionID to CmdEditRecord.
            objArgs.Item.Attributes("onMouseOver") = "this.style.cursor='default'"
            objArgs.Item.Attributes("onClick") = "CmdRecordClick(this)"
            objArgs.Item.Attributes("onDblClick") = "CmdEditRecord(" & CInt(objDataRowView("QuestionID")) & ")"

            'Get and show Question text
            Dim objUtil As New utils1
            objUtil.ConnectionString = oGlobalSettings.ConnectionString
            ' The stored question text is converted with HTMLToPlainText before it is shown in the
            ' label.
            strQuestion = objUtil.HTMLToPlainText(CStr(objDataRowView("Question")))
            objLabel.Text = strQuestion
            'Get and show Question Sequence
            Dim iLoop As Integer
            ' Each row's order list offers 1..intNumQuestions with the row's SeqOrder selected.
            ' For example, 3 questions and SeqOrder 2 give items 1,2,3 with index 1 selected; a
            ' SeqOrder above the count selects nothing.
            For iLoop = 1 To intNumQuestions
                objSelect.Items.Add(New System.Web.UI.WebControls.ListItem(iLoop.ToString, iLoop.ToString))
                If iLoop = CInt(objDataRowView("SeqOrder")) Then
                    objSelect.Items(iLoop - 1).Selected = True
                End If
            Next

            'Display Delete Button
            objButton.Text = "Delete"
            ' The delete button calls cmdDeleteRecord on the client with this row's QuestionID.
            objButton.Attributes("onclick") = "cmdDeleteRecord(" & CInt(objDataRowView("QuestionID")) & ")"
        End If

    End Sub   'End of BoundData

End Class
