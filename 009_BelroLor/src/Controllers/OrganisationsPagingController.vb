' Serves the organisations grid as a Web API controller with three actions. GetGridColumns returns
' the visible column headings. GetRecordsByPage returns one page of organisation rows laid out in
' the same column order. MarkRecordAs sets or clears the archive flag on one or more
' organisations. The actions check the SecurityToken through SecurityCheck and keep the user's ID,
' timezone and culture in instance fields for later steps. The column layout comes from the user's
' Customisation XML in tbl_Users when custom views are on, otherwise from an XML file in the site
' root. Row filtering is a WHERE fragment built by Get_SearchCriteria and GetKeywords, then run
' through a paging stored procedure by Get_Organisations_By_Page.
Imports System.Data
Imports System.Data.Common
Imports System.Web.Http
Imports System.Collections.Generic
Imports System.Net.Http
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library
Imports System.Xml
Imports System.Web
Imports System.Web.Hosting
Imports System.Data.SqlClient

Namespace Controllers
    ''' <summary>
    ''' The actions fill the user fields below on the current instance, and the helper functions
    ''' read them. Get_SearchCriteria and the date branch of GetRecordsByPage therefore depend on an
    ''' action having set them up first.
    ''' </summary>
    Public Class OrganisationsPagingController
        Inherits ApiController

        ''' <summary>
        ''' Supplies the connection string, page size, system labels and the EnableCustomViews and
        ''' UserAccessAudit switches used throughout.
        ''' </summary>
        Private oGlobalSettings As New GlobalSettings
        ''' <summary>
        ''' Field initialisers run in declaration order, so oGlobalSettings already exists when
        ''' CRMDSN is read here. Moving this line above the previous one would dereference Nothing.
        ''' </summary>
        Private strConnect As String = oGlobalSettings.CRMDSN
        Private oTimezoneFormatTools As New TimezoneFormatTools

        ''' <summary>
        ''' Stays -1 until a token is verified. After that it is passed to the paging procedure,
        ''' compared with RecordLockedBy, written into LastUpdatedBy and sent to the audit call.
        ''' </summary>
        Private intUserID As Integer = -1
        ''' <summary>
        ''' Filled from the verified user's details and copied into oTimezoneFormatTools before any
        ''' date text is parsed or formatted.
        ''' </summary>
        Private strUserTimezone As String = String.Empty
        Private strUserCulture As String = String.Empty

        ''' <summary>
        ''' Builds one "heading,sortid" string per visible Column node, in document order. For
        ''' example, a node with prefix "", usesystemlabel False, text "City" and sortid 6 yields
        ''' "City,6". With usesystemlabel True it yields the label stored under SysLabel104 followed
        ''' by ",6".
        ''' </summary>
        <HttpGet, ActionName("GetGridColumns")>
        Public Function GetGridColumns(SecurityToken As String) As IHttpActionResult
            'Return columns for the grid.
            Dim arrColumns As New List(Of String)()

            Dim strSQL As String = String.Empty
            Dim strUserCustomisation As String = String.Empty

            Dim xmlDocColumn As New XmlDocument()
            Dim xmlNodeIterate As XmlNodeList = Nothing
            Dim xmlColumnNode As XmlNode
            Dim strFieldValue As String
            Dim blnFieldIsLabelField As Boolean
            Dim strFieldPrefix As String

            Dim intFieldOrder As Integer

            ' When custom views are off, the token is never checked and every caller gets the
            ' default layout.
            If oGlobalSettings.EnableCustomViews = True Then
                ' Try to get the user's customisation settings
                If SecurityToken <> "" Then
                    ' Verify the user's security token
                    Dim oSecurityCheck As New SecurityCheck
                    oSecurityCheck.ConnectionString = strConnect

                    ' Only a verified token leads to the Customisation lookup. An empty or
                    ' rejected token falls through to custom_organisations.xml.
                    If oSecurityCheck.CheckSecurityToken(SecurityToken) = True Then
                        intUserID = oSecurityCheck.UserID

                        ' Get this user's Custom Columns, if any.
                        strSQL = "SELECT Customisation FROM tbl_Users WHERE UserID = " & intUserID.ToString()

                        ' The reader comes from a one-off SqlDatabase, and only its first row is
                        ' read. It is closed just below whether or not a row came back.
                        Dim oDR As SqlDataReader = DirectCast((New SqlDatabase(strConnect)).ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

                        ' A missing user row or a NULL Customisation leaves strUserCustomisation
                        ' empty, which sends the method to the file fallback.
                        If oDR.Read() AndAlso Not IsDBNull(oDR("Customisation")) Then
                            strUserCustomisation = oDR("Customisation")
                        End If

                        oDR.Close()
                        oDR = Nothing
                    End If

                    oSecurityCheck = Nothing
                End If

                ' Get the custom view columns based on the user's access level
                If strUserCustomisation <> "" Then
                    ' The stored text must be well-formed XML. LoadXml throws otherwise, and
                    ' nothing in this action catches it.
                    xmlDocColumn.LoadXml(strUserCustomisation)

                    ' Get organisations columns
                    If xmlDocColumn.GetElementsByTagName("MyOrganisationColumns").Count > 0 Then
                        ' Expects the column nodes three levels down, under the first child of the
                        ' first child of the first MyOrganisationColumns element. If an
                        ' intermediate level is absent, Item(0) returns Nothing and the chained
                        ' access throws.
                        xmlNodeIterate = xmlDocColumn.GetElementsByTagName("MyOrganisationColumns").Item(0).ChildNodes(0).ChildNodes(0).ChildNodes
                    End If
                End If

                ' Reached in four cases: no token, a rejected token, no stored customisation, or
                ' XML without MyOrganisationColumns.
                If IsNothing(xmlNodeIterate) Then
                    'There are no custom preferences, fallback to custom settings passed by the db setting.
                    xmlDocColumn.Load(HostingEnvironment.MapPath("~/custom_organisations.xml"))
                    ' GetElementsByTagName matches Column elements at any depth, so the file's
                    ' nesting does not matter here.
                    xmlNodeIterate = xmlDocColumn.GetElementsByTagName("Column")

                End If
            Else
                ' Custom views are not enabled
                xmlDocColumn.Load(HostingEnvironment.MapPath("~/default_organisations.xml"))
                ' Same lookup as the custom file, so both files must use Column elements carrying
                ' the attributes read below.
                xmlNodeIterate = xmlDocColumn.GetElementsByTagName("Column")
            End If

            ' These are reset again at the top of each iteration. The reset stops a hidden node
            ' from inheriting the previous node's values.
            strFieldValue = String.Empty
            blnFieldIsLabelField = False
            strFieldPrefix = String.Empty
            intFieldOrder = -1

            ' Output order follows the node order, not sortid. The client receives headings in the
            ' same order GetRecordsByPage emits cells.
            For Each xmlColumnNode In xmlNodeIterate
                strFieldPrefix = ""
                strFieldValue = ""
                blnFieldIsLabelField = False
                intFieldOrder = -1

                ' Every node must carry a visible attribute, or Attributes("visible") is Nothing
                ' and this line throws. Visible nodes also need usesystemlabel, prefix and sortid.
                If CBool(xmlColumnNode.Attributes("visible").InnerText) = True Then
                    strFieldValue = xmlColumnNode.InnerText
                    blnFieldIsLabelField = CBool(xmlColumnNode.Attributes("usesystemlabel").InnerText)
                    strFieldPrefix = xmlColumnNode.Attributes("prefix").InnerText
                    ' A non-numeric sortid becomes the string "1", which the outer CInt turns into
                    ' 1. For example, sortid "x" with usesystemlabel True takes the Case 1 branch
                    ' and shows the label under SysLabel100.
                    intFieldOrder = CInt(If(IsNumeric(xmlColumnNode.Attributes("sortid").InnerText), CInt(xmlColumnNode.Attributes("sortid").InnerText), "1"))

                    ' Each listed sortid maps to one system label key. When usesystemlabel is
                    ' True, that label replaces the node's own text, with the prefix kept in
                    ' front.
                    Select Case intFieldOrder
                        Case 1 'Name1
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel100")), strFieldPrefix & strFieldValue)
                        Case 5 'Name2
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel103")), strFieldPrefix & strFieldValue)
                        Case 6 'MainCity
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel104")), strFieldPrefix & strFieldValue)
                        Case 7 'MainProvince
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel105")), strFieldPrefix & strFieldValue)
                        Case 8 'MainCountry
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel106")), strFieldPrefix & strFieldValue)
                        Case 9 'PrimaryContact
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel108")), strFieldPrefix & strFieldValue)
                        Case 10 'Nominees
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel109")), strFieldPrefix & strFieldValue)
                        Case 11 'POCs
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel110")), strFieldPrefix & strFieldValue)
                        Case 12 'PrimaryCategory
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel121")), strFieldPrefix & strFieldValue)
                        Case 13 'PrimaryCategory2
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel122")), strFieldPrefix & strFieldValue)
                        Case 14 'PrimaryCategory3
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel123")), strFieldPrefix & strFieldValue)
                        Case 15 'SecondaryCategory
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel124")), strFieldPrefix & strFieldValue)
                        Case 16 'SecondaryCategory2
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel125")), strFieldPrefix & strFieldValue)
                        Case 17 'SecondaryCategory3
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel126")), strFieldPrefix & strFieldValue)
                        Case 18 'Latitude
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel127")), strFieldPrefix & strFieldValue)
                        Case 19 'Longitude
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel148")), strFieldPrefix & strFieldValue)
                        Case 20 'NextReviewDate
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel128")), strFieldPrefix & strFieldValue)
                        Case 21 'NextReviewType
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel129")), strFieldPrefix & strFieldValue)
                        Case 29 'AlternateEmail
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel114")), strFieldPrefix & strFieldValue)
                        Case 30 'AlternatePhone
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel115")), strFieldPrefix & strFieldValue)
                        Case 31 'AlternateFax
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel116")), strFieldPrefix & strFieldValue)
                        Case 32 'MainStreet
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel117")), strFieldPrefix & strFieldValue)
                        Case 33 'MainFax
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel119")), strFieldPrefix & strFieldValue)
                        Case 34 'MainPhone
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel118")), strFieldPrefix & strFieldValue)
                        Case 35 'MainPostcode
                            strFieldValue = If(blnFieldIsLabelField = True, strFieldPrefix & CStr(oGlobalSettings.SysLabels("SysLabel120")), strFieldPrefix & strFieldValue)
                        ' Sortids with no case, such as 2 or 22, always use prefix plus node text,
                        ' and usesystemlabel is ignored.
                        Case Else
                            strFieldValue = strFieldPrefix & strFieldValue
                    End Select

                    ' The sortid is appended after a comma. A heading that itself contains commas
                    ' produces more than one comma in the entry.
                    strFieldValue = strFieldValue & "," & intFieldOrder.ToString()
                    arrColumns.Add(strFieldValue)
                End If
            Next

            If arrColumns Is Nothing Then
                Return NotFound()
            End If

            ' With no visible nodes, an empty list is still returned with a 200 status.
            Return Ok(arrColumns)
        End Function

        ''' <summary>
        ''' Reads its filters from the posted form, not from bound parameters. It always answers
        ''' with Ok, and success, failure and denial are told apart only by the contents of
        ''' versaPagingHeader.SystemMessage.
        ''' </summary>
        <HttpPost, ActionName("GetRecordsByPage")>
        Public Function GetRecordsByPage(SecurityToken As String) As IHttpActionResult
            Dim objIsAdministrator As Object
            Dim objCounter As Object
            Dim req As HttpRequest = HttpContext.Current.Request

            ' Passed to the procedure as CurrentPage. A value of 0 is sent as page 1 by
            ' Get_Organisations_By_Page.
            Dim intPageNum As Integer = CInt(req.Form("PageNum"))
            ' The sign carries the direction and the magnitude carries the sort column. For
            ' example, -6 becomes SortBy 6 with SortOrder 1, and 6 becomes SortBy 6 with SortOrder
            ' 0.
            Dim intOrderByID As Integer = CInt(req.Form("OrderByID"))
            ' Quotes are doubled because this value is later placed inside single-quoted LIKE
            ' literals.
            Dim strAlphaFilter As String = Replace(req.Form("AlphaFilter"), "'", "''", 1, -1, CompareMethod.Text)
            Dim strKeywords As String = req.Form("Keywords")
            Dim strSearchCriteria As String = ""
            Dim strSearchWithin As String = Replace(req.Form("SearchWithin"), "'", "''", 1, -1, CompareMethod.Text)
            Dim strUsing As String = ""
            ' SearchWithin arrives as "using|within". For example, "0|3" gives strUsing "0" and
            ' strSearchWithin "3". Without a pipe, strUsing stays empty and Get_SearchCriteria is
            ' never called.
            Dim arrTemp As String() = Split(strSearchWithin, "|")
            If arrTemp.Length > 1 Then
                strUsing = arrTemp(0)
                strSearchWithin = arrTemp(1)
            End If
            Dim strDateField As String = Replace(req.Form("DateField"), "'", "''", 1, -1, CompareMethod.Text)
            Dim strStartDate As String = req.Form("StartDate")
            Dim strEndDate As String = req.Form("EndDate")
            Dim strPrimaryCategory As String = Replace(req.Form("PrimaryCategory"), "'", "''", 1, -1, CompareMethod.Text)
            Dim strSecondaryCategory As String = Replace(req.Form("SecondaryCategory"), "'", "''", 1, -1, CompareMethod.Text)
            ' Decides below whether archived rows are excluded.
            Dim blnShowArchive As Boolean = CBool(req.Form("ShowArchive"))

            Dim blnSearchScopeTool As Boolean = False
            If strSearchWithin <> "" Then
                ' Search scope tool used
                blnSearchScopeTool = True
            End If

            Dim blnHasPermission As Boolean = False
            Dim oUtils As New utils1
            Dim strUserCustomisation As String = String.Empty
            Dim strSQL As String = String.Empty

            ' This instance is used only for the second Customisation lookup in the layout step.
            Dim oSqlDBData As New SqlDatabase(strConnect)

            ' Verify they are allowed to access this page
            If SecurityToken <> "" Then
                Dim oSecurityCheck As New SecurityCheck
                oSecurityCheck.ConnectionString = strConnect

                ' Only a verified token sets blnHasPermission. The timezone and culture read here
                ' drive both date parsing and date display later.
                If oSecurityCheck.CheckSecurityToken(SecurityToken) = True Then
                    intUserID = oSecurityCheck.UserID
                    strUserTimezone = oSecurityCheck.UserDetails.UserTimezone
                    strUserCulture = oSecurityCheck.UserDetails.UserRegion
                    blnHasPermission = True
                End If

                oSecurityCheck = Nothing
            End If

            ' Initialise the paging class
            Dim oPaging As New versaPagingData

            ' A denied request skips all database work but still returns the oPaging object
            ' created above, with a message in its header.
            If blnHasPermission = True Then
                Try
                    ' Get total records based on the filter and search terms used

                    Dim intTotalRecords As Integer = 0
                    ' Page size comes from global settings. A client cannot change it.
                    Dim intPageSize As Integer = oGlobalSettings.CRMPageSize
                    Dim oDS As New DataSet
                    Dim strSystemMessage As String = String.Empty

                    ' The tool must be configured before Get_SearchCriteria runs, because that
                    ' method calls CorrectFormat. DisplayFormat later uses the same settings for
                    ' date cells.
                    oTimezoneFormatTools.Culture = strUserCulture
                    oTimezoneFormatTools.Region = oGlobalSettings.Region
                    oTimezoneFormatTools.Timezone = strUserTimezone
                    oTimezoneFormatTools.DatabaseTimezone = oGlobalSettings.DatabaseTimezone

                    ' Gather the search criteria
                    If strUsing <> "" Then
                        ' Returns an empty string when strUsing is not numeric, and the alpha-only
                        ' branch below then applies.
                        strSearchCriteria = Get_SearchCriteria(strKeywords, strUsing, strSearchWithin, strDateField, strStartDate, strEndDate, strPrimaryCategory, strSecondaryCategory)
                    End If

                    ' For example, AlphaFilter "ABC" gives " WHERE AddressNumber = 1 AND (Name1
                    ' LIKE 'A%'  OR Name1 LIKE 'B%'  OR Name1 LIKE 'C%' )". "M" gives " AND Name1
                    ' LIKE 'M%'". "All" adds nothing. An empty filter takes the single-letter
                    ' branch and yields LIKE '%', which matches any non-NULL Name1.
                    If strSearchCriteria = "" Then
                        ' Alpha filter
                        strSearchCriteria = " WHERE AddressNumber = 1"
                        If strAlphaFilter <> "All" Then
                            If strAlphaFilter.Length > 1 Then
                                strSearchCriteria = strSearchCriteria & " AND (Name1 LIKE '" & Replace(Mid(strAlphaFilter, 1, 1), "'", "''") & "%' "
                                ' Mid is 1-based, so intCounter + 1 walks characters 2 through
                                ' Length. The first character was handled on the line above.
                                For intCounter As Integer = 1 To strAlphaFilter.Length - 1
                                    strSearchCriteria = strSearchCriteria & " OR Name1 LIKE '" & Replace(Mid(strAlphaFilter, intCounter + 1, 1), "'", "''") & "%' "
                                Next
                                strSearchCriteria += ")"
                            Else
                                strSearchCriteria = strSearchCriteria & " AND Name1 LIKE '" & strAlphaFilter & "%'"
                            End If
                        End If
                    Else
                        ' Alpha filter
                        If strAlphaFilter <> "All" Then
                            If strAlphaFilter.Length > 1 Then
                                strSearchCriteria = strSearchCriteria & " AND (Name1 LIKE '" & Replace(Mid(strAlphaFilter, 1, 1), "'", "''") & "%' "
                                For intCounter As Integer = 1 To strAlphaFilter.Length - 1
                                    strSearchCriteria = strSearchCriteria & " OR Name1 LIKE '" & Replace(Mid(strAlphaFilter, intCounter + 1, 1), "'", "''") & "%' "
                                Next
                                strSearchCriteria += ")"
                            Else
                                strSearchCriteria = strSearchCriteria & " AND Name1 LIKE '" & strAlphaFilter & "%'"
                            End If
                        End If
                    End If

                    ' Unless archived rows are requested, both ToBeDeleted = 0 and NULL count as
                    ' live. This matches the "False" shown for NULL in the row cells.
                    If blnShowArchive = False Then
                        If strSearchCriteria = "" Then
                            strSearchCriteria = " WHERE (tbl_VCRMOrganization.ToBeDeleted = 0 OR tbl_VCRMOrganization.ToBeDeleted IS NULL) "
                        Else
                            strSearchCriteria = strSearchCriteria & " AND (tbl_VCRMOrganization.ToBeDeleted = 0 OR tbl_VCRMOrganization.ToBeDeleted IS NULL) "
                        End If
                    End If

                    ' Get the records for the current page
                    oDS = Get_Organisations_By_Page(strSearchCriteria, intUserID, intOrderByID, intPageNum, intPageSize, intTotalRecords, strSystemMessage)

                    ' intTotalRecords was filled through the ByRef argument from the procedure's
                    ' TotalRecords output.
                    oPaging.versaPagingHeader.TotalRecords = intTotalRecords
                    ' Rounds up. For example, 45 records at a page size of 20 gives 2.25, so 3
                    ' pages. Zero records gives 0 pages.
                    oPaging.versaPagingHeader.TotalPages = CInt(Math.Ceiling(CDbl(intTotalRecords) / CDbl(intPageSize)))
                    oPaging.versaPagingHeader.PageSize = intPageSize
                    oPaging.versaPagingHeader.PageNumber = intPageNum
                    ' Sent as the text "True" or "False".
                    oPaging.versaPagingHeader.CustomView = oGlobalSettings.EnableCustomViews.ToString()
                    oPaging.versaPagingHeader.SystemMessage = strSystemMessage

                    ' When the page is empty, no layout is loaded and versaData stays empty. Only
                    ' the header is returned.
                    If oDS.Tables(0).Rows.Count > 0 Then
                        ' Get the column layout
                        Dim xmlDocColumn As New XmlDocument()
                        Dim xmlNodeIterate As XmlNodeList = Nothing
                        Dim iSqlData As SqlDataReader

                        ' Mirrors the layout choice in GetGridColumns, using the same files and
                        ' the same Customisation path. The cells built below then come out in the
                        ' heading order that action returns.
                        If oGlobalSettings.EnableCustomViews = False Or objIsAdministrator = True Then
                            xmlDocColumn.Load(HostingEnvironment.MapPath("~/default_organisations.xml"))
                            xmlNodeIterate = xmlDocColumn.GetElementsByTagName("Column")
                        Else
                            strSQL = "SELECT Customisation FROM tbl_Users WHERE UserID = " + intUserID.ToString()

                            ' A second read of the same Customisation value. It is subject to the
                            ' same XML shape rules as in GetGridColumns.
                            iSqlData = DirectCast(oSqlDBData.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

                            If iSqlData.Read() AndAlso Not IsDBNull(iSqlData("Customisation")) Then
                                strUserCustomisation = iSqlData("Customisation")
                            End If

                            iSqlData.Close()
                            iSqlData = Nothing

                            If strUserCustomisation <> "" Then
                                xmlDocColumn.LoadXml(strUserCustomisation)

                                ' Get organisations columns
                                If xmlDocColumn.GetElementsByTagName("MyOrganisationColumns").Count > 0 Then
                                    xmlNodeIterate = xmlDocColumn.GetElementsByTagName("MyOrganisationColumns").Item(0).ChildNodes(0).ChildNodes(0).ChildNodes
                                End If

                            End If
                            ' The fallback applies when the user has no stored layout or the XML
                            ' lacks MyOrganisationColumns.
                            If IsNothing(xmlNodeIterate) Then
                                'There are no custom preferences, fallback to custom settings passed by the db setting.
                                xmlDocColumn.Load(HostingEnvironment.MapPath("~/custom_organisations.xml"))
                                xmlNodeIterate = xmlDocColumn.GetElementsByTagName("Column")

                            End If
                        End If

                        ' Get the value for each field and append any prefixes or suffixes
                        For Each oDR As DataRow In oDS.Tables(0).Rows
                            Dim arrNodeValues As String() = Nothing
                            Dim xmlColumnNode As XmlNode = Nothing
                            ' Holds one grid row. DisplayValues and ColumnWidths are appended in
                            ' lockstep, so the value at position i belongs with the width at
                            ' position i.
                            Dim oCustomColumn As New versaPagingData.CustomColumns()
                            Dim strFieldValue As String = String.Empty
                            Dim strFieldWidth As String = String.Empty

                            ' Include the OrganizationID for this row
                            oCustomColumn.DisplayValues.Add(DirectCast(oDR("OrganizationID"), Guid).ToString())
                            ' Six fixed cells lead each row before the layout columns: the ID, the
                            ' archive flag, the lock holder, then three counts. The first two get
                            ' width "0" and the other four get "20".
                            oCustomColumn.ColumnWidths.Add("0")

                            ' Include whether this is archived or not
                            If Not IsDBNull(oDR("ToBeDeleted")) Then
                                ' A NULL flag is shown as "False", which agrees with the archive
                                ' filter treating NULL as live.
                                oCustomColumn.DisplayValues.Add(CBool(oDR("ToBeDeleted")).ToString())
                                oCustomColumn.ColumnWidths.Add("0")
                            Else
                                oCustomColumn.DisplayValues.Add("False")
                                oCustomColumn.ColumnWidths.Add("0")
                            End If

                            ' The holder's name is built as first name, then a space and last
                            ' name. Trim below removes the leading space when only the last name
                            ' is present.
                            Dim strRecordLockedBy As String = String.Empty

                            If IsDBNull(oDR("LOCKFN")) = False Then
                                strRecordLockedBy = oDR("LOCKFN")
                            End If

                            If IsDBNull(oDR("LOCKLN")) = False Then
                                strRecordLockedBy = strRecordLockedBy & " " & CStr(oDR("LOCKLN"))
                            End If

                            ' When the current user holds the lock, the name is replaced with the
                            ' fixed text "Locked By Me".
                            If IsDBNull(oDR("RecordLockedBy")) = False Then
                                If CInt(oDR("RecordLockedBy")) = intUserID Then
                                    strRecordLockedBy = "Locked By Me"
                                End If
                            End If

                            oCustomColumn.DisplayValues.Add(Trim(strRecordLockedBy))
                            oCustomColumn.ColumnWidths.Add("20")

                            ' These counts must come back non-NULL. CInt on DBNull throws, and the
                            ' catch below reports it in SystemMessage.
                            oCustomColumn.DisplayValues.Add(CInt(oDR("UnreadEmail")).ToString())
                            oCustomColumn.ColumnWidths.Add("20")

                            oCustomColumn.DisplayValues.Add(CInt(oDR("NoteCount")).ToString())
                            oCustomColumn.ColumnWidths.Add("20")

                            oCustomColumn.DisplayValues.Add(CInt(oDR("ContactsCount")).ToString())
                            oCustomColumn.ColumnWidths.Add("20")
                            ' The layout is re-walked for every row, and each visible Column node
                            ' appends one width and one value. Nodes without a visible attribute
                            ' throw here just as in GetGridColumns.
                            For Each xmlColumnNode In xmlNodeIterate
                                arrNodeValues = Nothing
                                strFieldValue = ""
                                strFieldWidth = ""

                                If CBool(xmlColumnNode.Attributes("visible").InnerText) = True Then
                                    ' get the fields that form a column
                                    arrNodeValues = Split(xmlColumnNode.Attributes("datafield").InnerText, "+")
                                    strFieldWidth = xmlColumnNode.Attributes("width").InnerText

                                    oCustomColumn.ColumnWidths.Add(strFieldWidth)

                                    ' get the value for this column
                                    ' Add its value, if it has one

                                    strFieldValue = Trim(arrNodeValues(0))
                                    ' The runtime type of the first field's value picks the
                                    ' branch. A DBNull value reports System.DBNull and lands in
                                    ' Case Else, which adds an empty string. So a joined string
                                    ' column whose first field is NULL shows as empty.
                                    Select Case oDR(strFieldValue).GetType().ToString()
                                        Case "System.Guid"
                                            ' Guid Fields
                                            If Not IsDBNull(oDR(strFieldValue)) Then
                                                oCustomColumn.DisplayValues.Add(DirectCast(oDR(strFieldValue), Guid).ToString())
                                            Else
                                                oCustomColumn.DisplayValues.Add(Guid.Empty.ToString())
                                            End If

                                        Case "System.Int32"
                                            ' Int32 Fields, including Date Types
                                            If Not IsDBNull(oDR(strFieldValue)) Then
                                                oCustomColumn.DisplayValues.Add(CInt(oDR(strFieldValue)))
                                            Else
                                                oCustomColumn.DisplayValues.Add(0)
                                            End If

                                        Case "System.Int64"
                                            ' Int64 Fields, including Date Types
                                            If Not IsDBNull(oDR(strFieldValue)) Then
                                                oCustomColumn.DisplayValues.Add(CLng(oDR(strFieldValue)))
                                            Else
                                                oCustomColumn.DisplayValues.Add(0)
                                            End If

                                        Case "System.String"
                                            ' String Fields
                                            strFieldValue = ""

                                            ' Non-empty values are joined with one space. A token
                                            ' that is not a row column makes the indexer throw,
                                            ' and the catch appends the token itself with its
                                            ' quotes stripped. For example, "City+', '+Province"
                                            ' gives "Paris", then "Paris, ", then "Paris,
                                            ' Ontario".
                                            For objCounter = 0 To UBound(arrNodeValues)
                                                If arrNodeValues(objCounter).Trim() <> "" Then
                                                    Try
                                                        If Not IsDBNull(oDR(arrNodeValues(objCounter).Trim())) Then
                                                            ' Placing a space in between two adjacent fields.
                                                            strFieldValue = strFieldValue & If(strFieldValue <> "", " ", "") & CStr(oDR(arrNodeValues(objCounter).Trim()))
                                                        Else
                                                            strFieldValue = strFieldValue & ""
                                                        End If
                                                    Catch
                                                        strFieldValue = strFieldValue & Replace(arrNodeValues(objCounter).Trim(), "'", "", 1, -1, CompareMethod.Text)
                                                    End Try
                                                End If
                                            Next

                                            oCustomColumn.DisplayValues.Add(strFieldValue)

                                        Case "System.DateTime"
                                            ' Datetime datatype
                                            If Not IsDBNull(oDR(strFieldValue)) Then
                                                ' Only the first space in the formatted text becomes
                                                ' a line break, so the cell is split over two lines
                                                ' at that point.
                                                oCustomColumn.DisplayValues.Add(Replace(oTimezoneFormatTools.DisplayFormat(CDate(oDR(strFieldValue)), True), " ", "<br />", 1, 1, CompareMethod.Text))
                                            Else
                                                oCustomColumn.DisplayValues.Add(Replace(oTimezoneFormatTools.DisplayFormat(New Date(1900, 1, 1), True), " ", "<br />", 1, 1, CompareMethod.Text))
                                            End If

                                        Case Else
                                            ' Includes for those other datatypes not covered by this select statement
                                            If Not IsDBNull(oDR(strFieldValue)) Then
                                                ' Covers types such as Boolean or Decimal through
                                                ' CStr, and also the DBNull case described above.
                                                oCustomColumn.DisplayValues.Add(CStr(oDR(strFieldValue)))
                                            Else
                                                oCustomColumn.DisplayValues.Add("")
                                            End If
                                    End Select
                                End If
                            Next

                            ' Rows are added in the order the procedure returned them, so the sort
                            ' chosen by OrderByID is kept.
                            oPaging.versaData.Add(oCustomColumn)
                            oCustomColumn = Nothing
                        Next
                    End If

                    oDS.Dispose()
                    oDS = Nothing
                    oTimezoneFormatTools = Nothing
                Catch e As Exception
                    ' Any failure in the try block is reported as HTML in SystemMessage, and the
                    ' response is still Ok. Rows already added before the failure stay in
                    ' versaData. Debug mode adds the stack trace.
                    If AppConfiguration.Debug Then
                        oPaging.versaPagingHeader.SystemMessage = "<span class=""comp1""><div style=""padding: 4px"">" + "An exception occurred while retreiving the records. " + "<br /><br />" + "Source: " & e.Source & "<br />" + "Error: " & e.Message & "<br />" + "Stack Trace: " & e.StackTrace & "<br />" & "</div></span>"
                    Else
                        oPaging.versaPagingHeader.SystemMessage = "<span class=""comp1""><div style=""padding: 4px"">" + "An exception occurred while retreiving the records. " + "<br /><br />" + "Source: " & e.Source & "<br />" + "Error: " & e.Message & "<br />" & "</div></span>"
                    End If
                End Try

                If oPaging Is Nothing Then
                    Return NotFound()
                End If
            Else
                ' No permission to access this page
                oPaging.versaPagingHeader.SystemMessage = "<span class=""style1""><div style=""padding: 4px;"">" + "Permission Denied!" + "<br /><br />" + "If you believe you should have access to this page, please contact your administrator.</div></span>"
            End If

            ' The same Ok response carries success, error and denial alike, so the client must
            ' inspect SystemMessage.
            Return Ok(oPaging)
        End Function

        ''' <summary>
        ''' Returns a list holding "OK", an error message or a denial. A ContextItem outside the
        ''' four listed codes runs no update but still yields "OK".
        ''' </summary>
        <HttpPost, ActionName("MarkRecordAs")>
        Public Function MarkRecordAs(SecurityToken As String) As IHttpActionResult
            Dim arrMsg As New List(Of String)()

            Dim req As HttpRequest = HttpContext.Current.Request

            ' Holds a single ID for codes 9 and 8, or a comma-separated list for 100 and -100.
            Dim strRecordID As String = Replace(req.Form("RecordID"), "'", "''", 1, -1, CompareMethod.Text)
            Dim intContext As Integer = CInt(req.Form("ContextItem"))

            ' contextItem
            ' 9 - archive
            ' 100 - archive (select from list)
            ' 8 - unarchive
            ' -100 - unarchive (select from list)

            Dim strSQL As String = String.Empty

            Dim oSqlDBData As New SqlDatabase(strConnect)

            Dim blnHasPermission As Boolean = False

            ' Created before the token check because the same instance is reused for the audit
            ' calls further down.
            Dim oSecurityCheck As New SecurityCheck
            oSecurityCheck.ConnectionString = strConnect

            ' Verify the user's security token
            If SecurityToken <> "" Then
                If oSecurityCheck.CheckSecurityToken(SecurityToken) = True Then
                    intUserID = oSecurityCheck.UserID
                    strUserTimezone = oSecurityCheck.UserDetails.UserTimezone
                    strUserCulture = oSecurityCheck.UserDetails.UserRegion
                    blnHasPermission = True
                End If
            End If

            If blnHasPermission = True Then
                ' Update the records
                Try
                    ' Codes 9 and 8 act on one record, and 100 and -100 act on a list. Within each
                    ' pair, the archiving code sets ToBeDeleted to 1 and the other sets it to 0.
                    Select Case intContext
                        Case 9, 8
                            ' Archive/Unarchive selected record
                            Dim intToArchive As Integer = 0

                            If intContext = 9 Then
                                intToArchive = 1
                            Else
                                intToArchive = 0
                            End If

                            ' The record ID goes in as a command parameter. The user ID and flag
                            ' are integers formatted into the text. GETDATE stamps the change with
                            ' the database server's clock.
                            strSQL = "UPDATE tbl_VCRMOrganization SET LastUpdatedBy = " + intUserID.ToString() + _
                                    ", LastUpdated = GETDATE(), ToBeDeleted = " + intToArchive.ToString() + " WHERE OrganizationID = @OrganizationID"

                            Dim cmdUpdate As DbCommand = oSqlDBData.GetSqlStringCommand(strSQL)
                            oSqlDBData.AddInParameter(cmdUpdate, "OrganizationID", SqlDbType.NVarChar, strRecordID)
                            oSqlDBData.ExecuteNonQuery(cmdUpdate)

                            If oGlobalSettings.UserAccessAudit = True Then
                                Dim strAuditTrail As String = String.Empty

                                'Get OrganisationDetails
                                Dim oOrganisationDetail As New OrganizationDetails

                                oOrganisationDetail.ConnectionString = strConnect
                                ' New Guid throws FormatException if RecordID is not a GUID
                                ' string. That happens after the update has already executed, and
                                ' only when auditing is on. The catch reports it.
                                oOrganisationDetail.OrganizationID = New Guid(strRecordID)

                                oOrganisationDetail.Get_OrganizationDetails(1)

                                ' The audit text is a series of vbCr-separated lines: the label
                                ' under SysLabel101 with "Archived" or "Unarchived", then the ID,
                                ' both names and the primary contact.
                                strAuditTrail = "velveRex " & oGlobalSettings.SysLabels("SysLabel101") & If(intToArchive = 1, " Archived", " Unarchived") & vbCr & "OrganizationID: " & oOrganisationDetail.OrganizationID.ToString() & vbCr & "Name 1: " & oOrganisationDetail.Name1 & vbCr & "Name 2: " & oOrganisationDetail.Name2 & vbCr & "Primary Contact: " & oOrganisationDetail.PrimaryContact & vbCr

                                oSecurityCheck.SetUserAccessAudit(intUserID, -1, 10, 0, 0, strAuditTrail)
                            End If

                        Case 100, -100
                            ' Archive/Unarchive selected record(s)
                            Dim intToArchive As Integer = 0

                            If intContext = 100 Then
                                intToArchive = 1
                            Else
                                intToArchive = 0
                            End If

                            ' Massage the values from the checkboxes
                            Dim intSelectedRecords As Integer = 0
                            ' For example, "id1,id2," splits into "id1", "id2" and "", and the
                            ' empty last entry is skipped. Each ID is updated and audited in its
                            ' own call with no enclosing transaction. A failure part way leaves
                            ' earlier records changed and the rest untouched.
                            Dim strSelectedRecords As String() = Split(strRecordID, ",")

                            For intSelectedRecords = 0 To UBound(strSelectedRecords)
                                If strSelectedRecords(intSelectedRecords) <> "" Then
                                    Dim strCurrentRecordID As String = strSelectedRecords(intSelectedRecords)

                                    strSQL = "UPDATE tbl_VCRMOrganization SET LastUpdatedBy = " + intUserID.ToString() + _
                                       ", LastUpdated = GETDATE(), ToBeDeleted = " + intToArchive.ToString() + " WHERE OrganizationID = @OrganizationID"

                                    Dim cmdUpdate As DbCommand = oSqlDBData.GetSqlStringCommand(strSQL)
                                    oSqlDBData.AddInParameter(cmdUpdate, "OrganizationID", SqlDbType.NVarChar, strCurrentRecordID)
                                    oSqlDBData.ExecuteNonQuery(cmdUpdate)

                                    If oGlobalSettings.UserAccessAudit = True Then
                                        Dim strAuditTrail As String = String.Empty

                                        'Get OrganisationDetails
                                        Dim oOrganisationDetail As New OrganizationDetails

                                        oOrganisationDetail.ConnectionString = strConnect
                                        ' Each audit entry reloads the details of the record just
                                        ' updated, so the text reflects the post-update row.
                                        oOrganisationDetail.OrganizationID = New Guid(strCurrentRecordID)

                                        oOrganisationDetail.Get_OrganizationDetails(1)

                                        strAuditTrail = "velveRex " & oGlobalSettings.SysLabels("SysLabel101") & If(intToArchive = 1, " Archived", " Unarchived") & vbCr & "OrganizationID: " & oOrganisationDetail.OrganizationID.ToString() & vbCr & "Name 1: " & oOrganisationDetail.Name1 & vbCr & "Name 2: " & oOrganisationDetail.Name2 & vbCr & "Primary Contact: " & oOrganisationDetail.PrimaryContact & vbCr

                                        oSecurityCheck.SetUserAccessAudit(intUserID, -1, 10, 0, 0, strAuditTrail)
                                    End If
                                End If
                            Next
                    End Select

                    ' Added only when no exception was raised. An unrecognised context code also
                    ' reaches this line.
                    arrMsg.Add("OK")
                Catch e As Exception
                    ' Errors come back as an HTML fragment inside the list, still with a 200
                    ' status. Debug mode includes the stack trace.
                    If AppConfiguration.Debug Then
                        arrMsg.Add("<span class=""comp1""><div style=""padding: 4px;"">" + "An exception occurred while updating the records. " + "<br /><br />" + "Source: " & e.Source & "<br />" + "Error: " & e.Message & "<br />" + "Stack Trace: " & e.StackTrace & "<br />" & "</div></span>")
                    Else
                        arrMsg.Add("<span class=""comp1""><div style=""padding: 4px;"">" + "An exception occurred while updating the records. " + "<br /><br />" + "Source: " & e.Source & "<br />" + "Error: " & e.Message & "<br />" & "</div></span>")
                    End If
                End Try
            Else
                ' ACCESS DENIED!
                arrMsg.Add("Permission denied!")
            End If

            Return Ok(arrMsg)
        End Function


        ''' <summary>
        ''' Runs one of two paging procedures depending on EnableCustomViews. It returns the page as
        ''' the first table of the DataSet, and the total row count comes back through
        ''' intTotalRecords.
        ''' </summary>
        Function Get_Organisations_By_Page(strSearchCriteria As String, intUserID As Integer, intOrderByID As Integer, intPageNum As Integer, intPageSize As Integer, ByRef intTotalRecords As Integer, ByRef strSysMsg As String) As DataSet
            Dim cmd As DbCommand = Nothing
            Dim db As SqlDatabase

            db = New SqlDatabase(strConnect)

            Dim oDS As New DataSet

            If oGlobalSettings.EnableCustomViews = True Then
                cmd = db.GetStoredProcCommand("sp_Get_Custom_ManagedOrganizations_By_Page")
            Else
                cmd = db.GetStoredProcCommand("sp_Get_ManagedOrganizations_By_Page")
            End If

            ' An empty criteria string is sent as NULL rather than as an empty string.
            If strSearchCriteria = "" Then
                db.AddInParameter(cmd, "ReqCriteria", SqlDbType.NVarChar, DBNull.Value)
            Else
                db.AddInParameter(cmd, "ReqCriteria", SqlDbType.NVarChar, strSearchCriteria)
            End If

            db.AddInParameter(cmd, "UserID", SqlDbType.Int, intUserID)
            ' The absolute value picks the sort column, and the sign sets SortOrder below. An
            ' intOrderByID of 0 is not positive, so it is sent as SortBy 0 with SortOrder 1.
            db.AddInParameter(cmd, "SortBy", SqlDbType.Int, Math.Abs(intOrderByID))

            ' Ascending/Descending order
            If intOrderByID > 0 Then
                db.AddInParameter(cmd, "SortOrder", SqlDbType.Int, 0)
            Else
                db.AddInParameter(cmd, "SortOrder", SqlDbType.Int, 1)
            End If

            ' Page 0 is sent as 1. Other values, including negatives, pass through unchanged.
            db.AddInParameter(cmd, "CurrentPage", SqlDbType.Int, If(intPageNum = 0, 1, intPageNum))
            db.AddInParameter(cmd, "PageSize", SqlDbType.Int, intPageSize)
            ' Declared with size 4 to match an Int. Its value is only readable after the command
            ' has executed.
            db.AddOutParameter(cmd, "TotalRecords", SqlDbType.Int, 4)
            oDS = db.ExecuteDataSet(cmd)

            ' Must be read after ExecuteDataSet. Before execution the output parameter holds no
            ' value from the procedure.
            intTotalRecords = CInt(db.GetParameterValue(cmd, "TotalRecords"))

            cmd.Dispose()
            cmd = Nothing

            db = Nothing

            Return oDS
        End Function

        ''' <summary>
        ''' Returns an empty string unless strUsing is numeric. Otherwise it chains any date range,
        ''' category and keyword filters with AND, ending with either the keyword clause or
        ''' "AddressNumber = 1".
        ''' </summary>
        Function Get_SearchCriteria(strKeywords As String, strUsing As String, strSearchWithin As String, strDateField As String, strStartDate As String, strEndDate As String, strPrimaryCategory As String, strSecondaryCategory As String) As String
            Dim v_Sql As Object
            Dim strSearchCriteria As String = ""
            Dim v_iSqlData As System.Data.SqlClient.SqlDataReader

            If IsNumeric(strUsing) Then
                ' A non-numeric or zero DateField skips the date filter entirely.
                If IsNumeric(strDateField) Then
                    ' Filter by date field search criteria

                    If CInt(strDateField) > 0 Then
                        ' Looks up the column name registered for this date search ID. That name
                        ' is then placed directly into the DateDiff expressions.
                        v_Sql = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 1 AND FieldTypeID = 2 " & _
                            " AND SearchWithinID = " & CInt(strDateField).ToString() & " Order By SearchWithinID"

                        v_iSqlData = DirectCast((New SqlDatabase(strConnect)).ExecuteReader(CommandType.Text, v_Sql), SqlDataReader)
                        Try
                            If v_iSqlData.Read() = True Then
                                ' DateDiff in days makes both bounds inclusive by calendar day. A
                                ' value at 23:00 on the end day gives DateDiff 0 and is kept. With
                                ' only one bound given, the range is open on the other side.
                                If strStartDate <> "" And strEndDate <> "" Then
                                    ' CorrectFormat uses the timezone and culture set by
                                    ' GetRecordsByPage, and any quotes in its output are doubled
                                    ' before embedding.
                                    strStartDate = Replace(oTimezoneFormatTools.CorrectFormat(strStartDate, True), "'", "''")
                                    strEndDate = Replace(oTimezoneFormatTools.CorrectFormat(strEndDate, True), "'", "''")

                                    strSearchCriteria = " WHERE (DateDiff(d, '" & strStartDate & "', " & CStr(v_iSqlData("FieldName")) & ") >=0 AND DateDiff(d, '" & strEndDate & "', " & CStr(v_iSqlData("FieldName")) & ") <=0 ) "
                                ElseIf strStartDate <> "" Then
                                    strStartDate = Replace(oTimezoneFormatTools.CorrectFormat(strStartDate, True), "'", "''")
                                    strSearchCriteria = " WHERE (DateDiff(d, '" & strStartDate & "', " & CStr(v_iSqlData("FieldName")) & ") >=0) "
                                ElseIf strEndDate <> "" Then
                                    strEndDate = Replace(oTimezoneFormatTools.CorrectFormat(strEndDate, True), "'", "''")
                                    strSearchCriteria = " WHERE (DateDiff(d, '" & strEndDate & "', " & CStr(v_iSqlData("FieldName")) & ") <=0 ) "
                                End If
                            End If

                        Finally
                            ' Finally closes the reader even if formatting a date throws.
                            v_iSqlData.Close()
                        End Try

                        v_iSqlData = Nothing
                    End If
                End If

                ' Non-numeric category values are ignored. IsNumeric also accepts decimals, and
                ' CInt rounds them, so "3.7" filters on category 4.
                If IsNumeric(strPrimaryCategory) Then
                    If strSearchCriteria <> "" Then
                        strSearchCriteria = strSearchCriteria & " AND (tbl_VCRMOrganizationCategory.PrimaryCategoryID = " & CInt(strPrimaryCategory) & ")"
                    Else
                        strSearchCriteria = " WHERE (tbl_VCRMOrganizationCategory.PrimaryCategoryID = " & CInt(strPrimaryCategory) & ")"
                    End If
                End If

                If IsNumeric(strSecondaryCategory) Then
                    If strSearchCriteria <> "" Then
                        strSearchCriteria = strSearchCriteria & " AND (tbl_VCRMOrganizationCategory.SecondaryCategoryID = " & CInt(strSecondaryCategory) & ")"
                    Else
                        strSearchCriteria = " WHERE (tbl_VCRMOrganizationCategory.SecondaryCategoryID = " & CInt(strSecondaryCategory) & ")"
                    End If
                End If

                ' With keywords, the GetKeywords clause is added and no AddressNumber condition is
                ' added by this method. Without keywords, only AddressNumber = 1 rows are matched.
                If strKeywords <> "" Then
                    If strSearchCriteria <> "" Then
                        strSearchCriteria = strSearchCriteria & " AND " & GetKeywords(strKeywords, strUsing, strSearchWithin)
                    Else
                        strSearchCriteria = " WHERE " & GetKeywords(strKeywords, strUsing, strSearchWithin)
                    End If
                Else
                    If strSearchCriteria <> "" Then
                        strSearchCriteria = strSearchCriteria & " AND AddressNumber = 1"
                    Else
                        strSearchCriteria = " WHERE AddressNumber = 1"
                    End If
                End If
            End If

            Return strSearchCriteria
        End Function

        ''' <summary>
        ''' Builds a parenthesised LIKE clause over the fields listed in tbl_VCRMSearchableFields.
        ''' strUsing 0 matches individual words with surrounding wildcards, and any other value uses
        ''' the whole keyword string as the pattern. strSearchWithin 0 searches every listed field,
        ''' and any other value searches only fields with that SearchWithinID.
        ''' </summary>
        Function GetKeywords(Keywords As String, strUsing As String, strSearchWithin As String) As String
            Dim v_strSQLWhereClause As String
            Dim v_strSQL As Object

            Dim v_strCurrentKeyword As String
            Dim v_arrKeyword() As String

            Dim v_strTemp As String
            Dim v_objRS As DataSet

            Dim v_intSearchWithinID As Integer
            Dim v_strFieldName As String
            Dim v_intOrder As Integer = 1
            Dim v_intOrderLast As Integer = 1

            Dim v_ubound As Integer = 0 'defaulted to 0 which is the first word in the keyword string.

            Dim v_intRecordCount As Integer
            Dim i As Integer, j As Integer

            ' Quotes are doubled before splitting on single spaces. Two adjacent spaces therefore
            ' yield an empty word.
            v_strCurrentKeyword = Replace(Keywords, "'", "''")
            v_arrKeyword = Split(v_strCurrentKeyword, " ")

            ' The ordering by SearchWithinID and then SearchOrder matters: the grouped search
            ' below detects a new group only when SearchOrder changes between consecutive rows.
            v_strSQL = "Select * From tbl_VCRMSearchableFields WHERE ParentTypeID = 1 AND (FieldTypeID = 1 OR FieldTypeID = 3) ORDER BY SearchWithinID, SearchOrder"

            v_objRS = (New SqlDatabase(strConnect)).ExecuteDataSet(CommandType.Text, v_strSQL)
            v_intRecordCount = v_objRS.Tables(0).Rows.Count
            v_ubound = UBound(v_arrKeyword)

            If v_intRecordCount > 0 Then
                If CInt(strUsing) = 0 Then
                    If CInt(strSearchWithin) = 0 Then
                        ' For example, fields Name1 and Name2 with keywords "big co" give "Name1
                        ' Like '%big%'  Or Name1 Like '%co%'  Or Name2 Like '%big%'  Or Name2 Like
                        ' '%co%' ". An empty word here becomes Like '%%', which matches any
                        ' non-NULL value.
                        For i = 0 To v_intRecordCount - 1

                            v_strFieldName = v_objRS.Tables(0).Rows(i)("FieldName")

                            For j = 0 To v_ubound
                                ' The clause starts as Nothing, and concatenating Nothing with
                                ' text yields just the text, so the first term needs no special
                                ' case.
                                v_strSQLWhereClause = v_strSQLWhereClause & v_strFieldName & " Like '%" & v_arrKeyword(j) & "%' "

                                ' Adds Or between words of the same field, but not after the last
                                ' word or when there is only one word.
                                If j <> v_ubound And v_ubound <> 0 Then
                                    v_strSQLWhereClause = v_strSQLWhereClause & " Or "
                                End If
                            Next

                            If i < v_intRecordCount - 1 Then
                                v_strSQLWhereClause = v_strSQLWhereClause & " Or "
                            End If
                        Next
                    Else
                        ' ***** DATE SEARCH *****!!!!
                        ' Do a custom sort here so that the keywords are sorted by the search scopes
                        Dim strALPHASQLWhereClause As String = ""
                        ' The keywords may hold two segments split by "/". The first segment's
                        ' words apply to the first SearchOrder group, and the second segment's
                        ' words apply once SearchOrder changes.
                        Dim v_arrStartDateKeyword() As String = Split(v_strCurrentKeyword, "/")

                        v_arrKeyword = Split(v_arrStartDateKeyword(0), " ")
                        v_ubound = UBound(v_arrKeyword)

                        For i = 0 To v_intRecordCount - 1
                            v_intSearchWithinID = v_objRS.Tables(0).Rows(i)("SearchWithinID")
                            v_strFieldName = v_objRS.Tables(0).Rows(i)("FieldName")
                            v_intOrder = v_objRS.Tables(0).Rows(i)("SearchOrder")

                            ' Type-3 fields in the chosen scope are grouped by SearchOrder with
                            ' AND between groups. For example, "acme/london" over Name1 (order 1)
                            ' and MainCity (order 2) gives "(Name1 Like '%acme%' ) AND (MainCity
                            ' Like '%london%' ) " after the final wrap.
                            If CInt(v_objRS.Tables(0).Rows(i)("FieldTypeID")) = 3 Then
                                ' When processing Alpha characters, processes will break the tokenisation of
                                ' strings by "/" into their own filters entry in the array object

                                ' Below processes will filter upon details in special cases
                                If CInt(strSearchWithin) = v_intSearchWithinID Then
                                    ' When the next set of keyword processing items for this "SearchWithin"
                                    ' is detected, change "OR" to "AND"
                                    If v_intOrder <> v_intOrderLast Then
                                        ' Closes the current OR group. The next term sees the
                                        ' trailing "AND" and opens a new parenthesis instead of
                                        ' adding Or.
                                        strALPHASQLWhereClause &= ") AND"
                                        ' Without a "/", the first segment's words are reused for
                                        ' the later group.
                                        If v_arrStartDateKeyword.Length > 1 Then
                                            v_arrKeyword = Split(v_arrStartDateKeyword(1), " ")
                                            v_ubound = UBound(v_arrKeyword)
                                        End If
                                    End If

                                    For j = 0 To v_ubound
                                        If v_arrKeyword(j) <> "" Then
                                            If strALPHASQLWhereClause = "" Then
                                                strALPHASQLWhereClause = v_strFieldName & " Like '%" & v_arrKeyword(j) & "%' "
                                            Else
                                                ' The comparison is case-sensitive and detects the
                                                ' "AND" appended on group change. Both the AND and
                                                ' the opening parenthesis depend on this order of
                                                ' steps.
                                                If String.Compare(Right(strALPHASQLWhereClause, 3), "AND", False) = 0 Then
                                                    strALPHASQLWhereClause = strALPHASQLWhereClause & " (" & v_strFieldName & " Like '%" & v_arrKeyword(j) & "%' "
                                                Else
                                                    strALPHASQLWhereClause = strALPHASQLWhereClause & " Or " & v_strFieldName & " Like '%" & v_arrKeyword(j) & "%' "
                                                End If
                                            End If
                                        End If
                                    Next

                                    ' Remembers the group just processed so that the next row with
                                    ' a different SearchOrder triggers the AND.
                                    v_intOrderLast = v_intOrder
                                End If
                            Else
                                ' Below processes will filter upon all other details
                                If CInt(strSearchWithin) = v_intSearchWithinID Then
                                    ' Other field types in the chosen scope are ORed with
                                    ' whichever word list is current. That list may already be the
                                    ' second segment if a group change happened earlier in the
                                    ' loop.
                                    For j = 0 To v_ubound
                                        If v_arrKeyword(j) <> "" Then
                                            If strALPHASQLWhereClause = "" Then
                                                strALPHASQLWhereClause = v_strFieldName & " Like '%" & v_arrKeyword(j) & "%' "
                                            Else
                                                strALPHASQLWhereClause = strALPHASQLWhereClause & " Or " & v_strFieldName & " Like '%" & v_arrKeyword(j) & "%' "
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next

                        v_strSQLWhereClause = v_strSQLWhereClause & strALPHASQLWhereClause
                    End If
                Else
                    ' Here the whole keyword string, including its spaces, is the LIKE pattern,
                    ' and no wildcards are added. For example, "acme%" gives "Name1 LIKE 'acme%' "
                    ' and matches names starting with acme.
                    If CInt(strSearchWithin) = 0 Then
                        For i = 0 To v_intRecordCount - 1
                            v_strFieldName = v_objRS.Tables(0).Rows(i)("FieldName")
                            v_strSQLWhereClause = v_strSQLWhereClause & v_strFieldName & " LIKE '" & v_strCurrentKeyword & "' "

                            If i < v_intRecordCount - 1 Then
                                v_strSQLWhereClause = v_strSQLWhereClause & " Or "
                            End If
                        Next
                    Else
                        For i = 0 To v_intRecordCount - 1
                            v_intSearchWithinID = v_objRS.Tables(0).Rows(i)("SearchWithinID")
                            v_strFieldName = v_objRS.Tables(0).Rows(i)("FieldName")

                            If CInt(strSearchWithin) = v_intSearchWithinID Then
                                ' v_strTemp starts as Nothing, and VB treats Nothing as equal to
                                ' "" in string comparison. The first matching field therefore
                                ' takes this branch.
                                If v_strTemp = "" Then
                                    v_strTemp = v_strFieldName & " LIKE '" & v_strCurrentKeyword & "' "
                                Else
                                    v_strTemp = v_strTemp & " Or "
                                    v_strTemp = v_strTemp & v_strFieldName & " LIKE '" & v_strCurrentKeyword & "' "
                                End If
                            End If
                        Next

                        v_strSQLWhereClause = v_strSQLWhereClause & v_strTemp
                    End If
                End If
            End If

            v_objRS = Nothing

            ' Wrapping keeps the internal ORs grouped when Get_SearchCriteria joins this clause to
            ' other conditions with AND.
            v_strSQLWhereClause = "(" & v_strSQLWhereClause & ") "
            GetKeywords = v_strSQLWhereClause

            Return v_strSQLWhereClause
        End Function

    End Class
End Namespace
