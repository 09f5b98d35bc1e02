Imports System.Data.SqlClient
Imports System.Xml

''' <summary>
''' The custom free-text data of one record (RecordID with RecordTypeID: 1 call, 4 problem, 8 change
''' request) in tbl_CustomFreeText. CustomData is the XML text the form sets; CustomDataXml is that
''' data as an XML document after a load or a save (Nothing when there is none or it is not XML).
''' </summary>
Public Class CustomFreeTextDetails

    Private Const TableName As String = "tbl_CustomFreeText"

    ' The audit event written when a record's custom data changes.
    Private Const AuditCustomDataChanged As Integer = 23

    Public Property ConnectionString As String = String.Empty
    Public Property CustomData As String = String.Empty
    Public Property CustomDataXml As XmlDocument
    Public Property RecordID As Integer
    Public Property RecordTypeID As Integer
    Public Property SiteID As Integer

    ''' <summary>Loads the data of RecordID / RecordTypeID. False when the record has none.</summary>
    Public Function GetCustomFreeTextDetails() As Boolean
        Dim oTable As DataTable = RecordStore.GetTable(ConnectionString, "SELECT * FROM " & TableName & " WHERE RecordID = @RecordID AND RecordTypeID = @RecordTypeID",
                                                       New SqlParameter("@RecordID", RecordID), New SqlParameter("@RecordTypeID", RecordTypeID))
        If oTable.Rows.Count = 0 Then Return False
        CustomData = RecordStore.FromDB(oTable.Rows(0)("CustomData"), GetType(String))
        SiteID = RecordStore.FromDB(oTable.Rows(0)("SiteID"), GetType(Integer))
        CustomDataXml = ParseXml(CustomData)
        Return True
    End Function

    ''' <summary>Writes CustomData as the data of RecordID / RecordTypeID.</summary>
    Public Sub SetCustomFreeTextDetails()
        CustomDataXml = ParseXml(CustomData)
        If RecordStore.Execute(ConnectionString, "UPDATE " & TableName & " SET CustomData = @CustomData, CustomDataXml = @CustomData, SiteID = @SiteID WHERE RecordID = @RecordID AND RecordTypeID = @RecordTypeID",
                               New SqlParameter("@CustomData", CustomData), New SqlParameter("@SiteID", SiteID), New SqlParameter("@RecordID", RecordID), New SqlParameter("@RecordTypeID", RecordTypeID)) = 0 Then
            RecordStore.Execute(ConnectionString, "INSERT INTO " & TableName & " (RecordID, RecordTypeID, CustomData, CustomDataXml, SiteID) VALUES (@RecordID, @RecordTypeID, @CustomData, @CustomData, @SiteID)",
                                New SqlParameter("@RecordID", RecordID), New SqlParameter("@RecordTypeID", RecordTypeID), New SqlParameter("@CustomData", CustomData), New SqlParameter("@SiteID", SiteID))
        End If
    End Sub

    Private Shared Function ParseXml(ByVal strData As String) As XmlDocument
        If strData = "" Then Return Nothing
        Dim xmlData As New XmlDocument
        xmlData.XmlResolver = Nothing
        Try
            xmlData.LoadXml(strData)
        Catch ex As XmlException
            Return Nothing
        End Try
        Return xmlData
    End Function

    ''' <summary>
    ''' Writes an entry to the record's audit trail when its custom data changed from xmlOld to
    ''' xmlNew.
    ''' </summary>
    Public Sub GenerateAuditLogs(ByVal intUserID As Integer, ByVal strRecordTitle As String, ByVal xmlOld As XmlDocument, ByVal xmlNew As XmlDocument, ByVal oGlobalSettings As GlobalSettings, ByVal strGeoLocation As String)
        Dim strOldXml As String = If(xmlOld Is Nothing, "", xmlOld.OuterXml)
        Dim strNewXml As String = If(xmlNew Is Nothing, "", xmlNew.OuterXml)
        If strOldXml = strNewXml Then Return
        Dim strNote As String = "Custom fields of " & strRecordTitle & " changed"
        Select Case RecordTypeID
            Case ActionTypes.Calls
                Dim oAudit As New ActionDetails With {.ConnectionString = ConnectionString}
                oAudit.Update_AuditLog(RecordID, 0, SiteID, AuditCustomDataChanged, intUserID, strNote, "", "", "", "", "", strNewXml, "", 0, 0, 0, 0, strGeoLocation)
            Case ActionTypes.Problems
                Dim oAudit As New ProblemActionDetails With {.ConnectionString = ConnectionString}
                oAudit.Update_AuditLog(RecordID, 0, SiteID, AuditCustomDataChanged, intUserID, strNote, "", "", "", "", "", strNewXml, "", 0, 0, 0, 0, strGeoLocation)
            Case ActionTypes.ChangeRequests
                Dim oAudit As New ChangeRequestActionDetails With {.ConnectionString = ConnectionString}
                oAudit.Update_AuditLog(RecordID, 0, SiteID, AuditCustomDataChanged, intUserID, strNote, "", "", "", "", "", strNewXml, "", 0, 0, 0, 0, strGeoLocation)
        End Select
    End Sub

End Class
