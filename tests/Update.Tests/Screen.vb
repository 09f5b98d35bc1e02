Imports System.Reflection
Imports System.Reflection.Emit
Imports System.Windows.Forms

''' <summary>
''' Runs the Windows Forms code under the tests on an X display: the one in DISPLAY, or an Xvfb the fixture starts
''' (and stops). Answers the program's modal dialogs as a user would: "I Agree" on the disclaimer, Yes (or OK) on
''' a message box, whose text it records, and Cancel on any other dialog, whose type it records (a file dialog: the
''' path is typed in; the error dialog: Continue).
''' </summary>
Public Class Screen
    Implements IDisposable

    Private xvfb As Process
    Private WithEvents dismisser As Timer
    Private dismisserThread As Integer
    Public ReadOnly Messages As New List(Of String)

    Public Sub New()
        BecomeProgram()
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then
            'Xvfb picks a free display itself and writes its number
            xvfb = Process.Start(New ProcessStartInfo("Xvfb", "-displayfd 1 -screen 0 1024x768x24 -nolisten tcp") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Environment.SetEnvironmentVariable("DISPLAY", ":" & xvfb.StandardOutput.ReadLine().Trim)
            'also when the fixture is not disposed (a fixture that failed, a run that was stopped)
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() StopXvfb()
        End If
    End Sub

    ''' <summary>
    ''' Gives the test domain an entry assembly, as a program has: Mono's settings provider (My.Settings) reads
    ''' &lt;entry assembly&gt;.config, and without one it reads System.dll's and loses the appSettings. So a program
    ''' that does nothing is written beside the tests, with this project's config, and run once in this domain.
    ''' </summary>
    Private Shared Sub BecomeProgram()
        If Assembly.GetEntryAssembly() IsNot Nothing Then Exit Sub
        Dim folder As String = Path.GetDirectoryName(GetType(Screen).Assembly.Location)
        Dim program As String = Path.Combine(folder, "TestsHost.exe")
        Dim builder As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("TestsHost"), AssemblyBuilderAccess.Save, folder)
        Dim hostType As TypeBuilder = builder.DefineDynamicModule("TestsHost", "TestsHost.exe").DefineType("Host", TypeAttributes.Public)
        Dim main As MethodBuilder = hostType.DefineMethod("Main", MethodAttributes.Public Or MethodAttributes.Static, GetType(Void), New Type() {GetType(String())})
        main.GetILGenerator().Emit(OpCodes.Ret)
        hostType.CreateType()
        builder.SetEntryPoint(main, PEFileKinds.ConsoleApplication)
        builder.Save("TestsHost.exe")
        File.Copy(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, program & ".config", True)
        AppDomain.CurrentDomain.ExecuteAssembly(program)
    End Sub

    ''' <summary>Starts answering dialogs on the calling (user interface) thread.</summary>
    Public Sub AnswerDialogs()
        'a timer ticks on the thread that made it, so each user interface thread gets its own
        If dismisser Is Nothing OrElse dismisserThread <> Threading.Thread.CurrentThread.ManagedThreadId Then
            dismisser = New Timer With {.Interval = 100}
            dismisserThread = Threading.Thread.CurrentThread.ManagedThreadId
            dismisser.Start()
        End If
    End Sub

    Private Sub dismisser_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles dismisser.Tick
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToList
            If form.GetType.Name = "Disclaimer" Then
                form.AcceptButton.PerformClick()
            ElseIf form.Modal AndAlso form.GetType.Name = "MessageBoxForm" Then
                Dim text As FieldInfo = form.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                SyncLock Messages
                    Messages.Add(If(text Is Nothing, form.Text, CStr(text.GetValue(form))))
                End SyncLock
                form.DialogResult = DialogResult.Yes
            ElseIf form.Modal Then
                SyncLock Messages
                    Messages.Add(form.GetType.Name)
                End SyncLock
                form.DialogResult = DialogResult.Cancel
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If dismisser IsNot Nothing Then dismisser.Dispose()
        StopXvfb()
    End Sub

    Private Sub StopXvfb()
        If xvfb IsNot Nothing AndAlso Not xvfb.HasExited Then
            'ended with SIGTERM, so that it removes its lock file
            Process.Start("kill", xvfb.Id.ToString).WaitForExit()
            xvfb.WaitForExit(5000)
        End If
    End Sub
End Class
