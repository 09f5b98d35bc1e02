Imports System.Windows.Forms

''' <summary>
''' Runs the Windows Forms code under the tests on an X display: the one in DISPLAY, or an Xvfb the fixture starts
''' (and stops). Answers the program's modal dialogs as a user would: "I Agree" on the disclaimer, OK on a
''' message box, whose text it records.
''' </summary>
Public Class Screen
    Implements IDisposable

    Private xvfb As Process
    Private WithEvents dismisser As Timer
    Public ReadOnly Messages As New List(Of String)

    Public Sub New()
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then
            For number As Integer = 91 To 99
                If Not File.Exists("/tmp/.X11-unix/X" & number) AndAlso Not File.Exists("/tmp/.X" & number & "-lock") Then
                    xvfb = Process.Start(New ProcessStartInfo("Xvfb", ":" & number & " -screen 0 1024x768x24 -nolisten tcp") With {.UseShellExecute = False})
                    For i As Integer = 1 To 100
                        If File.Exists("/tmp/.X11-unix/X" & number) Then Exit For
                        Threading.Thread.Sleep(100)
                    Next
                    Environment.SetEnvironmentVariable("DISPLAY", ":" & number)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>Starts answering dialogs on the calling (user interface) thread.</summary>
    Public Sub AnswerDialogs()
        If dismisser Is Nothing Then
            dismisser = New Timer With {.Interval = 100}
            dismisser.Start()
        End If
    End Sub

    Private Sub dismisser_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles dismisser.Tick
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToList
            If form.GetType.Name = "Disclaimer" Then
                form.AcceptButton.PerformClick()
            ElseIf form.Modal AndAlso form.GetType.Name = "MessageBoxForm" Then
                Dim text As Reflection.FieldInfo = form.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Messages.Add(If(text Is Nothing, form.Text, CStr(text.GetValue(form))))
                form.DialogResult = DialogResult.OK
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If dismisser IsNot Nothing Then dismisser.Dispose()
        If xvfb IsNot Nothing AndAlso Not xvfb.HasExited Then
            xvfb.Kill()
            xvfb.WaitForExit(5000)
        End If
    End Sub
End Class
