' Stand-in host for PatchWebService without the suite's web host (nginx + fastcgi-mono-server4, which serves the
' .asmx: scripts/update-site.sh): this small HttpListener server answers the SOAP 1.1 call NextSRSVersion by itself.
' The tests run it in their own process; update-site.sh falls back to it when the web host cannot start.
'   mono PatchService.exe [--port 8711] [--folder <download folder>] [--application belroLor]
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Xml

''' <summary>
''' Serves the SOAP 1.1 NextSRSVersion call on a background thread: the constructor starts the
''' listener and its worker, Serve passes each request to Answer and always closes the response, and
''' Answer replies with FindNextVersion's result or with a soap:Fault and status 500. Unlike an
''' ASP.NET .asmx host, it answers every path and HTTP method under its prefix and serves no WSDL.
''' </summary>
Public Class PatchHost

    Private Const SoapNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const ServiceNamespace As String = "http://tempuri.org/"

    Private listener As HttpListener
    Private folder As String
    Private application As String

    Public Shared Sub Main(ByVal args As String())
        Dim port As String = "8711"
        Dim folder As String = PatchWebService.DownloadFolder
        Dim application As String = PatchWebService.ApplicationName
        For i As Integer = 0 To args.Length - 2
            Select Case args(i)
                Case "--port" : port = args(i + 1)
                Case "--folder" : folder = args(i + 1)
                Case "--application" : application = args(i + 1)
            End Select
        Next
        Dim host As New PatchHost("http://127.0.0.1:" & port & "/", folder, application)
        Console.WriteLine("PatchWebService on http://127.0.0.1:" & port & "/ixvadorPatchWebService/PatchWebService.asmx, patches from " & folder)
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub New(ByVal prefix As String, ByVal folder As String, ByVal application As String)
        Me.folder = folder
        Me.application = application
        listener = New HttpListener
        listener.Prefixes.Add(prefix)
        listener.Start()
        Dim worker As New Thread(AddressOf Serve)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Public Sub [Stop]()
        listener.Close()
    End Sub

    Private Sub Serve()
        While listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Try
                Answer(context)
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            Finally
                context.Response.Close()
            End Try
        End While
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim body As String
        Dim status As Integer = 200
        Dim request As New XmlDocument
        Try
            request.Load(context.Request.InputStream)
            Dim names As New XmlNamespaceManager(request.NameTable)
            names.AddNamespace("soap", SoapNamespace)
            names.AddNamespace("svc", ServiceNamespace)
            Dim method As XmlNode = request.SelectSingleNode("/soap:Envelope/soap:Body/svc:NextSRSVersion", names)
            If method Is Nothing Then Throw New InvalidOperationException("Only NextSRSVersion is served.")
            Dim current As XmlNode = method.SelectSingleNode("svc:currentVersion", names)
            Dim result As String = PatchWebService.FindNextVersion(folder, application, If(current Is Nothing, "", current.InnerText))
            body = "<NextSRSVersionResponse xmlns=""" & ServiceNamespace & """><NextSRSVersionResult>" & System.Security.SecurityElement.Escape(result) & "</NextSRSVersionResult></NextSRSVersionResponse>"
        Catch ex As Exception
            status = 500
            body = "<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" & System.Security.SecurityElement.Escape(ex.Message) & "</faultstring></soap:Fault>"
        End Try
        Dim reply As Byte() = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & SoapNamespace & """><soap:Body>" & body & "</soap:Body></soap:Envelope>")
        context.Response.StatusCode = status
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.ContentLength64 = reply.Length
        context.Response.OutputStream.Write(reply, 0, reply.Length)
    End Sub

End Class
