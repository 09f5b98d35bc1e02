''' <summary>
''' A contact of a Microsoft Dynamics CRM database (CRMModule 4), read from its FilteredContact view by
''' GUIDContactID. Set ConnectionString (the CRMDSN setting) first.
''' </summary>
Public Class MSCRMContacts

    Public Property ConnectionString As String = ""
    Public Property GUIDContactID As String = ""

    Public ReadOnly Property FirstName As String = ""
    Public ReadOnly Property LastName As String = ""
    Public ReadOnly Property FullName As String = ""
    Public ReadOnly Property CompanyName As String = ""
    Public ReadOnly Property JobTitle As String = ""
    Public ReadOnly Property EmailAddress1 As String = ""
    Public ReadOnly Property Telephone1 As String = ""

    ''' <summary>Reads the contact; False when there is none.</summary>
    Public Function Get_ContactDetails() As Boolean
        Dim gContactID As Guid
        ' A GUIDContactID that is empty or not a valid GUID returns False before any connection is
        ' opened.
        If Not Guid.TryParse(GUIDContactID, gContactID) Then Return False
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            ' The parentcustomeridname column is read into CompanyName.
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT firstname, lastname, fullname, parentcustomeridname, jobtitle, emailaddress1, telephone1 " &
                    "FROM FilteredContact WHERE contactid = @ContactID", "@ContactID", gContactID)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    ' No matching contact returns False and leaves the read-only properties as
                    ' they were.
                    If Not dr.Read() Then Return False
                    _FirstName = CRMStr(dr("firstname"))
                    _LastName = CRMStr(dr("lastname"))
                    _FullName = CRMStr(dr("fullname"))
                    _CompanyName = CRMStr(dr("parentcustomeridname"))
                    _JobTitle = CRMStr(dr("jobtitle"))
                    _EmailAddress1 = CRMStr(dr("emailaddress1"))
                    _Telephone1 = CRMStr(dr("telephone1"))
                End Using
            End Using
        End Using
        Return True
    End Function

End Class
