' Shows a contact's details in a CRM search popup and picks which action buttons appear, based on
' the configured CRM module and on the mode and rec query-string values. On a first request
' Page_Load loads the contact through the contacts object for the active module (modules 1, 2 and
' 4; module 3 loads nothing) and shows that module's panel. After that, the mode switch picks the
' add buttons, and the rec switch then re-sets the To, Cc, Bcc and FaxTo buttons. On postback,
' module 1 deletes a temporary contact whose negative number was posted in hdnDeleteContact. It
' does this through DeleteUnmanagedContact, which needs strConnect to have been set earlier in the
' same Page_Load.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Class CRM_Search_Panel2
    Inherits System.Web.UI.Page

    Dim strSQL As String
    ''' <summary>
    ''' Filled from GlobalSettings at the start of every Page_Load; DeleteUnmanagedContact reads it,
    ''' so it can only be called after that assignment.
    ''' </summary>
    Dim strConnect As String = ""
    ''' <summary>
    ''' Picks the CRM backend: modules 1 to 4 each have their own panel, and any other value leaves
    ''' every contact panel hidden.
    ''' </summary>
    Dim intCRMModule As Integer = 0

    ''' <summary>
    ''' One contacts object per module. Only the object for module 1, 2 or 4 gets a connection
    ''' string and is queried, according to intCRMModule.
    ''' </summary>
    Public oSRSContacts As New SRSContacts
    Public oVCRMContacts As New VCRMContacts
    Public oMSCRMContacts As New MSCRMContacts

    Public oGlobalSettings As New GlobalSettings

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()

    End Sub

    ''' <summary> 
    ''' Required method for Designer support - do not modify 
    ''' the contents of this method with the code editor. 
    ''' </summary> 
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Works in two passes: a first request loads the contact and sets button visibility, and a
    ''' postback only handles a pending delete. Both passes end by filling hdnCRMModule and binding
    ''' the page.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intMode As Integer
        Dim intRec As Integer
        Dim strContactID As String = ""
        Dim strCoID As String = ""
        Dim intComID As Integer = 0
        ' Only modules 1 and 3 overwrite intContactID. Other modules keep 0, so mode 12 below
        ' falls through to the contact text.
        Dim intCoNum As Integer = -1
        Dim intContactID As Integer = 0
        Dim intDeleteConID As Integer = 0

        ' Read on every request, before the postback branch, because the delete path on postback
        ' depends on strConnect.
        strConnect = oGlobalSettings.CRMDSN
        intCRMModule = oGlobalSettings.CRMModule

        'hide all controls
        btnEdit.Visible = False
        btnDelete.Visible = False
        btnNewCall.Visible = False

        ltModuleID.Text = intCRMModule.ToString()

        If Not Page.IsPostBack Then

            ' A missing or non-numeric mode leaves intMode at 0, which falls to Case Else below
            ' and hides every add button.
            If IsNumeric(Request.QueryString("mode")) Then
                intMode = CType(Request.QueryString("mode"), Integer)
            End If

            ' A missing or non-numeric rec leaves intRec at 0, which reaches Case Else in the rec
            ' switch and hides FaxTo, To, Cc and Bcc.
            If IsNumeric(Request.QueryString("rec")) Then
                intRec = CType(Request.QueryString("rec"), Integer)
            End If

            ' All four panels are hidden first, so that only the active module's panel is shown.
            pnlContact1.Visible = False
            pnlContact2.Visible = False
            pnlContact3.Visible = False
            pnlContact4.Visible = False

            If intCRMModule = 1 Then
                oSRSContacts.ConnectionString = oGlobalSettings.CRMDSN

                If IsNumeric(Request.QueryString("contactid")) Then
                    intContactID = CType(Request.QueryString("contactid"), Integer)
                Else
                    intContactID = 0
                End If

                If intContactID <> 0 Then
                    'load the contact details based on the Contact ID
                    oSRSContacts.ID = intContactID
                    oSRSContacts.Get_ContactDetails()
                End If

                ' A negative ID marks a temporary contact. Only those get Edit and Delete, which
                ' matches the postback rule that deletes only negative numbers.
                If oSRSContacts.ID < 0 Then

                    btnEdit.Visible = True
                    btnDelete.Visible = True

                End If

                pnlContact1.Visible = True
            End If

            If intCRMModule = 2 Then
                oVCRMContacts.ConnectionString = oGlobalSettings.CRMDSN
                strCoID = Request.QueryString("companyid")
                strContactID = Request.QueryString("contactid")

                If IsNumeric(Request.QueryString("companynum")) Then
                    intComID = CType(Request.QueryString("companynum"), Integer)
                End If

                ' QueryString returns Nothing when contactid is absent, and VB compares Nothing as
                ' equal to "". So a missing or empty value redirects, and Redirect ends the
                ' response before the lookup below runs.
                If strContactID = "" Then
                    'if no company then close the window - should never happen
                    Response.Redirect("close.htm")
                End If

                oVCRMContacts.GUIDCompanyID = strCoID
                oVCRMContacts.GUIDContactID = strContactID
                oVCRMContacts.CompanyNumber = intComID
                oVCRMContacts.Get_ContactDetails()

                pnlContact2.Visible = True
                btnEdit.Visible = True
                btnNewCall.Visible = True
                ' The button caption uses the configurable label SysLabel1 rather than fixed text.
                btnNewCall.Value = "New " & CType(oGlobalSettings.SysLabels("SysLabel1"), String)
            End If

            If intCRMModule = 3 Then

                If IsNumeric(Request.QueryString("contactid")) Then
                    intContactID = CType(Request.QueryString("contactid"), Integer)
                Else
                    intContactID = 0
                End If

                If intContactID <> 0 Then
                    'SugarCRM
                End If

                pnlContact3.Visible = True
            End If

            If intCRMModule = 4 Then
                oMSCRMContacts.ConnectionString = oGlobalSettings.CRMDSN
                strContactID = Request.QueryString("contactid")

                ' As in module 2, a missing or empty contactid redirects to close.htm and ends the
                ' response, so Get_ContactDetails is never called with an empty GUID.
                If strContactID = "" Then
                    'if no company then close the window - should never happen
                    Response.Redirect("close.htm")
                End If

                oMSCRMContacts.GUIDContactID = strContactID
                oMSCRMContacts.Get_ContactDetails()

                pnlContact4.Visible = True

            End If

            'set buttons to be shown
            Select Case intMode
                Case 1
                    '1= Call Request - visible all
                    btnAddFaxTo.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                    btnAddAsset.Visible = False
                    btnAdd.Visible = False
                Case 2
                    '2= Call
                    btnAddFaxTo.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                    btnAddAsset.Visible = False
                    btnAdd.Visible = False
                Case 3
                    '3= Email
                    btnAddFaxTo.Visible = False
                    btnAddPrimary.Visible = False
                    btnAddSecondary.Visible = False
                    btnAddToBoth.Visible = False
                    btnAddAsset.Visible = False
                    btnAdd.Visible = False
                Case 4
                    '4= Fax
                    btnAddFaxTo.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                    btnAddPrimary.Visible = False
                    btnAddSecondary.Visible = False
                    btnAddToBoth.Visible = False
                    btnAdd.Visible = False
                Case 5
                    '5= new asset
                    btnAddFaxTo.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                    btnAddPrimary.Visible = False
                    btnAddSecondary.Visible = False
                    btnAddToBoth.Visible = False
                    btnAddAsset.Visible = False
                    btnAdd.Visible = True
                    ' Mode and contact argument go into a quoted script call; for mode 5 this
                    ' renders cmdAdd('5', '0').
                    btnAdd.Attributes.Add("onclick", "cmdAdd('" & intMode.ToString & "', '" & 0 & "')")
                Case 6, 7, 8, 9, 10, 13
                    'Issues
                    btnAddFaxTo.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                    btnAddPrimary.Visible = False
                    btnAddSecondary.Visible = False
                    btnAddToBoth.Visible = False
                    btnAddAsset.Visible = False
                    btnAdd.Visible = True
                    btnAdd.Attributes.Add("onclick", "cmdAdd('" & intMode.ToString & "', '" & 0 & "')")
                Case 11
                    '11 = new live chat
                    btnAddFaxTo.Visible = True
                    btnAddPrimary.Visible = False
                    btnAddSecondary.Visible = False
                    btnAddToBoth.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                    btnAddAsset.Visible = False
                    btnAdd.Visible = False
                Case 12
                    '12 = new asset - advanced search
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
                    ' Modules 1 and 3 supply a numeric ID. Modules 2 and 4 supply the query-string
                    ' GUID, which is escaped with JavaScriptStringEncode because it sits inside a
                    ' quoted script literal. Otherwise intDeleteConID, still 0 on a first request,
                    ' gives cmdAdd('12', '0').
                    If intContactID <> 0 Then
                        btnAdd.Attributes.Add("onclick", "cmdAdd('" & intMode.ToString & "', '" & intContactID.ToString & "')")
                    ElseIf strContactID <> "" Then
                        btnAdd.Attributes.Add("onclick", "cmdAdd('" & intMode.ToString & "', '" & HttpUtility.JavaScriptStringEncode(strContactID) & "')")
                    Else
                        btnAdd.Attributes.Add("onclick", "cmdAdd('" & intMode.ToString & "', '" & intDeleteConID.ToString & "')")
                    End If
                Case Else
                    '0= No Call Request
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

            ' Runs after the mode switch, so rec has the final say for To, Cc, Bcc and FaxTo. For
            ' example, mode 11 with no rec (0) ends with FaxTo hidden, while mode 11 with rec=3
            ' keeps FaxTo shown.
            Select Case intRec
                Case 1
                    '1= Fax
                    'hide To
                    btnAddTo.Visible = False
                    btnAddCc.Visible = True
                    btnAddBcc.Visible = True
                Case 2
                    '2= Email
                    btnAddTo.Visible = True
                    btnAddCc.Visible = True
                    btnAddBcc.Visible = True
                Case 3
                    '3= Primary recipient list
                    btnAddFaxTo.Visible = True
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
                Case Else
                    btnAddFaxTo.Visible = False
                    btnAddTo.Visible = False
                    btnAddCc.Visible = False
                    btnAddBcc.Visible = False
            End Select

            If intCRMModule = 2 Then
                If strCoID = "" Then
                End If

            End If



        Else
            ' Only module 1 supports deleting on postback; for other modules hdnDeleteContact is
            ' ignored.
            If intCRMModule = 1 Then
                If IsNumeric(hdnDeleteContact.Value) Then
                    intDeleteConID = CType(hdnDeleteContact.Value, Integer)                 'grab the Contact id number
                    ' Only negative numbers are deleted, so a posted positive number for a stored
                    ' contact does nothing.
                    If intDeleteConID < 0 Then
                        'only allow delete of temporary contacts
                        DeleteUnmanagedContact(intDeleteConID)                          'delete the unmanaged contact
                    End If

                End If
            End If
            ' Added only on postback; a first request leaves the body's onload attribute
            ' untouched.
            pgBody.Attributes.Add("onload", "cmdReset();")

        End If

        ' Set on first requests and postbacks alike, so the hidden field always carries the active
        ' module.
        hdnCRMModule.Value = intCRMModule.ToString()

        ' Called last, so any binding expressions run after the contact details have been loaded.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Deletes the tbl_Contacts row whose RecNum equals intRecNum. It returns True only if at least
    ''' one row was removed: -7 matching one row gives 1 and True, and no match gives 0 and False.
    ''' Any exception is caught and reported as False, so a caller cannot tell a failed connection
    ''' from a missing row.
    ''' </summary>
    Public Function DeleteUnmanagedContact(ByVal intRecNum As Integer) As Boolean

        Dim blnUpdated As Boolean = False
        Dim intResult As Integer = 0

        Try

            Dim SQLstring As String

            Dim db As New SqlDatabase(strConnect)

            SQLstring = "DELETE FROM tbl_Contacts WHERE RecNum = @RecNum"
            Dim dbCommand As DbCommand = db.GetSqlStringCommand(SQLstring)
            ' The number is sent as an Int parameter rather than joined into the SQL text.
            db.AddInParameter(dbCommand, "@RecNum", SqlDbType.Int, intRecNum)
            intResult = db.ExecuteNonQuery(dbCommand)
            db = Nothing

            If intResult > 0 Then
                blnUpdated = True
            End If


        Catch ex As Exception

            blnUpdated = False

        End Try

        ' Assigning to the function name sets its return value.
        DeleteUnmanagedContact = blnUpdated

    End Function

End Class
