' Shows the details of one contact taken from one of four CRM back ends, selected by the CRMModule
' global setting, and sets which action buttons the page offers according to the "mode" and "rec"
' query string values. On first load, Page_Load reads the query string, loads the contact through
' the matching contacts object and shows that back end's panel. Two Select Case blocks then set
' button visibility, and the second one overrides the To, Cc, Bcc and Fax To buttons set by the
' first. On postback, and only for module 1, a negative id in hdnDeleteContact is passed to
' DeleteUnmanagedContact, which removes that row from tbl_Contacts. Both paths end by copying the
' module number into a hidden field and data binding the page.
Imports AlreRen.belroLor.Library

Public Class versaContax_Search_Panel2
    Inherits System.Web.UI.Page

    Dim strSQL As String
    ''' <summary>
    ''' Set from GlobalSettings at the start of every request, first load and postback alike, so
    ''' DeleteUnmanagedContact always has it before it opens the database.
    ''' </summary>
    Dim strConnect As String = ""
    ''' <summary>
    ''' Picks the back end: 1, 2, 3 or 4 each show their own panel, and any other value shows none
    ''' of the four panels.
    ''' </summary>
    Dim intCRMModule As Integer = 0

    ''' <summary>
    ''' Page_Load configures and loads at most one of these three objects, the one that matches
    ''' intCRMModule.
    ''' </summary>
    Public oSRSContacts As New AlreRen.belroLor.Library.SRSContacts()
    Public oVCRMContacts As New AlreRen.belroLor.Library.VCRMContacts()
    Public oMSCRMContacts As New AlreRen.belroLor.Library.MSCRMContacts()

    ''' <summary>
    ''' Supplies the connection string, the module number and the SysLabels collection used to label
    ''' the call button.
    ''' </summary>
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings()

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strGUIDCompanyID As String = ""
        Dim strGUIDContactID As String = ""

        Dim intCompanyNumber As Integer = 0
        Dim intContactID As Integer = -1

        Dim intMode As Integer = 0
        Dim intType As Integer = 0

        strConnect = oGlobalSettings.CRMDSN
        intCRMModule = oGlobalSettings.CRMModule

        ' Hidden on every request; only the module branches of a first load show them again, so
        ' they stay hidden after any postback.
        btnEdit.Visible = False
        btnDelete.Visible = False
        btnNewCall.Visible = False

        ltModuleID.Text = intCRMModule.ToString

        ' Assigned only on postback, so on a first load it keeps the default 0 that the mode 12
        ' fallback sends to the client.
        Dim intDeleteContactID As Integer

        If Page.IsPostBack = False Then

            ' First loads run the client init() function, while postbacks run cmdReset() instead
            ' (set further down).
            pgBody.Attributes.Add("onload", "init();")

            ' A missing or non-numeric value leaves mode and type at 0, so every add button ends
            ' up hidden by the Case Else branches.
            If IsNumeric(Request.QueryString("mode")) Then intMode = CInt(Request.QueryString("mode"))
            If IsNumeric(Request.QueryString("rec")) Then intType = CInt(Request.QueryString("rec"))

            pnlContact1.Visible = False
            pnlContact2.Visible = False
            pnlContact3.Visible = False
            pnlContact4.Visible = False

            If intCRMModule = 1 Then
                oSRSContacts.ConnectionString = oGlobalSettings.CRMDSN

                ' A missing or non-numeric contactid gives 0, and with 0 no lookup is made.
                If IsNumeric(Request.QueryString("contactid")) Then
                    intContactID = CInt(Request.QueryString("contactid"))
                Else
                    intContactID = 0
                End If

                If Not intContactID = 0 Then
                    oSRSContacts.ID = intContactID
                    oSRSContacts.Get_ContactDetails()
                End If

                ' Edit and Delete appear only for a negative ID, the same condition the postback
                ' path requires before it deletes a contact.
                If oSRSContacts.ID < 0 Then
                    btnEdit.Visible = True
                    btnDelete.Visible = True
                End If

                pnlContact1.Visible = True
            End If

            If intCRMModule = 2 Then
                oVCRMContacts.ConnectionString = oGlobalSettings.CRMDSN

                strGUIDCompanyID = Request.QueryString("companyid")
                strGUIDContactID = Request.QueryString("contactid")

                If IsNumeric(Request.QueryString("companynum")) Then
                    intCompanyNumber = CInt(Request.QueryString("companynum"))
                End If

                ' Request.QueryString returns Nothing for an absent key, and VB treats Nothing =
                ' "" as True, so a missing contactid redirects too; Response.Redirect ends the
                ' response here.
                If strGUIDContactID = "" Then
                    Response.Redirect("../../close.htm")
                End If

                oVCRMContacts.CompanyNumber = intCompanyNumber

                oVCRMContacts.GUIDCompanyID = strGUIDCompanyID
                oVCRMContacts.GUIDContactID = strGUIDContactID
                oVCRMContacts.Get_ContactDetails()

                pnlContact2.Visible = True

                btnEdit.Visible = True
                btnNewCall.Visible = True
                ' The call button caption comes from configurable label text, e.g. "New " followed
                ' by the SysLabel1 entry.
                btnNewCall.Value = "New " & CStr(oGlobalSettings.SysLabels.Item("SysLabel1"))
            End If

            ' Module 3 only parses the id and shows its panel; it makes no lookup, and the id is
            ' used later only by mode 12.
            If intCRMModule = 3 Then
                If IsNumeric(Request.QueryString("contactid")) Then
                    intContactID = CInt(Request.QueryString("contactid"))
                Else
                    intContactID = 0
                End If

                pnlContact3.Visible = True
            End If

            If intCRMModule = 4 Then
                oMSCRMContacts.ConnectionString = oGlobalSettings.CRMDSN

                strGUIDContactID = Request.QueryString("contactid")

                If strGUIDContactID = "" Then
                    ' This path is relative to the page, while module 2 redirects two folders up.
                    Response.Redirect("close.htm")
                End If

                oMSCRMContacts.GUIDContactID = strGUIDContactID
                oMSCRMContacts.Get_ContactDetails()

                pnlContact4.Visible = True
            End If

            ' Cases 1 and 2 hide every add button. The rec block below then decides To, Cc, Bcc
            ' and Fax To, and case 3 leaves To, Cc and Bcc untouched so that the same block
            ' decides them.
            Select Case intMode

                Case 1 ' Fax Search Panel [btnAddFaxTo]
                    btnAddFaxTo.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                    btnAddAsset.Visible = False
                    btnAdd.Visible = False

                Case 2 ' Email Search Panel [btnAddTo, btnAddCc, btnAddBc]
                    btnAddFaxTo.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                    btnAddAsset.Visible = False
                    btnAdd.Visible = False

                Case 3 ' Letter Search Panel [btnAddPrimary, btnAddSecondary, btnAddToBoth]
                    btnAddFaxTo.Visible = False
                    btnAddPrimary.Visible = True
                    btnAddSecondary.Visible = True
                    btnAddToBoth.Visible = True
                    btnAddAsset.Visible = False
                    btnAdd.Visible = False

                Case 4 ' Asset Search Panel [btnAddAsset]
                    btnAddFaxTo.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                    btnAddPrimary.Visible = False
                    btnAddSecondary.Visible = False
                    btnAddToBoth.Visible = False
                    btnAdd.Visible = False

                Case 5 ' SQL Search Panel [btnAdd]
                    btnAddFaxTo.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                    btnAddPrimary.Visible = False
                    btnAddSecondary.Visible = False
                    btnAddToBoth.Visible = False
                    btnAddAsset.Visible = False

                    btnAdd.Visible = True
                    ' The client cmdAdd function receives the mode and the id '0', because these
                    ' search panels add no specific contact.
                    btnAdd.Attributes.Add("onclick", "cmdAdd('" & intMode.ToString & "', '0')")

                ' Covers modes 6, 7, 8, 9, 10 and 13.
                Case 6 To 10, 13 ' Companies, Contacts, Opportunities, Orders, Invoices Search Panel [btnAdd]
                    btnAddFaxTo.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                    btnAddPrimary.Visible = False
                    btnAddSecondary.Visible = False
                    btnAddToBoth.Visible = False
                    btnAddAsset.Visible = False

                    btnAdd.Visible = True
                    btnAdd.Attributes.Add("onclick", "cmdAdd('" & intMode.ToString & "', '0')")

                Case 11 ' Bulk Fax [btnAddFaxTo]
                    btnAddFaxTo.Visible = True
                    btnAddPrimary.Visible = False
                    btnAddSecondary.Visible = False
                    btnAddToBoth.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                    btnAddAsset.Visible = False
                    btnAdd.Visible = False

                Case 12 ' Contact CRM Integration [btnAdd]
                    btnEdit.Visible = False
                    btnDelete.Visible = False

                    btnAddFaxTo.Visible = False
                    btnAddPrimary.Visible = False
                    btnAddSecondary.Visible = False
                    btnAddToBoth.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                    btnAddAsset.Visible = False

                    btnAdd.Visible = True
                    btnAdd.Value = "Select"
                    ' The id sent to cmdAdd is the numeric contact id when it is non-zero,
                    ' otherwise the GUID, otherwise intDeleteContactID. For example, module 1 with
                    ' contactid=-5 gives cmdAdd('12', '-5'). The GUID is JavaScript-encoded so
                    ' quotes in it cannot end the single-quoted argument early.
                    If Not intContactID = 0 Then
                        btnAdd.Attributes.Add("onclick", "cmdAdd('" & intMode.ToString & "', '" & intContactID.ToString & "')")
                    ElseIf Not strGUIDContactID = "" Then
                        btnAdd.Attributes.Add("onclick", "cmdAdd('" & intMode.ToString & "', '" & System.Web.HttpUtility.JavaScriptStringEncode(strGUIDContactID) & "')")
                    Else
                        btnAdd.Attributes.Add("onclick", "cmdAdd('" & intMode.ToString & "', '" & intDeleteContactID.ToString & "')")
                    End If

                Case Else  ' Invalid Mode - Hidden all Buttons
                    btnAddFaxTo.Visible = False
                    btnAddPrimary.Visible = False
                    btnAddSecondary.Visible = False
                    btnAddToBoth.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                    btnAddAsset.Visible = False
                    btnAdd.Visible = False

            End Select

            ' Runs after the mode block and overrides it. For example, mode 11 with no rec gives
            ' type 0, so Case Else hides the btnAddFaxTo that mode 11 had just shown.
            Select Case intType

                Case 1 ' To
                    btnAddTo.Visible = False
                    btnAddCc.Visible = True
                    btnAddBcc.Visible = True

                Case 2 ' Cc
                    btnAddTo.Visible = True
                    btnAddCc.Visible = True
                    btnAddBcc.Visible = True

                Case 3 ' Fax To [Bulk Fax]
                    btnAddFaxTo.Visible = True
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False

                Case Else ' Fax To
                    btnAddFaxTo.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False

            End Select

        Else
            ' Deletion happens only for module 1, and only when the hidden field holds a numeric
            ' negative id, the same ids for which Delete was shown.
            If intCRMModule = 1 Then
                If IsNumeric(hdnDeleteContact.Value) Then
                    intDeleteContactID = CInt(hdnDeleteContact.Value)

                    If intDeleteContactID < 0 Then
                        DeleteUnmanagedContact(intDeleteContactID)
                    End If
                End If
            End If

            pgBody.Attributes.Add("onload", "cmdReset();")
        End If

        hdnCRMModule.Value = intCRMModule.ToString
        ' Runs on both paths, so any binding expressions in the markup see the values set above.
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Deletes one tbl_Contacts row by RecNum through the Enterprise Library SqlDatabase. It
    ''' returns True when at least one row was removed, and False when none matched or any exception
    ''' occurred. It relies on strConnect having already been set by Page_Load.
    ''' </summary>
    Function DeleteUnmanagedContact(intRecNum As Integer) As Boolean
        Dim blnResult As Boolean = False
        Dim strSQL As String

        Try

            Dim oDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

            strSQL = "DELETE FROM tbl_Contacts WHERE RecNum = @RecNum"

            Dim oCommand As System.Data.Common.DbCommand = oDB.GetSqlStringCommand(strSQL)
            ' The id is bound as an Int32 parameter rather than concatenated into the SQL text.
            oDB.AddInParameter(oCommand, "@RecNum", System.Data.DbType.Int32, intRecNum)

            If oDB.ExecuteNonQuery(oCommand) > 0 Then
                blnResult = True
            End If
        Catch ex As Exception
            blnResult = False
        End Try

        Return blnResult
    End Function

End Class
