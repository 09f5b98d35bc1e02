Namespace My

    Partial Friend Class MyApplication

        ''' <summary>Hooks the error dialog (ErrorDialog) before the splash screen shows.</summary>
        Protected Overrides Function OnInitialize(ByVal commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
            ErrorDialog.ShowOnThreadException()
            Return MyBase.OnInitialize(commandLineArgs)
        End Function

    End Class

End Namespace
