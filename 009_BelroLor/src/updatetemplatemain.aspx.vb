Public Class updatetemplatemain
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
    ''' Only the first load reads dmode. Postbacks do not re-evaluate it, so the layout chosen on
    ''' that load is not recalculated.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        If NOT Page.IsPostBack Then
            btnApply.Visible = False

            ' A missing or non-numeric dmode fails IsNumeric, so the page keeps the full button
            ' layout.
            If IsNumeric(Request.QueryString("dmode")) Then
                If CType(Request.QueryString("dmode"), Integer) = 1 Then
                    cellButtons.Visible = False
                    ' With the button cell hidden, the frame cell spans both columns to fill the
                    ' row.
                    cellIFRAME.ColSpan = 2
                    btnApply.Visible = True
                End If
            End If
        End If

        ' Runs on every request, postbacks included.
        Page.DataBind()

    End Sub

End Class
