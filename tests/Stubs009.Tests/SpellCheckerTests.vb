' Spell checker stand-in (stubs/SpellChecker) in the call shapes of 009's Global.asax.vb (made with the LexiconFile
' setting, lexicon loaded from the database) and SpellCheckService.asmx.vb (addWord, counts, Soundex, suggestions).
Imports Sid.SpellChecker

Public Class SpellCheckerTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _lexiconFile As String = Path.Combine(Path.GetTempPath(), "stubs009-lexicon-" & Guid.NewGuid().ToString("N") & ".txt")
    Private ReadOnly strConnect As String = DatabaseFixture.ConnectionString()

    Public Sub New()
        File.WriteAllLines(_lexiconFile, {"the", "printer", "on", "level", "is", "jammed", "again", "printed", "pointer"})
    End Sub

    Private Function NewChecker() As SpellChk
        Dim sc As New SpellChk(_lexiconFile)
        sc.loadLexiconFromDatabase(strConnect)
        Return sc
    End Function

    <Fact>
    Public Sub Misspelt_word_is_flagged_with_suggestions()
        Dim sp As SpellChk = NewChecker()

        Dim errs As ArrayList = sp.doSpellChk("The printr on level 3 is jammed again")

        Assert.Equal(1, errs.Count)
        Dim offers As String() = errs.Item(0).ToString.Split("~"c)
        Assert.Equal("printr", offers(0))
        Dim sOffers As String() = offers(1).Split(","c)
        Assert.Equal("printer", sOffers(0))
        Assert.Contains("printed", sOffers)
    End Sub

    <Fact>
    Public Sub Word_added_to_the_database_is_known_after_reload()
        Dim sp As SpellChk = NewChecker()
        Dim intBefore As Integer = sp.getWordListWordCount
        Assert.Equal(1, sp.doSpellChk("printer jammed again belrolor").Count)

        ' SpellCheckService.addWord
        sp.addWordToDatabase(strConnect, "belrolor")
        sp.loadLexiconFromDatabase(strConnect)

        Assert.Equal(intBefore + 1, sp.getWordListWordCount)
        Assert.Equal(0, sp.doSpellChk("belrolor").Count)
        Assert.Equal(1, New SpellChk(_lexiconFile).doSpellChk("belrolor").Count)
        Using cn As New SqlConnection(strConnect)
            cn.Open()
            Using cmd As New SqlCommand("SELECT SoundexCode FROM tbl_SpellCheckLexicon WHERE Word = 'belrolor'", cn)
                Assert.Equal("B464", CStr(cmd.ExecuteScalar()))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Soundex_codes_follow_the_american_rules()
        Dim sp As New SpellChk("")
        Assert.Equal("R163", sp.getSoundexCode("Robert"))
        Assert.Equal("R163", sp.getSoundexCode("Rupert"))
        Assert.Equal("A261", sp.getSoundexCode("Ashcraft"))
        Assert.Equal("T522", sp.getSoundexCode("Tymczak"))
        Assert.Equal("P236", sp.getSoundexCode("Pfister"))
        Assert.Equal("L000", sp.getSoundexCode("Lee"))
    End Sub

    <Fact>
    Public Sub Words_of_one_code_count_once_and_unknown_words_are_reported_once()
        Dim sp As SpellChk = NewChecker()
        Dim strCodes As New HashSet(Of String)({"the", "printer", "on", "level", "is", "jammed", "again", "printed", "pointer"}.Select(Function(w) sp.getSoundexCode(w)))

        Assert.Equal(strCodes.Count, sp.getSndXWordListCount)
        Dim errs As ArrayList = sp.doSpellChk("zzzq, zzzq and ZZZQ")
        Assert.Equal(2, errs.Count)   ' "zzzq" once, "and" is not in the lexicon
        Assert.StartsWith("zzzq~", errs(0).ToString)
    End Sub

End Class
