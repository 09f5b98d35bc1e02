' Serves a contacts grid over Web API: GetGridColumns returns the headings of the visible columns,
' GetRecordsByPage returns one page of contact rows, and MarkRecordAs archives or unarchives
' contacts. Each action first checks the SecurityToken and stores the user's ID, and where used
' their timezone and region, in instance fields that later steps read. Both read actions resolve
' the column list in the same order: the user's stored Customisation XML, then
' custom_contacts.xml, or default_contacts.xml when custom views are off, so rows line up with
' headings. GetRecordsByPage builds a WHERE clause through Get_SearchCriteria and GetKeywords,
' runs a paging stored procedure through Get_Contacts_By_Page, and shapes each row into parallel
' value and width lists. The timezone tools are configured before Get_SearchCriteria runs because
' its date conversion depends on them.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Web
Imports System.Web.Http
Imports System.Web.Hosting
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.VisualBasic
Imports AlreRen.belroLor.Library
Namespace Controllers
  Public Class ContactsPagingController
    Inherits System.Web.Http.ApiController

    ''' <summary>
    ''' Source of the connection string, the feature switches (EnableCustomViews, UserAccessAudit),
    ''' the page size, the region, the database timezone and the system labels that every action
    ''' reads.
    ''' </summary>
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Field initialisers run in declaration order, so oGlobalSettings already exists when CRMDSN
    ''' is read here.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Shared by GetRecordsByPage, which sets its culture, region and timezones, and
    ''' Get_SearchCriteria, which calls CorrectFormat. GetRecordsByPage sets this field to Nothing
    ''' at the end of its Try block.
    ''' </summary>
    Private oTimezoneFormatTools As New AlreRen.belroLor.Library.TimezoneFormatTools

    ''' <summary>
    ''' Stays -1 until a token check succeeds; it is then put into the Customisation queries, passed
    ''' to Get_Contacts_By_Page and written as LastUpdatedBy.
    ''' </summary>
    Private intUserID As Integer = -1
    ''' <summary>
    ''' Filled from the checked user's details and handed to oTimezoneFormatTools before any date is
    ''' formatted or parsed.
    ''' </summary>
    Private strUserTimezone As String = String.Empty
    Private strUserCulture As String = String.Empty

    ''' <summary>
    ''' Nothing to set up here; all state comes from the field initialisers above.
    ''' </summary>
    Public Sub New()

    End Sub

    ' GET: api/ContactsPaging/5?SecurityToken=5
    <HttpGet>
    <ActionName("GetGridColumns")>
    Function GetGridColumns(ByVal SecurityToken As String) As IHttpActionResult

      ' Each entry has the form "heading,sortid". Only visible columns are added, in the order
      ' they appear in the column XML.
      Dim lsReturnVar As New List(Of String)
      Dim strSQL As String = String.Empty
      Dim strCustomData As String = String.Empty
      Dim oXMLDoc As New XmlDocument
      Dim oXMLColumns As XmlNodeList = Nothing
      Dim oXMLNode As XmlNode

      ' With custom views on, the user's own layout wins and custom_contacts.xml is the fallback.
      ' With them off, only default_contacts.xml is used.
      If oGlobalSettings.EnableCustomViews = True Then
        ' An empty token skips the lookup, so strCustomData stays empty and the
        ' custom_contacts.xml fallback applies. No permission error is returned here.
        If SecurityToken <> "" Then
          'Check security token
          Dim oSecurityCheck As New SecurityCheck
          oSecurityCheck.ConnectionString = strConnect
          ' A token that fails the check also falls through to the fallback file rather than
          ' ending the request.
          If oSecurityCheck.CheckSecurityToken(SecurityToken) = True Then
            intUserID = oSecurityCheck.UserID

            'Retrieve Contacts Column Info
            strSQL = "SELECT Customisation FROM tbl_Users WHERE UserID = " & intUserID.ToString
            ' Only the first row of the result is read; a user with no row behaves like one with
            ' no customisation.
            Dim oReader As SqlDataReader = New Sql.SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)
            If oReader.Read Then
              ' A NULL Customisation is treated the same as an empty one.
              If Not (IsDBNull(oReader.Item("Customisation"))) Then
                strCustomData = oReader.Item("Customisation")
              End If
            End If
            ' The reader is closed before any XML work so the connection is released whether or
            ' not a row was found.
            oReader.Close()
            oReader = Nothing

          End If
          oSecurityCheck = Nothing
        End If

        If strCustomData <> "" Then
          'Load the XML into the XMLdocument
          oXMLDoc.LoadXml(strCustomData)

          ' The columns are taken from three levels below the first MyContactColumns element: that
          ' element, its first child, then that child's first child, whose children are the column
          ' nodes. Stored XML must nest at least that deep. A missing level makes ChildNodes(0)
          ' return Nothing, and the next member access throws.
          If oXMLDoc.GetElementsByTagName("MyContactColumns").Count > 0 Then
            oXMLColumns = oXMLDoc.GetElementsByTagName("MyContactColumns").Item(0).ChildNodes(0).ChildNodes(0).ChildNodes
          End If
        End If

        ' Reached when there was no customisation or it had no MyContactColumns element.
        If IsNothing(oXMLColumns) Then
          ' MapPath resolves the file under the application root. GetElementsByTagName collects
          ' every Column element at any depth.
          oXMLDoc.Load(HostingEnvironment.MapPath("~/custom_contacts.xml"))
          oXMLColumns = oXMLDoc.GetElementsByTagName("Column")
        End If

      Else
        'Use default column data
        oXMLDoc.Load(HostingEnvironment.MapPath("~/default_contacts.xml"))
        ' Same flat Column lookup as the custom fallback, so both files share one node format.
        oXMLColumns = oXMLDoc.GetElementsByTagName("Column")
      End If

      ' Per-column working values. They are reset at the top of every pass so a hidden column
      ' cannot inherit the previous column's values.
      Dim strColumnData As String = String.Empty
      Dim blnUseSysLabel As Boolean = False
      Dim strPrefixTitle As String = String.Empty
      Dim intSortField As Integer = -1

      For Each oXMLNode In oXMLColumns


        strPrefixTitle = ""
        strColumnData = ""
        blnUseSysLabel = False
        intSortField = -1

        ' Every column node must carry visible, usesystemlabel, prefix and sortid attributes. A
        ' missing one makes Attributes(...) return Nothing and the InnerText access throws. CBool
        ' accepts "True"/"False" or numbers.
        If CBool(oXMLNode.Attributes("visible").InnerText) = True Then
          ' The node's own text is the heading used whenever the system label is not requested.
          strColumnData = oXMLNode.InnerText
          blnUseSysLabel = CBool(oXMLNode.Attributes("usesystemlabel").InnerText)
          strPrefixTitle = oXMLNode.Attributes("prefix").InnerText
          ' A non-numeric sortid becomes 1, which has no case below and so keeps the node text.
          intSortField = If(IsNumeric(oXMLNode.Attributes("sortid").InnerText), CInt(oXMLNode.Attributes("sortid").InnerText), 1)

          ' Sort IDs 3–20 and 24–34 each map to one SysLabels key. When usesystemlabel is true,
          ' that label replaces the node text, and the prefix is kept either way. Example: prefix
          ' "Home ", sortid 5 and usesystemlabel true give "Home " & SysLabels("SysLabel135").
          ' With usesystemlabel false, the same node gives "Home " plus its own text.
          Select Case intSortField
            Case 3
              'Email Address
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel100")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 4
              'Address 
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel130")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 5
              'Phone
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel135")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 6
              'Fax
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel133")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 7
              'Mob
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel131")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 8
              'Custom 1
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel132")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 9
              'Custom 2
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel134")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 10
              'Custom 3
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel136")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 11
              'Custom 4
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel149")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 12
              'Web Address
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel137")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 13
              'Address 2
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel138")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 14
              'Address 3
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel114")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 15
              'Location
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel115")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 16
              'City
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel116")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 17
              'State
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel117")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 18
              'Postcode
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel118")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 19
              'Country
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel120")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 20
              'Reg
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel119")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 24
              'Title
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel106")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 25
              'DOB
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel111")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 26
              'List 1
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel139")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 27
              'List 2
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel140")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 28
              'List 3
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel141")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 29
              'List 4
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel142")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 30
              'List 5
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel143")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 31
              'List 6
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel144")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 32
              'Text 1
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel145")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 33
              'Text 2
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel146")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            Case 34
              'Text 3
              If blnUseSysLabel = True Then
                strColumnData = strPrefixTitle & oGlobalSettings.SysLabels("SysLabel147")
              Else
                strColumnData = strPrefixTitle & strColumnData
              End If

            ' IDs without a case (for example 1, 2 and 21–23) always use the prefix plus the node
            ' text, whatever usesystemlabel says.
            Case Else
              strColumnData = strPrefixTitle & strColumnData

          End Select
          ' Example: heading "Home Phone" with sortid 5 is sent as "Home Phone,5". A heading that
          ' itself contains a comma yields more than two comma-separated parts.
          strColumnData = strColumnData & "," & intSortField.ToString
          ' Entries keep document order, which is also the order GetRecordsByPage uses for its
          ' per-column values.
          lsReturnVar.Add(strColumnData)
        End If
      Next

      ' The list is created up front, so the Ok path returns it even when it is empty because no
      ' column is visible.
      If lsReturnVar Is Nothing Then
        Return NotFound()
      Else
        Return Ok(lsReturnVar)
      End If
    End Function

    ''' <summary>
    ''' Paging, sorting and filter values come from the posted form; only the token arrives as a
    ''' parameter. The response is always Ok. Failures and denied access are reported through the
    ''' header's SystemMessage instead of an HTTP error status.
    ''' </summary>
    <HttpPost>
    <ActionName("GetRecordsByPage")>
    Function GetRecordsByPage(ByVal SecurityToken As String) As IHttpActionResult

      ' Reads the classic ASP.NET request for the current call to reach its Form collection.
      Dim oCurrentContext As Web.HttpContext = Web.HttpContext.Current
      Dim oRequest As Web.HttpRequest = oCurrentContext.Request

      ' Form text is converted to Integer by VB's implicit conversion. This happens before the Try
      ' block, so unconvertible text fails the whole request rather than producing a
      ' SystemMessage.
      Dim intPageNum As Integer = oRequest.Form("PageNum")
      ' The sign carries the sort direction and the magnitude the sort key; Get_Contacts_By_Page
      ' splits them apart.
      Dim intOrderByID As Integer = oRequest.Form("OrderByID")
      ' "All" means no initial-letter filter. Otherwise each character becomes one LastName prefix
      ' alternative.
      Dim strBeginsWith As String = oRequest.Form("AlphaFilter")
      Dim strKeywords As String = oRequest.Form("Keywords")
      Dim intSearching As Integer = 0
      ' The value is "type|field". Example: "0|3" gives strSearchType "0" and strSearchWithin "3".
      ' Without a pipe, strSearchType stays empty, so no search criteria are built, yet a
      ' non-empty value still sets intSearching.
      Dim strSearchWithin As String = Replace(oRequest.Form("SearchWithin"), "'", "''", 1, -1, CompareMethod.Text)
      Dim strSearchType As String = ""
      Dim arrSearchBy() As String = Split(strSearchWithin, "|")
      If arrSearchBy.Length > 1 Then
        strSearchType = arrSearchBy(0)
        strSearchWithin = arrSearchBy(1)
      End If
      ' Quotes in the date and category values are doubled before they reach Get_SearchCriteria.
      Dim strDateField As String = Replace(oRequest.Form("DateField"), "'", "''", 1, -1, CompareMethod.Text)
      Dim strStartDate As String = Replace(oRequest.Form("StartDate"), "'", "''", 1, -1, CompareMethod.Text)
      Dim strEndDate As String = Replace(oRequest.Form("EndDate"), "'", "''", 1, -1, CompareMethod.Text)
      Dim strPrimaryCategory As String = Replace(oRequest.Form("PrimaryCategory"), "'", "''", 1, -1, CompareMethod.Text)
      Dim strSecondaryCategory As String = Replace(oRequest.Form("SecondaryCategory"), "'", "''", 1, -1, CompareMethod.Text)
      ' Converted with VB Boolean rules: "True"/"False" text or a number, where non-zero means
      ' True.
      Dim blnShowArchive As Boolean = oRequest.Form("ShowArchive")

      ' Becomes the Search bit sent to the stored procedure.
      If strSearchWithin <> "" Then intSearching = 1

      Dim blnSecurityCheck As Boolean = False

      Dim oUtils As New AlreRen.belroLor.Library.utils1
      Dim strCustomData As String = String.Empty
      Dim strSQL As String = String.Empty

      ' Kept for the Customisation read later in this method.
      Dim oDb As New Sql.SqlDatabase(strConnect)
      Dim oReader As SqlDataReader

      If SecurityToken <> "" Then
        'Check security token
        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect
        ' Only a successful check sets blnSecurityCheck. The timezone and region loaded here drive
        ' all date parsing and display below.
        If oSecurityCheck.CheckSecurityToken(SecurityToken) = True Then
          intUserID = oSecurityCheck.UserID
          strUserTimezone = oSecurityCheck.UserDetails.UserTimezone()
          strUserCulture = oSecurityCheck.UserDetails.UserRegion()
          blnSecurityCheck = True
        End If
        oSecurityCheck = Nothing
      End If

      ' Created before the permission check so both the data path and the denial path return the
      ' same shape.
      Dim objReturnData As ixvadorPagingData = New ixvadorPagingData

      If blnSecurityCheck = True Then

        ' Errors in building criteria, querying or shaping rows become an HTML SystemMessage in
        ' the header while the response stays Ok.
        Try

          Dim intTotalRecords As Integer = 0

          ' The same size goes to the stored procedure and into the TotalPages calculation, so the
          ' two always agree.
          Dim intPageSize As Integer = oGlobalSettings.CRMPageSize
          Dim oData As New DataSet

          Dim strSysMsg As String = String.Empty
          ' When filled, this holds a complete clause starting with " WHERE", so later parts are
          ' joined with " AND".
          Dim strContactCriteria As String = ""

          ' This must run before Get_SearchCriteria, which parses entered dates with
          ' CorrectFormat, and before DisplayFormat is used on the rows.
          oTimezoneFormatTools.Culture = strUserCulture
          oTimezoneFormatTools.Region = oGlobalSettings.Region
          oTimezoneFormatTools.Timezone = strUserTimezone
          oTimezoneFormatTools.DatabaseTimezone = oGlobalSettings.DatabaseTimezone

          ' Search criteria are built only when SearchWithin carried a type before the pipe.
          If strSearchType <> "" Then
            strContactCriteria = Get_SearchCriteria(strKeywords, strSearchType, strSearchWithin, strDateField, strStartDate, strEndDate, strPrimaryCategory, strSecondaryCategory)
          End If

          ' An empty result here can mean no search, or a search type that was not numeric. Both
          ' get the default filter: a non-empty first name and only rows where AddressNumber and
          ' OrganizationNumber are 1.
          If strContactCriteria = "" Then
            strContactCriteria = " WHERE FirstName <> '' AND AddressNumber = 1 AND OrganizationNumber = 1"
            ' Example: "AB" gives " AND (LastName LIKE 'A%'  OR LastName LIKE 'B%' )", and "A"
            ' gives " AND LastName LIKE 'A%'". An empty string gives LIKE '%', which matches any
            ' non-null last name. A missing AlphaFilter is Nothing, so the Length check throws and
            ' the catch message is returned.
            If strBeginsWith <> "All" Then
              If strBeginsWith.Length > 1 Then
                strContactCriteria = strContactCriteria & " AND (LastName LIKE '" & Replace(Mid(strBeginsWith, 1, 1), "'", "''") & "%' "
                Dim c As Integer = 0
                ' The first character was used in the opening term, so the loop covers characters
                ' 2 to the last (Mid is 1-based, hence c + 1).
                For c = 1 To strBeginsWith.Length - 1
                  strContactCriteria = strContactCriteria & " OR LastName LIKE '" & Replace(Mid(strBeginsWith, c + 1, 1), "'", "''") & "%' "
                Next
                strContactCriteria = strContactCriteria & ")"
              Else
                strContactCriteria = strContactCriteria & " AND LastName LIKE '" & Replace(strBeginsWith, "'", "''") & "%'"
              End If
            End If
          Else
            ' The same letter filter is appended to the search clause, which already begins with
            ' WHERE.
            If strBeginsWith <> "All" Then
              If strBeginsWith.Length > 1 Then
                strContactCriteria = strContactCriteria & " AND (LastName LIKE '" & Replace(Mid(strBeginsWith, 1, 1), "'", "''") & "%' "
                Dim c As Integer = 0
                For c = 1 To strBeginsWith.Length - 1
                  strContactCriteria = strContactCriteria & " OR LastName LIKE '" & Replace(Mid(strBeginsWith, c + 1, 1), "'", "''") & "%' "
                Next
                strContactCriteria = strContactCriteria & ")"
              Else
                strContactCriteria = strContactCriteria & " AND LastName LIKE '" & Replace(strBeginsWith, "'", "''") & "%'"
              End If
            End If
          End If

          ' Unless archived rows are requested, only rows with ToBeDeleted equal to 0 or NULL
          ' remain. NULL counts as not archived, matching the "False" shown for it below.
          If Not blnShowArchive Then
            If strContactCriteria = "" Then
              strContactCriteria = " WHERE (tbl_VCRMContact.ToBeDeleted = 0 OR tbl_VCRMContact.ToBeDeleted IS NULL) "
            Else
              strContactCriteria = strContactCriteria & " AND (tbl_VCRMContact.ToBeDeleted = 0 OR tbl_VCRMContact.ToBeDeleted IS NULL) "
            End If
          End If

          ' intTotalRecords is passed ByRef and filled from the procedure's output parameter.
          oData = Get_Contacts_By_Page(strContactCriteria, intSearching, intUserID, intOrderByID, intPageNum, intPageSize, intTotalRecords, strSysMsg)
          objReturnData.ixvadorPagingHeader.TotalRecords = intTotalRecords
          ' Example: 45 records at a page size of 20 gives 2.25, rounded up to 3 pages; 0 records
          ' gives 0 pages. The division is done in Double so the remainder is not lost before
          ' rounding up.
          objReturnData.ixvadorPagingHeader.TotalPages = CInt(Math.Ceiling(CDbl(intTotalRecords) / CDbl(intPageSize)))
          objReturnData.ixvadorPagingHeader.PageSize = intPageSize
          objReturnData.ixvadorPagingHeader.PageNumber = intPageNum
          objReturnData.ixvadorPagingHeader.CustomView = CBool(oGlobalSettings.EnableCustomViews.ToString)
          objReturnData.ixvadorPagingHeader.SystemMessage = strSysMsg

          Dim oRecordData As DataRow

          ' With no rows, the header is still filled and the data list stays empty.
          If oData.Tables(0).Rows.Count > 0 Then

            Dim oXMLDoc As New XmlDocument
            Dim oXMLColumns As XmlNodeList = Nothing

            ' Uses the same source order as GetGridColumns. The values added per column below
            ' therefore follow the same visible columns in the same order as the headings.
            If oGlobalSettings.EnableCustomViews = False Then
              'Use default column data
              oXMLDoc.Load(HostingEnvironment.MapPath("~/default_contacts.xml"))
              oXMLColumns = oXMLDoc.GetElementsByTagName("Column")
            Else
              'Retrieve Custom Contacts Column Info
              strSQL = "SELECT Customisation FROM tbl_Users WHERE UserID = " & intUserID.ToString
              ' Uses the oDb created at the top of this method; only the first row is read.
              oReader = oDb.ExecuteReader(CommandType.Text, strSQL)
              If oReader.Read Then
                If Not (IsDBNull(oReader.Item("Customisation"))) Then
                  strCustomData = oReader.Item("Customisation")
                End If
              End If
              oReader.Close()
              oReader = Nothing

              If strCustomData <> "" Then

                'Load the XML into the XMLdocument
                oXMLDoc.LoadXml(strCustomData)

                If oXMLDoc.GetElementsByTagName("MyContactColumns").Count > 0 Then
                  ' Same three-level path as in GetGridColumns, so the stored layout must nest the
                  ' same way.
                  oXMLColumns = oXMLDoc.GetElementsByTagName("MyContactColumns").Item(0).ChildNodes(0).ChildNodes(0).ChildNodes
                End If
              End If

              If IsNothing(oXMLColumns) Then
                oXMLDoc.Load(HostingEnvironment.MapPath("~/custom_contacts.xml"))
                oXMLColumns = oXMLDoc.GetElementsByTagName("Column")
              End If

            End If

            ' Each row becomes one record with two parallel lists, DisplayValues and ColumnWidths.
            ' The first seven entries are fixed: key, organization, archive flag, lock holder,
            ' unread email count, note count and a search-name column. After them comes one entry
            ' per visible XML column. Every branch adds exactly one value and one width so the
            ' lists stay aligned.
            For Each oRecordData In oData.Tables(0).Rows
              Dim oCustomRecord As New ixvadorPagingData.CustomColumns

              Dim oNode As XmlNode = Nothing
              Dim strDataItems() As String = Nothing
              Dim strData As String = String.Empty
              Dim strWidth As String = String.Empty

              ' Rows without a ContactID are keyed by DistributionGroupID instead. A width of "0"
              ' is used for both key columns.
              If Not IsDBNull(oRecordData("ContactID")) Then
                oCustomRecord.DisplayValues.Add(CType(oRecordData("ContactID"), Guid).ToString)
                oCustomRecord.ColumnWidths.Add("0")
              Else
                oCustomRecord.DisplayValues.Add(CInt(oRecordData("DistributionGroupID")).ToString)
                oCustomRecord.ColumnWidths.Add("0")
              End If

              If Not IsDBNull(oRecordData("OrganizationID")) Then
                oCustomRecord.DisplayValues.Add(CType(oRecordData("OrganizationID"), Guid).ToString)
                oCustomRecord.ColumnWidths.Add("0")
              Else
                oCustomRecord.DisplayValues.Add("")
                oCustomRecord.ColumnWidths.Add("0")
              End If

              ' NULL becomes "False", consistent with the archive filter treating NULL as not
              ' archived.
              If Not IsDBNull(oRecordData("ToBeDeleted")) Then
                oCustomRecord.DisplayValues.Add(CBool(oRecordData("ToBeDeleted")).ToString)
                oCustomRecord.ColumnWidths.Add("20")
              Else
                oCustomRecord.DisplayValues.Add("False")
                oCustomRecord.ColumnWidths.Add("20")
              End If

              'LockedBy
              Dim strLOCKVAL As String = String.Empty
              ' Builds "first last" for the lock holder. If only LOCKLN is set, the leading space
              ' is removed by the Trim further down. A lock held by the calling user replaces the
              ' name with "Locked By Me".
              If Not IsDBNull(oRecordData("LOCKFN")) Then
                strLOCKVAL = oRecordData("LOCKFN")
              End If
              If Not IsDBNull(oRecordData("LOCKLN")) Then
                strLOCKVAL += " " & oRecordData("LOCKLN")
              End If
              If Not IsDBNull(oRecordData("RecordLockedBy")) Then
                If CInt(oRecordData("RecordLockedBy")) = intUserID Then
                  strLOCKVAL = "Locked By Me"
                End If
              End If

              oCustomRecord.DisplayValues.Add(Trim(strLOCKVAL))
              oCustomRecord.ColumnWidths.Add("20")

              ' Converted without a DBNull check, so the procedure must return a value for
              ' UnreadEmail and NoteCount on every row.
              oCustomRecord.DisplayValues.Add(CInt(oRecordData("UnreadEmail")).ToString)
              oCustomRecord.ColumnWidths.Add("20")

              oCustomRecord.DisplayValues.Add(CInt(oRecordData("NoteCount")).ToString)
              oCustomRecord.ColumnWidths.Add("20")

              ' Filled only during a search, and only for rows whose AddressNumber is not 1. A
              ' keyword search does not add the AddressNumber = 1 filter, so such rows can appear.
              ' PName1 is preferred; otherwise "LastName, FirstName" is used, e.g. "Doe, Jane".
              ' All other cases add an empty value.
              If strSearchType <> "" Then
                Dim strPrimaryName As String = ""
                Dim strName As String = ""
                If Not IsDBNull(oRecordData("PName1")) Then
                  strPrimaryName = oRecordData("PName1")
                End If

                If Not IsDBNull(oRecordData("LastName")) Then
                  strName = oRecordData("LastName")
                Else
                  strName = ""
                End If

                If Not IsDBNull(oRecordData("FirstName")) Then
                  If Not CStr(oRecordData("FirstName")) = "" Then
                    strName = strName + ", " & CStr(oRecordData("FirstName"))
                  End If
                End If

                If Not IsDBNull(oRecordData("AddressNumber")) Then
                  If Not CInt(oRecordData("AddressNumber")) = 1 Then
                    If Not strPrimaryName = "" Then
                      oCustomRecord.DisplayValues.Add(strPrimaryName)
                      oCustomRecord.ColumnWidths.Add("20")
                    Else
                      oCustomRecord.DisplayValues.Add(strName)
                      oCustomRecord.ColumnWidths.Add("20")
                    End If
                  Else
                    oCustomRecord.DisplayValues.Add("")
                    oCustomRecord.ColumnWidths.Add("20")
                  End If
                Else
                  oCustomRecord.DisplayValues.Add("")
                  oCustomRecord.ColumnWidths.Add("20")
                End If
              Else
                oCustomRecord.DisplayValues.Add("")
                oCustomRecord.ColumnWidths.Add("20")
              End If

              ' For each visible column the width is added first and then exactly one value.
              ' datafield may join several result columns with "+", and the data type of the first
              ' one decides the formatting.
              For Each oNode In oXMLColumns


                strDataItems = Nothing
                strData = ""
                strWidth = ""

                If CBool(oNode.Attributes("visible").InnerText) Then
                  strDataItems = Split(oNode.Attributes("datafield").InnerText, "+")
                  strWidth = oNode.Attributes("width").InnerText
                  oCustomRecord.ColumnWidths.Add(strWidth)

                  Dim dataType As String
                  strData = Trim(strDataItems(0))
                  ' DataColumnCollection returns Nothing for an unknown name, so a first datafield
                  ' part that is not a result column throws here and ends in the catch message.
                  dataType = oRecordData.Table.Columns(strData).DataType.ToString
                  Select Case dataType

                    ' A NULL Guid is shown as the all-zero Guid text rather than left empty.
                    Case "System.Guid"
                      If Not IsDBNull(oRecordData.Item(strData)) Then
                        oCustomRecord.DisplayValues.Add(CType(oRecordData.Item(strData), Guid).ToString)
                      Else
                        oCustomRecord.DisplayValues.Add(Guid.Empty.ToString)
                      End If

                    ' Integer columns show 0 for NULL, so a NULL cannot be told apart from a real
                    ' zero.
                    Case "System.Int32"
                      If Not IsDBNull(oRecordData.Item(strData)) Then
                        oCustomRecord.DisplayValues.Add(CInt(oRecordData.Item(strData)))
                      Else
                        oCustomRecord.DisplayValues.Add(0)
                      End If

                    Case "System.Int64"
                      If Not IsDBNull(oRecordData.Item(strData)) Then
                        oCustomRecord.DisplayValues.Add(CLng(oRecordData.Item(strData)))
                      Else
                        oCustomRecord.DisplayValues.Add(0)
                      End If

                    ' Joins every non-blank part with single spaces and skips NULL values. A part
                    ' that is not a column makes Item throw; the catch then appends the part's own
                    ' text with quotes removed, so literals can be embedded. Example:
                    ' "LastName+'-'+FirstName" gives "Doe" → "Doe-" → "Doe- Jane". The literal is
                    ' appended with no space, but the next value gets one because strData is no
                    ' longer empty.
                    Case "System.String"
                      strData = ""
                      Dim c As Integer
                      For c = 0 To UBound(strDataItems)
                        If strDataItems(c).Trim <> "" Then
                          Try
                            If Not IsDBNull(oRecordData.Item(strDataItems(c).Trim)) Then
                              strData = strData + If(strData <> "", " ", "") & CStr(oRecordData.Item(strDataItems(c).Trim))
                            Else
                              strData = strData & ""
                            End If
                          Catch
                            strData = strData + Replace(strDataItems(c).Trim, "'", "", 1, -1, CompareMethod.Text)
                          End Try
                        End If
                      Next
                      oCustomRecord.DisplayValues.Add(strData)

                    Case "System.DateTime"
                      If Not IsDBNull(oRecordData.Item(strData)) Then
                        ' Only the first space of the formatted text becomes "<br />", which
                        ' splits the first word from the rest onto two lines in the grid cell.
                        oCustomRecord.DisplayValues.Add(Replace(oTimezoneFormatTools.DisplayFormat(CDate(oRecordData.Item(strData)), True), " ", "<br />", 1, 1, CompareMethod.Text))
                      Else
                        ' A NULL date is formatted from 1 January 1900 so the cell still has the
                        ' same shape.
                        oCustomRecord.DisplayValues.Add(Replace(oTimezoneFormatTools.DisplayFormat(#1/1/1900#, True), " ", "<br />", 1, 1, CompareMethod.Text))
                      End If

                    ' Any other type is shown through CStr, and NULL as an empty string.
                    Case Else
                      If Not IsDBNull(oRecordData.Item(strData)) Then
                        oCustomRecord.DisplayValues.Add(CStr(oRecordData.Item(strData)))
                      Else
                        oCustomRecord.DisplayValues.Add("")
                      End If

                  End Select

                End If

              Next

              ' One record is added per row, in the order the procedure returned the rows.
              objReturnData.ixvadorData.Add(oCustomRecord)
              oCustomRecord = Nothing

            Next

          End If

          ' Releases the result set once every row has been copied into the response object.
          oData.Dispose()
          oData = Nothing
          oTimezoneFormatTools = Nothing

        Catch ex As Exception

          ' The stack trace is included only when AppConfiguration.Debug is on. Source and message
          ' are always shown.
          If AppConfiguration.Debug Then
            objReturnData.ixvadorPagingHeader.SystemMessage = "<span class=""comp1""><div style=""padding: 4px"">An exception occurred while retreiving the records. <br /><br />" _
           & "Source: " & ex.Source & "<br />" _
           & "Error: " & ex.Message & "<br />" _
           & "Stack Trace: " & ex.StackTrace & "<br /></div></span>"
          Else
            objReturnData.ixvadorPagingHeader.SystemMessage = "<span class=""comp1""><div style=""padding: 4px"">An exception occurred while retreiving the records. <br /><br />" _
           & "Source: " & ex.Source & "<br />" _
           & "Error: " & ex.Message & "<br /></div></span>"
          End If
        End Try


        If objReturnData Is Nothing Then
          Return NotFound()
        Else
          Return Ok(objReturnData)
        End If

      Else

        ' Denied access still returns Ok, with an empty data list and this message in the header.
        objReturnData.ixvadorPagingHeader.SystemMessage = "<span class=""style1""><div style=""padding: 4px;"">Permission Denied!<br /><br />" _
         & "If you believe you should have access to this page, please contact your administrator.</div></span>"

        Return Ok(objReturnData)

      End If

    End Function

    ''' <summary>
    ''' ContextItem chooses the action: 9 archives and 8 unarchives the single RecordID, while 100
    ''' archives and -100 unarchives a comma-separated list of IDs. Any other value changes nothing
    ''' but still returns "OK".
    ''' </summary>
    <HttpPost>
    <ActionName("MarkRecordAs")>
    Function MarkRecordAs(ByVal SecurityToken As String) As IHttpActionResult

      Dim lsReturnVar As New List(Of String)

      Dim oCurrentContext As Web.HttpContext = Web.HttpContext.Current
      Dim oRequest As Web.HttpRequest = oCurrentContext.Request

      ' Quotes are doubled, then the value is sent as a command parameter. When auditing is on, it
      ' is also parsed with New Guid, so it must be Guid text or the catch message is returned.
      Dim strRecordID As String = Replace(oRequest.Form("RecordID"), "'", "''", 1, -1, CompareMethod.Text)
      Dim intContextItem As Integer = oRequest.Form("ContextItem")
      Dim strSQL As String = String.Empty

      Dim oDb As New Sql.SqlDatabase(strConnect)

      Dim blnSecurityCheck As Boolean = False

      ' Created outside the token check because the same instance also writes the audit entries.
      Dim oSecurityCheck As New SecurityCheck
      oSecurityCheck.ConnectionString = strConnect

      If SecurityToken <> "" Then
        'Check security token
        If oSecurityCheck.CheckSecurityToken(SecurityToken) = True Then
          intUserID = oSecurityCheck.UserID
          strUserTimezone = oSecurityCheck.UserDetails.UserTimezone()
          strUserCulture = oSecurityCheck.UserDetails.UserRegion()
          blnSecurityCheck = True

        End If
      End If

      If blnSecurityCheck = True Then

        Try

          Select Case intContextItem
            Case 8, 9

              Dim intItemValue As Integer = 0
              ' 9 stores 1 in ToBeDeleted (archived) and 8 stores 0, the same flag the archive
              ' filter in GetRecordsByPage reads.
              If intContextItem = 9 Then
                intItemValue = 1
              Else
                intItemValue = 0
              End If
              ' Parameterised update. LastUpdated takes the database server's clock through
              ' GETDATE(), not the web server's.
              strSQL = "UPDATE tbl_VCRMContact SET LastUpdatedBy = @LastUpdatedBy" _
               & ", LastUpdated = GETDATE(), ToBeDeleted = @ToBeDeleted WHERE ContactID = @ContactID"
              Dim oCmd As DbCommand = oDb.GetSqlStringCommand(strSQL)
              oDb.AddInParameter(oCmd, "LastUpdatedBy", DbType.Int32, intUserID)
              oDb.AddInParameter(oCmd, "ToBeDeleted", DbType.Int32, intItemValue)
              oDb.AddInParameter(oCmd, "ContactID", DbType.String, strRecordID)
              oDb.ExecuteNonQuery(oCmd)
              oCmd.Dispose()

              ' The contact is loaded after the update, only to copy its names into the audit
              ' text.
              If oGlobalSettings.UserAccessAudit Then
                Dim strAuditString As String = String.Empty
                Dim oContact As New ContactDetails

                oContact.ConnectionString = strConnect
                oContact.ContactID = New Guid(strRecordID)
                oContact.Get_ContactDetails()

                strAuditString = "velveRex Contact " + If(intItemValue = 1, " Archived", " Unarchived") + vbCr & _
                                 "ContactID: " & oContact.ContactID.ToString & vbCr & _
                                 "First Name: " & oContact.FirstName & vbCr & _
                                 "Middle Name: " & oContact.MiddleName & vbCr & _
                                 "Last Name: " & oContact.LastName & vbCr

                ' Logs the current user with the audit text. The remaining arguments are the same
                ' fixed values for every archive entry.
                oSecurityCheck.SetUserAccessAudit(intUserID, -1, 11, Nothing, Nothing, strAuditString)
                oContact = Nothing
              End If
            ' 100 stores 1 and -100 stores 0. Empty entries are skipped, so "a,b," makes two
            ' updates. Each ID gets its own update and audit with no transaction: a failure
            ' part-way leaves the earlier IDs changed and returns the catch message.
            Case -100, 100

              Dim intItemValue As Integer = 0
              If intContextItem = 100 Then
                intItemValue = 1
              Else
                intItemValue = 0
              End If
              'Selected
              Dim intRecord As Integer = 0
              Dim arPKs() As String = Split(strRecordID, ",")
              For intRecord = 0 To UBound(arPKs)
                If Not String.IsNullOrEmpty(arPKs(intRecord)) Then
                  Dim strRecord As String = arPKs(intRecord)
                  strSQL = "UPDATE tbl_VCRMContact SET LastUpdatedBy = @LastUpdatedBy" _
                   & ", LastUpdated = GETDATE(), ToBeDeleted = @ToBeDeleted" _
                   & " WHERE ContactID = @ContactID"
                  Dim oCmd As DbCommand = oDb.GetSqlStringCommand(strSQL)
                  oDb.AddInParameter(oCmd, "LastUpdatedBy", DbType.Int32, intUserID)
                  oDb.AddInParameter(oCmd, "ToBeDeleted", DbType.Int32, intItemValue)
                  oDb.AddInParameter(oCmd, "ContactID", DbType.String, strRecord)
                  oDb.ExecuteNonQuery(oCmd)
                  oCmd.Dispose()
                  If oGlobalSettings.UserAccessAudit Then
                    Dim strAuditString As String = String.Empty
                    Dim oContact As New ContactDetails

                    oContact.ConnectionString = strConnect
                    oContact.ContactID = New Guid(strRecord)
                    oContact.Get_ContactDetails()

                    strAuditString = "velveRex Contact " + If(intItemValue = 1, " Archived", " Unarchived") + vbCr & _
                                     "ContactID: " & oContact.ContactID.ToString & vbCr & _
                                     "First Name: " & oContact.FirstName & vbCr & _
                                     "Middle Name: " & oContact.MiddleName & vbCr & _
                                     "Last Name: " & oContact.LastName & vbCr

                    oSecurityCheck.SetUserAccessAudit(intUserID, -1, 11, Nothing, Nothing, strAuditString)
                    oContact = Nothing
                  End If
                End If
              Next

          End Select

          ' Added after any ContextItem, including values that matched no case.
          lsReturnVar.Add("OK")

        Catch ex As Exception
          If AppConfiguration.Debug Then
            lsReturnVar.Add("<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while updating the records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br />Stack Trace: " & ex.StackTrace & "<br /></div></span>")
          Else
            lsReturnVar.Add("<span class=""comp1""><div style=""padding: 4px;"">An exception occurred while updating the records. <br /><br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br /></div></span>")
          End If
        End Try
      Else
        ' Returned with Ok like the other outcomes; the caller must inspect the text to tell
        ' success from failure.
        lsReturnVar.Add("Permission denied!")
      End If

      Return Ok(lsReturnVar)
    End Function

#Region "Private Functions"

    ''' <summary>
    ''' Runs the custom or standard paging procedure depending on EnableCustomViews. It returns the
    ''' DataSet whose first table holds the page rows and reports the full match count through
    ''' intTotalRecords.
    ''' </summary>
    Public Function Get_Contacts_By_Page(ByVal strSearchCriteria As String, _
                                         ByVal intSearching As Integer, _
                                         ByVal intUserID As Integer, _
                                         ByVal intOrderByID As Integer, _
                                         ByVal intPageNum As Integer, _
                                         ByVal intPageSize As Integer, _
                                         ByRef intTotalRecords As Integer, _
                                         ByRef strSysMsg As String) As DataSet

      Dim oData As DataSet = Nothing
      Dim oDb As New Sql.SqlDatabase(strConnect)
      Dim oCmd As DbCommand

      oData = New DataSet
      'Custom Columns
      If oGlobalSettings.EnableCustomViews = True Then
        oCmd = oDb.GetStoredProcCommand("sp_Get_Custom_Contacts_By_Page")
      Else
        oCmd = oDb.GetStoredProcCommand("sp_Get_Contacts_By_Page")
      End If
      ' An empty clause is sent as NULL rather than an empty string.
      If strSearchCriteria = "" Then
        oDb.AddInParameter(oCmd, "ReqCriteria", SqlDbType.NVarChar, System.DBNull.Value)
      Else
        oDb.AddInParameter(oCmd, "ReqCriteria", SqlDbType.NVarChar, strSearchCriteria)
      End If
      oDb.AddInParameter(oCmd, "Search", SqlDbType.Bit, If(intSearching = 1, True, False))
      oDb.AddInParameter(oCmd, "UserID", SqlDbType.Int, intUserID)
      ' Example: OrderByID -3 gives SortBy 3 and SortOrder 1; 3 gives SortOrder 0. Zero is not
      ' positive, so it also gets SortOrder 1.
      oDb.AddInParameter(oCmd, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))
      If intOrderByID > 0 Then
        oDb.AddInParameter(oCmd, "SortOrder", SqlDbType.Int, 0)
      Else
        oDb.AddInParameter(oCmd, "SortOrder", SqlDbType.Int, 1)
      End If
      ' Page 0, which is also what a missing PageNum converts to, is sent as page 1.
      oDb.AddInParameter(oCmd, "CurrentPage", SqlDbType.Int, If(intPageNum = 0, 1, intPageNum))
      oDb.AddInParameter(oCmd, "PageSize", SqlDbType.Int, intPageSize)

      ' Declared as a 4-byte int output so the procedure can report the total across all pages.
      oDb.AddOutParameter(oCmd, "TotalRecords", SqlDbType.Int, 4)

      oData = oDb.ExecuteDataSet(oCmd)

      ' Read only after ExecuteDataSet has consumed the results, which is when the output value is
      ' available. A NULL output would make CInt throw.
      intTotalRecords = CInt(oDb.GetParameterValue(oCmd, "TotalRecords"))

      oCmd.Dispose()
      oCmd = Nothing

      oDb = Nothing

      Return oData

    End Function

    ''' <summary>
    ''' Builds a WHERE clause from up to three parts: a date range, primary and secondary
    ''' categories, and either keywords or the AddressNumber = 1 rule. The first part gets " WHERE"
    ''' and later parts " AND". It returns an empty string when strUsing is not numeric, which sends
    ''' the caller to its default filter.
    ''' </summary>
    Public Function Get_SearchCriteria(ByVal strKeywords As String, _
                                       ByVal strUsing As String, _
                                       ByVal strSearchWithin As String, _
                                       ByVal strDateField As String, _
                                       ByVal strStartDate As String, _
                                       ByVal strEndDate As String, _
                                       ByVal strPrimaryCategory As String, _
                                       ByVal strSecondaryCategory As String) As String

      Dim strCriteria As String = ""

      If IsNumeric(strUsing) Then

        ' A DateField above 0 is a SearchWithinID in tbl_VCRMSearchableFields. The matching date
        ' row (ParentTypeID 2, FieldTypeID 2) supplies the column name compared below.
        If IsNumeric(strDateField) Then
          If CInt(strDateField) > 0 Then

            Dim strSQL As Object = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 2 AND FieldTypeID = 2 " & _
                                      " AND SearchWithinID = " & CInt(strDateField).ToString & " Order By SearchWithinID"
            Dim oDb As New Sql.SqlDatabase(strConnect)
            Dim oReader As SqlDataReader = oDb.ExecuteReader(CommandType.Text, strSQL)
            If oReader.Read Then
              ' Both dates give DateDiff(d, start, field) >= 0 AND DateDiff(d, end, field) <= 0,
              ' so the field's day must fall between them inclusive. Only a start gives "on or
              ' after", only an end gives "on or before". With neither date, no date clause is
              ' added even if the field row was found.
              If strStartDate <> "" And strEndDate <> "" Then

                ' CorrectFormat relies on the culture and timezones the caller set before calling.
                ' Quotes are doubled again after conversion.
                strStartDate = Replace(oTimezoneFormatTools.CorrectFormat(strStartDate, True), "'", "''")
                strEndDate = Replace(oTimezoneFormatTools.CorrectFormat(strEndDate, True), "'", "''")

                strCriteria = " WHERE (DateDiff(d, '" & strStartDate & "', " & oReader.Item("FieldName") & ") >=0 " _
                           & "AND DateDiff(d, '" & strEndDate & "', " & oReader.Item("FieldName") & ") <=0 ) "
              ElseIf strStartDate <> "" Then

                strStartDate = Replace(oTimezoneFormatTools.CorrectFormat(strStartDate, True), "'", "''")

                strCriteria = " WHERE (DateDiff(d, '" & strStartDate & "', " & oReader.Item("FieldName") & ") >=0) "
              ElseIf strEndDate <> "" Then

                strEndDate = Replace(oTimezoneFormatTools.CorrectFormat(strEndDate, True), "'", "''")
                strCriteria = " WHERE (DateDiff(d, '" & strEndDate & "', " & oReader.Item("FieldName") & ") <=0 ) "
              End If
            End If
            oReader.Close()
            oReader = Nothing

          End If
        End If
        ' Categories are added only when numeric. Example: primary 4 with no date clause and no
        ' keywords gives " WHERE (tbl_VCRMContactCategory.PrimaryCategoryID = 4) AND AddressNumber
        ' = 1".
        If IsNumeric(strPrimaryCategory) Then

          If strCriteria <> "" Then
            strCriteria = strCriteria & " AND (tbl_VCRMContactCategory.PrimaryCategoryID = " & CInt(strPrimaryCategory) & ")"
          Else
            strCriteria = " WHERE (tbl_VCRMContactCategory.PrimaryCategoryID = " & CInt(strPrimaryCategory) & ")"
          End If


        End If

        If IsNumeric(strSecondaryCategory) Then

          If strCriteria <> "" Then
            strCriteria = strCriteria & " AND (tbl_VCRMContactCategory.SecondaryCategoryID = " & CInt(strSecondaryCategory) & ")"
          Else
            strCriteria = " WHERE (tbl_VCRMContactCategory.SecondaryCategoryID = " & CInt(strSecondaryCategory) & ")"
          End If


        End If

        ' With keywords, the parenthesised GetKeywords clause is added and rows for every address
        ' number can match. Without keywords, only rows where AddressNumber is 1 remain.
        If strKeywords <> "" Then
          If strCriteria <> "" Then
            strCriteria = strCriteria & " AND " & GetKeywords(strKeywords, strUsing, strSearchWithin)
          Else
            strCriteria = " WHERE " & GetKeywords(strKeywords, strUsing, strSearchWithin)
          End If
        Else
          If strCriteria <> "" Then
            strCriteria = strCriteria & " AND AddressNumber = 1"
          Else
            strCriteria = " WHERE AddressNumber = 1"
          End If
        End If

      End If

      Return strCriteria

    End Function

    ''' <summary>
    ''' Builds a LIKE condition over the searchable text fields of tbl_VCRMSearchableFields, wrapped
    ''' in parentheses. The function name serves as the accumulator: it starts as Nothing, and
    ''' concatenating with it yields text.
    ''' </summary>
    Public Function GetKeywords(ByVal Keywords As String, _
                              ByVal strUsing As String, _
                              ByVal strSearchWithin As String) As String

      Dim oDb As New Sql.SqlDatabase(strConnect)
      Dim strSQL As Object
      Dim strWhere As String
      Dim intFields As Integer
      Dim intTitleCount As Integer
      Dim oData As DataSet
      Dim u As Integer
      Dim y As Integer
      Dim strSearchText As String
      Dim strFieldName As String
      Dim arSplit() As String
      Dim intSearchWithinID As Integer
      Dim intLastSearchOrder As Integer = 1
      Dim intSearchOrder As Integer = 1

      intTitleCount = 0
      ' Quotes are doubled first, then the text is split on single spaces. Consecutive spaces
      ' therefore produce empty words. intTitleCount holds the last word index, not the number of
      ' words.
      strSearchText = Replace(Keywords, "'", "''")
      arSplit = Split(strSearchText, " ")

      strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 2 AND FieldTypeID = 1 ORDER BY SearchWithinID"
      oData = oDb.ExecuteDataSet(CommandType.Text, strSQL)
      intFields = oData.Tables(0).Rows.Count
      intTitleCount = UBound(arSplit)

      ' With no searchable field rows, nothing is appended and the result is "() ".
      If intFields > 0 Then

        ' strUsing 0 means a word search with % wildcards; any other number means a phrase search
        ' on the whole text. The caller has already checked that strUsing is numeric.
        If CInt(strUsing) = 0 Then

          'Search "all of"
          If CInt(strSearchWithin) = 0 Then

            'Search "All fields"
            For u = 0 To intFields - 1
              strFieldName = oData.Tables(0).Rows.Item(u).Item("FieldName")
              For y = 0 To intTitleCount
                GetKeywords = GetKeywords & strFieldName & " Like '%" & arSplit(y) & "%' "
                If y <> intTitleCount And intTitleCount <> 0 Then
                  GetKeywords = GetKeywords & " Or "
                End If
              Next
              If u < (intFields - 1) Then
                GetKeywords = GetKeywords & " Or "
              End If
            Next
          Else
            'Search specific fields
            strWhere = ""
            ' Only the text before the first "/" supplies the words at the start.
            Dim arSplit2() As String = Split(strSearchText, "/")
            arSplit = Split(arSplit2(0), " ")
            intTitleCount = UBound(arSplit)

            For u = 0 To intFields - 1

              intSearchWithinID = oData.Tables(0).Rows.Item(u).Item("SearchWithinID")
              strFieldName = oData.Tables(0).Rows.Item(u).Item("FieldName")
              intSearchOrder = oData.Tables(0).Rows.Item(u).Item("SearchOrder")

              If CInt(oData.Tables(0).Rows.Item(u).Item("FieldTypeID")) = 3 Then

                If CInt(strSearchWithin) = intSearchWithinID Then
                  If Not intSearchOrder = intLastSearchOrder Then
                    strWhere = strWhere & ") AND"
                    If arSplit2.Length > 1 Then
                      arSplit = Split(arSplit2(1), " ")
                      intTitleCount = UBound(arSplit)
                    End If
                  End If

                  For y = 0 To intTitleCount
                    If arSplit(y) <> "" Then
                      If strWhere = "" Then
                        strWhere = strFieldName & " Like '%" & arSplit(y) & "%' "
                      Else
                        If String.Compare(Right(strWhere, 3), "AND") = 0 Then
                          strWhere = strWhere & " (" & strFieldName & " Like '%" & arSplit(y) & "%' "
                        Else
                          strWhere = strWhere & " Or " & strFieldName & " Like '%" & arSplit(y) & "%' "
                        End If
                      End If
                    End If
                  Next
                  intLastSearchOrder = intSearchOrder
                End If

              Else

                ' Only field rows whose SearchWithinID equals the requested ID are used. Empty
                ' words are skipped, and the remaining conditions are joined with Or.
                If CInt(strSearchWithin) = intSearchWithinID Then
                  'Uses same "Or" join as with All Fields
                  For y = 0 To intTitleCount
                    If arSplit(y) <> "" Then
                      If strWhere = "" Then
                        strWhere = strFieldName & " Like '%" & arSplit(y) & "%' "
                      Else
                        strWhere = strWhere & " Or " & strFieldName & " Like '%" & arSplit(y) & "%' "
                      End If
                    End If
                  Next
                End If

              End If

            Next

            GetKeywords = GetKeywords & strWhere

          End If

        Else

          ' The phrase is compared with LIKE and no wildcards, so each field must match the whole
          ' text, e.g. FieldName LIKE 'ab cd'.
          If CInt(strSearchWithin) = 0 Then

            'Search "Phrase"
            For u = 0 To intFields - 1
              strFieldName = oData.Tables(0).Rows.Item(u).Item("FieldName")
              GetKeywords = GetKeywords & strFieldName & " LIKE '" & strSearchText & "' "
              If u < (intFields - 1) Then
                GetKeywords = GetKeywords & " Or "
              End If
            Next
          Else
            'Search specific fields
            strWhere = ""
            ' Same phrase comparison, limited to field rows whose SearchWithinID matches the
            ' requested one and joined with Or.
            For u = 0 To intFields - 1
              intSearchWithinID = oData.Tables(0).Rows.Item(u).Item("SearchWithinID")
              strFieldName = oData.Tables(0).Rows.Item(u).Item("FieldName")
              If CInt(strSearchWithin) = intSearchWithinID Then
                If strWhere = "" Then
                  strWhere = strFieldName & " LIKE '" & strSearchText & "' "
                Else
                  strWhere = strWhere & " Or "
                  strWhere = strWhere & strFieldName & " LIKE '" & strSearchText & "' "
                End If
              End If
            Next
            GetKeywords = GetKeywords & strWhere
          End If
        End If
      End If

      oData = Nothing

      ' The parentheses keep the Or chain together when Get_SearchCriteria joins this clause to
      ' other terms with AND.
      GetKeywords = "(" & GetKeywords & ") "
      Return "" & GetKeywords

    End Function
#End Region
  End Class
End Namespace
