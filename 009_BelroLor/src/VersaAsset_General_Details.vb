' Loads and saves the single free-text AssetDetails value kept per asset in
' tbl_VersaAsset_General, keyed by the AssetID property. ConnectionString and AssetID must be set
' first. Get_Details fills AssetDetails from the database. Set_Details writes it back, inserting a
' row when none exists for the asset and updating it otherwise.
Imports Microsoft.VisualBasic

Public Class VersaAsset_General_Details

#Region "Class Level Declarations"
    Dim strConnectionString As String
    Dim strAssetDetails As String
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


    Public Property AssetDetails() As String
        Get
            Return strAssetDetails
        End Get
        Set(ByVal value As String)
            strAssetDetails = value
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
    ''' Returns True when a row exists for AssetID. A NULL AssetDetails leaves the property at its
    ''' previous value rather than clearing it, and no row at all leaves it untouched too.
    ''' </summary>
    Public Function Get_Details() As Boolean
        Dim bResult As Boolean = False
        Dim myDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnectionString)
        Dim myCommand As String
        Dim myDataReader As System.Data.SqlClient.SqlDataReader

        myCommand = "SELECT AssetDetails FROM tbl_VersaAsset_General WHERE AssetID = " & CStr(intAssetID)
        myDataReader = myDatabase.ExecuteReader(CommandType.Text, myCommand)

        If myDataReader.Read Then
            bResult = True
            If Not IsDBNull((myDataReader("AssetDetails"))) Then
                strAssetDetails = myDataReader("AssetDetails")
            End If

        End If

        myDataReader.Close()
        myDataReader = Nothing
        myDatabase = Nothing

        Return bResult
    End Function

    Public Function Set_Details() As Boolean
        Dim myDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnectionString)
        Dim myCommand As String
        Dim myDbCommand As System.Data.Common.DbCommand
        Dim rowsAffected As Integer
        Dim bResult As Boolean = False
        Dim myDataReader As System.Data.SqlClient.SqlDataReader
        Dim strColumnNames As String
        Dim strValues As String

        ' The count decides between INSERT and UPDATE. Until the write result replaces it below,
        ' bResult serves only as the existence flag.
        myCommand = "SELECT COUNT(AssetID) AS NumRec FROM tbl_VersaAsset_General WHERE AssetID = " & CStr(intAssetID)
        myDataReader = myDatabase.ExecuteReader(CommandType.Text, myCommand)
        If myDataReader.Read Then
            If CInt(myDataReader("NumRec")) > 0 Then
                bResult = True
            End If
        End If
        myDataReader.Close()
        myDataReader = Nothing

        If bResult = False Then
            strColumnNames = "(AssetID, AssetDetails)"
            strValues = "(" & CStr(intAssetID) & ", @AssetDetails)"
            myCommand = "INSERT INTO tbl_VersaAsset_General " & strColumnNames & " VALUES " & strValues
        Else
            myCommand = "UPDATE tbl_VersaAsset_General Set AssetDetails = @AssetDetails WHERE AssetID = " & CStr(intAssetID)
        End If

        myDbCommand = myDatabase.GetSqlStringCommand(myCommand)
        ' A Nothing AssetDetails is saved as an empty string rather than NULL.
        myDatabase.AddInParameter(myDbCommand, "@AssetDetails", DbType.String, If(strAssetDetails, ""))
        rowsAffected = myDatabase.ExecuteNonQuery(myDbCommand)

        ' True when the INSERT or UPDATE touched at least one row. An UPDATE that hits several
        ' rows sharing the AssetID still counts as success.
        If rowsAffected > 0 Then
            bResult = True
        Else
            bResult = False
        End If

        myDatabase = Nothing

        Return bResult

    End Function
#End Region
End Class
