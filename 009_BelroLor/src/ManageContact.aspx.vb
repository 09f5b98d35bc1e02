' Loads, shows, locks and saves one contact record, together with its primary organization link,
' its business and home addresses, its photo, its category levels and its group owners. Page_Init
' first adds extra tabs for custom controls listed in tbl_CustomControls. Page_Load then takes one
' of two paths. On a first request it reads each part and claims the record lock. On a postback it
' re-checks access, saves each part in a fixed order and redirects a newly created contact back to
' itself. Hidden fields such as hdnContactID, hdnReadonly and hdnGroupOwnerIDList carry identity
' and mode between requests. Page fields such as guidContactID, guidAddressID, the int…ID
' selections and the strB/strH state and country values carry data from the Get_ and Save_ methods
' into the Setup_ methods, so the list-building Setup_ calls must run after loading or saving.
Imports System.Math
Imports System.Reflection
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Web.HttpContext
Imports AlreRen.belroLor.Library
Imports versaControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql


Partial Public Class ManageContact
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Field initializers run in declaration order, so this settings object must stay above every
    ''' field whose initial value is read from it.
    ''' </summary>
    Public oGlobalSettings As New GlobalSettings()
    Public hshSystemLabels As New Hashtable
    ''' <summary>
    ''' Sets the number of entries in the classification level dropdown and the size of the
    ''' client-side aryClassificationLevels array.
    ''' </summary>
    Public intMaxClassificationLevel As Integer = oGlobalSettings.NumClassificationLevel
    Private blnCustomControlsEnabled As Boolean = oGlobalSettings.EnableCustomControls
    Private intDefaultSecurityProfileID As Integer = oGlobalSettings.DefaultCRMSecurityProfileID
    ''' <summary>
    ''' The four state and country fields start as default names from the settings.
    ''' Get_BusinessAddress, Get_HomeAddress and the Save_ address methods replace them with numeric
    ''' IDs held as strings. For that reason Setup_States and Setup_Countries match on either a
    ''' number or a name.
    ''' </summary>
    Private strBSelectedState As String = oGlobalSettings.DefaultStateName
    Private strHSelectedState As String = oGlobalSettings.DefaultStateName
    Private strBSelectedCountry As String = oGlobalSettings.DefaultCountryName
    Private strHSelectedCountry As String = oGlobalSettings.DefaultCountryName
    ''' <summary>
    ''' The connection string used by every database call on the page, including those made by the
    ''' helper objects it configures.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' A shared scratch buffer that each method overwrites with its own statement; its value means
    ''' nothing between calls.
    ''' </summary>
    Private strSQL As String
    ''' <summary>
    ''' Taken from the query string on a first request and from hdnContactID on a postback.
    ''' Save_ContactDetails replaces it with the ID it reads back after saving, which is how a new
    ''' contact gets its ID.
    ''' </summary>
    Private guidContactID As Guid
    Private guidOrganizationID As Guid
    ''' <summary>
    ''' Filled only by Save_BusinessAddress and read by Save_ContactOrganizationInfo, so the
    ''' business address has to be saved before the organization link.
    ''' </summary>
    Private guidAddressID As Guid
    ''' <summary>
    ''' Holds the contact as loaded or saved; the audit text in Page_Load reads its name fields,
    ''' which are still empty for a contact that was never loaded.
    ''' </summary>
    Private objContactDetails As New ContactDetails()
    Private objBusinessDetails As New BusinessDetails()
    ''' <summary>
    ''' Created in Page_Load rather than here and set to Nothing near the end of Page_Load. Every
    ''' method that formats or parses a date must therefore run between those two points.
    ''' </summary>
    Private objDateFormatTools As DateFormatTools
    Private objCRMUtils As New utils1()
    Private objSecurityProfile As New CRMSecurityProfile()
    Private objSecurityCheck As New SecurityCheck()
    ''' <summary>
    ''' These five IDs are set by Get_ContactDetails or Save_ContactDetails and read by the matching
    ''' Setup_ methods to mark the selected dropdown item. They stay 0 when no contact was loaded,
    ''' so no item is marked.
    ''' </summary>
    Private intGenderID As Integer
    Private intMaritalID As Integer
    Private intRatingID As Integer
    Private intContactMethodID As Integer
    Private intContactTypeID As Integer
    Public strPageTitle As String = "Contact Details"
    ''' <summary>
    ''' These markers stay Nothing unless RecordCount finds at least one related row, in which case
    ''' they become "*". They flag existence only and hold no number.
    ''' </summary>
    Public strAddressCount As String
    Public strOrganizationCount As String
    Public strCorrespondenceCount As String
    Public strNotesCount As String
    Public strCaseCount As String
    Public strAssetCount As String
    Public strContractCount As String
    Public strDocumentCount As String
    Public strGroupOwner As String
    ''' <summary>
    ''' Starts at 6 and grows by one for each custom tab whose control file exists. The current
    ''' value numbers the new tab cell, its layer and the arguments passed to the client-side tab
    ''' handlers.
    ''' </summary>
    Public intMaxTopTabs As Integer = 6


    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Tabs with dynamically loaded controls are added during Init so that those controls are in
    ''' the control tree before the page processes view state and posted data.
    ''' </summary>
    Private Sub Page_Init(sender As Object, e As EventArgs) Handles MyBase.Init
        InitializeComponent()

        Setup_Additional_Tabs()

    End Sub
    ''' <summary>
    ''' Builds one spacer cell, one tab cell and one content layer per active custom control, then
    ''' closes the tab row with a filler cell. The column index is intMaxTopTabs + (intMaxTopTabs -
    ''' 2): 6 gives 10, and each added tab raises it by two, so 7 gives 12. The indexing assumes the
    ''' last row of tblTopTabs already holds intColumnIndex + 1 cells (11 at the start). Under that
    ''' assumption each Cells.Add lands exactly at the index that the following lines address.
    ''' </summary>
    Sub Setup_Additional_Tabs()

        Dim intColumnIndex As Integer = intMaxTopTabs + (intMaxTopTabs - 2)
        Dim intCustomTabID As Integer = 0

        ' Custom tabs are only added for an existing contact named in the query string. The hidden
        ' ID and guidContactID are set here as well, because Load has not run yet.
        If Request.QueryString("ContactID") <> "" Then
            hdnContactID.Value = Request.QueryString("ContactID")
            guidContactID = New Guid(hdnContactID.Value)

            If blnCustomControlsEnabled = True Then
                ' 2 is the parent type value this page uses for a contact throughout, in
                ' addresses, notes, security profiles and here. The rows are read in TabID order.
                strSQL = "Select * From tbl_CustomControls Where ParentTypeID = 2  And Status = 1 Order By TabID"

                Dim objCustomControlDR As SqlDataReader = CType(New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
                Dim objModuleSettings As versaControls.ModuleSettings
                Dim objModuleControl As versaControls.ModuleControl
                Dim i As Integer = 0

                ' A row whose control file is missing produces no tab and does not advance
                ' intMaxTopTabs, so the numbering of the later tabs stays contiguous.
                Do While objCustomControlDR.Read
                    objModuleSettings = New versaControls.ModuleSettings
                    objModuleSettings.ControlID = CInt(objCustomControlDR("ControlID"))
                    objModuleSettings.ControlPath = CStr(objCustomControlDR("ControlPath"))

                    If IO.File.Exists(Server.MapPath(objModuleSettings.ControlPath)) Then
                        intMaxTopTabs = intMaxTopTabs + 1
                        intColumnIndex = intMaxTopTabs + (intMaxTopTabs - 2)


                        intCustomTabID = CInt(objCustomControlDR("TabID"))

                        ' The loaded control is cast to the module control type, and its settings
                        ' object carries the ControlID and ControlPath read from the row.
                        objModuleControl = CType(Page.LoadControl(objModuleSettings.ControlPath), versaControls.ModuleControl)
                        objModuleControl.ModuleConfiguration = objModuleSettings

                        Dim PropertyInfo As PropertyInfo
                        Dim GenericControl As HtmlGenericControl

                        ' Reflection pushes page context into any public property whose name
                        ' matches exactly, using an ordinal comparison that is case-sensitive.
                        ' Each property sits in its own Try, so a setter that throws or a type
                        ' mismatch leaves that one property unset while the rest are still
                        ' assigned.
                        For Each PropertyInfo In objModuleControl.GetType().GetProperties()
                            Try
                                If String.Compare(PropertyInfo.Name, "ContactID") = 0 Then
                                    If hdnContactID.Value <> "" Then
                                        PropertyInfo.SetValue(objModuleControl, guidContactID, Nothing)
                                    End If
                                ElseIf String.Compare(PropertyInfo.Name, "OrganizationID") = 0 Then
                                    ' The organization GUID is only passed when the hidden field
                                    ' holds text, and New Guid throws for text that is not a GUID,
                                    ' which the empty Catch absorbs.
                                    If hdnOrganizationID.Value <> "" Then
                                        PropertyInfo.SetValue(objModuleControl, New Guid(hdnOrganizationID.Value), Nothing)
                                    End If
                                ElseIf String.Compare(PropertyInfo.Name, "ParentID") = 0 Then
                                    If hdnContactID.Value <> "" Then
                                        PropertyInfo.SetValue(objModuleControl, guidContactID, Nothing)
                                    End If
                                ElseIf String.Compare(PropertyInfo.Name, "ParentTypeID") = 0 Then
                                    ' Controls that expose ParentID and ParentTypeID receive the
                                    ' contact's ID paired with the contact parent type 2.
                                    PropertyInfo.SetValue(objModuleControl, 2, Nothing)
                                ElseIf String.Compare(PropertyInfo.Name, "CustomTabID") = 0 Then
                                    PropertyInfo.SetValue(objModuleControl, intCustomTabID, Nothing)
                                ElseIf String.Compare(PropertyInfo.Name, "ConnectionString") = 0 Then
                                    PropertyInfo.SetValue(objModuleControl, strConnect, Nothing)
                                ElseIf String.Compare(PropertyInfo.Name, "Region") = 0 Then
                                    PropertyInfo.SetValue(objModuleControl, oGlobalSettings.Region, Nothing)

                                End If

                            Catch
                            End Try
                        Next

                        ' The spacer cell is added first, so it ends up at intColumnIndex - 1,
                        ' immediately before the tab cell.
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells.Add(New HtmlTableCell)
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex - 1).Attributes("class") = "mditabspacer"
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex - 1).Width = "1"
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex - 1).NoWrap = True
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex - 1).InnerHtml = "<div class=" & Chr(34) & "mditabdivspacer" & Chr(34) & "></div>"
                        If hdnContactID.Value = "" Then tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex - 1).Visible = False

                        'Set tab name.
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells.Add(New HtmlTableCell)
                        ' The tab cell ID "tabs1_N" and the layer ID "Layer1_N" share the same N,
                        ' which is also passed to CmdOnTabChange and the hover handlers. This
                        ' pairs each tab with its layer on the client.
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex).ID = "tabs1_" & intMaxTopTabs
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex).Attributes("class") = "mditaboff"
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex).Attributes("onclick") = "CmdOnTabChange(1, " & intMaxTopTabs & ");"
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex).Attributes("onmouseover") = "top_tab_over(this, " & intMaxTopTabs & ");"
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex).Attributes("onmouseout") = "top_tab_out(this, " & intMaxTopTabs & ");"
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex).NoWrap = True
                        ' The title attribute receives the HTML-decoded tab name, while the cell
                        ' body receives the stored name as markup.
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex).Attributes("title") = Server.HtmlDecode(CStr(objCustomControlDR("TabName")))
                        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex).InnerHtml = CStr(objCustomControlDR("TabName"))
                        If hdnContactID.Value = "" Then tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex).Visible = False

                        'Create Layer.
                        GenericControl = New HtmlGenericControl()
                        ' Each control is wrapped in its own relatively positioned layer, and the
                        ' layer is appended to ContentsLayer1 in the same order as the tabs.
                        GenericControl.ID = "Layer1_" & intMaxTopTabs
                        GenericControl.Attributes("style") = " LEFT: 0px; POSITION: relative; TOP: 0px;"
                        GenericControl.Controls.Add(objModuleControl)
                        ContentsLayer1.Controls.Add(GenericControl)
                    End If
                    i = i + 1
                Loop
            End If 'Custom Control Validation.
        End If

        'Add spacer here.
        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells.Add(New HtmlTableCell)
        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex + 1).Attributes("class") = "mditabnone"
        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex + 1).Align = "left"
        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex + 1).VAlign = "top"
        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex + 1).Width = "100%"
        tblTopTabs.Rows(tblTopTabs.Rows.Count - 1).Cells(intColumnIndex + 1).InnerHtml = "&nbsp;"

    End Sub

    ''' <summary>
    ''' Runs after Init has built any custom tabs. Its order matters: security check, date tools,
    ''' then either loading or saving, then lists, title and menu, and finally data binding.
    ''' </summary>
    Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim strTimezone As String = String.Empty
        Dim strCulture As String = String.Empty

        'Security check
        objSecurityCheck.ConnectionString = strConnect

        ' Response.Redirect ends the request by aborting the thread, so a failed check never
        ' reaches the code below.
        If Not objSecurityCheck.RunCheck Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")

        Else
            objSecurityProfile.ConnectionString = strConnect
            ' The security profile is bound to the user held in Session("HD_USER"). Every later
            ' permission check uses this object.
            objSecurityProfile.UserID = CType(Session("HD_USER"), UserDetails).UserID
        End If

        'Initialise the Date Format Tools, annoying but has to be done
        objDateFormatTools = New DateFormatTools(strConnect)
        hshSystemLabels = oGlobalSettings.SysLabels
        objDateFormatTools.Region = oGlobalSettings.Region

        'Add additional javascript code
        If oGlobalSettings.EnableCustomScripts Then
            Dim CustomControlLiteral As New LiteralControl
            CustomControlLiteral.Text = "<script type=" & Chr(34) & "text/javascript" & Chr(34) & " src=" & Chr(34) & "../../scripts/custom_manage_contact.js" & Chr(34) & "></script>"

            Page.Header.Controls.Add(CustomControlLiteral)
        End If

        'Check if coming from assets.
        If IsNumeric(Request.QueryString("ContactMode")) Then
            If CInt(Request.QueryString("ContactMode")) = 1 Then
                hdnContactMode.Value = "1"
            End If
        End If

        If Not Page.IsPostBack Then
            'Populate info.
            If Request.QueryString("OrganizationID") <> "" Then
                hdnOrganizationID.Value = Request.QueryString("OrganizationID")

                'Get organization name.
                GetOrganizationName()
            Else
                hdnOrganizationID.Value = ""

            End If

            'Get location details.
            If Request.QueryString("ContactID") <> "" Then
                hdnContactID.Value = Request.QueryString("ContactID")
                guidContactID = New Guid(hdnContactID.Value)

                ' Get_ContactDetails fills the form fields even when it returns False. A False
                ' result only clears the hidden ID, so the rest of the request treats the page as
                ' a new record.
                If Get_ContactDetails() Then
                    strTimezone = objContactDetails.Timezone
                    strCulture = objContactDetails.Culture

                    GetContactPhoto()
                    Get_ContactOrganizationInfo()

                    'Group Owner
                    GetGroupOwner()

                    'Address Details
                    Get_BusinessAddress()
                    Get_HomeAddress()
                    ' Timezone and culture lists are built only on a first request. Each one
                    ' pre-selects the contact's stored value, or nothing when the value is "" for
                    ' a new record.
                    Set_Timezones(strTimezone)
                    Set_Cultures(strCulture)
                Else
                    'Record does not exist!
                    hdnContactID.Value = ""
                End If
            Else
                'New record
                hdnContactID.Value = ""

                Set_Timezones("")
                Set_Cultures("")
            End If

            'Set Group Owner.
            If hdnGroupOwnerIDList.Value = "" Or hdnGroupOwnerIDList.Value = "0" Then
                hdnGroupOwnerIDList.Value = CStr(intDefaultSecurityProfileID)
                GetGroupOwner()
            End If

            ' The security check reads hdnGroupOwnerIDList, so it must follow the loading above.
            ' The lock check follows it and may also switch the page to read-only.
            CheckSecurityProfile()
            CheckRecordLocked()
            Get_CategoryClassifications()

            'Audit:  Contact Details View
            If oGlobalSettings.UserAccessAudit Then
                Dim strTempAudit As String = String.Empty

                strTempAudit = "velveRex Contact Viewing" & ControlChars.Cr
                strTempAudit = strTempAudit & "ContactID: " & objContactDetails.ContactID.ToString & ControlChars.Cr
                strTempAudit = strTempAudit & "First Name: " & objContactDetails.FirstName & ControlChars.Cr
                strTempAudit = strTempAudit & "Middle Name: " & objContactDetails.MiddleName & ControlChars.Cr
                strTempAudit = strTempAudit & "Last Name: " & objContactDetails.LastName & ControlChars.Cr
                strTempAudit = strTempAudit & "Organization: " & objBusinessDetails.Name1 & ControlChars.Cr

                objSecurityCheck.SetUserAccessAudit(objSecurityCheck.UserID, -1, 11, 0, 0, strTempAudit)
            End If
        Else
            ' blnReload stays True only when no contact ID was posted, meaning a new contact.
            ' After saving, the page redirects to itself with the new ID so that later requests
            ' take the first-load path.
            Dim blnReload As Boolean = True
            'Save Details.
            guidContactID = Nothing
            If hdnContactID.Value <> "" Then
                guidContactID = New Guid(hdnContactID.Value)
                blnReload = False
            End If
            If hdnOrganizationID.Value <> "" Then
                guidOrganizationID = New Guid(hdnOrganizationID.Value)
            End If

            ' Access is re-checked against the owners stored in the database rather than the
            ' posted hidden list. The check can redirect away or set hdnReadonly to 1 before the
            ' save below.
            CheckPostedRecordAccess()

            ' hdnReadonly must hold a numeric string here, because CInt converts it. Any value
            ' other than 1 lets the save go ahead.
            If CInt(hdnReadonly.Value) <> 1 Then

                'Save Photo Image
                If IsNumeric(hdnDPhoto.Value) = True Then
                    If CInt(hdnDPhoto.Value) = 1 Then
                        DeleteContactPhoto()
                        hdnDPhoto.Value = ""
                    End If
                End If

                ' The save order is fixed. The contact details come first because they supply
                ' guidContactID for everything after. The business address must precede the
                ' organization link because it supplies guidAddressID. The photo and categories
                ' are then re-read for display.
                Save_ContactDetails()
                Save_CategoryClassifications()
                Save_BusinessAddress()
                Save_ContactOrganizationInfo()
                Save_HomeAddress()
                GetContactPhoto()

                Get_CategoryClassifications()
                'Resave Group Owner.
                GetGroupOwner()

                'Audit:  Contact Details Saved
                If oGlobalSettings.UserAccessAudit Then
                    Dim strTempAudit As String = String.Empty

                    strTempAudit = "velveRex Contact Saved" & ControlChars.Cr
                    strTempAudit = strTempAudit & "ContactID: " & objContactDetails.ContactID.ToString & ControlChars.Cr
                    strTempAudit = strTempAudit & "First Name: " & objContactDetails.FirstName & ControlChars.Cr
                    strTempAudit = strTempAudit & "Middle Name: " & objContactDetails.MiddleName & ControlChars.Cr
                    strTempAudit = strTempAudit & "Last Name: " & objContactDetails.LastName & ControlChars.Cr
                    strTempAudit = strTempAudit & "Organization: " & objBusinessDetails.Name1 & ControlChars.Cr

                    objSecurityCheck.SetUserAccessAudit(objSecurityCheck.UserID, -1, 11, 0, 0, strTempAudit)
                End If

            End If

            'Are we closing the window?
            If IsNumeric(hdnClose.Value) Then
                If CInt(hdnClose.Value) = 1 Then
                    UnlockRecord()
                End If
            End If

            If blnReload Then
                Dim strURL As String

                ' The redirect URL carries the contact ID assigned during Save_ContactDetails.
                strURL = "ManageContact.aspx?ContactID=" & hdnContactID.Value
                If hdnContactMode.Value = "1" Then
                    strURL = strURL & "&ContactMode=1"
                End If
                Response.Redirect(strURL)
            End If
        End If

        ' The lists are rebuilt on both paths, and each is cleared first. They must run after the
        ' load or save above, because they read the int…ID and strB/strH fields those methods set.
        Setup_ClassificationLevels()
        Setup_Rating()
        Setup_Gender()
        Setup_MaritalStatus()
        Setup_PrimaryCategory()
        Setup_SecondaryCategory()
        Setup_ContactMethods()
        Setup_ContactType()
        Setup_Countries()
        Setup_States()

        ' The title is built from the form fields, for example "Ann Lee (Acme)" with no middle
        ' name. The related-record markers are only computed for an existing contact.
        If hdnContactID.Value <> "" Then
            strPageTitle = txtFirstName.Value & " "
            If txtMiddleName.Value <> "" Then
                strPageTitle = strPageTitle & txtMiddleName.Value & " "
            End If
            strPageTitle = strPageTitle & txtLastName.Value
            If hdnOrganization.Value <> "" Then
                strPageTitle = strPageTitle & " (" & hdnOrganization.Value & ")"
            End If
            RecordCount()
        End If

        ' The helper objects are released here; BuildMenu and DataBind below do not use them.
        objSecurityCheck = Nothing
        objSecurityProfile = Nothing
        objDateFormatTools = Nothing

        'Check for read only.
        If CInt(hdnReadonly.Value) = 1 Then
            strPageTitle = strPageTitle & " - READONLY"
        End If
        BuildMenu()

        ' Evaluates the page's data-binding expressions against the public fields set above and
        ' binds child controls such as gvDocuments, whose source RecordCount assigned.
        Page.DataBind()

    End Sub

#Region "Menu"
    ''' <summary>
    ''' Loads the menu user control and hands it the whole general menu XML as a string. The XML
    ''' file is found relative to the physical path of this page.
    ''' </summary>
    Sub BuildMenu()
        Dim Menu As UserControl = DirectCast(LoadControl("~/Controls/versaMenu/VersaMenuControl.ascx"), UserControl)
        Menu.ID = "VCRMGM1"

        Dim gstrXMLFile As String = Request.PhysicalPath
        Dim xmlDoc As New XmlDocument()
        ' Everything up to and including the last backslash of the page path is kept. For example,
        ' "C:\site\crm\ManageContact.aspx" gives "C:\site\crm\menus\general_Menu.xml".
        xmlDoc.Load(Left(gstrXMLFile, InStrRev(gstrXMLFile, "\")) & "menus\general_Menu.xml")
        Dim nList As XmlNodeList = xmlDoc.GetElementsByTagName("MenuItem")

        DirectCast(Menu, AlreRen.versaMenuDN2.versaMenuControl).xmlDoc = xmlDoc.OuterXml
        Menu.Visible = True
        plc1.Controls.Add(Menu)
    End Sub
#End Region
#Region "Record Locking and Counts"

    ''' <summary>
    ''' Implements a simple record lock in RecordLockedBy, where 0 or NULL means unlocked. A lock
    ''' held by another user makes the page read-only. An unlocked record is claimed for the current
    ''' user. A lock already held by the current user is left as it is.
    ''' </summary>
    Sub CheckRecordLocked()

        If hdnContactID.Value <> "" Then
            strSQL = "Select RecordLockedBy From tbl_VCRMContact " & _
                " WHERE (RecordLockedBy IS NOT NULL AND RecordLockedBy <> 0) AND (ContactID = '" & hdnContactID.Value & "')"

            Dim strSQLUpdate As String
            Dim objDatabase As New SqlDatabase(strConnect)
            Dim dsLockInfo As New DataSet

            dsLockInfo = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)
            ' A row comes back only when the record is locked, so an empty result means the record
            ' is free and the update below claims it.
            If dsLockInfo.Tables(0).Rows.Count > 0 Then
                If CInt(dsLockInfo.Tables(0).Rows(0).Item("RecordLockedBy")) <> CType(Session("HD_USER"), UserDetails).UserID Then
                    hdnReadonly.Value = "1"
                End If
            Else
                strSQLUpdate = "Update tbl_VCRMContact Set RecordLockedBy = " & CType(Session("HD_USER"), UserDetails).UserID & _
                    " WHERE ContactID = '" & hdnContactID.Value & "'"
                objDatabase.ExecuteNonQuery(CommandType.Text, strSQLUpdate)
            End If
            dsLockInfo.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' The RecordLockedBy condition makes this release only a lock held by the current user; a lock
    ''' taken by someone else survives.
    ''' </summary>
    Sub UnlockRecord()

        If hdnContactID.Value <> "" Then
            Dim objDatabase As New SqlDatabase(strConnect)

            strSQL = "Update tbl_VCRMContact Set RecordLockedBy = 0" & _
                " WHERE ContactID = '" & hdnContactID.Value & "' AND RecordLockedBy = " & CType(Session("HD_USER"), UserDetails).UserID
            objDatabase.ExecuteNonQuery(CommandType.Text, strSQL)
        End If
    End Sub


    ''' <summary>
    ''' Returns True only when the contact exists and its CreatedBy equals the session user, and
    ''' False whenever hdnContactID is empty.
    ''' </summary>
    Function UserCreated() As Boolean
        Dim blnReturn As Boolean = False

        If hdnContactID.Value <> "" Then

            strSQL = "Select CreatedBy From tbl_VCRMContact Where " & _
                "ContactID = '" & hdnContactID.Value & "' And CreatedBy = " & CType(Session("HD_USER"), UserDetails).UserID


            Dim objDatabase As New SqlDatabase(strConnect)
            Dim objDR As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

            If objDR.Read Then
                blnReturn = True

            End If
            objDR.Close()
        End If

        Return blnReturn

    End Function

    ''' <summary>
    ''' Every query here checks only whether at least one row exists and sets the matching marker to
    ''' "*". The markers are set, never reset, within a request. AddressNumber &gt; 2 leaves out the
    ''' business (1) and home (2) addresses that this page edits itself.
    ''' </summary>
    Sub RecordCount()

        strSQL = "Select AddressID From tbl_VCRMAddresses  Where ParentID = '" & hdnContactID.Value & "' And ParentTypeID = 2 And AddressNumber > 2"

        Dim objDatabase As New SqlDatabase(strConnect)

        Dim objDR As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        If objDR.Read Then
            strAddressCount = "*"
        End If
        objDR.Close()

        ' Extra organization links are counted through their addresses: business type 1 with an
        ' address number above 2.
        strSQL = "Select OrganizationID From tbl_VCRMContactOrganization " & _
                " INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.AddressID = tbl_VCRMContactOrganization.AddressID " & _
                " Where ContactID = '" & hdnContactID.Value & "' And AddressTypeID = 1 And AddressNumber > 2"

        objDR = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)


        If objDR.Read Then
            strOrganizationCount = "*"
        End If
        objDR.Close()

        ' The contact's mailing address supplies three e-mail addresses. Any correspondence that
        ' names this contact, or that mentions one of those addresses in From, To, Cc or Bcc, sets
        ' the correspondence marker.
        Dim objAddressDetails As New AddressDetails
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = New Guid(hdnContactID.Value)
        objAddressDetails.ParentTypeID = 2
        objAddressDetails.IsMailingAddress = True

        objAddressDetails.Get_AddressDetails()

        strSQL = "Select CorrespondenceID From tbl_VCRMCorrespondence WHERE " & _
                "(ContactID = '" & hdnContactID.Value & "') OR " & _
                "(MailFrom LIKE '%" & Replace(objAddressDetails.EmailAddress1, "'", "''") & "%') OR (MailFrom LIKE '%" & Replace(objAddressDetails.EmailAddress2, "'", "''") & "%') OR (MailFrom LIKE '%" & Replace(objAddressDetails.EmailAddress3, "'", "''") & "%') OR " & _
                "(MailTo LIKE '%" & Replace(objAddressDetails.EmailAddress1, "'", "''") & "%') OR (MailTo LIKE '%" & Replace(objAddressDetails.EmailAddress2, "'", "''") & "%') OR (MailTo LIKE '%" & Replace(objAddressDetails.EmailAddress3, "'", "''") & "%') OR " & _
                "(MailCc LIKE '%" & Replace(objAddressDetails.EmailAddress1, "'", "''") & "%') OR (MailCc LIKE '%" & Replace(objAddressDetails.EmailAddress2, "'", "''") & "%') OR (MailCc LIKE '%" & Replace(objAddressDetails.EmailAddress3, "'", "''") & "%') OR " & _
                "(MailBcc LIKE '%" & Replace(objAddressDetails.EmailAddress1, "'", "''") & "%') OR (MailBcc LIKE '%" & Replace(objAddressDetails.EmailAddress2, "'", "''") & "%') OR (MailBcc LIKE '%" & Replace(objAddressDetails.EmailAddress3, "'", "''") & "%')"

        Dim objDR1 As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        If objDR1.Read Then
            strCorrespondenceCount = "*"
        End If
        objDR1.Close()
        objAddressDetails = Nothing

        strSQL = "Select NoteID From tbl_VCRMNotes  Where ParentID = '" & hdnContactID.Value & "' And ParentTypeID = 2"

        Dim objDR2 As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        If objDR2.Read Then
            strNotesCount = "*"
        End If
        objDR2.Close()

        strSQL = "Select ContractID From tbl_VCRMContracts  Where ContactID = '" & hdnContactID.Value & "'"

        Dim objDR4 As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        If objDR4.Read Then
            strContractCount = "*"
        End If
        objDR4.Close()

        strSQL = "Select CallID From tbl_Calls  Where ContactIDGUID = '" & hdnContactID.Value & "'"

        Dim objDR5 As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        If objDR5.Read Then
            strCaseCount = "*"
        End If
        objDR5.Close()

        strSQL = "Select AssetID From tbl_VersaAssets  Where ContactIDGUID = '" & hdnContactID.Value & "'"

        Dim objDR6 As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        If objDR6.Read Then
            strAssetCount = "*"
        End If
        objDR6.Close()

        strSQL = "SELECT DocumentID FROM tbl_VCRMDocuments  Where ContactID = '" & hdnContactID.Value & "'"

        Dim objDR7 As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        If objDR7.Read Then
            strDocumentCount = "*"
        End If
        objDR7.Close()

        'The documents, listed on their tab with the folder each is in.
        Dim objDBCommandWrapper As System.Data.Common.DbCommand = objDatabase.GetSqlStringCommand("SELECT d.DocumentID, d.TypeID, d.Title, d.Filename, f.Title AS Folder FROM tbl_VCRMDocuments d " &
            "LEFT OUTER JOIN tbl_VCRMDocuments f ON f.DocumentID = d.ParentID WHERE d.ContactID = @ContactID ORDER BY ISNULL(f.Title, d.Title), d.TypeID, d.Title")
        objDatabase.AddInParameter(objDBCommandWrapper, "ContactID", SqlDbType.UniqueIdentifier, New Guid(hdnContactID.Value))
        ' Only the data source is set here; the Page.DataBind call at the end of Page_Load
        ' performs the binding.
        gvDocuments.DataSource = objDatabase.ExecuteDataSet(objDBCommandWrapper)

    End Sub

#End Region

#Region "Contact subs"

    ''' <summary>
    ''' For an existing record, the user must belong to one of the record's group owners and be
    ''' allowed to view it; view-only rights set hdnReadonly to 1. For a new record, the user must
    ''' have a profile, belong to it and be allowed to edit. Every refusal redirects with error
    ''' 1002.
    ''' </summary>
    Sub CheckSecurityProfile()
        If hdnContactID.Value <> "" Then
            'Check if user in Security Group
            If Not objSecurityProfile.UserInSecurityGroup(hdnGroupOwnerIDList.Value) Then
                Response.Redirect("crm_denied.aspx?errorid=1002")
                Exit Sub
            End If

            'Check Permissions
            If objSecurityProfile.CanViewRecords = True And objSecurityProfile.CanEditRecords = False Then
                hdnReadonly.Value = "1"
                Exit Sub
            ElseIf objSecurityProfile.CanViewRecords = False Then
                'Can't view so denied!
                Response.Redirect("crm_denied.aspx?errorid=1002")
            End If
        Else
            Dim strSecurityProfile As String = ""

            'Check if user is in a profile.
            strSecurityProfile = objSecurityProfile.UserHasSecurityGroup()
            ' An empty profile string means the user has no security group at all, so creating a
            ' contact is refused.
            If strSecurityProfile = "" Then
                'New record or record doesn't exist - if it doesn't exist then how did they get here?
                Response.Redirect("crm_denied.aspx?errorid=1002")
                Exit Sub
            End If

            'If they have a Security Profile then check if user in Security Group
            If Not objSecurityProfile.UserInSecurityGroup(strSecurityProfile) Then
                Response.Redirect("crm_denied.aspx?errorid=1002")
                Exit Sub
            End If

            'Check Permissions
            If Not objSecurityProfile.CanEditRecords Then
                'Can't create so denied!
                Response.Redirect("crm_denied.aspx?errorid=1002")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Unlike CheckSecurityProfile, this reads the owner list stored for the record, so a changed
    ''' hidden field cannot widen access. Stored owners that are empty or "0" fall back to the
    ''' default profile, mirroring the first-load rule. A new record is checked with the creation
    ''' rules.
    ''' </summary>
    Private Sub CheckPostedRecordAccess()
        'Applies the record access rules on postback using the group owners stored for the record
        If hdnContactID.Value <> "" Then
            Dim strOwnerIDList As String = CStr(objSecurityProfile.GetCRMRecordSecurityProfiles(2, guidContactID))
            If strOwnerIDList = "" Or strOwnerIDList = "0" Then
                strOwnerIDList = CStr(intDefaultSecurityProfileID)
            End If
            ' OrElse skips the view check once group membership has already failed. Either failure
            ' denies access, while edit rights decide only between read-only and editable.
            If Not objSecurityProfile.UserInSecurityGroup(strOwnerIDList) OrElse Not objSecurityProfile.CanViewRecords Then
                Response.Redirect("crm_denied.aspx?errorid=1002")
            ElseIf Not objSecurityProfile.CanEditRecords Then
                hdnReadonly.Value = "1"
            End If
        Else
            CheckSecurityProfile()
        End If
    End Sub

    ''' <summary>
    ''' Sets hdnOrganization to the organization's Name1 when a row matches, and otherwise leaves
    ''' the field unchanged.
    ''' </summary>
    Sub GetOrganizationName()
        strSQL = "Select Name1 From tbl_VCRMOrganization Where OrganizationID = @OrganizationID"

        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objDBCommandWrapper As System.Data.Common.DbCommand = objDatabase.GetSqlStringCommand(strSQL)
        ' The ID is passed as a parameter, not concatenated, and is sent as text for comparison
        ' with OrganizationID.
        objDatabase.AddInParameter(objDBCommandWrapper, "OrganizationID", SqlDbType.NVarChar, hdnOrganizationID.Value)
        Dim objDR As SqlDataReader = CType(objDatabase.ExecuteReader(objDBCommandWrapper), SqlDataReader)

        If objDR.Read Then
            hdnOrganization.Value = CType(objDR.Item("Name1"), String)

        End If
        objDR.Close()
        objDR = Nothing
    End Sub

    ''' <summary>
    ''' The return value is whatever objContactDetails.Get_ContactDetails reports. The form is
    ''' filled from the object in every case, so a missing record leaves defaults in the fields.
    ''' </summary>
    Function Get_ContactDetails() As Boolean

        objContactDetails.ConnectionString = strConnect
        objContactDetails.ContactID = guidContactID
        Get_ContactDetails = objContactDetails.Get_ContactDetails

        txtUsername.Value = objContactDetails.Username
        ' The stored password never reaches the page; a placeholder fills the box, and
        ' Save_ContactDetails re-encrypts only when hdnPWDChange is "1".
        txtPassword.Value = "dummypassword"
        chkLogon.Checked = objContactDetails.CanLogon
        chkManageProfile.Checked = objContactDetails.CanManageProfile
        txtSupportEmail.Value = objContactDetails.SupportEmail
        txtSupportSubject.Value = objContactDetails.SupportSubject
        txtSalutation.Value = objContactDetails.Salutation
        txtFirstName.Value = objContactDetails.FirstName
        txtMiddleName.Value = objContactDetails.MiddleName
        txtLastName.Value = objContactDetails.LastName
        txtKnownAs.Value = objContactDetails.KnownAs
        txtPostnominals.Value = objContactDetails.Postnominals
        ' 0001-01-01 is the default Date value, so an unset birthday, anniversary or maintenance
        ' date leaves its text box blank instead of showing that date.
        If Format(objContactDetails.Birthday, "yyyy-MM-dd") <> "0001-01-01" Then
            txtBirthday.Value = objDateFormatTools.DisplayShortFormat(objContactDetails.Birthday, True)
        End If
        If Format(objContactDetails.Anniversary, "yyyy-MM-dd") <> "0001-01-01" Then
            txtAnniversary.Value = objDateFormatTools.DisplayShortFormat(objContactDetails.Anniversary, True)
        End If
        txtNotes.Text = objContactDetails.Notes

        ' These IDs are only stored in fields here; the Setup_ methods later mark the matching
        ' dropdown items.
        intGenderID = objContactDetails.GenderID
        intMaritalID = objContactDetails.MaritalID
        intRatingID = objContactDetails.RatingID
        txtSpousesName.Value = objContactDetails.SpousesName
        intContactMethodID = objContactDetails.ContactMethodID
        intContactTypeID = objContactDetails.ContactTypeID

        If Format(objContactDetails.ScheduledMaintenance, "yyyy-MM-dd") <> "0001-01-01" Then
            txtDate.Value = objDateFormatTools.DisplayFormat(objContactDetails.ScheduledMaintenance, True)
        End If
        txtInstructions.Text = objContactDetails.ScheduledMaintenanceNotes
        chkTrackName.Checked = objContactDetails.TrackName
        chkTrackJob.Checked = objContactDetails.TrackJob
        ' Each Do-Not flag sets exactly one radio button of its pair, so one button per channel
        ' always shows as checked.
        If objContactDetails.DoNotEMail Then
            radNEmail.Checked = True
        Else
            radAEmail.Checked = True
        End If
        If objContactDetails.DoNotMail Then
            radNMail.Checked = True
        Else
            radAMail.Checked = True
        End If
        If objContactDetails.DoNotPhone Then
            radNPhone.Checked = True
        Else
            radAPhone.Checked = True
        End If
        If objContactDetails.DoNotFax Then
            radNFax.Checked = True
        Else
            radAFax.Checked = True
        End If

        'Security
        Dim strSecurityList As String

        ' The stored group owner list, as comma-separated profile IDs, goes to the hidden field
        ' that CheckSecurityProfile and GetGroupOwner read.
        strSecurityList = objSecurityProfile.GetCRMRecordSecurityProfiles(2, guidContactID)
        hdnGroupOwnerIDList.Value = strSecurityList

    End Function

    ''' <summary>
    ''' The stored contact is loaded first, so any properties the form does not set keep their
    ''' stored values when Set_ContactDetails writes the record back.
    ''' </summary>
    Sub Save_ContactDetails()

        objContactDetails.ConnectionString = strConnect
        objContactDetails.ContactID = guidContactID
        objContactDetails.Get_ContactDetails()

        objContactDetails.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
        objContactDetails.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID

        'Security
        objContactDetails.Username = txtUsername.Value
        objContactDetails.CanLogon = chkLogon.Checked
        objContactDetails.CanManageProfile = chkManageProfile.Checked
        objContactDetails.SupportEmail = txtSupportEmail.Value
        objContactDetails.SupportSubject = txtSupportSubject.Value

        ' Item 0 of these two lists is the placeholder with value "", so leaving either unselected
        ' saves an empty timezone or culture.
        objContactDetails.Timezone = lstTimezone.Items(lstTimezone.SelectedIndex).Value
        objContactDetails.Culture = lstCulture.Items(lstCulture.SelectedIndex).Value

        If hdnPWDChange.Value = "1" Then
            ' The password is only replaced when the client marked it as changed; otherwise the
            ' placeholder text from Get_ContactDetails is never saved.
            objContactDetails.Password = objCRMUtils.EncryptString(txtPassword.Value, "")
        End If

        objContactDetails.Salutation = txtSalutation.Value
        objContactDetails.FirstName = txtFirstName.Value
        objContactDetails.MiddleName = txtMiddleName.Value
        objContactDetails.LastName = txtLastName.Value
        objContactDetails.KnownAs = txtKnownAs.Value
        objContactDetails.Postnominals = txtPostnominals.Value
        objContactDetails.RatingID = CInt(selRating.Items(selRating.SelectedIndex).Value)
        objContactDetails.GenderID = CInt(selGender.SelectedItem.Value)
        objContactDetails.MaritalID = CInt(selMaritalStatus.SelectedItem.Value)
        ' A blank date box saves Nothing, which is the same 0001-01-01 default that
        ' Get_ContactDetails treats as unset. Any other text goes through CorrectFormat and then
        ' CDate, and CDate throws if the result is not a date.
        If txtAnniversary.Value <> "" Then
            objContactDetails.Anniversary = CDate(objDateFormatTools.CorrectFormat(txtAnniversary.Value, True))
        Else
            objContactDetails.Anniversary = Nothing
        End If
        If txtBirthday.Value <> "" Then
            objContactDetails.Birthday = CDate(objDateFormatTools.CorrectFormat(txtBirthday.Value, True))
        Else
            objContactDetails.Birthday = Nothing
        End If
        objContactDetails.SpousesName = txtSpousesName.Value
        objContactDetails.Notes = txtNotes.Text
        objContactDetails.ContactTypeID = CInt(selContactType.Items(selContactType.SelectedIndex).Value)
        objContactDetails.ContactMethodID = CInt(selPreferred.Items(selPreferred.SelectedIndex).Value)

        objContactDetails.DoNotEMail = radNEmail.Checked
        objContactDetails.DoNotMail = radNMail.Checked
        objContactDetails.DoNotFax = radNFax.Checked
        objContactDetails.DoNotPhone = radNPhone.Checked
        objContactDetails.TrackName = chkTrackName.Checked
        objContactDetails.TrackJob = chkTrackJob.Checked
        If txtDate.Value <> "" Then
            objContactDetails.ScheduledMaintenance = CDate(objDateFormatTools.CorrectFormat(txtDate.Value, True))
        Else
            objContactDetails.ScheduledMaintenance = Nothing
        End If
        objContactDetails.ScheduledMaintenanceNotes = txtInstructions.Text
        ' After this call the object holds the record's ID. For a new contact the guidContactID
        ' passed in was Guid.Empty.
        objContactDetails.Set_ContactDetails()

        ' The saved ID is written back to the hidden field, which the category, address, photo and
        ' redirect steps that follow all rely on.
        guidContactID = objContactDetails.ContactID
        hdnContactID.Value = guidContactID.ToString

        ' The saved selections are copied back so the Setup_ lists rebuilt later in Page_Load show
        ' what was just saved.
        intRatingID = objContactDetails.RatingID
        intGenderID = objContactDetails.GenderID
        intMaritalID = objContactDetails.MaritalID
        intContactMethodID = objContactDetails.ContactMethodID
        intContactTypeID = objContactDetails.ContactTypeID

        'Save Security Profile
        objSecurityProfile.SetCRMRecordSecurityProfile(2, guidContactID, hdnGroupOwnerIDList.Value)

        ' The photo is saved last, because its insert takes the contact ID from hdnContactID,
        ' which was set just above.
        SaveContactPhoto()

    End Sub

    ''' <summary>
    ''' Writes the contact's organization link number 1 as the primary one, pointing at the business
    ''' address saved just before. A typed organization name is stored only when no organization ID
    ''' was chosen.
    ''' </summary>
    Sub Save_ContactOrganizationInfo()


        objBusinessDetails.ConnectionString = strConnect
        objBusinessDetails.ContactID = guidContactID
        objBusinessDetails.OrganizationNumber = 1

        ' guidOrganizationID is set from hdnOrganizationID in Page_Load; when that field is empty
        ' it stays Guid.Empty.
        objBusinessDetails.OrganizationID = guidOrganizationID
        If hdnOrganizationID.Value = "" Then
            objBusinessDetails.Name1 = hdnOrganization.Value
        End If

        objBusinessDetails.IsPrimaryOrganization = True
        objBusinessDetails.AddressID = guidAddressID

        objBusinessDetails.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
        objBusinessDetails.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID

        objBusinessDetails.JobTitle = txtJobTitle.Value
        objBusinessDetails.EmployeeID = hdnEmployeeID.Value
        objBusinessDetails.AssistantName = hdnAssistantName.Value
        objBusinessDetails.AssistantPhone = hdnAssistantPhone.Value
        objBusinessDetails.ManagerName = hdnManagerName.Value
        objBusinessDetails.ManagerPhone = hdnManagerPhone.Value

        objBusinessDetails.OrganizationLevel1 = hdnOrgLevel1.Value
        objBusinessDetails.OrganizationLevel2 = hdnOrgLevel2.Value
        objBusinessDetails.OrganizationLevel3 = hdnOrgLevel3.Value
        objBusinessDetails.OrganizationLevel4 = hdnOrgLevel4.Value

        ' The maintenance date and notes are shared form fields, so the same values are written to
        ' the contact, both addresses and this link.
        If txtDate.Value <> "" Then
            objBusinessDetails.ScheduledMaintenance = CDate(objDateFormatTools.CorrectFormat(txtDate.Value, True))
        Else
            objBusinessDetails.ScheduledMaintenance = Nothing
        End If
        objBusinessDetails.ScheduledMaintenanceNotes = txtInstructions.Text
        objBusinessDetails.SetContactOrganization()

    End Sub

    ''' <summary>
    ''' Fills the organization fields from link number 1. An empty organization ID leaves
    ''' hdnOrganizationID as it was, so an organization from the query string is kept.
    ''' </summary>
    Sub Get_ContactOrganizationInfo()

        objBusinessDetails.ConnectionString = strConnect
        objBusinessDetails.ContactID = guidContactID
        objBusinessDetails.OrganizationNumber = 1

        objBusinessDetails.GetContactOrganization()

        If Not objBusinessDetails.OrganizationID.Equals(Guid.Empty) Then
            hdnOrganizationID.Value = objBusinessDetails.OrganizationID.ToString
        End If

        hdnOrganization.Value = objBusinessDetails.Name1
        hdnAddressID.Value = objBusinessDetails.AddressID.ToString

        txtJobTitle.Value = objBusinessDetails.JobTitle
        hdnEmployeeID.Value = objBusinessDetails.EmployeeID
        hdnOrgLevel1.Value = objBusinessDetails.OrganizationLevel1
        hdnOrgLevel2.Value = objBusinessDetails.OrganizationLevel2
        hdnOrgLevel3.Value = objBusinessDetails.OrganizationLevel3
        hdnOrgLevel4.Value = objBusinessDetails.OrganizationLevel4
        hdnAssistantName.Value = objBusinessDetails.AssistantName
        hdnAssistantPhone.Value = objBusinessDetails.AssistantPhone
        hdnManagerName.Value = objBusinessDetails.ManagerName
        hdnManagerPhone.Value = objBusinessDetails.ManagerPhone

    End Sub

    ''' <summary>
    ''' Reads address number 1 of type 1, the business address. Its state and country IDs are kept
    ''' as strings for Setup_States and Setup_Countries to select.
    ''' </summary>
    Sub Get_BusinessAddress()

        Dim objAddressDetails As New AddressDetails
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidContactID
        objAddressDetails.ParentTypeID = 2
        objAddressDetails.AddressNumber = 1
        objAddressDetails.AddressTypeID = 1

        objAddressDetails.Get_AddressDetails()

        txtBStreet1.Value = objAddressDetails.Address1
        txtBStreet2.Value = objAddressDetails.Address2
        txtBStreet3.Value = objAddressDetails.Address3
        txtBCity.Value = objAddressDetails.City
        strBSelectedState = CStr(objAddressDetails.StateID)
        txtBPCode.Value = objAddressDetails.Zip
        strBSelectedCountry = CStr(objAddressDetails.CountryID)
        txtBPhone1.Value = objAddressDetails.Telephone1
        txtBPhone2.Value = objAddressDetails.Telephone2
        txtBPhone3.Value = objAddressDetails.Telephone3
        txtBFax1.Value = objAddressDetails.Fax1
        txtBFax2.Value = objAddressDetails.Fax2
        txtBEmail1.Value = objAddressDetails.EmailAddress1
        txtBEmail2.Value = objAddressDetails.EmailAddress2
        txtBEmail3.Value = objAddressDetails.EmailAddress3
        txtBWebURL.Value = objAddressDetails.WebSiteURL
        txtBFTP.Value = objAddressDetails.FTPSiteURL
        chkBMailingAddress.Checked = objAddressDetails.IsMailingAddress
        chkBPrivate.Checked = objAddressDetails.IsPrivate
        chkLinkOrganization.Checked = objAddressDetails.LinkToOrganization

    End Sub

    ''' <summary>
    ''' Reads address number 2 of type 2, the home address, which is filled the same way as the
    ''' business one apart from the organization link flag.
    ''' </summary>
    Sub Get_HomeAddress()

        Dim objAddressDetails As New AddressDetails
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidContactID
        objAddressDetails.ParentTypeID = 2
        objAddressDetails.AddressNumber = 2
        objAddressDetails.AddressTypeID = 2

        objAddressDetails.Get_AddressDetails()

        txtHStreet1.Value = objAddressDetails.Address1
        txtHStreet2.Value = objAddressDetails.Address2
        txtHStreet3.Value = objAddressDetails.Address3
        txtHCity.Value = objAddressDetails.City
        strHSelectedState = CStr(objAddressDetails.StateID)
        txtHPCode.Value = objAddressDetails.Zip
        strHSelectedCountry = CStr(objAddressDetails.CountryID)
        txtHPhone1.Value = objAddressDetails.Telephone1
        txtHPhone2.Value = objAddressDetails.Telephone2
        txtHPhone3.Value = objAddressDetails.Telephone3
        txtHFax1.Value = objAddressDetails.Fax1
        txtHFax2.Value = objAddressDetails.Fax2
        txtHEmail1.Value = objAddressDetails.EmailAddress1
        txtHEmail2.Value = objAddressDetails.EmailAddress2
        txtHEmail3.Value = objAddressDetails.EmailAddress3
        txtHWebURL.Value = objAddressDetails.WebSiteURL
        txtHFTP.Value = objAddressDetails.FTPSiteURL
        chkHMailingAddress.Checked = objAddressDetails.IsMailingAddress
        chkHPrivate.Checked = objAddressDetails.IsPrivate

    End Sub

    ''' <summary>
    ''' Fills the timezone list in offset order and then inserts the placeholder at index 0.
    ''' FindByValue returns Nothing for an unknown value, IndexOf then gives -1, and the selection
    ''' is left on the placeholder.
    ''' </summary>
    Sub Set_Timezones(ByVal strListValue As String)
        Dim intIndex As Integer = 0

        Dim objDatabase As New SqlDatabase(strConnect)

        strSQL = "SELECT TimezoneName, TimezoneLabel FROM tbl_Timezone ORDER BY TimezoneOffsetMinutes "

        Dim objDR As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        'Insert Check For Existing ID Match.
        Do While objDR.Read

            lstTimezone.Items.Add(New ListItem(CStr(objDR("TimezoneLabel")), CStr(objDR("TimezoneName"))))

        Loop
        objDR.Close()
        objDR = Nothing

        lstTimezone.DataBind()
        lstTimezone.Items.Insert(0, New ListItem("{ Select Below }", ""))

        If strListValue <> "" Then
            intIndex = lstTimezone.Items.IndexOf(lstTimezone.Items.FindByValue(strListValue))
            If intIndex <> -1 Then
                lstTimezone.SelectedIndex = intIndex
            End If
        End If

    End Sub

    ''' <summary>
    ''' The same as Set_Timezones for cultures, which are sorted by display name; an empty or
    ''' unknown value leaves the placeholder selected.
    ''' </summary>
    Sub Set_Cultures(ByVal strListValue As String)
        Dim intIndex As Integer = 0

        Dim objDatabase As New SqlDatabase(strConnect)

        strSQL = "SELECT Name, DisplayName FROM tbl_CultureInfo ORDER BY DisplayName "

        Dim objDR As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        'Insert Check For Existing ID Match.
        Do While objDR.Read

            lstCulture.Items.Add(New ListItem(CStr(objDR("DisplayName")), CStr(objDR("Name"))))

        Loop
        objDR.Close()
        objDR = Nothing

        lstCulture.DataBind()
        lstCulture.Items.Insert(0, New ListItem("{ Select Below }", ""))

        If strListValue <> "" Then
            intIndex = lstCulture.Items.IndexOf(lstCulture.Items.FindByValue(strListValue))
            If intIndex <> -1 Then
                lstCulture.SelectedIndex = intIndex
            End If
        End If

    End Sub

    ''' <summary>
    ''' Saves address number 1 of type 1 under the organization name. It then keeps the returned
    ''' AddressID for the organization link and the posted state and country for rebuilding the
    ''' lists.
    ''' </summary>
    Sub Save_BusinessAddress()

        Dim objAddressDetails As New AddressDetails
        objAddressDetails.ConnectionString = strConnect
        objAddressDetails.ParentID = guidContactID
        objAddressDetails.ParentTypeID = 2
        objAddressDetails.AddressNumber = 1
        objAddressDetails.AddressTypeID = 1

        objAddressDetails.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
        objAddressDetails.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID

        objAddressDetails.AddressName = hdnOrganization.Value
        objAddressDetails.IsMailingAddress = chkBMailingAddress.Checked
        objAddressDetails.IsPrivate = chkBPrivate.Checked
        objAddressDetails.Address1 = txtBStreet1.Value
        objAddressDetails.Address2 = txtBStreet2.Value
        objAddressDetails.Address3 = txtBStreet3.Value
        objAddressDetails.City = txtBCity.Value
        ' The state is read from the raw posted form value instead of the control's selection. The
        ' placeholder posts "0", and a missing or non-numeric value makes CInt throw.
        objAddressDetails.StateID = CInt(Request.Form("selBStates"))
        objAddressDetails.Zip = txtBPCode.Value
        objAddressDetails.CountryID = CInt(selBCountries.Items(selBCountries.SelectedIndex).Value)
        objAddressDetails.Telephone1 = txtBPhone1.Value
        objAddressDetails.Telephone2 = txtBPhone2.Value
        objAddressDetails.Telephone3 = txtBPhone3.Value
        objAddressDetails.Fax1 = txtBFax1.Value
        objAddressDetails.Fax2 = txtBFax2.Value
        objAddressDetails.EmailAddress1 = txtBEmail1.Value
        objAddressDetails.EmailAddress2 = txtBEmail2.Value
        objAddressDetails.EmailAddress3 = txtBEmail3.Value
        objAddressDetails.WebSiteURL = txtBWebURL.Value
        objAddressDetails.FTPSiteURL = txtBFTP.Value
        objAddressDetails.LinkToOrganization = chkLinkOrganization.Checked
        If txtDate.Value <> "" Then
            objAddressDetails.ScheduledMaintenance = CDate(objDateFormatTools.CorrectFormat(txtDate.Value, True))
        Else
            objAddressDetails.ScheduledMaintenance = Nothing
        End If

        objAddressDetails.Set_AddressDetails()

        guidAddressID = objAddressDetails.AddressID
        strBSelectedState = Request.Form("selBStates")
        strBSelectedCountry = selBCountries.Items(selBCountries.SelectedIndex).Value

    End Sub

    ''' <summary>
    ''' Saves address number 2 of type 2 under the fixed name "Alternate Primary". It has no
    ''' organization link flag, and no address ID is kept.
    ''' </summary>
    Sub Save_HomeAddress()

        Dim objAddressDetails As New AddressDetails
        objAddressDetails.ConnectionString = strConnect

        objAddressDetails.ParentID = guidContactID
        objAddressDetails.ParentTypeID = 2
        objAddressDetails.AddressNumber = 2
        objAddressDetails.AddressTypeID = 2

        objAddressDetails.CreatedBy = CType(Session("HD_USER"), UserDetails).UserID
        objAddressDetails.LastUpdatedBy = CType(Session("HD_USER"), UserDetails).UserID

        objAddressDetails.AddressName = "Alternate Primary"
        objAddressDetails.IsMailingAddress = chkHMailingAddress.Checked
        objAddressDetails.IsPrivate = chkHPrivate.Checked
        objAddressDetails.Address1 = txtHStreet1.Value
        objAddressDetails.Address2 = txtHStreet2.Value
        objAddressDetails.Address3 = txtHStreet3.Value
        objAddressDetails.City = txtHCity.Value
        objAddressDetails.StateID = CInt(Request.Form("selHStates"))
        objAddressDetails.Zip = txtHPCode.Value
        objAddressDetails.CountryID = CInt(selHCountries.Items(selHCountries.SelectedIndex).Value)
        objAddressDetails.Telephone1 = txtHPhone1.Value
        objAddressDetails.Telephone2 = txtHPhone2.Value
        objAddressDetails.Telephone3 = txtHPhone3.Value
        objAddressDetails.Fax1 = txtHFax1.Value
        objAddressDetails.Fax2 = txtHFax2.Value
        objAddressDetails.EmailAddress1 = txtHEmail1.Value
        objAddressDetails.EmailAddress2 = txtHEmail2.Value
        objAddressDetails.EmailAddress3 = txtHEmail3.Value
        objAddressDetails.WebSiteURL = txtHWebURL.Value
        objAddressDetails.FTPSiteURL = txtHFTP.Value
        If txtDate.Value <> "" Then
            objAddressDetails.ScheduledMaintenance = CDate(objDateFormatTools.CorrectFormat(txtDate.Value, True))
        Else
            objAddressDetails.ScheduledMaintenance = Nothing
        End If

        objAddressDetails.Set_AddressDetails()

        strHSelectedState = Request.Form("selHStates")
        strHSelectedCountry = selHCountries.Items(selHCountries.SelectedIndex).Value

    End Sub

    ''' <summary>
    ''' Removes every category row for the contact, so a save replaces the whole set.
    ''' </summary>
    Sub Delete_CategoryClassifications()
        strSQL = "Delete From tbl_VCRMContactCategory " & _
            " Where ContactID = '" & hdnContactID.Value & "'"
        Dim objDatabase As New SqlDatabase(strConnect)

        objDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

    End Sub

    ''' <summary>
    ''' hdnCategoryList holds one "primary,secondary" entry per level, separated by semicolons, with
    ''' LevelID equal to position + 1. For example, "4,7;9" stores level 1 as (4,7) and level 2 as
    ''' (9,0). An empty list skips both delete and insert, so the existing rows stay. An empty
    ''' entry, such as one left by a trailing semicolon, makes CInt throw.
    ''' </summary>
    Sub Save_CategoryClassifications()

        If hdnCategoryList.Value <> "" Then

            'Clear out.
            Delete_CategoryClassifications()

            Dim strParameters As String
            Dim strValues As String

            Dim aryLevels() As String = Split(hdnCategoryList.Value, ";")
            Dim strCatSet() As String
            Dim intIndex As Integer

            Dim objDatabase As New SqlDatabase(strConnect)
            Dim objDBCommandWrapper As System.Data.Common.DbCommand

            strParameters = "(LevelID, ContactID, PrimaryCategoryID, SecondaryCategoryID)"
            strValues = "(@LevelID, @ContactID, @PrimaryCategoryID, @SecondaryCategoryID)"
            strSQL = "Insert Into tbl_VCRMContactCategory " & strParameters & " Values " & strValues

            'Loop thru and save it all.
            For intIndex = 0 To UBound(aryLevels)
                strCatSet = Split(aryLevels(intIndex), ",")

                Dim intPrimaryID As Integer = CInt(strCatSet(0))
                Dim intSecondaryID As Integer = 0
                If UBound(strCatSet) > 0 Then
                    intSecondaryID = CInt(strCatSet(1))
                End If

                ' A fresh parameterized command is built for each level and disposed after it
                ' runs.
                objDBCommandWrapper = objDatabase.GetSqlStringCommand(strSQL)
                objDatabase.AddInParameter(objDBCommandWrapper, "LevelID", SqlDbType.Int, intIndex + 1)
                objDatabase.AddInParameter(objDBCommandWrapper, "ContactID", SqlDbType.UniqueIdentifier, guidContactID)
                objDatabase.AddInParameter(objDBCommandWrapper, "PrimaryCategoryID", SqlDbType.Int, intPrimaryID)
                objDatabase.AddInParameter(objDBCommandWrapper, "SecondaryCategoryID", SqlDbType.Int, intSecondaryID)
                objDatabase.ExecuteNonQuery(objDBCommandWrapper)

                'Release the memory.
                objDBCommandWrapper.Dispose()
                objDBCommandWrapper = Nothing
            Next

        End If

    End Sub

    ''' <summary>
    ''' Writes client script that declares aryClassificationLevels with intMaxClassificationLevel -
    ''' 1 as its length and then assigns one "primary,secondary" string per stored row, from index 0
    ''' in read order. NULL IDs become 0. For example, rows (4,7) and (9,NULL) give [0]='4,7' and
    ''' [1]='9,0'. Without a contact ID only the declaration is written.
    ''' </summary>
    Sub Get_CategoryClassifications()
        Dim intIndex As Integer = 0
        Dim intPrimary As Integer
        Dim intSecondary As Integer

        ltrLevelArray.Text = "var aryClassificationLevels = new Array(" & intMaxClassificationLevel - 1 & ");" & ControlChars.CrLf

        If hdnContactID.Value <> "" Then
            Dim objDatabase As New SqlDatabase(strConnect)
            strSQL = "Select * From tbl_VCRMContactCategory " & _
                " Where ContactID = '" & hdnContactID.Value & "'"

            Dim objDR As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

            'Insert Check For Existing ID Match.
            If objDR.Read Then
                If IsDBNull(objDR.Item("PrimaryCategoryID")) = False Then
                    intPrimary = CInt(objDR.Item("PrimaryCategoryID"))
                Else
                    intPrimary = 0
                End If

                If IsDBNull(objDR.Item("SecondaryCategoryID")) = False Then
                    intSecondary = CInt(objDR.Item("SecondaryCategoryID"))
                Else
                    intSecondary = 0
                End If

                ltrLevelArray.Text = ltrLevelArray.Text & "aryClassificationLevels[" & intIndex & "] = '" & intPrimary & "," & intSecondary & "';" & ControlChars.CrLf

                Do While objDR.Read
                    intIndex = intIndex + 1
                    If IsDBNull(objDR.Item("PrimaryCategoryID")) = False Then
                        intPrimary = CInt(objDR.Item("PrimaryCategoryID"))
                    Else
                        intPrimary = 0
                    End If

                    If IsDBNull(objDR.Item("SecondaryCategoryID")) = False Then
                        intSecondary = CInt(objDR.Item("SecondaryCategoryID"))
                    Else
                        intSecondary = 0
                    End If

                    ltrLevelArray.Text = ltrLevelArray.Text & "aryClassificationLevels[" & intIndex & "] = '" & intPrimary & "," & intSecondary & "';" & ControlChars.CrLf
                Loop

            Else
                ' When the contact has no category rows, the declaration is rewritten without its
                ' trailing line break.
                ltrLevelArray.Text = "var aryClassificationLevels = new Array(" & intMaxClassificationLevel - 1 & ");"
            End If

            objDR.Close()
            objDR = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Returns True when the contact already has a row with exactly this primary and secondary
    ''' pair; an empty hdnContactID matches no row.
    ''' </summary>
    Function CategorySetExists(ByVal PrimaryID As Integer, ByVal SecondaryID As Integer) As Boolean
        Dim blnReturn As Boolean = False

        strSQL = "Select LevelID From tbl_VCRMContactCategory " & _
            " Where ContactID = '" & hdnContactID.Value & "' And PrimaryCategoryID = " & PrimaryID & " And SecondaryCategoryID = " & SecondaryID

        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objDR As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        'Insert Check For Existing ID Match.
        If objDR.Read Then
            blnReturn = True
        End If

        objDR.Close()

        Return blnReturn

    End Function

    ''' <summary>
    ''' Adds items "Level 1" to "Level N" with values 1 to N; a maximum of 0 or less leaves the list
    ''' empty.
    ''' </summary>
    Sub Setup_ClassificationLevels()
        Dim intIndex As Integer

        selClassification.Items.Clear()

        For intIndex = 1 To intMaxClassificationLevel
            selClassification.Items.Add(New ListItem("Level " & intIndex, CStr(intIndex)))
        Next

    End Sub

    ''' <summary>
    ''' intIndex counts data items only. The placeholder "{Select Below}" with value "0" is inserted
    ''' at index 0 after the loop, and the marked item moves down with it, so the selection
    ''' survives. With no match the placeholder shows, and saving it stores 0.
    ''' </summary>
    Sub Setup_Rating()
        Dim intIndex As Integer = 0

        selRating.Items.Clear()

        strSQL = "Select * From tbl_VCRMRating"

        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objDR As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        'Insert Check For Existing ID Match.
        Do While objDR.Read
            selRating.Items.Add(New ListItem(CStr(objDR("Rating")), CStr(objDR("RatingID"))))
            If CInt(objDR("RatingID")) = intRatingID Then
                selRating.Items(intIndex).Selected = True
            End If
            intIndex = intIndex + 1
        Loop
        objDR.Close()
        objDR = Nothing

        selRating.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    ''' <summary>
    ''' Gender list, built like the rating list: the item matching intGenderID is marked, and the
    ''' "0" placeholder goes in front afterwards.
    ''' </summary>
    Sub Setup_Gender()
        Dim intIndex As Integer = 0

        selGender.Items.Clear()

        strSQL = "Select * From tbl_VCRMGender"

        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objDR As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        'Insert Check For Existing ID Match.
        Do While objDR.Read
            selGender.Items.Add(New ListItem(CStr(objDR("Gender")), CStr(objDR("GenderID"))))
            If CInt(objDR("GenderID")) = intGenderID Then
                selGender.Items(intIndex).Selected = True
            End If
            intIndex = intIndex + 1
        Loop
        objDR.Close()
        objDR = Nothing

        selGender.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    ''' <summary>
    ''' Marital status list, built like the rating list, with the item matching intMaritalID marked.
    ''' </summary>
    Sub Setup_MaritalStatus()
        Dim intIndex As Integer = 0

        selMaritalStatus.Items.Clear()

        strSQL = "Select * From tbl_VCRMMaritalStatus"

        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objDR As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        'Insert Check For Existing ID Match.
        Do While objDR.Read
            selMaritalStatus.Items.Add(New ListItem(CStr(objDR("MaritalStatus")), CStr(objDR("MaritalID"))))
            If CInt(objDR("MaritalID")) = intMaritalID Then
                selMaritalStatus.Items(intIndex).Selected = True
            End If
            intIndex = intIndex + 1
        Loop
        objDR.Close()
        objDR = Nothing

        selMaritalStatus.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    ''' <summary>
    ''' Primary categories in name order behind a "0" placeholder. No selection is made here; the
    ''' client script uses aryClassificationLevels for that.
    ''' </summary>
    Sub Setup_PrimaryCategory()
        selCategory1.Items.Clear()

        strSQL = "Select * From tbl_VCRMContactPrimaryCategory Order By PrimaryCategory"

        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objDR As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        'Insert Check For Existing ID Match.
        Do While objDR.Read
            selCategory1.Items.Add(New ListItem(CStr(objDR("PrimaryCategory")), CStr(objDR("PrimaryCategoryID"))))
        Loop
        objDR.Close()
        objDR = Nothing

        selCategory1.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    ''' <summary>
    ''' The secondary list gets only the placeholder on the server.
    ''' </summary>
    Sub Setup_SecondaryCategory()
        selCategory2.Items.Clear()

        selCategory2.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    ''' <summary>
    ''' Unlike the other lists, no placeholder is added, so with rows in the table an item is always
    ''' selected and Save_ContactDetails reads a real method ID.
    ''' </summary>
    Sub Setup_ContactMethods()
        Dim intIndex As Integer = 0

        selPreferred.Items.Clear()

        strSQL = "Select * From tbl_VCRMContactMethods"

        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objDR As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        'Insert Check For Existing ID Match.
        Do While objDR.Read
            selPreferred.Items.Add(New ListItem(CStr(objDR("ContactMethod")), CStr(objDR("ContactMethodID"))))
            If CInt(objDR("ContactMethodID")) = intContactMethodID Then
                selPreferred.Items(intIndex).Selected = True
            End If
            intIndex = intIndex + 1
        Loop
        objDR.Close()
        objDR = Nothing

    End Sub

    ''' <summary>
    ''' Builds the business and home state lists for their selected countries. A numeric country is
    ''' matched on CountryID and anything else on CountryName. A numeric state is matched on StateID
    ''' and anything else on StateName. The default names from the settings and the saved numeric
    ''' IDs therefore both select correctly, for example country "14" filtering on ID 14.
    ''' </summary>
    Sub Setup_States()
        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objDR As SqlDataReader
        Dim intIndex As Integer = 0

        selBStates.Items.Clear()

        If IsNumeric(strBSelectedCountry) Then
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                " Where tbl_VCRMStateProvince.CountryID = " & CInt(strBSelectedCountry) & " Order By StateName"
        Else
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                " Where tbl_VCRMCountries.CountryName = '" & strBSelectedCountry & "' Order By StateName"
        End If
        objDR = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        'Insert Check For Existing ID Match.
        Do While objDR.Read
            selBStates.Items.Add(New ListItem(CStr(objDR("StateName")), CStr(objDR("StateID"))))
            If IsNumeric(strBSelectedState) Then
                If CInt(objDR("StateID")) = CInt(strBSelectedState) Then
                    selBStates.Items(intIndex).Selected = True
                End If
            Else
                If CStr(objDR("StateName")) = strBSelectedState Then
                    selBStates.Items(intIndex).Selected = True
                End If
            End If
            intIndex = intIndex + 1
        Loop
        objDR.Close()
        objDR = Nothing
        ' The placeholder is inserted only after the loop, so the intIndex used for selection
        ' counts data rows from 0.
        selBStates.Items.Insert(0, New ListItem("{Select Below}", "0"))

        selHStates.Items.Clear()

        If IsNumeric(strBSelectedCountry) Then
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                " Where tbl_VCRMStateProvince.CountryID = " & CInt(strHSelectedCountry) & " Order By StateName"
        Else
            strSQL = "Select * From tbl_VCRMStateProvince Inner Join tbl_VCRMCountries On tbl_VCRMCountries.CountryID = tbl_VCRMStateProvince.CountryID " & _
                " Where tbl_VCRMCountries.CountryName = '" & strHSelectedCountry & "' Order By StateName"
        End If
        objDR = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        ' The index is reset because the home list is counted separately from the business list.
        intIndex = 0
        'Insert Check For Existing ID Match.
        Do While objDR.Read
            selHStates.Items.Add(New ListItem(CStr(objDR("StateName")), CStr(objDR("StateID"))))
            If IsNumeric(strHSelectedState) Then
                If CInt(objDR("StateID")) = CInt(strHSelectedState) Then
                    selHStates.Items(intIndex).Selected = True
                End If
            Else
                If CStr(objDR("StateName")) = strHSelectedState Then
                    selHStates.Items(intIndex).Selected = True
                End If
            End If
            intIndex = intIndex + 1
        Loop
        objDR.Close()
        objDR = Nothing
        selHStates.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    Sub Setup_ContactType()
        Dim intIndex As Integer = 0

        selContactType.Items.Clear()

        strSQL = "Select * From tbl_VCRMContactType" & _
            " Order By ContactType"
        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objDR As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        'Insert Check For Existing ID Match.
        Do While objDR.Read
            selContactType.Items.Add(New ListItem(CStr(objDR("ContactType")), CStr(objDR("ContactTypeID"))))
            If intContactTypeID = CInt(objDR("ContactTypeID")) Then
                selContactType.Items(intIndex).Selected = True
            End If
            intIndex = intIndex + 1
        Loop
        objDR.Close()
        objDR = Nothing

        selContactType.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    ''' <summary>
    ''' Builds the business and home country lists from the same table, selecting by ID when the
    ''' stored value is numeric and otherwise by the trimmed country name.
    ''' </summary>
    Sub Setup_Countries()
        Dim intIndex As Integer = 0
        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objDR As SqlDataReader

        selBCountries.Items.Clear()

        strSQL = "Select * From tbl_VCRMCountries Order By CountryName"

        objDR = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        'Insert Check For Existing ID Match.
        Do While objDR.Read
            selBCountries.Items.Add(New ListItem(CStr(objDR("CountryName")), CStr(objDR("CountryID"))))
            If IsNumeric(strBSelectedCountry) Then
                If CInt(strBSelectedCountry) = CInt(objDR("CountryID")) Then
                    selBCountries.Items(intIndex).Selected = True
                End If
            Else
                ' The stored name is compared against the trimmed CountryName, so stray spaces in
                ' the table do not block a match.
                If strBSelectedCountry = Trim(CStr(objDR("CountryName"))) Then
                    selBCountries.Items(intIndex).Selected = True
                End If
            End If
            intIndex = intIndex + 1
        Loop
        objDR.Close()
        objDR = Nothing

        selBCountries.Items.Insert(0, New ListItem("{Select Below}", "0"))

        selHCountries.Items.Clear()

        strSQL = "Select * From tbl_VCRMCountries Order By CountryName"
        objDR = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        intIndex = 0
        'Insert Check For Existing ID Match.
        Do While objDR.Read
            selHCountries.Items.Add(New ListItem(CStr(objDR("CountryName")), CStr(objDR("CountryID"))))
            If IsNumeric(strHSelectedCountry) Then
                If CInt(strHSelectedCountry) = CInt(objDR("CountryID")) Then
                    selHCountries.Items(intIndex).Selected = True
                End If
            Else
                If strHSelectedCountry = Trim(CStr(objDR("CountryName"))) Then
                    selHCountries.Items(intIndex).Selected = True
                End If
            End If
            intIndex = intIndex + 1
        Loop
        objDR.Close()
        objDR = Nothing

        selHCountries.Items.Insert(0, New ListItem("{Select Below}", "0"))

    End Sub

    ''' <summary>
    ''' Shows the name of the first profile in the comma-separated owner list, so "5,8" shows
    ''' profile 5. A new local profile object is used, which leaves the page's user-bound
    ''' objSecurityProfile untouched.
    ''' </summary>
    Sub GetGroupOwner()
        If hdnGroupOwnerIDList.Value <> "" Then
            Dim aryProfileData() As String = Split(hdnGroupOwnerIDList.Value, ",")
            Dim objSecurityProfile As New CRMSecurityProfile

            objSecurityProfile.ConnectionString = strConnect
            objSecurityProfile.SecProfileID = CInt(aryProfileData(0))
            objSecurityProfile.Get_Profile()

            strGroupOwner = objSecurityProfile.ProfileName

            objSecurityProfile = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the contact's OwningGroupID joins to a security profile that has
    ''' CanEditRecords = 1.
    ''' </summary>
    Function CanEditRecord() As Boolean
        Dim blnReturn As Boolean = False

        strSQL = "SELECT tbl_VCRMContact.FirstName, tbl_VCRMContact.MiddleName, tbl_VCRMContact.LastName, " & _
            "tbl_VCRMSecurityProfiles.ProfileName, tbl_VCRMSecurityProfiles.CanEditRecords, " & _
            "tbl_VCRMSecurityProfiles.CantEditPrivate, dbo.tbl_VCRMSecurityProfiles.CantViewPrivate " & _
            "FROM tbl_VCRMUserSecurityProfiles INNER JOIN tbl_VCRMContact ON " & _
            "tbl_VCRMUserSecurityProfiles.SecProfileID = tbl_VCRMContact.OwningGroupID " & _
            "INNER JOIN tbl_VCRMSecurityProfiles ON tbl_VCRMUserSecurityProfiles.SecProfileID " & _
            "= tbl_VCRMSecurityProfiles.SecProfileID " & _
            " Where ContactID = '" & hdnContactID.Value & "' And CanEditRecords = 1"

        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objDR As SqlDataReader = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        If objDR.Read Then
            blnReturn = True
        End If

        objDR.Close()

        Return blnReturn

    End Function

#End Region

#Region "Photo"
    ''' <summary>
    ''' Removes every photo row for the contact, which is why each new upload replaces the old
    ''' photo.
    ''' </summary>
    Sub DeleteContactPhoto()
        strSQL = "Delete From tbl_VCRMContactPhoto Where ContactID = '" & hdnContactID.Value & "'"

        Dim objDatabase As New SqlDatabase(strConnect)

        objDatabase.ExecuteNonQuery(CommandType.Text, strSQL)
    End Sub
    ''' <summary>
    ''' Points the image at GetContactPhoto.aspx with a width of 170 when a photo row exists, and at
    ''' the default photo.png otherwise.
    ''' </summary>
    Sub GetContactPhoto()

        strSQL = "Select ImageFileName1 From tbl_VCRMContactPhoto Where ContactID = '" & hdnContactID.Value & "'"
        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objDR As System.Data.SqlClient.SqlDataReader

        objDR = CType(objDatabase.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        If objDR.Read Then
            imgContactPhoto.Src = "GetContactPhoto.aspx?ContactID=" & hdnContactID.Value & "&iWidth=170"
        Else
            imgContactPhoto.Src = "../../images/photo.png"
        End If

        objDR.Close()

    End Sub

    ''' <summary>
    ''' Handles every posted file and skips any that is not GIF, JPEG or PNG, including the
    ''' image/pjpeg and image/x-png variants. Each accepted image first deletes the stored photo and
    ''' then inserts itself, so the last image in the upload wins.
    ''' </summary>
    Sub SaveContactPhoto()
        Dim objPostedFileCollection As System.Web.HttpFileCollection = Request.Files
        Dim objPostedFile As System.Web.HttpPostedFile
        Dim objFileStream As System.IO.Stream
        Dim intIndex As Integer
        Dim intFileSize As Integer
        Dim intImageWidth As Integer
        Dim intImageHeight As Integer
        Dim strBaseFileName As String
        Dim intLength As Integer
        Dim intStartOfFileName As Integer
        Dim binaryImgData() As Byte
        Dim objDBCommandWrapper As System.Data.Common.DbCommand
        Dim strContentType As String

        For intIndex = 0 To objPostedFileCollection.Count - 1
            objPostedFile = objPostedFileCollection(intIndex)

            strContentType = objPostedFile.ContentType
            If strContentType = "image/gif" Or strContentType = "image/pjpeg" Or strContentType = "image/jpeg" Or strContentType = "image/png" Or strContentType = "image/x-png" Then
                Call DeleteContactPhoto()

                intFileSize = objPostedFile.ContentLength
                ReDim binaryImgData(intFileSize)

                strBaseFileName = objPostedFile.FileName

                'trim off any file path (common when the file is uploaded from a MAC)
                intLength = Len(strBaseFileName)
                intStartOfFileName = InStrRev(strBaseFileName, "\")
                strBaseFileName = Mid(strBaseFileName, intStartOfFileName + 1, intLength - intStartOfFileName)

                objFileStream = objPostedFile.InputStream
                objFileStream.Read(binaryImgData, 0, intFileSize)
                Try
                    ' The stream is rewound after the byte copy so the image decoder reads from
                    ' the start. If decoding fails, the message is written to the response and
                    ' width and height keep their earlier values, which are 0 for the first file.
                    objFileStream.Position = 0
                    Dim photoImg As System.Drawing.Image = System.Drawing.Image.FromStream(objFileStream)

                    intImageWidth = photoImg.Width
                    intImageHeight = photoImg.Height
                Catch ex As Exception
                    Response.Write(ex.Message)
                End Try

                strSQL = "INSERT INTO tbl_VCRMContactPhoto " & _
                         "(ImageFileName1, ImageWidth1, ImageHeight1, ImageSize1, " & _
                         "ImageBinary1, ContentType1, ShowPhoto1, ContactID) " & _
                         "Values (@ImageFileName1, @ImageWidth1, @ImageHeight1, @ImageSize1, " & _
                         "@ImageBinary1, @ContentType1, @ShowPhoto1, @ContactID)"

                Dim objDatabase As New SqlDatabase(strConnect)
                objDBCommandWrapper = objDatabase.GetSqlStringCommand(strSQL)
                objDatabase.AddInParameter(objDBCommandWrapper, "ImageFileName1", SqlDbType.NVarChar, strBaseFileName)
                objDatabase.AddInParameter(objDBCommandWrapper, "ImageWidth1", SqlDbType.Int, intImageWidth)
                objDatabase.AddInParameter(objDBCommandWrapper, "ImageHeight1", SqlDbType.Int, intImageHeight)
                objDatabase.AddInParameter(objDBCommandWrapper, "ImageSize1", SqlDbType.Int, intFileSize)
                objDatabase.AddInParameter(objDBCommandWrapper, "ContentType1", SqlDbType.NVarChar, strContentType)
                objDatabase.AddInParameter(objDBCommandWrapper, "ImageBinary1", SqlDbType.VarBinary, binaryImgData)
                objDatabase.AddInParameter(objDBCommandWrapper, "ShowPhoto1", SqlDbType.Bit, True)
                ' The contact ID comes from the hidden field, which Save_ContactDetails has
                ' already set for a new contact.
                objDatabase.AddInParameter(objDBCommandWrapper, "ContactID", SqlDbType.UniqueIdentifier, New Guid(hdnContactID.Value))

                objDatabase.ExecuteNonQuery(objDBCommandWrapper)
            End If
        Next

    End Sub
#End Region

End Class
