Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' The information panel a program shows on its start page: its title, version and copyright.
''' </summary>
Public Class SplashControl
    Inherits UserControl

    Public Sub New()
        Dim objProject As New ProjectInfo
        Dim lblTitle As New Label With {.Text = objProject.Title, .AutoSize = True, .Location = New Point(20, 20),
            .Font = New Font("Microsoft Sans Serif", 14.0!, FontStyle.Bold)}
        Dim lblVersion As New Label With {.Text = "Version " & objProject.Version, .AutoSize = True, .Location = New Point(22, 56)}
        Dim lblCopyright As New Label With {.Text = objProject.Copyright, .AutoSize = True, .Location = New Point(22, 78)}
        BackColor = Color.White
        Controls.AddRange(New Control() {lblTitle, lblVersion, lblCopyright})
    End Sub

End Class
