' Shows one contact record for editing and saves it back. On the first request it loads the record
' whose number comes in the "recnum" query string into oVersaCATContacts, decrypts the username
' when encryption is on, and fills text boxes and hidden fields. The OK button is enabled only for
' administrators. On postback, an administrator's submission goes through Update_Click, which
' copies the form back into the same object and writes it; every postback then redirects to
' close.htm. The hidden record number and CID carry the record's identity between the two
' requests.
Imports System.Net.Mail
Imports AlreRen.belroLor.Library
Imports GlobalSettings = AlreRen.belroLor.Library.GlobalSettings

Partial Class VersaCAT_Contact
    Inherits System.Web.UI.Page

    Dim strSQL As String
    ''' <summary>
    ''' Read when the page object is built. The contact objects use this string, while the security
    ''' and utility helpers get GlobalSettings.ConnectionString in Page_Load.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Stays False until Page_Load copies the site setting. Update_Click and GetStoredPassword read
    ''' it, so they depend on Page_Load running first, as it does when Page_Load calls Update_Click.
    ''' </summary>
    Dim blnUNPWDEncryption As Boolean = False
    Dim intSiteID As Integer = 0
    Dim oSecurityCheck As New SecurityCheck
    Dim oUtils As New AlreRen.belroLor.Library.utils1
    Public oVersaCATContacts As New VersaCATContacts
	Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the ASP.NET Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
#Region " Web Form Designer Generated Code "

    'This call is required by the ASP.NET Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lContactID As Integer
        intSiteID = oGlobalSettings.SiteID
        blnUNPWDEncryption = oGlobalSettings.UNPWDEncryption
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oUtils.ConnectionString = oGlobalSettings.ConnectionString
        ' With no numeric recnum, ID stays 0 and hdnRecNum is sent as "0", which Update_Click
        ' later reads back as record 0.
        oVersaCATContacts.ID = 0
        oVersaCATContacts.ConnectionString = strConnect

        If Not Page.IsPostBack Then
            'read details, format and display
            If IsNumeric(Request.QueryString("recnum")) Then
                ' IsNumeric accepts decimals and CInt rounds them, so "12.6" loads record 13. A
                ' numeric value beyond the Integer range, such as "99999999999", makes CInt throw
                ' an OverflowException.
                lContactID = CInt(Request.QueryString("recnum"))
                oVersaCATContacts.ID = lContactID
                'lets get some information
                If oVersaCATContacts.Get_ContactDetails Then
                    If blnUNPWDEncryption Then
                        'need to decrypt the username
                        oVersaCATContacts.Username = oUtils.DecryptString(oVersaCATContacts.Username)
                    End If
                    txtUsername.Text = oVersaCATContacts.Username
                    ' Update_Click reads this back and uses 0 when the value is not numeric.
                    hdnCID.Value = oVersaCATContacts.CID.ToString
                    cbLog.Checked = oVersaCATContacts.Status
                    txtTitle.Text = oVersaCATContacts.Title
                    txtFirstName.Text = oVersaCATContacts.FirstName
                    txtMiddleName.Text = oVersaCATContacts.MiddleName
                    txtLastName.Text = oVersaCATContacts.Surname
                    txtKnownAs.Text = oVersaCATContacts.KnownAs
                    txtJobTitle.Text = oVersaCATContacts.JobTitle
                    txtCompany.Text = oVersaCATContacts.Company

                    ' These values have no text boxes. Hidden fields carry them through the round
                    ' trip so that Set_ContactDetails writes them back as they were loaded.
                    hdnEmployeeNumber.Value = oVersaCATContacts.EmployeeNumber
                    hdnOrgLevel1.Value = oVersaCATContacts.BOrg1
                    hdnOrgLevel2.Value = oVersaCATContacts.BOrg2
                    hdnOrgLevel3.Value = oVersaCATContacts.BOrg3
                    hdnOrgLevel4.Value = oVersaCATContacts.BOrg4
                    hdnSite.Value = oVersaCATContacts.Site
                    hdnCostCentre.Value = oVersaCATContacts.CostCentre
                    hdnComputerNumber.Value = oVersaCATContacts.ComputerNum

                    txtStreet.Text = oVersaCATContacts.Street
                    txtCity.Text = oVersaCATContacts.City
                    txtState.Text = oVersaCATContacts.State
                    txtZip.Text = oVersaCATContacts.Zip
                    txtCountry.Text = oVersaCATContacts.Country
                    txtPhone.Text = oVersaCATContacts.Phone
                    txtFax.Text = oVersaCATContacts.Fax
                    txtMobile.Text = oVersaCATContacts.Mobile
                    txtEmail.Text = oVersaCATContacts.Email
                    txtWeb.Text = oVersaCATContacts.Web

                    txtHomeStreet.Text = oVersaCATContacts.HomeStreet
                    txtHomeCity.Text = oVersaCATContacts.HomeCity
                    txtHomeState.Text = oVersaCATContacts.HomeState
                    txtHomeZip.Text = oVersaCATContacts.HomeZip
                    txtHomeCountry.Text = oVersaCATContacts.HomeCountry
                    txtHomePhone.Text = oVersaCATContacts.HomePhone
                    txtHomeFax.Text = oVersaCATContacts.HomeFax
                    txtHomeMobile.Text = oVersaCATContacts.HomeMobile
                    txtHomeEmail.Text = oVersaCATContacts.HomeEmail
                    txtHomeWeb.Text = oVersaCATContacts.HomeWeb

                    txtNotes.Text = oVersaCATContacts.Notes

                End If
            End If

            ' Disabled by default. It is enabled only when RunCheck and IsAdministrator both
            ' return True.
            btnOK.Disabled = True
            If oSecurityCheck.RunCheck Then
                If oSecurityCheck.IsAdministrator Then
                    btnOK.Disabled = False
                End If
            End If
            ' The password box is never filled from the record. Clicking it calls the client
            ' function cmdPWDChange, and Update_Click reads pwdupdate to decide whether the typed
            ' password is saved.
            txtPassword.Attributes.Add("onclick", "cmdPWDChange();")
            hdnRecNum.Value = oVersaCATContacts.ID.ToString
            ' Evaluates the page's binding expressions, which can read the public
            ' oVersaCATContacts and oGlobalSettings fields.
            Me.Page.DataBind()
        Else
            'update info
            If oSecurityCheck.RunCheck Then
                ' A non-administrator's postback skips the save but is still redirected below.
                If oSecurityCheck.IsAdministrator Then
                    Update_Click()
                End If
            End If
            Response.Redirect("../../close.htm")
        End If
    End Sub

    ''' <summary>
    ''' Copies every form value into oVersaCATContacts and saves it. It always returns True,
    ''' whatever the save does.
    ''' </summary>
    Function Update_Click() As Boolean
        Dim intContactID As Integer
        Dim lRecNum As Integer
        Dim strUserName, strPassword As String
        strUserName = txtUsername.Text
        strPassword = txtPassword.Text
        ' Both values are encrypted here, before any branch uses them, so the typed password is
        ' stored in the same form as the username.
        If blnUNPWDEncryption Then
            strUserName = oUtils.EncryptString(strUserName)
            strPassword = oUtils.EncryptString(strPassword)
        End If

        ' "0" is numeric, so a page opened without a record ends up here with lRecNum = 0.
        If Not IsNumeric(hdnRecNum.Value) Then
            'adding
            lRecNum = 0
        Else
            lRecNum = CInt(hdnRecNum.Value)
        End If
        If Not IsNumeric(hdnCID.Value) Then
            intContactID = 0
        Else
            intContactID = CInt(hdnCID.Value)
        End If

        oVersaCATContacts.CID = intContactID
        oVersaCATContacts.ID = lRecNum
        oVersaCATContacts.Username = strUserName
        ' CInt throws if pwdupdate is empty or not numeric. Any value other than 1 keeps the
        ' stored password. GetStoredPassword returns it decrypted and it is re-encrypted below, so
        ' with encryption on the saved value goes through a decrypt and re-encrypt cycle.
        If CInt(pwdupdate.Value) = 1 Then
            oVersaCATContacts.Password = strPassword
        Else
            oVersaCATContacts.Password = GetStoredPassword(lRecNum)
            If blnUNPWDEncryption Then
                oVersaCATContacts.Password = oUtils.EncryptString(oVersaCATContacts.Password)
            End If
        End If

        oVersaCATContacts.Title = txtTitle.Text
        oVersaCATContacts.FirstName = txtFirstName.Text
        oVersaCATContacts.MiddleName = txtMiddleName.Text
        oVersaCATContacts.Surname = txtLastName.Text
        oVersaCATContacts.KnownAs = txtKnownAs.Text
        oVersaCATContacts.Company = txtCompany.Text
        oVersaCATContacts.JobTitle = txtJobTitle.Text

        oVersaCATContacts.EmployeeNumber = hdnEmployeeNumber.Value
        oVersaCATContacts.BOrg1 = hdnOrgLevel1.Value
        oVersaCATContacts.BOrg2 = hdnOrgLevel2.Value
        oVersaCATContacts.BOrg3 = hdnOrgLevel3.Value
        oVersaCATContacts.BOrg4 = hdnOrgLevel4.Value
        oVersaCATContacts.Site = hdnSite.Value
        oVersaCATContacts.CostCentre = hdnCostCentre.Value
        oVersaCATContacts.ComputerNum = hdnComputerNumber.Value

        oVersaCATContacts.Street = txtStreet.Text
        oVersaCATContacts.City = txtCity.Text
        oVersaCATContacts.State = txtState.Text
        oVersaCATContacts.Zip = txtZip.Text
        oVersaCATContacts.Country = txtCountry.Text
        oVersaCATContacts.Phone = txtPhone.Text
        oVersaCATContacts.Mobile = txtMobile.Text
        oVersaCATContacts.Fax = txtFax.Text
        oVersaCATContacts.Email = txtEmail.Text
        oVersaCATContacts.Web = txtWeb.Text

        oVersaCATContacts.HomeStreet = txtHomeStreet.Text
        oVersaCATContacts.HomeCity = txtHomeCity.Text
        oVersaCATContacts.HomeState = txtHomeState.Text
        oVersaCATContacts.HomeZip = txtHomeZip.Text
        oVersaCATContacts.HomeCountry = txtHomeCountry.Text
        oVersaCATContacts.HomePhone = txtHomePhone.Text
        oVersaCATContacts.HomeMobile = txtHomeMobile.Text
        oVersaCATContacts.HomeFax = txtHomeFax.Text
        oVersaCATContacts.HomeEmail = txtHomeEmail.Text
        oVersaCATContacts.HomeWeb = txtHomeWeb.Text

        oVersaCATContacts.Notes = txtNotes.Text
        oVersaCATContacts.Status = cbLog.Checked

        ' The return value of the save is not checked.
        oVersaCATContacts.Set_ContactDetails()

        ' The page-level object is released, so nothing after this point in the request can read
        ' it.
        oVersaCATContacts = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Uses a separate VersaCATContacts instance so that loading does not overwrite the fields
    ''' Update_Click has already set on oVersaCATContacts. It returns "" for a record number of zero
    ''' or less, or when the load fails.
    ''' </summary>
    Private Function GetStoredPassword(ByVal lRecNum As Integer) As String
        If lRecNum <= 0 Then
            Return ""
        End If
        Dim oStored As New VersaCATContacts
        oStored.ConnectionString = strConnect
        oStored.ID = lRecNum
        If Not oStored.Get_ContactDetails Then
            Return ""
        End If
        If blnUNPWDEncryption Then
            ' Returns plain text so the caller can apply encryption the same way on both password
            ' paths.
            Return oUtils.DecryptString(oStored.Password)
        End If
        Return oStored.Password
    End Function
End Class
