' EWS and OWIN stand-ins (stubs/ExchangeWebServices, stubs/Owin) in the call shapes of 009's SystemController
' (TestOutgoingMailAccount over EWS) and ntautologon.aspx.vb (Azure AD challenge): with no Exchange server the send
' fails as the real API's does, and a challenge answers 401 without signing anyone in.
Imports System.Web
Imports Microsoft.Exchange.WebServices.Data

Public Class ServiceTests

    <Fact>
    Public Sub Ews_send_without_a_reachable_server_fails_with_a_request_error()
        Dim service As New ExchangeService(ExchangeVersion.Exchange2013, TimeZoneInfo.Utc)
        service.Credentials = New WebCredentials("user", "pw", "DOMAIN")
        service.Url = New Uri("http://127.0.0.1:1/EWS/Exchange.asmx")
        Dim msg As New EmailMessage(service)
        msg.Subject = "obnoTia Email Test"
        msg.Body = "<p><font size=2 face=Arial>This is only a test email to verify obnoTia is working...</font></p>"
        msg.Body.BodyType = BodyType.HTML
        msg.From = New EmailAddress("queue@localhost")
        msg.ToRecipients.Add("someone@localhost")

        Dim ex = Assert.Throws(Of ServiceRequestException)(Sub() msg.Send())
        Assert.StartsWith("The request failed.", ex.Message)
    End Sub

    <Fact>
    Public Sub Owin_challenge_answers_401_and_signs_nobody_in()
        Dim context As New HttpContext(New HttpRequest("ntautologon.aspx", "http://127.0.0.1/ntautologon.aspx", ""), New HttpResponse(New StringWriter()))
        HttpContext.Current = context
        Try
            Dim prop As Microsoft.Owin.Security.AuthenticationProperties = New Microsoft.Owin.Security.AuthenticationProperties()
            prop.RedirectUri = "http://127.0.0.1/belrolor" & "/default.aspx"
            context.Request.GetOwinContext().Authentication.Challenge(prop, "OpenIdConnect")

            Assert.Equal(401, context.Response.StatusCode)
            Assert.False(context.Request.IsAuthenticated)
            Dim challenge = context.Request.GetOwinContext().Authentication.AuthenticationResponseChallenge
            Assert.Equal({"OpenIdConnect"}, challenge.AuthenticationTypes)
            Assert.Equal("http://127.0.0.1/belrolor/default.aspx", challenge.Properties.RedirectUri)
        Finally
            HttpContext.Current = Nothing
        End Try
    End Sub

End Class
