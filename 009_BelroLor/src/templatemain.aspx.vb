Public Class templatemain
    Inherits System.Web.UI.Page

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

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
        ' Put user code to initialize the page here
        Dim intDisplayMode As Integer = 0     ' DISPLAY MODE
        Dim intRecordTypeID As Integer = 0    ' RECORD TYPE
        Dim strName As String = String.Empty  ' TYPE NAME

        ' Only the first load sets these values. On postback the hidden fields keep their posted
        ' values.
        If Not Page.IsPostBack Then

            btnApply.Visible = False

            If IsNumeric(Request.QueryString("dmode")) Then
                intDisplayMode = CInt(Request.QueryString("dmode"))
                ' Any mode of 1 or more hides the main buttons, widens the frame cell over both
                ' columns and shows Apply. Mode 0 or a non-numeric value keeps the normal layout.
                If intDisplayMode >= 1 Then
                    ' HIDE MAIN WINDOW BUTTONS
                    cellButtons.Visible = False
                    ' RESIZE IFRAME TO FILL PARENT
                    cellIFRAME.ColSpan = 2
                    ' SHOW APPLY BUTTON
                    btnApply.Visible = True
                End If
            End If

            ' A missing or non-numeric record type falls back to 1, calls.
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
            Else
                intRecordTypeID = 1
            End If

            ' Only 1, 4 and 8 have their own label. Any other ID still goes into hdnRecordTypeID
            ' but shows the call label.
            Select Case intRecordTypeID
                Case 1
                    strName = CStr(oGlobalSettings.SysLabels("SysLabel21"))
                Case 4
                    strName = CStr(oGlobalSettings.SysLabels("SysLabel36"))
                Case 8
                    strName = CStr(oGlobalSettings.SysLabels("SysLabel44"))
                Case Else
                    strName = CStr(oGlobalSettings.SysLabels("SysLabel21"))
            End Select

            '** SET DISPLAY INFORMATION
            hdnDisplayMode.Value = intDisplayMode.ToString
            hdnRecordTypeID.Value = intRecordTypeID.ToString
            Title = "System Templates - " & strName

            ' Set tab title
            tab1_1.Attributes("title") = "System Templates - " & strName
            lblTab1.Text = "System Templates - " & strName

        End If

        ' Runs on every request, postbacks included, so binding expressions in the markup are
        ' evaluated again each time.
        Page.DataBind()

    End Sub

End Class
