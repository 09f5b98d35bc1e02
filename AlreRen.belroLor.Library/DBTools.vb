''' <summary>
''' How dates are written into SQL text. The services set DBDateFormat from their DBDateFormat appSetting
''' ("yyyy/MM/dd HH:mm:ss" when it is not given, the format the rest of the suite writes dates in).
''' </summary>
Public Class DBTools

    Private Shared _strDBDateFormat As String = "yyyy/MM/dd HH:mm:ss"

    Public Shared Property DBDateFormat() As String
        Get
            Return _strDBDateFormat
        End Get
        Set(ByVal value As String)
            If value Is Nothing OrElse value.Trim = "" Then
                _strDBDateFormat = "yyyy/MM/dd HH:mm:ss"
            Else
                _strDBDateFormat = value
            End If
        End Set
    End Property

    ''' <summary>The date as text in DBDateFormat, culture-independent, for SQL.</summary>
    Public Shared Function DBDateWriteFormat(ByVal datDate As Date) As String
        Return datDate.ToString(_strDBDateFormat, Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
