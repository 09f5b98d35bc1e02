' Reads and writes the mobile phone fields (number, account, accessories, IMEI) stored for one
' asset in tbl_VersaAsset_Mobile_Phone, keyed by the AssetID property. ConnectionString and
' AssetID must be set before either method runs. Get_Details copies the row into the four
' properties. Set_Details saves those properties back, choosing INSERT when no row exists for the
' asset and UPDATE when one does. The four values travel as parameters, while AssetID is joined
' into the SQL text as a number.
Imports Microsoft.VisualBasic

Public Class VersaAsset_Mobile_Phone_Details

#Region "Class Level Declarations"
    Dim strConnectionString As String
    Dim strMobileNumber As String
    Dim strAccountNumber As String
    Dim strAccessories As String
    Dim strIMEI As String
    Dim intAssetID As Integer
#End Region

#Region "Define Properties"
    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get
        Set(ByVal value As String)
            strConnectionString = value
        End Set
    End Property

    Public Property MobileNumber() As String
        Get
            Return strMobileNumber
        End Get
        Set(ByVal value As String)
            strMobileNumber = value
        End Set
    End Property

    Public Property AccountNumber() As String
        Get
            Return strAccountNumber
        End Get
        Set(ByVal value As String)
            strAccountNumber = value
        End Set
    End Property

    Public Property Accessories() As String
        Get
            Return strAccessories
        End Get
        Set(ByVal value As String)
            strAccessories = value
        End Set
    End Property

    Public Property IMEI() As String
        Get
            Return strIMEI
        End Get
        Set(ByVal value As String)
            strIMEI = value
        End Set
    End Property

    Public Property AssetID() As Integer
        Get
            Return intAssetID
        End Get
        Set(ByVal value As Integer)
            intAssetID = value
        End Set
    End Property
#End Region

#Region "Define Methods"
    ''' <summary>
    ''' Returns True when a row exists for AssetID. When none does, it returns False and the four
    ''' properties keep their previous values.
    ''' </summary>
    Public Function Get_Details() As Boolean
        Dim bResult As Boolean = False
        Dim myDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnectionString)
        Dim myCommand As String
        Dim myDataReader As System.Data.SqlClient.SqlDataReader

        myCommand = "SELECT MobileNumber, AccountNumber, Accessories, IMEI FROM tbl_VersaAsset_Mobile_Phone WHERE AssetID = " & CStr(intAssetID)
        myDataReader = myDatabase.ExecuteReader(CommandType.Text, myCommand)

        If myDataReader.Read Then
            bResult = True
            ' Each NULL column is turned into an empty string, so after a successful read none of
            ' the four properties is Nothing. This differs from the general details class, which
            ' keeps the old value on NULL.
            If Not IsDBNull((myDataReader("MobileNumber"))) Then
                strMobileNumber = myDataReader("MobileNumber")
            Else
                strMobileNumber = ""
            End If

            If Not IsDBNull((myDataReader("AccountNumber"))) Then
                strAccountNumber = myDataReader("AccountNumber")
            Else
                strAccountNumber = ""
            End If

            If Not IsDBNull((myDataReader("Accessories"))) Then
                strAccessories = myDataReader("Accessories")
            Else
                strAccessories = ""
            End If

            If Not IsDBNull((myDataReader("IMEI"))) Then
                strIMEI = myDataReader("IMEI")
            Else
                strIMEI = ""
            End If


        End If

        myDataReader.Close()
        myDataReader = Nothing
        myDatabase = Nothing

        Return bResult
    End Function

    Public Function Set_Details() As Boolean
        Dim myCommand As String = String.Empty
        Dim strColumnNames As String = String.Empty
        Dim strValues As String = String.Empty
        Dim rowsAffected As Integer = 0
        Dim bResult As Boolean = False
        Dim bExists As Boolean = False
        Dim bUpdated As Boolean = False

        'Create instance of database
        Dim myDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnectionString)

        ' Counting rows for the asset decides below whether the save inserts a new row or updates
        ' the existing one. A count of 2 is treated the same as 1.
        myCommand = "SELECT COUNT(AssetID) AS NumRec FROM tbl_VersaAsset_Mobile_Phone WHERE AssetID = " & CStr(intAssetID)

        'Execute procedure
        Dim myDataReader As System.Data.SqlClient.SqlDataReader = myDatabase.ExecuteReader(CommandType.Text, myCommand)


        If myDataReader.Read Then
            If CInt(myDataReader("NumRec")) > 0 Then
                bExists = True
            End If
        End If

        myDataReader.Close()
        myDataReader = Nothing

        ' The INSERT carries AssetID as its key value, while the UPDATE uses it only in the WHERE
        ' clause, so both forms bind the same four parameters.
        If bExists = False Then
            strColumnNames = "(AssetID, MobileNumber, AccountNumber, Accessories, IMEI)"
            strValues = "(" & CStr(intAssetID) & ", @MobileNumber, @AccountNumber, @Accessories, @IMEI)"
            myCommand = "INSERT INTO tbl_VersaAsset_Mobile_Phone " & strColumnNames & " VALUES " & strValues
        Else
            myCommand = "UPDATE tbl_VersaAsset_Mobile_Phone Set MobileNumber = @MobileNumber, AccountNumber = @AccountNumber, Accessories = @Accessories, IMEI = @IMEI WHERE AssetID = " & CStr(intAssetID)
        End If

        Dim myDbCommand As System.Data.Common.DbCommand = myDatabase.GetSqlStringCommand(myCommand)
        ' Properties left as Nothing are stored as empty strings, so a save never writes NULL into
        ' these columns.
        myDatabase.AddInParameter(myDbCommand, "@MobileNumber", DbType.String, If(strMobileNumber, ""))
        myDatabase.AddInParameter(myDbCommand, "@AccountNumber", DbType.String, If(strAccountNumber, ""))
        myDatabase.AddInParameter(myDbCommand, "@Accessories", DbType.String, If(strAccessories, ""))
        myDatabase.AddInParameter(myDbCommand, "@IMEI", DbType.String, If(strIMEI, ""))

        'Execute procedure
        rowsAffected = myDatabase.ExecuteNonQuery(myDbCommand)

        ' The result reports only whether the write touched a row. The existence check earlier
        ' decides which statement runs but does not feed into the returned value.
        If rowsAffected > 0 Then
            bUpdated = True
        Else
            bUpdated = False
        End If

        myDatabase = Nothing

        Return bUpdated

    End Function

#End Region
End Class
