''' <summary>
''' DateFormatTools for the CRM pages, which also hand over values straight from a data row: a NULL date
''' shows as "".
''' </summary>
Public Class CRMDateFormatTools
    Inherits DateFormatTools

    Public Overloads Function DisplayFormat(ByVal objFormDate As Object, Optional ByVal TimezoneConvert As Boolean = True) As String
        If objFormDate Is Nothing OrElse IsDBNull(objFormDate) Then Return ""
        Return MyBase.DisplayFormat(CDate(objFormDate), TimezoneConvert)
    End Function

End Class
