' Drives a contact edit form in two passes over the same page. On the first request it reads a
' record number from the recnum query string, loads that contact into the shared SRSContacts
' object when the number is non-zero, and copies its properties into the controls, filling the
' title and SLA drop-downs as it goes. On a postback it copies every control back into the same
' object, saves it with Set_ContactDetails and redirects to a closing page. Both passes use the
' connection string taken from GlobalSettings at the start of Page_Load.
Option Explicit On
Option Strict On

Imports AlreRen.belroLor.Library
Imports System.Math
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports jalleVan
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Public Class CRM_Contact
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Set from GlobalSettings on every load; Set_SLA opens its own query with it, so it must be
    ''' assigned before that method runs.
    ''' </summary>
    Dim strConnect As String = ""
    Public oGlobalSettings As New GlobalSettings
    Public oSRSContacts As New SRSContacts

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
        Dim intCompanyNumber, intContactID, intID As Integer

        ' Assigned before the postback branch because both the contact load and the SLA query
        ' depend on it.
        strConnect = oGlobalSettings.CRMDSN
        oSRSContacts.ConnectionString = strConnect


        If Not Page.IsPostBack Then
            'First time at the page
            'Set the Form Mode
            If IsNumeric(Request.QueryString.Item("recnum")) Then
                intID = CType(Request.QueryString.Item("recnum"), Integer)
            Else
                intID = 0
            End If

            ' With ID 0 nothing is loaded, so the controls below take the values of a freshly
            ' created SRSContacts object.
            If intID <> 0 Then
                'Get Contact Details
                oSRSContacts.ID = intID
                oSRSContacts.Get_ContactDetails()
            End If

            ' The hidden record number carries the ID across the postback, where the else branch
            ' reads it to choose the record to save; intCompanyNumber and intContactID are not
            ' assigned in this method, so their fields receive 0.
            txtRecNum.Value = intID.ToString()
            txtCompanyID.Value = intCompanyNumber.ToString
            txtContactID.Value = intContactID.ToString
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
            txtUsername.Text = oSRSContacts.UserName
            Set_SLA(oSRSContacts.TCustom1)
        Else

            ' An empty or non-numeric hidden value falls back to ID 0 instead of throwing.
            If IsNumeric(txtRecNum.Value) Then
                oSRSContacts.ID = CInt(txtRecNum.Value)
            Else
                oSRSContacts.ID = 0
            End If

            ' Both drop-downs were filled only on the first request, so these reads rely on their
            ' items being restored on postback.
            oSRSContacts.Title = lstTitle.SelectedItem.Value
            oSRSContacts.FirstName = txtFirst.Text
            oSRSContacts.MiddleName = txtMiddle.Text
            oSRSContacts.Surname = txtLast.Text
            oSRSContacts.KnownAs = txtKnownAs.Text
            oSRSContacts.Company = txtCompany.Text
            oSRSContacts.JobTitle = txtPosition.Text
            oSRSContacts.Division = txtDivision.Text
            oSRSContacts.Department = txtDepartment.Text
            oSRSContacts.Location = txtLocation.Text
            oSRSContacts.ComputerNum = txtComputer.Text
            oSRSContacts.UserName = txtUsername.Text
            oSRSContacts.Phone = txtPhone.Text
            oSRSContacts.Fax = txtFax.Text
            oSRSContacts.Mobile = txtMobile.Text
            oSRSContacts.Email = txtEmail.Text
            oSRSContacts.TCustom1 = lstTCustom1.SelectedItem.Value
            intID = oSRSContacts.Set_ContactDetails

            ' Response.Redirect with one argument ends the response, so Page.DataBind below is
            ' reached only on the first request.
            Response.Redirect("../../close.htm")
        End If

        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Adds a placeholder plus six fixed titles and selects the item whose text equals
    ''' strUserTitle; text and value are identical, so a stored "Mrs" selects "Mrs". An empty or
    ''' unknown title leaves the selection unchanged, and the result is always True.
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
            Dim intItem As Integer = lstTitle.Items.IndexOf(lstTitle.Items.FindByText(strUserTitle))
            If intItem <> -1 Then lstTitle.SelectedIndex = intItem
        End If

        Return True
    End Function

    ''' <summary>
    ''' Rebuilds lstTCustom1 from the distinct, sorted SLA values of tbl_SLAMapping after a
    ''' placeholder, skipping null rows, then selects the item whose value matches strSLA; an empty
    ''' or unmatched strSLA leaves the selection unchanged.
    ''' </summary>
    Public Function Set_SLA(ByVal strSLA As String) As Boolean
        Dim sdpSQL As SqlDatabase
        Dim Reader As SqlClient.SqlDataReader
        Dim sqlState As String
        Dim strSLADesc As String
        Dim intItem As Integer

        ' Cleared first so a repeated call does not duplicate items.
        lstTCustom1.Items.Clear()
        'Get the SLAs
        sdpSQL = New SqlDatabase(strConnect)
        sqlState = "SELECT DISTINCT SLA FROM tbl_SLAMapping ORDER BY SLA"
        Reader = CType(sdpSQL.ExecuteReader(CommandType.Text, sqlState), SqlClient.SqlDataReader)
        Try
            lstTCustom1.Items.Add(New ListItem("{ Select Below }", ""))
            Do While Reader.Read
                If Not IsDBNull(Reader.Item("SLA")) Then
                    strSLADesc = CStr(Reader.Item("SLA"))
                    lstTCustom1.Items.Add(New ListItem(strSLADesc, strSLADesc))
                End If
            Loop

            If strSLA <> "" Then
                intItem = lstTCustom1.Items.IndexOf(lstTCustom1.Items.FindByValue(strSLA))
                If intItem <> -1 Then lstTCustom1.SelectedIndex = intItem
            End If

        Finally
            ' Runs even when filling the list throws, so the reader is closed on every path.
            Reader.Close()
        End Try
        Reader = Nothing
        sdpSQL = Nothing

        Return True
    End Function

End Class
