' Declares one handler delegate for each of five signing operations, each taking the raising
' object and an argument type specific to that operation. A method can be attached only if its
' parameters match exactly, so the argument type ties each handler to one operation even when
' their signatures look alike.
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace TortafenWsEstampador
    
    ''' <summary>
    ''' Distinct from the same-named handlers elsewhere; a delegate from another namespace cannot be
    ''' attached here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarArchivoCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarArchivoCompletedEventArgs)
    
    ''' <summary>
    ''' Handlers here receive FirmarArchivoVisibleCompletedEventArgs, so a FirmarArchivo handler
    ''' cannot be reused for this event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarArchivoVisibleCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarArchivoVisibleCompletedEventArgs)
    
    ''' <summary>
    ''' Firmar has its own argument type and is not interchangeable with the longer-named handlers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarCompletedEventArgs)
    
    ''' <summary>
    ''' FirmarPrueba appears only in this namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarPruebaCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarPruebaCompletedEventArgs)
    
    ''' <summary>
    ''' The sender is typed as Object, so a handler must cast it to reach whatever raised the event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarEstamparCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarEstamparCompletedEventArgs)
    
End Namespace
