' Copies the call form's inputs into a call details object and fills the form's lookup lists from
' database tables. Get_FormCallDetails reads each list's selected value and text, some raw posted
' values, two parsed dates and two blocks of contact fields into the page-level oCallDetails2,
' then returns that object. Each Set_ function loads one list and, when given a nonzero value,
' preselects the matching item. The lists that Get_FormCallDetails reads through SelectedItem are
' the ones these functions fill, and Set_Priority labels priorities for one queue.
Imports System.Web.UI.WebControls

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports AlreRen.belroLor.Library

Partial Public Class manage_call_lite
    Inherits System.Web.UI.Page

#Region " Public Class Variables and Objects "

#End Region

#Region " Get_FormCallDetails Function "

    ''' <summary>
    ''' Writes into the existing page-level oCallDetails2 rather than a new instance, so every call
    ''' returns the same object and any property not assigned here keeps its earlier value. Each
    ''' CInt on a list or hidden field throws if that field holds empty or non-numeric text.
    ''' </summary>
    Public Function Get_FormCallDetails(ByVal intUpdate As Integer) As CallDetails
        Dim strDateValue As String = String.Empty

        oCallDetails2.CallID = CInt(Me.txtCallID.Value)
        ' Expects Session("HD_USER") to hold a UserDetails; when that entry is missing the cast
        ' yields Nothing and reading UserFirstName throws a NullReferenceException.
        oCallDetails2.HDUserFullName = CType(Session("HD_USER"), UserDetails).UserFirstName & " " & CType(Session("HD_USER"), UserDetails).UserLastName
        ' SelectedItem is Nothing on a list with no items, which would throw here. Set_CallTypes
        ' adds a placeholder with value 0, so a call type the user never chose comes through as
        ' CallTypeID 0.
        oCallDetails2.CallTypeID = CInt(Me.lstCallType.SelectedItem.Value)
        oCallDetails2.CallType = Me.lstCallType.SelectedItem.Text
        oCallDetails2.ReceivedByID = CInt(Me.lstReceivedBy.SelectedItem.Value)
        oCallDetails2.ReceivedBy = Me.lstReceivedBy.SelectedItem.Text
        ' Only the priority ID is kept. The text Set_Priority shows combines the ID with a
        ' queue-specific label, so it is not copied.
        oCallDetails2.PriorityID = CInt(Me.lstPriority.Value)
        oCallDetails2.Problem = Me.txtProblem.Text
        oCallDetails2.Description = Me.txtDetails.Value
        oCallDetails2.Solution = Me.txtSolution.Value
        oCallDetails2.SolutionTypeID = CInt(Me.lstSolutionType.Value)
        ' The solution type text comes from a lookup on the ID rather than from the list's
        ' displayed text.
        oCallDetails2.SolutionType = GetSolutionType(oCallDetails2.SolutionTypeID)

        oCallDetails2.UrgencyID = CInt(Me.lstUrgency.SelectedItem.Value)
        oCallDetails2.Urgency = Me.lstUrgency.SelectedItem.Text
        oCallDetails2.RiskID = CInt(Me.lstRisk.SelectedItem.Value)
        oCallDetails2.Risk = Me.lstRisk.SelectedItem.Text

        oCallDetails2.ProductTypeID = CInt(Me.lstProductType.SelectedItem.Value)
        oCallDetails2.ProductType = Me.lstProductType.SelectedItem.Text
        oCallDetails2.ProductID = CInt(Me.lstProduct.SelectedItem.Value)
        oCallDetails2.Product = Me.lstProduct.SelectedItem.Text
        oCallDetails2.ImpactID = CInt(Me.lstImpact.SelectedItem.Value)
        oCallDetails2.Impact = Me.lstImpact.SelectedItem.Text
        oCallDetails2.ServiceAreaID = CInt(Me.lstServiceArea.SelectedItem.Value)
        oCallDetails2.ServiceArea = Me.lstServiceArea.SelectedItem.Text
        oCallDetails2.SymptomCodeID = CInt(Me.lstSymptomCode.SelectedItem.Value)
        oCallDetails2.SymptomCode = Me.lstSymptomCode.SelectedItem.Text
        oCallDetails2.CauseCodeID = CInt(Me.lstCauseCode.SelectedItem.Value)
        oCallDetails2.CauseCode = Me.lstCauseCode.SelectedItem.Text

        ' These six values come straight from the posted form by field name rather than through
        ' server controls, so they hold whatever the browser sent, and a non-numeric value makes
        ' CInt throw.
        oCallDetails2.Key1 = CInt(Request.Form("lstKey1"))
        oCallDetails2.Key2 = CInt(Request.Form("lstKey2"))
        oCallDetails2.Key3 = CInt(Request.Form("lstKey3"))
        oCallDetails2.QueueID = CInt(Request.Form("lstQueue"))
        oCallDetails2.SkillGroupID = CInt(Request.Form("lstSkillGroup"))
        oCallDetails2.UserID = CInt(Request.Form("lstUser"))

        ' A blank or unparseable due date leaves DueDate as Nothing instead of raising an error.
        ' The estimated solution date below follows the same rule.
        strDateValue = oDateFormat.CorrectFormat(Trim(Me.txtDueDate.Text), True)
        If IsDate(strDateValue) = True Then
            oCallDetails2.DueDate = CDate(strDateValue)
        Else
            oCallDetails2.DueDate = Nothing
        End If

        strDateValue = oDateFormat.CorrectFormat(Trim(Me.txtEstSolDate.Text), True)
        If IsDate(strDateValue) = True Then
            oCallDetails2.EstSolDate = CDate(strDateValue)
        Else
            oCallDetails2.EstSolDate = Nothing
        End If

        ' The numeric IDs are converted, while the GUID companions are copied as plain text.
        oCallDetails2.CompanyID = CInt(Me.txtCompanyID.Value)
        oCallDetails2.ContactID = CInt(Me.txtContactID.Value)
        oCallDetails2.CompanyIDGUID = Me.txtCompanyIDGUID.Value
        oCallDetails2.ContactIDGUID = Me.txtContactIDGUID.Value

        oCallDetails2.CompanyName = Me.txtCompanyName.Text
        oCallDetails2.JobTitle = Me.txtJobTitle.Text
        oCallDetails2.FirstName = Me.txtFirstName.Text
        oCallDetails2.LastName = Me.txtLastName.Text
        oCallDetails2.Email = Me.txtEmail.Text
        oCallDetails2.Username = Me.txtUsername.Text
        oCallDetails2.Phone = Me.txtPhone.Text
        oCallDetails2.Division = Me.txtDivision.Text
        oCallDetails2.Department = Me.txtDepartment.Text
        oCallDetails2.Location = Me.txtLocation.Text
        oCallDetails2.Computer = Me.txtComputer.Text

        ' The Req-prefixed block repeats the contact mapping above with its own set of controls
        ' and properties.
        oCallDetails2.ReqCompanyID = CInt(Me.txtReqCompanyID.Value)
        oCallDetails2.ReqContactID = CInt(Me.txtReqContactID.Value)
        oCallDetails2.ReqCompanyIDGUID = Me.txtReqCompanyIDGUID.Value
        oCallDetails2.ReqContactIDGUID = Me.txtReqContactIDGUID.Value

        oCallDetails2.ReqCompanyName = Me.txtReqCompanyName.Text
        oCallDetails2.ReqJobTitle = Me.txtReqJobTitle.Text
        oCallDetails2.ReqFirstName = Me.txtReqFirstName.Text
        oCallDetails2.ReqLastName = Me.txtReqLastName.Text
        oCallDetails2.ReqEmail = Me.txtReqEmail.Text
        oCallDetails2.ReqUsername = Me.txtReqUsername.Text
        oCallDetails2.ReqPhone = Me.txtReqPhone.Text
        oCallDetails2.ReqDivision = Me.txtReqDivision.Text
        oCallDetails2.ReqDepartment = Me.txtReqDepartment.Text
        oCallDetails2.ReqLocation = Me.txtReqLocation.Text
        oCallDetails2.ReqComputer = Me.txtReqComputer.Text

        Return oCallDetails2
    End Function
#End Region

#Region " Set Lists "

#Region " Set Urgency List "
    ''' <summary>
    ''' Set_Urgency through Set_CauseCode share one pattern. Each passes the page connection string
    ''' to a new SystemWebTools, then hands Set_ListBox the list, a two-column query, the value and
    ''' text column names, a True flag and the value to preselect. Each one returns True
    ''' unconditionally.
    ''' </summary>
    Public Function Set_Urgency(ByVal intListValue As Integer) As Boolean
        Dim oListTools As New SystemWebTools
        oListTools.ConnectionString = strConnect

        oListTools.Set_ListBox(Me.lstUrgency, "SELECT tbl_Urgency.UrgencyID ,tbl_Urgency.Urgency FROM tbl_Urgency ORDER BY UrgencyID", "UrgencyID", "Urgency", True, intListValue)
        Return True
    End Function
#End Region

#Region " Set Risk List "
    Public Function Set_Risk(ByVal intListValue As Integer) As Boolean
        Dim oListTools As New SystemWebTools
        oListTools.ConnectionString = strConnect

        ' Risk, like urgency and impact, is ordered by ID, so the list follows the table's
        ' numbering.
        oListTools.Set_ListBox(Me.lstRisk, "SELECT tbl_Risk.RiskID ,tbl_Risk.Risk FROM tbl_Risk ORDER BY RiskID", "RiskID", "Risk", True, intListValue)
        Return True
    End Function
#End Region

#Region " Set Product Type List "
    Public Function Set_ProductType(ByVal intListValue As Integer) As Boolean
        Dim oListTools As New SystemWebTools
        oListTools.ConnectionString = strConnect

        ' Product types, products, service areas, symptom codes and cause codes are ordered by
        ' their text, not by ID.
        oListTools.Set_ListBox(Me.lstProductType, "SELECT tbl_ProductType.ProductTypeID ,tbl_ProductType.ProductType FROM tbl_ProductType ORDER BY ProductType", "ProductTypeID", "ProductType", True, intListValue)
        Return True
    End Function
#End Region

#Region " Set Product List "
    Public Function Set_Product(ByVal intListValue As Integer) As Boolean
        Dim oListTools As New SystemWebTools
        oListTools.ConnectionString = strConnect

        oListTools.Set_ListBox(Me.lstProduct, "SELECT tbl_Product.ProductID ,tbl_Product.Product FROM tbl_Product ORDER BY Product", "ProductID", "Product", True, intListValue)
        Return True
    End Function
#End Region

#Region " Set Impact List "
    Public Function Set_Impact(ByVal intListValue As Integer) As Boolean
        Dim oListTools As New SystemWebTools
        oListTools.ConnectionString = strConnect

        oListTools.Set_ListBox(Me.lstImpact, "SELECT tbl_Impact.ImpactID ,tbl_Impact.Impact FROM tbl_Impact ORDER BY ImpactID", "ImpactID", "Impact", True, intListValue)
        Return True
    End Function
#End Region

#Region " Set Service Area List "
    Public Function Set_ServiceArea(ByVal intListValue As Integer) As Boolean
        Dim oListTools As New SystemWebTools
        oListTools.ConnectionString = strConnect

        oListTools.Set_ListBox(Me.lstServiceArea, "SELECT tbl_ServiceArea.ServiceAreaID ,tbl_ServiceArea.ServiceArea FROM tbl_ServiceArea ORDER BY ServiceArea", "ServiceAreaID", "ServiceArea", True, intListValue)
        Return True
    End Function
#End Region

#Region " Set Symptom Code List "
    Public Function Set_SymptomCode(ByVal intListValue As Integer) As Boolean
        Dim oListTools As New SystemWebTools
        oListTools.ConnectionString = strConnect

        oListTools.Set_ListBox(Me.lstSymptomCode, "SELECT tbl_SymptomCode.SymptomCodeID ,tbl_SymptomCode.SymptomCode FROM tbl_SymptomCode ORDER BY SymptomCode", "SymptomCodeID", "SymptomCode", True, intListValue)
        Return True
    End Function

#End Region

#Region " Set Cause Code List "
    Public Function Set_CauseCode(ByVal intListValue As Integer) As Boolean
        Dim oListTools As New SystemWebTools
        oListTools.ConnectionString = strConnect

        oListTools.Set_ListBox(Me.lstCauseCode, "SELECT tbl_CauseCode.CauseCodeID ,tbl_CauseCode.CauseCode FROM tbl_CauseCode ORDER BY CauseCode", "CauseCodeID", "CauseCode", True, intListValue)
        Return True
    End Function

#End Region

#Region " Set Call Types List "
    ''' <summary>
    ''' Unlike the helper-based lists, this one is built row by row from a data reader so that a
    ''' placeholder entry can be put ahead of the table rows.
    ''' </summary>
    Public Function Set_CallTypes(ByVal intListValue As Integer) As Boolean
        Dim intSelectedIndex As Integer = 0
        Dim intCount As Integer = 0
        Dim objDatabase As New SqlDatabase(strConnect)

        ' strSQL is a page-level field that each of these functions overwrites before use.
        strSQL = "SELECT CallTypeID, CallTypeTitle From tbl_CallType Order By CallTypeTitle"
        Dim drCallTypes As SqlClient.SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        Try
            intCount = 0
            Me.lstCallType.Items.Clear()
            ' The placeholder's value of 0 is what Get_FormCallDetails stores as CallTypeID when
            ' no real type is chosen.
            Me.lstCallType.Items.Add(New ListItem("{ Select Below }", "0"))
            While drCallTypes.Read
                intCount = intCount + 1
                Me.lstCallType.Items.Add(New ListItem(CStr(drCallTypes("CallTypeTitle")), CInt(drCallTypes("CallTypeID")).ToString))
            End While
            Me.lstCallType.DataBind()

            ' A value of 0 skips preselection. For an ID not in the list, FindByValue returns
            ' Nothing, IndexOf gives -1, and the selection is left unchanged.
            If intListValue <> 0 Then
                intSelectedIndex = Me.lstCallType.Items.IndexOf(Me.lstCallType.Items.FindByValue(intListValue.ToString))
                If intSelectedIndex <> -1 Then
                    Me.lstCallType.SelectedIndex = intSelectedIndex
                End If
            End If
        Finally
            ' Finally closes the reader even when a row fails to convert. The reader is opened
            ' before Try, so a failing ExecuteReader leaves nothing to close.
            drCallTypes.Close()
            drCallTypes = Nothing
        End Try

        Return True
    End Function

#End Region

#Region " Set Received By List "
    ''' <summary>
    ''' Binds through a DataSet instead of a reader and adds no placeholder, so the list holds only
    ''' tbl_ReceivedBy rows, ordered by ID.
    ''' </summary>
    Public Function Set_ReceivedBy(ByVal intListValue As Integer) As Boolean
        Dim intSelectedIndex As Integer = 0
        Dim objDatabase As New SqlDatabase(strConnect)
        Dim dsReceivedBy As New DataSet

        strSQL = "SELECT ReceivedByID, ReceivedByTitle From tbl_ReceivedBy Order By ReceivedByID"
        dsReceivedBy = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        Me.lstReceivedBy.DataSource = dsReceivedBy.Tables(0).DefaultView
        Me.lstReceivedBy.DataValueField = "ReceivedByID"
        Me.lstReceivedBy.DataTextField = "ReceivedByTitle"
        Me.lstReceivedBy.DataBind()

        If intListValue <> 0 Then
            intSelectedIndex = Me.lstReceivedBy.Items.IndexOf(Me.lstReceivedBy.Items.FindByValue(intListValue.ToString))
            If intSelectedIndex <> -1 Then
                Me.lstReceivedBy.SelectedIndex = intSelectedIndex
            End If
        End If

        ' Disposing here does not empty the list, because DataBind has already copied the rows
        ' into list items.
        dsReceivedBy.Dispose()
        dsReceivedBy = Nothing

        Return True
    End Function
#End Region

#Region " Set Solution Type List "
    ''' <summary>
    ''' Same DataSet binding as Set_ReceivedBy, used for the solution types table with ID ordering.
    ''' </summary>
    Public Function Set_SolutionType(ByVal intListValue As Integer) As Boolean
        Dim intSelectedIndex As Integer = 0
        Dim objDatabase As New SqlDatabase(strConnect)
        Dim dsSolutionTypes As New DataSet

        strSQL = "SELECT SolutionTypeID, SolutionTypeText From tbl_SolutionTypes Order By SolutionTypeID"
        dsSolutionTypes = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        Me.lstSolutionType.DataSource = dsSolutionTypes.Tables(0).DefaultView
        Me.lstSolutionType.DataValueField = "SolutionTypeID"
        Me.lstSolutionType.DataTextField = "SolutionTypeText"
        Me.lstSolutionType.DataBind()

        If intListValue <> 0 Then
            intSelectedIndex = Me.lstSolutionType.Items.IndexOf(Me.lstSolutionType.Items.FindByValue(intListValue.ToString))
            If intSelectedIndex <> -1 Then
                Me.lstSolutionType.SelectedIndex = intSelectedIndex
            End If
        End If

        dsSolutionTypes.Dispose()
        dsSolutionTypes = Nothing

        Return True

    End Function
#End Region

#Region " Set Priority List "
    ''' <summary>
    ''' Builds the list by hand because each item's text depends on intQueueID. A correlated
    ''' subquery fetches the DisplayLabel for that queue and each priority. It returns NULL when no
    ''' row exists, and SQL Server raises an error if more than one row matches a queue and priority
    ''' pair.
    ''' </summary>
    Public Function Set_Priority(ByVal intQueueID As Integer, ByVal intListValue As Integer) As Boolean
        Dim intSelectedIndex As Integer = 0
        Dim intTempID As Integer = 0
        Dim strDisplayText As String = String.Empty
        Dim objDatabase As New SqlDatabase(strConnect)

        strSQL = "SELECT tbl_Priority.PriorityID, tbl_Priority.PriorityDesc, (Select tbl_QueueDueDates.DisplayLabel " & _
                 "From tbl_QueueDueDates Where QueueID = " & intQueueID.ToString & " And PriorityID = tbl_Priority.PriorityID) AS DisplayLabel " & _
                 "From tbl_Priority Order By tbl_Priority.PriorityID"

        Dim drPriorityList As SqlClient.SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        Try
            ' Clearing first keeps repeated calls, such as after a queue change, from adding
            ' duplicate items. No placeholder is added here.
            Me.lstPriority.Items.Clear()
            While drPriorityList.Read
                intTempID = CInt(drPriorityList("PriorityID"))
                ' Worked example: priority 2 with label "4 hours" shows "2 4 hours", while
                ' priority 3 with no label shows "3". The item value is the bare ID in both cases.
                If IsDBNull(drPriorityList("DisplayLabel")) = False Then
                    strDisplayText = (intTempID.ToString & " " & CType(drPriorityList("DisplayLabel"), String))
                Else
                    strDisplayText = intTempID.ToString
                End If

                Me.lstPriority.Items.Add(New ListItem(strDisplayText, intTempID.ToString))
            End While
            Me.lstPriority.DataBind()

            If intListValue <> 0 Then
                intSelectedIndex = Me.lstPriority.Items.IndexOf(Me.lstPriority.Items.FindByValue(intListValue.ToString))
                If intSelectedIndex <> -1 Then
                    Me.lstPriority.SelectedIndex = intSelectedIndex
                End If
            End If
        Finally
            drPriorityList.Close()
            drPriorityList = Nothing
        End Try

        Return True
    End Function
#End Region

#End Region

End Class
