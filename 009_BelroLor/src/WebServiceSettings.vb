''' <summary>
''' Holds the connection settings for a web service call: target URL, credentials, optional proxy
''' address, port and credentials, and a timeout. Each property reads and writes one public field
''' with no checks or conversion. Setting the field directly has the same effect as setting the
''' property. The port is kept as text rather than a number. Until assigned, the strings stay
''' Nothing and the timeout stays 0, so a caller must fill in every value it relies on before
''' passing the object on.
''' </summary>
Public Class WebServiceSettings

    Public strUsername As String
    Public strPassword As String
    Public strDomain As String
    Public strURL As String
    Public strProxyURL As String
    Public strProxyPort As String
    Public strProxyUsername As String
    Public strProxyPassword As String
    Public strProxyDomain As String
    Public intTimeout As Integer

    Public Property Username() As String
        Get
            Return strUsername
        End Get
        Set(ByVal Value As String)
            strUsername = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return strPassword
        End Get
        Set(ByVal Value As String)
            strPassword = Value
        End Set
    End Property

    Public Property Domain() As String
        Get
            Return strDomain
        End Get
        Set(ByVal Value As String)
            strDomain = Value
        End Set
    End Property

    Public Property URL() As String
        Get
            Return strURL
        End Get
        Set(ByVal Value As String)
            strURL = Value
        End Set
    End Property

    Public Property ProxyURL() As String
        Get
            Return strProxyURL
        End Get
        Set(ByVal Value As String)
            strProxyURL = Value
        End Set
    End Property

    Public Property ProxyPort() As String
        Get
            Return strProxyPort
        End Get
        Set(ByVal Value As String)
            strProxyPort = Value
        End Set
    End Property

    Public Property ProxyUsername() As String
        Get
            Return strProxyUsername
        End Get
        Set(ByVal Value As String)
            strProxyUsername = Value
        End Set
    End Property

    Public Property ProxyPassword() As String
        Get
            Return strProxyPassword
        End Get
        Set(ByVal Value As String)
            strProxyPassword = Value
        End Set
    End Property

    Public Property ProxyDomain() As String
        Get
            Return strProxyDomain
        End Get
        Set(ByVal Value As String)
            strProxyDomain = Value
        End Set
    End Property

    Public Property Timeout() As Integer
        Get
            Return intTimeout
        End Get
        Set(ByVal Value As Integer)
            intTimeout = Value
        End Set
    End Property

End Class
