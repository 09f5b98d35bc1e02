' Fills the page's cascading assignment drop-downs (queue, skill group, user) and key drop-downs
' (primary, secondary, tertiary) from the database. It also reads a call's current queue, group
' and user, and looks up display text for keys, solution types and a queue's starting priority.
' Each method builds a query in the page's shared strSQL field or a local string, opens a reader
' through SqlDatabase with strConnect, and closes that reader in a Finally block. A list level's
' query filters on the IDs chosen at the levels above, so level 2 needs the level-1 ID and level 3
' needs both. Get_Users returns JavaScript array text for a client-side user list instead of
' filling a control.
Imports System.Net.Mail
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Http
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
Imports System.Web.Security.AntiXss

Imports BelroLor.Utils
Imports BelroLor.Data
Imports Newtonsoft.Json
Imports System.Net.Http
Imports BelroLor.Imports

Imports Microsoft.Owin.Security
Imports System.Collections.Generic
Imports Microsoft.VisualBasic.CallType
Imports Microsoft.Practices.EnterpriseLibrary.Configuration.Design
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports BelroLor.Model

Partial Public Class manage_call_rich
    Inherits System.Web.UI.Page

#Region " Module-Level Declarations and Supporting Objects "

#End Region

#Region " Support Functions "

    'Define the javascript to populate or re-populate any application list 
    Public Function Set_AssignmentList(ByVal intAssignmentLevel As Integer, ByVal intParent1ID As Integer, ByVal intParent2ID As Integer, ByVal intAssignmentValue As Integer, ByVal intSessionUserID As Integer) As Boolean

        ' Builds one query for the requested level, refills the matching list from it, and returns
        ' True whenever it completes; intAssignmentValue is the ID to pre-select, and 0 means
        ' none.
        Dim intIndex As Integer = 0
        Dim intCounter As Integer = 0
        Dim strIDField As String = String.Empty
        Dim strDescField1 As String = String.Empty
        Dim strDescField2 As String = String.Empty
        Dim strDescField As String = String.Empty
        Dim dr As SqlDataReader

        ' Level 1 is the queue list, level 2 the skill groups of queue intParent1ID, and level 3
        ' the users of that queue and group intParent2ID; no list is touched for any other level.
        Select Case intAssignmentLevel

            Case 1 'Queue
                ' When RestrictQueueAssignment is on, only active queues the session user belongs
                ' to through tbl_QueueUsers are offered; otherwise every queue with QueueStatus 1
                ' is listed.
                If oGlobalSettings.RestrictQueueAssignment = True Then
                    strSQL = "SELECT tbl_QueueUsers.QueueID, tbl_Queues.QueueName " & _
                        "FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID " & _
                        "WHERE UserID = " & intSessionUserID.ToString & " AND QueueStatus = 1 ORDER BY QueueName"
                Else
                    strSQL = "SELECT tbl_Queues.QueueID, tbl_Queues.QueueName " & _
                        "From tbl_Queues " & _
                        "WHERE QueueStatus = 1 " & _
                        "Order By QueueName"
                End If
                strIDField = "QueueID"
                strDescField1 = "QueueName"

            Case 2 'SkillGroup
                ' QueueID is fixed by the filter and GroupStatus by the status test, so DISTINCT
                ' leaves one row per group.
                strSQL = "SELECT DISTINCT tbl_QueueGroups.QueueID, tbl_QueueGroups.GroupID, tbl_Groups.GroupName, tbl_Groups.GroupStatus " & _
                    "From tbl_QueueGroups INNER JOIN tbl_Groups ON tbl_QueueGroups.GroupID = tbl_Groups.GroupID " & _
                    "WHERE QueueID = " & intParent1ID.ToString & " AND GroupStatus = 1 " & _
                    "Order By GroupName"
                strIDField = "GroupID"
                strDescField1 = "GroupName"

            Case 3 'User
                ' The first half lists users of this queue and group flagged CanBeAssignedJobs.
                ' The UNION adds the call's current user (oCallDetails1.UserID) when that user is
                ' archived, echoing the queue and group IDs as constants so both halves have the
                ' same columns. UNION also drops duplicate rows, and Order By LastName sorts the
                ' combined result.
                strSQL = "SELECT DISTINCT tbl_QueueGroupUsers.QueueID, tbl_QueueGroupUsers.GroupID, tbl_QueueGroupUsers.UserID, tbl_Users.Username, tbl_Users.FirstName, tbl_Users.LastName, tbl_Users.Archived " & _
                    "From tbl_QueueGroupUsers INNER JOIN tbl_Users ON tbl_QueueGroupUsers.UserID = tbl_Users.UserID " & _
                    "WHERE QueueID = " & intParent1ID.ToString & " AND GroupID = " & intParent2ID.ToString & " AND CanBeAssignedJobs = 1"
                '-- add existing user if disabled.
                strSQL = strSQL & " UNION " & _
             "SELECT " & intParent1ID.ToString & " As QueueID, " & intParent2ID.ToString & " As GroupID, UserID, " & " Username, FirstName, LastName, Archived " & _
             " FROM tbl_Users WHERE UserID = " & oCallDetails1.UserID & " AND Archived = 1 " & _
             "Order By LastName"
                ' Users are shown as first and last name, so this level uses two description
                ' fields.
                strIDField = "UserID"
                strDescField1 = "FirstName"
                strDescField2 = "LastName"

        End Select

        Dim sqlDatabase As New SqlDatabase(strConnect)
        ' The reader is opened before the Try, so a failing query throws before any list is
        ' cleared, and the Finally block only runs once a reader exists.
        dr = sqlDatabase.ExecuteReader(CommandType.Text, strSQL)
        Try

            intCounter = 0

            'Define the JS arrays in the header
            Select Case intAssignmentLevel

                Case 1 'Queue
                    Me.lstQueue.Items.Clear()
                    ' Every list starts with a placeholder valued 0, matching the meaning of 0 as
                    ' no selection in intAssignmentValue.
                    Me.lstQueue.Items.Add(New ListItem("{ Select Below }", "0"))

                    Do While dr.Read() = True
                        intCounter = intCounter + 1
                        ' dr.Item returns Object, which is converted to String for the ListItem
                        ' text and value, so a QueueID of 7 becomes the value 7 as text.
                        Me.lstQueue.Items.Add(New ListItem(dr.Item(strDescField1), dr.Item(strIDField)))
                    Loop
                    Me.lstQueue.DataBind()

                    If intAssignmentValue <> 0 Then
                        ' FindByValue compares against the string form of the ID. If nothing
                        ' matches, it returns Nothing, IndexOf then gives -1, and the current
                        ' selection is left as it is.
                        intIndex = Me.lstQueue.Items.IndexOf(Me.lstQueue.Items.FindByValue(intAssignmentValue.ToString))
                        If intIndex <> -1 Then
                            Me.lstQueue.SelectedIndex = intIndex
                        End If
                    End If


                Case 2 'SkillGroup
                    Me.lstSkillGroup.Items.Clear()
                    Me.lstSkillGroup.Items.Add(New ListItem("{ Select Below }", "0"))

                    Do While dr.Read() = True
                        intCounter = intCounter + 1
                        Me.lstSkillGroup.Items.Add(New ListItem(dr.Item(strDescField1), dr.Item(strIDField)))
                    Loop

                    If intAssignmentValue <> 0 Then
                        intIndex = Me.lstSkillGroup.Items.IndexOf(Me.lstSkillGroup.Items.FindByValue(intAssignmentValue.ToString))
                        If intIndex <> -1 Then
                            Me.lstSkillGroup.SelectedIndex = intIndex
                        End If
                    End If


                Case 3 'User
                    Me.lstUser.Items.Clear()
                    Me.lstUser.Items.Add(New ListItem("{ Select Below }", "0"))

                    Do While dr.Read() = True
                        intCounter = intCounter + 1
                        ' The text is rebuilt for each row: first name, then a space and the last
                        ' name if present, then the Archived suffix. FirstName Ann, LastName Lee
                        ' and Archived 1 give Ann Lee (Archived), while a null FirstName gives Lee
                        ' with a leading space.
                        strDescField = ""
                        If Not IsDBNull(dr.Item(strDescField1)) Then
                            strDescField = dr.Item(strDescField1)
                        End If

                        If Not IsDBNull(dr.Item(strDescField2)) Then
                            strDescField = strDescField & " " & dr.Item(strDescField2)
                        End If
                        If Not IsDBNull(dr.Item("Archived")) Then
                            ' Archived is converted to a Boolean, so only a true value adds the
                            ' suffix.
                            If dr.Item("Archived") Then
                                strDescField = strDescField & " (Archived)"
                            End If
                        End If

                        Me.lstUser.Items.Add(New ListItem(strDescField, dr.Item(strIDField)))
                    Loop

                    If intAssignmentValue <> 0 Then
                        intIndex = Me.lstUser.Items.IndexOf(Me.lstUser.Items.FindByValue(intAssignmentValue.ToString))
                        If intIndex <> -1 Then
                            Me.lstUser.SelectedIndex = intIndex
                        End If
                    End If


            End Select

        Finally
            ' Closing in Finally releases the reader even if filling a list throws.
            dr.Close()
            dr = Nothing
        End Try

        Return True

    End Function

    'Get Queue and Group for Assignment when call in Direct Connect Queue
    Public Sub Get_CallAssignment(ByVal intCallID As Integer, ByRef intQueueID As Integer, ByRef strQueueName As String, ByRef intSkillGroupID As Integer, ByRef strSkillGroupName As String, ByRef intUserID As Integer, ByRef strUserFullName As String)
        ' Reads a call's queue, skill group and user together with their names. The LEFT OUTER
        ' joins keep the call row even when any of the three is unset, so nulls become ID 0 and
        ' the name Not Assigned. If no row matches intCallID, the ByRef IDs and the queue and
        ' group names keep whatever the caller passed in, and only strUserFullName is reset to an
        ' empty string.
        Dim i As Integer = 0

        Dim sqlDatabase As New SqlDatabase(strConnect)
        strSQL = "SELECT tbl_Calls.QueueID, tbl_Calls.GroupID, tbl_Calls.UserID, " & _
                 "tbl_Queues.QueueName, tbl_Groups.GroupName, tbl_Users.FirstName, tbl_Users.LastName " & _
                 "FROM tbl_Calls LEFT OUTER JOIN " & _
                 "tbl_Queues ON tbl_Calls.QueueID = tbl_Queues.QueueID LEFT OUTER JOIN " & _
                 "tbl_Groups ON tbl_Calls.GroupID = tbl_Groups.GroupID LEFT OUTER JOIN " & _
                 "tbl_Users ON tbl_Calls.UserID = tbl_Users.UserID " & _
                 "WHERE CallID = " & intCallID.ToString
        Dim dr As SqlDataReader = sqlDatabase.ExecuteReader(CommandType.Text, strSQL)
        Try

            i = 0
            strUserFullName = ""

            Do While dr.Read() = True
                i = i + 1
                If Not IsDBNull(dr.Item("QueueID")) Then
                    intQueueID = dr.Item("QueueID")
                Else
                    intQueueID = 0
                End If
                If Not IsDBNull(dr.Item("GroupID")) Then
                    intSkillGroupID = dr.Item("GroupID")
                Else
                    intSkillGroupID = 0
                End If
                If Not IsDBNull(dr.Item("UserID")) Then
                    intUserID = dr.Item("UserID")
                Else
                    intUserID = 0
                End If

                If Not IsDBNull(dr.Item("QueueName")) Then
                    strQueueName = dr.Item("QueueName")
                Else
                    strQueueName = "Not Assigned"
                End If
                If Not IsDBNull(dr.Item("GroupName")) Then
                    strSkillGroupName = dr.Item("GroupName")
                Else
                    strSkillGroupName = "Not Assigned"
                End If
                ' The full name depends on FirstName. FirstName Ann with a null LastName gives
                ' Ann, but a null FirstName gives Not Assigned even when LastName is set.
                If Not IsDBNull(dr.Item("FirstName")) Then
                    strUserFullName = dr.Item("FirstName")
                    If Not IsDBNull(dr.Item("LastName")) Then
                        strUserFullName = strUserFullName & " " & dr.Item("LastName")
                    End If
                Else
                    strUserFullName = "Not Assigned"
                End If
            Loop

        Finally
            dr.Close()
            dr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Produces JavaScript that declares two parallel arrays for the users under category ii and
    ''' subcategory jj. SubSubCats1_ii_jj holds user IDs and SubSubCats2_ii_jj holds full names,
    ''' both filled from index 1. intNumUsers returns the row count. intSubSubCatIndex is set to the
    ''' 1-based position of intUserID only when ii and jj equal intCatIndex and intSubCatIndex;
    ''' otherwise it keeps its incoming value.
    ''' </summary>
    Public Sub Get_Users(ByVal intHDQueueID As Integer, ByVal intHDGroupID As Integer, ByVal ii As Integer, ByVal jj As Integer, ByRef intNumUsers As Integer, ByRef strJSText3 As String, ByVal intUserID As Integer, ByVal intCatIndex As Integer, ByVal intSubCatIndex As Integer, ByRef intSubSubCatIndex As Integer)
        Dim i As Integer = 0
        Dim intUserID1 As Integer = 0
        Dim strFirstName As String = String.Empty
        Dim strLastName As String = String.Empty
        Dim strFullName As String = String.Empty

        Dim dr As SqlDataReader

        ' Both outputs are reset first, so a queue and group with no assignable users returns an
        ' empty string and zero.
        strJSText3 = ""
        intNumUsers = 0


        Dim sqlDatabase As New SqlDatabase(strConnect)
        strSQL = "SELECT tbl_QueueGroupUsers.QueueID, tbl_QueueGroupUsers.GroupID, tbl_QueueGroupUsers.UserID, tbl_Users.FirstName, tbl_Users.LastName, tbl_Users.CanBeAssignedJobs " & _
            "FROM tbl_QueueGroupUsers " & _
                   "Inner Join tbl_Users ON tbl_QueueGroupUsers.UserID = tbl_Users.UserID " & _
            "WHERE QueueID = " & intHDQueueID.ToString & " AND GroupID = " & intHDGroupID.ToString & " AND CanBeAssignedJobs = 1 " & _
            "ORDER BY LastName"
        dr = sqlDatabase.ExecuteReader(CommandType.Text, strSQL)
        Try

            i = 0
            Do While dr.Read() = True
                i = i + 1
                intUserID1 = dr.Item("UserID")
                ' ToString turns a null name into an empty string, so a null FirstName with
                ' LastName Lee gives Lee with a leading space.
                strFirstName = dr.Item("FirstName").ToString()
                strLastName = dr.Item("LastName").ToString()
                strFullName = strFirstName & " " & strLastName
                ' Each name is escaped for a single-quoted JavaScript string. Backslashes are
                ' doubled first so the backslashes added by later replacements are not doubled
                ' again. Then quotes, CR and LF are escaped, and the closing-tag opener becomes an
                ' escaped form so a name cannot end the surrounding script block.
                strJSText3 = strJSText3 & _
                                "SubSubCats1_" & ii.ToString & "_" & jj.ToString & "[" & i.ToString & "] = '" & intUserID1.ToString & "';" & vbCrLf & _
                                "SubSubCats2_" & ii.ToString & "_" & jj.ToString & "[" & i.ToString & "] = '" & Replace(Replace(Replace(Replace(Replace(strFullName, "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n"), "</", "<\/") & "';" & _
                                vbCrLf & vbCrLf

                ' Matching on ii and jj as well as the user ties the selected position to the one
                ' subcategory the caller has selected, since the same user can appear under
                ' several.
                If intCatIndex = ii AndAlso intSubCatIndex = jj AndAlso intUserID1 = intUserID Then
                    intSubSubCatIndex = i
                End If
            Loop

        Finally
            dr.Close()
            dr = Nothing
        End Try
        sqlDatabase = Nothing

        intNumUsers = i

        If i <> 0 Then
            ' The declarations are put in front only after counting, because the array size
            ' depends on i. Arrays get i + 1 slots because index 0 is unused: ii 2, jj 3 and two
            ' users emit var SubSubCats1_2_3 = new Array(3) followed by entries [1] and [2]. With
            ' no users, nothing is declared.
            strJSText3 = "var SubSubCats1_" & ii.ToString & "_" & jj.ToString & " = new Array(" & (i + 1).ToString & ");" & vbCrLf & _
                   "var SubSubCats2_" & ii.ToString & "_" & jj.ToString & " = new Array(" & (i + 1).ToString & ");" & vbCrLf & vbCrLf & strJSText3
        End If
    End Sub

    ''' <summary>
    ''' Returns the queue's PriorityStart, or 0 when no queue row matches or the column is null.
    ''' </summary>
    Public Function Get_QueuePriority(ByVal intQueueID As Integer) As Integer
        Dim intQueuePriority As Integer = 0
        Dim strQuery As String = String.Empty
        Dim sqlDatabase As New SqlDatabase(strConnect)
        strQuery = "SELECT tbl_Queues.PriorityStart " & _
            "FROM tbl_Queues " & _
            "WHERE QueueID = " & intQueueID.ToString
        intQueuePriority = 0
        Dim dr As SqlDataReader = sqlDatabase.ExecuteReader(CommandType.Text, strQuery)
        Try
            If dr.Read() = True Then
                If Not IsDBNull(dr.Item("PriorityStart")) Then
                    intQueuePriority = dr.Item("PriorityStart")
                End If
            End If

        Finally
            dr.Close()
            dr = Nothing
        End Try

        Return intQueuePriority
    End Function

    'Define the javascript to populate or re-populate KeySet lists
    Public Function Set_KeyList(ByVal intQueueID As Integer, ByVal intKeyLevel As Integer, ByVal intParent1ID As Integer, ByVal intParent2ID As Integer, ByVal intKeyValue As Integer) As Boolean

        ' Fills one of three cascading key lists for queue intQueueID and pre-selects intKeyValue
        ' when it is not 0; like Set_AssignmentList, it returns True whenever it completes.
        Dim intIndex As Integer = 0
        Dim intCounter As Integer = 0
        Dim strIDField As String = String.Empty
        Dim strDescField As String = String.Empty

        ' Level 1 lists the primary keys set up for the queue, level 2 the secondary keys under
        ' primary key intParent1ID, and level 3 the tertiary keys under that primary and secondary
        ' key intParent2ID. tbl_QueueKeySets holds one row per key combination, so DISTINCT
        ' collapses repeated parents; a primary key with four secondary keys appears once at level
        ' 1.
        Select Case intKeyLevel

            Case 1
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.PrimaryKeyID, tbl_PrimaryKeys.PrimaryKey " & _
                    "From tbl_QueueKeySets INNER JOIN tbl_PrimaryKeys ON tbl_QueueKeySets.PrimaryKeyID = tbl_PrimaryKeys.PrimaryKeyID " & _
                    "WHERE QueueID = " & intQueueID.ToString & " " & _
                    "Order By PrimaryKey"
                strIDField = "PrimaryKeyID"
                strDescField = "PrimaryKey"

            Case 2
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.SecondaryKeyID, tbl_SecondaryKeys.SecondaryKey " & _
                    "From tbl_QueueKeySets INNER JOIN tbl_SecondaryKeys ON tbl_QueueKeySets.SecondaryKeyID = tbl_SecondaryKeys.SecondaryKeyID " & _
                    "WHERE QueueID = " & intQueueID.ToString & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString & " " & _
                    "Order By SecondaryKey"
                strIDField = "SecondaryKeyID"
                strDescField = "SecondaryKey"

            Case 3
                strSQL = "SELECT DISTINCT tbl_QueueKeySets.TertiaryKeyID, tbl_TertiaryKeys.TertiaryKey " & _
                    "From tbl_QueueKeySets INNER JOIN tbl_TertiaryKeys ON tbl_QueueKeySets.TertiaryKeyID = tbl_TertiaryKeys.TertiaryKeyID " & _
                    "WHERE QueueID = " & intQueueID.ToString & " AND tbl_QueueKeySets.PrimaryKeyID = " & intParent1ID.ToString & " AND tbl_QueueKeySets.SecondaryKeyID = " & intParent2ID.ToString & " " & _
                    "Order By TertiaryKey"
                strIDField = "TertiaryKeyID"
                strDescField = "TertiaryKey"

        End Select

        Dim sqlDatabase As New SqlDatabase(strConnect)
        Dim dr As SqlDataReader = sqlDatabase.ExecuteReader(CommandType.Text, strSQL)
        Try

            intCounter = 0

            Select Case intKeyLevel

                Case 1
                    Me.lstKey1.Items.Clear()
                    ' The placeholder valued 0 comes first, so position 0 never holds a real key.
                    Me.lstKey1.Items.Add(New ListItem("{ Select Below }", "0"))

                    Do While dr.Read() = True
                        intCounter = intCounter + 1
                        Me.lstKey1.Items.Add(New ListItem(dr.Item(strDescField), dr.Item(strIDField)))
                    Loop
                    Me.lstKey1.DataBind()

                    If intKeyValue <> 0 Then
                        ' An ID missing from the rebuilt list, such as a key not linked to this
                        ' queue, leaves the selection unchanged.
                        intIndex = Me.lstKey1.Items.IndexOf(Me.lstKey1.Items.FindByValue(intKeyValue.ToString))
                        If intIndex <> -1 Then
                            Me.lstKey1.SelectedIndex = intIndex
                        End If
                    End If


                Case 2
                    Me.lstKey2.Items.Clear()
                    Me.lstKey2.Items.Add(New ListItem("{ Select Below }", "0"))

                    Do While dr.Read() = True
                        intCounter = intCounter + 1
                        Me.lstKey2.Items.Add(New ListItem(dr.Item(strDescField), dr.Item(strIDField)))
                    Loop

                    If intKeyValue <> 0 Then
                        intIndex = Me.lstKey2.Items.IndexOf(Me.lstKey2.Items.FindByValue(intKeyValue.ToString))
                        If intIndex <> -1 Then
                            Me.lstKey2.SelectedIndex = intIndex
                        End If
                    End If

                Case 3
                    Me.lstKey3.Items.Clear()
                    Me.lstKey3.Items.Add(New ListItem("{ Select Below }", "0"))

                    Do While dr.Read() = True
                        intCounter = intCounter + 1
                        Me.lstKey3.Items.Add(New ListItem(dr.Item(strDescField), dr.Item(strIDField)))
                    Loop

                    If intKeyValue <> 0 Then
                        intIndex = Me.lstKey3.Items.IndexOf(Me.lstKey3.Items.FindByValue(intKeyValue.ToString))
                        If intIndex <> -1 Then
                            Me.lstKey3.SelectedIndex = intIndex
                        End If
                    End If

            End Select

        Finally
            dr.Close()
            dr = Nothing
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns the display text of a key at the given level. ID 0 returns Unassigned at once
    ''' without a query, and a non-zero ID with no matching row also yields Unassigned.
    ''' </summary>
    Public Function GetKey(ByVal intKeyLevel As Integer, ByVal intKeyID As Integer) As String
        Dim strKey As String = String.Empty
        Dim strDescField As String = String.Empty
        strKey = "Unassigned"
        Dim dr As SqlDataReader

        If intKeyID = 0 Then Return strKey

        ' The level picks both the table and the column read back, so strDescField must match the
        ' column named in the query.
        Select Case intKeyLevel

            Case 1
                strSQL = "SELECT PrimaryKey FROM tbl_PrimaryKeys WHERE PrimaryKeyID = " & intKeyID.ToString
                strDescField = "PrimaryKey"

            Case 2
                strSQL = "SELECT SecondaryKey FROM tbl_SecondaryKeys WHERE SecondaryKeyID = " & intKeyID.ToString
                strDescField = "SecondaryKey"

            Case 3
                strSQL = "SELECT TertiaryKey FROM tbl_TertiaryKeys WHERE TertiaryKeyID = " & intKeyID.ToString
                strDescField = "TertiaryKey"

        End Select

        Dim sqlDatabase As New SqlDatabase(strConnect)
        dr = sqlDatabase.ExecuteReader(CommandType.Text, strSQL)
        Try
            If dr.Read() = True Then
                strKey = dr.Item(strDescField)
            End If

        Finally
            dr.Close()
            dr = Nothing
        End Try

        Return strKey
    End Function

    ''' <summary>
    ''' Returns the text of a solution type, or Unassigned when no row matches; unlike GetKey there
    ''' is no early return for ID 0, so 0 is looked up like any other ID.
    ''' </summary>
    Public Function GetSolutionType(ByVal intSolutionTypeID As Integer) As String
        Dim strSolType As String = String.Empty
        strSolType = "Unassigned"

        Dim sqlDatabase As New SqlDatabase(strConnect)
        strSQL = "SELECT SolutionTypeText FROM tbl_SolutionTypes " & _
            "WHERE SolutionTypeID = " & intSolutionTypeID.ToString
        Dim dr As SqlDataReader = sqlDatabase.ExecuteReader(CommandType.Text, strSQL)
        Try
            If dr.Read() = True Then
                strSolType = dr.Item("SolutionTypeText")
            End If

        Finally
            dr.Close()
            dr = Nothing
        End Try

        Return strSolType
    End Function

#End Region

#Region " WebForm Designer Generated Code "

#End Region


End Class
