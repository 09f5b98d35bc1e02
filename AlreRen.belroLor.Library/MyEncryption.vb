''' <summary>
''' Keeps a value (the console's saved password) out of plain sight in a config file: ExtendedSimpleEncryptDecrypt
''' with Mode 1 turns the text into hex digits, each character mixed with the key; Mode 2 turns them back.
''' </summary>
Public Class MyEncryption

    Public Function ExtendedSimpleEncryptDecrypt(ByVal Text As String, ByVal Key As Integer, ByVal Mode As Integer) As String
        Dim objResult As New System.Text.StringBuilder
        If Text Is Nothing Then Return ""
        If Mode = 1 Then
            For i As Integer = 0 To Text.Length - 1
                objResult.Append((AscW(Text(i)) Xor Mask(Key, i)).ToString("X4"))
            Next
        Else
            'text that is not what Mode 1 writes is taken as it stands
            If Text.Length Mod 4 <> 0 Then Return Text
            For i As Integer = 0 To Text.Length \ 4 - 1
                Dim intCode As Integer
                If Not Integer.TryParse(Text.Substring(i * 4, 4), Globalization.NumberStyles.HexNumber, Nothing, intCode) Then Return Text
                objResult.Append(ChrW(intCode Xor Mask(Key, i)))
            Next
        End If
        Return objResult.ToString
    End Function

    Private Shared Function Mask(ByVal Key As Integer, ByVal Position As Integer) As Integer
        Return (Key * 31 + Position * 17) And &HFF
    End Function

End Class
