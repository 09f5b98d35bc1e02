' Lets a logged-on client view and edit their own contact profile. Page_Load first requires a
' passing client security check, then a numeric "CanManageProfile" setting of 1 combined with the
' session user's own CanManageProfile flag, and redirects to the logon or denied page otherwise.
' It then resolves the session username to a single record number and loads that contact through
' the shared oIxvadorCATContacts object. The first request copies the contact into the form, while
' any postback copies the form back through Update_Click, saves it and redirects to close.htm.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports AlreRen.belroLor.Library
Imports System.Math


Public Class manageversaCATProfile
    Inherits System.Web.UI.Page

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

    ''' <summary>
    ''' Read once per page instance from the "DSN" connection string, and handed to both helper
    ''' objects and to GetIDByUsername.
    ''' </summary>
    Private strSQL As String = "", strConnect As String = ConfigurationManager.ConnectionStrings("DSN").ConnectionString
    Private intSiteID As Integer = CInt(ConfigurationManager.AppSettings("SiteID"))
    ''' <summary>
    ''' Page_Load resets this and recomputes it on every request from the configuration setting and
    ''' the session user.
    ''' </summary>
    Private blnCanManageProfile As Boolean = False
    Private oUtils As New utils1
    Public oClientSecurityCheck As New ClientSecurityCheck
    Public oIxvadorCATContacts As New IxvadorCATContacts
    
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' blnCheckCanManageProfile starts True, but it only matters once the security check has
        ' passed, and then it is overwritten from the session user.
        Dim intUserID As Integer = 0, blnLogonCheck As Boolean = False, strUsername As String = "", blnCheckCanManageProfile As Boolean = True

        If oClientSecurityCheck.RunCheck Then
            blnLogonCheck = True
            ' Assumes a passing check leaves a ClientDetails object in Session("SYSTEM_USER").
            blnCheckCanManageProfile = DirectCast(Session("SYSTEM_USER"), ClientDetails).CanManageProfile
        End If

        ' Response.Redirect with one argument ends the response, so nothing below runs for a user
        ' who fails the check.
        If Not blnLogonCheck Then Response.Redirect("logon1.aspx")

        ' Both conditions must hold: the setting must be numeric and equal 1, and the user's flag
        ' must be True. For example, a setting of "1" with a user flag of False is denied, and a
        ' setting of "yes" is denied for every user.
        blnCanManageProfile = False
        If IsNumeric(ConfigurationManager.AppSettings("CanManageProfile")) Then
            If CInt(ConfigurationManager.AppSettings("CanManageProfile")) = 1 Then blnCanManageProfile = True
        End If
        If blnCanManageProfile AndAlso Not blnCheckCanManageProfile Then blnCanManageProfile = False

        If Not blnCanManageProfile Then Response.Redirect("denied.aspx")

        ' Both objects need their connection string before Get_ContactDetails or
        ' Set_ContactDetails runs.
        oUtils.ConnectionString = strConnect
        oIxvadorCATContacts.ConnectionString = strConnect

        strUsername = DirectCast(Session("SYSTEM_USER"), ClientDetails).Username

        ' Fails unless the username matches exactly one record, so duplicate or unknown usernames
        ' are sent to the denied page.
        If Not GetIDByUsername(strUsername, intUserID) Then Response.Redirect("denied.aspx")

        oIxvadorCATContacts.ID = intUserID
        ' Loads on every request, so a postback saves over freshly loaded values and leaves any
        ' field the form does not write back unchanged.
        oIxvadorCATContacts.Get_ContactDetails()

        If Not Page.IsPostBack Then
            txtUsername.Text = oIxvadorCATContacts.Username
            cbLog.Checked = oIxvadorCATContacts.Status
            txtTitle.Text = oIxvadorCATContacts.Title
            txtFirstName.Text = oIxvadorCATContacts.FirstName
            txtMiddleName.Text = oIxvadorCATContacts.MiddleName
            txtLastName.Text = oIxvadorCATContacts.Surname
            txtKnownAs.Text = oIxvadorCATContacts.KnownAs
            txtJobTitle.Text = oIxvadorCATContacts.JobTitle
            txtCompany.Text = oIxvadorCATContacts.Company

            txtEmployeeNumber.Value = oIxvadorCATContacts.EmployeeNumber
            txtOrgLevel1.Value = oIxvadorCATContacts.BOrg1
            txtOrgLevel2.Value = oIxvadorCATContacts.BOrg2
            txtOrgLevel3.Value = oIxvadorCATContacts.BOrg3
            txtOrgLevel4.Value = oIxvadorCATContacts.BOrg4
            txtSite.Value = oIxvadorCATContacts.Site
            txtCostCentre.Value = oIxvadorCATContacts.CostCentre
            txtComputerNumber.Value = oIxvadorCATContacts.ComputerNum

            txtStreet.Text = oIxvadorCATContacts.Street
            txtCity.Text = oIxvadorCATContacts.City
            txtState.Text = oIxvadorCATContacts.State
            txtZip.Text = oIxvadorCATContacts.Zip
            txtCountry.Text = oIxvadorCATContacts.Country
            txtPhone.Text = oIxvadorCATContacts.Phone
            txtFax.Text = oIxvadorCATContacts.Fax
            txtMobile.Text = oIxvadorCATContacts.Mobile
            txtEmail.Text = oIxvadorCATContacts.Email
            txtWeb.Text = oIxvadorCATContacts.Web
            txtHomeStreet.Text = oIxvadorCATContacts.HomeStreet
            txtHomeCity.Text = oIxvadorCATContacts.HomeCity
            txtHomeState.Text = oIxvadorCATContacts.HomeState
            txtHomeZip.Text = oIxvadorCATContacts.HomeZip
            txtHomeCountry.Text = oIxvadorCATContacts.HomeCountry
            txtHomePhone.Text = oIxvadorCATContacts.HomePhone
            txtHomeFax.Text = oIxvadorCATContacts.HomeFax
            txtHomeMobile.Text = oIxvadorCATContacts.HomeMobile
            txtHomeEmail.Text = oIxvadorCATContacts.HomeEmail
            txtHomeWeb.Text = oIxvadorCATContacts.HomeWeb

            ' Username, password, login status and email are shown read-only, and focusing the
            ' password box calls the client-side cmdPWDChange function.
            txtUsername.Enabled = False
            txtPassword.Enabled = False
            cbLog.Enabled = False
            txtEmail.Enabled = False
            txtPassword.Attributes.Add("onbeforeeditfocus", "cmdPWDChange();")

            Page.DataBind()
        Else
            ' Every postback is treated as a save, whatever control caused it, and the result of
            ' Update_Click is not checked.
            Update_Click()
            Response.Redirect("close.htm")
        End If
    End Sub

    ''' <summary>
    ''' Copies the form fields onto the loaded contact and saves it. Username, status and email are
    ''' not copied back. The password changes only when the new entry is non-empty and matches the
    ''' confirmation, so "abc" against "abd" keeps the old password without any message.
    ''' </summary>
    Public Function Update_Click() As Boolean
        If txtNewPassword.Text <> "" Then
            If txtNewPassword.Text = txtConfirmPassword.Text Then oIxvadorCATContacts.Password = txtNewPassword.Text
        End If
        oIxvadorCATContacts.Title = txtTitle.Text
        oIxvadorCATContacts.FirstName = txtFirstName.Text
        oIxvadorCATContacts.MiddleName = txtMiddleName.Text
        oIxvadorCATContacts.Surname = txtLastName.Text
        oIxvadorCATContacts.KnownAs = txtKnownAs.Text
        oIxvadorCATContacts.Company = txtCompany.Text
        oIxvadorCATContacts.JobTitle = txtJobTitle.Text
        oIxvadorCATContacts.EmployeeNumber = txtEmployeeNumber.Value
        oIxvadorCATContacts.BOrg1 = txtOrgLevel1.Value
        oIxvadorCATContacts.BOrg2 = txtOrgLevel2.Value
        oIxvadorCATContacts.BOrg3 = txtOrgLevel3.Value
        oIxvadorCATContacts.BOrg4 = txtOrgLevel4.Value
        oIxvadorCATContacts.Site = txtSite.Value
        oIxvadorCATContacts.CostCentre = txtCostCentre.Value
        oIxvadorCATContacts.ComputerNum = txtComputerNumber.Value
        oIxvadorCATContacts.Street = txtStreet.Text
        oIxvadorCATContacts.City = txtCity.Text
        oIxvadorCATContacts.State = txtState.Text
        oIxvadorCATContacts.Zip = txtZip.Text
        oIxvadorCATContacts.Country = txtCountry.Text
        oIxvadorCATContacts.Phone = txtPhone.Text
        oIxvadorCATContacts.Mobile = txtMobile.Text
        oIxvadorCATContacts.Fax = txtFax.Text
        oIxvadorCATContacts.Web = txtWeb.Text
        oIxvadorCATContacts.HomeStreet = txtHomeStreet.Text
        oIxvadorCATContacts.HomeCity = txtHomeCity.Text
        oIxvadorCATContacts.HomeState = txtHomeState.Text
        oIxvadorCATContacts.HomeZip = txtHomeZip.Text
        oIxvadorCATContacts.HomeCountry = txtHomeCountry.Text
        oIxvadorCATContacts.HomePhone = txtHomePhone.Text
        oIxvadorCATContacts.HomeMobile = txtHomeMobile.Text
        oIxvadorCATContacts.HomeFax = txtHomeFax.Text
        oIxvadorCATContacts.HomeEmail = txtHomeEmail.Text
        oIxvadorCATContacts.HomeWeb = txtHomeWeb.Text

        oIxvadorCATContacts.Set_ContactDetails()
        ' The contact object is released after saving, so this method can run only once per
        ' request and only after Page_Load has loaded the contact.
        oIxvadorCATContacts = Nothing
        Update_Click = True
    End Function

    ''' <summary>
    ''' Returns True and sets intUserID only when exactly one tbl_ClientAccess row has this
    ''' username. On False, intUserID keeps the value the caller passed in.
    ''' </summary>
    Public Function GetIDByUsername(ByVal strUsername As String, ByRef intUserID As Integer) As Boolean
        Dim dbData As SqlDatabase, dtrData As SqlDataReader, strSQL As String = ""
        Dim intCount As Integer = 0, intFoundID As Integer = 0, blnReturnValue As Boolean = False
        Dim cmdData As DbCommand

        dbData = New SqlDatabase(strConnect)
        ' The username is passed as a parameter rather than concatenated, and TOP 5 caps how many
        ' rows are read when looking for duplicates.
        strSQL = "SELECT TOP 5 RecNum FROM tbl_ClientAccess WHERE Username = @Username"
        cmdData = dbData.GetSqlStringCommand(strSQL)
        dbData.AddInParameter(cmdData, "@Username", DbType.String, strUsername)
        dtrData = CType(dbData.ExecuteReader(cmdData), SqlDataReader)

        ' intFoundID ends up holding the last row read. For example, zero rows give a count of 0
        ' and two rows give a count of 2, and both return False.
        While dtrData.Read()
            intCount += 1
            intFoundID = CInt(dtrData("RecNum"))
        End While

        If intCount = 1 Then
            intUserID = intFoundID
            blnReturnValue = True
        Else
            blnReturnValue = False
        End If

        dtrData.Close()
        dtrData = Nothing
        dbData = Nothing

        Return blnReturnValue
    End Function

End Class
