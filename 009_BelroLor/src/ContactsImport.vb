' Imports rows from the first table of a DataSet into three kinds of records: SRS contacts, CRM
' contacts with their addresses, organization link and security profile, and CRM organizations
' with one address and one account. Each import walks the rows in order and copies each mapped
' cell onto library objects through a Select Case on the resolved field name. It then looks up an
' existing record to choose between update and insert, and saves unless TestRun is set. The
' mapping array is positional: entry j names the target field for source column j. The Lookup
' functions turn names into database IDs and swallow their own errors, reporting them through
' intErrorCount and the AlertMessage and ShowComplete events, which the import loops check to end
' a run early.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

''' <summary>
''' Inputs are set through a constructor or the properties before an Import method is called. The
''' Import methods take no arguments and read SourceData, MappingData, DatabaseTable, TestRun and
''' the connection string from the fields. The lookup mode has no property and is set only by the
''' eight-argument constructor, so the other constructors leave it at 0.
''' </summary>
Public Class ContactsImport

    ''' <summary>
    ''' Raised once per source row, before that row is mapped, with a 1-based row number: the first
    ''' row reports 1 and the tenth reports 10.
    ''' </summary>
    Public Event UpdateProgress(ByVal intCurrentCount As Integer)
    ''' <summary>
    ''' Raised when an import ends, with (-1, -1) after a row error stopped it and (row count, 1)
    ''' otherwise. The lookups also raise (-1, -1) once intErrorCount passes five, so a listener can
    ''' receive it while an import is still running and again when that import stops.
    ''' </summary>
    Public Event ShowComplete(ByVal intCurrentCount As Integer, ByVal CompleteMode As Integer)
    ''' <summary>
    ''' Carries a lookup's exception message with MsgMode -1. LookupOrganizationName raises it on
    ''' every error, while the other lookups stop raising it once intErrorCount is above five and
    ''' raise ShowComplete instead.
    ''' </summary>
    Public Event AlertMessage(ByVal Msg As String, ByVal MsgMode As Integer)

    Dim _strConnectionString As String
    ''' <summary>
    ''' Passed to Logging.WriteToLogFile for every log line the imports and lookups write, including
    ''' the lookup query text in LookupCRMContactName.
    ''' </summary>
    Dim _strDebugLogFileName As String
    Dim _blnTestRun As Boolean
    ''' <summary>
    ''' Only Tables(0) is read. The import methods call Dispose on this same object when they
    ''' finish.
    ''' </summary>
    Dim _dsSourceData As DataSet
    ''' <summary>
    ''' Entry j names the database field for column j of the source table, or holds &lt;ignore&gt;,
    ''' tested after trimming, to skip that column. Its length sets how many columns are read, so it
    ''' must not be longer than the table's column count.
    ''' </summary>
    Dim _aryMappingData As String()
    ''' <summary>
    ''' Given to ContactDataCheck.DataTableName on every row before the mapped names are resolved to
    ''' field names.
    ''' </summary>
    Dim _dsDatabaseTable As DataSet
    Dim _blnIsUnmanaged As Boolean
    ''' <summary>
    ''' Compared against the LookupDetailsVia members in the two contact lookups to choose which
    ''' query finds an existing contact.
    ''' </summary>
    Dim _intLookupVia As Integer = 0
    ''' <summary>
    ''' This is the security profile given to imported CRM contacts. A row's ContactOwner cell may
    ''' replace it for that row's contact.
    ''' </summary>
    Dim intDefaultCRMProfileID As Integer = 1
    ''' <summary>
    ''' Counts exceptions caught inside the Lookup functions for the life of this object; nothing in
    ''' this class resets it. Import loops take a snapshot of it around the contact or organization
    ''' lookup to tell a failed query from a plain no-match.
    ''' </summary>
    Dim intErrorCount As Integer = 0
    ''' <summary>
    ''' Created by the parameterless constructor, which every other constructor calls first.
    ''' </summary>
    Dim oGlobalSettings As AlreRen.belroLor.Library.GlobalSettings

    ''' <summary>
    ''' Used on its own, this constructor leaves the connection string unset and the default CRM
    ''' profile at 1, because only the other constructors copy the global default.
    ''' </summary>
    Sub New()

        oGlobalSettings = New AlreRen.belroLor.Library.GlobalSettings()
    End Sub
    Sub New(ByVal ConnectionString As String)
        ' Chained first so that oGlobalSettings exists before DefaultCRMSecurityProfileID is read
        ' from it below.
        Me.New()
        _strConnectionString = ConnectionString

        intDefaultCRMProfileID = oGlobalSettings.DefaultCRMSecurityProfileID
    End Sub
    Sub New(ByVal ConnectionString As String, ByVal DebugLogFile As String)
        Me.New()
        _strConnectionString = ConnectionString
        _strDebugLogFileName = DebugLogFile

        intDefaultCRMProfileID = oGlobalSettings.DefaultCRMSecurityProfileID
    End Sub
    ''' <summary>
    ''' Sets every input an import needs in one call, including the lookup mode. With _TestRun True
    ''' the imports still query the database for matches but log the outcome instead of saving.
    ''' </summary>
    Sub New(ByVal _TestRun As Boolean, ByVal _ConnectionString As String, ByVal _DebugLogFile As String, ByVal _SourceData As DataSet, ByVal _MappingData As String(), ByVal _DatabaseTable As DataSet, ByVal _IsUnmanaged As Boolean, ByVal _LookupVia As Integer)
        Me.New()
        Me._blnTestRun = _TestRun
        Me._strConnectionString = _ConnectionString
        Me._strDebugLogFileName = _DebugLogFile
        Me._dsSourceData = _SourceData
        Me._aryMappingData = _MappingData
        Me._dsDatabaseTable = _DatabaseTable
        Me._blnIsUnmanaged = _IsUnmanaged
        Me._intLookupVia = _LookupVia

        ' Read last, after Me.New() has built oGlobalSettings; the field's initial value of 1 is
        ' replaced here.
        intDefaultCRMProfileID = oGlobalSettings.DefaultCRMSecurityProfileID
    End Sub


    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal value As String)
            _strConnectionString = value
        End Set
    End Property
    Public Property DebugLogFileName() As String
        Get
            Return _strDebugLogFileName
        End Get
        Set(ByVal value As String)
            _strDebugLogFileName = value
        End Set
    End Property
    Public Property TestRun() As Boolean
        Get
            Return _blnTestRun
        End Get
        Set(ByVal value As Boolean)
            _blnTestRun = value
        End Set
    End Property
    ''' <summary>
    ''' Each import reads Tables(0) of this DataSet and disposes it at the end of the run.
    ''' </summary>
    Public Property SourceData() As DataSet
        Get
            Return _dsSourceData
        End Get
        Set(ByVal value As DataSet)
            _dsSourceData = value
        End Set
    End Property
    ''' <summary>
    ''' Each import reads its Length once per row to decide how many source columns to map.
    ''' </summary>
    Public Property MappingData() As String()
        Get
            Return _aryMappingData
        End Get
        Set(ByVal value As String())
            _aryMappingData = value
        End Set
    End Property
    Public Property DatabaseTable() As DataSet
        Get
            Return _dsDatabaseTable
        End Get
        Set(ByVal value As DataSet)
            _dsDatabaseTable = value
        End Set
    End Property
    Public Property IsUnmanageContact() As Boolean
        Get
            Return _blnIsUnmanaged
        End Get
        Set(ByVal value As Boolean)
            _blnIsUnmanaged = value
        End Set
    End Property

#Region " ImportSRSContacts Function "
    ''' <summary>
    ''' Imports SRS Contacts
    ''' </summary>
    Public Sub ImportSRSContacts()

        'Stores the source data
        Dim _DataSet As New DataSet
        ' The New DataSet created above is replaced here, so _DataSet refers to the caller's
        ' SourceData object itself and the Dispose at the end of this method acts on that object.
        _DataSet = _dsSourceData

        'Get the mapping data
        Dim _MappingData As String() = _aryMappingData
        Dim dbc As String 'Database column
        Dim sdi As String 'Source data index value
        Dim j As Integer
        Dim i As Integer
        Dim blnError As Boolean = False 'when set to true, we stop processing...

        Dim intImportCount As Integer = 0

        Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> belroLor Contacts Import Started" & vbCrLf)

        ' Rows are handled one at a time. Nothing in this method rolls back rows already saved
        ' when a later row ends the loop through the outer Catch.
        For i = 0 To _DataSet.Tables(0).Rows.Count - 1

            RaiseEvent UpdateProgress(i + 1)

            ' Reset for each row because it holds the matched record ID; a value left from the
            ' previous row would turn this row's insert into an update.
            intImportCount = 0

            'Create new contact object
            Dim _objDBContact As New AlreRen.belroLor.Library.SRSContacts()
            _objDBContact.ConnectionString = _strConnectionString

            'Create new data check object
            Dim dc As New ContactDataCheck()

            Dim MaxMapIndex As Integer
            MaxMapIndex = _MappingData.Length
            Dim dbIndex As Integer = -1
            Dim MapIndex As Integer = 0
            Dim strFieldName As String
            Dim oParameters(2, 60) As String
            dc.DataTableName = _dsDatabaseTable

            ' The loop walks the mapping, not the table's columns: extra columns past the
            ' mapping's length are never read, and a mapping longer than the column count makes
            ' Rows(i)(j) throw outside any Try, which ends the method.
            For j = 0 To MaxMapIndex - 1

                dbc = Trim(_MappingData(j))

                'set first item to proper datavalue
                strFieldName = dc.GetDefaultDBFieldName(dbc)

                ' The field name was resolved before this test, but only the trimmed mapping text
                ' is compared with <ignore>; the resolved name is what the Select Case below
                ' matches.
                If dbc <> "<ignore>" Then
                    dbIndex = dbIndex + 1

                    ' A DBNull cell becomes an empty string; any other value is converted to
                    ' String by the assignment, so a numeric cell 42 arrives as "42".
                    If Not IsDBNull(_DataSet.Tables(0).Rows(i)(j)) Then
                        sdi = _DataSet.Tables(0).Rows(i)(j)
                    Else
                        sdi = ""
                    End If

                    ' Only the names listed here are stored; a mapped column whose resolved name
                    ' matches no Case is read and then dropped without a log entry. Each Case is
                    ' an exact string comparison.
                    Select Case strFieldName
                        Case "Title"
                            _objDBContact.Title = (sdi)
                        Case "FirstName"
                            _objDBContact.FirstName = (sdi)
                        Case "MiddleName"
                            _objDBContact.MiddleName = (sdi)
                        Case "Surname"
                            _objDBContact.Surname = (sdi)
                        Case "JobTitle"
                            _objDBContact.JobTitle = (sdi)
                        Case "Username"
                            _objDBContact.Username = (sdi)
                        Case "CID"
                            ' The cell must hold a number. An empty or non-numeric cell leaves
                            ' CID unset.
                            If IsNumeric(sdi) Then _objDBContact.CID = CInt(sdi)
                        Case "BDivision"
                            _objDBContact.Division = (sdi)
                        Case "BDepartment"
                            _objDBContact.Department = (sdi)
                        Case "BLocation"
                            _objDBContact.Location = (sdi)
                        Case "ComputerNum"
                            _objDBContact.ComputerNum = (sdi)
                        Case "Company"
                            _objDBContact.Company = (sdi)
                        Case "Site"
                            _objDBContact.Site = (sdi)
                        Case "CostCentre"
                            _objDBContact.CostCentre = (sdi)
                        Case "Notes"
                            _objDBContact.Notes = (sdi)
                            '####################################################################
                        Case "BStreet"
                            _objDBContact.Street = (sdi)
                        Case "BCity"
                            _objDBContact.City = (sdi)
                        Case "BState"
                            _objDBContact.State = (sdi)
                        Case "BCountry"
                            _objDBContact.Country = (sdi)
                        Case "BZip"
                            _objDBContact.Zip = (sdi)
                        Case "BEmail"
                            _objDBContact.Email = (sdi)
                        Case "BWeb"
                            _objDBContact.Web = (sdi)
                        Case "BPhone"
                            _objDBContact.Phone = (sdi)
                        Case "BFax"
                            _objDBContact.Fax = (sdi)
                        Case "BMobile"
                            _objDBContact.Mobile = (sdi)
                            '####################################################################
                        Case "HStreet"
                            _objDBContact.HomeStreet = (sdi)
                        Case "HCity"
                            _objDBContact.HomeCity = (sdi)
                        Case "HState"
                            _objDBContact.HomeState = (sdi)
                        Case "HCountry"
                            _objDBContact.HomeCountry = (sdi)
                        Case "HZip"
                            _objDBContact.HomeZip = (sdi)
                        Case "HEmail"
                            _objDBContact.HomeEmail = (sdi)
                        Case "HWeb"
                            _objDBContact.HomeWeb = (sdi)
                        Case "HPhone"
                            _objDBContact.HomePhone = (sdi)
                        Case "HFax"
                            _objDBContact.HomeFax = (sdi)
                        Case "HMobile"
                            _objDBContact.HomeMobile = (sdi)
                            '####################################################################
                        Case "bCustom1"
                            ' CBool accepts "True", "False" or a number, where 0 gives False. An
                            ' empty cell or text such as "yes" throws outside the row's Try.
                            _objDBContact.BCustom1 = CBool(sdi)
                        Case "bCustom2"
                            _objDBContact.BCustom2 = CBool(sdi)
                        Case "bCustom3"
                            _objDBContact.BCustom3 = CBool(sdi)
                            '####################################################################
                        Case "tCustom1"
                            _objDBContact.TCustom1 = (sdi)
                        Case "tCustom2"
                            _objDBContact.TCustom2 = (sdi)
                        Case "tCustom3"
                            _objDBContact.TCustom3 = (sdi)
                    End Select

                    MapIndex = MapIndex + 1

                End If

            Next

            Try
                ' The lookup catches its own exceptions and then returns no match, so the only
                ' sign of a failed query is intErrorCount rising past this snapshot.
                Dim intLookupErrors As Integer = intErrorCount
                ' Returns the matched RecNum as a string, or "0" for no match, no usable
                ' identifier or a caught error. The assignment turns "0" into the Integer 0, and
                ' the If tests below treat any nonzero ID as a match.
                intImportCount = LookupSRSContactName(_objDBContact.FirstName, _objDBContact.Surname, _objDBContact.MiddleName, _objDBContact.Email, _objDBContact.Username)
                If intErrorCount > intLookupErrors Then
                    Throw New Exception("Contact lookup failed for " & _objDBContact.FirstName & " " & _objDBContact.Surname)
                End If
                ' The ID is assigned before Get_ContactDetails because that call takes no
                ' arguments, so the object's ID is the only key it is given.
                If intImportCount Then
                    _objDBContact.ID = intImportCount
                    _objDBContact.Get_ContactDetails()
                End If

                Dim strFirstName As String = _objDBContact.FirstName
                Dim strSurname As String = _objDBContact.Surname

                ' The name test runs after any load, so it checks the names the object holds after
                ' Get_ContactDetails. A row with neither name is only logged, and the loop moves
                ' on to the next row without counting it as an error.
                If strFirstName = "" And strSurname = "" Then

                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "Firstname and lastname not set for contact. Could not updated...")

                Else

                    ' A test run still performs the lookup and the record load; only the save is
                    ' skipped. The log says update or insert according to whether the lookup found
                    ' a RecNum.
                    If _blnTestRun = True Then
                        If intImportCount Then
                            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strFirstName & " " & strSurname & " - update tested successfully!")
                        Else
                            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strFirstName & " " & strSurname & " - insert tested successfully!")
                        End If

                    Else

                        ' Both time stamps are set on updates as well as on inserts.
                        _objDBContact.DateEntered = Now()
                        _objDBContact.LastUpdated = Now()

                        Try

                            ' An exception here is logged by the Catch below and the loop
                            ' continues with the next row, so one failed save does not stop the
                            ' run.
                            _objDBContact.Set_ContactDetails()

                            If intImportCount Then
                                Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strFirstName & " " & strSurname & " updated successfully!")
                            Else
                                Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strFirstName & " " & strSurname & " inserted successfully!")
                            End If

                        Catch ex As Exception

                            ' For a row that would have been inserted, the ID in this message is
                            ' 0.
                            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strFirstName & " " & strSurname & " (ID: " & intImportCount & ") could not be updated...")

                        End Try

                    End If

                End If

            Catch ex As Exception
                ' Only exceptions not caught by the inner Catch land here, such as a failing
                ' record load or a malformed ID string. They end the whole import. A failed save
                ' is logged by the inner Catch and the loop moves on. Lookups catch their own
                ' database errors and return 0 or an empty string, but a failed contact lookup
                ' is raised here instead of being treated as no match.
                blnError = True
                Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "Import Error:  - " & ex.Message)
                Exit For
            End Try

            _objDBContact = Nothing

        Next

        ' Only the outer Catch sets blnError. Rows whose save failed, or that had no name, are
        ' reported per row in the log and do not change this summary.
        If blnError Then
            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> belroLor Contacts Import Completed with Errors...")
        Else
            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> belroLor Contacts Import Completed Successfully!")
        End If

        ' SourceData still refers to this disposed object afterwards, until the caller assigns a
        ' new DataSet.
        _DataSet.Dispose()
        _DataSet = Nothing

        If blnError = True Then
            RaiseEvent ShowComplete(-1, -1)
        Else
            ' After a For loop runs to its end, i is one past the last index and so equals the row
            ' count: three rows give ShowComplete(3, 1), an empty table gives ShowComplete(0, 1).
            ' Rows that were skipped or failed to save are included in the count.
            RaiseEvent ShowComplete(i, 1)
        End If

    End Sub
    ''' <summary>
    ''' Imports CRM contacts. Each row fills a contact, a primary and a secondary address and a
    ''' business detail. After the contact is saved it is linked to an organization, found by name
    ''' or created, and given a security profile. State, country and owner-profile lookups run while
    ''' the row is being mapped.
    ''' </summary>
    Sub ImportCRMContacts()

        'Stores the source data
        Dim _DataSet As New DataSet
        _DataSet = _dsSourceData

        'Get the mapping data
        Dim _MappingData As String() = _aryMappingData
        Dim dbc As String 'Database column
        Dim sdi As String 'Source data index value
        Dim j As Integer
        Dim i As Integer
        Dim blnError As Boolean = False 'when set to true, we stop processing...

        Dim intImportCount As Integer = 0

        Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> velveRex Contacts Import Started" & vbCrLf)

        For i = 0 To _DataSet.Tables(0).Rows.Count - 1

            RaiseEvent UpdateProgress(i + 1)

            ' Reset for each row. It holds the matched ContactID as GUID text, or stays empty when
            ' no contact matched, and decides the update or insert wording in the log.
            Dim strContactID As String = ""

            'Create new contact object
            Dim _objDBContact As New AlreRen.belroLor.Library.ContactDetails()
            _objDBContact.ConnectionString = _strConnectionString

            'Create a primary address entry 
            Dim objPrimaryAddress As New AlreRen.belroLor.Library.AddressDetails()
            objPrimaryAddress.ConnectionString = _strConnectionString

            'Create a secondary address entry 
            Dim objSecondaryAddress As New AlreRen.belroLor.Library.AddressDetails()
            objSecondaryAddress.ConnectionString = _strConnectionString

            'Create a business detail entry 
            Dim objBusinessDetail As New AlreRen.belroLor.Library.BusinessDetails()
            objBusinessDetail.ConnectionString = _strConnectionString

            'Create new contact security profile object 
            Dim objSecureProfile As New AlreRen.belroLor.Library.CRMSecurityProfile()
            objSecureProfile.ConnectionString = _strConnectionString
            ' Starts from the default on every row, so an owner profile found for one row never
            ' carries into the next.
            Dim intCRMProfileID As Integer = intDefaultCRMProfileID

            'Create new data check object
            Dim dc As New ContactDataCheck()

            Dim MaxMapIndex As Integer
            MaxMapIndex = _MappingData.Length
            Dim dbIndex As Integer = -1
            Dim MapIndex As Integer = 0
            Dim strFieldName As String
            Dim oParameters(2, 60) As String
            dc.DataTableName = _dsDatabaseTable

            For j = 0 To MaxMapIndex - 1

                dbc = Trim(_MappingData(j))

                'set first item to proper datavalue
                strFieldName = dc.GetDefaultDBFieldName(dbc)

                If dbc <> "<ignore>" Then
                    dbIndex = dbIndex + 1

                    If Not IsDBNull(_DataSet.Tables(0).Rows(i)(j)) Then
                        sdi = _DataSet.Tables(0).Rows(i)(j)
                    Else
                        sdi = ""
                    End If

                    Select Case strFieldName
                        Case "Salutation"
                            _objDBContact.Salutation = (sdi)
                        Case "FirstName"
                            _objDBContact.FirstName = (sdi)
                        Case "MiddleName"
                            _objDBContact.MiddleName = (sdi)
                        Case "LastName"
                            _objDBContact.LastName = (sdi)
                        Case "Username"
                            _objDBContact.Username = (sdi)
                        Case "CanLogon"
                            ' The test is case-insensitive: TRUE, Yes or 1 give True, and every
                            ' other value, including an empty cell, gives False.
                            If sdi.ToUpper() = "TRUE" Or sdi.ToUpper() = "YES" Or sdi.ToUpper() = "1" Then
                                _objDBContact.CanLogon = True
                            Else
                                _objDBContact.CanLogon = False
                            End If
                        Case "Postnominals"
                            _objDBContact.Postnominals = (sdi)
                        Case "JobTitle"
                            objBusinessDetail.JobTitle = (sdi)
                        Case "EmployeeID"
                            objBusinessDetail.EmployeeID = (sdi)
                        Case "OrganizationLevel1"
                            objBusinessDetail.OrganizationLevel1 = (sdi)
                        Case "OrganizationLevel2"
                            objBusinessDetail.OrganizationLevel2 = (sdi)
                        Case "OrganizationLevel3"
                            objBusinessDetail.OrganizationLevel3 = (sdi)
                        Case "OrganizationLevel4"
                            objBusinessDetail.OrganizationLevel4 = (sdi)
                        Case "AssistantName"
                            objBusinessDetail.AssistantName = (sdi)
                        Case "AssistantPhone"
                            objBusinessDetail.AssistantPhone = (sdi)
                        Case "ManagerName"
                            objBusinessDetail.ManagerName = (sdi)
                        Case "ManagerPhone"
                            objBusinessDetail.ManagerPhone = (sdi)
                        Case "OrganizationName"
                            _objDBContact.OrganizationName = (sdi)
                        Case "Rating"
                            ' CInt throws on an empty or non-numeric cell, and since the mapping
                            ' loop is outside the row's Try that ends the whole method. A
                            ' fractional cell is rounded to even, so "2.5" gives 2 and "3.5" gives
                            ' 4.
                            _objDBContact.RatingID = CInt(sdi)
                        Case "ContactType"
                            _objDBContact.ContactTypeID = CInt(sdi)
                        Case "TrackName"
                            ' Converted with CBool, so the same accepted values and the same throw
                            ' on empty or word input apply as for the SRS custom flags.
                            _objDBContact.TrackName = CBool(sdi)
                        Case "TrackJob"
                            _objDBContact.TrackJob = CBool(sdi)
                        Case "Gender"
                            ' The match is case-sensitive, so "male" or "m" fall through to 0. The
                            ' chosen digit is then passed through CInt, which cannot fail on these
                            ' three values.
                            If sdi = "Male" Or sdi = "M" Then
                                sdi = "1"
                            ElseIf sdi = "Female" Or sdi = "F" Then
                                sdi = "2"
                            Else
                                sdi = "0"
                            End If
                            _objDBContact.GenderID = CInt(sdi)
                        Case "MaritalStatus"
                            ' Only these exact spellings map to 1 through 4; any other text, such
                            ' as lower case or "Widowed", gives 0.
                            Select Case sdi
                                Case "Single"
                                    sdi = "1"
                                Case "Married"
                                    sdi = "2"
                                Case "Defacto"
                                    sdi = "3"
                                Case "Widow"
                                    sdi = "4"
                                Case Else
                                    sdi = "0"
                            End Select
                            _objDBContact.MaritalID = CInt(sdi)
                        Case "SpouseName"
                            _objDBContact.SpousesName = sdi
                        Case "Birthday"
                            'verify date using isdate here
                            If isdate(sdi) Then
                                _objDBContact.Birthday = Format(CDate(sdi), "yyyy/MM/dd HH:mm:ss")
                            End If
                        Case "Anniversary"
                            'verify date using isdate here
                            If isdate(sdi) Then
                                _objDBContact.Anniversary = Format(CDate(sdi), "yyyy/MM/dd HH:mm:ss")
                            End If
                        Case "Notes"
                            _objDBContact.Notes = (sdi)
                        Case "ContactOwner"
                            ' The profile found here is for this row's contact only. An empty or
                            ' unknown owner name leaves it the default profile.
                            intCRMProfileID = LookupSecurityProfile(sdi)
                            If intCRMProfileID = 0 Then intCRMProfileID = intDefaultCRMProfileID

                            '####################################################################
                        Case "PrimaryAddress1"
                            objPrimaryAddress.Address1 = (sdi)
                        Case "PrimaryAddress2"
                            objPrimaryAddress.Address2 = (sdi)
                        Case "PrimaryAddress3"
                            objPrimaryAddress.Address3 = (sdi)
                        Case "PrimaryCity"
                            objPrimaryAddress.City = (sdi)
                        Case "PrimaryZip"
                            objPrimaryAddress.Zip = (sdi)
                        Case "PrimaryState"
                            ' The state and country lookups return 0 for an empty or unknown value
                            ' and also for a failed query, after raising intErrorCount. They run
                            ' before the row's lookup snapshot is taken, so their errors do not
                            ' stop the row.
                            objPrimaryAddress.StateID = LookupStateName(sdi)
                        Case "PrimaryCountry"
                            objPrimaryAddress.CountryID = LookupCountryName(sdi)
                        Case "PrimaryPhone1"
                            objPrimaryAddress.Telephone1 = (sdi)
                        Case "PrimaryPhone2"
                            objPrimaryAddress.Telephone2 = (sdi)
                        Case "PrimaryPhone3"
                            objPrimaryAddress.Telephone3 = (sdi)
                        Case "PrimaryFax1"
                            objPrimaryAddress.Fax1 = (sdi)
                        Case "PrimaryFax2"
                            objPrimaryAddress.Fax2 = (sdi)
                        Case "PrimaryEmail1"
                            objPrimaryAddress.EmailAddress1 = (sdi)
                        Case "PrimaryEmail2"
                            objPrimaryAddress.EmailAddress2 = (sdi)
                        Case "PrimaryWebsiteURL"
                            objPrimaryAddress.WebSiteURL = (sdi)
                        Case "PrimaryFTPURL"
                            objPrimaryAddress.FTPSiteURL = (sdi)
                        Case "SecondaryAddress1"
                            objSecondaryAddress.Address1 = (sdi)
                        Case "SecondaryAddress2"
                            objSecondaryAddress.Address2 = (sdi)
                        Case "SecondaryAddress3"
                            objSecondaryAddress.Address3 = (sdi)
                        Case "SecondaryCity"
                            objSecondaryAddress.City = (sdi)
                        Case "SecondaryZip"
                            objSecondaryAddress.Zip = (sdi)
                        Case "SecondaryState"
                            objSecondaryAddress.StateID = LookupStateName(sdi)
                        Case "SecondaryCountry"
                            objSecondaryAddress.CountryID = LookupCountryName(sdi)
                        Case "SecondaryPhone1"
                            objSecondaryAddress.Telephone1 = (sdi)
                        Case "SecondaryPhone2"
                            objSecondaryAddress.Telephone2 = (sdi)
                        Case "SecondaryPhone3"
                            objSecondaryAddress.Telephone3 = (sdi)
                        Case "SecondaryFax1"
                            objSecondaryAddress.Fax1 = (sdi)
                        Case "SecondaryFax2"
                            objSecondaryAddress.Fax2 = (sdi)
                        Case "SecondaryEmail1"
                            objSecondaryAddress.EmailAddress1 = (sdi)
                        Case "SecondaryEmail2"
                            objSecondaryAddress.EmailAddress2 = (sdi)
                        Case "SecondaryWebsiteURL"
                            objSecondaryAddress.WebSiteURL = (sdi)
                        Case "SecondaryFTPURL"
                            objSecondaryAddress.FTPSiteURL = (sdi)
                    End Select

                    MapIndex = MapIndex + 1

                End If

            Next

            Try
                ' Same snapshot test as in the SRS import; a failure of the contact lookup itself
                ' becomes an exception for the outer Catch and ends the run.
                Dim intLookupErrors As Integer = intErrorCount
                ' The email used for matching comes from the primary address's EmailAddress1, not
                ' from a field on the contact. The result is ContactID text, or empty for no
                ' match.
                strContactID = LookupCRMContactName(_objDBContact.FirstName, _objDBContact.LastName, _objDBContact.MiddleName, objPrimaryAddress.EmailAddress1, _objDBContact.Username)
                If intErrorCount > intLookupErrors Then
                    Throw New Exception("Contact lookup failed for " & _objDBContact.FirstName & " " & _objDBContact.LastName)
                End If
                If strContactID <> "" Then
                    ' The text parses, because the lookup builds it from a Guid value it has just
                    ' read.
                    _objDBContact.ContactID = New Guid(strContactID)
                    _objDBContact.Get_ContactDetails()
                End If

                Dim strFirstName As String = _objDBContact.FirstName
                Dim strLastName As String = _objDBContact.LastName

                If strFirstName = "" And strLastName = "" Then

                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "Firstname and lastname not set for contact. Could not updated...")

                Else

                    If _blnTestRun = True Then
                        If strContactID <> "" Then
                            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strFirstName & " " & strLastName & " - update tested successfully!")
                        Else
                            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strFirstName & " " & strLastName & " - insert tested successfully!")
                        End If
                    Else

                        ' The value 1 is written to the created-by and updated-by fields on every
                        ' record this class saves.
                        _objDBContact.CreatedBy = 1
                        _objDBContact.LastUpdatedBy = 1

                        ' One Try covers the contact, both addresses, the organization link and
                        ' the security profile. The first step that throws skips the rest and the
                        ' row gets a single could-not-update line; steps already saved are not
                        ' undone here.
                        Try

                            'Commit data
                            _objDBContact.Set_ContactDetails()

                            ' Read after Set_ContactDetails, so the address is parented on the
                            ' ContactID the object holds after the save, which matters for a newly
                            ' inserted contact.
                            objPrimaryAddress.ParentID = _objDBContact.ContactID
                            objPrimaryAddress.ParentTypeID = 2 'Contact
                            objPrimaryAddress.AddressNumber = 1 'Primary Address
                            ' Takes the organization name as the address name, which is empty when
                            ' no organization column was mapped.
                            objPrimaryAddress.AddressName = _objDBContact.OrganizationName
                            objPrimaryAddress.AddressTypeID = 1 'Business Address
                            objPrimaryAddress.CreatedBy = 1
                            objPrimaryAddress.LastUpdatedBy = 1
                            objPrimaryAddress.IsMailingAddress = True
                            objPrimaryAddress.LinkToOrganization = True
                            ' Saved before the business detail, which reads
                            ' objPrimaryAddress.AddressID a few steps later.
                            objPrimaryAddress.Set_AddressDetails()

                            ' The secondary address is saved for every contact, even when the
                            ' mapping contains no Secondary columns.
                            objSecondaryAddress.ParentID = _objDBContact.ContactID
                            objSecondaryAddress.ParentTypeID = 2 'Contact
                            objSecondaryAddress.AddressNumber = 2 'Secondary Address
                            objSecondaryAddress.AddressTypeID = 2 'Home Address
                            objSecondaryAddress.CreatedBy = 1
                            objSecondaryAddress.LastUpdatedBy = 1
                            objSecondaryAddress.IsMailingAddress = False
                            objSecondaryAddress.AddressName = "Alternate Primary"
                            objSecondaryAddress.Set_AddressDetails()

                            'Commit organization-contact relationship
                            objBusinessDetail.ConnectionString = _strConnectionString
                            ' Links the contact to the primary address saved above.
                            objBusinessDetail.AddressID = objPrimaryAddress.AddressID
                            objBusinessDetail.ContactID = _objDBContact.ContactID
                            objBusinessDetail.OrganizationNumber = 1
                            objBusinessDetail.CreatedBy = 1
                            objBusinessDetail.LastUpdatedBy = 1

                            ' With no organization name, OrganizationID keeps whatever value the
                            ' object had and SetContactOrganization below still runs.
                            If _objDBContact.OrganizationName <> "" Then

                                Dim _return As String

                                ' Matches Name1 after trimming and returns empty both for no match
                                ' and for a caught error, so an error here also leads into the
                                ' create path below.
                                _return = LookupOrganizationName(_objDBContact.OrganizationName)

                                ' An empty result creates the organization through
                                ' SaveCRMOrganizationDetails, with this contact as its primary
                                ' contact and a copy of the primary address, and the returned ID
                                ' text is parsed back into a Guid.
                                If _return = "" Then
                                    'organization name not found in the database

                                    If _objDBContact.OrganizationName <> "" And Not IsDBNull(_objDBContact.OrganizationName) Then
                                        'but it is not blank, so add it to the database and use the current ID
                                        objBusinessDetail.OrganizationID = New Guid(SaveCRMOrganizationDetails(objPrimaryAddress, _objDBContact))
                                    End If

                                Else
                                    'organization name found in the db
                                    objBusinessDetail.OrganizationID = New Guid(_return)
                                End If

                            End If

                            ' Runs for every contact that reached this point, with organization
                            ' number 1.
                            objBusinessDetail.SetContactOrganization()

                            ' The profile call that follows passes 2 as the record type, the same
                            ' value used as ParentTypeID for contact addresses, together with the
                            ' profile chosen for this row.
                            objBusinessDetail = Nothing

                            'Set the security profile value for the contact so they show up in the relevant velveRex searches and groups
                            objSecureProfile.SetCRMRecordSecurityProfile(2, _objDBContact.ContactID, intCRMProfileID)

                            ' strContactID is set only by the lookup, so a new contact is logged
                            ' as inserted even though the object now holds its new ID.
                            If strContactID <> "" Then
                                Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strFirstName & " " & strLastName & " updated successfully!")
                            Else
                                Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strFirstName & " " & strLastName & " inserted successfully!")
                            End If

                        Catch ex As Exception

                            ' For a contact that was being inserted the ID part of this message is
                            ' empty.
                            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strFirstName & " " & strLastName & " (ID: " & strContactID & ") could not be updated...")

                        End Try

                    End If

                End If

            Catch ex As Exception
                blnError = True
                Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "Import Error:  - " & ex.Message)
                Exit For
            End Try

            _objDBContact = Nothing
            objPrimaryAddress = Nothing
            objSecondaryAddress = Nothing

        Next

        If blnError = True Then
            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Contacts Import Completed with Errors...")
        Else
            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Contacts Import Completed Successfully!")
        End If

        _DataSet.Dispose()
        _DataSet = Nothing

        If blnError = True Then
            RaiseEvent ShowComplete(-1, -1)
        Else
            ' As in the SRS import, i equals the row count after a loop that ran to its end.
            RaiseEvent ShowComplete(i, 1)
        End If

    End Sub
    ''' <summary>
    ''' Imports organizations. Each row fills an organization, one address and one account. The
    ''' organization is matched by Name1 and saved first; the address and account are saved after it
    ''' and parented on its ID.
    ''' </summary>
    Sub ImportCRMOrganizations()

        'Stores the source data
        Dim _DataSet As New DataSet
        _DataSet = _dsSourceData

        'Get the mapping data
        Dim _MappingData As String() = _aryMappingData
        Dim dbc As String 'Database column
        Dim sdi As String 'Source data index value
        Dim j As Integer
        Dim i As Integer
        Dim blnError As Boolean = False 'when set to true, we stop processing...

        ' Both are reset at the start of each row; strOrganizationID stays empty for an
        ' organization that is not yet in the database.
        Dim strOrganizationID, strPrimaryContactID As String

        Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Organizations Import Started" & vbCrLf)

        For i = 0 To _DataSet.Tables(0).Rows.Count - 1

            RaiseEvent UpdateProgress(i + 1)

            strPrimaryContactID = ""
            strOrganizationID = ""

            'create new organization object
            Dim _objDBOrganization As New AlreRen.belroLor.Library.OrganizationDetails()
            _objDBOrganization.ConnectionString = _strConnectionString

            'create new address object
            Dim objAddress As New AlreRen.belroLor.Library.AddressDetails()
            objAddress.ConnectionString = _strConnectionString

            'create new account object
            Dim objAccount As New AlreRen.belroLor.Library.AccountDetails()
            objAccount.ConnectionString = _strConnectionString

            'create new data check object
            Dim dc As New ContactDataCheck()

            Dim MaxMapIndex As Integer
            MaxMapIndex = _MappingData.Length
            Dim dbIndex As Integer = -1
            Dim MapIndex As Integer = 0
            Dim strFieldName As String
            Dim oParameters(2, 60) As String
            dc.DataTableName = _dsDatabaseTable

            For j = 0 To MaxMapIndex - 1

                dbc = Trim(_MappingData(j))

                'set first item to proper datavalue
                strFieldName = dc.GetDefaultDBFieldName(dbc)

                If dbc <> "<ignore>" Then
                    dbIndex = dbIndex + 1

                    If Not IsDBNull(_DataSet.Tables(0).Rows(i)(j)) Then
                        sdi = _DataSet.Tables(0).Rows(i)(j)
                    Else
                        sdi = ""
                    End If

                    Select Case strFieldName
                        Case "OrganizationName1"
                            _objDBOrganization.Name1 = (sdi)
                        Case "OrganizationName2"
                            _objDBOrganization.Name2 = (sdi)
                        Case "Notes"
                            _objDBOrganization.Description = (sdi)
                        Case "PrimaryContact"
                            If sdi <> "" Then
                                ' Only the cell text is passed. In Multiple mode it becomes a
                                ' full-name match against "First Middle Last", "First Last",
                                ' "Last, First Middle" and "Last, First". In a fixed mode the
                                ' other parameters are empty strings, so the first-and-last-name
                                ' mode matches only contacts whose FirstName equals the whole cell
                                ' and whose LastName is empty.
                                strPrimaryContactID = LookupCRMContactName(sdi)
                                If strPrimaryContactID <> "" Then
                                    ' The text comes from a Guid read by the lookup, so it parses.
                                    ' A failed lookup returns empty and leaves PrimaryContactID
                                    ' unset.
                                    _objDBOrganization.PrimaryContactID = New Guid(strPrimaryContactID)
                                End If
                            End If
                        Case "AccountManager"
                            ' Returns 0 when no user's "First Last" or "Last, First" equals the
                            ' cell.
                            _objDBOrganization.AccountManagerID = LookupSystemUser(sdi)
                        Case "LeadSource"
                            _objDBOrganization.LeadSourceID = LookupLeadSource(sdi)
                        Case "Rating"
                            _objDBOrganization.RatingID = LookupRating(sdi)
                        Case "OrganizationType"
                            _objDBOrganization.OrganizationTypeID = LookupOrganizationType(sdi)
                        Case "IndustryType"
                            _objDBOrganization.IndustryID = LookupIndustryType(sdi)

                            '##########################################################################
                        Case "TaxType"
                            objAccount.TaxCodeID = LookupTaxType(sdi)
                        Case "CreditLimits"
                            ' CDbl parses with the current culture and throws on an empty or
                            ' non-numeric cell; this is outside the row's Try, so such a cell ends
                            ' the method.
                            objAccount.CreditLimit = CDbl(sdi)
                        Case "Discount"
                            ' The percent sign is stripped first, then CInt rounds to even: "7.5%"
                            ' gives 8 and "12.5%" gives 12. An empty cell throws, outside the
                            ' row's Try.
                            objAccount.Discount = CInt(Replace(sdi, "%", ""))
                        Case "BusinessNo"
                            objAccount.BusinessNumber = (sdi)
                            '##########################################################################
                        Case "Address1"
                            objAddress.Address1 = (sdi)
                        Case "Address2"
                            objAddress.Address2 = (sdi)
                        Case "Address3"
                            objAddress.Address3 = (sdi)
                        Case "City"
                            objAddress.City = (sdi)
                        Case "Zip"
                            objAddress.Zip = (sdi)
                        Case "State"
                            objAddress.StateID = LookupStateName(sdi)
                        Case "Country"
                            objAddress.CountryID = LookupCountryName(sdi)
                        Case "Phone1"
                            objAddress.Telephone1 = (sdi)
                        Case "Phone2"
                            objAddress.Telephone2 = (sdi)
                        Case "Phone3"
                            objAddress.Telephone3 = (sdi)
                        Case "Fax1"
                            objAddress.Fax1 = (sdi)
                        Case "Fax2"
                            objAddress.Fax2 = (sdi)
                        Case "Email1"
                            objAddress.EmailAddress1 = (sdi)
                        Case "Email2"
                            objAddress.EmailAddress2 = (sdi)
                        Case "WebsiteURL"
                            objAddress.WebSiteURL = (sdi)
                        Case "FTPURL"
                            objAddress.FTPSiteURL = (sdi)
                    End Select

                    MapIndex = MapIndex + 1

                End If

            Next

            Try

                ' An empty Name1 skips the lookup, and the row is then only logged below as having
                ' no name.
                If _objDBOrganization.Name1 <> "" Then

                    Dim intLookupErrors As Integer = intErrorCount
                    ' The snapshot test turns a caught error inside the lookup into an exception
                    ' for the outer Catch, which ends the run.
                    strOrganizationID = LookupOrganizationName(_objDBOrganization.Name1)
                    If intErrorCount > intLookupErrors Then
                        Throw New Exception("Organization lookup failed for " & _objDBOrganization.Name1)
                    End If
                    If strOrganizationID <> "" Then
                        _objDBOrganization.OrganizationID = New Guid(strOrganizationID)
                        _objDBOrganization.Get_OrganizationDetails(1)
                    End If

                End If

                Dim strOrganizationName1 As String = _objDBOrganization.Name1

                If strOrganizationName1 = "" Then

                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "Organization name not set. Could not update...")

                Else

                    If _blnTestRun = True Then

                        If strOrganizationID <> "" Then
                            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strOrganizationName1 & " - update tested successfully!")
                        Else
                            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strOrganizationName1 & " - insert tested successfully!")
                        End If
                    Else

                        _objDBOrganization.CreatedBy = 1
                        _objDBOrganization.LastUpdatedBy = 1

                        ' Records whether Set_OrganizationDetails returned without throwing;
                        ' together with a matched ID it decides whether the address and account
                        ' are saved below.
                        Dim blnOrganizationSaved As Boolean = False
                        Try
                            _objDBOrganization.Set_OrganizationDetails()
                            blnOrganizationSaved = True

                            If strOrganizationID <> "" Then
                                Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strOrganizationName1 & " updated successfully!")
                            Else
                                Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strOrganizationName1 & " inserted successfully!")
                            End If

                        Catch ex As Exception

                            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & strOrganizationName1 & " (ID: " & strOrganizationID & ") could not be updated...")

                        End Try

                        ' These saves sit outside the inner Try. An error from the address or
                        ' account save goes to the outer Catch and stops the import, while a
                        ' failed organization save is only logged. Both rows are parented on
                        ' OrganizationID as the object holds it after the save. ParentTypeID 1
                        ' marks an organization, and contact addresses use 2. For a new
                        ' organization whose save failed, both rows are skipped.
                        If blnOrganizationSaved Or strOrganizationID <> "" Then
                            objAddress.ParentID = _objDBOrganization.OrganizationID
                            objAddress.ParentTypeID = 1
                            objAddress.AddressTypeID = 1
                            objAddress.AddressNumber = 1
                            objAddress.AddressName = _objDBOrganization.Name1
                            objAddress.CreatedBy = 1
                            objAddress.LastUpdatedBy = 1
                            objAddress.IsMailingAddress = True
                            objAddress.Set_AddressDetails()

                            objAccount.OrganizationID = _objDBOrganization.OrganizationID
                            ' The account is tied to the organization only through OrganizationID;
                            ' tax code, credit limit, discount and business number come from the
                            ' row, and unmapped ones keep the object's defaults.
                            objAccount.Set_AccountInfo()
                        End If

                    End If

                End If

            Catch ex As Exception
                blnError = True
                Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "Import Error:  - " & ex.Message)
                Exit For
            End Try

            _objDBOrganization = Nothing
            objAddress = Nothing
            objAccount = Nothing

        Next

        If blnError = True Then
            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Organizations Import Completed with Errors...")
        Else
            Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Organizations Import Completed Successfully!")
        End If

        _DataSet.Dispose()
        _DataSet = Nothing


        If blnError = True Then
            RaiseEvent ShowComplete(-1, -1)
        Else
            ' i equals the row count here, as in the other imports.
            RaiseEvent ShowComplete(i, 1)
        End If

    End Sub

#End Region

#Region " SaveCRMOrganizationDetails Function "
    ''' <summary>
    ''' Saves the velveRex Organization Details
    ''' </summary>
    Function SaveCRMOrganizationDetails(ByVal objAddress As AlreRen.belroLor.Library.AddressDetails, ByVal objContact As AlreRen.belroLor.Library.ContactDetails) As String

        'create new organization object
        Dim objOrganization As New AlreRen.belroLor.Library.OrganizationDetails()
        ' Builds the organization from the contact: name, contact method, rating, and the contact
        ' itself as primary contact. The contact must already be saved, since its ContactID
        ' becomes PrimaryContactID.
        objOrganization.ConnectionString = _strConnectionString

        objOrganization.ContactMethodID = objContact.ContactMethodID
        objOrganization.CreatedBy = 1
        objOrganization.LastUpdatedBy = 1
        objOrganization.Name1 = objContact.OrganizationName
        objOrganization.PrimaryContactID = objContact.ContactID
        objOrganization.RatingID = objContact.RatingID

        objOrganization.Set_OrganizationDetails()

        ' Read after the save, so it holds the ID the save left on the object. It is returned as
        ' text and is also parsed again below to parent the address.
        Dim strRetValue As String = objOrganization.OrganizationID.ToString

        ' A new address object is built instead of reusing objAddress, so the contact's own
        ' primary address row is left alone. Only field values are copied, with parent type 1 for
        ' an organization and address number 1; AddressTypeID and IsMailingAddress are set here
        ' rather than copied.
        Dim objAddressDetails As New AlreRen.belroLor.Library.AddressDetails()
        objAddressDetails.ConnectionString = _strConnectionString
        objAddressDetails.ParentID = New Guid(strRetValue)
        objAddressDetails.Address1 = objAddress.Address1
        objAddressDetails.Address2 = objAddress.Address2
        objAddressDetails.Address3 = objAddress.Address3
        objAddressDetails.AddressName = objContact.OrganizationName
        objAddressDetails.AddressNumber = 1
        objAddressDetails.AddressTypeID = 1
        objAddressDetails.ParentTypeID = 1
        objAddressDetails.City = objAddress.City
        objAddressDetails.StateID = objAddress.StateID
        objAddressDetails.Zip = objAddress.Zip
        objAddressDetails.CountryID = objAddress.CountryID
        objAddressDetails.CreatedBy = 1
        objAddressDetails.LastUpdatedBy = 1
        objAddressDetails.EmailAddress1 = objAddress.EmailAddress1
        objAddressDetails.EmailAddress2 = objAddress.EmailAddress2
        objAddressDetails.Fax1 = objAddress.Fax1
        objAddressDetails.Fax2 = objAddress.Fax2
        objAddressDetails.Telephone1 = objAddress.Telephone1
        objAddressDetails.Telephone2 = objAddress.Telephone2
        objAddressDetails.Telephone3 = objAddress.Telephone3
        objAddressDetails.FTPSiteURL = objAddress.FTPSiteURL
        objAddressDetails.WebSiteURL = objAddress.WebSiteURL
        objAddressDetails.IsMailingAddress = True
        objAddressDetails.Set_AddressDetails()

        ' The caller parses this text with New Guid.
        Return strRetValue

    End Function
#End Region
    ''' <summary>
    ''' Returns the OrganizationID of the first row whose Name1 equals the trimmed name, as GUID
    ''' text. It returns empty for a blank name, for no match and for a caught error.
    ''' </summary>
    Public Function LookupOrganizationName(ByVal OrganizationName As String) As String
        Dim strSQL As String
        Dim strOrganizationID As String = ""
        Dim myReader As SqlClient.SqlDataReader

        Dim locOrganizationName As String = Trim(OrganizationName)

        Try

            If locOrganizationName <> "" Then

                ' The log shows the untrimmed argument, while the query binds the trimmed copy.
                Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Organization Lookup with name matching '" & OrganizationName & "'")

                strSQL = "Select OrganizationID From tbl_VCRMOrganization Where Name1 = @OrganizationName"

                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ds.AddInParameter(cmd, "@OrganizationName", DbType.String, locOrganizationName)
                myReader = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If myReader.Read Then
                    ' With several organizations of the same name, the first row the server
                    ' returns wins, since the query has no ORDER BY.
                    If Not IsDBNull(myReader("OrganizationID")) Then
                        strOrganizationID = CType(myReader("OrganizationID"), Guid).ToString
                    End If
                End If

                myReader.Close()
                myReader = Nothing

            End If

        Catch ex As Exception
            ' Unlike the other lookups, this one raises AlertMessage on every error and adds
            ' ShowComplete(-1, -1) once the count passes five.
            intErrorCount += 1

            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            End If

            RaiseEvent AlertMessage(ex.Message, -1)

        End Try

        Return strOrganizationID

    End Function
    ''' <summary>
    ''' Chooses one query according to _intLookupVia and returns the first RecNum found, as a
    ''' string. It returns "0" for no match, when no query was chosen and for a caught error.
    ''' </summary>
    Public Function LookupSRSContactName(ByVal FirstName As String, ByVal LastName As String, Optional ByVal MiddleName As String = "", Optional ByVal EmailAddress As String = "", Optional ByVal Username As String = "", Optional ByVal EmployeeID As String = "") As String
        Dim strSQL As String = ""
        Dim intContactID As Integer = 0

        Dim locUsername As String = Trim(Username)
        Dim locFirstname As String = Trim(FirstName)
        Dim locMiddlename As String = Trim(MiddleName)
        Dim locLastname As String = Trim(LastName)
        Dim LocEmailAddress As String = Trim(EmailAddress)
        Dim locEmployeeID As String = Trim(EmployeeID)

        Try

            ' Multiple mode uses the first identifier that is present, in this order: username,
            ' business email, employee ID, then name forms. Presence is tested on the trimmed
            ' copies, so a username of spaces counts as absent.
            If _intLookupVia = LookupDetailsVia.Multiple Then

                If locUsername <> "" Then
                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "belroLor Contact Lookup for Username = '" & Username & "'")
                    strSQL = "Select RecNum From tbl_Contacts Where Username = @Username"
                ElseIf LocEmailAddress <> "" Then
                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "belroLor Contact Lookup for BEmail = '" & EmailAddress & "'")
                    strSQL = "Select RecNum From tbl_Contacts Where BEmail = @EmailAddress"
                ElseIf locEmployeeID <> "" Then
                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "belroLor Contact Lookup for EmployeeID (CID) = '" & EmployeeID & "'")
                    strSQL = "Select RecNum From tbl_Contacts Where CID = @EmployeeID"
                ElseIf locLastname = "" And locMiddlename = "" And FirstName <> "" Then
                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "belroLor Contact Lookup for full name matching '" & FirstName & "'")
                    strSQL = "Select RecNum From tbl_Contacts Where " & _
                             "(Convert(nvarchar(255), FirstName + ' ' + MiddleName + ' ' + Surname) = @FirstName) OR " & _
                             "(Convert(nvarchar(255), FirstName + ' ' + Surname) = @FirstName) OR " & _
                             "(Convert(nvarchar(255), Surname + ', ' + FirstName + ' ' + MiddleName) = @FirstName) OR " & _
                             "(Convert(nvarchar(255), Surname + ', ' + FirstName) = @FirstName)"
                ElseIf LastName <> "" And MiddleName <> "" And FirstName <> "" Then
                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "belroLor Contact Lookup for FirstName='" & FirstName & "', MiddleName='" & MiddleName & "' and LastName='" & LastName & "'")
                    strSQL = "Select RecNum From tbl_Contacts Where FirstName = @FirstName AND MiddleName = @MiddleName AND Surname = @LastName"
                ElseIf locLastname <> "" And FirstName <> "" Then
                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "belroLor Contact Lookup for FirstName='" & FirstName & "' and LastName='" & LastName & "'")
                    strSQL = "Select RecNum From tbl_Contacts Where FirstName = @FirstName AND Surname = @LastName"
                End If

            Else

                ' A fixed mode runs its query even when the matched value is empty, so an empty
                ' username searches for Username = ''. A mode value that matches no Case leaves
                ' strSQL empty.
                Select Case _intLookupVia
                    Case LookupDetailsVia.Username
                        Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "belroLor Contact Lookup for Username = '" & Username & "'")
                        strSQL = "Select RecNum From tbl_Contacts Where Username = @Username"
                    Case LookupDetailsVia.EmailAddress
                        Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "belroLor Contact Lookup for BEmail = '" & EmailAddress & "'")
                        strSQL = "Select RecNum From tbl_Contacts Where BEmail = @EmailAddress"
                    Case LookupDetailsVia.EmployeeID
                        Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "belroLor Contact Lookup for EmployeeID (CID) = '" & EmployeeID & "'")
                        strSQL = "Select RecNum From tbl_Contacts Where CID = @EmployeeID"
                    Case LookupDetailsVia.FirstNameLastName
                        Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "belroLor Contact Lookup for FirstName='" & FirstName & "' and LastName='" & LastName & "'")
                        strSQL = "Select RecNum From tbl_Contacts Where FirstName = @FirstName AND Surname = @LastName"
                    Case LookupDetailsVia.FirstNameMiddleNameLastName
                        Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "belroLor Contact Lookup for FirstName='" & FirstName & "' and MiddleName = '" & MiddleName & "' and LastName='" & LastName & "'")
                        strSQL = "Select RecNum From tbl_Contacts Where FirstName = @FirstName AND MiddleName = @MiddleName AND Surname = @LastName"
                End Select


            End If

            If strSQL <> "" Then

                Dim myReader1 As SqlClient.SqlDataReader

                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ' All six parameters are bound whatever the chosen query uses, so each query text
                ' can name any of them.
                ds.AddInParameter(cmd, "@Username", DbType.String, locUsername)
                ds.AddInParameter(cmd, "@FirstName", DbType.String, locFirstname)
                ds.AddInParameter(cmd, "@MiddleName", DbType.String, locMiddlename)
                ds.AddInParameter(cmd, "@LastName", DbType.String, locLastname)
                ds.AddInParameter(cmd, "@EmailAddress", DbType.String, LocEmailAddress)
                ds.AddInParameter(cmd, "@EmployeeID", DbType.String, locEmployeeID)
                myReader1 = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                ' Only the first row is read; with several matching contacts the server's row
                ' order decides which RecNum is returned.
                If myReader1.Read Then
                    If Not IsDBNull(myReader1("RecNum")) Then
                        intContactID = CInt(myReader1("RecNum"))
                    End If
                End If

                myReader1.Close()
                myReader1 = Nothing

            End If

        Catch ex As Exception
            intErrorCount += 1

            ' Up to the fifth error each failure raises AlertMessage; from the sixth on, each
            ' failure raises ShowComplete(-1, -1) instead.
            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            Else
                RaiseEvent AlertMessage(ex.Message, -1)
            End If

        End Try

        Return CStr(intContactID)

    End Function
    ''' <summary>
    ''' Makes the same choice of query as LookupSRSContactName, but against the CRM tables, and
    ''' returns ContactID as GUID text. It returns empty for no match, when no query was chosen and
    ''' for a caught error. LastName is optional so a single full-name string can be passed on its
    ''' own.
    ''' </summary>
    Public Function LookupCRMContactName(ByVal FirstName As String, Optional ByVal LastName As String = "", Optional ByVal MiddleName As String = "", Optional ByVal EmailAddress As String = "", Optional ByVal Username As String = "", Optional ByVal EmployeeID As String = "") As String
        Dim strSQL As String = ""
        Dim strContactID As String = ""
        Dim myReader As SqlClient.SqlDataReader

        Dim locUsername As String = Trim(Username)
        Dim locFirstname As String = Trim(FirstName)
        Dim locMiddlename As String = Trim(MiddleName)
        Dim locLastname As String = Trim(LastName)
        Dim locEmailAddress As String = Trim(EmailAddress)
        Dim locEmployeeID As String = Trim(EmployeeID)

        Try

            If _intLookupVia = LookupDetailsVia.Multiple Then

                If locUsername <> "" Then
                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Contact Lookup for Username = '" & Username & "'")
                    strSQL = "Select ContactID From tbl_VCRMContact WHERE Username = @Username"
                ElseIf locEmailAddress <> "" Then
                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Contact Lookup for EmailAddress1 = '" & EmailAddress & "'")
                    ' Email matching joins the addresses and checks EmailAddress1 on address
                    ' number 1 only. DISTINCT returns a contact once even when several such
                    ' address rows match.
                    strSQL = "Select DISTINCT ContactID From tbl_VCRMContact " & _
                             "INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMContact.ContactID " & _
                             " WHERE EmailAddress1 = @EmailAddress AND AddressNumber = 1"
                ElseIf locEmployeeID <> "" Then
                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Contact Lookup for EmployeeID = '" & EmployeeID & "'")
                    ' The employee ID is stored on the contact-organization link, so only contacts
                    ' that have such a link row can match.
                    strSQL = "Select DISTINCT tbl_VCRMContact.ContactID From tbl_VCRMContact " & _
                             "INNER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContactOrganization.ContactID = tbl_VCRMContact.ContactID " & _
                             " WHERE EmployeeID = @EmployeeID"
                ElseIf locLastname = "" And locMiddlename = "" And FirstName <> "" Then
                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Contact Lookup for full name matching '" & FirstName & "'")
                    strSQL = "Select ContactID From tbl_VCRMContact Where " & _
                             "(Convert(nvarchar(255), FirstName + ' ' + MiddleName + ' ' + LastName) = @FirstName) OR " & _
                             "(Convert(nvarchar(255), FirstName + ' ' + LastName) = @FirstName) OR " & _
                             "(Convert(nvarchar(255), LastName + ', ' + FirstName + ' ' + MiddleName) = @FirstName) OR " & _
                             "(Convert(nvarchar(255), LastName + ', ' + FirstName) = @FirstName)"
                ElseIf LastName <> "" And MiddleName <> "" And FirstName <> "" Then
                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Contact Lookup for FirstName='" & FirstName & "', MiddleName='" & MiddleName & "' and LastName='" & LastName & "'")
                    strSQL = "Select ContactID From tbl_VCRMContact Where FirstName = @FirstName AND MiddleName = @MiddleName AND LastName = @LastName"
                ElseIf locLastname <> "" And FirstName <> "" Then
                    Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Contact Lookup for FirstName='" & FirstName & "' and LastName='" & LastName & "'")
                    strSQL = "Select ContactID From tbl_VCRMContact Where FirstName = @FirstName AND LastName = @LastName"
                End If

            Else

                Select Case _intLookupVia
                    Case LookupDetailsVia.Username
                        Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Contact Lookup for Username = '" & Username & "'")
                        strSQL = "Select ContactID From tbl_VCRMContact WHERE Username = @Username"
                    Case LookupDetailsVia.EmailAddress
                        Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Contact Lookup for EmailAddress1 = '" & EmailAddress & "'")
                        strSQL = "Select DISTINCT ContactID From tbl_VCRMContact " & _
                                 "INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMContact.ContactID " & _
                                 " WHERE EmailAddress1 = @EmailAddress AND AddressNumber = 1"
                    Case LookupDetailsVia.EmployeeID
                        Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Contact Lookup for EmployeeID = '" & EmployeeID & "'")
                        strSQL = "Select DISTINCT tbl_VCRMContact.ContactID From tbl_VCRMContact " & _
                             "INNER JOIN tbl_VCRMContactOrganization ON tbl_VCRMContactOrganization.ContactID = tbl_VCRMContact.ContactID " & _
                             " WHERE EmployeeID = @EmployeeID"
                    Case LookupDetailsVia.FirstNameLastName
                        Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Contact Lookup for FirstName='" & FirstName & "' and LastName='" & LastName & "'")
                        strSQL = "Select ContactID From tbl_VCRMContact Where FirstName = @FirstName AND LastName = @LastName"
                    Case LookupDetailsVia.FirstNameMiddleNameLastName
                        Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Contact Lookup for FirstName='" & FirstName & "', MiddleName='" & MiddleName & "' and LastName='" & LastName & "'")
                        strSQL = "Select ContactID From tbl_VCRMContact Where FirstName = @FirstName AND MiddleName = @MiddleName AND LastName = @LastName"
                End Select

            End If

            If strSQL <> "" Then
                ' Only the query text is logged; the values are passed as parameters and do not
                ' appear in it.
                Logging.WriteToLogFile(_strDebugLogFileName, Now() & " >> " & "velveRex Contact Lookup Query: " & strSQL)
                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ds.AddInParameter(cmd, "@Username", DbType.String, locUsername)
                ds.AddInParameter(cmd, "@FirstName", DbType.String, locFirstname)
                ds.AddInParameter(cmd, "@MiddleName", DbType.String, locMiddlename)
                ds.AddInParameter(cmd, "@LastName", DbType.String, locLastname)
                ds.AddInParameter(cmd, "@EmailAddress", DbType.String, locEmailAddress)
                ds.AddInParameter(cmd, "@EmployeeID", DbType.String, locEmployeeID)
                myReader = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If myReader.Read Then
                    If Not IsDBNull(myReader("ContactID")) Then
                        ' The value is cast to Guid, so a value of any other type throws into the
                        ' Catch below and is counted as an error.
                        strContactID = CType(myReader("ContactID"), Guid).ToString
                    End If
                End If
                myReader.Close()
                myReader = Nothing

            End If

        Catch ex As Exception

            intErrorCount += 1

            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            Else
                RaiseEvent AlertMessage(ex.Message, -1)
            End If

        End Try

        Return strContactID

    End Function

    ''' <summary>
    ''' Returns the ContactTypeID for an exact type name, or 0 for empty input, no match or an
    ''' error. Trim runs after the empty test, so a name made of spaces still queries, with an empty
    ''' string.
    ''' </summary>
    Public Function LookupContactType(ByVal ContactType As String) As Integer
        Dim strSQL As String
        Dim intReturnID As Integer = 0
        Dim myReader As SqlClient.SqlDataReader

        Try
            If ContactType <> "" Then
                ContactType = Trim(ContactType)

                strSQL = "Select ContactTypeID From tbl_VCRMContactType Where ContactType = @ContactType"

                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ds.AddInParameter(cmd, "@ContactType", DbType.String, ContactType)
                myReader = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If myReader.Read Then
                    If Not IsDBNull(myReader("ContactTypeID")) Then
                        intReturnID = CInt(myReader("ContactTypeID"))
                    End If
                End If

                myReader.Close()
                myReader = Nothing
            End If

        Catch ex As Exception

            intErrorCount += 1

            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            Else
                RaiseEvent AlertMessage(ex.Message, -1)
            End If

        End Try

        Return intReturnID

    End Function
    ''' <summary>
    ''' Returns the RatingID for an exact rating name, or 0. As in LookupContactType, trimming
    ''' happens only after the empty test.
    ''' </summary>
    Public Function LookupRating(ByVal Rating As String) As Integer
        Dim strSQL As String
        Dim intReturnID As Integer = 0
        Dim myReader As SqlClient.SqlDataReader

        Try
            If Rating <> "" Then
                Rating = Trim(Rating)

                strSQL = "Select RatingID From tbl_VCRMRating Where Rating = @Rating"

                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ds.AddInParameter(cmd, "@Rating", DbType.String, Rating)
                myReader = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If myReader.Read Then
                    If Not IsDBNull(myReader("RatingID")) Then
                        intReturnID = CInt(myReader("RatingID"))
                    End If
                End If

                myReader.Close()
                myReader = Nothing
            End If

        Catch ex As Exception
            intErrorCount += 1

            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            Else
                RaiseEvent AlertMessage(ex.Message, -1)
            End If

        End Try

        Return intReturnID

    End Function
    ''' <summary>
    ''' Matches the profile name after trimming. For ContactOwner, a result of 0 leaves the
    ''' contact the default security profile.
    ''' </summary>
    Public Function LookupSecurityProfile(ByVal SecurityGroupOwner As String) As Integer
        ' Trim follows the empty test, so an owner cell made of spaces passes it and queries for
        ' an empty profile name.
        Dim strSQL As String
        Dim intSecurityProfileID As Integer = 0
        Dim myReader As SqlClient.SqlDataReader

        Try
            If SecurityGroupOwner <> "" Then
                SecurityGroupOwner = Trim(SecurityGroupOwner)

                strSQL = "Select SecProfileID From tbl_VCRMSecurityProfiles Where ProfileName = @ProfileName"

                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ds.AddInParameter(cmd, "@ProfileName", DbType.String, SecurityGroupOwner)
                myReader = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If myReader.Read Then
                    If Not IsDBNull(myReader("SecProfileID")) Then
                        intSecurityProfileID = CInt(myReader("SecProfileID"))
                    End If
                End If

                myReader.Close()
                myReader = Nothing
            End If

        Catch ex As Exception
            intErrorCount += 1

            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            Else
                RaiseEvent AlertMessage(ex.Message, -1)
            End If

        End Try

        Return intSecurityProfileID

    End Function

    ''' <summary>
    ''' Matches either the full state name or the state code in one query. The value is not trimmed,
    ''' so one with surrounding spaces matches neither and gives 0.
    ''' </summary>
    Public Function LookupStateName(ByVal StateName As String) As Integer
        Dim strSQL As String
        Dim intReturnID As Integer = 0
        Dim myReader As SqlClient.SqlDataReader

        Try
            If StateName <> "" Then

                strSQL = "Select StateID From tbl_VCRMStateProvince " & _
                        " WHERE (StateName = @StateName OR StateCode = @StateName)"

                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ds.AddInParameter(cmd, "@StateName", DbType.String, StateName)
                myReader = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If myReader.Read Then
                    If Not IsDBNull(myReader("StateID")) Then
                        intReturnID = CInt(myReader("StateID"))
                    End If
                End If

                myReader.Close()
                myReader = Nothing
            End If

        Catch ex As Exception
            intErrorCount += 1

            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            Else
                RaiseEvent AlertMessage(ex.Message, -1)
            End If

        End Try

        Return intReturnID

    End Function
    ''' <summary>
    ''' Matches either the country name or the country code in one query, untrimmed, and returns 0
    ''' for empty input, no match or an error.
    ''' </summary>
    Public Function LookupCountryName(ByVal CountryName As String) As Integer
        Dim strSQL As String
        Dim intReturnID As Integer = 0
        Dim myReader As SqlClient.SqlDataReader

        Try
            If CountryName <> "" Then

                strSQL = "Select CountryID From tbl_VCRMCountries Where CountryName = @CountryName OR CountryCode = @CountryName"

                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ds.AddInParameter(cmd, "@CountryName", DbType.String, CountryName)
                myReader = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If myReader.Read Then
                    If Not IsDBNull(myReader("CountryID")) Then
                        intReturnID = CInt(myReader("CountryID"))
                    End If
                End If

                myReader.Close()
                myReader = Nothing
            End If

        Catch ex As Exception
            intErrorCount += 1

            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            Else
                RaiseEvent AlertMessage(ex.Message, -1)
            End If

        End Try

        Return intReturnID

    End Function
    ''' <summary>
    ''' Matches tbl_Users on "First Last" or "Last, First" and returns the first UserID found, or 0.
    ''' </summary>
    Public Function LookupSystemUser(ByVal UserName As String) As Integer
        Dim strSQL As String
        Dim intReturnID As Integer = 0
        Dim myReader As SqlClient.SqlDataReader

        Try
            If UserName <> "" Then

                strSQL = "Select UserID From tbl_Users " & _
                         "Where (Convert(nvarchar(255), FirstName + ' ' + LastName) = @UserName) OR " & _
                         "(Convert(nvarchar(255), LastName + ', ' + FirstName) = @UserName)"

                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ds.AddInParameter(cmd, "@UserName", DbType.String, UserName)
                myReader = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If myReader.Read Then
                    If Not IsDBNull(myReader("UserID")) Then
                        intReturnID = CInt(myReader("UserID"))
                    End If
                End If

                myReader.Close()
                myReader = Nothing
            End If

        Catch ex As Exception
            intErrorCount += 1

            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            Else
                RaiseEvent AlertMessage(ex.Message, -1)
            End If

        End Try

        Return intReturnID

    End Function
    ''' <summary>
    ''' Returns the LeadSourceID for an exact, untrimmed lead source name, or 0.
    ''' </summary>
    Public Function LookupLeadSource(ByVal LeadSource As String) As Integer
        Dim strSQL As String
        Dim intReturnID As Integer = 0
        Dim myReader As SqlClient.SqlDataReader

        Try
            If LeadSource <> "" Then

                strSQL = "Select LeadSourceID From tbl_VCRMLeadSource Where LeadSource = @LeadSource"

                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ds.AddInParameter(cmd, "@LeadSource", DbType.String, LeadSource)
                myReader = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If myReader.Read Then
                    If Not IsDBNull(myReader("LeadSourceID")) Then
                        intReturnID = CInt(myReader("LeadSourceID"))
                    End If
                End If

                myReader.Close()
                myReader = Nothing
            End If

        Catch ex As Exception

            intErrorCount += 1

            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            Else
                RaiseEvent AlertMessage(ex.Message, -1)
            End If

        End Try

        Return intReturnID

    End Function
    ''' <summary>
    ''' Returns the OrganizationTypeID for an exact, untrimmed type name, or 0.
    ''' </summary>
    Public Function LookupOrganizationType(ByVal OrganizationType As String) As Integer
        Dim strSQL As String
        Dim intReturnID As Integer = 0
        Dim myReader As SqlClient.SqlDataReader

        Try
            If OrganizationType <> "" Then

                strSQL = "Select OrganizationTypeID From tbl_VCRMOrganizationType Where OrganizationType = @OrganizationType"

                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ds.AddInParameter(cmd, "@OrganizationType", DbType.String, OrganizationType)
                myReader = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If myReader.Read Then
                    If Not IsDBNull(myReader("OrganizationTypeID")) Then
                        intReturnID = CInt(myReader("OrganizationTypeID"))
                    End If
                End If

                myReader.Close()
                myReader = Nothing
            End If

        Catch ex As Exception
            intErrorCount += 1

            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            Else
                RaiseEvent AlertMessage(ex.Message, -1)
            End If

        End Try

        Return intReturnID

    End Function
    ''' <summary>
    ''' The cell is matched against the Industry column; the result is IndustryID, or 0.
    ''' </summary>
    Public Function LookupIndustryType(ByVal IndustryType As String) As Integer
        Dim strSQL As String
        Dim intReturnID As Integer = 0
        Dim myReader As SqlClient.SqlDataReader

        Try
            If IndustryType <> "" Then

                strSQL = "Select IndustryID From tbl_VCRMIndustry Where Industry = @Industry"

                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ds.AddInParameter(cmd, "@Industry", DbType.String, IndustryType)
                myReader = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If myReader.Read Then
                    If Not IsDBNull(myReader("IndustryID")) Then
                        intReturnID = CInt(myReader("IndustryID"))
                    End If
                End If

                myReader.Close()
                myReader = Nothing
            End If

        Catch ex As Exception
            intErrorCount += 1

            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            Else
                RaiseEvent AlertMessage(ex.Message, -1)
            End If

        End Try

        Return intReturnID

    End Function
    ''' <summary>
    ''' The cell is matched against TaxCode; the result is TaxCodeID, or 0 for empty input, no match
    ''' or an error.
    ''' </summary>
    Public Function LookupTaxType(ByVal TaxType As String) As Integer
        Dim strSQL As String
        Dim intReturnID As Integer = 0
        Dim myReader As SqlClient.SqlDataReader

        Try
            If TaxType <> "" Then

                strSQL = "Select TaxCodeID From tbl_VCRMTaxCodes Where TaxCode = @TaxCode"

                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ds.AddInParameter(cmd, "@TaxCode", DbType.String, TaxType)
                myReader = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If myReader.Read Then
                    If Not IsDBNull(myReader("TaxCodeID")) Then
                        intReturnID = CInt(myReader("TaxCodeID"))
                    End If
                End If

                myReader.Close()
                myReader = Nothing
            End If

        Catch ex As Exception

            intErrorCount += 1

            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            Else
                RaiseEvent AlertMessage(ex.Message, -1)
            End If

        End Try

        Return intReturnID
    End Function
    ''' <summary>
    ''' Returns the CreditTermID for exact credit-terms text, or 0; errors are counted in
    ''' intErrorCount like the other lookups.
    ''' </summary>
    Public Function LookupCreditTerms(ByVal CreditTerms As String) As Integer
        Dim strSQL As String
        Dim intReturnID As Integer = 0
        Dim myReader As SqlClient.SqlDataReader

        Try
            If CreditTerms <> "" Then

                strSQL = "Select CreditTermID From tbl_VCRMCreditTerms Where CreditTerms = @CreditTerms"

                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ds.AddInParameter(cmd, "@CreditTerms", DbType.String, CreditTerms)
                myReader = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If myReader.Read Then
                    If Not IsDBNull(myReader("CreditTermID")) Then
                        intReturnID = CInt(myReader("CreditTermID"))
                    End If
                End If

                myReader.Close()
                myReader = Nothing
            End If

        Catch ex As Exception
            intErrorCount += 1

            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            Else
                RaiseEvent AlertMessage(ex.Message, -1)
            End If

        End Try

        Return intReturnID

    End Function
    ''' <summary>
    ''' Returns the AccountStatusID for an exact status name, or 0; errors are counted in
    ''' intErrorCount like the other lookups.
    ''' </summary>
    Public Function LookupAccountStatus(ByVal AccountStatus As String) As Integer
        Dim strSQL As String
        Dim intReturnID As Integer = 0
        Dim myReader As SqlClient.SqlDataReader

        Try
            If AccountStatus <> "" Then

                strSQL = "Select AccountStatusID From tbl_VCRMAccountStatus Where AccountStatus = @AccountStatus"

                Dim ds As Database = New SqlDatabase(_strConnectionString)
                Dim cmd As DbCommand = ds.GetSqlStringCommand(strSQL)
                ds.AddInParameter(cmd, "@AccountStatus", DbType.String, AccountStatus)
                myReader = CType(ds.ExecuteReader(cmd), SqlClient.SqlDataReader)

                If myReader.Read Then
                    If Not IsDBNull(myReader("AccountStatusID")) Then
                        intReturnID = CInt(myReader("AccountStatusID"))
                    End If
                End If

                myReader.Close()
                myReader = Nothing
            End If

        Catch ex As Exception
            intErrorCount += 1

            If intErrorCount > 5 Then
                RaiseEvent ShowComplete(-1, -1)
            Else
                RaiseEvent AlertMessage(ex.Message, -1)
            End If

        End Try

        Return intReturnID

    End Function

End Class
