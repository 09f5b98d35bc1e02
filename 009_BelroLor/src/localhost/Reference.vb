' Declares the handler delegate for completion of the asynchronous contact details call, which
' receives the sender and that call's completion arguments.
Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace localhost
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub ContactDetailsCompletedEventHandler(ByVal sender As Object, ByVal e As ContactDetailsCompletedEventArgs)
    
End Namespace
