' SOAP client for a patch web service with two operations. LatestVersion sends five strings, and
' NextSRSVersion sends a current version. Each has a blocking form and an event-based async form.
' Blocking calls go through Invoke and return the first response element as a String. Async calls
' go through InvokeAsync with a cached callback, which raises the matching Completed event
' carrying results, error, cancellation flag and user state. The shadowed Url and
' UseDefaultCredentials properties share a flag, so default credentials the constructor switched
' on for a local-host endpoint are switched off again when the URL moves to a non-local address.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ixvadorPatchWebService
    
    ''' <summary>
    ''' The binding attribute ties the SOAP methods below to the binding named PatchWebServiceSoap.
    ''' DebuggerStepThrough makes the debugger step over these members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PatchWebServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class PatchWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks are created on the first async call of each operation and then
        ''' reused for later calls.
        ''' </summary>
        Private LatestVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private NextSRSVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This flag is False only when the constructor enabled default credentials itself for a
        ''' local endpoint. Any assignment through UseDefaultCredentials sets it to True.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The endpoint comes from application settings. A localhost address on port 1024 or higher
        ''' gets default credentials and a False flag. Any other address leaves credentials at the
        ''' base default and sets the flag to True.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.ixvadorPatchInstaller_ixvadorPatchWebService_PatchWebService
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' The setter checks MyBase.Url before replacing it, so it compares the old address with
        ''' the new one. Example: moving from localhost:8080 to a remote host while the flag is
        ''' False turns default credentials off. The same move after an explicit credentials
        ''' assignment leaves them unchanged.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Setting this through the property marks the choice as explicit, so later Url changes no
        ''' longer reset it.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised from the completion callbacks below, on the context captured by InvokeAsync.
        ''' </summary>
        Public Event LatestVersionCompleted As LatestVersionCompletedEventHandler
        
        Public Event NextSRSVersionCompleted As NextSRSVersionCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/LatestVersion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LatestVersion(ByVal ClientApplication As String, ByVal ClientVersion As String, ByVal ClientBrowser As String, ByVal LicenseKey As String, ByVal IpAddress As String) As String
            ' Arguments are packed in declared order to match the request message. results(0) is
            ' the response string, and Option Strict requires the explicit CType.
            Dim results() As Object = Me.Invoke("LatestVersion", New Object() {ClientApplication, ClientVersion, ClientBrowser, LicenseKey, IpAddress})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub LatestVersionAsync(ByVal ClientApplication As String, ByVal ClientVersion As String, ByVal ClientBrowser As String, ByVal LicenseKey As String, ByVal IpAddress As String)
            Me.LatestVersionAsync(ClientApplication, ClientVersion, ClientBrowser, LicenseKey, IpAddress, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState is handed back in the event args, so a caller can match concurrent calls and
        ''' pass it to CancelAsync.
        ''' </summary>
        Public Overloads Sub LatestVersionAsync(ByVal ClientApplication As String, ByVal ClientVersion As String, ByVal ClientBrowser As String, ByVal LicenseKey As String, ByVal IpAddress As String, ByVal userState As Object)
            If (Me.LatestVersionOperationCompleted Is Nothing) Then
                Me.LatestVersionOperationCompleted = AddressOf Me.OnLatestVersionOperationCompleted
            End If
            Me.InvokeAsync("LatestVersion", New Object() {ClientApplication, ClientVersion, ClientBrowser, LicenseKey, IpAddress}, Me.LatestVersionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' LatestVersionCompletedEvent is the implicit backing field of the event. When no handler
        ''' is attached, the args are never built. arg is the InvokeCompletedEventArgs that
        ''' InvokeAsync supplies.
        ''' </summary>
        Private Sub OnLatestVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.LatestVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LatestVersionCompleted(Me, New LatestVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/NextSRSVersion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function NextSRSVersion(ByVal currentVersion As String) As String
            ' Sends the single version string and returns the first response element as a String.
            Dim results() As Object = Me.Invoke("NextSRSVersion", New Object() {currentVersion})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub NextSRSVersionAsync(ByVal currentVersion As String)
            Me.NextSRSVersionAsync(currentVersion, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy-callback pattern as LatestVersionAsync, but for the one-argument operation.
        ''' </summary>
        Public Overloads Sub NextSRSVersionAsync(ByVal currentVersion As String, ByVal userState As Object)
            If (Me.NextSRSVersionOperationCompleted Is Nothing) Then
                Me.NextSRSVersionOperationCompleted = AddressOf Me.OnNextSRSVersionOperationCompleted
            End If
            Me.InvokeAsync("NextSRSVersion", New Object() {currentVersion}, Me.NextSRSVersionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Skips raising the event when no handler is attached. Otherwise it wraps the invoke
        ''' results for NextSRSVersionCompleted.
        ''' </summary>
        Private Sub OnNextSRSVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.NextSRSVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent NextSRSVersionCompleted(Me, New NextSRSVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class. userState must be the same object that was passed to the
        ''' async call being cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' A missing URL returns False before any parsing. Otherwise the text is parsed as a Uri,
        ''' and the result is True only for host "localhost" (case-insensitive) on port 1024 or
        ''' above. Example: localhost on port 8080 gives True, and localhost on the default HTTP
        ''' port 80 gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LatestVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw response array from the invoke call. Element 0 holds the operation's string result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' RaiseExceptionIfNecessary throws if the call failed or was cancelled, so results is only
        ''' read after a successful completion.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class NextSRSVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw response array for NextSRSVersion. Element 0 holds the string result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Throws for a failed or cancelled call before reading element 0.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for LatestVersionCompleted. The sender is the PatchWebService instance.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub LatestVersionCompletedEventHandler(ByVal sender As Object, ByVal e As LatestVersionCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for NextSRSVersionCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub NextSRSVersionCompletedEventHandler(ByVal sender As Object, ByVal e As NextSRSVersionCompletedEventArgs)
    
End Namespace
