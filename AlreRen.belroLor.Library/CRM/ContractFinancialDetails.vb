''' <summary>
''' A financial transaction of a contract, a row of tbl_VCRMContractFinancials keyed by TransactionID. A new
''' transaction takes its number from Get_Next_TransactionID; Set_ContractFinancials adds the row when that
''' number is not stored yet.
''' </summary>
Public Class ContractFinancialDetails

    Public Property ConnectionString As String = ""
    Public Property TransactionID As Integer
    Public Property ContractID As Integer
    Public Property TransactionName As String = ""
    Public Property TransactionDate As Date
    Public Property Description As String = ""
    Public Property Notes As String = ""
    Public Property AccountCodeID As Integer
    Public Property TaxCodeID As Integer
    Public Property Debit As Double
    Public Property Credit As Double
    Public Property Hours As Double
    Public Property CreatedBy As Integer
    Public Property LastUpdatedBy As Integer

    Public Function Get_Next_TransactionID() As Integer
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            ' ISNULL turns the MAX of an empty table into 0, so the first transaction gets 1.
            ' Otherwise the result is one above the highest stored number: with 41 as the highest,
            ' this returns 42.
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT ISNULL(MAX(TransactionID), 0) + 1 FROM tbl_VCRMContractFinancials")
                ' ExecuteScalar returns the single value as an Object, and CInt converts it to the
                ' Integer the caller stores in TransactionID.
                Return CInt(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Looks the row up by the TransactionID already set on the object and copies every other
    ''' column into the properties. TransactionID and ConnectionString are never read back.
    ''' </summary>
    Public Function Get_ContractFinancials() As Boolean
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT * FROM tbl_VCRMContractFinancials WHERE TransactionID = @TransactionID", "@TransactionID", TransactionID)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    ' With no matching row it returns False at once and leaves the properties with
                    ' their previous values. The Using blocks still dispose the reader, command
                    ' and connection on this early return.
                    If Not dr.Read() Then Return False
                    ContractID = CRMInt(dr("ContractID"))
                    TransactionName = CRMStr(dr("TransactionName"))
                    TransactionDate = CRMDate(dr("TransactionDate"))
                    Description = CRMStr(dr("Description"))
                    Notes = CRMStr(dr("Notes"))
                    AccountCodeID = CRMInt(dr("AccountCodeID"))
                    TaxCodeID = CRMInt(dr("TaxCodeID"))
                    Debit = CRMDbl(dr("Debit"))
                    Credit = CRMDbl(dr("Credit"))
                    Hours = CRMDbl(dr("Hours"))
                    CreatedBy = CRMInt(dr("CreatedBy"))
                    LastUpdatedBy = CRMInt(dr("LastUpdatedBy"))
                End Using
            End Using
        End Using
        ' Only reached after a row was read, so True always means the properties now hold the
        ' stored values.
        Return True
    End Function

    Public Sub Set_ContractFinancials()
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            ' A TransactionID of 0 marks a new transaction and takes the next number.
            ' Get_Next_TransactionID opens its own connection for this, separate from cn.
            If TransactionID = 0 Then TransactionID = Get_Next_TransactionID()
            ' Parameters are passed as name/value pairs. The one array serves both statements, and
            ' the UPDATE simply does not use @CreatedBy.
            Dim arrValues() As Object = {"@TransactionID", TransactionID, "@ContractID", ContractID, "@TransactionName", TransactionName,
                "@TransactionDate", TransactionDate, "@Description", Description, "@Notes", Notes, "@AccountCodeID", AccountCodeID,
                "@TaxCodeID", TaxCodeID, "@Debit", Debit, "@Credit", Credit, "@Hours", Hours, "@CreatedBy", CreatedBy,
                "@LastUpdatedBy", LastUpdatedBy, "@LastUpdated", Now}
            ' Only the existence check chooses between the statements. A nonzero TransactionID
            ' that is not stored yet is inserted under that same number.
            If CRMExists(cn, "SELECT TransactionID FROM tbl_VCRMContractFinancials WHERE TransactionID = @TransactionID", "@TransactionID", TransactionID) Then
                ' CreatedBy and DateEntered are left out, so the creator and creation time stay as
                ' first written.
                CRMExecute(cn, "UPDATE tbl_VCRMContractFinancials SET ContractID = @ContractID, TransactionName = @TransactionName, " &
                    "TransactionDate = @TransactionDate, Description = @Description, Notes = @Notes, AccountCodeID = @AccountCodeID, TaxCodeID = @TaxCodeID, " &
                    "Debit = @Debit, Credit = @Credit, Hours = @Hours, LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated " &
                    "WHERE TransactionID = @TransactionID", arrValues)
            Else
                ' DateEntered and LastUpdated both take @LastUpdated, so a new row starts with the
                ' two timestamps equal.
                CRMExecute(cn, "INSERT INTO tbl_VCRMContractFinancials (TransactionID, ContractID, TransactionName, TransactionDate, Description, Notes, " &
                    "AccountCodeID, TaxCodeID, Debit, Credit, Hours, CreatedBy, DateEntered, LastUpdatedBy, LastUpdated) VALUES (@TransactionID, @ContractID, " &
                    "@TransactionName, @TransactionDate, @Description, @Notes, @AccountCodeID, @TaxCodeID, @Debit, @Credit, @Hours, @CreatedBy, @LastUpdated, " &
                    "@LastUpdatedBy, @LastUpdated)", arrValues)
            End If
        End Using
    End Sub

End Class
