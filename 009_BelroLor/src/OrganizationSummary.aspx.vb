' Builds a read-only summary page for one organization. Page_Load first runs a security check,
' then loads the organization, its primary contact and the primary addresses of both through
' library detail objects. It then fills up to four optional HTML sections: notes, further
' addresses, linked contacts and contracts. The organization ID and the section flags come from
' the query string on the first request and from the posted hidden field and checkboxes on
' postbacks. Each Get* builder runs its own parameterized query and writes the finished markup
' into a label. The builders depend on fields that Page_Load sets up and later clears, so they
' must run inside Page_Load.
Imports AlreRen.belroLor.Library
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.Common

Partial Class OrganizationSummary
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' This field must stay declared above strConnect. VB runs field initializers in declaration
    ''' order, and strConnect reads CRMDSN from this object as it is initialized.
    ''' </summary>
    Private oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Page_Load replaces this with oGlobalSettings.SysLabels, and the builders look up field
    ''' captions in it by key. A Hashtable returns Nothing for a missing key, and Nothing
    ''' concatenates as empty text, so an absent caption prints as a bare ": ".
    ''' </summary>
    Public hshSystemLabels As New Hashtable
    ''' <summary>
    ''' This one connection string is used by the security objects, the library detail objects and
    ''' every query in the four builders.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' This is a shared scratch field. Each builder overwrites it completely before building its
    ''' command, so after Page_Load it holds only the last query that ran.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' These public detail objects are filled in Page_Load before Page.DataBind runs. The
    ''' code-behind reads only PrimaryContactID back from them.
    ''' </summary>
    Public oOrganizationDetails As New AlreRen.belroLor.Library.OrganizationDetails
    Public oContactDetails As New AlreRen.belroLor.Library.ContactDetails
    Public oOrganizationAddress As New AlreRen.belroLor.Library.AddressDetails
    Public oContactAddress As New AlreRen.belroLor.Library.AddressDetails
    ''' <summary>
    ''' All four builders use this formatter to turn date columns into display text.
    ''' </summary>
    Public oDateFormat As New AlreRen.belroLor.Library.CRMDateFormatTools
    ''' <summary>
    ''' Page_Load gives this profile its UserID, and GetAddresses reads CanViewPrivate from it.
    ''' Page_Load sets it to Nothing at its end, so any code that reads it must run before that
    ''' line.
    ''' </summary>
    Private objSecurityProfile As New AlreRen.belroLor.Library.CRMSecurityProfile
    Private objSecurityCheck As New SecurityCheck

#Region " Web Form Designer Generated Code "

    'Required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'Placeholder declaration required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object
    
    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        
    End Sub

#End Region

    ''' <summary>
    ''' Runs the access check, restores the ID and flags, loads the core records, then builds the
    ''' sections whose checkboxes are ticked. It finishes by releasing the security objects and
    ''' data-binding the page, in that order.
    ''' </summary>
    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' The check object is given the connection string before RunCheck is called.
        objSecurityCheck.ConnectionString = strConnect
        If Not objSecurityCheck.RunCheck() Then
            objSecurityCheck = Nothing
            ' Response.Redirect with only a URL ends the current request. A denied user therefore
            ' never reaches the session read below.
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            objSecurityProfile.ConnectionString = strConnect
            ' This assumes the session holds a UserDetails under HD_USER. If the key is absent,
            ' CType yields Nothing and reading UserID throws a NullReferenceException.
            objSecurityProfile.UserID = CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID
        End If

        ' The labels are reloaded on every request, postbacks included, because the field
        ' initializer leaves only an empty table.
        hshSystemLabels = oGlobalSettings.SysLabels

        ' Query-string values are read only on the first request. On postbacks the hidden field
        ' and checkboxes keep their posted values, so toggling a checkbox and posting back changes
        ' which sections are built.
        If Not Page.IsPostBack Then
            ' When the parameter is missing the hidden field stays empty. The empty check further
            ' down then skips all data loading, and only the binding and cleanup run.
            hdnOrganizationID.Value = Request.QueryString("OrganizationID")
            ' Each flag turns its checkbox on only for the exact value "1". Any other value, or no
            ' value, leaves the checkbox as the markup sets it; for example, notes=true does
            ' nothing.
            If Request.QueryString("notes") = "1" Then
                chkNotes.Checked = True
            End If
            If Request.QueryString("orgcon") = "1" Then
                chkContacts.Checked = True
            End If
            If Request.QueryString("addy") = "1" Then
                chkAddresses.Checked = True
            End If
            If Request.QueryString("con") = "1" Then
                chkContracts.Checked = True
            End If
            If Request.QueryString("priv") = "1" Then
                chkPrivate.Checked = True
            End If
            ' Only a numeric print value is copied. With print=abc the hidden field keeps its
            ' existing value.
            If IsNumeric(Request.QueryString("print")) Then
                hdnPrint.Value = Request.QueryString("print")
            End If
        End If
        
        If hdnOrganizationID.Value <> "" Then
            ' New Guid throws a FormatException for text that is not a GUID. The hidden field must
            ' therefore hold GUID text, such as 32 hex digits in hyphenated groups.
            oOrganizationDetails.OrganizationID = New Guid(hdnOrganizationID.Value)
            oOrganizationDetails.ConnectionString = strConnect
            ' The Boolean result gates everything below. When it is False, no contact, address or
            ' section is loaded, and the section tables keep whatever visibility the markup gives
            ' them.
            If oOrganizationDetails.Get_OrganizationDetails(1) Then
                
                ' Guid.Empty marks an organization with no primary contact; in that case
                ' oContactDetails and oContactAddress stay unloaded. The results of the two Get
                ' calls inside this block are not checked.
                If Not oOrganizationDetails.PrimaryContactID.Equals(Guid.Empty) Then
                    oContactDetails.ContactID = oOrganizationDetails.PrimaryContactID
                    oContactDetails.ConnectionString = strConnect
                    oContactDetails.Get_ContactDetails()

                    ' The contact address is looked up by the contact's ID with ParentTypeID 2,
                    ' AddressNumber 1 and AddressTypeID 1. The organization address below uses the
                    ' same number and type, but with ParentTypeID 1 and the organization ID.
                    oContactAddress.ParentID = oOrganizationDetails.PrimaryContactID
                    oContactAddress.ConnectionString = strConnect
                    oContactAddress.ParentTypeID = 2
                    oContactAddress.AddressNumber = 1
                    oContactAddress.AddressTypeID = 1
                    oContactAddress.Get_AddressDetails()
                End If
                
                ' This parses the hidden field again instead of reading OrganizationID, and both
                ' give the same GUID. AddressNumber 1 is loaded here, while GetAddresses filters
                ' AddressNumber > 1, so its list leaves out this row.
                oOrganizationAddress.ParentID = New Guid(hdnOrganizationID.Value)
                oOrganizationAddress.ConnectionString = strConnect
                oOrganizationAddress.ParentTypeID = 1
                oOrganizationAddress.AddressNumber = 1
                oOrganizationAddress.AddressTypeID = 1
                oOrganizationAddress.Get_AddressDetails()
                
                ' The same pattern repeats for each section. Table visibility follows the
                ' checkbox, and the builder, with its query, runs only when the table is shown.
                If chkNotes.Checked Then
                    tblNotes.Visible = True
                    GetNotes()
                Else
                    tblNotes.Visible = False
                End If

                If chkAddresses.Checked Then
                    tblAddresses.Visible = True
                    GetAddresses()
                Else
                    tblAddresses.Visible = False
                End If

                If chkContacts.Checked Then
                    tblContacts.Visible = True
                    GetContacts()
                Else
                    tblContacts.Visible = False
                End If

                If chkContracts.Checked Then
                    tblContracts.Visible = True
                    GetContracts()
                Else
                    tblContracts.Visible = False
                End If
                
            End If
        End If

        ' These are cleared only after every builder has run. A builder called after this point
        ' would find objSecurityProfile set to Nothing.
        objSecurityProfile = Nothing
        objSecurityCheck = Nothing
        ' DataBind comes last, so data-binding expressions on the page are evaluated after the
        ' detail objects and section labels are filled.
        Page.DataBind()

    End Sub
    
    ''' <summary>
    ''' Lists the notes attached to the organization, newest update first, as HTML blocks in
    ''' lblNotes. Plain-text bodies are escaped and line-broken, while bodies detected as HTML go
    ''' through ClientUtils.CheckForScript.
    ''' </summary>
    Public Sub GetNotes()
        Dim objDB As Database = New SqlDatabase(strConnect)
        Dim drData As SqlDataReader
        Dim oUtils As New utils1
        Dim strHTML, strBody As String

        ' Creator and updater names come from correlated subqueries on tbl_Users. A note is tied
        ' to the organization by ParentTypeID 1 together with ParentID.
        strSQL = "SELECT Subject, Body, tbl_VCRMNotes.DateEntered, tbl_VCRMNotes.LastUpdated, " _
        & "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE UserID = CreatedBy) As CreatedBy, " _
        & "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE UserID = LastUpdatedBy) As LastUpdatedBy " _
        & "FROM tbl_VCRMNotes WHERE ParentTypeID = 1 AND ParentID = @OrganizationID ORDER BY tbl_VCRMNotes.LastUpdated DESC"

        Dim cmdSQL As DbCommand = objDB.GetSqlStringCommand(strSQL)
        ' The hidden field's GUID text is sent as a string parameter, and SQL Server converts it
        ' when comparing against ParentID.
        objDB.AddInParameter(cmdSQL, "@OrganizationID", DbType.String, hdnOrganizationID.Value)
        ' The reader keeps its connection busy until it is closed after the loop.
        drData = objDB.ExecuteReader(cmdSQL)

        strHTML = ""
        strBody = ""
        Do While drData.Read()
            ' The body is reset for each row. Without this, a note with a NULL body would repeat
            ' the previous note's message.
            strBody = ""
            If Not IsDBNull(drData("Body")) Then
                strBody = drData("Body")
                ' HTMLCheck chooses the path. Text judged to be plain is converted with
                ' ConvertToSpecialChars and given line breaks, while text judged to be HTML is
                ' passed to CheckForScript and otherwise kept as markup.
                If Not oUtils.HTMLCheck(strBody) Then
                    strBody = oUtils.ConvertToSpecialChars(strBody)
                    ' Only carriage returns are replaced. A body of "a", CR, LF, "b" becomes "a<br
                    ' />", LF, "b", and the browser renders the leftover LF as whitespace.
                    strBody = Replace(strBody, Chr(13), "<br />")
                Else
                    strBody = ClientUtils.CheckForScript(strBody)
                End If
            End If
            ' The names and subject are HtmlEncoded at this point. The body is inserted as
            ' prepared above, because it has already been processed on one of the two paths.
            strHTML += "<div style=""width:100%"" class=""style1"">" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Date Entered: </span>" & oDateFormat.DisplayFormat(drData("DateEntered")) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Last Updated: </span>" & oDateFormat.DisplayFormat(drData("LastUpdated")) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Entered By: </span>" & Server.HtmlEncode(CStr(drData("CreatedBy"))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Updated By: </span>" & Server.HtmlEncode(CStr(drData("LastUpdatedBy"))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Subject: </span>" & Server.HtmlEncode(CStr(drData("Subject"))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Message: </span><br />" & strBody & "<br /><hr />"
            strHTML += "</div>"
        Loop
        drData.Close()
        drData = Nothing

        ' The result is empty only when the reader returned no rows, since every row appends a
        ' div.
        If strHTML = "" Then
            strHTML = "No data to display"
        End If

        ' A Label renders its Text without encoding, so the built string reaches the browser as
        ' markup.
        lblNotes.Text = strHTML

    End Sub

    ''' <summary>
    ''' Lists the organization's addresses other than number 1, newest update first, as HTML blocks
    ''' in lblAddresses. Private addresses appear only when chkPrivate is ticked and the user's
    ''' profile allows it.
    ''' </summary>
    Public Sub GetAddresses()
        Dim objDB As Database = New SqlDatabase(strConnect)
        Dim drData As SqlDataReader
        Dim strHTML As String
        Dim blnCanView As Boolean = True

        ' State and country names come through LEFT JOINs, and the CASE expressions turn missing
        ' names into ''. The country is reached through the state's CountryID, so an address whose
        ' StateID matches no state shows an empty country.
        strSQL = "SELECT AddressName, AddressType, Address1, Address2, Address3, City, Zip, " _
        & "(CASE WHEN StateName IS NULL THEN '' ELSE StateName END) As StateName, " _
        & "(CASE WHEN CountryName IS NULL THEN '' ELSE CountryName END) As CountryName, " _
        & "Telephone1, Telephone2, Telephone3, Fax1, Fax2, EmailAddress1, EmailAddress2, " _
        & "WebsiteURL, FTPSiteURL, IsMailingAddress, IsPrivate, DateEntered, LastUpdated, " _
        & "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE UserID = CreatedBy) As CreatedBy, " _
        & "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE UserID = LastUpdatedBy) As LastUpdatedBy " _
        & "FROM tbl_VCRMAddresses " _
        & "LEFT OUTER JOIN tbl_VCRMStateProvince ON tbl_VCRMStateProvince.StateID = tbl_VCRMAddresses.StateID " _
        & "LEFT OUTER JOIN tbl_VCRMCountries ON tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " _
        & "LEFT OUTER JOIN tbl_VCRMAddressTypes ON tbl_VCRMAddressTypes.AddressTypeID = tbl_VCRMAddresses.AddressTypeID " _
        & "WHERE AddressNumber > 1 AND ParentTypeID = 1 AND ParentID = @OrganizationID"
        ' There are three cases. If chkPrivate is unticked, private rows are filtered out and no
        ' notice is shown. If it is ticked and CanViewPrivate is True, no filter is added and
        ' private rows are listed. If it is ticked and CanViewPrivate is False, the filter is
        ' added and blnCanView becomes False, so each row carries an access notice.
        If Not chkPrivate.Checked Then
            strSQL += " AND IsPrivate = 0"
        Else
            If Not objSecurityProfile.CanViewPrivate Then
                blnCanView = False
                strSQL += " AND IsPrivate = 0"
            End If
        End If
        ' ORDER BY is appended after the optional IsPrivate filter so that the WHERE clause stays
        ' complete before it.
        strSQL += " ORDER BY LastUpdated DESC"
        Dim cmdSQL As DbCommand = objDB.GetSqlStringCommand(strSQL)
        objDB.AddInParameter(cmdSQL, "@OrganizationID", DbType.String, hdnOrganizationID.Value)
        drData = objDB.ExecuteReader(cmdSQL)

        strHTML = ""
        Do While drData.Read()
            strHTML += "<div style=""width:100%"" class=""style1"">"
            ' The notice is written inside each row's block. When the filtered query returns no
            ' rows, only "No data to display" appears.
            If chkPrivate.Checked Then
                If Not blnCanView Then
                    strHTML += "<span class=""comp1"">You do not have access to view private details</span><br /><br />"
                End If
            End If

            ' Every field follows the same rule: a NULL value still writes its caption with an
            ' empty value. Each address block therefore has the same set of lines, in the same
            ' order.
            If Not IsDBNull(drData("DateEntered")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Date Entered: </span>" & oDateFormat.DisplayFormat(drData("DateEntered")) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Date Entered: </span><br />"
            End If
            If Not IsDBNull(drData("LastUpdated")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Last Updated: </span>" & oDateFormat.DisplayFormat(drData("LastUpdated")) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Last Updated: </span><br />"
            End If
            If Not IsDBNull(drData("CreatedBy")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Entered By: </span>" & Server.HtmlEncode(CStr(drData("CreatedBy"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Entered By: </span><br />"
            End If
            If Not IsDBNull(drData("LastUpdatedBy")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Updated By: </span>" & Server.HtmlEncode(CStr(drData("LastUpdatedBy"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Updated By: </span><br />"
            End If
            If Not IsDBNull(drData("AddressName")) Then
                strHTML += "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Address Name: </span>" & Server.HtmlEncode(CStr(drData("AddressName"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address Name: </span><br />"
            End If
            If Not IsDBNull(drData("AddressType")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address Type: </span>" & Server.HtmlEncode(CStr(drData("AddressType"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address Type: </span><br />"
            End If

            If Not IsDBNull(drData("Address1")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address 1: </span>" & Server.HtmlEncode(CStr(drData("Address1"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address 1: </span><br />"
            End If
            If Not IsDBNull(drData("Address2")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address 2: </span>" & Server.HtmlEncode(CStr(drData("Address2"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address 2: </span><br />"
            End If
            If Not IsDBNull(drData("Address3")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address 3: </span>" & Server.HtmlEncode(CStr(drData("Address3"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address 3: </span><br />"
            End If
            If Not IsDBNull(drData("City")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">City: </span>" & Server.HtmlEncode(CStr(drData("City"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">City: </span><br />"
            End If
            If Not IsDBNull(drData("StateName")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">State: </span>" & Server.HtmlEncode(CStr(drData("StateName"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">State: </span><br />"
            End If
            If Not IsDBNull(drData("Zip")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Zip: </span>" & Server.HtmlEncode(CStr(drData("Zip"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Zip: </span><br />"
            End If
            If Not IsDBNull(drData("CountryName")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Country: </span>" & Server.HtmlEncode(CStr(drData("CountryName"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Country: </span><br />"
            End If
            ' The captions for the phone, fax, email, web and FTP fields come from hshSystemLabels
            ' by key. Only the column values are HtmlEncoded, not the captions.
            If Not IsDBNull(drData("Telephone1")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel130")) & ": </span>" & Server.HtmlEncode(CStr(drData("Telephone1"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel130")) & ": </span><br />"
            End If
            If Not IsDBNull(drData("Telephone2")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel131")) & ": </span>" & Server.HtmlEncode(CStr(drData("Telephone2"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel131")) & ": </span><br />"
            End If
            If Not IsDBNull(drData("Telephone3")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel132")) & ": </span>" & Server.HtmlEncode(CStr(drData("Telephone3"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel132")) & ": </span><br />"
            End If
            If Not IsDBNull(drData("Fax1")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel133")) & ": </span>" & Server.HtmlEncode(CStr(drData("Fax1"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel133")) & ": </span><br />"
            End If
            If Not IsDBNull(drData("Fax2")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel134")) & ": </span>" & Server.HtmlEncode(CStr(drData("Fax2"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel134")) & ": </span><br />"
            End If
            If Not IsDBNull(drData("EmailAddress1")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel135")) & ": </span>" & Server.HtmlEncode(CStr(drData("EmailAddress1"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel135")) & ": </span><br />"
            End If
            If Not IsDBNull(drData("EmailAddress2")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel136")) & ": </span>" & Server.HtmlEncode(CStr(drData("EmailAddress2"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel136")) & ": </span><br />"
            End If
            If Not IsDBNull(drData("WebsiteURL")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel137")) & ": </span>" & Server.HtmlEncode(CStr(drData("WebsiteURL"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel137")) & ": </span><br />"
            End If
            If Not IsDBNull(drData("FTPSiteURL")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel138")) & ": </span>" & Server.HtmlEncode(CStr(drData("FTPSiteURL"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel138")) & ": </span><br />"
            End If
            ' The rule closes each address, and the div is closed after it so the next block
            ' starts fresh.
            strHTML += "<hr />"
            strHTML += "</div>"
        Loop
        drData.Close()
        drData = Nothing

        If strHTML = "" Then
            strHTML = "No data to display"
        End If

        lblAddresses.Text = strHTML

    End Sub

    ''' <summary>
    ''' Lists the people linked to the organization, newest link first, with a photo or a
    ''' placeholder, the name, the job title, phone and email, into lblContacts.
    ''' </summary>
    Public Sub GetContacts()
        Dim objDB As Database = New SqlDatabase(strConnect)
        Dim drData As SqlDataReader
        Dim strHTML As String
        Dim strID As String
        Dim oUtils As New utils1

        ' The INNER JOINs drop any link whose ContactID or AddressID has no matching row. The
        ' photo LEFT JOIN leaves ImageFileName1 NULL for contacts without a photo. The dates and
        ' the creator and updater are those of the link row, not of the contact.
        strSQL = "SELECT tbl_VCRMContact.ContactID, FirstName + ' ' + LastName As Fullname, " _
                 & "tbl_VCRMContactOrganization.DateEntered, tbl_VCRMContactOrganization.LastUpdated, " _
                 & "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE UserID = tbl_VCRMContactOrganization.CreatedBy) As CreatedBy, " _
                 & "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE UserID = tbl_VCRMContactOrganization.LastUpdatedBy) As LastUpdatedBy, " _
                 & "JobTitle, EmailAddress1, Telephone1, ImageFileName1 " _
                 & "FROM tbl_VCRMContactOrganization " _
                 & "INNER JOIN tbl_VCRMContact ON tbl_VCRMContactOrganization.ContactID = tbl_VCRMContact.ContactID " _
                 & "INNER JOIN tbl_VCRMAddresses ON tbl_VCRMContactOrganization.AddressID = tbl_VCRMAddresses.AddressID " _
                 & "LEFT OUTER JOIN tbl_VCRMContactPhoto ON tbl_VCRMContact.ContactID = tbl_VCRMContactPhoto.ContactID " _
                 & "WHERE OrganizationID = @OrganizationID ORDER BY tbl_VCRMContactOrganization.LastUpdated DESC"
        Dim cmdSQL As DbCommand = objDB.GetSqlStringCommand(strSQL)
        objDB.AddInParameter(cmdSQL, "@OrganizationID", DbType.String, hdnOrganizationID.Value)
        drData = objDB.ExecuteReader(cmdSQL)

        strHTML = ""
        strID = ""
        Do While drData.Read()
            ' The contact's GUID as text is embedded in the photo URL below.
            strID = drData("ContactID").ToString()
            strHTML += "<div style=""width:100%"" class=""style1"">"
            ' A contact with a photo gets a URL such as
            ' GetContactPhoto.aspx?ContactID=<guid>&iwidth=100. Any other contact gets the static
            ' placeholder image.
            If Not IsDBNull(drData("ImageFileName1")) Then
                strHTML += "<img src=""GetContactPhoto.aspx?ContactID=" & strID & "&iwidth=100"" hspace=""0"" vspace=""8"" border=""0"" />"
            Else
                strHTML += "<img src=""../../images/photo.png"" hspace=""0"" vspace=""8"" border=""0"" />"
            End If
            strHTML += "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Name: </span>" & Server.HtmlEncode(CStr(drData("Fullname"))) & "<br />"

            ' Unlike phone and email, the job title line is left out entirely when the value is
            ' NULL.
            If Not IsDBNull(drData("JobTitle")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Job Title: </span>" & Server.HtmlEncode(CStr(drData("JobTitle"))) & "<br />"
            End If

            ' Phone and email reuse the same caption keys as the address list, SysLabel130 and
            ' SysLabel135, so both sections show the same captions.
            If Not IsDBNull(drData("Telephone1")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel130")) & ": </span>" & Server.HtmlEncode(CStr(drData("Telephone1"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel130")) & ": </span><br />"
            End If
            If Not IsDBNull(drData("EmailAddress1")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel135")) & ": </span>" & Server.HtmlEncode(CStr(drData("EmailAddress1"))) & "<br />"
            Else
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & CStr(hshSystemLabels("SysLabel135")) & ": </span><br />"
            End If
            strHTML += "</div>"
        Loop
        drData.Close()
        drData = Nothing

        If strHTML = "" Then
            strHTML = "No data to display"
        End If

        lblContacts.Text = strHTML

    End Sub
    
    ''' <summary>
    ''' Lists the organization's contracts, newest update first, into lblContracts. Each contract
    ''' block has header fields, money and date fields, then nine long-text sections.
    ''' </summary>
    Public Sub GetContracts()
        Dim objDB As Database = New SqlDatabase(strConnect)
        Dim drData As SqlDataReader
        Dim oUtils As New utils1
        Dim strHTML As String
        Dim strDesc, strNotes, strTerms, strTermination, strLicense, strOwnership, strWarranty, strConfidentiality, strIndemnify As String

        ' Type and status names come through LEFT JOINs, so a contract whose type or status ID
        ' matches nothing still appears, with those names NULL. Owner, signer, creator and updater
        ' names come from subqueries on tbl_Users.
        strSQL = "SELECT ContractID, ContractNum, ContractRef, DateEntered, LastUpdated, " _
               & "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMContracts.CreatedBy) As CreatedBy, " _
               & "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMContracts.LastUpdatedBy) As LastUpdatedBy, " _
               & "ContactID, OrganizationID, ContractTitle, ContractType, ContractStatus, PONumber, InvoiceNumber, StartDate, " _
               & "EndDate, NotifyDays, ContractAmount, " _
               & "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMContracts.OwnerID) As [Owner], " _
               & "(SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMContracts.SignedByID) As SignedBy, " _
               & "[Description], Notes, MonthlyCost, CurrentCost, Discount, RevDate, RevNDays, PriceRevDate, " _
               & "PriceRevNDays, InsCertDate, InsCertNDays, Terms, " _
               & "Termination, License, Ownership, Warranty, Confidentiality, Indemnification " _
               & "FROM tbl_VCRMContracts " _
               & "LEFT OUTER JOIN tbl_VCRMContractTypes ON tbl_VCRMContractTypes.ContractTypeID = tbl_VCRMContracts.ContractTypeID " _
               & "LEFT OUTER JOIN tbl_VCRMContractStatus ON tbl_VCRMContractStatus.ContractStatusID = tbl_VCRMContracts.ContractStatusID " _
               & "WHERE OrganizationID = @OrganizationID ORDER BY LastUpdated DESC"

        Dim cmdSQL As DbCommand = objDB.GetSqlStringCommand(strSQL)
        objDB.AddInParameter(cmdSQL, "@OrganizationID", DbType.String, hdnOrganizationID.Value)
        drData = objDB.ExecuteReader(cmdSQL)

        strHTML = ""
        strDesc = ""
        strNotes = ""
        strTerms = ""
        strTermination = ""
        strLicense = ""
        strOwnership = ""
        strWarranty = ""
        strConfidentiality = ""
        strIndemnify = ""
        Do While drData.Read()
            ' All nine long-text values are reset for each row. Without this, a contract with a
            ' NULL Terms, for example, would show the previous contract's Terms.
            strDesc = ""
            strNotes = ""
            strTerms = ""
            strTermination = ""
            strLicense = ""
            strOwnership = ""
            strWarranty = ""
            strConfidentiality = ""
            strIndemnify = ""
            ' Each long-text column takes the same two-way path as note bodies. Plain text is
            ' converted and line-broken, and text detected as HTML is passed through
            ' CheckForScript.
            If Not IsDBNull(drData("Description")) Then
                strDesc = drData("Description")
                If Not oUtils.HTMLCheck(strDesc) Then
                    strDesc = oUtils.ConvertToSpecialChars(strDesc)
                    strDesc = Replace(strDesc, Chr(13), "<br />")
                Else
                    strDesc = ClientUtils.CheckForScript(strDesc)
                End If
            End If
            If Not IsDBNull(drData("Notes")) Then
                strNotes = drData("Notes")
                If Not oUtils.HTMLCheck(strNotes) Then
                    strNotes = oUtils.ConvertToSpecialChars(strNotes)
                    strNotes = Replace(strNotes, Chr(13), "<br />")
                Else
                    strNotes = ClientUtils.CheckForScript(strNotes)
                End If
            End If
            If Not IsDBNull(drData("Terms")) Then
                strTerms = drData("Terms")
                If Not oUtils.HTMLCheck(strTerms) Then
                    strTerms = oUtils.ConvertToSpecialChars(strTerms)
                    strTerms = Replace(strTerms, Chr(13), "<br />")
                Else
                    strTerms = ClientUtils.CheckForScript(strTerms)
                End If
            End If
            If Not IsDBNull(drData("Termination")) Then
                strTermination = drData("Termination")
                If Not oUtils.HTMLCheck(strTermination) Then
                    strTermination = oUtils.ConvertToSpecialChars(strTermination)
                    strTermination = Replace(strTermination, Chr(13), "<br />")
                Else
                    strTermination = ClientUtils.CheckForScript(strTermination)
                End If
            End If
            If Not IsDBNull(drData("License")) Then
                strLicense = drData("License")
                If Not oUtils.HTMLCheck(strLicense) Then
                    strLicense = oUtils.ConvertToSpecialChars(strLicense)
                    strLicense = Replace(strLicense, Chr(13), "<br />")
                Else
                    strLicense = ClientUtils.CheckForScript(strLicense)
                End If
            End If
            If Not IsDBNull(drData("Ownership")) Then
                strOwnership = drData("Ownership")
                If Not oUtils.HTMLCheck(strOwnership) Then
                    strOwnership = oUtils.ConvertToSpecialChars(strOwnership)
                    strOwnership = Replace(strOwnership, Chr(13), "<br />")
                Else
                    strOwnership = ClientUtils.CheckForScript(strOwnership)
                End If
            End If
            If Not IsDBNull(drData("Warranty")) Then
                strWarranty = drData("Warranty")
                If Not oUtils.HTMLCheck(strWarranty) Then
                    strWarranty = oUtils.ConvertToSpecialChars(strWarranty)
                    strWarranty = Replace(strWarranty, Chr(13), "<br />")
                Else
                    strWarranty = ClientUtils.CheckForScript(strWarranty)
                End If
            End If
            If Not IsDBNull(drData("Confidentiality")) Then
                strConfidentiality = drData("Confidentiality")
                If Not oUtils.HTMLCheck(strConfidentiality) Then
                    strConfidentiality = oUtils.ConvertToSpecialChars(strConfidentiality)
                    strConfidentiality = Replace(strConfidentiality, Chr(13), "<br />")
                Else
                    strConfidentiality = ClientUtils.CheckForScript(strConfidentiality)
                End If
            End If
            If Not IsDBNull(drData("Indemnification")) Then
                strIndemnify = drData("Indemnification")
                If Not oUtils.HTMLCheck(strIndemnify) Then
                    strIndemnify = oUtils.ConvertToSpecialChars(strIndemnify)
                    strIndemnify = Replace(strIndemnify, Chr(13), "<br />")
                Else
                    strIndemnify = ClientUtils.CheckForScript(strIndemnify)
                End If
            End If


            ' In the header, NULL values print as empty, and text values are HtmlEncoded. Money is
            ' shown with FormatCurrency at two decimals in the current culture; under en-US, a
            ' ContractAmount of 1234.5 shows as $1,234.50. A Discount of 12.5 shows as 12.50
            ' followed by Chr(37), the percent sign.
            strHTML += "<div style=""width:100%"" class=""style1"">" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Date Entered: </span>" & oDateFormat.DisplayFormat(drData("DateEntered")) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Last Updated: </span>" & oDateFormat.DisplayFormat(drData("LastUpdated")) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Entered By: </span>" & If(IsDBNull(drData("CreatedBy")), "", Server.HtmlEncode(CStr(drData("CreatedBy")))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Updated By: </span>" & If(IsDBNull(drData("LastUpdatedBy")), "", Server.HtmlEncode(CStr(drData("LastUpdatedBy")))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Title: </span>" & If(IsDBNull(drData("ContractTitle")), "", Server.HtmlEncode(CStr(drData("ContractTitle")))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Contract #: </span>" & If(IsDBNull(drData("ContractNum")), "", Server.HtmlEncode(CStr(drData("ContractNum")))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Contract Reference: </span>" & If(IsDBNull(drData("ContractRef")), "", Server.HtmlEncode(CStr(drData("ContractRef")))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Contract Amount: </span>" & If(IsDBNull(drData("ContractAmount")), "", FormatCurrency(CDbl(drData("ContractAmount")), 2)) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Contract Type: </span>" & If(IsDBNull(drData("ContractType")), "", Server.HtmlEncode(CStr(drData("ContractType")))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Contract Status: </span>" & If(IsDBNull(drData("ContractStatus")), "", Server.HtmlEncode(CStr(drData("ContractStatus")))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Purchase #: </span>" & If(IsDBNull(drData("PONumber")), "", Server.HtmlEncode(CStr(drData("PONumber")))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Invoice #: </span>" & If(IsDBNull(drData("InvoiceNumber")), "", Server.HtmlEncode(CStr(drData("InvoiceNumber")))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Owner: </span>" & If(IsDBNull(drData("Owner")), "", Server.HtmlEncode(CStr(drData("Owner")))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Signed By: </span>" & If(IsDBNull(drData("SignedBy")), "", Server.HtmlEncode(CStr(drData("SignedBy")))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Start Date: </span>" & If(IsDBNull(drData("StartDate")), "", oDateFormat.DisplayFormat(drData("StartDate"))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">End Date: </span>" & If(IsDBNull(drData("EndDate")), "", oDateFormat.DisplayFormat(drData("EndDate"))) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Monthly Cost: </span>" & If(IsDBNull(drData("MonthlyCost")), "", FormatCurrency(CDbl(drData("MonthlyCost")), 2)) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Current Cost: </span>" & If(IsDBNull(drData("CurrentCost")), "", FormatCurrency(CDbl(drData("CurrentCost")), 2)) & "<br />" &
                      "<span class=""bold1"" style=""width:120;white-space:nowrap"">Discount: </span>" & If(IsDBNull(drData("Discount")), "", FormatNumber(CDbl(drData("Discount")), 2) & Chr(37)) & "<br />"

            ' The three review dates print only when present. Their lines are left out entirely
            ' rather than shown empty.
            If Not IsDBNull(drData("RevDate")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Review Dated: </span>" & oDateFormat.DisplayFormat(drData("RevDate")) & "<br />"
            End If
            If Not IsDBNull(drData("PriceRevDate")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Price Review: </span>" & oDateFormat.DisplayFormat(drData("PriceRevDate")) & "<br />"
            End If
            If Not IsDBNull(drData("InsCertDate")) Then
                strHTML += "<span class=""bold1"" style=""width:120;white-space:nowrap"">Insurance Cert.: </span>" & oDateFormat.DisplayFormat(drData("InsCertDate")) & "<br />"
            End If

            ' The long-text sections are inserted as prepared above, without further encoding, so
            ' content that HTMLCheck accepted as HTML renders as markup.
            strHTML += "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Description: </span><br />" & strDesc & "<br /><br />" &
                       "<span class=""bold1"" style=""width:120;white-space:nowrap"">Notes: </span><br />" & strNotes & "<br /><br />" &
                       "<span class=""bold1"" style=""width:120;white-space:nowrap"">Terms: </span><br />" & strTerms & "<br /><br />" &
                       "<span class=""bold1"" style=""width:120;white-space:nowrap"">Termination: </span><br />" & strTermination & "<br /><br />" &
                       "<span class=""bold1"" style=""width:120;white-space:nowrap"">License: </span><br />" & strLicense & "<br /><br />" &
                       "<span class=""bold1"" style=""width:120;white-space:nowrap"">Ownership: </span><br />" & strOwnership & "<br /><br />" &
                       "<span class=""bold1"" style=""width:120;white-space:nowrap"">Warranty: </span><br />" & strWarranty & "<br /><br />" &
                       "<span class=""bold1"" style=""width:120;white-space:nowrap"">Confidentiality: </span><br />" & strConfidentiality & "<br /><br />" &
                       "<span class=""bold1"" style=""width:120;white-space:nowrap"">Indemnification: </span><br />" & strIndemnify & "<br /><br /><hr />"

            strHTML += "</div>"
        Loop
        drData.Close()
        drData = Nothing

        ' As in the other builders, the fallback text appears only when the query returned no
        ' contracts.
        If strHTML = "" Then
            strHTML = "No data to display"
        End If

        ' The label emits this text as raw HTML inside tblContracts. Page_Load shows that table
        ' only when chkContracts is ticked.
        lblContracts.Text = strHTML

    End Sub

End Class
