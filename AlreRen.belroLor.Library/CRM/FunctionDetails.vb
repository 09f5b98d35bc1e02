''' <summary>A CRM function (an event held at a venue), a row of tbl_VCRMFunction keyed by FunctionID; read only.</summary>
Public Class FunctionDetails

    Public Property ConnectionString As String = ""
    Public Property FunctionID As Guid = Guid.Empty

    Public ReadOnly Property FunctionName As String = ""
    Public ReadOnly Property DateEntered As Date
    Public ReadOnly Property LastUpdated As Date
    Public ReadOnly Property CreatedByName As String = ""
    Public ReadOnly Property LastUpdatedByName As String = ""

    Public Function GetFunctionDetails() As Boolean
        ' blnFound carries the result out of the reader block, so the user-name lookups run only
        ' after the reader is closed. A SqlConnection allows one open reader at a time unless
        ' multiple active result sets are enabled.
        Dim blnFound As Boolean = False
        ' The user IDs are kept only locally to look up names; the class exposes just the names.
        Dim intCreatedBy, intLastUpdatedBy As Integer
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT * FROM tbl_VCRMFunction WHERE FunctionID = @FunctionID", "@FunctionID", FunctionID)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If dr.Read() Then
                        blnFound = True
                        _FunctionName = CRMStr(dr("FunctionName"))
                        _DateEntered = CRMDate(dr("DateEntered"))
                        _LastUpdated = CRMDate(dr("LastUpdated"))
                        intCreatedBy = CRMInt(dr("CreatedBy"))
                        intLastUpdatedBy = CRMInt(dr("LastUpdatedBy"))
                    End If
                End Using
            End Using
            ' Name lookups run only when the function was found; otherwise the name properties
            ' keep their previous values.
            If blnFound Then
                _CreatedByName = CRMUserName(cn, intCreatedBy)
                _LastUpdatedByName = CRMUserName(cn, intLastUpdatedBy)
            End If
        End Using
        Return blnFound
    End Function

End Class
