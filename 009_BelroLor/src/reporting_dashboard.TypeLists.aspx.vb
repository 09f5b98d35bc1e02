' Fills the report filter drop-downs on the dashboard page from lookup tables, and fills the key
' lists from the keys set up for the chosen queue. Every method takes the same path: it opens the
' database with the page's connection string and stores its query in the shared strSQL field. It
' then runs that query with the global command timeout, binds the first result table to one list
' control, adds placeholder items at the top and tries to reselect an ID the caller passed in. The
' key lists form a chain: the queue in lstParam1 feeds primary keys in lstParam13, then secondary
' keys in lstParam15 and tertiary keys in lstParam17. So Set_Keys must run level by level, with
' each parent list already bound and selected.
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data

Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class reporting_dashboard
    Inherits System.Web.UI.Page


#Region "Drop Down Functions"
    ''' <summary>
    ''' Loads every problem type into lstParam4, sorted by title, with "{ Any }" (value 0) on top. A
    ''' nonzero intListValue is reselected if that ID is among the rows; otherwise the list keeps
    ''' its default selection. Set_ChangeRequestTypes binds the same lstParam4, so whichever is
    ''' called last decides what the list holds.
    ''' </summary>
    Public Function Set_ProblemTypes(ByVal intListValue As Integer) As Boolean
        'Binds the ProblemType List Controls
        Dim intListIndex As Integer = 0
        ' Each call builds its own SqlDatabase from the page-level strConnect, and nothing
        ' database-related is cached between calls.
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        ' The query text goes into the shared strSQL field, so after this call that field holds
        ' this statement instead of any earlier one. The ORDER BY fixes the display order of the
        ' bound items.
        strSQL = "SELECT ProblemTypeID, ProblemTypeTitle From tbl_ProblemType Order By ProblemTypeTitle"

        Dim belroLorCmd As DbCommand
        Dim dsPopulate As DataSet = New DataSet

        belroLorCmd = db.GetSqlStringCommand(strSQL)
        ' The timeout comes from the global settings object, so every lookup on the page shares
        ' one limit instead of the provider default.
        belroLorCmd.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        ' The DataSet created on the declaration line is replaced by the one ExecuteDataSet
        ' returns. Table 0 is the only result set this single SELECT produces.
        dsPopulate = db.ExecuteDataSet(belroLorCmd)
        ' Binding through DefaultView keeps the SQL order. The ID column becomes each item's Value
        ' and the title becomes its visible Text.
        lstParam4.DataSource = dsPopulate.Tables(0).DefaultView
        lstParam4.DataValueField = "ProblemTypeID"
        lstParam4.DataTextField = "ProblemTypeTitle"
        lstParam4.DataBind()
        ' The placeholder is inserted after DataBind because DataBind rebuilds the item collection
        ' and would drop anything added before it. Value 0 is what a caller reads back as "no
        ' filter".
        lstParam4.Items.Insert(0, New ListItem("{ Any }", "0"))
        ' Zero means there is nothing to reselect, and it also matches the placeholder, so the
        ' control's default selection is kept.
        If Not intListValue = 0 Then
            ' FindByValue compares strings, so the ID is turned into text first. When no item has
            ' that value, FindByValue returns Nothing and IndexOf yields -1, which the next test
            ' filters out. Example: rows with IDs 7 and 9 bind at indexes 1 and 2 after the
            ' placeholder, so intListValue 9 gives index 2.
            intListIndex = lstParam4.Items.IndexOf(lstParam4.Items.FindByValue(intListValue.ToString))
            If Not intListIndex = -1 Then
                lstParam4.SelectedIndex = intListIndex
            End If
        End If

        ' DataBind has already copied the rows into list items, so releasing the DataSet and the
        ' command here does not change what the list shows.
        dsPopulate.Dispose()
        dsPopulate = Nothing
        belroLorCmd.Dispose()
        ' The result is always True; a failing query or connection shows up as an exception, not
        ' as a False return.
        Return True

    End Function

    ''' <summary>
    ''' Same steps as Set_ProblemTypes, but reading the change request type table. It also targets
    ''' lstParam4 and replaces whatever items that list held before.
    ''' </summary>
    Public Function Set_ChangeRequestTypes(ByVal intListValue As Integer) As Boolean
        'Binds the Change Request Types List Controls
        Dim intListIndex As Integer = 0
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT ChangeRequestTypeID, ChangeRequestTypeTitle From tbl_ChangeRequestType Order By ChangeRequestTypeTitle"

        Dim belroLorCmd As DbCommand
        Dim dsPopulate As DataSet = New DataSet

        belroLorCmd = db.GetSqlStringCommand(strSQL)
        belroLorCmd.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        dsPopulate = db.ExecuteDataSet(belroLorCmd)
        lstParam4.DataSource = dsPopulate.Tables(0).DefaultView
        lstParam4.DataValueField = "ChangeRequestTypeID"
        lstParam4.DataTextField = "ChangeRequestTypeTitle"
        lstParam4.DataBind()
        lstParam4.Items.Insert(0, New ListItem("{ Any }", "0"))
        If Not intListValue = 0 Then
            intListIndex = lstParam4.Items.IndexOf(lstParam4.Items.FindByValue(intListValue.ToString))
            If Not intListIndex = -1 Then
                lstParam4.SelectedIndex = intListIndex
            End If
        End If

        dsPopulate.Dispose()
        dsPopulate = Nothing
        belroLorCmd.Dispose()
        Return True

    End Function

    ''' <summary>
    ''' Fills lstParam6 with the received-by values. Only one placeholder is added, so index 0 is "{
    ''' Any }" and the first table row sits at index 1.
    ''' </summary>
    Public Function Set_ReceivedBy(ByVal intListValue As Integer) As Boolean
        'Binds the Received By List Controls
        Dim intListIndex As Integer = 0
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT ReceivedByID, ReceivedByTitle From tbl_ReceivedBy Order By ReceivedByTitle"

        Dim belroLorCmd As DbCommand
        Dim dsPopulate As DataSet = New DataSet

        belroLorCmd = db.GetSqlStringCommand(strSQL)
        belroLorCmd.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        dsPopulate = db.ExecuteDataSet(belroLorCmd)
        lstParam6.DataSource = dsPopulate.Tables(0).DefaultView
        lstParam6.DataValueField = "ReceivedByID"
        lstParam6.DataTextField = "ReceivedByTitle"
        lstParam6.DataBind()
        lstParam6.Items.Insert(0, New ListItem("{ Any }", "0"))
        If Not intListValue = 0 Then
            intListIndex = lstParam6.Items.IndexOf(lstParam6.Items.FindByValue(intListValue.ToString))
            If Not intListIndex = -1 Then
                lstParam6.SelectedIndex = intListIndex
            End If
        End If

        dsPopulate.Dispose()
        dsPopulate = Nothing
        belroLorCmd.Dispose()
        Return True

    End Function

    ''' <summary>
    ''' Fills lstParam7 with urgencies and, unlike the single-placeholder lists, adds two
    ''' placeholders: "{ Any }" with -1 and "{ Unassigned }" with 0.
    ''' </summary>
    Public Function Set_Urgency(ByVal intListValue As Integer) As Boolean
        'Binds the Urgency List Controls
        Dim intListIndex As Integer = 0
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT UrgencyID, Urgency From tbl_Urgency Order By Urgency"

        Dim belroLorCmd As DbCommand
        Dim dsPopulate As DataSet = New DataSet

        belroLorCmd = db.GetSqlStringCommand(strSQL)
        belroLorCmd.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        dsPopulate = db.ExecuteDataSet(belroLorCmd)
        lstParam7.DataSource = dsPopulate.Tables(0).DefaultView
        lstParam7.DataValueField = "UrgencyID"
        lstParam7.DataTextField = "Urgency"
        lstParam7.DataBind()
        ' Both placeholders go to position 0, so the later insert pushes this one down. The final
        ' order is "{ Any }" (-1), then "{ Unassigned }" (0), then the table rows.
        lstParam7.Items.Insert(0, New ListItem("{ Unassigned }", "0"))
        lstParam7.Items.Insert(0, New ListItem("{ Any }", "-1"))
        ' Because 0 skips the lookup, a caller cannot preselect "{ Unassigned }" this way, while
        ' -1 does find and select "{ Any }". Example: urgency rows with IDs 2 and 4 sit at indexes
        ' 2 and 3, so intListValue 4 selects index 3.
        If Not intListValue = 0 Then
            intListIndex = lstParam7.Items.IndexOf(lstParam7.Items.FindByValue(intListValue.ToString))
            If Not intListIndex = -1 Then
                lstParam7.SelectedIndex = intListIndex
            End If
        End If

        dsPopulate.Dispose()
        dsPopulate = Nothing
        belroLorCmd.Dispose()
        Return True

    End Function

    ''' <summary>
    ''' Fills lstParam9 with risks using the two-placeholder layout (Any -1, then Unassigned 0), so
    ''' a bound row's index is its position in the result plus two.
    ''' </summary>
    Public Function Set_Risk(ByVal intListValue As Integer) As Boolean
        'Binds the Risk List Controls
        Dim intListIndex As Integer = 0
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT RiskID, Risk From tbl_Risk Order By Risk"

        Dim belroLorCmd As DbCommand
        Dim dsPopulate As DataSet = New DataSet

        belroLorCmd = db.GetSqlStringCommand(strSQL)
        belroLorCmd.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        dsPopulate = db.ExecuteDataSet(belroLorCmd)
        lstParam9.DataSource = dsPopulate.Tables(0).DefaultView
        lstParam9.DataValueField = "RiskID"
        lstParam9.DataTextField = "Risk"
        lstParam9.DataBind()
        lstParam9.Items.Insert(0, New ListItem("{ Unassigned }", "0"))
        lstParam9.Items.Insert(0, New ListItem("{ Any }", "-1"))
        If Not intListValue = 0 Then
            intListIndex = lstParam9.Items.IndexOf(lstParam9.Items.FindByValue(intListValue.ToString))
            If Not intListIndex = -1 Then
                lstParam9.SelectedIndex = intListIndex
            End If
        End If

        dsPopulate.Dispose()
        dsPopulate = Nothing
        belroLorCmd.Dispose()
        Return True

    End Function

    ''' <summary>
    ''' Product types go to lstParam8 with the same Any/Unassigned pair, sorted on the ProductType
    ''' text column.
    ''' </summary>
    Public Function Set_ProductType(ByVal intListValue As Integer) As Boolean
        'Binds the Product Type List Controls
        Dim intListIndex As Integer = 0
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT ProductTypeID, ProductType From tbl_ProductType Order By ProductType"

        Dim belroLorCmd As DbCommand
        Dim dsPopulate As DataSet = New DataSet

        belroLorCmd = db.GetSqlStringCommand(strSQL)
        belroLorCmd.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        dsPopulate = db.ExecuteDataSet(belroLorCmd)
        lstParam8.DataSource = dsPopulate.Tables(0).DefaultView
        lstParam8.DataValueField = "ProductTypeID"
        lstParam8.DataTextField = "ProductType"
        lstParam8.DataBind()
        lstParam8.Items.Insert(0, New ListItem("{ Unassigned }", "0"))
        lstParam8.Items.Insert(0, New ListItem("{ Any }", "-1"))
        If Not intListValue = 0 Then
            intListIndex = lstParam8.Items.IndexOf(lstParam8.Items.FindByValue(intListValue.ToString))
            If Not intListIndex = -1 Then
                lstParam8.SelectedIndex = intListIndex
            End If
        End If

        dsPopulate.Dispose()
        dsPopulate = Nothing
        belroLorCmd.Dispose()
        Return True

    End Function

    ''' <summary>
    ''' Products go to lstParam10. The query has no filter on product type, so this list always
    ''' holds every product whatever is chosen in lstParam8.
    ''' </summary>
    Public Function Set_Product(ByVal intListValue As Integer) As Boolean
        'Binds the Product List Controls
        Dim intListIndex As Integer = 0
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT ProductID, Product From tbl_Product Order By Product"

        Dim belroLorCmd As DbCommand
        Dim dsPopulate As DataSet = New DataSet

        belroLorCmd = db.GetSqlStringCommand(strSQL)
        belroLorCmd.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        dsPopulate = db.ExecuteDataSet(belroLorCmd)
        lstParam10.DataSource = dsPopulate.Tables(0).DefaultView
        lstParam10.DataValueField = "ProductID"
        lstParam10.DataTextField = "Product"
        lstParam10.DataBind()
        lstParam10.Items.Insert(0, New ListItem("{ Unassigned }", "0"))
        lstParam10.Items.Insert(0, New ListItem("{ Any }", "-1"))
        If Not intListValue = 0 Then
            intListIndex = lstParam10.Items.IndexOf(lstParam10.Items.FindByValue(intListValue.ToString))
            If Not intListIndex = -1 Then
                lstParam10.SelectedIndex = intListIndex
            End If
        End If

        dsPopulate.Dispose()
        dsPopulate = Nothing
        belroLorCmd.Dispose()
        Return True

    End Function

    ''' <summary>
    ''' Fills lstParam12 from tbl_Impact, with the Any (-1) and Unassigned (0) placeholders ahead of
    ''' the sorted rows.
    ''' </summary>
    Public Function Set_Impact(ByVal intListValue As Integer) As Boolean
        'Binds the Sevice Area Impact Controls
        Dim intListIndex As Integer = 0
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT ImpactID, Impact From tbl_Impact Order By Impact"

        Dim belroLorCmd As DbCommand
        Dim dsPopulate As DataSet = New DataSet

        belroLorCmd = db.GetSqlStringCommand(strSQL)
        belroLorCmd.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        dsPopulate = db.ExecuteDataSet(belroLorCmd)
        lstParam12.DataSource = dsPopulate.Tables(0).DefaultView
        lstParam12.DataValueField = "ImpactID"
        lstParam12.DataTextField = "Impact"
        lstParam12.DataBind()
        lstParam12.Items.Insert(0, New ListItem("{ Unassigned }", "0"))
        lstParam12.Items.Insert(0, New ListItem("{ Any }", "-1"))
        If Not intListValue = 0 Then
            intListIndex = lstParam12.Items.IndexOf(lstParam12.Items.FindByValue(intListValue.ToString))
            If Not intListIndex = -1 Then
                lstParam12.SelectedIndex = intListIndex
            End If
        End If

        dsPopulate.Dispose()
        dsPopulate = Nothing
        belroLorCmd.Dispose()
        Return True

    End Function

    ''' <summary>
    ''' Service areas go to lstParam14. Under the same reselect rule, a nonzero ID that is no longer
    ''' in the table leaves the default selection in place and raises no error.
    ''' </summary>
    Public Function Set_ServiceArea(ByVal intListValue As Integer) As Boolean
        'Binds the Sevice Area List Controls
        Dim intListIndex As Integer = 0
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT ServiceAreaID, ServiceArea From tbl_ServiceArea Order By ServiceArea"

        Dim belroLorCmd As DbCommand
        Dim dsPopulate As DataSet = New DataSet

        belroLorCmd = db.GetSqlStringCommand(strSQL)
        belroLorCmd.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        dsPopulate = db.ExecuteDataSet(belroLorCmd)
        lstParam14.DataSource = dsPopulate.Tables(0).DefaultView
        lstParam14.DataValueField = "ServiceAreaID"
        lstParam14.DataTextField = "ServiceArea"
        lstParam14.DataBind()
        lstParam14.Items.Insert(0, New ListItem("{ Unassigned }", "0"))
        lstParam14.Items.Insert(0, New ListItem("{ Any }", "-1"))
        If Not intListValue = 0 Then
            intListIndex = lstParam14.Items.IndexOf(lstParam14.Items.FindByValue(intListValue.ToString))
            If Not intListIndex = -1 Then
                lstParam14.SelectedIndex = intListIndex
            End If
        End If

        dsPopulate.Dispose()
        dsPopulate = Nothing
        belroLorCmd.Dispose()
        Return True

    End Function

    ''' <summary>
    ''' Symptom codes go to lstParam16 with the two-placeholder layout, ordered by the code text.
    ''' </summary>
    Public Function Set_SymptomCode(ByVal intListValue As Integer) As Boolean
        'Binds the Symptom Code List Controls
        Dim intListIndex As Integer = 0
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT SymptomCodeID, SymptomCode From tbl_SymptomCode Order By SymptomCode"

        Dim belroLorCmd As DbCommand
        Dim dsPopulate As DataSet = New DataSet

        belroLorCmd = db.GetSqlStringCommand(strSQL)
        belroLorCmd.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        dsPopulate = db.ExecuteDataSet(belroLorCmd)
        lstParam16.DataSource = dsPopulate.Tables(0).DefaultView
        lstParam16.DataValueField = "SymptomCodeID"
        lstParam16.DataTextField = "SymptomCode"
        lstParam16.DataBind()
        lstParam16.Items.Insert(0, New ListItem("{ Unassigned }", "0"))
        lstParam16.Items.Insert(0, New ListItem("{ Any }", "-1"))
        If Not intListValue = 0 Then
            intListIndex = lstParam16.Items.IndexOf(lstParam16.Items.FindByValue(intListValue.ToString))
            If Not intListIndex = -1 Then
                lstParam16.SelectedIndex = intListIndex
            End If
        End If

        dsPopulate.Dispose()
        dsPopulate = Nothing
        belroLorCmd.Dispose()
        Return True

    End Function

    ''' <summary>
    ''' Cause codes go to lstParam18. Like the other lookups, it runs its query on every call with
    ''' nothing cached, so calling it again rebinds the list from scratch.
    ''' </summary>
    Public Function Set_CauseCode(ByVal intListValue As Integer) As Boolean
        'Binds the CauseCode List Controls
        Dim intListIndex As Integer = 0
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        strSQL = "SELECT CauseCodeID, CauseCode From tbl_CauseCode Order By CauseCode"

        Dim belroLorCmd As DbCommand
        Dim dsPopulate As DataSet = New DataSet

        belroLorCmd = db.GetSqlStringCommand(strSQL)
        belroLorCmd.CommandTimeout = oGlobalSettings.SQLCommandTimeout
        dsPopulate = db.ExecuteDataSet(belroLorCmd)
        lstParam18.DataSource = dsPopulate.Tables(0).DefaultView
        lstParam18.DataValueField = "CauseCodeID"
        lstParam18.DataTextField = "CauseCode"
        lstParam18.DataBind()
        lstParam18.Items.Insert(0, New ListItem("{ Unassigned }", "0"))
        lstParam18.Items.Insert(0, New ListItem("{ Any }", "-1"))
        If Not intListValue = 0 Then
            intListIndex = lstParam18.Items.IndexOf(lstParam18.Items.FindByValue(intListValue.ToString))
            If Not intListIndex = -1 Then
                lstParam18.SelectedIndex = intListIndex
            End If
        End If

        dsPopulate.Dispose()
        dsPopulate = Nothing
        belroLorCmd.Dispose()
        Return True

    End Function

#End Region

#Region "Client Submitted"

    ''' <summary>
    ''' Binds one level of the key chain. Level 1 fills lstParam13 with primary keys for a queue,
    ''' level 2 fills lstParam15 with secondary keys for a queue and primary key, and level 3 fills
    ''' lstParam17 with tertiary keys for all three. Parent IDs come from strParam when a saved form
    ''' is reloaded and otherwise from the current selections in the parent lists, so in drop-down
    ''' mode a level can only be bound after its parents are selected.
    ''' </summary>
    Public Function Set_Keys(ByVal intKeyLevel As Integer, ByVal intListValue As Integer) As Boolean
        'Binds the Key Controls and populates based upon the parent
        Dim intListIndex As Integer = 0
        Dim strQueueID As String = String.Empty
        Dim strPrimaryKeyID As String = String.Empty
        Dim strSecondaryKeyID As String = String.Empty
        ' strSQL is cleared first so that an intKeyLevel other than 1, 2 or 3 leaves it empty.
        ' That skips the database call and returns True with no list changed.
        strSQL = String.Empty
        Select Case intKeyLevel
            Case 1
                ' A non-empty strParam(1) switches to reload mode, which takes the queue ID from
                ' the stored parameters instead of lstParam1.
                If strParam(1) <> "" Then
                    'user is doing an update and form is being reloaded
                    strQueueID = strParam(1)
                    strSQL = "SELECT tbl_PrimaryKeys.PrimaryKeyID AS KeyID, PrimaryKey AS KeyText FROM tbl_PrimaryKeys INNER JOIN " _
                            & "tbl_QueueKeySets ON tbl_QueueKeySets.PrimaryKeyID = tbl_PrimaryKeys.PrimaryKeyID  WHERE tbl_QueueKeySets.QueueID = @QueueID ORDER BY PrimaryKey"
                Else
                    ' Items.Item with SelectedIndex needs lstParam1 to have a selection; an index
                    ' of -1 throws instead of falling back to any value.
                    strQueueID = lstParam1.Items.Item(lstParam1.SelectedIndex).Value
                    strSQL = "SELECT tbl_PrimaryKeys.PrimaryKeyID AS KeyID, PrimaryKey AS KeyText FROM tbl_PrimaryKeys INNER JOIN " _
                        & "tbl_QueueKeySets ON tbl_QueueKeySets.PrimaryKeyID = tbl_PrimaryKeys.PrimaryKeyID  WHERE tbl_QueueKeySets.QueueID = @QueueID ORDER BY PrimaryKey"
                End If
            Case 2
                ' At this level, reload mode depends on the stored primary key strParam(13), yet
                ' the queue still comes from strParam(1). If strParam(13) is empty, both IDs are
                ' read from the lists even when strParam(1) is filled.
                If strParam(13) <> "" Then
                    'user is doing an update and form is being reloaded
                    strQueueID = strParam(1)
                    strPrimaryKeyID = strParam(13)
                    strSQL = "SELECT tbl_SecondaryKeys.SecondaryKeyID AS KeyID, SecondaryKey AS KeyText FROM tbl_SecondaryKeys INNER JOIN " _
                        & "tbl_QueueKeySets ON tbl_QueueKeySets.SecondaryKeyID = tbl_SecondaryKeys.SecondaryKeyID  WHERE tbl_QueueKeySets.QueueID = @QueueID AND tbl_QueueKeySets.PrimaryKeyID = @PrimaryKeyID ORDER BY SecondaryKey"

                Else
                    'user is selecting things from the drop downs
                    strQueueID = lstParam1.Items.Item(lstParam1.SelectedIndex).Value
                    ' If lstParam13 is left on "{ Any }", this value is "0" and the secondary
                    ' query runs with PrimaryKeyID 0.
                    strPrimaryKeyID = lstParam13.Items.Item(lstParam13.SelectedIndex).Value
                    strSQL = "SELECT tbl_SecondaryKeys.SecondaryKeyID AS KeyID, SecondaryKey AS KeyText FROM tbl_SecondaryKeys INNER JOIN " _
                        & "tbl_QueueKeySets ON tbl_QueueKeySets.SecondaryKeyID = tbl_SecondaryKeys.SecondaryKeyID  WHERE tbl_QueueKeySets.QueueID = @QueueID AND tbl_QueueKeySets.PrimaryKeyID = @PrimaryKeyID ORDER BY SecondaryKey"
                End If

            Case 3
                ' Level 3 enters reload mode only when the stored secondary key strParam(15) is
                ' set. It then takes all three parent IDs from strParam(1), (13) and (15).
                If strParam(15) <> "" Then
                    'user is doing an updated and form is being reloaded
                    strQueueID = strParam(1)
                    strPrimaryKeyID = strParam(13)
                    strSecondaryKeyID = strParam(15)
                    strSQL = "SELECT tbl_TertiaryKeys.TertiaryKeyID AS KeyID, TertiaryKey AS KeyText FROM tbl_TertiaryKeys INNER JOIN " _
                        & "tbl_QueueKeySets ON tbl_QueueKeySets.TertiaryKeyID = tbl_TertiaryKeys.TertiaryKeyID  WHERE tbl_QueueKeySets.QueueID = @QueueID AND tbl_QueueKeySets.PrimaryKeyID = @PrimaryKeyID AND tbl_QueueKeySets.SecondaryKeyID = @SecondaryKeyID ORDER BY TertiaryKey"
                Else
                    'user is selecting things from the dropdowns
                    strQueueID = lstParam1.Items.Item(lstParam1.SelectedIndex).Value
                    ' Both parent lists must already hold selections that belong to the chosen
                    ' queue, which binding levels 1 and 2 beforehand provides.
                    strPrimaryKeyID = lstParam13.Items.Item(lstParam13.SelectedIndex).Value
                    strSecondaryKeyID = lstParam15.Items.Item(lstParam15.SelectedIndex).Value
                    strSQL = "SELECT tbl_TertiaryKeys.TertiaryKeyID AS KeyID, TertiaryKey AS KeyText FROM tbl_TertiaryKeys INNER JOIN " _
                        & "tbl_QueueKeySets ON tbl_QueueKeySets.TertiaryKeyID = tbl_TertiaryKeys.TertiaryKeyID  WHERE tbl_QueueKeySets.QueueID = @QueueID AND tbl_QueueKeySets.PrimaryKeyID = @PrimaryKeyID AND tbl_QueueKeySets.SecondaryKeyID = @SecondaryKeyID ORDER BY TertiaryKey"
                End If

        End Select

        ' Empty only when intKeyLevel was outside 1 to 3, since every branch above assigns a
        ' query.
        If Not strSQL = "" Then
            'bind the keys to the list control
            Dim db As SqlDatabase = New SqlDatabase(strConnect)

            Dim belroLorCmd As DbCommand
            Dim dsPopulate As DataSet = New DataSet

            belroLorCmd = db.GetSqlStringCommand(strSQL)
            ' IDs are passed as parameters, not concatenated into the SQL. They arrive as strings
            ' but are declared Int32, so a non-numeric stored value makes the command fail when it
            ' runs.
            db.AddInParameter(belroLorCmd, "@QueueID", DbType.Int32, strQueueID)
            ' Parameters are added by level so each query gets exactly the placeholders it names:
            ' one at level 1, two at level 2 and three at level 3.
            If intKeyLevel >= 2 Then
                db.AddInParameter(belroLorCmd, "@PrimaryKeyID", DbType.Int32, strPrimaryKeyID)
            End If
            If intKeyLevel = 3 Then
                db.AddInParameter(belroLorCmd, "@SecondaryKeyID", DbType.Int32, strSecondaryKeyID)
            End If
            belroLorCmd.CommandTimeout = oGlobalSettings.SQLCommandTimeout
            dsPopulate = db.ExecuteDataSet(belroLorCmd)

            ' The result goes to this level's child list. The column aliases KeyID and KeyText let
            ' all three branches use the same field names.
            Select Case intKeyLevel
                Case 1
                    lstParam13.DataSource = dsPopulate.Tables(0).DefaultView
                    lstParam13.DataValueField = "KeyID"
                    lstParam13.DataTextField = "KeyText"
                    lstParam13.DataBind()
                    ' Key lists get only "{ Any }" with value 0, so 0 serves both as the
                    ' placeholder and as "no preselection" for intListValue.
                    lstParam13.Items.Insert(0, New ListItem("{ Any }", "0"))
                    If Not intListValue = 0 Then
                        intListIndex = lstParam13.Items.IndexOf(lstParam13.Items.FindByValue(intListValue.ToString))
                        If Not intListIndex = -1 Then
                            lstParam13.SelectedIndex = intListIndex
                        End If
                    End If
                ' Rebinding lstParam15 does not clear lstParam17. A caller that changes the
                ' primary key must also rebind level 3 if the tertiary list should follow.
                Case 2
                    lstParam15.DataSource = dsPopulate.Tables(0).DefaultView
                    lstParam15.DataValueField = "KeyID"
                    lstParam15.DataTextField = "KeyText"
                    lstParam15.DataBind()
                    lstParam15.Items.Insert(0, New ListItem("{ Any }", "0"))
                    If Not intListValue = 0 Then
                        intListIndex = lstParam15.Items.IndexOf(lstParam15.Items.FindByValue(intListValue.ToString))
                        If Not intListIndex = -1 Then
                            lstParam15.SelectedIndex = intListIndex
                        End If
                    End If
                ' Level 3 ends the chain; no method here reads lstParam17's selection.
                Case 3
                    lstParam17.DataSource = dsPopulate.Tables(0).DefaultView
                    lstParam17.DataValueField = "KeyID"
                    lstParam17.DataTextField = "KeyText"
                    lstParam17.DataBind()
                    lstParam17.Items.Insert(0, New ListItem("{ Any }", "0"))
                    If Not intListValue = 0 Then
                        intListIndex = lstParam17.Items.IndexOf(lstParam17.Items.FindByValue(intListValue.ToString))
                        If Not intListIndex = -1 Then
                            lstParam17.SelectedIndex = intListIndex
                        End If
                    End If

            End Select

            ' Cleanup runs only inside the branch where a command was created.
            dsPopulate.Dispose()
            dsPopulate = Nothing
            belroLorCmd.Dispose()
        End If
        ' Returns True on every path, including when intKeyLevel matched no case and nothing was
        ' bound.
        Return True
    End Function

#End Region

End Class
