Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Hooks the error dialog (ErrorDialog) before the splash screen shows. Started by a Windows path, as the
        ''' launcher (005) starts it (Environment.CurrentDirectory &amp; "\soldeRa.exe"), Mono takes the folder above
        ''' the program's for the application's base folder, and once the patch web service client is made
        ''' (System.Web's configuration) soldeRa.exe.config is looked for there, so every setting reads empty. Such a
        ''' start hands over to the same program started by its path with "/", in the same working folder.
        ''' </summary>
        Protected Overrides Function OnInitialize(ByVal commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
            Dim strProgram As String = System.Reflection.Assembly.GetExecutingAssembly.Location
            If IO.Path.DirectorySeparatorChar = "/"c AndAlso strProgram.Contains("\") Then
                Process.Start(strProgram.Replace("\", "/"))
                Return False
            End If
            ErrorDialog.ShowOnThreadException()
            Return MyBase.OnInitialize(commandLineArgs)
        End Function

    End Class

End Namespace
