' Fills the selContacts list with the contacts the current user may view, plus distribution groups
' and organizations in one mode, for picking into the field named by the query string. Page_Load
' runs the security check to get the user ID, reads the query-string options, and chooses an
' organization filter by ParentTypeID before calling Display_Contacts. For a contact record,
' GetAllOrganizationForContact first turns the contact's organizations into a quoted,
' comma-separated ID list. Display_Contacts builds its SQL from the shared fields intUserID,
' intSelectMode and strUpdateField, so Page_Load must set them before calling it. Each list item's
' value packs IDs and name parts into one comma-separated string.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Public Class ContactSelection
    Inherits System.Web.UI.Page
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Field initializers run in declaration order, so oGlobalSettings already exists when its
    ''' CRMDSN is read here.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.CRMDSN
    Private strSQL As String
    ''' <summary>
    ''' Only the value 2, together with updateField "txtTo", adds distribution group and
    ''' organization rows to the list.
    ''' </summary>
    Public intSelectMode As Integer = 0
    Public intParentTypeID As Integer = 0
    Public strUpdateField As String
    Public strHiddenField As String

    ''' <summary>
    ''' Stays -1 when the security check fails, and the permission join in Display_Contacts then
    ''' matches profiles for UserID -1.
    ''' </summary>
    Private intUserID As Integer = -1

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim strContactID As String = ""
        Dim strOrganizationID As String = ""

        '#############
        'Security Block
        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect
        ' UserID is read only after a passing check; the object is then released.
        If oSecurityCheck.RunCheck = True Then
            intUserID = oSecurityCheck.UserID
        End If
        oSecurityCheck = Nothing
        'End Security Block
        '#############

        If Not Request.QueryString("updateField") = "" Then
            strUpdateField = Request.QueryString("updateField")
        End If
        If Not Request.QueryString("hiddenField") = "" Then
            strHiddenField = Request.QueryString("hiddenField")
        End If

        ' A non-numeric or missing selMode leaves the mode at 0.
        If IsNumeric(Request.QueryString("selMode")) Then
            intSelectMode = CInt(Request.QueryString("selMode"))
        End If

        ' ParentTypeID is required; Response.Redirect ends the request here, so no query runs
        ' without it.
        If IsNumeric(Request.QueryString("ParentTypeID")) Then
            intParentTypeID = CInt(Request.QueryString("ParentTypeID"))
        Else
            Response.Redirect("crm_denied.aspx")
        End If

        If Not Request.QueryString("OrganizationID") = "" Then
            Dim gOrganizationID As Guid
            ' The Guid is wrapped in single quotes so it can be dropped straight into the IN (...)
            ' list that Display_Contacts appends.
            If Guid.TryParse(Request.QueryString("OrganizationID"), gOrganizationID) Then
                strOrganizationID = "'" & gOrganizationID.ToString & "'"
            Else
                Response.Redirect("crm_denied.aspx")
            End If
        End If

        If Not Request.QueryString("ContactID") = "" Then
            strContactID = Request.QueryString("ContactID")
        End If

        ' Values 1 and 3 filter only by an OrganizationID given in the query string, or not at all
        ' if none was given. Value 2 filters by every organization linked to the contact. Any
        ' other number runs no query.
        Select Case intParentTypeID
            Case 1 'From Organization Record
                Display_Contacts(strOrganizationID)
            Case 2 'From Contact Record
                If Not strContactID = "" Then
                    ' If the contact has no linked organizations this returns "", and
                    ' Display_Contacts then applies no organization filter.
                    strOrganizationID = GetAllOrganizationForContact(strContactID)
                    Display_Contacts(strOrganizationID)
                Else
                    Response.Redirect("crm_denied.aspx")
                End If
            Case 3 'ALL Orgs and Contacts
                Display_Contacts(strOrganizationID)
        End Select

        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Clears the list and fills it again from one query, so the item index always matches iCount.
    ''' OrganizationID is raw SQL text: empty for no filter, or one or more quoted IDs separated by
    ''' commas.
    ''' </summary>
    Public Sub Display_Contacts(ByVal OrganizationID As String)
        selContacts.Items.Clear()

        ' Name1 is taken from the organization table when the link row has an OrganizationID,
        ' otherwise from the link row itself. DistributionGroupID is -1 on every contact row to
        ' tell them apart from the union rows added below.
        strSQL = "SELECT DISTINCT (CASE WHEN tbl_VCRMContactOrganization.OrganizationID IS NULL THEN tbl_VCRMContactOrganization.Name1 WHEN tbl_VCRMContactOrganization.OrganizationID IS NOT NULL THEN tbl_VCRMOrganization.Name1 END) AS Name1, tbl_VCRMContactOrganization.OrganizationID, tbl_VCRMContactOrganization.ContactID, -1 As DistributionGroupID, FirstName, MiddleName, LastName, " _
         & "tbl_VCRMContactOrganization.OrganizationNumber, tbl_VCRMAddresses.AddressTypeID, " _
         & "tbl_VCRMAddresses.AddressName, tbl_VCRMAddresses.Address1, tbl_VCRMAddresses.Address2, " _
         & "tbl_VCRMAddresses.Address3, tbl_VCRMAddresses.City, tbl_VCRMAddresses.EmailAddress1, tbl_VCRMAddresses.Telephone1, tbl_VCRMAddresses.Fax1, tbl_VCRMAddresses.WebSiteURL, " _
         & "tbl_VCRMAddresses.FTPSiteURL, tbl_VCRMAddresses.IsPrivate, tbl_VCRMAddresses.IsMailingAddress, " _
         & "tbl_VCRMContactOrganization.IsPrimaryOrganization, tbl_VCRMContactOrganization.JobTitle " _
         & "FROM tbl_VCRMAddresses RIGHT OUTER JOIN tbl_VCRMContact LEFT OUTER JOIN " _
         & "tbl_VCRMContactOrganization ON tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID " _
         & "ON tbl_VCRMAddresses.AddressID = tbl_VCRMContactOrganization.AddressID LEFT OUTER JOIN " _
         & "tbl_VCRMOrganization ON tbl_VCRMContactOrganization.OrganizationID = tbl_VCRMOrganization.OrganizationID "

        'SET PERMISSIONS
        strSQL += " INNER JOIN dbo.tbl_VCRMRecordSecurity ON dbo.tbl_VCRMRecordSecurity.ParentID = tbl_VCRMContact.ContactID " _
                & "AND dbo.tbl_VCRMRecordSecurity.ParentTypeID = 2 AND dbo.tbl_VCRMRecordSecurity.SecProfileID IN " _
                & "(SELECT dbo.tbl_VCRMUserSecurityProfiles.SecProfileID " _
                & "FROM dbo.tbl_VCRMUserSecurityProfiles INNER JOIN dbo.tbl_VCRMSecurityProfiles " _
                & "ON dbo.tbl_VCRMSecurityProfiles.SecProfileID = dbo.tbl_VCRMUserSecurityProfiles.SecProfileID " _
                & "AND dbo.tbl_VCRMSecurityProfiles.CanViewRecords = 1 WHERE dbo.tbl_VCRMUserSecurityProfiles.UserID = " & intUserID & ")"

        ' Requiring OrganizationNumber = 1 on the link table also drops contacts that have no link
        ' row, because the left-joined column is NULL for them.
        strSQL += " WHERE (tbl_VCRMContact.ToBeDeleted = 0 OR tbl_VCRMContact.ToBeDeleted IS NULL) " _
               & "AND (tbl_VCRMContact.IsDisabled = 0 OR tbl_VCRMContact.IsDisabled IS NULL) " _
               & "AND tbl_VCRMContactOrganization.OrganizationNumber = 1"

        If OrganizationID <> "" Then
            strSQL = strSQL & " AND tbl_VCRMContactOrganization.OrganizationID IN (" & OrganizationID & ")"
        End If

        ' And evaluates both sides. StrComp does a case-sensitive compare, so only the exact text
        ' "txtTo" adds the extra rows.
        If intSelectMode = 2 And StrComp(strUpdateField, "txtTo") = 0 Then
            ' Distribution groups take the contact columns in the same positions: the group name
            ' goes in FirstName, "Distribution Group" in LastName, and both IDs are NULL. UNION
            ' needs the columns to line up with the first SELECT.
            strSQL += " UNION SELECT ' ' As Name1, NULL As OrganizationID, NULL As ContactID, DG.DistributionGroupID As DistributionGroupID, DG.DistributionGroup As FirstName, '' As MiddleName, 'Distribution Group' As LastName, 1 As OrganizationNumber, 1 As AddressTypeID, 'Distribution Group' As AddressName, '' As Address1, '' As Address2, '' As Address3, '' As City, NULL As EmailAddress1, '' As Telephone1, '' As Fax1, '' As WebSiteURL, '' As FTPSiteURL, 0 As IsPrivate, 1 As IsMailingAddress, 1 As IsPrimaryOrganization, '' As JobTitle FROM tbl_VCRMDistributionGroups DG "
            ' Organization rows carry DistributionGroupID 0, the organization name in FirstName,
            ' and a system label in LastName and AddressName.
            strSQL += " UNION SELECT NULL As Name1, OrganizationID, NULL As ContactID, 0 As DistributionGroupID, Name1 As FirstName, '' As MiddleName, '" & oGlobalSettings.SysLabels("SysLabel101") & "' As LastName, 1 As OrganizationNumber, 1 As AddressTypeID, '" & oGlobalSettings.SysLabels("SysLabel101") & "' As AddressName, '' As Address1, '' As Address2, '' As Address3, '' As City, NULL As EmailAddress1, '' As Telephone1, '' As Fax1, '' As WebSiteURL, '' As FTPSiteURL, 0 As IsPrivate, 1 As IsMailingAddress, 1 As IsPrimaryOrganization, '' As JobTitle FROM tbl_VCRMOrganization WHERE (ToBeDeleted IS NULL OR ToBeDeleted = 0) "
        End If

        ' Sorting DistributionGroupID descending puts groups with IDs above 0 first, then
        ' organization rows (0), then contacts (-1), each sorted by name.
        strSQL += " Order By DistributionGroupID DESC, LastName, MiddleName, FirstName, Name1, OrganizationNumber"

        Dim iCount As Integer = 0
        Dim strFullName As String
        Dim strCleanFullName As String
        Dim strMiddleName As String
        Dim strFirstName As String
        Dim strLastName As String
        Dim strEmailAddress As String
        Dim dr As SqlDataReader
        Dim db As Database = New SqlDatabase(strConnect)
        dr = db.ExecuteReader(CommandType.Text, strSQL)
        Try
            Do While dr.Read
                'Set Full Name For Display
                strFirstName = dr("FirstName")
                If Not IsDBNull(dr("MiddleName")) Then
                    strMiddleName = dr("MiddleName")
                Else
                    strMiddleName = ""
                End If
                strLastName = dr("LastName")
                If Not IsDBNull(dr("EmailAddress1")) Then
                    strEmailAddress = dr("EmailAddress1")
                Else
                    strEmailAddress = ""
                End If

                ' Display name example: LastName "Smith", FirstName "Ann", MiddleName "B" gives
                ' "Smith, Ann B".
                strFullName = strLastName & ", " & strFirstName

                If Not strMiddleName = "" Then
                    strFullName = strFullName & " " & strMiddleName
                End If

                ' For the primary-contact field the name never gets an organization suffix.
                If strUpdateField = "txtPrimaryContact" Then
                    strFullName = strLastName & ", " & strFirstName
                    If Not strMiddleName = "" Then
                        strFullName &= " " & strMiddleName
                    End If
                ElseIf Not IsDBNull(dr("Name1")) AndAlso Not IsDBNull(dr("OrganizationID")) Then
                    If Not OrganizationID = "" Then
                        ' With a filter, the organization name is added in parentheses only if the
                        ' list holds more than one ID. Example: two IDs give "Smith, Ann
                        ' (OrgName)". With no filter, both branches below add it whenever Name1 is
                        ' not empty.
                        If InStr(OrganizationID, ",") > 0 Then
                            If Not CStr(dr("Name1")) = "" Then
                                strFullName = strFullName & " (" & dr("Name1") & ")"
                            End If
                        End If
                    Else
                        If intParentTypeID = 1 Then
                            If Not CStr(dr("Name1")) = "" Then
                                strFullName = strFullName & " (" & dr("Name1") & ")"
                            End If
                        Else
                            If Not CStr(dr("Name1")) = "" Then
                                strFullName = strFullName & " (" & dr("Name1") & ")"
                            End If
                        End If
                    End If
                End If

                ' The item value has eight comma-separated parts in this order: OrganizationID or
                ' -1, Name1 or empty, ContactID or -1, DistributionGroupID, first, middle and last
                ' name, then email.
                strCleanFullName = ""

                'Create ContactID&OrgID
                Dim gGOrganizationID As Guid
                If Not IsDBNull(dr("OrganizationID")) Then
                    gGOrganizationID = CType(dr("OrganizationID"), Guid)
                    strCleanFullName = gGOrganizationID.ToString
                Else
                    ' Example: a contact row with no organization yields "-1,,<contact
                    ' guid>,-1,Ann,B,Smith,".
                    strCleanFullName = "-1"
                End If

                If Not IsDBNull(dr("Name1")) Then
                    strCleanFullName += "," & CStr(dr("Name1"))
                Else
                    strCleanFullName += ","
                End If

                Dim gGContactID As Guid
                If Not IsDBNull(dr("ContactID")) Then
                    gGContactID = CType(dr("ContactID"), Guid)
                    strCleanFullName += "," & gGContactID.ToString
                Else
                    strCleanFullName += ",-1"
                End If

                If Not IsDBNull(dr("DistributionGroupID")) Then
                    strCleanFullName += "," & CInt(dr("DistributionGroupID")).ToString
                Else
                    strCleanFullName += ",-1"
                End If

                strCleanFullName += "," & strFirstName & "," & strMiddleName & "," & strLastName & "," & strEmailAddress

                selContacts.Items.Add(New ListItem(strFullName, strCleanFullName))

                If strUpdateField <> "txtPrimaryContact" Then
                    If Not IsDBNull(dr("OrganizationNumber")) AndAlso CInt(dr("OrganizationNumber")) <> 1 Then
                        ' iCount is the index of the item just added, valid because the list was
                        ' cleared at the start.
                        selContacts.Items(iCount).Attributes("style") = "color:#74B71B"
                    End If
                End If

                iCount = iCount + 1
            Loop
        Finally
            ' Finally closes the reader even when a conversion inside the loop throws.
            dr.Close()
            dr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns every organization linked to the contact as quoted IDs joined by ", ", ready for the
    ''' IN clause in Display_Contacts; returns "" if there are none. This call overwrites the shared
    ''' strSQL field.
    ''' </summary>
    Public Function GetAllOrganizationForContact(ByVal ContactID As String) As String
        Dim strOrganizationID As String = ""

        ' Only link rows for the given contact whose contact has ToBeDeleted = 0 are read. The
        ' ContactID is passed as a parameter rather than spliced into the text.
        strSQL = "SELECT (CASE WHEN tbl_VCRMContactOrganization.OrganizationID IS NULL" _
        & " THEN dbo.tbl_VCRMContactOrganization.Name1 WHEN tbl_VCRMContactOrganization.OrganizationID IS NOT NULL THEN dbo.tbl_VCRMOrganization.Name1 END) AS Name1," _
        & " dbo.tbl_VCRMContactOrganization.ContactID, " _
        & "CONVERT(nvarchar(300), FirstName + ' ' + MiddleName + ' ' + LastName) AS FullName," _
        & " dbo.tbl_VCRMContactOrganization.OrganizationID," _
        & " dbo.tbl_VCRMAddresses.AddressTypeID," _
        & " dbo.tbl_VCRMAddresses.AddressName," _
        & " dbo.tbl_VCRMAddresses.Address1," _
        & " dbo.tbl_VCRMAddresses.Address2," _
        & " dbo.tbl_VCRMAddresses.Address3," _
        & " dbo.tbl_VCRMAddresses.City," _
        & " dbo.tbl_VCRMAddresses.EmailAddress1," _
        & " dbo.tbl_VCRMAddresses.Telephone1," _
        & " dbo.tbl_VCRMAddresses.Fax1," _
        & " dbo.tbl_VCRMAddresses.WebSiteURL," _
        & " dbo.tbl_VCRMAddresses.FTPSiteURL," _
        & " dbo.tbl_VCRMAddresses.IsPrivate," _
        & " dbo.tbl_VCRMAddresses.IsMailingAddress," _
        & " dbo.tbl_VCRMContactOrganization.IsPrimaryOrganization," _
        & " dbo.tbl_VCRMContactOrganization.JobTitle" _
        & " FROM dbo.tbl_VCRMOrganization RIGHT OUTER JOIN" _
        & " dbo.tbl_VCRMAddresses RIGHT OUTER JOIN" _
        & " dbo.tbl_VCRMContactOrganization ON" _
        & " dbo.tbl_VCRMAddresses.AddressID = dbo.tbl_VCRMContactOrganization.AddressID ON" _
        & " dbo.tbl_VCRMOrganization.OrganizationID = dbo.tbl_VCRMContactOrganization.OrganizationID INNER JOIN tbl_VCRMContact ON tbl_VCRMContact.ContactID = tbl_VCRMContactOrganization.ContactID " _
        & " Where tbl_VCRMContactOrganization.ContactID = @ContactID And tbl_VCRMContact.ToBeDeleted = 0"

        Dim dr As SqlDataReader
        Dim db As Database = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "@ContactID", DbType.String, ContactID)
        dr = db.ExecuteReader(cmd)
        Do While dr.Read
            If Not IsDBNull(dr("OrganizationID")) Then
                ' Each non-null ID is quoted and followed by ", ", so the string always ends with
                ' a trailing separator.
                strOrganizationID = strOrganizationID & "'" & dr("OrganizationID").ToString & "', "
            End If
        Loop
        dr.Close()
        dr = Nothing

        ' Strips that last ", ". Example: "'a', 'b', " becomes "'a', 'b'". An empty result stays
        ' "".
        If Len(strOrganizationID) > 2 Then
            strOrganizationID = Left(strOrganizationID, Len(strOrganizationID) - 2)
        End If

        Return strOrganizationID
    End Function

End Class
