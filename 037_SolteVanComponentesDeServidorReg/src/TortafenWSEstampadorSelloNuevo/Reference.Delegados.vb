' Declares the completion-event handler delegates for the asynchronous calls of the
' TortafenWSEstampadorSelloNuevo service, eleven in all. Each one pairs the sender with an args
' class named after its operation. A handler must therefore match that class exactly and cannot be
' shared between operations, for example FirmarEstamparSello and FirmarEstamparSelloNuevo. None of
' these delegates takes the plain AsyncCompletedEventArgs, unlike the result-less handlers in the
' other namespaces.
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace TortafenWSEstampadorSelloNuevo
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarArchivoCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarArchivoCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarArchivoSelloCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarArchivoSelloCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarArchivoModCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarArchivoModCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarArchivoVisibleCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarArchivoVisibleCompletedEventArgs)
    
    ''' <summary>
    ''' Firmar is the shortest-named operation. Every other delegate here names a distinct
    ''' operation, and renaming any of them changes the type an event handler must accept.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarArchivoNuevoSelloCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarArchivoNuevoSelloCompletedEventArgs)
    
    ''' <summary>
    ''' FirmarBytesArchivoNuevoSello and FirmarArchivoNuevoSello are separate operations with
    ''' separate args types, although their names differ only in Bytes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarBytesArchivoNuevoSelloCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarBytesArchivoNuevoSelloCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarEstamparCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarEstamparCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarEstamparSelloCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarEstamparSelloCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarEstamparSelloNuevoCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarEstamparSelloNuevoCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub FirmarEstamparBytesArchivoSelloSoporteOriginalCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarEstamparBytesArchivoSelloSoporteOriginalCompletedEventArgs)
    
End Namespace
