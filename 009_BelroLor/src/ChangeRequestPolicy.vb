' Loads, saves and matches change-request approval policies kept in the tbl_ChangeRequestPolicies
' table, together with each policy's ordered approvers in tbl_ChangeRequestPolicyApprovers,
' through Enterprise Library's SqlDatabase. The private fields hold one policy row:
' Get_ChangeRequestPolicy fills them and rebuilds the approver list, and Save_ChangeRequestPolicy
' inserts or updates the row and then rewrites every approver row. SetChangeRequestPolicy and
' CheckForPolicyConflict treat the same fields as match criteria, where -2 means "any value". On a
' single match, SetChangeRequestPolicy loads that policy and writes it, a computed decision due
' date and its approvers onto a change request. Shared helpers move approver lists to and from
' JSON.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Text
Imports System.Runtime.Serialization.Json
Imports AlreRen.belroLor.Library

''' <summary>
''' One instance holds a single policy's values plus its approver list. ConnectionString must be set
''' before any database method is called, because each of them builds its own SqlDatabase from it.
''' </summary>
Public Class ChangeRequestPolicy

    ''' <summary>
    ''' Read by every database method, and also passed on to the ChangeRequestDetails and
    ''' QueueDetails objects created in SetChangeRequestPolicy.
    ''' </summary>
    Private strConnectionString As String

    ''' <summary>
    ''' Primary key of the policy row. After SetChangeRequestPolicy it also reports the match
    ''' result: 0 for no usable match, the policy's ID for one match, and minus the match count for
    ''' several.
    ''' </summary>
    Private intPolicyID As Integer
    Private datDateEntered As Date
    Private datLastupdated As Date
    Private strPolicyName As String
    Private strPolicyDetails As String
    Private intPolicyType As Integer
    ''' <summary>
    ''' ChangeRequestTypeID through SymptomCodeID are stored with the policy and also act as search
    ''' criteria; in the matching queries the value -2 drops that column from the WHERE clause.
    ''' </summary>
    Private intChangeRequestTypeID As Integer
    Private intQueueID As Integer
    Private intGroupID As Integer
    Private intPriorityID As Integer
    Private intKey1 As Integer
    Private intKey2 As Integer
    Private intKey3 As Integer
    Private intProductTypeID As Integer
    Private intProductID As Integer
    Private intServiceAreaID As Integer
    Private intSymptomCodeID As Integer
    ''' <summary>
    ''' A number of hours. CalculatePolicyDecisionDueDate multiplies it by 60 to get the minutes to
    ''' add.
    ''' </summary>
    Private intRelativeDueDate As Integer
    ''' <summary>
    ''' Chooses how the due date is counted: False adds the hours straight onto the clock, True
    ''' counts them only inside the queue's daily working window.
    ''' </summary>
    Private blnIsWorkingHours As Boolean
    ''' <summary>
    ''' Only stored, loaded and copied to the change request as MinNumberApprovers; nothing in this
    ''' class counts approvals against it.
    ''' </summary>
    Private intMinNumApprovers As Integer
    Private blnIsActive As Boolean

    ''' <summary>
    ''' Filled only by CheckForPolicyConflict and exposed read-only; both are reset at the start of
    ''' each check.
    ''' </summary>
    Private intConflictPolicyID As Integer
    Private strConflictPolicyName As String

    ''' <summary>
    ''' Shared by Get (clears and refills it), Save (writes it out), SetApprovers (replaces it) and
    ''' SetChangeRequestPolicy (copies it onto the change request).
    ''' </summary>
    Private colPolicyApprovers As New List(Of ChangeRequestPolicyApprover)

    Public Property ConnectionString As String
        Set(value As String)
            strConnectionString = value
        End Set
        Get
            Return strConnectionString
        End Get
    End Property

    Public Property PolicyID As Integer
        Set(value As Integer)
            intPolicyID = value
        End Set
        Get
            Return intPolicyID
        End Get
    End Property

    Public Property DateEntered As Date
        Set(value As Date)
            datDateEntered = value
        End Set
        Get
            Return datDateEntered
        End Get
    End Property

    Public Property Lastupdated As Date
        Set(value As Date)
            datLastupdated = value
        End Set
        Get
            Return datLastupdated
        End Get
    End Property

    Public Property PolicyName As String
        Set(value As String)
            strPolicyName = value
        End Set
        Get
            Return strPolicyName
        End Get
    End Property

    Public Property PolicyDetails As String
        Set(value As String)
            strPolicyDetails = value
        End Set
        Get
            Return strPolicyDetails
        End Get
    End Property

    Public Property PolicyType As Integer
        Set(value As Integer)
            intPolicyType = value
        End Set
        Get
            Return intPolicyType
        End Get
    End Property

    Public Property ChangeRequestTypeID As Integer
        Set(value As Integer)
            intChangeRequestTypeID = value
        End Set
        Get
            Return intChangeRequestTypeID
        End Get
    End Property

    Public Property QueueID As Integer
        Set(value As Integer)
            intQueueID = value
        End Set
        Get
            Return intQueueID
        End Get
    End Property

    Public Property GroupID As Integer
        Set(value As Integer)
            intGroupID = value
        End Set
        Get
            Return intGroupID
        End Get
    End Property

    Public Property PriorityID As Integer
        Set(value As Integer)
            intPriorityID = value
        End Set
        Get
            Return intPriorityID
        End Get
    End Property

    Public Property Key1 As Integer
        Set(value As Integer)
            intKey1 = value
        End Set
        Get
            Return intKey1
        End Get
    End Property

    Public Property Key2 As Integer
        Set(value As Integer)
            intKey2 = value
        End Set
        Get
            Return intKey2
        End Get
    End Property

    Public Property Key3 As Integer
        Set(value As Integer)
            intKey3 = value
        End Set
        Get
            Return intKey3
        End Get
    End Property

    Public Property ProductTypeID As Integer
        Set(value As Integer)
            intProductTypeID = value
        End Set
        Get
            Return intProductTypeID
        End Get
    End Property

    Public Property ProductID As Integer
        Set(value As Integer)
            intProductID = value
        End Set
        Get
            Return intProductID
        End Get
    End Property

    Public Property ServiceAreaID As Integer
        Set(value As Integer)
            intServiceAreaID = value
        End Set
        Get
            Return intServiceAreaID
        End Get
    End Property

    Public Property SymptomCodeID As Integer
        Set(value As Integer)
            intSymptomCodeID = value
        End Set
        Get
            Return intSymptomCodeID
        End Get
    End Property

    Public Property RelativeDueDate As Integer
        Set(value As Integer)
            intRelativeDueDate = value
        End Set
        Get
            Return intRelativeDueDate
        End Get
    End Property

    Public Property IsWorkingHours As Boolean
        Set(value As Boolean)
            blnIsWorkingHours = value
        End Set
        Get
            Return blnIsWorkingHours
        End Get
    End Property

    Public Property MinNumApprovers As Integer
        Set(value As Integer)
            intMinNumApprovers = value
        End Set
        Get
            Return intMinNumApprovers
        End Get
    End Property

    Public Property IsActive As Boolean
        Set(value As Boolean)
            blnIsActive = value
        End Set
        Get
            Return blnIsActive
        End Get
    End Property

    Public ReadOnly Property ConflictPolicyID As Integer
        Get
            Return intConflictPolicyID
        End Get
    End Property

    Public ReadOnly Property ConflictPolicyName As String
        Get
            Return strConflictPolicyName
        End Get
    End Property

    ''' <summary>
    ''' The setter swaps the list reference and does not copy the items, so the caller and this
    ''' object then share one list.
    ''' </summary>
    Public Property PolicyApprovers As List(Of ChangeRequestPolicyApprover)
        Set(value As List(Of ChangeRequestPolicyApprover))
            colPolicyApprovers = value
        End Set
        Get
            Return colPolicyApprovers
        End Get
    End Property

    ''' <summary>
    ''' Reloads the policy whose ID is already in PolicyID; SetChangeRequestPolicy depends on this
    ''' after it has placed the matched ID there.
    ''' </summary>
    Public Function Get_ChangeRequestPolicy() As Boolean

        Return Get_ChangeRequestPolicy(PolicyID)

    End Function

    ''' <summary>
    ''' Returns True only if the policy row exists. The approvers are loaded either way, so the list
    ''' can be cleared and left empty when nothing matches.
    ''' </summary>
    Public Function Get_ChangeRequestPolicy(PolicyID As Integer) As Boolean

        Dim blnRecordFound As Boolean = False
        Dim strSQL As String = String.Empty
        ' The reader and the DataSet below both come from this one SqlDatabase instance.
        Dim db As New SqlDatabase(strConnectionString)
        Dim dr As SqlDataReader
        blnRecordFound = False

        ' The ID is an Integer, so its ToString output can only be digits with an optional minus
        ' sign.
        strSQL = "SELECT PolicyID, DateEntered, LastUpdated, PolicyName, PolicyDetails, PolicyType, ChangeRequestTypeID, QueueID, GroupID, PriorityID, Key1, Key2, Key3, " & _
                 "ProductTypeID, ProductID, ServiceAreaID, SymptomCodeID, RelativeDueDate, IsWorkingHours, MinNumApprovers, IsActive " & _
                 "FROM tbl_ChangeRequestPolicies " & _
                 "WHERE PolicyID = " & PolicyID.ToString

        dr = db.ExecuteReader(CommandType.Text, strSQL)
        ' Only the first row is read. Each NULL column becomes 0, False, an empty string or the
        ' default Date value, so callers never see DBNull.
        If dr.Read() Then

            blnRecordFound = True

            If Not IsDBNull(dr("PolicyID")) Then
                intPolicyID = dr("PolicyID")
            Else
                intPolicyID = 0
            End If
            If Not IsDBNull(dr("DateEntered")) Then
                datDateEntered = dr("DateEntered")
            Else
                datDateEntered = Nothing
            End If
            If Not IsDBNull(dr("LastUpdated")) Then
                datLastupdated = dr("LastUpdated")
            Else
                datLastupdated = Nothing
            End If

            If Not IsDBNull(dr("PolicyName")) Then
                strPolicyName = dr("PolicyName")
            Else
                strPolicyName = String.Empty
            End If
            If Not IsDBNull(dr("PolicyDetails")) Then
                strPolicyDetails = dr("PolicyDetails")
            Else
                strPolicyDetails = String.Empty
            End If
            If Not IsDBNull(dr("PolicyType")) Then
                intPolicyType = dr("PolicyType")
            Else
                intPolicyType = 0
            End If

            If Not IsDBNull(dr("ChangeRequestTypeID")) Then
                intChangeRequestTypeID = dr("ChangeRequestTypeID")
            Else
                intChangeRequestTypeID = 0
            End If
            If Not IsDBNull(dr("QueueID")) Then
                intQueueID = dr("QueueID")
            Else
                intQueueID = 0
            End If
            If Not IsDBNull(dr("GroupID")) Then
                intGroupID = dr("GroupID")
            Else
                intGroupID = 0
            End If
            If Not IsDBNull(dr("PriorityID")) Then
                intPriorityID = dr("PriorityID")
            Else
                intPriorityID = 0
            End If

            If Not IsDBNull(dr("Key1")) Then
                intKey1 = dr("Key1")
            Else
                intKey1 = 0
            End If
            If Not IsDBNull(dr("Key2")) Then
                intKey2 = dr("Key2")
            Else
                intKey2 = 0
            End If
            If Not IsDBNull(dr("Key3")) Then
                intKey3 = dr("Key3")
            Else
                intKey3 = 0
            End If

            If Not IsDBNull(dr("ProductTypeID")) Then
                intProductTypeID = dr("ProductTypeID")
            Else
                intProductTypeID = 0
            End If
            If Not IsDBNull(dr("ProductID")) Then
                intProductID = dr("ProductID")
            Else
                intProductID = 0
            End If
            If Not IsDBNull(dr("ServiceAreaID")) Then
                intServiceAreaID = dr("ServiceAreaID")
            Else
                intServiceAreaID = 0
            End If
            If Not IsDBNull(dr("SymptomCodeID")) Then
                intSymptomCodeID = dr("SymptomCodeID")
            Else
                intSymptomCodeID = 0
            End If

            If Not IsDBNull(dr("RelativeDueDate")) Then
                intRelativeDueDate = dr("RelativeDueDate")
            Else
                intRelativeDueDate = 0
            End If
            If Not IsDBNull(dr("IsWorkingHours")) Then
                blnIsWorkingHours = dr("IsWorkingHours")
            Else
                blnIsWorkingHours = False
            End If
            If Not IsDBNull(dr("MinNumApprovers")) Then
                intMinNumApprovers = dr("MinNumApprovers")
            Else
                intMinNumApprovers = 0
            End If
            If Not IsDBNull(dr("IsActive")) Then
                blnIsActive = dr("IsActive")
            Else
                blnIsActive = False
            End If
        End If
        ' The reader is closed before the approver query runs, so the two commands do not overlap.
        dr.Close()
        dr = Nothing

        ' Filters on intPolicyID, the value just read from the row. When no row was found, it uses
        ' whatever the field held before the call, not the PolicyID argument. ORDER BY SeqNum puts
        ' the list in processing order.
        strSQL = "SELECT SeqNum, ContactID, FirstName, LastName, Email, IsMandatory " & _
                 "FROM tbl_ChangeRequestPolicyApprovers " & _
                 "WHERE PolicyID = " & intPolicyID.ToString & _
                 " ORDER BY SeqNum"
        Dim ds As New DataSet
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)
        ' Clearing first means a reload replaces the approvers rather than appending duplicates.
        PolicyApprovers.Clear()
        For intRow As Integer = 0 To ds.Tables(0).Rows.Count - 1
            Dim objApprover As New ChangeRequestPolicyApprover
            If Not IsDBNull(ds.Tables(0).Rows(intRow)("SeqNum")) Then
                objApprover.ProcessingOrder = ds.Tables(0).Rows(intRow)("SeqNum")
            Else
                objApprover.ProcessingOrder = 0
            End If
            If Not IsDBNull(ds.Tables(0).Rows(intRow)("ContactID")) Then
                ' The column is read as a Guid and kept as its string form.
                ' Save_ChangeRequestPolicy parses that string back with New Guid, so the two
                ' methods round-trip the value.
                objApprover.ContactID = CType(ds.Tables(0).Rows(intRow)("ContactID"), Guid).ToString
            Else
                objApprover.ContactID = String.Empty
            End If
            If Not IsDBNull(ds.Tables(0).Rows(intRow)("FirstName")) Then
                objApprover.FirstName = ds.Tables(0).Rows(intRow)("FirstName")
            Else
                objApprover.FirstName = String.Empty
            End If
            If Not IsDBNull(ds.Tables(0).Rows(intRow)("LastName")) Then
                objApprover.LastName = ds.Tables(0).Rows(intRow)("LastName")
            Else
                objApprover.LastName = String.Empty
            End If
            If Not IsDBNull(ds.Tables(0).Rows(intRow)("Email")) Then
                objApprover.Email = ds.Tables(0).Rows(intRow)("Email")
            Else
                objApprover.Email = String.Empty
            End If
            If Not IsDBNull(ds.Tables(0).Rows(intRow)("IsMandatory")) Then
                objApprover.IsMandatory = ds.Tables(0).Rows(intRow)("IsMandatory")
            Else
                objApprover.IsMandatory = False
            End If
            PolicyApprovers.Add(objApprover)
            objApprover = Nothing
        Next
        ds.Dispose()
        ds = Nothing
        ' Reports only whether the policy row was found; the approver count has no effect on the
        ' result.
        Return blnRecordFound

    End Function

    ''' <summary>
    ''' Creates or updates the policy row, then replaces all of its approver rows with the current
    ''' list. Returns PolicyID, which holds the new identity value after an insert.
    ''' </summary>
    Public Function Save_ChangeRequestPolicy() As Integer

        Dim blnNewRecord As Boolean = True
        Dim strSQL As String = String.Empty
        Dim intNumRec As Integer = 0
        Dim db As New SqlDatabase(strConnectionString)
        Dim dbCmd As DbCommand
        Dim dr As SqlDataReader

        ' The policy counts as new when no row has this PolicyID. A fresh object with PolicyID 0
        ' therefore takes the insert path unless a row with ID 0 exists.
        strSQL = "SELECT COUNT(PolicyID) AS NumRec FROM tbl_ChangeRequestPolicies WHERE PolicyID = " & intPolicyID.ToString
        dr = db.ExecuteReader(CommandType.Text, strSQL)
        If dr.Read() Then
            intNumRec = dr("NumRec")
        End If
        If intNumRec > 0 Then
            blnNewRecord = False
        End If
        dr.Close()

        ' DateEntered and LastUpdated both get the current local time on insert, and any
        ' DateEntered already set on the object is ignored.
        If blnNewRecord = True Then

            Dim strColumns As String = "(DateEntered, LastUpdated, PolicyName, PolicyDetails, PolicyType, ChangeRequestTypeID, QueueID, GroupID, PriorityID, " & _
                               "Key1, Key2, Key3, ProductTypeID, ProductID, ServiceAreaID, SymptomCodeID, " & _
                               "RelativeDueDate, IsWorkingHours, MinNumApprovers, IsActive)"
            Dim strValues As String = "(@DateEntered, @LastUpdated, @PolicyName, @PolicyDetails, @PolicyType, @ChangeRequestTypeID, @QueueID, @GroupID, @PriorityID, " & _
                                "@Key1, @Key2, @Key3, @ProductTypeID, @ProductID, @ServiceAreaID, @SymptomCodeID, " & _
                                "@RelativeDueDate, @IsWorkingHours, @MinNumApprovers, @IsActive)"
            strSQL = "INSERT INTO tbl_ChangeRequestPolicies " & strColumns & " VALUES " & strValues
            ' The second statement in the same batch returns the identity just generated, which
            ' the reader below reads back into PolicyID.
            strSQL += "; SELECT PolicyID FROM tbl_ChangeRequestPolicies WHERE (PolicyID = @@IDENTITY)"
            dbCmd = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(dbCmd, "@DateEntered", SqlDbType.DateTime, Now())
            db.AddInParameter(dbCmd, "@LastUpdated", SqlDbType.DateTime, Now())
            db.AddInParameter(dbCmd, "@PolicyName", SqlDbType.NVarChar, PolicyName)
            db.AddInParameter(dbCmd, "@PolicyDetails", SqlDbType.NVarChar, PolicyDetails)
            db.AddInParameter(dbCmd, "@PolicyType", SqlDbType.Int, PolicyType)
            db.AddInParameter(dbCmd, "@ChangeRequestTypeID", SqlDbType.Int, ChangeRequestTypeID)
            db.AddInParameter(dbCmd, "@QueueID", SqlDbType.Int, QueueID)
            db.AddInParameter(dbCmd, "@GroupID", SqlDbType.Int, GroupID)
            db.AddInParameter(dbCmd, "@PriorityID", SqlDbType.Int, PriorityID)
            db.AddInParameter(dbCmd, "@Key1", SqlDbType.Int, Key1)
            db.AddInParameter(dbCmd, "@Key2", SqlDbType.Int, Key2)
            db.AddInParameter(dbCmd, "@Key3", SqlDbType.Int, Key3)
            db.AddInParameter(dbCmd, "@ProductTypeID", SqlDbType.Int, ProductTypeID)
            db.AddInParameter(dbCmd, "@ProductID", SqlDbType.Int, ProductID)
            db.AddInParameter(dbCmd, "@ServiceAreaID", SqlDbType.Int, ServiceAreaID)
            db.AddInParameter(dbCmd, "@SymptomCodeID", SqlDbType.Int, SymptomCodeID)
            db.AddInParameter(dbCmd, "@RelativeDueDate", SqlDbType.Int, RelativeDueDate)
            db.AddInParameter(dbCmd, "@IsWorkingHours", SqlDbType.Bit, IsWorkingHours)
            db.AddInParameter(dbCmd, "@MinNumApprovers", SqlDbType.Int, MinNumApprovers)
            db.AddInParameter(dbCmd, "@IsActive", SqlDbType.Bit, IsActive)

            ' If the SELECT returns no row, PolicyID keeps its earlier value.
            dr = db.ExecuteReader(dbCmd)
            If dr.Read() Then
                PolicyID = dr("PolicyID")
            End If
            dr.Close()
        Else

            ' DateEntered is left out of the SET list, so an update keeps the original entry time
            ' and only refreshes LastUpdated.
            strSQL = "UPDATE tbl_ChangeRequestPolicies " & _
                     "SET LastUpdated = @LastUpdated, PolicyName = @PolicyName, PolicyDetails = @PolicyDetails, PolicyType = @PolicyType, ChangeRequestTypeID = @ChangeRequestTypeID, QueueID = @QueueID, GroupID = @GroupID, PriorityID = @PriorityID, " & _
                     "Key1 = @Key1, Key2 = @Key2, Key3 = @Key3, ProductTypeID = @ProductTypeID, ProductID = @ProductID, ServiceAreaID = @ServiceAreaID, SymptomCodeID = @SymptomCodeID, " & _
                     "RelativeDueDate = @RelativeDueDate, IsWorkingHours = @IsWorkingHours, MinNumApprovers = @MinNumApprovers, IsActive = @IsActive " & _
                     "WHERE PolicyID = @PolicyID"
            dbCmd = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(dbCmd, "@LastUpdated", SqlDbType.DateTime, Now())
            db.AddInParameter(dbCmd, "@PolicyName", SqlDbType.NVarChar, PolicyName)
            db.AddInParameter(dbCmd, "@PolicyDetails", SqlDbType.NVarChar, PolicyDetails)
            db.AddInParameter(dbCmd, "@PolicyType", SqlDbType.Int, PolicyType)
            db.AddInParameter(dbCmd, "@ChangeRequestTypeID", SqlDbType.Int, ChangeRequestTypeID)
            db.AddInParameter(dbCmd, "@QueueID", SqlDbType.Int, QueueID)
            db.AddInParameter(dbCmd, "@GroupID", SqlDbType.Int, GroupID)
            db.AddInParameter(dbCmd, "@PriorityID", SqlDbType.Int, PriorityID)
            db.AddInParameter(dbCmd, "@Key1", SqlDbType.Int, Key1)
            db.AddInParameter(dbCmd, "@Key2", SqlDbType.Int, Key2)
            db.AddInParameter(dbCmd, "@Key3", SqlDbType.Int, Key3)
            db.AddInParameter(dbCmd, "@ProductTypeID", SqlDbType.Int, ProductTypeID)
            db.AddInParameter(dbCmd, "@ProductID", SqlDbType.Int, ProductID)
            db.AddInParameter(dbCmd, "@ServiceAreaID", SqlDbType.Int, ServiceAreaID)
            db.AddInParameter(dbCmd, "@SymptomCodeID", SqlDbType.Int, SymptomCodeID)
            db.AddInParameter(dbCmd, "@RelativeDueDate", SqlDbType.Int, RelativeDueDate)
            db.AddInParameter(dbCmd, "@IsWorkingHours", SqlDbType.Bit, IsWorkingHours)
            db.AddInParameter(dbCmd, "@MinNumApprovers", SqlDbType.Int, MinNumApprovers)
            db.AddInParameter(dbCmd, "@IsActive", SqlDbType.Bit, IsActive)
            db.AddInParameter(dbCmd, "@PolicyID", SqlDbType.Int, PolicyID)
            db.ExecuteNonQuery(dbCmd)
        End If
        dr = Nothing

        ' Delete-then-insert makes the stored approver set match the list exactly. Removed
        ' approvers disappear, and an empty list leaves the policy with no approvers.
        strSQL = "DELETE FROM tbl_ChangeRequestPolicyApprovers WHERE PolicyID = @PolicyID"
        dbCmd = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbCmd, "@PolicyID", SqlDbType.Int, PolicyID)
        db.ExecuteNonQuery(dbCmd)

        ' Rows are inserted in list order, and SeqNum takes each approver's ProcessingOrder, which
        ' is the order Get uses when reloading.
        For intRecord As Integer = 0 To PolicyApprovers.Count - 1
            Dim strColumns As String = "(PolicyID, SeqNum, ContactID, FirstName, LastName, Email, IsMandatory)"
            Dim strValues As String = "(@PolicyID, @SeqNum, @ContactID, @FirstName, @LastName, @Email, @IsMandatory)"
            strSQL = "INSERT INTO tbl_ChangeRequestPolicyApprovers " & strColumns & " VALUES " & strValues
            dbCmd = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(dbCmd, "@PolicyID", SqlDbType.Int, intPolicyID)
            db.AddInParameter(dbCmd, "@SeqNum", SqlDbType.Int, PolicyApprovers.Item(intRecord).ProcessingOrder)
            ' An empty ContactID is stored as NULL, which Get turns back into an empty string.
            If PolicyApprovers.Item(intRecord).ContactID = "" Then
                db.AddInParameter(dbCmd, "@ContactID", SqlDbType.UniqueIdentifier, DBNull.Value)
            Else
                ' New Guid throws a FormatException for a string that is not a GUID. That would
                ' stop the loop partway, after the old approver rows have already been deleted.
                db.AddInParameter(dbCmd, "@ContactID", SqlDbType.UniqueIdentifier, New Guid(PolicyApprovers.Item(intRecord).ContactID))
            End If
            db.AddInParameter(dbCmd, "@FirstName", SqlDbType.NVarChar, PolicyApprovers.Item(intRecord).FirstName)
            db.AddInParameter(dbCmd, "@LastName", SqlDbType.NVarChar, PolicyApprovers.Item(intRecord).LastName)
            db.AddInParameter(dbCmd, "@Email", SqlDbType.NVarChar, PolicyApprovers.Item(intRecord).Email)
            db.AddInParameter(dbCmd, "@IsMandatory", SqlDbType.NVarChar, PolicyApprovers.Item(intRecord).IsMandatory)
            db.ExecuteNonQuery(dbCmd)
        Next
        dbCmd.Dispose()
        dbCmd = Nothing
        db = Nothing

        ' For an insert this is the identity read back above; for an update it is the unchanged
        ' ID.
        Return PolicyID

    End Function

    ''' <summary>
    ''' Replaces the whole approver list with the objects parsed from a JSON array. The members are
    ''' named as in ChangeRequestPolicyApprover, for example
    ''' [{"ContactID":"","FirstName":"A","LastName":"B","Email":"","IsMandatory":true,"ProcessingOrder":1}].
    ''' </summary>
    Public Sub SetApprovers(JSONApprovers As String)

        PolicyApprovers = DeserializeToListOfChangeRequestPolicyApprover(JSONApprovers)

    End Sub

    ''' <summary>
    ''' Uses the current criteria fields to find matching policies. Only a single match is applied
    ''' to the change request; otherwise intPolicyID encodes the outcome as described on its field.
    ''' </summary>
    Public Sub SetChangeRequestPolicy(intChangeRequestID As Integer)

        Dim strSQL As String = String.Empty
        Dim intNumPolicies As Integer = 0
        Dim blnPolicyFound As Boolean = False
        Dim objDR As SqlDataReader

        ' Resetting first means zero matches leaves intPolicyID at 0, because the loop below never
        ' runs.
        intPolicyID = 0
        strSQL = "SELECT PolicyID FROM tbl_ChangeRequestPolicies WHERE 1=1"

        ' Each criterion equal to -2 is skipped, so setting every field to -2 matches every policy
        ' in the table.
        If ChangeRequestTypeID <> -2 Then
            strSQL = strSQL & " AND (ChangeRequestTypeID = " & ChangeRequestTypeID.ToString & ")"
        End If
        If QueueID <> -2 Then
            strSQL = strSQL & " AND (QueueID = " & QueueID.ToString & ")"
        End If
        If GroupID <> -2 Then
            strSQL = strSQL & " AND (GroupID = " & GroupID.ToString & ")"
        End If
        If PriorityID <> -2 Then
            strSQL = strSQL & " AND (PriorityID = " & PriorityID.ToString & ")"
        End If
        If Key1 <> -2 Then
            strSQL = strSQL & " AND (Key1 = " & Key1.ToString & ")"
        End If
        If Key2 <> -2 Then
            strSQL = strSQL & " AND (Key2 = " & Key2.ToString & ")"
        End If
        If Key3 <> -2 Then
            strSQL = strSQL & " AND (Key3 = " & Key3.ToString & ")"
        End If
        If ProductTypeID <> -2 Then
            strSQL = strSQL & " AND (ProductTypeID = " & ProductTypeID.ToString & ")"
        End If
        If ProductID <> -2 Then
            strSQL = strSQL & " AND (ProductID = " & ProductID.ToString & ")"
        End If
        If ServiceAreaID <> -2 Then
            strSQL = strSQL & " AND (ServiceAreaID = " & ServiceAreaID.ToString & ")"
        End If
        If SymptomCodeID <> -2 Then
            strSQL = strSQL & " AND (SymptomCodeID = " & SymptomCodeID.ToString & ")"
        End If
        Dim db As New SqlDatabase(strConnectionString)
        objDR = db.ExecuteReader(CommandType.Text, strSQL)
        ' Counts every matching row. PolicyID ends up holding the ID from the last row read, which
        ' is the one loaded when the count is 1.
        While objDR.Read()
            intNumPolicies = intNumPolicies + 1
            If Not IsDBNull(objDR("PolicyID")) Then
                PolicyID = objDR("PolicyID")
            Else
                PolicyID = 0
            End If

        End While
        objDR.Close()
        ' Several matches are reported as a negative count; for example, 3 matches leave
        ' intPolicyID at -3.
        If intNumPolicies > 1 Then
            intPolicyID = (intNumPolicies * -1)
        End If

        If intNumPolicies = 1 Then
            ' Loading overwrites the criteria fields with the stored policy's values, including
            ' RelativeDueDate and IsWorkingHours, which the due-date calculation below reads.
            If Get_ChangeRequestPolicy() Then
                Dim objCRD As New ChangeRequestDetails
                objCRD.ConnectionString = ConnectionString
                objCRD.ChangeRequestID = intChangeRequestID
                ' Nothing is written if the change request cannot be loaded, but intPolicyID still
                ' keeps the matched ID.
                If objCRD.GetChangeRequestDetails Then

                    objCRD.PolicyID = PolicyID
                    objCRD.PolicyName = PolicyName
                    objCRD.PolicyType = PolicyType
                    objCRD.MinNumberApprovers = MinNumApprovers
                    ' The same ApprovalStatusID value is also given to every approver copied
                    ' below. PolicyDecisionCompletedDate is cleared because a new decision is
                    ' starting.
                    objCRD.ApprovalStatusID = 2
                    objCRD.PolicyDecisionCompletedDate = Nothing

                    Dim objQ As New QueueDetails
                    objQ.ConnectionString = ConnectionString
                    objQ.QueueID = objCRD.QueueID
                    ' The due date is counted from the change request's DateEntered using the
                    ' queue's working hours. If the queue cannot be loaded, PolicyDecisionDueDate
                    ' keeps whatever value the loaded details held.
                    If objQ.GetQueueDetails Then
                        objCRD.PolicyDecisionDueDate = CalculatePolicyDecisionDueDate(objCRD.DateEntered, objQ.StartHour, objQ.StartMin, objQ.EndHour, objQ.EndMin, objQ.OnlyWeekDays)
                    End If
                    objQ = Nothing
                    ' The details are saved before the approvers, so the change request already
                    ' carries the policy fields when its approver rows are written.
                    objCRD.SetChangeRequestDetails()

                    ' Each policy approver is copied into a change-request approver, with
                    ' ProcessingOrder becoming SeqNum. The collection being filled is objCRD's own
                    ' list, and that list is then passed to SetChangeRequestApprovers.
                    For intRecord As Integer = 0 To colPolicyApprovers.Count - 1
                        Dim objCRA As New ChangeRequestDetails.ChangeRequestApprover
                        objCRA.ContactID = colPolicyApprovers(intRecord).ContactID
                        objCRA.FirstName = colPolicyApprovers(intRecord).FirstName
                        objCRA.LastName = colPolicyApprovers(intRecord).LastName
                        objCRA.Email = colPolicyApprovers(intRecord).Email
                        objCRA.IsMandatory = colPolicyApprovers(intRecord).IsMandatory
                        objCRA.SeqNum = colPolicyApprovers(intRecord).ProcessingOrder
                        objCRA.ApprovalStatusID = 2
                        objCRD.ChangeRequestApprovers.Add(objCRA)
                        objCRA = Nothing
                    Next
                    objCRD.SetChangeRequestApprovers(objCRD.ChangeRequestApprovers)
                End If
                objCRD = Nothing
            Else
                ' The single match could not be reloaded, so it is reported as no match.
                intPolicyID = 0
            End If
        End If
        objDR = Nothing

    End Sub

    ''' <summary>
    ''' Returns datLoggedDate plus RelativeDueDate hours. In working-hours mode, only minutes inside
    ''' the daily window from the start time to the end time count, and when blnOnlyWeekdays is True
    ''' only Monday to Friday count.
    ''' </summary>
    Public Function CalculatePolicyDecisionDueDate(datLoggedDate As DateTime, intStartHour As Integer, intStartMin As Integer, intEndHour As Integer, intEndMin As Integer, blnOnlyWeekdays As Boolean) As DateTime

        Dim datDueDate As DateTime = Nothing
        Dim intDueDateMin As Integer = 0
        Dim intStartMinOfDay As Integer = 0
        Dim intEndMinOfDay As Integer = 0
        Dim intNumHoursInDay As Integer = 0
        Dim intWorkingDayStart As Integer = 0
        Dim intWorkingDayEnd As Integer = 0
        Dim intWorkingDay As Integer = 0
        Dim intLoggedHour As Integer = 0
        Dim intLoggedMin As Integer = 0
        Dim intLoggedMinOfDay As Integer = 0
        Dim intFirstDayDueMinOfDay As Integer = 0
        Dim intFirstDayMinEndOfDay As Integer = 0
        Dim intRemainingDueDateMin As Integer = 0
        Dim intDueDateMinOfLastDay As Integer = 0
        Dim blnFinished As Boolean = False
        Dim intNumDays As Integer = 0

        ' For example, RelativeDueDate 10 gives 600 minutes.
        intDueDateMin = RelativeDueDate * 60

        If IsWorkingHours = False Then

            ' Calendar mode: with 600 minutes, a request logged Monday at 15:00 is due Tuesday at
            ' 01:00.
            datDueDate = DateAdd(DateInterval.Minute, intDueDateMin, datLoggedDate)

        Else

            ' Start and end times are turned into minutes since midnight; for example, 09:00 gives
            ' 540 and 17:00 gives 1020.
            intStartMinOfDay = (intStartHour * 60) + intStartMin
            intEndMinOfDay = (intEndHour * 60) + intEndMin
            ' Despite its name, this holds minutes per working day, for example 1020 - 540 = 480.
            intNumHoursInDay = intEndMinOfDay - intStartMinOfDay
            ' Weekday uses Sunday as day 1 by default, so 1 to 7 means Sunday to Saturday, and 2
            ' to 6 means Monday to Friday.
            intWorkingDay = Weekday(datLoggedDate)
            If blnOnlyWeekdays = False Then
                intWorkingDayStart = 1
                intWorkingDayEnd = 7
            Else
                intWorkingDayStart = 2
                intWorkingDayEnd = 6
            End If


            ' Calculate the due date

            If intDueDateMin > 0 Then

                ' This branch runs only when intDueDateMin is above zero. With RelativeDueDate 0
                ' or less in working-hours mode, nothing assigns datDueDate, so the default
                ' DateTime is returned.
                intFirstDayMinEndOfDay = 0
                ' On a day outside the working range, no minutes count on the logging day and the
                ' count starts on the next working day.
                If intWorkingDay >= intWorkingDayStart And intWorkingDay <= intWorkingDayEnd Then

                    intLoggedHour = Hour(datLoggedDate)
                    intLoggedMin = Minute(datLoggedDate)
                    intLoggedMinOfDay = 0
                    ' Taking 12 hours off and adding 720 minutes back gives the same total as hour
                    ' * 60, so intLoggedMinOfDay is always minutes since midnight; for example,
                    ' 15:05 gives 720 + 180 + 5 = 905.
                    If intLoggedHour > 12 Then
                        intLoggedHour = intLoggedHour - 12
                        intLoggedMinOfDay = 720
                    End If
                    intLoggedMinOfDay = intLoggedMinOfDay + (intLoggedHour * 60) + intLoggedMin

                    ' Logged inside the window: the minutes left today run to the end of the day;
                    ' for example, 1020 - 900 = 120 for a request logged at 15:00.
                    If intLoggedMinOfDay >= intStartMinOfDay And intLoggedMinOfDay <= intEndMinOfDay Then
                        intFirstDayMinEndOfDay = intEndMinOfDay - intLoggedMinOfDay
                    End If
                    ' Logged before the start: the whole working day is available and counting
                    ' starts at the start time. Logged after the end: nothing is left today, so
                    ' the count rolls on to the next working day.
                    If intLoggedMinOfDay < intStartMinOfDay Then
                        intFirstDayMinEndOfDay = intEndMinOfDay - intStartMinOfDay
                        intLoggedMinOfDay = intStartMinOfDay
                    End If

                End If

                intRemainingDueDateMin = intDueDateMin - intFirstDayMinEndOfDay
                ' The deadline falls on the logging day. For example, with 60 minutes logged at
                ' 10:00 (600): 600 + 60 = 660, which is 11:00.
                If intRemainingDueDateMin <= 0 Then

                    intDueDateMinOfLastDay = intLoggedMinOfDay + intDueDateMin
                    datDueDate = DateAdd(DateInterval.Minute, intDueDateMinOfLastDay, datLoggedDate.Date)

                End If

                ' For example, 600 minutes logged Monday at 15:00 on a 09:00 to 17:00 weekday
                ' queue leaves 600 - 120 = 480 minutes to carry into later days.
                If intRemainingDueDateMin > 0 Then

                    blnFinished = False
                    intNumDays = 0

                    ' Steps one calendar day at a time. intNumDays counts every day stepped,
                    ' including skipped weekend days, so the final date is correct. Working days
                    ' each use up a full day's minutes.
                    Do
                        intWorkingDay = intWorkingDay + 1
                        intNumDays = intNumDays + 1
                        ' Wraps from Saturday (7) back to Sunday (1).
                        If intWorkingDay = 8 Then
                            intWorkingDay = 1
                        End If
                        If intWorkingDay >= intWorkingDayStart And intWorkingDay <= intWorkingDayEnd Then
                            ' When a working day would use up all the remaining minutes, the
                            ' subtraction is undone, so intRemainingDueDateMin becomes the minutes
                            ' into that final day. In the example, 480 - 480 = 0 on Tuesday gives
                            ' 480 back, and the loop stops.
                            intRemainingDueDateMin = intRemainingDueDateMin - intNumHoursInDay
                            If intRemainingDueDateMin <= 0 Then
                                intRemainingDueDateMin = intRemainingDueDateMin + intNumHoursInDay
                                blnFinished = True
                            End If
                        End If
                    Loop Until blnFinished = True

                    ' The deadline time is the start of the day plus the minutes used on the last
                    ' day: 540 + 480 = 1020, which is 17:00, so the example is due Tuesday at
                    ' 17:00.
                    intDueDateMinOfLastDay = intStartMinOfDay + intRemainingDueDateMin
                    ' The days are added to the logging date at midnight, and the minutes are then
                    ' added onto that midnight.
                    datDueDate = DateAdd("d", intNumDays, datLoggedDate.Date)
                    datDueDate = DateAdd(DateInterval.Minute, intDueDateMinOfLastDay, datDueDate)

                End If
            End If
        End If

        Return datDueDate

    End Function

    ''' <summary>
    ''' Finds any stored policy with the same criteria (-2 meaning any) and records its ID and name;
    ''' both are 0 and empty when there is none. The query does not leave out the current PolicyID,
    ''' so a policy that is already stored can match its own row.
    ''' </summary>
    Public Sub CheckForPolicyConflict()

        Dim strSQL As String = String.Empty
        Dim objDR As SqlDataReader
        intConflictPolicyID = 0
        strConflictPolicyName = String.Empty

        ' TOP 1 with no ORDER BY reports one matching policy, and the query does not fix which one
        ' when several match.
        strSQL = "SELECT TOP 1 PolicyID, PolicyName FROM tbl_ChangeRequestPolicies WHERE 1=1"
        If ChangeRequestTypeID <> -2 Then
            strSQL = strSQL & " AND (ChangeRequestTypeID = " & ChangeRequestTypeID.ToString & ")"
        End If
        If QueueID <> -2 Then
            strSQL = strSQL & " AND (QueueID = " & QueueID.ToString & ")"
        End If
        If GroupID <> -2 Then
            strSQL = strSQL & " AND (GroupID = " & GroupID.ToString & ")"
        End If
        If PriorityID <> -2 Then
            strSQL = strSQL & " AND (PriorityID = " & PriorityID.ToString & ")"
        End If
        If Key1 <> -2 Then
            strSQL = strSQL & " AND (Key1 = " & Key1.ToString & ")"
        End If
        If Key2 <> -2 Then
            strSQL = strSQL & " AND (Key2 = " & Key2.ToString & ")"
        End If
        If Key3 <> -2 Then
            strSQL = strSQL & " AND (Key3 = " & Key3.ToString & ")"
        End If
        If ProductTypeID <> -2 Then
            strSQL = strSQL & " AND (ProductTypeID = " & ProductTypeID.ToString & ")"
        End If
        If ProductID <> -2 Then
            strSQL = strSQL & " AND (ProductID = " & ProductID.ToString & ")"
        End If
        If ServiceAreaID <> -2 Then
            strSQL = strSQL & " AND (ServiceAreaID = " & ServiceAreaID.ToString & ")"
        End If
        If SymptomCodeID <> -2 Then
            strSQL = strSQL & " AND (SymptomCodeID = " & SymptomCodeID.ToString & ")"
        End If

        Dim db As New SqlDatabase(strConnectionString)
        objDR = db.ExecuteReader(CommandType.Text, strSQL)

        If objDR.Read() Then
            If Not IsDBNull(objDR("PolicyID")) Then
                intConflictPolicyID = objDR("PolicyID")
            Else
                intConflictPolicyID = 0
            End If
            If Not IsDBNull(objDR("PolicyName")) Then
                strConflictPolicyName = objDR("PolicyName")
            Else
                strConflictPolicyName = String.Empty
            End If
        End If
        objDR.Close()
        objDR = Nothing

    End Sub

    ''' <summary>
    ''' Formats minutes since midnight as hh:mm:00. For example, 1000 gives "04:40:00 PM" when
    ''' intRegion is 0 or more, and "16:40:00" when it is negative.
    ''' </summary>
    Private Function MinsToTime(intNumMins As Integer, intRegion As Integer) As String

        Dim strTime As String = String.Empty
        Dim intHour As Integer = 0
        Dim intMin As Integer = 0
        Dim strTimeSuffix As String = String.Empty
        Dim strMinSuffix As String = String.Empty

        intHour = 0
        intMin = 0
        ' Int rounds down, so 1000 / 60 = 16.67 gives 16, and the remainder of 40 becomes the
        ' minutes.
        intHour = Int(intNumMins / 60)
        intMin = intNumMins - (intHour * 60)
        ' In 12-hour form, hour 12 stays 12 with " PM", and hour 0 stays 00 with " AM".
        If intRegion >= 0 Then
            If intHour >= 12 Then
                strTimeSuffix = " PM"
                If intHour > 12 Then
                    intHour = intHour - 12
                End If
            Else
                strTimeSuffix = " AM"
            End If
        End If
        strTime = intHour.ToString("00") & ":" & intMin.ToString("00") & ":00" & strTimeSuffix

        Return strTime

    End Function

    ''' <summary>
    ''' Parses one approver from a JSON object whose member names match the DataMember properties of
    ''' ChangeRequestPolicyApprover. Members missing from the JSON keep their default values.
    ''' </summary>
    Public Shared Function DeserializeToChangeRequestPolicyApprover(jsonString As String) As ChangeRequestPolicyApprover
        Dim objApprover As ChangeRequestPolicyApprover
        ' The string is encoded as UTF-16 bytes so the serializer can read it from a stream.
        ' Malformed JSON throws a SerializationException from ReadObject.
        Using stream As New MemoryStream(Encoding.Unicode.GetBytes(jsonString))
            Dim deserialize As New DataContractJsonSerializer(GetType(ChangeRequestPolicyApprover))
            objApprover = DirectCast(deserialize.ReadObject(stream), ChangeRequestPolicyApprover)
        End Using
        Return objApprover
    End Function

    ''' <summary>
    ''' Same as the single-object version, but for a JSON array. SetApprovers uses it to replace the
    ''' policy's whole approver list.
    ''' </summary>
    Public Shared Function DeserializeToListOfChangeRequestPolicyApprover(jsonString As String) As List(Of ChangeRequestPolicyApprover)
        Dim lstApprovers As List(Of ChangeRequestPolicyApprover)
        Using stream As New MemoryStream(Encoding.Unicode.GetBytes(jsonString))
            Dim deserialize As New DataContractJsonSerializer(GetType(List(Of ChangeRequestPolicyApprover)))
            lstApprovers = DirectCast(deserialize.ReadObject(stream), List(Of ChangeRequestPolicyApprover))
        End Using
        Return lstApprovers
    End Function

    ''' <summary>
    ''' Serializes any data-contract object to JSON using the object's runtime type, so passing
    ''' Nothing fails at GetType.
    ''' </summary>
    Public Shared Function SerializeToJsonString(objectToSerialize As Object) As String
        Using stream As New MemoryStream()
            Dim serialize As New DataContractJsonSerializer(objectToSerialize.GetType())
            serialize.WriteObject(stream, objectToSerialize)
            ' The stream is rewound after writing; otherwise ReadToEnd would start at the end and
            ' return an empty string.
            stream.Position = 0
            Using sr As New StreamReader(stream)
                Return sr.ReadToEnd()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The approver shape used both for the JSON exchange and for database rows. Only members
    ''' marked DataMember are serialized, and the JSON names are the property names.
    ''' </summary>
    <DataContract()>
    Public Class ChangeRequestPolicyApprover

        Private m_ContactID As String
        <DataMember()>
        Public Property ContactID() As String
            Get
                Return m_ContactID
            End Get
            Set(ByVal value As String)
                m_ContactID = value
            End Set
        End Property

        Private m_FirstName As String
        <DataMember()>
        Public Property FirstName() As String
            Get
                Return m_FirstName
            End Get
            Set(ByVal value As String)
                m_FirstName = value
            End Set
        End Property

        Private m_LastName As String
        <DataMember()>
        Public Property LastName() As String
            Get
                Return m_LastName
            End Get
            Set(ByVal value As String)
                m_LastName = value
            End Set
        End Property

        Private m_Email As String
        <DataMember()>
        Public Property Email() As String
            Get
                Return m_Email
            End Get
            Set(ByVal value As String)
                m_Email = value
            End Set
        End Property

        Private m_IsMandatory As Boolean
        <DataMember()>
        Public Property IsMandatory() As Boolean
            Get
                Return m_IsMandatory
            End Get
            Set(ByVal value As Boolean)
                m_IsMandatory = value
            End Set
        End Property

        ''' <summary>
        ''' Stored in and loaded from the SeqNum column. Get orders approvers by it, and
        ''' SetChangeRequestPolicy copies it to the change-request approver's SeqNum.
        ''' </summary>
        Private m_ProcessingOrder As Integer
        <DataMember()>
        Public Property ProcessingOrder() As Integer
            Get
                Return m_ProcessingOrder
            End Get
            Set(ByVal value As Integer)
                m_ProcessingOrder = value
            End Set
        End Property

    End Class

End Class
