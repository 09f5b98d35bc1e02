' Loads and saves per-asset software licensing records, and loads SNMP printer details, from a SQL
' Server database through the Enterprise Library SqlDatabase wrapper. A caller sets
' ConnectionString and AssetID, plus ProductID where the class uses it, through properties. It
' then calls Get_Details to fill the other properties from one table row. The two software classes
' can also call Set_Details, which writes those properties back as an INSERT or an UPDATE. SQL
' text is built by concatenation, with embedded quotes doubled and booleans rendered as 1 or 0 by
' DBBoolean. The single-asset class can also turn its stored comma-separated license file names
' into the set of clients holding those files.
Imports System.Data.SqlClient

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

''' <summary>
''' Holds the licensing settings of one software asset, keyed by AssetID, together with the name and
''' version of a product keyed by ProductID. The two keys are looked up independently, so both must
''' be set before Get_Details or SoftwareDistribution for a full result.
''' </summary>
Public Class VersaAsset_SMS_Software_Details

#Region " Class Objects "

    ' Local Objects
    Private strConnectionString As String

    ' Summary Level Properties
    Private intAssetID As Int32

    ' Detail Level Properties
    Private intProductID As Int32
    Private strProductName As String
    Private strProductVersion As String
    Private strStorageName As String
    Private strStorageLocation As String
    Private strLicenseType As String
    ''' <summary>
    ''' Comma-separated file names; SoftwareDistribution splits this on commas, trims each name and
    ''' matches it against SoftwareFile.FileName, and also overwrites it with the stored value.
    ''' </summary>
    Private strLicenseFiles As String
    Private strLicenseKeys As String
    Private intMediaQuantity As Int32
    Private intLicenses As Int32
    ''' <summary>
    ''' Filled only from the database by Get_Details; Set_Details declares a local of the same name,
    ''' so it writes back the stored count rather than this field.
    ''' </summary>
    Private intLicensesDetected As Int32
    Private blnCheckLicenses As Boolean

#End Region

#Region " Properties "

    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get

        Set(ByVal value As String)
            strConnectionString = value
        End Set
    End Property

    Public Property AssetID() As Int32
        Get
            Return intAssetID
        End Get

        Set(ByVal value As Int32)
            intAssetID = value
        End Set
    End Property

    Public Property [ProductID]() As Int32
        Get
            Return intProductID
        End Get

        Set(ByVal Value As Int32)
            intProductID = Value
        End Set
    End Property

	''' <summary>
	''' Read-only because only Get_Details fills it, from the SoftwareProduct table by ProductID;
	''' Set_Details never writes product name or version for this class.
	''' </summary>
	Public ReadOnly Property [ProductName]() As String
		Get
			Return strProductName
		End Get
	End Property

	Public ReadOnly Property [ProductVersion]() As String
		Get
			Return strProductVersion
		End Get
	End Property

	Public Property [StorageLocation]() As String
		Get
			Return strStorageLocation
		End Get

		Set(ByVal Value As String)
			strStorageLocation = Value
		End Set
	End Property

	Public Property [StorageName]() As String
		Get
			Return strStorageName
		End Get

		Set(ByVal Value As String)
			strStorageName = Value
		End Set
	End Property

	Public Property [LicenseType]() As String
		Get
			Return strLicenseType
		End Get

		Set(ByVal Value As String)
			strLicenseType = Value
		End Set
	End Property

	Public Property [LicenseFiles]() As String
		Get
			Return strLicenseFiles
		End Get

		Set(ByVal Value As String)
			strLicenseFiles = Value
		End Set
	End Property

	Public Property [LicenseKeys]() As String
		Get
			Return strLicenseKeys
		End Get

		Set(ByVal Value As String)
			strLicenseKeys = Value
		End Set
	End Property

	Public Property [MediaQuantity]() As Int32
		Get
			Return intMediaQuantity
		End Get

		Set(ByVal Value As Int32)
			intMediaQuantity = Value
		End Set
	End Property

	''' <summary>
	''' Read-only so callers cannot change it; Set_Details preserves whatever count is already
	''' stored for the asset.
	''' </summary>
	Public ReadOnly Property [LicensesDetected]() As Int32
		Get
			Return intLicensesDetected
		End Get
	End Property


	Public Property [Licenses]() As Int32
		Get
			Return intLicenses
		End Get

		Set(ByVal Value As Int32)
			intLicenses = Value
		End Set
	End Property

	Public Property [CheckLicenses]() As Boolean
		Get
			Return blnCheckLicenses
		End Get

		Set(ByVal Value As Boolean)
			blnCheckLicenses = Value
		End Set
	End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Runs two queries in turn, first the product row by ProductID and then the asset row by
    ''' AssetID, and copies non-NULL columns into the fields.
    ''' </summary>
    Public Overloads Function Get_Details() As Boolean

        Dim dbVersa As SqlDatabase
        Dim drVersa As SqlDataReader
        Dim strSQL As String
        Dim blnExists As Boolean = False

        ' A fresh SqlDatabase is built from the connection string on every call; nothing is kept
        ' open between method calls.
        dbVersa = New SqlDatabase(strConnectionString)
		' If no SoftwareProduct row matches, for example when ProductID is still 0, name and
		' version keep their earlier values and the asset query below still runs.
		strSQL = "SELECT ProductName, ProductVersion " & _
		"FROM SoftwareProduct " & _
		"WHERE ProductId = " & intProductID.ToString
		drVersa = dbVersa.ExecuteReader(CommandType.Text, strSQL)
		' Only the first returned row is read.
		If drVersa.Read Then
			blnExists = True
			' NULL string columns leave the field unchanged instead of clearing it, unlike the
			' numeric columns below, which reset to 0 or False.
			If Not IsDBNull(drVersa("ProductName")) Then
				strProductName = drVersa("ProductName")
			End If
			If Not IsDBNull(drVersa("ProductVersion")) Then
				strProductVersion = drVersa("ProductVersion")
			End If
		End If
		' The first reader is closed before the second ExecuteReader reuses the variable.
		drVersa.Close()

        ' Initialize local variables
        strSQL = "SELECT StorageName, StorageLocation, LicenseType, Licenses, LicensesDetected, LicenseFiles, LicenseKeys, MediaQuantity, CheckLicenses " & _
        "FROM tbl_VersaAsset_SMS_Software " & _
        "WHERE AssetID = " & intAssetID.ToString
        drVersa = dbVersa.ExecuteReader(CommandType.Text, strSQL)
        ' blnExists is set by either query, so True means the product row or the asset row was
        ' found. For example, a valid ProductID with no asset row still returns True.
        If drVersa.Read Then
            blnExists = True
            If Not IsDBNull(drVersa("StorageName")) Then
                strStorageName = drVersa("StorageName")
            End If
            If Not IsDBNull(drVersa("StorageLocation")) Then
                strStorageLocation = drVersa("StorageLocation")
            End If
            If Not IsDBNull(drVersa("LicenseType")) Then
                strLicenseType = drVersa("LicenseType")
            End If
            If Not IsDBNull(drVersa("LicenseFiles")) Then
                strLicenseFiles = drVersa("LicenseFiles")
            End If
            If Not IsDBNull(drVersa("LicenseKeys")) Then
                strLicenseKeys = drVersa("LicenseKeys")
            End If
            ' NULL numeric columns become 0, so a stale value from an earlier load never survives.
            If Not IsDBNull(drVersa("Licenses")) Then
                intLicenses = drVersa("Licenses")
            Else
                intLicenses = 0
            End If
            If Not IsDBNull(drVersa("LicensesDetected")) Then
                intLicensesDetected = drVersa("LicensesDetected")
            Else
                intLicensesDetected = 0
            End If
            If Not IsDBNull(drVersa("MediaQuantity")) Then
                intMediaQuantity = drVersa("MediaQuantity")
            Else
                intMediaQuantity = 0
            End If
            If Not IsDBNull(drVersa("CheckLicenses")) Then
                blnCheckLicenses = drVersa("CheckLicenses")
            Else
                blnCheckLicenses = False
            End If
        End If
        drVersa.Close()
        drVersa = Nothing

        dbVersa = Nothing

        ' False only when neither the product nor the asset row exists.
        Return blnExists

    End Function

    ''' <summary>
    ''' Decides between INSERT and UPDATE by first looking for the asset row, then writes every
    ''' editable property in one statement and reports whether any row changed.
    ''' </summary>
    Public Overloads Function Set_Details() As Boolean

        Dim dbVersa As SqlDatabase
        Dim drVersa As SqlDataReader
        Dim strSQL As String
        Dim blnExists As Boolean = False
        Dim intRowsAffected As Integer
        ' This local hides the field of the same name, so below it holds the stored
        ' LicensesDetected value and not the one loaded by Get_Details.
        Dim intLicensesDetected As Integer

        dbVersa = New SqlDatabase(strConnectionString)

        ' Initialize local variables
        strSQL = "SELECT LicensesDetected " & _
        "FROM tbl_VersaAsset_SMS_Software " & _
        "WHERE AssetID = " & intAssetID.ToString
        drVersa = dbVersa.ExecuteReader(CommandType.Text, strSQL)
        ' Reset to 0 so that a new row is inserted with a detected count of 0.
        intLicensesDetected = 0
        If drVersa.Read Then
            blnExists = True
            If Not IsDBNull(drVersa("LicensesDetected")) Then
                intLicensesDetected = drVersa("LicensesDetected")
            End If
        End If
        drVersa.Close()
        drVersa = Nothing

        ' No row for this AssetID, so a new row is inserted carrying all the current property
        ' values.
        If Not blnExists Then
            Dim strIntoFields As String = "(AssetID, StorageName, StorageLocation, LicenseType, MediaQuantity, Licenses, LicensesDetected, LicenseFiles, LicenseKeys, CheckLicenses)"
            ' Each string is wrapped as a Unicode N'...' literal with single quotes doubled, for
            ' example a StorageName of O'Brien becomes N'O''Brien'; DBBoolean turns the flag into
            ' 1 or 0.
            Dim strValueClause As String = "(" & intAssetID.ToString & ", N'" & _
            Replace(strStorageName, "'", "''") & "', N'" & _
            Replace(strStorageLocation, "'", "''") & "', N'" & _
            Replace(strLicenseType, "'", "''") & "', " & intMediaQuantity.ToString & ", " & intLicenses.ToString & ", " & intLicensesDetected.ToString & ", N'" & Replace(strLicenseFiles, "'", "''") & "', N'" & Replace(strLicenseKeys, "'", "''") & "', " & DBBoolean(blnCheckLicenses) & ")"
            strSQL = "INSERT INTO tbl_VersaAsset_SMS_Software " & strIntoFields & " VALUES " & strValueClause
        Else
            ' The existing row is overwritten column by column; LicensesDetected is written back
            ' with the value just read, so it stays as stored.
            strSQL = "UPDATE tbl_VersaAsset_SMS_Software Set " & _
            "StorageName = N'" & Replace(strStorageName, "'", "''") & "', " & _
            "StorageLocation = N'" & Replace(strStorageLocation, "'", "''") & "', " & _
            "LicenseType = N'" & Replace(strLicenseType, "'", "''") & "', " & _
            "MediaQuantity = " & intMediaQuantity.ToString & ", " & _
            "Licenses = " & intLicenses.ToString & ", " & _
            "LicensesDetected = " & intLicensesDetected.ToString & ", " & _
            "LicenseFiles = N'" & Replace(strLicenseFiles, "'", "''") & "', " & _
            "LicenseKeys = N'" & Replace(strLicenseKeys, "'", "''") & "', " & _
            "CheckLicenses = " & DBBoolean(blnCheckLicenses) & _
            "WHERE AssetID = " & intAssetID.ToString
        End If

        ' ExecuteNonQuery returns the number of rows the INSERT or UPDATE touched.
        intRowsAffected = dbVersa.ExecuteNonQuery(CommandType.Text, strSQL)

        dbVersa = Nothing

        ' True when at least one row was written; an UPDATE that matches no row gives 0 and so
        ' False.
        If intRowsAffected > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Looks up which clients hold the asset's license files: file names become FileIds in
    ''' SoftwareFile, and FileIds become distinct ClientIds in SoftwareInventory, both limited to
    ''' ProductID. The result is a DataSet with one table of ClientId values, or an empty DataSet
    ''' with no tables when nothing matches.
    ''' </summary>
    Public Function SoftwareDistribution() As DataSet

        Dim dbVersa As SqlDatabase
        Dim drVersa As SqlDataReader
        Dim strSQL As String
        Dim blnExists As Boolean = False
        Dim datVersaDataSet As New DataSet
        Dim intLoop As Integer
        Dim intUbound As Integer
        Dim strIDList As String
        Dim arrFileList() As String

        dbVersa = New SqlDatabase(strConnectionString)

        ' Initialize local variables
        strSQL = "SELECT LicenseFiles " & _
        "FROM tbl_VersaAsset_SMS_Software " & _
        "WHERE AssetID = " & intAssetID.ToString
        ' Reloads LicenseFiles from the asset row, replacing the field, so the LicenseFiles
        ' property afterwards shows the stored value.
        drVersa = dbVersa.ExecuteReader(CommandType.Text, strSQL)
        If drVersa.Read Then
            blnExists = True
            If Not IsDBNull(drVersa("LicenseFiles")) Then
                strLicenseFiles = drVersa("LicenseFiles")
            Else
                ' A NULL column is treated as no files. When no row exists at all, the field keeps
                ' whatever it held before this call.
                strLicenseFiles = ""
            End If
        End If
        drVersa.Close()
        drVersa = Nothing

        ' VB's string = treats Nothing as equal to "", so a field never loaded also skips the
        ' lookups and an empty DataSet is returned.
        If Not strLicenseFiles = "" Then

            ' For example "setup.exe, lic.dat" splits into "setup.exe" and " lic.dat"; trimming
            ' and quoting below gives FileName IN('setup.exe', 'lic.dat').
            arrFileList = Split(strLicenseFiles, ",")
            intUbound = UBound(arrFileList)
            strIDList = ""

            ' Create ID list based on name string
            strSQL = "SELECT FileId FROM SoftwareFile WHERE (ProductId = " & intProductID.ToString & ") AND (FileName IN("
            ' The first name starts the list and each later name is appended after a comma, with
            ' embedded quotes doubled.
            For intLoop = 0 To intUbound

                If strIDList = "" Then
                    strIDList = "'" & Replace(arrFileList(intLoop).Trim, "'", "''") & "'"
                Else
                    strIDList = strIDList & ", '" & Replace(arrFileList(intLoop).Trim, "'", "''") & "'"
                End If

            Next
            strSQL = strSQL & strIDList & "))"

            Dim dtsFileNames As New DataSet
            ' The result table holds one FileId row for each SoftwareFile entry whose name
            ' matched.
            dtsFileNames = dbVersa.ExecuteDataSet(CommandType.Text, strSQL)
            ' With no matching files the second query is skipped, since an empty IN() list would
            ' not be valid SQL.
            If dtsFileNames.Tables(0).Rows.Count <> 0 Then

                ' Create ID list based on previously gathered names
                strIDList = ""
                strSQL = "SELECT DISTINCT ClientId FROM SoftwareInventory WHERE (ProductId = " & intProductID.ToString & ") AND (FileId IN("
                For intLoop = 0 To dtsFileNames.Tables(0).Rows.Count - 1
                    If strIDList = "" Then
                        ' FileId values are numeric, so they are joined unquoted, for example 12
                        ' and 40 give FileId IN(12, 40).
                        strIDList = dtsFileNames.Tables(0).Rows(intLoop).Item("FileId")
                    Else
                        strIDList = strIDList & ", " & dtsFileNames.Tables(0).Rows(intLoop).Item("FileId")
                    End If
                Next
                strSQL = strSQL & strIDList & "))"

                ' Execute SQL command for main record set
                datVersaDataSet = dbVersa.ExecuteDataSet(CommandType.Text, strSQL)

            End If

            ' Only the intermediate file-ID DataSet is disposed; the returned DataSet is left to
            ' the caller.
            dtsFileNames.Dispose()
            dtsFileNames = Nothing

        End If

        dbVersa = Nothing

        Return datVersaDataSet

    End Function

    ''' <summary>
    ''' Converts a Boolean into the bit literal used in the generated SQL: True gives "1" and False
    ''' gives "0".
    ''' </summary>
    Public Shared Function DBBoolean(ByVal blnIn As Boolean) As String

        If blnIn Then
            Return "1"
        Else
            Return "0"
        End If

    End Function

#End Region

End Class
''' <summary>
''' Holds licensing settings for a software group asset, all in one row of
''' tbl_VersaAsset_SMS_Software_Group keyed by AssetID. Unlike the single-asset class, product name
''' and version are stored in the group row and are writable, and there is no license file list or
''' client lookup.
''' </summary>
Public Class VersaAsset_SMS_Software_Group_Details

#Region " Class Objects "

    ' Local Objects
    Private strConnectionString As String

    ' Summary Level Properties
    Private intAssetID As Int32

    ' Detail Level Properties
    Private intProductID As Int32
    Private strProductName As String
    Private strProductVersion As String
    Private strStorageName As String
    Private strStorageLocation As String
    Private strLicenseType As String
    Private strLicenseKeys As String
    Private intMediaQuantity As Int32
    Private intLicenses As Int32
    Private intLicensesDetected As Int32
    Private blnCheckLicenses As Boolean

#End Region

#Region " Properties "

    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get

        Set(ByVal value As String)
            strConnectionString = value
        End Set
    End Property

    Public Property AssetID() As Int32
        Get
            Return intAssetID
        End Get

        Set(ByVal value As Int32)
            intAssetID = value
        End Set
    End Property

    Public Property [ProductID]() As Int32
        Get
            Return intProductID
        End Get

        Set(ByVal Value As Int32)
            intProductID = Value
        End Set
    End Property

	''' <summary>
	''' Writable here because Set_Details stores it in the group row, unlike the read-only
	''' single-asset counterpart.
	''' </summary>
	Public Property [ProductName]() As String
		Get
			Return strProductName
		End Get

		Set(ByVal Value As String)
			strProductName = Value
		End Set
	End Property

	Public Property [ProductVersion]() As String
		Get
			Return strProductVersion
		End Get

		Set(ByVal Value As String)
			strProductVersion = Value
		End Set
	End Property

	Public Property [StorageLocation]() As String
		Get
			Return strStorageLocation
		End Get

		Set(ByVal Value As String)
			strStorageLocation = Value
		End Set
	End Property

	Public Property [StorageName]() As String
		Get
			Return strStorageName
		End Get

		Set(ByVal Value As String)
			strStorageName = Value
		End Set
	End Property

	Public Property [LicenseType]() As String
		Get
			Return strLicenseType
		End Get

		Set(ByVal Value As String)
			strLicenseType = Value
		End Set
	End Property

	Public Property [LicenseKeys]() As String
		Get
			Return strLicenseKeys
		End Get

		Set(ByVal Value As String)
			strLicenseKeys = Value
		End Set
	End Property

	Public Property [MediaQuantity]() As Int32
		Get
			Return intMediaQuantity
		End Get

		Set(ByVal Value As Int32)
			intMediaQuantity = Value
		End Set
	End Property

	''' <summary>
	''' Read-only; filled by Get_Details and kept unchanged in the database by Set_Details.
	''' </summary>
	Public ReadOnly Property [LicensesDetected]() As Int32
		Get
			Return intLicensesDetected
		End Get
	End Property

	Public Property [Licenses]() As Int32
		Get
			Return intLicenses
		End Get

		Set(ByVal Value As Int32)
			intLicenses = Value
		End Set
	End Property

	Public Property [CheckLicenses]() As Boolean
		Get
			Return blnCheckLicenses
		End Get

		Set(ByVal Value As Boolean)
			blnCheckLicenses = Value
		End Set
	End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' A single query by AssetID fills every property. NULL strings keep earlier values, while NULL
    ''' numbers and flags reset to 0 or False; the method returns whether the row exists.
    ''' </summary>
    Public Overloads Function Get_Details() As Boolean

        Dim dbVersa As SqlDatabase
        Dim drVersa As SqlDataReader
        Dim strSQL As String
        Dim blnExists As Boolean = False

        dbVersa = New SqlDatabase(strConnectionString)
        strSQL = "SELECT ProductName, ProductVersion, StorageName, StorageLocation, LicenseType, Licenses, LicensesDetected, LicenseKeys, MediaQuantity, CheckLicenses " & _
        "FROM tbl_VersaAsset_SMS_Software_Group " & _
        "WHERE AssetID = " & intAssetID.ToString
        drVersa = dbVersa.ExecuteReader(CommandType.Text, strSQL)
        If drVersa.Read Then
            blnExists = True
            ' ProductName and ProductVersion come from the group row itself, and ProductID plays
            ' no part in this lookup.
            If Not IsDBNull(drVersa("ProductName")) Then
                strProductName = drVersa("ProductName")
            End If
            If Not IsDBNull(drVersa("ProductVersion")) Then
                strProductVersion = drVersa("ProductVersion")
            End If
            If Not IsDBNull(drVersa("StorageName")) Then
                strStorageName = drVersa("StorageName")
            End If
            If Not IsDBNull(drVersa("StorageLocation")) Then
                strStorageLocation = drVersa("StorageLocation")
            End If
            If Not IsDBNull(drVersa("LicenseType")) Then
                strLicenseType = drVersa("LicenseType")
            End If
            If Not IsDBNull(drVersa("LicenseKeys")) Then
                strLicenseKeys = drVersa("LicenseKeys")
            End If
            If Not IsDBNull(drVersa("Licenses")) Then
                intLicenses = drVersa("Licenses")
            Else
                intLicenses = 0
            End If
            If Not IsDBNull(drVersa("LicensesDetected")) Then
                intLicensesDetected = drVersa("LicensesDetected")
            Else
                intLicensesDetected = 0
            End If
            If Not IsDBNull(drVersa("MediaQuantity")) Then
                intMediaQuantity = drVersa("MediaQuantity")
            Else
                intMediaQuantity = 0
            End If
            If Not IsDBNull(drVersa("CheckLicenses")) Then
                blnCheckLicenses = drVersa("CheckLicenses")
            Else
                blnCheckLicenses = False
            End If
        End If
        drVersa.Close()
        drVersa = Nothing

        dbVersa = Nothing

        Return blnExists

    End Function

    ''' <summary>
    ''' Same insert-or-update pattern as the single-asset Set_Details, applied to the group table
    ''' and also writing ProductName and ProductVersion.
    ''' </summary>
    Public Overloads Function Set_Details() As Boolean

        Dim dbVersa As SqlDatabase
        Dim drVersa As SqlDataReader
        Dim strSQL As String
        Dim blnExists As Boolean = False
        Dim intRowsAffected As Integer
        ' Hides the field of the same name, so the stored detected count is carried into the
        ' INSERT or UPDATE and never changed by callers.
        Dim intLicensesDetected As Integer

        dbVersa = New SqlDatabase(strConnectionString)

        ' Initialize local variables
        strSQL = "SELECT LicensesDetected " & _
        "FROM tbl_VersaAsset_SMS_Software_Group " & _
        "WHERE AssetID = " & intAssetID.ToString
        drVersa = dbVersa.ExecuteReader(CommandType.Text, strSQL)
        ' Defaults to 0 for a newly inserted group row.
        intLicensesDetected = 0
        If drVersa.Read Then
            blnExists = True
            If Not IsDBNull(drVersa("LicensesDetected")) Then
                intLicensesDetected = drVersa("LicensesDetected")
            End If
        End If
        drVersa.Close()
        drVersa = Nothing

        If Not blnExists Then
            Dim strIntoFields As String = "(AssetID, ProductName, ProductVersion, StorageName, StorageLocation, LicenseType, MediaQuantity, Licenses, LicensesDetected, LicenseKeys, CheckLicenses)"
            ' String values become N'...' literals with quotes doubled, numbers are written with
            ' ToString, and the flag goes through DBBoolean in the same column order as
            ' strIntoFields.
            Dim strValueClause As String = "(" & intAssetID.ToString & ", N'" & _
                        Replace(strProductName, "'", "''") & "', N'" & _
						Replace(strProductVersion, "'", "''") & "', N'" & _
                        Replace(strStorageName, "'", "''") & "', N'" & _
                        Replace(strStorageLocation, "'", "''") & "', N'" & _
                        Replace(strLicenseType, "'", "''") & "', " & _
                        intMediaQuantity.ToString & ", " & _
                        intLicenses.ToString & ", " & _
                        intLicensesDetected.ToString & ", N'" & _
                        Replace(strLicenseKeys, "'", "''") & "', " & _
                        DBBoolean(blnCheckLicenses) & ")"
            strSQL = "INSERT INTO tbl_VersaAsset_SMS_Software_Group " & strIntoFields & " VALUES " & strValueClause
        Else
            ' Overwrites every editable column of the existing group row; LicensesDetected is
            ' rewritten with the value just read.
            strSQL = "UPDATE tbl_VersaAsset_SMS_Software_Group Set " & _
            "ProductName = N'" & Replace(strProductName, "'", "''") & "', " & _
            "ProductVersion = N'" & Replace(strProductVersion, "'", "''") & "', " & _
            "StorageName = N'" & Replace(strStorageName, "'", "''") & "', " & _
            "StorageLocation = N'" & Replace(strStorageLocation, "'", "''") & "', " & _
            "LicenseType = N'" & Replace(strLicenseType, "'", "''") & "', " & _
            "MediaQuantity = " & intMediaQuantity.ToString & ", " & _
            "Licenses = " & intLicenses.ToString & ", " & _
            "LicensesDetected = " & intLicensesDetected.ToString & ", " & _
            "LicenseKeys = N'" & Replace(strLicenseKeys, "'", "''") & "', " & _
            "CheckLicenses = " & DBBoolean(blnCheckLicenses) & _
            "WHERE AssetID = " & intAssetID.ToString
        End If

        intRowsAffected = dbVersa.ExecuteNonQuery(CommandType.Text, strSQL)
        dbVersa = Nothing

        ' True when the statement changed at least one row.
        If intRowsAffected > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Same 1 or 0 conversion as the single-asset class, repeated so this class does not depend on
    ''' it.
    ''' </summary>
    Public Shared Function DBBoolean(ByVal blnIn As Boolean) As String

        If blnIn Then
            Return "1"
        Else
            Return "0"
        End If

    End Function

#End Region

End Class
''' <summary>
''' Read-only view of a printer asset's SNMP-reported data, loaded by AssetID from
''' tbl_VersaAsset_SNMP_Printer; it has no method that writes back.
''' </summary>
Public Class VersaAsset_SNMP_Printer_Details

#Region " Class Objects "

    ' Local Objects
    Private strConnectionString As String

    ' Summary Level Properties
    Private intAssetID As Int32

    ' Detail Level Properties
    Private strDeviceName As String
    Private strIPAddress As String
    Private intTotalPageCount As Int32
    Private strDeviceSpeed As String

#End Region

#Region " Properties "

    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get

        Set(ByVal value As String)
            strConnectionString = value
        End Set
    End Property

    Public Property AssetID() As Int32
        Get
            Return intAssetID
        End Get

        Set(ByVal value As Int32)
            intAssetID = value
        End Set
    End Property

    Public Property [DeviceName]() As String
        Get
            Return strDeviceName
        End Get

        Set(ByVal Value As String)
            strDeviceName = Value
        End Set
    End Property

    Public Property [IPAddress]() As String
        Get
            Return strIPAddress
        End Get

        Set(ByVal Value As String)
            strIPAddress = Value
        End Set
    End Property

    Public Property [TotalPageCount]() As Int32
        Get
            Return intTotalPageCount
        End Get

        Set(ByVal Value As Int32)
            intTotalPageCount = Value
        End Set
    End Property

    Public Property [DeviceSpeed]() As String
        Get
            Return strDeviceSpeed
        End Get

        Set(ByVal Value As String)
            strDeviceSpeed = Value
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Reads one printer row by AssetID and returns whether it exists. The properties are settable,
    ''' but their values are never saved by this class.
    ''' </summary>
    Public Overloads Function Get_Details() As Boolean

        Dim dbVersa As SqlDatabase
        Dim drVersa As SqlDataReader
        Dim strSQL As String
        Dim blnExists As Boolean = False

        dbVersa = New SqlDatabase(strConnectionString)
        ' Only the first matching row is used if several share the AssetID.
        strSQL = "SELECT DeviceName, IPAddress, TotalPageCount, DeviceSpeed " & _
        "FROM tbl_VersaAsset_SNMP_Printer " & _
        "WHERE AssetID = " & intAssetID.ToString
        drVersa = dbVersa.ExecuteReader(CommandType.Text, strSQL)
        If drVersa.Read Then
            blnExists = True
            ' NULL text columns leave the current property value as it was.
            If Not IsDBNull(drVersa("DeviceName")) Then
                strDeviceName = drVersa("DeviceName")
            End If
            If Not IsDBNull(drVersa("IPAddress")) Then
                strIPAddress = drVersa("IPAddress")
            End If
            If Not IsDBNull(drVersa("DeviceSpeed")) Then
                strDeviceSpeed = drVersa("DeviceSpeed")
            End If
            ' A NULL page count becomes 0 rather than keeping an earlier value.
            If Not IsDBNull(drVersa("TotalPageCount")) Then
                intTotalPageCount = drVersa("TotalPageCount")
            Else
                intTotalPageCount = 0
            End If
        End If
        drVersa.Close()
        drVersa = Nothing

        dbVersa = Nothing

        ' False means no printer row exists for this AssetID, and every property keeps its
        ' previous value.
        Return blnExists

    End Function

#End Region

End Class
