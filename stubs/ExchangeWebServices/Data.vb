' Stand-in for Microsoft.Exchange.WebServices.Data (EWS Managed API): ExchangeService, WebCredentials and an
' EmailMessage that can be sent. Not the original library. EmailMessage.Send posts a SOAP CreateItem request
' (SendOnly) to ExchangeService.Url with the credentials, as the real API does; an unreachable server or an HTTP
' error comes back as ServiceRequestException, an error answer from Exchange as ServiceResponseException.

Imports System.Net
Imports System.Security

Namespace Microsoft.Exchange.WebServices.Data

    Public Enum ExchangeVersion
        Exchange2007_SP1 = 0
        Exchange2010 = 1
        Exchange2010_SP1 = 2
        Exchange2010_SP2 = 3
        Exchange2013 = 4
        Exchange2013_SP1 = 5
    End Enum

    Public Enum BodyType
        HTML = 0
        Text = 1
    End Enum

    Public MustInherit Class ExchangeCredentials
        Friend MustOverride Function ToNetworkCredential() As ICredentials
    End Class

    Public Class WebCredentials
        Inherits ExchangeCredentials

        Private ReadOnly _credential As NetworkCredential

        Public Sub New(ByVal username As String, ByVal password As String, ByVal domain As String)
            _credential = New NetworkCredential(username, password, domain)
        End Sub

        Friend Overrides Function ToNetworkCredential() As ICredentials
            Return _credential
        End Function
    End Class

    Public Class ServiceRequestException
        Inherits Exception
        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class ServiceResponseException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ExchangeService

        Private ReadOnly _version As ExchangeVersion
        Private ReadOnly _timeZone As TimeZoneInfo

        ''' <summary>
        ''' The time zone is kept but never read in this stub, while the EWS Managed API uses it to
        ''' convert times to and from the server.
        ''' </summary>
        Public Sub New(ByVal requestedServerVersion As ExchangeVersion, ByVal timeZone As TimeZoneInfo)
            _version = requestedServerVersion
            _timeZone = timeZone
        End Sub

        Public Property Credentials As ExchangeCredentials
        Public Property Url As Uri
        ''' <summary>Milliseconds to wait for the server.</summary>
        Public Property Timeout As Integer = 100000

        Public ReadOnly Property RequestedServerVersion As ExchangeVersion
            Get
                Return _version
            End Get
        End Property

        ''' <summary>Posts a SOAP body to the service and returns the answer's XML.</summary>
        Friend Function Post(ByVal soapBody As String) As Xml.XmlDocument
            If Url Is Nothing Then Throw New ServiceLocalException("The Url property on the ExchangeService object must be set.")
            Dim strEnvelope As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
                "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:t=""http://schemas.microsoft.com/exchange/services/2006/types"" xmlns:m=""http://schemas.microsoft.com/exchange/services/2006/messages"">" &
                "<soap:Header><t:RequestServerVersion Version=""" & _version.ToString() & """ /></soap:Header>" &
                "<soap:Body>" & soapBody & "</soap:Body></soap:Envelope>"
            Dim request As HttpWebRequest = CType(WebRequest.Create(Url), HttpWebRequest)
            request.Method = "POST"
            request.ContentType = "text/xml; charset=utf-8"
            request.Timeout = Timeout
            If Credentials IsNot Nothing Then request.Credentials = Credentials.ToNetworkCredential()
            Try
                Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(strEnvelope)
                Using s As Stream = request.GetRequestStream()
                    s.Write(bytes, 0, bytes.Length)
                End Using
                Using response As WebResponse = request.GetResponse()
                    Dim doc As New Xml.XmlDocument()
                    doc.Load(response.GetResponseStream())
                    Return doc
                End Using
            Catch ex As WebException
                Throw New ServiceRequestException("The request failed. " & ex.Message, ex)
            Catch ex As Xml.XmlException
                Throw New ServiceRequestException("The request failed. The response is not a valid EWS answer: " & ex.Message, ex)
            End Try
        End Function

    End Class

    Public Class ServiceLocalException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class EmailAddress
        Public Sub New(ByVal smtpAddress As String)
            Address = smtpAddress
        End Sub

        Public Property Address As String
        Public Property Name As String = ""
    End Class

    Public Class EmailAddressCollection
        Inherits ObjectModel.Collection(Of EmailAddress)

        Public Overloads Function Add(ByVal smtpAddress As String) As EmailAddress
            Dim address As New EmailAddress(smtpAddress)
            MyBase.Add(address)
            Return address
        End Function
    End Class

    Public Class MessageBody
        Public Sub New(ByVal bodyType As BodyType, ByVal text As String)
            Me.BodyType = bodyType
            Me.Text = text
        End Sub

        Public Property BodyType As BodyType
        Public Property Text As String

        ''' <summary>A string is an HTML body, as in the EWS Managed API.</summary>
        Public Shared Widening Operator CType(ByVal text As String) As MessageBody
            Return New MessageBody(BodyType.HTML, text)
        End Operator
    End Class

    Public Class FileAttachment
        Friend Sub New(ByVal fileName As String)
            Me.FileName = fileName
            Name = Path.GetFileName(fileName)
        End Sub

        Public ReadOnly Property FileName As String
        Public ReadOnly Property Name As String
    End Class

    Public Class AttachmentCollection
        Inherits ObjectModel.Collection(Of FileAttachment)

        Public Function AddFileAttachment(ByVal fileName As String) As FileAttachment
            Dim attachment As New FileAttachment(fileName)
            Add(attachment)
            Return attachment
        End Function
    End Class

    Public Class EmailMessage

        Private ReadOnly _service As ExchangeService

        Public Sub New(ByVal service As ExchangeService)
            _service = service
        End Sub

        Public Property Subject As String = ""
        Public Property Body As MessageBody = New MessageBody(BodyType.HTML, "")
        Public Property From As EmailAddress
        Public ReadOnly Property ToRecipients As New EmailAddressCollection()
        Public ReadOnly Property Attachments As New AttachmentCollection()

        ''' <summary>Sends the message without keeping a copy (CreateItem, MessageDisposition SendOnly).</summary>
        Public Sub Send()
            ' With attachments, this stub sends everything in one CreateItem call. The EWS Managed
            ' API instead first saves such a message to Drafts, adds the attachments and then
            ' sends it with SendItem.
            Dim sb As New Text.StringBuilder()
            sb.Append("<m:CreateItem MessageDisposition=""SendOnly""><m:Items><t:Message>")
            sb.Append("<t:Subject>").Append(SecurityElement.Escape(Subject)).Append("</t:Subject>")
            sb.Append("<t:Body BodyType=""").Append(Body.BodyType.ToString()).Append(""">").Append(SecurityElement.Escape(Body.Text)).Append("</t:Body>")
            If Attachments.Count > 0 Then
                sb.Append("<t:Attachments>")
                For Each a As FileAttachment In Attachments
                    sb.Append("<t:FileAttachment><t:Name>").Append(SecurityElement.Escape(a.Name)).Append("</t:Name><t:Content>")
                    sb.Append(Convert.ToBase64String(File.ReadAllBytes(a.FileName))).Append("</t:Content></t:FileAttachment>")
                Next
                sb.Append("</t:Attachments>")
            End If
            sb.Append("<t:ToRecipients>")
            For Each r As EmailAddress In ToRecipients
                sb.Append("<t:Mailbox><t:EmailAddress>").Append(SecurityElement.Escape(r.Address)).Append("</t:EmailAddress></t:Mailbox>")
            Next
            sb.Append("</t:ToRecipients>")
            If From IsNot Nothing Then
                sb.Append("<t:From><t:Mailbox><t:EmailAddress>").Append(SecurityElement.Escape(From.Address)).Append("</t:EmailAddress></t:Mailbox></t:From>")
            End If
            sb.Append("</t:Message></m:Items></m:CreateItem>")

            Dim answer As Xml.XmlDocument = _service.Post(sb.ToString())
            Dim ns As New Xml.XmlNamespaceManager(answer.NameTable)
            ns.AddNamespace("m", "http://schemas.microsoft.com/exchange/services/2006/messages")
            Dim item As Xml.XmlElement = CType(answer.SelectSingleNode("//m:CreateItemResponseMessage", ns), Xml.XmlElement)
            If item Is Nothing Then Throw New ServiceResponseException("The server's answer holds no CreateItem response.")
            ' In this stub, any ResponseClass other than Success throws, Warning included, while
            ' the EWS Managed API throws only for Error.
            If item.GetAttribute("ResponseClass") <> "Success" Then
                Dim text As Xml.XmlNode = item.SelectSingleNode("m:MessageText", ns)
                Throw New ServiceResponseException(If(text IsNot Nothing, text.InnerText, "The server refused the message."))
            End If
        End Sub

    End Class

End Namespace
