''' <summary>
''' A CRM contract, a row of tbl_VCRMContracts keyed by ContractID. A new contract takes its number from
''' Get_Next_ContractID before it is saved; Set_ContractDetails adds the row when that number is not stored
''' yet. Amounts are kept as the text the forms show and stored as numbers.
''' </summary>
Public Class ContractDetails

    ''' <summary>
    ''' Each method opens its own connection with CRMConnect from this string, so it must be set
    ''' first.
    ''' </summary>
    Public Property ConnectionString As String = ""
    ''' <summary>
    ''' 0 means the contract has no number yet. Set_ContractDetails then numbers it with
    ''' Get_Next_ContractID, and any other value is saved under that number.
    ''' </summary>
    Public Property ContractID As Integer
    Public Property ContactID As Guid = Guid.Empty
    Public Property OrganizationID As Guid = Guid.Empty
    Public Property ContractTitle As String = ""
    Public Property ContractNum As String = ""
    Public Property ContractRef As String = ""
    Public Property PONumber As String = ""
    Public Property InvoiceNumber As String = ""
    Public Property Description As String = ""
    Public Property Notes As String = ""
    Public Property Terms As String = ""
    Public Property Termination As String = ""
    Public Property License As String = ""
    Public Property Ownership As String = ""
    Public Property Warranty As String = ""
    Public Property Confidentiality As String = ""
    Public Property Indemnification As String = ""
    ''' <summary>
    ''' The amounts are text. Set_ContractDetails turns them into numbers with Val, which reads
    ''' leading digits, treats only "." as the decimal point and stops at the first other character.
    ''' For example, "12.5" gives 12.5 and "1,250" gives 1.
    ''' </summary>
    Public Property ContractAmount As String = ""
    Public Property MonthlyCost As String = ""
    Public Property CurrentCost As String = ""
    Public Property Discount As String = ""
    Public Property ContractStatusID As Integer
    Public Property ContractTypeID As Integer
    Public Property OwnerID As Integer
    Public Property SignedByID As Integer
    ''' <summary>
    ''' These day counts are stored and read as plain integers; nothing here does arithmetic with
    ''' them.
    ''' </summary>
    Public Property NotifyDays As Integer
    Public Property RevNDays As Integer
    Public Property PriceRevNDays As Integer
    Public Property InsCertNDays As Integer
    ''' <summary>
    ''' The dates come in through CRMDate and are written back unchanged as parameters.
    ''' </summary>
    Public Property StartDate As Date
    Public Property EndDate As Date
    Public Property RevDate As Date
    Public Property PriceRevDate As Date
    Public Property InsCertDate As Date
    ''' <summary>
    ''' Only the INSERT writes CreatedBy, so on an existing contract this value does not change the
    ''' stored creator.
    ''' </summary>
    Public Property CreatedBy As Integer
    Public Property LastUpdatedBy As Integer

    ''' <summary>
    ''' These are filled only when Get_ContractDetails is called with intNames = 1; otherwise they
    ''' keep their earlier values, initially "".
    ''' </summary>
    Public ReadOnly Property OwnerName As String = ""
    Public ReadOnly Property SignedByName As String = ""
    ''' <summary>
    ''' These are set only by Get_ContractDetails. Saving writes Now to the table but does not
    ''' refresh them.
    ''' </summary>
    Public ReadOnly Property DateEntered As Date
    Public ReadOnly Property LastUpdated As Date
    Public ReadOnly Property CreatedByName As String = ""
    Public ReadOnly Property LastUpdatedByName As String = ""

    ''' <summary>The number the next new contract gets.</summary>
    Public Function Get_Next_ContractID() As Integer
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            ' ISNULL gives 1 for an empty table; when the highest stored number is 41, the result
            ' is 42.
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT ISNULL(MAX(ContractID), 0) + 1 FROM tbl_VCRMContracts")
                Return CInt(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>Reads the contract with ContractID; with intNames 1 also the names of its owner, signer and editors.</summary>
    Public Function Get_ContractDetails(ByVal intNames As Integer) As Boolean
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            ' SELECT * returns every column, so each column read by name below must exist in
            ' tbl_VCRMContracts.
            Using cmd As SqlCommand = CRMNewCommand(cn, "SELECT * FROM tbl_VCRMContracts WHERE ContractID = @ContractID", "@ContractID", ContractID)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    ' Returning here disposes the reader and the connection and leaves every
                    ' property as it was.
                    If Not dr.Read() Then Return False
                    ContactID = CRMGuid(dr("ContactID"))
                    OrganizationID = CRMGuid(dr("OrganizationID"))
                    ContractTitle = CRMStr(dr("ContractTitle"))
                    ContractNum = CRMStr(dr("ContractNum"))
                    ContractRef = CRMStr(dr("ContractRef"))
                    PONumber = CRMStr(dr("PONumber"))
                    InvoiceNumber = CRMStr(dr("InvoiceNumber"))
                    Description = CRMStr(dr("Description"))
                    Notes = CRMStr(dr("Notes"))
                    Terms = CRMStr(dr("Terms"))
                    Termination = CRMStr(dr("Termination"))
                    License = CRMStr(dr("License"))
                    Ownership = CRMStr(dr("Ownership"))
                    Warranty = CRMStr(dr("Warranty"))
                    Confidentiality = CRMStr(dr("Confidentiality"))
                    Indemnification = CRMStr(dr("Indemnification"))
                    ' Each amount is read as a Double and turned into text in the current
                    ' culture's format; for example, 1250.5 becomes "1250.5" where "." is the
                    ' decimal separator.
                    ContractAmount = CRMDbl(dr("ContractAmount")).ToString()
                    MonthlyCost = CRMDbl(dr("MonthlyCost")).ToString()
                    CurrentCost = CRMDbl(dr("CurrentCost")).ToString()
                    Discount = CRMDbl(dr("Discount")).ToString()
                    ContractStatusID = CRMInt(dr("ContractStatusID"))
                    ContractTypeID = CRMInt(dr("ContractTypeID"))
                    OwnerID = CRMInt(dr("OwnerID"))
                    SignedByID = CRMInt(dr("SignedByID"))
                    NotifyDays = CRMInt(dr("NotifyDays"))
                    RevNDays = CRMInt(dr("RevNDays"))
                    PriceRevNDays = CRMInt(dr("PriceRevNDays"))
                    InsCertNDays = CRMInt(dr("InsCertNDays"))
                    StartDate = CRMDate(dr("StartDate"))
                    EndDate = CRMDate(dr("EndDate"))
                    RevDate = CRMDate(dr("RevDate"))
                    PriceRevDate = CRMDate(dr("PriceRevDate"))
                    InsCertDate = CRMDate(dr("InsCertDate"))
                    CreatedBy = CRMInt(dr("CreatedBy"))
                    LastUpdatedBy = CRMInt(dr("LastUpdatedBy"))
                    _DateEntered = CRMDate(dr("DateEntered"))
                    _LastUpdated = CRMDate(dr("LastUpdated"))
                End Using
            End Using
            ' Any value other than 1 skips the four user-name lookups.
            If intNames = 1 Then
                _OwnerName = CRMUserName(cn, OwnerID)
                _SignedByName = CRMUserName(cn, SignedByID)
                _CreatedByName = CRMUserName(cn, CreatedBy)
                _LastUpdatedByName = CRMUserName(cn, LastUpdatedBy)
            End If
        End Using
        ' True means a row was read, whether or not the names were loaded.
        Return True
    End Function

    ''' <summary>
    ''' Writes the contract. A ContractID of 0 is first replaced by the next number. The row is then
    ''' updated if that number is stored and inserted otherwise.
    ''' </summary>
    Public Sub Set_ContractDetails()
        Using cn As SqlConnection = CRMConnect(ConnectionString)
            ' The array holds name and value pairs. It is built before any numbering, so index 1,
            ' the value of @ContractID, can still hold 0.
            Dim arrValues() As Object = {"@ContractID", ContractID, "@ContactID", ContactID, "@OrganizationID", OrganizationID,
                "@ContractTitle", ContractTitle, "@ContractNum", ContractNum, "@ContractRef", ContractRef, "@PONumber", PONumber,
                "@InvoiceNumber", InvoiceNumber, "@Description", Description, "@Notes", Notes, "@Terms", Terms, "@Termination", Termination,
                "@License", License, "@Ownership", Ownership, "@Warranty", Warranty, "@Confidentiality", Confidentiality,
                "@Indemnification", Indemnification, "@ContractAmount", Val(ContractAmount), "@MonthlyCost", Val(MonthlyCost),
                "@CurrentCost", Val(CurrentCost), "@Discount", Val(Discount), "@ContractStatusID", ContractStatusID, "@ContractTypeID", ContractTypeID,
                "@OwnerID", OwnerID, "@SignedByID", SignedByID, "@NotifyDays", NotifyDays, "@RevNDays", RevNDays, "@PriceRevNDays", PriceRevNDays,
                "@InsCertNDays", InsCertNDays, "@StartDate", StartDate, "@EndDate", EndDate, "@RevDate", RevDate, "@PriceRevDate", PriceRevDate,
                "@InsCertDate", InsCertDate,
                "@CreatedBy", CreatedBy, "@LastUpdatedBy", LastUpdatedBy, "@LastUpdated", Now}
            ' Get_Next_ContractID opens a second connection of its own, separate from cn.
            If ContractID = 0 Then ContractID = Get_Next_ContractID()
            ' Without this step, a new contract would be looked up and inserted with the 0
            ' captured in the array above.
            arrValues(1) = ContractID
            ' A non-zero number that is not stored yet is inserted under that number. This lets a
            ' caller take the number from Get_Next_ContractID before saving.
            If CRMExists(cn, "SELECT ContractID FROM tbl_VCRMContracts WHERE ContractID = @ContractID", "@ContractID", ContractID) Then
                ' The UPDATE leaves CreatedBy and DateEntered as stored, so only the last editor
                ' and the time of the edit change.
                CRMExecute(cn, "UPDATE tbl_VCRMContracts SET ContactID = @ContactID, OrganizationID = @OrganizationID, ContractTitle = @ContractTitle," &
                    "ContractNum = @ContractNum, ContractRef = @ContractRef, PONumber = @PONumber, InvoiceNumber = @InvoiceNumber," &
                    "Description = @Description, Notes = @Notes, Terms = @Terms, Termination = @Termination, License = @License," &
                    "Ownership = @Ownership, Warranty = @Warranty, Confidentiality = @Confidentiality, Indemnification = @Indemnification," &
                    "ContractAmount = @ContractAmount, MonthlyCost = @MonthlyCost, CurrentCost = @CurrentCost, Discount = @Discount," &
                    "ContractStatusID = @ContractStatusID, ContractTypeID = @ContractTypeID, OwnerID = @OwnerID, SignedByID = @SignedByID," &
                    "NotifyDays = @NotifyDays, RevNDays = @RevNDays, PriceRevNDays = @PriceRevNDays, InsCertNDays = @InsCertNDays," &
                    "StartDate = @StartDate, EndDate = @EndDate, RevDate = @RevDate, PriceRevDate = @PriceRevDate, InsCertDate = @InsCertDate, " &
                    "LastUpdatedBy = @LastUpdatedBy, LastUpdated = @LastUpdated WHERE ContractID = @ContractID", arrValues)
            Else
                ' A new row gets @LastUpdated (Now) for both DateEntered and LastUpdated.
                CRMExecute(cn, "INSERT INTO tbl_VCRMContracts (ContractID, ContactID, OrganizationID, ContractTitle, ContractNum, ContractRef," &
                    "PONumber, InvoiceNumber, Description, Notes, Terms, Termination, License, Ownership, Warranty, Confidentiality, Indemnification," &
                    "ContractAmount, MonthlyCost, CurrentCost, Discount, ContractStatusID, ContractTypeID, OwnerID, SignedByID, NotifyDays, RevNDays," &
                    "PriceRevNDays, InsCertNDays, StartDate, EndDate, RevDate, PriceRevDate, InsCertDate, CreatedBy, DateEntered, LastUpdatedBy," &
                    "LastUpdated) " &
                    "VALUES (@ContractID, @ContactID, @OrganizationID, @ContractTitle, @ContractNum, @ContractRef, @PONumber, @InvoiceNumber, " &
                    "@Description, @Notes, @Terms, @Termination, @License, @Ownership, @Warranty, @Confidentiality, @Indemnification, " &
                    "@ContractAmount, @MonthlyCost, @CurrentCost, @Discount, @ContractStatusID, @ContractTypeID, @OwnerID, @SignedByID, @NotifyDays, " &
                    "@RevNDays, @PriceRevNDays, @InsCertNDays, @StartDate, @EndDate, @RevDate, @PriceRevDate, @InsCertDate, @CreatedBy, @LastUpdated, " &
                    "@LastUpdatedBy, @LastUpdated)", arrValues)
            End If
        End Using
    End Sub

End Class
