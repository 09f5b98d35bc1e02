''' <summary>
''' The rest of utils1, whose body stands in 007_jalleVan/src/utils.vb (built here, once): the members
''' the suite calls that the 007 file does not hold.
''' </summary>
Partial Public Class utils1

    Private _strConnectionString As String = ""

    ''' <summary>Set by the callers before use, as on the other classes of the library.</summary>
    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(ByVal value As String)
            _strConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' EncryptString with a key: the user's UserCode for passwords, "" for the application's own key
    ''' (usernames, settings). Hands on to EncryptString above.
    ''' </summary>
    Public Function EncryptString(ByVal strSourceString As String, ByVal strUseKey As String) As String
        Dim strOwnKey As String = strKey
        Try
            If strUseKey <> "" Then strKey = strUseKey
            Return EncryptString(strSourceString)
        Finally
            strKey = strOwnKey
        End Try
    End Function

    ''' <summary>DecryptString with a key, as EncryptString(String, String). Hands on to DecryptString above.</summary>
    Public Function DecryptString(ByVal strSourceString As String, ByVal strUseKey As String) As String
        Dim strOwnKey As String = strKey
        Try
            If strUseKey <> "" Then strKey = strUseKey
            Return DecryptString(strSourceString)
        Finally
            strKey = strOwnKey
        End Try
    End Function

    ''' <summary>Drops the NUL characters that mail bodies and DB text can carry; Nothing gives "".</summary>
    Public Function RemoveNulls(ByVal strInString As String) As String
        If strInString Is Nothing Then Return ""
        Return Replace(strInString, Chr(0), "")
    End Function

End Class
