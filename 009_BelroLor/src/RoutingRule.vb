''' <summary>
''' Holds one routing rule as a flat set of properties and moves it to and from the tbl_RoutingRules
''' table, plus up to three extra-data rows in tbl_RoutingRuleTypeData. Callers set ConnectionString
''' and RuleID, then call Get_RouteDetails to fill the fields from the database. To save, they fill
''' the fields and call Set_RouteDetails. Saving chooses between insert and update by whether a row
''' with the current RuleID exists, and on insert it assigns the next RuleID and RuleOrder itself.
''' The two methods share only the instance fields, and each opens its own SqlDatabase from the
''' stored connection string.
''' </summary>
Public Class RoutingRule
    ''' <summary>
    ''' Both database methods build a fresh SqlDatabase from this value, so it must be set before
    ''' either one is called.
    ''' </summary>
    Private _strConnectionString As String
    ''' <summary>
    ''' Key of the rule row. Get_RouteDetails reads by it, and Set_RouteDetails either updates by it
    ''' or replaces it with a newly allocated value.
    ''' </summary>
    Private _intRuleID As Integer
    Private _strRuleName As String
    ''' <summary>
    ''' Written to the database only on insert, where Set_RouteDetails computes it; the update
    ''' statement leaves the stored order unchanged.
    ''' </summary>
    Private _intRuleOrder As Integer
    ''' <summary>
    ''' DateEntered is written only on insert; updates leave it alone and stamp only LastUpdated.
    ''' </summary>
    Private _datDateEntered As DateTime
    Private _datLastUpdated As DateTime
    Private _intTemplateID As Integer
    Private _intQueueID As Integer
    Private _intGroupID As Integer
    Private _intUserID As Integer
    Private _intKey1 As Integer
    Private _intKey2 As Integer
    Private _intKey3 As Integer
    ''' <summary>
    ''' These ids are stored as plain integers. A NULL column loads as 0, and 0 is saved back as a
    ''' literal 0, not NULL.
    ''' </summary>
    Private _intCallTypeID As Integer
    Private _intPriorityID As Integer
    Private _intUrgencyID As Integer
    Private _intRiskID As Integer
    Private _intProductTypeID As Integer
    Private _intProductID As Integer
    Private _intImpactID As Integer
    Private _intServiceAreaID As Integer
    Private _intSymptomCodeID As Integer
    Private _intCauseCodeID As Integer
    ''' <summary>
    ''' The three RecID/Data pairs mirror this rule's tbl_RoutingRuleTypeData rows with RuleTypeID
    ''' 1, 2 and 3. The RecIDs are only loaded, never written back.
    ''' </summary>
    Private _intRule1RecID As Integer
    Private _intRule2RecID As Integer
    Private _intRule3RecID As Integer
    Private _strRule1Data As String
    Private _strRule2Data As String
    Private _strRule3Data As String
    Private _blnOpenConfirmation As Boolean
    ''' <summary>
    ''' Stored in the Status column. Set_RouteDetails forces it to False when all three RuleData
    ''' strings are empty.
    ''' </summary>
    Private _blnRouteStatus As Boolean


    Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal value As String)
            _strConnectionString = value
        End Set
    End Property
    Property RuleID() As Integer
        Get
            Return _intRuleID
        End Get
        Set(ByVal value As Integer)
            _intRuleID = value
        End Set
    End Property
    Property RuleName() As String
        Get
            Return _strRuleName
        End Get
        Set(ByVal value As String)
            _strRuleName = value
        End Set
    End Property
    Property RuleOrder() As Integer
        Get
            Return _intRuleOrder
        End Get
        Set(ByVal value As Integer)
            _intRuleOrder = value
        End Set
    End Property
    Property DateEntered() As DateTime
        Get
            Return _datDateEntered
        End Get
        Set(ByVal value As DateTime)
            _datDateEntered = value
        End Set
    End Property
    Property LastUpdated() As DateTime
        Get
            Return _datLastUpdated
        End Get
        Set(ByVal value As DateTime)
            _datLastUpdated = value
        End Set
    End Property
    Property TemplateID() As Integer
        Get
            Return _intTemplateID
        End Get
        Set(ByVal value As Integer)
            _intTemplateID = value
        End Set
    End Property
    Property QueueID() As Integer
        Get
            Return _intQueueID
        End Get
        Set(ByVal value As Integer)
            _intQueueID = value
        End Set
    End Property
    Property GroupID() As Integer
        Get
            Return _intGroupID
        End Get
        Set(ByVal value As Integer)
            _intGroupID = value
        End Set
    End Property
    Property UserID() As Integer
        Get
            Return _intUserID
        End Get
        Set(ByVal value As Integer)
            _intUserID = value
        End Set
    End Property
    Property Key1() As Integer
        Get
            Return _intKey1
        End Get
        Set(ByVal value As Integer)
            _intKey1 = value
        End Set
    End Property
    Property Key2() As Integer
        Get
            Return _intKey2
        End Get
        Set(ByVal value As Integer)
            _intKey2 = value
        End Set
    End Property
    Property Key3() As Integer
        Get
            Return _intKey3
        End Get
        Set(ByVal value As Integer)
            _intKey3 = value
        End Set
    End Property
    Property CallTypeID() As Integer
        Get
            Return _intCallTypeID
        End Get
        Set(ByVal value As Integer)
            _intCallTypeID = value
        End Set
    End Property
    Property PriorityID() As Integer
        Get
            Return _intPriorityID
        End Get
        Set(ByVal value As Integer)
            _intPriorityID = value
        End Set
    End Property
    Property UrgencyID() As Integer
        Get
            Return _intUrgencyID
        End Get
        Set(ByVal value As Integer)
            _intUrgencyID = value
        End Set
    End Property
    Property RiskID() As Integer
        Get
            Return _intRiskID
        End Get
        Set(ByVal value As Integer)
            _intRiskID = value
        End Set
    End Property
    Property ProductTypeID() As Integer
        Get
            Return _intProductTypeID
        End Get
        Set(ByVal value As Integer)
            _intProductTypeID = value
        End Set
    End Property
    Property ProductID() As Integer
        Get
            Return _intProductID
        End Get
        Set(ByVal value As Integer)
            _intProductID = value
        End Set
    End Property
    Property ImpactID() As Integer
        Get
            Return _intImpactID
        End Get
        Set(ByVal value As Integer)
            _intImpactID = value
        End Set
    End Property
    Property ServiceAreaID() As Integer
        Get
            Return _intServiceAreaID
        End Get
        Set(ByVal value As Integer)
            _intServiceAreaID = value
        End Set
    End Property
    Property SymptomCodeID() As Integer
        Get
            Return _intSymptomCodeID
        End Get
        Set(ByVal value As Integer)
            _intSymptomCodeID = value
        End Set
    End Property
    Property CauseCodeID() As Integer
        Get
            Return _intCauseCodeID
        End Get
        Set(ByVal value As Integer)
            _intCauseCodeID = value
        End Set
    End Property
    Property OpenConfirmation() As Boolean
        Get
            Return _blnOpenConfirmation
        End Get
        Set(ByVal value As Boolean)
            _blnOpenConfirmation = value
        End Set
    End Property
    Property RouteStatus() As Boolean
        Get
            Return _blnRouteStatus
        End Get
        Set(ByVal value As Boolean)
            _blnRouteStatus = value
        End Set
    End Property

    Property Rule1RecID() As Integer
        Get
            Return _intRule1RecID
        End Get
        Set(ByVal value As Integer)
            _intRule1RecID = value
        End Set
    End Property
    Property Rule2RecID() As Integer
        Get
            Return _intRule2RecID
        End Get
        Set(ByVal value As Integer)
            _intRule2RecID = value
        End Set
    End Property
    Property Rule3RecID() As Integer
        Get
            Return _intRule3RecID
        End Get
        Set(ByVal value As Integer)
            _intRule3RecID = value
        End Set
    End Property
    Property Rule1Data() As String
        Get
            Return _strRule1Data
        End Get
        Set(ByVal value As String)
            _strRule1Data = value
        End Set
    End Property
    Property Rule2Data() As String
        Get
            Return _strRule2Data
        End Get
        Set(ByVal value As String)
            _strRule2Data = value
        End Set
    End Property
    Property Rule3Data() As String
        Get
            Return _strRule3Data
        End Get
        Set(ByVal value As String)
            _strRule3Data = value
        End Set
    End Property

    ''' <summary>
    ''' Loads the rule whose RuleID is set and returns True only when the main row exists. When the
    ''' row is missing it returns False and leaves every field as it was, so callers should check
    ''' the result before trusting the properties.
    ''' </summary>
    Public Function Get_RouteDetails() As Boolean

        Dim returnValue As Boolean = False
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        Dim oReader As SqlClient.SqlDataReader
        Dim strSQL As String = ""

        ' A new database object is created on each call; the connection string is the only state
        ' the load and save methods take from each other.
        db = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(_strConnectionString)
        returnValue = False

        ' The RuleID goes into the statement as its integer text, so only the rule with exactly
        ' that id is selected.
        strSQL = "SELECT DateEntered, LastUpdated, " & _
            "RuleOrder, RuleName, " & _
            "TemplateID, QueueID, GroupID, UserID, " & _
            "Key1, Key2, Key3, " & _
            "CallTypeID, PriorityID, UrgencyID, " & _
            "RiskID, " & _
            "ProductTypeID, ProductID, " & _
            "ImpactID, ServiceAreaID, " & _
            "SymptomCodeID, CauseCodeID, " & _
            "OpenConfirmation, Status " & _
            "FROM tbl_RoutingRules " & _
            "WHERE RuleID = " & _intRuleID.ToString
        ' This reader stays open for all the field reads below, and it is closed again before the
        ' first extra-data query.
        oReader = db.ExecuteReader(CommandType.Text, strSQL)
        ' returnValue becomes True only here, and the extra-data loading below depends on it.
        If oReader.Read = True Then
            returnValue = True
            ' Each column maps NULL to a neutral value: 0 for ids, "" for text and False for
            ' flags. Assigning Nothing to a DateTime gives DateTime.MinValue, not an empty date.
            If IsDBNull(oReader.Item("DateEntered")) = False Then
                _datDateEntered = CDate(oReader.Item("DateEntered"))
            Else
                _datDateEntered = Nothing
            End If
            If IsDBNull(oReader.Item("LastUpdated")) = False Then
                _datLastUpdated = CDate(oReader.Item("LastUpdated"))
            Else
                _datLastUpdated = Nothing
            End If

            'General Information Section
            If IsDBNull(oReader.Item("RuleName")) = False Then
                ' Assigned by late-bound conversion from the reader's Object value, as are the
                ' integer columns below.
                _strRuleName = oReader.Item("RuleName")
            Else
                _strRuleName = ""
            End If
            If IsDBNull(oReader.Item("RuleOrder")) = False Then
                _intRuleOrder = oReader.Item("RuleOrder")
            Else
                _intRuleOrder = 0
            End If

            'Route Call
            If IsDBNull(oReader.Item("TemplateID")) = False Then
                _intTemplateID = oReader.Item("TemplateID")
            Else
                _intTemplateID = 0
            End If
            If IsDBNull(oReader.Item("QueueID")) = False Then
                _intQueueID = oReader.Item("QueueID")
            Else
                _intQueueID = 0
            End If
            If IsDBNull(oReader.Item("GroupID")) = False Then
                _intGroupID = oReader.Item("GroupID")
            Else
                _intGroupID = 0
            End If
            If IsDBNull(oReader.Item("UserID")) = False Then
                _intUserID = oReader.Item("UserID")
            Else
                _intUserID = 0
            End If
            If IsDBNull(oReader.Item("Key1")) = False Then
                _intKey1 = oReader.Item("Key1")
            Else
                _intKey1 = 0
            End If
            If IsDBNull(oReader.Item("Key2")) = False Then
                _intKey2 = oReader.Item("Key2")
            Else
                _intKey2 = 0
            End If
            If IsDBNull(oReader.Item("Key3")) = False Then
                _intKey3 = oReader.Item("Key3")
            Else
                _intKey3 = 0
            End If

            'Classification Section
            If IsDBNull(oReader.Item("CallTypeID")) = False Then
                _intCallTypeID = oReader.Item("CallTypeID")
            Else
                _intCallTypeID = 0
            End If
            If IsDBNull(oReader.Item("PriorityID")) = False Then
                _intPriorityID = oReader.Item("PriorityID")
            Else
                _intPriorityID = 0
            End If
            If IsDBNull(oReader.Item("UrgencyID")) = False Then
                _intUrgencyID = oReader.Item("UrgencyID")
            Else
                _intUrgencyID = 0
            End If
            If IsDBNull(oReader.Item("RiskID")) = False Then
                _intRiskID = oReader.Item("RiskID")
            Else
                _intRiskID = 0
            End If

            'Product Type-Product Section
            If IsDBNull(oReader.Item("ProductTypeID")) = False Then
                _intProductTypeID = oReader.Item("ProductTypeID")
            Else
                _intProductTypeID = 0
            End If
            If IsDBNull(oReader.Item("ProductID")) = False Then
                _intProductID = oReader.Item("ProductID")
            Else
                _intProductID = 0
            End If

            'Impact-ServiceArea Section
            If IsDBNull(oReader.Item("ImpactID")) = False Then
                _intImpactID = oReader.Item("ImpactID")
            Else
                _intImpactID = 0
            End If
            If IsDBNull(oReader.Item("ServiceAreaID")) = False Then
                _intServiceAreaID = oReader.Item("ServiceAreaID")
            Else
                _intServiceAreaID = 0
            End If

            'Symptom-Cause Code section
            If IsDBNull(oReader.Item("SymptomCodeID")) = False Then
                _intSymptomCodeID = oReader.Item("SymptomCodeID")
            Else
                _intSymptomCodeID = 0
            End If
            If IsDBNull(oReader.Item("CauseCodeID")) = False Then
                _intCauseCodeID = oReader.Item("CauseCodeID")
            Else
                _intCauseCodeID = 0
            End If

            'Notification
            If IsDBNull(oReader.Item("OpenConfirmation")) = False Then
                ' CBool turns the stored flag into a Boolean; a numeric value would read as True
                ' for anything other than zero.
                _blnOpenConfirmation = CBool(oReader.Item("OpenConfirmation"))
            Else
                _blnOpenConfirmation = False
            End If
            'Rule Status
            If IsDBNull(oReader.Item("Status")) = False Then
                _blnRouteStatus = CBool(oReader.Item("Status"))
            Else
                _blnRouteStatus = False
            End If
        End If
        ' Extra data entries are read one query per RuleTypeID, 1 to 3, into the matching Rule1 to
        ' Rule3 properties. An entry with no row, or with a RecID of 0, loads as RecID 0 and
        ' data "".
        If returnValue = True Then
            'Get This Also!
            _intRule1RecID = 0
            ' The pairs are cleared first, so values from an earlier load on this instance do not
            ' survive when a RuleTypeID now has no row.
            _strRule1Data = ""
            _intRule2RecID = 0
            _strRule2Data = ""
            _intRule3RecID = 0
            _strRule3Data = ""
            ' These hold the current row's values between the read and the Select Case that stores
            ' them in the matching pair.
            Dim intRecCtr As Integer = 0
            Dim intThisRecID As Integer = 0
            Dim strThisData As String = ""
            ' intRecCtr walks RuleTypeIDs 1, 2 and 3, and the loop ends when it reaches 4 after
            ' the third query.
            intRecCtr = 1
            Do
                ' Closes the previous reader before a new one is opened on the same database
                ' object: the main rule row on the first pass, then the preceding RuleTypeID's
                ' row.
                oReader.Close()
                strSQL = "SELECT RecID, RuleData " & _
                    "FROM tbl_RoutingRuleTypeData " & _
                    "WHERE RuleID = " & _intRuleID.ToString & " AND " & _
                    "RuleTypeID = " & intRecCtr.ToString
                oReader = db.ExecuteReader(CommandType.Text, strSQL)

                ' Only the first returned row for each RuleTypeID is read; any further rows are
                ' ignored.
                If oReader.Read = True Then
                    If IsDBNull(oReader.Item("RecID")) = False Then
                        intThisRecID = CInt(oReader.Item("RecID"))
                    Else
                        intThisRecID = 0
                    End If
                    If IsDBNull(oReader.Item("RuleData")) = False Then
                        strThisData = oReader.Item("RuleData")
                    Else
                        strThisData = ""
                    End If
                    If intThisRecID <> 0 Then
                        Select Case intRecCtr
                            Case 1
                                _intRule1RecID = intThisRecID
                                _strRule1Data = strThisData
                            Case 2
                                _intRule2RecID = intThisRecID
                                _strRule2Data = strThisData
                            Case 3
                                _intRule3RecID = intThisRecID
                                _strRule3Data = strThisData
                        End Select
                    End If
                End If

                intRecCtr += 1
            Loop Until intRecCtr = 4
        End If
        ' Closes whichever reader is still open: the main one when no rule row was found,
        ' otherwise the one from RuleTypeID 3.
        oReader.Close()
        oReader = Nothing
        db = Nothing
        Return returnValue
    End Function

    ''' <summary>
    ''' Saves the current field values and returns the RuleID they were saved under, which is the
    ''' new id after an insert. The id comes back whether or not any statement changed a row.
    ''' </summary>
    Public Function Set_RouteDetails() As Integer

        ' Despite the Boolean name this is an "insert a new row" flag. It is True when no row with
        ' the current RuleID exists.
        Dim returnValue As Boolean = False
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        Dim strSQL As String = ""
        Dim strFields As String = ""
        Dim strValues As String = ""
        Dim intRet As Integer = 0
        Dim oReader As SqlClient.SqlDataReader
        Dim intNumRec As Integer = 0
        Dim intNextRuleID As Integer = 0
        Dim intNextRuleOrder As Integer = 0

        db = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(_strConnectionString)

        ' COUNT is an aggregate, so this query yields one row even when the RuleID is absent. The
        ' two sub-selects give table-wide maximums, not values tied to this RuleID.
        strSQL = "SELECT COUNT(RuleID) AS NumRec, " & _
            "(select Max(RuleID) from tbl_RoutingRules) AS MaxRuleID, " & _
            "(select Max(RuleOrder) from tbl_RoutingRules) AS MaxRuleOrder " & _
            "FROM tbl_RoutingRules " & _
            "WHERE RuleID = " & _intRuleID.ToString
        oReader = db.ExecuteReader(CommandType.Text, strSQL)
        intNumRec = 0
        If oReader.Read = True Then
            intNumRec = oReader.Item("NumRec")
            If IsDBNull(oReader.Item("MaxRuleID")) = False Then
                ' With an empty table both maximums are NULL, and the next values stay 0.
                intNextRuleID = CInt(oReader.Item("MaxRuleID")) + 1
            End If
            If IsDBNull(oReader.Item("MaxRuleOrder")) = False Then
                intNextRuleOrder = CInt(oReader.Item("MaxRuleOrder")) + 1
            End If
        End If

        ' Example: with no row for RuleID 0 and table maximums of RuleID 7 and RuleOrder 5, the
        ' rule becomes RuleID 8 and RuleOrder 6. An empty table gives 1 and 1. If MaxRuleID is
        ' present but MaxRuleOrder is NULL, RuleOrder becomes 0.
        If intNumRec <> 0 Then
            returnValue = False
        Else
            returnValue = True
            'set the next available ruleID
            If intNextRuleID = 0 Then
                _intRuleID = 1
                _intRuleOrder = 1
            Else
                _intRuleID = intNextRuleID
                _intRuleOrder = intNextRuleOrder
            End If
        End If
        oReader.Close()
        oReader = Nothing

        ' Runs before the statement is built, so the saved Status reflects it. A Nothing string
        ' compares equal to "" in Visual Basic, so unset data counts as empty too.
        If Rule1Data = "" And Rule2Data = "" And Rule3Data = "" Then
            RouteStatus = False
        End If

        If returnValue = True Then
            'insert record
            strFields = "(RuleID, DateEntered, LastUpdated, RuleOrder, " & _
                "RuleName, " & _
                "TemplateID, QueueID, GroupID, UserID, " & _
                "Key1, Key2, Key3, " & _
                "CallTypeID, PriorityID, UrgencyID, RiskID, " & _
                "ProductTypeID, ProductID, " & _
                "ImpactID, ServiceAreaID, " & _
                "SymptomCodeID, CauseCodeID, " & _
                "OpenConfirmation, Status)"

            ' Both timestamps use the same 24-hour format from the local clock. Quotes in the rule
            ' name are doubled, and the N prefix keeps the text Unicode.
            strValues = "(" & _intRuleID.ToString & ", " & _
                "'" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', " & _
                "'" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', " & _
                _intRuleOrder.ToString & ", " & _
                "N'" & Replace(_strRuleName, "'", "''") & "', " & _
                _intTemplateID.ToString & ", " & _
                _intQueueID.ToString & ", " & _
                _intGroupID.ToString & ", " & _
                _intUserID.ToString & ", " & _
                _intKey1.ToString & ", " & _
                _intKey2.ToString & ", " & _
                _intKey3.ToString & ", " & _
                _intCallTypeID.ToString & ", " & _
                _intPriorityID.ToString & ", " & _
                _intUrgencyID.ToString & ", " & _
                _intRiskID.ToString & ", " & _
                _intProductTypeID.ToString & ", " & _
                _intProductID.ToString & ", " & _
                _intImpactID.ToString & ", " & _
                _intServiceAreaID.ToString & ", " & _
                _intSymptomCodeID.ToString & ", " & _
                _intCauseCodeID.ToString & ", " & _
                DBBoolean(_blnOpenConfirmation) & ", " & _
                DBBoolean(_blnRouteStatus) & ")"

            ' The insert fills every column, including the RuleID and RuleOrder just allocated.
            ' The update below rewrites every column except RuleID, RuleOrder and DateEntered.
            strSQL = "INSERT INTO tbl_RoutingRules " & strFields & " VALUES " & strValues


        Else
            'UPDATE RECORD
            strSQL = "UPDATE tbl_RoutingRules " & _
                "Set LastUpdated = '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', " & _
                "RuleName = N'" & Replace(_strRuleName, "'", "''") & "', " & _
                "TemplateID = " & _intTemplateID.ToString & ", " & _
                "QueueID = " & _intQueueID.ToString & ", " & _
                "GroupID = " & _intGroupID.ToString & ", " & _
                "UserID = " & _intUserID.ToString & ", " & _
                "Key1 = " & _intKey1.ToString & ", " & _
                "Key2 = " & _intKey2.ToString & ", " & _
                "Key3 = " & _intKey3.ToString & ", " & _
                "CallTypeID = " & _intCallTypeID.ToString & ", " & _
                "PriorityID = " & _intPriorityID.ToString & ", " & _
                "UrgencyID = " & _intUrgencyID.ToString & ", " & _
                "RiskID = " & _intRiskID.ToString & ", " & _
                "ProductTypeID = " & _intProductTypeID.ToString & ", " & _
                "ProductID = " & _intProductID.ToString & ", " & _
                "ImpactID = " & _intImpactID.ToString & ", " & _
                "ServiceAreaID = " & _intServiceAreaID.ToString & ", " & _
                "SymptomCodeID = " & _intSymptomCodeID.ToString & ", " & _
                "CauseCodeID = " & _intCauseCodeID.ToString & ", " & _
                "OpenConfirmation = " & DBBoolean(_blnOpenConfirmation) & ", " & _
                "Status = " & DBBoolean(_blnRouteStatus) & " " & _
                "WHERE RuleID = " & _intRuleID.ToString

        End If



        ' Because the update branch never touches RuleOrder, this method cannot change the order
        ' of an existing rule.
        intRet = 0
        ' The extra-data rows are rewritten only when the insert or update affected at least one
        ' row; otherwise they are left as they were.
        intRet = db.ExecuteNonQuery(CommandType.Text, strSQL)
        If intRet > 0 Then
            'delete existing data
            strSQL = "DELETE FROM tbl_RoutingRuleTypeData " & _
                "WHERE RuleID = " & _intRuleID.ToString
            ' All existing extra-data rows for the rule are removed first, so a RuleData cleared
            ' to "" is dropped rather than kept. The delete's row count is not checked.
            intRet = db.ExecuteNonQuery(CommandType.Text, strSQL)
            'Data, insert 
            'Extra Routing Data
            Dim intThisDataType As Integer = 0
            Dim strThisData As String = ""

            ' Walks RuleTypeID 1 to 3 and inserts a row only for non-empty data. The insert does
            ' not supply RecID.
            intThisDataType = 1
            Do
                strThisData = ""
                Select Case intThisDataType
                    Case 1
                        If Rule1Data <> "" Then
                            strThisData = Rule1Data
                        End If
                    Case 2
                        If Rule2Data <> "" Then
                            strThisData = Rule2Data
                        End If
                    Case 3
                        If Rule3Data <> "" Then
                            strThisData = Rule3Data
                        End If
                End Select
                ' Example: Rule1Data "A", Rule2Data "" and Rule3Data "C" give two rows, with
                ' RuleTypeID 1 and 3.
                If strThisData <> "" Then
                    strFields = "(RuleID, RuleTypeID, RuleData)"
                    strValues = "(" & _intRuleID.ToString & ", " & intThisDataType.ToString & ", " & _
                        "N'" & Replace(strThisData, "'", "''") & "')"

                    strSQL = "INSERT INTO tbl_RoutingRuleTypeData " & strFields & " VALUES " & strValues

                    ' Each insert's row count overwrites intRet and is not checked, so a failed
                    ' extra-data insert does not change the returned RuleID.
                    intRet = db.ExecuteNonQuery(CommandType.Text, strSQL)
                End If
                intThisDataType += 1
            Loop Until intThisDataType = 4
        End If
        db = Nothing
        ' Returned even when no row was written, so this value alone does not tell the caller
        ' whether the save succeeded.
        Return _intRuleID
    End Function

    ''' <summary>
    ''' Renders a flag as the literal 1 or 0 for the OpenConfirmation and Status values in the
    ''' insert and update text.
    ''' </summary>
    Private Function DBBoolean(ByVal blnIn As Boolean) As String
        Dim returnValue As String
        If blnIn = True Then
            returnValue = "1"
        Else
            returnValue = "0"
        End If
        Return returnValue
    End Function
End Class
