' Works out where an item should be routed from one row of a routing-rule DataSet, tests single
' rule conditions against source text, sets the thread culture, and reads a SQL Server connection
' string from an XML file. RoutingRuleRoute fills its ByRef outputs either from a call template or
' straight from the rule row, and uses the shared strConnect to reach the template data.
' CheckRoutingCondition returns 1 or 0 for one condition, and RoutingRuleConditionStatus compares
' two counts to decide whether a rule passes. Errors go to the debug log or into the class's error
' string fields and are not thrown.
Imports AlreRen.belroLor.Library

Partial Public Class dalvaRia
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Reads row intRuleIndex of the first table and writes the route into the ByRef arguments. The
    ''' result is True on every path, including after a logged exception. An exception part way
    ''' through leaves the later outputs holding the values the caller passed in.
    ''' </summary>
    Public Function RoutingRuleRoute(ByVal dsRoutingRules As DataSet, ByVal intRuleIndex As Integer, _
                                     ByRef strRuleName As String, _
                                     ByRef intRouteQueueID As Integer, ByRef intRouteGroupID As Integer, ByRef intRouteUserID As Integer, _
                                     ByRef intRouteKey1 As Integer, ByRef intRouteKey2 As Integer, ByRef intRouteKey3 As Integer, _
                                     ByRef intRouteCallTypeID As Integer, ByRef intRoutePriorityID As Integer, _
                                     ByRef blnRouteOpenConfirmation As Boolean) As Boolean

        Dim objclsTemplateDetails As CallTemplateDetails

        Try
            If Not IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("RuleName")) Then
                strRuleName = dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("RuleName")
            Else
                strRuleName = ""
            End If
            ' A non-null, non-zero TemplateID takes precedence, and the routing values then come
            ' from the template while the row's QueueID through PriorityID columns are ignored.
            ' For example, TemplateID 7 loads template 7, while TemplateID 0 or DBNull falls
            ' through to the row columns.
            If Not IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("TemplateID")) AndAlso Not CInt(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("TemplateID")) = 0 Then
                objclsTemplateDetails = New CallTemplateDetails
                objclsTemplateDetails.ConnectionString = strConnect
                objclsTemplateDetails.TemplateID = dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("TemplateID")
                ' If the template lookup returns False, none of the eight outputs is assigned, so
                ' they keep their incoming values rather than becoming zero.
                If objclsTemplateDetails.GetCallTemplateDetails Then
                    intRouteCallTypeID = objclsTemplateDetails.CallTypeID
                    intRouteQueueID = objclsTemplateDetails.QueueID
                    intRouteGroupID = objclsTemplateDetails.SkillGroupID
                    intRouteUserID = objclsTemplateDetails.UserID
                    intRouteKey1 = objclsTemplateDetails.Key1
                    intRouteKey2 = objclsTemplateDetails.Key2
                    intRouteKey3 = objclsTemplateDetails.Key3
                    intRoutePriorityID = objclsTemplateDetails.PriorityID
                End If
                objclsTemplateDetails = Nothing
            Else
                ' Each DBNull column maps to 0, so every output gets a defined value on this path.
                If Not IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("QueueID")) Then
                    intRouteQueueID = dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("QueueID")
                Else
                    intRouteQueueID = 0
                End If
                If Not IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("GroupID")) Then
                    intRouteGroupID = dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("GroupID")
                Else
                    intRouteGroupID = 0
                End If
                If Not IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("UserID")) Then
                    intRouteUserID = dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("UserID")
                Else
                    intRouteUserID = 0
                End If
                If Not IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("Key1")) Then
                    intRouteKey1 = dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("Key1")
                Else
                    intRouteKey1 = 0
                End If
                If Not IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("Key2")) Then
                    intRouteKey2 = dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("Key2")
                Else
                    intRouteKey2 = 0
                End If
                If Not IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("Key3")) Then
                    intRouteKey3 = dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("Key3")
                Else
                    intRouteKey3 = 0
                End If
                If Not IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("CallTypeID")) Then
                    intRouteCallTypeID = dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("CallTypeID")
                Else
                    intRouteCallTypeID = 0
                End If
                If Not IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("PriorityID")) Then
                    intRoutePriorityID = dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("PriorityID")
                Else
                    intRoutePriorityID = 0
                End If
            End If
            ' OpenConfirmation is read from the rule row on both paths because the template path
            ' does not supply it.
            If Not IsDBNull(dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("OpenConfirmation")) Then
                blnRouteOpenConfirmation = dsRoutingRules.Tables(0).Rows(intRuleIndex).Item("OpenConfirmation")
            Else
                blnRouteOpenConfirmation = False
            End If
        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error in RoutingRuleRoute: " & ex.Source & " - " & ex.Message)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' True only when both counts are equal and positive. 3 and 3 gives True and 2 and 3 gives
    ''' False, while 0 and 0 gives False, so a rule with no conditions never passes.
    ''' </summary>
    Public Function RoutingRuleConditionStatus(ByVal intNumberOfConditions As Integer, ByVal intCheckRule As Integer) As Boolean
        Dim blnFlag As Boolean

        blnFlag = False
        If intNumberOfConditions = intCheckRule And intNumberOfConditions > 0 Then
            blnFlag = True
        End If

        Return blnFlag
    End Function

    ''' <summary>
    ''' Returns 1 when the rule data matches the source text and 0 otherwise, including for an
    ''' unrecognised rule type or any exception.
    ''' </summary>
    Function CheckRoutingCondition(ByVal intRuleTypeID As Integer, ByVal strSourceData As String, ByVal strRuleData As String) As Integer
        Dim i As Integer
        Dim intCount As Integer
        Dim intResult As Integer
        Dim strArray() As String

        intResult = 0
        Try
            Select Case intRuleTypeID
                Case 1
                    ' Types 1 and 2 both do a case-insensitive substring test. InStr gives the
                    ' 1-based position and any non-zero position counts as a match, so rule data
                    ' "ABC" matches source "xxabcxx".
                    If InStr(strSourceData, strRuleData, CompareMethod.Text) Then
                        intResult = 1
                    End If
                Case 2
                    'Contains
                    If InStr(strSourceData, strRuleData, CompareMethod.Text) Then
                        intResult = 1
                    End If
                Case 3
                    'One of Matches
                    i = 0
                    intCount = 0
                    ' Each comma-separated item is trimmed and wrapped in word boundaries, so rule
                    ' data "red, blue" matches "the blue car" but not "bluebird". This test is
                    ' case-sensitive. Items are used as regular-expression patterns, so an invalid
                    ' item reached before any match throws, and the catch returns 0.
                    strArray = Split(strRuleData, ",")
                    intCount = UBound(strArray)
                    For i = 0 To intCount
                        If System.Text.RegularExpressions.Regex.IsMatch(strSourceData, "\b" & strArray(i).Trim & "\b") Then
                            intResult = 1
                            Exit For
                        End If
                    Next
            End Select

        Catch ex As Exception
            intResult = 0
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Error in CheckRoutingCondition: " & ex.Source & " - " & ex.Message)
        End Try

        Return intResult
    End Function

    Public Function ChangeCulture(ByVal strCulture As String) As Boolean

        ' An empty name leaves both the thread culture and strCultureError unchanged. Passing
        ' False to CultureInfo ignores the user's overrides of that culture's settings. Only the
        ' current thread is affected.
        If strCulture <> "" Then
            strCultureError = ""
            Try
                System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(strCulture, False)
                System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(strCulture, False)
            Catch ex As Exception
                ' The function still returns True after a failure, so callers must check
                ' strCultureError, which is cleared at the start of each non-empty call.
                strCultureError = ex.Source & " - " & ex.Message & " - " & ex.StackTrace
            End Try
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the connectionString attribute of the entry named sqlserverconnectionstring under
    ''' the first connectionStrings element. It returns an empty string if there is no such entry or
    ''' loading fails. The local strConnect hides the strConnect that RoutingRuleRoute reads, so
    ''' this method sets no shared connection value itself.
    ''' </summary>
    Public Function GetXMLConnectionString(ByVal strCSXMLFile As String) As String
        Dim strFilePath As String
        Dim strConnect As String
        Dim strConnectionName As String
        Dim objdom As System.Xml.XmlDocument
        Dim objroot As System.Xml.XmlNode
        Dim objChildList As System.Xml.XmlNodeList
        Dim objChild As System.Xml.XmlNode
        Dim attrColl As System.Xml.XmlAttributeCollection
        Dim attrChild As System.Xml.XmlAttribute

        GetXMLConnectionString = String.Empty

        ' A name with no backslash is treated as relative to the application's base directory. For
        ' example, "conn.xml" becomes the base directory followed by a backslash and "conn.xml".
        If InStr(strCSXMLFile, "\", CompareMethod.Text) = 0 Then
            strFilePath = System.AppDomain.CurrentDomain.BaseDirectory
            If Len(strFilePath) <> 0 Then
                If Mid(strFilePath, Len(strFilePath), 1) <> "\" Then
                    strFilePath = strFilePath & "\"
                End If
            End If
            strCSXMLFile = strFilePath & strCSXMLFile
        End If

        objdom = New System.Xml.XmlDocument
        ' With no resolver, external DTDs and entities referenced by the file are not fetched.
        objdom.XmlResolver = Nothing
        Try
            objdom.Load(strCSXMLFile)

            ' If the file has no connectionStrings element, Item(0) gives Nothing and the next
            ' line throws. Control then lands in the catch with the result still empty.
            objroot = objdom.GetElementsByTagName("connectionStrings").Item(0)
            objChildList = objroot.ChildNodes

            strConnectionName = String.Empty
            strConnect = String.Empty

            ' The name match ignores case, and the last matching entry wins. Attribute names must
            ' match case exactly. A comment node has no attributes and is passed over.
            For Each objChild In objChildList
                ' Both values are reset for each child so that a name or value from the previous
                ' entry cannot pair with the current one.
                strConnectionName = String.Empty
                strConnect = String.Empty
                attrColl = objChild.Attributes
                If attrColl IsNot Nothing Then
                    For Each attrChild In attrColl
                        If 0 = String.Compare(attrChild.Name, "name") Then
                            strConnectionName = attrChild.InnerXml.ToString
                        End If
                        If 0 = String.Compare(attrChild.Name, "connectionString") Then
                            strConnect = attrChild.Value
                        End If
                    Next
                End If
                If strConnectionName.ToLower = "sqlserverconnectionstring" Then
                    GetXMLConnectionString = strConnect
                End If
            Next

        Catch ex As Exception
            ' The log is not open yet when New calls this, so New writes the error once it is.
            strConnectionStringError = ex.Source & " - " & ex.Message
        End Try
        objdom = Nothing
    End Function

End Class
