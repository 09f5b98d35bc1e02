' Builds a read-only summary page for one contact. Each request runs a security check, loads the
' contact, its number 1 organization and its number 1 and 2 addresses into the public detail
' objects, and then fills up to four optional HTML sections: notes, further addresses, further
' organizations and contracts. Page_Load drives everything. On the first request it copies
' query-string values into hidden fields and checkboxes, and on every request it reloads from
' those controls. Each section method runs its own query through the Enterprise Library Database
' on the shared connection string and writes the finished HTML into a label. Page.DataBind runs
' last, so any binding expressions see the objects that were already loaded.
#Region " Imported Namespaces "

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.Mail
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Web.Security
Imports AlreRen.belrolor.Library

#End Region

Partial Class ContactSummary
    Inherits System.Web.UI.Page

#Region "Windows Form Designer generated code"

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'NOTE: The Windows Form Designer requires the following declaration.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Runs at Init, before Page_Load. It only calls the empty InitializeComponent, so no page
    ''' state is set up here.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '        CODEGEN: This method call is required by the Web Form Designer
        '        Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Class Level Declarations "

    ''' <summary>
    ''' Must stay declared above strConnect. VB runs field initializers in declaration order, and
    ''' strConnect reads CRMDSN from this object while it is being initialized.
    ''' </summary>
    Private oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Page_Load replaces this empty table with oGlobalSettings.SysLabels before any section is
    ''' built. A Hashtable lookup on a missing key returns Nothing, which concatenates as an empty
    ''' caption.
    ''' </summary>
    Public hshSystemLabels As New Hashtable

    ''' <summary>
    ''' Every query, the security check and every detail object in this page use this one connection
    ''' string.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Shared by all query methods. Each method overwrites it before executing, so its value only
    ''' means something inside the method that last set it.
    ''' </summary>
    Private strSQL As String
    ''' <summary>
    ''' Loaded in Page_Load; GetOrganizationName later writes OrganizationName into this same
    ''' object.
    ''' </summary>
    Public oContactDetails As New ContactDetails
    ''' <summary>
    ''' Holds organization number 1 only. GetOrganizations lists the numbers above 1.
    ''' </summary>
    Public oBusinessDetails As New BusinessDetails
    ''' <summary>
    ''' Address number 1 of type 1, loaded directly in Page_Load.
    ''' </summary>
    Public oAddressDetails1 As New AddressDetails
    ''' <summary>
    ''' Address number 2 of type 2. GetAddresses filters on AddressNumber &gt; 1, so this address
    ''' also appears in the address list when that section is on.
    ''' </summary>
    Public oAddressDetails2 As New AddressDetails
    ''' <summary>
    ''' Every section builder uses this to turn DateTime values into display text.
    ''' </summary>
    Public oDateFormat As New CRMDateFormatTools
    ''' <summary>
    ''' Configured only after the security check passes. GetAddresses reads CanViewPrivate from it
    ''' to decide whether private addresses may be shown.
    ''' </summary>
    Dim objSecurityProfile As New CRMSecurityProfile
    ''' <summary>
    ''' Used once at the start of Page_Load and released at its end.
    ''' </summary>
    Dim objSecurityCheck As New SecurityCheck

#End Region

#Region " Page Load "
    ''' <summary>
    ''' The order is: security check, first-request copy of the query string into controls, core
    ''' detail loads, then the optional sections chosen by the checkboxes, and DataBind last.
    ''' Because the sections read the checkboxes after the first-request block, a postback with a
    ''' changed checkbox rebuilds the page with that section switched on or off.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' The connection string must be set before RunCheck, because the check runs against the
        ' same database.
        objSecurityCheck.ConnectionString = strConnect
        If Not objSecurityCheck.RunCheck() Then
            objSecurityCheck = Nothing
            ' Response.Redirect with a single argument ends the response, so nothing below runs
            ' for a user who fails the check.
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            objSecurityProfile.ConnectionString = strConnect
            ' This assumes the session holds a UserDetails under HD_USER once the check passes; a
            ' missing entry makes the cast yield Nothing and the UserID access throw.
            objSecurityProfile.UserID = CType(Session("HD_USER"), UserDetails).UserID
        End If

        ' Labels are reloaded on every request, because the Hashtable field is not kept between
        ' requests.
        hshSystemLabels = oGlobalSettings.SysLabels


        ' The query string is read only on the first request. On postbacks the hidden fields and
        ' checkboxes keep their posted values, so those values win over the URL.
        If Not Page.IsPostBack Then
            Dim strContactID As String = Request.QueryString("ContactID")
            Dim strOrganizationID As String = Request.QueryString("OrganizationID")

            ' A missing key gives Nothing, and in VB Nothing = "" is True. So both ?ContactID= and
            ' no ContactID at all leave the hidden field unchanged.
            If Not strContactID = "" Then
                hdnContactID.Value = strContactID
            End If

            If Not strOrganizationID = "" Then
                hdnOrganizationID.Value = strOrganizationID
            End If

            ' Only the exact value "1" switches a section on. For example notes=true or notes=01
            ' leaves the checkbox at its markup default.
            If Request.QueryString("notes") = "1" Then
                chkNotes.Checked = True
            End If

            If Request.QueryString("org") = "1" Then
                chkOrganizations.Checked = True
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

            ' Only numeric values are kept. For example print=2 is copied and print=yes is
            ' ignored. Nothing else in this class reads hdnPrint.
            If IsNumeric(Request.QueryString("print")) Then
                hdnPrint.Value = Request.QueryString("print")
            End If

        End If


        ' With no contact id, no details or sections are loaded, and the section tables keep
        ' whatever visibility the markup gives them.
        If Not hdnContactID.Value = "" Then

            ' New Guid throws FormatException unless the hidden field holds a GUID string. The
            ' same check guards every later New Guid on this value.
            oContactDetails.ContactID = New Guid(hdnContactID.Value)
            oContactDetails.ConnectionString = strConnect
            oContactDetails.Get_ContactDetails()

            ' Passes the raw id string, which is matched as text inside the photo query.
            Me.GetContactPhoto(hdnContactID.Value)

            oBusinessDetails.ContactID = New Guid(hdnContactID.Value)
            ' Selects organization number 1. The extra organizations listed by GetOrganizations
            ' are those numbered above 1.
            oBusinessDetails.OrganizationNumber = 1

            ' OrganizationID is set, and the name looked up, only when one was supplied. Otherwise
            ' GetContactOrganization runs with only ContactID and OrganizationNumber set.
            If Not hdnOrganizationID.Value = "" Then
                Me.GetOrganizationName(hdnOrganizationID.Value)
                oBusinessDetails.OrganizationID = New Guid(hdnOrganizationID.Value)
            End If


            oBusinessDetails.ConnectionString = strConnect
            oBusinessDetails.GetContactOrganization()

            ' ParentTypeID 2 is the same fixed value that the notes and address queries filter on,
            ' so all of these read rows that belong to a contact.
            oAddressDetails1.ParentID = New Guid(hdnContactID.Value)
            oAddressDetails1.ParentTypeID = 2
            oAddressDetails1.AddressNumber = 1
            oAddressDetails1.AddressTypeID = 1

            oAddressDetails1.ConnectionString = strConnect
            oAddressDetails1.Get_AddressDetails()

            ' Uses the same parent as address 1 but asks for number 2 and type 2.
            oAddressDetails2.ParentID = New Guid(hdnContactID.Value)
            oAddressDetails2.ParentTypeID = 2
            oAddressDetails2.AddressNumber = 2
            oAddressDetails2.AddressTypeID = 2

            oAddressDetails2.ConnectionString = strConnect
            oAddressDetails2.Get_AddressDetails()

            ' Each section follows the same pattern. When checked, the table is shown and its
            ' query runs. When unchecked, the table is hidden and no query is made.
            If chkNotes.Checked = True Then
                Me.tblNotes.Visible = True
                Me.GetNotes()
            Else
                Me.tblNotes.Visible = False
            End If

            If chkAddresses.Checked = True Then
                Me.tblAddresses.Visible = True
                Me.GetAddresses()
            Else
                Me.tblAddresses.Visible = False
            End If

            If chkOrganizations.Checked = True Then
                Me.tblOrganizations.Visible = True
                Me.GetOrganizations()
            Else
                Me.tblOrganizations.Visible = False
            End If

            If chkContracts.Checked = True Then
                Me.tblContracts.Visible = True
                Me.GetContracts()
            Else
                Me.tblContracts.Visible = False
            End If

        End If

        ' Only the check object is released here. objSecurityProfile stays set, because
        ' GetAddresses has already read it by this point.
        objSecurityCheck = Nothing
        ' Runs after all loads, so binding expressions in the page see the filled detail objects
        ' and labels.
        Page.DataBind()

    End Sub
#End Region

#Region " Sub Routines "

    ''' <summary>
    ''' Only whether a photo row exists matters; the ImageFileName1 value is never read. If a row
    ''' exists, the image is served by GetContactPhoto.aspx at width 170. If not, the default
    ''' photo.png is used.
    ''' </summary>
    Public Sub GetContactPhoto(ByVal ContactID As String)

        Dim db As Database = New SqlDatabase(strConnect)
        Dim objInfo As SqlDataReader

        ' The id is placed inside quotes in the SQL text, so it must be the same GUID string that
        ' Page_Load already parsed.
        strSQL = "Select ImageFileName1 From tbl_VCRMContactPhoto Where ContactID = '" & ContactID & "'"
        objInfo = db.ExecuteReader(CommandType.Text, strSQL)

        If objInfo.Read() Then
            Me.imgContactPhoto.Width = 170
            Me.imgContactPhoto.Src = "GetContactPhoto.aspx?ContactID=" & ContactID & "&iWidth=170"
        Else
            Me.imgContactPhoto.Src = "../../images/photo.png"
        End If

        objInfo.Close()

    End Sub

    ''' <summary>
    ''' A parameterized lookup of the organization's Name1. The value is stored on oContactDetails
    ''' only when a row is found. A NULL Name1 would make the String cast throw
    ''' InvalidCastException.
    ''' </summary>
    Public Sub GetOrganizationName(ByVal OrganizationID As String)

        Dim db As Database = New SqlDatabase(strConnect)
        Dim objInfo As SqlDataReader
        strSQL = "Select Name1 From tbl_VCRMOrganization Where OrganizationID = @OrganizationID"
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        ' Bound as DbType.String, so SQL Server converts the text to the column's type when it
        ' compares.
        db.AddInParameter(cmd, "@OrganizationID", DbType.String, OrganizationID)
        objInfo = db.ExecuteReader(cmd)
        If objInfo.Read Then
            oContactDetails.OrganizationName = CType(objInfo("Name1"), String)
        End If
        objInfo.Close()
        objInfo = Nothing
    End Sub

    ''' <summary>
    ''' Lists every note for the contact, newest first by LastUpdated, as one div per note ending in
    ''' a horizontal rule. The whole list goes into lblNotes. An empty result gives the placeholder
    ''' text.
    ''' </summary>
    Public Sub GetNotes()

        Dim db As Database = New SqlDatabase(strConnect)
        Dim objInfo As SqlDataReader
        Dim utils1 As New utils1
        Dim strList As String = ""
        Dim strBody As String = ""
        ' The subqueries join each user's first and last name with a space. Under SQL Server's
        ' default null concatenation, a missing user or name part gives NULL.
        strSQL = "SELECT Subject, Body, DateEntered, LastUpdated, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE UserID = CreatedBy) As CreatedBy, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE UserID = LastUpdatedBy) As LastUpdatedBy FROM tbl_VCRMNotes WHERE ParentTypeID = 2 AND ParentID = '" & hdnContactID.Value & "' ORDER BY LastUpdated DESC"
        objInfo = db.ExecuteReader(CommandType.Text, strSQL)
        Do While objInfo.Read
            ' Reset on every row, so a note with a NULL Body shows an empty message instead of the
            ' previous note's body.
            strBody = ""
            If Not IsDBNull(objInfo("Body")) Then
                strBody = CType(objInfo("Body"), String)
                ' Bodies that utils1.HTMLCheck does not see as HTML go through
                ' ConvertToSpecialChars, and each carriage return becomes <br />. For "a\r\nb"
                ' that gives "a<br />\nb"; the line feed stays in as whitespace. Bodies seen as
                ' HTML are passed through ClientUtils.CheckForScript instead.
                If utils1.HTMLCheck(strBody) = False Then
                    strBody = utils1.ConvertToSpecialChars(strBody)
                    strBody = Replace(strBody, Chr(13), "<br />")
                Else
                    strBody = ClientUtils.CheckForScript(strBody)
                End If
            End If
            ' The user-text fields are HtmlEncoded, while strBody is inserted as already prepared
            ' above. DateEntered, LastUpdated, CreatedBy, LastUpdatedBy and Subject are cast
            ' directly, so a NULL in any of them throws InvalidCastException and no list is shown.
            strList &= "<div style=""width:100%"" class=""style1""><span class=""bold1"" style=""width:120;white-space:nowrap"">Date Entered: </span>" & oDateFormat.DisplayFormat(CType(objInfo("DateEntered"), DateTime)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Last Updated: </span>" & oDateFormat.DisplayFormat(CType(objInfo("LastUpdated"), DateTime)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Entered By: </span>" & Server.HtmlEncode(CType(objInfo("CreatedBy"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Updated By: </span>" & Server.HtmlEncode(CType(objInfo("LastUpdatedBy"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Subject: </span>" & Server.HtmlEncode(CType(objInfo("Subject"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Message: </span><br />" & strBody & "<br /><hr />"

            ' The closing div comes after the hr, so each note's rule sits inside its own div.
            strList = strList & "</div>"

        Loop
        objInfo.Close()
        objInfo = Nothing

        ' Only a query with no rows leaves strList empty, because every row adds at least its div
        ' markup.
        If strList = "" Then
            strList = "No data to display"
        End If

        Me.lblNotes.Text = strList

    End Sub

    ''' <summary>
    ''' Lists the contact's addresses numbered above 1, newest first. Private rows are included only
    ''' when both the chkPrivate box and the user's profile allow them. Every column is
    ''' null-checked, and a NULL value prints its caption with an empty value.
    ''' </summary>
    Public Sub GetAddresses()

        Dim db As Database = New SqlDatabase(strConnect)
        Dim objInfo As SqlDataReader
        ' Starts as True and becomes False only when private details were asked for but the
        ' profile refuses them. The loop uses it to show a notice.
        Dim blnCanViewPrivate As Boolean = True
        ' StateName and CountryName are wrapped in CASE so they are never NULL. The country is
        ' joined through the state row, so an address without a matching state has an empty
        ' country too.
        strSQL = "SELECT AddressName, AddressType, Address1, Address2, Address3, City, Zip, (CASE WHEN StateName IS NULL THEN '' ELSE StateName END) As StateName, (CASE WHEN CountryName IS NULL THEN '' ELSE CountryName END) As CountryName, Telephone1, Telephone2, Telephone3, Fax1, Fax2, EmailAddress1, EmailAddress2, WebsiteURL, FTPSiteURL, IsMailingAddress, IsPrivate, DateEntered, LastUpdated, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE UserID = CreatedBy) As CreatedBy, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE UserID = LastUpdatedBy) As LastUpdatedBy FROM tbl_VCRMAddresses LEFT OUTER JOIN tbl_VCRMStateProvince ON tbl_VCRMStateProvince.StateID = tbl_VCRMAddresses.StateID LEFT OUTER JOIN tbl_VCRMCountries ON tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID LEFT OUTER JOIN tbl_VCRMAddressTypes ON tbl_VCRMAddressTypes.AddressTypeID = tbl_VCRMAddresses.AddressTypeID WHERE AddressNumber > 1 AND ParentTypeID = 2 AND ParentID = '" & hdnContactID.Value & "'"
        ' There are three outcomes. Box unchecked: private rows are filtered out. Box checked and
        ' the profile allows it: all rows are shown. Box checked and the profile refuses: private
        ' rows are filtered out, and each record carries the access notice.
        If chkPrivate.Checked = False Then
            strSQL &= " AND IsPrivate = 0"
        Else
            If objSecurityProfile.CanViewPrivate = False Then
                blnCanViewPrivate = False
                strSQL &= " AND IsPrivate = 0"
            End If
        End If


        ' Appended only after the optional privacy filter, because ORDER BY must follow the whole
        ' WHERE clause.
        strSQL &= " ORDER BY LastUpdated DESC"
        objInfo = db.ExecuteReader(CommandType.Text, strSQL)
        Dim strList As String = ""
        Do While objInfo.Read
            strList &= "<div style=""width:100%"" class=""style1"">"

            ' The notice is added inside every record, not once above the list.
            If chkPrivate.Checked = True Then
                If blnCanViewPrivate = False Then
                    strList &= "<span class=""comp1"">You do not have access to view private details</span><br /><br />"
                End If
            End If

            If Not IsDBNull(objInfo("DateEntered")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Date Entered: </span>" & oDateFormat.DisplayFormat(CType(objInfo("DateEntered"), DateTime)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Date Entered: </span><br />"
            End If
            If Not IsDBNull(objInfo("LastUpdated")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Last Updated: </span>" & oDateFormat.DisplayFormat(CType(objInfo("LastUpdated"), DateTime)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Last Updated: </span><br />"
            End If
            If Not IsDBNull(objInfo("CreatedBy")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Entered By: </span>" & Server.HtmlEncode(CType(objInfo("CreatedBy"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Entered By: </span><br />"
            End If
            If Not IsDBNull(objInfo("LastUpdatedBy")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Updated By: </span>" & Server.HtmlEncode(CType(objInfo("LastUpdatedBy"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Updated By: </span><br />"
            End If
            ' Only a non-NULL name gets a leading <br />, so the spacing before Address Name
            ' differs between the two branches.
            If Not IsDBNull(objInfo("AddressName")) Then
                strList &= "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Address Name: </span>" & Server.HtmlEncode(CType(objInfo("AddressName"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address Name: </span><br />"
            End If
            If Not IsDBNull(objInfo("AddressType")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address Type: </span>" & Server.HtmlEncode(CType(objInfo("AddressType"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address Type: </span><br />"
            End If
            If Not IsDBNull(objInfo("Address1")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address 1: </span>" & Server.HtmlEncode(CType(objInfo("Address1"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address 1: </span><br />"
            End If
            If Not IsDBNull(objInfo("Address2")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address 2: </span>" & Server.HtmlEncode(CType(objInfo("Address2"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address 2: </span><br />"
            End If
            If Not IsDBNull(objInfo("Address3")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address 3: </span>" & Server.HtmlEncode(CType(objInfo("Address3"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Address 3: </span><br />"
            End If
            If Not IsDBNull(objInfo("City")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">City: </span>" & Server.HtmlEncode(CType(objInfo("City"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">City: </span><br />"
            End If
            ' The CASE in the query turns a NULL state into '', so this Else branch does not run
            ' for rows from this query. The same holds for CountryName below.
            If Not IsDBNull(objInfo("StateName")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">State: </span>" & Server.HtmlEncode(CType(objInfo("StateName"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">State: </span><br />"
            End If
            If Not IsDBNull(objInfo("Zip")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Zip: </span>" & Server.HtmlEncode(CType(objInfo("Zip"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Zip: </span><br />"
            End If
            If Not IsDBNull(objInfo("CountryName")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Country: </span>" & Server.HtmlEncode(CType(objInfo("CountryName"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Country: </span><br />"
            End If
            ' The telephone, fax, email, website and FTP captions come from hshSystemLabels keys,
            ' not literal text. A missing key leaves the caption blank before the colon.
            If Not IsDBNull(objInfo("Telephone1")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel130") & ": </span>" & Server.HtmlEncode(CType(objInfo("Telephone1"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel130") & ": </span><br />"
            End If
            If Not IsDBNull(objInfo("Telephone2")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel131") & ": </span>" & Server.HtmlEncode(CType(objInfo("Telephone2"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel131") & ": </span><br />"
            End If
            If Not IsDBNull(objInfo("Telephone3")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel132") & ": </span>" & Server.HtmlEncode(CType(objInfo("Telephone3"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel132") & ": </span><br />"
            End If
            If Not IsDBNull(objInfo("Fax1")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel133") & ": </span>" & Server.HtmlEncode(CType(objInfo("Fax1"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel133") & ": </span><br />"
            End If
            If Not IsDBNull(objInfo("Fax2")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel134") & ": </span>" & Server.HtmlEncode(CType(objInfo("Fax2"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel134") & ": </span><br />"
            End If
            If Not IsDBNull(objInfo("EmailAddress1")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel135") & ": </span>" & Server.HtmlEncode(CType(objInfo("EmailAddress1"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel135") & ": </span><br />"
            End If
            If Not IsDBNull(objInfo("EmailAddress2")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel136") & ": </span>" & Server.HtmlEncode(CType(objInfo("EmailAddress2"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel136") & ": </span><br />"
            End If
            If Not IsDBNull(objInfo("WebsiteURL")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel137") & ": </span>" & Server.HtmlEncode(CType(objInfo("WebsiteURL"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel137") & ": </span><br />"
            End If
            If Not IsDBNull(objInfo("FTPSiteURL")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel138") & ": </span>" & Server.HtmlEncode(CType(objInfo("FTPSiteURL"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel138") & ": </span><br />"
            End If
            strList &= "<hr />"
            strList = strList & "</div>"
        Loop
        objInfo.Close()
        objInfo = Nothing

        ' This happens only when the query returned no rows.
        If strList = "" Then
            strList = "No data to display"
        End If

        Me.lblAddresses.Text = strList

    End Sub

    ''' <summary>
    ''' Lists the contact's organization links numbered above 1, newest first. Number 1 is already
    ''' held in oBusinessDetails. Notes and ScheduledMaintenanceNotes get the same plain-text or
    ''' HTML treatment as note bodies.
    ''' </summary>
    Public Sub GetOrganizations()

        Dim db As Database = New SqlDatabase(strConnect)
        Dim objInfo As SqlDataReader
        Dim strList As String = ""
        Dim utils1 As New utils1
        Dim strNotes As String = ""
        Dim strScheduledMaintenanceNotes = ""
        ' The dates, authors and maintenance columns are qualified with the link table. Their
        ' values therefore come from the contact-organization row, not from the joined
        ' organization row.
        strSQL = "SELECT (CASE WHEN tbl_VCRMContactOrganization.OrganizationID IS NULL THEN tbl_VCRMOrganization.Name1 ELSE tbl_VCRMContactOrganization.Name1 END) As Name1, Notes, JobTitle, EmployeeID, AssistantName, AssistantPhone, ManagerPhone, ManagerName, OrganizationLevel1, OrganizationLevel2, OrganizationLevel3, OrganizationLevel4, tbl_VCRMContactOrganization.ScheduledMaintenance, tbl_VCRMContactOrganization.ScheduledMaintenanceNotes, tbl_VCRMContactOrganization.DateEntered, tbl_VCRMContactOrganization.LastUpdated, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE UserID = tbl_VCRMContactOrganization.CreatedBy) As CreatedBy, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE UserID = tbl_VCRMContactOrganization.LastUpdatedBy) As LastUpdatedBy FROM tbl_VCRMContactOrganization LEFT OUTER JOIN tbl_VCRMOrganization ON tbl_VCRMOrganization.OrganizationID = tbl_VCRMContactOrganization.OrganizationID WHERE OrganizationNumber > 1 AND ContactID = '" & hdnContactID.Value & "' ORDER BY tbl_VCRMContactOrganization.LastUpdated DESC"
        objInfo = db.ExecuteReader(CommandType.Text, strSQL)
        Do While objInfo.Read
            ' Both prepared note strings are cleared on every row, so NULL columns never reuse the
            ' previous row's text.
            strNotes = ""
            If Not IsDBNull(objInfo("Notes")) Then
                strNotes = CType(objInfo("Notes"), String)
                ' Plain text is converted by ConvertToSpecialChars, and each carriage return
                ' becomes <br />. Text that HTMLCheck accepts as HTML goes through
                ' ClientUtils.CheckForScript.
                If utils1.HTMLCheck(strNotes) = False Then
                    strNotes = utils1.ConvertToSpecialChars(strNotes)
                    strNotes = Replace(strNotes, Chr(13), "<br />")
                Else
                    strNotes = ClientUtils.CheckForScript(strNotes)
                End If
            End If
            strScheduledMaintenanceNotes = ""
            If Not IsDBNull(objInfo("ScheduledMaintenanceNotes")) Then
                strScheduledMaintenanceNotes = CType(objInfo("ScheduledMaintenanceNotes"), String)
                If utils1.HTMLCheck(strScheduledMaintenanceNotes) = False Then
                    strScheduledMaintenanceNotes = utils1.ConvertToSpecialChars(strScheduledMaintenanceNotes)
                    strScheduledMaintenanceNotes = Replace(strScheduledMaintenanceNotes, Chr(13), "<br />")
                Else
                    strScheduledMaintenanceNotes = ClientUtils.CheckForScript(strScheduledMaintenanceNotes)
                End If
            End If
            ' LastUpdatedBy is null-checked below, but DateEntered, LastUpdated and CreatedBy are
            ' cast directly. Each row needs them to be non-NULL.
            strList &= "<div style=""width:100%"" class=""style1""><span class=""bold1"" style=""width:120;white-space:nowrap"">Date Entered: </span>" & oDateFormat.DisplayFormat(CType(objInfo("DateEntered"), DateTime)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Last Updated: </span>" & oDateFormat.DisplayFormat(CType(objInfo("LastUpdated"), DateTime)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Entered By: </span>" & Server.HtmlEncode(CType(objInfo("CreatedBy"), String)) & "<br />"
            If Not IsDBNull(objInfo("LastUpdatedBy")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Updated By: </span>" & Server.HtmlEncode(CType(objInfo("LastUpdatedBy"), String)) & "<br />"
            Else
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Updated By: </span><br />"
            End If

            ' Name1, JobTitle, EmployeeID, the assistant, manager and level fields, and
            ' ScheduledMaintenance are all cast without null checks. Any NULL among them throws
            ' InvalidCastException. The captions again come from hshSystemLabels keys.
            strList &= "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel101") & ": </span>" & Server.HtmlEncode(CType(objInfo("Name1"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Notes: </span><br />" & strNotes & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Job Title: </span>" & Server.HtmlEncode(CType(objInfo("JobTitle"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel139") & ": </span>" & Server.HtmlEncode(CType(objInfo("EmployeeID"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel144") & ": </span>" & Server.HtmlEncode(CType(objInfo("AssistantName"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel145") & ": </span>" & Server.HtmlEncode(CType(objInfo("AssistantPhone"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel146") & ": </span>" & Server.HtmlEncode(CType(objInfo("ManagerName"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel147") & ": </span>" & Server.HtmlEncode(CType(objInfo("ManagerPhone"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel140") & ": </span>" & Server.HtmlEncode(CType(objInfo("OrganizationLevel1"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel141") & ": </span>" & Server.HtmlEncode(CType(objInfo("OrganizationLevel2"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel142") & ": </span>" & Server.HtmlEncode(CType(objInfo("OrganizationLevel3"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">" & hshSystemLabels("SysLabel143") & ": </span>" & Server.HtmlEncode(CType(objInfo("OrganizationLevel4"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Scheduled Maintenance: </span>" & oDateFormat.DisplayFormat(CType(objInfo("ScheduledMaintenance"), DateTime)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Scheduled Maintenance Notes: </span>" & strScheduledMaintenanceNotes & "<br />"
            strList &= "<hr />"
            strList = strList & "</div>"
        Loop
        objInfo.Close()
        objInfo = Nothing

        ' Only reached as empty when no link rows were returned.
        If strList = "" Then
            strList = "No data to display"
        End If

        Me.lblOrganizations.Text = strList

    End Sub

    ''' <summary>
    ''' Lists contracts that match both the contact and the organization held in the hidden fields,
    ''' newest first. Nine long-text fields get the plain-text or HTML treatment, and most short
    ''' fields are guarded against NULL inline.
    ''' </summary>
    Public Sub GetContracts()

        Dim db As Database = New SqlDatabase(strConnect)
        Dim objInfo As SqlDataReader
        Dim utils1 As New utils1
        Dim strList As String = ""
        Dim strDescription As String = ""
        Dim strNotes As String = ""
        Dim strTerms As String = ""
        Dim strTermination As String = ""
        Dim strLicense As String = ""
        Dim strOwnership As String = ""
        Dim strWarranty As String = ""
        Dim strConfidentiality As String = ""
        Dim strIndemnification As String = ""
        ' ContractType and ContractStatus come from LEFT JOINed lookup tables, so they are NULL
        ' when no lookup row matches. The display code guards both. Owner and SignedBy are
        ' user-name subqueries like CreatedBy.
        strSQL = "SELECT ContractID, ContractNum, ContractRef, DateEntered, LastUpdated, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMContracts.CreatedBy) As CreatedBy, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMContracts.LastUpdatedBy) As LastUpdatedBy, ContactID, OrganizationID, ContractTitle, ContractType, ContractStatus, PONumber, InvoiceNumber, StartDate, EndDate, NotifyDays, ContractAmount, (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMContracts.OwnerID) As [Owner], (SELECT FirstName + ' ' + LastName FROM tbl_Users WHERE tbl_Users.UserID = tbl_VCRMContracts.SignedByID) As SignedBy, [Description], Notes, MonthlyCost, CurrentCost, Discount, RevDate, RevNDays, PriceRevDate, PriceRevNDays, InsCertDate, InsCertNDays, Terms, Termination, License, Ownership, Warranty, Confidentiality, Indemnification FROM tbl_VCRMContracts LEFT OUTER JOIN tbl_VCRMContractTypes ON tbl_VCRMContractTypes.ContractTypeID = tbl_VCRMContracts.ContractTypeID LEFT OUTER JOIN tbl_VCRMContractStatus ON tbl_VCRMContractStatus.ContractStatusID = tbl_VCRMContracts.ContractStatusID WHERE ContactID = '" & hdnContactID.Value & "' AND OrganizationID = '" & hdnOrganizationID.Value & "' ORDER BY LastUpdated DESC"
        objInfo = db.ExecuteReader(CommandType.Text, strSQL)
        ' All nine prepared strings are cleared per row, so a NULL column prints empty instead of
        ' the previous contract's text.
        Do While objInfo.Read
            strDescription = ""
            strNotes = ""
            strTerms = ""
            strTermination = ""
            strLicense = ""
            strOwnership = ""
            strWarranty = ""
            strConfidentiality = ""
            strIndemnification = ""
            ' Each long-text field follows the same rule. Plain text is converted by
            ' ConvertToSpecialChars with carriage returns turned into <br />, and HTML goes
            ' through ClientUtils.CheckForScript.
            If Not IsDBNull(objInfo("Description")) Then
                strDescription = CType(objInfo("Description"), String)
                If utils1.HTMLCheck(strDescription) = False Then
                    strDescription = utils1.ConvertToSpecialChars(strDescription)
                    strDescription = Replace(strDescription, Chr(13), "<br />")
                Else
                    strDescription = ClientUtils.CheckForScript(strDescription)
                End If
            End If

            If Not IsDBNull(objInfo("Notes")) Then
                strNotes = CType(objInfo("Notes"), String)
                If utils1.HTMLCheck(strNotes) = False Then
                    strNotes = utils1.ConvertToSpecialChars(strNotes)
                    strNotes = Replace(strNotes, Chr(13), "<br />")
                Else
                    strNotes = ClientUtils.CheckForScript(strNotes)
                End If
            End If

            If Not IsDBNull(objInfo("Terms")) Then
                strTerms = CType(objInfo("Terms"), String)
                If utils1.HTMLCheck(strTerms) = False Then
                    strTerms = utils1.ConvertToSpecialChars(strTerms)
                    strTerms = Replace(strTerms, Chr(13), "<br />")
                Else
                    strTerms = ClientUtils.CheckForScript(strTerms)
                End If
            End If

            If Not IsDBNull(objInfo("Termination")) Then
                strTermination = CType(objInfo("Termination"), String)
                If utils1.HTMLCheck(strTermination) = False Then
                    strTermination = utils1.ConvertToSpecialChars(strTermination)
                    strTermination = Replace(strTermination, Chr(13), "<br />")
                Else
                    strTermination = ClientUtils.CheckForScript(strTermination)
                End If
            End If

            If Not IsDBNull(objInfo("License")) Then
                strLicense = CType(objInfo("License"), String)
                If utils1.HTMLCheck(strLicense) = False Then
                    strLicense = utils1.ConvertToSpecialChars(strLicense)
                    strLicense = Replace(strLicense, Chr(13), "<br />")
                Else
                    strLicense = ClientUtils.CheckForScript(strLicense)
                End If
            End If

            If Not IsDBNull(objInfo("Ownership")) Then
                strOwnership = CType(objInfo("Ownership"), String)
                If utils1.HTMLCheck(strOwnership) = False Then
                    strOwnership = utils1.ConvertToSpecialChars(strOwnership)
                    strOwnership = Replace(strOwnership, Chr(13), "<br />")
                Else
                    strOwnership = ClientUtils.CheckForScript(strOwnership)
                End If
            End If

            If Not IsDBNull(objInfo("Warranty")) Then
                strWarranty = CType(objInfo("Warranty"), String)
                If utils1.HTMLCheck(strWarranty) = False Then
                    strWarranty = utils1.ConvertToSpecialChars(strWarranty)
                    strWarranty = Replace(strWarranty, Chr(13), "<br />")
                Else
                    strWarranty = ClientUtils.CheckForScript(strWarranty)
                End If
            End If

            If Not IsDBNull(objInfo("Confidentiality")) Then
                strConfidentiality = CType(objInfo("Confidentiality"), String)
                If utils1.HTMLCheck(strConfidentiality) = False Then
                    strConfidentiality = utils1.ConvertToSpecialChars(strConfidentiality)
                    strConfidentiality = Replace(strConfidentiality, Chr(13), "<br />")
                Else
                    strConfidentiality = ClientUtils.CheckForScript(strConfidentiality)
                End If
            End If

            If Not IsDBNull(objInfo("Indemnification")) Then
                strIndemnification = CType(objInfo("Indemnification"), String)
                If utils1.HTMLCheck(strIndemnification) = False Then
                    strIndemnification = utils1.ConvertToSpecialChars(strIndemnification)
                    strIndemnification = Replace(strIndemnification, Chr(13), "<br />")
                Else
                    strIndemnification = ClientUtils.CheckForScript(strIndemnification)
                End If
            End If

            ' The If operator evaluates only the chosen branch, so CType never sees a DBNull in
            ' the guarded fields. DateEntered, LastUpdated, CreatedBy, LastUpdatedBy,
            ' ContractTitle, Owner and SignedBy are not guarded and must be non-NULL. Money uses
            ' FormatCurrency with two decimals in the current culture. A Discount of 12.5 prints
            ' as 12.50%.
            strList &= "<div style=""width:100%"" class=""style1""><span class=""bold1"" style=""width:120;white-space:nowrap"">Date Entered: </span>" & oDateFormat.DisplayFormat(CType(objInfo("DateEntered"), DateTime)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Last Updated: </span>" & oDateFormat.DisplayFormat(CType(objInfo("LastUpdated"), DateTime)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Entered By: </span>" & Server.HtmlEncode(CType(objInfo("CreatedBy"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Updated By: </span>" & Server.HtmlEncode(CType(objInfo("LastUpdatedBy"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Title: </span>" & Server.HtmlEncode(CType(objInfo("ContractTitle"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Contract #: </span>" & If(IsDBNull(objInfo("ContractNum")), "", Server.HtmlEncode(CType(objInfo("ContractNum"), String))) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Contract Amount: </span>" & If(IsDBNull(objInfo("ContractAmount")), "", FormatCurrency(CType(objInfo("ContractAmount"), Double), 2)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Contract Reference: </span>" & If(IsDBNull(objInfo("ContractRef")), "", Server.HtmlEncode(CType(objInfo("ContractRef"), String))) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Contract Type: </span>" & If(IsDBNull(objInfo("ContractType")), "", Server.HtmlEncode(CType(objInfo("ContractType"), String))) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Contract Status: </span>" & If(IsDBNull(objInfo("ContractStatus")), "", Server.HtmlEncode(CType(objInfo("ContractStatus"), String))) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Purchase #: </span>" & If(IsDBNull(objInfo("PONumber")), "", Server.HtmlEncode(CType(objInfo("PONumber"), String))) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Invoice #: </span>" & If(IsDBNull(objInfo("InvoiceNumber")), "", Server.HtmlEncode(CType(objInfo("InvoiceNumber"), String))) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Owner: </span>" & Server.HtmlEncode(CType(objInfo("Owner"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Signed By: </span>" & Server.HtmlEncode(CType(objInfo("SignedBy"), String)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Start Date: </span>" & If(IsDBNull(objInfo("StartDate")), "", oDateFormat.DisplayFormat(CType(objInfo("StartDate"), DateTime))) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">End Date: </span>" & If(IsDBNull(objInfo("EndDate")), "", oDateFormat.DisplayFormat(CType(objInfo("EndDate"), DateTime))) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Monthly Cost: </span>" & If(IsDBNull(objInfo("MonthlyCost")), "", FormatCurrency(CType(objInfo("MonthlyCost"), Double), 2)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Current Cost: </span>" & If(IsDBNull(objInfo("CurrentCost")), "", FormatCurrency(CType(objInfo("CurrentCost"), Double), 2)) & "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Discount: </span>" & If(IsDBNull(objInfo("Discount")), "", FormatNumber(CType(objInfo("Discount"), Double), 2) & "%") & "<br />"
            ' Unlike the fields above, each of these three review dates is left out entirely when
            ' NULL, caption included.
            If Not IsDBNull(objInfo("RevDate")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Review Dated: </span>" & oDateFormat.DisplayFormat(CType(objInfo("RevDate"), DateTime)) & "<br />"
            End If
            If Not IsDBNull(objInfo("PriceRevDate")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Price Review: </span>" & oDateFormat.DisplayFormat(CType(objInfo("PriceRevDate"), DateTime)) & "<br />"
            End If
            If Not IsDBNull(objInfo("InsCertDate")) Then
                strList &= "<span class=""bold1"" style=""width:120;white-space:nowrap"">Insurance Cert.: </span>" & oDateFormat.DisplayFormat(CType(objInfo("InsCertDate"), DateTime)) & "<br />"
            End If
            ' The prepared long-text fields go in without further encoding. Each has its caption
            ' on its own line, followed by a blank line.
            strList &= "<br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Description: </span><br />" & strDescription & "<br /><br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Notes: </span><br />" & strNotes & "<br /><br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Terms: </span><br />" & strTerms & "<br /><br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Termination: </span><br />" & strTermination & "<br /><br /><span class=""bold1"" style=""width:120;white-space:nowrap"">License: </span><br />" & strLicense & "<br /><br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Ownership: </span><br />" & strOwnership & "<br /><br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Warranty: </span><br />" & strWarranty & "<br /><br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Confidentiality: </span><br />" & strConfidentiality & "<br /><br /><span class=""bold1"" style=""width:120;white-space:nowrap"">Indemnification: </span><br />" & strIndemnification & "<br /><br /><hr />"
            strList = strList & "</div>"
        Loop
        objInfo.Close()
        objInfo = Nothing

        ' An empty strList means the query returned no contracts for this contact and organization
        ' pair.
        If strList = "" Then
            strList = "No data to display"
        End If

        Me.lblContracts.Text = strList

    End Sub

#End Region


End Class
