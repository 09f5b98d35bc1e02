' Shows and saves the seven permission switches of one security profile. On the first load,
' Page_Load takes the profile ID from the spid query string and loads the profile through
' Get_Profile. It then renders a yes/no radio pair for each permission into strClientBlock1. On a
' postback it takes the ID from the spid form field, copies each radioN value onto the matching
' SecurityProfile property, calls Set_Profile and redirects back here with the ID in the query
' string. The index order of labels, states and radio names is shared by both branches.
Imports AlreRen.belroLor.Library
Public Class secprofile_settings
    Inherits System.Web.UI.Page

    Dim intProfileID As Integer = 0
    ''' <summary>
    ''' With an upper bound of 17 there are 18 slots, but only indexes below intNumProfiles (0 to 6)
    ''' are rendered or read back.
    ''' </summary>
    Dim SecProfileState(17) As Boolean
    ''' <summary>
    ''' Labels are kept in column 1, indexed by the same permission number as SecProfileState.
    ''' </summary>
    Dim SecProfileList(17, 2) As String
    Dim FormSecProfileState(17) As String
    Public strClientBlock1 As String
    Public strMainRadio As String
    Public strSecProfileID As String
    Private oSecurityProfile As New SecurityProfile
    Private oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings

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
        Dim intCount As Integer = 0
        Dim strBlock As String = String.Empty
        Dim strRB1 As String = String.Empty
        Dim strRB0 As String = String.Empty
        Dim intNumProfiles As Integer = 0


        ' Set the connection string of the Library objects with the configuration string in the web.config file.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityProfile.ConnectionString = oGlobalSettings.ConnectionString

        ' Number of Security Profile Settings being listed.
        intNumProfiles = 7

        ' List Security Permissions.
        SecProfileList(0, 1) = "Manage " & CStr(oGlobalSettings.SysLabels("SysLabel21"))
        ' The labels for indexes 0 to 2 take their wording from SysLabels entries, while the other
        ' labels are fixed text. Label n must describe the same permission as SecProfileState(n)
        ' and radio n.
        SecProfileList(1, 1) = "Manage " & CStr(oGlobalSettings.SysLabels("SysLabel36"))
        SecProfileList(2, 1) = "Manage " & CStr(oGlobalSettings.SysLabels("SysLabel41"))
        SecProfileList(3, 1) = "Manage KnowledgeBase"
        SecProfileList(4, 1) = "Manage Hot News"
        SecProfileList(5, 1) = "Manage Events"
        SecProfileList(6, 1) = "Unlock Records"
        ' Slots 7 to 17 are blanked; with intNumProfiles at 7 they are never rendered.
        SecProfileList(7, 1) = ""
        SecProfileList(8, 1) = ""
        SecProfileList(9, 1) = ""
        SecProfileList(10, 1) = ""
        SecProfileList(11, 1) = ""
        SecProfileList(12, 1) = ""
        SecProfileList(13, 1) = ""
        SecProfileList(14, 1) = ""
        SecProfileList(15, 1) = ""
        SecProfileList(16, 1) = ""
        SecProfileList(17, 1) = ""

        If Not Page.IsPostBack Then
            ' Execute below initially.

            ' Reset the state of all settings.
            strClientBlock1 = ""
            ' All 18 states start False before any profile is loaded.
            intCount = 0
            Do While intCount <= 17
                strMainRadio = "0"
                SecProfileState(intCount) = False
                intCount += 1
            Loop

            ' Get security profile to edit settings.
            intProfileID = CInt(Request.QueryString("spid"))
            If IsNumeric(intProfileID) = True Then
                strSecProfileID = CStr(intProfileID)
            Else
                strSecProfileID = "0"
            End If

            ' Only a non-zero ID loads a profile and renders rows; with 0, strClientBlock1 stays
            ' empty.
            If IsNumeric(intProfileID) = True And intProfileID <> 0 Then

                ' Get Profile information into a Security Profile object.
                oSecurityProfile.SecProfileID = intProfileID
                oSecurityProfile.Get_Profile()

                ' Assign current state of Security Profiles to array.
                SecProfileState(0) = oSecurityProfile.ManageCalls
                ' This assignment order fixes what each index means: 0 calls, 1 problems, 2 change
                ' requests, 3 knowledge base, 4 hot news, 5 events, 6 unlock. The postback branch
                ' reads radio0 to radio6 in the same order.
                SecProfileState(1) = oSecurityProfile.ManageProblems
                SecProfileState(2) = oSecurityProfile.ManageChangeRequests
                SecProfileState(3) = oSecurityProfile.ManageKnowledgeBase
                SecProfileState(4) = oSecurityProfile.ManageHotNews
                SecProfileState(5) = oSecurityProfile.ManageEvents
                SecProfileState(6) = oSecurityProfile.UnlockCalls

                intCount = 0
                ' Runs from 0 to intNumProfiles - 1, which is 0 to 6.
                Do While intCount <= CInt(intNumProfiles - 1)

                    strRB1 = ""
                    strRB0 = ""
                    ' Exactly one radio of each pair gets the checked attribute: True checks the
                    ' value-1 button and False the value-0 button. For example, ManageHotNews True
                    ' gives a checked radio4 with value 1.
                    If SecProfileState(intCount) = True Then
                        strRB1 = "checked"
                    Else
                        strRB0 = "checked"
                    End If

                    ' Both inputs share the name radioN, so the browser posts only the selected
                    ' button's value under that name, which the postback branch reads back.
                    strBlock = "<TR class=""style1"">" & vbCrLf & "<TD WIDTH=""200"" VALIGN=""center"" ALIGN=""left"">" & vbCrLf & SecProfileList(intCount, 1) & vbCrLf & "</TD>" & vbCrLf & "<TD WIDTH=""50"" VALIGN=""center"" ALIGN=""middle"">" & vbCrLf & "<input type=radio name=radio" & CStr(intCount) & " " & strRB1 & " value=""1"">" & vbCrLf & "</TD>" & vbCrLf & "<TD WIDTH=""50"" VALIGN=""center"" ALIGN=""middle"">" & vbCrLf & "<input type=radio name=radio" & CStr(intCount) & " " & strRB0 & " value=""0"">" & vbCrLf & "</TD>" & vbCrLf & "</TR>"
                    strClientBlock1 = strClientBlock1 & strBlock & vbCrLf

                    intCount += 1

                Loop
            End If

        Else
            ' Execute on Post Back.


            ' Get security profile to edit settings.
            intProfileID = CInt(Request.Form("spid"))

            ' With a zero form ID nothing is saved and no redirect happens, and the page renders
            ' no rows, because strClientBlock1 is built only on the first load.
            If IsNumeric(intProfileID) = True And intProfileID <> 0 Then

                Dim intCount2 As Integer = 0
                Do While intCount2 <= CInt(intNumProfiles - 1)
                    FormSecProfileState(intCount2) = Request.Form("radio" & CStr(intCount2))
                    intCount2 += 1
                Loop

                ' Assign the posted settings to the Security Profile object.
                oSecurityProfile.SecProfileID = intProfileID

                ' Only a posted value of 1 turns a permission on; any other value turns it off.
                If CInt(Request.Form("radio0")) = 1 Then
                    oSecurityProfile.ManageCalls = True
                Else
                    oSecurityProfile.ManageCalls = False
                End If

                If CInt(Request.Form("radio1")) = 1 Then
                    oSecurityProfile.ManageProblems = True
                Else
                    oSecurityProfile.ManageProblems = False
                End If

                If CInt(Request.Form("radio2")) = 1 Then
                    oSecurityProfile.ManageChangeRequests = True
                Else
                    oSecurityProfile.ManageChangeRequests = False
                End If

                If CInt(Request.Form("radio3")) = 1 Then
                    oSecurityProfile.ManageKnowledgeBase = True
                Else
                    oSecurityProfile.ManageKnowledgeBase = False
                End If

                If CInt(Request.Form("radio4")) = 1 Then
                    oSecurityProfile.ManageHotNews = True
                Else
                    oSecurityProfile.ManageHotNews = False
                End If

                If CInt(Request.Form("radio5")) = 1 Then
                    oSecurityProfile.ManageEvents = True
                Else
                    oSecurityProfile.ManageEvents = False
                End If

                If CInt(Request.Form("radio6")) = 1 Then
                    oSecurityProfile.UnlockCalls = True
                Else
                    oSecurityProfile.UnlockCalls = False
                End If

                ' Called only after the ID and all seven properties have been assigned from the
                ' form.
                oSecurityProfile.Set_Profile()

                ' Redirecting with spid in the query string makes the next request a first load,
                ' which reloads the profile and renders the saved choices. A browser refresh then
                ' repeats a GET rather than the form post.
                Response.Redirect("secprofile_settings.aspx?spid=" & intProfileID.ToString)
            End If

        End If

    End Sub


End Class
