' Client-side SOAP proxy for a service with three operations, each taking no arguments and
' returning an Integer. Each operation can be called in three ways: a blocking call, a Begin/End
' pair using IAsyncResult, or an event-based Async method that later raises a typed completed
' event. The constructor takes the endpoint from application settings. The shadowed Url and
' UseDefaultCredentials properties share a flag so that default credentials turned on
' automatically for a local endpoint are dropped when the URL moves elsewhere, unless the caller
' chose them. Each event argument class keeps the raw results array and unpacks the Integer only
' after checking for failure or cancellation.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SysService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SystemServiceSoap", [Namespace]:="http://alreren.com/webservices/")>  _
    Public Class SystemService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first Get_NewCallAsync call and reused by later ones, so every
        ''' asynchronous call of this operation shares one callback delegate.
        ''' </summary>
        Private Get_NewCallOperationCompleted As System.Threading.SendOrPostCallback
        
        Private Get_NewActionCountOperationCompleted As System.Threading.SendOrPostCallback
        
        Private Get_NewCallActionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only when the constructor turned on default credentials by itself for a local
        ''' endpoint. Any assignment through UseDefaultCredentials sets it to true, which stops the
        ''' Url setter from clearing credentials the caller chose.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.BelroLor_SysService_SystemService
            ' Example: a URL of localhost on port 8080 turns default credentials on and leaves the
            ' flag false, so they can later be dropped. Any non-local URL marks the flag true.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current URL is local, credentials were not
                ' set by the caller, and the new URL is not local. Example: moving from
                ' localhost:8080 to a remote host turns default credentials off. MyBase.Url is
                ' read before the assignment below, so these steps must stay in this order.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Recording the choice as explicit means a later Url change will no longer
                ' override it.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event Get_NewCallCompleted As Get_NewCallCompletedEventHandler
        
        Public Event Get_NewActionCountCompleted As Get_NewActionCountCompletedEventHandler
        
        Public Event Get_NewCallActionCompleted As Get_NewCallActionCompletedEventHandler
        
        ''' <summary>
        ''' The Wrapped document/literal binding sends an empty request element. Invoke returns the
        ''' response parts as an object array, and element 0 holds the Integer return value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://alreren.com/webservices/Get_NewCall", RequestNamespace:="http://alreren.com/webservices/", ResponseNamespace:="http://alreren.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Get_NewCall() As Integer
            ' A zero-length argument array, because the operation has no parameters.
            Dim results() As Object = Me.Invoke("Get_NewCall", New Object(-1) {})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGet_NewCall(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Get_NewCall", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The asyncResult must be the one returned by BeginGet_NewCall. EndInvoke surfaces any
        ''' failure of the call here, before the result is unpacked.
        ''' </summary>
        Public Function EndGet_NewCall(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub Get_NewCallAsync()
            Me.Get_NewCallAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' The userState is handed back in the completed event arguments and is the key CancelAsync
        ''' uses. Callers with several calls in flight should pass distinct values.
        ''' </summary>
        Public Overloads Sub Get_NewCallAsync(ByVal userState As Object)
            If (Me.Get_NewCallOperationCompleted Is Nothing) Then
                Me.Get_NewCallOperationCompleted = AddressOf Me.OnGet_NewCallOperationCompleted
            End If
            Me.InvokeAsync("Get_NewCall", New Object(-1) {}, Me.Get_NewCallOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when the asynchronous call finishes. If no handler is attached, the outcome,
        ''' including any error, is dropped without notice.
        ''' </summary>
        Private Sub OnGet_NewCallOperationCompleted(ByVal arg As Object)
            ' Get_NewCallCompletedEvent is the backing field Visual Basic creates for the event;
            ' it is Nothing while no handler is subscribed.
            If (Not (Me.Get_NewCallCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent Get_NewCallCompleted(Me, New Get_NewCallCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same three calling styles as Get_NewCall, sending the Get_NewActionCount action and
        ''' returning its Integer result.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://alreren.com/webservices/Get_NewActionCount", RequestNamespace:="http://alreren.com/webservices/", ResponseNamespace:="http://alreren.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Get_NewActionCount() As Integer
            Dim results() As Object = Me.Invoke("Get_NewActionCount", New Object(-1) {})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGet_NewActionCount(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Get_NewActionCount", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndGet_NewActionCount(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub Get_NewActionCountAsync()
            Me.Get_NewActionCountAsync(Nothing)
        End Sub
        
        Public Overloads Sub Get_NewActionCountAsync(ByVal userState As Object)
            If (Me.Get_NewActionCountOperationCompleted Is Nothing) Then
                Me.Get_NewActionCountOperationCompleted = AddressOf Me.OnGet_NewActionCountOperationCompleted
            End If
            Me.InvokeAsync("Get_NewActionCount", New Object(-1) {}, Me.Get_NewActionCountOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises Get_NewActionCountCompleted only when a handler is attached; otherwise the result
        ''' is discarded.
        ''' </summary>
        Private Sub OnGet_NewActionCountOperationCompleted(ByVal arg As Object)
            If (Not (Me.Get_NewActionCountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent Get_NewActionCountCompleted(Me, New Get_NewActionCountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same pattern again for the Get_NewCallAction action, with its own cached callback and
        ''' completed event.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://alreren.com/webservices/Get_NewCallAction", RequestNamespace:="http://alreren.com/webservices/", ResponseNamespace:="http://alreren.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Get_NewCallAction() As Integer
            Dim results() As Object = Me.Invoke("Get_NewCallAction", New Object(-1) {})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGet_NewCallAction(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Get_NewCallAction", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndGet_NewCallAction(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub Get_NewCallActionAsync()
            Me.Get_NewCallActionAsync(Nothing)
        End Sub
        
        Public Overloads Sub Get_NewCallActionAsync(ByVal userState As Object)
            If (Me.Get_NewCallActionOperationCompleted Is Nothing) Then
                Me.Get_NewCallActionOperationCompleted = AddressOf Me.OnGet_NewCallActionOperationCompleted
            End If
            Me.InvokeAsync("Get_NewCallAction", New Object(-1) {}, Me.Get_NewCallActionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises Get_NewCallActionCompleted only when a handler is attached; otherwise the result
        ''' is discarded.
        ''' </summary>
        Private Sub OnGet_NewCallActionOperationCompleted(ByVal arg As Object)
            If (Not (Me.Get_NewCallActionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent Get_NewCallActionCompleted(Me, New Get_NewCallActionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels a pending event-based call identified by the userState given to its Async
        ''' method.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' An endpoint counts as local only when its host is localhost (case ignored) and its port
        ''' is 1024 or higher. Example: localhost on port 80 gives False; localhost on port 1024
        ''' gives True.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing or empty URL is treated as not local instead of being parsed.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The System.Uri constructor throws UriFormatException for a string that is not an
            ' absolute URI, so a malformed URL fails here.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Completion arguments for Get_NewCall. The response array is stored as received and converted
    ''' only when Result is read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Get_NewCallCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' RaiseExceptionIfNecessary throws when the call failed or was cancelled. As a result,
        ''' results(0) is read only for a successful call, and reading Result on a failed call
        ''' throws instead of returning 0.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion arguments for Get_NewActionCount, with the same deferred unpacking and failure
    ''' check as the Get_NewCall class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Get_NewActionCountCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion arguments for Get_NewCallAction. Result throws on failure or cancellation before
    ''' casting element 0 to Integer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Get_NewCallActionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler shapes for the three completed events that the proxy class raises.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub Get_NewCallCompletedEventHandler(ByVal sender As Object, ByVal e As Get_NewCallCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub Get_NewActionCountCompletedEventHandler(ByVal sender As Object, ByVal e As Get_NewActionCountCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub Get_NewCallActionCompletedEventHandler(ByVal sender As Object, ByVal e As Get_NewCallActionCompletedEventArgs)
    
End Namespace
