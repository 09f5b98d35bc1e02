''' <summary>
''' A correspondence template, a row of tbl_VCRMCorrespondenceTemplates keyed by TemplateID.
''' SetTemplateDetails adds it with the next TemplateID when TemplateID is 0 or not stored yet.
''' </summary>
Public Class CorrespondenceTemplateDetails

    Public Property ConnectionString As String = ""
    Public Property TemplateID As Integer
    Public Property TemplateName As String = ""
    Public Property CorrespondenceCategoryID As Integer
    Public Property CorrespondenceTypeID As Integer
    Public Property Subject As String = ""
    Public Property Message As String = ""
    Public Property MailTo As String = ""
    Public Property MailCc As String = ""
    Public Property MailBcc As String = ""
    Public Property CreatedBy As Integer
    Public Property LastUpdatedBy As Integer

    ''' <summary>
    ''' Reads the template by TemplateID and returns False, with the properties unchanged, when no
    ''' row matches.
    ''' </summary>
    Public Function GetTemplateDetails() As Boolean
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT * FROM tbl_VCRMCorrespondenceTemplates WHERE TemplateID = @TemplateID", "@TemplateID", TemplateID)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If Not dr.Read() Then Return False
                    TemplateName = CRMStr(dr("TemplateName"))
                    CorrespondenceCategoryID = CRMInt(dr("CorrespondenceCategoryID"))
                    CorrespondenceTypeID = CRMInt(dr("CorrespondenceTypeID"))
                    Subject = CRMStr(dr("Subject"))
                    Message = CRMStr(dr("Message"))
                    MailTo = CRMStr(dr("MailTo"))
                    MailCc = CRMStr(dr("MailCc"))
                    MailBcc = CRMStr(dr("MailBcc"))
                    CreatedBy = CRMInt(dr("CreatedBy"))
                    LastUpdatedBy = CRMInt(dr("LastUpdatedBy"))
                End Using
            End Using
        End Using
        Return True
    End Function

    Public Sub SetTemplateDetails()
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            ' @TemplateID must stay the last pair in this array, because the insert branch
            ' overwrites the value at index Length - 1 with the new number.
            Dim arrValues() As Object = {"@TemplateName", TemplateName, "@CorrespondenceCategoryID", CorrespondenceCategoryID,
                "@CorrespondenceTypeID", CorrespondenceTypeID, "@Subject", Subject, "@Message", Message, "@MailTo", MailTo, "@MailCc", MailCc,
                "@MailBcc", MailBcc, "@CreatedBy", CreatedBy, "@LastUpdatedBy", LastUpdatedBy, "@LastUpdated", Now, "@TemplateID", TemplateID}
            ' AndAlso skips the database check when TemplateID is 0. Any ID that is 0 or not
            ' stored goes to the insert branch.
            If TemplateID <> 0 AndAlso CRMExists(cn, "SELECT TemplateID FROM tbl_VCRMCorrespondenceTemplates WHERE TemplateID = @TemplateID", "@TemplateID", TemplateID) Then
                CRMExecute(cn, "UPDATE tbl_VCRMCorrespondenceTemplates SET TemplateName = @TemplateName, CorrespondenceCategoryID = @CorrespondenceCategoryID, " &
                    "CorrespondenceTypeID = @CorrespondenceTypeID, Subject = @Subject, Message = @Message, MailTo = @MailTo, MailCc = @MailCc, " &
                    "MailBcc = @MailBcc, LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated WHERE TemplateID = @TemplateID", arrValues)
            Else
                ' Unlike a stored ID, an unknown nonzero TemplateID is not kept. With TemplateID 7
                ' unstored and 3 as the highest stored ID, the template becomes 4. An empty table
                ' gives 1.
                Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT ISNULL(MAX(TemplateID), 0) + 1 FROM tbl_VCRMCorrespondenceTemplates")
                    TemplateID = CInt(cmd.ExecuteScalar())
                End Using
                ' Replaces the old TemplateID value in the shared array so the INSERT uses the
                ' number just read.
                arrValues(arrValues.Length - 1) = TemplateID
                ' The insert writes CreatedBy and LastUpdated but lists no DateEntered column.
                CRMExecute(cn, "INSERT INTO tbl_VCRMCorrespondenceTemplates (TemplateID, TemplateName, CorrespondenceCategoryID, CorrespondenceTypeID, " &
                    "Subject, Message, MailTo, MailCc, MailBcc, CreatedBy, LastUpdatedBy, LastUpdated) VALUES (@TemplateID, @TemplateName, " &
                    "@CorrespondenceCategoryID, @CorrespondenceTypeID, @Subject, @Message, @MailTo, @MailCc, @MailBcc, @CreatedBy, @LastUpdatedBy, @LastUpdated)", arrValues)
            End If
        End Using
    End Sub

End Class
