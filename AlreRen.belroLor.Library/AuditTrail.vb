Imports System.Data.SqlClient

''' <summary>
''' The audit trail behind calls (tbl_CallAudit), problems (tbl_ProblemAudit), change requests
''' (tbl_ChangeRequestAudit) and tasks (tbl_ActionAudit). Each row is one event (ActionID) on a
''' record; rows with SendMail = 1 are mailed by obnoTia, which then clears the flag. Attachments of
''' a row sit in the matching ...Attach table under its ActionCount.
''' </summary>
Friend Module AuditTrail

    Private ReadOnly objActionCountLock As New Object

    ''' <summary>
    ''' Appends an audit row and returns its ActionCount (0 when nothing was written). The record is
    ''' named by colRecord (column, value); only the columns the table has are written.
    ''' </summary>
    Friend Function WriteEntry(ByVal strConnect As String, ByVal strTable As String, ByVal colRecord As Dictionary(Of String, Object),
                               ByVal intLinkID As Integer, ByVal intSiteID As Integer, ByVal intActionID As Integer, ByVal intUserID As Integer,
                               ByVal strDescription As String, ByVal strMailFrom As String, ByVal strMailTo As String, ByVal strMailCc As String,
                               ByVal strMailBcc As String, ByVal strSubject As String, ByVal strNotes As String, ByVal strHeaders As String,
                               ByVal intTimeWorked As Integer, ByVal intResUserID As Integer, ByVal intSendMail As Integer, ByVal intIsUnread As Integer,
                               ByVal strGeoLocation As String) As Integer
        Dim colTableColumns As Dictionary(Of String, Type) = RecordStore.GetTableColumns(strConnect, strTable)
        Dim colValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        For Each oPair As KeyValuePair(Of String, Object) In colRecord
            colValues(oPair.Key) = oPair.Value
        Next
        colValues("LinkID") = intLinkID
        colValues("SiteID") = intSiteID
        colValues("ActionID") = intActionID
        colValues("UserID") = intUserID
        colValues("ActionDate") = Now
        colValues("PerformedOn") = Now
        colValues("Description") = strDescription
        colValues("MailFrom") = strMailFrom
        colValues("MailTo") = strMailTo
        colValues("MailCc") = strMailCc
        colValues("MailBcc") = strMailBcc
        colValues("Subject") = strSubject
        colValues("Notes") = strNotes
        colValues("Headers") = strHeaders
        colValues("TimeWorked") = intTimeWorked
        colValues("ResUserID") = intResUserID
        colValues("SendMail") = intSendMail <> 0
        colValues("IsUnread") = intIsUnread <> 0
        colValues("Flag") = 0
        colValues("GeoLocation") = strGeoLocation
        ' The replication mask of this site, as the rest of the suite writes it.
        colValues("SysReplication") = CInt(2 ^ Math.Min(Math.Max(intSiteID, 0), 30))

        Dim strColumns As String = ""
        Dim strValues As String = ""
        Dim colParameters As New List(Of SqlParameter)
        For Each oPair As KeyValuePair(Of String, Object) In colValues
            If colTableColumns.ContainsKey(oPair.Key) Then
                strColumns &= IIf(strColumns <> "", ", ", "") & oPair.Key
                strValues &= IIf(strValues <> "", ", ", "") & "@p" & colParameters.Count.ToString
                colParameters.Add(New SqlParameter("@p" & colParameters.Count.ToString, RecordStore.ToDB(oPair.Value, colTableColumns(oPair.Key))))
            End If
        Next

        ' ActionCount is the next number of the table (as SystemTools.Get_NewActionCount hands out).
        SyncLock objActionCountLock
            Dim objMax As Object = RecordStore.Scalar(strConnect, "SELECT MAX(ActionCount) FROM " & strTable)
            Dim intActionCount As Integer = 1
            If objMax IsNot Nothing Then intActionCount = CInt(objMax) + 1
            colParameters.Add(New SqlParameter("@ActionCount", intActionCount))
            If RecordStore.Execute(strConnect, "INSERT INTO " & strTable & " (ActionCount, " & strColumns & ") VALUES (@ActionCount, " & strValues & ")", colParameters.ToArray) > 0 Then
                Return intActionCount
            End If
            Return 0
        End SyncLock
    End Function

    ''' <summary>
    ''' Sets SendMail on an audit row again so that obnoTia mails it (again).
    ''' </summary>
    Friend Sub MarkForResend(ByVal strConnect As String, ByVal strTable As String, ByVal intActionCount As Integer, ByVal intSiteID As Integer)
        RecordStore.Execute(strConnect, "UPDATE " & strTable & " SET SendMail = 1, SysReplication = @SysReplication WHERE ActionCount = @ActionCount",
                            New SqlParameter("@SysReplication", CInt(2 ^ Math.Min(Math.Max(intSiteID, 0), 30))), New SqlParameter("@ActionCount", intActionCount))
    End Sub

    ''' <summary>
    ''' Marks an audit row as read.
    ''' </summary>
    Friend Sub MarkAsRead(ByVal strConnect As String, ByVal strTable As String, ByVal intActionCount As Integer, ByVal intSiteID As Integer)
        RecordStore.Execute(strConnect, "UPDATE " & strTable & " SET IsUnread = 0, SysReplication = @SysReplication WHERE ActionCount = @ActionCount",
                            New SqlParameter("@SysReplication", CInt(2 ^ Math.Min(Math.Max(intSiteID, 0), 30))), New SqlParameter("@ActionCount", intActionCount))
    End Sub

    ''' <summary>
    ''' Moves the attachments uploaded under a form's GUID onto an audit row. A record ID other than -1
    ''' also sets the record they belong to.
    ''' </summary>
    Friend Sub CommitAttachments(ByVal strConnect As String, ByVal strAttachTable As String, ByVal strRecordColumn As String, ByVal strGUID As String, ByVal intActionCount As Integer, ByVal intRecordID As Integer)
        If intRecordID = -1 Then
            RecordStore.Execute(strConnect, "UPDATE " & strAttachTable & " SET ActionCount = @ActionCount WHERE UpdateGUID = @GUID",
                                New SqlParameter("@ActionCount", intActionCount), New SqlParameter("@GUID", strGUID))
        Else
            RecordStore.Execute(strConnect, "UPDATE " & strAttachTable & " SET ActionCount = @ActionCount, " & strRecordColumn & " = @RecordID WHERE UpdateGUID = @GUID",
                                New SqlParameter("@ActionCount", intActionCount), New SqlParameter("@RecordID", intRecordID), New SqlParameter("@GUID", strGUID))
        End If
    End Sub

    ''' <summary>
    ''' Loads one audit row (by ActionCount) into an action record. Notes is its Message.
    ''' </summary>
    Friend Function LoadEntry(ByVal oRecord As Object, ByVal strConnect As String, ByVal strTable As String, ByVal intActionCount As Integer) As Boolean
        Return RecordStore.LoadRecord(oRecord, strConnect, strTable, "ActionCount", intActionCount, "Notes=Message")
    End Function

    ''' <summary>
    ''' Loads the latest correspondence of a record: with intType 1 the latest row that was mailed or
    ''' received (it has a sender or recipient), otherwise the latest row with a subject.
    ''' </summary>
    Friend Function LoadLastCorrespondence(ByVal oRecord As Object, ByVal strConnect As String, ByVal strTable As String, ByVal strRecordColumn As String, ByVal intRecordID As Integer, ByVal intType As Integer) As Boolean
        Dim strWhere As String
        If intType = 1 Then
            strWhere = "((MailFrom IS NOT NULL AND MailFrom <> '') OR (MailTo IS NOT NULL AND MailTo <> ''))"
        Else
            strWhere = "(Subject IS NOT NULL AND Subject <> '')"
        End If
        Dim oTable As DataTable = RecordStore.GetTable(strConnect, "SELECT TOP 1 * FROM " & strTable & " WHERE " & strRecordColumn & " = @RecordID AND " & strWhere & " ORDER BY ActionCount DESC",
                                                       New SqlParameter("@RecordID", intRecordID))
        If oTable.Rows.Count = 0 Then Return False
        RecordStore.FillFromRow(oRecord, oTable.Rows(0), "Notes=Message")
        Return True
    End Function

    ''' <summary>
    ''' The changes between two copies of a record, one line per property that differs
    ''' ("Name changed from A to B"), over the public properties both share. ConnectionString and the
    ''' names in arrSkip are left out.
    ''' </summary>
    Friend Function DescribeChanges(ByVal oOld As Object, ByVal oNew As Object, ByVal ParamArray arrSkip() As String) As String
        Dim strChanges As String = String.Empty
        If oOld Is Nothing OrElse oNew Is Nothing Then Return strChanges
        For Each oProperty As System.Reflection.PropertyInfo In oNew.GetType().GetProperties()
            If oProperty.GetIndexParameters().Length > 0 OrElse Not oProperty.CanRead Then Continue For
            If oProperty.Name = "ConnectionString" OrElse Array.IndexOf(arrSkip, oProperty.Name) >= 0 Then Continue For
            Dim oType As Type = oProperty.PropertyType
            If Not (oType.IsPrimitive OrElse oType Is GetType(String) OrElse oType Is GetType(Date) OrElse oType Is GetType(Decimal)) Then Continue For
            Dim objOld As Object = oProperty.GetValue(oOld, Nothing)
            Dim objNew As Object = oProperty.GetValue(oNew, Nothing)
            Dim strOld As String = IIf(objOld Is Nothing, "", Convert.ToString(objOld))
            Dim strNew As String = IIf(objNew Is Nothing, "", Convert.ToString(objNew))
            If strOld <> strNew Then
                strChanges &= oProperty.Name & " changed from " & strOld & " to " & strNew & vbCrLf
            End If
        Next
        Return strChanges
    End Function

End Module
