' Code-behind part of the manage_call_lite page that fills the assignment and key drop-down lists
' and looks up names for IDs. Every method builds a query into the page's strSQL (or a local
' string), reads it through an Enterprise Library SqlDatabase built from strConnect, and closes
' the reader. The list fillers form three-level cascades: queue, then skill group, then user; and
' primary, then secondary, then tertiary key. Each lower level is filtered by the IDs chosen at
' the levels above it, so the caller must refill a level after its parent changes. The value 0
' means "nothing chosen" throughout: it is the placeholder item's value, the no-preselection value
' and the unassigned ID.
Imports AlreRen.belroLor

Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class manage_call_lite
    Inherits System.Web.UI.Page

    'Global Settings Object

    ' Database instance and SQL string for DB access

    Function Set_AssignmentList(intAssignmentLevel As Integer, _
                                           intParent1ID As Integer, _
                                           intParent2ID As Integer, _
                                           intAssignmentValue As Integer, _
                                           intSessionUserID As Integer) As Boolean

        ' Fills one of lstQueue, lstSkillGroup or lstUser, chosen by intAssignmentLevel 1, 2 or 3.
        ' The first Select picks the query and the reader columns; the second fills the matching
        ' list. Level 2 filters by queue intParent1ID, and level 3 by queue intParent1ID and group
        ' intParent2ID. Only those three levels fill a list. The function returns True whenever it
        ' runs to its end.
        Dim intRecordPosition As Integer = 0
        Dim intRecords As Integer = 0
        Dim strIdentityID As String = String.Empty
        Dim strDisplayID As String = String.Empty
        Dim strDisplayID2 As String = String.Empty
        Dim strTempName As String = String.Empty
        Dim oDataReader As SqlDataReader

        Select Case intAssignmentLevel
            Case 1  ' Queue Assignment
                ' When RestrictQueueAssignment is on, only active queues linked to the session
                ' user through tbl_QueueUsers are listed. Otherwise every active queue is listed.
                If oGlobalSettings.RestrictQueueAssignment = True Then
                    strSQL = "SELECT tbl_QueueUsers.QueueID, tbl_Queues.QueueName " & _
                                "FROM tbl_QueueUsers " & _
                                "INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID " & _
                                "WHERE UserID = " & intSessionUserID.ToString & " " & _
                                "AND QueueStatus = 1 " & _
                                "ORDER BY QueueName"
                Else
                    strSQL = "SELECT tbl_Queues.QueueID, tbl_Queues.QueueName From tbl_Queues WHERE QueueStatus = 1 Order By QueueName"
                End If

                ' These names tell the fill loop which reader column supplies the item value and
                ' which supplies the visible text.
                strIdentityID = "QueueID"
                strDisplayID = "QueueName"

            Case 2  ' Skill Group Assignment
                strSQL = "SELECT DISTINCT tbl_QueueGroups.QueueID, tbl_QueueGroups.GroupID, tbl_Groups.GroupName, tbl_Groups.GroupStatus From tbl_QueueGroups " & _
                         "INNER JOIN tbl_Groups ON tbl_QueueGroups.GroupID = tbl_Groups.GroupID " & _
                         "WHERE QueueID = " & intParent1ID.ToString & " AND GroupStatus = 1 Order By GroupName"
                strIdentityID = "GroupID"
                strDisplayID = "GroupName"

            Case 3  ' User Assignment
                strSQL = "SELECT DISTINCT tbl_QueueGroupUsers.QueueID, tbl_QueueGroupUsers.GroupID, tbl_QueueGroupUsers.UserID, tbl_Users.Username, tbl_Users.FirstName, tbl_Users.LastName, tbl_Users.CanBeAssignedJobs " & _
                         "From tbl_QueueGroupUsers " & _
                         "INNER JOIN tbl_Users ON tbl_QueueGroupUsers.UserID = tbl_Users.UserID " & _
                         "WHERE QueueID = " & intParent1ID.ToString & " AND GroupID = " & intParent2ID.ToString & " AND CanBeAssignedJobs = 1 " & _
                         "Order By LastName"
                ' Users are shown as first name plus last name, so level 3 needs a second display
                ' column.
                strIdentityID = "UserID"
                strDisplayID = "FirstName"
                strDisplayID2 = "LastName"

        End Select

        ' The reader is opened before the second Select and closed after it. A level with no
        ' matching case still opens and closes a reader.
        oDataReader = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)

        intRecords = 0

        Select Case intAssignmentLevel
            Case 1  ' Queue Assignment
                lstQueue.Items.Clear()
                ' The placeholder "{ Select Below }" has value "0", which matches the 0 meaning
                ' "nothing chosen" used by intAssignmentValue and the stored IDs.
                lstQueue.Items.Add(New ListItem("{ Select Below }", "0"))

                Do While oDataReader.Read()
                    intRecords = intRecords + 1
                    ' The reader values are passed as Object and converted to String implicitly
                    ' when the ListItem is built. Levels 1 and 2 do not check for DBNull here.
                    lstQueue.Items.Add(New ListItem(oDataReader(strDisplayID), oDataReader(strIdentityID)))
                Loop
                lstQueue.DataBind()

                ' FindByValue returns Nothing when no item has that value, and IndexOf then gives
                ' -1. In that case the selection is left alone rather than raising an error.
                If intAssignmentValue <> 0 Then
                    intRecordPosition = lstQueue.Items.IndexOf(lstQueue.Items.FindByValue(intAssignmentValue.ToString))
                    If intRecordPosition <> -1 Then lstQueue.SelectedIndex = intRecordPosition
                End If

            Case 2  ' Skill Group Assignment
                lstSkillGroup.Items.Clear()
                lstSkillGroup.Items.Add(New ListItem("{ Select Below }", "0"))

                Do While oDataReader.Read()
                    intRecords = intRecords + 1
                    lstSkillGroup.Items.Add(New ListItem(oDataReader(strDisplayID), oDataReader(strIdentityID)))
                Loop
                If intAssignmentValue <> 0 Then
                    intRecordPosition = lstSkillGroup.Items.IndexOf(lstSkillGroup.Items.FindByValue(intAssignmentValue.ToString))
                    If intRecordPosition <> -1 Then lstSkillGroup.SelectedIndex = intRecordPosition
                End If

            Case 3  ' User Assignment

                lstUser.Items.Clear()
                lstUser.Items.Add(New ListItem("{ Select Below }", "0"))

                Do While oDataReader.Read()
                    intRecords = intRecords + 1
                    ' Each name part is added only when it is not DBNull. For example, a null
                    ' FirstName with LastName "Lee" gives " Lee", with a leading space, and two
                    ' nulls give an empty text.
                    strTempName = ""
                    If Not IsDBNull(oDataReader(strDisplayID)) Then
                        strTempName = CType(oDataReader.Item(strDisplayID), String)
                    End If
                    If Not IsDBNull(oDataReader(strDisplayID2)) Then
                        strTempName = strTempName & " " & CType(oDataReader.Item(strDisplayID2), String)
                    End If
                    lstUser.Items.Add(New ListItem(strTempName, oDataReader(strIdentityID)))
                Loop
                If intAssignmentValue <> 0 Then
                    intRecordPosition = lstUser.Items.IndexOf(lstUser.Items.FindByValue(intAssignmentValue.ToString))
                    If intRecordPosition <> -1 Then lstUser.SelectedIndex = intRecordPosition
                End If

        End Select

        oDataReader.Close()
        oDataReader = Nothing

        Return True

    End Function

    Sub Get_CallAssignment(intCallID As Integer, _
                           ByRef intQueueID As Integer, ByRef strQueueName As String, _
                           ByRef intSkillGroupID As Integer, ByRef strSkillGroupName As String, _
                           ByRef intUserID As Integer, ByRef strUserFullName As String)
        ' Reads a call's queue, group and user IDs and their names into the ByRef outputs. The
        ' LEFT OUTER JOINs keep the call row even when a referenced queue, group or user row does
        ' not exist, in which case the name columns come back null.
        Dim intRecords As Integer = 0
        Dim oDatabase As New SqlDatabase(strConnect)
        Dim oDataReader As SqlDataReader

        ' Obtain the Call's assignment information

        strSQL = "SELECT tbl_Calls.QueueID, tbl_Calls.GroupID, tbl_Calls.UserID, " & _
                    "tbl_Queues.QueueName, tbl_Groups.GroupName, tbl_Users.FirstName, tbl_Users.LastName " & _
                    "FROM tbl_Calls " & _
                    "LEFT OUTER JOIN tbl_Queues ON tbl_Calls.QueueID = tbl_Queues.QueueID " & _
                    "LEFT OUTER JOIN tbl_Groups ON tbl_Calls.GroupID = tbl_Groups.GroupID " & _
                    "LEFT OUTER JOIN tbl_Users ON tbl_Calls.UserID = tbl_Users.UserID " & _
                    "WHERE CallID = " & intCallID.ToString

        oDataReader = oDatabase.ExecuteReader(CommandType.Text, strSQL)

        intRecords = 0
        ' Only strUserFullName is reset before the read. If no call matches intCallID, it returns
        ' empty while the other outputs keep whatever values the caller passed in.
        strUserFullName = ""

        ' Each row overwrites all six outputs, so if several rows come back, the last one wins. A
        ' null ID becomes 0 and a null name becomes "Not Assigned".
        Do While oDataReader.Read()
            intRecords = intRecords + 1

            If Not IsDBNull(oDataReader("QueueID")) Then
                intQueueID = CType(oDataReader("QueueID"), Integer)
            Else
                intQueueID = 0
            End If

            If Not IsDBNull(oDataReader("GroupID")) Then
                intSkillGroupID = CType(oDataReader("GroupID"), Integer)
            Else
                intSkillGroupID = 0
            End If

            If Not IsDBNull(oDataReader("UserID")) Then
                intUserID = CType(oDataReader("UserID"), Integer)
            Else
                intUserID = 0
            End If

            If Not IsDBNull(oDataReader("QueueName")) Then
                strQueueName = CType(oDataReader.Item("QueueName"), String)
            Else
                strQueueName = "Not Assigned"
            End If

            If Not IsDBNull(oDataReader("GroupName")) Then
                strSkillGroupName = CType(oDataReader.Item("GroupName"), String)
            Else
                strSkillGroupName = "Not Assigned"
            End If

            ' The last name is added only after a first name is present. A null FirstName gives
            ' "Not Assigned" even when LastName has a value.
            If Not IsDBNull(oDataReader("FirstName")) Then
                strUserFullName = CType(oDataReader.Item("FirstName"), String)
                If Not IsDBNull(oDataReader("LastName")) Then
                    strUserFullName = strUserFullName & " " & CType(oDataReader.Item("LastName"), String)
                End If
            Else
                strUserFullName = "Not Assigned"
            End If

        Loop

        oDataReader.Close()
        oDataReader = Nothing

    End Sub

    Sub Get_Users(intHDQueueID As Integer, intHDGroupID As Integer, _
                  ii As Integer, jj As Integer, ByRef intNumUsers As Integer, ByRef strJSText3 As String, _
                  intUserID As Integer, _
                  intCatIndex As Integer, intSubCatIndex As Integer, ByRef intSubSubCatIndex As Integer)

        ' Builds JavaScript text that declares two parallel arrays for the assignable users of one
        ' queue and group. SubSubCats1_ii_jj holds the user IDs and SubSubCats2_ii_jj holds the
        ' display names. The text is returned in strJSText3 and the count in intNumUsers. The ii
        ' and jj indexes only name the arrays and match the selection coordinates.
        Dim intCounter As Integer = 0
        Dim intRecords As Integer = 0
        Dim intTemp As Integer = 0
        Dim strTemp As String = String.Empty
        Dim strTempFN As String = String.Empty
        Dim strTempLN As String = String.Empty


        strJSText3 = ""
        intNumUsers = 0

        ' Obtain the Call's assignment information
        Dim objDB As New SqlDatabase(strConnect)
        Dim oDataReader As SqlDataReader

        strSQL = "SELECT tbl_QueueGroupUsers.QueueID, tbl_QueueGroupUsers.GroupID, tbl_QueueGroupUsers.UserID, tbl_Users.FirstName, tbl_Users.LastName, tbl_Users.CanBeAssignedJobs " & _
                 "FROM tbl_QueueGroupUsers Inner Join tbl_Users ON tbl_QueueGroupUsers.UserID = tbl_Users.UserID " & _
                 "WHERE QueueID = " & intHDQueueID.ToString & " AND GroupID = " & intHDGroupID.ToString & " AND CanBeAssignedJobs = 1 " & _
                 "ORDER BY LastName"

        oDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)

        ' The Finally block closes the reader even when a row fails to convert, such as a UserID
        ' that CInt cannot convert.
        Try
            intCounter = 0
            Do While oDataReader.Read()
                intCounter = intCounter + 1

                intTemp = CInt(oDataReader.Item("UserID"))

                ' ToString on a DBNull value gives an empty string, so a missing name part leaves
                ' only its neighbour and the separating space.
                strTempFN = oDataReader.Item("FirstName").ToString
                strTempLN = oDataReader.Item("LastName").ToString
                strTemp = strTempFN & " " & strTempLN

                ' Entries are 1-based, using intCounter after its increment. Backslashes are
                ' escaped first so the backslashes added by the later replacements are not
                ' doubled. Quotes and line breaks are then escaped, and "</" becomes "<\/" so a
                ' name cannot end the surrounding script element. For example, O'Brien is written
                ' as O\'Brien.
                strJSText3 = strJSText3 & "SubSubCats1_" & ii.ToString & "_" & jj.ToString & "[" & intCounter.ToString & "] = '" & intTemp.ToString & "';" & vbCrLf & _
                                          "SubSubCats2_" & ii.ToString & "_" & jj.ToString & "[" & intCounter.ToString & "] = '" & _
                                          Replace(Replace(Replace(Replace(Replace(strTemp, "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n"), "</", "<\/") & "';" & vbCrLf & vbCrLf

                ' intSubSubCatIndex is set only when this queue and group are the selected pair
                ' (intCatIndex, intSubCatIndex) and the row's user equals intUserID. Otherwise it
                ' keeps the value the caller passed in.
                If intCatIndex = ii AndAlso intSubCatIndex = jj Then
                    If intTemp = intUserID Then
                        intSubSubCatIndex = intCounter
                    End If
                End If
            Loop
        Finally
            oDataReader.Close()
        End Try
        oDataReader = Nothing

        objDB = Nothing
        intNumUsers = intCounter

        ' The declarations are placed before the entries, and each array is sized one larger to
        ' allow for 1-based filling. For example, ii=2, jj=3 with two users gives "var
        ' SubSubCats1_2_3 = new Array(3);" followed by entries at [1] and [2]. With no users,
        ' strJSText3 stays empty and no arrays are declared.
        If intCounter <> 0 Then
            strJSText3 = "var SubSubCats1_" & ii.ToString & "_" & jj.ToString & " = new Array(" & (intCounter + 1).ToString & ");" & vbCrLf & _
                         "var SubSubCats2_" & ii.ToString & "_" & jj.ToString & " = new Array(" & (intCounter + 1).ToString & ");" & vbCrLf & vbCrLf & _
                         strJSText3
        End If

    End Sub

    Function Get_QueuePriority(intQueueID As Integer) As Integer
        ' Returns the queue's PriorityStart. It returns 0 when the queue is not found or the
        ' column is null.
        Dim intQueuePriority As Integer = 0
        Dim strQuery As String = String.Empty

        Dim objDB As New SqlDatabase(strConnect)
        Dim oDataReader As SqlDataReader


        strQuery = "SELECT tbl_Queues.PriorityStart FROM tbl_Queues WHERE QueueID = " & intQueueID.ToString


        intQueuePriority = 0

        ' GRAB Queue Primary Keys...
        oDataReader = objDB.ExecuteReader(CommandType.Text, strQuery)

        ' Only the first row is read, which is enough for a single QueueID.
        If oDataReader.Read Then
            If Not IsDBNull(oDataReader.Item("PriorityStart")) Then
                intQueuePriority = CInt(oDataReader.Item("PriorityStart"))
            End If
        End If

        oDataReader.Close()
        oDataReader = Nothing

        Get_QueuePriority = intQueuePriority

    End Function

    Public Function Set_KeyList(ByVal intQueueID As Integer, _
                                           ByVal intKeyLevel As Integer, _
                                           ByVal intParent1ID As Integer, _
                                           ByVal intParent2ID As Integer, _
                                           ByVal intKeyValue As Integer) As Boolean

        ' Fills lstKey1, lstKey2 or lstKey3 for intKeyLevel 1, 2 or 3 from the key sets linked to
        ' intQueueID. It follows the same pattern as Set_AssignmentList: pick the query, open the
        ' reader, then clear the list, add the "0" placeholder, add the rows and restore
        ' intKeyValue if it is present. It returns True whenever it runs to its end.
        Dim intRecordPosition As Integer = 0
        Dim intRecords As Integer = 0
        Dim strPrimaryKey As String = String.Empty
        Dim strKey As String = String.Empty

        ' Obtain the data to populate the list box
        Dim oDataReader As SqlDataReader

        Select Case intKeyLevel
            Case 1  ' Primary Key
                ' DISTINCT is used because tbl_QueueKeySets holds one row per key combination, so
                ' the same primary key repeats across its secondary and tertiary rows. Level 2
                ' adds a primary key filter and level 3 adds a secondary key filter as well.
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.PrimaryKeyID, tbl_PrimaryKeys.PrimaryKey From tbl_QueueKeySets " & _
                         "INNER JOIN tbl_PrimaryKeys ON tbl_QueueKeySets.PrimaryKeyID = tbl_PrimaryKeys.PrimaryKeyID " & _
                         "WHERE QueueID = " & intQueueID.ToString & " Order By PrimaryKey"

                strPrimaryKey = "PrimaryKeyID"
                strKey = "PrimaryKey"
            Case 2  ' Secondary Key
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.SecondaryKeyID, tbl_SecondaryKeys.SecondaryKey From tbl_QueueKeySets " & _
                         "INNER JOIN tbl_SecondaryKeys ON tbl_QueueKeySets.SecondaryKeyID = tbl_SecondaryKeys.SecondaryKeyID " & _
                         "WHERE QueueID = " & intQueueID.ToString & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString & " Order By SecondaryKey"
                strPrimaryKey = "SecondaryKeyID"
                strKey = "SecondaryKey"
            Case 3  ' Tertiary Key
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.TertiaryKeyID, tbl_TertiaryKeys.TertiaryKey From tbl_QueueKeySets " & _
                         "INNER JOIN tbl_TertiaryKeys ON tbl_QueueKeySets.TertiaryKeyID = tbl_TertiaryKeys.TertiaryKeyID " & _
                         "WHERE QueueID = " & intQueueID.ToString & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString & " AND tbl_QueueKeySets.SecondaryKeyID = " & intParent2ID.ToString & " Order By TertiaryKey"
                strPrimaryKey = "TertiaryKeyID"
                strKey = "TertiaryKey"
        End Select

        oDataReader = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)

        intRecords = 0

        Select Case intKeyLevel
            Case 1  ' Primary Key
                lstKey1.Items.Clear()
                lstKey1.Items.Add(New ListItem("{ Select Below }", "0"))
                Do While oDataReader.Read()
                    intRecords = intRecords + 1
                    ' As in the assignment lists, the key text and ID are converted implicitly
                    ' from the reader values, with no DBNull check.
                    lstKey1.Items.Add(New ListItem(oDataReader(strKey), oDataReader(strPrimaryKey)))
                Loop
                lstKey1.DataBind()
                ' An intKeyValue of 0, or a value not in the refilled list, leaves the selection
                ' unchanged.
                If intKeyValue <> 0 Then
                    intRecordPosition = lstKey1.Items.IndexOf(lstKey1.Items.FindByValue(intKeyValue.ToString))
                    If intRecordPosition <> -1 Then lstKey1.SelectedIndex = intRecordPosition
                End If
            Case 2  ' Secondary Key
                lstKey2.Items.Clear()
                lstKey2.Items.Add(New ListItem("{ Select Below }", "0"))
                Do While oDataReader.Read()
                    intRecords = intRecords + 1
                    lstKey2.Items.Add(New ListItem(oDataReader(strKey), oDataReader(strPrimaryKey)))
                Loop
                If intKeyValue <> 0 Then
                    intRecordPosition = lstKey2.Items.IndexOf(lstKey2.Items.FindByValue(intKeyValue.ToString))
                    If intRecordPosition <> -1 Then lstKey2.SelectedIndex = intRecordPosition
                End If
            Case 3  ' Tertiary Key
                lstKey3.Items.Clear()
                lstKey3.Items.Add(New ListItem("{ Select Below }", "0"))
                Do While oDataReader.Read()
                    intRecords = intRecords + 1
                    lstKey3.Items.Add(New ListItem(oDataReader(strKey), oDataReader(strPrimaryKey)))
                Loop
                If intKeyValue <> 0 Then
                    intRecordPosition = lstKey3.Items.IndexOf(lstKey3.Items.FindByValue(intKeyValue.ToString))
                    If intRecordPosition <> -1 Then lstKey3.SelectedIndex = intRecordPosition
                End If
        End Select

        oDataReader.Close()
        oDataReader = Nothing

        Return True

    End Function

    Function GetKey(ByVal intKeyLevel As Integer, _
                           ByVal intKeyID As Integer) As String

        Dim strReturn As String = String.Empty
        Dim strKey As String = String.Empty

        ' Returns the key text for a level and ID. It returns "Unassigned" for ID 0, which skips
        ' the query, or when no row matches.
        strReturn = "Unassigned"

        If intKeyID <> 0 Then
            Dim oDataReader As SqlDataReader

            Select Case intKeyLevel
                Case 1  ' Primary Key
                    strSQL = "SELECT PrimaryKey FROM tbl_PrimaryKeys WHERE PrimaryKeyID = " & intKeyID.ToString
                    strKey = "PrimaryKey"
                Case 2  ' Secondary Key
                    strSQL = "SELECT SecondaryKey FROM tbl_SecondaryKeys WHERE SecondaryKeyID = " & intKeyID.ToString
                    strKey = "SecondaryKey"
                Case 3  ' Tertiary Key
                    strSQL = "SELECT TertiaryKey FROM tbl_TertiaryKeys WHERE TertiaryKeyID = " & intKeyID.ToString
                    strKey = "TertiaryKey"
            End Select

            oDataReader = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)

            If oDataReader.Read() Then
                ' The key text is converted with CType directly, so a null key column is not
                ' turned into "Unassigned" here.
                strReturn = CType(oDataReader.Item(strKey), String)
            End If

            oDataReader.Close()
            oDataReader = Nothing

        End If

        Return strReturn

    End Function

    ' Added for v4.5
    Function GetSolutionType(ByVal intSolutionTypeID As Integer) As String

        ' Looks up the text for a solution type ID. It returns "Unassigned" only when no row
        ' matches. Unlike GetKey, it queries even for ID 0.
        Dim strReturn As String = String.Empty
        strReturn = "Unassigned"

        Dim objDB As New SqlDatabase(strConnect)
        Dim oDataReader As SqlDataReader

        strSQL = "SELECT SolutionTypeText FROM tbl_SolutionTypes WHERE SolutionTypeID = " & intSolutionTypeID.ToString
        oDataReader = objDB.ExecuteReader(CommandType.Text, strSQL)

        ' Only the first row is read. A null SolutionTypeText is converted with CType with no
        ' DBNull check.
        If oDataReader.Read() Then
            strReturn = CType(oDataReader.Item("SolutionTypeText"), String)
        End If

        oDataReader.Close()
        oDataReader = Nothing

        Return strReturn
    End Function


End Class
