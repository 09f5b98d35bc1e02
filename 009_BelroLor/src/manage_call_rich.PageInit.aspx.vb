Imports BelroLor.MasterPage

Partial Public Class manage_call_rich
    Inherits System.Web.UI.Page

    '''<summary>
    '''IxvadorEditFrameSolution control.
    '''</summary>
    Protected WithEvents IxvadorEditFrameSolution As Global.System.Web.UI.HtmlControls.HtmlIframe

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs on the page's Init event, before view state and posted form values are applied, so any
    ''' setup added to InitializeComponent sees the controls with only their markup defaults, not
    ''' what the user submitted. The Protected WithEvents fields above are bound by ID to the
    ''' controls declared in the page markup, so renaming a field or a control ID without the other
    ''' leaves that field Nothing.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class
