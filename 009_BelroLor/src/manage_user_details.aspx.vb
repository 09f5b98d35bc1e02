' Shows and saves one user account on a single form page. On first load it resolves which user to
' edit from the query string, sends non-administrators to their own record, and fills the form
' from UserDetails. It also builds each dropdown and stores the resolved id in the hidden field
' userid, where 0 means a new user. On postback it reads that hidden field back, checks the
' licence limit for new users, username uniqueness and the non-administrator rule, then calls
' Update_Click to run a single INSERT or UPDATE against tbl_Users. oUserDetails and
' intUNPWDEncryption are shared state: Page_Load sets both before Update_Click or the list
' builders read them. The outcome goes back to the client through the hidden field errorcode.
#Region "Imports"

Imports System.Management
Imports System.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

#End Region

Partial Public Class manage_user_details
    Inherits System.Web.UI.Page

#Region "Public Declarations"

    ''' <summary>
    ''' Shared by Set_Queues, Set_Timezones, Set_Regions and IsUserExists; each one overwrites it
    ''' just before running its query.
    ''' </summary>
    Private strSQL As String
    ''' <summary>
    ''' Read once when the page object is built and used for every direct database call here, while
    ''' the helper objects get oGlobalSettings.ConnectionString in Page_Load instead.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Credential storage mode, copied from oGlobalSettings in Page_Load before anything reads it:
    ''' 1 encrypts username and password, 2 encrypts only the password, and any other value stores
    ''' both as typed.
    ''' </summary>
    Private intUNPWDEncryption As Integer = 0
    Private oSecurityCheck As New SecurityCheck
    Private oUtils As New utils1

    ''' <summary>
    ''' Holds the loaded user record; Update_Click reuses its UserCode and Set_Queues filters on its
    ''' UserID, so both depend on what Page_Load loaded into it.
    ''' </summary>
    Public oUserDetails As New UserDetails
    Public oGlobalSettings As New GlobalSettings

#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Runs the designer hook, which does nothing here.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Does one of two jobs. On first load it fills the form and its lists. On postback it
    ''' validates and saves. The errorcode hidden field gets 0 for a save or a silent skip, 1 for a
    ''' username already held by another account, and 2 for the licence limit.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intErrCode As Integer = 0
        Dim intEditUserID As Integer = 0
        Dim intUserType As Integer = 0
        Dim intDefaultQueueID As Integer = 0
        ' Starts as the text "0", so when no user is loaded, Set_UserTitle searches for an item
        ' whose text is "0", finds none, and leaves the placeholder selected.
        Dim strTitle As String = CStr(0)
        Dim strUsername As String = String.Empty
        Dim strUserTheme As String = String.Empty
        Dim strTimezone As String = String.Empty
        Dim strRegion As String = String.Empty
        Dim blnMyHome As Boolean = False

        ' The mode is copied before the GetUserDetails call and before the encryption choices
        ' below depend on it.
        intUNPWDEncryption = oGlobalSettings.UNPWDEncryption

        ' The helpers need a connection string before RunCheck, GetUserDetails or any
        ' encrypt/decrypt call touches the database.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUserDetails.ConnectionString = oGlobalSettings.ConnectionString
        oUtils.ConnectionString = oGlobalSettings.ConnectionString

        ' Stays 0 when creating a user, so Set_Queues then asks for queues of UserID 0.
        oUserDetails.UserID = 0
        ' With no loaded user, Set_Queues selects the item valued "-1", the "My ..." entry built
        ' from SysLabel21.
        intDefaultQueueID = -1

        blnMyHome = False
        ' Passed to Set_Queues to decide whether a "My Home" entry is offered.
        If oGlobalSettings.MyHome = True Then
            blnMyHome = True
        End If

        If Not (Page.IsPostBack) Then

            'Do we have an update operation
            If IsNumeric(Request.QueryString("userid")) = True Then
                ' A numeric query value converts implicitly, e.g. "12" becomes 12; a missing or
                ' non-numeric value falls to the new-user branch.
                intEditUserID = Request.QueryString("userid")
            Else
                intEditUserID = 0 'Create new user
            End If

            If IsNumeric(Request.QueryString("profile")) = True Then
                ' Round-tripping through CInt normalises the value, e.g. "01" becomes "1", which
                ' is the exact text Update_Click compares against before ending the session.
                hdnProfileUpdate.Value = CStr(CInt(Request.QueryString("profile")))
            End If

            ' Only a positive id is checked; when RunCheck returns False the requested id is left
            ' unchanged.
            If intEditUserID > 0 Then
                If oSecurityCheck.RunCheck = True Then
                    ' Example: a non-administrator with UserID 7 opening userid=12 is silently
                    ' switched to record 7.
                    If oSecurityCheck.IsAdministrator() = False And intEditUserID <> oSecurityCheck.UserID Then
                        intEditUserID = oSecurityCheck.UserID 'Non-administrators can only view their own details
                    End If
                End If
            End If

            If intEditUserID > 0 Then
                strTitle = ""
                intUserType = 0

                'Check if we have a valid username Id to update
                oUserDetails.UserID = intEditUserID
                If oUserDetails.GetUserDetails = True Then
                    'we have user details
                    Select Case intUNPWDEncryption
                        ' Mode 1 decrypts the username with an empty key for display. In modes 1
                        ' and 2 the stored password is never put in the box; a placeholder is
                        ' shown instead.
                        Case 1
                            oUserDetails.Username = oUtils.DecryptString(oUserDetails.Username, "")
                            oUserDetails.Password = "dummypassword"
                        Case 2
                            oUserDetails.Password = "dummypassword"
                    End Select

                    ' Fields are copied one to one; the list-backed values are kept in locals and
                    ' applied by the Set_ methods after the lists are built.
                    lblUserID.Text = oUserDetails.UserID
                    hdnAliasUsername.Value = oUserDetails.AliasUsername
                    txtUsername.Text = oUserDetails.Username
                    txtPassword.Text = oUserDetails.Password
                    txtFirstName.Text = oUserDetails.UserFirstName
                    txtLastName.Text = oUserDetails.UserLastName
                    txtJobTitle.Text = oUserDetails.JobTitle
                    txtOrganisation.Text = oUserDetails.Organisation
                    txtAddress.Text = oUserDetails.Address
                    txtCity.Text = oUserDetails.City
                    txtState.Text = oUserDetails.State
                    txtZip.Text = oUserDetails.Zip
                    txtCountry.Text = oUserDetails.Country
                    txtHome.Text = oUserDetails.Home
                    txtWork.Text = oUserDetails.Work
                    txtMobile.Text = oUserDetails.Mobile
                    txtPage.Text = oUserDetails.Page
                    txtEmail.Text = oUserDetails.Email
                    txtSignature.Value = oUserDetails.Signature
                    ' The raw signature goes into txtSignature for posting back, while the preview
                    ' div gets the text after ClientUtils.CheckForScript has processed it.
                    divSignature.InnerHtml = ClientUtils.CheckForScript(oUserDetails.Signature)
                    txtNotes.Text = oUserDetails.Notes
                    intUserType = oUserDetails.UserType
                    strTitle = oUserDetails.Title
                    strUserTheme = oUserDetails.UserTheme
                    strTimezone = oUserDetails.UserTimezone
                    strRegion = oUserDetails.UserRegion
                    intDefaultQueueID = oUserDetails.DefaultQueueID
                    If oUserDetails.LogonStatus = True Then
                        cbLog.Checked = True
                    End If

                    If oUserDetails.LogonStatus = True Then
                        cbLog.Checked = True
                    End If

                    If oUserDetails.CanBeAssignedJobs = True Then
                        cbAssign.Checked = True
                    End If

                    If oUserDetails.CanRunReports = True Then
                        cbReports.Checked = True
                    End If

                    If oUserDetails.CanRunAdminReports = True Then
                        cbAdminReports.Checked = True
                    End If

                    ' Disabling the password box here only lasts for non-administrators; the
                    ' administrator branch below turns it back on.
                    If oUserDetails.CannotChangePassword = True Then
                        cbCannotChangePassword.Checked = True
                        txtPassword.Enabled = False
                    End If

                    If oUserDetails.MustChangePassword = True Then
                        cbMustChangePassword.Checked = True
                    End If

                    If oUserDetails.PasswordNeverExpires = True Then
                        cbPasswordNeverExpires.Checked = True
                    End If

                    If oUserDetails.CanManageAssets = True Then
                        cbManageAssets.Checked = True
                    End If

                    If oUserDetails.CanManageLibrary = True Then
                        cbManageLibrary.Checked = True
                    End If

                    If oUserDetails.IsArchived = True Then
                        cbArchiveUser.Checked = True
                    End If

                Else
                    intEditUserID = 0 'Create new user
                End If
            End If

            ' The checkbox caption is built from the configurable label SysLabel21, lower-cased,
            ' at each first load.
            cbAssign.Text = "Can be assigned " & CStr(oGlobalSettings.SysLabels("SysLabel21")).ToLower

            ' Non-administrators see the permission and account controls locked. The three
            ' password checkboxes are set through Disabled rather than Enabled.
            If oSecurityCheck.RunCheck = True Then
                If oSecurityCheck.IsAdministrator() = False Then
                    'Disable everything 
                    lstUserType.Enabled = False
                    txtUsername.Enabled = False
                    cbLog.Enabled = False
                    cbAssign.Enabled = False
                    cbCannotChangePassword.Disabled = True
                    cbMustChangePassword.Disabled = True
                    cbPasswordNeverExpires.Disabled = True
                    cbReports.Enabled = False
                    cbAdminReports.Enabled = False
                    cbManageAssets.Enabled = False
                    cbManageLibrary.Enabled = False
                    cbArchiveUser.Enabled = False
                Else
                    'Should we disable the password textbox ?
                    txtPassword.Enabled = True
                End If
            End If

            ' Focus runs the client function cmdPWDChange; Update_Click writes a new password only
            ' when the posted pwdupdate field is 1.
            txtPassword.Attributes.Add("onfocus", "cmdPWDChange();")
            txtUsername.MaxLength = 100 'nvarchar(100)
            txtPassword.MaxLength = 100 'nvarchar(100)


            ' Each Set_ method appends items and then selects the stored value, so they run after
            ' the record is read and only on first load.
            Set_UserTitle(strTitle)
            Set_UserType(intUserType)
            Set_ScreenSaver()

            ' A non-empty theme in AppConfiguration wins over the global setting. The theme picker
            ' appears only when the chosen theme equals "Office365", e.g. an empty config value
            ' with a global value of "Office365" shows it.
            If AppConfiguration.ApplicationTheme <> "" Then
                If AppConfiguration.ApplicationTheme = "Office365" Then
                    lblUserTheme.Visible = True
                    lstUserTheme.Visible = True
                    Set_UserTheme(strUserTheme)
                Else
                    lblUserTheme.Visible = False
                    lstUserTheme.Visible = False
                End If
            ElseIf oGlobalSettings.ApplicationTheme = "Office365" Then
                lblUserTheme.Visible = True
                lstUserTheme.Visible = True
                Set_UserTheme(strUserTheme)
            Else
                lblUserTheme.Visible = False
                lstUserTheme.Visible = False
            End If

            ' Must follow the record load, since Set_Queues both filters by oUserDetails.UserID
            ' and preselects the stored default queue.
            Set_Queues(intDefaultQueueID, blnMyHome)
            Set_Timezones(strTimezone)
            Set_Regions(strRegion)

            ' Carries the final id to the postback, 0 for a new user; both Page_Load and
            ' Update_Click read it back from there.
            userid.Value = intEditUserID.ToString

            Page.DataBind()

        Else


            ' Despite its name, True means the save is skipped; Update_Click runs only while this
            ' stays False.
            Dim blnProceed As Boolean = False
            Dim intTestUserID As Integer
            Dim strTestUsername As String

            intErrCode = 0


            ' A non-numeric hidden id skips all checks and the save, leaving errorcode at 0.
            If IsNumeric(userid.Value) = True Then
                intEditUserID = CInt(userid.Value)
                strTestUsername = txtUsername.Text

                ' The candidate name is encrypted the same way the stored one is, so in mode 1 the
                ' lookup compares ciphertexts; mode 2 stores usernames as typed and needs no
                ' change.
                If intUNPWDEncryption = 1 Then
                    strTestUsername = oUtils.EncryptString(strTestUsername, "")
                End If

                ' The licence limit applies only when creating a user.
                If intEditUserID = 0 Then
                    If CheckNumUsersForLicense() = True Then
                        blnProceed = True 'Exceeded number of users allowed
                        intErrCode = 2
                    End If
                End If

                intTestUserID = -1
                ' IsUserExists returns -1 when no row holds this username.
                intTestUserID = IsUserExists(strTestUsername)

                ' Any match blocks a create. On an edit, a match blocks only when it belongs to
                ' someone else: editing user 5 when the name belongs to 9 gives error 1, but a
                ' match on 5 itself is allowed. A create that is both over the licence and a
                ' duplicate reports 1, since this assignment comes last.
                If intEditUserID = 0 And intTestUserID <> -1 Then
                    blnProceed = True 'Username is not unique - exists twice
                    intErrCode = 1
                End If

                If intEditUserID > 0 And intTestUserID <> -1 And intEditUserID <> intTestUserID Then
                    blnProceed = True 'Username is not unique - exists twice
                    intErrCode = 1 'Username is not unique - exists twice
                End If

                ' Non-administrators posting someone else's id are blocked here without an error
                ' code, so errorcode stays 0.
                If intEditUserID > 0 Then
                    If oSecurityCheck.RunCheck = True Then
                        If oSecurityCheck.IsAdministrator() = False And intEditUserID <> oSecurityCheck.UserID Then
                            blnProceed = True 'Non-administrators can only update their own details
                        End If
                    End If
                End If

                If blnProceed = False Then
                    If intEditUserID > 0 Then
                        'Load the existing details so the current user code is kept
                        oUserDetails.UserID = intEditUserID
                        ' Reloading the record puts the stored UserCode into oUserDetails so
                        ' Update_Click keeps it; for a new user nothing is loaded and Update_Click
                        ' makes a new code.
                        oUserDetails.GetUserDetails()
                    End If
                    Update_Click()
                End If
            End If

            ' Written on every postback, including skipped saves, for the client page to read.
            errorcode.Value = intErrCode.ToString
        End If
    End Sub


#Region "Custom Methods"

    ''' <summary>
    ''' Builds one INSERT or UPDATE from the posted control values and runs it, writes an optional
    ''' audit entry, and can end the session. It expects Page_Load to have set intUNPWDEncryption
    ''' and, for edits, loaded oUserDetails. It returns True on every path that completes.
    ''' </summary>
    Public Function Update_Click() As Boolean

        Dim intUserID As Integer = 0
        Dim strList1 As String = String.Empty
        Dim strList2 As String = String.Empty
        Dim strSQL1 As String = String.Empty
        Dim strUserCode As String = String.Empty
        Dim strUsername As String = String.Empty
        Dim strPassword As String = String.Empty

        strUsername = txtUsername.Text
        strPassword = txtPassword.Text

        ' A new code is the upper-cased GUID with hyphens removed, taking characters 1 to 8, so a
        ' GUID starting "ab12cd34-..." yields "AB12CD34".
        If oUserDetails.UserCode = "" Then
            'No user code - assign a random one to them
            strUserCode = Mid(Replace(Guid.NewGuid().ToString().ToUpper(), "-", ""), 1, 8)
        Else
            'Use the existing user code
            strUserCode = oUserDetails.UserCode
        End If

        ' A requested password change replaces the code with characters 5 to 12 of a fresh GUID.
        ' Otherwise the stored code is kept, so the encrypted password already saved stays paired
        ' with the same code.
        If IsNumeric(pwdupdate.Value) = True Then
            If CInt(pwdupdate.Value) = 1 Then
                'Only set new password when a change is requested
                strUserCode = Mid(Replace(Guid.NewGuid().ToString().ToUpper(), "-", ""), 5, 8) 'Generate a new random user code
            End If
        End If


        ' In mode 1 the username is encrypted with an empty key and the password with the user
        ' code; mode 2 encrypts only the password. These reassigned values are also what the audit
        ' text records as the username.
        Select Case intUNPWDEncryption
            Case 1
                strUsername = oUtils.EncryptString(strUsername, "")
                strPassword = oUtils.EncryptString(strPassword, strUserCode)

            Case 2
                strPassword = oUtils.EncryptString(strPassword, strUserCode)
        End Select

        ' Page_Load calls this only after checking that the same hidden field is numeric, so the
        ' implicit conversion here gets a number.
        intUserID = Request.Form("userid")

        If IsNumeric(intUserID) Then
            If intUserID = 0 Then 'insert new record
                ' Values in strList2 are matched to these columns by position, so a new column has
                ' to go into both strings at the same place.
                strList1 = "(UserType, UserTheme, UserTimezone, UserRegion, AliasUsername, UserCode, Username, Password, Title, FirstName, LastName, JobTitle, Organisation, Address1, City, State, Zip, Country, Home, Work, Mobile, Page, Email, Signature, Notes, LogonStatus, CanBeAssignedJobs, CallLookup, CanRunReports, CanRunAdminReports, CannotChangePassword, MustChangePassword, PasswordNeverExpires, CanManageAssets, CanManageLibrary, Archived, DefaultQueueID, PasswordLastUpdated)"
                ' Each text value is wrapped as N'...' with single quotes doubled, e.g. O'Brien
                ' becomes N'O''Brien'; numeric lists go through CInt first.
                strList2 = "(" & CInt(lstUserType.SelectedItem.Value).ToString & ", N'" & Replace(lstUserTheme.SelectedValue, "'", "''") & "', N'" & Replace(lstTimezone.SelectedItem.Value, "'", "''") & "', N'" & Replace(lstRegion.SelectedItem.Value, "'", "''") & "', N'" & Replace(hdnAliasUsername.Value, "'", "''") & "', N'" & Replace(strUserCode, "'", "''") & "', N'" & Replace(strUsername, "'", "''") & "', N'" & Replace(strPassword, "'", "''") & "', N'" & Replace(lstTitle.SelectedItem.Value, "'", "''") & "', N'" & Replace(txtFirstName.Text, "'", "''") & "', N'" & Replace(txtLastName.Text, "'", "''") & "', N'" & Replace(txtJobTitle.Text, "'", "''") & "', N'" & Replace(txtOrganisation.Text, "'", "''") & "', N'" & Replace(txtAddress.Text, "'", "''") & "', N'" & Replace(txtCity.Text, "'", "''") & "', N'" & Replace(txtState.Text, "'", "''") & "', N'" & Replace(txtZip.Text, "'", "''") & "', N'" & Replace(txtCountry.Text, "'", "''") & "', N'" & Replace(txtHome.Text, "'", "''") & "', N'" & Replace(txtWork.Text, "'", "''") & "', N'" & Replace(txtMobile.Text, "'", "''") & "', N'" & Replace(txtPage.Text, "'", "''") & "', N'" & Replace(txtEmail.Text, "'", "''") & "', N'" & Replace(txtSignature.Value, "'", "''") & "', N'" & Replace(txtNotes.Text, "'", "''") & "', "

                ' Flags follow the column order LogonStatus through Archived as 1 or 0, with
                ' CallLookup fixed at 0 in third place.
                If cbLog.Checked = True Then strList2 = strList2 & "1, " Else strList2 = strList2 & "0, "
                If cbAssign.Checked = True Then strList2 = strList2 & "1, " Else strList2 = strList2 & "0, "
                strList2 = strList2 & "0, " 'Always set to 0
                If cbReports.Checked = True Then strList2 = strList2 & "1, " Else strList2 = strList2 & "0, "
                If cbAdminReports.Checked = True Then strList2 = strList2 & "1, " Else strList2 = strList2 & "0, "
                If cbCannotChangePassword.Checked = True Then strList2 = strList2 & "1, " Else strList2 = strList2 & "0, "
                If cbMustChangePassword.Checked = True Then strList2 = strList2 & "1, " Else strList2 = strList2 & "0, "
                If cbPasswordNeverExpires.Checked = True Then strList2 = strList2 & "1, " Else strList2 = strList2 & "0, "
                If cbManageAssets.Checked = True Then strList2 = strList2 & "1, " Else strList2 = strList2 & "0, "
                If cbManageLibrary.Checked = True Then strList2 = strList2 & "1, " Else strList2 = strList2 & "0, "
                If cbArchiveUser.Checked = True Then strList2 = strList2 & "1, " Else strList2 = strList2 & "0, "

                ' The selected default queue fills DefaultQueueID, and GETDATE() fills
                ' PasswordLastUpdated, so every new user gets a password and timestamp whether or
                ' not pwdupdate was set.
                strList2 = strList2 & CInt(lstDefaultQueue.Items(lstDefaultQueue.SelectedIndex).Value).ToString & ", GETDATE())"

                strSQL1 = "INSERT INTO tbl_Users " & strList1 & " VALUES " & strList2

            Else

                'update existing record
                strSQL1 = "UPDATE tbl_Users Set UserType = " & CInt(lstUserType.SelectedItem.Value).ToString & ", UserTheme = N'" & Replace(lstUserTheme.SelectedValue, "'", "''") & "', UserTimezone = N'" & Replace(lstTimezone.SelectedItem.Value, "'", "''") & "', UserRegion = N'" & Replace(lstRegion.SelectedItem.Value, "'", "''") & "', AliasUsername = N'" & Replace(hdnAliasUsername.Value, "'", "''") & "', UserCode = N'" & Replace(strUserCode, "'", "''") & "', Username = N'" & Replace(strUsername, "'", "''") & "', "

                ' The password and its timestamp are updated only when pwdupdate is 1; otherwise
                ' the stored password and date are left unchanged.
                If IsNumeric(pwdupdate.Value) = True Then
                    If CInt(pwdupdate.Value) = 1 Then
                        strSQL1 = strSQL1 & "Password = '" & Replace(strPassword, "'", "''") & "', "
                        strSQL1 = strSQL1 & "PasswordLastUpdated = GETDATE(), "
                    End If
                End If

                ' Same quoting as the insert: each text field in N'...' with single quotes
                ' doubled.
                strSQL1 = strSQL1 & "Title = N'" & Replace(lstTitle.SelectedItem.Value, "'", "''") & "', FirstName = N'" & Replace(txtFirstName.Text, "'", "''") & "', LastName = N'" & Replace(txtLastName.Text, "'", "''") & "', JobTitle = N'" & Replace(txtJobTitle.Text, "'", "''") & "', Organisation = N'" & Replace(txtOrganisation.Text, "'", "''") & "', Address1 = N'" & Replace(txtAddress.Text, "'", "''") & "', City = N'" & Replace(txtCity.Text, "'", "''") & "', State = N'" & Replace(txtState.Text, "'", "''") & "', Zip = N'" & Replace(txtZip.Text, "'", "''") & "', Country = N'" & Replace(txtCountry.Text, "'", "''") & "', Home = N'" & Replace(txtHome.Text, "'", "''") & "', Work = N'" & Replace(txtWork.Text, "'", "''") & "', Mobile = N'" & Replace(txtMobile.Text, "'", "''") & "', Page = N'" & Replace(txtPage.Text, "'", "''") & "', Email = N'" & Replace(txtEmail.Text, "'", "''") & "', Signature = N'" & Replace(txtSignature.Value, "'", "''") & "', Notes = N'" & Replace(txtNotes.Text, "'", "''") & "', "

                If cbLog.Checked = True Then strSQL1 = strSQL1 & "LogonStatus = 1, " Else strSQL1 = strSQL1 & "LogonStatus = 0, "
                If cbAssign.Checked = True Then strSQL1 = strSQL1 & "CanBeAssignedJobs = 1, " Else strSQL1 = strSQL1 & "CanBeAssignedJobs = 0, "
                strSQL1 = strSQL1 & "CallLookup = 0, " 'Always set to 0
                If cbReports.Checked = True Then strSQL1 = strSQL1 & "CanRunReports = 1, " Else strSQL1 = strSQL1 & "CanRunReports = 0, "
                If cbAdminReports.Checked = True Then strSQL1 = strSQL1 & "CanRunAdminReports = 1, " Else strSQL1 = strSQL1 & "CanRunAdminReports = 0, "
                If cbCannotChangePassword.Checked = True Then strSQL1 = strSQL1 & "CannotChangePassword = 1, " Else strSQL1 = strSQL1 & "CannotChangePassword = 0, "
                If cbMustChangePassword.Checked = True Then strSQL1 = strSQL1 & "MustChangePassword = 1, " Else strSQL1 = strSQL1 & "MustChangePassword = 0, "
                If cbPasswordNeverExpires.Checked = True Then strSQL1 = strSQL1 & "PasswordNeverExpires = 1, " Else strSQL1 = strSQL1 & "PasswordNeverExpires = 0, "
                If cbManageAssets.Checked = True Then strSQL1 = strSQL1 & "CanManageAssets = 1, " Else strSQL1 = strSQL1 & "CanManageAssets = 0, "
                If cbManageLibrary.Checked = True Then strSQL1 = strSQL1 & "CanManageLibrary = 1, " Else strSQL1 = strSQL1 & "CanManageLibrary = 0, "
                If cbArchiveUser.Checked = True Then strSQL1 = strSQL1 & "Archived = 1, " Else strSQL1 = strSQL1 & "Archived = 0, "

                ' The WHERE clause uses the posted id, which Page_Load has already limited for
                ' non-administrators.
                strSQL1 = strSQL1 & "DefaultQueueID = " & CInt(lstDefaultQueue.Items(lstDefaultQueue.SelectedIndex).Value).ToString & " WHERE UserID = " & intUserID.ToString
            End If

            '******************************************************************************
            'Runs Insert/Update query
            '******************************************************************************
            Dim database As Microsoft.Practices.EnterpriseLibrary.Data.Database
            ' A new database object is created per call and the statement is run without checking
            ' how many rows changed.
            database = New Sql.SqlDatabase(strConnect)

            database.ExecuteNonQuery(CommandType.Text, strSQL1)
            '******************************************************************************

        End If

        'Update audit table
        If oGlobalSettings.UserAccessAudit = True Then
            ' Built from the display text of each list and the control values after the save. In
            ' mode 1 the username line shows the encrypted form, and the password is never
            ' included.
            Dim strAuditNotes As String = String.Empty

            strAuditNotes = "Manage User" & vbCr & "===================================" &
            "AliasUsername: " & hdnAliasUsername.Value & vbCr &
            "Username: " & strUsername & vbCr &
            "User Type: " & lstUserType.Items(lstUserType.SelectedIndex).Text & vbCr &
            "User Theme: " & lstUserTheme.Items(lstUserTheme.SelectedIndex).Text & vbCr &
            "User Timezone: " & lstTimezone.Items(lstTimezone.SelectedIndex).Text & vbCr &
            "User Region: " & lstRegion.Items(lstRegion.SelectedIndex).Text & vbCr &
            "Default View: " & lstDefaultQueue.Items(lstDefaultQueue.SelectedIndex).Text & vbCr &
            "Can Log On: " & If(cbLog.Checked = True, "Yes", "No") & vbCr &
            "Can Be Assigned Records: " & If(cbAssign.Checked = True, "Yes", "No") & vbCr &
            "Cannot Change Password: " & If(cbCannotChangePassword.Checked = True, "Yes", "No") & vbCr &
            "Must Change Password At Next Logon: " & If(cbMustChangePassword.Checked = True, "Yes", "No") & vbCr &
            "Password Never Expires: " & If(cbPasswordNeverExpires.Checked = True, "Yes", "No") & vbCr &
            "Can Run Reports: " & If(cbReports.Checked = True, "Yes", "No") & vbCr &
            "Can Run Admin Reports: " & If(cbAdminReports.Checked = True, "Yes", "No") & vbCr &
            "Can Manage Assets: " & If(cbManageAssets.Checked = True, "Yes", "No") & vbCr &
            "Can Manage Documents: " & If(cbManageLibrary.Checked = True, "Yes", "No") & vbCr &
            "Title: " & lstTitle.Items(lstTitle.SelectedIndex).Text & vbCr &
            "First Name: " & txtFirstName.Text & vbCr &
            "Last Name: " & txtLastName.Text & vbCr &
            "Job Title: " & txtJobTitle.Text & vbCr &
            "Organisation: " & txtOrganisation.Text & vbCr &
            "Address: " & txtAddress.Text & vbCr &
            "City: " & txtCity.Text & vbCr &
            "State: " & txtState.Text & vbCr &
            "Zip: " & txtZip.Text & vbCr &
            "Country: " & txtCountry.Text & vbCr &
            "Home: " & txtHome.Text & vbCr &
            "Work: " & txtWork.Text & vbCr &
            "Mobile: " & txtMobile.Text & vbCr &
            "Pager: " & txtPage.Text & vbCr &
            "Email: " & txtEmail.Text & vbCr &
            "Signature: " & txtSignature.Value & vbCr &
            "Notes: " & txtNotes.Text & vbCr &
            "Archived: " & If(cbArchiveUser.Checked = True, "Yes", "No")

            ' The entry is recorded against the signed-in user from oSecurityCheck, not the user
            ' being edited, with the fixed arguments passed as they stand.
            oSecurityCheck.SetUserAccessAudit(oSecurityCheck.UserID, -1, 102, 0, 0, strAuditNotes)
        End If

        ' Set from profile=1 on the first load, so a save made from that entry ends the current
        ' session after the write.
        If hdnProfileUpdate.Value = "1" Then
            'End the users session - forces them to logon again
            Session.Abandon()
        End If

        Return True

    End Function

    ''' <summary>
    ''' Lists the built-in themes, optionally adds extra theme folders, then selects the stored
    ''' value if it is present.
    ''' </summary>
    Public Function Set_UserTheme(strUserTheme As String) As Boolean
        ' Declared without a type, so it holds an Object.
        Dim intListIndex

        'Uses Office365 theme
        lstUserTheme.Items.Add(New ListItem("Default", "Default"))
        lstUserTheme.Items.Add(New ListItem("Dark", "Dark"))
        lstUserTheme.Items.Add(New ListItem("Dark Blue", "DarkBlue"))
        lstUserTheme.Items.Add(New ListItem("Green", "Green"))
        lstUserTheme.Items.Add(New ListItem("Light Blue", "LightBlue"))
        lstUserTheme.Items.Add(New ListItem("Orange", "Orange"))
        lstUserTheme.Items.Add(New ListItem("Testing", "Testing"))
        lstUserTheme.Items.Add(New ListItem("Red", "Red"))
        lstUserTheme.Items.Add(New ListItem("belroLor", "belroLor"))
        lstUserTheme.Items.Add(New ListItem("Custom", "Custom"))


        ' Extra folders under ~/css/theme are offered only when ThemeCode equals this exact
        ' string. Folder names matching a built-in value, ignoring case, are skipped: folders
        ' "Red" and "Purple" add only "Purple".
        If AppConfiguration.ThemeCode = "122484631914" Then
            If IO.Directory.Exists(Server.MapPath("~/css/theme")) = True Then
                Dim di As New IO.DirectoryInfo(Server.MapPath("~/css/theme"))
                Dim diar1 As IO.DirectoryInfo() = di.GetDirectories()
                Dim dra As IO.DirectoryInfo

                For Each dra In diar1
                    If dra.Name.ToLower <> "dark" And dra.Name.ToLower <> "darkblue" And dra.Name.ToLower <> "green" And dra.Name.ToLower <> "lightblue" And dra.Name.ToLower <> "orange" And dra.Name.ToLower <> "testing" And dra.Name.ToLower <> "red" And dra.Name.ToLower <> "belrolor" And dra.Name.ToLower <> "custom" Then
                        lstUserTheme.Items.Add(New ListItem(dra.Name, dra.Name))
                    End If
                Next
            End If
        End If

        lstUserTheme.DataBind()

        ' An empty or unknown stored theme leaves the first item, "Default", selected.
        If strUserTheme <> "" Then
            'Point to a specific item - if list value is provided
            intListIndex = lstUserTheme.Items.IndexOf(lstUserTheme.Items.FindByValue(strUserTheme))
            If intListIndex <> -1 Then
                lstUserTheme.SelectedIndex = intListIndex
            End If
        End If


        Return True

    End Function


    ''' <summary>
    ''' Values 0 to 4 are the stored UserType numbers; 0 is the placeholder, and the label for 4
    ''' comes from SysLabel8.
    ''' </summary>
    Public Function Set_UserType(intUserType As Integer) As Boolean

        Dim intListIndex As Integer = 0

        lstUserType.Items.Add(New ListItem("{ Select Below }", "0"))
        lstUserType.Items.Add(New ListItem("Administrator", "1"))
        lstUserType.Items.Add(New ListItem("System User", "2"))
        lstUserType.Items.Add(New ListItem("Guest Admin", "3"))
        lstUserType.Items.Add(New ListItem(oGlobalSettings.SysLabels("SysLabel8") & " Administrator", "4"))

        lstUserType.DataBind()

        ' A stored type of 0, as for a new user, leaves the placeholder selected.
        If intUserType <> 0 Then
            intListIndex = lstUserType.Items.IndexOf(lstUserType.Items.FindByValue(intUserType.ToString))

            If intListIndex <> -1 Then
                lstUserType.SelectedIndex = intListIndex
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Fills the title list and selects the stored title.
    ''' </summary>
    Public Function Set_UserTitle(strUserTitle As String) As Boolean

        Dim intListIndex As Integer = 0

        lstTitle.Items.Add(New ListItem("{ Select Below }", ""))
        lstTitle.Items.Add(New ListItem("Dr", "Dr"))
        lstTitle.Items.Add(New ListItem("Miss", "Miss"))
        lstTitle.Items.Add(New ListItem("Mr", "Mr"))
        lstTitle.Items.Add(New ListItem("Mrs", "Mrs"))
        lstTitle.Items.Add(New ListItem("Ms", "Ms"))
        lstTitle.Items.Add(New ListItem("Prof", "Prof"))

        lstTitle.DataBind()

        If strUserTitle <> "" Then
            ' Matched by text rather than value; the two are equal for every real title, so stored
            ' values such as "Mrs" are found.
            intListIndex = lstTitle.Items.IndexOf(lstTitle.Items.FindByText(strUserTitle))

            If intListIndex <> -1 Then
                lstTitle.SelectedIndex = intListIndex
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Only fills the list; nothing in this page selects a stored value or saves it. With no return
    ''' type declared, the True comes back as an Object.
    ''' </summary>
    Public Function Set_ScreenSaver()

        lstScreenSaver.Items.Add(New ListItem("{ Disabled }", "-1"))
        lstScreenSaver.Items.Add(New ListItem("1", "1"))
        lstScreenSaver.Items.Add(New ListItem("5", "5"))
        lstScreenSaver.Items.Add(New ListItem("10", "10"))
        lstScreenSaver.Items.Add(New ListItem("15", "15"))
        lstScreenSaver.Items.Add(New ListItem("30", "30"))
        lstScreenSaver.Items.Add(New ListItem("45", "45"))
        lstScreenSaver.Items.Add(New ListItem("60", "60"))
        lstScreenSaver.Items.Add(New ListItem("90", "90"))
        lstScreenSaver.Items.Add(New ListItem("120", "120"))

        lstScreenSaver.DataBind()

        Return True

    End Function

    ''' <summary>
    ''' Fills the default-view list from the database plus fixed entries, then selects intListValue.
    ''' </summary>
    Public Function Set_Queues(intListValue As Integer, blnMyHome As Boolean) As Boolean

        Dim intListIndex As Integer = 0
        Dim dsTemp As DataSet

        Dim objDatabase As Microsoft.Practices.EnterpriseLibrary.Data.Database
        objDatabase = New Sql.SqlDatabase(strConnect)


        ' The first half lists active queues (QueueStatus 1) the user belongs to, as type 0. The
        ' second lists active boards linked to those queues, as type 1, with ids mapped to -10000
        ' minus the board id so board 3 becomes -10003 and stays clear of the small fixed negative
        ' values. Boards sort first, then queues, each by name.
        strSQL = "SELECT tbl_QueueUsers.QueueID As OptionValue, tbl_Queues.QueueName As OptionText, 0 As OptionType " & _
                 "FROM tbl_QueueUsers INNER JOIN tbl_Queues ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID " & _
                 "WHERE UserID = " & oUserDetails.UserID.ToString & " AND QueueStatus = 1 " & _
                 " UNION " & _
                 "SELECT DISTINCT (-10000 - tbl_versaBoard.versaBoardID) As OptionValue, tbl_versaBoard.BoardName As OptionText, 1 As OptionType " & _
                 "FROM tbl_versaBoard INNER JOIN tbl_versaBoardQueues ON tbl_versaBoardQueues.versaBoardID = tbl_versaBoard.versaBoardID " & _
                                  "INNER JOIN tbl_QueueUsers ON tbl_QueueUsers.QueueID = tbl_versaBoardQueues.QueueID AND tbl_QueueUsers.UserID = " & oUserDetails.UserID.ToString & _
                 "WHERE tbl_versaBoard.Status = 1 " & _
                 " ORDER BY OptionType DESC, OptionText"


        Dim objLI As ListItem
        Dim intLoop As Integer

        dsTemp = New DataSet
        dsTemp = objDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        If dsTemp.Tables(0).Rows.Count > 0 Then
            For intLoop = 0 To dsTemp.Tables(0).Rows.Count - 1
                objLI = New ListItem(CType(dsTemp.Tables(0).Rows(intLoop).Item("OptionText"), String), CType(dsTemp.Tables(0).Rows(intLoop).Item("OptionValue"), String))
                ' The row type decides the OptionGroup attribute: queues get the SysLabel22 label,
                ' boards get "versaBoards".
                If dsTemp.Tables(0).Rows(intLoop).Item("OptionType") = "0" Then
                    objLI.Attributes("OptionGroup") = CStr(oGlobalSettings.SysLabels("SysLabel22"))
                Else
                    objLI.Attributes("OptionGroup") = "versaBoards"
                End If
                lstDefaultQueue.Items.Add(objLI)
            Next
        End If

        dsTemp.Dispose()
        objDatabase = Nothing

        lstDefaultQueue.DataBind()

        ' Each Insert at position 0 pushes earlier ones down. The final top of the list is: My CRM
        ' when CRMModule is 2, My Summary, My Home when enabled, the SysLabel21 entry, My Tasks,
        ' then boards and queues.
        lstDefaultQueue.Items.Insert(0, New ListItem("My Tasks", "-3"))
        lstDefaultQueue.Items.Insert(0, New ListItem("My " & CStr(oGlobalSettings.SysLabels("SysLabel21")), "-1"))

        If blnMyHome = True Then
            lstDefaultQueue.Items.Insert(0, New ListItem("My Home", "-2"))
        End If

        lstDefaultQueue.Items.Insert(0, New ListItem("My Summary", "-5"))

        If oGlobalSettings.CRMModule = 2 Then
            lstDefaultQueue.Items.Insert(0, New ListItem("My CRM", "-101"))
        End If


        ' 0 means keep the first item selected; a value no longer in the list, such as a queue the
        ' user has left, also leaves the first item selected.
        If intListValue <> 0 Then
            intListIndex = lstDefaultQueue.Items.IndexOf(lstDefaultQueue.Items.FindByValue(intListValue.ToString))
            If intListIndex <> -1 Then
                lstDefaultQueue.SelectedIndex = intListIndex
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Loads timezones ordered by offset, adds an empty-valued placeholder at the top, and selects
    ''' the stored name.
    ''' </summary>
    Public Sub Set_Timezones(strListValue As String)

        Dim intListIndex As Integer = 0
        Dim srReader As SqlClient.SqlDataReader
        Dim database As Microsoft.Practices.EnterpriseLibrary.Data.Database

        database = New Sql.SqlDatabase(strConnect)

        strSQL = "SELECT TimezoneName, TimezoneLabel FROM tbl_Timezone ORDER BY TimezoneOffsetMinutes "
        ' The reader is closed right after the loop, since the form only needs the label and name
        ' pairs it read.
        srReader = database.ExecuteReader(CommandType.Text, strSQL)

        While srReader.Read()
            lstTimezone.Items.Add(New ListItem(srReader("TimezoneLabel"), srReader("TimezoneName")))
        End While

        srReader.Close()
        srReader = Nothing

        lstTimezone.DataBind()
        ' The placeholder is inserted after DataBind so its empty value sits first; an empty
        ' stored value skips the search and keeps it selected.
        lstTimezone.Items.Insert(0, New ListItem("{ Select Below }", ""))

        If strListValue <> "" Then
            intListIndex = lstTimezone.Items.IndexOf(lstTimezone.Items.FindByValue(strListValue))

            If intListIndex <> -1 Then
                lstTimezone.SelectedIndex = intListIndex
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as Set_Timezones, using culture rows sorted by display name, with the culture
    ''' name as each item's value.
    ''' </summary>
    Public Sub Set_Regions(strListValue As String)

        Dim intListIndex As Integer = 0
        Dim srReader As SqlClient.SqlDataReader
        Dim database As Microsoft.Practices.EnterpriseLibrary.Data.Database

        database = New Sql.SqlDatabase(strConnect)

        strSQL = "SELECT Name, DisplayName FROM tbl_CultureInfo ORDER BY DisplayName "
        srReader = database.ExecuteReader(CommandType.Text, strSQL)

        While srReader.Read()
            lstRegion.Items.Add(New ListItem(srReader("DisplayName"), srReader("Name")))
        End While

        srReader.Close()
        srReader = Nothing

        lstRegion.DataBind()
        lstRegion.Items.Insert(0, New ListItem("{ Select Below }", ""))

        If strListValue <> "" Then
            intListIndex = lstRegion.Items.IndexOf(lstRegion.Items.FindByValue(strListValue))

            If intListIndex <> -1 Then
                lstRegion.SelectedIndex = intListIndex
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the UserID of the first row whose stored username equals the argument exactly, or -1
    ''' when none. In mode 1 callers pass the encrypted form.
    ''' </summary>
    Public Function IsUserExists(strUsername As String) As Integer

        Dim intUserID As Integer = -1
        Dim srReader As SqlClient.SqlDataReader
        Dim database As Microsoft.Practices.EnterpriseLibrary.Data.Database

        database = New Sql.SqlDatabase(strConnect)


        strSQL = "SELECT UserID FROM tbl_Users WHERE Username = '" & Replace(strUsername, "'", "''") & "'"

        srReader = database.ExecuteReader(CommandType.Text, strSQL)

        ' Only the first row is read; if several rows share the name, which one comes back depends
        ' on the database's row order.
        If srReader.Read Then
            If Not IsDBNull(srReader("UserID")) Then
                intUserID = CInt(srReader("UserID"))
            End If
        End If

        srReader.Close()

        srReader = Nothing

        Return intUserID

    End Function

    ''' <summary>
    ''' True means a new user must be refused. It starts True, so a failed CheckLicenseKey also
    ''' blocks creation.
    ''' </summary>
    Public Function CheckNumUsersForLicense() As Boolean


        Dim blnExceedUserLicense As Boolean = True
        Dim oApplicationLicense As New ApplicationLicense

        oApplicationLicense.ConnectionString = strConnect

        If oApplicationLicense.CheckLicenseKey("") Then
            ' Blocks only when the count is above MaxUsers and MaxUsers is below 4095: with
            ' MaxUsers 10, a count of 11 blocks and 10 passes, while MaxUsers 4095 never blocks.
            ' The -1 + 1 leaves the count unchanged.
            If (oApplicationLicense.Get_UserCount() - 1 + 1) > oApplicationLicense.MaxUsers And oApplicationLicense.MaxUsers < 4095 Then
                blnExceedUserLicense = True
            Else
                blnExceedUserLicense = False
            End If
        End If

        oApplicationLicense = Nothing

        Return blnExceedUserLicense

    End Function


#End Region


End Class
