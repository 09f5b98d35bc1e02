''' <summary>
''' Finds the contact (or, by the mail domain, the company) behind an e-mail address with the
''' queries set up in the settings (ContactLookupQuery, DomainLookupQuery), run against
''' ConnectionString. The queries name their result columns CField1 (company), CField2 (first
''' name), CField3 (last name), CField4 ... CField9, CompanyIDGUID and ContactIDGUID; a column a
''' query leaves out stays "". NumRecords is the number of rows the last lookup returned and
''' ErrorMsg the error it raised ("" for none).
''' </summary>
Public Class ContactLookup

    Public Property ConnectionString As String = ""
    Public Property ContactLookupQuery As String = ""
    Public Property DomainLookupQuery As String = ""
    Public Property CField1 As String = ""
    Public Property CField2 As String = ""
    Public Property CField3 As String = ""
    Public Property CField4 As String = ""
    Public Property CField5 As String = ""
    Public Property CField6 As String = ""
    Public Property CField7 As String = ""
    Public Property CField8 As String = ""
    Public Property CField9 As String = ""
    Public Property CompanyIDGUID As String = ""
    Public Property ContactIDGUID As String = ""
    Public ReadOnly Property NumRecords As Integer
    Public ReadOnly Property ErrorMsg As String = ""

    ''' <summary>True when the contact query returns at least one row; the first row's values are taken.</summary>
    Public Function LookupContact() As Boolean
        Return RunLookup(ContactLookupQuery, False) > 0
    End Function

    ''' <summary>True when the domain query returns exactly one company; its CField1 and CompanyIDGUID are taken.</summary>
    Public Function LookupDomain() As Boolean
        Return RunLookup(DomainLookupQuery, True) = 1
    End Function

    Private Function RunLookup(ByVal strSQL As String, ByVal blnCompanyOnly As Boolean) As Integer
        _NumRecords = 0
        _ErrorMsg = ""
        If strSQL = "" Then Return 0
        Try
            Using cn As New SqlConnection(ConnectionString)
                cn.Open()
                Using cmd As New SqlCommand(strSQL, cn)
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            _NumRecords += 1
                            If _NumRecords = 1 AndAlso (Not blnCompanyOnly) Then
                                CField1 = Field(dr, "CField1") : CField2 = Field(dr, "CField2") : CField3 = Field(dr, "CField3")
                                CField4 = Field(dr, "CField4") : CField5 = Field(dr, "CField5") : CField6 = Field(dr, "CField6")
                                CField7 = Field(dr, "CField7") : CField8 = Field(dr, "CField8") : CField9 = Field(dr, "CField9")
                                CompanyIDGUID = Field(dr, "CompanyIDGUID") : ContactIDGUID = Field(dr, "ContactIDGUID")
                            ElseIf _NumRecords = 1 Then
                                CField1 = Field(dr, "CField1")
                                CompanyIDGUID = Field(dr, "CompanyIDGUID")
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            _ErrorMsg = ex.Message
            _NumRecords = 0
        End Try
        Return _NumRecords
    End Function

    Private Function Field(ByVal dr As SqlDataReader, ByVal strName As String) As String
        If Not CRMHasColumn(dr, strName) Then Return ""
        Return CRMStr(dr(strName))
    End Function

End Class
