' Part of the EvoPdf stand-in (not the original library): the licence key check. The vendor's documentation says a
' converter left without a valid licence key runs in evaluation (demo) mode and marks what it produces as such. This
' stand-in cannot tell a bought key from any other string, so it takes no key as valid: every PDF it makes carries the
' evaluation mark on each page, and text read from a PDF ends with the same mark. Only a test may switch it to
' licensed, by calling HtmlToPdfConverter.SetLicensedForTests() (or PdfToTextConverter's) itself.

Namespace EvoPdf

    Friend NotInheritable Class Licensing

        Friend Const EvaluationMark As String = "EVALUATION - created in demo mode: no valid EvoPdf license key"

        Private Shared _licensedForTests As Boolean

        Private Sub New()
        End Sub

        Friend Shared Property LicensedForTests() As Boolean
            Get
                Return _licensedForTests
            End Get
            Set(ByVal value As Boolean)
                _licensedForTests = value
            End Set
        End Property

        ''' <summary>True when output must carry the evaluation mark (any key, as none is taken as valid).</summary>
        Friend Shared Function IsEvaluation(ByVal licenseKey As String) As Boolean
            Return Not _licensedForTests
        End Function

    End Class

End Namespace
