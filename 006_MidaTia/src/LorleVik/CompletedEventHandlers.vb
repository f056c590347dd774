' Declares the signatures of the completion events for asynchronous web service calls. There is
' one delegate per operation, and each handler receives the sender and that operation's own
' completed-arguments type.
Option Strict On
Option Explicit On


Namespace LorleVik
    
    ''' <summary>
    ''' A handler for this event must take Object and GetRenewalTextCompletedEventArgs exactly, and
    ''' changing either parameter breaks every handler attached to it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub GetRenewalTextCompletedEventHandler(ByVal sender As Object, ByVal e As GetRenewalTextCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub GetVersionTextCompletedEventHandler(ByVal sender As Object, ByVal e As GetVersionTextCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub ProductCheckCompletedEventHandler(ByVal sender As Object, ByVal e As ProductCheckCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub ValidLKCompletedEventHandler(ByVal sender As Object, ByVal e As ValidLKCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub CheckInformationCompletedEventHandler(ByVal sender As Object, ByVal e As CheckInformationCompletedEventArgs)
    
End Namespace
