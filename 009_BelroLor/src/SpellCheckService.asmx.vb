' Exposes a spell checker shared through application state as SOAP web methods: adding a word to
' the database-backed lexicon, reporting word-list counts and Soundex codes, and returning
' misspelled words with their suggestions as XML. The constructor fetches the shared checker, and
' every web method depends on it. Adding a word reloads the whole lexicon from the database, so
' later checks in any request see the word.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel


<System.Web.Services.WebService(Namespace:="http://alreren.com/webservices/SpellCheckService")> _
Public Class SpellCheckService
    Inherits System.Web.Services.WebService

    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim filePath As String
    Protected sp As Sid.SpellChecker.SpellChk

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Public Sub New()
        InitializeComponent()
        ' The checker instance is read from application state under "sc", so every request works
        ' on one shared object; if nothing is stored there, sp is Nothing and each web method
        ' fails.
        sp = CType(Me.Application.Get("sc"), Sid.SpellChecker.SpellChk)
    End Sub
    <WebMethod()> Public Function addWord(ByVal word As String) As String
        Dim result As String = "1"
        ' Words are stored lowercased, so "Teh" and "teh" become the same entry.
        word = word.ToLower
        sp.addWordToDatabase(strConnect, word)
        ' The reload follows the insert so the shared in-memory lexicon includes the new word;
        ' result is "1" whenever both calls return without throwing.
        sp.loadLexiconFromDatabase(strConnect)
        Return result
    End Function
    <WebMethod()> Public Function getWordListCount() As String
        Return sp.getWordListWordCount
    End Function
    <WebMethod()> Public Function getSndXWordCount() As String
        Return sp.getSndXWordListCount
    End Function
    <WebMethod()> Public Function getSoundExCode(ByVal word As String) As String
        Return sp.getSoundexCode(word)
    End Function

    <WebMethod()> Public Function getSpellingSuggestions(ByVal s As String) As Xml.XmlDocument
        Dim xml As New Xml.XmlDocument
        Dim delim As Char = "~"c
        Dim offerDelim As Char = ","c
        Dim strXml As String = String.Empty
        Dim i As Integer = 0
        Dim j As Integer = 0

        Try

            strXml = "<err_words>"
            ' Input containing any digit skips checking entirely and yields an empty err_words
            ' element.
            If Text.RegularExpressions.Regex.IsMatch(s, "[0-9]") Then
            Else
                Dim errs As ArrayList = sp.doSpellChk(s)

                For i = 0 To errs.Count - 1
                    ' Each error entry is split as "word~offer1,offer2"; for example "teh~the,ten"
                    ' becomes one word element with id "teh" holding offers "the" and "ten". An
                    ' entry without "~" throws at offers(1) and ends in the Catch.
                    Dim offers As String() = errs.Item(i).ToString.Split(delim)

                    Dim sOffers As String() = offers(1).Split(offerDelim)

                    strXml = strXml & "<word id=" & Chr(34) & offers(0) & Chr(34) & ">"
                    For j = 0 To sOffers.Length - 1
                        strXml = strXml & "<offer id=" & Chr(34) & sOffers(j) & Chr(34) & ">" & sOffers(j) & "</offer>"
                    Next
                    strXml = strXml & "</word>"
                Next
            End If
            strXml = strXml & "</err_words>"

        Catch ex As Exception
            ' Any exception replaces the partial markup with a single error element whose text is
            ' escaped so LoadXml can still parse it.
            strXml = "<err_words><error>" & System.Security.SecurityElement.Escape(ex.Source & " - " & ex.Message) & "</error></err_words>"
        End Try
        xml.LoadXml(strXml)

        Return xml
    End Function

End Class
