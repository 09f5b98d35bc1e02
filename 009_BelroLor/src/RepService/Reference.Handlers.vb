' Declares delegate types for the completion events of four asynchronous service operations. Each
' handler receives the object that raised the event and a completion-argument object specific to
' its operation, so a subscriber gets that call's outcome without casting.
Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RepService
    
    ''' <summary>
    ''' Subscribers attach a handler of this shape to the matching completed event; the first
    ''' argument is the object that raised it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub Set_CallCompletedEventHandler(ByVal sender As Object, ByVal e As Set_CallCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub Set_AuditLogCompletedEventHandler(ByVal sender As Object, ByVal e As Set_AuditLogCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub Manage_DBRecordsCompletedEventHandler(ByVal sender As Object, ByVal e As Manage_DBRecordsCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub Get_AttachmentCompletedEventHandler(ByVal sender As Object, ByVal e As Get_AttachmentCompletedEventArgs)
    
End Namespace
