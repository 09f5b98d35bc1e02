' Stand-in: Mono's System.Web has no HtmlIframe (the <iframe runat="server"> control of .NET 4.5), so every
' page class with an HtmlIframe field (and AreaRegistration's scan of this assembly at start) fails to load
' on Mono. Declared here, in the framework's namespace, it wins over the reference assembly's type; the
' markup registers it from this assembly (<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls"
' Assembly="BelroLor" %>).
Namespace Global.System.Web.UI.HtmlControls
    Public Class HtmlIframe
        Inherits HtmlContainerControl

        Public Sub New()
            MyBase.New("iframe")
        End Sub

        Public Property Src As String
            Get
                Return Attributes("src")
            End Get
            Set(value As String)
                Attributes("src") = value
            End Set
        End Property
    End Class
End Namespace
