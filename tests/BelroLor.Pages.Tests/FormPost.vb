' Posts a page's form back as a browser would (the sign-in helper's PostBack sends the hidden fields only).
Imports System.Net
Imports System.Text.RegularExpressions

Public Module FormPost
    Private Function Attr(tag As String, name As String) As String
        Return Regex.Match(tag, "\b" & name & "=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>Every input, checked box, select (its selected or else first option) and text area with its value,
    ''' then the given fields (Nothing removes one, as an unchecked box).</summary>
    Public Function Submit(s As BelroLorSession, r As BelroLorSession.Reply, fields As Dictionary(Of String, String)) As BelroLorSession.Reply
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(r.Body, "<input[^>]*>")
            Dim strType = Attr(m.Value, "type").ToLower, strName = Attr(m.Value, "name")
            If strName = "" OrElse strType = "button" OrElse strType = "submit" OrElse strType = "file" OrElse strType = "image" Then Continue For
            If (strType = "checkbox" OrElse strType = "radio") AndAlso Not m.Value.Contains("checked") Then Continue For
            Dim strValue = WebUtility.HtmlDecode(Attr(m.Value, "value"))
            If (strType = "checkbox" OrElse strType = "radio") AndAlso strValue = "" Then strValue = "on"
            form(strName) = strValue
        Next
        For Each m As Match In Regex.Matches(r.Body, "(?s)<select([^>]*)>(.*?)</select>")
            Dim strName = Attr(m.Groups(1).Value, "name")
            Dim opts = Regex.Matches(m.Groups(2).Value, "<option[^>]*>")
            If strName = "" OrElse opts.Count = 0 Then Continue For
            Dim strValue = Attr(opts(0).Value, "value")
            For Each o As Match In opts
                If o.Value.Contains("selected") Then strValue = Attr(o.Value, "value") : Exit For
            Next
            form(strName) = WebUtility.HtmlDecode(strValue)
        Next
        For Each m As Match In Regex.Matches(r.Body, "(?s)<textarea([^>]*)>(.*?)</textarea>")
            Dim strName = Attr(m.Groups(1).Value, "name")
            If strName <> "" Then form(strName) = WebUtility.HtmlDecode(m.Groups(2).Value.TrimStart(ControlChars.Cr, ControlChars.Lf))
        Next
        For Each kv In fields
            If kv.Value Is Nothing Then form.Remove(kv.Key) Else form(kv.Key) = kv.Value
        Next
        Return s.Send(r.Page, form)
    End Function
End Module
