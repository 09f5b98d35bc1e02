' Three classes share these tables, and each method builds its own SqlDatabase.
' versaSheetTemplateDetails reads a template's name, versaSheetDetails adds, names and removes
' copies on records and call templates, and ixvadorSheetXMLHelperMethods reads and writes the
' sheet XML through one shared connection string. Record types 10 and up go to tbl_VCRMSheets and
' lower ones to tbl_RecordSheets, while a non-zero call template ID takes precedence in Add_Sheet
' and Remove_Sheet. OWCSaveSheetXML only updates, so a copy must first be made by Add_Sheet or
' Add_CRMSheet.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

' Worksheets (versaSheet): templates in tbl_versaSheetTemplates; a copy of a template on a call, task,
' problem or change request in tbl_RecordSheets (SheetID = the template, InstanceID = the copy), on a
' CRM organisation (record type 10), contact (11) or other CRM record (12) in tbl_VCRMSheets; templates
' attached to a call template in tbl_RecordTemplatesSheets. The spreadsheet itself is kept as the
' XML the browser's sheet control reads and writes, in each table's SheetXML column.

''' <summary>A worksheet template.</summary>
Public Class versaSheetTemplateDetails

    Public Property ConnectionString As String
    Public Property SheetTemplateID As Integer
    Public Property SheetTemplateName As String = ""

    ''' <summary>
    ''' Only the name is loaded; the template's XML is read through OWCGetSheetTemplateXML instead.
    ''' </summary>
    Public Function GetSheetTemplateDetails() As Boolean
        Dim oDB As New SqlDatabase(ConnectionString)
        Dim oCmd As DbCommand = oDB.GetSqlStringCommand("SELECT SheetTemplateName FROM tbl_versaSheetTemplates WHERE SheetTemplateID = @SheetTemplateID")
        oDB.AddInParameter(oCmd, "@SheetTemplateID", DbType.Int32, SheetTemplateID)
        Using dr As IDataReader = oDB.ExecuteReader(oCmd)
            ' No matching template returns False with SheetTemplateName unchanged.
            If Not dr.Read Then Return False
            SheetTemplateName = If(IsDBNull(dr("SheetTemplateName")), "", CStr(dr("SheetTemplateName")))
        End Using
        Return True
    End Function

End Class

''' <summary>The worksheets of a record.</summary>
Public Class versaSheetDetails

    Public Property ConnectionString As String
    Public Property SheetName As String = ""

    ''' <summary>Loads the name of copy InstanceID of sheet SheetID on the record; False when there is none.</summary>
    Public Function GetSheetDetails(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intSheetID As Integer, ByVal intInstanceID As Integer) As Boolean
        Dim oDB As New SqlDatabase(ConnectionString)
        Dim oCmd As DbCommand
        ' Record types 10 and up are CRM records; their rows are matched without RecordID, as
        ' tbl_VCRMSheets numbers each row by its own SheetID.
        If intRecordTypeID >= 10 Then
            oCmd = oDB.GetSqlStringCommand("SELECT SheetName FROM tbl_VCRMSheets WHERE RecordTypeID = @RecordTypeID AND SheetID = @SheetID AND InstanceID = @InstanceID")
        Else
            ' For calls, tasks, problems and change requests, the record, its type, the template
            ' and the copy number together select the copy.
            oCmd = oDB.GetSqlStringCommand("SELECT SheetName FROM tbl_RecordSheets WHERE RecordID = @RecordID AND RecordTypeID = @RecordTypeID AND SheetID = @SheetID AND InstanceID = @InstanceID")
            oDB.AddInParameter(oCmd, "@RecordID", DbType.Int32, intRecordID)
        End If
        ' These three parameters are used by both queries, so they are added after the branch.
        oDB.AddInParameter(oCmd, "@RecordTypeID", DbType.Int32, intRecordTypeID)
        oDB.AddInParameter(oCmd, "@SheetID", DbType.Int32, intSheetID)
        oDB.AddInParameter(oCmd, "@InstanceID", DbType.Int32, intInstanceID)
        Using dr As IDataReader = oDB.ExecuteReader(oCmd)
            ' A missing copy returns False and leaves SheetName as it was.
            If Not dr.Read Then Return False
            SheetName = If(IsDBNull(dr("SheetName")), "", CStr(dr("SheetName")))
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Puts a copy of sheet template intSheetID on a record (intTemplateID 0) or on call template
    ''' intTemplateID; the copy takes the next instance number and the template's name and content.
    ''' </summary>
    Public Sub Add_Sheet(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intSheetID As Integer, ByVal intTemplateID As Integer, ByVal intUserID As Integer, ByVal intRegionID As Integer)
        Dim oDB As New SqlDatabase(ConnectionString)
        Dim oCmd As DbCommand
        ' A non-zero intTemplateID sends the sheet to the call template whatever the record type,
        ' and intRecordID is not used in that branch.
        If intTemplateID <> 0 Then
            ' Instance numbers count per call template and record type: with copies 1 and 2
            ' already on template 5, the next becomes 3, and the first is 1 because ISNULL turns
            ' the empty MAX into 0. Only the link is stored here, without a name or XML.
            oCmd = oDB.GetSqlStringCommand( _
                "INSERT INTO tbl_RecordTemplatesSheets (TemplateID, RecordTypeID, SheetTemplateID, InstanceID) " & _
                "SELECT @TemplateID, @RecordTypeID, @SheetID, ISNULL(MAX(InstanceID), 0) + 1 FROM tbl_RecordTemplatesSheets WHERE TemplateID = @TemplateID AND RecordTypeID = @RecordTypeID")
            oDB.AddInParameter(oCmd, "@TemplateID", DbType.Int32, intTemplateID)
        Else
            ' INSERT … SELECT copies the template's name and XML in one statement; if no template
            ' has that ID, the SELECT yields no row and nothing is inserted, without an error. The
            ' number counts per record, record type and template, so copies of two different
            ' templates on one record both start at 1.
            oCmd = oDB.GetSqlStringCommand( _
                "INSERT INTO tbl_RecordSheets (RecordID, RecordTypeID, SheetID, InstanceID, SheetName, SheetXML, DateEntered, LastUpdated) " & _
                "SELECT @RecordID, @RecordTypeID, @SheetID, " & _
                "(SELECT ISNULL(MAX(InstanceID), 0) + 1 FROM tbl_RecordSheets WHERE RecordID = @RecordID AND RecordTypeID = @RecordTypeID AND SheetID = @SheetID), " & _
                "t.SheetTemplateName, t.SheetXML, GETDATE(), GETDATE() FROM tbl_versaSheetTemplates t WHERE t.SheetTemplateID = @SheetID")
            oDB.AddInParameter(oCmd, "@RecordID", DbType.Int32, intRecordID)
        End If
        oDB.AddInParameter(oCmd, "@RecordTypeID", DbType.Int32, intRecordTypeID)
        oDB.AddInParameter(oCmd, "@SheetID", DbType.Int32, intSheetID)
        oDB.ExecuteNonQuery(oCmd)
    End Sub

    ''' <summary>
    ''' Puts a copy of sheet template intSheetID on a CRM organisation, contact or record. tbl_VCRMSheets
    ''' numbers its rows itself (SheetID), so each copy is instance 1 of its own row.
    ''' </summary>
    Public Sub Add_CRMSheet(ByVal intRecordID As Integer, ByVal strOrganizationID As String, ByVal strContactID As String, ByVal intRecordTypeID As Integer, ByVal intSheetID As Integer, ByVal intTemplateID As Integer, ByVal intUserID As Integer, ByVal intRegionID As Integer)
        Dim oDB As New SqlDatabase(ConnectionString)
        ' Name and XML come from the template in the same statement, as in Add_Sheet, so a missing
        ' template inserts nothing.
        Dim oCmd As DbCommand = oDB.GetSqlStringCommand( _
            "INSERT INTO tbl_VCRMSheets (RecordID, RecordTypeID, OrganizationID, ContactID, InstanceID, SheetName, SheetXML, DateEntered, LastUpdated) " & _
            "SELECT @RecordID, @RecordTypeID, @OrganizationID, @ContactID, 1, t.SheetTemplateName, t.SheetXML, GETDATE(), GETDATE() " & _
            "FROM tbl_versaSheetTemplates t WHERE t.SheetTemplateID = @SheetID")
        oDB.AddInParameter(oCmd, "@RecordID", DbType.Int32, intRecordID)
        oDB.AddInParameter(oCmd, "@RecordTypeID", DbType.Int32, intRecordTypeID)
        ' the CRM lists find organisations and contacts by their braced GUID
        oDB.AddInParameter(oCmd, "@OrganizationID", DbType.String, If(intRecordTypeID = 10, "{" & strOrganizationID & "}", CObj(DBNull.Value)))
        oDB.AddInParameter(oCmd, "@ContactID", DbType.String, If(intRecordTypeID = 11, "{" & strContactID & "}", CObj(DBNull.Value)))
        oDB.AddInParameter(oCmd, "@SheetID", DbType.Int32, intSheetID)
        oDB.ExecuteNonQuery(oCmd)
    End Sub

    ''' <summary>Takes copy intInstanceID of sheet intSheetID off the record (or off call template intTemplateID).</summary>
    Public Sub Remove_Sheet(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal intInstanceID As Integer, ByVal intSheetID As Integer, ByVal intTemplateID As Integer)
        Dim oDB As New SqlDatabase(ConnectionString)
        Dim oCmd As DbCommand
        ' Checked first, so a non-zero call template ID wins over the record type test below.
        If intTemplateID <> 0 Then
            oCmd = oDB.GetSqlStringCommand("DELETE FROM tbl_RecordTemplatesSheets WHERE TemplateID = @TemplateID AND RecordTypeID = @RecordTypeID AND SheetTemplateID = @SheetID AND InstanceID = @InstanceID")
            oDB.AddInParameter(oCmd, "@TemplateID", DbType.Int32, intTemplateID)
        ElseIf intRecordTypeID >= 10 Then
            ' As in GetSheetDetails, CRM copies are matched without RecordID.
            oCmd = oDB.GetSqlStringCommand("DELETE FROM tbl_VCRMSheets WHERE RecordTypeID = @RecordTypeID AND SheetID = @SheetID AND InstanceID = @InstanceID")
        Else
            oCmd = oDB.GetSqlStringCommand("DELETE FROM tbl_RecordSheets WHERE RecordID = @RecordID AND RecordTypeID = @RecordTypeID AND SheetID = @SheetID AND InstanceID = @InstanceID")
            oDB.AddInParameter(oCmd, "@RecordID", DbType.Int32, intRecordID)
        End If
        oDB.AddInParameter(oCmd, "@RecordTypeID", DbType.Int32, intRecordTypeID)
        oDB.AddInParameter(oCmd, "@SheetID", DbType.Int32, intSheetID)
        oDB.AddInParameter(oCmd, "@InstanceID", DbType.Int32, intInstanceID)
        ' Deleting a copy that does not exist affects no rows and raises no error.
        oDB.ExecuteNonQuery(oCmd)
    End Sub

End Class

''' <summary>
''' The sheet web service's storage: the XML of a record's sheet copy or of a template, read and saved.
''' The Save functions answer with the instance (or template) number the sheet was saved under.
''' </summary>
Public Class ixvadorSheetXMLHelperMethods

    ''' <summary>
    ''' Shared, so one value serves every caller in the process; it must be set before any of these
    ''' functions run.
    ''' </summary>
    Public Shared Property ConnectionString As String

    Public Shared Function OWCGetSheetXML(ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal strOrganizationID As String, ByVal strContactID As String, ByVal intSheetID As Integer, ByVal intInstanceID As Integer) As String
        Dim oDB As New SqlDatabase(ConnectionString)
        Dim oCmd As DbCommand
        ' Same table choice as GetSheetDetails.
        If intRecordTypeID >= 10 Then
            oCmd = oDB.GetSqlStringCommand("SELECT SheetXML FROM tbl_VCRMSheets WHERE RecordTypeID = @RecordTypeID AND SheetID = @SheetID AND InstanceID = @InstanceID")
        Else
            oCmd = oDB.GetSqlStringCommand("SELECT SheetXML FROM tbl_RecordSheets WHERE RecordID = @RecordID AND RecordTypeID = @RecordTypeID AND SheetID = @SheetID AND InstanceID = @InstanceID")
            oDB.AddInParameter(oCmd, "@RecordID", DbType.Int32, intRecordID)
        End If
        oDB.AddInParameter(oCmd, "@RecordTypeID", DbType.Int32, intRecordTypeID)
        oDB.AddInParameter(oCmd, "@SheetID", DbType.Int32, intSheetID)
        oDB.AddInParameter(oCmd, "@InstanceID", DbType.Int32, intInstanceID)
        ' Returns "" when the copy is missing or its XML is NULL, so an empty string cannot tell
        ' the two apart.
        Return ReadText(oDB, oCmd)
    End Function

    Public Shared Function OWCSaveSheetXML(ByVal intUserID As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal strOrganizationID As String, ByVal strContactID As String, ByVal intSheetID As Integer, ByVal intInstanceID As Integer, ByVal strSheetName As String, ByVal strXMLData As String) As String
        Dim oDB As New SqlDatabase(ConnectionString)
        Dim oCmd As DbCommand
        If intRecordTypeID >= 10 Then
            ' Only an UPDATE: saving never creates a copy.
            oCmd = oDB.GetSqlStringCommand("UPDATE tbl_VCRMSheets SET SheetName = @SheetName, SheetXML = @SheetXML, LastUpdated = GETDATE() WHERE RecordTypeID = @RecordTypeID AND SheetID = @SheetID AND InstanceID = @InstanceID")
        Else
            oCmd = oDB.GetSqlStringCommand("UPDATE tbl_RecordSheets SET SheetName = @SheetName, SheetXML = @SheetXML, LastUpdated = GETDATE() WHERE RecordID = @RecordID AND RecordTypeID = @RecordTypeID AND SheetID = @SheetID AND InstanceID = @InstanceID")
            oDB.AddInParameter(oCmd, "@RecordID", DbType.Int32, intRecordID)
        End If
        ' Nothing arguments are stored as empty strings, not NULL.
        oDB.AddInParameter(oCmd, "@SheetName", DbType.String, If(strSheetName, ""))
        oDB.AddInParameter(oCmd, "@SheetXML", DbType.String, If(strXMLData, ""))
        oDB.AddInParameter(oCmd, "@RecordTypeID", DbType.Int32, intRecordTypeID)
        oDB.AddInParameter(oCmd, "@SheetID", DbType.Int32, intSheetID)
        oDB.AddInParameter(oCmd, "@InstanceID", DbType.Int32, intInstanceID)
        ' ExecuteNonQuery gives the number of rows changed; 0 means no such copy and is answered
        ' with the text "0".
        If oDB.ExecuteNonQuery(oCmd) = 0 Then Return "0"
        ' Otherwise the caller's own instance number comes back unchanged, e.g. saving instance 3
        ' answers "3".
        Return intInstanceID.ToString
    End Function

    Public Shared Function OWCGetSheetTemplateXML(ByVal intSheetTemplateID As Integer) As String
        Dim oDB As New SqlDatabase(ConnectionString)
        Dim oCmd As DbCommand = oDB.GetSqlStringCommand("SELECT SheetXML FROM tbl_versaSheetTemplates WHERE SheetTemplateID = @SheetTemplateID")
        oDB.AddInParameter(oCmd, "@SheetTemplateID", DbType.Int32, intSheetTemplateID)
        ' Gives the same empty string as OWCGetSheetXML when the template is missing or its XML is
        ' NULL.
        Return ReadText(oDB, oCmd)
    End Function

    ''' <summary>Saves template intSheetTemplateID, or a new template when it is 0; answers with its number.</summary>
    Public Shared Function OWCSaveSheetTemplateXML(ByVal intSheetTemplateID As Integer, ByVal intUserID As Integer, ByVal strSheetTemplateName As String, ByVal strXMLData As String) As String
        Dim oDB As New SqlDatabase(ConnectionString)
        Dim oCmd As DbCommand
        ' 0 means a new template; its number is then taken from SCOPE_IDENTITY().
        If intSheetTemplateID = 0 Then
            oCmd = oDB.GetSqlStringCommand("INSERT INTO tbl_versaSheetTemplates (SheetTemplateName, SheetXML, LastUpdated) VALUES (@SheetTemplateName, @SheetXML, GETDATE()); SELECT SCOPE_IDENTITY()")
        Else
            oCmd = oDB.GetSqlStringCommand("UPDATE tbl_versaSheetTemplates SET SheetTemplateName = @SheetTemplateName, SheetXML = @SheetXML, LastUpdated = GETDATE() WHERE SheetTemplateID = @SheetTemplateID; SELECT @SheetTemplateID")
            oDB.AddInParameter(oCmd, "@SheetTemplateID", DbType.Int32, intSheetTemplateID)
        End If
        oDB.AddInParameter(oCmd, "@SheetTemplateName", DbType.String, If(strSheetTemplateName, ""))
        oDB.AddInParameter(oCmd, "@SheetXML", DbType.String, If(strXMLData, ""))
        ' Both statements end in a SELECT, so the ID arrives as text in the first column.
        Dim strID As String = ReadText(oDB, oCmd)
        ' SCOPE_IDENTITY() is a decimal, so the text goes through CDec before CInt; e.g. "17"
        ' becomes 17 and is answered as "17". Empty text, from a NULL, fails IsNumeric and gives
        ' "0".
        If IsNumeric(strID) Then Return CInt(CDec(strID)).ToString
        Return "0"
    End Function

    ''' <summary>
    ''' Reads the first column of the first row as text, or "" for no row or a NULL; the Using block
    ''' disposes the reader before the function returns.
    ''' </summary>
    Private Shared Function ReadText(ByVal oDB As SqlDatabase, ByVal oCmd As DbCommand) As String
        Using dr As IDataReader = oDB.ExecuteReader(oCmd)
            If dr.Read AndAlso Not IsDBNull(dr(0)) Then Return CStr(dr(0))
        End Using
        Return ""
    End Function

End Class
