' Lets a signed-in user search calls, problems and change requests in one of their active queues,
' filter the results by a cascade of three key levels and several optional lookup codes, and link
' a chosen result to the source record given in the query string. Page_Load takes filter values
' from the query string on first load or from the posted controls afterwards. It then rebuilds
' every list, drops selections the rebuilt lists no longer contain, and runs Search only when a
' real queue is chosen. CheckRecord gives each grid row script handlers, an icon and the record
' identity on its link button, and btnCreateLink_Click reads that identity back to write a link in
' both directions.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library


Public Class RecordsKnown
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Connection string used for every query on this page except the login check and ShortText,
    ''' which use oGlobalSettings.ConnectionString instead.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings


    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Dim intSourceRecordID As Integer = 0
        Dim intSourceRecordTypeID As Integer = 0
        Dim intQueueID As Integer = 0
        Dim intKey1 As Integer = 0
        Dim intKey2 As Integer = 0
        Dim intKey3 As Integer = 0
        Dim intProductTypeID As Integer = 0
        Dim intProductID As Integer = 0
        Dim intImpactID As Integer = 0
        Dim intServiceAreaID As Integer = 0
        Dim intSymptomCodeID As Integer = 0
        Dim intCauseCodeID As Integer = 0
        Dim blnCalls As Boolean = False
        Dim blnProblems As Boolean = False
        Dim blnChangeRequests As Boolean = False
        Dim intTop As Integer = 0
        Dim intUserID As Integer = 0

        ' force login check
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' Any failed check becomes -1, so the single test below handles both a failed check and a
        ' non-positive user ID.
        If oSecurityCheck.RunCheck = True Then
            intUserID = oSecurityCheck.UserID
        Else
            intUserID = -1
        End If
        ' Response.Redirect with one argument ends the response, so nothing below runs for a user
        ' who is not signed in.
        If intUserID <= 0 Then Response.Redirect("denied.aspx")


        ' On first load, filters come from the query string, and any missing or non-numeric value
        ' stays 0, meaning "no filter". On postback, the controls supply them instead.
        If Page.IsPostBack = False Then

            ' The source record and its type identify the record that a new link will be attached
            ' to. They are carried across postbacks in hidden fields.
            If IsNumeric(Request.QueryString("sourcerecordid")) Then
                intSourceRecordID = CType(Request.QueryString("sourcerecordid"), Integer)
            End If

            If IsNumeric(Request.QueryString("sourcerecordtypeid")) Then
                intSourceRecordTypeID = CType(Request.QueryString("sourcerecordtypeid"), Integer)
            End If

            If IsNumeric(Request.QueryString("queueid")) Then
                intQueueID = CType(Request.QueryString("queueid"), Integer)
            End If

            If IsNumeric(Request.QueryString("key1")) Then
                intKey1 = CType(Request.QueryString("key1"), Integer)
            End If

            If IsNumeric(Request.QueryString("key2")) Then
                intKey2 = CType(Request.QueryString("key2"), Integer)
            End If

            If IsNumeric(Request.QueryString("key3")) Then
                intKey3 = CType(Request.QueryString("key3"), Integer)
            End If


            If IsNumeric(Request.QueryString("producttypeid")) Then
                intProductTypeID = CType(Request.QueryString("producttypeid"), Integer)
            End If

            If IsNumeric(Request.QueryString("productid")) Then
                intProductID = CType(Request.QueryString("productid"), Integer)
            End If

            If IsNumeric(Request.QueryString("impactid")) Then
                intImpactID = CType(Request.QueryString("impactid"), Integer)
            End If

            If IsNumeric(Request.QueryString("serviceareaid")) Then
                intServiceAreaID = CType(Request.QueryString("serviceareaid"), Integer)
            End If

            If IsNumeric(Request.QueryString("symptomcodeid")) Then
                intSymptomCodeID = CType(Request.QueryString("symptomcodeid"), Integer)
            End If

            If IsNumeric(Request.QueryString("causecodeid")) Then
                intCauseCodeID = CType(Request.QueryString("causecodeid"), Integer)
            End If

            ' On first load all three record types are ticked. After that the checkboxes keep
            ' whatever the user posted.
            cboxCalls.Checked = True
            cboxProblems.Checked = True
            cboxChangeRequests.Checked = True

        Else

            ' These hidden fields were written as integers on the previous response, so they
            ' convert directly.
            intSourceRecordID = CType(hdnSourceRecordID.Value, Integer)
            intSourceRecordTypeID = CType(hdnSourceRecordTypeID.Value, Integer)

            ' If the placeholder item is still selected, this gives -1. Set_Queues keeps the
            ' placeholder in the list, so -1 survives the membership test below and Search is
            ' skipped because of the > 0 test.
            intQueueID = CType(lstQueue.Value, Integer)

            ' The key lists are read from the raw posted form by field name, not through the
            ' controls. Set_KeyList clears and refills these lists on every request.
            intKey1 = CType(Request.Form("lstKey1"), Integer)
            intKey2 = CType(Request.Form("lstKey2"), Integer)
            intKey3 = CType(Request.Form("lstKey3"), Integer)

            intProductTypeID = CType(lstProductType.SelectedValue, Integer)
            intProductID = CType(lstProduct.SelectedValue, Integer)
            intImpactID = CType(lstImpact.SelectedValue, Integer)
            intServiceAreaID = CType(lstServiceArea.SelectedValue, Integer)
            intSymptomCodeID = CType(lstSymptomCode.SelectedValue, Integer)
            intCauseCodeID = CType(lstCauseCode.SelectedValue, Integer)

        End If


        ' retain hidden field values for source record ID and record type
        hdnSourceRecordID.Value = intSourceRecordID.ToString
        ' Written back on every request, so a first-load query string value is still available
        ' when the link button posts back.
        hdnSourceRecordTypeID.Value = intSourceRecordTypeID.ToString


        Page.DataBind()


        ' Set_Queues must run before the membership test, because that test searches the freshly
        ' bound lstQueue items.
        Set_Queues(intQueueID)

        ' only search queues that the user is a member of
        If lstQueue.Items.FindByValue(intQueueID.ToString) Is Nothing Then
            ' A queue ID that is not among the user's active queues, for example one typed into
            ' the URL, is reset to 0, so no search runs.
            intQueueID = 0
        End If

        ' The key lists cascade: each level is filtered by the already validated levels above it.
        ' A parent reset to 0 makes the child list query with parent 0. For example, if key1=5 was
        ' posted but the new queue has no primary key 5, key1 becomes 0 and level 2 is filtered by
        ' PrimaryKeyID = 0.
        Set_KeyList(intQueueID, 1, 0, 0, intKey1)
        ' The level 1 list uses "0" for its placeholder, so an unmatched key falls back to the
        ' same value as "no filter".
        If lstKey1.Items.FindByValue(intKey1.ToString) Is Nothing Then intKey1 = 0
        Set_KeyList(intQueueID, 2, intKey1, 0, intKey2)
        If lstKey2.Items.FindByValue(intKey2.ToString) Is Nothing Then intKey2 = 0
        Set_KeyList(intQueueID, 3, intKey1, intKey2, intKey3)
        If lstKey3.Items.FindByValue(intKey3.ToString) Is Nothing Then intKey3 = 0

        Set_ProductType(intProductTypeID)
        Set_Product(intProductID)
        Set_Impact(intImpactID)
        Set_ServiceArea(intServiceAreaID)
        Set_SymptomCode(intSymptomCodeID)
        Set_CauseCode(intCauseCodeID)


        blnCalls = cboxCalls.Checked
        blnProblems = cboxProblems.Checked
        blnChangeRequests = cboxChangeRequests.Checked


        ' lstTop sets the row limit per record type. Any non-numeric value falls back to 10.
        If IsNumeric(lstTop.Value) Then
            intTop = CType(lstTop.Value, Integer)
        Else
            intTop = 10
        End If


        ' Both 0 (not a member) and -1 (placeholder) skip the search and hide the results header.
        If intQueueID > 0 Then

            spanResultsHeader.Visible = True

            Search(intQueueID, intKey1, intKey2, intKey3, intProductTypeID, intProductID, intImpactID, intServiceAreaID, intSymptomCodeID, intCauseCodeID, blnCalls, blnProblems, blnChangeRequests, intTop)

        Else

            spanResultsHeader.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Builds one SELECT per ticked record type, joins them with UNION, runs the query and binds
    ''' the grid. It then shows the row count or a no-results message. Each filter ID of 0 adds no
    ''' condition.
    ''' </summary>
    Public Sub Search(ByVal intQueueID As Integer, ByVal intKey1 As Integer, ByVal intKey2 As Integer, ByVal intKey3 As Integer, ByVal intProductTypeID As Integer, ByVal intProductID As Integer, ByVal intImpactID As Integer, ByVal intServiceAreaID As Integer, ByVal intSymptomCodeID As Integer, ByVal intCauseCodeID As Integer, ByVal blnCalls As Boolean, ByVal blnProblems As Boolean, ByVal blnChangeRequests As Boolean, ByVal intTop As Integer)

        Dim strSQL As String = String.Empty
        Dim strCallsSQL As String = String.Empty
        Dim strProblemsSQL As String = String.Empty
        Dim strChangeRequestsSQL As String = String.Empty
        Dim strWhere As String = String.Empty
        Dim intTotalRecords As Integer = 0
        Dim objDataSet As New DataSet


        ' Each condition starts with " AND", so the string can be appended directly after the
        ' queue condition in every SELECT. For example, key1=5 and impactid=2 give " AND Key1 = 5
        ' AND ImpactID = 2".
        strWhere = ""

        If intKey1 <> 0 Then
            strWhere += " AND Key1 = " & intKey1.ToString
        End If

        If intKey2 <> 0 Then
            strWhere += " AND Key2 = " & intKey2.ToString
        End If

        If intKey3 <> 0 Then
            strWhere += " AND Key3 = " & intKey3.ToString
        End If

        If intProductTypeID <> 0 Then
            strWhere += " AND ProductTypeID = " & intProductTypeID.ToString
        End If

        If intProductID <> 0 Then
            strWhere += " AND ProductID = " & intProductID.ToString
        End If

        If intImpactID <> 0 Then
            strWhere += " AND ImpactID = " & intImpactID.ToString
        End If

        If intServiceAreaID <> 0 Then
            strWhere += " AND ServiceAreaID = " & intServiceAreaID.ToString
        End If


        If intSymptomCodeID <> 0 Then
            strWhere += " AND SymptomCodeID = " & intSymptomCodeID.ToString
        End If

        If intCauseCodeID <> 0 Then
            strWhere += " AND CauseCodeID = " & intCauseCodeID.ToString
        End If


        ' Each branch tags its rows with a constant RecordTypeID (1 for calls, 4 for problems, 8
        ' for change requests). CheckRecord maps these constants to icons, and btnCreateLink_Click
        ' stores them in links.
        If blnCalls = True Then
            ' TOP applies to each SELECT separately. With intTop 10 and all three types ticked,
            ' the union can return up to 30 rows, and UNION also removes duplicate rows.
            strCallsSQL = "SELECT TOP " & intTop.ToString & " dbo.tbl_Calls.CallID AS RecordID, 1 AS RecordTypeID, dbo.tbl_Calls.Subject, dbo.tbl_CallStatus.CallStatusTitle AS Status FROM dbo.tbl_Calls LEFT OUTER JOIN dbo.tbl_CallStatus ON dbo.tbl_Calls.CallStatusID = dbo.tbl_CallStatus.CallStatusID WHERE (dbo.tbl_Calls.QueueID = " & intQueueID.ToString & ") " & strWhere

        End If


        If blnProblems = True Then
            strProblemsSQL = "SELECT TOP " & intTop.ToString & " dbo.tbl_Problems.ProblemID AS RecordID, 4 AS RecordTypeID, dbo.tbl_Problems.Subject, dbo.tbl_ProblemStatus.ProblemStatusTitle AS Status FROM dbo.tbl_Problems LEFT OUTER JOIN dbo.tbl_ProblemStatus ON dbo.tbl_Problems.ProblemStatusID = dbo.tbl_ProblemStatus.ProblemStatusID WHERE (dbo.tbl_Problems.QueueID = " & intQueueID.ToString & ") " & strWhere

        End If

        If blnChangeRequests = True Then
            strChangeRequestsSQL = "SELECT TOP " & intTop.ToString & " dbo.tbl_ChangeRequests.ChangeRequestID AS RecordID, 8 AS RecordTypeID, dbo.tbl_ChangeRequests.Subject, dbo.tbl_ChangeRequestStatus.ChangeRequestStatusTitle AS Status FROM dbo.tbl_ChangeRequests LEFT OUTER JOIN dbo.tbl_ChangeRequestStatus ON dbo.tbl_ChangeRequests.ChangeRequestStatusID = dbo.tbl_ChangeRequestStatus.ChangeRequestStatusID WHERE (dbo.tbl_ChangeRequests.QueueID = " & intQueueID.ToString & ") " & strWhere

        End If

        ' strip down depending on which record types were selected

        If strCallsSQL <> "" Then
            ' The first non-empty SELECT starts the statement, and later ones are added after
            ' UNION. If no type is ticked, strSQL stays empty and no query runs.
            strSQL = strCallsSQL
        End If

        If strProblemsSQL <> "" Then
            If strSQL <> "" Then
                strSQL += "UNION " & strProblemsSQL
            Else
                strSQL = strProblemsSQL
            End If
        End If

        If strChangeRequestsSQL <> "" Then
            If strSQL <> "" Then
                strSQL += "UNION " & strChangeRequestsSQL
            Else
                strSQL = strChangeRequestsSQL
            End If
        End If


        ' without a queue and a primary key, don't perform the search
        If intQueueID = 0 Or intKey1 = 0 Then strSQL = ""

        If strSQL <> "" Then

            objDataSet = New SqlDatabase(strConnect).ExecuteDataSet(CommandType.Text, strSQL)
            dgSearchResults.DataSource = objDataSet.Tables(0).DefaultView
            dgSearchResults.DataBind()
            ' The total shown is the number of rows actually returned after TOP and UNION, not the
            ' number of matching records in the tables.
            intTotalRecords = objDataSet.Tables(0).Rows.Count

            objDataSet.Dispose()
            objDataSet = Nothing

        End If


        ltTotalRecords.Text = intTotalRecords.ToString

        If intTotalRecords > 0 Then
            ltSystemMsg.Text = ""
        Else
            ' This hides the header here even though Page_Load made it visible, so an empty result
            ' shows only the message.
            spanResultsHeader.Visible = False
            ltSystemMsg.Text = "Sorry, no results were found."
        End If

    End Sub

    ''' <summary>
    ''' Fills lstQueue with the active queues (QueueStatus = 1) of the user held in session under
    ''' "HD_USER", sorted by name in descending order. It then reselects intListValue if present. It
    ''' always returns True.
    ''' </summary>
    Public Function Set_Queues(ByVal intListValue As Integer) As Boolean
        ' populates the queues

        Dim objDataSet As New DataSet
        Dim strSQL As String = String.Empty
        Dim intIndex As Integer = 0

        strSQL = "SELECT tbl_QueueUsers.UserID, tbl_QueueUsers.QueueID, tbl_Queues.QueueName, tbl_Queues.QueueStatus " & _
        "FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID " & _
        "WHERE UserID = " & CType(Session("HD_USER"), UserDetails).UserID.ToString & _
        " AND QueueStatus = 1 ORDER BY QueueName DESC"


        objDataSet = New SqlDatabase(strConnect).ExecuteDataSet(CommandType.Text, strSQL)

        lstQueue.DataSource = objDataSet.Tables(0).DefaultView
        lstQueue.DataValueField = "QueueID"
        lstQueue.DataTextField = "QueueName"
        lstQueue.DataBind()
        ' The placeholder's value is "-1", not "0" as in the key lists. Page_Load relies on this:
        ' a chosen placeholder still passes the membership test but fails the > 0 test.
        lstQueue.Items.Insert(0, New ListItem("{ Select Below }", "-1"))
        lstQueue.SelectedIndex = 0

        If intListValue <> 0 Then
            ' When no item matches, FindByValue returns Nothing and IndexOf returns -1, so the
            ' placeholder stays selected.
            intIndex = lstQueue.Items.IndexOf(lstQueue.Items.FindByValue(intListValue.ToString))
            If intIndex <> -1 Then
                lstQueue.SelectedIndex = intIndex
            End If
        End If

        objDataSet.Dispose()
        objDataSet = Nothing

        Return (True)

    End Function


    ''' <summary>
    ''' Rebuilds one of the three key lists from tbl_QueueKeySets, limited to the queue and to the
    ''' parent keys above it. It then reselects intKeyValue if present. intKeyLevel must be 1, 2 or
    ''' 3, because only those levels build a query.
    ''' </summary>
    Public Function Set_KeyList(ByVal intQueueID As Integer, ByVal intKeyLevel As Integer, ByVal intParent1ID As Integer, ByVal intParent2ID As Integer, ByVal intKeyValue As Integer) As Boolean
        ' populate the specified key list

        Dim objDataSet As New DataSet
        Dim strSQL As String = String.Empty
        Dim intROW As Integer = 0
        Dim intIndex As Integer = 0
        Dim strKeyIDField As String = String.Empty
        Dim strKeyField As String = String.Empty
        Dim objDataReader As SqlDataReader


        ' Level 2 filters by the primary key, and level 3 by both primary and secondary keys. The
        ' query returns DISTINCT IDs, because a key can appear in several key-set rows.
        Select Case intKeyLevel
            Case 1 : strSQL = "SELECT DISTINCT tbl_QueueKeySets.PrimaryKeyID, tbl_PrimaryKeys.PrimaryKey From tbl_QueueKeySets INNER JOIN tbl_PrimaryKeys ON tbl_QueueKeySets.PrimaryKeyID = tbl_PrimaryKeys.PrimaryKeyID WHERE QueueID = " & intQueueID.ToString & " Order By PrimaryKey"
                strKeyIDField = "PrimaryKeyID"
                strKeyField = "PrimaryKey"
            Case 2 : strSQL = "SELECT DISTINCT tbl_QueueKeySets.SecondaryKeyID, tbl_SecondaryKeys.SecondaryKey From tbl_QueueKeySets INNER JOIN tbl_SecondaryKeys ON tbl_QueueKeySets.SecondaryKeyID = tbl_SecondaryKeys.SecondaryKeyID WHERE QueueID = " & intQueueID.ToString & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString & " Order By SecondaryKey"
                strKeyIDField = "SecondaryKeyID"
                strKeyField = "SecondaryKey"
            Case 3 : strSQL = "SELECT DISTINCT tbl_QueueKeySets.TertiaryKeyID, tbl_TertiaryKeys.TertiaryKey From tbl_QueueKeySets INNER JOIN tbl_TertiaryKeys ON tbl_QueueKeySets.TertiaryKeyID = tbl_TertiaryKeys.TertiaryKeyID WHERE QueueID = " & intQueueID.ToString & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString & " AND tbl_QueueKeySets.SecondaryKeyID = " & intParent2ID.ToString & " Order By TertiaryKey"
                strKeyIDField = "TertiaryKeyID"
                strKeyField = "TertiaryKey"
        End Select


        ' The reader stays open while the list is filled and is closed after the Select Case. Each
        ' level reads the column names chosen above.
        objDataReader = CType(New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        intROW = 0

        ' load the list with the appropriate keys


        Select Case intKeyLevel
            Case 1
                ' Clearing first discards items from view state, so the list holds only keys valid
                ' for the current queue and parents. The "0" placeholder matches the value that
                ' means "no filter".
                lstKey1.Items.Clear()
                lstKey1.Items.Add(New ListItem("{ Select Below }", "0"))
                While objDataReader.Read
                    intROW += 1
                    lstKey1.Items.Add(New ListItem(CStr(objDataReader(strKeyField)), CStr(objDataReader(strKeyIDField))))
                End While

                lstKey1.DataBind()

                ' set to what was selected
                If intKeyValue <> 0 Then
                    intIndex = lstKey1.Items.IndexOf(lstKey1.Items.FindByValue(intKeyValue.ToString))
                    If intIndex <> -1 Then
                        lstKey1.SelectedIndex = intIndex
                    End If
                End If

            Case 2
                lstKey2.Items.Clear()
                lstKey2.Items.Add(New ListItem("{ Select Below }", "0"))
                While objDataReader.Read
                    intROW += 1
                    lstKey2.Items.Add(New ListItem(CStr(objDataReader(strKeyField)), CStr(objDataReader(strKeyIDField))))
                End While

                ' set to what was selected
                If intKeyValue <> 0 Then
                    intIndex = lstKey2.Items.IndexOf(lstKey2.Items.FindByValue(intKeyValue.ToString))
                    If intIndex <> -1 Then
                        lstKey2.SelectedIndex = intIndex
                    End If
                End If

            Case 3
                lstKey3.Items.Clear()
                lstKey3.Items.Add(New ListItem("{ Select Below }", "0"))
                While objDataReader.Read
                    intROW += 1
                    lstKey3.Items.Add(New ListItem(CStr(objDataReader(strKeyField)), CStr(objDataReader(strKeyIDField))))
                End While

                ' set to what was selected
                If intKeyValue <> 0 Then
                    intIndex = lstKey3.Items.IndexOf(lstKey3.Items.FindByValue(intKeyValue.ToString))
                    If intIndex <> -1 Then
                        lstKey3.SelectedIndex = intIndex
                    End If
                End If

        End Select


        objDataReader.Close()
        objDataReader = Nothing

        Return (True)

    End Function

    ''' <summary>
    ''' Fills lstProductType through the shared SystemWebTools helper, passing the query, the value
    ''' and text columns, a flag and the value to reselect. The other Set_ methods below follow the
    ''' same pattern.
    ''' </summary>
    Public Function Set_ProductType(ByVal intListValue As Integer) As Boolean
        ' populates the specified Product Type list

        Dim objWebTools As New SystemWebTools
        objWebTools.ConnectionString = strConnect
        objWebTools.Set_ListBox(lstProductType, "SELECT tbl_ProductType.ProductTypeID ,tbl_ProductType.ProductType FROM tbl_ProductType ORDER BY ProductType", "ProductTypeID", "ProductType", True, intListValue)

        Return (True)

    End Function

    Public Function Set_Product(ByVal intListValue As Integer) As Boolean
        ' populates the specified Product list

        Dim objWebTools As New SystemWebTools
        objWebTools.ConnectionString = strConnect
        objWebTools.Set_ListBox(lstProduct, "SELECT tbl_Product.ProductID ,tbl_Product.Product FROM tbl_Product ORDER BY Product", "ProductID", "Product", True, intListValue)

        Return (True)

    End Function

    Public Function Set_Impact(ByVal intListValue As Integer) As Boolean
        ' populates the specified Impact list

        Dim objWebTools As New SystemWebTools
        objWebTools.ConnectionString = strConnect
        ' Impacts are ordered by ID, while the other lookup lists are ordered by name.
        objWebTools.Set_ListBox(lstImpact, "SELECT tbl_Impact.ImpactID ,tbl_Impact.Impact FROM tbl_Impact ORDER BY ImpactID", "ImpactID", "Impact", True, intListValue)

        Return (True)

    End Function

    Public Function Set_ServiceArea(ByVal intListValue As Integer) As Boolean
        ' populates the specified Service Area list

        Dim objWebTools As New SystemWebTools
        objWebTools.ConnectionString = strConnect
        objWebTools.Set_ListBox(lstServiceArea, "SELECT tbl_ServiceArea.ServiceAreaID ,tbl_ServiceArea.ServiceArea FROM tbl_ServiceArea ORDER BY ServiceArea", "ServiceAreaID", "ServiceArea", True, intListValue)

        Return (True)

    End Function

    Public Function Set_SymptomCode(ByVal intListValue As Integer) As Boolean
        ' populates the specified Symptom Code list

        Dim objWebTools As New SystemWebTools
        objWebTools.ConnectionString = strConnect
        objWebTools.Set_ListBox(lstSymptomCode, "SELECT tbl_SymptomCode.SymptomCodeID ,tbl_SymptomCode.SymptomCode FROM tbl_SymptomCode ORDER BY SymptomCode", "SymptomCodeID", "SymptomCode", True, intListValue)

        Return (True)
    End Function

    Public Function Set_CauseCode(ByVal intListValue As Integer) As Boolean

        Dim objWebTools As New SystemWebTools
        objWebTools.ConnectionString = strConnect
        objWebTools.Set_ListBox(lstCauseCode, "SELECT tbl_CauseCode.CauseCodeID ,tbl_CauseCode.CauseCode FROM tbl_CauseCode ORDER BY CauseCode", "CauseCodeID", "CauseCode", True, intListValue)

        Return (True)

    End Function


    ''' <summary>
    ''' Handles each bound grid item. Header, footer and other item types are skipped, so only data
    ''' rows get script handlers, an icon and record data.
    ''' </summary>
    Public Sub CheckRecord(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)
        Dim intRecordTypeID As Integer = 0
        Dim intRecordID As Integer = 0

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim drv As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            ' row highlight
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & objArgs.Item.DataItem("RecordID") & "', '" & objArgs.Item.DataItem("RecordTypeID") & "');"
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & objArgs.Item.DataItem("RecordID") & "', '" & objArgs.Item.DataItem("RecordTypeID") & "');"

            Dim objImg As HtmlControls.HtmlImage = CType(objArgs.Item.FindControl("imgRecordIcon"), HtmlControls.HtmlImage)

            If Not IsDBNull(drv("RecordTypeID")) Then

                ' These cases match the constants that Search assigns. Any other type leaves the
                ' image source unchanged, and a null type hides the image.
                Select Case CType(drv("RecordTypeID"), Integer)
                    Case 1
                        objImg.Src = "images/call.png"
                    Case 4
                        objImg.Src = "images/problem.png"
                    Case 8
                        objImg.Src = "images/RFC.png"
                End Select

            Else
                objImg.Visible = False
            End If

            Dim objButton As Web.UI.WebControls.Button = CType(objArgs.Item.FindControl("btnCreateLink"), Web.UI.WebControls.Button)

            ' Both values are stored on the link button, and btnCreateLink_Click reads them back
            ' from the button's Attributes when it is clicked. A row with either value null gets
            ' no attributes, so the click handler sees 0 and writes nothing.
            If Not IsDBNull(drv("RecordID")) And Not IsDBNull(drv("RecordTypeID")) Then
                intRecordID = CType(drv("RecordID"), Integer)
                intRecordTypeID = CType(drv("RecordTypeID"), Integer)

                objButton.Attributes.Add("data-recordid", intRecordID.ToString)
                objButton.Attributes.Add("data-recordtypeid", intRecordTypeID.ToString)

            End If

            objImg = Nothing
            objButton = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Returns the plain text of strInString, cut to intLength characters and then extended to the
    ''' end of the word being cut. For example, "Printer not working" with length 5 gives "Print",
    ''' and the loop then adds "e", "r" and " ", giving "Printer ".
    ''' </summary>
    Function ShortText(strInString As String, intLength As Integer) As String


        Dim strTemp As String = String.Empty
        Dim strOut As String = String.Empty
        Dim strCharacter As String = String.Empty
        Dim intPos As Integer = 0
        Dim objUtils As New utils1

        objUtils.ConnectionString = oGlobalSettings.ConnectionString

        strTemp = objUtils.HTMLToPlainText(strInString)

        ' Mid is 1-based and accepts a length beyond the end, so text shorter than intLength comes
        ' back whole and skips the extension below.
        strOut = Mid(strTemp, 1, intLength)

        If Len(strOut) > 0 And Len(strOut) < Len(strTemp) Then
            ' No extension is needed if the cut already ends on a space or a period. Otherwise
            ' characters are added up to and including the next space or period, or until the text
            ' ends.
            If Mid(strOut, strOut.Length, 1) <> " " And Mid(strOut, strOut.Length, 1) <> "." Then
                intPos = strOut.Length + 1
                Do
                    strCharacter = Mid(strTemp, intPos, 1)
                    strOut += strCharacter
                    intPos += 1
                Loop Until (strCharacter = " " Or strCharacter = ".") Or intPos > strTemp.Length
            End If
        End If


        ShortText = strOut
    End Function

    ''' <summary>
    ''' Links the grid record whose button was clicked to the source record held in the hidden
    ''' fields. Missing or non-numeric values become 0, which blocks the write.
    ''' </summary>
    Protected Sub btnCreateLink_Click(sender As Object, e As EventArgs)
        Dim strSQL As String = String.Empty
        Dim intSysReplication As Integer = 0
        Dim intSiteID As Integer = 0
        Dim intSourceRecordID As Integer = 0
        Dim intSourceRecordTypeID As Integer = 0
        Dim intRecordID As Integer = 0
        Dim intRecordTypeID As Integer = 0


        Dim objButton As Web.UI.WebControls.Button = CType(sender, Web.UI.WebControls.Button)

        intSiteID = oGlobalSettings.SiteID

        If IsNumeric(hdnSourceRecordID.Value) Then
            intSourceRecordID = CType(hdnSourceRecordID.Value, Integer)
        End If

        If IsNumeric(hdnSourceRecordTypeID.Value) Then
            intSourceRecordTypeID = CType(hdnSourceRecordTypeID.Value, Integer)
        End If

        If IsNumeric(objButton.Attributes("data-recordid")) Then
            intRecordID = CType(objButton.Attributes("data-recordid"), Integer)
        End If

        If IsNumeric(objButton.Attributes("data-recordtypeid")) Then
            intRecordTypeID = CType(objButton.Attributes("data-recordtypeid"), Integer)
        End If

        ' SysReplication is a bit flag for the current site. For example, SiteID 3 gives 2 ^ 3 =
        ' 8. CType rounds the Double result from ^ to an Integer.
        intSysReplication = CType(2 ^ intSiteID, Integer)

        ' don't link a record to itself
        If intSourceRecordID <> 0 And intSourceRecordTypeID <> 0 And intRecordID <> 0 And intRecordTypeID <> 0 Then
            If Not (intSourceRecordID = intRecordID And intSourceRecordTypeID = intRecordTypeID) Then

                Dim objDatabase As New SqlDatabase(strConnect)

                ' Deleting both directions before inserting both keeps exactly one link row each
                ' way for this pair. Clicking the same button twice therefore leaves the same two
                ' rows, not duplicates.
                strSQL = "DELETE FROM tbl_RecordLinks WHERE RecordID = " & intSourceRecordID.ToString & " AND RecordTypeID = " & intSourceRecordTypeID.ToString & " AND RecordLinkID = " & intRecordID.ToString & " AND RecordLinkTypeID = " & intRecordTypeID.ToString
                objDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

                strSQL = "DELETE FROM tbl_RecordLinks WHERE RecordID = " & intRecordID.ToString & " AND RecordTypeID = " & intRecordTypeID.ToString & " AND RecordLinkID = " & intSourceRecordID.ToString & " AND RecordLinkTypeID = " & intSourceRecordTypeID.ToString
                objDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

                ' The link is written twice with the roles swapped, so it can be found from either
                ' record by querying on RecordID and RecordTypeID.
                strSQL = "INSERT INTO tbl_RecordLinks (RecordID, RecordTypeID, RecordLinkID, RecordLinkTypeID, SiteID, SysReplication) VALUES (" & intSourceRecordID.ToString & ", " & intSourceRecordTypeID.ToString & ", " & intRecordID.ToString & ", " & intRecordTypeID.ToString & ", " & intSiteID.ToString & ", " & intSysReplication.ToString & ")"
                objDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

                strSQL = "INSERT INTO tbl_RecordLinks (RecordID, RecordTypeID, RecordLinkID, RecordLinkTypeID, SiteID, SysReplication) VALUES (" & intRecordID.ToString & ", " & intRecordTypeID.ToString & ", " & intSourceRecordID.ToString & ", " & intSourceRecordTypeID.ToString & ", " & intSiteID.ToString & ", " & intSysReplication.ToString & ")"
                objDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

                objDatabase = Nothing

            End If
        End If

    End Sub


End Class
