''' <summary>
''' An organisation's account terms (business number, status, credit terms and limit, discount,
''' tax code), kept on its tbl_VCRMOrganization row. Set OrganizationID first.
''' </summary>
Public Class AccountDetails

    Public Property ConnectionString As String = ""
    Public Property OrganizationID As Guid = Guid.Empty
    Public Property BusinessNumber As String = ""
    Public Property AccountStatusID As Integer
    Public Property CreditTermID As Integer
    Public Property CreditLimit As Double
    Public Property Discount As Integer
    Public Property TaxCodeID As Integer

    ''' <summary>
    ''' Reads the terms with a single query. When OrganizationID matches no row, the properties keep
    ''' whatever values they had, so a caller cannot tell a miss from a hit. An empty OrganizationID
    ''' is sent as NULL and so matches nothing.
    ''' </summary>
    Public Sub Get_AccountInfo()
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT BusinessNumber, AccountStatusID, CreditTermID, CreditLimit, Discount, TaxCodeID " &
                    "FROM tbl_VCRMOrganization WHERE OrganizationID = @OrganizationID", "@OrganizationID", OrganizationID)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If dr.Read() Then
                        BusinessNumber = CRMStr(dr("BusinessNumber"))
                        AccountStatusID = CRMInt(dr("AccountStatusID"))
                        CreditTermID = CRMInt(dr("CreditTermID"))
                        CreditLimit = CRMDbl(dr("CreditLimit"))
                        Discount = CRMInt(dr("Discount"))
                        TaxCodeID = CRMInt(dr("TaxCodeID"))
                    End If
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Only updates an existing organisation row and never inserts one. With no matching row
    ''' nothing is written and no error is raised. CreditLimit goes as a float parameter and the
    ''' other numbers as int.
    ''' </summary>
    Public Sub Set_AccountInfo()
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            CRMExecute(cn, "UPDATE tbl_VCRMOrganization SET BusinessNumber = @BusinessNumber, AccountStatusID = @AccountStatusID, " &
                "CreditTermID = @CreditTermID, CreditLimit = @CreditLimit, Discount = @Discount, TaxCodeID = @TaxCodeID WHERE OrganizationID = @OrganizationID",
                "@BusinessNumber", BusinessNumber, "@AccountStatusID", AccountStatusID, "@CreditTermID", CreditTermID, "@CreditLimit", CreditLimit,
                "@Discount", Discount, "@TaxCodeID", TaxCodeID, "@OrganizationID", OrganizationID)
        End Using
    End Sub

End Class
