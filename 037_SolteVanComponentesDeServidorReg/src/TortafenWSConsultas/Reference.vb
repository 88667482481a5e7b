' Declares the handler signatures for the completion events of the TortafenWSConsultas service's
' event-based asynchronous calls, one delegate for each of the ten operations named here. Each
' delegate takes the sender and an event-args object named after its operation, which carries that
' operation's outcome. A handler attached to one of these events runs when the matching call
' finishes, so its second parameter must be exactly the args class named here.
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace TortafenWSConsultas
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ActualizarEstadoOperacionPasarelaPagosColegiacionCompletedEventHandler(ByVal sender As Object, ByVal e As ActualizarEstadoOperacionPasarelaPagosColegiacionCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub GetAmbitoXestionConsultaCompletedEventHandler(ByVal sender As Object, ByVal e As GetAmbitoXestionConsultaCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub SincronizarCalendariosCompletedEventHandler(ByVal sender As Object, ByVal e As SincronizarCalendariosCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub GetDSetConsultaColexiadoCompletedEventHandler(ByVal sender As Object, ByVal e As GetDSetConsultaColexiadoCompletedEventArgs)
    
    ''' <summary>
    ''' GetNumConsultasPendientesLeerColegiado and GetNumConsultasPendientesProcesarUsuario are
    ''' separate operations with separate args types, so a handler written for one cannot be
    ''' attached to the other's event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub GetNumConsultasPendientesLeerColegiadoCompletedEventHandler(ByVal sender As Object, ByVal e As GetNumConsultasPendientesLeerColegiadoCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub CreaEstructuraDTableArchivosRepositorioCompletedEventHandler(ByVal sender As Object, ByVal e As CreaEstructuraDTableArchivosRepositorioCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub GetBytesFromIDArchivoRespositorioCompletedEventHandler(ByVal sender As Object, ByVal e As GetBytesFromIDArchivoRespositorioCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub GetDSetConsultaExpedienteCompletedEventHandler(ByVal sender As Object, ByVal e As GetDSetConsultaExpedienteCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub GetNumConsultasPendientesProcesarUsuarioCompletedEventHandler(ByVal sender As Object, ByVal e As GetNumConsultasPendientesProcesarUsuarioCompletedEventArgs)
    
    ''' <summary>
    ''' Renaming any of these delegates or their args classes changes the signature every attached
    ''' handler must match.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub InsertarNuevaConsultaCompletedEventHandler(ByVal sender As Object, ByVal e As InsertarNuevaConsultaCompletedEventArgs)
    
End Namespace
