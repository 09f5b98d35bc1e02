' Loads and saves one asset's software license record as SQL text run through an Enterprise
' Library SqlDatabase, and lists the clients it is distributed to. ConnectionString and AssetID
' must be set before any method is called, because every query is built from them. Get_Details
' fills the fields from the product table and the software table. Set_Details writes the settable
' fields back as an insert or an update, keeping the stored LicensesDetected. SoftwareDistribution
' turns the stored LicenseFiles names into FileIDs and then into the distinct ClientIDs found in
' inventory.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class IxvadorAsset_Agent_Software_Details

    ''' <summary>
    ''' Each method builds its own SqlDatabase from this value, so it is read when the method runs,
    ''' not when it is assigned.
    ''' </summary>
    Private strConnectionString As String

    ''' <summary>
    ''' Every query filters on this value. It stays 0 until the caller sets it.
    ''' </summary>
    Private intAssetID As Integer
    Private strProductName As String
    Private strProductVersion As String
    Private strStorageName As String
    Private strStorageLocation As String
    Private strLicenseType As String
    Private strLicenseFiles As String
    Private strLicenseKeys As String
    Private intMediaQuantity As Integer
    Private intLicenses As Integer
    ''' <summary>
    ''' Only Get_Details assigns this field. Set_Details re-reads the value from the table instead
    ''' of saving this field.
    ''' </summary>
    Private intLicensesDetected As Integer
    Private blnCheckLicenses As Boolean

    ' Properties
    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get
        Set(ByVal Value As String)
            strConnectionString = Value
        End Set
    End Property
    Public Property AssetID() As Integer
        Get
            Return intAssetID
        End Get
        Set(ByVal Value As Integer)
            intAssetID = Value
        End Set
    End Property
    Public ReadOnly Property ProductName() As String
        Get
            Return strProductName
        End Get
    End Property
    Public ReadOnly Property ProductVersion() As String
        Get
            Return strProductVersion
        End Get
    End Property
    Public Property StorageLocation() As String
        Get
            Return strStorageLocation
        End Get
        Set(ByVal Value As String)
            strStorageLocation = Value
        End Set
    End Property
    Public Property StorageName() As String
        Get
            Return strStorageName
        End Get
        Set(ByVal Value As String)
            strStorageName = Value
        End Set
    End Property
    Public Property LicenseType() As String
        Get
            Return strLicenseType
        End Get
        Set(ByVal Value As String)
            strLicenseType = Value
        End Set
    End Property
    Public Property LicenseFiles() As String
        Get
            Return strLicenseFiles
        End Get
        Set(ByVal Value As String)
            strLicenseFiles = Value
        End Set
    End Property
    Public Property LicenseKeys() As String
        Get
            Return strLicenseKeys
        End Get
        Set(ByVal Value As String)
            strLicenseKeys = Value
        End Set
    End Property
    Public Property MediaQuantity() As Integer
        Get
            Return intMediaQuantity
        End Get
        Set(ByVal Value As Integer)
            intMediaQuantity = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only, because the value shown is whatever Get_Details last loaded from the database.
    ''' </summary>
    Public ReadOnly Property LicensesDetected() As Integer
        Get
            Return intLicensesDetected
        End Get
    End Property
    Public Property Licenses() As Integer
        Get
            Return intLicenses
        End Get
        Set(ByVal Value As Integer)
            intLicenses = Value
        End Set
    End Property
    Public Property CheckLicenses() As Boolean
        Get
            Return blnCheckLicenses
        End Get
        Set(ByVal Value As Boolean)
            blnCheckLicenses = Value
        End Set
    End Property

    ' Methods
    Public Function Get_Details() As Boolean

        Dim strSQL As String = String.Empty
        Dim blnReturn As Boolean = False
        Dim db As SqlDatabase = New SqlDatabase(strConnectionString)
        Dim srcData As SqlDataReader

        ' Only the first row of each result is read, so if several rows share an AssetID, the rest
        ' are ignored.
        strSQL = "SELECT ProductName, ProductVersion FROM tbl_IxvadorAssets_Agent_Software_Product WHERE AssetID = " & intAssetID.ToString

        srcData = db.ExecuteReader(CommandType.Text, strSQL)

        If srcData.Read Then
            ' The result is True if either table has a row, so True does not mean that both sets
            ' of fields were refreshed.
            blnReturn = True
            ' A NULL string column leaves the field's previous value in place. The numeric and
            ' boolean columns below are reset to 0 or False instead.
            If Not IsDBNull(srcData.Item("ProductName")) Then
                strProductName = srcData.Item("ProductName")
            End If
            If Not IsDBNull(srcData.Item("ProductVersion")) Then
                strProductVersion = srcData.Item("ProductVersion")
            End If
        End If

        ' The reader must be closed before the variable is reused for the second ExecuteReader on
        ' the same database object.
        srcData.Close()   ' close the reader

        strSQL = "SELECT StorageName, StorageLocation, LicenseType, Licenses, LicensesDetected, LicenseFiles, LicenseKeys, MediaQuantity, CheckLicenses FROM tbl_IxvadorAssets_Agent_Software WHERE AssetID = " & intAssetID.ToString
        srcData = db.ExecuteReader(CommandType.Text, strSQL)

        If srcData.Read Then
            blnReturn = True
            If Not IsDBNull(srcData.Item("StorageName")) Then
                strStorageName = srcData.Item("StorageName")
            End If
            If Not IsDBNull(srcData.Item("StorageLocation")) Then
                strStorageLocation = srcData.Item("StorageLocation")
            End If
            If Not IsDBNull(srcData.Item("LicenseType")) Then
                strLicenseType = srcData.Item("LicenseType")
            End If
            If Not IsDBNull(srcData.Item("LicenseFiles")) Then
                strLicenseFiles = srcData.Item("LicenseFiles")
            End If
            If Not IsDBNull(srcData.Item("LicenseKeys")) Then
                strLicenseKeys = srcData.Item("LicenseKeys")
            End If
            ' For example, a NULL Licenses column gives Licenses = 0, not the value set earlier
            ' through the property.
            If Not IsDBNull(srcData.Item("Licenses")) Then
                intLicenses = srcData.Item("Licenses")
            Else
                intLicenses = 0
            End If
            If Not IsDBNull(srcData.Item("LicensesDetected")) Then
                intLicensesDetected = srcData.Item("LicensesDetected")
            Else
                intLicensesDetected = 0
            End If
            If Not IsDBNull(srcData.Item("MediaQuantity")) Then
                intMediaQuantity = srcData.Item("MediaQuantity")
            Else
                intMediaQuantity = 0
            End If
            If Not IsDBNull(srcData.Item("CheckLicenses")) Then
                blnCheckLicenses = srcData.Item("CheckLicenses")
            Else
                blnCheckLicenses = False
            End If
        End If

        srcData.Close()   ' close the reader

        srcData = Nothing

        Return blnReturn

    End Function
    ''' <summary>
    ''' Returns True when the INSERT or UPDATE reports at least one affected row.
    ''' </summary>
    Public Function Set_Details() As Boolean
        Dim strSQL As String = String.Empty
        Dim strFields As String = String.Empty
        Dim strValues As String = String.Empty

        Dim intLicensesDetectedExisting As Integer = 0

        Dim blnExisting As Boolean = False
        Dim blnReturn As Boolean = False

        Dim db As SqlDatabase = New SqlDatabase(strConnectionString)
        Dim srcData As SqlDataReader

        ' check to see if we already have LicensesDetected in the database
        strSQL = "SELECT LicensesDetected FROM tbl_IxvadorAssets_Agent_Software WHERE AssetID = " & intAssetID.ToString

        srcData = db.ExecuteReader(CommandType.Text, strSQL)

        ' The stored LicensesDetected is written back unchanged, so saving the editable fields
        ' cannot alter it. It stays 0 when there is no row or the column is NULL.
        intLicensesDetectedExisting = 0

        If srcData.Read Then
            blnExisting = True
            If Not IsDBNull(srcData.Item("LicensesDetected")) Then
                intLicensesDetectedExisting = srcData.Item("LicensesDetected")
            End If
        End If

        srcData.Close()   ' close the reader
        srcData = Nothing

        ' With no existing row for the AssetID, a new row is inserted with every field. Otherwise
        ' the existing row is updated in place.
        If Not blnExisting Then

            strFields = "(AssetID, StorageName, StorageLocation, LicenseType, MediaQuantity, Licenses," & _
            " LicensesDetected, LicenseFiles, LicenseKeys, CheckLicenses)"

            ' Each text value is wrapped as a Unicode literal with its quotes doubled. For
            ' example, O'Neil becomes N'O''Neil'.
            strValues = "(" & intAssetID.ToString & ", " & "N'" & Replace(strStorageName, "'", "''") & "', " & "N'" & Replace(strStorageLocation, "'", "''") & "', " & "N'" & Replace(strLicenseType, "'", "''") & "', " & intMediaQuantity.ToString & ", " & intLicenses.ToString & ", " & intLicensesDetectedExisting.ToString & ", " & "N'" & Replace(strLicenseFiles, "'", "''") & "', " & "N'" & Replace(strLicenseKeys, "'", "''") & "', " & DBBoolean(blnCheckLicenses) & ")"

            strSQL = "INSERT INTO tbl_IxvadorAssets_Agent_Software " & strFields & " VALUES " & strValues
        Else
            ' The UPDATE sets the same columns as the INSERT, except for AssetID, which is used in
            ' the WHERE clause.
            strSQL = "UPDATE tbl_IxvadorAssets_Agent_Software Set StorageName = N'" & Replace(strStorageName, "'", "''") & "', " & _
                "StorageLocation = N'" & Replace(strStorageLocation, "'", "''") & "', " & _
                "LicenseType = N'" & Replace(strLicenseType, "'", "''") & "', " & _
                "MediaQuantity = " & intMediaQuantity.ToString & ", " & _
                "Licenses = " & intLicenses.ToString & ", " & _
                "LicensesDetected = " & intLicensesDetectedExisting.ToString & ", " & _
                "LicenseFiles = N'" & Replace(strLicenseFiles, "'", "''") & "', " & _
                "LicenseKeys = N'" & Replace(strLicenseKeys, "'", "''") & "', " & _
                "CheckLicenses = " & DBBoolean(blnCheckLicenses) & _
                "WHERE AssetID = " & intAssetID.ToString

        End If

        ' ExecuteNonQuery returns the number of rows affected. That count alone decides the
        ' method's result.
        Dim intAffected As Integer = db.ExecuteNonQuery(CommandType.Text, strSQL)
        db = Nothing

        If intAffected > 0 Then blnReturn = True Else blnReturn = False

        Return blnReturn

    End Function
    ''' <summary>
    ''' Returns an empty DataSet with no tables when there are no license files or no matching file
    ''' IDs. Otherwise it returns one table of distinct ClientIDs.
    ''' </summary>
    Public Function SoftwareDistribution() As DataSet
        Dim dsReturn As New DataSet
        Dim strCSV() As String
        Dim intArrayCount As Integer = 0
        Dim strSQL As String = String.Empty
        Dim strTotal As String = String.Empty
        Dim db As SqlDatabase = New SqlDatabase(strConnectionString)
        Dim srcData As SqlDataReader

        Dim dsAssets As DataSet

        strSQL = "SELECT LicenseFiles FROM tbl_IxvadorAssets_Agent_Software WHERE AssetID = " & intAssetID.ToString
        srcData = db.ExecuteReader(CommandType.Text, strSQL)

        If srcData.Read Then
            ' If the asset has no row, strLicenseFiles keeps whatever value it already held from
            ' Get_Details or the property setter.
            If Not IsDBNull(srcData.Item("LicenseFiles")) Then strLicenseFiles = srcData.Item("LicenseFiles") Else strLicenseFiles = ""
        End If

        srcData.Close() 'close the source data reader
        srcData = Nothing

        If strLicenseFiles <> "" Then
            ' split into filenames - to make sure they match the strFilename from the database
            strCSV = Split(strLicenseFiles, ",")
            ' UBound gives the last index, not the count. For example, "a.exe, b.dll" splits into
            ' two entries, UBound is 1, and the loop runs for x = 0 and 1.
            intArrayCount = UBound(strCSV)
            strTotal = ""

            strSQL = "SELECT FileID FROM tbl_IxvadorAssets_Agent_Software_File WHERE (AssetID = " & intAssetID.ToString & ") AND (FileName IN("

            Dim x As Integer
            For x = 0 To intArrayCount
                If strTotal = "" Then
                    ' Trim removes the space after each comma, so the names can match FileName
                    ' exactly. The result for the example is 'a.exe', 'b.dll'.
                    strTotal = "'" & Replace(strCSV(x).Trim, "'", "''") & "'"
                Else
                    strTotal = strTotal & ", '" & Replace(strCSV(x).Trim, "'", "''") & "'"
                End If
            Next
            strSQL = strSQL & strTotal & "))"
            dsAssets = New DataSet
            dsAssets = db.ExecuteDataSet(CommandType.Text, strSQL)

            ' The inventory is queried only when at least one listed file name matched a FileID.
            ' Otherwise dsReturn stays the empty DataSet created at the start.
            If dsAssets.Tables(0).Rows.Count <> 0 Then
                ' we have a valid FileID, check if it is distributed
                strTotal = ""

                strSQL = "SELECT DISTINCT ClientID FROM tbl_IxvadorAssets_Agent_Software_Inventory WHERE (AssetID = " & intAssetID.ToString & ") AND (FileId IN("

                Dim y As Integer
                ' FileIDs are joined without quotes. For example, IDs 12 and 15 give FileId IN(12,
                ' 15).
                For y = 0 To (dsAssets.Tables(0).Rows.Count - 1)
                    If strTotal = "" Then
                        strTotal = CType(dsAssets.Tables(0).Rows(y).Item("FileID"), String)
                    Else
                        strTotal = strTotal & ", " & dsAssets.Tables(0).Rows(y).Item("FileID")
                    End If
                Next
                strSQL = strSQL & strTotal & "))"
                ' DISTINCT gives each client once, even when it holds several of the matched
                ' files.
                dsReturn = db.ExecuteDataSet(CommandType.Text, strSQL)
            End If

            dsAssets.Dispose()
            dsAssets = Nothing

        End If

        db = Nothing

        Return dsReturn

    End Function

    ''' <summary>
    ''' Turns a Boolean into the 1 or 0 literal used for CheckLicenses in the SQL text. It is Shared
    ''' because it uses no instance state.
    ''' </summary>
    Public Shared Function DBBoolean(ByVal blnIn As Boolean) As String
        If blnIn Then Return "1" Else Return "0"
    End Function

End Class
