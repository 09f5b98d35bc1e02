' Edits one contact record through an SRSContacts object that is bound to the CRM connection
' string. On first load it reads recnum from the query string and loads that contact when the
' number is nonzero. It then copies the contact's fields into the form and fills the title and SLA
' lists, selecting the stored values. On postback it reloads the record named by the hidden record
' number, overwrites its fields from the form, saves it with Set_ContactDetails and redirects to
' close.htm. Set_SLA opens its own query with the connection string that Page_Load sets, so
' Page_Load must run first.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Imports System.Data.SqlClient

Partial Public Class versaContax_Contact
    Inherits System.Web.UI.Page

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Empty until Page_Load copies GlobalSettings.CRMDSN into it; Set_SLA builds its database
    ''' object from this value.
    ''' </summary>
    Private strConnect As String = ""
    Public oGlobalSettings As New GlobalSettings
    Public oSRSContacts As New SRSContacts

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set before either branch because loading, saving and the SLA query all depend on it.
        strConnect = oGlobalSettings.CRMDSN
        oSRSContacts.ConnectionString = strConnect

        Dim recnum As Integer
        Dim lngCompanyID As Integer
        Dim lngContactID As Integer

        If Page.IsPostBack = False Then
            'if page not posting back

            If IsNumeric(Request.QueryString("ContactMode")) = True Then
                ' Only the value 1 sets the hidden mode; any other number, or a non-numeric value,
                ' leaves hdnContactMode unchanged.
                If CInt(Request.QueryString("ContactMode")) = 1 Then
                    hdnContactMode.Value = "1"
                End If
            End If


            'Look for "recnum" in the query string
            If IsNumeric(Request.QueryString("recnum")) = True Then
                ' For example, ?recnum=42 loads contact 42, while a missing or non-numeric value
                ' gives 0. With 0 the lookup is skipped and the form is filled from a fresh
                ' SRSContacts.
                recnum = CInt(Request.QueryString("recnum"))
            Else
                recnum = 0
            End If

            If recnum <> 0 Then
                oSRSContacts.ID = recnum
                oSRSContacts.Get_ContactDetails()
            End If

            ' txtRecNum carries the record number to the postback branch. lngCompanyID and
            ' lngContactID are never assigned, so both hidden fields receive 0.
            txtRecNum.Value = recnum.ToString
            txtCompanyID.Value = lngCompanyID.ToString
            txtContactID.Value = lngContactID.ToString

            Set_ContactTitle(oSRSContacts.Title)
            txtFirst.Text = oSRSContacts.FirstName
            txtMiddle.Text = oSRSContacts.MiddleName
            txtLast.Text = oSRSContacts.Surname
            txtKnownAs.Text = oSRSContacts.KnownAs

            txtCompany.Text = oSRSContacts.Company
            txtPosition.Text = oSRSContacts.JobTitle
            txtDivision.Text = oSRSContacts.Division
            txtDepartment.Text = oSRSContacts.Department

            txtPhone.Text = oSRSContacts.Phone
            txtFax.Text = oSRSContacts.Fax
            txtEmail.Text = oSRSContacts.Email
            txtMobile.Text = oSRSContacts.Mobile

            txtLocation.Text = oSRSContacts.Location
            txtComputer.Text = oSRSContacts.ComputerNum
            txtUsername.Text = oSRSContacts.Username
            txtSite.Text = oSRSContacts.Site

            txtStreet.Text = oSRSContacts.Street
            txtCity.Text = oSRSContacts.City
            txtState.Text = oSRSContacts.State
            txtPostcode.Text = oSRSContacts.Zip
            txtCountry.Text = oSRSContacts.Country

            Set_SLA(oSRSContacts.TCustom1)

        Else
            'page posted due to clicking Update button
            If IsNumeric(txtRecNum.Value) Then
                oSRSContacts.ID = CInt(txtRecNum.Value)
                oSRSContacts.Get_ContactDetails()
            Else
                'new record, add basic fields to enable save
                oSRSContacts.ID = 0
            End If
            ' The lists are filled only on first load, so on postback their items and selection
            ' come back from view state.
            oSRSContacts.Title = lstTitle.SelectedItem.Value
            oSRSContacts.FirstName = txtFirst.Text
            oSRSContacts.MiddleName = txtMiddle.Text
            oSRSContacts.Surname = txtLast.Text
            oSRSContacts.KnownAs = txtKnownAs.Text

            oSRSContacts.Company = txtCompany.Text
            oSRSContacts.Site = txtSite.Text
            oSRSContacts.JobTitle = txtPosition.Text
            oSRSContacts.Division = txtDivision.Text
            oSRSContacts.Department = txtDepartment.Text

            oSRSContacts.Location = txtLocation.Text
            oSRSContacts.ComputerNum = txtComputer.Text
            oSRSContacts.Username = txtUsername.Text

            oSRSContacts.Phone = txtPhone.Text
            oSRSContacts.Fax = txtFax.Text
            oSRSContacts.Mobile = txtMobile.Text
            oSRSContacts.Email = txtEmail.Text
            oSRSContacts.TCustom1 = lstTCustom1.SelectedItem.Value

            oSRSContacts.Street = txtStreet.Text
            oSRSContacts.City = txtCity.Text
            oSRSContacts.State = txtState.Text
            oSRSContacts.Zip = txtPostcode.Text
            oSRSContacts.Country = txtCountry.Text

            ' Response.Redirect ends the request here, so the DataBind below runs only on first
            ' load.
            recnum = oSRSContacts.Set_ContactDetails()
            Response.Redirect("close.htm")
        End If

        Me.Page.DataBind()
    End Sub

    ''' <summary>
    ''' Adds a fixed set of titles after a placeholder whose value is empty, then selects the entry
    ''' whose display text matches the stored title. An empty or unmatched title leaves the
    ''' placeholder selected. Returns True on every path.
    ''' </summary>
    Public Function Set_ContactTitle(ByVal strUserTitle As String) As Boolean

        lstTitle.Items.Add(New ListItem("{ Select Below }", ""))
        lstTitle.Items.Add(New ListItem("Dr", "Dr"))
        lstTitle.Items.Add(New ListItem("Miss", "Miss"))
        lstTitle.Items.Add(New ListItem("Mr", "Mr"))
        lstTitle.Items.Add(New ListItem("Mrs", "Mrs"))
        lstTitle.Items.Add(New ListItem("Ms", "Ms"))
        lstTitle.Items.Add(New ListItem("Prof", "Prof"))
        lstTitle.DataBind()

        If strUserTitle <> "" Then
            ' FindByText returns Nothing when no entry matches, and IndexOf(Nothing) gives -1, so
            ' the check below skips selection.
            Dim li As Integer = lstTitle.Items.IndexOf(lstTitle.Items.FindByText(strUserTitle))
            If li <> -1 Then
                lstTitle.SelectedIndex = li
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Rebuilds the SLA list on each call: a placeholder first, then each distinct SLA from
    ''' tbl_SLAMapping in sorted order. Selection here matches by value, not text. For example, a
    ''' stored value equal to one of the returned strings selects that entry; otherwise the
    ''' placeholder stays selected.
    ''' </summary>
    Public Function Set_SLA(ByVal strSLA As String) As Boolean
        lstTCustom1.Items.Clear()

        Dim li As Integer
        Dim oSQLDatabase As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        oSQLDatabase = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        Dim oReader As SqlDataReader
        Dim strSQL As String

        strSQL = "SELECT DISTINCT SLA FROM tbl_SLAMapping ORDER BY SLA"
        oReader = oSQLDatabase.ExecuteReader(CommandType.Text, strSQL)

        lstTCustom1.Items.Add(New ListItem("{ Select Below }", ""))
        Do While oReader.Read()
            ' NULL rows are skipped because CStr on DBNull.Value would throw.
            If IsDBNull(oReader.Item("SLA")) = False Then
                Dim SLA As String = CStr(oReader.Item("SLA"))
                lstTCustom1.Items.Add(New ListItem(SLA, SLA))
            End If
        Loop

        ' The reader is still open at this point; the selection uses only the list items already
        ' built.
        If strSLA <> "" Then
            li = lstTCustom1.Items.IndexOf(lstTCustom1.Items.FindByValue(strSLA))
            If li <> -1 Then
                lstTCustom1.SelectedIndex = li
            End If
        End If

        oReader.Close()
        oReader = Nothing

        Return True
    End Function

End Class
