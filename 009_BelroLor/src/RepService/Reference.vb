' A SOAP client proxy, built on SoapHttpClientProtocol, for a replication web service with four
' operations: writing an audit-log entry, writing a call record, sending one table's rows as a
' DataSet, and fetching an attachment as a DataSet. Each operation comes in three calling styles.
' There is a blocking call through Invoke, a Begin/End pair that must be used together, and
' event-based Async overloads. The Async overloads reach the service through InvokeAsync, then a
' private completion handler raises a public event carrying a typed CompletedEventArgs. The
' instance holds shared state that every call uses: the endpoint Url, the credentials setting, and
' four lazily created completion delegates.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RepService
    
    ''' <summary>
    ''' Proxy class whose binding attribute ties every SOAP method below to one named service
    ''' binding. DebuggerStepThrough makes the debugger step over these members rather than into
    ''' them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ReplicationServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class ReplicationService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion delegate for Set_AuditLogAsync. It stays Nothing until the first asynchronous
        ''' call, is then created once and reused for every later call on this instance.
        ''' </summary>
        Private Set_AuditLogOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Same lazily created completion delegate, used by Set_CallAsync.
        ''' </summary>
        Private Set_CallOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Same lazily created completion delegate, used by Manage_DBRecordsAsync.
        ''' </summary>
        Private Manage_DBRecordsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Same lazily created completion delegate, used by Get_AttachmentAsync.
        ''' </summary>
        Private Get_AttachmentOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the credentials choice counts as deliberate: either a caller assigned
        ''' UseDefaultCredentials, or the constructor found a non-local Url. While it is false, the
        ''' Url setter may clear default credentials when the address moves off the local host.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Sets the default endpoint, then decides whether default credentials were chosen
        ''' automatically or are fixed.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Assigns through the shadowed Url property of this class, so the setter's credentials
            ' check runs before the base value changes.
            Me.Url = "http://localhost/BelroLor/services/replication_service/replication.asmx"
            ' The default address names no port, so Uri.Port reports the http default of 80, which
            ' is below 1024. The check therefore returns false and the Else branch runs for this
            ' address.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' A local development address gets default credentials automatically. The flag
                ' stays false so that a later move to a remote Url can switch them off again.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local address, the current credentials setting is treated as
                ' deliberate, so later Url changes never touch it.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that changing the endpoint can also drop automatically enabled
        ''' default credentials.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are cleared only when all three conditions hold: the old
                ' address is local, nobody set the credentials explicitly, and the new address is
                ' not local. AndAlso short-circuits, so the new value is parsed as a Uri only when
                ' the first two conditions pass. Example: the old Url is on localhost at port 8080
                ' and the flag is false; setting a remote host turns UseDefaultCredentials off.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, so the explicit-set flag stays false.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new value is stored only after the check, because the check has to read the
                ' old address from MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any assignment, True or False, marks the choice as
        ''' explicit.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' From here on, the Url setter no longer changes the credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised when Set_AuditLogAsync completes, but only if a handler is attached at that
        ''' moment.
        ''' </summary>
        Public Event Set_AuditLogCompleted As Set_AuditLogCompletedEventHandler
        
        ''' <summary>
        ''' Raised when Set_CallAsync completes, under the same condition.
        ''' </summary>
        Public Event Set_CallCompleted As Set_CallCompletedEventHandler
        
        ''' <summary>
        ''' Raised when Manage_DBRecordsAsync completes.
        ''' </summary>
        Public Event Manage_DBRecordsCompleted As Manage_DBRecordsCompletedEventHandler
        
        ''' <summary>
        ''' Raised when Get_AttachmentAsync completes.
        ''' </summary>
        Public Event Get_AttachmentCompleted As Get_AttachmentCompletedEventHandler
        
        ''' <summary>
        ''' Blocking call to the Set_AuditLog operation. The request is document/literal and
        ''' wrapped: one element holds all sixteen parameters in declaration order. The reply is a
        ''' Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Set_AuditLog", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Set_AuditLog( _
                    ByVal intActionCount As Integer,  _
                    ByVal intCallID As Integer,  _
                    ByVal intSiteID As Integer,  _
                    ByVal intActionID As Integer,  _
                    ByVal strActionDate As String,  _
                    ByVal strPerformedOn As String,  _
                    ByVal intTimeWorked As Integer,  _
                    ByVal intUserID As Integer,  _
                    ByVal strDescription As String,  _
                    ByVal strNotes As String,  _
                    ByVal strHeaders As String,  _
                    ByVal strMailTo As String,  _
                    ByVal strMailCc As String,  _
                    ByVal strMailBcc As String,  _
                    ByVal strSubject As String,  _
                    ByVal intResUserID As Integer) As Boolean
            ' Invoke uses the method-name string to find this method's attributes and parameter
            ' list for serialization. The string must match the method name, and the object array
            ' must keep the same order as the signature. A service fault comes back as an
            ' exception from Invoke, so the next line runs only on success.
            Dim results() As Object = Me.Invoke("Set_AuditLog", New Object() {intActionCount, intCallID, intSiteID, intActionID, strActionDate, strPerformedOn, intTimeWorked, intUserID, strDescription, strNotes, strHeaders, strMailTo, strMailCc, strMailBcc, strSubject, intResUserID})
            ' Element 0 of the result array is the return value. If it were Nothing, VB's CType
            ' would turn it into False rather than throwing.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Starts Set_AuditLog without blocking. The returned IAsyncResult must later be passed to
        ''' EndSet_AuditLog to get the result or the error.
        ''' </summary>
        Public Function BeginSet_AuditLog( _
                    ByVal intActionCount As Integer,  _
                    ByVal intCallID As Integer,  _
                    ByVal intSiteID As Integer,  _
                    ByVal intActionID As Integer,  _
                    ByVal strActionDate As String,  _
                    ByVal strPerformedOn As String,  _
                    ByVal intTimeWorked As Integer,  _
                    ByVal intUserID As Integer,  _
                    ByVal strDescription As String,  _
                    ByVal strNotes As String,  _
                    ByVal strHeaders As String,  _
                    ByVal strMailTo As String,  _
                    ByVal strMailCc As String,  _
                    ByVal strMailBcc As String,  _
                    ByVal strSubject As String,  _
                    ByVal intResUserID As Integer,  _
                    ByVal callback As System.AsyncCallback,  _
                    ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Set_AuditLog", New Object() {intActionCount, intCallID, intSiteID, intActionID, strActionDate, strPerformedOn, intTimeWorked, intUserID, strDescription, strNotes, strHeaders, strMailTo, strMailCc, strMailBcc, strSubject, intResUserID}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Waits for the call started by BeginSet_AuditLog if it has not finished yet. Any error
        ''' from the call is rethrown here.
        ''' </summary>
        Public Function EndSet_AuditLog(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Convenience overload that passes Nothing as userState. A call made this way cannot be
        ''' picked out later with CancelAsync.
        ''' </summary>
        Public Overloads Sub Set_AuditLogAsync( _
                    ByVal intActionCount As Integer,  _
                    ByVal intCallID As Integer,  _
                    ByVal intSiteID As Integer,  _
                    ByVal intActionID As Integer,  _
                    ByVal strActionDate As String,  _
                    ByVal strPerformedOn As String,  _
                    ByVal intTimeWorked As Integer,  _
                    ByVal intUserID As Integer,  _
                    ByVal strDescription As String,  _
                    ByVal strNotes As String,  _
                    ByVal strHeaders As String,  _
                    ByVal strMailTo As String,  _
                    ByVal strMailCc As String,  _
                    ByVal strMailBcc As String,  _
                    ByVal strSubject As String,  _
                    ByVal intResUserID As Integer)
            Me.Set_AuditLogAsync(intActionCount, intCallID, intSiteID, intActionID, strActionDate, strPerformedOn, intTimeWorked, intUserID, strDescription, strNotes, strHeaders, strMailTo, strMailCc, strMailBcc, strSubject, intResUserID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based form. userState comes back in the event args and is the token CancelAsync
        ''' uses to cancel this particular call.
        ''' </summary>
        Public Overloads Sub Set_AuditLogAsync( _
                    ByVal intActionCount As Integer,  _
                    ByVal intCallID As Integer,  _
                    ByVal intSiteID As Integer,  _
                    ByVal intActionID As Integer,  _
                    ByVal strActionDate As String,  _
                    ByVal strPerformedOn As String,  _
                    ByVal intTimeWorked As Integer,  _
                    ByVal intUserID As Integer,  _
                    ByVal strDescription As String,  _
                    ByVal strNotes As String,  _
                    ByVal strHeaders As String,  _
                    ByVal strMailTo As String,  _
                    ByVal strMailCc As String,  _
                    ByVal strMailBcc As String,  _
                    ByVal strSubject As String,  _
                    ByVal intResUserID As Integer,  _
                    ByVal userState As Object)
            ' Creates the delegate on first use only, so repeated calls share one instance.
            If (Me.Set_AuditLogOperationCompleted Is Nothing) Then
                Me.Set_AuditLogOperationCompleted = AddressOf Me.OnSet_AuditLogOperationCompleted
            End If
            ' Sends the same ordered argument array as the blocking form. The completion delegate
            ' receives an InvokeCompletedEventArgs holding the results, the error, the cancelled
            ' flag and the user state.
            Me.InvokeAsync("Set_AuditLog", New Object() {intActionCount, intCallID, intSiteID, intActionID, strActionDate, strPerformedOn, intTimeWorked, intUserID, strDescription, strNotes, strHeaders, strMailTo, strMailCc, strMailBcc, strSubject, intResUserID}, Me.Set_AuditLogOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Turns the untyped completion argument into Set_AuditLogCompletedEventArgs, so handlers
        ''' can read a Boolean Result.
        ''' </summary>
        Private Sub OnSet_AuditLogOperationCompleted(ByVal arg As Object)
            ' Set_AuditLogCompletedEvent is the delegate field VB creates behind the event. When
            ' no handler is attached, the outcome is dropped, including any error.
            If (Not (Me.Set_AuditLogCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The raw results array is handed over unchanged. The Boolean is read from it only
                ' when a handler reads Result.
                RaiseEvent Set_AuditLogCompleted(Me, New Set_AuditLogCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call to Set_Call, sending fifty-five values in one wrapped element and getting
        ''' a Boolean back. intResUserID is declared String here, while Set_AuditLog declares it
        ''' Integer, so here it is serialized as text. All date values are plain strings: the proxy
        ''' does no formatting or parsing of them.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Set_Call", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Set_Call( _
                    ByVal intCallID As Integer,  _
                    ByVal intCallPID As Integer,  _
                    ByVal intSiteID As Integer,  _
                    ByVal intHDUserID As Integer,  _
                    ByVal strDateEntered As String,  _
                    ByVal strLastUpdated As String,  _
                    ByVal strClosed As String,  _
                    ByVal strPerformedOn As String,  _
                    ByVal intResUserID As String,  _
                    ByVal strDateStarted As String,  _
                    ByVal intElapsedTime As Integer,  _
                    ByVal intCallType As Integer,  _
                    ByVal intReceivedBy As Integer,  _
                    ByVal intCallStatusID As Integer,  _
                    ByVal strSubject As String,  _
                    ByVal strDescription As String,  _
                    ByVal intHotNewsID As Integer,  _
                    ByVal intSolutionTypeID As Integer,  _
                    ByVal strSolution As String,  _
                    ByVal intPriorityID As Integer,  _
                    ByVal intKey1 As Integer,  _
                    ByVal intKey2 As Integer,  _
                    ByVal intKey3 As Integer,  _
                    ByVal strDueDate As String,  _
                    ByVal intQueueID As Integer,  _
                    ByVal intGroupID As Integer,  _
                    ByVal intUserID As Integer,  _
                    ByVal strEstSolDate As String,  _
                    ByVal intNotification As Integer,  _
                    ByVal intEmailNotification As Integer,  _
                    ByVal intClosedOnCall As Integer,  _
                    ByVal intDueDateNotification As Integer,  _
                    ByVal intEstSolDateNotification As Integer,  _
                    ByVal intOpenNotificationOnLog As Integer,  _
                    ByVal intCloseNotificationOnLog As Integer,  _
                    ByVal strCompanyName As String,  _
                    ByVal strFirstName As String,  _
                    ByVal strLastName As String,  _
                    ByVal strEmail As String,  _
                    ByVal strUsername As String,  _
                    ByVal strPhone As String,  _
                    ByVal strDivision As String,  _
                    ByVal strDepartment As String,  _
                    ByVal strLocation As String,  _
                    ByVal strComputer As String,  _
                    ByVal strReqCompanyName As String,  _
                    ByVal strReqFirstName As String,  _
                    ByVal strReqLastName As String,  _
                    ByVal strReqEmail As String,  _
                    ByVal strReqUsername As String,  _
                    ByVal strReqPhone As String,  _
                    ByVal strReqDivision As String,  _
                    ByVal strReqDepartment As String,  _
                    ByVal strReqLocation As String,  _
                    ByVal strReqComputer As String) As Boolean
            ' The array order must match the parameter order exactly. Adding or reordering a
            ' parameter means changing this array, the arrays in BeginSet_Call and Set_CallAsync,
            ' and the signatures of all four forms.
            Dim results() As Object = Me.Invoke("Set_Call", New Object() {intCallID, intCallPID, intSiteID, intHDUserID, strDateEntered, strLastUpdated, strClosed, strPerformedOn, intResUserID, strDateStarted, intElapsedTime, intCallType, intReceivedBy, intCallStatusID, strSubject, strDescription, intHotNewsID, intSolutionTypeID, strSolution, intPriorityID, intKey1, intKey2, intKey3, strDueDate, intQueueID, intGroupID, intUserID, strEstSolDate, intNotification, intEmailNotification, intClosedOnCall, intDueDateNotification, intEstSolDateNotification, intOpenNotificationOnLog, intCloseNotificationOnLog, strCompanyName, strFirstName, strLastName, strEmail, strUsername, strPhone, strDivision, strDepartment, strLocation, strComputer, strReqCompanyName, strReqFirstName, strReqLastName, strReqEmail, strReqUsername, strReqPhone, strReqDivision, strReqDepartment, strReqLocation, strReqComputer})
            ' As with Set_AuditLog, a Nothing result would convert to False.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Non-blocking start of Set_Call. It must be paired with EndSet_Call, using the
        ''' IAsyncResult it returns.
        ''' </summary>
        Public Function BeginSet_Call(ByVal intCallID As Integer, ByVal intCallPID As Integer, ByVal intSiteID As Integer, ByVal intHDUserID As Integer, ByVal strDateEntered As String, ByVal strLastUpdated As String, ByVal strClosed As String, ByVal strPerformedOn As String, ByVal intResUserID As String, ByVal strDateStarted As String, ByVal intElapsedTime As Integer, ByVal intCallType As Integer, ByVal intReceivedBy As Integer, ByVal intCallStatusID As Integer, ByVal strSubject As String, ByVal strDescription As String, ByVal intHotNewsID As Integer, ByVal intSolutionTypeID As Integer, ByVal strSolution As String, ByVal intPriorityID As Integer, ByVal intKey1 As Integer, ByVal intKey2 As Integer, ByVal intKey3 As Integer, ByVal strDueDate As String, ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intUserID As Integer, ByVal strEstSolDate As String, ByVal intNotification As Integer, ByVal intEmailNotification As Integer, ByVal intClosedOnCall As Integer, ByVal intDueDateNotification As Integer, ByVal intEstSolDateNotification As Integer, ByVal intOpenNotificationOnLog As Integer, ByVal intCloseNotificationOnLog As Integer, ByVal strCompanyName As String, ByVal strFirstName As String, ByVal strLastName As String, ByVal strEmail As String, ByVal strUsername As String, ByVal strPhone As String, ByVal strDivision As String, ByVal strDepartment As String, ByVal strLocation As String, ByVal strComputer As String, ByVal strReqCompanyName As String, ByVal strReqFirstName As String, ByVal strReqLastName As String, ByVal strReqEmail As String, ByVal strReqUsername As String, ByVal strReqPhone As String, ByVal strReqDivision As String, ByVal strReqDepartment As String, ByVal strReqLocation As String, ByVal strReqComputer As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Set_Call", New Object() {intCallID, intCallPID, intSiteID, intHDUserID, strDateEntered, strLastUpdated, strClosed, strPerformedOn, intResUserID, strDateStarted, intElapsedTime, intCallType, intReceivedBy, intCallStatusID, strSubject, strDescription, intHotNewsID, intSolutionTypeID, strSolution, intPriorityID, intKey1, intKey2, intKey3, strDueDate, intQueueID, intGroupID, intUserID, strEstSolDate, intNotification, intEmailNotification, intClosedOnCall, intDueDateNotification, intEstSolDateNotification, intOpenNotificationOnLog, intCloseNotificationOnLog, strCompanyName, strFirstName, strLastName, strEmail, strUsername, strPhone, strDivision, strDepartment, strLocation, strComputer, strReqCompanyName, strReqFirstName, strReqLastName, strReqEmail, strReqUsername, strReqPhone, strReqDivision, strReqDepartment, strReqLocation, strReqComputer}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Blocks until the Set_Call started by BeginSet_Call finishes, then returns its Boolean or
        ''' rethrows its error.
        ''' </summary>
        Public Function EndSet_Call(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState. It forwards to the full overload with Nothing.
        ''' </summary>
        Public Overloads Sub Set_CallAsync(ByVal intCallID As Integer, ByVal intCallPID As Integer, ByVal intSiteID As Integer, ByVal intHDUserID As Integer, ByVal strDateEntered As String, ByVal strLastUpdated As String, ByVal strClosed As String, ByVal strPerformedOn As String, ByVal intResUserID As String, ByVal strDateStarted As String, ByVal intElapsedTime As Integer, ByVal intCallType As Integer, ByVal intReceivedBy As Integer, ByVal intCallStatusID As Integer, ByVal strSubject As String, ByVal strDescription As String, ByVal intHotNewsID As Integer, ByVal intSolutionTypeID As Integer, ByVal strSolution As String, ByVal intPriorityID As Integer, ByVal intKey1 As Integer, ByVal intKey2 As Integer, ByVal intKey3 As Integer, ByVal strDueDate As String, ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intUserID As Integer, ByVal strEstSolDate As String, ByVal intNotification As Integer, ByVal intEmailNotification As Integer, ByVal intClosedOnCall As Integer, ByVal intDueDateNotification As Integer, ByVal intEstSolDateNotification As Integer, ByVal intOpenNotificationOnLog As Integer, ByVal intCloseNotificationOnLog As Integer, ByVal strCompanyName As String, ByVal strFirstName As String, ByVal strLastName As String, ByVal strEmail As String, ByVal strUsername As String, ByVal strPhone As String, ByVal strDivision As String, ByVal strDepartment As String, ByVal strLocation As String, ByVal strComputer As String, ByVal strReqCompanyName As String, ByVal strReqFirstName As String, ByVal strReqLastName As String, ByVal strReqEmail As String, ByVal strReqUsername As String, ByVal strReqPhone As String, ByVal strReqDivision As String, ByVal strReqDepartment As String, ByVal strReqLocation As String, ByVal strReqComputer As String)
            Me.Set_CallAsync(intCallID, intCallPID, intSiteID, intHDUserID, strDateEntered, strLastUpdated, strClosed, strPerformedOn, intResUserID, strDateStarted, intElapsedTime, intCallType, intReceivedBy, intCallStatusID, strSubject, strDescription, intHotNewsID, intSolutionTypeID, strSolution, intPriorityID, intKey1, intKey2, intKey3, strDueDate, intQueueID, intGroupID, intUserID, strEstSolDate, intNotification, intEmailNotification, intClosedOnCall, intDueDateNotification, intEstSolDateNotification, intOpenNotificationOnLog, intCloseNotificationOnLog, strCompanyName, strFirstName, strLastName, strEmail, strUsername, strPhone, strDivision, strDepartment, strLocation, strComputer, strReqCompanyName, strReqFirstName, strReqLastName, strReqEmail, strReqUsername, strReqPhone, strReqDivision, strReqDepartment, strReqLocation, strReqComputer, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based Set_Call. The outcome arrives through the Set_CallCompleted event.
        ''' </summary>
        Public Overloads Sub Set_CallAsync(ByVal intCallID As Integer, ByVal intCallPID As Integer, ByVal intSiteID As Integer, ByVal intHDUserID As Integer, ByVal strDateEntered As String, ByVal strLastUpdated As String, ByVal strClosed As String, ByVal strPerformedOn As String, ByVal intResUserID As String, ByVal strDateStarted As String, ByVal intElapsedTime As Integer, ByVal intCallType As Integer, ByVal intReceivedBy As Integer, ByVal intCallStatusID As Integer, ByVal strSubject As String, ByVal strDescription As String, ByVal intHotNewsID As Integer, ByVal intSolutionTypeID As Integer, ByVal strSolution As String, ByVal intPriorityID As Integer, ByVal intKey1 As Integer, ByVal intKey2 As Integer, ByVal intKey3 As Integer, ByVal strDueDate As String, ByVal intQueueID As Integer, ByVal intGroupID As Integer, ByVal intUserID As Integer, ByVal strEstSolDate As String, ByVal intNotification As Integer, ByVal intEmailNotification As Integer, ByVal intClosedOnCall As Integer, ByVal intDueDateNotification As Integer, ByVal intEstSolDateNotification As Integer, ByVal intOpenNotificationOnLog As Integer, ByVal intCloseNotificationOnLog As Integer, ByVal strCompanyName As String, ByVal strFirstName As String, ByVal strLastName As String, ByVal strEmail As String, ByVal strUsername As String, ByVal strPhone As String, ByVal strDivision As String, ByVal strDepartment As String, ByVal strLocation As String, ByVal strComputer As String, ByVal strReqCompanyName As String, ByVal strReqFirstName As String, ByVal strReqLastName As String, ByVal strReqEmail As String, ByVal strReqUsername As String, ByVal strReqPhone As String, ByVal strReqDivision As String, ByVal strReqDepartment As String, ByVal strReqLocation As String, ByVal strReqComputer As String, ByVal userState As Object)
            ' Creates the completion delegate once per proxy instance.
            If (Me.Set_CallOperationCompleted Is Nothing) Then
                Me.Set_CallOperationCompleted = AddressOf Me.OnSet_CallOperationCompleted
            End If
            ' Same fifty-five-value array as the blocking form, plus the cached delegate and the
            ' caller's userState.
            Me.InvokeAsync("Set_Call", New Object() {intCallID, intCallPID, intSiteID, intHDUserID, strDateEntered, strLastUpdated, strClosed, strPerformedOn, intResUserID, strDateStarted, intElapsedTime, intCallType, intReceivedBy, intCallStatusID, strSubject, strDescription, intHotNewsID, intSolutionTypeID, strSolution, intPriorityID, intKey1, intKey2, intKey3, strDueDate, intQueueID, intGroupID, intUserID, strEstSolDate, intNotification, intEmailNotification, intClosedOnCall, intDueDateNotification, intEstSolDateNotification, intOpenNotificationOnLog, intCloseNotificationOnLog, strCompanyName, strFirstName, strLastName, strEmail, strUsername, strPhone, strDivision, strDepartment, strLocation, strComputer, strReqCompanyName, strReqFirstName, strReqLastName, strReqEmail, strReqUsername, strReqPhone, strReqDivision, strReqDepartment, strReqLocation, strReqComputer}, Me.Set_CallOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Wraps the raw completion data in Set_CallCompletedEventArgs for subscribers.
        ''' </summary>
        Private Sub OnSet_CallOperationCompleted(ByVal arg As Object)
            ' Skips the wrapping entirely when nothing is subscribed, so an unobserved failure
            ' raises nothing.
            If (Not (Me.Set_CallCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent Set_CallCompleted(Me, New Set_CallCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call that sends a table name and a DataSet. The reply is an Integer. The
        ''' DataSet goes out as XML, with its schema and its row data and row states.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Manage_DBRecords", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Manage_DBRecords(ByVal strTableName As String, ByVal objSourceDBTableDataSet As System.Data.DataSet) As Integer
            ' The argument order must be table name first, then the DataSet, matching the
            ' signature.
            Dim results() As Object = Me.Invoke("Manage_DBRecords", New Object() {strTableName, objSourceDBTableDataSet})
            ' A Nothing return value would convert to 0 under VB's CType, not throw.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Non-blocking start of Manage_DBRecords. It must be paired with EndManage_DBRecords.
        ''' </summary>
        Public Function BeginManage_DBRecords(ByVal strTableName As String, ByVal objSourceDBTableDataSet As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Manage_DBRecords", New Object() {strTableName, objSourceDBTableDataSet}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Waits for the call and returns its Integer, or rethrows its error.
        ''' </summary>
        Public Function EndManage_DBRecords(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Overload without userState. It forwards Nothing.
        ''' </summary>
        Public Overloads Sub Manage_DBRecordsAsync(ByVal strTableName As String, ByVal objSourceDBTableDataSet As System.Data.DataSet)
            Me.Manage_DBRecordsAsync(strTableName, objSourceDBTableDataSet, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based Manage_DBRecords. The Integer reaches handlers through
        ''' Manage_DBRecordsCompletedEventArgs.Result.
        ''' </summary>
        Public Overloads Sub Manage_DBRecordsAsync(ByVal strTableName As String, ByVal objSourceDBTableDataSet As System.Data.DataSet, ByVal userState As Object)
            ' Creates the delegate on the first asynchronous call only.
            If (Me.Manage_DBRecordsOperationCompleted Is Nothing) Then
                Me.Manage_DBRecordsOperationCompleted = AddressOf Me.OnManage_DBRecordsOperationCompleted
            End If
            ' Passes the same two-element array as the blocking form.
            Me.InvokeAsync("Manage_DBRecords", New Object() {strTableName, objSourceDBTableDataSet}, Me.Manage_DBRecordsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Converts the completion data into Manage_DBRecordsCompletedEventArgs.
        ''' </summary>
        Private Sub OnManage_DBRecordsOperationCompleted(ByVal arg As Object)
            ' Without subscribers, the result and any error are discarded.
            If (Not (Me.Manage_DBRecordsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent Manage_DBRecordsCompleted(Me, New Manage_DBRecordsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Blocking call that asks for an attachment by two integers and gets a DataSet back.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Get_Attachment", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Get_Attachment(ByVal intActionCount As Integer, ByVal intSeqNum As Integer) As System.Data.DataSet
            ' The two integers are sent in signature order.
            Dim results() As Object = Me.Invoke("Get_Attachment", New Object() {intActionCount, intSeqNum})
            ' For a reference type, CType passes Nothing through unchanged, so a missing DataSet
            ' reaches the caller as Nothing rather than an exception.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Non-blocking start of Get_Attachment. It must be paired with EndGet_Attachment.
        ''' </summary>
        Public Function BeginGet_Attachment(ByVal intActionCount As Integer, ByVal intSeqNum As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Get_Attachment", New Object() {intActionCount, intSeqNum}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Waits for the call and returns the DataSet, which can be Nothing, or rethrows its error.
        ''' </summary>
        Public Function EndGet_Attachment(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Overload without userState. It forwards Nothing.
        ''' </summary>
        Public Overloads Sub Get_AttachmentAsync(ByVal intActionCount As Integer, ByVal intSeqNum As Integer)
            Me.Get_AttachmentAsync(intActionCount, intSeqNum, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based Get_Attachment. The DataSet arrives in the Get_AttachmentCompleted event.
        ''' </summary>
        Public Overloads Sub Get_AttachmentAsync(ByVal intActionCount As Integer, ByVal intSeqNum As Integer, ByVal userState As Object)
            ' Creates the completion delegate once per proxy instance.
            If (Me.Get_AttachmentOperationCompleted Is Nothing) Then
                Me.Get_AttachmentOperationCompleted = AddressOf Me.OnGet_AttachmentOperationCompleted
            End If
            ' Starts the call with the cached delegate and the caller's userState.
            Me.InvokeAsync("Get_Attachment", New Object() {intActionCount, intSeqNum}, Me.Get_AttachmentOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Wraps the completion data in Get_AttachmentCompletedEventArgs.
        ''' </summary>
        Private Sub OnGet_AttachmentOperationCompleted(ByVal arg As Object)
            ' Without subscribers, the returned DataSet and any error are dropped.
            If (Not (Me.Get_AttachmentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent Get_AttachmentCompleted(Me, New Get_AttachmentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending event-based call whose userState is this same object. The completion
        ''' event still fires, with Cancelled set to true, so reading Result then throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns true only when the host text equals localhost, compared case-insensitively, and
        ''' the port is 1024 or higher. Examples: localhost with port 8080 gives true. localhost
        ''' with no port gives false, because http defaults to 80. A numeric loopback address gives
        ''' false, because only the host name text is compared.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing and String.Empty return false before any Uri parsing happens.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed string makes the Uri constructor throw, and that exception
            ' escapes to whoever set Url.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Both tests must pass. A high port on another host, or localhost on a low port, falls
            ' through to false.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Typed result for Set_AuditLogCompleted. It keeps the raw results array and reads the Boolean
    ''' from it only on request.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Set_AuditLogCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The results array taken from InvokeCompletedEventArgs. Element 0 is the service's return
        ''' value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, such as the completion handler above, can build
        ''' these args.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' RaiseExceptionIfNecessary throws when the call failed or was cancelled. Handlers should
        ''' check Error and Cancelled before reading Result.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Reached only on success. A Nothing element would still convert to False.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed result for Set_CallCompleted, with the same structure as the audit-log args.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Set_CallCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results array from the Set_Call completion. Element 0 holds the Boolean.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend constructor, used by OnSet_CallOperationCompleted.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Throws for a failed or cancelled call; otherwise returns element 0 as a Boolean.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed result for Manage_DBRecordsCompleted, carrying the Integer reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Manage_DBRecordsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results array. Element 0 holds the Integer.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend constructor, used by OnManage_DBRecordsOperationCompleted.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Rethrows a failure or cancellation. On success, element 0 converts to Integer, and
        ''' Nothing would become 0.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Typed result for Get_AttachmentCompleted, carrying the returned DataSet.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Get_AttachmentCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results array. Element 0 holds the DataSet or Nothing.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend constructor, used by OnGet_AttachmentOperationCompleted.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Rethrows a failure or cancellation. Otherwise it returns element 0 as a DataSet, which
        ''' may be Nothing, so callers should check before use.
        ''' </summary>
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
End Namespace
