' Lists one contract's financial transactions a page at a time and lets the user add, edit or
' delete a transaction through a form on the same page. On first load it reads ContractID,
' TransactionID and SortBy from the query string, loads the chosen transaction into the form,
' fetches the grid page and checks whether the contract's organization or contact is locked by
' another user. On postback, hidden fields carry the state. hdnSave or hdnDelete triggers a save
' or a delete, after which the form is cleared. hdnSortBy, hdnMaxPages, hdnDir and lstPageNum
' decide which page is fetched again. Near the end of the load the paging labels, the page list
' and the hidden fields are rewritten so the next postback can read them back.
#Region "Imports"
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

#End Region

Public Class ManageTransaction
    Inherits Page


    Private oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' The connection string used by the security check, the transaction object and all direct
    ''' database calls on this page.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.CRMDSN
    Private strSQL As String
    Private intMaxPages As Integer = 0
    ''' <summary>
    ''' Page size read from settings; Page_Load clamps it to 1..200 before any page is fetched.
    ''' </summary>
    Private intCRMPageSize As Integer = oGlobalSettings.CRMPageSize
    Private intPageNum As Integer = 1
    ''' <summary>
    ''' Set from the stored procedure's TotalRecords output in Show_Transactions_ByPage, and used
    ''' afterwards to work out the page count.
    ''' </summary>
    Private intTotalRecords As Integer = 0
    ''' <summary>
    ''' Page step read from hdnDir; it stays 0 when hdnDir is not numeric, so the current page is
    ''' kept.
    ''' </summary>
    Private intDirection As Integer
    Private objSecurityProfile As New CRMSecurityProfile
    Private objSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Holds the transaction being edited. The dropdown setup methods use it to preselect codes,
    ''' and Clear_Details sets it to Nothing, which also makes Page_Load rebuild the dropdowns.
    ''' </summary>
    Private objTransactionDetails As New ContractFinancialDetails
    ''' <summary>
    ''' Created in Page_Load and released near its end, so every method that formats dates must run
    ''' inside Page_Load.
    ''' </summary>
    Private objDateFormatTools As DateFormatTools


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Check security profile  
        objSecurityCheck.ConnectionString = strConnect
        ' When the security check fails, the user is redirected to the denied page before any data
        ' is read.
        If objSecurityCheck.RunCheck = False Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        End If

        Dim intSortBy As Integer = 1

        ' Check page size
        If intCRMPageSize < 1 Then
            ' A size below 1 falls back to 10 and one above 200 is capped, so a configured 0 gives
            ' 10 and 500 gives 200.
            intCRMPageSize = 10
        End If

        If intCRMPageSize > 200 Then
            intCRMPageSize = 200
        End If

        ' Must exist before Get_TransactionDetails, Save_TransactionDetails or Clear_Details run,
        ' since each of them formats or parses dates with it.
        objDateFormatTools = New DateFormatTools(strConnect)

        ' Check for actions 
        If Page.IsPostBack = False Then
            ' Check for incoming ContractID 
            If IsNumeric(Request.QueryString("ContractID")) = True Then
                ' When ContractID is missing or not numeric, hdnContractID stays empty and the
                ' grid query filters on ContractID 0.
                hdnContractID.Value = Request.QueryString("ContractID")
            End If

            If IsNumeric(Request.QueryString("TransactionID")) = True Then
                ' Retrieve transaction details
                hdnTransactionID.Value = Request.QueryString("TransactionID")
                ' May replace hdnContractID with the contract that the loaded transaction belongs
                ' to.
                Get_TransactionDetails()
            Else
                ' New-entry mode: the date defaults to now and there is nothing to delete.
                txtTransDate.Value = objDateFormatTools.DisplayFormat(Now, True)
                btnDelete.Visible = False
            End If

            ' Check for incoming SortBy field
            If IsNumeric(Request.QueryString("SortBy")) = True Then
                hdnSortBy.Value = Request.QueryString("SortBy")

            End If

            ' With no SortBy given, the grid sorts by column 1 ascending.
            If hdnSortBy.Value = "" Then
                intSortBy = 1
            Else
                intSortBy = CInt(hdnSortBy.Value)
            End If


            ' Retrieve items based on page
            Show_Transactions_ByPage(intSortBy)
            ' The lock check runs only on first load; its result persists in hdnReadonly across
            ' postbacks.
            CheckRecordLocked()

        Else
            ' Check for save
            If hdnSave.Value = "1" Then
                ' Clearing after the save returns the form to new-entry mode and empties
                ' objTransactionDetails, so the dropdowns below are rebuilt with no preselection.
                Save_TransactionDetails()
                Clear_Details()

            ElseIf hdnDelete.Value = "1" Then
                Delete_Transaction()
                Clear_Details()

            End If


            ' Retrieve items based on page
            intSortBy = CInt(hdnSortBy.Value)
            ' hdnMaxPages holds the page count written at the end of the previous load.
            intMaxPages = CInt(hdnMaxPages.Value)
            If IsNumeric(hdnDir.Value) = True Then
                intDirection = CInt(hdnDir.Value)
            End If

            ' Example: page list at 3 and hdnDir 1 gives page 4. The result is then clamped to
            ' 1..intMaxPages, so stepping past the last page stays on the last page.
            intPageNum = CInt(lstPageNum.Value) + intDirection
            If intPageNum < 1 Then
                intPageNum = 1
            End If

            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If

            Show_Transactions_ByPage(intSortBy)

        End If


        ' Setup dropdowns
        If Page.IsPostBack = False OrElse IsNothing(objTransactionDetails) Then
            ' The lists are filled on first load, or after a save or delete has set
            ' objTransactionDetails to Nothing; on other postbacks they are left as they are.
            Setup_AccountCodes()
            Setup_TaxCodes()
        End If

        ' Display page info 
        lblPageNum.Text = intPageNum.ToString

        ' Example: 23 records with page size 10 gives Ceiling(2.3) = 3 pages. Zero records gives
        ' 0, which is raised to 1 below.
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intCRMPageSize))

        If intTotalRecords = 0 Then
            intMaxPages = 1
        End If

        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString
        ' Runs after intMaxPages and intPageNum are final, because SetPaging builds the list from
        ' both.
        SetPaging()

        lstPageNum.Value = intPageNum.ToString
        hdnMaxPages.Value = intMaxPages.ToString

        ' Resets the step so that a postback without paging reloads the same page.
        hdnDir.Value = "0"
        objDateFormatTools = Nothing

        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Rebuilds the page dropdown with one item per page, from 1 to intMaxPages, and selects the
    ''' current page; items are added in order, so page i sits at index i - 1.
    ''' </summary>
    Sub SetPaging()
        lstPageNum.Items.Clear()
        Dim i As Integer = 1

        If intMaxPages > 0 Then
            For i = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(CStr(i), CStr(i)))
                If intPageNum = i Then
                    lstPageNum.Items(i - 1).Selected = True
                End If
            Next
        Else
            ' With no page count, a single page "1" is still offered.
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If

    End Sub

    Sub Get_TransactionDetails()
        ' Purpose: 	Populate all fields of the transaction
        '			based on the incoming TransactionID
        ' Obtain connection string 
        objTransactionDetails.ConnectionString = strConnect
        objTransactionDetails.TransactionID = CInt(hdnTransactionID.Value)


        ' When the transaction cannot be loaded, the form is left as it was and only the delete
        ' button is hidden.
        If objTransactionDetails.Get_ContractFinancials = True Then
            btnDelete.Visible = True


            hdnContractID.Value = CStr(objTransactionDetails.ContractID)
            txtTransName.Value = objTransactionDetails.TransactionName
            txtTransDescription.Text = objTransactionDetails.Description
            ' FormatCurrency adds the currency symbol and group separators;
            ' Save_TransactionDetails strips "$" and "," again before converting.
            txtCredit.Value = FormatCurrency(objTransactionDetails.Credit)
            txtDebit.Value = FormatCurrency(objTransactionDetails.Debit)
            txtTransNotes.Text = objTransactionDetails.Notes

            ' A date of 0001-01-01 is the Date default and means no date is stored; in that case
            ' the date box is left unchanged.
            If Format(objTransactionDetails.TransactionDate, "yyyy-MM-dd") <> "0001-01-01" Then
                txtTransDate.Value = objDateFormatTools.DisplayFormat(objTransactionDetails.TransactionDate, True)
            End If

            txtHours.Value = CStr(objTransactionDetails.Hours)

        Else
            btnDelete.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Copies the form into objTransactionDetails and writes it with Set_ContractFinancials. It
    ''' relies on hdnContractID being numeric and on Session("HD_USER") holding a UserDetails.
    ''' </summary>
    Sub Save_TransactionDetails()

        ' Obtain connection string 
        objTransactionDetails.ConnectionString = strConnect

        ' Retrieve next TransactionID
        If IsNumeric(hdnTransactionID.Value) Then
            ' An ID of 0, or one that is not numeric, marks a new record, so a fresh ID is taken
            ' from Get_Next_TransactionID; any other numeric ID is reused.
            If CInt(hdnTransactionID.Value) = 0 Then
                hdnTransactionID.Value = CStr(objTransactionDetails.Get_Next_TransactionID)
            End If
        Else
            hdnTransactionID.Value = CStr(objTransactionDetails.Get_Next_TransactionID)
        End If

        ' Setup properties from form 
        objTransactionDetails.TransactionID = CInt(hdnTransactionID.Value)
        objTransactionDetails.ContractID = CInt(hdnContractID.Value)

        ' Both CreatedBy and LastUpdatedBy are set to the current session user.
        objTransactionDetails.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
        objTransactionDetails.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID

        objTransactionDetails.TransactionName = txtTransName.Value
        objTransactionDetails.Description = txtTransDescription.Text

        ' Index 0 is the "{ Select Below }" placeholder, whose value is "0".
        objTransactionDetails.AccountCodeID = CInt(selAccountCode.Items(selAccountCode.SelectedIndex).Value)

        If txtCredit.Value <> "" Then
            ' Example: "$1,234.50" becomes "1234.50" and then 1234.5. A blank box leaves the
            ' property unchanged.
            objTransactionDetails.Credit = CDbl(Replace(Replace(txtCredit.Value, "$", ""), ",", ""))
        End If

        If txtDebit.Value <> "" Then
            objTransactionDetails.Debit = CDbl(Replace(Replace(txtDebit.Value, "$", ""), ",", ""))
        End If

        objTransactionDetails.TaxCodeID = CInt(selTaxCode.Items(selTaxCode.SelectedIndex).Value)
        objTransactionDetails.Notes = txtTransNotes.Text

        If txtTransDate.Value <> "" Then
            ' CorrectFormat turns the displayed date text back into a form CDate can parse.
            objTransactionDetails.TransactionDate = CDate(objDateFormatTools.CorrectFormat(txtTransDate.Value, True))
        Else
            ' Nothing for a Date is 0001-01-01, the same value Get_TransactionDetails treats as
            ' having no date.
            objTransactionDetails.TransactionDate = Nothing
        End If

        If txtHours.Value <> "" Then
            objTransactionDetails.Hours = CDbl(txtHours.Value)
        End If

        ' Call stored procedure
        objTransactionDetails.Set_ContractFinancials()

    End Sub

    ''' <summary>
    ''' Deletes the row whose TransactionID is in hdnTransactionID, with the value passed as a
    ''' command parameter.
    ''' </summary>
    Sub Delete_Transaction()
        strSQL = "DELETE FROM tbl_VCRMContractFinancials WHERE TransactionID = @TransactionID"
        Dim db As Database = New SqlDatabase(strConnect)
        Dim cmdDelete As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdDelete, "@TransactionID", DbType.String, hdnTransactionID.Value)
        db.ExecuteNonQuery(cmdDelete)
    End Sub

    ''' <summary>
    ''' Returns the form to new-entry mode. It clears hdnSave and hdnDelete so the next postback
    ''' does not repeat the action, and it needs objDateFormatTools to still be alive.
    ''' </summary>
    Sub Clear_Details()

        objTransactionDetails = Nothing

        hdnTransactionID.Value = ""

        txtTransName.Value = ""
        txtTransDescription.Text = ""
        txtCredit.Value = ""
        txtDebit.Value = ""
        txtTransNotes.Text = ""
        txtTransDate.Value = objDateFormatTools.DisplayFormat(Now, True)
        txtHours.Value = ""

        hdnSave.Value = ""
        hdnDelete.Value = ""

        btnDelete.Visible = False

    End Sub

    ''' <summary>
    ''' Loads every account code into the dropdown and selects the one that matches the loaded
    ''' transaction, if there is one.
    ''' </summary>
    Sub Setup_AccountCodes()
        ' Purpose: 	Setup CRM Account Code drop-down
        Dim db As Database
        Dim dr As SqlClient.SqlDataReader
        Dim i As Integer

        selAccountCode.Items.Clear()

        ' Get names
        strSQL = "SELECT AccountCodeID, AccountCode From tbl_VCRMAccountCodes "

        db = New SqlDatabase(strConnect)
        dr = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        i = 0
        Do While dr.Read
            selAccountCode.Items.Add(New ListItem(CStr(dr.Item("AccountCode")), CStr(dr.Item("AccountCodeID"))))
            If IsNothing(objTransactionDetails) = False Then
                If objTransactionDetails.AccountCodeID = CType(dr.Item("AccountCodeID"), Integer) Then
                    ' Index i matches the row count because the placeholder is inserted only after
                    ' the loop.
                    selAccountCode.Items(i).Selected = True
                End If
            End If
            i += 1
        Loop

        dr.Close()
        dr = Nothing

        ' Adding the placeholder at index 0 shifts every code down by one, and its value "0" means
        ' no code was chosen.
        selAccountCode.Items.Insert(0, New ListItem("{ Select Below }", "0"))

    End Sub

    ''' <summary>
    ''' Uses the same pattern as Setup_AccountCodes: it loads every tax code, preselects the loaded
    ''' transaction's code and then adds the placeholder at index 0.
    ''' </summary>
    Sub Setup_TaxCodes()
        ' Purpose: 	Setup CRM TaxCode drop-down
        Dim db As Database
        Dim dr As SqlClient.SqlDataReader
        Dim i As Integer

        selTaxCode.Items.Clear()

        ' Get names
        strSQL = "SELECT TaxCodeID, TaxCode From tbl_VCRMTaxCodes "

        db = New SqlDatabase(strConnect)
        dr = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        i = 0
        Do While dr.Read
            selTaxCode.Items.Add(New ListItem(CStr(dr.Item("TaxCode")), CStr(dr.Item("TaxCodeID"))))
            If IsNothing(objTransactionDetails) = False Then
                If objTransactionDetails.TaxCodeID = CType(dr.Item("TaxCodeID"), Integer) Then
                    selTaxCode.Items(i).Selected = True
                End If
            End If
            i += 1
        Loop

        dr.Close()
        dr = Nothing

        selTaxCode.Items.Insert(0, New ListItem("{ Select Below }", "0"))

    End Sub

    ''' <summary>
    ''' Fetches one page of the contract's transactions through a stored procedure, binds the grid,
    ''' records the total count and rewrites the column headers as sort links. The sign of SortBy is
    ''' the direction, so -3 means column 3 descending.
    ''' </summary>
    Sub Show_Transactions_ByPage(ByVal SortBy As Integer)
        ' Purpose: 	Display transactions based on page number 

        Dim db As SqlDatabase
        Dim cmdTransaction As DbCommand
        Dim dsTasks As DataSet
        Dim strCriteria As String = ""

        ' Val always yields a number, so the filter reads like "WHERE ContractID = 12", and an
        ' empty field gives 0; invariant culture keeps the number's format fixed.
        strCriteria = "WHERE ContractID = " & Val(hdnContractID.Value).ToString(Globalization.CultureInfo.InvariantCulture)


        db = New SqlDatabase(strConnect)
        cmdTransaction = db.GetStoredProcCommand("sp_Get_ContractFinancials_By_Page")

        ' Add all parameters 
        db.AddInParameter(cmdTransaction, "ReqCriteria", SqlDbType.NVarChar, strCriteria)

        ' The column is passed as the absolute value and the direction as SortOrder; a SortBy of 0
        ' or less counts as descending.
        db.AddInParameter(cmdTransaction, "SortBy", SqlDbType.Int, Math.Abs(SortBy))
        ' Stored back so later postbacks keep the same sort.
        hdnSortBy.Value = CStr(SortBy)

        If SortBy < 1 Then
            db.AddInParameter(cmdTransaction, "SortOrder", SqlDbType.Int, -1)
        Else
            db.AddInParameter(cmdTransaction, "SortOrder", SqlDbType.Int, 1)
        End If

        db.AddInParameter(cmdTransaction, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(cmdTransaction, "PageSize", SqlDbType.Int, intCRMPageSize)

        ' Add output parameters
        db.AddOutParameter(cmdTransaction, "TotalRecords", SqlDbType.Int, 4)

        ' Execute query
        dsTasks = db.ExecuteDataSet(cmdTransaction)

        ' Retrieve all OUTPUT paramters
        intTotalRecords = CType(db.GetParameterValue(cmdTransaction, "TotalRecords"), Integer)

        gvTransactions.DataSource = dsTasks.Tables(0).DefaultView
        gvTransactions.DataBind()

        ' With no records the page resets to 1 and the empty-list message is shown.
        If intTotalRecords = 0 Then
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If

        ' Setup SortBy Links 
        Dim intLoop As Integer
        Dim intNewSortBy As Integer
        Dim strSortPics As String

        ' Arrays of size 5 hold indexes 0..5; only 1..5 are used, one for each sortable column.
        Dim strSortBy(5) As String
        Dim strSortPictures(5) As String

        ' Set sort values and pictures
        For intLoop = 1 To 5
            ' Example with SortBy 2: column 2 links to CmdSort(-2) with the ascending icon, so
            ' clicking it reverses the order, while each other column n links to CmdSort(n).
            If intLoop = Math.Abs(SortBy) Then
                intNewSortBy = SortBy * -1

                If SortBy < 1 Then
                    strSortPics = "<img src=""../../images/descending.png"" />"
                Else
                    strSortPics = "<img src=""../../images/ascending.png"" />"
                End If

            Else
                ' Not sort field 
                intNewSortBy = intLoop
                strSortPics = ""

            End If

            strSortBy(intLoop) = CStr(intNewSortBy)
            strSortPictures(intLoop) = strSortPics
        Next

        Dim strColumnName(5) As String

        strColumnName(1) = "Name"
        strColumnName(2) = "Account Code"
        strColumnName(3) = "Credit"
        strColumnName(4) = "Debit"
        strColumnName(5) = "Date"

        For intLoop = 1 To 5
            ' Assumes the grid's first five columns are Name, Account Code, Credit, Debit and
            ' Date, in that order.
            gvTransactions.Columns(intLoop - 1).HeaderText = "<a  href=""javascript:CmdSort(" & strSortBy(intLoop) & _
                     ");"" style=""text-decoration: none;"" title=""Click to sort"">" & strColumnName(intLoop) & "</a>" & "&nbsp;" & strSortPictures(intLoop)

        Next


    End Sub

    ''' <summary>
    ''' For each data or separator row, adds the client click handlers and fills the labels with
    ''' formatted values; a DBNull field leaves its label unchanged.
    ''' </summary>
    Sub Bound_Transactions(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvTransactions.RowDataBound
        Dim objAudit As DataRowView
        Dim objDateTools As CRMDateFormatTools
        Dim objCredit As Label
        Dim objDebit As Label
        Dim objDate As Label


        If objArgs.Row.RowType = DataControlRowType.DataRow Or objArgs.Row.RowType = DataControlRowType.Separator Then
            objDateTools = New CRMDateFormatTools

            ' Retrieve actual row 
            objAudit = CType(objArgs.Row.DataItem, DataRowView)

            objCredit = CType(objArgs.Row.FindControl("lblCredit"), Label)
            objDebit = CType(objArgs.Row.FindControl("lblDebit"), Label)
            objDate = CType(objArgs.Row.FindControl("lblDate"), Label)
            Dim objTransactionName As Label = CType(objArgs.Row.FindControl("lblTransactionName"), Label)
            Dim objAccountCode As Label = CType(objArgs.Row.FindControl("lblAccountCode"), Label)

            objArgs.Row.Attributes("style") = "cursor:default;"
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);"
            ' A double click passes the row's TransactionID to the client-side edit handler.
            objArgs.Row.Attributes("ondblclick") = "CmdEditTransaction(" & objAudit.Item("TransactionID").ToString & ");"

            If IsDBNull(objAudit.Item("Credit")) = False Then
                objCredit.Text = FormatCurrency(objAudit.Item("Credit"))
            End If

            If IsDBNull(objAudit.Item("Debit")) = False Then
                objDebit.Text = FormatCurrency(objAudit.Item("Debit"))
            End If

            If IsDBNull(objAudit.Item("TransactionDate")) = False Then
                objDate.Text = objDateTools.DisplayFormat(CDate(objAudit.Item("TransactionDate")))
            End If

            If IsDBNull(objAudit.Item("TransactionName")) = False Then
                objTransactionName.Text = CStr(objAudit.Item("TransactionName"))
            End If

            If IsDBNull(objAudit.Item("AccountCode")) = False Then
                objAccountCode.Text = CStr(objAudit.Item("AccountCode"))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Marks the page read-only through hdnReadonly when the contract's organization, or else its
    ''' contact, is locked by a user other than the current one.
    ''' </summary>
    Sub CheckRecordLocked()
        ' Purpose: 	Determine if anyone else is currently using this record
        Dim strReadSql As String = String.Empty
        Dim strContactID As String = String.Empty
        Dim strOrganizationID As String = String.Empty

        If IsNumeric(hdnContractID.Value) = True Then

            ' Get ContactID, Organization ID for the ContractID
            Dim db As Database = New SqlDatabase(strConnect)

            strSQL = "SELECT ContactID, OrganizationID FROM tbl_VCRMContracts WHERE ContractID = @ContractID"
            Dim cmdContract As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmdContract, "@ContractID", DbType.String, hdnContractID.Value)
            Dim dr As SqlClient.SqlDataReader
            ' Finds the contact and organization of the contract; a missing row or a null ID
            ' leaves the matching string empty, which skips that check.
            dr = CType(db.ExecuteReader(cmdContract), SqlClient.SqlDataReader)

            If dr.Read = True Then
                If IsDBNull(dr.Item("ContactID")) = False Then
                    strContactID = CType(dr.Item("ContactID"), Guid).ToString
                End If

                If IsDBNull(dr.Item("OrganizationID")) = False Then
                    strOrganizationID = CType(dr.Item("OrganizationID"), Guid).ToString
                End If
            End If

            dr.Close()
            dr = Nothing

            Dim objReadDS As New DataSet

            ' Check organization
            If strOrganizationID <> "" Then
                ' A RecordLockedBy of NULL or 0 means the record is not locked.
                strReadSql = "Select RecordLockedBy From tbl_VCRMOrganization " & _
                                     " WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0) AND (OrganizationID = '" & strOrganizationID & "')"
            End If

            If strReadSql <> "" Then
                objReadDS = db.ExecuteDataSet(CommandType.Text, strReadSql)

                If objReadDS.Tables(0).Rows.Count > 0 Then
                    ' A lock held by the current user does not make the page read-only.
                    If CType(objReadDS.Tables(0).Rows(0).Item("RecordLockedBy"), Integer) <> CType(Session("HD_USER"), UserDetails).UserID Then
                        hdnReadonly.Value = "1"
                    End If

                End If
                objReadDS.Dispose()
            End If


            ' Check contact
            If hdnReadonly.Value <> "1" Then
                If strContactID <> "" Then
                    strReadSql = "Select RecordLockedBy From tbl_VCRMContact " & _
                                         " WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0) AND (ContactID = '" & strContactID & "')"
                End If

                If strReadSql <> "" Then
                    objReadDS = db.ExecuteDataSet(CommandType.Text, strReadSql)

                    If objReadDS.Tables(0).Rows.Count > 0 Then
                        If CType(objReadDS.Tables(0).Rows(0).Item("RecordLockedBy"), Integer) <> CType(Session("HD_USER"), UserDetails).UserID Then
                            hdnReadonly.Value = "1"
                        End If
                    End If
                    objReadDS.Dispose()
                End If

            End If

        End If

    End Sub

End Class
