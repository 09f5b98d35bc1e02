' The site with custom views on (tbl_ApplicationSettings EnableCustomViews, read once by the running application):
' starts 009 as BelroLorFixture does, turns the setting on and starts the site again; turns it back afterwards.
Imports System.Diagnostics

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit creates one instance for the "belrolor-customviews" collection and disposes it after that
''' collection's tests.
''' </summary>
Public Class CustomViewsFixture
    Implements IDisposable

    Private ReadOnly _fx As BelroLorFixture
    Private ReadOnly _strOld As String
    Public ReadOnly StartError As String

    Public Sub New()
        _fx = New BelroLorFixture
        StartError = _fx.StartError
        ' The old value is read before it is overwritten, so Dispose can put it back. It is null
        ' when no row or value exists.
        _strOld = CStr(BelroLorFixture.Scalar("SELECT Value1 FROM tbl_ApplicationSettings WHERE Name = N'EnableCustomViews'"))
        BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = N'1' WHERE Name = N'EnableCustomViews'")
        ' GetEnvironmentVariable returns Nothing for an unset variable, and Nothing = "" is True
        ' in Visual Basic. The restart, which makes the application read the new setting,
        ' therefore runs only when no port is set.
        If StartError Is Nothing AndAlso Environment.GetEnvironmentVariable("BELROLOR_TEST_PORT") = "" Then StartError = Restart()
    End Sub

    Private Shared Function Restart() As String
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(BelroLorFixture.Root, "scripts", "web-start.sh") & """ 009 " & BelroLorFixture.Port.ToString) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(psi)
            ' Standard error is read asynchronously while standard output is read to its end. This
            ' way neither pipe can fill and stall the script.
            Dim err = p.StandardError.ReadToEndAsync()
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' Exit code 0 yields Nothing, meaning no start error. Any other code returns the
            ' script's combined output as the error text.
            Return If(p.ExitCode = 0, Nothing, output & err.Result)
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A null old value is written back as "0".
        BelroLorFixture.Scalar("UPDATE tbl_ApplicationSettings SET Value1 = @p0 WHERE Name = N'EnableCustomViews'", If(_strOld, "0"))
        _fx.Dispose()
    End Sub
End Class

<CollectionDefinition("belrolor-customviews")>
Public Class CustomViewsCollection
    Implements ICollectionFixture(Of CustomViewsFixture)
End Class
