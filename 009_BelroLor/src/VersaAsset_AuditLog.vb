' Writes one audit entry per asset action to tbl_VersaAssetAuditLog and reads a single entry back
' into the object's properties. Update_AuditLog takes its column values as arguments rather than
' from the properties. It obtains a new AssetActionCount from SystemTools, inserts the row and
' returns that count. Get_AuditLogDetails takes such a count, looks up the matching row with the
' action name and the logging user's names joined in, and fills the private fields so the
' properties expose them. ConnectionString must be set before either method runs, and Region must
' be set before a read if dates are to be formatted for it.
Imports Microsoft.VisualBasic

Public Class VersaAsset_AuditLog

#Region "Class Level Declarations"
    'Set type for connection string
    Dim _strConnectionString As String
    ''' <summary>
    ''' Handed to DateFormatTools in Get_AuditLogDetails and used nowhere else here.
    ''' </summary>
    Dim _intRegionID As Integer
    Dim _intLoggedByID As Int32
    Dim _strLoggedByFirstName As String
    Dim _strLoggedByLastName As String
    Dim _intSiteID As Integer
    Dim _intAssetID As Int32
    Dim _intActionID As Integer
    Dim _strActionName As String
    ''' <summary>
    ''' Holds the date already formatted for display by DateFormatTools, not a raw Date. It stays
    ''' Nothing until a read finds a non-null ActionDate.
    ''' </summary>
    Dim _strActionDate As String
    Dim _strDescription As String

#End Region

#Region "Define Properties"
    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal value As String)
            _strConnectionString = value
        End Set
    End Property

    Public Property LoggedByID() As Int32
        Get
            Return (_intLoggedByID)
        End Get
        Set(ByVal value As Int32)
            _intLoggedByID = value
        End Set
    End Property

    Public Property Region() As Integer
        Get
            Return _intRegionID
        End Get
        Set(ByVal value As Integer)
            _intRegionID = value
        End Set
    End Property

    Public Property LoggedByFirstName() As String
        Get
            Return _strLoggedByFirstName
        End Get
        Set(ByVal value As String)
            _strLoggedByFirstName = value
        End Set
    End Property

    Public Property LoggedByLastName() As String
        Get
            Return _strLoggedByLastName
        End Get
        Set(ByVal value As String)
            _strLoggedByLastName = value
        End Set
    End Property

    Public Property SiteID() As Integer
        Get
            Return _intSiteID
        End Get
        Set(ByVal value As Integer)
            _intSiteID = value
        End Set
    End Property

    Public Property AssetID() As Int32
        Get
            Return (_intAssetID)
        End Get
        Set(ByVal value As Int32)
            _intAssetID = value
        End Set
    End Property

    Public Property ActionID() As Integer
        Get
            Return _intActionID
        End Get
        Set(ByVal value As Integer)
            _intActionID = value
        End Set
    End Property

    Public Property ActionName() As String
        Get
            Return _strActionName
        End Get
        Set(ByVal value As String)
            _strActionName = value
        End Set
    End Property

    Public Property ActionDate() As String
        Get
            Return _strActionDate
        End Get
        Set(ByVal value As String)
            _strActionDate = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _strDescription
        End Get
        Set(ByVal value As String)
            _strDescription = value
        End Set
    End Property

#End Region

#Region " Define Methods "

    ''' <summary>
    ''' Of the object's properties, only ConnectionString is used. Every column value comes from the
    ''' arguments, and the properties are not updated after the insert. The returned
    ''' AssetActionCount is the key that Get_AuditLogDetails later expects.
    ''' </summary>
    Public Function Update_AuditLog(ByVal intAssetID As Integer, ByVal intSiteID As Integer, ByVal intActionID As Integer, ByVal intLoggedByID As Integer, ByVal strActionDesc As String) As Integer

        Dim myDatabase As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        Dim myCommand As String
        Dim myDbCommand As System.Data.Common.DbCommand
        Dim rowsAffected As Integer
        Dim intAssetActionCount As Integer
        Dim intSiteNum As Integer
        Dim mySystemTools As New AlreRen.belroLor.Library.SystemTools

        Dim strColumnNames As String
        Dim strValues As String

        mySystemTools.ConnectionString = _strConnectionString
        ' The new key comes from SystemTools, using the same connection string, before the insert
        ' is built. The value written and the value returned are therefore the same number.
        intAssetActionCount = mySystemTools.Get_NewVersaAssetActionCount


        ' SysReplication stores a single bit for the site: site 3 gives 2^3 = 8, and site 0 gives
        ' 1. The ^ operator yields a Double that is converted to Integer here, so a site ID of 31
        ' or above overflows Integer and throws.
        intSiteNum = (2 ^ intSiteID)

        strColumnNames = "(AssetActionCount, AssetID, SiteID, ActionID, ActionDate, LoggedByID, Description, SysReplication)"
        ' ActionDate is taken from the local clock at insert time, not from the ActionDate
        ' property, and is written as a yyyy/MM/dd HH:mm:ss literal. Only Description goes in as a
        ' parameter.
        strValues = "(" & CStr(intAssetActionCount) & ", " & CStr(intAssetID) & ", " & CStr(intSiteID) & ", " & CStr(intActionID) & ", '" & Format(Now(), "yyyy/MM/dd HH:mm:ss") & "', " & CStr(intLoggedByID) & ", @Description, " & CStr(intSiteNum) & ")"

        myDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(_strConnectionString)
        myCommand = "INSERT INTO tbl_VersaAssetAuditLog " & strColumnNames & " VALUES " & strValues
        myDbCommand = myDatabase.GetSqlStringCommand(myCommand)
        ' A Nothing description is stored as an empty string rather than NULL.
        myDatabase.AddInParameter(myDbCommand, "@Description", DbType.String, If(strActionDesc, ""))
        rowsAffected = myDatabase.ExecuteNonQuery(myDbCommand)
        myDatabase = Nothing

        ' The count is returned regardless of rowsAffected. A database failure surfaces only as an
        ' exception from ExecuteNonQuery.
        Return intAssetActionCount

    End Function


    ''' <summary>
    ''' Returns True and loads the fields from the first row whose AssetActionCount matches. Returns
    ''' False and leaves every field unchanged when no row matches.
    ''' </summary>
    Public Function Get_AuditLogDetails(ByVal intAssetActionCount As Int32) As Boolean
        Dim myDatabase As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        Dim myCommand As String
        Dim myDataReader As System.Data.SqlClient.SqlDataReader
        Dim myDateFormatTools As New AlreRen.belroLor.Library.DateFormatTools
        Dim result As Boolean = False

        ' Region must be copied before any date is formatted, since DisplayFormat is called on
        ' this instance during the read.
        myDateFormatTools.Region = _intRegionID

        myDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(_strConnectionString)
        myCommand = "SELECT dbo.tbl_VersaAssetAuditLog.AssetID, dbo.tbl_VersaAssetAuditLog.SiteID, dbo.tbl_VersaAssetAuditLog.ActionID, dbo.tbl_VersaAssetAuditLog.ActionDate, dbo.tbl_VersaAssetAuditLog.LoggedByID, dbo.tbl_VersaAssetAuditLog.Description, dbo.tbl_Users.FirstName, dbo.tbl_Users.LastName, dbo.tbl_VersaAssetActions.ActionName"
        ' The outer joins keep the log row even when its action or user has no match in the lookup
        ' tables. Those names then arrive as DBNull and become empty strings below.
        myCommand = myCommand & " FROM dbo.tbl_VersaAssetAuditLog LEFT OUTER JOIN dbo.tbl_VersaAssetActions ON dbo.tbl_VersaAssetAuditLog.ActionID = dbo.tbl_VersaAssetActions.ActionID LEFT OUTER JOIN dbo.tbl_Users ON dbo.tbl_VersaAssetAuditLog.LoggedByID = dbo.tbl_Users.UserID"
        myCommand = myCommand & " WHERE AssetActionCount = " & CStr(intAssetActionCount)
        myDataReader = myDatabase.ExecuteReader(CommandType.Text, myCommand)
        Try
            If myDataReader.Read Then
                result = True
                ' AssetID, ActionID and LoggedByID are converted without a DBNull check, so a NULL
                ' in any of them throws InvalidCastException. SiteID, by contrast, falls back to
                ' 0.
                _intAssetID = CInt(myDataReader("AssetID"))
                If Not IsDBNull((myDataReader("SiteID"))) Then
                    _intSiteID = CInt(myDataReader("SiteID"))
                Else
                    _intSiteID = 0
                End If
                _intActionID = CInt(myDataReader("ActionID"))
                ' A NULL ActionDate leaves _strActionDate holding whatever an earlier read put
                ' there, unlike the text columns, which are reset to empty.
                If Not IsDBNull((myDataReader("ActionDate"))) Then
                    _strActionDate = myDateFormatTools.DisplayFormat(CDate(myDataReader("ActionDate")))
                End If
                _intLoggedByID = CInt(myDataReader("LoggedByID"))
                If Not IsDBNull((myDataReader("FirstName"))) Then
                    _strLoggedByFirstName = CStr(myDataReader("FirstName"))
                Else
                    _strLoggedByFirstName = ""
                End If
                If Not IsDBNull((myDataReader("LastName"))) Then
                    _strLoggedByLastName = CStr(myDataReader("LastName"))
                Else
                    _strLoggedByLastName = ""
                End If
                If Not IsDBNull((myDataReader("ActionName"))) Then
                    _strActionName = CStr(myDataReader("ActionName"))
                Else
                    _strActionName = ""
                End If
                If Not IsDBNull((myDataReader("Description"))) Then
                    _strDescription = CStr(myDataReader("Description"))
                Else
                    _strDescription = ""
                End If
            End If
        Finally
            ' Closes the reader even if a conversion above throws. The reader is opened before the
            ' Try, so a failing query never reaches this line.
            myDataReader.Close()
        End Try
        myDataReader = Nothing
        myDatabase = Nothing

        Return result

    End Function


#End Region
End Class
