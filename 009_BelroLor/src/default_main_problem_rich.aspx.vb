' Collects a help-desk problem record from this page's form into a ProblemDetails object, and
' fills the page's lookup lists from database tables. Get_FormProblemDetails reads server
' controls, HTML select controls and raw posted fields. It converts IDs with CInt, dates through
' oDateFormat and IsDate, and hour/minute/second boxes into total seconds. Each Set_ method
' queries one lookup table, fills one list and preselects the value it is given when that value is
' found. The lists must be filled before Get_FormProblemDetails runs, because it reads
' SelectedItem and Value from them. All methods share the class-level strConnect, and several
' share strSQL and oProblemDetails2.
Imports AlreRen.belroLor.Library
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class manage_problem_rich
    Inherits System.Web.UI.Page
    'SQL Command string
    'Database connection string

    Public Function Get_FormProblemDetails(ByVal intUpdate As Int32) As ProblemDetails
        ' Reused for every date field below, each time holding the reformatted text that IsDate
        ' then checks.
        Dim strDate As String = String.Empty
        ' Accumulator for the two time-spent totals; it is reset before each one.
        Dim intSeconds As Int32 = 0

        'Populate Problem Details
        ' REQUEST
        oProblemDetails2.ProblemID = CInt(hdnProblemID.Value)
        ' Session("HD_USER") must hold a UserDetails object; DirectCast throws for any other type,
        ' and a missing entry fails when its members are read.
        oProblemDetails2.HDUserFullName = (DirectCast(Session("HD_USER"), UserDetails).UserFirstName & " " & DirectCast(Session("HD_USER"), UserDetails).UserLastName)
        ' SelectedItem is Nothing on an empty list, so Set_ProblemTypes must have filled
        ' lstProblemType first; value 0 is its "{ Select Below }" placeholder.
        oProblemDetails2.ProblemTypeID = CInt(lstProblemType.SelectedItem.Value)
        oProblemDetails2.ProblemType = lstProblemType.SelectedItem.Text
        oProblemDetails2.ReceivedByID = CInt(lstReceivedBy.SelectedItem.Value)
        oProblemDetails2.ReceivedBy = lstReceivedBy.SelectedItem.Text
        ' lstPriority, lstSolutionType and the root-cause/workaround lists are read through .Value
        ' rather than SelectedItem, so only their IDs are taken here.
        oProblemDetails2.PriorityID = CInt(lstPriority.Value)
        oProblemDetails2.Problem = txtProblem.Text
        oProblemDetails2.Description = txtDetails.Value
        oProblemDetails2.Solution = txtSolution.Value
        oProblemDetails2.SolutionTypeID = CInt(lstSolutionType.Value)
        ' The solution type text comes from GetSolutionType by ID, not from the list's displayed
        ' text.
        oProblemDetails2.SolutionType = GetSolutionType(oProblemDetails2.SolutionTypeID)
        oProblemDetails2.UrgencyID = CInt(lstUrgency.SelectedItem.Value)
        oProblemDetails2.Urgency = lstUrgency.SelectedItem.Text
        oProblemDetails2.RiskID = CInt(lstRisk.SelectedItem.Value)
        oProblemDetails2.Risk = lstRisk.SelectedItem.Text
        oProblemDetails2.ProductTypeID = CInt(lstProductType.SelectedItem.Value)
        oProblemDetails2.ProductType = lstProductType.SelectedItem.Text
        oProblemDetails2.ProductID = CInt(lstProduct.SelectedItem.Value)
        oProblemDetails2.Product = lstProduct.SelectedItem.Text
        oProblemDetails2.ImpactID = CInt(lstImpact.SelectedItem.Value)
        oProblemDetails2.Impact = lstImpact.SelectedItem.Text
        oProblemDetails2.ServiceAreaID = CInt(lstServiceArea.SelectedItem.Value)
        oProblemDetails2.ServiceArea = lstServiceArea.SelectedItem.Text
        oProblemDetails2.SymptomCodeID = CInt(lstSymptomCode.SelectedItem.Value)
        oProblemDetails2.SymptomCode = lstSymptomCode.SelectedItem.Text
        oProblemDetails2.CauseCodeID = CInt(lstCauseCode.SelectedItem.Value)
        oProblemDetails2.CauseCode = lstCauseCode.SelectedItem.Text
        ' These six values are read from the raw posted form by field name, not from server
        ' controls. A field absent from the post arrives as Nothing, which CInt turns into 0. An
        ' empty or non-numeric value throws.
        oProblemDetails2.Key1 = CInt(Request.Form("lstKey1"))
        oProblemDetails2.Key2 = CInt(Request.Form("lstKey2"))
        oProblemDetails2.Key3 = CInt(Request.Form("lstKey3"))
        oProblemDetails2.QueueID = CInt(Request.Form("lstQueue"))
        oProblemDetails2.SkillGroupID = CInt(Request.Form("lstSkillGroup"))
        oProblemDetails2.UserID = CInt(Request.Form("lstUser"))
        ' The reformatted date is used only when IsDate accepts it; blank or unparseable input
        ' sets DueDate to Nothing instead of throwing.
        strDate = oDateFormat.CorrectFormat(Trim(txtDueDate.Text), True)
        If IsDate(strDate) Then
            oProblemDetails2.DueDate = CDate(strDate)
        Else
            oProblemDetails2.DueDate = Nothing
        End If
        strDate = oDateFormat.CorrectFormat(Trim(txtEstSolDate.Text), True)
        If IsDate(strDate) Then
            oProblemDetails2.EstSolDate = CDate(strDate)
        Else
            oProblemDetails2.EstSolDate = Nothing
        End If

        'VERIFIED
        oProblemDetails2.CompanyID = CInt(txtCompanyID.Value)
        oProblemDetails2.ContactID = CInt(txtContactID.Value)
        oProblemDetails2.CompanyIDGUID = txtCompanyIDGUID.Value
        oProblemDetails2.ContactIDGUID = txtContactIDGUID.Value
        oProblemDetails2.CompanyName = txtCompanyName.Text
        oProblemDetails2.JobTitle = txtJobTitle.Text
        oProblemDetails2.FirstName = txtFirstName.Text
        oProblemDetails2.LastName = txtLastName.Text
        oProblemDetails2.Email = txtEmail.Text
        oProblemDetails2.Username = txtUsername.Text
        oProblemDetails2.Phone = txtPhone.Text
        oProblemDetails2.Division = txtDivision.Text
        oProblemDetails2.Department = txtDepartment.Text
        oProblemDetails2.Location = txtLocation.Text
        oProblemDetails2.Computer = txtComputer.Text

        ' The same company and contact fields again, read from the Req-prefixed controls for the
        ' second party on the problem.
        oProblemDetails2.ReqCompanyID = CInt(txtReqCompanyID.Value)
        oProblemDetails2.ReqContactID = CInt(txtReqContactID.Value)
        oProblemDetails2.ReqCompanyIDGUID = txtReqCompanyIDGUID.Value
        oProblemDetails2.ReqContactIDGUID = txtReqContactIDGUID.Value
        oProblemDetails2.ReqCompanyName = txtReqCompanyName.Text
        oProblemDetails2.ReqJobTitle = txtReqJobTitle.Text
        oProblemDetails2.ReqFirstName = txtReqFirstName.Text
        oProblemDetails2.ReqLastName = txtReqLastName.Text
        oProblemDetails2.ReqEmail = txtReqEmail.Text
        oProblemDetails2.ReqUsername = txtReqUsername.Text
        oProblemDetails2.ReqPhone = txtReqPhone.Text
        oProblemDetails2.ReqDivision = txtReqDivision.Text
        oProblemDetails2.ReqDepartment = txtReqDepartment.Text
        oProblemDetails2.ReqLocation = txtReqLocation.Text
        oProblemDetails2.ReqComputer = txtReqComputer.Text

        ' Text areas are read through .Value and single-line boxes through .Text, depending on the
        ' control type.
        oProblemDetails2.BusinessImpactAnalysis = txtABusinessImpactAnalysis.Value
        oProblemDetails2.BusinessProductivityLoss = txtAProductivityLoss.Text
        oProblemDetails2.TechnicalResources = txtATechnicalResources.Value

        ' Same date rule as DueDate: invalid text becomes Nothing.
        strDate = oDateFormat.CorrectFormat(Trim(txtRCDateDetermined.Text), True)
        If IsDate(strDate) Then
            oProblemDetails2.RootCauseDateDetermined = CDate(strDate)
        Else
            oProblemDetails2.RootCauseDateDetermined = Nothing
        End If
        ' These lists are filled by Set_RootCauseDeterminedBy and Set_RootCauseCode.
        oProblemDetails2.RootCauseDeterminedByID = CInt(lstRCDeterminedBy.Value)
        oProblemDetails2.RootCauseCodeID = CInt(lstRCCode.Value)
        ' Time spent is stored as total seconds. Each box counts only if IsNumeric accepts it, so
        ' a blank part adds 0. For example, 1 h, 30 min, 15 s gives 3600 + 1800 + 15 = 5415. CInt
        ' rounds fractional input to the nearest even integer, so "2.5" hours counts as 2 × 3600.
        ' Hours above about 596523 overflow Int32.
        intSeconds = 0
        If IsNumeric(txtRCTimeSpentHour.Value) Then
            intSeconds += CInt(txtRCTimeSpentHour.Value) * 3600
        End If
        If IsNumeric(txtRCTimeSpentMin.Value) Then
            intSeconds += CInt(txtRCTimeSpentMin.Value) * 60
        End If
        If IsNumeric(txtRCTimeSpentSec.Value) Then
            intSeconds += CInt(txtRCTimeSpentSec.Value)
        End If
        oProblemDetails2.RootCauseTimeSpent = intSeconds
        oProblemDetails2.RootCauseKnownError = cboxRCKnownError.Checked
        oProblemDetails2.RootCauseDetails = txtRootCauseDetails.Value

        strDate = oDateFormat.CorrectFormat(Trim(txtWorkAroundDate.Text), True)
        If IsDate(strDate) Then
            oProblemDetails2.WorkaroundDateCreated = CDate(strDate)
        Else
            oProblemDetails2.WorkaroundDateCreated = Nothing
        End If
        oProblemDetails2.WorkaroundCreatedByID = CInt(lstWCreatedBy.Value)
        oProblemDetails2.WorkaroundCategoryID = CInt(lstWCategory.Value)
        ' Workaround time uses the same hour/minute/second to seconds rule as the root cause time
        ' above.
        intSeconds = 0
        If IsNumeric(txtWTimeSpentHour.Value) Then
            intSeconds += CInt(txtWTimeSpentHour.Value) * 3600
        End If
        If IsNumeric(txtWTimeSpentMin.Value) Then
            intSeconds += CInt(txtWTimeSpentMin.Value) * 60
        End If
        If IsNumeric(txtWTimeSpentSec.Value) Then
            intSeconds += CInt(txtWTimeSpentSec.Value)
        End If
        oProblemDetails2.WorkaroundTimeSpent = intSeconds
        oProblemDetails2.WorkaroundTitle = txtWTitle.Text
        oProblemDetails2.WorkaroundDetails = txtWorkaroundDetails.Value

        ' Returns the class-level oProblemDetails2 after filling its fields from the current post.
        Return oProblemDetails2
    End Function

    ''' <summary>
    ''' Delegates to SystemWebTools.Set_ListBox with the query, the key and text column names, and
    ''' the value to preselect. It returns True whatever happens.
    ''' </summary>
    Public Function Set_Urgency(ByVal intListValue As Int32) As Boolean
        Dim oWebUtils As New SystemWebTools
        Dim strSQL As String

        oWebUtils.ConnectionString = strConnect

        ' Urgencies are ordered by ID, so the list shows them in key order rather than
        ' alphabetically.
        strSQL = "SELECT tbl_Urgency.UrgencyID ,tbl_Urgency.Urgency FROM tbl_Urgency ORDER BY UrgencyID"

        oWebUtils.Set_ListBox(lstUrgency, strSQL, "UrgencyID", "Urgency", True, intListValue)

        oWebUtils = Nothing
        Return True
    End Function

    Public Function Set_Risk(ByVal intListValue As Int32) As Boolean
        Dim oWebUtils As New SystemWebTools
        Dim strSQL As String

        oWebUtils.ConnectionString = strConnect

        ' Ordered by ID, like the urgency list.
        strSQL = "SELECT tbl_Risk.RiskID ,tbl_Risk.Risk FROM tbl_Risk ORDER BY RiskID"

        oWebUtils.Set_ListBox(lstRisk, strSQL, "RiskID", "Risk", True, intListValue)

        oWebUtils = Nothing
        Return True
    End Function

    Public Function Set_ProductType(ByVal intListValue As Int32) As Boolean
        Dim oWebUtils As New SystemWebTools
        Dim strSQL As String

        oWebUtils.ConnectionString = strConnect

        ' Product types are sorted by name for display.
        strSQL = "SELECT tbl_ProductType.ProductTypeID ,tbl_ProductType.ProductType FROM tbl_ProductType ORDER BY ProductType"

        oWebUtils.Set_ListBox(lstProductType, strSQL, "ProductTypeID", "ProductType", True, intListValue)

        oWebUtils = Nothing
        Return True
    End Function

    Public Function Set_Product(ByVal intListValue As Int32) As Boolean
        Dim oWebUtils As New SystemWebTools
        Dim strSQL As String

        oWebUtils.ConnectionString = strConnect

        ' Lists every product, sorted by name, whatever product type is selected.
        strSQL = "SELECT tbl_Product.ProductID ,tbl_Product.Product FROM tbl_Product ORDER BY Product"

        oWebUtils.Set_ListBox(lstProduct, strSQL, "ProductID", "Product", True, intListValue)

        oWebUtils = Nothing
        Return True
    End Function

    Public Function Set_Impact(ByVal intListValue As Int32) As Boolean
        Dim oWebUtils As New SystemWebTools
        Dim strSQL As String

        oWebUtils.ConnectionString = strConnect

        ' Ordered by ID.
        strSQL = "SELECT tbl_Impact.ImpactID ,tbl_Impact.Impact FROM tbl_Impact ORDER BY ImpactID"

        oWebUtils.Set_ListBox(lstImpact, strSQL, "ImpactID", "Impact", True, intListValue)

        oWebUtils = Nothing
        Return True
    End Function

    Public Function Set_ServiceArea(ByVal intListValue As Int32) As Boolean
        Dim oWebUtils As New SystemWebTools
        Dim strSQL As String

        oWebUtils.ConnectionString = strConnect

        ' Sorted by name.
        strSQL = "SELECT tbl_ServiceArea.ServiceAreaID ,tbl_ServiceArea.ServiceArea FROM tbl_ServiceArea ORDER BY ServiceArea"

        oWebUtils.Set_ListBox(lstServiceArea, strSQL, "ServiceAreaID", "ServiceArea", True, intListValue)

        oWebUtils = Nothing
        Return True
    End Function

    Public Function Set_SymptomCode(ByVal intListValue As Int32) As Boolean
        Dim oWebUtils As New SystemWebTools
        Dim strSQL As String

        oWebUtils.ConnectionString = strConnect

        ' Sorted by name.
        strSQL = "SELECT tbl_SymptomCode.SymptomCodeID ,tbl_SymptomCode.SymptomCode FROM tbl_SymptomCode ORDER BY SymptomCode"

        oWebUtils.Set_ListBox(lstSymptomCode, strSQL, "SymptomCodeID", "SymptomCode", True, intListValue)

        oWebUtils = Nothing
        Return True
    End Function

    Public Function Set_CauseCode(ByVal intListValue As Int32) As Boolean
        Dim oWebUtils As New SystemWebTools
        Dim strSQL As String

        oWebUtils.ConnectionString = strConnect

        ' Sorted by name.
        strSQL = "SELECT tbl_CauseCode.CauseCodeID ,tbl_CauseCode.CauseCode FROM tbl_CauseCode ORDER BY CauseCode"

        oWebUtils.Set_ListBox(lstCauseCode, strSQL, "CauseCodeID", "CauseCode", True, intListValue)

        oWebUtils = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Uses Set_HTMLListBox because lstRCDeterminedBy is an HTML select read through .Value in
    ''' Get_FormProblemDetails.
    ''' </summary>
    Public Function Set_RootCauseDeterminedBy(ByVal intListValue As Int32) As Boolean
        Dim oWebUtils As SystemWebTools
        Dim strSQL As String

        oWebUtils = New SystemWebTools
        oWebUtils.ConnectionString = strConnect
        ' Only non-archived users are offered, with NULL counted as not archived. In SQL Server, a
        ' NULL first or last name makes FullName NULL under the default concatenation setting.
        strSQL = "SELECT tbl_Users.UserID ,(tbl_Users.FirstName + ' ' + tbl_Users.LastName)" & _
                " AS FullName FROM tbl_Users WHERE (Archived = 0 OR Archived IS NULL) ORDER BY LastName"
        oWebUtils.Set_HTMLListBox(lstRCDeterminedBy, strSQL, "UserID", "FullName", True, intListValue)

        oWebUtils = Nothing
        Return True
    End Function

    Public Function Set_RootCauseCode(ByVal intListValue As Int32) As Boolean
        Dim oWebUtils As SystemWebTools
        Dim strSQL As String

        oWebUtils = New SystemWebTools
        oWebUtils.ConnectionString = strConnect
        ' Root cause codes are sorted by name.
        strSQL = "SELECT tbl_RootCauseCode.RootCauseCodeID ,tbl_RootCauseCode.RootCauseCode" & _
                 " FROM tbl_RootCauseCode ORDER BY RootCauseCode"
        oWebUtils.Set_HTMLListBox(lstRCCode, strSQL, "RootCauseCodeID", "RootCauseCode", True, intListValue)

        oWebUtils = Nothing
        Return True
    End Function

    Public Function Set_WorkaroundCreatedBy(ByVal intListValue As Int32) As Boolean
        Dim oWebUtils As SystemWebTools
        Dim strSQL As String

        oWebUtils = New SystemWebTools
        oWebUtils.ConnectionString = strConnect
        ' Same user query as the root-cause list, so both lists offer the same people in last-name
        ' order.
        strSQL = "SELECT tbl_Users.UserID ,(tbl_Users.FirstName + ' ' + tbl_Users.LastName)" & _
                " AS FullName FROM tbl_Users WHERE (Archived = 0 OR Archived IS NULL) ORDER BY LastName"
        oWebUtils.Set_HTMLListBox(lstWCreatedBy, strSQL, "UserID", "FullName", True, intListValue)

        oWebUtils = Nothing
        Return True
    End Function

    Public Function Set_WorkaroundCategory(ByVal intListValue As Int32) As Boolean
        Dim oWebUtils As SystemWebTools
        Dim strSQL As String

        oWebUtils = New SystemWebTools
        oWebUtils.ConnectionString = strConnect
        ' Workaround categories are sorted by name.
        strSQL = "SELECT tbl_WorkaroundCategory.WorkaroundCategoryID ,tbl_WorkaroundCategory.WorkaroundCategory" & _
                " FROM tbl_WorkaroundCategory ORDER BY WorkaroundCategory"
        oWebUtils.Set_HTMLListBox(lstWCategory, strSQL, "WorkaroundCategoryID", "WorkaroundCategory", True, intListValue)

        oWebUtils = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Builds the problem type items by hand so that a "{ Select Below }" entry with value 0 comes
    ''' first, ahead of the titles sorted by name.
    ''' </summary>
    Public Function Set_ProblemTypes(ByVal intListValue As Int32) As Boolean
        Dim intIndex As Int32 = 0
        Dim intCount As Int32 = 0
        ' strSQL is not declared locally here; this method and the three after it overwrite the
        ' shared class-level field.
        Dim database As SqlDatabase = New SqlDatabase(strConnect)
        Dim productReader As SqlClient.SqlDataReader

        strSQL = "SELECT ProblemTypeID, ProblemTypeTitle From tbl_ProblemType Order By ProblemTypeTitle"

        ' Enterprise Library returns an IDataReader; the cast to SqlDataReader holds because a
        ' SqlDatabase executes the query.
        productReader = (CType(database.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader))

        intCount = 0

        lstProblemType.Items.Clear()
        lstProblemType.Items.Add(New ListItem("{ Select Below }", "0"))

        While productReader.Read
            intCount += 1
            lstProblemType.Items.Add(New _
                               ListItem(CStr(productReader("ProblemTypeTitle")), _
                               CInt(productReader("ProblemTypeID")).ToString))
        End While
        lstProblemType.DataBind()

        ' Zero leaves the placeholder selected. If the value is not in the list, FindByValue
        ' returns Nothing and IndexOf gives -1, so the selection is left unchanged; for example, 7
        ' selects the "7" item only if table row 7 exists.
        If intListValue <> 0 Then
            intIndex = lstProblemType.Items.IndexOf(lstProblemType.Items.FindByValue(intListValue.ToString))

            If (intIndex <> -1) Then
                lstProblemType.SelectedIndex = intIndex
            End If
        End If

        ' Closes the reader so the connection it holds can be released.
        productReader.Close()
        productReader = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Binds a DataSet instead of adding items by hand, so there is no placeholder entry. With 0
    ''' passed, the first row (lowest ReceivedByID) shows as selected.
    ''' </summary>
    Public Function Set_ReceivedBy(ByVal intListValue As Int32) As Boolean
        Dim intIndex As Int32 = 0
        Dim database As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsProduct As DataSet = New DataSet

        strSQL = "SELECT ReceivedByID, ReceivedByTitle From tbl_ReceivedBy Order By ReceivedByID"

        ' ExecuteDataSet loads all rows before binding, so no reader needs closing; the DataSet is
        ' disposed after the selection is set.
        dsProduct = database.ExecuteDataSet(CommandType.Text, strSQL)
        lstReceivedBy.DataSource = dsProduct.Tables(0).DefaultView

        lstReceivedBy.DataValueField = "ReceivedByID"
        lstReceivedBy.DataTextField = "ReceivedByTitle"
        lstReceivedBy.DataBind()

        If intListValue <> 0 Then
            intIndex = lstReceivedBy.Items.IndexOf(lstReceivedBy.Items.FindByValue(intListValue.ToString))

            If (intIndex <> -1) Then
                lstReceivedBy.SelectedIndex = intIndex
            End If
        End If

        dsProduct.Dispose()
        dsProduct = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Same DataSet binding and preselect pattern as Set_ReceivedBy; the chosen ID is later read
    ''' through lstSolutionType.Value.
    ''' </summary>
    Public Function Set_SolutionType(ByVal intListValue As Int32) As Boolean
        Dim intIndex As Int32 = 0
        Dim database As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsSolutionType As DataSet = New DataSet

        strSQL = "SELECT SolutionTypeID, SolutionTypeText From tbl_SolutionTypes Order By SolutionTypeID"

        dsSolutionType = database.ExecuteDataSet(CommandType.Text, strSQL)
        lstSolutionType.DataSource = dsSolutionType.Tables(0).DefaultView

        lstSolutionType.DataValueField = "SolutionTypeID"
        lstSolutionType.DataTextField = "SolutionTypeText"
        lstSolutionType.DataBind()

        If intListValue <> 0 Then
            intIndex = lstSolutionType.Items.IndexOf(lstSolutionType.Items.FindByValue(intListValue.ToString))

            If (intIndex <> -1) Then
                lstSolutionType.SelectedIndex = intIndex
            End If
        End If

        dsSolutionType.Dispose()
        dsSolutionType = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Lists every priority and labels each one with the DisplayLabel set for that priority in the
    ''' given queue. The queue ID is placed into the SQL text as an integer.
    ''' </summary>
    Public Function Set_Priority(ByVal intQueueID As Int32, ByVal intListValue As Int32) As Boolean
        Dim intIndex As Int32 = 0
        Dim intPriorityID As Int32 = 0
        Dim strText As String = String.Empty
        Dim database As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsProduct As SqlClient.SqlDataReader
        ' The subquery must return at most one row per queue and priority, or SQL Server raises an
        ' error. It returns NULL when the queue has no row for that priority.
        strSQL = "SELECT tbl_Priority.PriorityID, tbl_Priority.PriorityDesc, " & _
            "(Select tbl_QueueDueDates.DisplayLabel From tbl_QueueDueDates Where QueueID = " & _
             intQueueID.ToString & " And PriorityID = tbl_Priority.PriorityID) AS DisplayLabel From tbl_Priority Order By tbl_Priority.PriorityID"

        dsProduct = CType(database.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)
        ' Cleared first so repeated calls, for example after a queue change, do not add duplicate
        ' priorities.
        lstPriority.Items.Clear()
        While dsProduct.Read
            intPriorityID = CInt(dsProduct("PriorityID"))
            ' A priority with a label shows as its ID, a space and the label; one without a label
            ' shows as the ID alone.
            If Not IsDBNull(dsProduct("DisplayLabel")) Then
                strText = intPriorityID.ToString & " " & CStr(dsProduct("DisplayLabel"))
            Else
                strText = intPriorityID.ToString
            End If
            lstPriority.Items.Add(New _
                                  ListItem(strText, _
                                           intPriorityID.ToString))
        End While
        lstPriority.DataBind()

        ' Same preselect rule as the other lists: 0 or an unknown ID leaves the first priority
        ' selected.
        If intListValue <> 0 Then
            intIndex = lstPriority.Items.IndexOf(lstPriority.Items.FindByValue(intListValue.ToString))

            If (intIndex <> -1) Then
                lstPriority.SelectedIndex = intIndex
            End If
        End If

        ' Closes the reader once the selection is set.
        dsProduct.Close()
        dsProduct = Nothing

        Return True
    End Function

End Class
