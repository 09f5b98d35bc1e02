' Loads the change-request edit form's lookup lists from database tables, copies the posted form
' back onto the page-level oChangeRequestDetails2 object, and round-trips twenty custom free-text
' boxes through a stored XML document. The list loaders each clear and refill one control and can
' preselect a stored value, and Get_FormChangeRequestDetails later reads those controls'
' selections. The custom-text pair keys its data by record type 8, intChangeRequestID and
' intSiteID, so those fields must be set before either runs. Set_CustomFreeTextDetails also reads
' oChangeRequestDetails2.ChangeRequest for its audit entry, and Get_FormChangeRequestDetails fills
' that property from the form.
Imports System
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Configuration.ConfigurationManager
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Xml
Imports System.Math
Imports AlreRen.belroLor.Library

Partial Public Class manage_changerequest_rich
    Inherits System.Web.UI.Page

#Region "Variables"

#Region "Form Variables"
#End Region

#End Region

#Region "Form Variables"
#End Region

#Region "Controls"
#End Region

#Region "Functions"
    ''' <summary>
    ''' Reads the stored custom XML for this change request and puts the text of each CustomN
    ''' element into the box txtCustomText(500+N). If the load returns False or no XML comes back,
    ''' the boxes are left as they are. A box whose element is absent also keeps its current text.
    ''' </summary>
    Sub Get_CustomFreeTextDetails()
        Dim oCustomFreeTextDetails As New AlreRen.belroLor.Library.CustomFreeTextDetails
        oCustomFreeTextDetails.ConnectionString = strConnect
        ' Set_CustomFreeTextDetails uses the same record type value, so reads and writes reach the
        ' same stored record; change both together.
        oCustomFreeTextDetails.RecordTypeID = 8
        oCustomFreeTextDetails.RecordID = intChangeRequestID
        oCustomFreeTextDetails.SiteID = intSiteID
        If oCustomFreeTextDetails.GetCustomFreeTextDetails Then
            If Not IsNothing(oCustomFreeTextDetails.CustomDataXml) Then
                Dim i As Integer
                Dim oWebText As TextBox
                Dim oXmlDoc As New System.Xml.XmlDocument
                ' The library's document replaces the empty one created on the line above, and
                ' only that reference is read from here on.
                oXmlDoc = oCustomFreeTextDetails.CustomDataXml
                ' Element numbers 1 to 20 map to control IDs 501 to 520. For example, i = 3 reads
                ' Custom3 into txtCustomText503. All twenty boxes must exist on the page, because
                ' the found control is used without a check.
                For i = 1 To 20
                    oWebText = FindControl("txtCustomText" & (500 + i).ToString)
                    If oXmlDoc.GetElementsByTagName("Custom" & i.ToString).Count > 0 Then
                        ' If an element name appears more than once, only the first occurrence is
                        ' used.
                        oWebText.Text = oXmlDoc.GetElementsByTagName("Custom" & i.ToString).Item(0).InnerText
                    End If
                Next i
            End If
        End If
        oCustomFreeTextDetails = Nothing
    End Sub
    ''' <summary>
    ''' Builds a CustomFreeText XML string from all twenty boxes, saves it, and writes audit logs
    ''' that compare it with what was stored before.
    ''' </summary>
    Sub Set_CustomFreeTextDetails()
        Dim strCustomData As String
        Dim i As Integer
        ' The empty assignment is overwritten immediately. The string starts with the root
        ' element, and every Custom element is appended inside it.
        strCustomData = String.Empty
        strCustomData = "<CustomFreeText>"
        i = 0
        For i = 1 To 20
            ' Each value passes through SecurityElement.Escape so markup characters in user text
            ' cannot break the XML; for example, a<b is stored as a&lt;b. Empty boxes still
            ' produce an empty element, so all twenty tags are always written. The surrounding
            ' newlines are whitespace between elements and do not change the InnerText that
            ' Get_CustomFreeTextDetails reads back.
            strCustomData = strCustomData & vbNewLine & "<Custom" & i.ToString & ">" & System.Security.SecurityElement.Escape(CType(Page.FindControl("txtCustomText" & (500 + i).ToString), TextBox).Text) & "</Custom" & i.ToString & ">" & vbNewLine
        Next i
        strCustomData = strCustomData & "</CustomFreeText>"
        ' A separate object loads the record as it stands before saving; its CustomDataXml is the
        ' "before" image for the audit. This load must happen before SetCustomFreeTextDetails, or
        ' it would read the new values. Its return value is ignored.
        Dim oOldCustomFreeTextDetails As New AlreRen.belroLor.Library.CustomFreeTextDetails
        oOldCustomFreeTextDetails.ConnectionString = strConnect
        oOldCustomFreeTextDetails.RecordTypeID = 8
        oOldCustomFreeTextDetails.RecordID = intChangeRequestID
        oOldCustomFreeTextDetails.SiteID = intSiteID
        oOldCustomFreeTextDetails.GetCustomFreeTextDetails()
        Dim oCustomFreeTextDetails As New AlreRen.belroLor.Library.CustomFreeTextDetails
        oCustomFreeTextDetails.ConnectionString = strConnect
        oCustomFreeTextDetails.RecordTypeID = 8
        oCustomFreeTextDetails.RecordID = intChangeRequestID
        oCustomFreeTextDetails.SiteID = intSiteID
        oCustomFreeTextDetails.CustomData = strCustomData
        oCustomFreeTextDetails.SetCustomFreeTextDetails()
        ' The audit call receives the current user's ID and the change request's title text as
        ' context. It also receives both XML documents, the global settings and the geo location
        ' string.
        oCustomFreeTextDetails.GenerateAuditLogs(oSecurityCheck.UserID, oChangeRequestDetails2.ChangeRequest, oOldCustomFreeTextDetails.CustomDataXml, oCustomFreeTextDetails.CustomDataXml, oGlobalSettings, strGeoLocation)
    End Sub
    ''' <summary>
    ''' Copies every control on the form onto oChangeRequestDetails2 and returns that object.
    ''' Properties that the form leaves unset keep whatever value the object already held; for
    ''' example, EstimatedCost is untouched when its box is not numeric. The intUpdate argument does
    ''' not affect the result.
    ''' </summary>
    Public Function Get_FormChangeRequestDetails(ByVal intUpdate As Integer) As AlreRen.belroLor.Library.ChangeRequestDetails

        Dim strTempDate As String
        Dim i As Integer

        ' The hidden field must hold an integer string; an empty or non-numeric value makes CType
        ' throw.
        oChangeRequestDetails2.ChangeRequestID = CType(hdnChangeRequestID.Value, Integer)

        ' The session entry HD_USER must hold a UserDetails. The stored name is first and last
        ' name joined by one space.
        oChangeRequestDetails2.HDUserFullName = CType(Session("HD_USER"), UserDetails).UserFirstName & " " & CType(Session("HD_USER"), UserDetails).UserLastName

        ' Each list below supplies both its ID and its display text. The Set_ loaders must have
        ' filled these lists so that SelectedItem is not Nothing.
        oChangeRequestDetails2.ChangeRequestTypeID = CType(lstChangeRequestType.SelectedItem.Value, Integer)
        oChangeRequestDetails2.ChangeRequestType = lstChangeRequestType.SelectedItem.Text

        oChangeRequestDetails2.ReceivedByID = CType(lstReceivedBy.SelectedItem.Value, Integer)
        oChangeRequestDetails2.ReceivedBy = lstReceivedBy.SelectedItem.Text

        ' Only the priority ID is copied; its display label is not stored.
        oChangeRequestDetails2.PriorityID = CType(lstPriority.Value, Integer)

        oChangeRequestDetails2.ChangeRequest = txtChangeRequest.Text
        oChangeRequestDetails2.Description = txtDetails.Value

        oChangeRequestDetails2.UrgencyID = CType(lstUrgency.SelectedItem.Value, Integer)
        oChangeRequestDetails2.Urgency = lstUrgency.SelectedItem.Text

        oChangeRequestDetails2.RiskID = CType(lstRisk.SelectedItem.Value, Integer)
        oChangeRequestDetails2.Risk = lstRisk.SelectedItem.Text

        oChangeRequestDetails2.ProductTypeID = CType(lstProductType.SelectedItem.Value, Integer)
        oChangeRequestDetails2.ProductType = lstProductType.SelectedItem.Text

        oChangeRequestDetails2.ProductID = CType(lstProduct.SelectedItem.Value, Integer)
        oChangeRequestDetails2.Product = lstProduct.SelectedItem.Text

        oChangeRequestDetails2.ImpactID = CType(lstImpact.SelectedItem.Value, Integer)
        oChangeRequestDetails2.Impact = lstImpact.SelectedItem.Text

        oChangeRequestDetails2.ServiceAreaID = CType(lstServiceArea.SelectedItem.Value, Integer)
        oChangeRequestDetails2.ServiceArea = lstServiceArea.SelectedItem.Text

        oChangeRequestDetails2.SymptomCodeID = CType(lstSymptomCode.SelectedItem.Value, Integer)
        oChangeRequestDetails2.SymptomCode = lstSymptomCode.SelectedItem.Text

        oChangeRequestDetails2.CauseCodeID = CType(lstCauseCode.SelectedItem.Value, Integer)
        oChangeRequestDetails2.CauseCode = lstCauseCode.SelectedItem.Text

        ' These six values are read from raw posted fields by name rather than from server
        ' controls, so the posted names must stay lstKey1, lstQueue and so on. Non-numeric posted
        ' text throws on conversion.
        oChangeRequestDetails2.Key1 = CType(Request.Form("lstKey1"), Integer)
        oChangeRequestDetails2.Key2 = CType(Request.Form("lstKey2"), Integer)
        oChangeRequestDetails2.Key3 = CType(Request.Form("lstKey3"), Integer)

        oChangeRequestDetails2.QueueID = CType(Request.Form("lstQueue"), Integer)
        oChangeRequestDetails2.SkillGroupID = CType(Request.Form("lstSkillGroup"), Integer)
        oChangeRequestDetails2.UserID = CType(Request.Form("lstUser"), Integer)

        ' Each date box is trimmed and normalised by oDateFormat.CorrectFormat before IsDate
        ' checks it. Empty or unparseable input stores Nothing, which is the property type's
        ' default value, rather than raising an error.
        strTempDate = oDateFormat.CorrectFormat(Trim(txtDueDate.Text), True)
        If IsDate(strTempDate) Then
            oChangeRequestDetails2.DueDate = CType(strTempDate, Date)
        Else
            oChangeRequestDetails2.DueDate = Nothing
        End If

        strTempDate = oDateFormat.CorrectFormat(Trim(txtEstSolDate.Text), True)
        If IsDate(strTempDate) Then
            oChangeRequestDetails2.EstSolDate = CType(strTempDate, Date)
        Else
            oChangeRequestDetails2.EstSolDate = Nothing
        End If

        ' Company and contact IDs come from hidden fields that must hold integers. The GUID and
        ' text fields are copied as raw strings.
        oChangeRequestDetails2.CompanyID = CType(txtCompanyID.Value, Integer)
        oChangeRequestDetails2.ContactID = CType(txtContactID.Value, Integer)
        oChangeRequestDetails2.CompanyIDGUID = txtCompanyIDGUID.Value
        oChangeRequestDetails2.ContactIDGUID = txtContactIDGUID.Value
        oChangeRequestDetails2.CompanyName = txtCompanyName.Text
        oChangeRequestDetails2.JobTitle = txtJobTitle.Text
        oChangeRequestDetails2.FirstName = txtFirstName.Text
        oChangeRequestDetails2.LastName = txtLastName.Text
        oChangeRequestDetails2.Email = txtEmail.Text
        oChangeRequestDetails2.Username = txtUsername.Text
        oChangeRequestDetails2.Phone = txtPhone.Text
        oChangeRequestDetails2.Division = txtDivision.Text
        oChangeRequestDetails2.Department = txtDepartment.Text
        oChangeRequestDetails2.Location = txtLocation.Text
        oChangeRequestDetails2.Computer = txtComputer.Text

        ' The requester block mirrors the contact block above field for field, using the
        ' Req-prefixed controls and properties.
        oChangeRequestDetails2.ReqCompanyID = CType(txtReqCompanyID.Value, Integer)
        oChangeRequestDetails2.ReqContactID = CType(txtReqContactID.Value, Integer)
        oChangeRequestDetails2.ReqCompanyIDGUID = txtReqCompanyIDGUID.Value
        oChangeRequestDetails2.ReqContactIDGUID = txtReqContactIDGUID.Value
        oChangeRequestDetails2.ReqCompanyName = txtReqCompanyName.Text
        oChangeRequestDetails2.ReqJobTitle = txtReqJobTitle.Text
        oChangeRequestDetails2.ReqFirstName = txtReqFirstName.Text
        oChangeRequestDetails2.ReqLastName = txtReqLastName.Text
        oChangeRequestDetails2.ReqEmail = txtReqEmail.Text
        oChangeRequestDetails2.ReqUsername = txtReqUsername.Text
        oChangeRequestDetails2.ReqPhone = txtReqPhone.Text
        oChangeRequestDetails2.ReqDivision = txtReqDivision.Text
        oChangeRequestDetails2.ReqDepartment = txtReqDepartment.Text
        oChangeRequestDetails2.ReqLocation = txtReqLocation.Text
        oChangeRequestDetails2.ReqComputer = txtReqComputer.Text

        ' Planned and actual start/end dates follow the same normalise, IsDate check and Nothing
        ' fallback as the due dates.
        strTempDate = oDateFormat.CorrectFormat(Trim(txtCRPlanStart.Text), True)
        If IsDate(strTempDate) Then
            oChangeRequestDetails2.PlanStart = CType(strTempDate, Date)
        Else
            oChangeRequestDetails2.PlanStart = Nothing
        End If
        strTempDate = oDateFormat.CorrectFormat(Trim(txtCRPlanEnd.Text), True)
        If IsDate(strTempDate) Then
            oChangeRequestDetails2.PlanEnd = CType(strTempDate, Date)
        Else
            oChangeRequestDetails2.PlanEnd = Nothing
        End If

        strTempDate = oDateFormat.CorrectFormat(Trim(txtCRActualStart.Text), True)
        If IsDate(strTempDate) Then
            oChangeRequestDetails2.ActualStart = CType(strTempDate, Date)
        Else
            oChangeRequestDetails2.ActualStart = Nothing
        End If
        strTempDate = oDateFormat.CorrectFormat(Trim(txtCRActualEnd.Text), True)
        If IsDate(strTempDate) Then
            oChangeRequestDetails2.ActualEnd = CType(strTempDate, Date)
        Else
            oChangeRequestDetails2.ActualEnd = Nothing
        End If

        ' The estimated duration is totalled in seconds from the hour, minute and second boxes.
        ' For example, 2 h 15 m 30 s gives 2*3600 + 15*60 + 30 = 8130. A non-numeric part adds 0.
        ' A fractional entry is rounded to a whole number before multiplying, so 1.5 hours counts
        ' as 2*3600 = 7200.
        i = 0

        If IsNumeric(txtCREstimatedHour.Value) Then
            i = i + CType(txtCREstimatedHour.Value, Integer) * 3600
        End If
        If IsNumeric(txtCREstimatedMin.Value) Then
            i = i + CType(txtCREstimatedMin.Value, Integer) * 60
        End If
        If IsNumeric(txtCREstimatedSec.Value) Then
            i = i + CType(txtCREstimatedSec.Value, Integer)
        End If

        oChangeRequestDetails2.EstimatedTime = i

        ' The counter is reset so the actual time does not include the estimated total computed
        ' above.
        i = 0

        If IsNumeric(txtCRActualHour.Value) Then
            i = i + CType(txtCRActualHour.Value, Integer) * 3600
        End If
        If IsNumeric(txtCRActualMin.Value) Then
            i = i + CType(txtCRActualMin.Value, Integer) * 60
        End If
        If IsNumeric(txtCRActualSec.Value) Then
            i = i + CType(txtCRActualSec.Value, Integer)
        End If

        oChangeRequestDetails2.ActualTime = i

        ' A cost is assigned only when its box is numeric; otherwise the object's existing cost is
        ' left unchanged.
        If IsNumeric(txtCREstimatedCost.Value) Then
            oChangeRequestDetails2.EstimatedCost = CType(txtCREstimatedCost.Value, Decimal)
        End If
        If IsNumeric(txtCRActualCost.Value) Then
            oChangeRequestDetails2.ActualCost = CType(txtCRActualCost.Value, Decimal)
        End If

        oChangeRequestDetails2.BusinessImpactAnalysis = txtABusinessImpactAnalysis.Value
        oChangeRequestDetails2.BusinessProductivityLoss = txtAProductivityLoss.Text
        oChangeRequestDetails2.TechnicalResources = txtATechnicalResources.Value

        ' Justification follows the same pattern as the other lists: the ID comes from the
        ' selected value and the label from its text.
        oChangeRequestDetails2.JustificationCodeID = CType(lstJustificationCode.SelectedItem.Value, Integer)
        oChangeRequestDetails2.JustificationCode = lstJustificationCode.SelectedItem.Text
        oChangeRequestDetails2.Justification = txtJustification.Value
        oChangeRequestDetails2.PostImplementationReview = txtPostImplementationReview.Value

        Return oChangeRequestDetails2

    End Function
    ''' <summary>
    ''' Like the other Set_ loaders below, this fills one list from a lookup table through
    ''' SystemWebTools.Set_ListBox, passing the ID and text columns and intListValue as the item to
    ''' select. It always returns True.
    ''' </summary>
    Public Function Set_Urgency(ByVal intListValue As Integer) As Boolean

        Dim strSQL As String

        Dim oSystemWebTools As SystemWebTools
        oSystemWebTools = New SystemWebTools

        oSystemWebTools.ConnectionString = strConnect

        ' Urgency, risk and impact are listed in ID order. Product type, product, service area,
        ' symptom, cause and justification codes are listed alphabetically by text.
        strSQL = "SELECT tbl_Urgency.UrgencyID " & _
            ",tbl_Urgency.Urgency " & _
        "FROM tbl_Urgency ORDER BY UrgencyID"

        oSystemWebTools.Set_ListBox(lstUrgency, strSQL, "UrgencyID", "Urgency", True, intListValue)

        Return True

    End Function
    Public Function Set_Risk(ByVal intListValue As Integer) As Boolean

        Dim strSQL As String

        Dim oSystemWebTools As SystemWebTools
        oSystemWebTools = New SystemWebTools

        oSystemWebTools.ConnectionString = strConnect

        strSQL = "SELECT tbl_Risk.RiskID " & _
            ",tbl_Risk.Risk " & _
        "FROM tbl_Risk ORDER BY RiskID"

        oSystemWebTools.Set_ListBox(lstRisk, strSQL, "RiskID", "Risk", True, intListValue)

        Return True

    End Function
    Public Function Set_ProductType(ByVal intListValue As Integer) As Boolean

        Dim strSQL As String

        Dim oSystemWebTools As SystemWebTools
        oSystemWebTools = New SystemWebTools

        oSystemWebTools.ConnectionString = strConnect

        strSQL = "SELECT tbl_ProductType.ProductTypeID " & _
            ",tbl_ProductType.ProductType " & _
        "FROM tbl_ProductType ORDER BY ProductType"

        oSystemWebTools.Set_ListBox(lstProductType, strSQL, "ProductTypeID", "ProductType", True, intListValue)

        Return True

    End Function
    Public Function Set_Product(ByVal intListValue As Integer) As Boolean

        Dim strSQL As String

        Dim oSystemWebTools As SystemWebTools
        oSystemWebTools = New SystemWebTools

        oSystemWebTools.ConnectionString = strConnect

        strSQL = "SELECT tbl_Product.ProductID " & _
            ",tbl_Product.Product " & _
        "FROM tbl_Product ORDER BY Product"

        oSystemWebTools.Set_ListBox(lstProduct, strSQL, "ProductID", "Product", True, intListValue)

        Return True

    End Function
    Public Function Set_Impact(ByVal intListValue As Integer) As Boolean

        Dim strSQL As String

        Dim oSystemWebTools As SystemWebTools
        oSystemWebTools = New SystemWebTools

        oSystemWebTools.ConnectionString = strConnect

        strSQL = "SELECT tbl_Impact.ImpactID " & _
            ",tbl_Impact.Impact " & _
        "FROM tbl_Impact ORDER BY ImpactID"

        oSystemWebTools.Set_ListBox(lstImpact, strSQL, "ImpactID", "Impact", True, intListValue)

        Return True

    End Function
    Public Function Set_ServiceArea(ByVal intListValue As Integer) As Boolean

        Dim strSQL As String

        Dim oSystemWebTools As SystemWebTools
        oSystemWebTools = New SystemWebTools

        oSystemWebTools.ConnectionString = strConnect

        strSQL = "SELECT tbl_ServiceArea.ServiceAreaID " & _
            ",tbl_ServiceArea.ServiceArea " & _
        "FROM tbl_ServiceArea ORDER BY ServiceArea"

        oSystemWebTools.Set_ListBox(lstServiceArea, strSQL, "ServiceAreaID", "ServiceArea", True, intListValue)

        Return True

    End Function
    Public Function Set_SymptomCode(ByVal intListValue As Integer) As Boolean

        Dim strSQL As String

        Dim oSystemWebTools As SystemWebTools
        oSystemWebTools = New SystemWebTools

        oSystemWebTools.ConnectionString = strConnect

        strSQL = "SELECT tbl_SymptomCode.SymptomCodeID " & _
            ",tbl_SymptomCode.SymptomCode " & _
        "FROM tbl_SymptomCode ORDER BY SymptomCode"

        oSystemWebTools.Set_ListBox(lstSymptomCode, strSQL, "SymptomCodeID", "SymptomCode", True, intListValue)

        Return True

    End Function
    Public Function Set_CauseCode(ByVal intListValue As Integer) As Boolean

        Dim strSQL As String

        Dim oSystemWebTools As SystemWebTools
        oSystemWebTools = New SystemWebTools

        oSystemWebTools.ConnectionString = strConnect

        strSQL = "SELECT tbl_CauseCode.CauseCodeID " & _
            ",tbl_CauseCode.CauseCode " & _
        "FROM tbl_CauseCode ORDER BY CauseCode"

        oSystemWebTools.Set_ListBox(lstCauseCode, strSQL, "CauseCodeID", "CauseCode", True, intListValue)

        Return True

    End Function
    Public Function Set_JustificationCode(ByVal intListValue As Integer) As Boolean

        Dim strSQL As String

        Dim oSystemWebTools As SystemWebTools
        oSystemWebTools = New SystemWebTools

        oSystemWebTools.ConnectionString = strConnect

        ' The justification codes come from a change-request-specific table whose column names
        ' differ from the property names, so the value and text field arguments must match these
        ' column names.
        strSQL = "SELECT tbl_ChangeRequestJustificationCode.ChangeRequestJustificationCodeID " & _
            ",tbl_ChangeRequestJustificationCode.ChangeRequestJustificationCode " & _
        "FROM tbl_ChangeRequestJustificationCode ORDER BY ChangeRequestJustificationCode"

        oSystemWebTools.Set_ListBox(lstJustificationCode, strSQL, "ChangeRequestJustificationCodeID", "ChangeRequestJustificationCode", True, intListValue)

        Return True

    End Function
    ''' <summary>
    ''' Builds the change-request type list by hand from a data reader instead of through
    ''' SystemWebTools. The first entry is a "{ Select Below }" placeholder with value 0, so a form
    ''' left unselected posts ChangeRequestTypeID 0.
    ''' </summary>
    Public Function Set_ChangeRequestTypes(ByVal intListValue As Integer) As Boolean

        Dim intNewIndex As Integer
        Dim intOriginalValue As Integer

        intNewIndex = 0
        intOriginalValue = 0

        Dim oSQLDb As Database
        Dim objSqlDataReader As SqlDataReader

        ' strSQL is not declared in this method, so it refers to a variable at class level.
        oSQLDb = New SqlDatabase(strConnect)
        strSQL = "SELECT ChangeRequestTypeID, ChangeRequestTypeTitle From tbl_ChangeRequestType Order By ChangeRequestTypeTitle"
        objSqlDataReader = CType(oSQLDb.ExecuteReader(System.Data.CommandType.Text, strSQL), SqlDataReader)

        intOriginalValue = 0
        lstChangeRequestType.Items.Clear()
        lstChangeRequestType.Items.Add(New ListItem("{ Select Below }", "0"))
        While objSqlDataReader.Read()
            intOriginalValue = intOriginalValue + 1
            lstChangeRequestType.Items.Add(New ListItem(CType(objSqlDataReader.Item("ChangeRequestTypeTitle"), String), CType(objSqlDataReader.Item("ChangeRequestTypeID"), Integer).ToString))
        End While
        lstChangeRequestType.DataBind()

        'set to select the correct list item
        If Not intListValue = 0 Then
            intNewIndex = lstChangeRequestType.Items.IndexOf(lstChangeRequestType.Items.FindByValue(intListValue.ToString))
            If Not intNewIndex = -1 Then
                lstChangeRequestType.SelectedIndex = intNewIndex
            End If
        End If

        ' The reader stays open until the selection has been set, and is closed only after that.
        objSqlDataReader.Close()
        objSqlDataReader = Nothing

        Return True

    End Function
    ''' <summary>
    ''' Binds the received-by list straight from a DataSet, in ID order. Unlike the type list it has
    ''' no placeholder, so the first table row is the default when intListValue is 0 or not found.
    ''' </summary>
    Public Function Set_ReceivedBy(ByVal intListValue As Integer) As Boolean

        Dim intNewIndex As Integer
        intNewIndex = 0

        Dim oSQLDb As Database = New SqlDatabase(strConnect)
        Dim objDataSet As New DataSet
        strSQL = "SELECT ReceivedByID, ReceivedByTitle From tbl_ReceivedBy Order By ReceivedByID"
        objDataSet = oSQLDb.ExecuteDataSet(System.Data.CommandType.Text, strSQL)

        lstReceivedBy.DataSource = objDataSet.Tables(0).DefaultView
        lstReceivedBy.DataValueField = "ReceivedByID"
        lstReceivedBy.DataTextField = "ReceivedByTitle"
        lstReceivedBy.DataBind()

        'set to select the correct list item
        If Not intListValue = 0 Then
            intNewIndex = lstReceivedBy.Items.IndexOf(lstReceivedBy.Items.FindByValue(intListValue.ToString))
            If Not intNewIndex = -1 Then
                lstReceivedBy.SelectedIndex = intNewIndex
            End If
        End If

        objDataSet.Dispose()
        objDataSet = Nothing

        Return True

    End Function
    ''' <summary>
    ''' Fills the priority list for one queue, labelling each priority with that queue's due-date
    ''' display label where one exists. For example, PriorityID 2 with label "High" shows "2 High"
    ''' with value "2", and a priority without a label shows just "2".
    ''' </summary>
    Public Function Set_Priority(ByVal intQueueID As Integer, ByVal intListValue As Integer) As Boolean

        Dim intNewIndex As Integer

        intNewIndex = 0

        Dim intPriorityID As Integer
        Dim strLabel As String
        Dim strFullLabel As String

        strLabel = String.Empty
        strFullLabel = String.Empty

        Dim oSQLDb As Database
        Dim objSqlDataReader As SqlDataReader

        oSQLDb = New SqlDatabase(strConnect)
        ' intQueueID is inserted into the SQL as digits. The correlated subquery must return at
        ' most one row per queue and priority pair, or SQL Server rejects the query.
        strSQL = "SELECT tbl_Priority.PriorityID, tbl_Priority.PriorityDesc, (Select tbl_QueueDueDates.DisplayLabel From tbl_QueueDueDates Where QueueID = " & intQueueID.ToString & " And PriorityID = tbl_Priority.PriorityID) AS DisplayLabel From tbl_Priority Order By tbl_Priority.PriorityID"
        objSqlDataReader = CType(oSQLDb.ExecuteReader(System.Data.CommandType.Text, strSQL), SqlDataReader)

        ' Clearing first means a repeat call, for example with another queue, rebuilds the list
        ' instead of appending to it.
        lstPriority.Items.Clear()
        While objSqlDataReader.Read()
            intPriorityID = CType(objSqlDataReader.Item("PriorityID"), Integer)
            ' A queue with no due-date row for this priority yields DBNull, so only the number is
            ' shown.
            If Not IsDBNull(objSqlDataReader.Item("DisplayLabel")) Then
                strLabel = CType(objSqlDataReader.Item("DisplayLabel"), String)
                strFullLabel = intPriorityID.ToString & " " & strLabel
            Else
                strFullLabel = intPriorityID.ToString
            End If
            lstPriority.Items.Add(New ListItem(strFullLabel, intPriorityID.ToString))
        End While
        lstPriority.DataBind()

        'set to select the correct list item
        If Not intListValue = 0 Then
            ' Selection works as in the other loaders: 0 or a value not in the list leaves the
            ' current selection as it is.
            intNewIndex = lstPriority.Items.IndexOf(lstPriority.Items.FindByValue(intListValue.ToString))
            If Not intNewIndex = -1 Then
                lstPriority.SelectedIndex = intNewIndex
            End If
        End If

        objSqlDataReader.Close()
        objSqlDataReader = Nothing

        Return True

    End Function

#End Region

End Class
