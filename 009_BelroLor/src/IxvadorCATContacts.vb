' Holds one contact row from tbl_ClientAccess in private fields behind read/write properties, and
' moves it to and from SQL Server through the Enterprise Library SqlDatabase wrapper.
' Get_ContactDetails reads the row whose RecNum equals ID, fills the fields (NULL columns become
' empty strings, False or Nothing), builds FullName and gives KnownAs a fallback.
' Set_ContactDetails counts rows with that RecNum, then updates the row in place or takes a new ID
' from the UnmanagedContacts counter in tbl_Counters and inserts a row, returning the ID either
' way. ConnectionString must be set before either method is called, and ID must be set before a
' read or an update.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient

''' <summary>
''' The two data methods share state only through these fields. Get_ContactDetails overwrites them
''' from one row. Set_ContactDetails writes them back and, on the insert path, replaces ID, so a
''' caller that loads, edits and saves works on the same instance throughout.
''' </summary>
Public Class IxvadorCATContacts
	''' <summary>
	''' Each data method builds a new SqlDatabase from this value, so changing it between calls
	''' switches databases for the next call.
	''' </summary>
	Private strConnectionString As String
       ''' <summary>
       ''' Matched against the RecNum column in every query. Set_ContactDetails replaces it with the
       ''' counter-derived value when no row with this RecNum exists.
       ''' </summary>
       Private intID As Integer
       ''' <summary>
       ''' Kept as an integer for SQL. TextCID is its display form and is only refreshed when
       ''' Get_ContactDetails runs.
       ''' </summary>
       Private intCID As Integer
       ''' <summary>
       ''' Left as Nothing, the default Date value, when the column is NULL.
       ''' </summary>
       Private datDateEntered As Date
       Private datLastUpdated As Date
       Private strUsername As String
       Private strPassword As String

	''' <summary>
	''' Blank rather than "0" when CID is zero or NULL.
	''' </summary>
	Private strTextCID As String
       Private strTitle As String
       ''' <summary>
       ''' Derived on each successful read from Title, KnownAs or FirstName, MiddleName and Surname.
       ''' No query writes it back.
       ''' </summary>
       Private strFullName As String
       Private strFirstName As String
       Private strMiddleName As String
       Private strSurname As String
       Private strKnownAs As String
       Private strJobTitle As String
       Private strCompany As String
       Private strSite As String
       Private strCostCentre As String
       Private strEmployeeNumber As String
       Private strBOrg1 As String
       Private strBOrg2 As String
       Private strBOrg3 As String
       Private strBOrg4 As String
       Private strComputerNum As String
       Private strPhone As String
       Private strFax As String
       Private strMobile As String
       Private strEmail As String
       Private strWeb As String

       Private strStreet As String
       Private strCity As String
       Private strState As String
       Private strCountry As String
       Private strZip As String

       Private strHomePhone As String
       Private strHomeFax As String
       Private strHomeMobile As String
       Private strHomeEmail As String
       Private strHomeWeb As String

       Private strHomeStreet As String
       Private strHomeCity As String
       Private strHomeState As String
       Private strHomeCountry As String
       Private strHomeZip As String
       Private strNotes As String

       Private strTCustom1 As String
       Private strTCustom2 As String
       Private strTCustom3 As String

       ''' <summary>
       ''' Sent to SQL as 1 or 0 through DBBoolean.
       ''' </summary>
       Private blnStatus As Boolean
       Private blnBCustom1 As Boolean
       Private blnBCustom2 As Boolean
       Private blnBCustom3 As Boolean

	''' <summary>
	''' Must be assigned before Get_ContactDetails or Set_ContactDetails, since both pass it
	''' straight to the SqlDatabase constructor.
	''' </summary>
	Public Property ConnectionString() As String
		Get
			Return strConnectionString
		End Get
		Set(ByVal Value As String)
			strConnectionString = Value
		End Set
	End Property

	''' <summary>
	''' Filled by Get_ContactDetails. Set_ContactDetails does not write this value and stamps the
	''' current time on insert instead.
	''' </summary>
	Public Property DateEntered() As Date
		Get
			Return datDateEntered
		End Get
		Set(ByVal Value As Date)
			datDateEntered = Value
		End Set
	End Property
	''' <summary>
	''' Set_ContactDetails ignores the value held here and writes the current time on every update
	''' and insert.
	''' </summary>
	Public Property LastUpdated() As Date
		Get
			Return datLastUpdated
		End Get
		Set(ByVal Value As Date)
			datLastUpdated = Value
		End Set
	End Property

       Public Property Status() As Boolean
           Get
               Return blnStatus
           End Get
           Set(ByVal Value As Boolean)
               blnStatus = Value
           End Set
       End Property

       Public Property BCustom1() As Boolean
           Get
               Return blnBCustom1
           End Get
           Set(ByVal Value As Boolean)
               blnBCustom1 = Value
           End Set
       End Property
       Public Property BCustom2() As Boolean
           Get
               Return blnBCustom2
           End Get
           Set(ByVal Value As Boolean)
               blnBCustom2 = Value
           End Set
       End Property
       Public Property BCustom3() As Boolean
           Get
               Return blnBCustom3
           End Get
           Set(ByVal Value As Boolean)
               blnBCustom3 = Value
           End Set
       End Property

       Public Property TCustom1() As String
           Get
               Return strTCustom1
           End Get
           Set(ByVal Value As String)
               strTCustom1 = Value
           End Set
       End Property
       Public Property TCustom2() As String
           Get
               Return strTCustom2
           End Get
           Set(ByVal Value As String)
               strTCustom2 = Value
           End Set
       End Property
       Public Property TCustom3() As String
           Get
               Return strTCustom3
           End Get
           Set(ByVal Value As String)
               strTCustom3 = Value
           End Set
       End Property

       ''' <summary>
       ''' Stored in, and written back to, the Username column like any other text field.
       ''' </summary>
       Public Property Username() As String
           Get
               Return strUsername
           End Get
           Set(ByVal Value As String)
               strUsername = Value
           End Set
       End Property
       Public Property Password() As String
           Get
               Return strPassword
           End Get
           Set(ByVal Value As String)
               strPassword = Value
           End Set
       End Property      
       Public Property Notes() As String
           Get
               Return strNotes
           End Get
           Set(ByVal Value As String)
               strNotes = Value
           End Set
       End Property

       Public Property Email() As String
           Get
               Return strEmail
           End Get
           Set(ByVal Value As String)
               strEmail = Value
           End Set
       End Property
       Public Property Fax() As String
           Get
               Return strFax
           End Get
           Set(ByVal Value As String)
               strFax = Value
           End Set
       End Property
       Public Property Mobile() As String
           Get
               Return strMobile
           End Get
           Set(ByVal Value As String)
               strMobile = Value
           End Set
       End Property
       Public Property Phone() As String
           Get
               Return strPhone
           End Get
           Set(ByVal Value As String)
               strPhone = Value
           End Set
       End Property    
       Public Property Web() As String
           Get
               Return strWeb
           End Get
           Set(ByVal Value As String)
               strWeb = Value
           End Set
       End Property

       Public Property HomeEmail() As String
           Get
               Return strHomeEmail
           End Get
           Set(ByVal Value As String)
               strHomeEmail = Value
           End Set
       End Property
       Public Property HomeFax() As String
           Get
               Return strHomeFax
           End Get
           Set(ByVal Value As String)
               strHomeFax = Value
           End Set
       End Property
       Public Property HomeMobile() As String
           Get
               Return strHomeMobile
           End Get
           Set(ByVal Value As String)
               strHomeMobile = Value
           End Set
       End Property
       Public Property HomePhone() As String
           Get
               Return strHomePhone
           End Get
           Set(ByVal Value As String)
               strHomePhone = Value
           End Set
       End Property
       Public Property HomeWeb() As String
           Get
               Return strHomeWeb
           End Get
           Set(ByVal Value As String)
               strHomeWeb = Value
           End Set
       End Property

       Public Property Title() As String
           Get
               Return strTitle
           End Get
           Set(ByVal Value As String)
               strTitle = Value
           End Set
       End Property
       ''' <summary>
       ''' Assigning it has no effect on the database. The next successful Get_ContactDetails
       ''' rebuilds it from the name parts.
       ''' </summary>
       Public Property FullName() As String
           Get
               Return strFullName
           End Get
           Set(ByVal Value As String)
               strFullName = Value
           End Set
       End Property
       Public Property FirstName() As String
           Get
               Return strFirstName
           End Get
           Set(ByVal Value As String)
               strFirstName = Value
           End Set
       End Property
       Public Property MiddleName() As String
           Get
               Return strMiddleName
           End Get
           Set(ByVal Value As String)
               strMiddleName = Value
           End Set
       End Property
       Public Property Surname() As String
           Get
               Return strSurname
           End Get
           Set(ByVal Value As String)
               strSurname = Value
           End Set
       End Property
       ''' <summary>
       ''' After a read this holds FirstName whenever the stored KnownAs was blank. Saving that
       ''' instance therefore writes the first name into the KnownAs column.
       ''' </summary>
       Public Property KnownAs() As String
           Get
               Return strKnownAs
           End Get
           Set(ByVal Value As String)
               strKnownAs = Value
           End Set
       End Property
       Public Property JobTitle() As String
           Get
               Return strJobTitle
           End Get
           Set(ByVal Value As String)
               strJobTitle = Value
           End Set
       End Property
       Public Property Company() As String
           Get
               Return strCompany
           End Get
           Set(ByVal Value As String)
               strCompany = Value
           End Set
       End Property
       Public Property Site() As String
           Get
               Return strSite
           End Get
           Set(ByVal Value As String)
               strSite = Value
           End Set
       End Property
       Public Property CostCentre() As String
           Get
               Return strCostCentre
           End Get
           Set(ByVal Value As String)
               strCostCentre = Value
           End Set
       End Property
       Public Property EmployeeNumber() As String
           Get
               Return strEmployeeNumber
           End Get
           Set(ByVal Value As String)
               strEmployeeNumber = Value
           End Set
       End Property
 
	Public Property BOrg1() As String
		Get
			Return strBOrg1
		End Get
           Set(ByVal Value As String)
			strBOrg1 = Value
		End Set
	End Property

	Public Property BOrg2() As String
		Get
			Return strBOrg2
		End Get
           Set(ByVal Value As String)
			strBOrg2 = Value
           End Set
       End Property
	Public Property BOrg3() As String
		Get
			Return strBOrg3
		End Get
           Set(ByVal Value As String)
			strBOrg3 = Value
		End Set
	End Property
	Public Property BOrg4() As String
		Get
			Return strBOrg4
		End Get
           Set(ByVal Value As String)
			strBOrg4 = Value
		End Set
	End Property

       Public Property ComputerNum() As String
           Get
               Return strComputerNum
           End Get
           Set(ByVal Value As String)
               strComputerNum = Value
           End Set
       End Property

       Public Property Street() As String
           Get
               Return strStreet
           End Get
           Set(ByVal Value As String)
               strStreet = Value
           End Set
       End Property

       Public Property City() As String
           Get
               Return strCity
           End Get
           Set(ByVal Value As String)
               strCity = Value
           End Set
       End Property


       Public Property State() As String
           Get
               Return strState
           End Get
           Set(ByVal Value As String)
               strState = Value
           End Set
       End Property
       Public Property Zip() As String
           Get
               Return strZip
           End Get
           Set(ByVal Value As String)
               strZip = Value
           End Set
       End Property
       Public Property Country() As String
           Get
               Return strCountry
           End Get
           Set(ByVal Value As String)
               strCountry = Value
           End Set
       End Property

       Public Property HomeStreet() As String
           Get
               Return strHomeStreet
           End Get
           Set(ByVal Value As String)
               strHomeStreet = Value
           End Set
       End Property

       Public Property HomeCity() As String
           Get
               Return strHomeCity
           End Get
           Set(ByVal Value As String)
               strHomeCity = Value
           End Set
       End Property


       Public Property HomeState() As String
           Get
               Return strHomeState
           End Get
           Set(ByVal Value As String)
               strHomeState = Value
           End Set
       End Property
       Public Property HomeZip() As String
           Get
               Return strHomeZip
           End Get
           Set(ByVal Value As String)
               strHomeZip = Value
           End Set
       End Property
       Public Property HomeCountry() As String
           Get
               Return strHomeCountry
           End Get
           Set(ByVal Value As String)
               strHomeCountry = Value
           End Set
       End Property

	''' <summary>
	''' The RecNum key used by both data methods. After Set_ContactDetails inserts a row, it holds
	''' the newly allocated number.
	''' </summary>
	Public Property ID() As Integer
		Get
			Return intID
		End Get
		Set(ByVal Value As Integer)
			intID = Value
		End Set
	End Property
	Public Property CID() As Integer
		Get
			Return intCID
		End Get
		Set(ByVal Value As Integer)
			intCID = Value
		End Set
	End Property

	''' <summary>
	''' Setting CID does not update this, and setting this does not update CID. Only
	''' Get_ContactDetails keeps the two consistent.
	''' </summary>
	Public Property TextCID() As String
		Get
			Return strTextCID
		End Get
		Set(ByVal Value As String)
			strTextCID = Value
		End Set
	End Property

	''' <summary>
	''' Returns True only when a row with RecNum equal to ID was read. On False no field is touched,
	''' so the object keeps whatever values it held before the call.
	''' </summary>
	Public Function Get_ContactDetails() As Boolean
		'Get single Instance for editing, based on intID
		Dim dbSRS As New SqlDatabase(strConnectionString)
		Dim dtrContacts As SqlDataReader
		Dim strSQL As String
		Dim blnReadSuccess As Boolean

		blnReadSuccess = False
		' intID is an Integer, so its ToString adds only digits and an optional minus sign to the
		' statement.
		strSQL = "SELECT CID, DateEntered, LastUpdated, Username, Password, Title, FirstName, MiddleName, Surname, KnownAs, JobTitle, Company, Site, CostCentre, EmployeeNumber, BOrg1, BOrg2, BOrg3, BOrg4, BComputerNum, BPhone, BFax, BMobile, BEmail, BWeb, BStreet, BCity, BState, BZip, BCountry, HPhone, HFax, HMobile, HEmail, HWeb, HStreet, HCity, HState, HZip, HCountry, Notes, Status, bCustom1, bCustom2, bCustom3, tCustom1, tCustom2, tCustom3 FROM tbl_ClientAccess WHERE RecNum = " & intID.ToString

		dtrContacts = dbSRS.ExecuteReader(CommandType.Text, strSQL)
		' Only the first row is read. RecNum is treated as identifying a single contact.
		If dtrContacts.Read Then
			blnReadSuccess = True

			'Load Property values
               If Not IsDBNull(dtrContacts("CID")) Then
                   intCID = dtrContacts("CID")
                   strTextCID = intCID.ToString
                   If intCID = 0 Then strTextCID = ""
               Else
                   intCID = 0
                   strTextCID = ""
               End If
               ' Each column is checked with IsDBNull before the reader's Object value is
               ' converted into the field's type. A NULL would otherwise fail that conversion.
               If Not IsDBNull(dtrContacts("DateEntered")) Then datDateEntered = dtrContacts("DateEntered") Else datDateEntered = Nothing
               If Not IsDBNull(dtrContacts("LastUpdated")) Then datLastUpdated = dtrContacts("LastUpdated") Else datLastUpdated = Nothing
               If Not IsDBNull(dtrContacts("Username")) Then strUsername = dtrContacts("Username") Else strUsername = ""
               If Not IsDBNull(dtrContacts("Password")) Then strPassword = dtrContacts("Password") Else strPassword = ""

               If Not IsDBNull(dtrContacts("Title")) Then strTitle = dtrContacts("Title") Else strTitle = ""
               If Not IsDBNull(dtrContacts("FirstName")) Then strFirstName = dtrContacts("FirstName") Else strFirstName = ""
               If Not IsDBNull(dtrContacts("MiddleName")) Then strMiddleName = dtrContacts("MiddleName") Else strMiddleName = ""
               If Not IsDBNull(dtrContacts("Surname")) Then strSurname = dtrContacts("Surname") Else strSurname = ""
               If Not IsDBNull(dtrContacts("KnownAs")) Then strKnownAs = dtrContacts("KnownAs") Else strKnownAs = ""

               ' Parts are joined with one space and only when non-blank, so there are no leading
               ' or doubled spaces. Title "Dr", KnownAs "", FirstName "X", MiddleName "", Surname
               ' "Y" gives "Dr X Y". A non-blank KnownAs such as "Z" replaces the first name and
               ' gives "Dr Z Y".
               strFullName = ""
               If strTitle <> "" Then
                   strFullName = strTitle
               End If
               ' KnownAs takes priority over FirstName, and only one of them ever goes into
               ' FullName.
               If strKnownAs <> "" Then
                   If strFullName <> "" Then
                       strFullName = strFullName & " " & strKnownAs
                   Else
                       strFullName = strKnownAs
                   End If
               Else
                   If strFirstName <> "" Then
                       If strFullName <> "" Then
                           strFullName = strFullName & " " & strFirstName
                       Else
                           strFullName = strFirstName
                       End If
                   End If
               End If
               If strMiddleName <> "" Then
                   If strFullName <> "" Then
                       strFullName = strFullName & " " & strMiddleName
                   Else
                       strFullName = strMiddleName
                   End If
               End If
               If strSurname <> "" Then
                   If strFullName <> "" Then
                       strFullName = strFullName & " " & strSurname
                   Else
                       strFullName = strSurname
                   End If
               End If

               ' Runs after FullName is built and only fills KnownAs for callers. When KnownAs was
               ' blank, FullName already used FirstName, so the result is the same.
               If strKnownAs = "" Then
                   strKnownAs = strFirstName
               End If

               ' Columns prefixed B load the unprefixed properties, and columns prefixed H load
               ' the Home properties. BComputerNum, for example, fills ComputerNum.
               If Not IsDBNull(dtrContacts("Company")) Then strCompany = dtrContacts("Company") Else strCompany = ""
               If Not IsDBNull(dtrContacts("Site")) Then strSite = dtrContacts("Site") Else strSite = ""

               If Not IsDBNull(dtrContacts("CostCentre")) Then strCostCentre = dtrContacts("CostCentre") Else strCostCentre = ""
               If Not IsDBNull(dtrContacts("EmployeeNumber")) Then strEmployeeNumber = dtrContacts("EmployeeNumber") Else strEmployeeNumber = ""

               If Not IsDBNull(dtrContacts("JobTitle")) Then strJobTitle = dtrContacts("JobTitle") Else strJobTitle = ""

               If Not IsDBNull(dtrContacts("BOrg1")) Then strBOrg1 = dtrContacts("BOrg1") Else strBOrg1 = ""
               If Not IsDBNull(dtrContacts("BOrg2")) Then strBOrg2 = dtrContacts("BOrg2") Else strBOrg2 = ""
               If Not IsDBNull(dtrContacts("BOrg3")) Then strBOrg3 = dtrContacts("BOrg3") Else strBOrg3 = ""
               If Not IsDBNull(dtrContacts("BOrg4")) Then strBOrg4 = dtrContacts("BOrg4") Else strBOrg4 = ""

               ' The column name BComputerNum differs from the property name ComputerNum. Both the
               ' UPDATE and the INSERT use this same mapping.
               If Not IsDBNull(dtrContacts("BComputerNum")) Then strComputerNum = dtrContacts("BComputerNum") Else strComputerNum = ""

               If Not IsDBNull(dtrContacts("BPhone")) Then strPhone = dtrContacts("BPhone") Else strPhone = ""
               If Not IsDBNull(dtrContacts("BFax")) Then strFax = dtrContacts("BFax") Else strFax = ""
               If Not IsDBNull(dtrContacts("BMobile")) Then strMobile = dtrContacts("BMobile") Else strMobile = ""
               If Not IsDBNull(dtrContacts("BEmail")) Then strEmail = dtrContacts("BEmail") Else strEmail = ""
               If Not IsDBNull(dtrContacts("BWeb")) Then strWeb = dtrContacts("BWeb") Else strWeb = ""

               If Not IsDBNull(dtrContacts("BStreet")) Then strStreet = dtrContacts("BStreet") Else strStreet = ""
               If Not IsDBNull(dtrContacts("BCity")) Then strCity = dtrContacts("BCity") Else strCity = ""
               If Not IsDBNull(dtrContacts("BState")) Then strState = dtrContacts("BState") Else strState = ""
               If Not IsDBNull(dtrContacts("BZip")) Then strZip = dtrContacts("BZip") Else strZip = ""
               If Not IsDBNull(dtrContacts("BCountry")) Then strCountry = dtrContacts("BCountry") Else strCountry = ""

               If Not IsDBNull(dtrContacts("HPhone")) Then strHomePhone = dtrContacts("HPhone") Else strHomePhone = ""
               If Not IsDBNull(dtrContacts("HFax")) Then strHomeFax = dtrContacts("HFax") Else strHomeFax = ""
               If Not IsDBNull(dtrContacts("HMobile")) Then strHomeMobile = dtrContacts("HMobile") Else strHomeMobile = ""
               If Not IsDBNull(dtrContacts("HEmail")) Then strHomeEmail = dtrContacts("HEmail") Else strHomeEmail = ""
               If Not IsDBNull(dtrContacts("HWeb")) Then strHomeWeb = dtrContacts("HWeb") Else strHomeWeb = ""

               If Not IsDBNull(dtrContacts("HStreet")) Then strHomeStreet = dtrContacts("HStreet") Else strHomeStreet = ""
               If Not IsDBNull(dtrContacts("HCity")) Then strHomeCity = dtrContacts("HCity") Else strHomeCity = ""
               If Not IsDBNull(dtrContacts("HState")) Then strHomeState = dtrContacts("HState") Else strHomeState = ""
               If Not IsDBNull(dtrContacts("HZip")) Then strHomeZip = dtrContacts("HZip") Else strHomeZip = ""
               If Not IsDBNull(dtrContacts("HCountry")) Then strHomeCountry = dtrContacts("HCountry") Else strHomeCountry = ""

               If Not IsDBNull(dtrContacts("Notes")) Then strNotes = dtrContacts("Notes") Else strNotes = ""


               ' Bit columns come back as Boolean. NULL is treated as False, the same as a stored
               ' 0.
               If Not IsDBNull(dtrContacts("Status")) Then blnStatus = dtrContacts("Status") Else blnStatus = False
               If Not IsDBNull(dtrContacts("bCustom1")) Then blnBCustom1 = dtrContacts("bCustom1") Else blnBCustom1 = False
               If Not IsDBNull(dtrContacts("bCustom2")) Then blnBCustom2 = dtrContacts("bCustom2") Else blnBCustom2 = False
               If Not IsDBNull(dtrContacts("bCustom3")) Then blnBCustom3 = dtrContacts("bCustom3") Else blnBCustom3 = False
               ' The text custom columns default to empty strings in the same way as the other
               ' text columns.
               If Not IsDBNull(dtrContacts("tCustom1")) Then strTCustom1 = dtrContacts("tCustom1") Else strTCustom1 = ""
               If Not IsDBNull(dtrContacts("tCustom2")) Then strTCustom2 = dtrContacts("tCustom2") Else strTCustom2 = ""
               If Not IsDBNull(dtrContacts("tCustom3")) Then strTCustom3 = dtrContacts("tCustom3") Else strTCustom3 = ""

           End If
		' Closing the reader releases its connection. The reader is closed whether or not a row
		' was found.
		dtrContacts.Close()
		dtrContacts = Nothing
		dbSRS = Nothing
		' The same instance can be reused: set ID again and call this method to reload.
		Return blnReadSuccess
       End Function

       ''' <summary>
       ''' Returns the ID now identifying the row: the unchanged ID after an update, or the
       ''' counter-derived value after an insert. ID is also updated on the instance.
       ''' </summary>
       Public Function Set_ContactDetails() As Integer
           Dim blnReadSuccess As Boolean
           Dim dbSRS As New SqlDatabase(strConnectionString)
           Dim lngNewId As Integer
           Dim lngInserts As Integer
           Dim strSQL As String
           Dim dtrContacts As SqlDataReader
           Dim strInsert As String = ""
           Dim strValues As String = ""

           Dim lngRecords As Integer

           blnReadSuccess = False
           ' COUNT(*) always returns exactly one row, so zero means no row with this RecNum
           ' exists. An ID of 0 or any unknown value leads to the insert path.
           strSQL = "SELECT COUNT(*) AS NumRec FROM tbl_ClientAccess WHERE RecNum = " & intID.ToString
           dtrContacts = dbSRS.ExecuteReader(CommandType.Text, strSQL)
           If dtrContacts.Read Then
               ' The count arrives as an Object and is implicitly converted to the Integer
               ' variable.
               lngRecords = dtrContacts("NumRec")
           End If
           If lngRecords <> 0 Then
               blnReadSuccess = True
           End If
           ' The reader must be closed here because the same variable is reused for the counter
           ' query on the insert path.
           dtrContacts.Close()

           ' On update, each text value has single quotes doubled and is wrapped as an N'...'
           ' Unicode literal, so "it's" is sent as N'it''s'. LastUpdated is set from Now in the
           ' "s" pattern (yyyy-MM-ddTHH:mm:ss, local time). DateEntered and RecNum are left as
           ' they are.
           If blnReadSuccess Then
               'update
               strSQL = "UPDATE tbl_ClientAccess Set CID = " & intCID.ToString & ", Title = N'" & Replace(strTitle, "'", "''") & "', FirstName = N'" & Replace(strFirstName, "'", "''") & "', MiddleName = N'" & Replace(strMiddleName, "'", "''") & "', Surname = N'" & Replace(strSurname, "'", "''") & "', KnownAs = N'" & Replace(strKnownAs, "'", "''") & "', JobTitle = N'" & Replace(strJobTitle, "'", "''") & "', Company = N'" & Replace(strCompany, "'", "''") & "', Site = N'" & Replace(strSite, "'", "''") & "', CostCentre = N'" & Replace(strCostCentre, "'", "''") & "', EmployeeNumber = N'" & Replace(strEmployeeNumber, "'", "''") & "', BOrg1 = N'" & Replace(strBOrg1, "'", "''") & "', BOrg2 = N'" & Replace(strBOrg2, "'", "''") & "', BOrg3 = N'" & Replace(strBOrg3, "'", "''") & "', BOrg4 = N'" & Replace(strBOrg4, "'", "''") & "', BComputerNum = N'" & Replace(strComputerNum, "'", "''") & "', Username = N'" & Replace(strUsername, "'", "''") & "', Password = N'" & Replace(strPassword, "'", "''") & "', BPhone = N'" & Replace(strPhone, "'", "''") & "', BFax = N'" & Replace(strFax, "'", "''") & "', BMobile = N'" & Replace(strMobile, "'", "''") & "', BEmail = N'" & Replace(strEmail, "'", "''") & "', BWeb = N'" & Replace(strWeb, "'", "''") & "', BStreet = N'" & Replace(strStreet, "'", "''") & "', BCity = N'" & Replace(strCity, "'", "''") & "', BState = N'" & Replace(strState, "'", "''") & "', BZip = N'" & Replace(strZip, "'", "''") & "', BCountry = N'" & Replace(strCountry, "'", "''") & "', HPhone = N'" & Replace(strHomePhone, "'", "''") & "', HFax = N'" & Replace(strHomeFax, "'", "''") & "', HMobile = N'" & Replace(strHomeMobile, "'", "''") & "', HEmail = N'" & Replace(strHomeEmail, "'", "''") & "', HWeb = N'" & Replace(strHomeWeb, "'", "''") & "', HStreet = N'" & Replace(strHomeStreet, "'", "''") & "', HCity = N'" & Replace(strHomeCity, "'", "''") & "', HState = N'" & Replace(strHomeState, "'", "''") & "', HZip = N'" & Replace(strHomeZip, "'", "''") & "', HCountry = N'" & Replace(strHomeCountry, "'", "''") & "', Notes = N'" & Replace(strNotes, "'", "''") & "', Status = " & DBBoolean(blnStatus) & ", LastUpdated = '" & Now.ToString("s") & "' WHERE RecNum = " & intID.ToString
               ' The affected-row count is stored but not returned or checked.
               lngInserts = dbSRS.ExecuteNonQuery(CommandType.Text, strSQL)
           Else

               'Get new ID
               strSQL = "BEGIN TRANSACTION; UPDATE tbl_Counters SET UnmanagedContacts = UnmanagedContacts - 1 WHERE RecID=1; SELECT UnmanagedContacts + 1 AS UnmanagedContacts From tbl_Counters WHERE RecID=1; COMMIT TRANSACTION"
               ' The batch lowers the counter by one and then selects the counter plus one, which
               ' is the value before the decrement. The next step subtracts one again. For
               ' example, a counter of 100 becomes 99, the SELECT returns 100, and lngNewId is 99.
               ' Running both statements in one transaction keeps the decrement and the read
               ' together.
               dtrContacts = dbSRS.ExecuteReader(CommandType.Text, strSQL)
               ' If tbl_Counters has no row with RecID 1, nothing is read, lngNewId stays 0, and
               ' the new contact is inserted with RecNum 0.
               If dtrContacts.Read Then
                   lngNewId = dtrContacts("UnmanagedContacts")
                   lngNewId -= 1
               End If
               ' ID is replaced before the insert statement is built, because strValues reads
               ' intID for the RecNum column.
               intID = lngNewId
               dtrContacts.Close()

               'update counters
               strSQL = "UPDATE tbl_Counters SET UnmanagedContacts = " & lngNewId.ToString & " Where RecID=1 AND UnmanagedContacts > " & lngNewId.ToString
               ' The condition only ever lowers the counter and never raises it. After the batch
               ' above the counter normally equals lngNewId already, so no row changes. A counter
               ' another call has pushed below lngNewId is left where it is.
               lngInserts = dbSRS.ExecuteNonQuery(CommandType.Text, strSQL)
               'setup strSQL for DB insert
               strInsert = "(RecNum, CID, Title, FirstName, MiddleName, Surname, KnownAs, JobTitle, Company, Site, CostCentre, EmployeeNumber, BOrg1, BOrg2, BOrg3, BOrg4, BComputerNum, Username, Password, BPhone, BFax, BMobile, BEmail, BWeb, BStreet, BCity, BState, BZip, BCountry, HPhone, HFax, HMobile, HEmail, HWeb, HStreet, HCity, HState, HZip, HCountry, Notes, Status, DateEntered, LastUpdated)"
               ' The values must stay in the same order and number as the column list in
               ' strInsert. Adding a column means editing both strings. DateEntered and
               ' LastUpdated both receive the same "s"-formatted current time.
               strValues = "(" & intID.ToString & ", " & intCID.ToString & ", N'" & Replace(strTitle, "'", "''") & "', N'" & Replace(strFirstName, "'", "''") & "', N'" & Replace(strMiddleName, "'", "''") & "', N'" & Replace(strSurname, "'", "''") & "', N'" & Replace(strKnownAs, "'", "''") & "', N'" & Replace(strJobTitle, "'", "''") & "', N'" & Replace(strCompany, "'", "''") & "', N'" & Replace(strSite, "'", "''") & "', N'" & Replace(strCostCentre, "'", "''") & "', N'" & Replace(strEmployeeNumber, "'", "''") & "', N'" & Replace(strBOrg1, "'", "''") & "', N'" & Replace(strBOrg2, "'", "''") & "', N'" & Replace(strBOrg3, "'", "''") & "', N'" & Replace(strBOrg4, "'", "''") & "', N'" & Replace(strComputerNum, "'", "''") & "', N'" & Replace(strUsername, "'", "''") & "', N'" & Replace(strPassword, "'", "''") & "', N'" & Replace(strPhone, "'", "''") & "', N'" & Replace(strFax, "'", "''") & "', N'" & Replace(strMobile, "'", "''") & "', N'" & Replace(strEmail, "'", "''") & "', N'" & Replace(strWeb, "'", "''") & "', N'" & Replace(strStreet, "'", "''") & "', N'" & Replace(strCity, "'", "''") & "', N'" & Replace(strState, "'", "''") & "', N'" & Replace(strZip, "'", "''") & "', N'" & Replace(strCountry, "'", "''") & "', N'" & Replace(strHomePhone, "'", "''") & "', N'" & Replace(strHomeFax, "'", "''") & "', N'" & Replace(strHomeMobile, "'", "''") & "', N'" & Replace(strHomeEmail, "'", "''") & "', N'" & Replace(strHomeWeb, "'", "''") & "', N'" & Replace(strHomeStreet, "'", "''") & "', N'" & Replace(strHomeCity, "'", "''") & "', N'" & Replace(strHomeState, "'", "''") & "', N'" & Replace(strHomeZip, "'", "''") & "', N'" & Replace(strHomeCountry, "'", "''") & "', N'" & Replace(strNotes, "'", "''") & "', " & DBBoolean(blnStatus) & ", '" & Now.ToString("s") & "', '" & Now.ToString("s") & "')"
               'insert record
               strSQL = "INSERT INTO tbl_ClientAccess " & strInsert & " VALUES " & strValues
               ' Uses the same quoting as the update path: each text value has single quotes
               ' doubled and is wrapped in an N'...' literal, and integers and bits are written
               ' unquoted.
               lngInserts = dbSRS.ExecuteNonQuery(CommandType.Text, strSQL)
           End If
           dtrContacts = Nothing
           dbSRS = Nothing
           ' The same value is left in ID, so an immediate call to Get_ContactDetails reads back
           ' the row just written.
           Return intID
       End Function
       ''' <summary>
       ''' Turns a Boolean into the literal 1 or 0 that a bit column accepts when it is embedded
       ''' directly in SQL text, as in the Status column of both the UPDATE and the INSERT.
       ''' </summary>
       Public Function DBBoolean(ByVal blnIn As Boolean) As String
           If blnIn Then
               Return "1"
           Else
               Return "0"
           End If
       End Function

End Class
