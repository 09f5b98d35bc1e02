' Shows and saves the ten yes/no permissions of one security profile, for administrators only. On
' a first load with a non-zero spid query value, it reads the profile through
' CRMSecurityProfile.Get_Profile and maps each permission into a numbered slot of SecProfileState.
' It then writes one table row per slot, with a Yes/No radio pair named radio0 to radio9, into
' strClientBlock1. On postback it reads spid and those radios from the form and copies them slot
' by slot onto a new CRMSecurityProfile. It then calls Set_Profile and redirects to itself with
' the same spid, so the page reloads the stored values. Slot numbers must agree in SecProfileList,
' the load mapping and the post mapping.
Imports System
Imports System.ComponentModel
Imports System.Web

Imports AlreRen.belroLor.Library


Public Class CRMSecProfile_Settings
    Inherits System.Web.UI.Page


#Region "  Vars  "

    Dim intProfileID As Integer
    ''' <summary>
    ''' Slots 0 to 9 hold the permission states. The arrays have room for 18 slots, but only the
    ''' first intTotalAllocations are drawn or read.
    ''' </summary>
    Dim SecProfileState(17) As Boolean
    Dim SecProfileList(17, 2) As String
    Dim FormSecProfileState(17) As String
    Public strClientBlock1 As String
    Public strMainRadio As String
    Public strSecProfileID As String
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim objSecurityCheck As New SecurityCheck

#End Region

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

#Region "  Page_Load  "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '===========================================================
        ' Check security
        '===========================================================
        objSecurityCheck.ConnectionString = strConnect

        If objSecurityCheck.RunCheck = True Then
            If objSecurityCheck.IsAdministrator = False Then
                objSecurityCheck = Nothing
                Response.Redirect("crm_denied.aspx")
            End If
        Else
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        End If
        '===========================================================

        Dim intCtr, intTotalAllocations As Integer
        Dim strClientBlock2 As String
        Dim strRadio1State, strRadio2State As String
        ' This count drives both the rendering loop and the form-reading loop. To add a
        ' permission, give it a label below, add a load mapping and a post mapping, and raise this
        ' count.
        intTotalAllocations = 10   'Must be hardset to the total number of allocations

        SecProfileList(0, 1) = "Edit General Records"
        SecProfileList(1, 1) = "Edit Private Details"
        SecProfileList(2, 1) = "View Private Details"
        SecProfileList(3, 1) = "View Correspondence"
        SecProfileList(4, 1) = "Edit Notes"
        SecProfileList(5, 1) = "Edit Contracts"
        SecProfileList(6, 1) = "View Contracts"
        SecProfileList(7, 1) = "Can Manage Documents"
        SecProfileList(8, 1) = "View Records"
        SecProfileList(9, 1) = "Can Manage Events"
        ' Slots 10 to 17 have empty labels and stay hidden while intTotalAllocations is 10.
        SecProfileList(10, 1) = ""
        SecProfileList(11, 1) = ""
        SecProfileList(12, 1) = ""
        SecProfileList(13, 1) = ""
        SecProfileList(14, 1) = ""
        SecProfileList(15, 1) = ""
        SecProfileList(16, 1) = ""
        SecProfileList(17, 1) = ""

        If Page.IsPostBack = False Then

            strClientBlock1 = ""

            'SecProfileState: True = Yes : False = No
            For intCtr = 0 To 17
                strMainRadio = "0"
                ' Every slot starts as No, so the profile mapping below only has to switch slots
                ' on.
                SecProfileState(intCtr) = False
            Next

            ' A missing or non-numeric spid leaves intProfileID at 0. The profile read is then
            ' skipped and no rows are rendered.
            If IsNumeric(Request.QueryString("spid")) = True Then
                intProfileID = CInt(Request.QueryString("spid"))
            End If

            If IsNumeric(intProfileID) = True Then
                strSecProfileID = CStr(intProfileID)
            Else
                strSecProfileID = "0"
            End If

            If IsNumeric(intProfileID) = True And intProfileID <> 0 Then

                Dim tmp_Profile As New CRMSecurityProfile
                tmp_Profile.ConnectionString = strConnect
                tmp_Profile.SecProfileID = intProfileID
                ' The Can... properties read below come from this call, so it runs only after
                ' ConnectionString and SecProfileID are set.
                tmp_Profile.Get_Profile()

                ' Assigning directly gives the same result as the If blocks below, because every
                ' slot was just reset to False.
                SecProfileState(0) = tmp_Profile.CanEditRecords
                If tmp_Profile.CanEditPrivate = True Then
                    SecProfileState(1) = True
                End If
                If tmp_Profile.CanViewPrivate = True Then
                    SecProfileState(2) = True
                End If
                If tmp_Profile.CanViewCorrespondence = True Then
                    SecProfileState(3) = True
                End If
                If tmp_Profile.CanEditNotes = True Then
                    SecProfileState(4) = True
                End If
                If tmp_Profile.CanEditContracts = True Then
                    SecProfileState(5) = True
                End If
                If tmp_Profile.CanViewContracts = True Then
                    SecProfileState(6) = True
                End If
                If tmp_Profile.CanManageDocuments = True Then
                    SecProfileState(7) = True
                End If
                If tmp_Profile.CanViewRecords = True Then
                    SecProfileState(8) = True
                End If
                ' Slot 9 is labelled "Can Manage Events" but maps to CanManageFunctions. The post
                ' branch uses the same pairing.
                If tmp_Profile.CanManageFunctions = True Then
                    SecProfileState(9) = True
                End If


                Dim strRowClass As String = "datagridRow"

                For intCtr = 0 To intTotalAllocations - 1

                    ' Row styles alternate by index: slot 0 gets datagridRow, slot 1 gets
                    ' datagridAltRow, and slot 2 gets datagridRow again.
                    If intCtr Mod 2 = 0 Then
                        strRowClass = "datagridRow"
                    Else
                        strRowClass = "datagridAltRow"
                    End If

                    strRadio1State = ""
                    strRadio2State = ""

                    'Set Radio Buttons
                    If SecProfileState(CInt(intCtr)) = True Then
                        ' Exactly one radio of the pair is checked. For example, if
                        ' CanViewCorrespondence is True, slot 3 gets the value-1 radio checked and
                        ' the value-0 radio unchecked.
                        strRadio1State = "checked"
                    Else
                        strRadio2State = "checked"
                    End If

                    ' Both radios in a row share the name radioN, so the browser posts only the
                    ' checked one. The post branch reads that 1 or 0 back under the same name.
                    strClientBlock2 = "<TR class=""" & strRowClass & """>" _
                    & vbNewLine & "<TD WIDTH=""210"" VALIGN=""center"" ALIGN=""left"">" _
                    & vbNewLine & SecProfileList(intCtr, 1) _
                    & vbNewLine & "</TD>" _
                    & vbNewLine & "<TD WIDTH=""50"" VALIGN=""center"" ALIGN=""middle"">" _
                    & vbNewLine & "<input type=radio name=radio" & intCtr & " " & strRadio1State & " value=""1"">" _
                    & vbNewLine & "</TD>" _
                    & vbNewLine & "<TD WIDTH=""50"" VALIGN=""center"" ALIGN=""middle"">" _
                    & vbNewLine & "<input type=radio name=radio" & intCtr & " " & strRadio2State & " value=""0"">" _
                    & vbNewLine & "</TD>" _
                    & vbNewLine & "</TR>"

                    strClientBlock1 = strClientBlock1 _
                    & strClientBlock2 _
                    & vbNewLine

                Next

            End If

        Else

            ' On postback, the profile ID comes from the posted spid field rather than the query
            ' string.
            If IsNumeric(Request.Form("spid")) = True Then
                intProfileID = CInt(Request.Form("spid"))
            End If

            If IsNumeric(intProfileID) = True And intProfileID <> 0 Then

                For intCtr = 0 To intTotalAllocations - 1
                    FormSecProfileState(intCtr) = Request.Form("radio" & intCtr)
                Next

                Dim pro As New CRMSecurityProfile
                pro.ConnectionString = strConnect
                pro.SecProfileID = intProfileID

                ' A posted 1 switches the permission on, and any other numeric value, such as the
                ' 0 from the No radio, switches it off.
                If CInt(Request.Form("radio0")) = 1 Then
                    pro.CanEditRecords = True
                Else
                    pro.CanEditRecords = False
                End If
                If CInt(Request.Form("radio1")) = 1 Then
                    pro.CanEditPrivate = True
                Else
                    pro.CanEditPrivate = False
                End If
                If CInt(Request.Form("radio2")) = 1 Then
                    pro.CanViewPrivate = True
                Else
                    pro.CanViewPrivate = False
                End If
                If CInt(Request.Form("radio3")) = 1 Then
                    pro.CanViewCorrespondence = True
                Else
                    pro.CanViewCorrespondence = False
                End If
                If CInt(Request.Form("radio4")) = 1 Then
                    pro.CanEditNotes = True
                Else
                    pro.CanEditNotes = False
                End If
                If CInt(Request.Form("radio5")) = 1 Then
                    pro.CanEditContracts = True
                Else
                    pro.CanEditContracts = False
                End If
                If CInt(Request.Form("radio6")) = 1 Then
                    pro.CanViewContracts = True
                Else
                    pro.CanViewContracts = False
                End If
                If CInt(Request.Form("radio7")) = 1 Then
                    pro.CanManageDocuments = True
                Else
                    pro.CanManageDocuments = False
                End If
                If CInt(Request.Form("radio8")) = 1 Then
                    pro.CanViewRecords = True
                Else
                    pro.CanViewRecords = False
                End If
                If CInt(Request.Form("radio9")) = 1 Then
                    pro.CanManageFunctions = True
                Else
                    pro.CanManageFunctions = False
                End If

                ' Every flag is set on pro before this call, so the saved values reflect the whole
                ' form, not only the rows the user changed.
                pro.Set_Profile()


                'Redirect to self so that data save to database can be validated
                Response.Redirect("crmsecprofile_settings.aspx?spid=" & intProfileID)
            End If
        End If

        objSecurityCheck = Nothing

        ' Exposes strClientBlock1 and strSecProfileID to the markup. After a save, the redirect
        ' above has already ended the request, so this line is not reached.
        Page.DataBind()

    End Sub

#End Region

End Class
