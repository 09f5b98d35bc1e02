Public Class Form1
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        CheckForUpdates()
    End Sub
    Sub CheckForUpdates()
        ' isError gates the second step: any exception while running the checker skips launching
        ' soldeRa.exe and leaves the error message on screen.
        Dim isError As Boolean = False
        Try
            ' This path is built from this executable's
            ' folder.
            Dim _ProcessStartInfo As New ProcessStartInfo(Application.StartupPath & "\soldeRaCheck.exe")
            _ProcessStartInfo.WorkingDirectory = Application.StartupPath
            ' Output is redirected, which needs UseShellExecute False, and read to the end before
            ' WaitForExit, so the checker cannot stall on a full pipe; its text is discarded.
            _ProcessStartInfo.RedirectStandardOutput = True
            _ProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden
            _ProcessStartInfo.UseShellExecute = False
            _ProcessStartInfo.CreateNoWindow = True
            Dim _Process As Process
            _Process = Process.Start(_ProcessStartInfo)
            _Process.StandardOutput.ReadToEnd()
            _Process.WaitForExit()
        Catch ex As Exception
            isError = True
            ' The exception message takes the place of PictureBox2 on the form.
            Me.txtErrorMsg.Text = ex.Message
            Me.txtErrorMsg.Visible = True
            Me.PictureBox2.Visible = False
        End Try

        If isError = False Then
            Try
                Dim _ProcessStartInfo As New ProcessStartInfo(Application.StartupPath & "\soldeRa.exe")
                _ProcessStartInfo.WorkingDirectory = Application.StartupPath
                ' soldeRa.exe is started without waiting for it, so it keeps running after this
                ' launcher exits.
                Process.Start(_ProcessStartInfo)
            Catch ex As Exception
                isError = True
                Me.txtErrorMsg.Text = ex.Message
                Me.txtErrorMsg.Visible = True
                Me.PictureBox2.Visible = False
            End Try
            If isError = False Then
                ' The process ends only when both steps succeed; after any failure the form stays
                ' open until btnClose is clicked.
                System.Environment.Exit(0)
            End If
        End If

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        System.Environment.Exit(0)
    End Sub
End Class
