' An administrator page for listing, creating, editing and deleting custom tabs (rows of
' tbl_CustomControls) and the field definitions that belong to each tab (rows of
' tbl_CustomControlFields). CustomTab and CustomFieldDetails each wrap one row: a Get method loads
' it by its key columns, and a Set method asks IsUpdate whether the row exists and then runs an
' UPDATE or an INSERT. Field definitions reach the browser as comma-joined JSON objects built from
' CustomFieldJSON. They come back as posted form values named hdnData_001, hdnData_002 and so on,
' which SaveCustomTab deserializes after deleting the tab's stored field rows. Hidden fields such
' as hdnControlID, hdnTypeID, hdnTabID, hdnSaveMe, hdnDeleteMe and hdnMaxNumControls carry the
' tab's keys and the pending action from one postback to the next.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationManager
Imports System.Web.UI
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports System.Management
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json

Imports System.Web.UI.WebControls

''' <summary>
''' Page code-behind; Page_Load rejects anyone who is not an administrator before any data is read
''' or written, then loads, saves or deletes according to the query string or the hidden fields
''' posted back.
''' </summary>
Public Class manage_custom_tab
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Supplies the connection string used for every query on the page and the system labels shown
    ''' in the tab type list and grid.
    ''' </summary>
    Public oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Field initializers run in declaration order, so oGlobalSettings must stay declared above
    ''' this line or the connection string would be read from an uncreated object.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.ConnectionString
    Dim oSecurity As New SecurityCheck
    ''' <summary>
    ''' Holds the user ID reported by the security check once it passes; it stays -1 until then.
    ''' </summary>
    Dim intReqUserID As Integer = -1

    'object type
    Public Class CustomTab

        ''' <summary>
        ''' Each CustomTab maps one tbl_CustomControls row identified by ControlID, ParentTypeID
        ''' (held in TabType) and TabID; ConnectionString must be set before GetCustomTab,
        ''' SetCustomTab, IsUpdate or GetNextTabID is called, because each of them opens its own
        ''' SqlDatabase with it.
        ''' </summary>
        Private _ConnectionString As String = String.Empty
        Property ConnectionString As String
            Get
                Return _ConnectionString
            End Get
            Set(value As String)
                _ConnectionString = value
            End Set
        End Property

        'types
        Private _ControlID As Integer = 0
        ''' <summary>
        ''' Identity of the row; a new row gets its value from the database, and SetCustomTab copies
        ''' that value back here after the insert.
        ''' </summary>
        Property ControlID As Integer
            Get
                Return _ControlID
            End Get
            Set(value As Integer)
                _ControlID = value
            End Set
        End Property

        'Default User Control for belroLor
        Private _ControlFilePath As String = "~/Controls/CustomControls/CustomContact1.ascx"
        ''' <summary>
        ''' Written only by the INSERT in SetCustomTab (as ControlPath); the page never assigns it,
        ''' so every new tab row receives this default path.
        ''' </summary>
        Property ControlFilePath As String
            Get
                Return _ControlFilePath
            End Get
            Set(value As String)
                _ControlFilePath = value
            End Set
        End Property

        ''' <summary>
        ''' Has no property, so the value written to DefaultTabName on insert is the same for every
        ''' tab.
        ''' </summary>
        Private _DefaultTabName As String = "Custom Tab"

        Private _TabID As Integer = 0
        ''' <summary>
        ''' A value of -1 makes SetCustomTab allocate the next free number for the tab type through
        ''' GetNextTabID before saving.
        ''' </summary>
        Property TabID As Integer
            Get
                Return _TabID
            End Get
            Set(value As Integer)
                _TabID = value
            End Set
        End Property

        Private _TabLabel As String = String.Empty
        Property TabLabel As String
            Get
                Return _TabLabel
            End Get
            Set(value As String)
                _TabLabel = value
            End Set
        End Property

        Private _TabTitle As String = String.Empty
        Property TabTitle As String
            Get
                Return _TabTitle
            End Get
            Set(value As String)
                _TabTitle = value
            End Set
        End Property

        Private _TabType As Integer = 0
        ''' <summary>
        ''' Stored as ParentTypeID; the page offers 1 and 2 as real types and 0 for the placeholder
        ''' entry.
        ''' </summary>
        Property TabType As Integer
            Get
                Return _TabType
            End Get
            Set(value As Integer)
                _TabType = value
            End Set
        End Property

        Private _TabColumns As Integer = 0
        ''' <summary>
        ''' Starts at 0 here, but GetCustomTab substitutes 1 when the stored column is NULL.
        ''' </summary>
        Property TabColumns As Integer
            Get
                Return _TabColumns
            End Get
            Set(value As Integer)
                _TabColumns = value
            End Set
        End Property

        Private _TabStatus As Boolean = False
        ''' <summary>
        ''' Stored in the Status bit column; DisplayTabListing turns 1 into "Active" and anything
        ''' else into "Inactive".
        ''' </summary>
        Property TabStatus As Boolean
            Get
                Return _TabStatus
            End Get
            Set(value As Boolean)
                _TabStatus = value
            End Set
        End Property

        ''' <summary>
        ''' Looks the row up by the three key fields. When a row is found it overwrites every field
        ''' from that row and returns True, and each NULL column falls back to a fixed default. When
        ''' no row is found it returns False and leaves the fields exactly as the caller set them.
        ''' </summary>
        Public Function GetCustomTab() As Boolean

            Dim bolReturn As Boolean = False
            Dim strSQL As String = String.Empty

            strSQL = "SELECT * FROM tbl_CustomControls WHERE ControlID = " & _ControlID.ToString & _
                "AND ParentTypeID = " & _TabType.ToString & _
                "AND TabID = " & _TabID.ToString

            Dim dbconn As New SqlDatabase(_ConnectionString)
            Dim dr As SqlClient.SqlDataReader = dbconn.ExecuteReader(CommandType.Text, strSQL)

            If dr.Read Then

                bolReturn = True

                If Not IsDBNull(dr("ControlID")) Then
                    _ControlID = CInt(dr("ControlID"))
                Else
                    _ControlID = 0
                End If

                If Not IsDBNull(dr("ParentTypeID")) Then
                    _TabType = CInt(dr("ParentTypeID"))
                Else
                    _TabType = 0
                End If

                If Not IsDBNull(dr("TabID")) Then
                    _TabID = CInt(dr("TabID"))
                Else
                    _TabID = 0
                End If

                If Not IsDBNull(dr("TabName")) Then
                    _TabLabel = CStr(dr("TabName"))
                Else
                    _TabLabel = ""
                End If

                If Not IsDBNull(dr("TabBodyName")) Then
                    _TabTitle = CStr(dr("TabBodyName"))
                Else
                    _TabTitle = ""
                End If

                If Not IsDBNull(dr("TabBodyNumCols")) Then
                    _TabColumns = CInt(dr("TabBodyNumCols"))
                Else
                    ' A NULL column count becomes 1 rather than 0, so a loaded tab has at least
                    ' one column.
                    _TabColumns = 1
                End If

                If Not IsDBNull(dr("Status")) Then
                    _TabStatus = CBool(dr("Status"))
                Else
                    _TabStatus = False
                End If

            End If 'reader Read

            ' Closing the reader releases it before the method returns; the row values have
            ' already been copied into the fields.
            dr.Close()
            dr = Nothing

            Return bolReturn

        End Function

        ''' <summary>
        ''' Saves the tab as one row. The TabID allocation comes first so that IsUpdate looks for
        ''' the row with the new number. With a freshly allocated TabID no existing row is expected
        ''' to match, so the insert branch runs.
        ''' </summary>
        Public Sub SetCustomTab()

            ' Example: for TabType 2 with stored TabIDs 1, 2 and 4, GetNextTabID returns 5 and the
            ' row is saved with TabID 5.
            If _TabID = -1 Then
                _TabID = GetNextTabID()
            End If

            Dim intNewTabID As Integer = -1
            Dim strSQL As String = ""
            Dim db As New SqlDatabase(_ConnectionString)
            Dim cmd As DbCommand = Nothing

            ' IsUpdate checks the current ControlID, TabType and TabID, so the keys must already
            ' be final at this point.
            If IsUpdate() Then

                ' Only the name, body name, column count and status change on update; ControlPath
                ' and DefaultTabName keep whatever the insert wrote, and the key columns are
                ' matched rather than changed.
                strSQL = "UPDATE tbl_CustomControls " & _
                    "SET TabName = @TabName, TabBodyName = @TabBodyName, TabBodyNumCols = @TabBodyNumCols, Status = @Status " & _
                    "WHERE ControlID = " & _ControlID.ToString & _
                    "AND ParentTypeID = " & _TabType.ToString & _
                    "AND TabID = " & _TabID.ToString

                cmd = db.GetSqlStringCommand(strSQL)

                db.AddInParameter(cmd, "ParentTypeID", SqlDbType.Int, _TabType)
                db.AddInParameter(cmd, "TabID", SqlDbType.Int, _TabID)
                db.AddInParameter(cmd, "ControlPath", SqlDbType.NVarChar, _ControlFilePath)
                db.AddInParameter(cmd, "DefaultTabName", SqlDbType.NVarChar, _DefaultTabName)

                db.AddInParameter(cmd, "TabName", SqlDbType.NVarChar, _TabLabel)
                db.AddInParameter(cmd, "TabBodyName", SqlDbType.NVarChar, _TabTitle)
                db.AddInParameter(cmd, "TabBodyNumCols", SqlDbType.Int, _TabColumns)
                db.AddInParameter(cmd, "Status", SqlDbType.Bit, _TabStatus)

                db.ExecuteNonQuery(cmd)

            Else
                '// insert - SET ALL FIELDS!

                Dim strFields As String = String.Empty
                Dim strValues As String = String.Empty

                strFields = "(ParentTypeID, TabID, ControlPath, DefaultTabName, TabName, TabBodyName, TabBodyNumCols, Status)"

                strValues = "(@ParentTypeID, @TabID, @ControlPath, @DefaultTabName, @TabName, @TabBodyName, @TabBodyNumCols, @Status)"

                ' The SELECT in the same batch returns the identity created by this INSERT through
                ' SCOPE_IDENTITY, which is how the new ControlID is learned; ControlID is left out
                ' of the column list because the database generates it.
                strSQL = "INSERT INTO tbl_CustomControls " & strFields & " VALUES " & strValues & ";SELECT ControlID FROM tbl_CustomControls WHERE ControlID = SCOPE_IDENTITY()"

                cmd = db.GetSqlStringCommand(strSQL)

                db.AddInParameter(cmd, "ParentTypeID", SqlDbType.Int, _TabType)
                db.AddInParameter(cmd, "TabID", SqlDbType.Int, _TabID)

                db.AddInParameter(cmd, "ControlPath", SqlDbType.NVarChar, _ControlFilePath)
                db.AddInParameter(cmd, "DefaultTabName", SqlDbType.NVarChar, _DefaultTabName)

                db.AddInParameter(cmd, "TabName", SqlDbType.NVarChar, _TabLabel)
                db.AddInParameter(cmd, "TabBodyName", SqlDbType.NVarChar, _TabTitle)
                db.AddInParameter(cmd, "TabBodyNumCols", SqlDbType.Int, _TabColumns)
                db.AddInParameter(cmd, "Status", SqlDbType.Bit, _TabStatus)

                ' A reader is used instead of ExecuteNonQuery because the batch returns a row. If
                ' no row comes back, _ControlID keeps its previous value.
                Dim dr As SqlClient.SqlDataReader = db.ExecuteReader(cmd)
                If dr.Read Then
                    _ControlID = CInt(dr("ControlID"))
                End If
                dr.Close()
                dr = Nothing

            End If

        End Sub

        ''' <summary>
        ''' Returns True when a tbl_CustomControls row with the current ControlID, TabType and TabID
        ''' exists; no column values are read.
        ''' </summary>
        Public Function IsUpdate() As Boolean

            Dim bolReturn As Boolean = False
            Dim strSQL As String = String.Empty

            strSQL = "SELECT * FROM tbl_CustomControls WHERE ControlID = " & _ControlID.ToString & _
                "AND ParentTypeID = " & _TabType.ToString & _
                "AND TabID = " & _TabID.ToString

            Dim dbconn As New SqlDatabase(_ConnectionString)
            Dim dr As SqlClient.SqlDataReader = dbconn.ExecuteReader(CommandType.Text, strSQL)

            If dr.Read Then
                bolReturn = True
            End If

            dr.Close()

            Return bolReturn

        End Function

        ''' <summary>
        ''' Computes one more than the highest TabID stored for the current TabType, so numbering is
        ''' per type rather than global.
        ''' </summary>
        Public Function GetNextTabID() As Integer

            Dim intReturn As Integer = 1
            Dim strSQL As String = String.Empty

            Dim db As New SqlDatabase(_ConnectionString)

            ' Example: with TabIDs 3 and 7 under ParentTypeID 1 this yields 8. With no rows for
            ' the type MAX is NULL, the DBNull check skips the assignment, and the starting value
            ' 1 is returned.
            strSQL = "SELECT MAX(TabID) + 1 As NextTabID FROM tbl_CustomControls " & _
                "WHERE ParentTypeID = " & _TabType

            Dim dr As SqlClient.SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)

            If dr.Read Then
                If Not IsDBNull(dr("NextTabID")) Then
                    intReturn = CInt(dr("NextTabID"))
                End If
            End If

            dr.Close()
            dr = Nothing

            Return intReturn

        End Function

    End Class

    ''' <summary>
    ''' Each CustomFieldDetails maps one tbl_CustomControlFields row identified by ControlID,
    ''' ParentTypeID (TypeID), CustomTabID (TabID) and FieldID; ConnectionString must be set before
    ''' GetFieldInfo, SetFieldInfo or IsUpdate is called.
    ''' </summary>
    Public Class CustomFieldDetails

        Private _ConnectionString As String = String.Empty
        Property ConnectionString As String
            Get
                Return _ConnectionString
            End Get
            Set(value As String)
                _ConnectionString = value
            End Set
        End Property

        'types
        Private _ControlID As Integer = 0
        Property ControlID As Integer
            Get
                Return _ControlID
            End Get
            Set(value As Integer)
                _ControlID = value
            End Set
        End Property

        Private _TypeID As Integer = 0
        Property TypeID As Integer
            Get
                Return _TypeID
            End Get
            Set(value As Integer)
                _TypeID = value
            End Set
        End Property

        'tabs
        Private _TabID As Integer = 0
        Property TabID As Integer
            Get
                Return _TabID
            End Get
            Set(value As Integer)
                _TabID = value
            End Set
        End Property

        'fields
        Private _FieldID As Integer = -1
        ''' <summary>
        ''' The INSERT in SetFieldInfo does not write FieldID, so a new row's ID comes from the
        ''' database; -1 is the starting value for a field that has not been stored yet.
        ''' </summary>
        Property FieldID As Integer
            Get
                Return _FieldID
            End Get
            Set(value As Integer)
                _FieldID = value
            End Set
        End Property

        Private _FieldType As Integer = 0
        Property FieldType As Integer
            Get
                Return _FieldType
            End Get
            Set(value As Integer)
                _FieldType = value
            End Set
        End Property

        Private _FieldName As String = String.Empty
        Property FieldName As String
            Get
                Return _FieldName
            End Get
            Set(value As String)
                _FieldName = value
            End Set
        End Property

        Private _FieldLabel As String = String.Empty
        Property FieldLabel As String
            Get
                Return _FieldLabel
            End Get
            Set(value As String)
                _FieldLabel = value
            End Set
        End Property

        Private _FieldDataType As Integer = 0
        Property FieldDataType As Integer
            Get
                Return _FieldDataType
            End Get
            Set(value As Integer)
                _FieldDataType = value
            End Set
        End Property

        'Element Information
        Private _FieldStatus As Boolean = True
        ''' <summary>
        ''' Starts True, but GetFieldInfo sets False when the stored column is NULL; SaveCustomTab
        ''' sets it True for every field it saves.
        ''' </summary>
        Property FieldStatus As Boolean
            Get
                Return _FieldStatus
            End Get
            Set(value As Boolean)
                _FieldStatus = value
            End Set
        End Property

        Private _FieldSeqOrder As Integer = 0
        Property FieldSeqOrder As Integer
            Get
                Return _FieldSeqOrder
            End Get
            Set(value As Integer)
                _FieldSeqOrder = value
            End Set
        End Property

        Private _FieldMinChars As Integer = 0
        Property FieldMinChars As Integer
            Get
                Return _FieldMinChars
            End Get
            Set(value As Integer)
                _FieldMinChars = value
            End Set
        End Property

        Private _FieldMaxChars As Integer = 0
        ''' <summary>
        ''' The page only copies a positive MaxChars from the browser into this field, so a missing
        ''' or zero limit is saved as 0; GetFieldInfo reads NULL back as 1073741823.
        ''' </summary>
        Property FieldMaxChars As Integer
            Get
                Return _FieldMaxChars
            End Get
            Set(value As Integer)
                _FieldMaxChars = value
            End Set
        End Property

        Private _FieldCssStyle As String = String.Empty
        Property FieldCssStyle() As String
            Get
                Return _FieldCssStyle
            End Get
            Set(ByVal value As String)
                _FieldCssStyle = value
            End Set
        End Property

        Private _FieldChoices As String = String.Empty
        Property FieldChoices As String
            Get
                Return _FieldChoices
            End Get
            Set(value As String)
                _FieldChoices = value
            End Set
        End Property

        'Lookup
        Private _DataLookup As Boolean = False
        ''' <summary>
        ''' Stored in the TableLookup bit column; SaveCustomTab sets it for table-backed fields and
        ''' also for fields with typed choices.
        ''' </summary>
        Property DataLookup As Boolean
            Get
                Return _DataLookup
            End Get
            Set(value As Boolean)
                _DataLookup = value
            End Set
        End Property

        Private _FieldDataSource As String = String.Empty
        ''' <summary>
        ''' Mapped to LookupTable; holds the TableName picked in lstFSource.
        ''' </summary>
        Property FieldDataSource As String
            Get
                Return _FieldDataSource
            End Get
            Set(value As String)
                _FieldDataSource = value
            End Set
        End Property

        Private _FieldDataMember As String = String.Empty
        ''' <summary>
        ''' Mapped to LookupFieldName; holds a FieldName from tbl_SystemTables.
        ''' </summary>
        Property FieldDataMember As String
            Get
                Return _FieldDataMember
            End Get
            Set(value As String)
                _FieldDataMember = value
            End Set
        End Property

        Private _FieldDataValue As String = String.Empty
        ''' <summary>
        ''' Mapped to LookupFieldID; holds a TableID value from tbl_SystemTables, stored as text.
        ''' </summary>
        Property FieldDataValue As String
            Get
                Return _FieldDataValue
            End Get
            Set(value As String)
                _FieldDataValue = value
            End Set
        End Property

        ''' <summary>
        ''' Declared without a return type, so the Boolean result is returned as Object. True means
        ''' the four-key lookup found a row and every field was overwritten from it; False leaves
        ''' the fields unchanged.
        ''' </summary>
        Public Function GetFieldInfo()

            Dim bolReturn As Boolean = False
            Dim strSQL As String = String.Empty

            strSQL = "SELECT * FROM tbl_CustomControlFields " & _
                 "WHERE ControlID = " & _ControlID.ToString & _
                 " AND CustomTabID = " & _TabID.ToString & _
                 " AND ParentTypeID = " & _TypeID.ToString & _
                 " AND FieldID = " & _FieldID.ToString

            Dim dbconn As New SqlDatabase(_ConnectionString)
            Dim dr As SqlClient.SqlDataReader = dbconn.ExecuteReader(CommandType.Text, strSQL)

            If dr.Read Then

                bolReturn = True

                If Not IsDBNull(dr("FieldType")) Then
                    _FieldType = CInt(dr("FieldType"))
                Else
                    _FieldType = 0
                End If
                If Not IsDBNull(dr("FieldName")) Then
                    _FieldName = CStr(dr("FieldName"))
                Else
                    _FieldName = ""
                End If

                If Not IsDBNull(dr("FieldLabel")) Then
                    _FieldLabel = CStr(dr("FieldLabel"))
                Else
                    _FieldLabel = ""
                End If

                If Not IsDBNull(dr("FieldSeqOrder")) Then
                    _FieldSeqOrder = CInt(dr("FieldSeqOrder"))
                Else
                    _FieldSeqOrder = 0
                End If

                If Not IsDBNull(dr("FieldDataType")) Then
                    _FieldDataType = CInt(dr("FieldDataType"))
                Else
                    _FieldDataType = 0
                End If

                If Not IsDBNull(dr("FieldStatus")) Then
                    _FieldStatus = CBool(dr("FieldStatus"))
                Else
                    _FieldStatus = False
                End If

                If Not IsDBNull(dr("FieldMinCharacters")) Then
                    _FieldMinChars = CInt(dr("FieldMinCharacters"))
                Else
                    _FieldMinChars = 0
                End If

                If Not IsDBNull(dr("FieldMaxCharacters")) Then
                    _FieldMaxChars = CInt(dr("FieldMaxCharacters"))
                Else
                    ' A NULL maximum is read as 1073741823 rather than 0; the page's own loader in
                    ' GetCustomTab uses 0 for the same case.
                    _FieldMaxChars = 1073741823
                End If

                If Not IsDBNull(dr("FieldCssStyle")) Then
                    _FieldCssStyle = CStr(dr("FieldCssStyle"))
                Else
                    _FieldCssStyle = ""
                End If

                If Not IsDBNull(dr("FieldChoices")) Then
                    _FieldChoices = CStr(dr("FieldChoices"))
                Else
                    _FieldChoices = ""
                End If

                If Not IsDBNull(dr("TableLookup")) Then
                    _DataLookup = CBool(dr("TableLookup"))
                Else
                    _DataLookup = False
                End If

                If Not IsDBNull(dr("LookupTable")) Then
                    _FieldDataSource = CStr(dr("LookupTable"))
                Else
                    _FieldDataSource = ""
                End If

                If Not IsDBNull(dr("LookupFieldID")) Then
                    _FieldDataValue = CStr(dr("LookupFieldID"))
                Else
                    _FieldDataValue = ""
                End If

                If Not IsDBNull(dr("LookupFieldName")) Then
                    _FieldDataMember = CStr(dr("LookupFieldName"))
                Else
                    _FieldDataMember = ""
                End If

            End If

            dr.Close()
            dr = Nothing

            Return bolReturn

        End Function

        ''' <summary>
        ''' Builds either an UPDATE or an INSERT, depending on IsUpdate, and runs whichever was
        ''' built through the single ExecuteNonQuery at the end. The four key fields must be set
        ''' before the call.
        ''' </summary>
        Public Sub SetFieldInfo()

            Dim strSQL As String = String.Empty
            Dim db As New SqlDatabase(_ConnectionString)
            Dim cmd As DbCommand = Nothing

            If IsUpdate() Then

                ' All non-key columns are rewritten from the fields. CustomTabID is set to the
                ' same value the WHERE clause matches on, so the row stays under its tab.
                strSQL = "UPDATE tbl_CustomControlFields " & _
                    "SET CustomTabID = @CustomTabID, FieldType = @FieldType, " & _
                    "FieldName = @FieldName, FieldLabel = @FieldLabel, FieldSeqOrder = @FieldSeqOrder, " & _
                    "FieldDataType = @FieldDataType, " & _
                    "FieldStatus = @FieldStatus, FieldMinCharacters = @FieldMinCharacters, " & _
                    "FieldMaxCharacters = @FieldMaxCharacters, FieldCssStyle = @FieldCssStyle, " & _
                    "FieldChoices = @FieldChoices, TableLookup = @TableLookup, " & _
                    "LookupTable = @LookupTable, LookupFieldID = @LookupFieldID, LookupFieldName = @LookupFieldName " & _
                    "WHERE ControlID = " & _ControlID.ToString & _
                    " AND ParentTypeID = " & _TypeID.ToString & _
                    " AND CustomTabID = " & _TabID.ToString & _
                    " AND FieldID = " & _FieldID.ToString

                cmd = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(cmd, "CustomTabID", SqlDbType.Int, _TabID)
                db.AddInParameter(cmd, "FieldType", SqlDbType.Int, _FieldType)
                db.AddInParameter(cmd, "FieldName", SqlDbType.NVarChar, _FieldName)
                db.AddInParameter(cmd, "FieldLabel", SqlDbType.NVarChar, _FieldLabel)
                db.AddInParameter(cmd, "FieldSeqOrder", SqlDbType.Int, _FieldSeqOrder)
                db.AddInParameter(cmd, "FieldDataType", SqlDbType.Int, _FieldDataType)

                db.AddInParameter(cmd, "FieldStatus", SqlDbType.Bit, _FieldStatus)
                db.AddInParameter(cmd, "FieldMinCharacters", SqlDbType.Int, _FieldMinChars)
                db.AddInParameter(cmd, "FieldMaxCharacters", SqlDbType.Int, _FieldMaxChars)
                db.AddInParameter(cmd, "FieldCssStyle", SqlDbType.NVarChar, _FieldCssStyle)
                db.AddInParameter(cmd, "FieldChoices", SqlDbType.NVarChar, _FieldChoices)

                db.AddInParameter(cmd, "TableLookup", SqlDbType.Bit, _DataLookup)
                db.AddInParameter(cmd, "LookupTable", SqlDbType.NVarChar, _FieldDataSource)
                db.AddInParameter(cmd, "LookupFieldID", SqlDbType.NVarChar, _FieldDataValue)
                db.AddInParameter(cmd, "LookupFieldName", SqlDbType.NVarChar, _FieldDataMember)

            Else
                '// insert - SET ALL FIELDS!

                Dim strFields As String = String.Empty
                Dim strValues As String = String.Empty

                strFields = "(ControlID, ParentTypeID, CustomTabID, " & _
                    "FieldType, FieldName, FieldLabel, FieldSeqOrder, FieldDataType, " & _
                    "FieldStatus, FieldMinCharacters, FieldMaxCharacters, FieldCssStyle, " & _
                    "FieldChoices, TableLookup, LookupTable, LookupFieldID, LookupFieldName)"

                strValues = "(@ControlID, @ParentTypeID, @CustomTabID, " & _
                    "@FieldType, @FieldName, @FieldLabel, @FieldSeqOrder, @FieldDataType, " & _
                    "@FieldStatus, @FieldMinCharacters, @FieldMaxCharacters, @FieldCssStyle, " & _
                    "@FieldChoices, @TableLookup, @LookupTable, @LookupFieldID, @LookupFieldName)"

                ' FieldID is absent from both the column and value lists, so the database assigns
                ' it.
                strSQL = "INSERT INTO tbl_CustomControlFields " & strFields & " VALUES " & strValues

                cmd = db.GetSqlStringCommand(strSQL)

                db.AddInParameter(cmd, "ControlID", SqlDbType.Int, _ControlID)
                db.AddInParameter(cmd, "ParentTypeID", SqlDbType.Int, _TypeID)
                db.AddInParameter(cmd, "CustomTabID", SqlDbType.Int, _TabID)

                db.AddInParameter(cmd, "FieldType", SqlDbType.Int, _FieldType)
                db.AddInParameter(cmd, "FieldName", SqlDbType.NVarChar, _FieldName)
                db.AddInParameter(cmd, "FieldLabel", SqlDbType.NVarChar, _FieldLabel)
                db.AddInParameter(cmd, "FieldSeqOrder", SqlDbType.Int, _FieldSeqOrder)
                db.AddInParameter(cmd, "FieldDataType", SqlDbType.Int, _FieldDataType)

                db.AddInParameter(cmd, "FieldStatus", SqlDbType.Bit, _FieldStatus)
                db.AddInParameter(cmd, "FieldMinCharacters", SqlDbType.Int, _FieldMinChars)
                db.AddInParameter(cmd, "FieldMaxCharacters", SqlDbType.Int, _FieldMaxChars)
                db.AddInParameter(cmd, "FieldCssStyle", SqlDbType.NVarChar, _FieldCssStyle)
                db.AddInParameter(cmd, "FieldChoices", SqlDbType.NVarChar, _FieldChoices)

                db.AddInParameter(cmd, "TableLookup", SqlDbType.Bit, _DataLookup)
                db.AddInParameter(cmd, "LookupTable", SqlDbType.NVarChar, _FieldDataSource)
                db.AddInParameter(cmd, "LookupFieldID", SqlDbType.NVarChar, _FieldDataValue)
                db.AddInParameter(cmd, "LookupFieldName", SqlDbType.NVarChar, _FieldDataMember)

            End If

            ' Runs in both branches; no new FieldID is read back, so the object's FieldID is not
            ' updated after an insert.
            db.ExecuteNonQuery(cmd)

        End Sub

        ''' <summary>
        ''' True when a row matching all four keys exists; SaveCustomTab deletes a tab's fields
        ''' first, so during a save this finds no row and SetFieldInfo inserts.
        ''' </summary>
        Public Function IsUpdate() As Boolean

            Dim bolReturn As Boolean = False
            Dim strSQL As String = String.Empty

            strSQL = "SELECT * FROM tbl_CustomControlFields " & _
                "WHERE ControlID = " & _ControlID.ToString & _
                " AND CustomTabID = " & _TabID.ToString & _
                " AND ParentTypeID = " & _TypeID.ToString & _
                " AND FieldID = " & _FieldID.ToString

            Dim dbconn As New SqlDatabase(_ConnectionString)
            Dim dr As SqlClient.SqlDataReader = dbconn.ExecuteReader(CommandType.Text, strSQL)

            If dr.Read Then
                bolReturn = True
            End If

            dr.Close()

            Return bolReturn

        End Function

    End Class

    ''' <summary>
    ''' DataContract shape of one field as exchanged with the browser script. Only the properties
    ''' marked DataMember are serialized, and their names become the JSON keys.
    ''' </summary>
    <DataContractAttribute()>
    Public Class CustomFieldJSON

        ''' <summary>
        ''' GetCustomTab never sets these three, so they reach the browser as 0, and SaveCustomTab
        ''' ignores them in favour of the tab's own keys.
        ''' </summary>
        Private _ControlID As Integer = 0
        Private _TypeID As Integer = 0
        Private _TabID As Integer = 0

        Private _FieldID As Integer = 0
        Private _Name As String = ""
        Private _Label As String = ""
        Private _FieldType As Integer = 0
        Private _DataType As Integer = 0
        Private _MinChars As Integer = 0
        ''' <summary>
        ''' On save, 0 or a negative value means no limit was given, and the stored field keeps 0.
        ''' </summary>
        Private _MaxChars As Integer = 0
        Private _CssStyle As String = ""
        Private _DataSource As String = ""
        Private _DataMember As String = ""
        Private _DataValue As String = ""
        Private _DataChoices As String = ""
        ''' <summary>
        ''' Carries FieldSeqOrder to and from the browser.
        ''' </summary>
        Private _SeqNo As Integer = 0

        <DataMemberAttribute()>
        Public Property ControlID() As Integer
            Get
                Return _ControlID
            End Get
            Set(ByVal value As Integer)
                _ControlID = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property FieldID() As Integer
            Get
                Return _FieldID
            End Get
            Set(ByVal value As Integer)
                _FieldID = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property TypeID() As Integer
            Get
                Return _TypeID
            End Get
            Set(ByVal value As Integer)
                _TypeID = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property TabID() As Integer
            Get
                Return _TabID
            End Get
            Set(ByVal value As Integer)
                _TabID = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property Label() As String
            Get
                Return _Label
            End Get
            Set(ByVal value As String)
                _Label = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property FieldType() As Integer
            Get
                Return _FieldType
            End Get
            Set(ByVal value As Integer)
                _FieldType = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property DataType() As Integer
            Get
                Return _DataType
            End Get
            Set(ByVal value As Integer)
                _DataType = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property MinChars() As Integer
            Get
                Return _MinChars
            End Get
            Set(ByVal value As Integer)
                _MinChars = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property MaxChars() As Integer
            Get
                Return _MaxChars
            End Get
            Set(ByVal value As Integer)
                _MaxChars = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property CssStyle() As String
            Get
                Return _CssStyle
            End Get
            Set(ByVal value As String)
                _CssStyle = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property DataSource() As String
            Get
                Return _DataSource
            End Get
            Set(ByVal value As String)
                _DataSource = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property DataMember() As String
            Get
                Return _DataMember
            End Get
            Set(ByVal value As String)
                _DataMember = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property DataValue() As String
            Get
                Return _DataValue
            End Get
            Set(ByVal value As String)
                _DataValue = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property DataChoices() As String
            Get
                Return _DataChoices
            End Get
            Set(ByVal value As String)
                _DataChoices = value
            End Set
        End Property

        <DataMemberAttribute()>
        Public Property SeqNo() As Integer
            Get
                Return _SeqNo
            End Get
            Set(ByVal value As Integer)
                _SeqNo = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Every request passes the administrator check first. A first load fills the lookup table list
    ''' and may load a tab named in the query string. A postback may delete a tab, save a tab, or
    ''' both. Every request then rebuilds the tab type list and the tab grid.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim intCID As Integer = -1 '// ControlID
        Dim intTypeID As Integer = -1 '// Parent Type ID
        Dim intTabID As Integer = -1 '// Tab ID (per User)

        '// belroLor - Security Check
        oSecurity.ConnectionString = strConnect
        ' Response.Redirect with only a URL ends the request, so nothing after these redirects
        ' runs for a user who is not allowed in.
        If oSecurity.RunCheck() Then
            intReqUserID = oSecurity.UserID
            If Not oSecurity.IsAdministrator() Then
                Response.Redirect("denied.aspx")
            End If
        Else
            Response.Redirect("denied.aspx")
        End If

        ' Example: ?cid=7&typeid=2&tabid=3 loads ControlID 7 of type 2, tab 3. If any of the three
        ' values is missing or not numeric it stays -1 and no tab is loaded, leaving a blank form
        ' for a new tab.
        If Not Page.IsPostBack Then

            SetupDataSource()

            If IsNumeric(Request.QueryString("cid")) Then
                intCID = CInt(Request.QueryString("cid"))
            End If

            If IsNumeric(Request.QueryString("typeid")) Then
                intTypeID = CInt(Request.QueryString("typeid"))
            End If

            If IsNumeric(Request.QueryString("tabid")) Then
                intTabID = CInt(Request.QueryString("tabid"))
            End If

            If Not intCID = -1 And Not intTypeID = -1 And Not intTabID = -1 Then
                GetCustomTab(intCID, intTypeID, intTabID)
            End If

        Else '// is Postback

            ' Deletion is handled before saving; a postback that carries both runs both, in that
            ' order.
            If Not hdnDeleteMe.Value = "" Then
                DeleteCustomTab()
            End If

            ' After saving, the hidden fields hold the keys SaveCustomTab wrote back, including a
            ' newly generated ControlID, so the reload below shows exactly what was stored.
            If IsNumeric(hdnSaveMe.Value) Then
                SaveCustomTab() '// save tab and fields

                intCID = CInt(hdnControlID.Value)
                intTypeID = CInt(hdnTypeID.Value)
                intTabID = CInt(hdnTabID.Value)

                GetCustomTab(intCID, intTypeID, intTabID) '// pull in data for this CID/TypeId/TabID
            End If

        End If

        ' Runs on every request because the list is rebuilt and then re-selected from hdnTypeID
        ' each time.
        SetupTabType()

        ' Rebound on every request so that inserts and deletes made earlier in this request appear
        ' in the grid.
        DisplayTabListing()

    End Sub

    ''' <summary>
    ''' Lists every tab row of every type with no filter. Status is turned into text inside the SQL,
    ''' and Bind_TabListing adds the type label and the click handlers row by row.
    ''' </summary>
    Sub DisplayTabListing()

        Dim strSQL As String = String.Empty

        strSQL = "SELECT ControlID, ParentTypeID, TabID, TabName, TabBodyName, " & _
            "(CASE WHEN Status = 1 THEN 'Active' ELSE 'Inactive' END) As TabStatus " & _
            "FROM tbl_CustomControls"

        Dim db As New SqlDatabase(strConnect)
        Dim ds As DataSet = New DataSet()
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        gvCustomTabs.DataSource = ds.Tables(0).DefaultView
        gvCustomTabs.DataBind()

    End Sub

    ''' <summary>
    ''' Fills lstFSource from tbl_SystemTables with the TableName as both text and value. The
    ''' placeholder inserted at index 0 has an empty value, so an empty SelectedValue means no table
    ''' was chosen.
    ''' </summary>
    Sub SetupDataSource()

        Dim strSQL As String = String.Empty

        strSQL = "SELECT TableName, DisplayName FROM tbl_SystemTables " & _
            "ORDER BY DisplayName "

        Dim db As New SqlDatabase(strConnect)
        Dim ds As DataSet = New DataSet()
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        '// setup table options
        lstFSource.DataSource = ds.Tables(0).DefaultView
        lstFSource.DataTextField = "TableName"
        lstFSource.DataValueField = "TableName"
        lstFSource.DataBind()
        lstFSource.Items.Insert(0, New ListItem("{ Select Below }", ""))

        ds.Dispose()
        ds = Nothing

    End Sub

    ''' <summary>
    ''' When a lookup table is picked, this refills the member and value lists from that table's
    ''' rows in tbl_SystemTables. If a field's JSON is waiting in hdnActiveJSONData, it updates that
    ''' JSON with the chosen table and the current member and value selections and hands it to the
    ''' browser's updateData function.
    ''' </summary>
    Public Sub DataSource_IndexChange(ByVal sender As Object, ByVal e As EventArgs) Handles lstFSource.SelectedIndexChanged

        ' Both lists are cleared first so entries from the previously chosen table do not stay
        ' behind after the rebind.
        lstFSMember.Items.Clear()
        lstFSValue.Items.Clear()

        Dim strTable As String = lstFSource.SelectedValue
        Dim strSQL As String = String.Empty

        strSQL = "SELECT TableID, FieldName FROM tbl_SystemTables " & _
            "WHERE TableName = @TableName " & _
            "ORDER BY FieldName "

        Dim db As New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "TableName", SqlDbType.NVarChar, strTable)
        Dim ds As DataSet = New DataSet()
        ds = db.ExecuteDataSet(cmd)

        '// setup table options
        lstFSMember.DataSource = ds.Tables(0).DefaultView
        lstFSMember.DataTextField = "FieldName"
        lstFSMember.DataValueField = "FieldName"
        lstFSMember.DataBind()

        ' Both lists are bound to the same rows: the member list shows FieldName and the value
        ' list shows TableID.
        lstFSValue.DataSource = ds.Tables(0).DefaultView
        lstFSValue.DataTextField = "TableID"
        lstFSValue.DataValueField = "TableID"
        lstFSValue.DataBind()

        ds.Dispose()
        ds = Nothing

        If Not hdnActiveJSONData.Value = "" Then '// update data

            Dim strJSONData As String = hdnActiveJSONData.Value
            Dim objCFD As CustomFieldJSON = New CustomFieldJSON
            objCFD = DeserializeToCustomFieldInfo(strJSONData)
            objCFD.DataSource = strTable
            ' Each list falls back to an empty string when the chosen table has no rows in
            ' tbl_SystemTables, for example when the placeholder is selected.
            objCFD.DataMember = If(lstFSMember.Items.Count > 0, lstFSMember.Items(lstFSMember.SelectedIndex).Value, "")
            objCFD.DataValue = If(lstFSValue.Items.Count > 0, lstFSValue.Items(lstFSValue.SelectedIndex).Value, "")
            strJSONData = SerializeToJsonString(objCFD)
            objCFD = Nothing

            Dim sb As New System.Text.StringBuilder
            sb.Append("<script type=""text/javascript"" language=""javascript"">")
            ' JavaScriptStringEncode escapes quotes and backslashes so the JSON can sit inside the
            ' single-quoted script literal without ending it early.
            sb.Append("updateData('" & System.Web.HttpUtility.JavaScriptStringEncode(strJSONData) & "');")
            sb.Append("</script>")
            ' The ScriptManager overload keyed to a control lets the script run after a partial
            ' postback. A second registration with the same type and key in the same request is
            ' ignored.
            ScriptManager.RegisterStartupScript(lstFSource, Me.GetType(), "JSSCRIPT", sb.ToString(), False)

        End If '// update data

        '// force a re-bind
        Me.Page.DataBind()

    End Sub

    ''' <summary>
    ''' Gives the client a readable message, including the exception text, when a partial postback
    ''' fails.
    ''' </summary>
    Protected Sub DataBinding_Error(ByVal sender As Object, ByVal e As AsyncPostBackErrorEventArgs) Handles ScriptManager1.AsyncPostBackError
        ScriptManager1.AsyncPostBackErrorMessage = "Data Source Binding Error: " & vbCrLf & vbCrLf & e.Exception.Message
    End Sub

    ''' <summary>
    ''' Loads a tab into the form and builds the JSON for its fields. Whether or not the tab is
    ''' found, it refills lstTabID with the TabIDs of the same type, selects the requested one,
    ''' mirrors it into hdnTabID and locks the list.
    ''' </summary>
    Sub GetCustomTab(ByVal CID As Integer, ByVal TypeID As Integer, ByVal TabID As Integer)

        Dim strSQL As String = String.Empty

        Dim db As New SqlDatabase(strConnect)

        Dim objTab As New CustomTab
        objTab.ConnectionString = strConnect
        objTab.ControlID = CID
        objTab.TabType = TypeID
        objTab.TabID = TabID

        ' When the tab is not found, the text boxes, hidden keys and JSON literal keep their
        ' current contents; only the TabID list below is refreshed.
        If objTab.GetCustomTab Then
            hdnControlID.Value = CID
            hdnTypeID.Value = TypeID
            txtTabLabel.Value = objTab.TabLabel
            txtTabTitle.Value = objTab.TabTitle
            chkTabStatus.Checked = objTab.TabStatus
            lstColumns.Value = CStr(objTab.TabColumns)

            '// setup JSON Data string
            Dim strJSON As String = String.Empty
            Dim intFieldID As Integer = -1
            Dim intFieldType As Integer = 0
            Dim strName As String = String.Empty
            Dim strLabel As String = String.Empty
            Dim intDataType As Integer = 0
            Dim strCSS As String = String.Empty
            Dim intMinChars As Integer = 0
            Dim intMaxChars As Integer = 0
            Dim intSeqNo As Integer = 0
            Dim strDataSource As String = String.Empty
            Dim strDataValue As String = String.Empty
            Dim strDataMember As String = String.Empty
            Dim strDataChoices As String = String.Empty

            ' Fields are matched by type and tab only, not by ControlID.
            strSQL = "SELECT * FROM tbl_CustomControlFields " & _
                "WHERE ParentTypeID = " & TypeID.ToString & _
                " AND CustomTabID = " & TabID.ToString

            Dim dr As SqlClient.SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
            Dim intCtr As Integer = 0
            Dim strCtr As String = String.Empty
            While dr.Read
                intCtr = intCtr + 1
                strCtr = CStr(intCtr).PadLeft(3, "0")

                If Not IsDBNull(dr("FieldID")) Then
                    intFieldID = CInt(dr("FieldID"))
                Else
                    intFieldID = -1
                End If

                If Not IsDBNull(dr("FieldType")) Then
                    intFieldType = CInt(dr("FieldType"))
                Else
                    intFieldType = 0
                End If

                If Not IsDBNull(dr("FieldName")) Then
                    strName = CStr(dr("FieldName"))
                Else
                    strName = ""
                End If

                If Not IsDBNull(dr("FieldLabel")) Then
                    strLabel = CStr(dr("FieldLabel"))
                Else
                    strLabel = ""
                End If

                If Not IsDBNull(dr("FieldDataType")) Then
                    intDataType = CInt(dr("FieldDataType"))
                Else
                    intDataType = 0
                End If

                If Not IsDBNull(dr("FieldSeqOrder")) Then
                    intSeqNo = CInt(dr("FieldSeqOrder"))
                Else
                    intSeqNo = 0
                End If

                If Not IsDBNull(dr("FieldCssStyle")) Then
                    strCSS = CStr(dr("FieldCssStyle"))
                Else
                    strCSS = ""
                End If

                If Not IsDBNull(dr("FieldMinCharacters")) Then
                    intMinChars = CInt(dr("FieldMinCharacters"))
                Else
                    intMinChars = 0
                End If

                If Not IsDBNull(dr("FieldMaxCharacters")) Then
                    intMaxChars = CInt(dr("FieldMaxCharacters"))
                Else
                    ' A NULL maximum becomes 0 here, which SaveCustomTab treats as no limit when
                    ' the field comes back.
                    intMaxChars = 0
                End If

                If Not IsDBNull(dr("FieldChoices")) Then
                    strDataChoices = CStr(dr("FieldChoices"))
                Else
                    strDataChoices = ""
                End If

                If Not IsDBNull(dr("LookupTable")) Then
                    strDataSource = CStr(dr("LookupTable"))
                Else
                    strDataSource = ""
                End If

                If Not IsDBNull(dr("LookupFieldID")) Then
                    strDataValue = CStr(dr("LookupFieldID"))
                Else
                    strDataValue = ""
                End If

                If Not IsDBNull(dr("LookupFieldName")) Then
                    strDataMember = CStr(dr("LookupFieldName"))
                Else
                    strDataMember = ""
                End If

                Dim objCFD As New CustomFieldJSON
                objCFD.FieldID = intFieldID
                objCFD.Name = strName
                objCFD.Label = strLabel
                objCFD.FieldType = intFieldType
                objCFD.DataType = intDataType
                objCFD.SeqNo = intSeqNo

                ' Header rows are stored with FieldType 2 but sent to the browser as FieldType 1
                ' with DataType -2; SaveCustomTab turns DataType -2 back into FieldType 2.
                ' Example: stored (2, 5) goes out as (1, -2) and is saved again as (2, -2).
                If intFieldType = 2 Then '// for "Header" types...
                    objCFD.FieldType = 1
                    objCFD.DataType = -2
                End If

                objCFD.CssStyle = strCSS
                objCFD.MinChars = intMinChars
                objCFD.MaxChars = intMaxChars
                objCFD.DataChoices = strDataChoices
                objCFD.DataSource = strDataSource
                objCFD.DataMember = strDataMember
                objCFD.DataValue = strDataValue

                ' Objects are joined with commas and no surrounding brackets; the empty-string
                ' check keeps a leading comma off the first object.
                If strJSON = String.Empty Then
                    strJSON = SerializeToJsonString(objCFD)
                Else
                    strJSON = strJSON & "," & SerializeToJsonString(objCFD)
                End If

                objCFD = Nothing

            End While

            dr.Close()
            dr = Nothing

            ' This count is the upper bound SaveCustomTab uses when reading the posted hdnData_
            ' fields. Example: 4 fields loaded means hdnData_001 through hdnData_004 are read
            ' back.
            hdnMaxNumControls.Value = intCtr.ToString

            ltJSON.Text = strJSON
            ltJSON.DataBind()

        End If

        lstTabID.Items.Clear()
        ' Lists every TabID stored for this type, including those of other ControlIDs, so the
        ' requested TabID is selectable when it exists.
        strSQL = "SELECT TabID FROM tbl_CustomControls WHERE ParentTypeID = " & TypeID.ToString
        Dim dstmpTab As DataSet = New DataSet()
        dstmpTab = db.ExecuteDataSet(CommandType.Text, strSQL)
        lstTabID.DataSource = dstmpTab.Tables(0).DefaultView
        lstTabID.DataTextField = "TabID"
        lstTabID.DataValueField = "TabID"
        lstTabID.DataBind()
        ' Setting Value selects the entry whose value matches the requested TabID; hdnTabID
        ' receives the same number so a later save can reload the right tab.
        lstTabID.Value = CStr(TabID)
        hdnTabID.Value = CStr(TabID)

        dstmpTab.Dispose()
        dstmpTab = Nothing
        db = Nothing
        objTab = Nothing

        lstTabID.Disabled = True '// can't change the id once initially set (need it fixed since JSON fields could reference incorrect tabID when passing control info)

    End Sub

    ''' <summary>
    ''' Saves the tab row, then replaces all of its field rows: the stored fields are deleted and
    ''' each posted hdnData_ JSON is inserted again. Because of the delete, every SetFieldInfo call
    ''' takes the insert path, so fields receive new FieldIDs on each save.
    ''' </summary>
    Sub SaveCustomTab()

        Dim objTab As New CustomTab
        objTab.ConnectionString = strConnect
        objTab.ControlID = CInt(hdnControlID.Value)
        ' The TabID and the type come from the selected list entries, so both lists must have a
        ' selection when the form is posted.
        objTab.TabID = CInt(lstTabID.Items(lstTabID.SelectedIndex).Value)
        objTab.TabType = CInt(lstTabType.Items(lstTabType.SelectedIndex).Value)

        objTab.TabLabel = txtTabLabel.Value
        objTab.TabTitle = txtTabTitle.Value
        objTab.TabColumns = CInt(lstColumns.Items(lstColumns.SelectedIndex).Value)
        objTab.TabStatus = chkTabStatus.Checked

        ' SetCustomTab may assign a new TabID (when it is -1) and a new ControlID (on insert); the
        ' values are read back below.
        objTab.SetCustomTab()

        ' The keys are written back so that Page_Load reloads the tab that was just saved.
        hdnControlID.Value = CStr(objTab.ControlID)
        hdnTabID.Value = CStr(objTab.TabID)
        hdnTypeID.Value = CStr(objTab.TabType)

        Dim strSQL As String = String.Empty
        ' The delete uses the keys after saving, so a newly inserted tab's ControlID is the one
        ' used here.
        strSQL = "DELETE FROM tbl_CustomControlFields " & _
            "WHERE ControlID = " & objTab.ControlID.ToString & _
            " AND ParentTypeID = " & objTab.TabType.ToString & _
            " AND CustomTabID = " & objTab.TabID.ToString

        Dim db As New SqlDatabase(strConnect)
        db.ExecuteNonQuery(System.Data.CommandType.Text, strSQL)

        Dim x As Integer = 0

        If IsNumeric(hdnMaxNumControls.Value) Then

            Dim strTmpData As String = ""
            Dim intMax = CInt(hdnMaxNumControls.Value)

            ' Empty slots are skipped, so a field removed in the browser simply leaves its
            ' hdnData_ value blank and is not saved again.
            For x = 1 To intMax

                ' Names use three-digit padding: x = 7 reads hdnData_007, while x = 1000 reads
                ' hdnData_1000.
                strTmpData = Request.Form("hdnData_" & x.ToString.PadLeft(3, "0"))

                If Not strTmpData = "" Then

                    Dim objCF As New CustomFieldDetails
                    objCF.ConnectionString = strConnect

                    Dim objJSON As New CustomFieldJSON
                    ' DataContract deserialization does not run the class's field initializers, so
                    ' a key missing from the JSON arrives as Nothing or 0. VB compares Nothing
                    ' equal to "", so the empty-string checks below still hold.
                    objJSON = DeserializeToCustomFieldInfo(strTmpData)

                    ' The keys come from the saved tab, not from the JSON, so the JSON's
                    ' ControlID, TypeID and TabID values have no effect.
                    objCF.ControlID = objTab.ControlID
                    objCF.TypeID = objTab.TabType
                    objCF.TabID = objTab.TabID

                    objCF.FieldID = objJSON.FieldID

                    objCF.FieldType = objJSON.FieldType
                    objCF.FieldDataType = objJSON.DataType

                    '// since "header" still stored in Custom DB table - handle those elements as before...
                    If objJSON.DataType = -2 Then '// for "Header" types...
                        objCF.FieldType = 2
                    End If

                    objCF.FieldName = objJSON.Name
                    objCF.FieldLabel = objJSON.Label
                    objCF.FieldCssStyle = objJSON.CssStyle
                    objCF.FieldSeqOrder = objJSON.SeqNo
                    objCF.FieldMinChars = objJSON.MinChars()
                    ' Only a positive limit is copied; otherwise FieldMaxChars stays at its
                    ' starting value of 0.
                    If objJSON.MaxChars > 0 Then
                        objCF.FieldMaxChars = objJSON.MaxChars()
                    End If
                    objCF.FieldChoices = objJSON.DataChoices

                    ' A field keeps its table lookup only when its type is not 1 and a lookup
                    ' table was chosen; otherwise the lookup columns are cleared below.
                    If Not objJSON.FieldType = 1 And Not objJSON.DataSource = "" Then '// check field control type && data source present - if yes save data info

                        objCF.DataLookup = True
                        objCF.FieldDataSource = objJSON.DataSource()
                        objCF.FieldDataMember = objJSON.DataMember
                        objCF.FieldDataValue = objJSON.DataValue

                    Else '// not dropshop - clear these fields

                        objCF.DataLookup = Not objJSON.DataChoices = "" '// typed choices: the control reads FieldChoices of a lookup field only
                        objCF.FieldDataSource = ""
                        objCF.FieldDataMember = ""
                        objCF.FieldDataValue = ""

                    End If

                    ' Every field saved from the form is marked active, whatever status it had
                    ' before.
                    objCF.FieldStatus = True

                    objJSON = Nothing

                    objCF.SetFieldInfo()

                    objCF = Nothing

                End If

            Next

        End If

        objTab = Nothing

    End Sub

    ''' <summary>
    ''' Rebuilds the three type options on each request. The values "0", "1" and "2" match the
    ''' ParentTypeID numbers, with 0 as the placeholder. The option matching hdnTypeID is then
    ''' selected.
    ''' </summary>
    Sub SetupTabType()

        lstTabType.Items.Clear()
        lstTabType.Items.Add(New ListItem("{ Select Below }", "0"))
        lstTabType.Items.Add(New ListItem("velveRex " & oGlobalSettings.SysLabels("SysLabel101"), "1"))
        lstTabType.Items.Add(New ListItem("velveRex Contact", "2"))

        lstTabType.DataBind()

        If IsNumeric(hdnTypeID.Value) Then
            ' The round trip through CInt normalises the text so it matches an option value; for
            ' example "02" becomes "2".
            lstTabType.Value = CStr(CInt(hdnTypeID.Value))
        End If

    End Sub

    ''' <summary>
    ''' hdnDeleteMe carries four comma-separated numbers; positions 1 to 3 give the ControlID, the
    ''' type and the TabID. Example: "1,7,2,3" removes ControlID 7, type 2, tab 3. Fewer than four
    ''' parts, or a non-numeric part, throws before anything is deleted.
    ''' </summary>
    Sub DeleteCustomTab()

        Dim strTmpControl As String = hdnDeleteMe.Value
        Dim arrValues() As String = Split(strTmpControl, ",")

        Dim intTbleType As Integer = CInt(arrValues(0))
        Dim intControlID As Integer = CInt(arrValues(1))
        Dim intTabType As Integer = CInt(arrValues(2))
        Dim intTabID As Integer = CInt(arrValues(3))
        Dim strSQL As String = String.Empty

        ' One batch removes both the tab row and its field rows, using the same three key values
        ' for each table.
        strSQL = "DELETE FROM tbl_CustomControls WHERE ControlID = " & intControlID.ToString & _
            " AND ParentTypeID = " & intTabType.ToString & _
            " AND TabID = " & intTabID.ToString & _
            "; " & _
            "DELETE FROM tbl_CustomControlFields WHERE ControlID = " & intControlID.ToString & _
            " AND ParentTypeID = " & intTabType.ToString & _
            " AND CustomTabID = " & intTabID.ToString

        Dim db As New SqlDatabase(strConnect)
        db.ExecuteNonQuery(System.Data.CommandType.Text, strSQL)

    End Sub

    ''' <summary>
    ''' For each data row it attaches client-side click and double-click handlers and fills the type
    ''' label. A click passes the row's ControlID, ParentTypeID and TabID to the browser's
    ''' CmdRowSelect; a double-click calls CmdEdit.
    ''' </summary>
    Sub Bind_TabListing(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvCustomTabs.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then

            Dim dr As DataRowView = CType(e.Row.DataItem, DataRowView)

            e.Row.Attributes("onclick") = "CmdRecordClick(this); CmdRowSelect(" & _
                CInt(dr("ControlID")).ToString & ", " & _
                CInt(dr("ParentTypeID")).ToString & ", " & _
                CInt(dr("TabID")).ToString & ")"
            e.Row.Attributes("ondblclick") = "CmdEdit();"

            Dim lbl As Label = CType(e.Row.FindControl("lblTabType"), Label)

            If Not IsDBNull(dr("ParentTypeID")) Then
                Dim intTypeID As Integer = CInt(dr("ParentTypeID")) '// get parent type

                ' Only types 1 and 2 get a label; any other type leaves the label's text as
                ' declared in the markup.
                Select Case intTypeID
                    Case 1 '// Accounts
                        lbl.Text = "velveRex " & oGlobalSettings.SysLabels("SysLabel100")
                    Case 2 '// Contacts
                        lbl.Text = "velveRex Contact"
                End Select

            End If

        End If

    End Sub

    ''' <summary>
    ''' Turns one field's JSON text into a CustomFieldJSON. The string is encoded as UTF-16 bytes,
    ''' which the JSON serializer can read from the stream. Malformed JSON makes ReadObject throw.
    ''' </summary>
    Function DeserializeToCustomFieldInfo(jsonString As String) As CustomFieldJSON
        Dim objCustomField As CustomFieldJSON
        Using s As MemoryStream = New MemoryStream(Encoding.Unicode.GetBytes(jsonString))
            objCustomField = DirectCast(New DataContractJsonSerializer(GetType(CustomFieldJSON)).ReadObject(s), CustomFieldJSON)
        End Using
        Return objCustomField
    End Function

    ''' <summary>
    ''' Serializes any DataContract object to JSON text. WriteObject produces UTF-8, and the
    ''' StreamReader decodes it with its default UTF-8 encoding.
    ''' </summary>
    Public Function SerializeToJsonString(objectToSerialize As Object) As String
        Using stream As MemoryStream = New MemoryStream()
            Dim serializer As DataContractJsonSerializer = New DataContractJsonSerializer(objectToSerialize.GetType)
            serializer.WriteObject(stream, objectToSerialize)
            ' The stream must be rewound after writing; otherwise ReadToEnd would start at the end
            ' and return an empty string.
            stream.Position = 0
            Using sr As StreamReader = New StreamReader(stream)
                Return sr.ReadToEnd()
            End Using
        End Using
    End Function

End Class
