' J78 shared services the forms call: SpellCheckService.asmx offers suggestions from the lexicon (Application("sc"),
' loaded at start), datetools.asmx does the forms' date sums.
<Collection("belrolor")>
Public Class SharedServicesTests
    Public Sub New(fx As BelroLorFixture)
        Assert.True(fx.StartError Is Nothing, fx.StartError)
    End Sub

    <Fact>
    Public Sub SpellingSuggestionsAndDateSums_Served()
        Using u As New PagesUser
            ' words added to the lexicon (the database's, reloaded)
            For Each strWord In {"the", "quick", "brown", "fox"}
                Assert.Contains(">1</string>", u.Session.Send("SpellCheckService.asmx/addWord", New Dictionary(Of String, String) From {{"word", strWord}}).Body)
            Next
            Dim r = u.Session.Send("SpellCheckService.asmx/getSpellingSuggestions", New Dictionary(Of String, String) From {{"s", "the quick brwn fox"}})
            Assert.Equal(200, r.Status)
            Assert.Contains("<word id=""brwn"">", r.Body)
            Assert.Contains("<offer id=""brown"">", r.Body)
            Assert.DoesNotContain("<word id=""quick"">", r.Body)
            ' a figure in the text: no suggestions
            Assert.DoesNotContain("<word", u.Session.Send("SpellCheckService.asmx/getSpellingSuggestions", New Dictionary(Of String, String) From {{"s", "brwn 42"}}).Body)
            r = u.Session.Send("datetools.asmx/WSDateAdd", New Dictionary(Of String, String) From {{"strSourceDate", "2026-03-01 10:00:00"}, {"intRegionID", "-1"}, {"intDiff", "90"}, {"intMode", "1"}})
            Assert.Equal(200, r.Status)
            Assert.Contains("<DateAdd>2026-03-01 11:30:00</DateAdd>", r.Body)
        End Using
    End Sub
End Class
