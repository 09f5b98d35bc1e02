' Stand-in for Microsoft.Owin.IOwinContext, Microsoft.Owin.Security.AuthenticationProperties and
' IAuthenticationManager, and System.Web's GetOwinContext extension (Katana; not the original library). Under Mono's
' System.Web no OWIN pipeline and no sign-in middleware (OpenID Connect for Azure AD) run. Challenge does what
' Katana's does by itself: the response becomes 401 and the challenge is kept for a middleware to turn into a
' redirect to the sign-in service; with none there, the request stays unauthenticated. Nothing here signs anyone in.

Imports System.Web

Namespace Microsoft.Owin.Security

    Public Class AuthenticationProperties
        Private ReadOnly _dictionary As New Dictionary(Of String, String)

        ''' <summary>Where the sign-in service sends the user back to.</summary>
        Public Property RedirectUri() As String
            Get
                Dim value As String = Nothing
                _dictionary.TryGetValue(".redirect", value)
                Return value
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then _dictionary.Remove(".redirect") Else _dictionary(".redirect") = value
            End Set
        End Property

        Public ReadOnly Property Dictionary() As IDictionary(Of String, String)
            Get
                Return _dictionary
            End Get
        End Property
    End Class

    ''' <summary>A challenge waiting for a sign-in middleware.</summary>
    Public Class AuthenticationResponseChallenge
        Public Sub New(ByVal authenticationTypes As String(), ByVal properties As AuthenticationProperties)
            Me.AuthenticationTypes = authenticationTypes
            Me.Properties = properties
        End Sub

        Public ReadOnly Property AuthenticationTypes() As String()
        Public ReadOnly Property Properties() As AuthenticationProperties
    End Class

    Public Interface IAuthenticationManager
        ''' <summary>Asks the given sign-in middleware(s) to challenge the request (401).</summary>
        Sub Challenge(ByVal properties As AuthenticationProperties, ParamArray authenticationTypes As String())
        ReadOnly Property AuthenticationResponseChallenge() As AuthenticationResponseChallenge
    End Interface

End Namespace

Namespace Microsoft.Owin

    Public Interface IOwinContext
        ReadOnly Property Authentication() As Microsoft.Owin.Security.IAuthenticationManager
    End Interface

    ''' <summary>The OWIN view of one System.Web request.</summary>
    Friend NotInheritable Class SystemWebOwinContext
        Implements IOwinContext, Microsoft.Owin.Security.IAuthenticationManager

        Friend Const ItemKey As String = "owin.Environment"
        Private ReadOnly _context As HttpContextBase
        Private _challenge As Microsoft.Owin.Security.AuthenticationResponseChallenge

        Friend Sub New(ByVal context As HttpContextBase)
            _context = context
        End Sub

        Public ReadOnly Property Authentication() As Microsoft.Owin.Security.IAuthenticationManager Implements IOwinContext.Authentication
            Get
                Return Me
            End Get
        End Property

        Public Sub Challenge(ByVal properties As Microsoft.Owin.Security.AuthenticationProperties, ParamArray authenticationTypes As String()) Implements Microsoft.Owin.Security.IAuthenticationManager.Challenge
            _context.Response.StatusCode = 401
            _challenge = New Microsoft.Owin.Security.AuthenticationResponseChallenge(authenticationTypes, properties)
        End Sub

        Public ReadOnly Property AuthenticationResponseChallenge() As Microsoft.Owin.Security.AuthenticationResponseChallenge Implements Microsoft.Owin.Security.IAuthenticationManager.AuthenticationResponseChallenge
            Get
                Return _challenge
            End Get
        End Property
    End Class

End Namespace

Namespace System.Web

    Public Module OwinHttpRequestExtensions

        ''' <summary>The OWIN context of the request (one per request, kept in HttpContext.Items).</summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function GetOwinContext(ByVal request As HttpRequest) As Microsoft.Owin.IOwinContext
            Dim context As HttpContext = HttpContext.Current
            If context Is Nothing OrElse context.Request IsNot request Then
                Throw New InvalidOperationException("No owin.Environment item was found in the context.")
            End If
            Dim owin As Microsoft.Owin.IOwinContext = TryCast(context.Items(Microsoft.Owin.SystemWebOwinContext.ItemKey), Microsoft.Owin.IOwinContext)
            If owin Is Nothing Then
                owin = New Microsoft.Owin.SystemWebOwinContext(New HttpContextWrapper(context))
                context.Items(Microsoft.Owin.SystemWebOwinContext.ItemKey) = owin
            End If
            Return owin
        End Function

    End Module

End Namespace
