' Holds one contact row from tbl_Contacts as a set of properties and moves it between the object
' and a SQL Server database through Enterprise Library's SqlDatabase. Callers set ConnectionString
' and ID first. Get_ContactDetails then loads the row whose RecNum equals ID into the private
' fields, deriving FullName and TextCID on the way. Set_ContactDetails writes the fields back,
' updating that row if it exists or inserting a new one whose RecNum comes from a downward counter
' in tbl_Counters. The new number is stored back in ID, so a second save of the same object
' updates the row instead of inserting another. Each method builds its own SqlDatabase from the
' connection string and keeps no database object after it returns.
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common

''' <summary>
''' Property values persist between calls. A load followed by a save writes back what was loaded,
''' plus any changes made in between, but only for the columns the save statements list.
''' </summary>
Public Class SRSContacts

#Region "Constructor and Destructor"

    ''' <summary>
    ''' Every field starts at its type default: strings Nothing, numbers 0 and Booleans False.
    ''' Set_ContactDetails still sends empty strings for unset text, because each parameter value is
    ''' prefixed with "".
    ''' </summary>
    Sub New()

        ' nothing as yet

    End Sub

#End Region

#Region "Public Properties"

    '----------------------------------------------------------------------------------------------------
    ' Public Properties
    '----------------------------------------------------------------------------------------------------

    Private strConnectionString As String
    ''' <summary>
    ''' Both database methods build a SqlDatabase from this value, so it must be set before either
    ''' of them is called.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return strConnectionString
        End Get
        Set(ByVal Value As String)
            strConnectionString = Value
        End Set
    End Property

    Private intID As Integer
    ''' <summary>
    ''' Both methods match this against RecNum in tbl_Contacts, writing it into the SQL text as an
    ''' integer. Set_ContactDetails replaces it with the new RecNum when it inserts, so after a
    ''' first save of a new contact it holds a negative number, or 0 if the counter row is absent.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return intID
        End Get
        Set(ByVal Value As Integer)
            intID = Value
        End Set
    End Property

    Private intCID As Integer
    ''' <summary>
    ''' Loaded from the CID column, with null read as 0. Set_ContactDetails ignores this value and
    ''' writes the literal 0 on both update and insert.
    ''' </summary>
    Public Property CID() As Integer
        Get
            Return intCID
        End Get
        Set(ByVal Value As Integer)
            intCID = Value
        End Set
    End Property

    Private strTextCID As String
    ''' <summary>
    ''' Get_ContactDetails builds this text form of CID: the digits of CID (42 gives "42"), or an
    ''' empty string when CID is 0 or null. Assigning it does not change CID, and neither save
    ''' statement uses it.
    ''' </summary>
    Public Property TextCID() As String
        Get
            Return strTextCID
        End Get
        Set(ByVal Value As String)
            strTextCID = Value
        End Set
    End Property

    Private datDateEntered As Date
    ''' <summary>
    ''' Holds Date's default value when the column is null. Set_ContactDetails does not read this
    ''' field; a new row gets the current time instead.
    ''' </summary>
    Public Property DateEntered() As Date
        Get
            Return datDateEntered
        End Get
        Set(ByVal Value As Date)
            datDateEntered = Value
        End Set
    End Property

    Private datLastUpdated As Date
    ''' <summary>
    ''' Set_ContactDetails stamps the row with the current time rather than this value, and does not
    ''' copy that time back into this field.
    ''' </summary>
    Public Property LastUpdated() As Date
        Get
            Return datLastUpdated
        End Get
        Set(ByVal Value As Date)
            datLastUpdated = Value
        End Set
    End Property

    Private strUsername As String
    Public Property Username() As String
        Get
            Return strUsername
        End Get
        Set(ByVal Value As String)
            strUsername = Value
        End Set
    End Property

    Private strTitle As String
    Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(ByVal Value As String)
            strTitle = Value
        End Set
    End Property

    Private strFullName As String
    ''' <summary>
    ''' Built only by Get_ContactDetails, from the name parts. No save statement includes it, so a
    ''' value assigned here is not stored.
    ''' </summary>
    Public Property FullName() As String
        Get
            Return strFullName
        End Get
        Set(ByVal Value As String)
            strFullName = Value
        End Set
    End Property

    Private strFirstName As String
    Public Property FirstName() As String
        Get
            Return strFirstName
        End Get
        Set(ByVal Value As String)
            strFirstName = Value
        End Set
    End Property

    Private strMiddleName As String
    Public Property MiddleName() As String
        Get
            Return strMiddleName
        End Get
        Set(ByVal Value As String)
            strMiddleName = Value
        End Set
    End Property

    Private strSurname As String
    Public Property Surname() As String
        Get
            Return strSurname
        End Get
        Set(ByVal Value As String)
            strSurname = Value
        End Set
    End Property

    Private strKnownAs As String
    ''' <summary>
    ''' After a load this holds FirstName when the KnownAs column was empty. A later save therefore
    ''' writes the first name into KnownAs.
    ''' </summary>
    Public Property KnownAs() As String
        Get
            Return strKnownAs
        End Get
        Set(ByVal Value As String)
            strKnownAs = Value
        End Set
    End Property

    Private strJobTitle As String
    Public Property JobTitle() As String
        Get
            Return strJobTitle
        End Get
        Set(ByVal Value As String)
            strJobTitle = Value
        End Set
    End Property
    Private strCompany As String
    Public Property Company() As String
        Get
            Return strCompany
        End Get
        Set(ByVal Value As String)
            strCompany = Value
        End Set
    End Property

    Private strSite As String
    Public Property Site() As String
        Get
            Return strSite
        End Get
        Set(ByVal Value As String)
            strSite = Value
        End Set
    End Property

    Private strCostCentre As String
    Public Property CostCentre() As String
        Get
            Return strCostCentre
        End Get
        Set(ByVal Value As String)
            strCostCentre = Value
        End Set
    End Property

    Private strDepartment As String
    ''' <summary>
    ''' Department, Division, Location, ComputerNum, Phone, Fax, Mobile, Email, Web and the address
    ''' properties map to the B-prefixed columns, e.g. Department to BDepartment.
    ''' </summary>
    Public Property Department() As String
        Get
            Return strDepartment
        End Get
        Set(ByVal Value As String)
            strDepartment = Value
        End Set
    End Property

    Private strDivision As String
    Public Property Division() As String
        Get
            Return strDivision
        End Get
        Set(ByVal Value As String)
            strDivision = Value
        End Set
    End Property

    Private strLocation As String
    Public Property Location() As String
        Get
            Return strLocation
        End Get
        Set(ByVal Value As String)
            strLocation = Value
        End Set
    End Property

    Private strComputerNum As String
    Public Property ComputerNum() As String
        Get
            Return strComputerNum
        End Get
        Set(ByVal Value As String)
            strComputerNum = Value
        End Set
    End Property

    Private strPhone As String
    Public Property Phone() As String
        Get
            Return strPhone
        End Get
        Set(ByVal Value As String)
            strPhone = Value
        End Set
    End Property

    Private strFax As String
    Public Property Fax() As String
        Get
            Return strFax
        End Get
        Set(ByVal Value As String)
            strFax = Value
        End Set
    End Property

    Private strMobile As String
    Public Property Mobile() As String
        Get
            Return strMobile
        End Get
        Set(ByVal Value As String)
            strMobile = Value
        End Set
    End Property


    Private strEmail As String
    Public Property Email() As String
        Get
            Return strEmail
        End Get
        Set(ByVal Value As String)
            strEmail = Value
        End Set
    End Property


    Private strWeb As String
    ''' <summary>
    ''' Loaded from BWeb, but BWeb is not among the columns Set_ContactDetails writes.
    ''' </summary>
    Public Property Web() As String
        Get
            Return strWeb
        End Get
        Set(ByVal Value As String)
            strWeb = Value
        End Set
    End Property

    Private strStreet As String
    Public Property Street() As String
        Get
            Return strStreet
        End Get
        Set(ByVal Value As String)
            strStreet = Value
        End Set
    End Property

    Private strCity As String
    Public Property City() As String
        Get
            Return strCity
        End Get
        Set(ByVal Value As String)
            strCity = Value
        End Set
    End Property

    Private strState As String
    Public Property State() As String
        Get
            Return strState
        End Get
        Set(ByVal Value As String)
            strState = Value
        End Set
    End Property

    Private strCountry As String
    Public Property Country() As String
        Get
            Return strCountry
        End Get
        Set(ByVal Value As String)
            strCountry = Value
        End Set
    End Property

    Private strZip As String
    Public Property Zip() As String
        Get
            Return strZip
        End Get
        Set(ByVal Value As String)
            strZip = Value
        End Set
    End Property

    Private strHomePhone As String
    ''' <summary>
    ''' The Home properties are filled from the H-prefixed columns by Get_ContactDetails.
    ''' Set_ContactDetails writes none of them, so on an existing row their stored values stay as
    ''' they were.
    ''' </summary>
    Public Property HomePhone() As String
        Get
            Return strHomePhone
        End Get
        Set(ByVal Value As String)
            strHomePhone = Value
        End Set
    End Property

    Private strHomeFax As String
    Public Property HomeFax() As String
        Get
            Return strHomeFax
        End Get
        Set(ByVal Value As String)
            strHomeFax = Value
        End Set
    End Property

    Private strHomeMobile As String
    Public Property HomeMobile() As String
        Get
            Return strHomeMobile
        End Get
        Set(ByVal Value As String)
            strHomeMobile = Value
        End Set
    End Property

    Private strHomeEmail As String
    Public Property HomeEmail() As String
        Get
            Return strHomeEmail
        End Get
        Set(ByVal Value As String)
            strHomeEmail = Value
        End Set
    End Property

    Private strHomeWeb As String
    Public Property HomeWeb() As String
        Get
            Return strHomeWeb
        End Get
        Set(ByVal Value As String)
            strHomeWeb = Value
        End Set
    End Property

    Private strHomeStreet As String
    Public Property HomeStreet() As String
        Get
            Return strHomeStreet
        End Get
        Set(ByVal Value As String)
            strHomeStreet = Value
        End Set
    End Property

    Private strHomeCity As String
    Public Property HomeCity() As String
        Get
            Return strHomeCity
        End Get
        Set(ByVal Value As String)
            strHomeCity = Value
        End Set
    End Property

    Private strHomeState As String
    Public Property HomeState() As String
        Get
            Return strHomeState
        End Get
        Set(ByVal Value As String)
            strHomeState = Value
        End Set
    End Property

    Private strHomeCountry As String
    Public Property HomeCountry() As String
        Get
            Return strHomeCountry
        End Get
        Set(ByVal Value As String)
            strHomeCountry = Value
        End Set
    End Property

    Private strHomeZip As String
    Public Property HomeZip() As String
        Get
            Return strHomeZip
        End Get
        Set(ByVal Value As String)
            strHomeZip = Value
        End Set
    End Property

    Private strNotes As String
    ''' <summary>
    ''' Loaded from Notes, with null giving an empty string. Neither save statement includes this
    ''' column.
    ''' </summary>
    Public Property Notes() As String
        Get
            Return strNotes
        End Get
        Set(ByVal Value As String)
            strNotes = Value
        End Set
    End Property

    Private blnStatus As Boolean
    ''' <summary>
    ''' A null Status column reads as False. Set_ContactDetails does not write Status.
    ''' </summary>
    Public Property Status() As Boolean
        Get
            Return blnStatus
        End Get
        Set(ByVal Value As Boolean)
            blnStatus = Value
        End Set
    End Property

    Private strTCustom1 As String
    ''' <summary>
    ''' TCustom1 to TCustom3 read tCustom1 to tCustom3, with null giving an empty string. Both the
    ''' update and the insert write them back.
    ''' </summary>
    Public Property TCustom1() As String
        Get
            Return strTCustom1
        End Get
        Set(ByVal Value As String)
            strTCustom1 = Value
        End Set
    End Property

    Private strTCustom2 As String
    Public Property TCustom2() As String
        Get
            Return strTCustom2
        End Get
        Set(ByVal Value As String)
            strTCustom2 = Value
        End Set
    End Property

    Private strTCustom3 As String
    Public Property TCustom3() As String
        Get
            Return strTCustom3
        End Get
        Set(ByVal Value As String)
            strTCustom3 = Value
        End Set
    End Property

    Private blnBCustom1 As Boolean
    ''' <summary>
    ''' BCustom1 to BCustom3 read bCustom1 to bCustom3, with null giving False. No save statement
    ''' includes them.
    ''' </summary>
    Public Property BCustom1() As Boolean
        Get
            Return blnBCustom1
        End Get
        Set(ByVal Value As Boolean)
            blnBCustom1 = Value
        End Set
    End Property

    Private blnBCustom2 As Boolean
    Public Property BCustom2() As Boolean
        Get
            Return blnBCustom2
        End Get
        Set(ByVal Value As Boolean)
            blnBCustom2 = Value
        End Set
    End Property

    Private blnBCustom3 As Boolean
    Public Property BCustom3() As Boolean
        Get
            Return blnBCustom3
        End Get
        Set(ByVal Value As Boolean)
            blnBCustom3 = Value
        End Set
    End Property

#End Region

#Region "Method Get_ContactDetails"

    '----------------------------------------------------------------------------------------------------
    ' Method Get_ContactDetails
    '----------------------------------------------------------------------------------------------------

    Public Function Get_ContactDetails() As Boolean

        ' get details in private properties

        Dim Database As SqlDatabase
        Dim DR As SqlClient.SqlDataReader
        Dim SQLstmt As String

        ' A new SqlDatabase for this call. The reader created below holds its connection until
        ' DR.Close is reached.
        Database = New SqlDatabase(strConnectionString)

        ' The result stays False unless a row is read. A RecNum with no row returns False and
        ' leaves every property exactly as it was before the call.
        Get_ContactDetails = False

        ' The column list uses the B and H prefixes that the property names drop. ID is appended
        ' as integer text, so the WHERE clause always compares RecNum with a number.
        SQLstmt = "SELECT CID, DateEntered, LastUpdated, Username, Title, FirstName, MiddleName, Surname, KnownAs, JobTitle, " & _
            "Company, Site, CostCentre, BDivision, BDepartment, BLocation, BComputerNum, BPhone, BFax, BMobile, BEmail, " & _
            "BWeb, BStreet, BCity, BState, BZip, BCountry, HPhone, HFax, HMobile, HEmail, HWeb, HStreet, HCity, HState, " & _
            "HZip, HCountry, Notes, Status, bCustom1, bCustom2, bCustom3, tCustom1, tCustom2, tCustom3 " & _
            "FROM tbl_Contacts WHERE RecNum = " & intID.ToString

        DR = Database.ExecuteReader(CommandType.Text, SQLstmt)

        ' Only the first row is read. If several rows shared this RecNum, the rest would be
        ' ignored.
        If DR.Read Then

            Get_ContactDetails = True

            ' A CID of 0 and a null CID both give CID 0 and an empty TextCID, so callers cannot
            ' tell the two apart from these properties.
            If Not IsDBNull(DR.Item("CID")) Then
                intCID = DR.Item("CID")
                strTextCID = intCID.ToString
                If intCID = 0 Then
                    strTextCID = ""
                End If
            Else
                intCID = 0
                strTextCID = ""
            End If

            ' A null date becomes Nothing, which for a Date is its default value rather than a
            ' null. Callers detect a missing date by comparing against that default.
            If Not IsDBNull(DR.Item("DateEntered")) Then
                datDateEntered = DR.Item("DateEntered")
            Else
                datDateEntered = Nothing
            End If
            If Not IsDBNull(DR.Item("LastUpdated")) Then
                datLastUpdated = DR.Item("LastUpdated")
            Else
                datLastUpdated = Nothing
            End If

            ' The "" & prefix turns a null column into an empty string, so after a successful load
            ' these text properties are never Nothing.
            strUsername = "" & DR.Item("Username")
            strTitle = "" & DR.Item("Title")
            strFirstName = "" & DR.Item("FirstName")
            strMiddleName = "" & DR.Item("MiddleName")
            strSurname = "" & DR.Item("Surname")
            strKnownAs = "" & DR.Item("KnownAs")
            ' FullName joins Title, then KnownAs or (when KnownAs is empty) FirstName, then
            ' MiddleName and Surname, with one space between non-empty parts. Title "Dr", KnownAs
            ' "", FirstName "Ann", MiddleName "" and Surname "Lee" give "Dr Ann Lee"; with KnownAs
            ' "Annie" they give "Dr Annie Lee".
            strFullName = ""
            If strTitle <> "" Then strFullName = strTitle
            ' Each part checks whether strFullName is still empty so that no leading space
            ' appears. With only Surname "Lee" set, the result is just "Lee".
            If strKnownAs <> "" Then
                If strFullName <> "" Then
                    strFullName += " " & strKnownAs
                Else
                    strFullName = strKnownAs
                End If
            Else
                If strFirstName <> "" Then
                    If strFullName <> "" Then
                        strFullName += " " & strFirstName
                    Else
                        strFullName = strFirstName
                    End If
                End If
            End If
            If strMiddleName <> "" Then
                If strFullName <> "" Then
                    strFullName += " " & strMiddleName
                Else
                    strFullName = strMiddleName
                End If
            End If
            If strSurname <> "" Then
                If strFullName <> "" Then
                    strFullName += " " & strSurname
                Else
                    strFullName = strSurname
                End If
            End If
            ' This runs after FullName is built. From here on KnownAs falls back to FirstName, so
            ' it is empty only when both columns are empty.
            If strKnownAs = "" Then
                strKnownAs = strFirstName
            End If
            ' The business columns are read into the properties without their B prefix, e.g.
            ' BPhone into Phone. Null values become empty strings as above.
            strCompany = "" & DR.Item("Company")
            strSite = "" & DR.Item("Site")
            strCostCentre = "" & DR.Item("CostCentre")
            strJobTitle = "" & DR.Item("JobTitle")
            strDepartment = "" & DR.Item("BDepartment")
            strDivision = "" & DR.Item("BDivision")
            strLocation = "" & DR.Item("BLocation")
            strComputerNum = "" & DR.Item("BComputerNum")
            strPhone = "" & DR.Item("BPhone")
            strFax = "" & DR.Item("BFax")
            strMobile = "" & DR.Item("BMobile")
            strEmail = "" & DR.Item("BEmail")
            strWeb = "" & DR.Item("BWeb")
            strStreet = "" & DR.Item("BStreet")
            strCity = "" & DR.Item("BCity")
            strState = "" & DR.Item("BState")
            strZip = "" & DR.Item("BZip")
            strCountry = "" & DR.Item("BCountry")

            ' The home columns are read the same way, H-prefixed column to Home property.
            strHomePhone = "" & DR.Item("HPhone")
            strHomeFax = "" & DR.Item("HFax")
            strHomeMobile = "" & DR.Item("HMobile")
            strHomeEmail = "" & DR.Item("HEmail")
            strHomeWeb = "" & DR.Item("HWeb")
            strHomeStreet = "" & DR.Item("HStreet")
            strHomeCity = "" & DR.Item("HCity")
            strHomeState = "" & DR.Item("HState")
            strHomeZip = "" & DR.Item("HZip")
            strHomeCountry = "" & DR.Item("HCountry")

            strNotes = "" & DR.Item("Notes")

            ' Status and the Boolean custom columns rely on implicit conversion from the reader's
            ' value. A null gives False.
            If Not IsDBNull(DR.Item("Status")) Then
                blnStatus = DR.Item("Status")
            Else
                blnStatus = False
            End If
            If Not IsDBNull(DR.Item("bCustom1")) Then
                blnBCustom1 = DR.Item("bCustom1")
            Else
                blnBCustom1 = False
            End If
            If Not IsDBNull(DR.Item("bCustom2")) Then
                blnBCustom2 = DR.Item("bCustom2")
            Else
                blnBCustom2 = False
            End If
            If Not IsDBNull(DR.Item("bCustom3")) Then
                blnBCustom3 = DR.Item("bCustom3")
            Else
                blnBCustom3 = False
            End If

            ' The text custom fields use explicit null checks, which end with the same
            ' empty-string result as the "" & form used above.
            If Not IsDBNull(DR.Item("tCustom1")) Then
                strTCustom1 = DR.Item("tCustom1")
            Else
                strTCustom1 = ""
            End If
            If Not IsDBNull(DR.Item("tCustom2")) Then
                strTCustom2 = DR.Item("tCustom2")
            Else
                strTCustom2 = ""
            End If
            If Not IsDBNull(DR.Item("tCustom3")) Then
                strTCustom3 = DR.Item("tCustom3")
            Else
                strTCustom3 = ""
            End If

        End If

        ' The reader is closed whether or not a row was found, which frees the connection it held.
        DR.Close()
        DR = Nothing

        Database = Nothing

    End Function

#End Region


#Region "Method Set_ContactDetails"

    '----------------------------------------------------------------------------------------------------
    ' Method Set_ContactDetails
    '----------------------------------------------------------------------------------------------------
    Public Function Set_ContactDetails() As Integer

        ' sets details in tbl_Contacts
        ' if the record does not exist then create a new Record otherwise edit current record

        Dim Database As SqlDatabase
        Dim DR As SqlClient.SqlDataReader
        Dim Cmd As DbCommand
        Dim SQLstmt As String
        Dim ReturnVal As Integer
        Dim NumRec As Integer
        Dim blnFound As Boolean
        Dim intNextNum As Integer
        ' fldList and fldVals are used only by the insert branch. They hold the column list and
        ' the matching VALUES list.
        Dim fldList As String = ""
        Dim fldVals As String = ""

        ' A fresh SqlDatabase for this call, built from the same connection string as the load.
        Database = New SqlDatabase(strConnectionString)

        blnFound = False

        ' ###################################################################################
        ' check if record already exists
        ' ###################################################################################
        SQLstmt = "SELECT COUNT(*) AS NumRec FROM tbl_Contacts " & _
              "WHERE RecNum = " & intID.ToString

        ' COUNT(*) returns one row even when nothing matches, so NumRec is set here. Any count
        ' above 0 sends the method down the update branch; 0 sends it to the insert.
        DR = Database.ExecuteReader(CommandType.Text, SQLstmt)

        If DR.Read() Then
            NumRec = DR.Item("NumRec")
        End If
        If NumRec <> 0 Then
            blnFound = True
        End If
        DR.Close()

        ' ###################################################################################
        ' update existing record
        ' ###################################################################################
        If blnFound Then

            ' The update always sets CID to 0 and takes LastUpdated from the current time.
            ' DateEntered, BWeb, the home columns, Notes, Status and the Boolean custom columns
            ' are not in the SET list, so they keep their stored values.
            SQLstmt = "UPDATE tbl_Contacts " & _
                "Set " & _
                "CID = 0, " & _
                "Title = @Title, " & _
                "FirstName = @FirstName, " & _
                "MiddleName = @MiddleName, " & _
                "Surname = @Surname, " & _
                "KnownAs = @KnownAs, " & _
                "JobTitle = @JobTitle, " & _
                "Company = @Company, " & _
                "Site = @Site, " & _
                "CostCentre = @CostCentre, " & _
                "BDivision = @BDivision, " & _
                "BDepartment = @BDepartment, " & _
                "BLocation = @BLocation, " & _
                "BComputerNum = @BComputerNum, " & _
                "Username = @Username, " & _
                "BPhone = @BPhone, " & _
                "BFax = @BFax, " & _
                "BMobile = @BMobile, " & _
                "BEmail = @BEmail, " & _
                "BStreet = @BStreet, " & _
                "BCity = @BCity, " & _
                "BState = @BState, " & _
                "BZip = @BZip, " & _
                "BCountry = @BCountry, " & _
                "tCustom1 = @tCustom1, " & _
                "tCustom2 = @tCustom2, " & _
                "tCustom3 = @tCustom3, " & _
                "LastUpdated = @LastUpdated " & _
                "WHERE RecNum = " & intID.ToString

            ' Each parameter name must match a placeholder in SQLstmt. The "" & prefix sends an
            ' empty string instead of a null when a property was never set.
            Cmd = Database.GetSqlStringCommand(SQLstmt)
            Database.AddInParameter(Cmd, "@Title", DbType.String, "" & strTitle)
            Database.AddInParameter(Cmd, "@FirstName", DbType.String, "" & strFirstName)
            Database.AddInParameter(Cmd, "@MiddleName", DbType.String, "" & strMiddleName)
            Database.AddInParameter(Cmd, "@Surname", DbType.String, "" & strSurname)
            Database.AddInParameter(Cmd, "@KnownAs", DbType.String, "" & strKnownAs)
            Database.AddInParameter(Cmd, "@JobTitle", DbType.String, "" & strJobTitle)
            Database.AddInParameter(Cmd, "@Company", DbType.String, "" & strCompany)
            Database.AddInParameter(Cmd, "@Site", DbType.String, "" & strSite)
            Database.AddInParameter(Cmd, "@CostCentre", DbType.String, "" & strCostCentre)
            Database.AddInParameter(Cmd, "@BDivision", DbType.String, "" & strDivision)
            Database.AddInParameter(Cmd, "@BDepartment", DbType.String, "" & strDepartment)
            Database.AddInParameter(Cmd, "@BLocation", DbType.String, "" & strLocation)
            Database.AddInParameter(Cmd, "@BComputerNum", DbType.String, "" & strComputerNum)
            Database.AddInParameter(Cmd, "@Username", DbType.String, "" & strUsername)
            Database.AddInParameter(Cmd, "@BPhone", DbType.String, "" & strPhone)
            Database.AddInParameter(Cmd, "@BFax", DbType.String, "" & strFax)
            Database.AddInParameter(Cmd, "@BMobile", DbType.String, "" & strMobile)
            Database.AddInParameter(Cmd, "@BEmail", DbType.String, "" & strEmail)
            Database.AddInParameter(Cmd, "@BStreet", DbType.String, "" & strStreet)
            Database.AddInParameter(Cmd, "@BCity", DbType.String, "" & strCity)
            Database.AddInParameter(Cmd, "@BState", DbType.String, "" & strState)
            Database.AddInParameter(Cmd, "@BZip", DbType.String, "" & strZip)
            Database.AddInParameter(Cmd, "@BCountry", DbType.String, "" & strCountry)
            Database.AddInParameter(Cmd, "@tCustom1", DbType.String, "" & strTCustom1)
            Database.AddInParameter(Cmd, "@tCustom2", DbType.String, "" & strTCustom2)
            Database.AddInParameter(Cmd, "@tCustom3", DbType.String, "" & strTCustom3)
            ' Now() is the clock of the machine running this code, not the database server's
            ' clock.
            Database.AddInParameter(Cmd, "@LastUpdated", DbType.DateTime, Now())

            ' RecNum is not changed by the update, so ID and the return value stay as they were.
            ReturnVal = Database.ExecuteNonQuery(Cmd)

            ' ###################################################################################
            ' add new record
            ' ###################################################################################
        Else

            ' start with zero for unmanaged records and use next number
            SQLstmt = "BEGIN TRANSACTION; " & _
                "UPDATE tbl_Counters SET UnmanagedContacts = UnmanagedContacts - 1 Where RecID=1; " & _
                "SELECT UnmanagedContacts + 1 AS UnmanagedContacts From tbl_Counters Where RecID=1; " & _
                "COMMIT TRANSACTION"

            ' The decrement and the read-back are sent as one batch wrapped in a transaction. The
            ' value read is therefore the one this batch's update produced.
            DR = Database.ExecuteReader(CommandType.Text, SQLstmt)

            ' The counter counts downward. It is decremented and read in one transaction; the stored
            ' value minus one becomes the new RecNum, so a counter of 0 gives -1, and -6 gives -7. If
            ' tbl_Counters has no row with RecID 1, intNextNum stays 0. The new record then gets
            ' RecNum 0 and the counter update changes no row.
            If DR.Read() Then
                intNextNum = DR.Item("UnmanagedContacts")
                intNextNum -= 1
            End If
            ' ID now holds the new key, so both the ID property and the return value report it
            ' even before the INSERT runs.
            intID = intNextNum
            DR.Close()

            ' This update changes the row only when the counter stands above intNextNum, so it can
            ' lower the counter but never raise it. After the batch above, the counter already
            ' equals intNextNum (both -7 when it started at -6), so it usually matches no row.
            SQLstmt = "UPDATE tbl_Counters " & _
                    "SET " & _
                    "UnmanagedContacts = " & intNextNum.ToString & " " & _
                    "Where RecID=1 AND UnmanagedContacts > " & intNextNum.ToString

            ReturnVal = Database.ExecuteNonQuery(CommandType.Text, SQLstmt)

            ' The column order here must line up one for one with fldVals below. BDepartment comes
            ' before BDivision in both lists.
            fldList = "(RecNum, " & _
                "CID, " & _
                "Title, " & _
                "FirstName, " & _
                "MiddleName, " & _
                "Surname, " & _
                "KnownAs, " & _
                "JobTitle, " & _
                "Company, " & _
                "Site, " & _
                "CostCentre, " & _
                "BDepartment, " & _
                "BDivision, " & _
                "BLocation, " & _
                "BComputerNum, " & _
                "Username, " & _
                "BPhone, " & _
                "BFax, " & _
                "BMobile, " & _
                "BEmail, " & _
                "BStreet, " & _
                "BCity, " & _
                "BState, " & _
                "BZip, " & _
                "BCountry, " & _
                "tCustom1, " & _
                "tCustom2, " & _
                "tCustom3, " & _
                "DateEntered, " & _
                "LastUpdated)"

            ' RecNum is written as the literal value of intID and CID as the literal 0. Every
            ' other value is a parameter.
            fldVals = "(" & intID.ToString & ", " & _
                "0" & _
                ", @Title" & _
                ", @FirstName" & _
                ", @MiddleName" & _
                ", @Surname" & _
                ", @KnownAs" & _
                ", @JobTitle" & _
                ", @Company" & _
                ", @Site" & _
                ", @CostCentre" & _
                ", @BDepartment" & _
                ", @BDivision" & _
                ", @BLocation" & _
                ", @BComputerNum" & _
                ", @Username" & _
                ", @BPhone" & _
                ", @BFax" & _
                ", @BMobile" & _
                ", @BEmail" & _
                ", @BStreet" & _
                ", @BCity" & _
                ", @BState" & _
                ", @BZip" & _
                ", @BCountry" & _
                ", @tCustom1" & _
                ", @tCustom2" & _
                ", @tCustom3" & _
                ", @DateEntered" & _
                ", @LastUpdated)"

            SQLstmt = "INSERT INTO tbl_Contacts " & fldList & " VALUES " & fldVals

            ' SqlClient binds these parameters by name, so the calls need not follow the order of
            ' fldVals, but each placeholder needs exactly one of them.
            Cmd = Database.GetSqlStringCommand(SQLstmt)
            Database.AddInParameter(Cmd, "@Title", DbType.String, "" & strTitle)
            Database.AddInParameter(Cmd, "@FirstName", DbType.String, "" & strFirstName)
            Database.AddInParameter(Cmd, "@MiddleName", DbType.String, "" & strMiddleName)
            Database.AddInParameter(Cmd, "@Surname", DbType.String, "" & strSurname)
            Database.AddInParameter(Cmd, "@KnownAs", DbType.String, "" & strKnownAs)
            Database.AddInParameter(Cmd, "@JobTitle", DbType.String, "" & strJobTitle)
            Database.AddInParameter(Cmd, "@Company", DbType.String, "" & strCompany)
            Database.AddInParameter(Cmd, "@Site", DbType.String, "" & strSite)
            Database.AddInParameter(Cmd, "@CostCentre", DbType.String, "" & strCostCentre)
            Database.AddInParameter(Cmd, "@BDepartment", DbType.String, "" & strDepartment)
            Database.AddInParameter(Cmd, "@BDivision", DbType.String, "" & strDivision)
            Database.AddInParameter(Cmd, "@BLocation", DbType.String, "" & strLocation)
            Database.AddInParameter(Cmd, "@BComputerNum", DbType.String, "" & strComputerNum)
            Database.AddInParameter(Cmd, "@Username", DbType.String, "" & strUsername)
            Database.AddInParameter(Cmd, "@BPhone", DbType.String, "" & strPhone)
            Database.AddInParameter(Cmd, "@BFax", DbType.String, "" & strFax)
            Database.AddInParameter(Cmd, "@BMobile", DbType.String, "" & strMobile)
            Database.AddInParameter(Cmd, "@BEmail", DbType.String, "" & strEmail)
            Database.AddInParameter(Cmd, "@BStreet", DbType.String, "" & strStreet)
            Database.AddInParameter(Cmd, "@BCity", DbType.String, "" & strCity)
            Database.AddInParameter(Cmd, "@BState", DbType.String, "" & strState)
            Database.AddInParameter(Cmd, "@BZip", DbType.String, "" & strZip)
            Database.AddInParameter(Cmd, "@BCountry", DbType.String, "" & strCountry)
            Database.AddInParameter(Cmd, "@tCustom1", DbType.String, "" & strTCustom1)
            Database.AddInParameter(Cmd, "@tCustom2", DbType.String, "" & strTCustom2)
            Database.AddInParameter(Cmd, "@tCustom3", DbType.String, "" & strTCustom3)
            ' DateEntered and LastUpdated come from two separate Now() calls, so the two stored
            ' times can differ slightly.
            Database.AddInParameter(Cmd, "@DateEntered", DbType.DateTime, Now())
            Database.AddInParameter(Cmd, "@LastUpdated", DbType.DateTime, Now())

            ReturnVal = Database.ExecuteNonQuery(Cmd)

        End If

        ' Reached after both branches. In the update branch DR was already closed after the count;
        ' in the insert branch it was closed after the counter read.
        DR = Nothing
        Database = Nothing

        ' Returns the RecNum the data was saved under: the unchanged ID on update, or the
        ' counter-derived number on insert, which is negative, or 0 if the counter row is missing.
        Return intID

    End Function

#End Region

End Class
