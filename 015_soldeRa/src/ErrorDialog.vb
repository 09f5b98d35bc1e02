''' <summary>
''' An exception that an event handler leaves goes, on Windows, to the Windows Forms error dialog (Details, Continue,
''' Quit), and the program goes on unless Quit is chosen. Mono's Windows Forms shows that dialog only when
''' Environment.UserInteractive, which Mono always answers False; otherwise it writes the exception out and ends the
''' program. The programs (015, 005 and the console 002, which builds this file by link) hook the same dialog on
''' Application.ThreadException at start.
''' </summary>
Friend Module ErrorDialog

    Public Sub ShowOnThreadException()
        AddHandler Application.ThreadException, AddressOf ShowErrorDialog
    End Sub

    Private Sub ShowErrorDialog(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        Using dialog As New ThreadExceptionDialog(e.Exception)
            If dialog.ShowDialog() = DialogResult.Abort Then
                Application.Exit()
            End If
        End Using
    End Sub

End Module
