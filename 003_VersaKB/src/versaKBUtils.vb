' Text helpers for knowledge-base content: turn HTML into plain text, escape text for HTML, and
' replace apostrophes with double quotes. Each function works only on its argument and keeps no
' state between calls.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class versaKBUtils

    Function HTMLToPlainText(ByVal _strInString As String) As String
        Dim RetValue As String

        ' Mark single breaks as a single new line
        RetValue = _strInString
        ' Break tags are replaced before the generic tag removal below, which would otherwise drop
        ' them. "<br/>" with no space matches neither pattern and is removed without a new line.
        RetValue = System.Text.RegularExpressions.Regex.Replace(RetValue, "<br>", vbNewLine, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        RetValue = System.Text.RegularExpressions.Regex.Replace(RetValue, "<br />", vbNewLine, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        RetValue = System.Text.RegularExpressions.Regex.Replace(RetValue, "<[^>]+>", "")
        ' Entities are decoded only after tags are removed, so "&lt;b&gt;" ends up as the literal
        ' text "<b>". "&amp;" is left unchanged.
        RetValue = System.Text.RegularExpressions.Regex.Replace(RetValue, "&nbsp;", " ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        RetValue = System.Text.RegularExpressions.Regex.Replace(RetValue, "&quot;", """", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        RetValue = System.Text.RegularExpressions.Regex.Replace(RetValue, "&gt;", ">", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        RetValue = System.Text.RegularExpressions.Regex.Replace(RetValue, "&lt;", "<", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        'Return the value of RetValue
        Return RetValue
    End Function

    Function HTMLToPlainText_Old(ByVal _strInString As String) As String
        Dim blnTagOpen As Boolean
        Dim blnTagClose As Boolean
        Dim iCtr As Integer
        Dim strTemp As String
        Dim strOut As String = ""
        Dim strChar As String = ""

        strTemp = ""
        blnTagOpen = False
        blnTagClose = False

        ' Text outside tags is copied, and characters from "<" through the next ">" are skipped:
        ' "a<b>c" gives "ac".
        For iCtr = 1 To Len(_strInString)
            strChar = Mid(_strInString, iCtr, 1)
            If strChar = "<" Then
                ' A second "<" before any ">" copies the pending "<" to the output, so "a<<b>c"
                ' gives "a<c".
                If blnTagOpen = True Then
                    strOut += strTemp
                    strTemp = ""
                Else
                    blnTagOpen = True
                    If blnTagClose = False Then
                        strTemp += strChar
                    End If
                End If
            End If
            If strChar = ">" Then
                blnTagClose = True
                ' A ">" outside a tag clears both flags and is then kept as ordinary text.
                If blnTagOpen = False Then
                    blnTagOpen = False
                    blnTagClose = False
                End If
            End If
            If blnTagOpen = False And blnTagClose = False Then
                strOut += strChar
            End If
            If blnTagOpen = True And blnTagClose = True Then
                blnTagOpen = False
                blnTagClose = False
            End If
        Next iCtr

        Return strOut
    End Function

    Function ConvertToSpecialChars(ByVal _strInString As String) As String
        ' The ampersand goes first so the entities added below are not escaped again: a<"b"
        ' becomes a&lt;&quot;b&quot;.
        _strInString = Replace(_strInString, "&", "&amp;", 1)
        _strInString = Replace(_strInString, """", "&quot;", 1)
        _strInString = Replace(_strInString, ">", "&gt;", 1)
        _strInString = Replace(_strInString, "<", "&lt;", 1)

        Return _strInString
    End Function

    Function ConvertQuotes(ByVal strIn As String) As String
        ' Each apostrophe becomes a double quote, so it's becomes it"s.
        strIn = Replace(strIn, "'", """")
        Return strIn
    End Function

End Class
