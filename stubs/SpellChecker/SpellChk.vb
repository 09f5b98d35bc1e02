' Stand-in for Sid.SpellChecker.SpellChk (not the original library): a spell checker over a lexicon of words, each
' with its Soundex code. The lexicon is the word list file named when the checker is made (one word a line; the
' LexiconFile setting, may be empty) together with the words kept in the database table tbl_SpellCheckLexicon
' (Word, SoundexCode), which addWordToDatabase adds to and which this class creates when it is missing.
' doSpellChk returns one entry per unknown word, "word~offer1,offer2,...": the offers are lexicon words of the same
' Soundex code or at most two edits away, nearest first.

Imports System.Text
Imports System.Text.RegularExpressions

Namespace Sid.SpellChecker

    Public Class SpellChk

        Private Const LexiconTable As String = "tbl_SpellCheckLexicon"
        Private Const MaxOffers As Integer = 8

        Private ReadOnly _lexiconFile As String
        Private ReadOnly _lock As New Object()
        ''' <summary>The words, lower case.</summary>
        Private _words As New HashSet(Of String)(StringComparer.Ordinal)
        ''' <summary>Soundex code -> words of that code.</summary>
        Private _soundex As New Dictionary(Of String, List(Of String))(StringComparer.Ordinal)

        Public Sub New(ByVal lexiconFile As String)
            _lexiconFile = If(lexiconFile, "")
        End Sub

        ''' <summary>Loads the lexicon anew: the word list file, then the words in the database.</summary>
        Public Sub loadLexiconFromDatabase(ByVal connectionString As String)
            Dim words As New HashSet(Of String)(StringComparer.Ordinal)
            If _lexiconFile <> "" AndAlso File.Exists(_lexiconFile) Then
                For Each strLine As String In File.ReadAllLines(_lexiconFile)
                    Dim strWord As String = Normalise(strLine)
                    If strWord <> "" Then words.Add(strWord)
                Next
            End If
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                EnsureTable(cn)
                Using cmd As New SqlCommand("SELECT Word FROM " & LexiconTable, cn)
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            Dim strWord As String = Normalise(CStr(dr(0)))
                            If strWord <> "" Then words.Add(strWord)
                        End While
                    End Using
                End Using
            End Using

            Dim soundex As New Dictionary(Of String, List(Of String))(StringComparer.Ordinal)
            For Each strWord As String In words
                Dim strCode As String = getSoundexCode(strWord)
                Dim list As List(Of String) = Nothing
                If Not soundex.TryGetValue(strCode, list) Then
                    list = New List(Of String)
                    soundex(strCode) = list
                End If
                list.Add(strWord)
            Next
            SyncLock _lock
                _words = words
                _soundex = soundex
            End SyncLock
        End Sub

        ''' <summary>Adds a word (with its Soundex code) to the database lexicon; loadLexiconFromDatabase picks it up.</summary>
        Public Sub addWordToDatabase(ByVal connectionString As String, ByVal word As String)
            Dim strWord As String = Normalise(word)
            If strWord = "" Then Throw New ArgumentException("Not a word: '" & word & "'.")
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                EnsureTable(cn)
                Using cmd As New SqlCommand("INSERT INTO " & LexiconTable & " (Word, SoundexCode) SELECT @Word, @SoundexCode " &
                                            "WHERE NOT EXISTS (SELECT Word FROM " & LexiconTable & " WHERE Word = @Word)", cn)
                    cmd.Parameters.AddWithValue("@Word", strWord)
                    cmd.Parameters.AddWithValue("@SoundexCode", getSoundexCode(strWord))
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        ''' <summary>Number of words in the lexicon.</summary>
        Public Function getWordListWordCount() As Integer
            SyncLock _lock
                Return _words.Count
            End SyncLock
        End Function

        ''' <summary>Number of distinct Soundex codes in the lexicon.</summary>
        Public Function getSndXWordListCount() As Integer
            SyncLock _lock
                Return _soundex.Count
            End SyncLock
        End Function

        ''' <summary>American Soundex: the first letter and three digits (R163 for "Robert"); "" for no letters.</summary>
        Public Function getSoundexCode(ByVal word As String) As String
            Dim strLetters As String = New String(If(word, "").ToUpperInvariant().Where(Function(c) c >= "A"c AndAlso c <= "Z"c).ToArray())
            If strLetters = "" Then Return ""
            Dim sb As New StringBuilder(strLetters.Substring(0, 1))
            Dim chrLast As Char = SoundexDigit(strLetters(0))
            For i As Integer = 1 To strLetters.Length - 1
                Dim c As Char = strLetters(i)
                Dim d As Char = SoundexDigit(c)
                If d <> "0"c AndAlso d <> chrLast Then
                    sb.Append(d)
                    If sb.Length = 4 Then Exit For
                End If
                ' H and W do not part two letters of one code; vowels do.
                If c <> "H"c AndAlso c <> "W"c Then chrLast = d
            Next
            Return sb.ToString().PadRight(4, "0"c)
        End Function

        ''' <summary>The unknown words of a text, each once, as "word~offer1,offer2,...".</summary>
        Public Function doSpellChk(ByVal text As String) As ArrayList
            Dim result As New ArrayList()
            Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
            Dim words As HashSet(Of String)
            Dim soundex As Dictionary(Of String, List(Of String))
            SyncLock _lock
                words = _words
                soundex = _soundex
            End SyncLock
            For Each m As Match In Regex.Matches(If(text, ""), "[A-Za-z]+(?:'[A-Za-z]+)*")
                Dim strWord As String = m.Value
                Dim strLower As String = strWord.ToLowerInvariant()
                If words.Contains(strLower) OrElse Not seen.Add(strLower) Then Continue For
                result.Add(strWord & "~" & String.Join(",", Offers(strLower, words, soundex)))
            Next
            Return result
        End Function

        Private Function Offers(ByVal word As String, ByVal words As HashSet(Of String), ByVal soundex As Dictionary(Of String, List(Of String))) As List(Of String)
            Dim candidates As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
            Dim sameCode As List(Of String) = Nothing
            If soundex.TryGetValue(getSoundexCode(word), sameCode) Then
                For Each strWord As String In sameCode
                    candidates(strWord) = Distance(word, strWord)
                Next
            End If
            For Each strWord As String In words
                If Math.Abs(strWord.Length - word.Length) <= 2 AndAlso Not candidates.ContainsKey(strWord) Then
                    Dim intDistance As Integer = Distance(word, strWord)
                    If intDistance <= 2 Then candidates(strWord) = intDistance
                End If
            Next
            Return candidates.OrderBy(Function(kv) kv.Value).ThenBy(Function(kv) kv.Key, StringComparer.Ordinal) _
                             .Take(MaxOffers).Select(Function(kv) kv.Key).ToList()
        End Function

        ''' <summary>Edit distance (insertions, deletions, substitutions and swaps of neighbours).</summary>
        Private Shared Function Distance(ByVal a As String, ByVal b As String) As Integer
            Dim d(a.Length, b.Length) As Integer
            For i As Integer = 0 To a.Length
                d(i, 0) = i
            Next
            For j As Integer = 0 To b.Length
                d(0, j) = j
            Next
            For i As Integer = 1 To a.Length
                For j As Integer = 1 To b.Length
                    Dim intCost As Integer = If(a(i - 1) = b(j - 1), 0, 1)
                    d(i, j) = Math.Min(Math.Min(d(i - 1, j) + 1, d(i, j - 1) + 1), d(i - 1, j - 1) + intCost)
                    If i > 1 AndAlso j > 1 AndAlso a(i - 1) = b(j - 2) AndAlso a(i - 2) = b(j - 1) Then
                        d(i, j) = Math.Min(d(i, j), d(i - 2, j - 2) + 1)
                    End If
                Next
            Next
            Return d(a.Length, b.Length)
        End Function

        Private Shared Function SoundexDigit(ByVal c As Char) As Char
            Select Case c
                Case "B"c, "F"c, "P"c, "V"c : Return "1"c
                Case "C"c, "G"c, "J"c, "K"c, "Q"c, "S"c, "X"c, "Z"c : Return "2"c
                Case "D"c, "T"c : Return "3"c
                Case "L"c : Return "4"c
                Case "M"c, "N"c : Return "5"c
                Case "R"c : Return "6"c
                Case Else : Return "0"c
            End Select
        End Function

        ''' <summary>A lexicon word: trimmed, lower case, letters and inner apostrophes only; "" otherwise.</summary>
        Private Shared Function Normalise(ByVal word As String) As String
            Dim strWord As String = If(word, "").Trim().ToLowerInvariant()
            If Not Regex.IsMatch(strWord, "^[a-z]+(?:'[a-z]+)*$") Then Return ""
            Return strWord
        End Function

        ''' <summary>Creates the lexicon table when the database has none yet.</summary>
        Private Shared Sub EnsureTable(ByVal cn As SqlConnection)
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM sysobjects WHERE name = @Name AND type = 'U'", cn)
                cmd.Parameters.AddWithValue("@Name", LexiconTable)
                If CInt(cmd.ExecuteScalar()) > 0 Then Exit Sub
            End Using
            Using cmd As New SqlCommand("CREATE TABLE " & LexiconTable & " (Word nvarchar(100) NOT NULL PRIMARY KEY, SoundexCode nvarchar(4) NOT NULL)", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Namespace
