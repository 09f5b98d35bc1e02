' Edits the shared quote defaults stored under QuoteID 0. These cover a sender address
' (AddressCategory 3), footer text, currency, validity, organisation number, phone, email, and the
' header and footer images. On the first request the page binds three lookup lists and then fills
' the form from the saved rows. On every request it refreshes the two image file-name labels.
' Saving is driven by the hidden field hdnSaveClose; it rewrites the address and settings rows in
' one batch and reloads the form, while each upload handler replaces one image row. All methods
' share the strSQL field, and each assigns it before use.
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library
Imports System.Data
Imports System.Data.SqlClient

Public Class QuoteSettings
    Inherits System.Web.UI.Page

    'INITIALIZING VARIABLES
    Private strSQL As String = String.Empty
    ''' <summary>
    ''' Read once per page instance. Every query below opens its own SqlDatabase on this string.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The check runs before any data is loaded. Response.Redirect ends the response by
        ' default, so a failed check stops the rest of Page_Load.
        Dim securityCheck As New AlreRen.belroLor.Library.SecurityCheck()
        securityCheck.ConnectionString = strConnect

        'RUNS SECURITY CHECK ROUTINE
        If (securityCheck.RunCheck() = False) Then
            Response.Redirect("../../crm_denied.aspx")
        End If

        'ON PAGE LOAD SUB ROUTINES ARE CALLED
        If IsPostBack = False Then
            ' The lists must be bound before SetAddress and SetFields set SelectedValue on them. A
            ' stored ID with no matching item makes the DropDownList throw.
            LoadAddressType()
            LoadCountryList()
            LoadCurrency()
            SetAddress()
            SetFields()
        End If
        ' These run on postbacks too. The upload handlers run after Page_Load, so they call these
        ' again once their insert is done.
        SetHeaderImageFileName()
        SetFooterImageFileName()

        ' Saving runs during Load, before any button click handler for the same postback.
        If hdnSaveClose.Value = "True" Then
            SaveForm()
        End If

    End Sub

    ''' <summary>
    ''' Unlike the other two lists, no placeholder is added, so the first currency stays selected
    ''' until SetFields picks the saved one.
    ''' </summary>
    Sub LoadCurrency()
        Dim sSQL As String = String.Empty

        sSQL = "SELECT CurrencyCodeID, CurrencyCode " & _
                 "FROM tbl_VCRMQuoteCurrency"

        Dim db As Database = New SqlDatabase(strConnect)
        Dim sqlDR As SqlDataReader
        sqlDR = db.ExecuteReader(CommandType.Text, sSQL)

        With ddlCurrency
            .DataTextField = "CurrencyCode"
            .DataValueField = "CurrencyCodeID"
            .DataSource = sqlDR
            .DataBind()
        End With

        ' DataBind has already read every row. Closing the reader releases the connection it
        ' holds.
        sqlDR.Close()
        sqlDR = Nothing
    End Sub

    Sub LoadAddressType()
        strSQL = "SELECT AddressTypeID, AddressType FROM tbl_VCRMAddressTypes"

        Dim db As Database = New SqlDatabase(strConnect)
        Dim sqlDR As SqlDataReader
        sqlDR = db.ExecuteReader(CommandType.Text, strSQL)

        With ddlAddressType
            .DataTextField = "AddressType"
            .DataValueField = "AddressTypeID"
            .DataSource = sqlDR
            .DataBind()
            ' The placeholder is inserted after binding, so it sits at index 0 with value "0" and
            ' is selected when nothing else is.
            .Items.Insert(0, New System.Web.UI.WebControls.ListItem("{ Select Below }", "0"))
        End With

        sqlDR.Close()
        sqlDR = Nothing

    End Sub

    Sub LoadCountryList()
        Dim sSQL As String = String.Empty

        'SELECTING ALL COUNTRIES
        sSQL = "SELECT CountryID, CountryName " & _
               "FROM tbl_VCRMCountries"

        Dim db As Database = New SqlDatabase(strConnect)
        Dim sqlDR As SqlDataReader
        sqlDR = db.ExecuteReader(CommandType.Text, sSQL)

        With selCountries
            .DataTextField = "CountryName"
            .DataValueField = "CountryID"
            .DataSource = sqlDR
            .DataBind()
            .Items.Insert(0, New System.Web.UI.WebControls.ListItem("{ Select Below }", "0"))
        End With

        sqlDR.Close()
        sqlDR = Nothing

    End Sub

    Sub SetAddress()

        ' Reads the single sender address kept under category 3, the row SaveForm deletes and
        ' re-inserts.
        strSQL = "SELECT AddressTypeID, AddressName, Name, Address, Address2, City, StateName, CountryName, Zip " &
                    "FROM tbl_VCRMQuoteAddresses " &
                    "WHERE AddressCategory=3"

        Dim db As Database = New SqlDatabase(strConnect)
        Dim sqlDR As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        Try

            ' If several rows match, each later row overwrites the fields. A NULL column keeps
            ' whatever an earlier row set.
            While sqlDR.Read
                If IsDBNull(sqlDR("AddressTypeID")) = False Then
                    ddlAddressType.SelectedValue = CStr(sqlDR("AddressTypeID"))
                End If
                If IsDBNull(sqlDR("AddressName")) = False Then
                    txtAddressName.Text = CStr(sqlDR("AddressName"))
                End If
                If IsDBNull(sqlDR("Name")) = False Then
                    txtName.Text = CStr(sqlDR("Name"))
                End If
                If IsDBNull(sqlDR("Address")) = False Then
                    txtAddress.Text = CStr(sqlDR("Address"))
                End If
                If IsDBNull(sqlDR("Address2")) = False Then
                    txtAddress2.Text = CStr(sqlDR("Address2"))
                End If
                If IsDBNull(sqlDR("City")) = False Then
                    txtCity.Text = CStr(sqlDR("City"))
                End If

                If IsDBNull(sqlDR("CountryName")) = False Then
                    ' The country is matched by display text, not by ID, because only the name is
                    ' stored. If no item has that text, the placeholder stays selected.
                    If CStr(sqlDR("CountryName")) <> "" AndAlso selCountries.Items.FindByText(CStr(sqlDR("CountryName"))) IsNot Nothing Then
                        selCountries.Items.FindByText(CStr(sqlDR("CountryName"))).Selected = True
                    End If
                End If

                If IsDBNull(sqlDR("StateName")) = False Then
                    ' The state goes into a hidden field rather than a visible control set in this
                    ' class.
                    hdnSetState.Value = CStr(sqlDR("StateName"))
                End If

                If IsDBNull(sqlDR("Zip")) = False Then
                    txtZip.Text = CStr(sqlDR("Zip"))
                End If

            End While
        Finally
            ' Finally closes the reader even when a cast or a SelectedValue assignment throws
            ' inside the loop.
            sqlDR.Close()
            sqlDR = Nothing
        End Try
    End Sub

    Sub SetFields()
        ' Loads the settings row with QuoteID 0, the same row SaveForm writes.
        strSQL = "SELECT FooterText, CurrencyID, ValidFor, OrganisationNumber, Phone, Email " &
                "FROM tbl_VCRMQuoteSettings WHERE QuoteID=0"

        Dim db As Database = New SqlDatabase(strConnect)
        Dim sqlDR As SqlDataReader
        sqlDR = db.ExecuteReader(CommandType.Text, strSQL)

        While sqlDR.Read
            If IsDBNull(sqlDR("FooterText")) = False Then
                txtAddFooterText.Text = CStr(sqlDR("FooterText"))
            End If

            If IsDBNull(sqlDR("CurrencyID")) = False Then
                ' This must be a CurrencyCodeID that LoadCurrency has already bound.
                ddlCurrency.SelectedValue = CStr(sqlDR("CurrencyID"))
            End If

            If IsDBNull(sqlDR("ValidFor")) = False Then
                txtValidFor.Text = CStr(sqlDR("ValidFor"))
            End If

            If IsDBNull(sqlDR("OrganisationNumber")) = False Then
                txtOrganisationNumber.Text = CStr(sqlDR("OrganisationNumber"))
            End If

            If IsDBNull(sqlDR("Phone")) = False Then
                txtPhone.Text = CStr(sqlDR("Phone"))
            End If

            If IsDBNull(sqlDR("Email")) = False Then
                txtEmail.Text = CStr(sqlDR("Email"))
            End If
        End While
        sqlDR.Close()
        sqlDR = Nothing

    End Sub

    Sub SetHeaderImageFileName()
        strSQL = "SELECT FileName FROM tbl_VCRMQuoteAttachments WHERE QuoteID=0 AND TypeID=1"

        Dim db As Database = New SqlDatabase(strConnect)
        Dim sqlDR As SqlDataReader
        sqlDR = db.ExecuteReader(CommandType.Text, strSQL)

        While sqlDR.Read
            ' The name is HTML-encoded so that markup characters in a file name show as text. If
            ' several rows match, the last one wins.
            lblDefaultHeaderFileName.InnerHtml = Server.HtmlEncode(CStr(sqlDR("FileName")))
        End While
        ' When no attachment row exists, the label is left empty by the loop and shows "No Image"
        ' instead.
        If lblDefaultHeaderFileName.InnerHtml = "" Then
            lblDefaultHeaderFileName.InnerHtml = "No Image"
        End If
        sqlDR.Close()
        sqlDR = Nothing
    End Sub

    Sub SetFooterImageFileName()
        strSQL = "SELECT FileName FROM tbl_VCRMQuoteAttachments WHERE QuoteID=0 AND TypeID=2"

        Dim db As Database = New SqlDatabase(strConnect)
        Dim sqlDR As SqlDataReader
        sqlDR = db.ExecuteReader(CommandType.Text, strSQL)

        While sqlDR.Read
            lblDefaultFooterFileName.InnerHtml = Server.HtmlEncode(CStr(sqlDR("FileName")))
        End While
        If lblDefaultFooterFileName.InnerHtml = "" Then
            lblDefaultFooterFileName.InnerHtml = "No Image"
        End If
        sqlDR.Close()
        sqlDR = Nothing
    End Sub

    Sub SaveForm()
        Dim sFooterText = txtAddFooterText.Text
        ' The IDs are sent as NVarChar strings like the text fields. SQL Server converts them to
        ' the column types on insert.
        Dim iCurrencyID As String = ddlCurrency.SelectedValue.ToString()
        Dim sValidFor = txtValidFor.Text
        Dim sOrganisationNumber = txtOrganisationNumber.Text
        Dim sPhone = txtPhone.Text
        Dim sEmail = txtEmail.Text

        ' Deleting and then inserting within one command replaces each default row. All statements
        ' share the single parameter set added below.
        strSQL = "DELETE FROM tbl_VCRMQuoteAddresses WHERE AddressCategory=3" & _
                    "INSERT INTO tbl_VCRMQuoteAddresses (QuoteID, AddressCategory, AddressTypeID, AddressName, Name, Address, Address2, City, StateName, CountryName, Zip) " &
                        "VALUES (0, 3, @AddressTypeID, @AddressName, @Name, @Address, @Address2, @City, @StateName, @CountryName, @Zip)" &
                "DELETE FROM tbl_VCRMQuoteSettings WHERE QuoteID=0" &
                "INSERT INTO tbl_VCRMQuoteSettings (QuoteID, FooterText, CustomFooterText, CurrencyID, ValidFor, OrganisationNumber, Phone, Email) "
        strSQL = strSQL & "VALUES (0, @FooterText, 0, @CurrencyID, @ValidFor, @OrganisationNumber, @Phone, @Email)"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCmd As Common.DbCommand = db.GetSqlStringCommand(strSQL)

        db.AddInParameter(dbCmd, "AddressTypeID", SqlDbType.NVarChar, ddlAddressType.SelectedValue)
        db.AddInParameter(dbCmd, "AddressName", SqlDbType.NVarChar, txtAddressName.Text)
        db.AddInParameter(dbCmd, "Name", SqlDbType.NVarChar, txtName.Text)
        db.AddInParameter(dbCmd, "Address", SqlDbType.NVarChar, txtAddress.Text)
        db.AddInParameter(dbCmd, "Address2", SqlDbType.NVarChar, txtAddress2.Text)
        db.AddInParameter(dbCmd, "City", SqlDbType.NVarChar, txtCity.Text)
        db.AddInParameter(dbCmd, "StateName", SqlDbType.VarChar, hdnStateName.Value)
        ' The country is saved as the selected item's text, which is what SetAddress later
        ' searches for with FindByText.
        db.AddInParameter(dbCmd, "CountryName", SqlDbType.VarChar, selCountries.Items(selCountries.SelectedIndex).Text)
        db.AddInParameter(dbCmd, "Zip", SqlDbType.NVarChar, txtZip.Text)
        db.AddInParameter(dbCmd, "FooterText", SqlDbType.NVarChar, sFooterText)
        db.AddInParameter(dbCmd, "CurrencyID", SqlDbType.NVarChar, iCurrencyID)
        db.AddInParameter(dbCmd, "ValidFor", SqlDbType.NVarChar, sValidFor)
        db.AddInParameter(dbCmd, "OrganisationNumber", SqlDbType.NVarChar, sOrganisationNumber)
        db.AddInParameter(dbCmd, "Phone", SqlDbType.NVarChar, sPhone)
        db.AddInParameter(dbCmd, "Email", SqlDbType.NVarChar, sEmail)

        ' After the write, the form is reloaded from the database so it shows what was actually
        ' stored.
        db.ExecuteNonQuery(dbCmd)
        SetAddress()
        SetFields()
    End Sub

    Protected Sub btnAddHeaderImg_Click(sender As Object, e As EventArgs)
        Dim dataFile As SystemTools = New SystemTools()
        dataFile.ConnectionString = strConnect

        ' The header image is taken from the first posted file. The footer handler uses the
        ' second, so the order of the file inputs in the form matters.
        Dim MyFile As System.Web.HttpPostedFile = Request.Files(0)
        Dim nFileLen As Integer = MyFile.ContentLength
        Dim strFileName, strContentType As String
        ' VB arrays take an upper bound, so the length is exactly nFileLen. An empty upload gives
        ' bound -1, which is an empty array.
        Dim FileData(nFileLen - 1) As Byte
        strFileName = MyFile.FileName()
        strContentType = MyFile.ContentType

        Dim nPos, nLen As Integer
        nLen = Len(strFileName)
        ' InStrRev returns 0 when there is no backslash, keeping the whole name. For
        ' "C:\img\logo.png" (length 15, last backslash at 7), Mid from 8 for 8 characters gives
        ' "logo.png".
        nPos = InStrRev(strFileName, "\")
        strFileName = Mid(strFileName, nPos + 1, nLen - nPos)

        ' The whole upload is read into the buffer with a single Read call of the full length.
        MyFile.InputStream.Read(FileData, 0, nFileLen)

        ' Deleting the default TypeID 1 row before the insert leaves exactly one default header image row.
        strSQL = "DELETE FROM tbl_VCRMQuoteAttachments WHERE QuoteID=0 AND TypeID=1 " &
                        "INSERT INTO tbl_VCRMQuoteAttachments (QuoteID, TypeID, EnableStatus, ContentType, FileName, FileSize, FileObject) " &
                        "VALUES (0, @TypeID, 1, @ContentType, @FileName, @FileSize, @FileObject)"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCmd As Common.DbCommand = db.GetSqlStringCommand(strSQL)

        ' TypeID 1 marks the header image, matching the query in SetHeaderImageFileName.
        db.AddInParameter(dbCmd, "TypeID", SqlDbType.Int, 1)
        db.AddInParameter(dbCmd, "ContentType", SqlDbType.NVarChar, strContentType)
        db.AddInParameter(dbCmd, "Filename", SqlDbType.NVarChar, strFileName)
        db.AddInParameter(dbCmd, "FileSize", SqlDbType.Int, nFileLen)
        db.AddInParameter(dbCmd, "FileObject", SqlDbType.VarBinary, FileData)

        db.ExecuteNonQuery(dbCmd)
        ' Page_Load showed the old name before this handler ran, so the label is refreshed here.
        SetHeaderImageFileName()
    End Sub

    Protected Sub btnAddFooterImg_Click(sender As Object, e As EventArgs)
        Dim dataFile As SystemTools = New SystemTools
        dataFile.ConnectionString = strConnect

        ' The footer image is the second posted file in the request.
        Dim MyFile As System.Web.HttpPostedFile = Request.Files(1)
        Dim nFileLen As Integer = MyFile.ContentLength
        Dim strFileName, strContentType As String
        Dim FileData(nFileLen - 1) As Byte
        strFileName = MyFile.FileName()
        strContentType = MyFile.ContentType

        Dim nPos, nLen As Integer
        nLen = Len(strFileName)
        nPos = InStrRev(strFileName, "\")
        strFileName = Mid(strFileName, nPos + 1, nLen - nPos)

        MyFile.InputStream.Read(FileData, 0, nFileLen)

        ' Deleting the default TypeID 2 row before the insert leaves exactly one default footer image row.
        strSQL = "DELETE FROM tbl_VCRMQuoteAttachments WHERE QuoteID=0 AND TypeID=2 " &
                        "INSERT INTO tbl_VCRMQuoteAttachments (QuoteID, TypeID, EnableStatus, ContentType, FileName, FileSize, FileObject) " &
                        "VALUES (0, @TypeID, 1, @ContentType, @FileName, @FileSize, @FileObject)"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCmd As Common.DbCommand = db.GetSqlStringCommand(strSQL)
        ' TypeID 2 marks the footer image, matching the query in SetFooterImageFileName.
        db.AddInParameter(dbCmd, "TypeID", SqlDbType.Int, 2)

        db.AddInParameter(dbCmd, "ContentType", SqlDbType.NVarChar, strContentType)
        db.AddInParameter(dbCmd, "Filename", SqlDbType.NVarChar, strFileName)
        db.AddInParameter(dbCmd, "FileSize", SqlDbType.Int, nFileLen)
        db.AddInParameter(dbCmd, "FileObject", SqlDbType.VarBinary, FileData)

        db.ExecuteNonQuery(dbCmd)
        ' This replaces the footer name that Page_Load displayed before the upload.
        SetFooterImageFileName()
    End Sub

End Class
