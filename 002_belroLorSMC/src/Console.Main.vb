Partial Public Class Console

    ''' <summary>
    ''' The console's start: the error dialog (ErrorDialog, 015's file built here by link) is hooked first, then the
    ''' Console form runs, as the Sub Main the compiler makes for a startup form does.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        ErrorDialog.ShowOnThreadException()
        Application.Run(New Console)
    End Sub

End Class
