' Declares five handler delegates for this namespace's signing operations, including seal variants
' not declared in TortafenWsEstampador. Each pairs an Object sender with its own argument type.
' Visual Basic treats delegates as distinct types even when their signatures match.
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace TortafenWsEstampadorRexistro
    
    ''' <summary>
    ''' Same handler names as the other stamping namespaces but distinct types; qualify them when
    ''' more than one namespace is imported.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarArchivoCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarArchivoCompletedEventArgs)
    
    ''' <summary>
    ''' FirmarArchivoMod handlers need FirmarArchivoModCompletedEventArgs, so a FirmarArchivo
    ''' handler does not match.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarArchivoModCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarArchivoModCompletedEventArgs)
    
    ''' <summary>
    ''' FirmarArchivoSello and FirmarArchivoNuevoSello have separate argument types, so one method
    ''' cannot serve both events.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarArchivoSelloCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarArchivoSelloCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarArchivoVisibleCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarArchivoVisibleCompletedEventArgs)
    
    ''' <summary>
    ''' A handler must cast the Object sender to reach whatever raised the event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarArchivoNuevoSelloCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarArchivoNuevoSelloCompletedEventArgs)
    
End Namespace
