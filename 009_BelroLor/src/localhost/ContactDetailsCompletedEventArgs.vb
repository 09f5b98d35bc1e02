Option Strict Off
Option Explicit On

' Arguments of the localhost web reference's ContactDetails completion (the delegate in Reference.vb names
' them; the proxy's generated classes hold them beside it, in the shape of RepService's).
Namespace localhost

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ContactDetailsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Object
            Get
                Me.RaiseExceptionIfNecessary
                Return Me.results(0)
            End Get
        End Property
    End Class

End Namespace
