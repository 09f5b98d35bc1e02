''' <summary>
''' Agree closes the dialog with DialogResult.OK. Exit sets Cancel and ends the whole application
''' through Application.Exit instead of only closing the dialog.
''' </summary>
Public Class Disclaimer

    Private Sub btnAgree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgree.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Application.Exit()
    End Sub
End Class
